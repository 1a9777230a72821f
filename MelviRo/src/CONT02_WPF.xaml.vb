' Backs a modal WPF window for viewing, inserting, editing, duplicating, deleting and printing one
' accounting journal entry, made of header fields and a list of debit and credit lines. On load it
' wires the menu bar and list view events, fills the combos and then calls CaricaControlli, which
' rebuilds ClsObj from KeyID and copies its values into the controls. Saving runs the other way:
' FSave reads the key and every bound field back into ClsObj and calls its Salva. Lines change
' through a JournalLineWindow dialog, the quick-insert panel or the automatic lines built from a
' chosen causale, and each path ends by refreshing the list and, for the first two, the totals.
' ClsObj is shared by all handlers, so CaricaControlli must have run before any row, causale or
' total routine touches it.
#Region "Imports"

Imports System
Imports System.IO
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports ClsB_Base
Imports ClsB_BaseUC
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Form
Imports LormeTo
Imports LormeTo.Gea
Imports GarroNor
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Net.Mail
Imports ClsB_Base.GlobalF35

#End Region

Class AccountingEntryWindow

#Region "Property"

  ''' <summary>
  ''' Key of the entry being edited; AssociaControlli sets it to 0 when saving a new entry and
  ''' DuplicaDocumento replaces it with the key of the copy.
  ''' </summary>
  Dim KeyID As Long ' Chiave del documento
  ''' <summary>
  ''' Decides whether TxtCod is read back into KeyID on save and whether the key panel stays
  ''' enabled.
  ''' </summary>
  Dim IsInsert As Boolean ' = True se il documento è in condizione di inserimento

  ''' <summary>
  ''' These three start at today and, after each successful save, take the dates just saved;
  ''' AssociaControlli writes them into the date controls whenever it loads with KeyID 0.
  ''' </summary>
  Dim SalvaDataReg As DateTime = Now.Date
  ''' <summary>
  ''' Last registration date seen by the window, which DataChanged compares against to find which
  ''' other dates still follow the registration date.
  ''' </summary>
  Dim SalvaDataRegInput As DateTime = Now.Date
  Dim SalvaDataDoc As DateTime = Now.Date
  Dim SalvaDataComp As DateTime = Now.Date

  ''' <summary>
  ''' Built by AssociaControlli on each load with UC_ListWiew attached; EliminaRecord replaces it
  ''' with an instance built with Nothing in place of the list view.
  ''' </summary>
  Dim ClsObj As MovimentoContabilita ' = Nothing    Oggetto principale della classe

#End Region ' Property

#Region "New"

  '*************************************
  '* Creatore
  '*************************************
  Public Sub New(iKeyID As Long, iIsInsert As Boolean)
    MyBase.New()

    Call InitializeComponent()

    ' Both values are stored here so that the Loaded handler and the binding routines can use them
    ' later.
    Me.KeyID = iKeyID
    Me.IsInsert = iIsInsert
  End Sub

#End Region ' New

