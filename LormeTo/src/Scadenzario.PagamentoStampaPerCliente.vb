Imports ClsB_Base
Imports System.Data.SqlClient

Partial Public Class Scadenzario
    Inherits ClsB_Base.DBClass


    ''' <summary>
    ''' Settles a batch of instalment rows as paid and posts them as one journal entry, prints
    ''' instalments grouped by customer or supplier with subtotals, and renders an instalment query
    ''' as a string that includes invoice totals. Effetti_Pagamento only forwards to
    ''' PagamentoMultiplo. PagamentoMultiplo reads each row's key columns and saves the matching
    ''' instalment as fully paid. It then adds one ledger line per instalment to a shared entry
    ''' header and closes the entry with a cash, bank or portfolio line. Every instalment line takes
    ''' its description from the instance's DescriPagam, so callers set it first. StampaPerCliente
    ''' prints the rows and calls StampaPerCliente_Totali whenever the customer code changes, and
    ''' once more after the last row.
    ''' </summary>
    Public Function Effetti_Pagamento(ByVal DT As DataTable, ByVal iTipoScad As GEA_TipoScadenze, ByVal iModalita As String, ByVal iContoCorrente As String, ByVal wDataEffPag As Date) As Long
        Effetti_Pagamento = PagamentoMultiplo(DT, iTipoScad, iModalita, iContoCorrente, wDataEffPag)
    End Function

    ''' <summary>
    ''' Returns the number of the journal entry it builds, or 0 when anything throws. The number is
    ''' reserved before any row is read, so a table with no existing instalments still consumes one.
    ''' </summary>
    Public Function PagamentoMultiplo(ByVal DT As DataTable, ByVal iTipoScad As GEA_TipoScadenze, ByVal iModalita As String, ByVal iContoCorrente As String, ByVal wDataEffPag As Date) As Long

        Dim wIDMovimenti As Long = 0
        Try
            Dim wTotDare As Double = 0
            Dim wTOTSpeseCom As Double = 0
            Dim i As Integer = 0
            ' The entry's closing account starts as the cash account. If iContoCorrente names an
            ' existing account, it becomes the bank ledger prefix plus that code. For non-Passive
            ' calls in mode RB, TR or RI, it becomes the effects portfolio prefix plus the code
            ' instead; for example, account "01" with mode "RB" uses the portfolio ledger with
            ' "01".
            Dim CCDitta As String = GetGBL_CONTOCASSA()
            Dim wContoCorrente As ContoCorrente = Gea.GetContoCorrente(iContoCorrente)
            If wContoCorrente.Exist Then
                CCDitta = Gea.GetGBL_MASTROBANCHE() & iContoCorrente

                If iTipoScad <> GEA_TipoScadenze.Passive Then
                    If iModalita = "RB" Or iModalita = "TR" Or iModalita = "RI" Then CCDitta = Gea.GetGBL_MASTROPORTAFOGLIOEFFETTI() & iContoCorrente

                End If
            End If
            ' Every instalment line below uses this same account as its counterpart.
            Dim GBL_CONTROPARTITAANZIATA As String = CCDitta

            Dim Registrazione_Testa As MovimentoContabilita = Nothing
            Dim Registrazione_Riga As New MovimentiContabilita_Riga
            wIDMovimenti = LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True, 0, 0)
            Registrazione_Testa = New MovimentoContabilita(wIDMovimenti, True, Nothing)
            Registrazione_Testa.Causale = GetGBL_CAUSCONT_PAGAMENTO()
            If _Chiave.Tipo = GEA_TipoScadenze.Passive Then Registrazione_Testa.Causale = GetGBL_CAUSCONT_PAGAMENTO()
            Registrazione_Testa.DataComp = wDataEffPag
            Registrazione_Testa.DataReg = wDataEffPag
            Registrazione_Testa.NumDoc.Data = wDataEffPag
            Registrazione_Testa.NumProt.Data = wDataEffPag
            Registrazione_Testa.Descri = ""
            ClsB_Base.Global.ClearCollection(Registrazione_Testa.MovimentiContabilita_Righe)


            ' Only SC_TIPO "1" makes the key Passive; any other value or a missing column leaves
            ' it Attive. A missing SC_TIPODOC becomes "". Other failing columns are swallowed and
            ' keep the defaults from GetKeyDefaultValue.
            For Each CR As DataRow In DT.Rows
                Dim wSched As New Scadenzario_Chiave
                wSched = wSched.GetKeyDefaultValue

                With CR
                    Try

                        wSched.Tipo = GEA_TipoScadenze.Attive
                        Try

                            If CR.Item("SC_TIPO") = "1" Then wSched.Tipo = GEA_TipoScadenze.Passive
                        Catch ex As Exception

                        End Try

                        wSched.CliFor = Conv(CR.Item("SC_CLIFOR"), VariantType.String)
                        wSched.DataScad = Conv(CR.Item("SC_DATASCAD"), VariantType.Date)
                        Try
                            wSched.TipoDoc = Conv(CR.Item("SC_TIPODOC"), VariantType.String)
                        Catch ex As Exception
                            wSched.TipoDoc = ""
                        End Try
                        wSched.NumDoc = Conv(CR.Item("SC_NUMDOC"), VariantType.Long)
                        wSched.DataDoc = Conv(CR.Item("SC_DATADOC"), VariantType.Date)
                    Catch ex As Exception
                    End Try
                End With

                Dim wScadenzario As New Scadenzario(wSched)
                ' Rows whose key finds no instalment add nothing to the totals or the entry.
                If wScadenzario.Exist Then
                    ' An empty iModalita falls back to each instalment's own mode. That mode only
                    ' decides the effects account below, not the closing account chosen above.
                    Dim wMod As String = iModalita
                    If Conv(wMod, VariantType.String) = "" Then wMod = wScadenzario.Modalita
                    ' The instalment is marked paid in full at wDataEffPag. RifMovCont -1 makes
                    ' Salva_SettaProprietaClasse skip its own per-instalment entry, so only this
                    ' combined entry is posted.
                    wScadenzario.ImportoPagato = wScadenzario.Importo
                    wScadenzario.DataEffPag = wDataEffPag
                    wScadenzario.ContoCorrente = iContoCorrente
                    wScadenzario.RifMovCont = -1
                    wScadenzario.Salva(True, Nothing, Nothing, "", False)
                    ' Amounts and fees are rounded with GBL_ARROTONDAMENTO_EURO before summing, so
                    ' the closing line matches the sum of the instalment lines.
                    wTotDare += Arrotonda(wScadenzario.Importo, GBL_ARROTONDAMENTO_EURO)
                    wTOTSpeseCom += Arrotonda(wScadenzario.Commissioni, GBL_ARROTONDAMENTO_EURO)
                    Dim wContoCliFor As String = ""
                    Dim wAnag As Anag = Gea.GetAnag(wSched.CliFor)
                    If wSched.Tipo = GEA_TipoScadenze.Passive Then
                        wContoCliFor = wAnag.ContoFornitore
                    Else
                        wContoCliFor = wAnag.ContoCliente
                    End If
                    ' Gestione Effetti
                    If wSched.Tipo <> GEA_TipoScadenze.Passive Then
                        If Gea.GetGBL_OPZIONEEFFETTI = 1 Then
                            ' Se mi hanno richiesto in contabilita di gestire gli effetti
                            If wMod = "RB" Or wMod = "TR" Or wMod = "RI" Then
                                wContoCliFor = GBL_CONTOEFFETTIDAPRES
                            End If
                        End If
                    End If

                    Registrazione_Riga.SetDefault()
                    Registrazione_Riga.CodPC = wContoCliFor
                    Registrazione_Riga.Controp = GBL_CONTROPARTITAANZIATA
                    ' Passive instalments go in Dare and the rest in Avere. The closing line takes
                    ' the opposite side.
                    If wSched.Tipo = GEA_TipoScadenze.Passive Then
                        Registrazione_Riga.ImpDare = wScadenzario.Importo
                    Else
                        Registrazione_Riga.ImpAvere = wScadenzario.Importo
                    End If
                    Registrazione_Riga.Descri = DescriPagam
                    Try
                        Registrazione_Riga.NumDoc.Serie = Conv(wSched.TipoDoc, VariantType.String)
                        Registrazione_Riga.NumDoc.Numero = Conv(wSched.NumDoc, VariantType.Long)
                        Registrazione_Riga.NumDoc.Data = Conv(wSched.DataDoc, VariantType.Date)
                        ' A zero document number gets the fixed date 1/1/2000 as its document
                        ' date.
                        If Registrazione_Riga.NumDoc.Numero = 0 Then Registrazione_Riga.NumDoc.Data = #1/1/2000#
                    Catch ex As Exception
                    End Try
                    Registrazione_Testa.MovimentiContabilita_Righe.Add(Registrazione_Riga)
                End If
                wScadenzario.Close()

            Next
            ' A fee line debiting the bank fee account is added only when the summed fees are
            ' positive.
            If wTOTSpeseCom > 0 Then

                Registrazione_Riga.SetDefault()
                Registrazione_Riga.CodPC = GBL_CONTOSPESECOMMISSIONIBANCA
                Registrazione_Riga.Controp = CONST_DIVERSI
                Registrazione_Riga.ImpDare = wTOTSpeseCom
                Registrazione_Testa.MovimentiContabilita_Righe.Add(Registrazione_Riga)
                Registrazione_Testa.Salva(True, Nothing, Nothing, 0, True)
            End If

            ' The closing line's side follows iTipoScad, not each row's type. Attive example:
            ' instalments of 300 and 200 with fees 2 and 3 give customer Avere 500, fees Dare 5
            ' and bank Dare 495. Passive with the same figures gives supplier Dare 500, fees Dare
            ' 5 and bank Avere 505.
            Registrazione_Riga.SetDefault()
            Registrazione_Riga.CodPC = CCDitta
            Registrazione_Riga.Controp = CONST_DIVERSI
            If iTipoScad = GEA_TipoScadenze.Passive Then
                Registrazione_Riga.ImpAvere = wTotDare + wTOTSpeseCom
            Else
                Registrazione_Riga.ImpDare = wTotDare - wTOTSpeseCom
            End If
            Registrazione_Testa.MovimentiContabilita_Righe.Add(Registrazione_Riga)
            Registrazione_Testa.Salva(True, Nothing, Nothing, 0, True)

        Catch ex As Exception

            Dim wErrore As New Errore
            wErrore.ManagedInternalError("", "Effetti_Pagamento", ErrInt.DbCommandFailed, _
                                         "Fallita generazione pagamento effetti")
            ' On failure the error is logged under "Effetti_Pagamento" and the caller receives 0
            ' instead of the reserved number.
            wIDMovimenti = 0
        End Try

        Return wIDMovimenti
    End Function

    ''' <summary>
    ''' iSELEZ is appended right after the joins and carries any WHERE and ORDER BY. Grouping by
    ''' customer relies on it ending in exactly " ORDER BY SC_DATASCAD". Otherwise the rows are not
    ''' sorted by SC_CLIFOR, and one customer can get several subtotal blocks.
    ''' </summary>
    Public Sub StampaPerCliente(ByVal iSELEZ As String, Optional ByVal NOTUSED_Preview As Boolean = True, Optional ByVal PDF As Boolean = False)

        ' The flag is cleared only while ComponiFromJoin builds the FROM clause, then restored to
        ' the caller's value.
        Dim OldIgnore As Boolean = IgnoreLinkTableMaster
        IgnoreLinkTableMaster = False
        Dim wSQL As String
        wSQL = "SELECT SC_SCADENZIARIO.*, AN_ANAG.AN_RAGSOC " & _
                ComponiFromJoin() & " " & iSELEZ
        wSQL = wSQL.Replace(" ORDER BY SC_DATASCAD", " ORDER BY SC_CLIFOR, SC_DATASCAD")
        IgnoreLinkTableMaster = OldIgnore

        Dim PRT As Object = Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Table, PDF, "", True, "ASK", "")
        ' Nothing is printed when no printer is set up.
        If PRT Is Nothing Then Exit Sub
        PRT.PDoc.DocumentName = ClsB_Base.Global.Traduci("Stampa Scadenze Per Clienti")

        Dim wRow As String = ""
        wRow = wRow & ConvSSFixedLength(Traduci("Cod."), 5) & " "
        wRow = wRow & ConvSSFixedLength(Traduci("Cliente/Fornitore"), 22) & " "
        wRow = wRow & ConvSSFixedLength(Traduci("Data Scad."), 10) & " "
        wRow = wRow & ConvSSFixedLength(Traduci("Num. Fatt."), 10) & " "
        wRow = wRow & ConvSSFixedLength(Traduci("Data Fatt."), 10) & " "
        wRow = wRow & ConvSSFixedLength("Md", 2) & " "
        wRow = wRow & ConvSSFixedLength(Traduci("Banca Appoggio"), 20) & " "
        wRow = wRow & ConvSSFixedLength(Traduci("Div."), 4) & " "
        wRow = wRow & ConvSSFixedLength(Traduci("Importo"), 13, True) & " "
        wRow = wRow & ConvSSFixedLength(Traduci("Pagato"), 13, True) & " "
        wRow = wRow & ConvSSFixedLength(Traduci("Saldo"), 13, True) & " "
        PRT.AddRow(wRow, ClsB_Base.Printer.TypeOfRow.Header)

        Dim wSaldoClifor As Double = 0
        Dim wTOTSaldo As Double = 0
        Dim wLastClifor As String = ""
        Dim iDBR As New ClsB_Base.DBReader

        iDBR.Open("", Nothing, wSQL)
        Do While iDBR.Read

            Dim wClifor As String = Conv(iDBR.FieldValue("SC_CLIFOR"), VariantType.String)
            Dim wNome As String = Conv(iDBR.FieldValue("AN_RAGSOC"), VariantType.String)
            ' Codes are compared case-insensitively. On the first row the previous code is "", so
            ' StampaPerCliente_Totali prints nothing.
            If UCase(wClifor) <> UCase(wLastClifor) Then
                StampaPerCliente_Totali(PRT, wLastClifor, wSaldoClifor)
                wSaldoClifor = 0
            End If
            wLastClifor = wClifor

            Dim wDataScad As Date = Conv(iDBR.FieldValue("SC_DATASCAD"), VariantType.Date)
            Dim wTipoDoc As String = Conv(iDBR.FieldValue("SC_TIPODOC"), VariantType.String) + Conv(iDBR.FieldValue("SC_NUMDOC"), VariantType.String)
            Dim wDataDoc As Date = Conv(iDBR.FieldValue("SC_DATADOC"), VariantType.Date)
            Dim wValuta As String = Conv(iDBR.FieldValue("SC_VALUTA"), VariantType.String)
            Dim wModalita As String = Conv(iDBR.FieldValue("SC_MODALITA"), VariantType.String)
            Dim wBanca As String = Conv(iDBR.FieldValue("SC_BANCAAPP"), VariantType.String)
            Dim wImporto As Double = Conv(iDBR.FieldValue("SC_IMPORTO"), VariantType.Double)
            Dim wImportoPag As Double = Conv(iDBR.FieldValue("SC_IMPPAGATO"), VariantType.Double)
            ' Balance is amount minus paid, rounded; for example, 120.00 due with 50.00 paid
            ' prints 70.00.
            Dim wSaldo As Double = Arrotonda(wImporto - wImportoPag, GBL_ARROTONDAMENTO_EURO)

            Dim wRiga As String = ""

            wRiga = wRiga & ConvSSFixedLength(Conv(wClifor, VariantType.String), 5) & " "
            wRiga = wRiga & ConvSSFixedLength(Conv(wNome, VariantType.String), 22) & " "
            wRiga = wRiga & ConvSSFixedLength(Conv(wDataScad, VariantType.String), 10) & " "
            wRiga = wRiga & ConvSSFixedLength(Conv(wTipoDoc, VariantType.String), 10, True) & " "
            wRiga = wRiga & ConvSSFixedLength(Conv(wDataDoc, VariantType.String), 10) & " "
            wRiga = wRiga & ConvSSFixedLength(Conv(wModalita, VariantType.String), 2) & " "
            wRiga = wRiga & ConvSSFixedLength(Conv(wBanca, VariantType.String), 20) & " "
            wRiga = wRiga & ConvSSFixedLength(Conv(wValuta, VariantType.String), 4) & " "
            wRiga = wRiga & ConvNSFormat(wImporto, 2, 13) & " "
            wRiga = wRiga & ConvNSFormat(wImportoPag, 2, 13) & " "
            wRiga = wRiga & ConvNSFormat(wSaldo, 2, 13) & " "
            PRT.AddRow(wRiga)

            wSaldoClifor += wSaldo
            wTOTSaldo += wSaldo
        Loop
        iDBR.Close()
        iDBR = Nothing
        ' This prints the subtotal of the last customer, which the loop never reaches.
        StampaPerCliente_Totali(PRT, wLastClifor, wSaldoClifor)

        Dim wRow_TOT As String = ""
        ' 107 blank columns plus a 10-wide label put the 15-wide total under the balance column,
        ' the same layout StampaPerCliente_Totali uses.
        wRow_TOT = ConvSSFixedLength("", 107)
        wRow_TOT = wRow_TOT & ConvSSFixedLength(Traduci("TOTALE"), 10)
        wRow_TOT = wRow_TOT & ConvNSFormat(CDbl(Arrotonda(wTOTSaldo)), 2, 15) & " "
        PRT.AddRow(wRow_TOT)

        Try
            ' If printing fails, the error is logged and the method returns before the print log
            ' entry is created.
            Stampa_DbClassEseguiStampa(PRT, PDF, True)
        Catch ex As Exception
            Dim ErrStr As String = ""
            Dim wErrore As New Errore
            wErrore.ManagedInternalError("", "StampaPerCliente", ErrInt.Generic, _
                                         "Fallita stampa scadenze per clienti")
            Exit Sub
        End Try

        Dim PRTLog As New Log("Stampa Scadenze Per Clienti", Log.LogType.Stampa)

    End Sub
    ''' <summary>
    ''' An empty code prints nothing. Otherwise it prints a dash rule, the "Tot.Saldo" line with the
    ''' rounded balance, and a blank row.
    ''' </summary>
    Public Sub StampaPerCliente_Totali(ByRef Printer As Object, ByVal wClifor As String, ByVal wSaldo As Double)

        If wClifor = "" Then Exit Sub
        Dim wRow As String = ""
        wRow = ConvSSFixedLength("", 107)
        wRow = wRow & ConvSSFixedLength("", 10)
        wRow = wRow & "--------------- "
        Printer.AddRow(wRow)
        wRow = ConvSSFixedLength("", 107)
        wRow = wRow & ConvSSFixedLength(Traduci("Tot.Saldo"), 10)
        wRow = wRow & ConvNSFormat(CDbl(Arrotonda(wSaldo)), 2, 15) & " "
        Printer.AddRow(wRow)
        Printer.AddRow(" ")

    End Sub
    ''' <summary>
    ''' cWhereOut is appended directly after the joins. bATTIVE joins customer invoices FA_TFAT
    ''' through SC_RIFFATT, otherwise supplier invoices FF_TFAT through SC_RIFFATTFORN. Any
    ''' exception returns "".
    ''' </summary>
    Function WWW_Scadenze(ByVal cWhereOut As String, ByVal bATTIVE As Boolean) As String
        WWW_Scadenze = ""
        Try
            '------------------------------------------------------------
            Dim wStrSQL As String = ""
            wStrSQL = "SELECT SC_TIPO, SC_DATASCAD, SC_DATADOC, SC_TIPODOC, SC_NUMDOC, SC_CLIFOR, AN_ANAG.AN_RAGSOC, SC_VALUTA, SC_IMPORTO, SC_IMPPAGATO, (SC_IMPORTO - SC_IMPPAGATO) AS DAPAGARE, SC_MODALITA, TF_IMPONVAL, TF_IMPOSVAL, (TF_IMPONVAL + TF_IMPOSVAL) AS TOTFAT, SC_RIFFATT, SC_RIFFATTFORN, SC_NOTE FROM "
            Dim wJOIN As String = Table
            wJOIN = DBCreaJoin(wJOIN, "AN_ANAG", "SC_SCADENZIARIO.SC_CLIFOR = AN_ANAG.AN_COD")
            If bATTIVE Then
                wJOIN = DBCreaJoin(wJOIN, "FA_TFAT", "SC_SCADENZIARIO.SC_RIFFATT = FA_TFAT.TF_NUMERO")
            Else
                wJOIN = DBCreaJoin(wJOIN, "FF_TFAT", "SC_SCADENZIARIO.SC_RIFFATTFORN = FF_TFAT.TF_NUMERO")
            End If
            wStrSQL = wStrSQL & wJOIN

            Dim iSQL As String = cWhereOut
            '----
            Dim wStrSelect As String = wStrSQL & iSQL

            Dim wDBM As New ClsB_Base.DBMaster(Nothing, Nothing, wStrSelect)
            LoadListFields()
            ' Captions are keyed by column name. The SC_CLIFOR caption is removed and added again
            ' as "Codice", and captions are added for the joined and computed columns.
            Dim wRS As Collection = LoadGrid_DataSetString_GetHeader(wDBM.DS)
            wRS.Remove("SC_CLIFOR")
            wRS.Add("Codice", "SC_CLIFOR")
            wRS.Add("Cliente", "AN_RAGSOC")
            wRS.Add("Da Pagare", "DAPAGARE")
            wRS.Add("Imponibile Fattura", "TF_IMPONVAL")
            wRS.Add("Imposta Fattura", "TF_IMPOSVAL")
            wRS.Add("Totale Fattura", "TOTFAT")
            WWW_Scadenze = ConvDataSetToString(wDBM.DS, wRS)
            '----

            wDBM.Close()
            wDBM = Nothing
            '----------------------------------------------------------
        Catch ex As Exception

        End Try
    End Function

End Class
