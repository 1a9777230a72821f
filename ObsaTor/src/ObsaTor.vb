' Adds the human-resources commands to the host application as an add-in. It builds a table that
' pairs each menu caption with a command code. The table goes to the host as a WPF menu or as a
' WinForms menu and tree, and a click or a StartForm request is routed to the window for that
' code. Every launch first passes two premium-version checks. The command array is rebuilt on each
' menu request and is read by Comando on click, while the message flag is shared between StartForm
' and the command runner.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Forms
Imports ClsB_Base.Global
Imports ClsB_Base.Form

Imports LormeTo
Imports LormeTo.GeaPRM
Imports LormeTo.ClsWrapper
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports GarroNor

''' <summary>
''' Each interface member receives a Global_AddInModule_Marshall argument that none of them reads.
''' </summary>
Public Class ObsaTor
    Implements ClsB_Base.Global.iBF_AddInModule

    ''' <summary>
    ''' Command table filled by Set_DRATAVIO_Command; the element created by ReDim at index 0 is
    ''' never matched, because Comando scans from index 1.
    ''' </summary>
    Dim DRATAVIO_Command() As Global_AddInModule_Command

    ''' <summary>
    ''' When False, the premium checks in Execute_AddInModule_Command run without showing their
    ''' message; StartForm clears it only around its fallback call and then sets it back to True.
    ''' </summary>
    Dim Execute_AddInModule_MostraMessaggio As Boolean = True

    Private Sub Set_DRATAVIO_Command()
        ' ReDim without Preserve discards the commands from any previous call, so each build
        ' starts from the same one-slot table.
        ReDim DRATAVIO_Command(0)
        '
        Add_DRATAVIO_Command(DRATAVIO_Command, "Collaboratori", "PRES11", 1, False)

        Add_DRATAVIO_Command(DRATAVIO_Command, "Tabelle Risorse Umane", "PRES99", 1, False)

        Add_DRATAVIO_Command(DRATAVIO_Command, "Gestione Presenze e Tempi Lavoro", "PRES02", 1, False)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Pianificazione Turni", "PRES04", 1, False)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Acquisizione Timbrature", "PRES09", 1, False)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Gestione Errori Cartellini", "PRES03", 1, False)

        Add_DRATAVIO_Command(DRATAVIO_Command, "Curricula", "CURR11", 1, False)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Esportazione Software Paghe", "PRES19", 1, False)

        '
        VerPermit_DRATAVIO_Command(DRATAVIO_Command)
    End Sub

    Public Function GetMenu_Wpf(Mashall As Global_AddInModule_Marshall) As Global_AddInModule_Command() Implements iBF_AddInModule.GetMenu_Wpf
        Set_DRATAVIO_Command()
        GetMenu_Wpf = DRATAVIO_Command
    End Function

    Public Sub SetMenu(Menu As System.Windows.Forms.MenuItem, Treeview1 As System.Windows.Forms.TreeView, Mashall As Global_AddInModule_Marshall) Implements iBF_AddInModule.SetMenu
        Set_DRATAVIO_Command()
        ' Comando handles clicks on every item built here, and it compares item captions verbatim
        ' against the table.
        SetBaseMenu_Menu(Menu, Treeview1, Me.ToString, DRATAVIO_Command, "Risorse &Umane (HRM)", AddressOf Comando, False)
    End Sub

    ''' <summary>
    ''' No search filter is provided; the host always gets an empty string.
    ''' </summary>
    Public Function SetSearch(FormName As String, ExternalWhere As String, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.SetSearch
        Return ""
    End Function
    Private Sub Comando(sender As Object, e As EventArgs)
        Dim I As Integer

        ' Matching is by visible text, late-bound through sender.text; two entries with the same
        ' caption would both run.
        For I = 1 To UBound(DRATAVIO_Command)
            If sender.text = DRATAVIO_Command(I).Description Then
                Execute_AddInModule_Command(DRATAVIO_Command(I))
            End If
        Next
    End Sub

    Private Function Execute_AddInModule_Command(Command As Global_AddInModule_Command) As Boolean

        ' Both checks receive the command code; if either fails, the function exits without
        ' opening anything.
        If Not IsPremiumVersion(False, Execute_AddInModule_MostraMessaggio, Command.Command) Then
            Exit Function
        End If

        If Not IsPremiumVersion_AddInEnabled(Execute_AddInModule_MostraMessaggio, Command.Command) Then
            Exit Function
        End If

        ' Most codes open a window through LanciaWindow; PRES99 instead builds the tables editor
        ' and shows it modally.
        Select Case Command.Command
            Case "PRES02"
                Dim F As New AttendanceWindow
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")

            Case "PRES03"
                Dim F As New TimeCardErrorsWindow
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")

            Case "PRES04"
                Dim F As New ShiftPlanningWindow
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")

            Case "PRES09"
                Dim F As New AttendanceImportWindow
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")

            Case "PRES11"
                Dim F As New CollaboratorListWindow
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")

            Case "PRES19"
                Dim F As New PayrollExportWindow
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")

            Case "PRES99"
                Dim F As New TABE00_WPF

                ' The editor needs its tables registered before it is shown.
                FormGestioneTabellePresenze_Wpf(F)

                F.ShowDialog()

            Case "CURR11"
                Dim TmpCURR11 As New CurriculaListWindow
                ClsB_Base.GlobForm.LanciaWindow(TmpCURR11, True, "")


            Case Else
                ' This message is shown whatever the value of Execute_AddInModule_MostraMessaggio,
                ' so an unknown name reaching StartForm's fallback is still reported.
                Messaggio(Traduci("Comando non trovato nella classe") & " : " & Me.GetType.Name, "", True, False, False)

        End Select

    End Function


    ''' <summary>
    ''' Configures the generic table editor passed as a late-bound object. It registers five tables,
    ''' each with a title, a database table, a display column and the object that handles its rows,
    ''' then sets the help page to PRES00.
    ''' </summary>
    Function FormGestioneTabellePresenze_Wpf(F As Object) As Boolean

        Dim Totem As New TabellaCD("TA_ASSENZE", "")
        F.CreateTable("Assenze", "TA_ASSENZE", , "TA_DESCRI", , Totem)

        Dim TotemOrologio As New Orologi("")
        F.CreateTable("Orologi", "TA_OROLOGIO", , "TA_DESCRI", , TotemOrologio)

        Dim TotemQualifiche As New TabellaCD("TA_QUAL", "")
        F.CreateTable("Qualifiche", "TA_QUAL", , "TA_DESCRI", , TotemQualifiche)

        Dim TotemSequenzaTurni As New TurniSequenza("", 0)
        F.CreateTable("Sequenze Turni", "TU_PROGRTURNI", , "TU_COD", , TotemSequenzaTurni)


        Dim TotemTurni As New Turni("")
        F.CreateTable("Turni", "TU_TURNI", , "TU_DESCRI", , TotemTurni)

        VENDOR_SITE_HELP_PAGETOVIEW = "PRES00"

    End Function

    ''' <summary>
    ''' Opens a form by name. Parameters carries the record key, and the literal *NEW* becomes an
    ''' empty key with NewRecord True, e.g. StartForm("TABE08OROL_WPF", "*NEW*", m) opens
    ''' ClockEditWindow("", True). The result is "SAVED" only when an editing dialog closes with
    ''' True; every other path returns an empty string.
    ''' </summary>
    Public Function StartForm(FormName As String, Parameters As String, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.StartForm
        Dim ReturnForm As String
        Dim NewRecord As Boolean

        ' Unlike the menu path, these checks always show their message.
        If Not IsPremiumVersion(False, True, FormName) Then
            Return ""
        End If

        If Not IsPremiumVersion_AddInEnabled(True, FormName) Then
            Return ""
        End If

        ReturnForm = "SAVED"
        ' Cleared before any window opens.
        GBL_W_CODICE_MODIFICATO = ""

        NewRecord = False
        If Parameters = "*NEW*" Then
            Parameters = ""
            NewRecord = True
        End If

        Select Case FormName

            Case "PRES01_WPF"
                Dim F As New EmployeeWindow(Parameters, NewRecord)
                If F.ShowDialog = True Then
                    Return ReturnForm
                End If

            Case "PRES11"
                Dim F As New CollaboratorListWindow
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")

            Case "PRES99"
                Dim F As New TABE00_WPF
                FormGestioneTabellePresenze_Wpf(F)
                ' Parameters is passed on as TableName_Redirect after the tables are registered.
                F.TableName_Redirect = Parameters
                F.ShowDialog()

            Case "TABE08OROL_WPF"
                Dim F As New ClockEditWindow(Parameters, NewRecord)
                If F.ShowDialog = True Then
                    Return ReturnForm
                End If

            Case "TABE08SEQ_WPF"
                Dim F As New ShiftSequenceWindow(Parameters, NewRecord)
                If F.ShowDialog = True Then
                    Return ReturnForm
                End If

            Case Else
                ' Other names are treated as menu command codes; messages are muted for this call
                ' only and restored afterwards.
                Execute_AddInModule_MostraMessaggio = False
                Dim W_Command As New Global_AddInModule_Command
                W_Command.Command = FormName
                Execute_AddInModule_Command(W_Command)
                Execute_AddInModule_MostraMessaggio = True

        End Select

        Return ""

    End Function
    ''' <summary>
    ''' No action is implemented; the host always gets an empty string.
    ''' </summary>
    Public Function DoSomething(ActionName As String, ActionObject As Object, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.DoSomething
        Return ""
    End Function

End Class
