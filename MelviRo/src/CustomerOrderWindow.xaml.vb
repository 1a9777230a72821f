' Drives the window for editing one order or offer document, opened with a key, an insert flag and
' a side code where "P" switches it from customer to supplier mode. The Loaded handler sets up the
' window: it routes the menu bar commands to this window's handlers and links the billing,
' shipping and Jolly controls to the shared customer/supplier control. It then hides panels
' according to global settings, user rights and price-visibility checks, loads the data through
' CaricaControlli, and optionally enables a quick row-entry strip triggered by Ctrl-I. Activated
' shows a help page once to new users with no orders. Row clicks in the lines list reach
' ListView_Row_KeyManagement through a flag on ClsObj that blocks re-entrant click events.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports System.IO
Imports ClsB_Base
Imports ClsB_Base.FormPermit_Verify
Imports ClsB_Base.Global
Imports ClsB_Base.Global.GlobalPubblicationMode
Imports ClsB_Base.Global.GlobalIOMode
Imports ClsB_Base.Global.GlobalVarDB
Imports ClsB_Base.Global.GlobalOperation
Imports ClsB_Base.Global.GlobalType
Imports ClsB_Base.Global.GlobalGridStatus
Imports ClsB_Base.Global.GlobalFileType
Imports ClsB_Base.Global.GlobalManagementFunction
Imports ClsB_Base.Global.GlobalNumCifreDecimali
Imports ClsB_Base.Global.GlobalLanguage
Imports LormeTo
Imports ClsB_Base.ReportResponse
Imports ClsB_BaseUC.UCWPF_MenuBarGestione
Imports ClsB_BaseUC.UCWPF_MenuBarPopup
Imports ClsB_BaseUC.UCWPF_SuperListView_ActionBar
Imports ClsB_BaseUC.UCWPF_LinkTable
Imports ClsB_BaseUC.ClsWPF_MsgBox
Imports ClsB_BaseUC.ClsWPF_MsgBox.ClsEsito
Imports ClsB_BaseUC.ClsWPF_MsgBox.ClsEsito.ReportResponseEsato
Imports ClsB_BaseUC.UCWPF_SuperListView
Imports ClsB_BaseUC.UCWPF_SuperListView.ListView_ColumnTypeCells
Imports ClsB_BaseUC.UCWPF_SuperListView.ListView_ColumnTypeCells.ListView_ColumnTypeCells_Direction
Imports ClsB_BaseUC.UCWPF_SuperLabCmb
Imports ClsB_BaseUC.UCWPF_SuperText
Imports ClsB_BaseUC.UCWPF_SuperTextS1
Imports ClsB_BaseUC.UCWPF_SuperCheckBox
Imports ClsB_BaseUC.UCWPF_SuperComboBox
Imports ClsB_BaseUC.UCWPF_SuperTextAutoCalc
Imports ClsB_BaseUC.ClsOggStatus
Imports ClsB_BaseUC.ClsOggStatus.EsitoSave
Imports ClsB_BaseUC.Global.GlobalImageLists
Imports ClsB_BaseUC.Global.GlobalRuoloRecFile
Imports GarroNor.GeaForm
Imports GarroNor.ALRINO
Imports IxleTro.OfficeDocument
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class CustomerOrderWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Side code received by the constructor; it is also passed to the order-type combo so the
    ''' offered types match that side.
    ''' </summary>
    Dim AttiviPassivi As String = ""

    ''' <summary>
    ''' Stays True unless the constructor receives "P"; on load it decides whether the sale-price or
    ''' the purchase-price visibility check applies.
    ''' </summary>
    Dim IsCliente As Boolean = True
    Protected DataGridEvent_Enabled As Boolean = False

    ''' <summary>
    ''' Activated fires every time the window regains focus, so this flag limits the new-user help
    ''' page to one showing per window instance.
    ''' </summary>
    Dim bVisualizzatoAiutoNuovoUtente As Boolean = False

    ''' <summary>
    ''' Any side code other than "P", including an empty string, leaves the window in customer mode.
    ''' </summary>
    Public Sub New(ByVal iKeyID As Long, ByVal iIsInsert As Boolean, ByVal iAttiviPassivi As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.KeyID = iKeyID
        Me.IsInsert = iIsInsert

        AttiviPassivi = iAttiviPassivi
        If AttiviPassivi = "P" Then IsCliente = False

    End Sub

    Private Sub ORDI01_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The window is kept almost transparent while its controls are configured and the data is
        ' loaded; opacity is set back to 1 at the end of this handler.
        Me.Opacity = 0.05

        SetWindow(Me, "Gestione Ordini e Offerte")

        VerificaCodiceIdentificazione()

        With UC_MenuBar
            .SetControl(IsInsert, New LormeTo.OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing))
            ' Save, exit, delete and print on the menu bar call this window's handlers, so the bar
            ' drives saving and closing.
            AddHandler .FSave, AddressOf btnOk_Click
            AddHandler .FExit, AddressOf btnCancel_Click
            AddHandler .FDelete, AddressOf EliminaRecord
            AddHandler .FPrint, AddressOf FPrint
        End With

        ' Per la gestione del modulo di inserimento rapido delle righe del documento.
        AddHandler UC_ListWiewRighe.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        ' Keyboard row handling and row clicks both end in ListView_Row_KeyManagement; clicks pass
        ' through LV_Selection_Click_NRiga with the Change function.
        AddHandler UC_ListWiewRighe.Row_KeyManagement, AddressOf ListView_Row_KeyManagement

        UC_MenuBarPopup.SetControl()
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        CreaBarraMenu()

        UC_NumDoc.SetControl("Documento")
        SetComboBox_TipoOrdine(ComboTipoOrdine, AttiviPassivi)
        SetComboBox_CausaleMagaz(ComboCausale)
        SetComboBox_StatoOrdine(ComboStato)

        ' The customer/supplier control is set up first because the billing, shipping and Jolly
        ' controls below receive it in their SetControl calls.
        UC_Documenti_CliFor1.SetControl(True, True, "O")

        UC_Documenti_DatiFatt1.SetControl(UC_Documenti_CliFor1)
        UC_Documenti_DatiFatt1.PanelIBAN.Visibility = Windows.Visibility.Collapsed
        ' These handlers are attached before CaricaControlli runs, but PagamChanged_Enabled stays
        ' False until the end of this handler, so payment changes raised while loading can be told
        ' apart.
        AddHandler UC_Documenti_DatiFatt1.CodCliForFatChanged, AddressOf DatiFatt_CodCliforFatChanged
        AddHandler UC_Documenti_DatiFatt1.PagamChanged, AddressOf DatiFatt_PagamChanged
        UC_Documenti_DatiSped1.SetControl(UC_Documenti_CliFor1)
        UC_Documenti_DatiSped1.PanelDDT.Visibility = Windows.Visibility.Collapsed

        SetLinkTables(LinkTable_Magaz, GEA_SetLinkTable.Anag, "Magazzino Prelievo/Carico Merce")
        AddHandler LinkTable_Magaz.CodChanged, AddressOf MagazChanged

        UC_Documenti_Jolly1.SetControl(UC_Documenti_CliFor1)

        SuperTextNomeFileCliFor.SetControl(ClsB_BaseUC.UCWPF_SuperText.TypeOfText.File, "Nome File Cliente/Fornitore", GlobalFileType.None)

        ' The admin panel is hidden for everyone; administrators see it, but disabled, so its
        ' values are read-only.
        PanelAmministratore.Visibility = Windows.Visibility.Collapsed
        If GBLUSER_ADMIN Then
            PanelAmministratore.IsEnabled = False
            PanelAmministratore.Visibility = Windows.Visibility.Visible
        End If
        If GBL_STATOORDINE_AUTOMATICO Then
            LabelStato.Text = ClsB_Base.Global.Traduci("Stato (SEMIAUTOMATICO)", GlobalLanguage.ITALIAN_Sigla)
        End If

        UC_Documenti_CliFor1.LinkTableCliForFatt.LabelDesc.Text = Traduci("Destinatario/Mittente Fattura", GlobalLanguage.ITALIAN_Sigla)
        UC_Documenti_CliFor1.LinkTableCliForDest.LabelDesc.Text = Traduci("Destinatario/Mittente Merce", GlobalLanguage.ITALIAN_Sigla)
        UC_Documenti_DatiFatt1.LabelBanca.Text = Traduci("Banca", GlobalLanguage.ITALIAN_Sigla)

        ' The price control stays visible only if the user may see prices for the current side:
        ' sale prices for customer orders, purchase prices for supplier orders.
        If (IsCliente And VisualizzaPrezziVendita()) Or (Not IsCliente And VisualizzaPrezziAcquisto()) Then
            ' OK
        Else
            UC_Prezzo.Visibility = Windows.Visibility.Collapsed
        End If

        If GBL_AUTOFFICINE = False Then PanelAutoff.Visibility = Windows.Visibility.Collapsed

        ' Runs before the quick-entry setup below, which copies the shipping date picker's value
        ' as the default delivery date for new rows.
        CaricaControlli()

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Gestione modalità di inserimento nuova riga dell ordine.
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If APPLICATION_INSVELOCERIGHE_DISABLE Then
            ' Spegne la possibilità di poter inserire nuove righe velocemente.
            ListView_AllowInsRigheVeloci(False)
        Else
            ' Inserisce la possibilità di poter inserire nuove righe velocemente.
            UC_ListWiewRighe.ShowBtnAllowInsRigheVeloce(True)
            AddHandler UC_ListWiewRighe.AllowInsRigheVeloci_Click, AddressOf ListView_AllowInsRigheVeloci

            PanelInsRighe.Background = Brushes.DarkGray

            SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo")
            LinkTableCodArt.TxtDesc.Background = Brushes.White
            LinkTableCodArt.TxtDesc.MaxLength = 50

            ' Quick-entry defaults: the quantity comes from GBL_DEFAULTQTA, the price and the
            ' three discounts start at "0", the delivery date comes from the shipping date and the
            ' lot starts blank.
            SettaControlQta("")

            UC_Qta.Quantita = GEAQTA_SetQta(UC_Qta.Quantita, CSng(GBL_DEFAULTQTA), CStr(GBL_DEFAULTQTA))

            UC_Prezzo.TxtPrezzo.Text = "0"
            UC_Prezzo.TxtSc1.Text = "0"
            UC_Prezzo.TxtSc2.Text = "0"
            UC_Prezzo.TxtSc3.Text = "0"

            UC_DataConsInsRighe.DateValue = UC_Documenti_DatiSped1.DateTimePicker_DatiSped.DateValue
            TxtLottoInsRighe.Text = ""

            PanelInsRighe.ToolTip = Traduci("Per inserire velocemente una nuova riga senza dover accedere alla pagina di popup occorre" & vbCrLf &
                                      "inserire i dati in questi spazi e confermare con il comando di 'Inserimento Nuova Riga' posizionato a destra",
                                       GlobalLanguage.ITALIAN_Sigla, , , True)

            ' Changing the article, discounts or quantity in the quick-entry strip raises these
            ' handlers so the row being typed can be updated before it is inserted.
            AddHandler LinkTableCodArt.CodChanged, AddressOf CodArtChanged
            AddHandler UC_Prezzo.ScontiChanged, AddressOf ScontiChanged
            AddHandler UC_Qta.QtaChanged, AddressOf QtaDocChanged

            BtnInsertRow.ToolTip = Traduci("Inserisci Ultima Riga (Ctrl-I)", GlobalLanguage.ITALIAN_Sigla)

            ' Combinazione tastiera per inserire l'ultima riga dell ordine.
            Dim InsCommand As New RoutedCommand
            ' The gesture belongs to a command bound on the window itself, so pressing Ctrl-I
            ' while focus is inside the window runs InsRigaVeloce.
            InsCommand.InputGestures.Add(New KeyGesture(Key.I, ModifierKeys.Control))
            Me.CommandBindings.Add(New CommandBinding(InsCommand, AddressOf InsRigaVeloce))
        End If


        ' The key panel can be edited only while inserting; an existing document keeps its key
        ' fixed.
        If IsInsert = False Then PanelKey.IsEnabled = False

        ' Without the AllowEnter permission only the popup's OK button is hidden; the main menu
        ' bar's save is left as configured above.
        If Not ClsB_Base.Form.IsFormPermit(Me.Name, "", FormPermit_Verify.AllowEnter) Then
            UC_MenuBarPopup.BtnOK.Visibility = Windows.Visibility.Collapsed
        End If

        ' Abilita l'evento di valorizzazione dei codici pagamento.
        PagamChanged_Enabled = True

        Me.Opacity = 1
    End Sub

    ''' <summary>
    ''' Set to True only on the last steps of the Loaded handler, so it is False during the initial
    ''' data load.
    ''' </summary>
    Dim PagamChanged_Enabled As Boolean = False
    Private AssociaControlli_Read_NRighe As Integer = 0
    Private wMA_CodArt As String = ""
    Private wMA_DescrArt As String = ""
    Private wMA_Qta As Single = 1
    Private wPrezzoLetto As Double = 0

    Private Sub ORDI01_WPF_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        'Contollo quando viene caricata la pagina corrente della Lista della tabella
        If IsNewUserAlriNo() Then
            ' Se l'utente non ha  caricato alcun ordine allora visualizza la finestra di aiuto all utente
            If GBL_TOTALI_NUMORD < 1 Then
                ' Se è stata già visualizzata allora non fa nulla.
                If bVisualizzatoAiutoNuovoUtente Then
                    Exit Sub
                End If
                ' La finestra di aiuto è stata visualizzata.
                bVisualizzatoAiutoNuovoUtente = True

                ShowInfoHTML("WDOC01_I.HTM", "Inserisci i dati e le righe del documento quindi premi 'F9'" & vbCrLf &
                             "oppure fai click sulle icona qui sopra per stamparlo", True, 5, UC_MenuBar.Btn_Print)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The billing control's events are switched off while the key and the fields are read, so
    ''' loading values does not trigger its change logic; they are switched back on afterwards.
    ''' </summary>
    Public Sub CaricaControlli()
        'Caricare la chiave 
        UC_Documenti_DatiFatt1.EventDisabled = True
        ' The key is read first, then the full record, both in READ_ONLY mode.
        AssociaControlliKey(GlobalIOMode.READ_ONLY)
        'Cercare Effettivamente se il dato è presente
        AssociaControlli(GlobalIOMode.READ_ONLY, True, False)
        UC_Documenti_DatiFatt1.EventDisabled = False

    End Sub

#Region "Gestione Tab Righe di un Ordine"

    Public Sub LV_Selection_Click_NRiga(NRiga As Integer)
        ' The flag on ClsObj guards against re-entry: it is cleared while the row is handled, so
        ' clicks raised by the change handling are ignored, and then set back.
        If ClsObj.ListView_Row_EventRowClickEnabled = False Then Exit Sub
        ' Serve ad evitare troppi eventi di ritorno.
        ClsObj.ListView_Row_EventRowClickEnabled = False

        ListView_Row_KeyManagement(GlobalManagementFunction.Change, NRiga)

        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub

#End Region

End Class
