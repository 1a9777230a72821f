' Drives the window that views and edits one customer or supplier record (an anagrafica), chosen
' by KeyCod, in either insert or update mode. The constructor or SetUpdate sets KeyCod and
' IsInsert. The Loaded handler then wires the menu bar, fills every combo and link table, and
' loads the data-bound controls through CaricaControlli. IsInsert must be set before Loaded runs,
' because CreaBarraMenu and the key-panel locking both read it. Two list views, marketing contacts
' and alternative addresses, share one pattern: a row click or key event reaches a *_KeyManagement
' method. For add or update, that method opens a modal detail window, then writes the row back
' into a collection held by ClsObj and redraws the list.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor.ALRINO
Imports GarroNor.GeaForm
Imports LormeTo
Imports LormeTo.Gea
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class AnagraficaWindow2
    Inherits Window

    Private AssociaControlli_Read_IndAlts As Integer = 0

    ''' <summary>
    ''' Only stores the key and the mode. Nothing is loaded here; the Loaded handler does that later
    ''' from these two values.
    ''' </summary>
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        '  questa chiamata è richiesta dal designer
        InitializeComponent()

        '  l'aggiunta di codice di inizializzazione è prevista dopo la chiamata a InitializeComponent(
        '  inizializzare i campi con i parametri 
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub

    ''' <summary>
    ''' Switches an already built window to another record without going through Loaded again. A key
    ''' that converts to an empty string turns the window into insert mode with the key panel
    ''' editable; any other key gives update mode with the key panel locked.
    ''' </summary>
    Public Sub SetUpdate(ByVal iKeyCod As String)
        '  inizializzare i campi con i parametri 
        KeyCod = iKeyCod
        IsInsert = False
        PanelKey.IsEnabled = False

        ' Example: iKeyCod = "" gives IsInsert True and PanelKey enabled; iKeyCod = "C001" leaves
        ' IsInsert False and PanelKey disabled.
        If Conv(iKeyCod, VariantType.String, "") = "" Then
            IsInsert = True
            PanelKey.IsEnabled = True
        End If

        '*** Disabilita bottone chiusura in alto a destra
        UC_MenuBar.DisableClose = True

        ' With no window chrome and DisableClose set, the title bar close button is gone, so the
        ' window has to be closed through the menu bar commands.
        WindowStyle = Windows.WindowStyle.None

        ' CreaBarraMenu is not called again here, so the Funzioni menu keeps the import entries
        ' chosen when the window was first loaded.
        CaricaControlli()
    End Sub

    ''' <summary>
    ''' Reads the key controls first, then the remaining bound controls, both in Read mode. It is
    ''' called at the end of Loaded and again from SetUpdate.
    ''' </summary>
    Public Sub CaricaControlli()
        AssociaControlliKey(GlobalIOMode.Read)
        AssociaControlli(GlobalIOMode.Read, True)
    End Sub

    Private Sub ANAG01_WPF_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
    End Sub

    Private Sub ANAG01_WPF_Deactivated(sender As Object, e As EventArgs) Handles Me.Deactivated
        If UC_MenuBar.DisableClose = True Then Return
    End Sub

    ' carica i dati sulla form
    Private Sub ANAG01_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Opacity = 0.05

        ' Sets the window title and the two behaviour flags passed to the shared helper.
        SetWindow(Me, "Gestione Anagrafiche", True, True)

        '*** Gestione dei codici identificazione
        VerificaCodiceIdentificazione(False)

        '*** Gestione riga menu
        UC_MenuBar.SetControl(IsInsert, New Anag("", False, Nothing, Nothing, Nothing, "", Nothing, Nothing), False, Nothing, False, False, False, False)

        '*** Aggancia i button ai relativi eventi
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        ' Menu bar commands are raised as events and routed to this window's handlers. Each run of
        ' Loaded attaches another copy of every handler.
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        ' A mouse click on a row goes through LV_Selection_Click_*, which turns it into
        ' KEY_SELECTED. Keyboard row commands go straight to the matching *_KeyManagement method
        ' with their own function code.
        AddHandler UC_ListWiewMarketing.Selection_Click_NRiga, AddressOf LV_Selection_Click_NDistinta
        AddHandler UC_ListWiewMarketing.Row_KeyManagement, AddressOf ListView_Distinta_KeyManagement

        AddHandler UC_ListWiewIndAlt.Selection_Click_NRiga, AddressOf LV_Selection_Click_NIndAlt
        AddHandler UC_ListWiewIndAlt.Row_KeyManagement, AddressOf ListView_IndAlt_KeyManagement

        ' Must come after IsInsert is known, because the import entries are added only in insert
        ' mode.
        CreaBarraMenu()

        '*** Disabilita gruppo ABI      
        PanelABICABCC.IsEnabled = False

        '*** Specifica il tipo di comportamento da avere
        UC_DatiAnag1.SetControl(True, True)
        ' Both address blocks get the same behaviour flags; the legal-seat block is then
        ' relabelled and stripped of its name fields further down.
        UC_DatiAnag_SedeLegale.SetControl(True, True)

        '*** Associa controlli da gestire 
        SuperTextSkype.SetControl(UCWPF_SuperText.TypeOfText.SimpleText, "", GlobalFileType.Unknown, Nothing)

        '*** Abilita Combo di History
        SetComboBox_Tipologia(ComboTipologia)
        ' Choice lists are filled before CaricaControlli so that the loaded values can match an
        ' existing entry.
        SetComboBox_Zona(ComboZona)
        SetComboBox_Settore(ComboSettore)
        SetComboBox_DimensioniAzienda(ComboDimensioniAtt)

        ' Branch selector, linked to the anagrafica table itself.
        SetLinkTables(LinkTableFiliale, GEA_SetLinkTable.Anag, "Filiale", "", False, False, False)

        '*** Abilita Combo di assegnazione Agenti e Capo Area
        SetComboBox_CliFor(ComboCapoArea, GetGBL_LISTE_TIPOLOGIAANAG_AGENTE(), 0)
        ' Area manager, agent and sub-agent are all filled from the same agent type list, so any
        ' agent can appear in any of the three roles.
        SetComboBox_CliFor(ComboAgente, GetGBL_LISTE_TIPOLOGIAANAG_AGENTE(), 0)
        SetComboBox_CliFor(ComboSubAgente, GetGBL_LISTE_TIPOLOGIAANAG_AGENTE(), 0)

        '*** Abilita Combo di History
        SetComboBox_Esenzione(ComboEsenz)
        ' Lets one or more warehouse articles be linked so they are always carried onto invoices
        ' for this record.
        SetLinkTables(LinkTableArticoloSempreInFattura, GEA_SetLinkTable.Magaz, "Articolo/i da riportare in Fattura", "", True, True, False)

        '*** Abilita Combo 
        SetComboBox_Pagamento(ComboBoxPagam)
        ' Default commercial conditions: payment, bank account, currency, carriage, carrier,
        ' delivery terms, transport mode and delivery-note grouping.
        SetComboBox_ContoCorrente(ComboBoxContoCorrente)
        SetComboBox_Divisa(ComboDivisa)
        SetComboBox_Porto(ComboBoxPorto)
        SetComboBox_CliFor(ComboBoxVettore, GetGBL_LISTE_TIPOLOGIAANAG_VETTORE(), 0)
        SetComboBox_Porto(ComboBoxPorto)
        SetComboBox_Resa(ComboBoxResa)
        SetRadioButton_TrasportoACura(SuperRadioButtonMezzo)
        SetRadioButton_RaggrBolle(SuperRadioButtonRaggrDDT)

        '*** Marketing / Contropartita
        SetLinkTables(LinkTableContrVen, GEA_SetLinkTable.Contropartita, "Contropartita Vendite", "", True, True, False)

        '*** Marketing / Contropartita F
        SetComboBox_Esenzione(ComboEsenz_F)
        SetComboBox_Pagamento(ComboBoxPagam_F)
        SetComboBox_ContoCorrente(ComboBoxContoCorrente_F)
        SetComboBox_Divisa(ComboDivisa_F)
        SetComboBox_CliFor(ComboBoxVettore_F, GetGBL_LISTE_TIPOLOGIAANAG_VETTORE(), 0)
        SetComboBox_Porto(ComboBoxPorto_F)
        SetComboBox_Resa(ComboBoxResa_F)
        SetRadioButton_TrasportoACura(SuperRadioButtonMezzo_F)

        SetLinkTables(LinkTableContrAcq, GEA_SetLinkTable.Contropartita, "Contropartita Acquisti", "", True, True, False)

        SetRadioButton_Nazionalita(SuperRadioButtonITES)
        SetRadioButton_Lingua(SuperRadioButtonLingua)

        '*** Imposta la label relativa all'indirizzo
        UC_DatiAnag_SedeLegale.LabelIndi.Text = "Indirizzo Sede Legale / Luogo di Nascita"

        '*** Nasconde le label relative al Nome/Cognome
        UC_DatiAnag_SedeLegale.LabelRagSoc.Visibility = Windows.Visibility.Hidden

        ' Legal-seat name boxes are hidden because the name is already entered in the main address
        ' block; the header label is cleared until data is loaded.
        UC_DatiAnag_SedeLegale.TxtRagSoc.Visibility = Windows.Visibility.Hidden
        UC_DatiAnag_SedeLegale.TxtRagSoc2.Visibility = Windows.Visibility.Hidden
        LabelRagSoc.Text = ""

        '*** Specifica il tipo di comportamento da avere per LOGO
        SuperTextLogo.SetControl(UCWPF_SuperText.TypeOfText.File, "Seleziona Logo", GlobalFileType.LogoArticolo, Nothing)


        '*** Specifica il tipo di comportamento da avere
        TextEmailFattCli.SetControl(UCWPF_SuperText.TypeOfText.EmailAddress, "", GlobalFileType.Unknown, Nothing)
        TextEmailFattFor.SetControl(UCWPF_SuperText.TypeOfText.EmailAddress, "", GlobalFileType.Unknown, Nothing)
        TextEmailOrdCli.SetControl(UCWPF_SuperText.TypeOfText.EmailAddress, "", GlobalFileType.Unknown, Nothing)
        TextEmailOrdFor.SetControl(UCWPF_SuperText.TypeOfText.EmailAddress, "", GlobalFileType.Unknown, Nothing)

        '*** Enabled / Disabled dei campi secondo volontà comunitarie
        If GBL_ANJOLLY1 <> "" Then LabelANJolly1.Text = GBL_ANJOLLY1
        ' Each custom field label is replaced only when its global caption is non-empty; otherwise
        ' the caption from the layout stays.
        If GBL_ANJOLLY2 <> "" Then LabelANJolly2.Text = GBL_ANJOLLY2
        If GBL_ANJOLLY3 <> "" Then LabelANJolly3.Text = GBL_ANJOLLY3
        If GBL_ANJOLLY4 <> "" Then LabelANJolly4.Text = GBL_ANJOLLY4
        If GBL_ANJOLLY5 <> "" Then LabelANJolly5.Text = GBL_ANJOLLY5
        If GBL_ANJOLLY6 <> "" Then LabelANJolly6.Text = GBL_ANJOLLY6
        If GBL_ANJOLLY7 <> "" Then LabelANJolly7.Text = GBL_ANJOLLY7
        If GBL_ANJOLLY8 <> "" Then LabelANJolly8.Text = GBL_ANJOLLY8
        If GBL_ANJOLLY9 <> "" Then LabelANJolly9.Text = GBL_ANJOLLY9
        If GBL_ANJOLLY10 <> "" Then LabelANJolly10.Text = GBL_ANJOLLY10

        '*** Nasconde pulsante 'Associa Articoli'
        If GBL_ASSOCIA_CODICI_CLIFOR = False Then
            ' The same setting also gates the menu entry in CreaBarraMenu, where edit permission
            ' is required as well.
            BtnAssociaArticoli.Visibility = Visibility.Hidden
        End If

        '*** Controllo delle partite IVA comunitarie (servizi VIES)
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            ' Tooltips are assigned only when the global tooltip option is on; otherwise these
            ' controls keep no tooltip.
            BtnVerPIVA.ToolTip = "Controllo Partite IVA comunitarie (servizi VIES)"

            TabItem_Contatti.ToolTip = "Elenco delle persone di riferimento e dei contatti utili alla gestione"
            TabItem_Indirizzi.ToolTip = "Indirizzi delle sedi o dei cantieri a cui può essere consegnato il materiale" & _
                                        vbCrLf & "Da indicare solo se diverse dalla sede principale"
        End If


        '*** Carica i controlli che si legano alla database
        CaricaControlli()

        ' Locks the key fields after loading in update mode, so an existing record's code cannot
        ' be changed.
        If IsInsert = False Then
            PanelKey.IsEnabled = False
        End If

        '*** Abilita / Disabilita
        If IsFormPermit(Me.Name, "", FormPermit_Verify.Modifica) = False Then
            ' Without edit permission the OK button is hidden. The permission-gated menu entries
            ' are also left out in CreaBarraMenu.
            btnOk.Visibility = Visibility.Hidden
        End If

        ' Loading is complete, so the window is shown at full opacity.
        Opacity = 1

    End Sub

    '*** CLICK su Riga Distinta
    Public Sub LV_Selection_Click_NDistinta(NRiga As Integer)
        ' Guards against re-entry. The flag on ClsObj is cleared while the row is handled, so
        ' another click event raised meanwhile returns at once. KeyManagement swallows its own
        ' exceptions, so the flag is always set back.
        If ClsObj.ListView_Row_EventRowClickEnabled = False Then Return
        ClsObj.ListView_Row_EventRowClickEnabled = False
        ' The integer row number is passed into the string parameter Riga by implicit conversion.
        ListView_Distinta_KeyManagement(GlobalManagementFunction.KEY_SELECTED, NRiga)
        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub

    '*** FUNZIONI COMUNI PER GESTIONE TABELLA (ListView)
    Public Sub ListView_Distinta_KeyManagement(Funct As GlobalManagementFunction, Riga As String)
        ' For KEY_ADD and KEY_UPDATE it opens MarketingContactWindow on the current row. Every
        ' code then goes to Load_WpfListView_RowManagement, which returns the updated Marketings
        ' collection. Any exception is swallowed, so a failure leaves the list unchanged.
        Try
            '*** gestione in Add/Update/Del
            '*** gestione in Add/Update/Del conviene solo se c'e' il Master
            If ClsObj Is Nothing Then Exit Sub

            Select Case Funct
                Case GlobalManagementFunction.KEY_LOST_FOCUS_ADD_ROW_FROM_ZERO
                    ' When focus leaves an add row started from scratch, the current row is reset
                    ' to defaults before the loader uses it.
                    ClsObj.Marketing_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Marketing_Current)
            End Select

            '*** Si posiziona al record indicato e lo recupera
            Dim ExeAfterEdit As Boolean = False
            ' ExeAfterEdit requests an extra KEY_REFRESH pass after the main update.
            ' AddModeForcedByUser controls the early return when the dialog is cancelled.
            Dim AddModeForcedByUser As Boolean = False

            '*** Force add
            If Funct = GlobalManagementFunction.KEY_SELECTED Then AddModeForcedByUser = True

            Select Case Funct
                Case GlobalManagementFunction.KEY_ADD, _
                     GlobalManagementFunction.KEY_UPDATE

                    '*** Nuovo inserimento
                    If Conv(Riga, VariantType.Integer) > ClsObj.Marketings.Count Then
                        ClsObj.Marketing_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Marketing_Current)
                        AddModeForcedByUser = False
                    End If

                    '*** Nuovo inserimento o modifica
                    If Funct = GlobalManagementFunction.KEY_UPDATE AndAlso Conv(Riga, VariantType.Integer) <= ClsObj.Marketings.Count Then ClsObj.Marketing_Current = ClsObj.Marketings(Conv(Riga, VariantType.Integer))

                    '*** Elaborazione del dettaglio
                    Opacity = 0.5
                    ' The parent is dimmed to 0.5 while the modal detail window edits a copy
                    ' handed over through its Riga property.
                    Dim DetailDist = New MarketingContactWindow

                    DetailDist.Riga = ClsObj.Marketing_Current
                    DetailDist.Owner = Me

                    ' Only a True dialog result takes the edited row back. Any other result keeps
                    ' the previous current row and schedules a refresh.
                    If DetailDist.ShowDialog = True Then
                        ClsObj.Marketing_Current = DetailDist.Riga
                    Else
                        ExeAfterEdit = True

                        '*** Forzatura in ADD
                        If AddModeForcedByUser Then
                            Opacity = 1
                            Return
                        End If
                    End If
                    Opacity = 1
            End Select


            '*** Aggiorna il datagrid
            ClsObj.Marketings = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, _
                                                                        ClsObj.Marketings, ClsObj.Marketing_Current)
            ' After a cancelled dialog, the same row number is processed again as KEY_REFRESH so
            ' the list shows the unedited data.
            If ExeAfterEdit Then
                ClsObj.Marketings = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.KEY_REFRESH, Riga, _
                                                                                ClsObj.Marketings, ClsObj.Marketing_Current)
            End If

            ' Redraws the marketing list from the collection just returned.
            ClsObj.RefreshListView_Marketing()

        Catch ex As Exception
        End Try
    End Sub

    '*** CLICK su Riga Ind Alternativi
    Public Sub LV_Selection_Click_NIndAlt(NRiga As Integer)
        ' Same re-entry guard as the contact list, here for alternative addresses.
        If ClsObj.ListView_Row_EventRowClickEnabled = False Then Return
        ClsObj.ListView_Row_EventRowClickEnabled = False
        ListView_IndAlt_KeyManagement(GlobalManagementFunction.KEY_SELECTED, NRiga)
        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub

    '*** FUNZIONI COMUNI PER GESTIONE TABELLA (ListView)
    Public Sub ListView_IndAlt_KeyManagement(Funct As GlobalManagementFunction, Riga As String)
        ' Mirrors ListView_Distinta_KeyManagement step for step. It works on IndAlts and
        ' IndAlt_Current and uses AnagraficaWindow as the detail dialog.
        Try
            '*** gestione in Add/Update/Del
            '*** gestione in Add/Update/Del conviene solo se c'e' il Master
            If ClsObj Is Nothing Then Exit Sub

            Select Case Funct
                Case GlobalManagementFunction.KEY_LOST_FOCUS_ADD_ROW_FROM_ZERO
                    ClsObj.IndAlt_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.IndAlt_Current)
            End Select

            '*** Si posiziona al record indicato e lo recupera
            Dim ExeAfterEdit As Boolean = False
            Dim AddModeForcedByUser As Boolean = False

            '*** Force add
            If Funct = GlobalManagementFunction.KEY_SELECTED Then AddModeForcedByUser = True

            Select Case Funct
                Case GlobalManagementFunction.KEY_ADD, _
                     GlobalManagementFunction.KEY_UPDATE

                    '*** Nuovo inserimento
                    If Conv(Riga, VariantType.Integer) > ClsObj.IndAlts.Count Then
                        ClsObj.IndAlt_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.IndAlt_Current)
                        AddModeForcedByUser = False
                    End If

                    '*** Nuovo inserimento o modifica
                    If Funct = GlobalManagementFunction.KEY_UPDATE AndAlso Conv(Riga, VariantType.Integer) <= ClsObj.IndAlts.Count Then ClsObj.IndAlt_Current = ClsObj.IndAlts(Conv(Riga, VariantType.Integer))

                    '*** Elaborazione del dettaglio
                    Opacity = 0.5
                    Dim DetailDist = New AnagraficaWindow

                    DetailDist.Riga = ClsObj.IndAlt_Current
                    DetailDist.Owner = Me

                    If DetailDist.ShowDialog = True Then
                        ClsObj.IndAlt_Current = DetailDist.Riga
                    Else
                        ExeAfterEdit = True

                        '*** Forzatura in ADD
                        If AddModeForcedByUser Then
                            Opacity = 1
                            Return
                        End If
                    End If
                    Opacity = 1
            End Select


            '*** Aggiorna il datagrid
            ClsObj.IndAlts = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, _
                                                                        ClsObj.IndAlts, ClsObj.IndAlt_Current)
            If ExeAfterEdit Then
                ClsObj.IndAlts = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.KEY_REFRESH, Riga, _
                                                                                ClsObj.IndAlts, ClsObj.IndAlt_Current)
            End If

            ' Redraws the alternative address list after the collection has been replaced.
            ClsObj.RefreshListView_IndAlt()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a single Funzioni menu. The import entries appear only in insert mode. Item
    ''' association and bank fields need edit permission, and association also needs its global
    ''' setting. Statistics appear only when purchase prices may be shown.
    ''' </summary>
    Public Sub CreaBarraMenu()

        Dim Act As MenuItem

        Act = Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        If IsInsert = True Then

            Act.Items.Add(Wpf_SetMenuItem("Importa Anagrafica da Partita IVA", AddressOf ImportAnagDaPIVA, "Import.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

            Act.Items.Add(Wpf_SetMenuItem("Importa Anagrafica da QR Code", AddressOf ImportAnagDaQRCode, "Import.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End If

        Act.Items.Add(Wpf_SetMenuItem("Verifica esistenza Partita IVA comunitaria (servizi VIES)", AddressOf VerificaPIVAFromWS, "INet.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        Act.Items.Add(Wpf_SetMenuItem("Mostra sede Cliente/Fornitore", AddressOf MostraMappa, "Maps.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        Act.Items.Add(New Separator)

        If IsFormPermit(Me.Name, "", FormPermit_Verify.Modifica) = True Then
            If GetGBL_ASSOCIA_CODICI_CLIFOR() Then
                ' Wrapped in a lambda because AssociaCodArtClFor takes no sender and event
                ' arguments.
                Act.Items.Add(Wpf_SetMenuItem("Associa Codici Articolo Clienti/Fornitori", Sub() AssociaCodArtClFor(), "convert.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            End If

            Act.Items.Add(Wpf_SetMenuItem("Gestione Abi, Cab e Conto Corrente", AddressOf GestioneABICABCC, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End If

        '*** Comando per inserimento in calendario di uscita
        Act.Items.Add(Wpf_SetMenuItem("Esporta su Calendario di Windows", Sub() InserisciCalendario(), "Calendar.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        Act.Items.Add(New Separator)

        '*** Statistiche
        If VisualizzaPrezziAcquisto() = True Then Act.Items.Add(Wpf_SetMenuItem("Statistiche Venduto/Acquistato", Sub() Statistiche(), "grafico.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        Act.Items.Add(Wpf_SetMenuItem("Elenco Prodotti Realizzati (Assemblaggio)", AddressOf EleMAGA11AS, "QuaroBex.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        UC_MenuBar.AddMenu(Act)

    End Sub

    ''' <summary>
    ''' Opens the alternative item codes dialog modally for the code currently typed in TxtCod. It
    ''' is reached from both the menu and the button.
    ''' </summary>
    Public Sub AssociaCodArtClFor()
        Dim frm As New AlternativeCodesWindow(TxtCod.Text, "")
        frm.Owner = Me
        frm.ShowDialog()
    End Sub

    Private Sub BtnAssociaArticoli_Click(sender As Object, e As RoutedEventArgs) Handles BtnAssociaArticoli.Click
        AssociaCodArtClFor()
    End Sub

    ''' <summary>
    ''' Bank fields are disabled at load time. The warning is shown first and the panel is unlocked
    ''' only after the user closes the message.
    ''' </summary>
    Public Sub GestioneABICABCC(sender As Object, e As EventArgs)
        Messaggio(Traduci("I valori ABI, CAB e Conto Corrente non sono più usati ma mantenuti solo come storico", GlobalLanguage.Corrente, True, True, False) & vbCrLf & Traduci("Questi valori sono contenuti nel codice IBAN che è l'unico che deve essere valorizzato per la gestione dei flussi CBI e SEPA", GlobalLanguage.Corrente, True, True, False), "", True, False, False)
        PanelABICABCC.IsEnabled = True
    End Sub

    ''' <summary>
    ''' First asks the web service. If that fails, it tells apart three cases: no internet, service
    ''' not available (nothing is shown), and a lookup that found nothing, which falls back to the
    ''' local formal check of the number.
    ''' </summary>
    Public Sub VerificaPIVAFromWS(sender As Object, e As EventArgs)

        Dim str As String
        Dim InfoObbligo As String

        str = Conv(TextPIVA.Text, VariantType.String, "")

        '*** Verifica Partita Iva con Web Service
        If ControllaPIVA_FromWebService(str) = True Then
            '*** Messaggio
            InfoObbligo = Traduci("La partita IVA esiste ed intestata a :", GlobalLanguage.Corrente, True, True, False) & vbCrLf
            ' Holder data that is empty or begins with "---" counts as not supplied, and a
            ' translated notice is shown instead.
            If ControllaPIVA_FromWebService_Dati = "" Or Mid(ControllaPIVA_FromWebService_Dati, 1, 3) = "---" Then
                InfoObbligo &= Traduci("Non vengono forniti i dati dell'intestatario", GlobalLanguage.Corrente, True, True, False)
            Else
                InfoObbligo &= ControllaPIVA_FromWebService_Dati
            End If

            Messaggio(InfoObbligo, "", True, False, False)
        Else
            ' Connectivity is checked only after the service call has failed, to explain the
            ' failure to the user.
            If IsWebAvailable() = False Then
                Messaggio("Connessione Internet non disponibile", "", True, False, False)
                Return

            ElseIf ControllaPIVA_FromWebService_NoService = True Then
                '*** Non lo fai vedere all'utente
                Return

            Else

                '*** Messaggio
                If ControllaPIVA(str) = True Then
                    InfoObbligo = Traduci("La partita IVA è formalmente corretta ma non verificata", GlobalLanguage.Corrente, True, True, False) & vbCrLf & _
                                    "Potrebbe essere cessata l'attività o trattarsi di azienda individuale o associazione no profit"
                    Messaggio(InfoObbligo, "", True, False, False)
                Else
                    Messaggio("Partita IVA non verificata e, se italiana, non formalmente corretta", "", True, False, False)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds a one-line address and shows it on a map. Example: TxtIndi "Via Roma 1", TxtIndi2 ""
    ''' and TxtCom "Milano" give "Via Roma 1 , Milano". With both address fields empty the text is "
    ''' Milano", because the comma is added only when the street part is not blank after trimming.
    ''' </summary>
    Public Sub MostraMappa(sender As Object, e As EventArgs)
        Dim strIndirizzo As String

        strIndirizzo = Conv(UC_DatiAnag1.TxtIndi.Text, VariantType.String, "") + " " + Conv(UC_DatiAnag1.TxtIndi2.Text, VariantType.String, "")
        If Trim(Conv(strIndirizzo, VariantType.String, "")) <> "" Then strIndirizzo = strIndirizzo + ", "
        strIndirizzo = strIndirizzo + Conv(UC_DatiAnag1.TxtCom.Text, VariantType.String, "")

        ' The address text is passed with both numeric arguments set to zero.
        BingMaps_MostraMappa_Coordinate(strIndirizzo, 0, 0)
    End Sub


End Class
