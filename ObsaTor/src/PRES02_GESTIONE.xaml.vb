' Edits the attendance of one key code on one date: the constructor stores the key, date and
' insert flag, and the Loaded handler wires the two menu bars and four list views before
' CaricaControlli builds ClsObj. ClsObj is the shared state for everything else; it holds each
' list's rows, its current row and the click guard flag. Row clicks and key events on each list go
' through a matching KeyManagement handler, which opens a modal editor on the current row and
' writes the result back into that list's rows. Save, print and delete all read the key controls
' back before they act on the data.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_BaseUC
Imports GarroNor
Imports GarroNor.GeaForm
Imports LormeTo

Partial Public Class PresenzeWindow
#Region "Variabili Globali"
    ''' <summary>
    ''' Key code shown in LinkTableDipe.TxtCod; it is read back from the control only when IsInsert
    ''' is True.
    ''' </summary>
    Private KeyCod As String
    ''' <summary>
    ''' Date shown in UC_DataPres; together with KeyCod it builds ClsObj, and FPrint takes its year
    ''' and month.
    ''' </summary>
    Private DataPres As Date
    ''' <summary>
    ''' True for a new record: it keeps the key panel enabled and lets AssociaControlliKey read the
    ''' key fields back on save.
    ''' </summary>
    Private IsInsert As Boolean

    ''' <summary>
    ''' Nothing until AssociaControlli runs with OUT, which replaces it with a new instance each
    ''' time; EliminaRecord also replaces it.
    ''' </summary>
    Private ClsObj As PresenzeGiornata
#End Region

