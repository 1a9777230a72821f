' Builds the SQL that reads and writes the lines of a customer delivery note, and generates
' customer invoices from assistance contracts. The line helpers build a FROM clause and a WHERE
' clause keyed on DB_NUMERO, then hand them to the base class's read, delete and write routines.
' GeneraFattureDaAssistenze reads the contracts that are due, ordered by customer, and handles
' each one in its own transaction. For each contract it either opens a new invoice or reopens the
' previous one by number, adds one line for the contract, saves the invoice and moves the
' contract's dates forward. Errors go to a log file, which is opened at the end on the desktop if
' any error was logged.
Imports ClsB_Base

Partial Public Class DDTClienti
    Inherits Documenti

    ''' <summary>
    ''' Builds a SQL expression for the line amount, applying the three discounts one after another.
    ''' Example: qty 2 and price 50 give 100; DB_SC1 = 10 gives 90; DB_SC2 = 5 gives 85.5; DB_SC3 =
    ''' 0 leaves 85.5.
    ''' </summary>
    Public Function CreaStringaImporto() As String
        Dim Str As String

        Str = "(DB_QTA * DB_PREZZO)"
        ' Each discount step repeats the whole expression built so far, so the text doubles at
        ' every step and the final expression contains the base product eight times.
        Str = Str & " - (" & Str & ") * DB_SC1 / 100"
        Str = Str & " - (" & Str & ") * DB_SC2 / 100"
        Str = Str & " - (" & Str & ") * DB_SC3 / 100"
        ' Rounding to 2 decimals is added only for Access-like and SQL Server-like back ends;
        ' other databases get the unrounded value.
        If DBFunct.GetTipo_IsAccessLike() Or DBFunct.GetTipo_IsSQLServerLike() Then
            Str = "(Round(" & Str & ", 2)) "
        End If

        Str = Str & " As IMPORTO"

        CreaStringaImporto = Str

    End Function


    ''' <summary>
    ''' Links the exported detail rows to their master row in the DataSet: detail DB_NUMERO matches
    ''' master TB_NUMERO.
    ''' </summary>
    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As System.Data.DataSet)
        EsportaXML_SetRelation_TabDetail(DS, Table_Details_Righe, "DB_NUMERO", "TB_NUMERO")
    End Sub

    ''' <summary>
    ''' NumInp = 0 keeps the current W_Numero. Rows come back ordered by DB_PROGR and are loaded
    ''' into DDTCliente_Righe and DDTCliente_Riga_Current.
    ''' </summary>
    Public Sub LoadDDTCliente_Righe(Optional NumInp As Long = 0, Optional ByVal EleCampi As String = "*")
        If NumInp <> 0 Then
            W_Numero = NumInp
        End If
        ' The default column list includes PC_DESCR from the joined chart of accounts, so
        ' IgnoreLinkTableDetails is reset to False before the FROM clause is built.
        If EleCampi = "*" Then
            EleCampi = Table_Details_Righe & ".*, PC_PIANOCONTI.PC_DESCR"
            IgnoreLinkTableDetails = False
        End If
        Dim Sql As String = ""
        Sql = Sql & "Select " & EleCampi & " " & ComponiFromJoinDDTCliente_Righe()
        Sql = Sql & " WHERE DB_NUMERO = " & DBFunct.CSQL(W_Numero, ConvSQL.Numero)
        Sql = Sql & " ORDER BY DB_PROGR"

        Me.ReadTableDetails(Sql, Me.DDTCliente_Righe, Me.DDTCliente_Riga_Current, Table_Details_Righe)
    End Sub


    ''' <summary>
    ''' A non-empty WhereClause overrides the default filter, which selects the rows of the current
    ''' Numero.
    ''' </summary>
    Private Function WhereDDTCliente_Righe() As String
        If WhereClause = "" Then
            WhereDDTCliente_Righe = "WHERE DB_NUMERO = " & DBFunct.CSQL(Numero, ConvSQL.Numero)
        Else
            WhereDDTCliente_Righe = WhereClause
        End If

    End Function

    ''' <summary>
    ''' StruttDetail is not used; this override always returns the line FROM clause joined to the
    ''' master table.
    ''' </summary>
    Public Overrides Function ComponiFromJoin_Details(ByVal StruttDetail As Object) As String
        Return Me.ComponiFromJoinDDTCliente_Righe(True)
    End Function

    ''' <summary>
    ''' Starts from the bare detail table and can join the master table on DB_NUMERO = TB_NUMERO. It
    ''' then passes the result to the link-table helper with the PC_PIANOCONTI join on DB_CONTRVEN =
    ''' PC_COD. "FROM " is added last so the join helpers only ever receive a table expression.
    ''' </summary>
    Public Function ComponiFromJoinDDTCliente_Righe(Optional JoinMasterTable As Boolean = False) As String
        Dim Str As String
        Str = Table_Details_Righe

        If JoinMasterTable Then
            Str = DBFunct.DBCreaJoin(Str, Table, Table_Details_Righe & ".DB_NUMERO" & " = " & Table & ".TB_NUMERO")
        End If

        Str = Me.ComponiFromJoin_TestLinkTable_Details(Table_Details_Righe, Str, _
                                                             "PC_PIANOCONTI", _
                                                             Table_Details_Righe & ".DB_CONTRVEN" & " = PC_PIANOCONTI.PC_COD")

        Str = "FROM " & Str
        ComponiFromJoinDDTCliente_Righe = Str

    End Function

    ''' <summary>
    ''' Returns the result of DeleteRecordsDetails for the rows selected by WhereDDTCliente_Righe.
    ''' </summary>
    Private Function DeleteDDTCliente_Righe(Optional NumInp As Long = 0) As Integer
        If NumInp <> 0 Then
            W_Numero = NumInp
        End If
        Dim Where As String
        Where = WhereDDTCliente_Righe()
        DeleteDDTCliente_Righe = Me.DeleteRecordsDetails(Table_Details_Righe, Where, "Dettagli non eliminati")

    End Function

    ''' <summary>
    ''' Writes DDTCliente_Righe through WriteRecordsDetails. ListFI lists the fields the writer
    ''' fills on every row: DB_NUMERO gets Numero, and DB_PROGR gets the "*PROGR*" marker.
    ''' </summary>
    Private Function SaveDDTCliente_Righe(Optional NumInp As Long = 0) As Integer
        If NumInp <> 0 Then
            W_Numero = NumInp
        End If

        Dim Where As String
        Where = WhereDDTCliente_Righe()

        Dim ListFI As New Collection
        Dim Campo As Cls_ListFields

        ' Campo is used without New, so Cls_ListFields must be a structure. Each Add stores a
        ' boxed copy, which is why reusing Campo for the second field leaves the first entry
        ' unchanged.
        Campo.FieldName = "DB_NUMERO"
        Campo.FieldObject = Numero
        ListFI.Add(Campo)
        Campo.FieldName = "DB_PROGR"
        Campo.FieldObject = "*PROGR*"
        ListFI.Add(Campo)

        SaveDDTCliente_Righe = Me.WriteRecordsDetails(DDTCliente_Righe, DDTCliente_Riga_Current, _
                                                ListFI, Table_Details_Righe, Where)

    End Function


    Public Sub GeneraFattureDaAssistenze(ByVal TipoFatturaGenerata As String, _
                                         ByVal ADataDDT As Date, _
                                         ByVal DataFattura As Date, _
                                         Optional ByVal CliFat As String = "", _
                                         Optional ByVal FileLogAssist As String = "", _
                                         Optional ByVal ProgressBar As Object = Nothing, _
                                         Optional ByVal SetTransaction As Boolean = True)

        ' An empty invoice type falls back to the default invoice type.
        If TipoFatturaGenerata = "" Then
            TipoFatturaGenerata = Gea.GetGBL_TIPOFATTURA_FATTURA()
        End If

        Call [Global].ProgressBar_SetValue(ProgressBar, 1, True)


        ' Without a given path, the log is a date-stamped file in the log folder, deleted first so
        ' it holds only this run. A path passed by the caller is not cleared here.
        If FileLogAssist = "" Then
            FileLogAssist = [Global].GetPath_Log() & "\GeneraFatture_Assist_" & [Global].ConvD_AAAAMMGG(Now) & ".txt"
            ClsB_Base.IO.IOKill(FileLogAssist)
        End If

        Dim Sql As String
        Dim SqlW As String
        Dim ErrMsg As String = ""
        Dim ErrFattubis As Boolean = False

        Sql = ""
        ' "0 = 0" lets every later condition start with " And". Only contracts started on or
        ' before ADataDDT and not suspended are selected, optionally for a single customer.
        Sql = Sql & "Select * FROM BO_ASSISTENZA WHERE 0 = 0"
        Sql = Sql & " And AS_DATAINIZIO <= " & DBFunct.CSQL([Global].Conv(ADataDDT, VariantType.Date), ConvSQL.Data)
        Sql = Sql & " And AS_SERVIZIO_SOSPESO <> " & DBFunct.CSQL([Global].Conv(True, VariantType.Boolean), ConvSQL.BooleanoVero)

        SqlW = CliFat
        If SqlW <> "" Then Sql = Sql & " And AS_CLIFOR = " & DBFunct.CSQL(SqlW, ConvSQL.Stringa)


        ' Ordering by customer keeps each customer's contracts adjacent. The grouping test below
        ' only compares a row with the one before it, so it depends on this order.
        Sql = Sql & " ORDER BY AS_CLIFOR, AS_DATAINIZIO"

        ' These variables hold the grouping keys of the last found contract. Onumero is the number
        ' of the invoice being filled, or 0 when there is none.
        Dim OcliforPrec As String
        Dim OcliforAddebPrec As String
        Dim OprogettoPrec As String
        Dim OpagamPrec As String
        Dim ORaggrBollePrec As GEA_TipoRaggruppamentoDDT
        Dim Onumero As Long

        OcliforPrec = ""
        OcliforAddebPrec = ""
        OprogettoPrec = ""
        OpagamPrec = ""
        ORaggrBollePrec = GEA_TipoRaggruppamentoDDT.UnaFatturaPerUnDDT
        Onumero = 0

        Dim DB As New DBMaster(Nothing, Nothing, Sql, , Nothing, True)
        Dim Progr As Integer = 0
        For i = 1 To DB.MaxRows
            Progr = Progr + 1

            Dim ErrFattu As String

            Try
                ' Progress in percent, e.g. row 3 of 8 gives Int(37.5) = 37. Any error from the
                ' progress bar is ignored.
                Call [Global].ProgressBar_SetValue(ProgressBar, CInt(Int(Progr / DB.MaxRows * 100)), True)
            Catch

            End Try

            ErrFattu = ""

            Dim DBB As New DBClass

            ' Each contract gets its own transaction. Without SetTransaction, DBB is Nothing, is
            ' passed as such to Assistenza and FatturaClienti, and commit, rollback and close are
            ' skipped.
            If SetTransaction = True Then
                DBB.BeginTrans()
            Else
                DBB = Nothing
            End If

            Dim FCL As FatturaClienti = Nothing
            Dim DBFID As Assistenza = Nothing

            Try

                Dim Codcli As String
                Dim DataIni As Date
                Dim CodArt As String
                Dim Descri As String
                Dim Var As String
                Dim OldData As Date

                Codcli = DB.FieldValue("AS_CLIFOR")
                DataIni = DB.FieldValue("AS_DATAINIZIO")
                CodArt = DB.FieldValue("AS_CODART")
                Descri = DB.FieldValue("AS_DESCRART")
                Var = DB.FieldValue("AS_VAR")
                Dim InfoDBAnagrafiche As Anag
                InfoDBAnagrafiche = GetAnag(Codcli)
                ' ErrFattu identifies the contract and starts every log message written for this
                ' row.
                ErrFattu = "Data:" + [Global].Conv(DataIni, VariantType.String) + _
                ", Assistenza per:" + [Global].Conv(Descri, VariantType.String) + "(" + [Global].Conv(CodArt, VariantType.String) + ")" + _
                ", Cod.Cliente:" + [Global].Conv(Codcli, VariantType.String) + ", Errore: "

                FCL = Nothing
                Dim Key As Assistenza_Chiave

                ' The contract is looked up by customer, start date, article, description and
                ' variant.
                Key.CliFor = Codcli
                Key.DataFatturazione = DataIni
                Key.CodArt = CodArt
                Key.Descri = Descri
                Key.Var = Var
                DBFID = New Assistenza(Key, DBB)


                ' When the contract is not found, Onumero is cleared and the grouping keys are not
                ' updated. The next row is then invoiced only if the grouping test opens a new
                ' invoice.
                If DBFID.EOF Or DBFID.BOF Then
                    ErrMsg = ErrFattu & Traduci("Il canone non è stato trovato")
                    Dim L As Log
                    L = New Log(ErrMsg, Log.LogType.Errore, FileLogAssist)
                    ErrFattubis = True
                    Onumero = 0
                    FCL = Nothing
                Else

                    ' For head-company grouping, the customer code becomes its first four
                    ' characters plus "0" (e.g. "12345" becomes "12340"). Branches then share one
                    ' invoice issued to that code, and the modified code is also what gets
                    ' compared with OcliforPrec.
                    If [Global].Conv(InfoDBAnagrafiche.RAGGRBOLLE, VariantType.Integer) = GEA_TipoRaggruppamentoDDT.FatturaAdAziendaCapofila Then
                        Codcli = Mid(Codcli, 1, 4) & "0"
                    End If

                    'gestisce il raggruppamento
                    '1=una fattura per DDT
                    '2=una fattura per ogni cliente
                    '3=una fattura per ogni cliente raggruppato (come AL2)
                    '4=una fattura per cliente e destinazione
                    '5=una fattura per progetto
                    Dim RaggrBolle As GEA_TipoRaggruppamentoDDT
                    RaggrBolle = InfoDBAnagrafiche.RAGGRBOLLE

                    ' A new invoice starts when the customer, the payment terms or the grouping
                    ' mode changes from the previous contract, when the mode is one invoice per
                    ' DDT, or when the project changes under per-project grouping. Example: two
                    ' consecutive contracts of the same customer, same payment, under per-customer
                    ' grouping go onto one invoice.
                    If [Global].Conv(Codcli, VariantType.String) <> [Global].Conv(OcliforPrec, VariantType.String) _
                             Or [Global].Conv(DBFID.Pagam, VariantType.String) <> [Global].Conv(OpagamPrec, VariantType.String) _
                             Or (RaggrBolle <> ORaggrBollePrec) _
                             Or (RaggrBolle = GEA_TipoRaggruppamentoDDT.UnaFatturaPerUnDDT) _
                             Or (RaggrBolle = GEA_TipoRaggruppamentoDDT.UnaFatturaPerCliDest And [Global].Conv(Codcli, VariantType.String) <> [Global].Conv(OcliforAddebPrec, VariantType.String)) _
                             Or (RaggrBolle = GEA_TipoRaggruppamentoDDT.UnaFatturaPerProgetto And [Global].Conv(DBFID.Progetto, VariantType.String) <> [Global].Conv(OprogettoPrec, VariantType.String)) _
                             Then

                        ' The invoice is created inside this contract's transaction.
                        FCL = New FatturaClienti(NOTUSED_1:=DBB)

                        With FCL

                            .TipoDocumento = TipoFatturaGenerata

                            .Num_Es.Data = DataFattura
                            .DataReg = DataFattura
                            .DataComp = DataFattura
                            .DataLiqIVA = DataFattura

                            'cliff
                            .CliForFat = Codcli
                            .CambioCliForFat(Codcli)

                            'destinazione nuova per ogni fattura
                            .DatiAnagSped = InfoDBAnagrafiche.DatiAnag
                            .CliForDest = Codcli
                            .CambioCliForDest(Codcli)

                            'Pagamento
                            If [Global].Conv(DBFID.Pagam, VariantType.String) <> "" Then
                                .Pagam = DBFID.Pagam
                            Else
                                .Pagam = InfoDBAnagrafiche.Pagam
                            End If
                            ' Cash discount and collection charges are taken from the payment
                            ' terms only when both are still zero.
                            If .SpIncasso = 0 And .ScontoAgg = 0 Then
                                Dim p As Pagamento
                                p = GetPagam([Global].Conv(.Pagam, VariantType.String))
                                .ScontoAgg = [Global].Conv(p.ScontoCassa, VariantType.String)
                                .SpIncasso = [Global].Conv(p.SpIncasso, VariantType.String)
                            End If

                            'Conto Corrente
                            .ContoCorrente = InfoDBAnagrafiche.ContoCorrente
                            ' The bank is worked out after customer, payment terms and account are
                            ' set, because it takes all three as arguments.
                            .BancaAppoggio = CaricaBancaAppoggio(.CliForFat, .Pagam, .ContoCorrente)

                            'IVA
                            .Iva.PercIVA = InfoDBAnagrafiche.PercIva
                            .Iva.Esenz = InfoDBAnagrafiche.Esenz
                            .Lingua = InfoDBAnagrafiche.Lingua
                            .Valuta = InfoDBAnagrafiche.VALUTA
                            .Agente = InfoDBAnagrafiche.Agente
                            .SubAgente = InfoDBAnagrafiche.SubAgente

                            'SplitPayment
                            .SplitPayment = InfoDBAnagrafiche.SplitPayment

                            'aggiunge gli articoli sempre presenti (in ordine)
                            .AggiungiRiga_ArticoloSempreInFattura(InfoDBAnagrafiche.ArticoloSempreInFattura)

                            'Salva
                            If .Salva(True, Nothing, Nothing, 0, False, 0, True) > 0 Then
                                ErrMsg = ErrFattu & Traduci("Non è stata generata la fattura")
                                Dim L As Log
                                L = New Log(ErrMsg, Log.LogType.Errore, FileLogAssist)
                                ErrFattubis = True
                                Onumero = 0
                                FCL = Nothing
                            Else
                                Onumero = .Numero
                            End If

                        End With
                    End If

                    ' No new invoice was opened for this row, so the invoice from an earlier row
                    ' is reloaded by number. It was closed at the end of that row's iteration.
                    If FCL Is Nothing Then
                        If Onumero > 0 Then
                            FCL = New FatturaClienti(Onumero, True, NOTUSED_1:=DBB)
                        End If
                    End If


                    If FCL Is Nothing Then
                        ErrMsg = ErrFattu & "Non è stata identificata la fattura"
                        Dim L As Log
                        L = New Log(ErrMsg, Log.LogType.Errore, FileLogAssist)
                        ErrFattubis = True
                    Else

                        ' The billed period starts at AS_DATA_PRIMO_GG_PERIODO. Values before
                        ' 2000, including an unset date, fall back to the contract start date.
                        OldData = [Global].Conv(DB.FieldValue("AS_DATA_PRIMO_GG_PERIODO"), VariantType.Date)
                        If [Global].Conv(OldData, VariantType.Date) < #1/1/2000# Then
                            OldData = [Global].Conv(DataIni, VariantType.Date)
                        End If


                        Dim NuovaData As Date
                        Dim Data1 As Date
                        Dim NewData1 As Date
                        NuovaData = OldData

                        ' A period starting on day 1 ends on the last day of month start + Mesi -
                        ' 1; with Mesi 3 it ends at the end of the third month. Any other start
                        ' day ends one day before the same day Mesi months later, e.g. day 15 ends
                        ' on day 14 three months on.
                        If OldData.Day = 1 Then
                            NuovaData = NuovaData.AddMonths(DBFID.Mesi - 1)
                            NuovaData = UltimoDelMese(NuovaData.Month, NuovaData.Year)
                        Else
                            NuovaData = NuovaData.AddMonths(DBFID.Mesi)
                            NuovaData = NuovaData.AddDays(-1)
                        End If

                        ' Data1 and NewData1 are the next billing start and the next period start.
                        ' They are stored by AggiornaData only after the invoice saves.
                        Data1 = DataIni
                        Data1 = Data1.AddMonths(DBFID.Mesi)

                        NewData1 = OldData
                        NewData1 = NewData1.AddMonths(DBFID.Mesi)

                        Dim Riga As New Documenti_Riga
                        Riga.SetDefault()
                        Riga.Art = CodArt
                        Riga.DescrArt = Descri
                        Dim DesAgg As String
                        Dim DesAgg1 As String
                        DesAgg = ""
                        ' When the configured assistance product exists, it becomes the invoice
                        ' article, and the contract's own article and description move into the
                        ' note text. Otherwise the line keeps the contract article, and the note
                        ' holds only contract notes and the period.
                        Dim MagaProd As New MagaRead(Gea.GBL_PROD_ASSIST, "*")
                        If MagaProd.Exist Then
                            Riga.Art = Gea.GBL_PROD_ASSIST
                            Riga.DescrArt = MagaProd.Descri
                            DesAgg1 = MagaProd.DesAgg
                            ' Descriptions are translated whenever the customer's language is not
                            ' Italian.
                            If InfoDBAnagrafiche.Lingua <> GlobalLanguage.Italian Then
                                GEA.TraduzioneDescrizioneArticoli(InfoDBAnagrafiche.Lingua, Riga.Art, Riga.DescrArt, DesAgg1)
                            End If
                            If [Global].Conv(DesAgg1, VariantType.String) <> "" Then
                                DesAgg = DesAgg + [Global].Conv(DesAgg1, VariantType.String) + vbCrLf
                            End If

                            If [Global].Conv(CodArt, VariantType.String) = "" Then
                                DesAgg = DesAgg & Descri & Chr(13) & Chr(10)
                            Else
                                Dim M2 As MagaRead
                                M2 = GetMagaRead(CodArt)
                                If Not (M2.Exist) Then
                                    DesAgg = DesAgg & Descri & Chr(13) & Chr(10)
                                Else
                                    Descri = [Global].Conv(M2.Descri, VariantType.String)
                                    DesAgg1 = [Global].Conv(M2.DesAgg, VariantType.String)
                                    If InfoDBAnagrafiche.Lingua <> GlobalLanguage.Italian Then
                                        GEA.TraduzioneDescrizioneArticoli(InfoDBAnagrafiche.Lingua, CodArt, Descri, DesAgg1)
                                    End If
                                    ' The article is shown as "Description (CODE/VAR)"; the "/VAR"
                                    ' part is left out when there is no variant.
                                    Var = [Global].Conv(Var, VariantType.String)
                                    If [Global].Conv(Var, VariantType.String) <> "" Then
                                        Var = "/" & Var
                                    End If
                                    Descri = Descri & " (" & CodArt & Var & ")"
                                    DesAgg = DesAgg & Descri & Chr(13) & Chr(10)
                                    ' The article's extended description is added only when the
                                    ' article is flagged to show it on documents.
                                    If M2.DesAggInDoc Then
                                        DesAgg = DesAgg & DesAgg1 & Chr(13) & Chr(10)
                                    End If
                                End If
                            End If
                        End If

                        If [Global].Conv(DBFID.Note, VariantType.String) <> "" Then
                            DesAgg = DesAgg & DBFID.Note & Chr(13) & Chr(10)
                        End If
                        ' The last note line gives the billed period as start-end.
                        DesAgg = DesAgg + "   " + [Global].Conv(OldData, VariantType.String) + "-" + [Global].Conv(NuovaData, VariantType.String) + vbCrLf

                        Riga.Note = DesAgg
                        Riga.Contropartita = MagaProd.ContrVen

                        ' When the product has no revenue account, the global default one is used.
                        If Riga.Contropartita = "" Then
                            Riga.Contropartita = GetGBL_CONTRVEN()
                        End If

                        ' Quantity, price and VAT come from the contract.
                        Riga.Qta = DBFID.Qta
                        Riga.Pre = DBFID.Pre
                        Riga.Iva = DBFID.Iva

                        ' A failure to add the line is logged, and the invoice is still saved
                        ' afterwards.
                        If FCL.AggiungiRigaDaProdotto(Riga) > 0 Then
                            ErrMsg = ErrFattu & "Non è stata fatturata l'assistenza"
                            Dim L As Log
                            L = New Log(ErrMsg, Log.LogType.Errore, FileLogAssist)
                            ErrFattubis = True
                        End If

                        ' The contract dates are moved forward only after this save succeeds, so a
                        ' failed save leaves the contract due for the next run.
                        If FCL.Salva(True, Nothing, Nothing, 0, True, -1, True) > 0 Then
                            ErrMsg = ErrFattu & "Non sono stati fatturati i prodotti presenti"
                            Dim L As Log
                            L = New Log(ErrMsg, Log.LogType.Errore, FileLogAssist)
                            ErrFattubis = True
                        Else
                            If DBFID.AggiornaData(Data1, NewData1) > 0 Then
                                ErrMsg = ErrFattu & "Il canone di assistenza non è stato marcato come fatturato"
                                Dim L As Log
                                L = New Log(ErrMsg, Log.LogType.Errore, FileLogAssist)
                                ErrFattubis = True
                            Else
                                ErrMsg = ErrFattu & " fatturato."
                                Dim L As Log
                                ' Success is logged with type Tutto and without the file argument.
                                L = New Log(ErrMsg, Log.LogType.Tutto)
                            End If
                        End If

                    End If

                    ' The grouping keys are updated for every found contract, including ones whose
                    ' invoice failed, and they use the possibly rewritten customer code.
                    OcliforPrec = Codcli
                    OcliforAddebPrec = Codcli
                    OprogettoPrec = DBFID.Progetto
                    OpagamPrec = DBFID.Pagam
                    ORaggrBollePrec = InfoDBAnagrafiche.RAGGRBOLLE
                End If

                ' Both objects are closed on every row; the invoice is reopened by number when the
                ' next row joins it.
                DBFID.Close()
                DBFID = Nothing
                If FCL IsNot Nothing Then
                    FCL.Close()
                    FCL = Nothing
                End If

                ' Each contract is committed on its own. Lines added to an invoice opened on an
                ' earlier row belong to later, separate transactions.
                If SetTransaction = True Then
                    DBB.Commit()
                End If

            Catch EE As Exception
                ' Any exception rolls back only this contract's transaction and the loop carries
                ' on. ErrFattubis is not set here, so an exception alone does not open the log
                ' file.
                Dim E As New Errore
                Call E.UnExpectedError(ErrInt.DbObjectNotAvailable, ErrFattu & "canone assistenza non fatturato.", Nothing)

                If DBFID IsNot Nothing Then
                    DBFID.Close()
                End If
                If FCL IsNot Nothing Then
                    FCL.Close()
                End If

                If SetTransaction = True Then
                    DBB.Rollback()
                End If
            End Try

            ' The per-contract connection is closed whether the row succeeded or failed.
            If SetTransaction = True Then
                DBB.Close()
            End If


            DB.MoveNextRow()
        Next i
        DB.Close()
        DB = Nothing
        ' In a web project nothing is opened. On the desktop the log file is opened only if an
        ' error was logged.
        If IsWebProject() Then

        Else
            If ErrFattubis Then
                ExecuteWinCmd(FileLogAssist)
            End If
        End If

        ' Resets the progress bar once all contracts are processed.
        Call [Global].ProgressBar_SetValue(ProgressBar, 0)

    End Sub


End Class
