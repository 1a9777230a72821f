' Registers the module's CRM windows as menu commands and opens them on request.
' Set_DRATAVIO_Command rebuilds the command array whenever GetMenu_Wpf or SetMenu is called.
' SetMenu routes menu clicks to Comando, which matches the clicked text against each Description
' and passes that entry to Execute_AddInModule_Command. StartForm handles codes sent by the host
' program, some of them with parameters, and hands any other code to Execute_AddInModule_Command.
' Both paths pass the premium version check and the add-in check before a window opens.
Imports ClsB_Base.Global
Imports ClsB_Base
Imports LormeTo
Imports System.Windows.Controls
Imports ClsB_BaseUC

Public Class JALNOREN
    Implements ClsB_Base.Global.iBF_AddInModule

    ''' <summary>
    ''' Comando scans from index 1, so element 0, created by the ReDim in Set_DRATAVIO_Command, is
    ''' never matched.
    ''' </summary>
    Private DRATAVIO_Command() As ClsB_Base.Global.Global_AddInModule_Command
    ''' <summary>
    ''' Passed to both version checks as their show-message argument. StartForm clears it around its
    ''' fallback call and then sets it back to True.
    ''' </summary>
    Private Execute_AddInModule_MostraMessaggio As Boolean = True

    Public Sub New()

    End Sub

    Private Sub Set_DRATAVIO_Command()
        Dim Espand As Boolean

        ' ReDim without Preserve discards the entries from any earlier call, so repeated calls
        ' rebuild the list instead of extending it.
        ReDim DRATAVIO_Command(0)

        ' Add_DRATAVIO_Command's fifth argument marks the entry NotAllowed (left out of the menu).
        Espand = False

        Add_DRATAVIO_Command(DRATAVIO_Command, "Scheda Cliente", "CRM00", GroupNum.G01, Espand)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Attrezzature e Pianificazione Controlli", "CRM34", GroupNum.G01, Espand)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Contatti", "CRM31", GroupNum.G01, Espand)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Ticket Chiamate e Servizio Assistenza", "CRM32", GroupNum.G01, Espand)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Ticket Riparazioni", "CRM33", GroupNum.G01, Espand)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Difetti di Produzione", "CRM41", GroupNum.G01, Espand)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Comunicazioni", "COMU11", GroupNum.G01, Espand)

        ' Veicoli is registered only when GetGBL_AUTOFFICINE returns True.
        ' Execute_AddInModule_Command still handles MAGA19 either way, and StartForm can open it
        ' directly.
        If GetGBL_AUTOFFICINE() = True Then
            Add_DRATAVIO_Command(DRATAVIO_Command, "Veicoli", "MAGA19", GroupNum.G01, Espand)
        End If

        ' Runs after every entry has been added, so it receives the complete list.
        VerPermit_DRATAVIO_Command(DRATAVIO_Command)
    End Sub

    ''' <summary>
    ''' Metodo Eseguito all'avvio in maniera transitoria per l'inserimento dei commandi WPF nel Menu
    ''' </summary>
    ''' <param name="Mashall"></param>
    ''' <remarks></remarks>
    Public Function GetMenu_Wpf(ByVal Mashall As ClsB_Base.Global.Global_AddInModule_Marshall) As ClsB_Base.Global.Global_AddInModule_Command() Implements ClsB_Base.Global.iBF_AddInModule.GetMenu_Wpf
        ' The array is rebuilt on each call, so the returned list reflects the current
        ' GetGBL_AUTOFFICINE result.
        Set_DRATAVIO_Command()
        Return DRATAVIO_Command
    End Function

    ''' <summary>
    ''' Metodo Eseguito all'avvio in maniera transitoria per l'inserimento dei commandi nel Menu
    ''' </summary>
    ''' <param name="Menu"></param>
    ''' <param name="Treeview1"></param>
    ''' <remarks></remarks>
    Public Sub SetMenu(ByVal Menu As System.Windows.Forms.MenuItem, ByVal Treeview1 As System.Windows.Forms.TreeView, ByVal Mashall As ClsB_Base.Global.Global_AddInModule_Marshall) Implements ClsB_Base.Global.iBF_AddInModule.SetMenu
        Set_DRATAVIO_Command()
        ' Comando is the click handler and matches on the item's text, so the shown text must
        ' equal a registered Description.
        SetBaseMenu_Menu(Menu, Treeview1, Me.ToString, DRATAVIO_Command, "&CRM", AddressOf Comando, False)
    End Sub

    ''' <summary>
    ''' Metodo eseguito quando si apre una ricerca per completare la Where in maniera condizionata
    ''' </summary>
    ''' <param name="FormName"></param>
    ''' <param name="ExternalWhere"></param>
    ''' <remarks></remarks>
    Public Function SetSearch(ByVal FormName As String, ByVal ExternalWhere As String, ByVal Mashall As ClsB_Base.Global.Global_AddInModule_Marshall) As String Implements ClsB_Base.Global.iBF_AddInModule.SetSearch
        ' No extra condition is added to any search.
        Return ""
    End Function

    ''' <summary>
    ''' Comando invocato dal Menu
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Comando(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer

        ' The index starts at 1, so slot 0 is skipped, and every later entry is compared. For
        ' example, clicking "Contatti" matches the CRM31 entry, which opens ContactsWindow.
        For i = 1 To UBound(DRATAVIO_Command)
            ' sender.text is resolved late-bound on Object. If two entries shared a Description,
            ' one click would run both.
            If sender.text = DRATAVIO_Command(i).Description Then
                Execute_AddInModule_Command(DRATAVIO_Command(i))
            End If
        Next
    End Sub

    Private Function Execute_AddInModule_Command(ByVal Command As ClsB_Base.Global.Global_AddInModule_Command) As Boolean
        ' Both checks must pass. Otherwise the function exits before any window is created.
        If IsPremiumVersion(False, Execute_AddInModule_MostraMessaggio, Command.Command) = False Then
            Exit Function
        End If

        If IsPremiumVersion_AddInEnabled(Execute_AddInModule_MostraMessaggio, Command.Command) = False Then
            Exit Function
        End If

        ' Each code here must match a code registered in Set_DRATAVIO_Command, otherwise the menu entry
        ' ends in the not-found message.
        Select Case Command.Command
            Case "CRM00"
                Dim CRM00_WPF As New CustomerCard
                ClsB_Base.GlobForm.LanciaWindow(CRM00_WPF, True, "")
            Case "CRM31"
                Dim CRM31_WPF As New ContactsWindow
                ClsB_Base.GlobForm.LanciaWindow(CRM31_WPF, True, "")
            Case "CRM32"
                Dim CRM32_WPF As New CrmTicketWindow
                ClsB_Base.GlobForm.LanciaWindow(CRM32_WPF, True, "")
            Case "CRM33"
                Dim CRM33_WPF As New CrmContactWindow
                ClsB_Base.GlobForm.LanciaWindow(CRM33_WPF, True, "")
            Case "CRM34"
                Dim CRM34_WPF As New EquipmentControlWindow
                ClsB_Base.GlobForm.LanciaWindow(CRM34_WPF, True, "")
            Case "CRM41"
                Dim CRM41_WPF As New ProductionDefectsWindow
                ClsB_Base.GlobForm.LanciaWindow(CRM41_WPF, True, "")
            Case "COMU11"
                Dim COMU11_WPF As New CommunicationsWindow
                ClsB_Base.GlobForm.LanciaWindow(COMU11_WPF, True, "")
            Case "MAGA19"
                Dim MAGA19_WPF As New VehicleListWindow
                ClsB_Base.GlobForm.LanciaWindow(MAGA19_WPF, True, "")
            ' Reached for a code with no Case here, including any unlisted code that StartForm
            ' passes on through its fallback.
            Case Else
                Messaggio(Traduci("Comando non trovato nella classe", CLng(98), True, True, False) & " : " & Me.GetType.Name, "", True, False, False)
        End Select
    End Function

    ''' <summary>
    ''' Metodo che viene invocato dal programma per inviare dei comandi
    ''' </summary>
    ''' <param name="FormName"></param>
    ''' <param name="Parameters"></param>
    ''' <remarks></remarks>
    Public Function StartForm(ByVal FormName As String, ByVal Parameters As String, ByVal Mashall As ClsB_Base.Global.Global_AddInModule_Marshall) As String Implements ClsB_Base.Global.iBF_AddInModule.StartForm

        ' StartForm always passes True as the message argument, unlike the menu path, which uses
        ' the field.
        If IsPremiumVersion(False, True, FormName) = False Then
            Return ""
        End If

        If IsPremiumVersion_AddInEnabled(True, FormName) = False Then
            Return ""
        End If

        Select Case FormName
            Case "MAGA09"
                Dim Codice As String
                Dim ShowCombo As Boolean

                ' An empty or missing parameter gives Codice = "", which sets ShowCombo to True.
                ' For example, Parameters "" opens VehicleForm("", True), while "A1" opens
                ' VehicleForm("A1", False).
                Codice = Conv(Parameters, VariantType.String, "")
                ShowCombo = False

                If Codice = "" Then
                    ShowCombo = True
                End If

                Dim Frm As New VehicleForm(Codice, ShowCombo)
                ' Opened modally, so StartForm does not return until the form closes.
                Frm.ShowDialog()

            Case "MAGA19"
                Dim MAGA19_WPF As New VehicleListWindow
                ClsB_Base.GlobForm.LanciaWindow(MAGA19_WPF, True, "")

            Case "COMU11EM"
                Dim IndirizziList As String
                ' The parameter text becomes the dialog's address list unchanged, with "" when
                ' none is given.
                IndirizziList = Conv(Parameters, VariantType.String, "")
                Dim Frm As New COMU11EM_WPF
                Frm.SuperTextListaIndirizzi.TextBase = IndirizziList
                Frm.ShowDialog()

            Case "CRM32"
                ' Given a customer code, the window is opened modally with Input_CodCli set.
                ' Without one, it opens through LanciaWindow, as it does from the menu.
                Dim Cod_Cliente As String = Conv(Parameters, VariantType.String, "")
                If Cod_Cliente = "" Then
                    Dim CRM32_WPF As New CrmTicketWindow
                    ClsB_Base.GlobForm.LanciaWindow(CRM32_WPF, True, "")
                Else
                    Dim CRM32_WPF As New CrmTicketWindow
                    CRM32_WPF.Input_CodCli = Cod_Cliente
                    CRM32_WPF.ShowDialog()
                End If

            Case Else
                ' Fallback for other codes. A command carrying only the code is built, so "CRM00"
                ' opens CustomerCard. Both version checks then run a second time, with False as
                ' their message argument.
                Execute_AddInModule_MostraMessaggio = False
                Dim Command As New ClsB_Base.Global.Global_AddInModule_Command

                Command.Command = FormName
                Execute_AddInModule_Command(Command)
                ' Restored so later menu clicks pass True to the checks again.
                Execute_AddInModule_MostraMessaggio = True
        End Select

        ' Every path returns an empty string, including those stopped by the version checks.
        Return ""
    End Function

    ''' <summary>
    ''' Metodo invocato dal Programma con Azioni Specifiche : IE Apri_Articolo , IE DesktopVisibile
    ''' </summary>
    ''' <param name="ActionName"></param>
    ''' <param name="ActionObject"></param>
    ''' <remarks></remarks>
    Public Function DoSomething(ByVal ActionName As String, ByVal ActionObject As Object, ByVal Mashall As ClsB_Base.Global.Global_AddInModule_Marshall) As String Implements ClsB_Base.Global.iBF_AddInModule.DoSomething
        ' Returns an empty string for every action name and ignores ActionObject.
        Return ""
    End Function
End Class

''' <summary>Menu levels of the module's commands (Level of Add_DRATAVIO_Command).</summary>
Public Enum GroupNum
    ''' <summary>
    ''' The only level defined, and every command in Set_DRATAVIO_Command uses it.
    ''' </summary>
    G01 = 1
End Enum
