''' <summary>
''' Exposes order-request, order, invoice and payment-schedule windows to the host application
''' through the add-in interface. Both menu entry points first rebuild the command array. One
''' returns the array and the other hands it to a menu builder that wires items to Comando. Comando
''' matches a clicked item's text to a command and passes it to Execute_AddInModule_Command, which
''' runs licensing checks and opens the window for that code. StartForm reaches the same dispatcher
''' from a bare code, with the enabled-check message turned off for that call.
''' </summary>
Public Class BradaLio
    Implements ClsB_Base.Global.iBF_AddInModule

    ''' <summary>
    ''' Comando reads from index 1 upward, so element 0 is never matched.
    ''' </summary>
    Private DRATAVIO_Command() As ClsB_Base.Global.Global_AddInModule_Command
    ''' <summary>
    ''' Sent as the message flag of the add-in enabled check; StartForm sets it to False for its own
    ''' call and then restores it.
    ''' </summary>
    Dim Execute_AddInModule_MostraMessaggio As Boolean = True

    Private Sub Set_DRATAVIO_Command()
        ' ReDim without Preserve drops the commands from any earlier call before the list is built
        ' again.
        ReDim DRATAVIO_Command(0)
        ' The two request-entry commands are offered only when sale prices are visible.
        If LormeTo.Gea.VisualizzaPrezziVendita Then
            ClsB_Base.Global.Add_DRATAVIO_Command(DRATAVIO_Command, "Inserimento Richiesta Offerta", "ORDI08PV", 1) 'Ordini: Richiesta Offerta
            ClsB_Base.Global.Add_DRATAVIO_Command(DRATAVIO_Command, "Inserimento Richiesta Ordine", "ORDI08", 1) 'Ordini: Richiesta 
        End If
        ClsB_Base.Global.Add_DRATAVIO_Command(DRATAVIO_Command, "Richieste Offerte/Ordini", "ORDI18_SH", 1) 'Ordini Richiesta visualizzazione
        ClsB_Base.Global.Add_DRATAVIO_Command(DRATAVIO_Command, "Ordini", "ORDI11_SH", 1)

        ClsB_Base.Global.Add_DRATAVIO_Command(DRATAVIO_Command, "Fatture", "FATT11_SH", 1) 'FATT11
        ClsB_Base.Global.Add_DRATAVIO_Command(DRATAVIO_Command, "Scadenze", "SCAD12_SH", 1) 'SCAD12 
        ClsB_Base.Global.VerPermit_DRATAVIO_Command(DRATAVIO_Command)

        Try
        Catch ex As Exception

        End Try
    End Sub

    Public Function GetMenu_Wpf(ByVal Mashall As ClsB_Base.Global.Global_AddInModule_Marshall) As ClsB_Base.Global.Global_AddInModule_Command() Implements ClsB_Base.Global.iBF_AddInModule.GetMenu_Wpf
        Set_DRATAVIO_Command()
        Return DRATAVIO_Command
    End Function
    Public Sub SetMenu(ByVal Menu As System.Windows.Forms.MenuItem, ByVal Treeview1 As System.Windows.Forms.TreeView, ByVal Mashall As ClsB_Base.Global.Global_AddInModule_Marshall) Implements ClsB_Base.Global.iBF_AddInModule.SetMenu
        Set_DRATAVIO_Command()
        ClsB_Base.Form.SetBaseMenu_Menu(Menu, Treeview1, ToString, DRATAVIO_Command, "&Stakeholder", AddressOf Comando, False)
    End Sub

    Public Function SetSearch(ByVal FormName As String, ByVal ExternalWhere As String, ByVal Mashall As ClsB_Base.Global.Global_AddInModule_Marshall) As String Implements ClsB_Base.Global.iBF_AddInModule.SetSearch
        Return ""
    End Function

    Private Sub Comando(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer
        For i = 1 To UBound(DRATAVIO_Command)
            ' Matching is by display text, and the loop does not stop at a match, so two commands
            ' with the same description would both run.
            If sender.text = DRATAVIO_Command(i).Description Then Execute_AddInModule_Command(DRATAVIO_Command(i))
        Next
    End Sub

    Private Function Execute_AddInModule_Command(ByVal Command As ClsB_Base.Global.Global_AddInModule_Command, Optional ByVal Parameters As String = "") As Boolean
        ' Failing either licensing check exits with the default False and opens nothing.
        If Not LormeTo.GeaPRM.IsPremiumVersion(False, True, Command.Command) Then Exit Function
        If Not LormeTo.GeaPRM.IsPremiumVersion_AddInEnabled(Execute_AddInModule_MostraMessaggio, Command.Command) Then Exit Function
        Select Case Command.Command
            Case "ORDI08"
                Dim f As New OrderRequestWindow
                f.ShowDialog()
            ' Opens the same window as ORDI08, switched to offer mode before it is shown modally.
            Case "ORDI08PV"
                Dim f As New OrderRequestWindow
                f.SetOfferta()
                f.ShowDialog()
            Case "ORDI18_SH"
                Dim W As New OrderRequestListWindow
                ClsB_Base.GlobForm.LanciaWindow(W, True)
            Case "ORDI11_SH"
                Dim W As New OrderListWindow
                ClsB_Base.GlobForm.LanciaWindow(W, True)
            ' SoloProvvigioni is True only when Parameters is exactly "SoloProvvigioni"; menu
            ' clicks pass no parameters, so for them it is False.
            Case "FATT11_SH", "FATT11"
                Dim W0 As New SalesInvoiceListWindow
                W0.SoloProvvigioni = (Parameters = "SoloProvvigioni")
                ClsB_Base.GlobForm.LanciaWindow(W0, True)
            Case "SCAD12_SH"
                Dim W0 As New PaymentScheduleWindow
                ClsB_Base.GlobForm.LanciaWindow(W0, True)
            ' Any unlisted code shows a translated message naming this class.
            Case Else
                ClsB_Base.Global.Messaggio(ClsB_Base.Global.Traduci("Comando non trovato nella classe") & " : " & Me.GetType.Name)
        End Select
    End Function

    Public Function StartForm(ByVal FormName As String, ByVal Parameters As String, ByVal Mashall As ClsB_Base.Global.Global_AddInModule_Marshall) As String Implements ClsB_Base.Global.iBF_AddInModule.StartForm
        If Not LormeTo.GeaPRM.IsPremiumVersion(False, True, FormName) Then Return ""
        ' This check shows its message here, so the flag is turned off before the dispatcher
        ' repeats the same check.
        If Not LormeTo.GeaPRM.IsPremiumVersion_AddInEnabled(True, FormName) Then Return ""
        Execute_AddInModule_MostraMessaggio = False
        Dim CurrentCommand As New ClsB_Base.Global.Global_AddInModule_Command
        CurrentCommand.Command = FormName
        Execute_AddInModule_Command(CurrentCommand, Parameters)
        Execute_AddInModule_MostraMessaggio = True

        ' Returns an empty string whether or not a window was opened.
        Return ""
    End Function

    Public Function DoSomething(ByVal ActionName As String, ByVal ActionObject As Object, ByVal Mashall As ClsB_Base.Global.Global_AddInModule_Marshall) As String Implements ClsB_Base.Global.iBF_AddInModule.DoSomething
        Return ""
    End Function


End Class
