' Edits one production lot, identified by a key of warehouse, article code, variant and lot
' number, in a modal WPF window. On Load the key fields are written to the controls first; the lot
' object ClsObj is then built from that key and its fields are shown. Saving runs the same
' bindings in reverse: key controls, then data controls, then Salva. The window closes with
' DialogResult True only when Salva reports no errors. The object's row list is edited one row at
' a time in a child LotEntryWindow, and a menu opens sales traceability grids for the lot
' currently shown.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LormeTo
Imports LormeTo.Gea
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Form
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports GarroNor
Imports GarroNor.GeaForm
Imports GarroNor.ALRINO


Public Class ProductionLotWindow

  ''' <summary>
  ''' Key passed in by the caller; in insert mode AssociaControlliKey overwrites it from the
  ''' controls on save and delete.
  ''' </summary>
  Private KeyList As LottiProduzione_Chiave
  ''' <summary>
  ''' Decides whether the key panel is editable and whether the key controls are read back on input.
  ''' </summary>
  Private IsInsert As Boolean
  ''' <summary>
  ''' Stays Nothing until AssociaControlli runs in output mode during Load, which is why the row
  ''' handler checks it before use.
  ''' </summary>
  Private ClsObj As LormeTo.LottiProduzione


#Region "Init/Load"

  ''' <summary>
  ''' Only stores the arguments; all binding waits for the Loaded event, when the controls exist.
  ''' </summary>
  Public Sub New(ByVal iKeyList As LottiProduzione_Chiave, ByVal iIsInsert As Boolean)

    ' Chiamata richiesta dalla finestra di progettazione.
    InitializeComponent()

    ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
    KeyList = iKeyList
    IsInsert = iIsInsert

  End Sub

  ''' <summary>
  ''' Order matters: the link tables and the variant combo are set up before AssociaControlliKey
  ''' fills them, and the key is bound before AssociaControlli builds ClsObj from it.
  ''' </summary>
  Private Sub MAGA23G_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

    SetWindow(Me, "Gestione Lotti di Produzione", True, True)

    VerificaCodiceIdentificazione(False)
    AddHandler UC_ListWiewRighe.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga 'vedi più in basso
    AddHandler UC_ListWiewRighe.Row_KeyManagement, AddressOf ListView_Row_KeyManagement 'vedi più in basso

    ' The menu bar first gets a placeholder lot with an empty key; the real object is attached
    ' later by SetClsLink at the end of AssociaControlli.
    UC_MenuBar.SetControl(IsInsert, New LormeTo.LottiProduzione(Nothing, "", "", "", False, Nothing, Nothing), False, Nothing, False, True, False, False)
    AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
    AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
    AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord

    UC_MenuBarPopup.SetControl(False, False, False)
    AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
    AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

    CreaBarraMenu()

    SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino di Produzione", "", True, True, False)
    SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "", "", True, True, False)
    SetLinkTables(LinkTableMagazProd, GEA_SetLinkTable.Anag, "Magazzino di Produzione", "", True, True, False)

    ' The stock-movement reference is display only; BtnGoMovMag reads it to open that movement.
    TxtRifMovMag.IsEnabled = False
    SetComboBox_Variante(ComboVariante)
    PanelVariante.IsEnabled = False
    ' The variant panel is only hidden, not unbound, so ComboVariante still takes part in the key
    ' bindings.
    If Not GBL_VARIANTI Then
      PanelVariante.Visibility = Windows.Visibility.Hidden
    End If

    AssociaControlliKey(GlobalIOMode.IO_Output)
    AssociaControlli(GlobalIOMode.IO_Output, True) ' Dalla Key al Cls e ai Controlli

    ' Added after the initial binding, so filling the article code on load does not raise it;
    ' AssociaControlliKey calls SettaControlQta directly instead.
    AddHandler LinkTableCodArt.CodChanged, AddressOf CodArtChanged

    ' For an existing record the key is locked; ModKey can unlock it again.
    If Not IsInsert Then
      PanelKey.IsEnabled = False
    End If

    If Not IsFormPermit(Me.Name, "") Then
      UC_MenuBarPopup.BtnOK.Visibility = Windows.Visibility.Hidden

    End If

  End Sub

  ''' <summary>
  ''' The flag blocks a second row click while the edit dialog for the first is still open;
  ''' ListView_Row_KeyManagement catches its own errors, so the flag is always restored.
  ''' </summary>
  Public Sub LV_Selection_Click_NRiga(ByVal NRiga As Integer)

    If Not ClsObj.ListView_Row_EventRowClickEnabled Then
      Exit Sub
    End If

    ClsObj.ListView_Row_EventRowClickEnabled = False

    ListView_Row_KeyManagement(GlobalManagementFunction.EditCurrentRow, NRiga)

    ClsObj.ListView_Row_EventRowClickEnabled = True


  End Sub
  ''' <summary>
  ''' Riga arrives as text and is converted to an integer to index DistintaBases; functions other
  ''' than insert and edit skip the dialog and go straight to Load_WpfListView_RowManagement.
  ''' </summary>
  Public Sub ListView_Row_KeyManagement(ByVal Funct As GlobalManagementFunction, ByVal Riga As String)

    Dim aSave As Boolean
    Dim ConfirmAbort As Boolean

    Try

      If Not (ClsObj Is Nothing) Then

        Select Case Funct


          ' A new row starts from the default record, so the dialog opens with default values.
          Case GlobalManagementFunction.InsertNewRow
            'LOAD DEFAULT RECORD 
            ClsObj.DistintaBase_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.DistintaBase_Current)
        End Select


        aSave = False
        ConfirmAbort = False

        ' Cancelling an edit must leave the list untouched, so ConfirmAbort makes the cancel path
        ' exit early.
        If Funct = GlobalManagementFunction.EditCurrentRow Then
          ConfirmAbort = True
        End If

        Select Case Funct

          Case GlobalManagementFunction.InsertNewRow, GlobalManagementFunction.EditCurrentRow

            'PER SICUREZZA (SE QUALCOSA NON HA FUNZIONATO ?)
            If Conv(Riga, VariantType.Integer, "") > ClsObj.DistintaBases.Count Then
              ClsObj.DistintaBase_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.DistintaBase_Current)
              ConfirmAbort = False
            ElseIf Funct = GlobalManagementFunction.EditCurrentRow Then
              ClsObj.DistintaBase_Current = ClsObj.DistintaBases(Conv(Riga, VariantType.Integer, ""))
            End If

            ' The owner is dimmed while the modal child is open; every exit path below, including
            ' the catch block, sets Opacity back to 1.
            Me.Opacity = 0.5
            Dim MYWIN As LotEntryWindow = New LotEntryWindow()
            MYWIN.Riga = ClsObj.DistintaBase_Current

            MYWIN.Owner = Me
            ' ShowDialog returns a nullable Boolean; only True copies the edited row back. False
            ' or Nothing on an insert still passes the default row on, followed by a Saved call.
            If MYWIN.ShowDialog() Then
              ClsObj.DistintaBase_Current = MYWIN.Riga
            Else
              aSave = True 'IN SHOWMODELESS NON C'e' AnnullaEsce
              If ConfirmAbort Then
                Me.Opacity = 1
                'FUNZIONE IMMEDIATA DI EXIT PREMUTO IN CARICAMENTO NON LISTVIEW
                Exit Sub
              End If
            End If
            Me.Opacity = 1

        End Select


        ' The returned list replaces DistintaBases, so the grid refresh below shows the result of
        ' this call.
        ClsObj.DistintaBases = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.DistintaBases, ClsObj.DistintaBase_Current)

        If aSave Then
          'MEMO SepCon RECORD ATTUALE
          ClsObj.DistintaBases = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.Saved, Riga, ClsObj.DistintaBases, ClsObj.DistintaBase_Current)
        End If


        ClsObj.RefreshListView_Righe(True, False) 'Carica la GRID

      End If

    Catch ex As System.Exception
      ' The error is shown and the grid is refreshed once more; a failure during that refresh is
      ' ignored so the window stays usable.
      Me.Opacity = 1
      Wpf_MessageBox(ex.Message, Title, Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.Error)
      Try
        If Not (ClsObj Is Nothing) Then
          ClsObj.RefreshListView_Righe(True, False) 'Carica la GRID
        End If
      Catch
      End Try

    End Try

  End Sub

