Imports ClsB_Base.Global
Imports ClsB_Base.GlobForm
Imports LormeTo
Imports LormeTo.GeaPRM
''' <summary>
''' Add-in class of the accounting module: BaseMenuWpf (CaricaAddInModule) and StartFormFromAssembly
''' load SelnoMex.DLL and create SelnoMex.SelnoMex.
''' </summary>
Public Class SelnoMex : Implements iBF_AddInModule

    ''' <summary>
    ''' Rebuilt on every menu request; Comando matches entries from index 1 upward, so the slot
    ''' created by the ReDim below is never matched.
    ''' </summary>
    Dim DRATAVIO_Command() As Global_AddInModule_Command 'Comandi del Add-In Module
    ''' <summary>
    ''' Passed to IsPremiumVersion_AddInEnabled; StartForm sets it back to True before each run.
    ''' </summary>
    Private Execute_AddInModule_MostraMessaggio As Boolean = True
    Private Sub Set_DRATAVIO_Command()
        ' Clearing the array first lets GetMenu_Wpf and SetMenu both call this without repeating
        ' entries. The last argument is 1 for top entries and for the MENU headings, and 2 for the
        ' entries listed after a heading.
        ReDim DRATAVIO_Command(0)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Incassi e Pagamenti", "SCAD12", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Ritenute Professionisti", "SCAD15", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Stampe Contabili", "MENU", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Stampa Schede Contabili", "CONT13", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Stampa Partitario", "CONT13P", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Bilancio di Verifica", "CONT14", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Stampa Libro Giornale / Brogliaccio Prima Nota", "CONT31", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Vidimazione Libri Sociali", "CONT37", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Totali Movimenti Prima Nota per DALRIVIK", "CONT12DALRIVIK", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Stampa Prima Nota per DALRIVIK", "CONT13DALRIVIK", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "IVA", "MENU", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Stampa Registri IVA", "CONT32", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Stampa Riepilogo Liquidazioni IVA", "CONT32R", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Gestione Liquidazione", "TABE02LIQ", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Comunicazioni all'AE", "CONT38", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Elenco e Registrazione Corrispettivi", "FATT22", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Chiusure e Ratei", "MENU", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Chiusure Contabili", "CONT51", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Ratei e Risconti", "CONT42", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Gestione Cespiti", "CESP31", 1)
        ' Runs only after the whole list is built, so it sees every entry added above.
        VerPermit_DRATAVIO_Command(DRATAVIO_Command)
    End Sub
    Public Function GetMenu_Wpf(ByVal Mashall As Global_AddInModule_Marshall) As Global_AddInModule_Command() Implements iBF_AddInModule.GetMenu_Wpf
        ' The array is rebuilt on each call and returned as is, so the caller gets the same field
        ' the click handler later reads.
        Call Set_DRATAVIO_Command()
        Return (DRATAVIO_Command)
    End Function
    Public Sub SetMenu(ByVal Menu As System.Windows.Forms.MenuItem, ByVal Treeview1 As System.Windows.Forms.TreeView, ByVal Mashall As Global_AddInModule_Marshall) Implements iBF_AddInModule.SetMenu
        Call Set_DRATAVIO_Command()
        ' Comando becomes the click handler, so a menu item is later tied to its command only by
        ' its text.
        Call ClsB_Base.Form.SetBaseMenu_Menu(Menu, Treeview1, Me.ToString, DRATAVIO_Command, "&Contabilità", AddressOf Comando, False)
    End Sub
    Public Function SetSearch(ByVal FormName As String, ByVal ExternalWhere As String, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.SetSearch
        ' No search is offered; every form name gets an empty string.
        Return ("")
    End Function
    Private Sub Comando(ByVal sender As Object, ByVal e As EventArgs)
        ' Each entry whose Description equals the clicked text runs, so two entries sharing a
        ' description would both run. A MENU heading reaches the Case Else message.
        For Ind As Integer = 1 To UBound(DRATAVIO_Command)
            If sender.text = DRATAVIO_Command(Ind).Description Then Call Execute_AddInModule_Command(DRATAVIO_Command(Ind))
        Next Ind
    End Sub
    Private Function Execute_AddInModule_Command(ByVal Command As Global_AddInModule_Command, Optional ByVal Parameters As String = "") As Boolean
        ' Stays False unless a dialog opened below returns True; windows opened through
        ' LanciaWindow leave it False.
        Execute_AddInModule_Command = False 'True only when a management window saved
        ' Both checks come before any window is created, so a refused command opens nothing.
        If IsPremiumVersion(False, True, Command.Command) = False Then Exit Function
        If IsPremiumVersion_AddInEnabled(Execute_AddInModule_MostraMessaggio, Command.Command) = False Then Exit Function
        ' "*NEW*" marks a new record and is then cleared, so the window gets an empty key together
        ' with New_ = True.
        Dim New_ As Boolean = (Parameters = "*NEW*")
        If New_ Then Parameters = ""

        Select Case Command.Command
            Case "SCAD12"
                Call LanciaWindow(New PaymentDeadlinesWindow, True, "")
            Case "SCAD12_DAFATTURE"
                ' CliFor, ATTIVE/PASSIVE and invoice number, each 10 characters wide (ALRINO.FormGestionePagamentiDaFatture)
                Dim A As New PaymentDeadlinesWindow
                ' Fixed-width fields: characters 1-10, 11-20 and 21-30. For example, "C001" and
                ' "PASSIVE" each padded to 10, then "123", give CliFor C001, type PASSIVE and
                ' invoice 123.
                A.Par_Clifor = Trim(Mid(Parameters, 1, 10))
                A.Par_Tipo = Trim(Mid(Parameters, 11, 10))
                A.Par_RifFatt = Conv(Trim(Mid(Parameters, 21, 10)), VariantType.Long, "")
                A.Par_AutoStart = True
                Call LanciaWindow(A, True, "")
            Case "SCAD12GS"
                ' Tipo;CliFor;DataScad;TipoDoc;NumDoc;DataDoc; (ALRINO.FormGestioneScadenza)
                Dim PK As Scadenzario_Chiave
                ' Only row 1 of Parameters is read, split on ";", with columns 1 to 6 in the order
                ' of the comment above. Tipo and NumDoc go through Conv to Integer and Long, and
                ' the two dates go through Conv to Date.
                PK.Tipo = Conv(CampoMemoRigaColonna(Parameters, 1, 1, ";"), VariantType.Integer, "")
                PK.CliFor = CampoMemoRigaColonna(Parameters, 1, 2, ";")
                PK.DataScad = Conv(CampoMemoRigaColonna(Parameters, 1, 3, ";"), VariantType.Date, "")
                PK.TipoDoc = CampoMemoRigaColonna(Parameters, 1, 4, ";")
                PK.NumDoc = Conv(CampoMemoRigaColonna(Parameters, 1, 5, ";"), VariantType.Long, "")
                PK.DataDoc = Conv(CampoMemoRigaColonna(Parameters, 1, 6, ";"), VariantType.Date, "")
                Dim A As New ScadenzaWindow(PK, New_)
                ' ShowDialog gives a nullable Boolean; only True counts as saved, while False or
                ' no result returns False.
                Return A.ShowDialog() = True
            Case "SCAD15"
                Call LanciaWindow(New WithholdingTaxWindow, True, "")
            Case "CONT13"
                Call LanciaWindow(New SchedeStampaWindow, True, "")
            Case "CONT13P"
                Call LanciaWindow(New PartitarioPrintWindow, True, "")
            Case "CONT14"
                Call LanciaWindow(New TrialBalanceWindow, True, "")
            Case "CONT31"
                Call LanciaWindow(New GeneralJournalWindow, True, "")
            Case "CONT37"
                Call LanciaWindow(New PageStampWindow, True, "")
            Case "CONT12DALRIVIK"
                Call LanciaWindow(New TotalsByDalrivikWindow, True, "")
            Case "CONT13DALRIVIK"
                Call LanciaWindow(New PrintByDalrivikWindow, True, "")
            Case "CONT32"
                Call LanciaWindow(New VatRegistersWindow, True, "")
            Case "CONT32R"
                Call LanciaWindow(New VatSummaryWindow, True, "")
            Case "CONT38"
                Call LanciaWindow(New SpesometroWindow, True, "")
            Case "FATT22"
                Call LanciaWindow(New CorrispettiviWindow, True, "")
            Case "CONT51"
                Call LanciaWindow(New ClosingWindow, True, "")
            Case "CONT42"
                Call LanciaWindow(New AccrualsDeferralsWindow, True, "")
            Case "CONT41"
                ' Parameters is passed through as the entry key. With "*NEW*" it arrives empty and
                ' New_ is True.
                Dim A As New RateiRiscontiWindow(Parameters, New_)
                Return A.ShowDialog() = True
            Case "CESP31"
                Call LanciaWindow(New FixedAssetWindow, True, "")
            Case "CESP01"
                Dim A As New CespiteWindow(Parameters, New_)
                Return A.ShowDialog() = True
            Case "TABE08LIQ_WPF"
                ' Opened by the management window name set in Liquidazione, with Parameters as the
                ' settlement key.
                Dim A As New VatSettlementWindow(Parameters, New_)
                Return A.ShowDialog() = True
            Case "TABE02LIQ"
                ' No settlement date given (ALRINO.FormGestioneLiquidazioni): a new settlement
                Dim A As New VatSettlementWindow("", True)
                Return A.ShowDialog() = True
            Case Else
                ' Unknown commands, MENU headings included, only show a message and return False.
                Messaggio(Traduci("Comando non trovato nella classe", GlobalLanguage.Generale, True, True, False) & " : " & Me.GetType.Name, "", True, False, False)
        End Select
    End Function
    Public Function StartForm(ByVal FormName As String, ByVal Parameters As String, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.StartForm
        StartForm = ""
        Execute_AddInModule_MostraMessaggio = True
        Dim Comm As New Global_AddInModule_Command
        ' FormName is used directly as the command code, so any Case above can be reached without
        ' a menu entry.
        Comm.Command = FormName
        ' "SAVED" is returned only when the command reported True; otherwise the result stays
        ' empty.
        If Execute_AddInModule_Command(Comm, Conv(Parameters, VariantType.String, "")) Then StartForm = "SAVED"
    End Function
    Public Function DoSomething(ByVal ActionName As String, ByVal ActionObject As Object, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.DoSomething
        ' Every action is left unhandled and gets an empty string.
        DoSomething = "" 'nn ho trattato il comando
    End Function
End Class
