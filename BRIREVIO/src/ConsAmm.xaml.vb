' An administration console that shows up to seven dockable text panes inside dockManager2:
' connected users, info log, error log, system info, thread info, the company to-do list and the
' selected user's to-do list. On load it builds the menu bar and opens a set of panes that depends
' on the admin flag. Each pane is held in its own field, so VisuaWindow can bring back an existing
' pane instead of creating a second one. CaricaWindow fills a pane from per-company log files,
' from system or thread info, or from the to-do list, and ReadLog filters log lines by the user
' picked in ComboUtente. RefreshWindows reloads every active pane, and Salva writes the editable
' to-do panes back before the window closes.
Imports ClsB_Base
Imports GarroNor
Imports DockingLibrary
Imports LormeTo
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class AdminConsoleWindow
    Inherits Window

    ''' <summary>
    ''' One field per pane, each Nothing until its pane is first shown; IsAttivo checks these fields
    ''' to decide whether a pane must be recreated, reloaded or saved.
    ''' </summary>
    Private wUsers As ConsAmm_Text = Nothing
    Private wLog As ConsAmm_Text = Nothing
    Private wError As ConsAmm_Text = Nothing
    Private wDatiUt As ConsAmm_Text = Nothing
    Private wDatiTh As ConsAmm_Text = Nothing
    Private wTodoCompany As ConsAmm_Text = Nothing
    Private wTodoUser As ConsAmm_Text = Nothing

    ''' <summary>
    ''' Chooses which pane VisuaWindow, CaricaWindow and SalvaWindow act on; each value maps to
    ''' exactly one of the fields above.
    ''' </summary>
    Public Enum TipoWindow
        Users = 1
        Log = 2
        Errori = 3
        DatiThread = 4
        DatiSistema = 5
        ToDoCompany = 6
        ToDoUtente = 7
    End Enum