#Region "Load"

  '************************************************************************
  '* Caricamento di una form
  '************************************************************************
  Sub CONT02_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

    ' The window stays almost transparent while it is set up and goes back to full opacity at the
    ' end of this handler.
    Me.Opacity = 0.05

    ' Set dei lables della form e di UC_MenuBar
    GlobalF35.SetWindow(Me, "Gestione Movimenti di Prima Nota", True, True)

    ' Verifica del codice di identificazione
    Call VerificaCodiceIdentificazione()

    ' Set dei Comandi relativi al menu standard
    UC_MenuBar.SetControl(IsInsert, New MovimentoContabilita(0, False, Nothing, Nothing, Nothing, Nothing, Nothing), False)
    ' Save, exit, delete and print on the menu bar run this window's own routines; a row click or
    ' a row key function in the list view goes to the row management routines below.
    AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
    AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
    AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
    AddHandler UC_MenuBar.FPrint, AddressOf FPrint
    AddHandler UC_ListWiew.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
    AddHandler UC_ListWiew.Row_KeyManagement, AddressOf ListView_Row_KeyManagement
    CreaBarraMenu()

    Call Gea.SetComboBox_CausaleCont(ComboCausale)
    ' DataChanged is attached before CaricaControlli runs, so the registration date set during
    ' loading goes through it as well.
    AddHandler DateTimeDataMov.DateChanged, AddressOf DataChanged

    UC_NumDoc.SetControl("Documento", False, 1000)
    UC_NumProt.SetControl("Protocollo", False, 0)
    Call ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente/Fornitore")
    Call Gea.SetComboBox_Divisa(ComboDivisa)

    ' The administrator panel is shown, though disabled, only when GBLUSER_ADMIN is True; for
    ' every other user it stays hidden.
    PanelAmministratore.Visibility = Windows.Visibility.Hidden
    If GBLUSER_ADMIN = True Then
      PanelAmministratore.IsEnabled = False
      PanelAmministratore.Visibility = Windows.Visibility.Visible

    End If

    If Gea.GBL_GESTIONE_IVAXAUTOTRASPORTATORI = False Then CheckFa_NON_POSTICIPARE_SUREGIVA.Visibility = Windows.Visibility.Hidden
    If Gea.GetGBL_LIQIVAxDATADOC_DATAUTENTE() = False Then PanelDataLiqIVA.Visibility = Windows.Visibility.Hidden

    PanelInsert.Visibility = Windows.Visibility.Hidden
    PanelInsert.Visibility = Windows.Visibility.Visible
    PanelInsert.Background = Brushes.DarkGray

    Call ALRINO.SetLinkTables(LinkTable_RowCodPC_Dare, GEA_SetLinkTable.Contropartita, "Conto Dare")
    Call ALRINO.SetLinkTables(LinkTable_RowCodPC_Avere, GEA_SetLinkTable.Contropartita, "Conto Avere")

    BtnInsertResiduo.ToolTip = "Residuo"
    LabelTotDare.Foreground = Brushes.Black
    LabelTotAvere.Foreground = Brushes.Black
    LabelSaldo.Foreground = Brushes.Black

    PanelVecchioSpesometro.Visibility = Windows.Visibility.Hidden

    ' Caricamento dei dati nella form
    Call CaricaControlli()

    BtnInsertRow.ToolTip = [Global].Traduci("Inserisci Ultima Riga (Ctrl-I)")
    Dim Comando As RoutedCommand
    Comando = New RoutedCommand
    Comando.InputGestures.Add(New KeyGesture(Key.I, ModifierKeys.Control))
    CommandBindings.Add(New CommandBinding(Comando, AddressOf InsRigaVeloce))

    ' For an existing entry the key panel is locked, which matches AssociaControlliKey reading the
    ' key back only while inserting.
    If IsInsert = False Then PanelKey.IsEnabled = False
    ' Without permission for this form the OK button is hidden; CreaBarraMenu checks the same
    ' permission before adding its menu.
    If Not ClsB_Base.Form.IsFormPermit(Me.Name) Then Me.btnOk.Visibility = Windows.Visibility.Hidden

    Me.Opacity = 1
  End Sub

  '*************************************
  '* Carica tutti i controlli nella form
  '*************************************
  Public Sub CaricaControlli()

    ' The key has to be bound before the fields, because AssociaControlli OUT builds a fresh
    ' ClsObj from KeyID.
    Call AssociaControlliKey(GlobalIOMode.OUT)
    Call AssociaControlli(GlobalIOMode.OUT)
  End Sub

#End Region ' Load

