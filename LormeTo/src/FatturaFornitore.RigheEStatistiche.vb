' Builds the SQL that loads, deletes and saves the detail rows of a supplier invoice, and computes
' a three-level purchase statistic from those rows. The row methods share the invoice number held
' in W_Numero and the table names Table and Table_Details_Righe. LoadFattureFornitore_Righe and
' ComponiFromJoin_Details both get their FROM clause from ComponiFromJoinFattureFornitore_Righe.
' Delete and save both filter through WhereFattureFornitore_Righe. Statistiche_3Livelli reads a
' current period and the same period one year earlier in a single query, sums them per key, and
' hands the collection to Statistiche_3Livelli_CreaFile.
Imports System.Data.SqlClient
Imports ClsB_Base.Global
Imports ClsB_Base.Win.Global
Imports ClsB_Base

Partial Public Class FatturaFornitore
    Inherits Documenti

#Region "Details"

#Region "Righe"

    ''' <summary>
    ''' Returns a SQL select-list fragment that computes each row's amount as quantity times price
    ''' with the three percentage discounts applied in cascade. The expression is built in SQL text
    ''' so that the database does the calculation.
    ''' </summary>
    Public Function CreaStringaImporto() As String
        Dim Str As String = "(DF_QTA * DF_PREZZO)"
        ' Each step wraps the whole expression built so far, so every discount applies to the
        ' amount already reduced by the earlier ones. Example: DF_QTA 2, DF_PREZZO 10, DF_SC1 10,
        ' DF_SC2 5, DF_SC3 0 gives 20, then 18, then 17.1, then 17.1.
        Str = Str & " - (" & Str & ") * DF_SC1 / 100"
        Str = Str & " - (" & Str & ") * DF_SC2 / 100"
        Str = Str & " - (" & Str & ") * DF_SC3 / 100"
        ' Rounding to 2 decimals is added only for Access-like or SQL Server-like back ends; on
        ' any other back end the unrounded expression is used.
        If GetTipo_IsAccessLike() Or GetTipo_IsSQLServerLike() Then
            Str = "(Round(" & Str & ", 2)) "
        End If
        Str &= " AS IMPORTO"
        Return Str
    End Function

    ''' <summary>
    ''' Fills FattureFornitore_Righe with the rows of one invoice, sorted by DF_PROGR. A non-zero
    ''' NumInp first replaces W_Numero. A zero NumInp keeps the number already set.
    ''' </summary>
    Public Sub LoadFattureFornitore_Righe(Optional ByVal NumInp As Long = 0, Optional ByVal EleCampi As String = "*")

        'Imposta le Proprietà
        If NumInp <> 0 Then
            W_Numero = NumInp
        End If

        ' With the default "*", the select list becomes every row column plus TA_ESENZ.TA_DESCRI
        ' and PC_PIANOCONTI.PC_DESCR. These two columns come from link tables joined in
        ' ComponiFromJoinFattureFornitore_Righe, so IgnoreLinkTableDetails is cleared together
        ' with this change. A custom field list leaves the flag as it was.
        If EleCampi = "*" Then
            EleCampi = Table_Details_Righe & ".*, TA_ESENZ.TA_DESCRI, PC_PIANOCONTI.PC_DESCR "
            IgnoreLinkTableDetails = False
        End If


        Dim Str As String = ""

        Str &= "SELECT " & EleCampi & " "
        ' False means the invoice header table and AN_ANAG are not joined here; only the row table
        ' and its two link tables appear.
        Str &= ComponiFromJoinFattureFornitore_Righe(False)

        ' The filter uses W_Numero, so a caller that passes no NumInp depends on W_Numero having
        ' been set earlier.
        Str &= " WHERE DF_NUMERO = " & CSQL(W_Numero, ConvSQL.Numero, False) & " ORDER BY DF_PROGR"

        'Carica Collezione di Details
        ReadTableDetails(Str, FattureFornitore_Righe, FattureFornitore_Riga_Current, Table_Details_Righe)

    End Sub

    ''' <summary>
    ''' Returns the filter for delete and save. A non-empty WhereClause is returned unchanged and
    ''' takes priority; otherwise the filter selects rows whose DF_NUMERO equals the Numero
    ''' property.
    ''' </summary>
    Private Function WhereFattureFornitore_Righe() As String
        If (WhereClause = "") Then
            Return "WHERE DF_NUMERO = " & CSQL(Numero, ConvSQL.Numero, False)
        End If
        Return WhereClause
    End Function

    ''' <summary>
    ''' StruttDetail is not read. The detail join always includes the header table and the supplier
    ''' master, so callers can filter on header and supplier columns.
    ''' </summary>
    Public Overloads Overrides Function ComponiFromJoin_Details(ByVal StruttDetail As Object) As String
        Return ComponiFromJoinFattureFornitore_Righe(True)
    End Function

    ''' <summary>
    ''' Starts from the row table and adds joins in order. With IsDetails it adds the header on
    ''' DF_NUMERO = TF_NUMERO and then AN_ANAG on TF_FORN, which needs the header to be joined
    ''' first. It always adds the exemption and chart-of-accounts link tables through
    ''' ComponiFromJoin_TestLinkTable_Details.
    ''' </summary>
    Private Function ComponiFromJoinFattureFornitore_Righe(Optional ByVal IsDetails As Boolean = False) As String
        Dim Str As String
        Str = Table_Details_Righe
        If IsDetails Then
            Str = DBCreaJoin(Str, Table, Table_Details_Righe & ".DF_NUMERO = " & Table & ".TF_NUMERO")
            Str = ComponiFromJoin_TestLinkTable_Details(Table_Details_Righe, Str, "AN_ANAG", Table & ".TF_FORN = AN_ANAG.AN_COD", False)
        End If
        Str = ComponiFromJoin_TestLinkTable_Details(Table_Details_Righe, Str, "TA_ESENZ", Table_Details_Righe & ".DF_ESENZ = TA_ESENZ.TA_COD", False)
        Str = ComponiFromJoin_TestLinkTable_Details(Table_Details_Righe, Str, "PC_PIANOCONTI", Table_Details_Righe & ".DF_CONTRACQ = PC_PIANOCONTI.PC_COD", False)
        Return "FROM " & Str
    End Function


    ''' <summary>
    ''' Deletes every row matching WhereFattureFornitore_Righe and returns the result of
    ''' DeleteRecordsDetails. As with loading, a non-zero NumInp overwrites W_Numero first.
    ''' </summary>
    Private Function DeleteFattureFornitore_Righe(Optional ByVal NumInp As Long = 0) As Integer
        If NumInp <> 0 Then
            W_Numero = NumInp
        End If
        Dim Filtro As String = WhereFattureFornitore_Righe()
        Return DeleteRecordsDetails(Table_Details_Righe, Filtro, "Dettagli non eliminati")
    End Function

    ''' <summary>
    ''' Writes the in-memory row collection back to the row table for the rows selected by the same
    ''' filter used by delete, and returns the result of WriteRecordsDetails.
    ''' </summary>
    Private Function SaveFattureFornitore_Righe(Optional ByVal NumInp As Long = 0) As Integer
        If NumInp <> 0 Then
            W_Numero = NumInp
        End If
        Dim Filtro As String = WhereFattureFornitore_Righe()

        ' Key fields passed to WriteRecordsDetails: DF_NUMERO takes the current Numero, and
        ' DF_PROGR takes the marker text "*PROGR*" instead of a value.
        Dim ListFieldKey As New Collection
        Dim Campo As Cls_ListFields

        Campo.FieldName = "DF_NUMERO"
        Campo.FieldObject = Numero
        ListFieldKey.Add(Campo)

        Campo.FieldName = "DF_PROGR"
        Campo.FieldObject = "*PROGR*"
        ListFieldKey.Add(Campo)

        Return WriteRecordsDetails(FattureFornitore_Righe, FattureFornitore_Riga_Current, ListFieldKey, Table_Details_Righe, Filtro, Nothing)
    End Function

