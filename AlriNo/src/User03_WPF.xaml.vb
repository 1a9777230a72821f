' A WPF window for creating or editing one user profile, identified by a key code, together with a
' list of per-function rows that are edited one at a time in a child PermissionEditWindow. On
' load, both binding routines run in read mode; this builds ClsObj from KeyCod and attaches it to
' UC_ListWiew. Every list-view handler depends on ClsObj existing. Saving runs the same binding
' routines in write mode: the key is copied from the text box into KeyCod, and then the field
' values go back into ClsObj before ProfiliUtente.Salva is called. Duplicate, print and delete all
' go through this key-then-data write order.
Imports LormeTo
Imports LormeTo.Wpf
Imports GarroNor
Imports ClsB_Base.Global
Imports ClsB_Base.FormPermit_Verify
Imports ClsB_Base.FormPermit_AppType
Imports ClsB_Base.GlobalF35
Imports ClsB_BaseUC
Imports ClsB_BaseUC.UCWPF_SuperListView
Imports System.Windows

Partial Public Class ProfileManagementWindow
  Inherits System.Windows.Window



  ''' <summary>
  ''' The profile code the window works on. It is replaced by the text box value on write while
  ''' inserting, and by the new code after a duplicate.
  ''' </summary>
  Dim KeyCod As String
  Dim IsInsert As Boolean

  Dim ClsObj As ProfiliUtente

  Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)

    ' Chiamata richiesta dalla finestra di progettazione.
    InitializeComponent()

    ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().


    KeyCod = iKeyCod
    IsInsert = iIsInsert
  End Sub

  ''' <summary>
  ''' The menu-bar events are wired here rather than in the constructor. The read-mode bindings must
  ''' run before any list-view event can reach ClsObj.
  ''' </summary>
  Private Sub USER03_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    SetWindow(Me, "Gestione Profili", True, True)

    GeaForm.VerificaCodiceIdentificazione(False)

    UC_MenuBar.SetControl(IsInsert, New Conti(""))

    AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
    AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
    AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
    AddHandler UC_MenuBar.FPrint, AddressOf Me.FPrint

    AddHandler UC_ListWiew.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
    AddHandler UC_ListWiew.Row_KeyManagement, AddressOf ListView_Row_KeyManagement


    'DATI KEY
    AssociaControlliKey(GlobalIOMode.TORead)

    'DATI
    AssociaControlli(GlobalIOMode.TORead)

    ' When editing, the key cannot be changed. AssociaControlliKey also skips writing it back in
    ' that case.
    If Not IsInsert Then
      PanelKey.IsEnabled = False
    End If

    If Not ClsB_Base.Form.IsFormPermit(Me.Name) Then
      btnOk.Visibility = System.Windows.Visibility.Hidden
    End If

    CreaBarraMenu()

  End Sub

  Public Sub CreaBarraMenu()

    Dim mnuFun As System.Windows.Controls.MenuItem = Wpf_SetMenuItem("Funzioni", Nothing)

    If ClsB_Base.Form.IsFormPermit(Me.Name) Then
      mnuFun.Items.Add(Wpf_SetMenuItem("Duplica Profilo", New RoutedEventHandler(AddressOf DuplicaProfilo), "copy.png"))
    End If

    UC_MenuBar.AddMenu(mnuFun)

  End Sub

  ''' <summary>
  ''' The status label is cleared on every exit path, including the early exit when the new code
  ''' already exists.
  ''' </summary>
  Public Sub DuplicaProfilo()

    LabelEstr_SetText(UC_MenuBar.LabelEstr, "Elaborazione in corso")
    Dim RifKeyCod As String = TxtCod.Text
    Dim NewKeyCod As String = Wpf_InputBox("Inserire il codice del nuovo Profilo", "Duplica Profilo", RifKeyCod)
    ' An empty answer, or the current code, makes the command do nothing.
    If NewKeyCod <> "" And NewKeyCod <> TxtCod.Text Then
      Dim ClsObjNew As New ProfiliUtente(NewKeyCod, False)
      If ClsObjNew.Exist Then
        Dim msg As String = ""
        msg += Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " & Conv(NewKeyCod, VariantType.String) & vbCrLf
        msg += Traduci("Duplicazione impossibile !")
        Messaggio(msg)
        LabelEstr_SetText(UC_MenuBar.LabelEstr)
        Exit Sub
      End If

      ' The current profile is saved without asking first. Only after that is it copied. KeyCod
      ' then takes the returned code, and the reload makes the window show the copy.
      If Me.FSave(False) Then
        KeyCod = ClsObj.DuplicaProfilo(NewKeyCod)
        CaricaControlli()
      End If
    End If
    LabelEstr_SetText(UC_MenuBar.LabelEstr)

  End Sub

  Public Sub CaricaControlli()


    'DATI KEY
    AssociaControlliKey(GlobalIOMode.TORead)

    'DATI
    AssociaControlli(GlobalIOMode.TORead)

  End Sub

  Public Sub LV_Selection_Click_NRiga(ByVal NRiga As Integer)
    ' Re-entrancy guard: while one row click is being handled, further clicks are ignored until
    ' the flag is set back.
    If Not ClsObj.ListView_Row_EventRowClickEnabled Then Exit Sub
    ClsObj.ListView_Row_EventRowClickEnabled = False

    ListView_Row_KeyManagement(GlobalManagementFunction.Edit, NRiga)

    ClsObj.ListView_Row_EventRowClickEnabled = True
  End Sub

  Public Sub ListView_Row_KeyManagement(ByVal Funct As GlobalManagementFunction, ByVal Riga As String)
    Try


      If ClsObj Is Nothing Then Exit Sub
      Select Case Funct

        Case GlobalManagementFunction.New

          ClsObj.ProfiliUtente_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.ProfiliUtente_Riga_Current)

      End Select

      Dim RaiseNewWindowFirma As Boolean = False
      Dim ChiudiPopup As Boolean = False
      If Funct = GlobalManagementFunction.Edit Then
        ChiudiPopup = True
      End If

      Select Case Funct
        Case GlobalManagementFunction.New, GlobalManagementFunction.Edit
          ' A row number past the end of the list is treated as a new row with default values. For
          ' example, with 3 rows and Riga "4", the row gets defaults and ChiudiPopup becomes
          ' False, so cancelling the dialog does not return early.
          If Conv(Riga, VariantType.Integer) > ClsObj.ProfiliUtente_Rigas.Count Then
            ClsObj.ProfiliUtente_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.ProfiliUtente_Riga_Current)
            ChiudiPopup = False
          End If

          If Funct = GlobalManagementFunction.Edit AndAlso Conv(Riga, VariantType.Integer) <= ClsObj.ProfiliUtente_Rigas.Count Then ClsObj.ProfiliUtente_Riga_Current = ClsObj.ProfiliUtente_Rigas(Conv(Riga, VariantType.Integer))

          ' The owner window is dimmed while the modal row dialog is open. Every path resets it,
          ' including the Catch block.
          Me.Opacity = 0.5
          Dim TipoDoc_WPF_Righe As New PermissionEditWindow
          TipoDoc_WPF_Righe.Riga = ClsObj.ProfiliUtente_Riga_Current
          TipoDoc_WPF_Righe.Owner = Me
          If TipoDoc_WPF_Righe.ShowDialog Then
            ClsObj.ProfiliUtente_Riga_Current = TipoDoc_WPF_Righe.Riga
          Else
            Me.Opacity = 1
            RaiseNewWindowFirma = True
            InserimentoAttivo = False
            ' Cancelling an edit of an existing row leaves the list untouched. Cancelling a new
            ' row falls through, so the row is added and then rolled back with the Cancel call
            ' below.
            If ChiudiPopup Then
              Exit Sub
            End If
          End If
          Me.Opacity = 1
      End Select

      ClsObj.ProfiliUtente_Rigas = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.ProfiliUtente_Rigas, ClsObj.ProfiliUtente_Riga_Current)
      If RaiseNewWindowFirma Then ClsObj.ProfiliUtente_Rigas = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.Cancel, Riga, ClsObj.ProfiliUtente_Rigas, ClsObj.ProfiliUtente_Riga_Current)
      ClsObj.RefreshListView_Righe(True)

    Catch ex As Exception
      Me.Opacity = 1
      Wpf_MessageBox(ex.Message)
    End Try

  End Sub

  Private Sub btnCancel_Click()

    ' Setting DialogResult closes the window shown with ShowDialog and returns False to the
    ' caller.
    DialogResult = False

  End Sub

  Private Sub btnOk_Click()

    If Not FSave() Then
      Exit Sub
    End If

    DialogResult = True
  End Sub

  Private InserimentoAttivo As Boolean = False

  ''' <summary>
  ''' ChiediConferma is False when called from duplicate, and in FPrint outside insert mode. In
  ''' those cases the save asks no question.
  ''' </summary>
  Function FSave(Optional ChiediConferma As Boolean = True) As Boolean

    'Controlli

    If Conv(TxtCod.Text, VariantType.String) = "" Then
      Wpf_MessageBox("Inserire il Nome del Profilo")
      Return False
    End If

    ' The previous enabled state is restored rather than forced to True, so a window that was
    ' already disabled stays disabled.
    Dim iIsEnabled As Boolean = Me.IsEnabled
    Me.IsEnabled = False

    'DATI KEY
    AssociaControlliKey(GlobalIOMode.ToWrite)

    'DATI
    Dim Ris As Boolean = AssociaControlli(GlobalIOMode.ToWrite, ChiediConferma)

    Me.IsEnabled = iIsEnabled
    Return Ris

  End Function

  Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
    ' In write mode, the key is copied back only when inserting. When editing, KeyCod keeps the
    ' loaded code.
    Dim IsReadEnabled As Boolean = (Direction = GlobalIOMode.TORead Or IsInsert)

    If IsReadEnabled Then

      BindControl(Direction, KeyCod, TxtCod, 20)

    End If

  End Sub

  Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean


    If Direction = GlobalIOMode.TORead Then

      ' Read mode always rebuilds ClsObj from the database for KeyCod. This discards unsaved row
      ' edits.
      ClsObj = New ProfiliUtente(KeyCod, True, , UC_ListWiew)

    End If

    If Direction = GlobalIOMode.ToWrite Then
      ' This local ClsObj exists only inside this If block and is used only for the existence
      ' check. The bindings below use the window's field.
      Dim ClsObj As New ProfiliUtente(KeyCod, False)

      If ChiediConferma Then

        Dim ChiediConfermaTXT As String

        ChiediConfermaTXT = Traduci("Si vuole salvare la registrazione ?")

        If IsInsert Then

          If ClsObj.Exist Then

            ' When inserting over an existing code, the plain confirmation becomes an overwrite
            ' warning.
            ChiediConfermaTXT = ""
            ChiediConfermaTXT += Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " & Conv(KeyCod, VariantType.String) & vbCrLf
            ChiediConfermaTXT += Traduci("Si vuole sovrascrivere ?")

          End If

        End If
        ' Button2 of YesNo is No, so pressing Enter cancels the save.
        If Wpf_MessageBox(ChiediConfermaTXT, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

        Else
          Return False
        End If
      End If

    End If

    '####################################################################################################################
    'DATI 
    Dim ToolTipTXTLeft As String

    TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" & vbCrLf & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"

    BindControl(Direction, ClsObj.VISUAPREZZI, CheckBoxVisuaPrezzi, , , "AN_VISUAPREZZI")
    BindControl(Direction, ClsObj.VisuaPrezziAcquisto, CheckBoxVisuaPrezziAcquisto, , , "Mostra i prezzi di acquisto nelle pagine" & vbCrLf & "Disattivarlo solo per profili esterni all'azienda o che non devono poter accedere a questa informazione")
    BindControl(Direction, ClsObj.MagazzinoDiRiferimento, txtMagazRifer, , , "se presente nelle funzioni di magazzino propone solo il codice associato all'utente" & vbCrLf & "rendendo inaccessibile la visione delle giacenze su altri magazzini")
    BindControl(Direction, ClsObj.ClienteDiRiferimento, txtCliRifer, , , "se presente nelle funzioni di gestione documenti viene sempre inserito il codice cliente associato all'utente" & vbCrLf & "rendendo impossibile la modifica o l'inserimento di documenti ad altri clienti")
    BindControl(Direction, ClsObj.DALRIVIKDiRiferimento, txtDALRIVIKRifer, , , "se presente permette di accedere ai collaboratori di un solo DALRIVIK")

    ToolTipTXTLeft = "Usato per personalizzazioni al fine caricare in automatico la cella"
    BindControl(Direction, ClsObj.ProgettoDiRiferimento, txtProgettoRifer, , , ToolTipTXTLeft)
    BindControl(Direction, ClsObj.FamigliaDiRiferimento, txtFamigliaRifer, , , ToolTipTXTLeft)

    UC_ListWiew.ToolTip = "Diritti di Lettura/Scrittura sulle Funzioni" & vbCrLf & "Inserirle solo se diverse dallo standard"

    If Direction = GlobalIOMode.ToWrite Then
      ' Salva reports failure as a positive error count. Any value above zero makes the save
      ' return False and keeps the window open.
      Dim Errore As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text, VariantType.String), ClsObj.LoadListView_RowManagement_Accesso_Avvenuto)
      If Errore > 0 Then
        Return False
      End If
    End If

    Return True

  End Function

  Function FPrint() As Boolean

    ' The profile is saved first (silently outside insert mode), so the print shows the current
    ' edits. If the save fails, nothing is printed and the function returns False.
    If Me.FSave(IsInsert) Then

      ClsObj.Print("Base", )

      Return True

    End If

  End Function

  Public Sub EliminaRecord()

    ' This writes the text box code into KeyCod, but only when inserting. A fresh object without
    ' the list view is then used for the deletion.
    AssociaControlliKey(GlobalIOMode.ToWrite)

    ClsObj = New ProfiliUtente(KeyCod, False)

    Dim Errore As Integer
    Errore = ClsObj.Elimina(KeyCod)
    ' On failure, the errors are shown and the window stays open. On success, it closes with True.
    If Errore > 0 Then
      ClsObj.WPF_VisuaErrore()
    Else
      DialogResult = True
    End If

  End Sub

End Class
