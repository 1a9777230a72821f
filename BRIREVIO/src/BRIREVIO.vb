' Menu add-in that offers database utility commands. Set_DRATAVIO_Command rebuilds the command
' array each time a WPF or WinForms menu is requested. Menu clicks reach Comando, which matches
' the clicked item's text against each command description and dispatches the match through
' Execute_AddInModule_Command. StartForm lets callers launch the same commands by code, and it
' handles UTIL90 itself so that it can pass a parameter.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.GlobForm
Imports LormeTo
Imports GarroNor

Public Class BRIREVIO
  Implements iBF_AddInModule

  Private DRATAVIO_Command() As Global_AddInModule_Command

  Private Sub Set_DRATAVIO_Command()
    ' ReDim leaves only slot 0. Comando starts searching at index 1, so slot 0 is never
    ' dispatched.
    ReDim DRATAVIO_Command(0 To 0)
    Add_DRATAVIO_Command(DRATAVIO_Command, "Console Amministrativa", "ConsAmm", 1)
    Add_DRATAVIO_Command(DRATAVIO_Command, "Interrogazione Database", "TABE98", 1)
    Add_DRATAVIO_Command(DRATAVIO_Command, "Importazione Dati", "UTIL91", 1)
    Add_DRATAVIO_Command(DRATAVIO_Command, "Rimozione Registrazioni Anni Precedenti", "UTIL92", 1)
    Add_DRATAVIO_Command(DRATAVIO_Command, "Allineamento Dati AlriNo DbService (OBSOLETO)", "UTIL93", 1)

    Add_DRATAVIO_Command(DRATAVIO_Command, "Esportazione Fatture e Pagamenti", "TOOLS39", 1)

    VerPermit_DRATAVIO_Command(DRATAVIO_Command)
  End Sub

  Public Function GetMenu_Wpf(ByVal Mashall As Global_AddInModule_Marshall) As Global_AddInModule_Command() Implements iBF_AddInModule.GetMenu_Wpf
    Set_DRATAVIO_Command()
    Return DRATAVIO_Command
  End Function

  Public Sub SetMenu(ByVal Menu As System.Windows.Forms.MenuItem, ByVal Treeview1 As System.Windows.Forms.TreeView, ByVal Mashall As Global_AddInModule_Marshall) Implements iBF_AddInModule.SetMenu
    Set_DRATAVIO_Command()
    ' Comando is attached as the click handler, which is why commands are later told apart by
    ' their displayed text.
    ClsB_Base.Form.SetBaseMenu_Menu(Menu, Treeview1, ToString(), DRATAVIO_Command, "&Utilità Database", AddressOf Comando, False)
  End Sub

  Public Function SetSearch(ByVal FormName As String, ByVal ExternalWhere As String, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.SetSearch
    ' No search is supplied, so an empty string is always returned.
    Return ""
  End Function

  Private Sub Comando(ByVal sender As Object, ByVal e As System.EventArgs)
    For IndexCmd As Integer = 1 To UBound(DRATAVIO_Command)
      ' The loop does not stop at the first match, so every command whose description equals the
      ' clicked text is executed.
      If sender.text = DRATAVIO_Command(IndexCmd).Description Then Execute_AddInModule_Command(DRATAVIO_Command(IndexCmd))
    Next
  End Sub

  Private Function Execute_AddInModule_Command(ByVal Command As Global_AddInModule_Command) As Boolean
    Select Case Command.Command

      Case "ConsAmm"
        ' The admin console needs DockingLibrary.dll in the application folder. Without it the
        ' user sees a message and a download page is opened, and the window is not shown.
        If ClsB_Base.IO.IOExist(APPLICATION_PATH & "\DockingLibrary.dll") = False Then
          Messaggio("DockingLibrary.dll mancante o non compatibile" & vbCrLf & _
                                      "Questa libreria può essere liberamente scaricata da Internet e copiata nella cartella dell'applicazione", "", True, False, False)
          ExecuteWinCmd("http://sourceforge.net/projects/wpfdockinglib/", "", False, True)
          Exit Function
        End If
        Dim BFrm As New AdminConsoleWindow
        LanciaWindow(BFrm, True, "")
      Case "TABE98"
        Dim BFrm As New Tabe98Window
        LanciaWindow(BFrm, True, "")

      Case "TOOLS39"
        ' The premium check runs before any window is created. If it fails, the function exits and
        ' nothing opens.
        If GeaPRM.IsPremiumVersion(False, True, Command.Command) = False Then Exit Function
        Dim BFrm As New InvoiceExportWindow
        LanciaWindow(BFrm, True, "")
      Case "UTIL90"
        Dim BFrm As New DatabaseStructWindow
        BFrm.ShowDialog()

      Case "UTIL91"
        ALRINO.FormGestioneToolsImportaDati()

      Case "UTIL92"
        If GeaPRM.IsPremiumVersion(False, True, Command.Command) = False Then Exit Function
        Dim BFrm As New RemoveOldRecordsWindow
        LanciaWindow(BFrm, True, "")

      Case "UTIL93"
        If GeaPRM.IsPremiumVersion(True, True, Command.Command) = False Then Exit Function
        Dim BFrm As New DbSyncWindow
        LanciaWindow(BFrm, True, "")

      ' Unknown codes, including names passed through StartForm, only produce a translated message
      ' that names this class.
      Case Else
        Messaggio(Traduci("Comando non trovato nella classe", GlobalLanguage.Current, True, True, False) & " : " & Me.GetType.Name, "", True, False, False)
    End Select
  End Function

  Public Function StartForm(ByVal FormName As String, ByVal Parameters As String, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.StartForm
    Dim com As Global_AddInModule_Command
    ' UTIL90 is opened modally here so that the "IMPORTSTRUCT" parameter can set the window's run
    ' mode before it is shown.
    If FormName = "UTIL90" Then
      Dim BFrm As New DatabaseStructWindow
      If Parameters = "IMPORTSTRUCT" Then BFrm.TIPO_EXEC = "IMPORTSTRUCT"
      BFrm.ShowDialog()
    Else
      ' Any other form name is treated as a command code, with only the Command field filled.
      com.Command = FormName
      Execute_AddInModule_Command(com)
    End If
    Return ""
  End Function

  Public Function DoSomething(ByVal ActionName As String, ByVal ActionObject As Object, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.DoSomething
    ' No actions are supported, so an empty string is always returned.
    Return ""
  End Function
End Class
