' Builds SQL text and runs the detail operations for customer invoice lines: the discounted line
' amount, loading, saving and deleting lines in Table_Details_Righe, grouped commission queries,
' and a printed CONAI packaging contribution summary. Loading gets its FROM clause from
' ComponiFromJoinFattureCliente_Righe, which the base class also reaches through
' ComponiFromJoin_Details with the master table joined. Deleting first resets the delivery notes
' or invoices that the lines point to, so that they are no longer invoiced, and removes the rows
' only after that succeeds. Delete and save share the filter from WhereFattureCliente_Righe, and a
' nonzero NumInp overwrites W_Numero before either runs.
Imports System.Data
Imports System.Windows.Forms
Imports ClsB_Base

Partial Public Class FatturaClienti
    Inherits Documenti

    ''' <summary>
    ''' Returns a SELECT column expression aliased IMPORTO, so callers can place it straight into a
    ''' column list. Each discount is applied to the amount already discounted, so the discounts
    ''' compound rather than add.
    ''' </summary>
    Public Function CreaStringaImporto() As String
        Dim ImportoTMP As String

        ImportoTMP = "(DF_QTA * DF_PREZZO)"
        ' Each step wraps the whole previous expression, so the string grows at every stage.
        ' Example: qty 2 at price 50 gives 100, then SC1 = 10 gives 90, then SC2 = 5 gives 85.5,
        ' and SC3 = 0 leaves 85.5.
        ImportoTMP &= " - (" & ImportoTMP & ") * DF_SC1 / 100"
        ImportoTMP &= " - (" & ImportoTMP & ") * DF_SC2 / 100"
        ImportoTMP &= " - (" & ImportoTMP & ") * DF_SC3 / 100"

        ' Rounding to 2 decimals is added only for Access-like and SQL Server-like databases.
        ' Other database types get the unrounded value.
        If DBFunct.GetTipo_IsAccessLike Or DBFunct.GetTipo_IsSQLServerLike Then _
            ImportoTMP = "(Round(" & ImportoTMP & ", 2)) "

        ImportoTMP &= " AS IMPORTO"

        CreaStringaImporto = ImportoTMP
    End Function

    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As System.Data.DataSet)
        ' Links each detail row to its header by DF_NUMERO = TF_NUMERO in the exported DataSet.
        EsportaXML_SetRelation_TabDetail(DS, Table_Details_Righe, "DF_NUMERO", "TF_NUMERO")
    End Sub

#Region "FattureCliente_Righe"

    ''' <summary>
    ''' Fills FattureCliente_Righe for invoice W_Numero. Passing NumInp = 0 keeps the current
    ''' W_Numero.
    ''' </summary>
    Public Sub LoadFattureCliente_Righe(Optional ByVal NumInp As Long = 0, Optional ByVal EleCampi As String = "*")

        If NumInp <> 0 Then
            W_Numero = NumInp
        End If

        Dim SQLTMP As String = ""

        ' The default "*" is replaced with an explicit list that includes the descriptions from
        ' the two joined lookup tables. IgnoreLinkTableDetails is cleared here because the FROM
        ' clause below is built after this point.
        If EleCampi = "*" Then

            EleCampi = "FA_DFAT.*, PC_PIANOCONTI.PC_DESCR, TA_ESENZ.TA_DESCRI"
            'Notasi ambiguos column name (forse PC_COD)

            IgnoreLinkTableDetails = False

        End If

        ' The filter uses W_Numero, not WhereClause. Ordering by DF_PROGR keeps the lines in their
        ' stored sequence.
        SQLTMP &= "SELECT " & EleCampi & " " & ComponiFromJoinFattureCliente_Righe(False) & " WHERE DF_NUMERO = " & DBFunct.CSQL(W_Numero, ConvSQL.ConvToNumber, False) & " ORDER BY DF_PROGR"
        ReadTableDetails(SQLTMP, FattureCliente_Righe, FattureCliente_Riga_Current, Table_Details_Righe)

    End Sub

    ''' <summary>
    ''' A non-empty WhereClause replaces the default filter entirely. Otherwise the lines of the
    ''' current Numero are selected.
    ''' </summary>
    Private Function WhereFattureCliente_Righe() As String
        If WhereClause = "" Then
            WhereFattureCliente_Righe = "WHERE DF_NUMERO = " & DBFunct.CSQL(Numero, ConvSQL.ConvToNumber, False)
        Else
            WhereFattureCliente_Righe = WhereClause
        End If
    End Function

    ''' <summary>
    ''' Funzione progettuale specifica del passaggio aggiuntivo nella creazione dei FROM per l'override nelle funzioni standard con comandi di JOIN
    ''' </summary>
    Public Overrides Function ComponiFromJoin_Details(ByVal StruttDetail As Object) As String
        ' Passes True so that base-class queries on the details also see the header columns
        ' through the master join.
        Return ComponiFromJoinFattureCliente_Righe(True)
    End Function

    Public Function ComponiFromJoinFattureCliente_Righe(Optional ByVal JoinMasterTable As Boolean = False) As String
        Dim FromTMP As String

        ' Starts from the detail table alone. Loading calls this with False and does not join the
        ' header.
        FromTMP = Table_Details_Righe
        If JoinMasterTable Then
            FromTMP = DBFunct.DBCreaJoin(FromTMP, Table, Table_Details_Righe & ".DF_NUMERO = " & Table & ".TF_NUMERO")
        End If

        ' The exemption and sales-account lookup joins go through
        ' ComponiFromJoin_TestLinkTable_Details, which returns the FROM text to carry forward.
        FromTMP = ComponiFromJoin_TestLinkTable_Details(Table_Details_Righe, FromTMP, "TA_ESENZ", Table_Details_Righe & ".DF_ESENZ = TA_ESENZ.TA_COD", False)
        FromTMP = ComponiFromJoin_TestLinkTable_Details(Table_Details_Righe, FromTMP, "PC_PIANOCONTI", Table_Details_Righe & ".DF_CONTRVEN = PC_PIANOCONTI.PC_COD", False)

        FromTMP = "FROM " & FromTMP

        ComponiFromJoinFattureCliente_Righe = FromTMP
    End Function

    ''' <summary>
    ''' A positive result from the DDT restore step is returned at once, and no rows are deleted.
    ''' This leaves the lines in place whenever a referenced document could not be reset.
    ''' </summary>
    Private Function DeleteFattureCliente_Righe(Optional ByVal NumInp As Long = 0) As Integer
        If NumInp <> 0 Then
            W_Numero = NumInp
        End If

        Dim WhereTMP As String = WhereFattureCliente_Righe()
        Dim Ris As Integer = 0

        Ris = DeleteFattureCliente_Righe_RestoreDDT(Table_Details_Righe, WhereTMP, "Dettagli non eliminati")
        If Ris > 0 Then
            Return Ris
        End If

        DeleteFattureCliente_Righe = DeleteRecordsDetails(Table_Details_Righe, WhereTMP, "Dettagli non eliminati")
    End Function

    ''' <summary>
    ''' Ripristina a Da Facturare i DDT associati a questa fattura
    ''' </summary>
    Private Function DeleteFattureCliente_Righe_RestoreDDT(ByVal Tabella As String, ByVal sWhere As String, Optional ByVal DescErrore As String = "Dettagli non eliminati") As Integer
        ' Holds the SQL text that lists the documents referenced by the lines being deleted.
        Dim TableMasterTMP As String

        Try

            ' An empty filter is refused, because the following delete would otherwise target
            ' every row of the table.
            If sWhere = "" Then
                ErroreValidazione(DescErrore & vbCrLf & "Si è tentato di eliminare la tabella " & Tabella & ". " & Traduci("Operazione non consentita", GlobalLanguage.Glb_Lng_Warning, True, True, False), "")
                Return ErrInt.DbCommandFailed
            End If

            ' The GROUP BY on the five reference columns yields one row per distinct referenced
            ' document, so each document is saved once even when many lines point to it.
            TableMasterTMP = "SELECT DF_RIFRICFISC, DF_TIPOBOL, DF_NUMBOL, DF_DATABOL, DF_TIPOBOLEXT  FROM " & Tabella & " " & sWhere & " GROUP BY DF_RIFRICFISC, DF_TIPOBOL, DF_NUMBOL, DF_DATABOL, DF_TIPOBOLEXT"

            Dim Dati As New DBMaster(Nothing, Nothing, TableMasterTMP, False, Nothing, True)

            ' The loop is 1-based over MaxRows and advances with MoveNextRow at the end of each
            ' pass.
            For i As Integer = 1 To Dati.MaxRows
                ' DF_RIFRICFISC selects the kind of source document. Values other than the two
                ' cases below are skipped.
                Dim NUMFATT As Integer = Conv(Dati.FieldValue("DF_RIFRICFISC"), VariantType.Integer, "")
                ' The series, number, year of the date and extension form the external number that
                ' GetPK resolves to a primary key.
                Dim Num_Es_Tmp As New GEA_Numero_Esterno
                Num_Es_Tmp.Serie = Conv(Dati.FieldValue("DF_TIPOBOL"), VariantType.String, "")
                Num_Es_Tmp.Numero = Conv(Dati.FieldValue("DF_NUMBOL"), VariantType.Long, "")
                ' Only the year is kept, so two notes with the same series and number in the same
                ' year cannot be told apart here.
                Num_Es_Tmp.Anno = Year(Conv(Dati.FieldValue("DF_DATABOL"), VariantType.Date, ""))
                Num_Es_Tmp.Ext = Conv(Dati.FieldValue("DF_TIPOBOLEXT"), VariantType.String, "")

                Select Case NUMFATT
                    Case VenditaCorrispettivo.Documento
                        Dim DOC As New DDTClienti(0, False, Nothing, Nothing, Nothing, Nothing)

                        ' The lookup runs on an empty instance. A result of 0 or less means no
                        ' match, and the row is skipped without error.
                        Dim NumDoc As Long = DOC.GetPK(Num_Es_Tmp)

                        If NumDoc > 0 Then
                            ' The note is reloaded by its key, marked not invoiced and saved.
                            Dim Doc2 As New DDTClienti(NumDoc, False, Nothing, Me, Nothing, Nothing)
                            Doc2.Fatturata = False
                            Dim errore As Integer = Doc2.Salva(True, Nothing, Nothing, 0, False, True)

                            ' The first failed save closes the reader and returns its error.
                            ' Documents reset earlier in the loop stay reset.
                            If errore <> 0 Then

                                Dim RigaFail As String = ""
                                Dati.Close()
                                Return errore

                            End If
                        End If

                    ' This is the same reset as above, applied to invoices that the lines
                    ' reference.
                    Case VenditaCorrispettivo.Fatture

                        Dim DOC As New FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)

                        Dim NumDoc As Long = DOC.GetPK(Num_Es_Tmp)

                        If NumDoc > 0 Then
                            Dim Doc2 As New FatturaClienti(NumDoc, False, Nothing, Me, False, Nothing, Nothing, Nothing)
                            Doc2.Fatturata = False
                            ' Unlike the DDT branch, this Salva call passes an extra 0 argument
                            ' before True.
                            Dim errore As Integer = Doc2.Salva(True, Nothing, Nothing, 0, False, 0, True)
                            If errore <> 0 Then
                                Dati.Close()
                                Return errore
                            End If
                        End If

                End Select

                Dati.MoveNextRow()
            Next i
            Dati.Close()
            Dati = Nothing

        Catch ex As Exception
            ' Any exception is reported with DescErrore and mapped to DbDeleteDetailsFailed.
            ErroreValidazione(DescErrore, "")
            Return ErrInt.DbDeleteDetailsFailed
        End Try
    End Function

    ''' <summary>
    ''' Writes FattureCliente_Righe for the invoice, keyed by DF_NUMERO and DF_PROGR.
    ''' WriteRecordsDetails receives the same filter that delete uses.
    ''' </summary>
    Private Function SaveFattureCliente_Righe(Optional ByVal NumInp As Long = 0) As Integer

        If NumInp <> 0 Then
            W_Numero = NumInp
        End If

        ' Runs before the write so that the copied dates are included in what gets stored.
        SaveFattureCliente_Righe_SettaProprieta()
        Dim WhereTMP As String = WhereFattureCliente_Righe()

        Dim KeyFields As New Collection
        Dim Str As Cls_ListFields
        Str.FieldName = "DF_NUMERO" : Str.FieldObject = Numero : KeyFields.Add(Str)
        ' DF_PROGR is given the literal marker "*PROGR*" instead of a value.
        Str.FieldName = "DF_PROGR" : Str.FieldObject = "*PROGR*" : KeyFields.Add(Str)
        SaveFattureCliente_Righe = WriteRecordsDetails(FattureCliente_Righe, FattureCliente_Riga_Current, KeyFields, Table_Details_Righe, WhereTMP, Nothing)
    End Function

    ''' <summary>
    ''' Lines with no delivery note reference take the document date from Num_Es.Data. The
    ''' collection is rebuilt with the same line objects and then swapped in.
    ''' </summary>
    Private Sub SaveFattureCliente_Righe_SettaProprieta()
        Try
            Dim RiTMP As New Collection
            ClearCollection(RiTMP)
            For Each RigRic As FattureCliente_Riga In FattureCliente_Righe
                With RigRic
                    ' A reference counts as empty only when the type is blank, the number is 0 and
                    ' the extension is blank. Because And does not short-circuit, all three
                    ' conversions always run.
                    If Conv(.RifBol.Tipo, VariantType.String, "") = "" And Conv(.RifBol.Num, VariantType.Long, "") = 0 And Conv(.RifBol.TipoBolExt, VariantType.String, "") = "" Then
                        .RifBol.Data = Num_Es.Data
                    End If

                    RiTMP.Add(RigRic)
                End With
            Next

            ' Replaced only after the whole loop succeeds. An exception leaves the previous
            ' collection in place and is swallowed.
            FattureCliente_Righe = RiTMP

        Catch ex As Exception

            Dim CampoProblematico As String = ""

        End Try
    End Sub

#End Region

#Region "Provvigioni"

    ''' <summary>
    ''' Returns a complete grouped SELECT of revenues, costs and commissions per agent and subagent,
    ''' with extra grouping chosen by Tipo. As a side effect, it updates FA_DFAT before building the
    ''' query.
    ''' </summary>
    Public Function Provvigioni_ComponiFROMAgenti(ByVal WHERECMD As String, Optional ByVal Tipo As Integer = ProvvigioniPerIntervallo.Agente, Optional IsWpf As Boolean = False, Optional ByVal CalcoloProvvSulMargine As Boolean = False) As String

        Provvigioni_ComponiFROMAgenti = ""

        Dim SQLTMP As String


        ' Turns NULL reporter amounts into 0 in the database. Without this, subtracting them below
        ' would make the row amount NULL and drop it from the sums.
        SQLTMP = "UPDATE FA_DFAT SET DF_IMPPROVV_SEGNALATORE = 0 WHERE DF_IMPPROVV_SEGNALATORE IS NULL"
        DBFunct.ExecuteSQL(SQLTMP, Nothing, "", Nothing, False, False, 0, -1, False, Nothing, "", False, False)

        Dim SELEZ As String = ""

        Dim CampoTot As String = ""

        CampoTot = "(DF_IMPORTORIGA_INEURO)"
        ' Example: a row of 1000 with a reporter amount of 50 gives a commissionable base of 950.
        If Gea.GBL_PROVVIGIONI_DETRAI_IMPSEGNALATORE Then
            CampoTot = "(DF_IMPORTORIGA_INEURO - DF_IMPPROVV_SEGNALATORE)"
        End If

        Dim Campo_Provvigibile As String = CampoTot

        ' Margin mode subtracts the article cost times the quantity. Example: 950 − 100 × 3 = 650.
        ' Campo_Provvigibile keeps the pre-margin 950 for TOTRICAVI.
        If CalcoloProvvSulMargine Then
            CampoTot = "(" & Campo_Provvigibile & " - " & "(MA_COSTO * FA_DFAT.DF_QTA)" & ")"
        End If

        SELEZ &= "SELECT FA_TFAT.TF_AGENTE, "
        SELEZ &= "AN_ANAG_AG.AN_RAGSOC"
        ' Both joins to AN_ANAG return AN_RAGSOC, so WPF callers get two distinct aliases. Other
        ' callers get two columns that share the same name.
        If IsWpf Then
            SELEZ &= " AS AN_ANAG_AG_AN_RAGSOC, "
        Else
            SELEZ &= ", "
        End If

        SELEZ &= "FA_TFAT.TF_SUBAGENTE, "
        SELEZ &= "AN_ANAG_SUB.AN_RAGSOC"
        If IsWpf Then
            SELEZ &= " AS AN_ANAG_SUB_AN_RAGSOC, "
        Else
            SELEZ &= ", "
        End If

        ' The default Agente value matches no case and adds no extra columns. This list must match
        ' the GROUP BY list further down.
        Select Case Tipo
            Case ProvvigioniPerIntervallo.Aliquota
                SELEZ &= "FA_DFAT.DF_PROVVAG, "
            Case ProvvigioniPerIntervallo.Cliente
                SELEZ &= "FA_TFAT.TF_CLIFAT, "
                SELEZ &= "FA_TFAT.TF_RAGSOC, "
            Case ProvvigioniPerIntervallo.Articolo
                SELEZ &= "FA_DFAT.DF_ART, "
                SELEZ &= "MA_ANAG.MA_DESCRI, "
            Case ProvvigioniPerIntervallo.Famiglia
                SELEZ &= "MA_ANAG.MA_FAMIGLIA, "
            Case ProvvigioniPerIntervallo.Documento
                SELEZ &= "FA_TFAT.TF_NUMERO, "
                SELEZ &= "FA_TFAT.TF_TIPO_ES, "
                SELEZ &= "FA_TFAT.TF_NUMERO_ES, "
                SELEZ &= "FA_TFAT.TF_DATAFAT_ES, "
                SELEZ &= "FA_TFAT.TF_CLIFAT, "
                SELEZ &= "FA_TFAT.TF_RAGSOC, "
        End Select

        Dim TotRic As String
        Dim TotCosti As String
        Dim TotImp As String
        Dim TotPA As String
        Dim TotIPA As String
        Dim TotPS As String
        Dim TotIPS As String


        ' Revenues use the base without the margin, while the commission totals use CampoTot.
        TotRic = "Sum(" & Campo_Provvigibile & ")"
        TotCosti = "Sum(" & "(MA_COSTO * FA_DFAT.DF_QTA)" & ")"

        TotImp = "Sum(" & CampoTot & ")"
        ' The percentage is applied per row before summing. Example: a base of 650 at DF_PROVVAG 5
        ' gives 32.5. A fixed DF_IMPPROVVAG of 10 then makes TOTPA 42.5.
        TotPA = "Sum((" & CampoTot & ") * FA_DFAT.DF_PROVVAG / 100)"
        TotIPA = "Sum(FA_DFAT.DF_IMPPROVVAG)"

        TotPS = "Sum((" & CampoTot & ") * FA_DFAT.DF_PROVVSUB / 100)"
        TotIPS = "Sum(FA_DFAT.DF_IMPPROVVSUB)"

        ' The same rounding rule as CreaStringaImporto applies here.
        If DBFunct.GetTipo_IsAccessLike Or DBFunct.GetTipo_IsSQLServerLike Then
            'For tipo di database che restituiscono colonna troppo larga.

            TotRic = "Round(" & TotRic & ",2)"
            TotCosti = "Round(" & TotCosti & ",2)"

            TotImp = "Round(" & TotImp & ",2)"
            TotPA = "Round(" & TotPA & ",2)"
            TotIPA = "Round(" & TotIPA & ",2)"
            TotPS = "Round(" & TotPS & ",2)"
            TotIPS = "Round(" & TotIPS & ",2)"
        End If

        SELEZ &= TotRic & " AS TOTRICAVI, "
        SELEZ &= TotCosti & " AS TOTCOSTI, "

        SELEZ &= TotImp & " AS IMPORTO, "
        SELEZ &= TotPA & " AS PA, "
        SELEZ &= TotIPA & " AS IPA, "
        ' The combined totals repeat the full sum expressions instead of referring to aliases.
        SELEZ &= "(" & TotPA & " + " & TotIPA & ")" & " AS TOTPA, "
        SELEZ &= TotPS & " AS PS, "
        SELEZ &= TotIPS & " AS IPS, "
        SELEZ &= "(" & TotPS & " + " & TotIPS & ")" & " AS TOTPS, "

        ' This is the last select column, so it carries no trailing comma before FROM.
        SELEZ &= "(" & TotPA & " + " & TotIPA & " + " & TotPS & " + " & TotIPS & ") AS TOTPROVV "

        Dim TabTMP As String

        TabTMP = "FA_DFAT"
        TabTMP = DBFunct.DBCreaJoin(TabTMP, "FA_TFAT", TabTMP & ".DF_NUMERO = FA_TFAT.TF_NUMERO")
        TabTMP = DBFunct.DBCreaJoin(TabTMP, "AN_ANAG AS AN_ANAG_AG", "FA_TFAT.TF_AGENTE = AN_ANAG_AG.AN_COD")
        TabTMP = DBFunct.DBCreaJoin(TabTMP, "AN_ANAG AS AN_ANAG_SUB", "FA_TFAT.TF_SUBAGENTE = AN_ANAG_SUB.AN_COD")
        ' MA_ANAG is joined even without margin mode, because TOTCOSTI always uses MA_COSTO.
        TabTMP = DBFunct.DBCreaJoin(TabTMP, "MA_ANAG", "FA_DFAT.DF_ART = MA_ANAG.MA_COD")

        SELEZ &= "FROM " & TabTMP

        ' WHERECMD is inserted verbatim, so it must be empty or begin with WHERE.
        SELEZ &= " " & WHERECMD

        SELEZ &= " GROUP BY FA_TFAT.TF_AGENTE, "
        SELEZ &= "AN_ANAG_AG.AN_RAGSOC, "
        SELEZ &= "FA_TFAT.TF_SUBAGENTE, "
        SELEZ &= "AN_ANAG_SUB.AN_RAGSOC, "
        Select Case Tipo
            Case ProvvigioniPerIntervallo.Aliquota
                SELEZ &= "FA_DFAT.DF_PROVVAG, "
            Case ProvvigioniPerIntervallo.Cliente
                SELEZ &= "FA_TFAT.TF_CLIFAT, "
                SELEZ &= "FA_TFAT.TF_RAGSOC, "
            Case ProvvigioniPerIntervallo.Articolo
                SELEZ &= "FA_DFAT.DF_ART, "
                SELEZ &= "MA_ANAG.MA_DESCRI, "
            Case ProvvigioniPerIntervallo.Famiglia
                SELEZ &= "MA_ANAG.MA_FAMIGLIA, "
            Case ProvvigioniPerIntervallo.Documento
                SELEZ &= "FA_TFAT.TF_NUMERO, "
                SELEZ &= "FA_TFAT.TF_TIPO_ES, "
                SELEZ &= "FA_TFAT.TF_NUMERO_ES, "
                SELEZ &= "FA_TFAT.TF_DATAFAT_ES, "
                SELEZ &= "FA_TFAT.TF_CLIFAT, "
                SELEZ &= "FA_TFAT.TF_RAGSOC, "
        End Select

        ' Every branch, including the default, ends with ", ". Cutting two characters removes that
        ' final separator.
        SELEZ = Mid(SELEZ, 1, Len(SELEZ) - 2)

        Provvigioni_ComponiFROMAgenti = SELEZ

    End Function

    ''' <summary>
    ''' Appends to ComponiSELEZ the same GROUP BY that Provvigioni_ComponiFROMAgenti builds. The two
    ''' lists have to be changed together.
    ''' </summary>
    Public Function Provvigioni_ComponiWhereAgenti(ByVal ComponiSELEZ As String, Optional ByVal Tipo As Integer = ProvvigioniPerIntervallo.Agente) As String

        Dim SELEZ As String

        SELEZ = ComponiSELEZ

        SELEZ &= " GROUP BY FA_TFAT.TF_AGENTE, "
        SELEZ &= "AN_ANAG_AG.AN_RAGSOC, "
        SELEZ &= "FA_TFAT.TF_SUBAGENTE, "
        SELEZ &= "AN_ANAG_SUB.AN_RAGSOC, "
        Select Case Tipo
            Case ProvvigioniPerIntervallo.Aliquota
                SELEZ &= "FA_DFAT.DF_PROVVAG, "
            Case ProvvigioniPerIntervallo.Cliente
                SELEZ &= "FA_TFAT.TF_CLIFAT, "
                SELEZ &= "FA_TFAT.TF_RAGSOC, "
            Case ProvvigioniPerIntervallo.Articolo
                SELEZ &= "FA_DFAT.DF_ART, "
                SELEZ &= "MA_ANAG.MA_DESCRI, "
            Case ProvvigioniPerIntervallo.Famiglia
                SELEZ &= "MA_ANAG.MA_FAMIGLIA, "
            Case ProvvigioniPerIntervallo.Documento
                SELEZ &= "FA_TFAT.TF_NUMERO, "
                SELEZ &= "FA_TFAT.TF_TIPO_ES, "
                SELEZ &= "FA_TFAT.TF_NUMERO_ES, "
                SELEZ &= "FA_TFAT.TF_DATAFAT_ES, "
                SELEZ &= "FA_TFAT.TF_CLIFAT, "
                SELEZ &= "FA_TFAT.TF_RAGSOC, "
        End Select

        ' The last two characters are always the trailing ", " added by the lists above.
        SELEZ = Mid(SELEZ, 1, Len(SELEZ) - 2)

        Provvigioni_ComponiWhereAgenti = SELEZ

    End Function