#Region "Gestione Load e Save"

  Private Sub BtnInfo16_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnInfo16.Click
    ' Warns that edits made here can be overwritten when the source document is saved again.
    [Global].Messaggio("Le modifiche ai movimenti dovrebbero essere fatte sui documenti che le hanno generate piuttosto che da qui." & vbCrLf &
                     "Una eventuale modifica successiva del documento padre ricoprirebbe le modifiche apportate in questa sede.")
  End Sub

  '****************************************************************
  '* Gestione dei tasti funzione per uno specifico rigo del tabulato
  '****************************************************************************************
  Public Sub LV_Selection_Click_NRiga(NRiga As Integer)

    ' This flag on ClsObj guards against re-entry, so a click that arrives while the row dialog is
    ' still open is ignored; it is cleared before the work starts and set again afterwards.
    If ClsObj.ListView_Row_EventRowClickEnabled = False Then Exit Sub
    ClsObj.ListView_Row_EventRowClickEnabled = False

    ' A click on a row is always handled as a Modifica of that row number.
    Call ListView_Row_KeyManagement(GlobalManagementFunction.Modifica, NRiga)

    ClsObj.ListView_Row_EventRowClickEnabled = True
  End Sub

  ''' <summary>
  ''' Row functions other than Modifica and InsertNewRow skip the dialog and go straight to
  ''' Load_WpfListView_RowManagement, and after that to the list and totals refresh.
  ''' </summary>
  Public Sub ListView_Row_KeyManagement(Funct As GlobalManagementFunction, Riga As String)
    Try

      If ClsObj Is Nothing = False Then

        Select Case Funct
          Case GlobalManagementFunction.InsertNewRow
            ClsObj.MovimentiContabilita_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.MovimentiContabilita_Riga_Current)

        End Select

        ' GestFattureCliente marks a dialog that was cancelled; GestFattureClienteForceNew marks
        ' an edit of a row that already exists, where a cancel must leave the list unchanged.
        Dim GestFattureCliente As Boolean = False
        Dim GestFattureClienteForceNew As Boolean = False

        ' Gestione delle istanze su cui lavorare
        If Funct = GlobalManagementFunction.Modifica Then GestFattureClienteForceNew = True
        Select Case Funct
          Case GlobalManagementFunction.Modifica, GlobalManagementFunction.InsertNewRow
            ' A Modifica whose row number is past the end of the list is treated as a new row; for
            ' example, with 3 lines a click on row 4 edits a row reset to its defaults, and a
            ' cancel then takes the add-then-delete path.
            If [Global].Conv(Riga, VariantType.Integer) > ClsObj.MovimentiContabilita_Righe.Count Then
              ClsObj.MovimentiContabilita_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.MovimentiContabilita_Riga_Current)
              GestFattureClienteForceNew = False

            End If

            If Funct = GlobalManagementFunction.Modifica AndAlso GestFattureClienteForceNew = True Then
              ' Only a real existing row is loaded as the current row before the dialog opens.
              ClsObj.MovimentiContabilita_Riga_Current = ClsObj.MovimentiContabilita_Righe([Global].Conv(Riga, VariantType.Integer))
            End If
            ' The window is dimmed while the modal dialog is open, and its opacity is restored on
            ' every exit path, including the catch below.
            Me.Opacity = 0.5
            ' The dialog receives the selected causale and the current row's account, and then the
            ' header values that the line editor needs.
            Dim FGestRiga = New JournalLineWindow(ClsB_Base.Form.GetComboBox_Value(ComboCausale), ClsObj.MovimentiContabilita_Riga_Current.CodPC)

            FGestRiga.DataComp = [Global].Conv(DateTimeDataComp.DateValue, VariantType.Date)
            FGestRiga.Riga = ClsObj.MovimentiContabilita_Riga_Current
            FGestRiga.NumMov = [Global].Conv(TxtCod.Text, VariantType.Long)
            FGestRiga.NumDoc.Serie = [Global].Conv(UC_NumDoc.TxtSerie.Text, VariantType.String)
            FGestRiga.NumDoc.Numero = [Global].Conv(UC_NumDoc.TxtNumero.Text, VariantType.Long)
            FGestRiga.NumDoc.Ext = [Global].Conv(UC_NumDoc.TxtExt.Text, VariantType.String)
            FGestRiga.NumDoc.Data = [Global].Conv(UC_NumDoc.DateDataDoc.DateValue, VariantType.Date)
            FGestRiga.CliFor = [Global].Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)
            FGestRiga.Owner = Me
            ' On OK the edited row becomes the current row; on cancel an existing row ends the
            ' routine with nothing changed.
            If FGestRiga.ShowDialog() = True Then
              ClsObj.MovimentiContabilita_Riga_Current = FGestRiga.Riga
            Else
              GestFattureCliente = True
              If GestFattureClienteForceNew = True Then
                Me.Opacity = 1
                Exit Sub
              End If
            End If
            Me.Opacity = 1
        End Select

        ClsObj.MovimentiContabilita_Righe = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.MovimentiContabilita_Righe, ClsObj.MovimentiContabilita_Riga_Current)
        ' When the dialog was cancelled for a new row, the row just applied is deleted again
        ' straight away, so the list ends up as it was.
        If GestFattureCliente = True Then ClsObj.MovimentiContabilita_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.Cancella, Riga, ClsObj.MovimentiContabilita_Righe, ClsObj.MovimentiContabilita_Riga_Current)

        Call ClsObj.RefreshListView_Righe()
        Call ValorizzaDareAvere()
      End If

    Catch ex As Exception
      ' Any failure restores the opacity and shows the message, and it skips the list and totals
      ' refresh.
      Me.Opacity = 1
      [Global].Messaggio(ex.Message)

    End Try

  End Sub

#End Region ' Gestione Load e Save

#Region "Gestione Toolbar Menu"

  '********************************************************
  '* Crea la barra dei menu specifici della form
  '********************************************************
  Public Sub CreaBarraMenu()
    ' Adds a Funzioni menu with entries to duplicate the entry and to open the invoice that
    ' produced it, but only for users who have permission for this form.
    If ClsB_Base.Form.IsFormPermit(Me.Name) = True Then
      Dim MenuFunzioni As MenuItem 'Menu
      MenuFunzioni = GlobalF35.Wpf_SetMenuItem("Funzioni")
      MenuFunzioni.Items.Add(GlobalF35.Wpf_SetMenuItem("Duplica Movimento", AddressOf DuplicaDocumento, "copy.png"))
      MenuFunzioni.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione Fattura", AddressOf GestFatt, "MelviRo.png"))
      UC_MenuBar.AddMenu(MenuFunzioni)
    End If
  End Sub