#Region "Procedure Personali: CaricaControlli() DEVE essere richiamata nell'evento Form_Load!!!"
    ''' <summary>
    ''' Only stores the arguments; no data is loaded until the Loaded event calls CaricaControlli.
    ''' </summary>
    Public Sub New(ByVal iKeyCod As String, ByVal iDataPres As Date, ByVal iIsInsert As Boolean)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        KeyCod = iKeyCod
        DataPres = iDataPres
        IsInsert = iIsInsert
    End Sub

    ''' <summary>
    ''' Keys are pushed to the controls first, then AssociaControlli OUT builds ClsObj from KeyCod
    ''' and DataPres and links it to the menu bar.
    ''' </summary>
    Public Sub CaricaControlli()
        AssociaControlliKey(GlobalIOMode.OUT)
        AssociaControlli(GlobalIOMode.OUT, True)
    End Sub
#End Region

#Region "Form Events"
    ''' <summary>
    ''' Wires every handler, builds the menu and only then calls CaricaControlli; the KeyManagement
    ''' handlers return early while ClsObj is still Nothing.
    ''' </summary>
    Private Sub PRES02G_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        GlobalF35.SetWindow(Me, "Gestione Presenze e Tempi di Lavorazione", True, True)
        VerificaCodiceIdentificazione(False)

        UC_MenuBarPopup.SetControl(False, False, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        ' Passes a new PresenzeGiornata built with an empty key and a fixed date; the object
        ' actually edited reaches the menu bar later through SetClsLink in AssociaControlli.
        UC_MenuBar.SetControl(IsInsert, New PresenzeGiornata("", #1/1/2000#, True, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing), False, Nothing, False, False, False, False)
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        ' Row clicks go through the guarded LV_Selection wrappers, while key events go straight to
        ' the KeyManagement handlers.
        AddHandler UC_ListView_Cartellino.Selection_Click_NRiga, AddressOf LV_Selection_Click_NCartellino
        AddHandler UC_ListView_Cartellino.Row_KeyManagement, AddressOf ListView_Cartellino_KeyManagement
        AddHandler UC_ListView_TempiLav.Selection_Click_NRiga, AddressOf LV_Selection_Click_NTempiLav
        AddHandler UC_ListView_TempiLav.Row_KeyManagement, AddressOf ListView_TempiLav_KeyManagement
        AddHandler UC_ListView_Assenze.Selection_Click_NRiga, AddressOf LV_Selection_Click_NAssenze
        AddHandler UC_ListView_Assenze.Row_KeyManagement, AddressOf ListView_Assenze_KeyManagement
        AddHandler UC_ListView_Compens.Selection_Click_NRiga, AddressOf LV_Selection_Click_NCompens
        AddHandler UC_ListView_Compens.Row_KeyManagement, AddressOf ListView_Compens_KeyManagement

        CreaBarraMenu()
        ALRINO.SetLinkTables(LinkTableDipe, GEA_SetLinkTable.Pres_Dipe, "", "", True, True, False)

        CaricaControlli()

        ' When editing, the key panel is locked, and AssociaControlliKey IN skips the key fields
        ' in that mode anyway.
        If Not IsInsert Then PanelKey.IsEnabled = False
        ' Without Write permission only the popup bar's OK button is hidden; the handlers stay
        ' wired.
        If Not ClsB_Base.Form.IsFormPermit(Name, "", FormPermit_Verify.Write) Then
            UC_MenuBarPopup.BtnOK.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Clears ListView_Row_EventRowClickEnabled while the row is handled, so a second click that
    ''' arrives during the modal dialog is ignored. KeyManagement catches its own exceptions, so the
    ''' flag is always set back.
    ''' </summary>
    Public Sub LV_Selection_Click_NCartellino(ByVal NRiga As Integer)
        If Not ClsObj.ListView_Row_EventRowClickEnabled Then Exit Sub     'Controllo temporale
        ClsObj.ListView_Row_EventRowClickEnabled = False

        ListView_Cartellino_KeyManagement(GlobalManagementFunction.Selection_Click_NRiga, NRiga)

        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub
    ''' <summary>
    ''' A Riga beyond the row count means a new row. For example, with 3 rows and Riga "4", the
    ''' current row is reset to defaults and the dialog opens. Cancelling then still adds the row
    ''' and deletes it again at position 4. With Riga "2" on a click, Item(2) is edited, and
    ''' cancelling leaves the list untouched.
    ''' </summary>
    Public Sub ListView_Cartellino_KeyManagement(Funct As GlobalManagementFunction, Riga As String)
        Try

            If ClsObj Is Nothing Then Exit Sub

            Select Case Funct
                Case GlobalManagementFunction.Add
                    ' Add resets the current row to defaults before the dialog; it is reset again
                    ' below if Riga is past the end.
                    ClsObj.Cartellino_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Cartellino_Current)
            End Select

            Dim EliminaSeAbortInsert As Boolean = False
            Dim OpenForm As Boolean = False
            ' OpenForm marks the editing of an existing row, the only case where cancelling exits
            ' without touching the rows.
            If Funct = GlobalManagementFunction.Selection_Click_NRiga Then OpenForm = True
            Select Case Funct
                Case GlobalManagementFunction.Selection_Click_NRiga, GlobalManagementFunction.Add
                    ' Riga is converted with Conv and compared with Cartellino_Righe.Count; any
                    ' value above the count is handled as a new row.
                    If Conv(Riga, VariantType.Integer, "") > ClsObj.Cartellino_Righe.Count Then
                        ClsObj.Cartellino_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Cartellino_Current)

                        OpenForm = False
                    ElseIf Funct = GlobalManagementFunction.Selection_Click_NRiga Then
                        ClsObj.Cartellino_Current = ClsObj.Cartellino_Righe.Item(Conv(Riga, VariantType.Integer, ""))
                    End If

                    ' The owner is dimmed while the modal editor is open; every exit path sets
                    ' Opacity back to 1.
                    Me.Opacity = 0.5
                    Dim CurrentForm As New AttendanceDayDialog()
                    CurrentForm.Riga = ClsObj.Cartellino_Current

                    CurrentForm.Owner = Me
                    ' ShowDialog returns a nullable Boolean; only True accepts the edited row,
                    ' while False or Nothing take the cancel branch.
                    If CurrentForm.ShowDialog() Then
                        ClsObj.Cartellino_Current = CurrentForm.Riga
                    Else
                        ' For a new row, the cancel still falls through: Funct is applied, then
                        ' Delete at the same Riga removes the default row again.
                        EliminaSeAbortInsert = True
                        If OpenForm Then
                            Me.Opacity = 1
                            Exit Sub
                        End If
                    End If
                    Me.Opacity = 1
                ' Any other function skips the dialog and goes straight to
                ' Load_WpfListView_RowManagement with the current row as it is.
                Case Else
            End Select

            ' The call returns the updated collection, which replaces Cartellino_Righe before the
            ' list is redrawn.
            ClsObj.Cartellino_Righe = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.Cartellino_Righe, ClsObj.Cartellino_Current)
            If EliminaSeAbortInsert Then
                ClsObj.Cartellino_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.Delete, Riga, ClsObj.Cartellino_Righe, ClsObj.Cartellino_Current)
            End If
            ClsObj.RefreshListView_Cartellino(True, False)

        Catch ex As Exception
            ' An exception can occur while the window is dimmed, so opacity is restored before the
            ' error message is shown.
            Me.Opacity = 1
            GlobalF35.Wpf_MessageBox(ex.Message, Title, System.Windows.Forms.MessageBoxButtons.OK, Windows.MessageBoxImage.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same click guard as the Cartellino list, applied to the TempiLav list.
    ''' </summary>
    Public Sub LV_Selection_Click_NTempiLav(ByVal NRiga As Integer)
        If Not ClsObj.ListView_Row_EventRowClickEnabled Then Exit Sub     'Controllo temporale
        ClsObj.ListView_Row_EventRowClickEnabled = False

        ListView_TempiLav_KeyManagement(GlobalManagementFunction.Selection_Click_NRiga, NRiga)

        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub
    ''' <summary>
    ''' Same flow as ListView_Cartellino_KeyManagement, but on TempiLav_Righe and TempiLav_Current,
    ''' with TimeEntryWindow as the editor.
    ''' </summary>
    Public Sub ListView_TempiLav_KeyManagement(Funct As GlobalManagementFunction, Riga As String)
        Try

            If ClsObj Is Nothing Then Exit Sub

            Select Case Funct
                Case GlobalManagementFunction.Add
                    ClsObj.TempiLav_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.TempiLav_Current)
            End Select

            Dim EliminaSeAbortInsert As Boolean = False
            Dim OpenForm As Boolean = False
            If Funct = GlobalManagementFunction.Selection_Click_NRiga Then OpenForm = True
            Select Case Funct
                Case GlobalManagementFunction.Selection_Click_NRiga, GlobalManagementFunction.Add
                    If Conv(Riga, VariantType.Integer, "") > ClsObj.TempiLav_Righe.Count Then
                        ClsObj.TempiLav_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.TempiLav_Current)

                        OpenForm = False
                    ElseIf Funct = GlobalManagementFunction.Selection_Click_NRiga Then
                        ClsObj.TempiLav_Current = ClsObj.TempiLav_Righe.Item(Conv(Riga, VariantType.Integer, ""))
                    End If

                    Me.Opacity = 0.5
                    Dim CurrentForm As New TimeEntryWindow()
                    CurrentForm.Riga = ClsObj.TempiLav_Current

                    CurrentForm.Owner = Me
                    If CurrentForm.ShowDialog() Then
                        ClsObj.TempiLav_Current = CurrentForm.Riga
                    Else
                        ' Cancelling a new row keeps going, so the row added below is deleted
                        ' again at the same Riga.
                        EliminaSeAbortInsert = True
                        If OpenForm Then
                            Me.Opacity = 1
                            Exit Sub
                        End If
                    End If
                    Me.Opacity = 1
                Case Else
            End Select

            ClsObj.TempiLav_Righe = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.TempiLav_Righe, ClsObj.TempiLav_Current)
            If EliminaSeAbortInsert Then
                ClsObj.TempiLav_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.Delete, Riga, ClsObj.TempiLav_Righe, ClsObj.TempiLav_Current)
            End If
            ClsObj.RefreshListView_TempiLav(True, False)

        Catch ex As Exception
            Me.Opacity = 1
            GlobalF35.Wpf_MessageBox(ex.Message, Title, System.Windows.Forms.MessageBoxButtons.OK, Windows.MessageBoxImage.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same click guard, applied to the Assenze list.
    ''' </summary>
    Public Sub LV_Selection_Click_NAssenze(ByVal NRiga As Integer)
        If Not ClsObj.ListView_Row_EventRowClickEnabled Then Exit Sub     'Controllo temporale
        ClsObj.ListView_Row_EventRowClickEnabled = False

        ListView_Assenze_KeyManagement(GlobalManagementFunction.Selection_Click_NRiga, NRiga)

        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub
    ''' <summary>
    ''' Same flow on Assenze_Righe and Assenze_Current, with AbsenceWindow as the editor.
    ''' </summary>
    Public Sub ListView_Assenze_KeyManagement(Funct As GlobalManagementFunction, Riga As String)
        Try

            If ClsObj Is Nothing Then Exit Sub

            Select Case Funct
                Case GlobalManagementFunction.Add
                    ClsObj.Assenze_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Assenze_Current)
            End Select

            Dim EliminaSeAbortInsert As Boolean = False
            Dim OpenForm As Boolean = False
            If Funct = GlobalManagementFunction.Selection_Click_NRiga Then OpenForm = True
            Select Case Funct
                Case GlobalManagementFunction.Selection_Click_NRiga, GlobalManagementFunction.Add
                    If Conv(Riga, VariantType.Integer, "") > ClsObj.Assenze_Righe.Count Then
                        ClsObj.Assenze_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Assenze_Current)

                        OpenForm = False
                    ElseIf Funct = GlobalManagementFunction.Selection_Click_NRiga Then
                        ClsObj.Assenze_Current = ClsObj.Assenze_Righe.Item(Conv(Riga, VariantType.Integer, ""))
                    End If

                    Me.Opacity = 0.5
                    Dim CurrentForm As New AbsenceWindow()
                    CurrentForm.Riga = ClsObj.Assenze_Current

                    CurrentForm.Owner = Me
                    If CurrentForm.ShowDialog() Then
                        ClsObj.Assenze_Current = CurrentForm.Riga
                    Else
                        ' Cancelling a new row keeps going, so the row added below is deleted
                        ' again at the same Riga.
                        EliminaSeAbortInsert = True
                        If OpenForm Then
                            Me.Opacity = 1
                            Exit Sub
                        End If
                    End If
                    Me.Opacity = 1
                Case Else
            End Select

            ClsObj.Assenze_Righe = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.Assenze_Righe, ClsObj.Assenze_Current)
            If EliminaSeAbortInsert Then
                ClsObj.Assenze_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.Delete, Riga, ClsObj.Assenze_Righe, ClsObj.Assenze_Current)
            End If
            ClsObj.RefreshListView_Assenze(True, False)

        Catch ex As Exception
            Me.Opacity = 1
            GlobalF35.Wpf_MessageBox(ex.Message, Title, System.Windows.Forms.MessageBoxButtons.OK, Windows.MessageBoxImage.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same click guard, applied to the Compens list.
    ''' </summary>
    Public Sub LV_Selection_Click_NCompens(ByVal NRiga As Integer)
        If Not ClsObj.ListView_Row_EventRowClickEnabled Then Exit Sub     'Controllo temporale
        ClsObj.ListView_Row_EventRowClickEnabled = False

        ListView_Compens_KeyManagement(GlobalManagementFunction.Selection_Click_NRiga, NRiga)

        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub
    ''' <summary>
    ''' Same flow on Compens_Righe and Compens_Current, with CompensationDialog as the editor.
    ''' </summary>
    Public Sub ListView_Compens_KeyManagement(Funct As GlobalManagementFunction, Riga As String)
        Try

            If ClsObj Is Nothing Then Exit Sub

            Select Case Funct
                Case GlobalManagementFunction.Add
                    ClsObj.Compens_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Compens_Current)
            End Select

            Dim EliminaSeAbortInsert As Boolean = False
            Dim OpenForm As Boolean = False
            If Funct = GlobalManagementFunction.Selection_Click_NRiga Then OpenForm = True
            Select Case Funct
                Case GlobalManagementFunction.Selection_Click_NRiga, GlobalManagementFunction.Add
                    If Conv(Riga, VariantType.Integer, "") > ClsObj.Compens_Righe.Count Then
                        ClsObj.Compens_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Compens_Current)

                        OpenForm = False
                    ElseIf Funct = GlobalManagementFunction.Selection_Click_NRiga Then
                        ClsObj.Compens_Current = ClsObj.Compens_Righe.Item(Conv(Riga, VariantType.Integer, ""))
                    End If

                    Me.Opacity = 0.5
                    Dim CurrentForm As New CompensationDialog()
                    CurrentForm.Riga = ClsObj.Compens_Current

                    CurrentForm.Owner = Me
                    If CurrentForm.ShowDialog() Then
                        ClsObj.Compens_Current = CurrentForm.Riga
                    Else
                        ' Cancelling a new row keeps going, so the row added below is deleted
                        ' again at the same Riga.
                        EliminaSeAbortInsert = True
                        If OpenForm Then
                            Me.Opacity = 1
                            Exit Sub
                        End If
                    End If
                    Me.Opacity = 1
                Case Else
            End Select

            ClsObj.Compens_Righe = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.Compens_Righe, ClsObj.Compens_Current)
            If EliminaSeAbortInsert Then
                ClsObj.Compens_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.Delete, Riga, ClsObj.Compens_Righe, ClsObj.Compens_Current)
            End If
            ClsObj.RefreshListView_Compens(True, False)

        Catch ex As Exception
            Me.Opacity = 1
            GlobalF35.Wpf_MessageBox(ex.Message, Title, System.Windows.Forms.MessageBoxButtons.OK, Windows.MessageBoxImage.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a "Funzioni" menu to UC_MenuBar with one entry, which opens InserimentoAssenze.
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim VociManuale As System.Windows.Controls.MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", Windows.Input.ModifierKeys.None, Windows.Input.Key.None)
        VociManuale.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione Assenze", AddressOf InserimentoAssenze, "", "", Nothing, Nothing, "", Windows.Input.ModifierKeys.None, Windows.Input.Key.None))
        UC_MenuBar.AddMenu(VociManuale)
    End Sub
    ''' <summary>
    ''' Setting DialogResult closes the modal window with False and saves nothing.
    ''' </summary>
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' The window closes only when FSave returns True; a declined confirmation or a failed save
    ''' keeps it open.
    ''' </summary>
    Private Sub btnOk_Click()
        If Not FSave(True) Then Exit Sub

        Me.DialogResult = True
    End Sub
    ''' <summary>
    ''' Key controls are read back first, so KeyCod and DataPres hold the typed values before
    ''' AssociaControlli IN saves.
    ''' </summary>
    Public Function FSave(Optional ChiediConferma As Boolean = True) As Boolean
        AssociaControlliKey(GlobalIOMode.IN)
        Return AssociaControlli(GlobalIOMode.IN, ChiediConferma)
    End Function
    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        ' On OUT the key fields are always written to the controls; on IN they are read back only
        ' for an insert.
        If Direction = GlobalIOMode.OUT Or IsInsert Then
            BindControl(Direction, KeyCod, LinkTableDipe.TxtCod, 5, "", "")
            BindControl(Direction, DataPres, UC_DataPres, 0, "", "")
        End If
    End Sub
    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean
        ' Wait cursor for the whole call; every return path resets Cursor to Nothing.
        Me.Cursor = System.Windows.Input.Cursors.Wait

        ' OUT builds a new ClsObj bound to the four list views, dropping any rows edited in the
        ' previous instance.
        If Direction = GlobalIOMode.OUT Then
            '#Inizializzazione Oggetto Classe
            ClsObj = New PresenzeGiornata(KeyCod, DataPres, True, Nothing, Nothing, Nothing, Nothing, Nothing, UC_ListView_Cartellino, UC_ListView_TempiLav, UC_ListView_Assenze, UC_ListView_Compens, Nothing)
        End If

        If Direction = GlobalIOMode.IN Then
            If ChiediConferma Then
                Dim sValore As String = Traduci("Si vuole salvare la registrazione ?", GlobalLanguage.Current, True, True, False)
                ' Any answer other than Yes cancels the save: the cursor is restored and False is
                ' returned.
                If GlobalF35.Wpf_MessageBox(sValore, Title, System.Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then Me.Cursor = Nothing : Return False
            End If
        End If

        If Direction = GlobalIOMode.IN Then
            ' The code is taken from TxtCod's current text. A return value above zero counts as
            ' failure; zero or less counts as success.
            Dim ReturnValue As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(LinkTableDipe.TxtCod.Text, VariantType.String, ""), True)
            If ReturnValue > 0 Then
                Me.Cursor = Nothing
                Return False
            End If
        End If

        ' Reached after a load or a successful save, so the menu bar always points at the current
        ' ClsObj.
        UC_MenuBar.SetClsLink(ClsObj)

        Me.Cursor = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Saves without asking first, and prints nothing if the save fails. It then prints the monthly
    ''' card for DataPres's year and month; a date in March gives month 3.
    ''' </summary>
    Public Function FPrint() As Boolean
        If Not FSave(False) Then Return False

        Dim ClsObjMese As New PresenzeMese(KeyCod, DataPres.Year, DataPres.Month, True, Nothing, Nothing, Nothing, Nothing)
        ClsObjMese.StampaCartellino(False, False, False, False)

        Return True
    End Function
    ''' <summary>
    ''' Reads the keys back, then builds a new ClsObj without list views only to call Elimina. A
    ''' result above zero shows the error and keeps the window open; otherwise the window closes
    ''' with True.
    ''' </summary>
    Public Sub EliminaRecord()
        AssociaControlliKey(GlobalIOMode.IN)

        ClsObj = New PresenzeGiornata(KeyCod, DataPres, True, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Dim ReturnValue As Integer = ClsObj.Elimina(KeyCod, Nothing, True, Nothing, True)
        If ReturnValue > 0 Then
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        Else
            Me.DialogResult = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the absence editor modally; its result is ignored, and the lists on this window are
    ''' not refreshed afterwards.
    ''' </summary>
    Public Sub InserimentoAssenze(ByVal sender As Object, ByVal e As EventArgs)
        Dim CurrentForm As New AbsenceWindow2()
        CurrentForm.Owner = Me
        CurrentForm.ShowDialog()
    End Sub
#End Region

End Class