#End Region

    ''' <summary>
    ''' Sums TF_IMPONLIRE of the headers whose TF_DATAFAT_ES falls within the dates, both ends
    ''' included by BETWEEN. Any error gives 0.
    ''' </summary>
    Public Function TotaleFattPeriodo(ByVal DaData As Date, ByVal AData As Date) As Double
        TotaleFattPeriodo = 0

        Try
            Dim SQLTMP As String

            SQLTMP = "SELECT SUM(TF_IMPONLIRE) AS TOTFAT FROM " & Table
            ' The dates are sent through CSQL with string conversion rather than as date
            ' parameters.
            SQLTMP &= " WHERE (TF_DATAFAT_ES BETWEEN " & DBFunct.CSQL(Conv(DaData, VariantType.Date, ""), ConvSQL.ConvToString, False)
            SQLTMP &= " AND " & DBFunct.CSQL(Conv(AData, VariantType.Date, ""), ConvSQL.ConvToString, False) & ")"

            Dim DBR As New DBReader(Nothing, Nothing, SQLTMP, False, Nothing, True)

            If DBR.Read Then
                Try
                    TotaleFattPeriodo = Conv(DBR.FieldValue("TOTFAT"), VariantType.Double, "")

                Catch ex As Exception

                End Try

            End If

            DBR.Close()
            DBR = Nothing
        Catch ex As Exception

        End Try

    End Function

    Public Sub StampaRiepConai(ByVal SELEZWHERE As String, ByVal Preview As Boolean)


        ' Sets the shared preview flag before the printer is configured, so it applies to this
        ' print.
        APPLICATION_PRINTPREVIEW = Preview


        Dim DbClass As Object

        DbClass = MyBase.Stampa_DbClassSetPrinter(Printer.TypePrint.PaginaIntera, False, "", True, "ASK", "", False)

        ' With no printer object, nothing is printed and no error is reported.
        If DbClass Is Nothing Then Exit Sub

        DbClass.PDoc.DocumentName = "Stampa Riepilogo Contributi Conai"

        Dim Stringa As String
        Stringa = ""
        ' The header widths (11, 11, 6, 27, 21, 6, 13, 13, 13) match the widths of the detail row
        ' built below.
        Stringa &= ConvSSFixedLength(Traduci("Data Fatt.", GlobalLanguage.Glb_Lng_Warning, True, True, False), 11, False)
        Stringa &= ConvSSFixedLength(Traduci("Num. Fatt.", GlobalLanguage.Glb_Lng_Warning, True, True, False), 11, False)
        Stringa &= ConvSSFixedLength(Traduci("Cod.", GlobalLanguage.Glb_Lng_Warning, True, True, False), 6, False)
        Stringa &= ConvSSFixedLength(Traduci("Cliente", GlobalLanguage.Glb_Lng_Warning, True, True, False), 27, False)
        Stringa &= ConvSSFixedLength(Traduci("Imballo", GlobalLanguage.Glb_Lng_Warning, True, True, False), 21, False)
        Stringa &= ConvSSFixedLength("%CONAI", 6, False)
        Stringa &= ConvSSFixedLength(Traduci("Peso in gr.", GlobalLanguage.Glb_Lng_Warning, True, True, False), 13, True)
        Stringa &= ConvSSFixedLength(Traduci("Importo CONAI", GlobalLanguage.Glb_Lng_Warning, True, True, False), 13, False)
        Stringa &= ConvSSFixedLength(Traduci("Contrib.CONAI", GlobalLanguage.Glb_Lng_Warning, True, True, False), 13, False)
        DbClass.AddRow(Stringa, Printer.TypeOfRow.Database)

        Dim DBR As DBReader = Nothing
        Try
            Dim DBComponiJoin As String

            DBComponiJoin = DBFunct.DBCreaJoin("FA_DFAT", "FA_TFAT", "FA_DFAT.DF_NUMERO = FA_TFAT.TF_NUMERO")
            DBComponiJoin = DBFunct.DBCreaJoin(DBComponiJoin, "MA_ANAG", "FA_DFAT.DF_ART = MA_ANAG.MA_COD")
            DBComponiJoin = DBFunct.DBCreaJoin(DBComponiJoin, "AN_ANAG", "FA_TFAT.TF_CLIFAT = AN_ANAG.AN_COD")

            Dim Sql As String = "SELECT MA_ANAG.MA_TIPOIMBALLO, "
            Sql &= "TF_DATAFAT_ES, "
            Sql &= "TF_TIPO_ES, "
            Sql &= "TF_NUMERO_ES, "
            Sql &= "TF_CLIFAT, "
            Sql &= "AN_RAGSOC, "
            Sql &= "TF_PERCCONAI, "

            ' Weight is packaging tare times quantity, summed for each packaging type, invoice,
            ' customer and CONAI percentage.
            Sql &= "SUM(MA_ANAG.MA_TARA * FA_DFAT.DF_QTA) AS PESOTOT, "
            Sql &= "SUM(FA_DFAT.DF_IMPCONAI) AS IMPCONAI, "
            Sql &= "SUM(FA_DFAT.DF_TOTCONTRCONAI) AS TOTCONTRCONAI"

            Sql &= " FROM " & DBComponiJoin & " "
            Sql &= SELEZWHERE
            Sql &= " GROUP BY MA_ANAG.MA_TIPOIMBALLO, "
            Sql &= "TF_DATAFAT_ES, "
            Sql &= "TF_TIPO_ES, "
            Sql &= "TF_NUMERO_ES, "
            Sql &= "TF_CLIFAT, "
            Sql &= "AN_RAGSOC, "
            Sql &= "TF_PERCCONAI"
            ' Ordering by packaging type first keeps each type's rows together, which the subtotal
            ' break below depends on.
            Sql &= " ORDER BY MA_ANAG.MA_TIPOIMBALLO, "
            Sql &= "TF_DATAFAT_ES, "
            Sql &= "TF_NUMERO_ES"

            Dim StaConai_OldDoc As String = "" : Dim StaConai_TotDoc As Double = 0 : Dim StaConai_OldCli As String = "" : Dim StaConai_TotCli_Peso As Double = 0 : Dim StaConai_TotCli_Imp As Double = 0

            Dim CollAttributesDoc As New Collection
            ClearCollection(CollAttributesDoc)

            DBR = New DBReader(Nothing, Nothing, Sql, False, Nothing, True)
            While DBR.Read

                ' Lets the desktop UI keep processing messages during long reports. Web projects
                ' skip this.
                If IsWebProject() = False Then
                    Application.DoEvents()
                End If

                Dim MA_TIPOIMBALLO As String = Conv(DBR.FieldValue("MA_TIPOIMBALLO"), VariantType.String, "")
                ' The invoice number shown is the series text followed by the number.
                Dim TF_NUMERO_ES As String = Conv(DBR.FieldValue("TF_TIPO_ES"), VariantType.String, "") + Conv(DBR.FieldValue("TF_NUMERO_ES"), VariantType.String, "")
                Dim PESOTOT As Double = Conv(DBR.FieldValue("PESOTOT"), VariantType.Double, "")
                Dim IMPCONAI As Double = Conv(DBR.FieldValue("IMPCONAI"), VariantType.Double, "")
                Dim TOTCONTRCONAI As Double = Conv(DBR.FieldValue("TOTCONTRCONAI"), VariantType.Double, "")

                ' Rows with zero or negative CONAI amounts are neither printed nor added to the
                ' totals.
                If IMPCONAI > 0 Then
                    Dim Stringa1 As String

                    ' StampaRiepConai_Totali runs before the first row of each new packaging type,
                    ' using the StaConai_OldTipo member.
                    If StaConai_OldTipo <> MA_TIPOIMBALLO Then
                        StampaRiepConai_Totali(DbClass)
                    End If

                    Stringa1 = ""
                    Stringa1 &= ConvSSFixedLength(Conv(DBR.FieldValue("TF_DATAFAT_ES"), VariantType.String, ""), 11, False)
                    ' A 10-character right-aligned number plus one space fills the 11-character
                    ' header column.
                    Stringa1 &= ConvSSFixedLength(TF_NUMERO_ES, 10, True) & " "
                    Stringa1 &= ConvSSFixedLength(Conv(DBR.FieldValue("TF_CLIFAT"), VariantType.String, ""), 6, False)
                    Stringa1 &= ConvSSFixedLength(Conv(DBR.FieldValue("AN_RAGSOC"), VariantType.String, ""), 27, False)
                    Stringa1 &= ConvSSFixedLength(Conv(DBR.FieldValue("MA_TIPOIMBALLO"), VariantType.String, ""), 21, False)
                    Stringa1 &= ConvNSFormat(Conv(DBR.FieldValue("TF_PERCCONAI"), VariantType.Double, ""), 2, 6, True, True, False, False)
                    Stringa1 &= ConvNSFormat(PESOTOT, 0, 13, True, True, False, False)
                    Stringa1 &= ConvNSFormat(IMPCONAI, 2, 13, True, True, False, False)
                    Stringa1 &= ConvNSFormat(TOTCONTRCONAI, 2, 13, True, True, False, False)
                    DbClass.AddRow(Stringa1)

                    ' The running totals are kept in class members, not in the locals declared
                    ' above, and StampaRiepConai_Totali reads them.
                    StaConai_Tot_PESOTOT += PESOTOT : StaConai_Tot_ImpConai += IMPCONAI : StaConai_Tot_TOTCONTRCONAI += TOTCONTRCONAI

                    StaConai_OldTipo = MA_TIPOIMBALLO
                End If
            End While
            DBR.Close()
            DBR = Nothing

            ' Prints the totals of the last packaging type after the loop.
            StampaRiepConai_Totali(DbClass)

        Catch ex As Exception
            ' The reader is closed and the error reported, but execution continues. The print
            ' below then runs with whatever rows were already added.
            If DBR IsNot Nothing Then DBR.Close()
            ErroreGestito(NomePagina, "Stampa Riepilogo Contributi Conai", ErrInt.NoPrinter, "Errore di impostazione stampa", Nothing)
        End Try

        ' The print always runs once the printer object exists, even after an error.
        MyBase.Stampa_DbClassEseguiStampa(DbClass, False, True, False, True)

    End Sub

End Class