#End Region ' Gestione Toolbar Menu

#Region "Gestione Conferma o Uscita"

  '*************************************************
  '* Uscita senza salvataggio (Click su Annulla)
  '*************************************************
  Private Sub btnCancel_Click()
    ' Setting DialogResult closes the modal window and returns False to the caller.
    Me.DialogResult = False
  End Sub

  '*************************************************
  '* Controlli e Salvataggio (Click su Ok)
  '*************************************************
  Private Sub btnOk_Click()
    ' The window closes with True only after a successful save; if the confirmation is declined or
    ' validation fails, it stays open.
    If Me.FSave(True) = False Then Exit Sub
    Me.DialogResult = True
  End Sub

  '*************************************************
  '* Controlli e Salvataggio (Click su Ok)
  '*************************************************
  Public Function FSave(Optional ChiediConferma As Boolean = True) As Boolean

    ' The window is disabled while controls are read back and saved, and its earlier enabled state
    ' is restored afterwards.
    Dim PrecEn As Boolean = Me.IsEnabled
    Me.IsEnabled = False

    ' Prelevo le informazioni chiave
    Call AssociaControlliKey(GlobalIOMode.IN)

    ' Prelevo tutti i dati dalla form
    FSave = AssociaControlli(GlobalIOMode.IN, ChiediConferma)

    Me.IsEnabled = PrecEn
  End Function

#End Region ' Gestione Conferma o Uscita

