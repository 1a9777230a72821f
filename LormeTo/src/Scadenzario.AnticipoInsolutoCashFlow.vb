' Handles three jobs on due dates (scadenze): registering an advance (anticipo), registering an
' unpaid item (insoluto), and building a cash-flow list for a WPF list view. There is also a
' direct SQL change of a due date. RegistraAnticipo may split the due date through DuplicaScadenza
' before saving it. RegistraInsoluto first sets WC_DataRegIns, then calls
' RegistraInsoluto_ScriviRecord, which writes a replacement due date and an accounting entry and
' returns the entry's progressive. That progressive is then written into this due date's
' description. CashFlow_Wpf later finds that description text and leaves the replaced inflow out
' of its running balance.
Option Strict Off
Option Explicit On

Imports ClsB_Base
Imports ClsB_BaseUC.WpfControlLibrary.Documento
Imports ClsB_BaseUC.WpfControlLibrary.Oggetto
Imports ClsB_BaseUC.WpfControlLibrary.Amleto
Imports ClsB_BaseUC.WpfControlLibrary
Imports ClsB_BaseUC.MaskedTextBoxNew
Imports ClsB_BaseUC.Tree

Partial Public Class Scadenzario
    Inherits ClsB_Base.DBClass


    'BANCAAPP puntamento a CliForCC
    ''' <summary>
    ''' Returns 0 or Salva's code on success, 3 for a zero advance and 212 on any exception. An
    ''' advance above Importo is capped at Importo. With Importo 1000 and an advance of 300, this
    ''' due date becomes 300 fully paid and a new one holds 700.
    ''' </summary>
    Public Function RegistraAnticipo(ByVal ContoAnticipo As String, ByVal DataRegAnticipo As Date, ByVal ImportoAnticipo As Double) As Long
        ' Holds Salva's return code, which becomes the result only when no exception is raised.
        Dim lErr As Long
        Dim ImportoNS As Double 'Importo della scadenza nuova
        Dim s As String

        lErr = 0
        RegistraAnticipo = 0

        Try
            ' The zero check returns before any field of this due date is touched.
            If ImportoAnticipo = 0 Then
                RegistraAnticipo = 3
                Exit Function
            Else
                'Valorizzo conto anticipo
                If ImportoAnticipo > Me.Importo Then ImportoAnticipo = Me.Importo
                ' Because of the cap above, any advance at or above Importo takes this branch.
                ' Here the bank account is left unchanged; only the partial branch moves it to
                ' ContoAnticipo.
                If ImportoAnticipo = Me.Importo Then
                    'Se ho pagato tutto la Scad rimane cosi' com'e'
                    Me.ImportoPagato = ImportoAnticipo
                Else
                    'Pag. parziale, chiudo la Scad. e ne creo una nuova col SALDO
                    ImportoNS = Arrotonda(Me.Importo - ImportoAnticipo)
                    ' If rounding brings the remainder to zero, no new due date is created, but
                    ' the description, account and amount below are still rewritten.
                    If ImportoNS > 0 Then
                        ' Runs before DescriPagam, ContoCorrente and Importo are changed, so the
                        ' copy takes the original description and account of this due date.
                        Me.DuplicaScadenza(ImportoNS)
                    End If

                    s = Me.DescriPagam
                    ' Keeps only the first 20 characters of the old description, then appends the
                    ' remainder and the currency code. There is no space between "Scad." and the
                    ' amount.
                    s = Conv(Mid(s, 1, 20)) + " Segue altra Scad." + Conv(ImportoNS) + " " + Conv(Me.Valuta)
                    Me.DescriPagam = s
                    ' Only the paid part moves to the advance account; the remainder due date
                    ' keeps the original account it was copied with.
                    Me.ContoCorrente = ContoAnticipo
                    Me.Importo = ImportoAnticipo
                    Me.ImportoPagato = ImportoAnticipo
                End If
                Me.DataEffPag = DataRegAnticipo

                ' Salva(True) writes the changed fields; its code is returned as the result.
                lErr = Me.Salva(True)
            End If

        Catch ex As Exception
            ' This also covers failures inside DuplicaScadenza or Salva. A remainder due date that
            ' was already saved is not removed.
            RegistraAnticipo = 212
            Exit Function
        End Try
        RegistraAnticipo = lErr
    End Function
    ''' <summary>
    ''' Records that a receivable Ri.Ba. due date came back unpaid. It writes a replacement due date
    ''' and a contra entry, then marks this due date with the entry's progressive. It returns 3 when
    ''' a check fails, 212 on an exception, and otherwise Salva's code.
    ''' </summary>
    Public Function RegistraInsoluto(ByVal DataRegIns As Date) As Long
        Dim lErr As Long
        Dim IDRifInsoluto As Long

        lErr = 0
        RegistraInsoluto = 0

        Try
            'Controlli preliminari Se Già registrato errore
            If Me._Chiave.Tipo <> ("0") Then
                RegistraInsoluto = 3 ', "Operazione non Valida per Scadenze Passive."
                Exit Function
            ElseIf Me.Modalita <> ("RB") Then
                RegistraInsoluto = 3 ', "Operazione Valida solo per modalita' Ri.Ba. e Cambiali."
                Exit Function
            ElseIf Arrotonda(Me.ImportoPagato) < Arrotonda(Me.Importo) Then
                RegistraInsoluto = 3 ', "Ho la possibilita' di Registrare: l'Insoluto dopo che ho ricevuto notifica che il Ri.Ba. non andato a buon fine. Ma la scadenza indica ancora che hai un s"
                Exit Function
            Else
                ' RegistraInsoluto_ScriviRecord reads WC_DataRegIns for its dates, so it is set
                ' before the call.
                Me.WC_DataRegIns = DataRegIns
                'Rifaccio esattamente la scadenza
                IDRifInsoluto = RegistraInsoluto_ScriviRecord()

                ' Keeps 46 characters, then adds the tag. CashFlow_Wpf searches for the text
                ' "Segue Insoluto" to zero this row's inflow, so changing the tag also changes the
                ' cash-flow totals.
                Dim s As String = Me.DescriPagam
                s = Conv(Mid(s, 1, 46)) + " Segue Insoluto (ID#" + CStr(IDRifInsoluto) + ")"
                Me.DescriPagam = s
                lErr = Me.Salva(True)

            End If

        Catch ex As Exception
            RegistraInsoluto = 212
            Exit Function
        End Try
        RegistraInsoluto = lErr
    End Function
    ''' <summary>
    ''' Returns the progressive of the accounting entry it creates. It relies on WC_DataRegIns
    ''' already being set for the entry dates and the default partita date.
    ''' </summary>
    Private Function RegistraInsoluto_ScriviRecord() As Long
        Dim NewDescrPagam As String = "Rif.Insoluto del " + Conv(Me._Chiave.DataScad)
        Dim scLaNuova As Scadenzario
        Dim ChiaveInsoluto As New Scadenzario_Chiave
        Dim NumPartitaDaMovCont As New GEA_Numero_Esterno
        Dim cConto As String
        Dim oAnag As Anag
        Dim oMovCont As MovimentoContabilita
        Dim oMovContGrid As MovimentiContabilita_Riga
        Dim cContoCliente As String
        Dim RetProgMastro As Long

        ChiaveInsoluto = Me._Chiave


        ' Moves the due date forward one day at a time until the key is free. For example, with a
        ' due date on the 10th and the 11th already taken, the replacement lands on the 12th. The
        ' other key parts stay the same.
        Do
            ChiaveInsoluto.DataScad = ChiaveInsoluto.DataScad.AddDays(1)
            scLaNuova = New Scadenzario(ChiaveInsoluto, Me)
        Loop While scLaNuova.Exist = True

        'PROPONGO SOLO I VALORI DELLA SCADENZA RIFERIMENTO (IMPORTO,TESTO MEMO ECC.)
        scLaNuova.RifFatt = Me.RifFatt
        scLaNuova.RifFattForn = Me.RifFattForn
        scLaNuova.RifProvvigioni = Me.RifProvvigioni
        scLaNuova.RifMovCont = 0
        ' Because of the "RD" mode, calling RegistraInsoluto on the replacement due date itself
        ' returns 3 at the Ri.Ba. check.
        scLaNuova.Modalita = "RD" 'Forza vecchia modalita' di insoluto prima RC cambiali.
        scLaNuova.Importo = Me.Importo
        ' The replacement starts fully open for the whole original amount, which is what the cash
        ' flow then counts as the inflow.
        scLaNuova.ImportoPagato = 0
        scLaNuova.Cambio = Me.Cambio
        scLaNuova.BANCAAPP = Me.BANCAAPP
        'Devo scrivere che è la ri-proposizione di una scadenza 
        scLaNuova.DescriPagam = NewDescrPagam

        scLaNuova.Progetto = Me.Progetto
        scLaNuova.Note = Me.Note
        scLaNuova.ContoCorrente = Me.ContoCorrente
        scLaNuova.Presentato = False 'Presentazione Banche
        scLaNuova.IVAxCassa = False
        scLaNuova.SplitPayment = False
        ' Salva's return code is not checked; the accounting entry below is written either way.
        scLaNuova.Salva(True)


        'PROPONGO SOLO I VALORI DELLA SCADENZA RIFERIMENTO (IMPORTO,TESTO MEMO ECC.)
        NumPartitaDaMovCont.Serie = ""
        NumPartitaDaMovCont.Numero = 0
        NumPartitaDaMovCont.Ext = ""
        NumPartitaDaMovCont.Data = Me.WC_DataRegIns

        If Me.RifFattForn > 0 Then
            Dim oFatt As New FatturaFornitore(Me.RifFattForn)
            NumPartitaDaMovCont = oFatt.Num_Partita
        End If

        If Me.RifFatt > 0 Then
            Dim oFatt As New FatturaClienti(Me.RifFatt)
            NumPartitaDaMovCont = oFatt.Num_Partita
        End If

        ' Cash account by default. When a bank account is set, the bank ledger prefix is joined
        ' with the account code.
        cConto = GetGBL_CONTOCASSA()
        If Me.ContoCorrente <> "" Then
            cConto = GetGBL_MASTROBANCHE() & Me.ContoCorrente
        End If

        oAnag = GetAnag(Me._Chiave.CliFor)
        cContoCliente = oAnag.ContoCliente
        oMovCont = Nothing
        oMovContGrid = New MovimentiContabilita_Riga
        'Write the Head of the new Entry (TESTATA 1)
        RetProgMastro = LeggiScriviTabellaProgressivi("TA_PRGEST", "MC")
        oMovCont = New MovimentoContabilita(RetProgMastro, True, Nothing, Me)
        oMovCont.Causale = GetGBL_CAUSCONT_INSOLUTO()
        oMovCont.DataComp = Me.WC_DataRegIns
        oMovCont.DataReg = Me.WC_DataRegIns
        oMovCont.NumDoc.Serie = Me._Chiave.TipoDoc
        oMovCont.NumDoc.Numero = Me._Chiave.NumDoc
        oMovCont.NumDoc.Data = Me._Chiave.DataDoc
        oMovCont.NumDoc.Ext = ""
        oMovCont.NumProt.Serie = ""
        oMovCont.NumProt.Numero = 0
        oMovCont.NumProt.Data = Me.WC_DataRegIns
        oMovCont.NumProt.Ext = ""

        ' Starts the entry with no rows, so only the rows added below are saved.
        ClearCollection(oMovCont.MovimentiContabilita_Righe)

        'da qui iniziano le righe cliente
        'iniziano le righe cliente (solo se non c'e' importo di part doppia in Dare e' in Avere)
        oMovContGrid.SetDefault()
        oMovContGrid.CodPC = cContoCliente
        oMovContGrid.Controp = cConto
        oMovContGrid.ImpDare = Me.Importo
        oMovContGrid.Descri = NewDescrPagam
        oMovContGrid.Num_Partita = NumPartitaDaMovCont
        oMovCont.MovimentiContabilita_Righe.Add(oMovContGrid)

        ' The commission row is debited to the bank-fees account. It uses DescriPagam before
        ' RegistraInsoluto adds its tag, because that change happens after this function returns.
        If Me.Commissioni > 0 Then
            oMovContGrid.SetDefault()
            oMovContGrid.CodPC = GetGBL_CONTOSPESECOMMISSIONIBANCA()
            oMovContGrid.Controp = cConto
            oMovContGrid.ImpDare = Me.Commissioni
            oMovContGrid.Descri = Me.DescriPagam
            oMovContGrid.Num_Partita = NumPartitaDaMovCont
            oMovCont.MovimentiContabilita_Righe.Add(oMovContGrid)
        End If

        oMovContGrid.SetDefault()
        oMovContGrid.CodPC = cConto
        oMovContGrid.Controp = cContoCliente
        oMovContGrid.ImpAvere = Me.Importo
        ' The credit row balances the debits. With Importo 1000 and Commissioni 5, the debits are
        ' 1000 and 5, and the bank or cash account is credited 1005.
        If Me.Commissioni > 0 Then oMovContGrid.ImpAvere = Me.Importo + Me.Commissioni
        oMovContGrid.Num_Partita = NumPartitaDaMovCont
        oMovCont.MovimentiContabilita_Righe.Add(oMovContGrid)

        oMovCont.Salva(True, Nothing, Nothing, 0, True)

        ' The caller writes this value into the "ID#" tag of the original due date.
        RegistraInsoluto_ScriviRecord = RetProgMastro


    End Function
    ''' <summary>
    ''' Creates the remainder due date on the next free date, using the same search as the insoluto
    ''' record. Unlike that record, it keeps Modalita, IVAxCassa and SplitPayment. The result is
    ''' never assigned, so it returns 0.
    ''' </summary>
    Private Function DuplicaScadenza(ByVal ImportoNS As Double) As Long

        Dim scLaNuova As Scadenzario
        Dim ChiaveNuovaScad As New Scadenzario_Chiave

        ChiaveNuovaScad = Me._Chiave

        Do
            ChiaveNuovaScad.DataScad = ChiaveNuovaScad.DataScad.AddDays(1)
            scLaNuova = New Scadenzario(ChiaveNuovaScad, Me)
        Loop While scLaNuova.Exist = True
        scLaNuova.RifFatt = Me.RifFatt
        scLaNuova.RifFattForn = Me.RifFattForn
        scLaNuova.RifMovCont = 0
        scLaNuova.RifProvvigioni = Me.RifProvvigioni
        scLaNuova.Modalita = Me.Modalita
        scLaNuova.Importo = ImportoNS
        scLaNuova.ImportoPagato = 0
        scLaNuova.Cambio = Me.Cambio
        scLaNuova.BANCAAPP = Me.BANCAAPP
        scLaNuova.DescriPagam = Me.DescriPagam
        scLaNuova.Progetto = Me.Progetto
        scLaNuova.Note = Me.Note
        scLaNuova.ContoCorrente = Me.ContoCorrente
        scLaNuova.Presentato = False 'Presentazione Banche
        scLaNuova.IVAxCassa = Me.IVAxCassa
        scLaNuova.SplitPayment = Me.SplitPayment
        scLaNuova.Salva(True)

    End Function

    ''' <summary>
    ''' Fills the list view with one row per due date from the query and carries a running euro
    ''' balance from SaldoIniziale. Rows dated before VisualizzaDal still change the balance but are
    ''' not shown.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub CashFlow_Wpf(ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, ByVal cWHERE As String, ByVal VisualizzaDal As Date, Optional ByVal SaldoIniziale As Double = 0)
        Dim oRow As DataRow
        Dim cStrSQL As String, oLog As Log
        Dim cTmpDataScad As Date, cTmpDataEffPag As Date, cTmpTipoDoc As String, nTmpNumDoc As Long, dTmpDataDoc As Date
        Dim cTmpDescrPagam As String, cTmpContoCorr As String, cTmpContoCorrDescr As String, cTmpCliFor As String, cTmpCliForDescr As String, cTmpModalita As String, cTmpValuta As String
        Dim cTmpImporto As Double, SaldoCC As Double
        Dim EntrataEURO As Double, UscitaEURO As Double, EntrataVal As Double, UscitaVal As Double, SaldoEURO As Double
        Dim ImPagato As Boolean
        Dim bEntrate As Boolean
        Dim cSaldoAP As String
        Dim oCC As ContoCorrente

        ' cWHERE is appended verbatim after the join, so it can carry both the filter and the
        ' ordering. The running balance follows whatever order the rows come back in.
        cStrSQL = "SELECT " & Table & ".*, AN_ANAG.AN_RAGSOC FROM " & Table
        cStrSQL = cStrSQL & " INNER JOIN AN_ANAG ON AN_ANAG.AN_COD = " & Table & ".SC_CLIFOR "
        cStrSQL = cStrSQL & " " & cWHERE
        Try
            UC_ListWiew.SetControl()

            UC_ListWiew.AddColumn("DataEffPag", 90, "Data Pag.", GetType(DateTime))
            UC_ListWiew.AddColumn("DataScad", 90, "Data Scad.", GetType(DateTime))

            UC_ListWiew.AddColumn("Descrizione", 200, "Descrizione", GetType(String))

            UC_ListWiew.AddColumn("ContoCorr", 40, "Conto Corrente", GetType(String))
            UC_ListWiew.AddColumn("ContoCorr_D", 60, "Banca/Cassa", GetType(String))
            UC_ListWiew.AddColumn("CliFor", 60, "C/F", GetType(String))
            UC_ListWiew.AddColumn("CliFor_D", 60, "Cliente/Fornitore", GetType(String))

            UC_ListWiew.AddColumn("EntrateEUR", 90, "Entrate in Euro", GetType(Double), , , , , "{0:n2}")
            UC_ListWiew.AddColumn("UsciteEUR", 90, "Uscite in Euro", GetType(Double), , , , , "{0:n2}")
            UC_ListWiew.AddColumn("SaldoEUR", 90, "Saldo in Euro", GetType(Double), , , , , "{0:n2}")

            ' Columns with width 0 are hidden data columns. SaldoAP only drives the trigger below,
            ' which colours a row light coral when its value is "P".
            UC_ListWiew.AddColumn("SaldoAP", 0, "SaldoAP", GetType(String))
            UC_ListWiew.AddColumn("Pagato", 40, "Pagato", GetType(Boolean))

            UC_ListWiew.AddColumn("Modalita", 40, "Modalità", GetType(String))
            UC_ListWiew.AddColumn("Divisa", 50, "Divisa", GetType(String))
            UC_ListWiew.AddColumn("Entrate", 90, "Entrate", GetType(Double), , , , , "{0:n2}")
            UC_ListWiew.AddColumn("Uscite", 90, "Uscite", GetType(Double), , , , , "{0:n2}")
            UC_ListWiew.AddColumn("TIPODOC", 0, "TIPODOC", GetType(String))
            UC_ListWiew.AddColumn("NUMDOC", 0, "NUMDOC", GetType(Long))
            UC_ListWiew.AddColumn("DATADOC", 0, "DATADOC", GetType(DateTime))
            UC_ListWiew.AddColumn("IsATTIVA", 0, "IsATTIVA", GetType(Integer))
            UC_ListWiew.AddRowDataTrigger("SaldoAP", "P", System.Windows.Media.Colors.LightCoral, Nothing, True)

            SaldoCC = Conv(SaldoIniziale, VariantType.Double)

            Dim oRDr As DBReader = Nothing
            Try

                ' Caches bank names by account code. Reading a missing key throws, and the catch
                ' then loads the account and stores its name. If that load also fails, the
                ' description stays "Cassa".
                Dim oColCC As New Collection
                ClearCollection(oColCC)
                oRDr = New DBReader()
                oRDr.Open("", , cStrSQL, , )
                Do While oRDr.Read
                    cTmpDataScad = Conv(oRDr.FieldValue("SC_DATASCAD"), VariantType.Date)
                    cTmpDataEffPag = Conv(oRDr.FieldValue("SC_DATAEFFPAG"), VariantType.Date)
                    cTmpTipoDoc = Conv(oRDr.FieldValue("SC_TIPODOC"), VariantType.String)
                    nTmpNumDoc = Conv(oRDr.FieldValue("SC_NUMDOC"), VariantType.Long)
                    dTmpDataDoc = Conv(oRDr.FieldValue("SC_DATADOC"), VariantType.Date)
                    cTmpDescrPagam = Conv(oRDr.FieldValue("SC_DESCRIPAGAM"), VariantType.String)
                    ' The "#D#" marker is stripped before display and before the "Segue Insoluto"
                    ' check below.
                    cTmpDescrPagam = cTmpDescrPagam.Replace("#D#", "")
                    ' An empty description with a document number becomes a reference to the
                    ' document type, number and date.
                    If cTmpDescrPagam = "" Then
                        If nTmpNumDoc > 0 Then
                            cTmpDescrPagam = "Rif.Doc." + Conv(oRDr.FieldValue("SC_TIPODOC")) + Conv(oRDr.FieldValue("SC_NUMDOC")) + " del " + Conv(oRDr.FieldValue("SC_DATADOC"), VariantType.String)
                        End If
                    End If

                    cTmpContoCorr = Conv(oRDr.FieldValue("SC_CONTOCORRENTE"), VariantType.String)
                    cTmpContoCorrDescr = "Cassa"
                    If cTmpContoCorr <> "" Then
                        Try
                            cTmpContoCorrDescr = oColCC(cTmpContoCorr)
                        Catch ex As Exception
                            Try
                                oCC = GetContoCorrente(cTmpContoCorr)
                                oColCC.Add(oCC.CC.Banca, cTmpContoCorr)
                                cTmpContoCorrDescr = oCC.CC.Banca
                            Catch exCC As Exception

                            End Try
                        End Try
                    End If
                    cTmpCliFor = Conv(oRDr.FieldValue("SC_CLIFOR"), VariantType.String)
                    cTmpCliForDescr = Conv(oRDr.FieldValue("AN_ANAG.AN_RAGSOC"), VariantType.String)
                    cTmpModalita = Conv(oRDr.FieldValue("SC_MODALITA"), VariantType.String)
                    cTmpImporto = Conv(oRDr.FieldValue("SC_IMPORTO"), VariantType.Double)
                    ImPagato = False
                    ' A row counts as paid once the paid amount reaches the amount; an overpayment
                    ' also counts.
                    If cTmpImporto <= Conv(oRDr.FieldValue("SC_IMPPAGATO"), VariantType.Double) Then ImPagato = True
                    bEntrate = True 'Scad Attive
                    EntrataEURO = 0
                    UscitaEURO = 0
                    EntrataVal = 0
                    UscitaVal = 0
                    SaldoEURO = 0
                    ' SC_TIPO 0 fills the inflow columns; any other value fills the outflow
                    ' columns.
                    If Conv(oRDr.FieldValue("SC_TIPO"), VariantType.Integer) = 0 Then
                        bEntrate = True
                        EntrataVal = Arrotonda(Conv(cTmpImporto, VariantType.Double), GBL_ARROTONDAMENTO_EURO)
                        EntrataEURO = EntrataVal
                    Else
                        bEntrate = False 'Scad Passive
                        UscitaVal = Arrotonda(Conv(cTmpImporto, VariantType.Double), GBL_ARROTONDAMENTO_EURO)
                        UscitaEURO = UscitaVal
                    End If
                    ' An unpaid original gives no inflow. The same amount then appears once,
                    ' through the replacement due date that carries the same Importo.
                    If InStr(cTmpDescrPagam, "Segue Insoluto") > 0 Then
                        EntrataVal = 0
                        EntrataEURO = 0
                    End If

                    cTmpValuta = Conv(oRDr.FieldValue("SC_VALUTA"), VariantType.String)
                    ' The euro columns divide by the currency's Cambio, while Entrate and Uscite
                    ' keep the original currency. For example, 1100 with Cambio 1.1 gives 1000
                    ' euro.
                    If cTmpValuta <> GetGBL_EURO() Then
                        Dim Val As Valuta
                        Val = GetValuta(cTmpValuta)
                        EntrataEURO = Arrotonda(EntrataVal / Val.Cambio, GBL_ARROTONDAMENTO_EURO)
                        UscitaEURO = Arrotonda(UscitaVal / Val.Cambio, GBL_ARROTONDAMENTO_EURO)
                    End If

                    ' Each row carries the balance forward. Starting from 500, an inflow of 200
                    ' gives 700; a following outflow of 900 gives -200, which is marked "P".
                    SaldoEURO = Arrotonda(SaldoCC + EntrataEURO - UscitaEURO, GBL_ARROTONDAMENTO_EURO)
                    SaldoCC = SaldoEURO
                    cSaldoAP = "A" 'Indico se ho '"F" soldi delle attività ( A) o sto' in passivo 
                    If SaldoEURO < 0 Then cSaldoAP = "P"

                    ' The filter uses the payment date, not the due date, and it is applied after
                    ' the balance update, so hidden rows still shift later balances.
                    If cTmpDataEffPag >= VisualizzaDal Then
                        oRow = UC_ListWiew.table.NewRow
                        'Valorizzo le colonne
                        oRow("IsAttiva") = Conv(bEntrate, VariantType.Integer)
                        oRow("TIPODOC") = Conv(cTmpTipoDoc)
                        oRow("NUMDOC") = Conv(nTmpNumDoc, VariantType.Long)
                        oRow("DATADOC") = Conv(dTmpDataDoc, VariantType.Date)


                        oRow("DataEffPag") = Conv(cTmpDataEffPag, VariantType.Date)
                        oRow("DataScad") = Conv(cTmpDataScad, VariantType.Date)
                        oRow("Descrizione") = Conv(cTmpDescrPagam)
                        oRow("ContoCorr") = Conv(cTmpContoCorr)
                        oRow("ContoCorr_D") = Conv(cTmpContoCorrDescr)
                        oRow("CliFor") = Conv(cTmpCliFor)
                        oRow("CliFor_D") = Conv(cTmpCliForDescr)
                        oRow("EntrateEUR") = Conv(EntrataEURO, VariantType.Double)
                        oRow("UsciteEUR") = Conv(UscitaEURO, VariantType.Double)
                        oRow("SaldoEUR") = Conv(SaldoEURO, VariantType.Double)
                        oRow("SaldoAP") = Conv(cSaldoAP)
                        oRow("Pagato") = Conv(ImPagato, VariantType.Boolean)
                        oRow("Modalita") = Conv(cTmpModalita)
                        oRow("Divisa") = Conv(cTmpValuta)
                        oRow("Entrate") = Conv(EntrataVal, VariantType.Double)
                        oRow("Uscite") = Conv(UscitaVal, VariantType.Double)
                        UC_ListWiew.table.Rows.Add(oRow)
                    End If
                Loop
                oRDr.Close()
                oRDr = Nothing
            Catch ex As Exception
                ' A read error stops the list at the rows already added. The outer catch swallows
                ' any other error, and the view is still made visible and the load is logged.
                If oRDr IsNot Nothing Then oRDr.Close()
            End Try
        Catch ex As Exception
        End Try
        UC_ListWiew.Visibility = System.Windows.Visibility.Visible
        oLog = New Log("Caricata ListView CashFlow. Oggetto " & Me.GetType.ToString, Log.LogType.Info)

    End Sub
    ''' <summary>
    ''' Moves this due date to NewDate with an UPDATE matched on the full key. The in-memory key is
    ''' not changed, so this object still holds the old date afterwards.
    ''' </summary>
    Public Function CambioDataScad(ByVal NewDate As Date) As Long
        ' ------------------------------------------------------------
        ' PROCEDURE     : CAMBIO DATA SCAD.
        ' ------------------------------------------------------------
        Dim cStrSQL As String

        ' The result stays 3 when building or running the statement throws; otherwise it is
        ' whatever ExecuteSQL returns.
        CambioDataScad = 3
        Try
            'Rimetto data Scad precedente dale info dal record in modifica
            cStrSQL = "UPDATE " & Me.Table _
                & " SET SC_DATASCAD = " & CSQL(NewDate, ConvSQL.Data) & " "
            cStrSQL = cStrSQL & " WHERE SC_TIPO = " & CSQL(Me._Chiave.Tipo, ConvSQL.Intero) & " "
            cStrSQL = cStrSQL & " AND SC_CLIFOR = " & CSQL(Me._Chiave.CliFor, ConvSQL.Stringa) & " "
            cStrSQL = cStrSQL & " AND SC_DATASCAD = " & CSQL(Me._Chiave.DataScad, ConvSQL.Data) & " "
            cStrSQL = cStrSQL & " AND SC_TIPODOC = " & CSQL(Me._Chiave.TipoDoc, ConvSQL.Stringa) & " "
            cStrSQL = cStrSQL & " AND SC_NUMDOC = " & CSQL(Me._Chiave.NumDoc, ConvSQL.Lungo) & " "
            cStrSQL = cStrSQL & " AND SC_DATADOC = " & CSQL(Me._Chiave.DataDoc, ConvSQL.Data) & " "

            CambioDataScad = ExecuteSQL(cStrSQL, , , , )
        Catch ex As Exception

        End Try

    End Function

End Class