#End Region

#End Region


#Region "Statistiche"

    ''' <summary>
    ''' Computes purchase quantities and amounts per three-level key for the period DaData to AData
    ''' and for the same period one year earlier, then writes them through
    ''' Statistiche_3Livelli_CreaFile. Returns False if GroupBy is not recognised, if the Window's
    ''' ProcessNumber changes during reading, or if any exception escapes.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Function Statistiche_3Livelli(ByVal NomeFile As String, _
                                         ByVal DaData As Date, _
                                         ByVal AData As Date, _
                                         ByVal GroupBy As String, _
                                         Optional ByVal CodCli As String = "", _
                                         Optional ByVal CodArt As String = "", _
                                         Optional ByVal Zona As String = "", _
                                         Optional ByVal Tipologia As String = "", _
                                         Optional ByVal TipoArt As String = "", _
                                         Optional ByVal Famiglia As String = "", _
                                         Optional ByVal Categoria As String = "", _
                                         Optional ByVal ComandoSql As String = "", _
                                         Optional ByVal Window As Object = Nothing) As Boolean
        Statistiche_3Livelli = False
        Try
            ' The ProcessNumber of the late-bound Window is recorded here and checked on each row,
            ' so that a change made from the UI stops the loop. If Window lacks the member, the
            ' error is swallowed and the value stays 0.
            Dim SaveProcessNumber As Integer = 0
            Try
                If Not (IsNothing(Window)) Then
                    SaveProcessNumber = Window.ProcessNumber
                End If
            Catch ex As System.Exception
            End Try

            Dim TipoOrder As String = ""
            ' "M1" and "M2" both become the translated "Mese" grouping. They differ only in
            ' TipoOrder: "AC" puts the article on level 2 and the supplier on level 3, while "CA"
            ' does the reverse.
            Select Case GroupBy
                Case "M1"
                    GroupBy = Traduci("Mese", GlobalLanguage.Current, True, True, False)
                    TipoOrder = "AC" 'Primo Articolo e dopo per Mese per Cliente
                Case "M2"
                    GroupBy = Traduci("Mese", GlobalLanguage.Current, True, True, False)
                    TipoOrder = "CA" 'Primo Cliente e dopo per Mese per Articolo 
            End Select

            Dim Titolo As String = "Statistiche Acquistato"

            Dim StrSql As String = "SELECT "
            Dim Order As String = ""

            ' GroupBy is compared with translated labels, so a caller must pass the text produced
            ' by Traduci for the current language. Any other value returns False before a query is
            ' built.
            Select Case GroupBy
                ' Supplier-side groupings (Zona, Tipologia) force TipoOrder "CA". Article-side
                ' groupings (Tipo Articolo, Famiglia, Categoria) force "AC".
                Case Traduci("Zona", GlobalLanguage.Current, True, True, False)
                    StrSql &= "AN_ANAG.AN_ZONA, "
                    Order &= " ORDER BY AN_ANAG.AN_ZONA, AN_ANAG.AN_COD, MA_ANAG.MA_COD "
                    Titolo &= " per " & Traduci("Zona", GlobalLanguage.Current, True, True, False)
                    TipoOrder = "CA"

                Case Traduci("Tipologia", GlobalLanguage.Current, True, True, False)
                    StrSql &= "AN_ANAG.AN_TIPOLOGIA, "
                    Order &= " ORDER BY AN_ANAG.AN_TIPOLOGIA, AN_ANAG.AN_COD, MA_ANAG.MA_COD "
                    Titolo &= " per " & Traduci("Tipologia", GlobalLanguage.Current, True, True, False)
                    TipoOrder = "CA"

                Case Traduci("Tipo Articolo", GlobalLanguage.Current, True, True, False)
                    StrSql &= "MA_ANAG.MA_TIPO, "
                    Order &= " ORDER BY MA_ANAG.MA_TIPO, MA_ANAG.MA_COD, AN_ANAG.AN_COD "
                    Titolo &= " per " & Traduci("Tipo Articolo", GlobalLanguage.Current, True, True, False)
                    TipoOrder = "AC"

                Case Traduci("Famiglia", GlobalLanguage.Current, True, True, False)
                    StrSql &= "MA_ANAG.MA_FAMIGLIA, "
                    Order &= " ORDER BY MA_ANAG.MA_FAMIGLIA, MA_ANAG.MA_COD, AN_ANAG.AN_COD "
                    Titolo &= " per " & Traduci("Famiglia", GlobalLanguage.Current, True, True, False)
                    TipoOrder = "AC"

                Case Traduci("Categoria", GlobalLanguage.Current, True, True, False)
                    StrSql &= "MA_ANAG.MA_CATEG, "
                    Order &= " ORDER BY MA_ANAG.MA_CATEG, MA_ANAG.MA_COD, AN_ANAG.AN_COD "
                    Titolo &= " per " & Traduci("Categoria", GlobalLanguage.Current, True, True, False)
                    TipoOrder = "AC"

                ' For Mese, TipoOrder comes from M1/M2. If the translated "Mese" label is passed
                ' directly, TipoOrder stays empty and the Case Else article-first order applies.
                Case Traduci("Mese", GlobalLanguage.Current, True, True, False)
                    StrSql &= Table & ".TF_DATAFAT_ES as DATAFAT, "
                    Select Case TipoOrder
                        Case "CA"
                            Order &= " ORDER BY " & Table & ".TF_DATAFAT_ES, AN_ANAG.AN_COD, MA_ANAG.MA_COD "
                        Case Else
                            Order &= " ORDER BY " & Table & ".TF_DATAFAT_ES, MA_ANAG.MA_COD, AN_ANAG.AN_COD "
                    End Select
                    Titolo &= " per " & Traduci("Mese", GlobalLanguage.Current, True, True, False)

                Case Else
                    Return False
            End Select

            StrSql &= Table & ".TF_FORN, "
            StrSql &= "AN_ANAG.AN_RAGSOC, "
            StrSql &= Table_Details_Righe & ".DF_ART, "
            StrSql &= "MA_ANAG.MA_DESCRI, "
            StrSql &= Table_Details_Righe & ".DF_QTA, "
            StrSql &= Table_Details_Righe & ".DF_PREZZO, "
            StrSql &= Table_Details_Righe & ".DF_SC1, "
            StrSql &= Table_Details_Righe & ".DF_SC2, "
            StrSql &= Table_Details_Righe & ".DF_SC3, "
            StrSql &= Table & ".TF_DATAFAT_ES, "
            StrSql &= Table & ".TF_TIPO "

            ' Unlike ComponiFromJoinFattureFornitore_Righe, this join always brings in the header,
            ' the article master and the supplier master, because the select list and filters use
            ' all three.
            Dim Str As String = Table_Details_Righe
            Str = DBCreaJoin(Str, Table, Table_Details_Righe & ".DF_NUMERO = " & Table & ".TF_NUMERO")
            Str = DBCreaJoin(Str, "MA_ANAG", Table_Details_Righe & ".DF_ART = MA_ANAG" & ".MA_COD")
            Str = DBCreaJoin(Str, "AN_ANAG", Table & ".TF_FORN = AN_ANAG" & ".AN_COD")
            StrSql &= "FROM " & Str

            ' The query covers DaData minus one year up to AData, so both periods come from a
            ' single read. The loop below then decides which window each row belongs to.
            StrSql &= " WHERE (TF_DATAFAT_ES BETWEEN " & CSQL(Conv(DaData.AddYears(-1), VariantType.Date, ""), ConvSQL.Data, False) & " AND "
            StrSql &= CSQL(Conv(AData, VariantType.Date, ""), ConvSQL.Data, False) & ")"

            'Salto gli omaggi
            StrSql &= " AND " & Table_Details_Righe & ".DF_OMAGGIO <>  " & CSQL(True, ConvSQL.Booleano, False)

            ' Each non-empty optional filter adds one AND condition. Empty strings add nothing.
            If CodCli <> "" Then
                StrSql &= " AND " & Table & ".TF_FORN =  " & CSQL(CodCli, ConvSQL.Testo, False)
                Titolo &= ", Fornitore " & CSQL(CodCli, ConvSQL.Testo, False)
            End If

            If CodArt <> "" Then
                StrSql &= " AND " & Table_Details_Righe & ".DF_ART =  " & CSQL(CodArt, ConvSQL.Testo, False)
                Titolo &= ", Art." & CSQL(CodArt, ConvSQL.Testo, False)
            End If

            If Zona <> "" Then
                StrSql &= " AND AN_ANAG" & ".AN_ZONA = " & CSQL(Zona, ConvSQL.Testo, False)
                Titolo &= ", Zona " & CSQL(Zona, ConvSQL.Testo, False)
            End If
            If Tipologia <> "" Then
                StrSql &= " AND AN_ANAG" & ".AN_TIPOLOGIA = " & CSQL(Tipologia, ConvSQL.Testo, False)
                Titolo &= ", Tipologia " & CSQL(Tipologia, ConvSQL.Testo, False)
            End If
            If TipoArt <> "" Then
                StrSql &= " AND MA_ANAG.MA_TIPO = " & CSQL(TipoArt, ConvSQL.Testo, False)
            End If
            If Famiglia <> "" Then
                StrSql &= " AND MA_ANAG" & ".MA_FAMIGLIA = " & CSQL(Famiglia, ConvSQL.Testo, False)
            End If
            If Categoria <> "" Then
                StrSql &= " AND MA_ANAG" & ".MA_CATEG = " & CSQL(Categoria, ConvSQL.Testo, False)
            End If

            ' ComandoSql is appended as one more AND condition, exactly as given.
            If ComandoSql <> "" Then
                StrSql &= " AND " & Conv(ComandoSql, VariantType.String, "") & " "
            End If
            StrSql &= Order

            ' Entries are keyed by the three level codes. Each entry carries current-period and
            ' previous-period totals.
            Dim Collezione As New Collection
            ClearCollection(Collezione)

            ' The reader is closed in the Finally below even when the loop returns early because
            ' of a changed ProcessNumber.
            Dim DbRd As New DBReader(Nothing, Nothing, StrSql, False, Nothing, True)

            Try
            While DbRd.Read()
                Try
                    ' DoEvents lets the UI run between rows, which is how ProcessNumber can change
                    ' while this loop is running.
                    DoEvents()
                    Try
                        If Not (IsNothing(Window)) Then
                            If SaveProcessNumber <> Window.ProcessNumber Then
                                Return False
                            End If
                        End If
                    Catch ex As System.Exception
                        Dim Tmp As String = ""
                    End Try

                    ' Any error while processing a row is caught here, so that row is skipped and
                    ' reading continues.
                    Try
                        Dim Riga As New GEA_Prezzi
                        Riga.Prezzo = Conv(DbRd.FieldValue("DF_PREZZO"), VariantType.Double, "")
                        Riga.Sc1 = Conv(DbRd.FieldValue("DF_SC1"), VariantType.Double, "")
                        Riga.Sc2 = Conv(DbRd.FieldValue("DF_SC2"), VariantType.Double, "")
                        Riga.Sc3 = Conv(DbRd.FieldValue("DF_SC3"), VariantType.Double, "")
                        Dim QtaTot As Double = Conv(DbRd.FieldValue("DF_QTA"), VariantType.Double, "")
                        ' When the product is negative but the quantity is positive, the quantity
                        ' is negated so both carry the same sign. Example: a product of -15 with
                        ' quantity 3 stores quantity -3.
                        Dim ImpoTot As Double = Riga.Importo() * QtaTot
                        If ImpoTot < 0 And QtaTot > 0 Then
                            QtaTot *= -1
                        End If

                        ' For credit-note document types both values are negated, so those
                        ' documents reduce the totals.
                        If Gea.IsNotaDiCredito(Conv(DbRd.FieldValue("TF_TIPO"), VariantType.String, "")) Then
                            QtaTot *= -1
                            ImpoTot *= -1
                        End If


                        Dim DataRif As Date = Conv(DbRd.FieldValue("TF_DATAFAT_ES"), VariantType.Date, "")
                        Dim Cod1 As String = Conv(DbRd.FieldValue("TF_FORN"), VariantType.String, "")
                        Dim Cod2 As String = Conv(DbRd.FieldValue("DF_ART"), VariantType.String, "")
                        Dim Desc2 As String = Conv(DbRd.FieldValue("AN_ANAG.AN_RAGSOC"), VariantType.String, "")
                        Dim Cod3 As String = Conv(DbRd.FieldValue("MA_ANAG.MA_DESCRI"), VariantType.String, "")
                        ' Month label: the month number formatted by ConvNSConZero with width 2,
                        ' followed by GetDescrizioneMese. It carries no year, so the same month of
                        ' both periods ends up under one key.
                        Dim Cod3Tmp As String = ConvNSConZero(DataRif.Month, 2) & " " & GetDescrizioneMese(DataRif.Month)

                        Dim Cod1_Tmp As String = ""
                        Dim Cod2_Tmp As String = ""
                        Dim Desc2_Tmp As String = ""
                        Dim Cod3_Tmp As String = ""
                        Dim Desc3_Tmp As String = ""

                        ' Cod3 holds the article description and Desc2 holds the supplier name.
                        ' The mapping below places supplier code/name and article code/description
                        ' on levels 2 and 3 according to the grouping. Zona, Tipologia and Mese
                        ' with "CA" put the supplier on level 2; the other cases put the article
                        ' on level 2.
                        Select Case GroupBy
                            Case Traduci("Zona", GlobalLanguage.Current, True, True, False)
                                Cod1_Tmp = Conv(DbRd.FieldValue("AN_ANAG.AN_ZONA"), VariantType.String, "")
                                Cod2_Tmp = Cod1
                                Desc2_Tmp = Desc2
                                Cod3_Tmp = Cod2
                                Desc3_Tmp = Cod3
                            Case Traduci("Tipologia", GlobalLanguage.Current, True, True, False)
                                Cod1_Tmp = Conv(DbRd.FieldValue("AN_ANAG.AN_TIPOLOGIA"), VariantType.String, "")
                                Cod2_Tmp = Cod1
                                Desc2_Tmp = Desc2
                                Cod3_Tmp = Cod2
                                Desc3_Tmp = Cod3
                            Case Traduci("Tipo Articolo", GlobalLanguage.Current, True, True, False)
                                Cod1_Tmp = Conv(DbRd.FieldValue("MA_ANAG.MA_TIPO"), VariantType.String, "")
                                Cod2_Tmp = Cod2
                                Desc2_Tmp = Cod3
                                Cod3_Tmp = Cod1
                                Desc3_Tmp = Desc2
                            Case Traduci("Famiglia", GlobalLanguage.Current, True, True, False)
                                Cod1_Tmp = Conv(DbRd.FieldValue("MA_ANAG.MA_FAMIGLIA"), VariantType.String, "")
                                Cod2_Tmp = Cod2
                                Desc2_Tmp = Cod3
                                Cod3_Tmp = Cod1
                                Desc3_Tmp = Desc2
                            Case Traduci("Categoria", GlobalLanguage.Current, True, True, False)
                                Cod1_Tmp = Conv(DbRd.FieldValue("MA_ANAG.MA_CATEG"), VariantType.String, "")
                                Cod2_Tmp = Cod2
                                Desc2_Tmp = Cod3
                                Cod3_Tmp = Cod1
                                Desc3_Tmp = Desc2
                            Case Traduci("Mese", GlobalLanguage.Current, True, True, False)
                                Cod1_Tmp = Conv(Cod3Tmp, VariantType.String, "")
                                Select Case TipoOrder
                                    Case "CA"
                                        Cod2_Tmp = Cod1
                                        Desc2_Tmp = Desc2
                                        Cod3_Tmp = Cod2
                                        Desc3_Tmp = Cod3
                                    Case Else
                                        Cod2_Tmp = Cod2
                                        Desc2_Tmp = Cod3
                                        Cod3_Tmp = Cod1
                                        Desc3_Tmp = Desc2
                                End Select
                        End Select

                        Dim EsisteAnnoAttuale As Boolean = False
                        Dim EsisteAnnoPrecedente As Boolean = False
                        ' A row can fall in neither window. Example: for a range of month 3 to
                        ' month 5, the query also returns rows from months 6 to 12 of the previous
                        ' year, and those are dropped. If the range is longer than one year, a row
                        ' can match both windows and is added to both totals.
                        If Conv(DataRif, VariantType.Date, "") >= Conv(DaData, VariantType.Date, "") And _
                            Conv(DataRif, VariantType.Date, "") <= Conv(AData, VariantType.Date, "") Then
                            EsisteAnnoAttuale = True
                        End If
                        If Conv(DataRif, VariantType.Date, "") >= Conv(DaData.AddYears(-1), VariantType.Date, "") And _
                            Conv(DataRif, VariantType.Date, "") <= Conv(AData.AddYears(-1), VariantType.Date, "") Then
                            EsisteAnnoPrecedente = True
                        End If
                        If EsisteAnnoAttuale Or EsisteAnnoPrecedente Then
                            Try
                                Dim DatiStatistiche_Acquistato_1 As New Documenti_Statistiche_3Liv
                                DatiStatistiche_Acquistato_1.SetDefault()
                                DatiStatistiche_Acquistato_1.Cod1 = Cod1_Tmp
                                DatiStatistiche_Acquistato_1.Cod2 = Cod2_Tmp
                                DatiStatistiche_Acquistato_1.Desc2 = Desc2_Tmp
                                DatiStatistiche_Acquistato_1.Cod3 = Cod3_Tmp
                                DatiStatistiche_Acquistato_1.Desc3 = Desc3_Tmp
                                ' The key joins the three codes, each passed through
                                ' ConvSSFixedLength with length 20, so the same codes always give
                                ' the same key.
                                Dim Key As String = ConvSSFixedLength(Cod1_Tmp, 20, False) & ConvSSFixedLength(Cod2_Tmp, 20, False) & ConvSSFixedLength(Cod3_Tmp, 20, False)
                                ' An existing entry is taken out, updated and added back under the
                                ' same key, so the collection keeps one entry per key holding
                                ' running totals. Re-adding appends it at the end, so entries end
                                ' up ordered by their last update.
                                If Collezione.Contains(Key) Then
                                    DatiStatistiche_Acquistato_1 = Collezione(Key)
                                    Collezione.Remove(Key)
                                End If

                                ' AA holds the current period (DaData to AData) and AP the same
                                ' period one year earlier.
                                If EsisteAnnoAttuale Then
                                    DatiStatistiche_Acquistato_1.ImpoAA += ImpoTot
                                    DatiStatistiche_Acquistato_1.QtaAA += QtaTot
                                End If

                                If EsisteAnnoPrecedente Then
                                    DatiStatistiche_Acquistato_1.ImpoAP += ImpoTot
                                    DatiStatistiche_Acquistato_1.QtaAP += QtaTot
                                End If
                                Collezione.Add(DatiStatistiche_Acquistato_1, Key)
                            Catch ex As System.Exception
                                Dim Tmp As String = ""
                            End Try
                        End If
                    Catch ex As System.Exception
                    End Try
                Catch ex As System.Exception
                    Dim Tmp As String = ""
                End Try
            End While
            Finally
                DbRd.Close()
            End Try
            DbRd = Nothing

            ' GroupBy is passed already translated (M1/M2 have become "Mese"), together with the
            ' final TipoOrder, so the file writer receives the same level layout used to build the
            ' keys.
            Return Statistiche_3Livelli_CreaFile(NomeFile, DaData, AData, GroupBy, TipoOrder, Collezione)

        Catch ex As System.Exception
            ' Any unhandled error, including one from building the query or from the file writer,
            ' ends with False.
            Return False
        End Try
    End Function


#End Region

End Class