#Region "Gestione Caricamento Dati"

  '*****************************************************
  '* Associazione dei controlli Key file della finestra 
  '* direction = 0  --> Out
  '* Direction = 1  --> IN
  '*****************************************************
  Public Sub AssociaControlliKey(Direction As GlobalIOMode)

    ' L'effettivo trasferimento del dato avviene solo nel caso di una nuova gestione
    If Direction = GlobalIOMode.OUT Or IsInsert = True Then
      ' OUT always writes KeyID into TxtCod; IN reads TxtCod back into KeyID only while inserting,
      ' so an existing entry keeps its key.
      Call BindControl(Direction, KeyID, TxtCod)
    End If
  End Sub

  '*****************************************************
  '* Associazione dei controlli file della finestra 
  '* direction = 0  --> Out
  '* Direction = 1  --> IN
  '*****************************************************
  Public Function AssociaControlli(Direction As GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean
    Dim ValTip As String
    Dim Conferma As Boolean

    ' Instanzio l'oggetto principale
    If Direction = GlobalIOMode.OUT Then
      ' Each load discards the previous ClsObj and any lines not yet saved, and rebuilds it from
      ' KeyID attached to the list view.
      ClsObj = New MovimentoContabilita(KeyID, True, Nothing, Nothing, Nothing, Nothing, UC_ListWiew)
    End If

    ' Verifico la coerenza delle informazioni prima di uscire con un salvataggio
    If Direction = GlobalIOMode.IN Then
      If IsInsert = True Then KeyID = 0
      Dim Movimenti_PrimaDelSalvataggio As New MovimentoContabilita(KeyID, False, Nothing, Nothing, Nothing, Nothing, Nothing)
      If ChiediConferma = True Then
        ValTip = [Global].Traduci("Si vuole salvare la registrazione ?")
        ' If the user answers No, the function exits before anything is bound and returns the
        ' default False, so FSave also reports failure.
        Conferma = GlobalF35.Wpf_MessageBox(ValTip, Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes, False) = Forms.DialogResult.Yes
        If Conferma = False Then Exit Function
      End If

    End If

    ' One list of bindings serves both directions, so a field added here is both loaded and saved.
    Call BindControl(Direction, ClsObj.Causale, ComboCausale, 2, "", "TM_CAUSALE")
    Call BindControl(Direction, ClsObj.Descri, TxtDescri, 50, "", "TM_DESCRI")
    Call BindControl(Direction, ClsObj.DataReg, DateTimeDataMov)
    Call BindControl(Direction, ClsObj.DataComp, DateTimeDataComp)
    Call BindControl(Direction, ClsObj.NumDoc.Serie, UC_NumDoc.TxtSerie, 1, "", "TM_TIPODOC")
    Call BindControl(Direction, ClsObj.NumDoc.Numero, UC_NumDoc.TxtNumero)
    Call BindControl(Direction, ClsObj.NumDoc.Ext, UC_NumDoc.TxtExt, 50, "", "TM_EXTDOC")
    Call BindControl(Direction, ClsObj.NumDoc.Data, UC_NumDoc.DateDataDoc)
    Call BindControl(Direction, ClsObj.NumProt.Serie, UC_NumProt.TxtSerie, 1, "", "TM_TIPOPROT")
    Call BindControl(Direction, ClsObj.NumProt.Numero, UC_NumProt.TxtNumero)
    Call BindControl(Direction, ClsObj.NumProt.Ext, UC_NumProt.TxtExt, 50, "", "TM_EXTPROT")
    Call BindControl(Direction, ClsObj.NumProt.Data, UC_NumProt.DateDataDoc)
    Call BindControl(Direction, ClsObj.Fa_Clifor, LinkTableCliFor, 5, "", "TM_FA_CLIFOR")
    Call BindControl(Direction, ClsObj.Fa_Valuta, ComboDivisa, 4, "", "TM_FA_VALUTA")
    Call BindControl(Direction, ClsObj.Fa_ImpVal, Txt_Fa_ImpVal, 0, "€ 0.00", "TM_FA_IMPVAL")
    Call BindControl(Direction, ClsObj.Fa_IVAxCassa, CheckBoxIvaxCassa, 0, "", "TM_FA_IVAXCASSA")
    Call BindControl(Direction, ClsObj.Fa_SplitPayment, CheckBoxSplitPayment, 0, "", "TM_FA_IVAINSOSPENSIONE")
    Call BindControl(Direction, ClsObj.Fa_NON_POSTICIPARE_SUREGIVA, CheckFa_NON_POSTICIPARE_SUREGIVA, 0, "", "TM_FA_NON_POSTICIPARE_SUREGIVA")
    Call BindControl(Direction, ClsObj.DataLiqIVA, DateTimeDataLiqIva)
    Call BindControl(Direction, ClsObj.Fa_AGGIUNGIINELENCO, CheckBoxAggiungiInElenco)
    Call BindControl(Direction, ClsObj.Fa_TOGLIDAELENCO, CheckBoxTogliDaElenco)

    PanelInsert.ToolTip = "Pannello per l'inserimento veloce delle righe della scrittura"

    ' Solo in fase di Out
    If Direction = GlobalIOMode.OUT Then
      ' These four values are only written to the controls and never read back, so they are
      ' display-only in this window.
      Call BindControl(Direction, ClsObj.Operatore, TxtOperatore)
      Call BindControl(Direction, ClsObj.DataUltMod, DateTimeDataUltMod)
      Call BindControl(Direction, ClsObj.Giornale, CheckBoxGiornale)
      Call BindControl(Direction, ClsObj.StRegIVA, CheckBoxRegIVA)
      ' The loaded registration date becomes the baseline that DataChanged compares against.
      SalvaDataRegInput = DateTimeDataMov.DateValue.Date
      ' For a new entry the dates of the last successful save in this window are proposed, which
      ' are today's date before any save.
      If KeyID = 0 Then
        UC_NumDoc.DateDataDoc.DateValue = SalvaDataDoc
        DateTimeDataMov.DateValue = SalvaDataReg
        DateTimeDataComp.DateValue = SalvaDataComp
      End If

      ValorizzaDareAvere()
    End If


    ' Solo in fase di IN 
    If Direction = GlobalIOMode.IN Then
      ' A positive result from Salva means validation failed; the rows that have errors are
      ' highlighted and the save is reported as failed.
      Dim NRiga As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, 0, True)
      If NRiga > 0 Then
        UC_ListWiew.Righe_Evidenzia(ClsObj.Salva_ValidaClasseDettagli_ErroriRiga) ' Evidenzia gli errori sulle righe evidenziabili
        Return False
      End If
      ' After a successful save these dates are kept so that the next new entry in this window
      ' starts from them.
      SalvaDataDoc = UC_NumDoc.DateDataDoc.DateValue.Date
      SalvaDataReg = DateTimeDataMov.DateValue.Date
      SalvaDataComp = DateTimeDataComp.DateValue.Date

    End If

    UC_MenuBar.SetClsLink(ClsObj)
    Return True
  End Function

#End Region ' Gestione Caricamento Dati

#Region "Gestione Stampe"

  '************************************************
  '* Stampa della registrazione contabile 
  '*************************************************************
  Public Function FPrint() As Boolean

    ' Rimanda al salvataggio forzando il salto dei controlli sulla stampa libera
    If FSave(False) = True Then

      ' Printing first saves without asking for confirmation; if that save fails, nothing is
      ' printed and the function returns the default False.
      Call ClsObj.Print("Base")

      Return True
    End If

  End Function

#End Region ' Gestione Stampe

