' A dialog for viewing, editing, inserting or deleting a single payment deadline record,
' identified by the key passed to the constructor; the record is active or passive depending on
' that key's Tipo. The constructor wires the menu bars and fills the combos. Loaded then runs
' AssociaControlliKey and AssociaControlli in SetFormControls mode, which fills the controls and
' sets ClsScad. OK runs the same two methods in SaveFormControlsOnClass mode, so one list of
' bindings serves both loading and saving. The Funzioni menu actions each build a fresh
' Scadenzario from KeyScad, and on success close the window with DialogResult True so the caller
' can reload.
Imports ClsB_base.Global
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports ClsB_Base.GlobForm
Imports ClsB_Base.Form
Imports ClsB_Base
Imports ClsB_Base.GlobalF35
Imports ClsB_BaseUC
Imports LormeTo
Imports LormeTo.Gea
Imports GarroNor

Public Class ScadenzaWindow

    ''' <summary>
    ''' Key of the record being edited; in insert mode AssociaControlliKey overwrites its fields
    ''' from the key controls before saving or deleting.
    ''' </summary>
    Private KeyScad As LormeTo.Scadenzario_Chiave
    Private IsInsert As Boolean
    ''' <summary>
    ''' Set only by AssociaControlli and EliminaRecord, so it stays Nothing until Loaded has run;
    ''' StampaBollettino relies on that order.
    ''' </summary>
    Private ClsScad As LormeTo.Scadenzario

    Public Sub New(ByVal iKeyScad As LormeTo.Scadenzario_Chiave, ByVal iIsInsert As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.KeyScad = iKeyScad
        Me.IsInsert = iIsInsert
        ' Both menu bars route Save and Exit to the same handlers, so the OK logic lives only in
        ' btnOk_Click.
        SetWindow(Me, "Gestione Scadenza", True)

        GeaForm.VerificaCodiceIdentificazione()

        UC_MenuBar.SetControl(IsInsert, New LormeTo.Scadenzario, , Nothing, , True)
        AddHandler Me.UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler Me.UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler Me.UC_MenuBar.FDelete, AddressOf Me.EliminaRecord

        UC_MenuBarPopup.SetControl(, , )
        AddHandler Me.UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler Me.UC_MenuBarPopup.FExit, AddressOf btnCancel_Click
        '----------------------------------------------
        LabelTipo.Text = "ATTIVA"
        ' LabelTipo must be set before CreaBarraMenu runs, because that method reads the label
        ' text to decide whether to offer the bulletin print entry.
        If KeyScad.Tipo = GEA_TipoScadenze.Passive Then LabelTipo.Text = "PASSIVA"

        CreaBarraMenu()

        UC_DI_DataScad.EvidenziaScadenza = True

        ' The payment movement reference is only displayed; AssociaControlli loads it but never
        ' writes it back.
        TextRifMovCont.IsEnabled = False '25767

        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag)
        ' Picking a customer or supplier copies that party's bank details into the bank fields
        ' through CodCliforChanged.
        AddHandler LinkTableCliFor.CodChanged, AddressOf CodCliforChanged

        Gea.SetComboBox_Divisa(ComboDivisa)
        Gea.SetComboBox_Modalita(ComboModalita)
        Gea.SetComboBox_Progetto(ComboProgetto)
        Gea.SetComboBox_ContoCorrente(ComboContoCorrente)

        ' ABI, CAB and account fields stay locked until GestioneABICABCC unlocks them.
        PanelABICABCC.IsEnabled = False


        ' The cash-basis VAT panel starts hidden; MostraImpostaIVAxCassa shows it once either
        ' related checkbox is checked, which can happen while the controls are being loaded.
        PanelIVAxCassa.Visibility = Windows.Visibility.Collapsed
        BtnInsCreaIvaxCassa.ToolTip = Traduci("Ripartizione IVA x Cassa (In Euro)")
        textIVAxCassa_Imponibile.IsEnabled = False
        textIVAxCassa_Imposta.IsEnabled = False
        textIVAxCassa_Note.IsEnabled = False
        textIVAxCassa_Note.Visibility = Windows.Visibility.Collapsed

        ' When editing, the key fields are locked, so AssociaControlliKey leaves the key unchanged
        ' on save.
        If iIsInsert = False Then
            PanelKey.IsEnabled = False
        End If

        ' Without write permission the popup OK button is hidden; CreaBarraMenu applies the same
        ' check to the Funzioni menu.
        If IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.Scrittura) = False Then
            UC_MenuBarPopup.BtnOK.Visibility = Windows.Visibility.Collapsed
        End If


    End Sub

    Private Sub SCAD12GS_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Key controls are filled first, then the record fields; AssociaControlli reloads ClsScad
        ' from KeyScad and also registers it with the menu bar.
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.SetFormControls)
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.SetFormControls)

    End Sub


    ''' <summary>
    ''' Overwrites all six bank fields with the party's stored bank data, but only when the party
    ''' exists; an unknown code leaves the current values in place.
    ''' </summary>
    Public Sub CodCliforChanged(Cod As String, DR As DataRow)
        Dim objAnag As LormeTo.Anag
        objAnag = Gea.GetAnag(Cod)
        If objAnag.Exist Then
            TextBanca.Text = objAnag.BANCAAPP.Banca
            TextABI.Text = objAnag.BANCAAPP.Abi
            TextCAB.Text = objAnag.BANCAAPP.Cab
            TextCC.Text = objAnag.BANCAAPP.NumCC
            TextIBAN.Text = objAnag.BANCAAPP.IBAN
            TextBIC.Text = objAnag.BANCAAPP.BIC
        End If
    End Sub

    ''' <summary>
    ''' Marks the deadline as fully paid by copying the amount into the paid field and checking
    ''' Chiusa, which is the state the btnOk_Click check accepts.
    ''' </summary>
    Private Sub BtnPagato_Click(sender As Object, e As RoutedEventArgs)

        Me.TextImportoPagato.Text = Me.TextImporto.Text
        Me.CheckChiusa.IsChecked = True

    End Sub

    Private Sub BtnRicBanca_Click(sender As Object, e As RoutedEventArgs) Handles BtnRicBanca.Click
        ' DoEvents lets the wait cursor paint before the possibly slow bank lookup.
        Me.Cursor = Cursors.Wait
        DoEvents()

        Dim Banca As String
        Banca = ALRINO.RicercaBancaFromIBAN(TextIBAN.Text, "")

        ' An empty lookup result keeps whatever bank name is already typed.
        If Banca <> "" Then TextBanca.Text = Banca

        Me.Cursor = Nothing
    End Sub

    Public Sub CreaBarraMenu()

        ' In insert mode there is no stored record for these actions to work on, so no Funzioni
        ' menu is built.
        If IsInsert = True Then Exit Sub

        If ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.Scrittura) Then '12754
            Dim MI As MenuItem
            MI = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing)
            MI.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Cambio Data Scadenza", New RoutedEventHandler(Sub() CambiaDataScadenza())))
            MI.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Cambio Rif. ID Fattura", New RoutedEventHandler(Sub() CambiaRifFatt())))
            MI.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Ripartizione IVA x Cassa (In Euro)", New RoutedEventHandler(Sub() GestioneIvaxCassa()))) '32704
            MI.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Gestione Abi, Cab e Conto Corrente", AddressOf GestioneABICABCC)) '34365
            MI.Items.Add(New Separator)
            MI.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Registra Anticipo", New RoutedEventHandler(Sub() Call RegistraAnticipo()))) '46464
            MI.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Registra Insoluto", New RoutedEventHandler(Sub() Call RegistraInsoluto())))
            ' Bulletin printing is offered only for active deadlines; StampaBollettino then checks
            ' the payment method.
            If LabelTipo.Text = "ATTIVA" Then MI.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Stampa Bollettino", New RoutedEventHandler(Sub() Call StampaBollettino())))
            MI.Items.Add(New Separator)
            MI.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Gestione Fattura", AddressOf GestFatt, "MelviRo.png"))

            MI.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Gestione Movimento Contabile di Pagamento", AddressOf GestMovCont, "SelnoMex.png"))
            UC_MenuBar.AddMenu(MI)


        End If

    End Sub

    ''' <summary>
    ''' Only unlocks the legacy ABI, CAB and account fields after the notice; their values are saved
    ''' through the normal OK path.
    ''' </summary>
    Public Sub GestioneABICABCC(ByVal sender As Object, ByVal e As System.EventArgs)
        Messaggio(Traduci("I valori ABI, CAB e Conto Corrente non sono più usati ma mantenuti solo come storico") & vbCrLf & Traduci("Questi valori sono contenuti nel codice IBAN che è l'unico che deve essere valorizzato per la gestione dei flussi CBI e SEPA"))
        Me.PanelABICABCC.IsEnabled = True
    End Sub

    Public Sub CambiaDataScadenza()
        Dim NuovaData As String
        Dim DT As Date

        ' The input box starts with the current due date; cancelling or clearing it returns an
        ' empty string and nothing happens.
        NuovaData = GlobalF35.Wpf_InputBox("Inserire la nuova data", , Conv(Me.UC_DI_DataScad.DateValue, VariantType.String))

        If NuovaData <> "" Then
            DT = Conv(NuovaData, VariantType.Date)

            ' Any date with a year before 2000 is refused, for example 15/03/1999.
            If DT.Year < 2000 Then
                Messaggio("Inserire una data valida")
                Exit Sub
            End If

            Dim objScad As New LormeTo.Scadenzario(KeyScad)

            ' A zero return counts as success and closes the window; any other value shows the
            ' possible-duplicate message and leaves the window open.
            If objScad.CambioDataScad(DT) = 0 Then
                Me.DialogResult = True
            Else

                Messaggio("Modifica non consentita. Potrebbe essere già presente una registrazione con gli stessi valori") '32207

            End If
        End If
    End Sub

    Public Sub RegistraAnticipo()
        Dim strData As String
        Dim dtData As Date

        ' Flow: registration date, then a current account chosen from TA_CONTOCORRENTE through the
        ' search form, then the paid amount, defaulting to 0.
        strData = GlobalF35.Wpf_InputBox("Inserire data di registrazione dell'anticipo", , Conv(Now.Date, VariantType.String))

        If strData <> "" Then
            dtData = CType(Conv(strData, VariantType.Date), Date)

            If dtData.Year < 2000 Then
                Messaggio("Inserire una data valida")
                Exit Sub
            End If

            Dim strCtp, strCtpDescr, strNewCodice As String
            Dim dblImporto As Double
            strCtp = "TA_CONTOCORRENTE"
            strCtpDescr = "TA_COD"
            Dim Descr As String = "TA_BANCA"
            Dim WhereCondition As String = ""
            Dim filterString As String = ""
            Dim Message As String = "Selezionare il Conto Corrente d'Appoggio"
            Dim ComboCommand As String = ""

            strNewCodice = ClsB_Base.GlobForm.LoadSearchForm(strCtp, strCtpDescr, Descr, WhereCondition, filterString, Message, ComboCommand)

            ' The amount text is converted straight to Double; the code does not check it or the
            ' chosen account before calling RegistraAnticipo.
            dblImporto = Conv(ClsB_Base.GlobalF35.Wpf_InputBox("Inserire l'importo pagato", , Conv(0, VariantType.String)), VariantType.Double)

            Dim objScad As New LormeTo.Scadenzario(KeyScad)

            Dim IDMovCont As Long

            IDMovCont = objScad.RegistraAnticipo(strNewCodice, dtData, dblImporto)

            ' A return of 212 is shown as a failed registration; every other value is treated as a
            ' movement ID and closes the window.
            If IDMovCont = 212 Then

                Dim Msg As String

                Msg = ""
                Msg = Msg & Traduci("Registrazione non Riuscita") & vbCrLf

                Messaggio(Msg)

            Else

                Me.DialogResult = True

            End If

        End If

    End Sub

    Public Sub RegistraInsoluto()
        Dim strData As String
        Dim dtData As Date

        strData = GlobalF35.Wpf_InputBox("Inserire data di registrazione dell'insoluto", , Conv(Now.Date, VariantType.String))

        If strData <> "" Then
            dtData = CType(Conv(strData, VariantType.Date), Date)

            If dtData.Year < 2000 Then
                Messaggio("Inserire una data valida")
                Exit Sub
            End If


            Dim objScad As New LormeTo.Scadenzario(KeyScad)

            Dim Ris As Long

            ' Registers an unpaid return on the deadline dated dtData, with no account or amount
            ' prompt.
            Ris = objScad.RegistraInsoluto(dtData)

            ' Return 3 means the deadline is not a paid active Ri.Ba., as the message says; 212
            ' means failure; any other value closes the window.
            If Ris = 3 Then

                Dim Msg As String

                Msg = ""
                Msg = Msg & "Questa operazione è consentita solo per Ri.Ba. Attive già Pagate." & vbCrLf
                Msg = Msg & "Registrazione Insoluto non consentita." & vbCrLf

                Messaggio(Msg)

            ElseIf Ris = 212 Then
                Dim Msg As String

                Msg = ""
                Msg = Msg & "Registrazione non Riuscita." & vbCrLf

                Messaggio(Msg)

            Else

                Me.DialogResult = True

            End If

        End If

    End Sub

    Public Sub StampaBollettino()
        ' Only the first two characters of the payment method code choose the bulletin type, so
        ' any code starting with "BP" prints a postal bulletin and any starting with "MV" a MAV.
        Select Case Mid(Form.GetComboBox_Value(ComboModalita), 1, 2)
            Case "BP"

                ' Prints from ClsScad as it was loaded or last saved, not from unsaved edits in
                ' the controls.
                ClsScad.Stampa_BollettinoPostale()

            Case "MV"
                ClsScad.Stampa_BollettinoMAV()

            Case Else
                Dim Msg As String

                Msg = "La stampa è possibile solo per Bollettini Postali e MAV" & vbCrLf
                Messaggio(Msg)
        End Select

    End Sub

    Public Sub CambiaRifFatt()
        Dim NuovoCodFatt As String


        ' The current reference is offered as the default; an empty answer cancels.
        NuovoCodFatt = GlobalF35.Wpf_InputBox("Inserire il Rif.ID", , Conv(Me.TextRifFatt.Text, VariantType.String))

        If Conv(NuovoCodFatt, VariantType.String) = "" Then
            Exit Sub
        End If

        Dim IDFattInserito As Long
        ' Non-numeric input such as "12A" is rejected before any invoice lookup.
        If Not Long.TryParse(NuovoCodFatt, IDFattInserito) Then
            Messaggio("Inserire un Rif.ID valido")
            Exit Sub
        End If

        Dim objFatt As Object

        ' Passive deadlines look up supplier invoices, active ones customer invoices, matching the
        ' field chosen in AssociaControlli.
        If KeyScad.Tipo = GEA_TipoScadenze.Passive Then

            objFatt = New LormeTo.FatturaFornitore(CLng(NuovoCodFatt))

        Else
            objFatt = New LormeTo.FatturaClienti(CLng(NuovoCodFatt))

        End If

        If objFatt.Exist Then
            ' Only the textbox changes; the new reference is stored when the user saves with OK.
            Me.TextRifFatt.Text = NuovoCodFatt
        Else
            Messaggio("Nessuna registrazione trovata")
        End If


    End Sub

    Public Sub ModKey()
        PanelKey.IsEnabled = True

    End Sub

    Public Sub AssociaControlliKey(ByVal Direction As ClsB_Base.Global.GlobalIOMode)
        ' On load the key controls are always filled; on save or delete they are read back only in
        ' insert mode, since in edit mode the key panel is locked.
        If Direction = ClsB_Base.Global.GlobalIOMode.SetFormControls Or IsInsert = True Then
            Dim objScad As New LormeTo.Scadenzario(KeyScad)

            ' Sets the key list defaults before the bindings run.
            objScad.SetDefaultListaChiavi()

            BindControl(Direction, KeyScad.DataScad, Me.UC_DI_DataScad, , , "SC_DATASCAD")
            BindControl(Direction, KeyScad.CliFor, Me.LinkTableCliFor, 5, , "SC_CLIFOR")
            BindControl(Direction, KeyScad.TipoDoc, Me.TextTipoDoc, 1, , "SC_TIPODOC")
            BindControl(Direction, KeyScad.NumDoc, Me.TextNumDoc, , , "SC_NUMDOC")
            BindControl(Direction, KeyScad.DataDoc, Me.UC_DI_DataDoc, , , "SC_DATADOC")
        End If

    End Sub

    Public Function AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode) As Boolean

        ' A fresh instance is loaded from KeyScad on every call, so in save mode the stored record
        ' is read first and then overwritten by the control values bound below.
        ClsScad = New LormeTo.Scadenzario(KeyScad)

        If Direction = ClsB_Base.Global.GlobalIOMode.SaveFormControlsOnClass Then
            Dim Msg As String
            Msg = ClsB_Base.Global.Traduci("Si vuole salvare la registrazione ?")

            ' In insert mode, if a record with the same key already exists, the confirmation
            ' becomes an overwrite warning.
            If IsInsert = True Then
                If ClsScad.Exist = True Then
                    Msg = ""
                    Msg = Msg & ClsB_Base.Global.Traduci("Attenzione !!") & " " & ClsB_Base.Global.Traduci("Esiste già una registrazione con lo stesso codice o chiave") & vbCrLf & vbCrLf
                    Msg = Msg & ClsB_Base.Global.Traduci("Si vuole sovrascrivere ?")
                End If
            End If

            ' Declining exits with the default Boolean False, so btnOk_Click keeps the window open
            ' and nothing is saved.
            If ClsB_Base.GlobalF35.Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) <> System.Windows.Forms.DialogResult.Yes Then
                Exit Function
            End If
        End If

        BindControl(Direction, ClsScad.Importo, Me.TextImporto, , , "SC_IMPORTO")
        BindControl(Direction, ClsScad.ImportoPagato, Me.TextImportoPagato, , , "SC_IMPPAGATO")
        BindControl(Direction, ClsScad.Abbuono, Me.TextAbbuono)
        BindControl(Direction, ClsScad.DataEffPag, Me.UC_DI_DataEffPag, , , "SC_DATAEFFPAG")
        BindControl(Direction, ClsScad.IsChiusa, Me.CheckChiusa, , , "SC_PAGATO")
        BindControl(Direction, ClsScad.Modalita, Me.ComboModalita, 2, , "SC_MODALITA")
        BindControl(Direction, ClsScad.CodiceMAV, Me.TextCodiceMAV, 17, , "Codice MAV")
        BindControl(Direction, ClsScad.Valuta, Me.ComboDivisa, 4, , "SC_VALUTA")
        BindControl(Direction, ClsScad.Cambio, Me.TextCambio, , , "SC_CAMBIO")
        BindControl(Direction, ClsScad.Commissioni, Me.TextCommissioni, , , "SC_COMMISSIONI")
        BindControl(Direction, ClsScad.DescriPagam, Me.TextDescriPagam, 50, , "SC_DESCRIPAGAM")
        BindControl(Direction, ClsScad.Progetto, Me.ComboProgetto, 10, , "SC_PROGETTO")
        BindControl(Direction, ClsScad.Note, Me.TextNote, 250, , "SC_NOTE")
        BindControl(Direction, ClsScad.ContoCorrente, Me.ComboContoCorrente, 5, , "SC_CONTOCORRENTE")
        BindControl(Direction, ClsScad.BANCAAPP.Banca, Me.TextBanca, 50, , "SC_BANCAAPP")
        BindControl(Direction, ClsScad.BANCAAPP.Abi, Me.TextABI, 5, , "SC_ABI")
        BindControl(Direction, ClsScad.BANCAAPP.Cab, Me.TextCAB, 5, , "SC_CAB")
        BindControl(Direction, ClsScad.BANCAAPP.NumCC, Me.TextCC, 12, , "SC_NUMCC") '32439
        BindControl(Direction, ClsScad.BANCAAPP.IBAN, Me.TextIBAN, 50, , "SC_IBAN") '32439
        BindControl(Direction, ClsScad.BANCAAPP.BIC, Me.TextBIC, 11, , "SC_IBAN") '32439
        BindControl(Direction, ClsScad.Presentato, Me.CheckPresentato, , , "SC_PRESENTATO")
        BindControl(Direction, ClsScad.SplitPayment, Me.CheckIVA_Sosp, , , "SC_IVAINSOSPENSIONE")
        BindControl(Direction, ClsScad.IVAxCassa, Me.CheckBoxIVAxCassa, , , "SC_IVAXCASSA") '31829
        BindControl(Direction, ClsScad.IVAxCassa_Imponibile, Me.textIVAxCassa_Imponibile)
        BindControl(Direction, ClsScad.IVAxCassa_Imposta, Me.textIVAxCassa_Imposta)
        BindControl(Direction, ClsScad.IVAxCassa_Note, Me.textIVAxCassa_Note)

        ' The invoice reference binds to the supplier-invoice field for passive deadlines and the
        ' customer-invoice field otherwise.
        If Me.KeyScad.Tipo = GEA_TipoScadenze.Passive Then
            BindControl(Direction, ClsScad.RifFattForn, Me.TextRifFatt, , , "")
        Else
            BindControl(Direction, ClsScad.RifFatt, Me.TextRifFatt, , , "")
        End If

        Me.TextPagamConv.Background = Brushes.LightGray

        ' The agreed payment terms come from the referenced invoice and are shown read-only; a
        ' missing or unreadable reference raises an exception that is swallowed, leaving the field
        ' as it is.
        If Direction = ClsB_Base.Global.GlobalIOMode.SetFormControls Then
            Try


                Dim IDFattura As Long
                Dim Fattura As Object
                Dim Paga As String

                IDFattura = CLng(Conv(TextRifFatt.Text, VariantType.Long))
                Paga = ""
                If KeyScad.Tipo = GEA_TipoScadenze.Passive Then
                    Fattura = New LormeTo.FatturaFornitore(IDFattura)
                    Paga = Fattura.PagamConv
                Else
                    Fattura = New LormeTo.FatturaClienti(IDFattura)
                    Paga = Fattura.PagamConv
                End If
                Dim theToolTip As String
                theToolTip = "Pagamento Convenuto indicato nella scheda fattura" & vbCrLf &
                "Valore non modificabile in questo contesto"
                BindControl(Direction, Paga, Me.TextPagamConv, 250, , theToolTip)
            Catch ex As Exception

            End Try

        End If

        '----------------------------------------
        If Direction = ClsB_Base.Global.GlobalIOMode.SetFormControls Then
            BindControl(Direction, ClsScad.RifMovCont, Me.TextRifMovCont, , , "")
        End If

        '----------------------------------------
        If Direction = ClsB_Base.Global.GlobalIOMode.SaveFormControlsOnClass Then
            Dim Err As Integer

            ' Salva returns an error count; any positive value keeps the window open by returning
            ' False.
            Err = ClsScad.Salva(UC_MenuBar.SaltaControlliValidazione)

            If Err > 0 Then
                Return False
            End If
        End If


        ' Registers the loaded or saved instance with the menu bar after each successful pass in
        ' either direction.
        Me.UC_MenuBar.SetClsLink(ClsScad)

        Return True
    End Function

    Private Sub BtnInsCreaIvaxCassa_Click(sender As Object, e As RoutedEventArgs) Handles BtnInsCreaIvaxCassa.Click
        GestioneIvaxCassa()
    End Sub

    Public Sub GestioneIvaxCassa() '31829
        Try
            Me.Opacity = 1
            ' The dialog edits textIVAxCassa_Note directly through TEXTBOX_IVAxCASSA; the totals
            ' below are recomputed from that text once it closes.
            Dim ZoomMemo As New IvaCassaWindow
            ZoomMemo.Owner = Me
            ZoomMemo.WND_PADRE = Me
            ZoomMemo.TEXTBOX_IVAxCASSA = Me.textIVAxCassa_Note
            ZoomMemo.ShowDialog()
            Me.Opacity = 1
            '----------------------
            Dim TotIVA As Double
            Dim TotImpon As Double
            Dim StrIVAxCASSA As String = ""
            Dim NRigheIVAxCASSA As Integer = 0
            Dim NumRighe As Integer = 0
            Dim Imposta As Double
            Dim Imponibile As Double
            TotIVA = 0
            TotImpon = 0
            StrIVAxCASSA = ""
            ' Each memo line holds the taxable amount and the tax separated by ';'. For example,
            ' lines "100;22" and "50;11" give a taxable total of 150 and a tax total of 33.
            NRigheIVAxCASSA = NRigheCampoMemo(Conv(textIVAxCassa_Note.Text, VariantType.String))
            For NumRighe = 1 To NRigheIVAxCASSA
                StrIVAxCASSA = RigaCampoMemo(Conv(textIVAxCassa_Note.Text, VariantType.String), NumRighe)
                Imponibile = Conv(CampoMemoRigaColonna(StrIVAxCASSA, 1, 1, ";"), VariantType.Double)
                Imposta = Conv(CampoMemoRigaColonna(StrIVAxCASSA, 1, 2, ";"), VariantType.Double)
                TotImpon = TotImpon + Imponibile
                TotIVA = TotIVA + Imposta
            Next
            ' Any exception in the loop skips these assignments, so the previous totals stay
            ' visible.
            textIVAxCassa_Imponibile.Text = Conv(TotImpon, VariantType.String)
            textIVAxCassa_Imposta.Text = Conv(TotIVA, VariantType.String)
        Catch ex As Exception

        End Try

    End Sub

    Public Sub EliminaRecord()
        ' In insert mode the key is first read from the key controls, so the record deleted is the
        ' one the user typed in.
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.SaveFormControlsOnClass)

        ClsScad = New LormeTo.Scadenzario(KeyScad)

        Dim Err As Integer

        Err = ClsScad.Elimina()

        ' On failure the validation text is shown when there is one, and the window stays open
        ' either way.
        If Err > 0 Then
            Dim ErrStr As String

            ErrStr = Conv(ClsScad.ValidateError, VariantType.String)

            If ErrStr <> "" Then
                Messaggio(ErrStr)
            End If

            Exit Sub
        End If

        Me.DialogResult = True

    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()

        ' An open deadline cannot be fully paid. With amount 100 and paid 100, leaving Chiusa
        ' unchecked blocks the save; paid 40 is allowed. When the amount is zero or negative the
        ' check is skipped.
        If Not CheckChiusa.IsChecked Then
            If Conv(TextImportoPagato.Text, VariantType.Double) <> 0 Then
                If Conv(TextImporto.Text, VariantType.Double) > 0 Then

                    If Conv(TextImportoPagato.Text, VariantType.Double) >= Conv(TextImporto.Text, VariantType.Double) Then
                        Messaggio("Non è possibile identificare come aperta una scadenza che risulta interamente pagata")
                        Exit Sub
                    End If

                Else

                End If
            End If
        End If

        Dim OldEnable As Boolean
        Dim Salvato As Boolean
        OldEnable = Me.IsEnabled
        ' The window is disabled while saving so it cannot be used again until the save finishes;
        ' its earlier state is restored afterwards.
        Me.IsEnabled = False

        ' The key goes first so that AssociaControlli builds ClsScad from the updated key.
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.SaveFormControlsOnClass)
        Salvato = AssociaControlli(ClsB_Base.Global.GlobalIOMode.SaveFormControlsOnClass)

        Me.IsEnabled = OldEnable

        If Salvato = False Then
            Exit Sub
        End If

        Me.DialogResult = True
    End Sub

    Public Sub GestMovCont()
        ' A zero reference means no payment movement; a negative one means a multiple,
        ' disconnected movement that cannot be opened here; only a positive ID opens the movement.
        If Conv(Me.TextRifMovCont.Text, VariantType.Long) = 0 Then
            Messaggio("La scadenza non risulta pagata")
        ElseIf Conv(Me.TextRifMovCont.Text, VariantType.Long) < 0 Then
            Messaggio("La scadenza risulta pagata con movimento multiplo (disconnesso) e non può essere richiamata da questa funzione")

        Else
            ALRINO.FormGestioneMovCont(CLng(Me.TextRifMovCont.Text))
        End If
    End Sub

    Public Sub GestFatt()

        ' Opens the supplier or customer invoice form for the referenced ID, depending on the
        ' deadline type.
        If KeyScad.Tipo = GEA_TipoScadenze.Passive Then
            ALRINO.FormGestioneFatturaFornitore(Conv(Me.TextRifFatt.Text, VariantType.Long))
        Else
            ALRINO.FormGestioneFattureCliente(Conv(Me.TextRifFatt.Text, VariantType.Long))
        End If

    End Sub

    Private Sub CheckBoxIVAxCassa_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxIVAxCassa.Checked
        MostraImpostaIVAxCassa()
    End Sub

    Private Sub CheckBoxIVAxCassa_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxIVAxCassa.Unchecked
        MostraImpostaIVAxCassa()
    End Sub

    Private Sub CheckIVA_Sosp_Checked(sender As Object, e As RoutedEventArgs) Handles CheckIVA_Sosp.Checked
        MostraImpostaIVAxCassa()
    End Sub

    Private Sub CheckIVA_Sosp_unChecked(sender As Object, e As RoutedEventArgs) Handles CheckIVA_Sosp.Unchecked
        MostraImpostaIVAxCassa()
    End Sub

    Public Sub MostraImpostaIVAxCassa() '33802
        ' The panel is shown when either the suspended-VAT checkbox or the cash-basis VAT checkbox
        ' is checked, and hidden only when both are clear.
        If CheckIVA_Sosp.IsChecked Or Me.CheckBoxIVAxCassa.IsChecked Then
            PanelIVAxCassa.Visibility = Windows.Visibility.Visible
        Else
            PanelIVAxCassa.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Private Sub ComboModalita_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles ComboModalita.SelectionChanged
        ' The MAV code panel is shown only for methods whose code starts with "MV", the same test
        ' StampaBollettino uses.
        Select Case Mid(Form.GetComboBox_Value(Me.ComboModalita), 1, 2)
            Case "MV"
                Me.PanelCodiceMAV.Visibility = Windows.Visibility.Visible
            Case Else
                Me.PanelCodiceMAV.Visibility = Windows.Visibility.Collapsed
        End Select
    End Sub

    Private Sub BtnInsCodiceMAV_Click(sender As Object, e As RoutedEventArgs) Handles BtnInsCodiceMAV.Click
        DoEvents()

        ' A new code is generated only after the user has cleared the current one.
        If Conv(TextCodiceMAV.Text, VariantType.String) <> "" Then
            Messaggio("Rimuovere il codice MAV attuale prima di assegnarne un altro")
            Exit Sub
        End If
        Dim IDCC As String
        IDCC = Form.GetComboBox_Value(Me.ComboContoCorrente)


        Dim objCC As LormeTo.ContoCorrente
        Dim ContoCorrenteIBAN As String
        objCC = Gea.GetContoCorrente(IDCC)

        ContoCorrenteIBAN = objCC.CC.IBAN

        ' The IBAN of the selected crediting account must be exactly 27 characters long; any other
        ' length stops the generation.
        If Len(ContoCorrenteIBAN) <> 27 Then
            Messaggio("Selezionare Conto Corrente di accredito / IBAN non corretto")
            Exit Sub
        End If

        Dim strMessaggio As String

        strMessaggio = Traduci("Se si riassegna il Codice MAV occorre inviare il nuovo Bollettino al cliente") & vbCrLf
        strMessaggio = strMessaggio & "Si vuole procedere ?" & vbCrLf

        If ClsB_Base.GlobalF35.Wpf_MessageBox(strMessaggio, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) <> System.Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If

        Dim objDCBI As New LormeTo.DistintaCBI("MV")
        Dim Ris As String

        ' Nothing is generated when the amount is zero; the code is built from the account IBAN,
        ' the amount and the due date.
        If Conv(Me.TextImporto.Text, VariantType.Double) <> 0 Then
            Ris = objDCBI.GeneraCodiceMav(ContoCorrenteIBAN, Conv(Me.TextImporto.Text, VariantType.Double), Conv(Me.UC_DI_DataScad.DateValue, VariantType.Date))

            If Ris <> "" Then
                ' The new code only fills the textbox; it is stored when the user saves with OK.
                TextCodiceMAV.Text = Ris
                Messaggio("Il codice MAV è stato riassegnato" & vbCrLf & "Prima di stampare il nuovo bollettino salvare la scheda e inviare il flusso CBI alla banca assuntrice.")

            End If

        End If


    End Sub

End Class
