Imports ClsB_Base.Global
Imports ClsB_Base.Form
Imports LormeTo.GeaPRM

''' <summary>
''' Add-in module of production and stock (MRP): the program loads QuaroBex.DLL and creates
''' QuaroBex.QuaroBex for its menu and for StartFormFromAssembly("QuaroBex.DLL", ...).
''' </summary>
Public Class QuaroBex
    Implements iBF_AddInModule

    ''' <summary>
    ''' Command table rebuilt by Set_DRATAVIO_Command; Comando scans it from index 1 to UBound, so
    ''' slot 0 left by the ReDim is never matched.
    ''' </summary>
    Dim DRATAVIO_Command() As Global_AddInModule_Command

    ''' <summary>
    ''' Passed to the premium checks in Execute_AddInModule_Command to decide whether they show a
    ''' message; StartForm clears it only around its fallback call and then sets it back to True.
    ''' </summary>
    Dim Execute_AddInModule_MostraMessaggio As Boolean = True

    ''' <summary>
    ''' Runs on every menu request, so the ReDim to 0 empties the table before the entries are added
    ''' again.
    ''' </summary>
    Private Sub Set_DRATAVIO_Command()
        ReDim DRATAVIO_Command(0)

        Add_DRATAVIO_Command(DRATAVIO_Command, "Piani di Produzione", "PROD11", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Generazione Piano di Produzione", "PROD05", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Stato Avanzamento Piani di Produzione", "PROD06", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Gestione Controllo Qualità", "PROD06CQ", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Calcolo Fabbisogno", "PROD12", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Disponibilità Componenti", "PROD07", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Stato Avanzamento Ordini Clienti", "PROD31", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Assegnazione Scorte", "PROD31SC", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Stato Avanzamento Ordini Fornitore", "PROD32", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Statistiche Controllo Qualità", "PROD41", 1)

        ' Entries with 2 follow this "MENU" entry; Execute_AddInModule_Command opens no window and
        ' shows no message for "MENU".
        Add_DRATAVIO_Command(DRATAVIO_Command, "Magazzino Produzione", "MENU", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Lavorazioni", "MAGA12L", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Assemblaggio Prodotti", "MAGA14AS", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Cicli di Lavorazione", "MAGA14CL", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Lotti di Acquisto", "MAGA22", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Lotti di Produzione", "MAGA23", 2)

        VerPermit_DRATAVIO_Command(DRATAVIO_Command)
    End Sub

    Public Function GetMenu_Wpf(Mashall As Global_AddInModule_Marshall) As Global_AddInModule_Command() Implements iBF_AddInModule.GetMenu_Wpf
        Set_DRATAVIO_Command()
        Return DRATAVIO_Command
    End Function

    Public Sub SetMenu(Menu As System.Windows.Forms.MenuItem, Treeview1 As System.Windows.Forms.TreeView, Mashall As Global_AddInModule_Marshall) Implements iBF_AddInModule.SetMenu
        Set_DRATAVIO_Command()
        ' Comando is handed over as the click handler, and it finds the command by the clicked
        ' item's text.
        SetBaseMenu_Menu(Menu, Treeview1, Me.ToString, DRATAVIO_Command, "&Produzione (MRP)", AddressOf Comando, False)
    End Sub

    Public Function SetSearch(FormName As String, ExternalWhere As String, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.SetSearch
        Return ""
    End Function

    Private Sub Comando(sender As Object, e As EventArgs)
        Dim I As Integer
        ' Matching is on Description, not on the command code, so every entry whose description
        ' equals the clicked text is executed.
        For I = 1 To UBound(DRATAVIO_Command)
            If sender.text = DRATAVIO_Command(I).Description Then
                Execute_AddInModule_Command(DRATAVIO_Command(I))
            End If
        Next
    End Sub

    Private Function Execute_AddInModule_Command(Command As Global_AddInModule_Command) As Boolean

        ' If either check fails the function exits with its default False and no window is
        ' created.
        If Not IsPremiumVersion(False, Execute_AddInModule_MostraMessaggio, Command.Command) Then
            Exit Function
        End If

        If Not IsPremiumVersion_AddInEnabled(Execute_AddInModule_MostraMessaggio, Command.Command) Then
            Exit Function
        End If

        Dim F As System.Windows.Window = Nothing
        ' Each known code builds its window; PROD06 and PROD06CQ share one window class and differ
        ' only in the Boolean passed to it.
        Select Case Command.Command
            Case "PROD11" : F = New PlanProductionWindow
            Case "PROD05" : F = New ProductionPlanWindow2("")
            Case "PROD06" : F = New ProductionPlanWindow3(False)
            Case "PROD06CQ" : F = New ProductionPlanWindow3(True)
            Case "PROD12" : F = New RequirementsWindow
            Case "PROD07" : F = New ComponentAvailabilityWindow
            Case "PROD31" : F = New CustomerOrderStatusWindow
            Case "PROD31SC" : F = New StockAssignmentWindow
            Case "PROD32" : F = New SupplierOrderStatusWindow
            Case "PROD41" : F = New QualityStatsWindow
            Case "MAGA12L" : F = New ProcessingWindow2
            Case "MAGA14AS" : F = New ProductionAssemblyWindow
            Case "MAGA14CL" : F = New ProductionCyclesWindow
            Case "MAGA22" : F = New PurchaseLotWindow2
            Case "MAGA23" : F = New LottiProduzioneWindow
            Case "MENU"
            Case Else
                ' Any code not listed, and not "MENU", shows this message with the class name,
                ' whatever the message flag holds.
                Messaggio(Traduci("Comando non trovato nella classe") & " : " & Me.GetType.Name, "", True, False, False)
        End Select
        ' Only a window actually built above is launched, so "MENU" and unknown codes end here
        ' with nothing shown.
        If F IsNot Nothing Then ClsB_Base.GlobForm.LanciaWindow(F, True, "")

    End Function

    Public Function StartForm(FormName As String, Parameters As String, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.StartForm
        Dim NewRecord As Boolean

        If Not IsPremiumVersion(False, True, FormName) Then
            Return ""
        End If

        If Not IsPremiumVersion_AddInEnabled(True, FormName) Then
            Return ""
        End If

        ' "*NEW*" marks a new record and is replaced by empty parameters before any form reads
        ' them.
        GBL_W_CODICE_MODIFICATO = ""
        NewRecord = False
        If Parameters = "*NEW*" Then
            Parameters = ""
            NewRecord = True
        End If

        Select Case FormName

            Case "PROD01"
                ' Empty parameters also count as a new record: for "*NEW*" or "" the key converts
                ' from "" and the window opens in insert mode.
                Dim F As New ProductionPlanWindow(Conv(Parameters, VariantType.Long, ""), NewRecord Or Parameters = "")
                ' Only a dialog closed with True returns "SAVED"; any other result falls through
                ' to the final empty string.
                If F.ShowDialog = True Then Return "SAVED"

            Case "PROD05"
                ClsB_Base.GlobForm.LanciaWindow(New ProductionPlanWindow2(Parameters), True, "")

            Case "PROD06_ORDINE"
                Dim F As New ProductionPlanWindow3(False)
                ' The parameters fill the order reference box before the window is launched.
                F.TextRifOrd.Text = Parameters
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")

            ' Example: parameters "G;A100" open the bill of materials for "A100"; with no ";"
            ' InStr gives 0 and Mid keeps the whole string.
            Case "MAGA08"
                ' "G;" & article: the bill of materials of that article.
                Dim F As New DistintaBaseWindow(Mid(Parameters, InStr(Parameters, ";") + 1), NewRecord)
                If F.ShowDialog = True Then Return "SAVED"

            Case Else
                ' StartForm has already run both premium checks with messages shown, so the
                ' fallback runs them again silently and restores the flag afterwards.
                Execute_AddInModule_MostraMessaggio = False
                Dim W_Command As New Global_AddInModule_Command
                W_Command.Command = FormName
                Execute_AddInModule_Command(W_Command)
                Execute_AddInModule_MostraMessaggio = True

        End Select

        ' Every path except a saved PROD01 or MAGA08 dialog returns an empty string.
        Return ""

    End Function

    ''' <summary>
    ''' No action is handled; every name returns an empty string.
    ''' </summary>
    Public Function DoSomething(ActionName As String, ActionObject As Object, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.DoSomething
        Return ""
    End Function

End Class
