' Saves an order document: it builds the FROM clause that joins the order table to its lookup
' tables, fills and normalises header fields before writing, validates the header and each detail
' row, and recomputes status and totals after the rows are stored. Salva drives the sequence: it
' checks the premium row limit, applies a forced number, runs Salva_Start, optionally saves rows
' and writes totals, files the client/supplier attachment in GED, and ends with Salva_Stop. Errors
' build up in DBCLASS_ULTERR through SommaErrore and validation messages in
' ValidateOnError/ValidateError. The duplicate-row collection cKARTQTA is reset when row 1 is
' validated, so rows are expected to be validated in order starting at 1.
Imports ClsB_Base

Partial Public Class OrdineClienti
    Inherits Documenti

#Region "Table_Details"

#End Region

#Region "Variabili Decodifiche"

#End Region

    ''' <summary>
    ''' Starts from the bare order table name and passes the growing string through
    ''' ComponiFromJoin_TestLinkTable_Master once per lookup table, each time with the column
    ''' equality that links the two tables.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim SCriteri As String
        SCriteri = Table
        SCriteri = ComponiFromJoin_TestLinkTable_Master(SCriteri, "AN_ANAG", Table & ".TO_CLIFAT = AN_ANAG.AN_COD")
        SCriteri = ComponiFromJoin_TestLinkTable_Master(SCriteri, "TA_CAUSALE", Table & ".TO_CAUSALE = TA_CAUSALE.TA_COD")
        SCriteri = ComponiFromJoin_TestLinkTable_Master(SCriteri, "TA_PROGETTI", Table & ".TO_PROGETTO = TA_PROGETTI.TA_COD")
        SCriteri = ComponiFromJoin_TestLinkTable_Master(SCriteri, "TA_ESENZ", Table & ".TO_ESENZ = TA_ESENZ.TA_COD")
        SCriteri = ComponiFromJoin_TestLinkTable_Master(SCriteri, "TA_PAGAM", Table & ".TO_PAGAM = TA_PAGAM.TA_COD")
        SCriteri = ComponiFromJoin_TestLinkTable_Master(SCriteri, "TA_TIPOORDINE", Table & ".TO_TIPO = TA_TIPOORDINE.TA_COD")

        ' The vehicle table is joined only when the autofficine option is on, matching on the
        ' plate that Salva_SettaProprietaClasse stores upper-cased and without spaces.
        If GetGBL_AUTOFFICINE() Then
            SCriteri = ComponiFromJoin_TestLinkTable_Master(SCriteri, "MA_AUTOMOBILI", Table & ".TO_CLERK_TARGA = MA_AUTOMOBILI.MA_TARGA")
        End If

        ' The FROM keyword is added only after all joins are composed, so the helper always
        ' receives a plain table expression.
        SCriteri = "FROM " & SCriteri
        ComponiFromJoin = SCriteri
    End Function

    ''' <summary>
    ''' Runs through Documenti.Salva_Start before writing. A successful run reaches End Function
    ''' without a Return, so it yields the Integer default 0. The only explicit failure is
    ''' DbCommandFailed, when no internal number can be obtained.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        'Function invocata da Documenti.Salva_Start

        If W_Numero = 0 Then
            ' AssegnaProgr takes the next value of the "OR" counter; a result still at 0
            ' afterwards means the counter could not be read or written.
            W_Numero = AssegnaProgr()
        End If

        If W_Numero = 0 Then
            Return ErrInt.DbCommandFailed
        End If

        ' The plate is upper-cased and all spaces are removed, so " ab 12 cd" is stored as
        ' "AB12CD".
        CLERK_TARGA = UCase(CLERK_TARGA)
        CLERK_TARGA = CLERK_TARGA.Replace(" ", "")

        Me.AllineamentoCapZIP()

        ' Both delivery dates are raised to the document date when earlier, so a delivery can
        ' never precede the order.
        If Me.DataCons < Me.Num_Es.Data Then Me.DataCons = Me.Num_Es.Data
        If Me.DataRCons < Me.Num_Es.Data Then Me.DataRCons = Me.Num_Es.Data

        ' For an already paid or offset payment, Valorizza runs first so that TotOrd is current,
        ' and the whole total is then recorded as the advance paid.
        If Me.Pagam = GetGBL_PAGAM_PAGATO() Or Me.Pagam = GetGBL_PAGAM_ACOMPENSAZIONE() Then
            Valorizza()
            Me.AnticipoPagato = TotOrd
        End If

        ' A document number is assigned only while it is still 0, so re-saving an existing order
        ' keeps its number. The series comes from the order type.
        If Me.Num_Es.Numero = 0 Then
            Dim TipoO As TipoOrdine = GetTipoOrd(Me.TipoDocumento)
            Me.Num_Es.Serie = Conv(TipoO.Serie, VariantType.String)

            Select Case Me.TipoDocumento
                ' Purchase and sales proposals are not given the internal number here and keep 0,
                ' unless the series branch below assigns one.
                Case GetGBL_TIPOORDINE_PROPOSTAORDINEACQUISTO(), GetGBL_TIPOORDINE_PROPOSTAORDINEVENDITA()
                    'Preventivazione di ordine
                Case Else
                    Me.Num_Es.Numero = W_Numero
            End Select

            ' When the type has a series, the number comes from a separate yearly counter keyed
            ' "Q" plus the series. For series "A" the key is "QA" with the year of the document
            ' date, and this overrides W_Numero.
            If Me.Num_Es.Serie <> "" Then
                Dim SerieProvv As String = ""
                SerieProvv = "Q" & Num_Es.Serie
                Me.Num_Es.Numero = LeggiScriviTabellaProgressivi("TA_PRGEST", SerieProvv, True, Year(Me.Num_Es.Data), 0)
            End If
        End If

        '******Set Operatore e  data*****
        Me.Operatore = ClsB_Base.Global.GetSiglaOperatore()
        ' The operator and the last-modified time are stamped on every save, new or existing.
        Me.DataUltMod = Now

    End Function

    ''' <summary>
    ''' ValidaDocumenti runs the shared document checks first. No check returns early, so every
    ''' check runs and the result depends only on ValidateOnError at the end.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""

        ValidaDocumenti()

        If Conv(Me.Magaz, VariantType.String) = "" Then ErroreValidazione("Magazzino mancante")
        ' Document dates before 1 January 2001 are rejected as invalid.
        If Me.Num_Es.Data < Conv("01/01/2001", VariantType.Date) Then ErroreValidazione("Data Documento non valida")

        ' Customer-side documents require a customer record; other documents take the supplier
        ' branch below.
        If IsCliente() Then
            If Me.CliForFat = "" Then
                ErroreValidazione("Cliente mancante")
            Else
                Dim okCliFor As AnagRead = GetAnagRead(Me.CliForFat)
                'NON DO + L'ERRORE ALTRIMENTI NON RIESCO + A FARE L'ORDINE DI ACQUISTO CON SOLO L'INGRESSO MERCI
                If okCliFor.Cliente = False Then
                    ' A record that is not a customer is accepted only when its code equals the
                    ' configured warehouse code, which is the deposit-warehouse case.
                    If Me.CliForFat <> GetGBL_MAGAZ() Then
                        ErroreValidazione("Cliente non valido (l'anagrafica selezionata non risulta essere cliente)")
                    Else
                        'Caso magazzino di deposito
                    End If
                End If
                If okCliFor.NONATTIVO Then
                    ErroreValidazione("Anagrafica Cliente/Fornitore non Attiva")
                End If

                ' The risk and insolvency flags are reported through the same ErroreValidazione
                ' call as the blocking errors above.
                If okCliFor.RISCHIO Then 'WARNING
                    ErroreValidazione("Cliente a rischio insolvenza")
                End If
                If okCliFor.INSOLVENTE Then 'WARNING
                    ErroreValidazione("Cliente insolvente")
                End If
            End If
        Else
            ' The supplier branch checks only the supplier flag and the inactive flag, not risk or
            ' insolvency.
            If Me.CliForFat = "" Then
                ErroreValidazione("Fornitore mancante")
            Else
                Dim okCliFor As AnagRead = GetAnagRead(Me.CliForFat)
                If okCliFor.Fornitore = False Then
                    ErroreValidazione("Fornitore non valido (l'anagrafica selezionata non risulta essere fornitore)")
                End If
                If okCliFor.NONATTIVO Then
                    ErroreValidazione("Anagrafica Cliente/Fornitore non Attiva")
                End If
            End If
        End If

        ' Failure returns NoValidate; otherwise the function falls through and returns 0.
        If ValidateOnError Then
            Return ErrInt.NoValidate
        Else

        End If

    End Function

    'Validazione dettagli documento
    Protected Overrides Function Salva_ValidaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer
        ' Validates one detail row of the table named in Tabella. Riga is the 1-based row
        ' position, and CurrentObject is the row itself or Nothing.
        ValidateOnError = False
        ValidateError = ""

        Me.CurrentTableDatails = Tabella

        ' Row 1 clears the duplicate keys gathered for the previous pass. For a company name
        ' matching either hard-coded pattern, non-admin users do not get the duplicate message.
        If Riga = 1 Then
            ClearCollection(cKARTQTA)

            bVisuaDoppio_KARTQTA = True
            If InStr(UCase(ClsB_Base.Global.COMPANY_NAME), "MOVINLOG") > 0 Or InStr(UCase(ClsB_Base.Global.COMPANY_NAME), "MOVIN'LOG") > 0 Then 'Azienda di prova
                If ClsB_Base.Global.GBLUSER_ADMIN = False Then
                    bVisuaDoppio_KARTQTA = False
                End If
            End If
        End If


        Select Case Me.CurrentTableDatails
            Case Table_Details_Righe
                Dim cRiga As OrdiniCliente_Riga = CType(CurrentObject, OrdiniCliente_Riga)

                ' When no object is passed, the row is read from OrdiniCliente_Righe by position.
                If CurrentObject Is Nothing And Riga > 0 Then
                    cRiga = OrdiniCliente_Righe.Item(Riga)
                End If

                '**Nota su articolo nonattivo
                If InStr(cRiga.Prodotto.Note, CONST_NONATTIVO) > 0 Then ErroreValidazione("Articolo non Attivo")

                'VERIFICO CHE NON CI SIANO DOPPIONI SE DISTINTABASE
                If GetGBL_DISTINTABASE() Or GetGBL_VARIANTI = True Then
                    ' The duplicate check applies only to ordinary orders and only to rows with
                    ' nothing delivered yet. Its key joins the article, ordered quantity, lot and
                    ' delivery date (formatted by ConvD_AAAAMMGG) with semicolons.
                    If Me.TipoDocumento = GetGBL_TIPOORDINE_ORDINE() Then
                        If Conv(cRiga.QtaCons.Qta, VariantType.Single) = 0 Then
                            Dim StrArticoloLotto As String = Conv(cRiga.Prodotto.Art, VariantType.String) & ";" & Conv(cRiga.Prodotto.Qta.Qta, VariantType.String) & ";" & Conv(cRiga.Prodotto.Lotto, VariantType.String) & ";" & ConvD_AAAAMMGG(cRiga.DataPCons, False)
                            ' Collection.Add throws on an existing key, so Contains is tested
                            ' first; the first row with a given key is stored and each later match
                            ' triggers the message.
                            If cKARTQTA.Contains(StrArticoloLotto) = False Then
                                cKARTQTA.Add(StrArticoloLotto, StrArticoloLotto)
                            Else
                                If bVisuaDoppio_KARTQTA = True Then
                                    ErroreValidazione(Traduci("Codice Articolo ", GlobalLanguage.Corrente) & " : " & Conv(cRiga.Prodotto.Art, VariantType.String) & " (" & Conv(cRiga.Prodotto.DescrArt, VariantType.String) & ")" & vbCrLf & _
                                                      Traduci("L'ordine potrebbe contenere più righe dello stesso articolo con la stessa quantità, lotto e data di consegna", GlobalLanguage.Corrente) & vbCrLf & _
                                                      Traduci("Se si usa il Piano Produzione non sarà possibile inserire automaticamente la quantità in lavorazione/pronta", GlobalLanguage.Corrente))
                                End If
                            End If
                        End If
                    End If
                End If

                'VERIFICO CHE SE ARTICOLO TAGLIE E/O COLORI la griglia sia inserita
                If Gea.GetGBL_TAGLIECOLORI() Then
                    ' When the size/colour text Qta_TC equals the plain quantity (for example 12
                    ' and "12"), the grid was probably never filled. A converted order looks like
                    ' this, so the article is checked for a size/colour grid.
                    Dim Qta As Double = Conv(cRiga.Prodotto.Qta.Qta, VariantType.Double)
                    If Conv(Qta, VariantType.Double) > 0 Then
                        If Conv(cRiga.Prodotto.Qta.Qta_TC, VariantType.String) = CStr(Qta) Then 'in caso di conversione di un ordine
                            Dim Art As String = Conv(cRiga.Prodotto.Art, VariantType.String)
                            Dim mMaga As New Maga(Art)
                            If mMaga.HasTaglieColori Then
                                ErroreValidazione("La griglia Quantità potrebbe non essere stata caricata")
                            End If
                        End If
                    End If
                End If
            Case Else
                'Controlli particolari Tabelle aggiuntive
        End Select

        ' Same outcome rule as the header validation: NoValidate on error, otherwise 0.
        If ValidateOnError Then
            Return ErrInt.NoValidate
        Else

        End If


    End Function

#Region "PROGRESSIVI, NUMEROAZIONE"

    ''' <summary>
    ''' Reads and advances the "OR" counter, stores it in W_Numero and returns it. The caller then
    ''' compares W_Numero to 0.
    ''' </summary>
    Private Function AssegnaProgr() As String
        W_Numero = LeggiScriviTabellaProgressivi("TA_PRGEST", "OR", True)
        Return W_Numero
    End Function

#End Region

    ''' <summary>
    ''' Returns True when at least one row has size/colour codes. With bSOLOTEST the return value
    ''' only reports this and the rows are left unchanged.
    ''' </summary>
    Public Function ConvertiTC_Cod1044(Optional bSOLOTEST As Boolean = False) As Boolean
        ConvertiTC_Cod1044 = False
        If GetGBL_TAGLIECOLORI() And GetGBL_TAGLIECOLORI_COD1044() Then
            Dim OrdiniCliente_Righe1044 As New Collection
            For Each RigaO As OrdiniCliente_Riga In OrdiniCliente_Righe
                ' An empty code string keeps the row as it is. Otherwise the string holds one line
                ' per code, read as article;quantity;delivered.
                Dim CODIfici_1044 As String = GEAQTA_GetQta1044(RigaO.Prodotto.Art, RigaO.Prodotto.Qta, RigaO.QtaCons)
                If Conv(CODIfici_1044, VariantType.String) = "" Then
                    OrdiniCliente_Righe1044.Add(RigaO)
                Else
                    ConvertiTC_Cod1044 = True
                    Dim nRighe As Integer = NRigheCampoMemo(CODIfici_1044)
                    For i As Integer = 1 To nRighe
                        Try
                            Dim RigheRec As String = RigaCampoMemo(CODIfici_1044, i)
                            Dim Art As String = ""
                            ' For each line, RigaO's article, quantities and remaining quantity
                            ' are overwritten from that line and RigaO is added to the new
                            ' collection. A line that throws is skipped silently.
                            RigaO.Prodotto.Art = Conv(CampoMemoRigaColonna(RigheRec, 1, 1, ";"), VariantType.String)
                            Try
                                ' The description is padded to 40 characters, then 4 characters of
                                ' the article from position 11 and from position 14 are appended.
                                ' A failure leaves the old description.
                                RigaO.Prodotto.DescrArt = ConvSSFixedLength(RigaO.Prodotto.DescrArt, 40) & "-" & ConvSSFixedLength(Mid(RigaO.Prodotto.Art, 11, 4), 4) & "-" & ConvSSFixedLength(Mid(RigaO.Prodotto.Art, 14, 4), 4)
                            Catch ex As Exception
                            End Try
                            RigaO.Prodotto.Qta.Qta = Conv(CampoMemoRigaColonna(RigheRec, 1, 2, ";"), VariantType.Single)
                            RigaO.Prodotto.Qta.Qta_TC = Conv(RigaO.Prodotto.Qta.Qta, VariantType.String)
                            RigaO.QtaCons.Qta = Conv(CampoMemoRigaColonna(RigheRec, 1, 3, ";"), VariantType.Single)
                            RigaO.QtaCons.Qta_TC = Conv(RigaO.QtaCons.Qta, VariantType.String)

                            ' The remaining quantity is the ordered quantity minus the delivered
                            ' quantity, computed by GEAQTA_Sottrae on the new values.
                            RigaO.QtaRim = GEAQTA_Sottrae(RigaO.Prodotto.Qta, RigaO.QtaCons)

                            ' Processing, ready and committed quantities are reset to 0 in both
                            ' numeric and text form.
                            RigaO.QtaLan.Qta = 0
                            RigaO.QtaLan.Qta_TC = "0"
                            RigaO.QtaPro.Qta = 0
                            RigaO.QtaPro.Qta_TC = "0"
                            RigaO.QtaImp.Qta = 0
                            RigaO.QtaImp.Qta_TC = "0"

                            OrdiniCliente_Righe1044.Add(RigaO)
                        Catch ex As Exception

                        End Try

                    Next
                End If
            Next
            ' The rebuilt collection replaces the order rows only outside test mode.
            If bSOLOTEST = False Then OrdiniCliente_Righe = OrdiniCliente_Righe1044
        End If

    End Function

    ''' <summary>
    ''' NumInp forces the document number when non-zero. SaveDetails also saves the rows and the
    ''' recomputed totals. The result is whatever Salva_Stop returns for the accumulated error.
    ''' </summary>
    Public Function Salva(Optional NoVerify As Boolean = True,
                            Optional DBM As ClsB_Base.DBMaster = Nothing,
                            Optional LabelValidate As Object = Nothing,
                            Optional NumInp As Long = 0,
                            Optional SaveDetails As Boolean = False) As Integer

        ' Without the premium version an order with more than one row is refused: the message is
        ' raised, the vendor page is opened and 213 is returned before anything is written.
        If Not GeaPRM.IsPremiumVersion(False, False, "OrdiniClienti_Salva") Then
            If OrdiniCliente_Righe.Count > 1 Then
                ValidateOnError = False
                ValidateError = ""
                ErroreValidazione("Funzioni Premium non Attive (max 1 riga)" & vbCrLf & vbCrLf & _
                                  "Attiva Premium Pack (funzioni + servizio di assistenza) a partire da 75 Euro/Anno")
                ClsB_Base.Global.ExecuteWinCmd(VENDOR_SITE_SERVICES & "#ASSANN")
                Return 213
            End If
        End If

        If NumInp <> 0 Then W_Numero = NumInp

        GetTipoDocumento_Desc()

        If Gea.GetGBL_TAGLIECOLORI() And Gea.GetGBL_TAGLIECOLORI_COD1044() Then
        End If

        ' The global order counter grows only for documents not yet stored, and this happens
        ' before the save itself.
        If Me.Exist = False Then Gea.GBL_TOTALI_NUMORD = Gea.GBL_TOTALI_NUMORD + 1

        Salva_Start(NoVerify, DBM, LabelValidate)

        ' The totals pass runs only when the rows saved without error, because it reads the
        ' in-memory rows and writes to the header.
        If SaveDetails Then
            Me.DBCLASS_ULTERR = SommaErrore(Me.DBCLASS_ULTERR, Me.SaveOrdiniCliente_Righe(NumInp))
            If Me.DBCLASS_ULTERR = 0 Then
                ValorizzaESalvaTotali(True)
            End If
        End If

        ' After a clean save, an existing client/supplier file is copied into the GED archive
        ' under a key built from its file name. The archive entry is marked active for customer
        ' documents.
        Try
            If Me.DBCLASS_ULTERR = 0 Then
                If GetGBL_GED() Then
                    If ClsB_Base.IO.IOExist(Me.NomeFileCliFor) Then
                        Dim mGED_Documenti As New GED_Documenti(Me.GetGEDKey(ClsB_Base.IO.IOFileProperty_Name(Me.NomeFileCliFor)), Me)
                        ClsB_Base.IO.IOFileCopy(Me.NomeFileCliFor, mGED_Documenti.GetFileName(""), True)
                        mGED_Documenti.NumDoc.Numero = Me.W_Numero
                        mGED_Documenti.NumDoc.Data = Me.Num_Es.Data
                        mGED_Documenti.CliFor = Me.CliForFat
                        If Me.IsCliente Then
                            mGED_Documenti.Attivo = True
                        Else
                            mGED_Documenti.Attivo = False
                        End If
                        mGED_Documenti.Note = ""
                        mGED_Documenti.Salva(True)
                    End If
                End If
            End If
        Catch ex As Exception
            Dim StrErrore As String = "File Cliente/Fornitore non salvato in GED"
            Dim mErrore As New ClsB_Base.Errore
            ' A failure here is reported as internal error 212 and does not change DBCLASS_ULTERR,
            ' so the order save still counts as successful.
            mErrore.ManagedInternalError(NomePagina, Me.GetType.ToString, 212, StrErrore, Me.Error_LabelValidate, False)
        End Try

        Return Salva_Stop(Me.DBCLASS_ULTERR)

    End Function

    ''' <summary>
    ''' Recomputes the header totals and the evasion, ready and in-progress flags from the rows, and
    ''' writes them with two UPDATE statements only when EseguiUPDATE is True. With no rows, Evaso
    ''' and bPronto stay True.
    ''' </summary>
    Private Sub ValorizzaESalvaTotali(Optional ByVal EseguiUPDATE As Boolean = False)
        TotOrd = 0
        TotOrd_Impon = 0
        TotOrd_IVA = 0
        TotOrd_PiuSpese = 0
        TotOrd_ImponLordo = 0

        Dim bInLavorazione As Boolean = False
        Dim bPronto As Boolean = True
        Evaso = True

        Dim CollectionRecExtra As New Collection
        ClearCollection(CollectionRecExtra)

        Try
            If OrdiniCliente_Righe.Count > 0 Then
                ' Any row with less delivered than ordered clears Evaso, and any row with less
                ' ready than ordered clears bPronto. Any quantity in processing sets
                ' bInLavorazione.
                For Each RigaO As OrdiniCliente_Riga In OrdiniCliente_Righe
                    'Gestisce evaso e confronta date
                    If RigaO.QtaCons.Qta < RigaO.Prodotto.Qta.Qta Then Evaso = False
                    If RigaO.QtaPro.Qta < RigaO.Prodotto.Qta.Qta Then bPronto = False
                    If RigaO.QtaLan.Qta > 0 Then bInLavorazione = True


                    'Carica Collection FatturaCliente_RigaRec c.ss per calcolo totali
                    Dim CRec As New FattureCliente_Riga
                    ' Each order row is copied into an invoice-row object so that the shared VAT
                    ' routine can total it. Omaggio is forced off, so every row counts.
                    CRec.SetDefault()
                    CRec.Prodotto = RigaO.Prodotto
                    CRec.Prodotto.Iva.Omaggio = False
                    'Calcola importo riga
                    CRec.Prodotto.Importo = CalcolaImporto(RigaO.Prodotto.Pre, RigaO.Prodotto.Qta.Qta, 0)
                    CollectionRecExtra.Add(CRec)

                    'Calc Imp Lordo
                    TotOrd_ImponLordo = TotOrd_ImponLordo + RigaO.Prodotto.Pre.Prezzo * RigaO.Prodotto.Qta.Qta
                Next
            End If
        Catch ex As Exception

        End Try

        'UPDATE TABELLA ORDINI
        If EseguiUPDATE Then
            Try

                ' The first UPDATE writes the evasion flag and, when applicable, the status and
                ' evasion date, using the primary-key WHERE clause.
                Dim strSQL As String = "UPDATE " & Me.Table & " SET " & _
                               "TO_EVASO = " & ClsB_Base.DBFunct.CSQL(Me.Evaso, ClsB_Base.ConvSQL.cBoolean)

                ' A suspended order keeps its status. Otherwise, with automatic status, the
                ' priority is evaded, then ready, then in progress; when none applies the status
                ' is unchanged.
                If Me.Stato <> Gea.GBL_STATOORDINE_SOSPESO Then
                    If GBL_STATOORDINE_AUTOMATICO Then
                        If Me.Evaso Then
                            strSQL = strSQL & ", " & "TO_STATO = " & ClsB_Base.DBFunct.CSQL(GBL_STATOORDINE_EVASO, ClsB_Base.ConvSQL.cString, False)
                        ElseIf bPronto Then
                            strSQL = strSQL & ", " & "TO_STATO = " & ClsB_Base.DBFunct.CSQL(GBL_STATOORDINE_PRONTO, ClsB_Base.ConvSQL.cString, False)
                        ElseIf bInLavorazione Then
                            strSQL = strSQL & ", " & "TO_STATO = " & ClsB_Base.DBFunct.CSQL(GBL_STATOORDINE_INLAVORAZIONE, ClsB_Base.ConvSQL.cString, False)
                        End If
                    End If
                End If

                ' An order that is not evaded gets the sentinel evasion date. An evaded order
                ' whose current evasion date has a year before 2000 gets today's date, and a valid
                ' existing date is kept.
                If Not Me.Evaso Then
                    strSQL = strSQL & ", " & "TO_DATA_EVASIONE = " & ClsB_Base.DBFunct.CSQL(#1/1/1901#, ClsB_Base.ConvSQL.cDate, False)
                Else
                    If Me.DataEvasione.Year < 2000 Then
                        strSQL = strSQL & ", " & "TO_DATA_EVASIONE = " & ClsB_Base.DBFunct.CSQL(Now.Date, ClsB_Base.ConvSQL.cDate, False)
                    End If
                End If

                strSQL = strSQL & " " & Me.GeneraWherePK(False)
                ' SommaErrore adds this statement's result to earlier errors instead of replacing
                ' them.
                Me.DBCLASS_ULTERR = SommaErrore(Me.DBCLASS_ULTERR, DBFunct.ExecuteSQL(strSQL, Me.DBC_Command, "", Me.DBC_CN))
            Catch ex As Exception

            End Try
        End If

        'UPDATE TABELLA ORDINI TOTALI IN EURO
        'Calcolo Imponbile Iva Tot
        Dim Imp_Spare As Double = 0
        Try
            ' Transport, assembly, collection and packing charges are summed into one extra amount
            ' passed to the VAT calculation.
            Imp_Spare = Imp_Spare + Conv(Me.SpTrasp, VariantType.Double)
            Imp_Spare = Imp_Spare + Conv(Me.SpMontaggio, VariantType.Double)
            Imp_Spare = Imp_Spare + Conv(Me.SpIncasso, VariantType.Double)
            Imp_Spare = Imp_Spare + Conv(Me.SpImb, VariantType.Double)

            Dim OLD_OnlyImpon As Boolean = True
            ' Supplier orders and supplier quotes call CalcolaIva with OLD_OnlyImpon False; every
            ' other type passes True.
            Select Case Me.W_Tipo
                Case GEA_TipoDocumento.OrdineFornitori, GEA_TipoDocumento.PreventivoFornitori
                    OLD_OnlyImpon = False
                Case Else

            End Select

            Dim CliFor As Anag = Gea.GetAnag(Me.CliForFat)
            Dim StrIva As String = Gea.CalcolaIva(OLD_OnlyImpon, Me.CliForFat, Imp_Spare, CollectionRecExtra, "IMPORTI", Conv(Me.Iva.Esenz, VariantType.String), CliFor, True, Conv(Me.Iva.PercIVA, VariantType.Single))
            TotOrd_Impon = Conv(RigaCampoMemo(StrIva, 1), VariantType.Double)
            TotOrd_IVA = Conv(RigaCampoMemo(StrIva, 2), VariantType.Double)
            TotOrd = Conv(RigaCampoMemo(StrIva, 3), VariantType.Double)

            'INSERIRE QUI VOCI EVENTUALMENTE NON TASSABILI * LA % PER SOMMARE PER L'IMPONIBILE (SE NECESSARIE IN PREVENTIVO / ORDINE
            TotOrd_PiuSpese = TotOrd_Impon

            If EseguiUPDATE Then
                ' The values are stored once as computed and once converted by ConvertiValutaEuro
                ' with the order currency.
                Dim TOTOrd_Impon_EURO As Double = TotOrd_Impon
                Dim TOTOrd_IVA_EURO As Double = TotOrd_IVA
                Dim TOTOrd_Impon_LIRE As Double = Gea.ConvertiValutaEuro(TOTOrd_Impon_EURO, Me.Valuta)
                Dim TOTOrd_IVA_LIRE As Double = Gea.ConvertiValutaEuro(TOTOrd_IVA_EURO, Me.Valuta)

                ' The previous error state is kept so that the message is raised only when this
                ' update introduced the failure.
                Dim OLD_DBCLASS_ULTERR As Long = Me.DBCLASS_ULTERR
                Dim strSQL As String = "UPDATE " & Me.Table & " SET " & _
                               "TO_IMPONVAL = " & ClsB_Base.DBFunct.CSQL(TOTOrd_Impon_EURO, ClsB_Base.ConvSQL.cDouble) & ", " & _
                               "TO_IMPOSVAL = " & ClsB_Base.DBFunct.CSQL(TOTOrd_IVA_EURO, ClsB_Base.ConvSQL.cDouble) & ", "
                strSQL = strSQL & "TO_IMPONLIRE = " & ClsB_Base.DBFunct.CSQL(TOTOrd_Impon_LIRE, ClsB_Base.ConvSQL.cDouble) & ", " & _
                               "TO_IMPOSLIRE = " & ClsB_Base.DBFunct.CSQL(TOTOrd_IVA_LIRE, ClsB_Base.ConvSQL.cDouble)
                ' This update selects the row by TO_NUMERO alone, while the first update uses
                ' GeneraWherePK.
                strSQL = strSQL & " WHERE TO_NUMERO = " & ClsB_Base.DBFunct.CSQL(Me.W_Numero, ClsB_Base.ConvSQL.cLong, False)

                Me.DBCLASS_ULTERR = SommaErrore(Me.DBCLASS_ULTERR, DBFunct.ExecuteSQL(strSQL, Me.DBC_Command, "", Me.DBC_CN))
                If Me.DBCLASS_ULTERR > 0 Then
                    If OLD_DBCLASS_ULTERR = 0 Then
                        Me.ErroreValidazione("Totali Documento non salvati. Il database potrebbe essere danneggiato.")
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Holds the taxable amount set by ValorizzaESalvaTotali, and 0 when that routine has not run.
    ''' </summary>
    Public Function GetTotOrd_PiuSpese() As Double
        Return TotOrd_PiuSpese
    End Function

End Class