#Region "PROPRIETA MAIN"

    ''' <summary>
    ''' The menu is built and ParentWindow is set before any VisuaWindow call, because every pane is
    ''' docked into dockManager2. Admins start with Log, Errori and Users, others with thread and
    ''' system info, and both get the two to-do panes.
    ''' </summary>
    Private Sub ConsAmm_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Call GlobalF35.SetWindow(Me, "Console Amministrativa", True, True)
        [Global].VENDOR_SITE_HELP_PAGETOVIEW = "CONSAMM"
        ' CaricaWindow builds the InfoLog_ and ErrorLog_ file names from this date, so by default
        ' the panes show today's files.
        DateTimeLog.DateValue = Now.Date
        BtnGo.ToolTip = [Global].Traduci("Aggiorna", [Global].GlobalLanguage.ITL, True, True, False)

        Call Gea.SetComboBox_Utente(ComboUtente)
        Call Me.CreaBarraMenu()

        dockManager2.ParentWindow = Me
        If [Global].GBLUSER_ADMIN = True Then
            Call Me.VisuaWindow(TipoWindow.Log)
            Call Me.VisuaWindow(TipoWindow.Errori)
            Call Me.VisuaWindow(TipoWindow.Users)
        Else
            ' With the combo disabled, a non-admin cannot change the user whose name filters logs
            ' and selects the to-do list that is read and saved.
            Me.ComboUtente.IsEnabled = False
            Call Me.VisuaWindow(TipoWindow.DatiThread)
            Call Me.VisuaWindow(TipoWindow.DatiSistema)
        End If
        Call Me.VisuaWindow(TipoWindow.ToDoCompany)
        Call Me.VisuaWindow(TipoWindow.ToDoUtente)

    End Sub

    ''' <summary>
    ''' Builds three top-level menus (Comandi, Visualizza, Funzioni); each item is bound to a
    ''' handler of this window or to a shared routine, some with a shortcut key given as text.
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim oVoce As MenuItem

        oVoce = GlobalF35.Wpf_SetMenuItem("Comandi", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem("Aggiorna", AddressOf RefreshWindows, "reload.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        ' The Salva item and its F5 key are added only when the form has write permission, so
        ' without it the to-do panes can be edited but never saved from this menu.
        If Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) = True Then
            oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem("Salva", AddressOf btnOk_Click, "save.png", "", AddressOf btnOk_Click, Me, "F5", ModifierKeys.None, Key.None))
        End If

        ' Separator
        oVoce.Items.Add(New Separator)

        oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem(ToDoList.GBL_MSG_TODOLIST, AddressOf ToDoList.ViewToDoList, "TODO.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        ' Guida in linea
        oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem("Guida", AddressOf [Global].Help, "help.png", "", AddressOf [Global].Help, Me, "F1", ModifierKeys.None, Key.None))

        ' Separator
        oVoce.Items.Add(New Separator)

        oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem("Esci", AddressOf btnCancel_Click, "exit.png", "", AddressOf btnCancel_Click, Me, "ESC", ModifierKeys.None, Key.None))
        Me.MenuPrinc.Items.Add(oVoce)

        'VISUALIZZA
        oVoce = GlobalF35.Wpf_SetMenuItem("Visualizza", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        ' These panes are offered only to admins; CaricaWindow repeats the admin check, so they
        ' would stay empty for anyone else.
        If [Global].GBLUSER_ADMIN = True Then
            oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem("Utenti Collegati", AddressOf ShowUsers, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem("Errori", AddressOf ShowErrors, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem("Log", AddressOf ShowLog, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End If
        oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem("Info Sistema", AddressOf ShowDatiUtente, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem("Info Thread", AddressOf ShowDatiThread, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem(ToDoList.GBL_MSG_TODOLIST & " " & [Global].GetCOMPANY_NAME(), AddressOf TodoCompany, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem(ToDoList.GBL_MSG_TODOLIST & " Utente", AddressOf TodoUser, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        Me.MenuPrinc.Items.Add(oVoce)


        'FUNZIONI
        oVoce = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem("Profilo e Utility", AddressOf GoUTIL01, "iCard.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem("Impostazioni", AddressOf GoUTIL02, "iService.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem("Statistiche Utilizzo Database", AddressOf StatUtilizzoDatabase, "grafico.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem("Verifica Incongruenza Dati", AddressOf VerificaAnomalie, "bug.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        oVoce.Items.Add(GlobalF35.Wpf_SetMenuItem("Valorizza Valori Nulli su database", AddressOf ValorizzaNull, "convert.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        MenuPrinc.Items.Add(oVoce)

    End Sub

    Public Sub GoUTIL01() 'Profilo e Utility
        Call ALRINO.FormGestioneDatiAnag_UTIL01("")
    End Sub

    Public Sub GoUTIL02() 'Impostazioni
        Call ALRINO.FormGestioneDatiAnag_UTIL02("")
    End Sub

    ''' <summary>
    ''' The wait cursor is shown only while the database statistics run; setting Cursor to Nothing
    ''' gives back the cursor inherited from the parent.
    ''' </summary>
    Public Sub StatUtilizzoDatabase()
        Me.Cursor = Cursors.Wait
        Call Gea.Gea_StatisticheUtilizzoDatabase()
        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Runs the data check first, then asks whether the settings check should also run; only a Yes
    ''' answer calls Configurazione_AlriNo(False).
    ''' </summary>
    Public Sub VerificaAnomalie()
        Me.Cursor = Cursors.Wait
        Call Gea.Gea_VerificaAnomalieDati()
        Me.Cursor = Nothing
        Dim Msg As String = ""
        Msg &= [Global].Traduci("Per completare l'operazione devono essere verificate anche le 'Incongruenze Dati' delle Impostazioni", [Global].GlobalLanguage.ITL, True, True, False) & vbCrLf
        Msg &= [Global].Traduci("Si vuole procedere ?", [Global].GlobalLanguage.ITL, True, True, False) & vbCrLf
        If GlobalF35.Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, CType(256, MessageBoxResult), False, False) = System.Windows.Forms.DialogResult.Yes Then
            Call ALRINO.Configurazione_AlriNo(False)
        End If

    End Sub

    ''' <summary>
    ''' Unlike VerificaAnomalie, this asks for confirmation before doing anything, and shows the
    ''' completion message only when the user answered Yes.
    ''' </summary>
    Public Sub ValorizzaNull()
        Dim Msg As String = ""
        Msg &= [Global].Traduci("Saranno valorizzate le nuove proprietà del database o quelle non valorizzate in precedenza", [Global].GlobalLanguage.ITL, True, True, False) & vbCrLf
        Msg &= [Global].Traduci("Si vuole procedere ?", [Global].GlobalLanguage.ITL, True, True, False) & vbCrLf
        If GlobalF35.Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, CType(256, MessageBoxResult), False, False) = System.Windows.Forms.DialogResult.Yes Then
            Me.Cursor = Cursors.Wait
            Call Gea.UDB_ValorizzaNull()
            Me.Cursor = Nothing
            Call [Global].Messaggio("Operazione eseguita correttamente", "", True, False, False)
        End If
    End Sub

    Private Sub ShowHelp(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Call [Global].Help()
    End Sub

    ''' <summary>
    ''' Reloads every open pane, for example after the date in DateTimeLog or the user in
    ''' ComboUtente has changed.
    ''' </summary>
    Private Sub BtnGo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Call Me.RefreshWindows()
    End Sub
#End Region

#Region "FUNZIONALITA"
    Public Sub ShowUsers()
        Call Me.VisuaWindow(TipoWindow.Users)
    End Sub
    Public Sub ShowErrors()
        Call Me.VisuaWindow(TipoWindow.Errori)
    End Sub

    Public Sub ShowLog()
        Call Me.VisuaWindow(TipoWindow.Log)
    End Sub

    Public Sub ShowDatiUtente()
        Call Me.VisuaWindow(TipoWindow.DatiSistema)
    End Sub

    Public Sub ShowDatiThread()
        Call Me.VisuaWindow(TipoWindow.DatiThread)
    End Sub

    Public Sub TodoCompany()
        Call Me.VisuaWindow(TipoWindow.ToDoCompany)
    End Sub

    Public Sub TodoUser()
        Call Me.VisuaWindow(TipoWindow.ToDoUtente)
    End Sub

    ''' <summary>
    ''' For each pane type: if the pane is not active, a new one is created, attached to
    ''' dockManager2 and docked on its side; otherwise Show() brings the existing pane back. Its
    ''' content is then reloaded and its size set: Users 400 wide on the left, Log and Errori 140
    ''' high at the top, the two info panes 70, the company to-do list 150 at the bottom.
    ''' </summary>
    Public Sub VisuaWindow(ByVal Tipo As TipoWindow)
        Select Case Tipo
            Case TipoWindow.Users
                ' IsAttivo is also False for a pane that was closed, so the field is then replaced
                ' by a fresh instance rather than reused.
                If Me.IsAttivo(wUsers) = False Then
                    wUsers = New ConsAmm_Text
                    wUsers.DockManager = dockManager2
                    wUsers.Show(Dock.Left)
                    wUsers.Title = "Utenti"
                Else
                    wUsers.Show()
                End If
                Me.CaricaWindow(Tipo)
                ' ContainerPane is read only after Show, which docks the content into a pane.
                wUsers.ContainerPane.PaneWidth = 400

            Case TipoWindow.Log
                If Me.IsAttivo(wLog) = False Then
                    wLog = New ConsAmm_Text
                    wLog.DockManager = dockManager2
                    wLog.Title = "Log"
                    wLog.Show(Dock.Top)

                Else
                    wLog.Show()
                End If
                Me.CaricaWindow(Tipo)
                wLog.ContainerPane.PaneHeight = 140

            Case TipoWindow.Errori
                If Me.IsAttivo(wError) = False Then
                    wError = New ConsAmm_Text
                    wError.DockManager = dockManager2
                    wError.Title = "Errori"
                    wError.Show(Dock.Top)
                Else
                    wError.Show()
                End If
                Me.CaricaWindow(Tipo)
                wError.ContainerPane.PaneHeight = 140

            Case TipoWindow.DatiSistema
                If Me.IsAttivo(wDatiUt) = False Then
                    wDatiUt = New ConsAmm_Text
                    wDatiUt.DockManager = dockManager2
                    wDatiUt.Title = "Info Sistema"
                    wDatiUt.Show(Dock.Top)

                Else
                    wDatiUt.Show()
                End If
                Me.CaricaWindow(Tipo)
                wDatiUt.ContainerPane.PaneHeight = 70
            Case TipoWindow.DatiThread
                If Me.IsAttivo(wDatiTh) = False Then
                    wDatiTh = New ConsAmm_Text
                    wDatiTh.DockManager = dockManager2
                    wDatiTh.Title = "Info Thread"
                    wDatiTh.Show(Dock.Top)
                Else
                    wDatiTh.Show()
                End If
                Me.CaricaWindow(Tipo)
                wDatiTh.ContainerPane.PaneHeight = 70
            Case TipoWindow.ToDoCompany
                If Me.IsAttivo(wTodoCompany) = False Then
                    wTodoCompany = New ConsAmm_Text
                    wTodoCompany.DockManager = dockManager2
                    wTodoCompany.Title = "TODOLIST, " & [Global].Traduci(ToDoList.GBL_MSG_TODOLIST, [Global].GlobalLanguage.ITL, True, True, False) & " : " & [Global].GetCOMPANY_NAME()
                    wTodoCompany.Show(Dock.Bottom)
                Else
                    wTodoCompany.Show()
                End If
                Me.CaricaWindow(Tipo)
                wTodoCompany.ContainerPane.PaneHeight = 150
            Case TipoWindow.ToDoUtente
                If Me.IsAttivo(wTodoUser) = False Then
                    wTodoUser = New ConsAmm_Text
                    wTodoUser.DockManager = dockManager2
                    wTodoUser.Title = "TODOLIST, " & [Global].Traduci(ToDoList.GBL_MSG_TODOLIST, [Global].GlobalLanguage.ITL, True, True, False) & " : Utente"
                    wTodoUser.Show(Dock.Bottom)
                Else
                    wTodoUser.Show()
                End If
                ' No size is set for this pane, so it keeps whatever height the dock manager gives
                ' it.
                Me.CaricaWindow(Tipo)
        End Select

    End Sub

    ''' <summary>
    ''' Only panes that are active are reloaded; closed panes stay closed and their fields are left
    ''' as they are.
    ''' </summary>
    Public Sub RefreshWindows()
        If Me.IsAttivo(wUsers) = True Then
            Call Me.CaricaWindow(TipoWindow.Users)
        End If
        If Me.IsAttivo(wLog) = True Then
            Call Me.CaricaWindow(TipoWindow.Log)
        End If
        If Me.IsAttivo(wError) = True Then
            Call Me.CaricaWindow(TipoWindow.Errori)
        End If
        If Me.IsAttivo(wDatiUt) = True Then
            Call Me.CaricaWindow(TipoWindow.DatiSistema)
        End If
        If Me.IsAttivo(wDatiTh) = True Then
            Call Me.CaricaWindow(TipoWindow.DatiThread)
        End If
        If Me.IsAttivo(wTodoCompany) = True Then
            Call Me.CaricaWindow(TipoWindow.ToDoCompany)
        End If
        If Me.IsAttivo(wTodoUser) = True Then
            Call Me.CaricaWindow(TipoWindow.ToDoUtente)
        End If
    End Sub

    ''' <summary>
    ''' All log files live in a folder named after the company under the log path; the name is
    ''' passed through IOValidName and the folder is created first, so the reads below always target
    ''' an existing directory.
    ''' </summary>
    Public Sub CaricaWindow(ByVal Tipo As TipoWindow)
        Dim FileLog As String
        Dim FolderPrinc As String

        FolderPrinc = [Global].GetPath_Log("") & "\" & [Global].GetCOMPANY_NAME()
        FolderPrinc = ClsB_Base.IO.IOValidName(FolderPrinc)
        Call ClsB_Base.IO.IOCreateDirectory(FolderPrinc)

        Select Case Tipo
            Case TipoWindow.Users
                'UTENTI
                If [Global].GBLUSER_ADMIN = True Then
                    If wUsers IsNot Nothing Then
                        FileLog = FolderPrinc & "\Users.txt"
                        Call wUsers.ViewTextBlock(Me.ReadLog(FileLog, False, False, True))
                    End If
                End If

            Case TipoWindow.Log
                ' INFO LOG
                If [Global].GBLUSER_ADMIN = True Then
                    If wLog IsNot Nothing Then
                        ' The file name is InfoLog_ followed by DateTimeLog's date as formatted by
                        ' ConvD_AAAAMMGG, then .txt; ErrorLog_ below follows the same pattern,
                        ' while Users.txt has no date.
                        FileLog = FolderPrinc & "\InfoLog_" & [Global].ConvD_AAAAMMGG(DateTimeLog.DateValue, False) & ".txt"
                        Call wLog.ViewTextBlock(Me.ReadLog(FileLog, True, False, False))
                    End If
                End If

            Case TipoWindow.Errori
                'ERRORI
                If [Global].GBLUSER_ADMIN = True Then
                    If wError IsNot Nothing Then
                        FileLog = FolderPrinc & "\ErrorLog_" & [Global].ConvD_AAAAMMGG(DateTimeLog.DateValue, False) & ".txt"
                        Call wError.ViewTextBlock(Me.ReadLog(FileLog, False, True, False))
                    End If
                End If

            Case TipoWindow.DatiSistema
                ' DATI SISTEMA
                If wDatiUt IsNot Nothing Then
                    Dim Ris As String
                    Dim RisFolder As String
                    Ris = [Global].GetInfo_System()
                    RisFolder = [Global].GetInfo_SystemFolder()
                    Call wDatiUt.ViewTextBlock(Ris & vbCrLf & RisFolder)
                End If

            Case TipoWindow.DatiThread
                'DATI THREAD
                If wDatiTh IsNot Nothing Then
                    Dim Ris As String
                    Ris = [Global].GetInfo_Thread("")
                    Call wDatiTh.ViewTextBlock(Ris)
                End If

            Case TipoWindow.ToDoCompany
                ' DATI TODOLIST COMPANY
                If wTodoCompany IsNot Nothing Then
                    Dim Ris As String
                    Ris = ToDoList.ReadToDoList(False, "")
                    If [Global].GBLUSER_ADMIN = True Then
                        Call wTodoCompany.ViewTextBox(Ris)
                    Else
                        Call wTodoCompany.ViewTextBlock(Ris)
                    End If
                End If

            Case TipoWindow.ToDoUtente
                ' DATI TODOLIST UTENTE
                If wTodoUser IsNot Nothing Then
                    Dim Ris As String
                    Dim NomeUtente As String
                    NomeUtente = Me.GetUNomeUtenteSelezionato()
                    Ris = ToDoList.ReadToDoList(True, NomeUtente)
                    Call wTodoUser.ViewTextBox(Ris)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' SelectedValue.text is read late-bound, so when nothing is selected, or the value has no text
    ''' member, the exception is swallowed and the result is an empty string, which makes ReadLog
    ''' skip all filtering.
    ''' </summary>
    Public Function GetUNomeUtenteSelezionato() As String
        Dim UNomeUtente As String
        UNomeUtente = ""
        Try
            UNomeUtente = [Global].Conv(Me.ComboUtente.SelectedValue.text, VariantType.String, "")
        Catch ex As Exception

        End Try
        Return UNomeUtente
    End Function

    ''' <summary>
    ''' Reads every line of FileLog and keeps each one unless a user is selected and the filter for
    ''' the chosen log kind rejects it. Each caller sets exactly one of the three flags, and every
    ''' kept line is followed by vbCrLf.
    ''' </summary>
    Public Function ReadLog(ByVal FileLog As String, Optional ByVal isLog As Boolean = False, Optional ByVal isError As Boolean = False, Optional ByVal isUser As Boolean = False) As String
        Dim Rec() As String
        Dim Ris As String
        Dim Utente As String
        Dim Scrivo As Boolean
        Dim IsScrivibile As Boolean
        Utente = Me.GetUNomeUtenteSelezionato()
        IsScrivibile = False

        Ris = ""
        Rec = ClsB_Base.IO.IOReadTextFile(FileLog, False)
        ' An array with no elements has UBound -1, so the loop does not run and the result is an
        ' empty string.
        For i As Integer = 0 To UBound(Rec)
            Scrivo = True
            ' Se è stato selezionato un Utente
            If Utente <> "" Then
                'Se il Log è quello delle Connessioni Utente
                If isUser = True Then
                    ' In the users log a line is kept only if the selected name, compared
                    ' case-insensitively, appears in its first 15 characters; with user ADMIN, a
                    ' line starting "admin 10:15 ..." is kept, but a name appearing only later in
                    ' the line is not matched.
                    If InStr([Global].Conv(Mid(UCase(Rec(i)), 1, 15), VariantType.String, ""), UCase(Utente)) = 0 Then
                        Scrivo = False
                    End If
                End If

                ' Se il Log è quello Informativo
                If isLog = True Then
                    ' In the info log a line is kept only if it contains " UN:" plus the user
                    ' name, ignoring case, e.g. " UN:ADMIN".
                    If InStr(UCase(Rec(i)), UCase(" UN:" & Utente)) = 0 Then
                        Scrivo = False
                    End If
                End If


                ' Se il Log è quello degli Errori
                If isError = True Then
                    ' Error entries span several lines ending with a dashed line, so IsScrivibile
                    ' carries state between lines: the line with the user's tag switches output
                    ' on, the following lines are kept while it is on, and the dashed line is kept
                    ' if on and then switches it off. With lines "header", " UN:ADMIN msg",
                    ' "detail", "-------------------", only "header" is dropped.
                    If InStr(UCase(Rec(i)), UCase(" UN:" & Utente)) > 0 Then
                        Scrivo = True
                        IsScrivibile = Scrivo
                    ElseIf InStr(UCase(Rec(i)), UCase("-------------------")) > 0 Then
                        Scrivo = IsScrivibile
                        IsScrivibile = False
                    Else
                        Scrivo = IsScrivibile
                    End If
                End If
            End If
            ' With no user selected Scrivo stays True, so the whole file is returned.
            If Scrivo = True Then
                Ris &= Rec(i) & vbCrLf
            End If
        Next
        Return Ris
    End Function

    ''' <summary>
    ''' Writes the text typed in a to-do pane back through WriteToDoList; Conv with an empty default
    ''' turns a missing text into "".
    ''' </summary>
    Public Sub SalvaWindow(ByVal Tipo As TipoWindow)
        Dim Ris As String
        Select Case Tipo
            Case TipoWindow.ToDoCompany
                ' The company list is saved only for admins, the same rule that gave them the
                ' editable TextBox in CaricaWindow.
                If [Global].GBLUSER_ADMIN = True Then
                    If wTodoCompany IsNot Nothing Then
                        Ris = [Global].Conv(wTodoCompany.TxtBox.Text, VariantType.String, "")
                        Call ToDoList.WriteToDoList(Ris, False, "", False)
                    End If
                End If

            Case TipoWindow.ToDoUtente
                If wTodoUser IsNot Nothing Then
                    Dim NomeUtente As String
                    ' The list is saved under the user selected at save time, so changing the
                    ' combo before saving writes the text to that other user's list.
                    NomeUtente = Me.GetUNomeUtenteSelezionato()
                    Ris = [Global].Conv(wTodoUser.TxtBox.Text, VariantType.String, "")
                    Call ToDoList.WriteToDoList(Ris, True, NomeUtente, False)
                End If
        End Select
    End Sub
#End Region

#Region "Eventi Window"
    Private Sub ConsAmm_Closing(ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs) Handles Me.Closing
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Salva()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Esci()
    End Sub

    ''' <summary>
    ''' Only active to-do panes are saved, and the window then closes; edits in a pane closed
    ''' earlier are not written.
    ''' </summary>
    Public Sub Salva()
        If Me.IsAttivo(wTodoCompany) = True Then
            Call Me.SalvaWindow(TipoWindow.ToDoCompany)
        End If
        If Me.IsAttivo(wTodoUser) = True Then
            Call Me.SalvaWindow(TipoWindow.ToDoUtente)
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without saving; the empty Closing handler cancels nothing, so unsaved to-do edits are
    ''' dropped here and on the window's own close button.
    ''' </summary>
    Public Sub Esci()
        Me.Close()
    End Sub

    ''' <summary>
    ''' The argument is typed Object and ContainerPane.ActiveContent is resolved late-bound;
    ''' Nothing, a missing member or any other exception gives False, and True means the pane still
    ''' has active content.
    ''' </summary>
    Public Function IsAttivo(ByVal DockableContent As Object) As Boolean
        Try
            If DockableContent Is Nothing = False Then
                If DockableContent.ContainerPane.ActiveContent Is Nothing = False Then
                    Return True
                End If
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Compares titles case-insensitively with the documents in dockManager2 and returns True at
    ''' the first match, False when there are none.
    ''' </summary>
    Public Function IsAttivoDocument(ByVal Title As String) As Boolean
        Dim Item As DocumentContent
        For Each Item In dockManager2.Documents
            If String.Compare(Item.Title, Title, True) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function
#End Region

End Class
