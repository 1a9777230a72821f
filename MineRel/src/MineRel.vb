' Builds the list of commands for an add-in module, attaches it to the host's menu, and opens the
' matching window when a command is chosen or a form is requested by name. Set_DRATAVIO_Command
' rebuilds the shared DRATAVIO_Command array on every GetMenu_Wpf or SetMenu call. When a menu
' item is clicked, Comando matches the item's text against the command descriptions and passes the
' match to Execute_AddInModule_Command. That method runs two IsPremiumVersion checks and then
' picks a window by command code. StartForm handles two delivery-note codes itself and sends every
' other name through the same dispatcher, with its message flag switched off for that call.
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_Base.Global
Imports LormeTo.Gea
Imports LormeTo.GeaPRM
Imports ClsB_BaseUC_Gruppi
Imports ClsB_Base.BASE_PRM
Public Class MineRel : Implements iBF_AddInModule

    ''' <summary>
    ''' Shared by every method of the class; Comando scans it from index 1, so slot 0 left by the
    ''' ReDim is never matched.
    ''' </summary>
    Dim DRATAVIO_Command() As Global_AddInModule_Command 'Comandi del Add-In Module
    Private Sub Set_DRATAVIO_Command()
        ' Resetting to a single slot discards the previous contents, so repeated menu builds do
        ' not pile up duplicate entries.
        ReDim DRATAVIO_Command(0)
        'AGG_VB_ELENCO_COMANDI_01

        Add_DRATAVIO_Command(DRATAVIO_Command, "Budget e Progetti", "BUDG11", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Redditività Progetti", "BUDG14", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Flusso Documenti", "BUDG12", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Stampa Registro Vendite/Acquisti", "MAGA68", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Flusso di Cassa", "SCAD14", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Riconciliazione Bancaria", "FINA14", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Trasporto Merce", "DDT18", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Gest.Elettr.Documentale (GED)", "GED31", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Automezzi", "MAGA19", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Provvigioni", "MENU", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Provvigioni Agenti a Scaglioni", "FATT15", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Calcolo Provvigioni Agente", "FATT12", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Storico Provvigioni Agente", "FATT13", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Statistiche", "MENU", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Statistiche Fatturato", "FATT31", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Statistiche Ordini", "ORDI41", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Statistiche Acquistato", "FORN31", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Statistiche Controllo Qualità", "MENU", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "CQ Acquisti", "FORN41", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "CQ Produzione", "PROD41", 2)
        'AGG_VB_ELENCO_COMANDI_01()

        VerPermit_DRATAVIO_Command(DRATAVIO_Command)
    End Sub
    Public Function GetMenu_Wpf(ByVal Mashall As Global_AddInModule_Marshall) As Global_AddInModule_Command() Implements iBF_AddInModule.GetMenu_Wpf
        Call Set_DRATAVIO_Command()
        Return (DRATAVIO_Command)
    End Function
    Public Sub SetMenu(ByVal Menu As System.Windows.Forms.MenuItem, ByVal Treeview1 As System.Windows.Forms.TreeView, ByVal Mashall As Global_AddInModule_Marshall) Implements iBF_AddInModule.SetMenu
        Call Set_DRATAVIO_Command()
        ' Comando becomes the click handler for the built items, and Me.ToString passes the
        ' class's full name.
        Call SetBaseMenu_Menu(Menu, Treeview1, Me.ToString, DRATAVIO_Command, "&Controllo Gestione (CPM)", AddressOf Comando, False)
    End Sub
    ''' <summary>
    ''' Returns an empty string for any form and filter.
    ''' </summary>
    Public Function SetSearch(ByVal FormName As String, ByVal ExternalWhere As String, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.SetSearch
        'Non permetto alcuna modifica ai dati
        Return ("")
    End Function
    ''' <summary>
    ''' Matching uses the visible description rather than the code, and the loop does not stop at a
    ''' match, so entries sharing a description would all run.
    ''' </summary>
    Private Sub Comando(ByVal sender As Object, ByVal e As EventArgs)
        Dim Ind As Integer
        For Ind = 1 To UBound(DRATAVIO_Command)
            If sender.text = DRATAVIO_Command(Ind).Description Then Call Execute_AddInModule_Command(DRATAVIO_Command(Ind))
        Next Ind

    End Sub
    ''' <summary>
    ''' Defaults to True; StartForm sets it to False around its own dispatch so that the add-in
    ''' check receives False there.
    ''' </summary>
    Private Execute_AddInModule_MostraMessaggio As Boolean = True
    Private Function Execute_AddInModule_Command(ByVal Command As Global_AddInModule_Command) As Boolean
        Execute_AddInModule_Command = False
        ' Both checks must pass in this order; if either fails, the method returns before any
        ' window is created.
        If IsPremiumVersion(False, True, Command.Command) = False Then Exit Function
        If IsPremiumVersion_AddInEnabled(Execute_AddInModule_MostraMessaggio, Command.Command) = False Then Exit Function

        ' Each case creates a new window and hands it to LanciaWindow. "BUDG13" has a case here
        ' but no menu entry above, so only StartForm can reach it.
        Select Case Command.Command
            'AGG_VB_ELENCO_COMANDI_02

            Case "BUDG11"
                Dim A As New BudgetProjectsWindow
                Call LanciaWindow(A, True, "")
            Case "MAGA68"
                Dim A As New RegistriWindow
                Call LanciaWindow(A, True, "")
            Case "BUDG12"
                Dim A As New DocumentFlowWindow
                Call LanciaWindow(A, True, "")
            Case "BUDG14"
                Dim A As New ProjectProfitabilityWindow
                Call LanciaWindow(A, True, "")
            Case "FINA14"
                Dim A As New BankMovementsWindow
                Call LanciaWindow(A, True, "")
            Case "SCAD14"
                Dim A As New CashFlowWindow
                Call LanciaWindow(A, True, "")
            Case "GED31"
                Dim A As New DocumentManagerWindow
                Call LanciaWindow(A, True, "")
            Case "FATT12"
                Dim A As New AgentCommissionWindow
                Call LanciaWindow(A, True, "")
            Case "FATT13"
                Dim A As New StoricoProvvigioniWindow
                Call LanciaWindow(A, True, "")
            Case "FATT15"
                Dim A As New AgentCommissionWindow3
                Call LanciaWindow(A, True, "")
            Case "BUDG13"
                Dim A As New AgentEarningsWindow
                Call LanciaWindow(A, True, "")
            Case "FATT31"
                Dim A As New SalesStatisticsWindow
                Call LanciaWindow(A, True, "")
            Case "ORDI41"
                Dim A As New OrderStatisticsWindow
                Call LanciaWindow(A, True, "")
            Case "FORN31"
                Dim A As New PurchaseStatisticsWindow
                Call LanciaWindow(A, True, "")
            Case "FORN41"
                Dim A As New PurchaseQualityStatsWindow
                Call LanciaWindow(A, True, "")
            Case "PROD41"
                ' These two codes call form helpers instead of creating a window here.
                Call FormStatisticheCQProduzione()

            Case "MAGA19"
                Call FormElencoAutomezzi()
            Case "DDT18"
                Dim A As New ShipmentReceiptsWindow
                Call LanciaWindow(A, True, "")

                'AGG_VB_ELENCO_COMANDI_02()

            Case Else
                ' The message names the class via GetType.Name, e.g. "MineRel".
                Messaggio(Traduci("Comando non trovato nella classe", GlobalLanguage.Generale, True, True, False) & " : " & Me.GetType.Name, "", True, False, False)
        End Select
    End Function
    Public Function StartForm(ByVal FormName As String, ByVal Parameters As String, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.StartForm
        StartForm = "" 'nn ho trattato il comando
        ' Unlike the menu path, this passes True directly instead of the shared flag.
        If IsPremiumVersion(False, True, FormName) = False Then Exit Function '20141127
        If IsPremiumVersion_AddInEnabled(True, FormName) = False Then Exit Function


        Select Case FormName
            Case "DDT08V", "DDT08A"
                ' An empty or missing parameter gives CodDoc "", which sets ChiediLis to True.
                Dim CodDoc As String = Conv(Parameters, VariantType.String, "")
                Dim ChiediLis As Boolean = False
                If CodDoc = "" Then ChiediLis = True
                Dim TipoListino As GEA_TipoListino = GEA_TipoListino.Vendite
                ' "DDT08A" switches to the purchase list; "DDT08V" keeps the sales default.
                If FormName = "DDT08A" Then TipoListino = GEA_TipoListino.Acquisti
                Dim A As New DeliveryNoteWindow(CodDoc, ChiediLis, TipoListino)
                ' ShowDialog blocks, so StartForm returns only after the window closes.
                A.ShowDialog()

            Case Else
                ' The flag goes back to True after the call, so the menu path keeps receiving True
                ' afterwards.
                Execute_AddInModule_MostraMessaggio = False
                Dim Comm As New Global_AddInModule_Command
                Comm.Command = FormName
                Call Execute_AddInModule_Command(Comm)
                Execute_AddInModule_MostraMessaggio = True
        End Select
        ' Both branches end with the same empty string, so the return value is identical whichever
        ' path ran.
        StartForm = "" 'Ho trattato il comando

    End Function
    ''' <summary>
    ''' Ignores its arguments and always returns an empty string.
    ''' </summary>
    Public Function DoSomething(ByVal ActionName As String, ByVal ActionObject As Object, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.DoSomething
        DoSomething = "" 'nn ho trattato il comando
    End Function
End Class
