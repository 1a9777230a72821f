Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo
Imports LormeTo.GeaPRM

''' <summary>
''' Add-in module of the handheld (PDA) screens, loaded by the main menu from TALVARIX.DLL.
''' </summary>
Public Class TALVARIX
    Implements ClsB_Base.Global.iBF_AddInModule

    ''' <summary>
    ''' Command table that Set_DRATAVIO_Command rebuilds on every GetMenu_Wpf and SetMenu call;
    ''' Comando reads it to resolve menu clicks.
    ''' </summary>
    Dim DRATAVIO_Command() As Global_AddInModule_Command

    ''' <summary>
    ''' Passed as the show-message argument to both premium checks; StartForm sets it to False only
    ''' for the length of its own call and then sets it back to True.
    ''' </summary>
    Dim Execute_AddInModule_MostraMessaggio As Boolean = True

    Private Sub Set_DRATAVIO_Command()
        ' ReDim throws away whatever an earlier call put in the table and leaves one element at
        ' index 0; Comando's scan starts at 1, so that element never matches a click.
        ReDim DRATAVIO_Command(0)
        '
        Add_DRATAVIO_Command(DRATAVIO_Command, "Crea/Stampa Documento", "PDA21", 1, False)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Ricezione Merce", "PDA31", 1, False)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Stampa Etichette", "PDA32", 1, False)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Differenze Inventariali", "PDA41", 1, False)
        '
        VerPermit_DRATAVIO_Command(DRATAVIO_Command)
    End Sub

    Public Function GetMenu_Wpf(Mashall As Global_AddInModule_Marshall) As Global_AddInModule_Command() Implements iBF_AddInModule.GetMenu_Wpf
        Set_DRATAVIO_Command()
        GetMenu_Wpf = DRATAVIO_Command
    End Function

    Public Sub SetMenu(Menu As System.Windows.Forms.MenuItem, Treeview1 As System.Windows.Forms.TreeView, Mashall As Global_AddInModule_Marshall) Implements iBF_AddInModule.SetMenu
        Set_DRATAVIO_Command()
        SetBaseMenu_Menu(Menu, Treeview1, Me.ToString, DRATAVIO_Command, "&Palmari (PDA)", AddressOf Comando, False)
    End Sub

    Public Function SetSearch(FormName As String, ExternalWhere As String, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.SetSearch
        Return ""
    End Function

    Private Sub Comando(sender As Object, e As EventArgs)
        Dim I As Integer

        ' Matching is by the clicked item's late-bound text against Description, and every entry
        ' that matches runs, not only the first. For example, clicking "Ricezione Merce" runs the
        ' PDA31 entry.
        For I = 1 To UBound(DRATAVIO_Command)
            If sender.text = DRATAVIO_Command(I).Description Then
                Execute_AddInModule_Command(DRATAVIO_Command(I))
            End If
        Next
    End Sub

    Private Function Execute_AddInModule_Command(Command As Global_AddInModule_Command) As Boolean

        ' Both checks must pass; if either returns False, the function exits without opening a
        ' window.
        If Not IsPremiumVersion(False, Execute_AddInModule_MostraMessaggio, Command.Command) Then
            Exit Function
        End If

        If Not IsPremiumVersion_AddInEnabled(Execute_AddInModule_MostraMessaggio, Command.Command) Then
            Exit Function
        End If

        ' Each code opens a new window through LanciaWindow. Any other code shows the translated
        ' "not found" message, and that also happens when StartForm passes an unknown FormName,
        ' even though the flag is False.
        Select Case Command.Command
            Case "PDA21"
                Dim F As New DdtWindow
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")

            Case "PDA31"
                Dim F As New GoodsReceiptWindow
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")

            Case "PDA32"
                Dim F As New LabelPrintWindow
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")

            Case "PDA41"
                Dim F As New InventoryWindow
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")

            Case Else
                Messaggio(Traduci("Comando non trovato nella classe") & " : " & Me.GetType.Name, "", True, False, False)

        End Select

    End Function

    ''' <summary>
    ''' FormName is used directly as the command code, so it must be one of PDA21, PDA31, PDA32 or
    ''' PDA41 to open a window; the result is always an empty string.
    ''' </summary>
    Public Function StartForm(FormName As String, Parameters As String, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.StartForm
        Execute_AddInModule_MostraMessaggio = False
        Dim W_Command As New Global_AddInModule_Command
        W_Command.Command = FormName
        Execute_AddInModule_Command(W_Command)
        Execute_AddInModule_MostraMessaggio = True
        Return ""
    End Function

    ''' <summary>
    ''' Accepts no actions and always answers an empty string.
    ''' </summary>
    Public Function DoSomething(ActionName As String, ActionObject As Object, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.DoSomething
        Return ""
    End Function

End Class