#Region "Altre gestioni"

  '***********************************************
  '* Eliminazione record 
  '************************************************
  Sub EliminaRecord()
    Dim Riga As Integer

    ' Prelevo le informazioni chiave
    Call AssociaControlliKey(GlobalIOMode.IN)

    ' The entry is deleted through a new instance built from the key read back from TxtCod; a
    ' positive result from Elimina means errors, which are shown while the window stays open.
    ClsObj = New MovimentoContabilita(KeyID, False, Nothing, Nothing, Nothing, Nothing, Nothing)
    Riga = ClsObj.Elimina(KeyID, UC_MenuBar.SaltaControlliValidazione)

    If Riga > 0 Then
      ClsObj.WPF_VisuaErrore()
    Else
      ' A successful delete closes the window with True.
      Me.DialogResult = True
    End If

  End Sub

  Public Sub DuplicaDocumento()

    Dim Vale As String = ""

    Vale = Vale & [Global].Traduci("Questo comando crea una copia del documento corrente. Procedere alla duplicazione ?") & vbCrLf
    ' The second button, No, is the default, so pressing Enter does not duplicate the entry.
    If GlobalF35.Wpf_MessageBox(Vale, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False) <> Forms.DialogResult.Yes Then Exit Sub

    ' Se il documento è salvabile lo salva
    If FSave(False) = True Then
      ' The current entry is saved without asking, then CreaNuovoMovimento returns the key of the
      ' copy, and reloading shows the copy in this window.
      KeyID = ClsObj.CreaNuovoMovimento(False)
      Call CaricaControlli()
    End If

  End Sub

#End Region ' Altre gestioni

#Region "Gestione condizioni"

  ''' <summary>
  ''' Dates that still matched the previous registration date move with the new one, and dates the
  ''' user set on their own stay as they are; for example, if registration, competence and document
  ''' dates were all D and registration becomes D+2, competence and document become D+2, while a
  ''' protocol date of D-1 is left alone.
  ''' </summary>
  Public Sub DataChanged()
    ' Rebuilding the date from year, month and day drops any time part before the comparisons.
    Dim NewDate As Date = New DateTime([Global].Conv(DateTimeDataMov.DateValue.Year, VariantType.Integer),
                                       [Global].Conv(DateTimeDataMov.DateValue.Month, VariantType.Integer),
                                       [Global].Conv(DateTimeDataMov.DateValue.Day, VariantType.Integer))

    Try

      If DateTimeDataComp.DateValue.Date = SalvaDataRegInput.Date Then DateTimeDataComp.DateValue = NewDate
      If UC_NumDoc.DateDataDoc.DateValue.Date = SalvaDataRegInput.Date Then UC_NumDoc.DateDataDoc.DateValue = NewDate
      If UC_NumProt.DateDataDoc.DateValue.Date = SalvaDataRegInput.Date Then UC_NumProt.DateDataDoc.DateValue = NewDate

    Catch ex As Exception

    End Try

    ' The baseline is updated even when one of the updates above fails.
    SalvaDataRegInput = NewDate

  End Sub

  Private Sub ComboCausale_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboCausale.SelectionChanged
    Dim Causale As String = ""

    Try
      ' When nothing is selected the conversion throws, the error is ignored and Causale stays an
      ' empty string.
      Causale = [Global].Conv(ComboCausale.SelectedValue.Value, VariantType.String)
    Catch ex As Exception

    End Try

    ' The causale codes are compared as strings against the configured ranges for customer and
    ' supplier invoices; the invoice panels are shown only for a code inside one of those ranges.
    If (Causale >= GetGBL_PRIMACAUSCONTFATTCLI() And Causale <= GetGBL_ULTIMACAUSCONTFATTCLI()) Or
      (Causale >= GetGBL_PRIMACAUSCONTFATTFOR() And Causale <= GetGBL_ULTIMACAUSCONTFATTFOR()) Then

      PanelFattura.Visibility = Windows.Visibility.Visible
      PanelInfo1.Visibility = Windows.Visibility.Visible
    Else
      PanelFattura.Visibility = Windows.Visibility.Hidden
      PanelInfo1.Visibility = Windows.Visibility.Hidden
    End If


    ' While inserting, each causale chosen appends automatic lines for its account,
    ' counter-account and VAT account, and lines already in the list are not removed.
    If IsInsert = True Then
      Dim NRighe As Integer = ClsObj.MovimentiContabilita_Righe.Count - 1
      Dim objCausale As New LormeTo.CausaleContabilita(Causale)
      ' Slots 1 to 3 hold the three accounts in a fixed order; slot 0 is not used.
      Dim PianoConto(3) As String
      PianoConto(1) = objCausale.Conto
      PianoConto(2) = objCausale.Controp
      PianoConto(3) = objCausale.ContoIVA
      Dim i As Integer = 0
      Dim Importo As Double = 0
      Dim AddScritturaAutomatica As Boolean = False

      For i = 1 To 3
        ' An account that is empty or equal to "???" is skipped and gets no line.
        If PianoConto(i) <> "" And PianoConto(i) <> "???" Then
          ' A failure while building one account's line is ignored, and the remaining accounts are
          ' still processed.
          Try
            AddScritturaAutomatica = True
            ' The amount is asked for only for the first account; the debit line for the account
            ' and the credit line for the counter-account both get it, and the VAT line gets no
            ' amount. If the first account is skipped, Importo stays 0.
            If i = 1 Then Importo = [Global].Conv(GlobalF35.Wpf_InputBox("Inserire l'importo"), VariantType.Double)
            NRighe += 1
            Dim Conto As New LormeTo.Conti(PianoConto(i))
            Dim DescriConto As String = Conto.Descr
            Dim Riga As New LormeTo.MovimentiContabilita_Riga

            Riga.SetDefault()
            Riga.CodPC = PianoConto(i)
            Riga.CodPC_Desc = DescriConto
            If i = 1 Then Riga.ImpDare = Importo
            If i = 2 Then Riga.ImpAvere = Importo
            ClsObj.MovimentiContabilita_Righe.Add(Riga)
          Catch ex As Exception

          End Try
        End If
      Next
      ' The list is refreshed only when at least one account produced a line.
      If AddScritturaAutomatica = True Then Call ClsObj.RefreshListView_Righe()
    End If

  End Sub

