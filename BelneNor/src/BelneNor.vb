Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo
Imports LormeTo.GeaPRM

''' <summary>
''' Add-in module of the purchases (supplier delivery notes and invoices), loaded by the main menu
''' from BelneNor.DLL.
''' </summary>
Public Class BelneNor
    Implements ClsB_Base.Global.iBF_AddInModule

    ''' <summary>
    ''' Comando reads this table from index 1, so slot 0 is never matched against a menu item.
    ''' </summary>
    Dim DRATAVIO_Command() As Global_AddInModule_Command

    ''' <summary>
    ''' StartForm turns this off only around its fallback call and back on afterwards, so menu
    ''' clicks keep passing True to the premium checks.
    ''' </summary>
    Dim Execute_AddInModule_MostraMessaggio As Boolean = True

    Private Sub Set_DRATAVIO_Command()
        ' ReDim without Preserve discards the previous contents, so building the menu again does
        ' not pile up duplicate commands.
        ReDim DRATAVIO_Command(0)
        '
        Add_DRATAVIO_Command(DRATAVIO_Command, "Inserimento Veloce Fatture Fornitori", "FORN01V", 1, False)
        '
        VerPermit_DRATAVIO_Command(DRATAVIO_Command)
    End Sub

    Public Function GetMenu_Wpf(Mashall As Global_AddInModule_Marshall) As Global_AddInModule_Command() Implements iBF_AddInModule.GetMenu_Wpf
        ' The table is rebuilt on every call.
        Set_DRATAVIO_Command()
        GetMenu_Wpf = DRATAVIO_Command
    End Function

    Public Sub SetMenu(Menu As System.Windows.Forms.MenuItem, Treeview1 As System.Windows.Forms.TreeView, Mashall As Global_AddInModule_Marshall) Implements iBF_AddInModule.SetMenu
        Set_DRATAVIO_Command()
        SetBaseMenu_Menu(Menu, Treeview1, Me.ToString, DRATAVIO_Command, "&Acquisti", AddressOf Comando, False)
    End Sub

    Public Function SetSearch(FormName As String, ExternalWhere As String, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.SetSearch
        Return ""
    End Function

    Private Sub Comando(sender As Object, e As EventArgs)
        Dim I As Integer

        ' Commands are matched by their menu text, so two commands with the same description would
        ' both run.
        For I = 1 To UBound(DRATAVIO_Command)
            If sender.text = DRATAVIO_Command(I).Description Then
                Execute_AddInModule_Command(DRATAVIO_Command(I))
            End If
        Next
    End Sub

    Private Function Execute_AddInModule_Command(Command As Global_AddInModule_Command) As Boolean

        ' If either premium check fails, the call ends before any window opens.
        If Not IsPremiumVersion(False, Execute_AddInModule_MostraMessaggio, Command.Command) Then
            Exit Function
        End If

        If Not IsPremiumVersion_AddInEnabled(Execute_AddInModule_MostraMessaggio, Command.Command) Then
            Exit Function
        End If

        ' FORN01V is the only command code handled here. Any other code shows the not-found
        ' message.
        Select Case Command.Command
            Case "FORN01V"
                Dim F As New PurchaseInvoiceEntry
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")

            Case Else
                Messaggio(Traduci("Comando non trovato nella classe") & " : " & Me.GetType.Name, "", True, False, False)

        End Select

    End Function

    Public Function StartForm(FormName As String, Parameters As String, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.StartForm
        Dim ReturnForm As String
        Dim NewRecord As Boolean

        If Not IsPremiumVersion(False, True, FormName) Then
            Return ""
        End If

        If Not IsPremiumVersion_AddInEnabled(True, FormName) Then
            Return ""
        End If

        ReturnForm = "SAVED"
        GBL_W_CODICE_MODIFICATO = ""

        NewRecord = False
        ' The "*NEW*" marker becomes an empty parameter string plus the NewRecord flag.
        If Parameters = "*NEW*" Then
            Parameters = ""
            NewRecord = True
        End If

        Select Case FormName

            ' "number;D;" opens a delivery note, "number;F;" an invoice (GarroNor ALRINO).
            Case "FORN01"
                ' Appending ";;" ensures that P(1) exists. "123" gives {"123","",""}, so P(1) is
                ' "", while "123;D;" gives {"123","D","","",""}, so P(1) is "D".
                Dim P() As String = Split(Parameters & ";;", ";")
                Dim F As New PurchaseInvoiceWindow(Conv(P(0), VariantType.Long), NewRecord, P(1))
                ' ShowDialog returns a nullable Boolean, and only True returns "SAVED". A
                ' cancelled or closed dialog falls through to the final empty return.
                If F.ShowDialog = True Then
                    Return ReturnForm
                End If

            ' The lists of supplier delivery notes (D) and invoices (F), "RIFORD=n" for those of an order.
            Case "FORN11D", "FORN11F"
                ' Right(FormName, 1) passes "D" or "F", and "RIFORD=12" becomes 12. The window is
                ' modeless, so "SAVED" comes back at once, before the user does anything.
                Dim F As New PurchaseInvoiceListWindow(Right(FormName, 1), Conv(Replace(Parameters, "RIFORD=", ""), VariantType.Long))
                F.Show()
                Return ReturnForm

            ' The management window of a supplier invoice (FatturaFornitore), by its number.
            Case "FORN01_WPF"
                Dim F As New PurchaseInvoiceWindow(Conv(Parameters, VariantType.Long), NewRecord, "F")
                If F.ShowDialog = True Then
                    Return ReturnForm
                End If

            Case Else
                ' An unknown form name is tried as a menu command, with MostraMessaggio off so the
                ' checks there run with False.
                Execute_AddInModule_MostraMessaggio = False
                Dim W_Command As New Global_AddInModule_Command
                W_Command.Command = FormName
                Execute_AddInModule_Command(W_Command)
                Execute_AddInModule_MostraMessaggio = True

        End Select

        ' This is reached after a cancelled dialog or the fallback path, and the empty string
        ' means nothing was saved.
        Return ""

    End Function

    Public Function DoSomething(ActionName As String, ActionObject As Object, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.DoSomething
        Return ""
    End Function

End Class