#End Region

#Region "Men (Menu)"

  Public Sub CreaBarraMenu()
    Dim Menu0 As MenuItem
    Dim Enab As Boolean = True


    ' The top-level entry has no action; each of the three sub-items calls GrigliaTracciabilita
    ' with a different pair of DDT and invoice flags.
    Menu0 = Wpf_SetMenuItem("Rintracciabilità", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)


    Menu0.Items.Add(Wpf_SetMenuItem("Vendite", Sub() Tracciabilita(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
    Menu0.Items.Add(Wpf_SetMenuItem("Vendite (solo DDT)", Sub() TracciabilitaSoloDDT(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
    Menu0.Items.Add(Wpf_SetMenuItem("Vendite (Solo Fatture)", Sub() TracciabilitaSoloFatt(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

    UC_MenuBar.AddMenu(Menu0)


  End Sub
#End Region

#Region "Pagina dei Dati" 'TAB 1

  Public Sub ModKey()
    PanelKey.IsEnabled = True
  End Sub

#End Region

  ''' <summary>
  ''' The window is disabled during the read and save, then restored to its previous state rather
  ''' than forced back to enabled.
  ''' </summary>
  Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
    Dim Abilitato As Boolean = Me.IsEnabled

    Me.IsEnabled = False
    AssociaControlliKey(GlobalIOMode.IO_Input)
    FSave = AssociaControlli(GlobalIOMode.IO_Input, ChiediConferma)
    Me.IsEnabled = Abilitato

    'return true if saved


  End Function

#Region "Controls"

  Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)

    ' In input mode the key is re-read only when inserting, since an existing record's key panel
    ' is disabled.
    If Direction = GlobalIOMode.IO_Output Or IsInsert Then

      BindControl(Direction, KeyList.Magaz, LinkTableMagaz, 5, "", "Magazzino di Provenienza della merce da consegnare" & vbCrLf & "Solitamente corrisponde al magazzino principale")
      BindControl(Direction, KeyList.CodArt, LinkTableCodArt.TxtCod, 18, "", "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi")
      BindControl(Direction, KeyList.Var, ComboVariante, 4, "", "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se non presente si intende il prodotto finito")
      BindControl(Direction, KeyList.Lotto, TxtLotto, 20, "", "Numero del Lotto di Produzione")

      If Direction = GlobalIOMode.IO_Output Then
        SettaControlQta()
      End If

      ' An empty warehouse defaults to GBL_MAGAZ after binding.
      If LinkTableMagaz.TxtCod.Text = "" Then
        LinkTableMagaz.TxtCod.Text = GBL_MAGAZ
      End If

    End If

  End Sub

  Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean

    If Direction = GlobalIOMode.IO_Output Then
      ' Output rebuilds ClsObj from the current key, loading its rows into UC_ListWiewRighe.
      ClsObj = New LormeTo.LottiProduzione(KeyList.Magaz, KeyList.CodArt, KeyList.Var, KeyList.Lotto, True, Nothing, UC_ListWiewRighe)
    End If

    If Direction = GlobalIOMode.IO_Input Then
      ' Any answer other than Yes returns False before any control is read, so nothing is saved.
      If ChiediConferma Then
        If Wpf_MessageBox(Traduci("Si vuole salvare la registrazione ?", GlobalLanguage.Italiano, True, True, False), Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) <> Windows.Forms.DialogResult.Yes Then
          Return False
        End If
      End If
    End If

    BindControl(Direction, ClsObj.DataProd, DataProd, 0, "", "MA_DATAPROD")


    BindControl(Direction, ClsObj.QtaProd, UC_QtaProd.Quantita, 0, "UC", "")
    BindControl(Direction, ClsObj.MagazProd, LinkTableMagazProd, 0, "", "MA_MAGAZ_PROD")

    BindControl(Direction, ClsObj.RifMovMag, TxtRifMovMag, 0, "", "")
    BindControl(Direction, ClsObj.DataEsaurimentoScorte, DataEsSco, 0, "", "MA_DATA_ESAUR_SCORTE")
    BindControl(Direction, ClsObj.Note, TextNote, 0, "", "MA_NOTE")


    If Direction = GlobalIOMode.IO_Input Then

      ' Salva returns an error count; any value above zero shows the errors and keeps the window
      ' open.
      Dim NRC As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, KeyList.Magaz, KeyList.CodArt, KeyList.Var, KeyList.Lotto, True)

      If NRC > 0 Then
        ClsObj.WPF_VisuaErrore()
        Return False
      End If

    End If

    UC_MenuBar.SetClsLink(ClsObj)

    Return True

  End Function

  Public Sub EliminaRecord()
    Dim C As LormeTo.LottiProduzione

    ' The key is read from the controls first, so a key typed in insert mode is the one deleted.
    AssociaControlliKey(GlobalIOMode.IO_Input)

    C = New LormeTo.LottiProduzione(KeyList.Magaz, KeyList.CodArt, KeyList.Var, KeyList.Lotto, False, Nothing, Nothing)

    Dim NRC As Integer = C.Elimina("", "", "", "", Nothing, True, Nothing)

    ' Only a delete without errors closes the window, with DialogResult True.
    If NRC > 0 Then
      C.WPF_VisuaErrore()
    Else
      DialogResult = True

    End If


  End Sub
#End Region

  Private Sub btnCancel_Click()
    DialogResult = False
  End Sub

  Private Sub btnOk_Click()
    ' The window stays open when the user declines the confirmation or validation fails.
    If Not FSave(True) Then
      Exit Sub
    End If

    DialogResult = True
  End Sub


#Region "Tracciabilita Lotti"

  Private Sub Tracciabilita()
    GrigliaTracciabilita(True, True)
  End Sub

  Private Sub TracciabilitaSoloDDT()
    GrigliaTracciabilita(True, False)
  End Sub

  Private Sub TracciabilitaSoloFatt()
    GrigliaTracciabilita(False, True)
  End Sub

  Private Sub GrigliaTracciabilita(ByVal IncludiDDT As Boolean, ByVal IncludiFatture As Boolean)
    Dim CurrentKey As LottiProduzione_Chiave
    Dim SupGridWin As ClsB_BaseUC_Gruppi.ListViewWindow
    Dim MainTitle As String
    Dim SubTitle As String


    Try

      ' The key is taken from the controls, not KeyList, so unsaved key edits are traced.
      CurrentKey.Magaz = Conv(LinkTableMagaz.TxtCod.Text, VariantType.String, "")
      CurrentKey.CodArt = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
      CurrentKey.Var = GetComboBox_Value(ComboVariante, True)
      CurrentKey.Lotto = Conv(TxtLotto.Text, VariantType.String, "")


      MainTitle = "Rintracciabilità Lotti Produzione"
      SupGridWin = New ClsB_BaseUC_Gruppi.ListViewWindow(MainTitle)

      SubTitle = MainTitle & " ("
      ' Example: article "A1", variant "B" and lot "L7" give the title "Rintracciabilità Lotti
      ' Produzione (Cod.Art.A1B,Lotto L7)".
      SubTitle = SubTitle + "Cod.Art." + Conv(CurrentKey.CodArt, VariantType.String, "") + Conv(CurrentKey.Var, VariantType.String, "") + ","
      SubTitle = SubTitle + "Lotto " + Conv(CurrentKey.Lotto, VariantType.String, "") + ")"

      SupGridWin.SetTitolo(SubTitle)

      Dim MyLotto As New LottiProduzione(CurrentKey.Magaz, CurrentKey.CodArt, CurrentKey.Var, CurrentKey.Lotto, False, Nothing, Nothing)

      MyLotto.Tracciabilita_Vendita_WPF(SupGridWin.ListWiew1, IncludiDDT, IncludiFatture)

      SupGridWin.ShowDialog()


    Catch ex As Exception
      ' Any error building or filling the grid is dropped silently and no window is shown.
      Exit Sub

    End Try

  End Sub

#End Region

#Region "Tasti Azione (come LinkTable"

  Private Sub BtnGoMovMag_Click(sender As Object, e As RoutedEventArgs) Handles BtnGoMovMag.Click
    GestioneMovMag(Me, Nothing)
  End Sub

  Public Sub GestioneMovMag(sender As Object, e As EventArgs)
    Dim Rif As Long

    ' The reference text is converted to a Long before FormGestioneMovMag opens that movement.
    Rif = Conv(TxtRifMovMag.Text, VariantType.Long, "")

    FormGestioneMovMag(Rif)


  End Sub
#End Region


#Region "Eventi"

  ''' <summary>
  ''' Both arguments are ignored; only the article code now in the link table matters.
  ''' </summary>
  Public Sub CodArtChanged(Cod As String, DR As DataRow)

    SettaControlQta()

  End Sub

  Public Sub SettaControlQta()
    Dim Cod As String

    Cod = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")

    ' The quantity control is reset for the article code, so changing the article updates the
    ' quantity field to match.
    UC_QtaProd.SetControl("Quantità", False, Cod, "", "")

  End Sub
#End Region

End Class