#End Region ' Gestione condizioni
  '*****************************************************************
  '* Valorizza i labels 
  '*****************************************************************
  Sub ValorizzaDareAvere()
    ' Totals are rebuilt from every line each time; if anything fails, the error is ignored and
    ' the labels keep their previous values.
    Try


      '*** Totali Dare e Avere
      Dim TotDare As Double = 0
      Dim TotAvere As Double = 0

      For Each MovCont As MovimentiContabilita_Riga In ClsObj.MovimentiContabilita_Righe
        Dim ImpDare As Double = [Global].Conv(MovCont.ImpDare, VariantType.Double)
        Dim ImpAvere As Double = [Global].Conv(MovCont.ImpAvere, VariantType.Double)
        TotDare += ImpDare
        TotAvere += ImpAvere
      Next

      ' The n2 format shows two decimals with the current culture's separators.
      LabelTotDare.Text = String.Format("{0:n2}", TotDare)
      LabelTotAvere.Text = String.Format("{0:n2}", TotAvere)
      Dim Saldo As Double = TotDare - TotAvere

      ' The balance is green when it is zero, dark red when debit is larger and red when credit is
      ' larger, and it is always shown as a positive number; for example, debit 100 and credit 40
      ' show 60.00 in dark red, and debit 40 and credit 100 show 60.00 in red.
      If Saldo = 0 Then
        LabelSaldo.Foreground = Brushes.Green
      Else
        If Saldo > 0 Then
          LabelSaldo.Foreground = Brushes.DarkRed
        Else
          Saldo = Saldo * -1
          LabelSaldo.Foreground = Brushes.Red

        End If
      End If
      LabelSaldo.Text = String.Format("{0:n2}", Saldo)

    Catch ex As Exception

    End Try
  End Sub

  Public Sub InsRigaVeloce()
    BtnInsertRow_Click(Me, Nothing)
  End Sub

  ''' <summary>
  ''' Up to two lines are added from one amount and one description: a debit line when a debit
  ''' account is filled and a credit line when a credit account is filled; for example, 250 with
  ''' both accounts filled adds 250 debit and 250 credit, and the balance does not change.
  ''' </summary>
  Private Sub BtnInsertRow_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnInsertRow.Click

    ' Riga di dare
    If [Global].Conv(LinkTable_RowCodPC_Dare.TxtCod.Text, VariantType.String) <> "" Then
      Dim Riga As New MovimentiContabilita_Riga

      Riga.SetDefault()
      Riga.CodPC = [Global].Conv(LinkTable_RowCodPC_Dare.TxtCod.Text, VariantType.String)
      ' The account description is looked up from the code so that the new line shows it.
      Dim Conto As New Conti(Riga.CodPC)
      Dim DescriConto As String = Conto.Descr
      Riga.CodPC_Desc = DescriConto
      Riga.ImpDare = [Global].Conv(Text_RowImporto.Text, VariantType.Double)
      Riga.Descri = [Global].Conv(Text_RowDescri.Text, VariantType.String)

      ClsObj.MovimentiContabilita_Righe.Add(Riga)
    End If

    ' Riga d'avere
    If [Global].Conv(LinkTable_RowCodPC_Avere.TxtCod.Text, VariantType.String) <> "" Then
      Dim Riga As New MovimentiContabilita_Riga

      Riga.SetDefault()
      Riga.CodPC = [Global].Conv(LinkTable_RowCodPC_Avere.TxtCod.Text, VariantType.String)
      Dim Conto As New Conti(Riga.CodPC)
      Dim DescriConto As String = Conto.Descr
      Riga.CodPC_Desc = DescriConto
      Riga.ImpAvere = [Global].Conv(Text_RowImporto.Text, VariantType.Double)
      Riga.Descri = [Global].Conv(Text_RowDescri.Text, VariantType.String)

      ClsObj.MovimentiContabilita_Righe.Add(Riga)
    End If


    Call ClsObj.RefreshListView_Righe()
    Call ValorizzaDareAvere()

    ' After an insert the panel is cleared, the remaining imbalance is proposed as the next
    ' amount, and the focus goes back to the debit account field.
    LinkTable_RowCodPC_Dare.TxtCod.Text = ""
    LinkTable_RowCodPC_Avere.TxtCod.Text = ""
    Text_RowImporto.Text = "0"
    Text_RowDescri.Text = ""
    Call BtnInsertResiduo_Click(Me, Nothing)
    LinkTable_RowCodPC_Dare.TxtCod.Focus()

  End Sub

  Private Sub BtnInsertResiduo_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnInsertResiduo.Click
    Try
      Dim Residuo As Double
      ' The residual is read back from the formatted total labels and rounded with
      ' GBL_ARROTONDAMENTO_EURO; only its size is used, so debit 150.00 and credit 100.00 give 50,
      ' and so do the same totals the other way round. The user then chooses the side by the
      ' account field they fill in.
      Residuo = [Global].Arrotonda([Global].Conv(LabelTotDare.Text, VariantType.Double) - [Global].Conv(LabelTotAvere.Text, VariantType.Double), Gea.GBL_ARROTONDAMENTO_EURO)
      If Residuo > 0 Then
        Text_RowImporto.Text = [Global].Conv(Residuo, VariantType.String)
      Else
        Text_RowImporto.Text = [Global].Conv(Residuo * -1, VariantType.String)
      End If
    Catch ex As Exception

    End Try

  End Sub


#Region "F_GestFatt"
  '
  'Procedura di attacco per visualizzare il documento associato nell testata della scrittura
  'Sono gestite sia le scritture in entrata che le scritture in uscita
  '
  Public Sub GestFatt()
    '
    Dim Causale As String = ""
    Try
      ' When nothing is selected in the causale combo, the error is ignored and Causale stays
      ' empty.
      Causale = [Global].Conv(ComboCausale.SelectedValue.Value, VariantType.String)
    Catch ex As Exception

    End Try
    Dim Sql As String
    Sql = "SELECT * "

    Dim NewKey As Long = 0
    ' The causale range picks the invoice table to search, customer or supplier, for the invoice
    ' whose TF_RIFMOVCONT points at this entry; only the first row read is used.
    If (Causale >= GetGBL_PRIMACAUSCONTFATTCLI() And Causale <= GetGBL_ULTIMACAUSCONTFATTCLI()) Then
      Dim DbRead As DBReader
      Sql = Sql & " FROM FA_TFAT WHERE TF_RIFMOVCONT = " & CSQL(Me.KeyID)
      DbRead = New DBReader(, , Sql)
      If DbRead.Read = True Then 'Carica le variabili
        NewKey = [Global].Conv(DbRead.FieldValue("TF_NUMERO"), VariantType.Long)
      End If
      ' The reader is closed before the invoice window opens.
      DbRead.Close()
      DbRead = Nothing
      ' A non-zero TF_NUMERO opens the customer invoice window and ends the routine.
      If NewKey <> 0 Then
        ALRINO.FormGestioneFattureCliente(Conv(NewKey, VariantType.Long))
        Exit Sub
      End If
    ElseIf Causale >= GetGBL_PRIMACAUSCONTFATTFOR() And Causale <= GetGBL_ULTIMACAUSCONTFATTFOR() Then
      Dim DbRead As DBReader
      Sql = Sql & " FROM FF_TFAT WHERE TF_RIFMOVCONT = " & CSQL(Me.KeyID)
      DbRead = New DBReader(, , Sql)
      If DbRead.Read = True Then 'Carica le variabili
        NewKey = [Global].Conv(DbRead.FieldValue("TF_NUMERO"), VariantType.Long)
      End If
      DbRead.Close()
      DbRead = Nothing
      ' A non-zero TF_NUMERO opens the supplier invoice window and ends the routine.
      If NewKey <> 0 Then
        ALRINO.FormGestioneFatturaFornitore(Conv(NewKey, VariantType.Long))
        Exit Sub
      End If
    End If
    ' Reached when the causale is in neither range, when no invoice row is found, or when
    ' TF_NUMERO is 0.
    [Global].Messaggio("Operazione non consentita" & vbCrLf &
                     "La scrittura non è stata generata da una fattura oppure il documento non è stato trovato")
  End Sub
#End Region

End Class
