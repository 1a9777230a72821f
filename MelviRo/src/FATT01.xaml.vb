' A WPF window for creating or editing a customer invoice. The constructor only stores the record
' key and the insert flag. The Loaded handler wires menu, grid, date and sub-control events to
' handlers, shows or hides panels according to user role and global settings, fills the controls
' through CaricaControlli, and then sets up quick row insertion. Row edits arrive either from grid
' clicks or from row commands and all pass through ListView_Row_KeyManagement. That method opens
' InvoiceRowEditor when needed, writes the result into ClsObj's row list, refreshes the grid and
' recomputes the totals. Boolean flags such as ValorizzaTotaliFattura_Enabled and
' PagamChanged_Enabled are switched around these steps to hold back handlers while the form is
' being filled.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.Form
Imports ClsB_Base.DB_EXEC
Imports LormeTo
Imports LormeTo.Gea
Imports LormeTo.ALRINO
Imports GarroNor.GeaForm
Imports GarroNor.ALRINO
Imports System.Windows.Input
Imports GarroNor
Imports ClsB_BaseUC
Imports System.Windows.Media
Imports System.Data.OleDb

Partial Public Class InvoiceWindow
    Inherits System.Windows.Window
    '--- VARIABILI FORM ----------------------------------------
    Protected DataGridEvent_Enabled As Boolean = False
    ''' <summary>
    ''' Both values are set once by the constructor. IsInsert is also passed to the menu bar and
    ''' decides whether PanelKey stays editable after loading.
    ''' </summary>
    Private KeyID As Long
    Private IsInsert As Boolean
    ''' <summary>
    ''' Starts False and is set True only as the last setup step in the Loaded handler.
    ''' </summary>
    Private PagamChanged_Enabled As Boolean = False
    Private ClsObj As FatturaClienti
    ''' <summary>
    ''' Cleared by CaricaControlli while the controls are refreshed, and set back before that
    ''' method's single explicit totals call.
    ''' </summary>
    Private ValorizzaTotaliFattura_Enabled As Boolean = True
    ''' <summary>
    ''' Makes the new-user help in the Activated handler appear at most once per window instance,
    ''' even though Activated fires every time the window regains focus.
    ''' </summary>
    Private bVisualizzatoAiutoNuovoUtente As Boolean = False
    Dim AssociaControlli_Read_NRighe As Integer = 0
    Dim FirmaCompilatore As Byte() = Nothing
    Dim FirmaConducente As Byte() = Nothing
    Dim FirmaDestinatario As Byte() = Nothing
    Dim _articleCode As String = "" '--- MEMORIZZA ULTIMO ARTICOLO MOVIMENTATO
    Dim wMA_DescrArt As String = "" '--- MEMORIZZA ULTIMA DESCRIZIONE ARTICOLO MOVIMENTATO
    Dim _articleQuantity As Single = 1 '--- MEMORIZZA ULTIMA QTA MOVIMENTATA
    Dim wPrezzoLetto As Double = 0.0 '--- serve a verificare le condizioni praticate ai clienti
    '----------------------------------------------------------


    '---------------------------------------------------------------------------------------------
    '---------------------------------------------------------------------------------------------
    '---------------------------------------------------------------------------------------------
    Public Sub New(ByVal iKeyID As Long, ByVal iIsInsert As Boolean)
        InitializeComponent()
        ' Nothing else happens here; all control setup waits for the Loaded event, so both values
        ' must be supplied before the window is shown.
        KeyID = iKeyID
        IsInsert = iIsInsert
    End Sub

    '---------------------------------------------------------------------------------------------
    '---------------------------------------------------------------------------------------------
    '---------------------------------------------------------------------------------------------
    Private Sub FATT01_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The window stays almost transparent while its controls are configured, so the half-built
        ' form is not seen; opacity returns to 1 at the end of this handler.
        Me.Opacity = 0.05

        SetWindow(Me, "Gestione Fatture", True, True)

        VerificaCodiceIdentificazione()

        Dim wVerify As Boolean = False
        ' wVerify is True only when the Protect permission check passes for this form, and it is
        ' handed to the menu bar together with the insert flag.
        If IsFormPermit(Me.Name, "", FormPermit_Verify.FormPermit_Protect) Then wVerify = True
        UC_MenuBar.SetControl(IsInsert, New FatturaClienti, wVerify)
        ' Save and Exit on this bar and on the popup bar both go to the same btnOk_Click and
        ' btnCancel_Click handlers, so either bar behaves the same for those two actions.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint
        AddHandler UC_MenuBar.FPrintDelete, AddressOf AnnullaStampa
        AddHandler UC_MenuBar.FEFATT_CreaXml, AddressOf CreaFatturaPA
        AddHandler UC_MenuBar.FEFATT_InviaPEC, AddressOf InviaFatturaPA
        AddHandler UC_MenuBar.FEFATT_InviaSDI, AddressOf InviaFatturaPA_SDI
        AddHandler UC_MenuBar.FEFATT_VerificaSDI, AddressOf VerificaFatturaPA_SDI

        ' A row click reaches ListView_Row_KeyManagement through LV_Selection_Click_NRiga, which
        ' adds a re-entry guard, while row key commands reach it directly.
        AddHandler UC_ListWiewRighe.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        AddHandler UC_ListWiewRighe.Row_KeyManagement, AddressOf ListView_Row_KeyManagement

        AddHandler DateTimeDataReg.DateChanged, AddressOf DataOraDataReg_DateChanged
        AddHandler UC_NumDoc.DateDataDoc.DateChanged, AddressOf DataOraDataDoc_DateChanged

        '--- BARRA CON IL PULSANTE 'OVERRIDE'
        UC_MenuBarPopup.SetControl(False, True, False)

        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        CreaBarraMenu()

        UC_NumDoc.SetControl("Documento", True, 1000)
        UC_NumPartita.SetControl("Partita", False, 1000)
        Gea.SetComboBox_Tipofattura(ComboTipoFattura, "F")

        LormeTo.Gea.SetRadioButton_StatoFatturaClienti(SuperRadioButtonStato)

        Gea.SetComboBox_ContoCorrente(ComboContoCorrente)

        UC_Documenti_CliFor1.SetControl(True, True, "F")
        AddHandler UC_Documenti_CliFor1.CodCliForFattChanged, AddressOf CodCliForFattChanged
        UC_Documenti_DatiFatt1.SetControl(UC_Documenti_CliFor1)
        UC_Documenti_DatiFatt1.SuperRadioButton_RaggrBolle.Visibility = Windows.Visibility.Hidden
        AddHandler UC_Documenti_DatiFatt1.SpeseChanged, AddressOf DatiFatt_SpeseChanged
        AddHandler UC_Documenti_DatiFatt1.PagamChanged, AddressOf DatiFatt_PagamChanged
        AddHandler UC_Documenti_DatiFatt1.CodCliForFatChanged, AddressOf DatiFatt_CodCliforFatChanged
        ' The panel starts hidden; VisuaPanelCodiceMAV is called only after CaricaControlli has
        ' loaded the data.
        PanelCodiceMAV.Visibility = Windows.Visibility.Hidden
        UC_Documenti_DatiSped1.SetControl(UC_Documenti_CliFor1)
        AddHandler UC_Documenti_DatiSped1.CalcolaAspettoColliPeso, AddressOf CalcolaAspettoColliPeso
        UC_Documenti_Jolly1.SetControl(UC_Documenti_CliFor1)

        GarroNor.ALRINO.SetLinkTables(LinkTable_Magaz, GEA_SetLinkTable.Anag, "Magazzino Provenienza Merce", "", True, True, False)

        SuperTextNomeFileAllegato1_XmlEFatt.SetControl(UCWPF_SuperText.TypeOfText.SimpleText, "Nome File da allegare", GlobalFileType.GlobalFileTye_XmlFattElettronica)


        PanelAmministratore.Visibility = Windows.Visibility.Hidden
        ' Only administrators see PanelAmministratore, and for them the operator, reference and
        ' last-modified fields are disabled, so these can be read but not edited.
        If GBLUSER_ADMIN Then
            TxtOperatore.IsEnabled = False
            TxtRifMovMag.IsEnabled = False
            TxtRifMovCont.IsEnabled = False
            DateTimeDataUltMod.IsEnabled = False

            PanelAmministratore.Visibility = Windows.Visibility.Visible
        End If

        If Not Gea.VisualizzaPrezziVendita() Then
            UC_Prezzo.Visibility = Windows.Visibility.Hidden
        End If

        If Not Gea.GetGBL_LIQIVAxDATADOC_DATAUTENTE() Then
            PanelDataLiqIVA.Visibility = Windows.Visibility.Hidden
        End If
        CheckBoxNotUpdatable.Foreground = Brushes.Navy
        CheckBoxStampata.Foreground = Brushes.Navy
        CheckBoxFatturata.Foreground = Brushes.Navy

        If Not GBL_AUTOFFICINE Then
            PanelAutoff.Visibility = Windows.Visibility.Hidden
        End If

        BTNRicDatiPA.ToolTip = Traduci("Compila i dati relativi all'ordine di acquisto prelevandoli dalla cella 'Vs.Riferimento' dell'ordine" & vbCrLf &
              "Nel caso siano presenti righe relative a ordini diversi cattura i dati del primo ordine trovato")

        LabelTotImpon.Foreground = Brushes.Navy
        LabelTotImpos.Foreground = Brushes.Navy
        LabelTotFat.Foreground = Brushes.Navy

        ' Runs after every sub-control has received its SetControl call, because loading fills
        ' those controls.
        CaricaControlli()
        VisuaPanelCodiceMAV()

        If APPLICATION_INSVELOCERIGHE_DISABLE Then
            ListView_AllowInsRigheVeloci(False)
        Else
            UC_ListWiewRighe.ShowBtnAllowInsRigheVeloce(True)
            AddHandler UC_ListWiewRighe.AllowInsRigheVeloci_Click, AddressOf ListView_AllowInsRigheVeloci

            '--- LINK TABLE ------------------------------------------
            PanelInsRighe.Background = Brushes.DarkGray
            GarroNor.ALRINO.SetLinkTables(LinkTableCodArt, LormeTo.GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo", "", True, True, False)
            LinkTableCodArt.TxtDesc.Background = Brushes.White
            LinkTableCodArt.TxtDesc.MaxLength = 50

            SettaControlQta("")
            ' Quantity starts from the global default, and the article code, price, discounts and
            ' commissions start empty or "0", so each quick row begins from a known state.
            UC_Qta.Quantita = Gea.GEAQTA_SetQta(UC_Qta.Quantita, GBL_DEFAULTQTA, GBL_DEFAULTQTA)

            UC_Prezzo.TxtPrezzo.Text = "0" '< prezzo
            UC_Prezzo.TxtSc1.Text = "0"
            UC_Prezzo.TxtSc2.Text = "0"
            UC_Prezzo.TxtSc3.Text = "0"

            TxtPercProvvAg.Text = "0" '< percentuale provvigioni agenti
            TxtPercProvvSub.Text = "0" '< percentuale provvigioni subagenti
            TxtLottoInsRighe.Text = ""
            PanelInsRighe.ToolTip = Traduci("Per inserire velocemente una nuova riga senza dover accedere alla pagina di popup occorre" & vbCrLf &
                 "inserire i dati in questi spazi e confermare con il comando di 'Inserimento Nuova Riga' posizionato a destra", , True, True, True)

            AddHandler LinkTableCodArt.CodChanged, AddressOf CodArtChanged
            AddHandler UC_Prezzo.ScontiChanged, AddressOf ScontiChanged
            AddHandler UC_Qta.QtaChanged, AddressOf QtaDocChanged

            '--- TASTI FUNZIONE PER INSERIMENTO VELOCE DELLA RIGA
            BtnInsertRow.ToolTip = Traduci("Inserisci Ultima Riga (Ctrl-I)")

            Dim cmd As New RoutedCommand()
            cmd.InputGestures.Add(New KeyGesture(Key.I, ModifierKeys.Control))
            CommandBindings.Add(New CommandBinding(cmd, AddressOf InsRigaVeloce))
        End If

        ' For an existing invoice the key panel is locked, so the identifying fields loaded from
        ' the record cannot be changed.
        If Not IsInsert Then
            PanelKey.IsEnabled = False
        End If

        ' Without the Protect permission, the popup bar's OK button is hidden and only its exit
        ' action remains.
        Dim wPerm As Boolean = IsFormPermit(Me.Name, "", FormPermit_Verify.FormPermit_Protect)
        If Not wPerm Then
            UC_MenuBarPopup.BtnOK.Visibility = Windows.Visibility.Hidden
        End If

        ' This is the last step before the window becomes fully visible.
        PagamChanged_Enabled = True
        Me.Opacity = 1
    End Sub
    Private Sub FATT01_WPF_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' The help is shown only to a new user who has no invoices yet (GBL_TOTALI_NUMFAT below
        ' 1).
        If Not IsNewUserAlriNo() Then
            Exit Sub
        End If
        If GBL_TOTALI_NUMFAT >= 1 Then
            Exit Sub
        End If

        '--- CONTROLLO CHE IL TASTO STAMPA NON SIA ABILITATO E MOSTRO HELP SE ABILITATO
        If bVisualizzatoAiutoNuovoUtente Then
            Exit Sub
        End If
        ' The flag is set before the help is shown, so the Activated event that fires again when
        ' focus returns does not show it a second time.
        bVisualizzatoAiutoNuovoUtente = True

        ShowInfoHTML("WDOC01_I.HTM", "Inserisci i dati e le righe del documento quindi premi 'F9'" & vbCrLf &
                      "oppure fai click sulle icona qui sopra per stamparlo", True, 5, UC_MenuBar.Btn_Print)

    End Sub
    '---------------------------------------------------------------------------------------------
    '---------------------------------------------------------------------------------------------
    '---------------------------------------------------------------------------------------------
    Public Sub CaricaControlli()
        ' Both the totals calculation and the DatiFatt events are switched off while the key
        ' fields and then the data fields are refreshed. They are switched back on in reverse
        ' order, and the totals are then computed once on the full data.
        ValorizzaTotaliFattura_Enabled = False
        UC_Documenti_DatiFatt1.EventDisabled = True

        AssociaControlliKey(GlobalIOMode.IOMode_REFRESH)
        AssociaControlli(GlobalIOMode.IOMode_REFRESH, True, False)

        UC_Documenti_DatiFatt1.EventDisabled = False
        ValorizzaTotaliFattura_Enabled = True
        ValorizzaTotaliFattura()
    End Sub
    Public Sub LV_Selection_Click_NRiga(NRiga As Integer)
        ' This is a re-entry guard: clicks that arrive while a row is already being handled are
        ' ignored. ListView_Row_KeyManagement catches every exception, so the flag is always reset
        ' afterwards.
        If Not ClsObj.ListView_Row_EventRowClickEnabled Then
            Exit Sub
        End If
        ClsObj.ListView_Row_EventRowClickEnabled = False
        ListView_Row_KeyManagement(ClsB_Base.Global.GlobalManagementFunction.Management_Select, NRiga)

        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub
    ''' <summary>
    ''' Riga carries the row number as text and is converted to Integer where it is used. Only New
    ''' and Select open the row popup; every other function goes straight to
    ''' Load_WpfListView_RowManagement. Any exception is shown to the user, the window opacity is
    ''' restored and the list is left as far as it got.
    ''' </summary>
    Public Sub ListView_Row_KeyManagement(ByVal Funct As GlobalManagementFunction, ByVal Riga As String)
        Try
            ' Returns quietly when no invoice object exists yet.
            If ClsObj Is Nothing Then
                Exit Sub
            End If

            If Funct = GlobalManagementFunction.Management_New Then
                ' A new row always starts from the default values, and those defaults replace
                ' whatever row was current before.
                ClsObj.FattureCliente_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.FattureCliente_Riga_Current)
            End If


            Dim wErri As Boolean = False
            Dim wSelect As Boolean = False

            If Funct = GlobalManagementFunction.Management_Select Then
                wSelect = True
            End If

            Select Case Funct
                Case ClsB_Base.Global.GlobalManagementFunction.Management_New
                    ' This hint appears only for a new user with no invoices and an empty row
                    ' list. The quick-entry panel turns yellow, and the short wait with DoEvents
                    ' lets the colour paint before the tooltip message is shown.
                    If IsNewUserAlriNo() Then
                        If GBL_TOTALI_NUMFAT < 1 Then
                            If ClsObj.FattureCliente_Righe.Count = 0 Then
                                PanelInsRighe.Background = Brushes.Yellow
                                Wait(0.1) : DoEvents()
                                Dim wMsg As String = "Per rendere più veloce l'inserimento delle righe" & vbCrLf &
                                                       "puoi usare i controlli posti sopra la griglia"
                                MessaggioToolTop(wMsg, 4, UC_MenuBar.Btn_Print)
                            End If
                        End If
                    End If
            End Select

            Select Case Funct
                Case ClsB_Base.Global.GlobalManagementFunction.Management_Select, ClsB_Base.Global.GlobalManagementFunction.Management_New
                    ' A row number beyond the list count is treated as a new row. For example,
                    ' with 3 rows and Riga "4" the current row is reset to defaults and wSelect is
                    ' cleared, so cancelling the popup does not exit early but runs the delete
                    ' step further down.
                    If Conv(Riga, VariantType.Integer) > ClsObj.FattureCliente_Righe.Count Then
                        ClsObj.FattureCliente_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.FattureCliente_Riga_Current)
                        wSelect = False
                    ElseIf Funct = GlobalManagementFunction.Management_Select Then
                        ' For a valid Select, the popup works on the stored row at that position.
                        ClsObj.FattureCliente_Riga_Current = ClsObj.FattureCliente_Righe(Conv(Riga, VariantType.Integer))
                    End If

                    Me.Opacity = 0.5
                    ' The popup receives the current row plus header context: customer, operating
                    ' site, currency, agents, payment terms, language, document date, CONAI
                    ' percentage and warehouse. All of these are read from the header controls at
                    ' the moment the popup opens.
                    Dim cWin As New InvoiceRowEditor
                    cWin.Riga = ClsObj.FattureCliente_Riga_Current
                    cWin.CodCliFor = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String)
                    cWin.CodSedeOp = Conv(UC_Documenti_CliFor1.TextCodSedeOp.Text, VariantType.String)
                    cWin.Valuta = GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa, True)
                    cWin.CodAgente = Conv(GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Agente, True), VariantType.String)
                    cWin.CodSubAgente = Conv(GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_SubAgente, True), VariantType.String)
                    cWin.CodPagam = GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Pagam, True)
                    cWin.Lingua = Conv(UC_Documenti_DatiFatt1.SuperRadioButton_Lingua.SelectedIndex, VariantType.Integer)
                    cWin.DataDoc = Conv(UC_NumDoc.DateDataDoc.DateValue, VariantType.Date)
                    cWin.PercCONAI = Conv(UC_Documenti_DatiSped1.TxtPercConai.Text, VariantType.Single)

                    cWin.Magaz = Conv(LinkTable_Magaz.TxtCod.Text, VariantType.String)
                    cWin.Owner = Me
                    ' On OK, the edited row becomes the current row. On cancel, wErri is set; a
                    ' real Select then leaves the list untouched, while a New row continues so
                    ' that its placeholder can be added and then removed.
                    If cWin.ShowDialog Then
                        ClsObj.FattureCliente_Riga_Current = cWin.Riga
                    Else
                        wErri = True
                        If wSelect Then
                            Me.Opacity = 1
                            Exit Sub
                        End If
                    End If
                    Me.Opacity = 1
            End Select


            ' The list returned by the row-management call replaces ClsObj's row list. Every
            ' function except New and Select arrives here directly.
            ClsObj.FattureCliente_Righe = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.FattureCliente_Righe, ClsObj.FattureCliente_Riga_Current)

            ' A cancelled New row is removed by running Delete with the same Riga on the list that
            ' was just updated.
            If wErri Then
                ClsObj.FattureCliente_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.Management_Delete, Riga, ClsObj.FattureCliente_Righe, ClsObj.FattureCliente_Riga_Current)
            End If

            ' The grid is refreshed in every path that reaches this point, including a cancelled
            ' new row.
            ClsObj.RefreshListView_Righe(True, True)

            ' Totals are recomputed only when no popup was cancelled. Functions that do not open a
            ' popup therefore always update the totals.
            If Not wErri Then
                ValorizzaTotaliFattura()
            End If
        Catch ex As Exception
            ' Opacity is restored here because the exception may occur while the popup has the
            ' window faded to 0.5.
            Me.Opacity = 1
            Messaggio(ex.Message, "", True, False, False)
        End Try
    End Sub


End Class
