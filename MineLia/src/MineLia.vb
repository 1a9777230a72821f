' Publishes a warehouse menu of commands to a host application and opens the matching window when
' one is chosen. Set_DRATAVIO_Command rebuilds the command array whenever GetMenu_Wpf or SetMenu
' runs. SetMenu wires menu clicks to Comando, which matches the clicked text against command
' descriptions. StartForm lets the host open a form by its code instead. Both paths end in
' Execute_AddInModule_Command, which runs two premium checks before choosing a window by code.
Imports System.Windows.Forms
Imports ClsB_Base.Global
Imports ClsB_Base.FuncString
Imports ClsB_Base.Form
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ClsB_BaseUC.UCListMnu
Imports LormeTo.GeaPRM

Public Class MineLia
    Implements iBF_AddInModule

    ''' <summary>
    ''' Filled by Set_DRATAVIO_Command and scanned by Comando from index 1, so whatever sits at
    ''' index 0 is never matched on a click.
    ''' </summary>
    Private DRATAVIO_Command() As Global_AddInModule_Command
    ''' <summary>
    ''' Set to True in the constructor and passed as the message flag to the add-in enablement check
    ''' in Execute_AddInModule_Command.
    ''' </summary>
    Private Execute_AddInModule_MostraMessaggio As Boolean

    Public Sub New()
        Execute_AddInModule_MostraMessaggio = True
    End Sub

    Private Sub Set_DRATAVIO_Command()

        ' ReDim without Preserve drops the previous contents, so repeated menu requests do not
        ' pile up duplicate commands.
        ReDim DRATAVIO_Command(0)

        '0_ Scheda Articoli
        Add_DRATAVIO_Command(DRATAVIO_Command, "Articoli", "MAGA11", 1)
        '1_ Scheda movimenti
        Add_DRATAVIO_Command(DRATAVIO_Command, "Movimenti di Magazzino", "MAGA12", 1)
        '2_ Scheda giacenze
        Add_DRATAVIO_Command(DRATAVIO_Command, "Giacenze e Valorizzazione", "MAGA13", 1)
        '3_ Stampa schede
        Add_DRATAVIO_Command(DRATAVIO_Command, "Stampa Schede", "MAGA21", 1)

        'Riordino
        Add_DRATAVIO_Command(DRATAVIO_Command, "Riordino Prodotti", "MAGA11RI", 0)

        'Gestione Inventario
        Add_DRATAVIO_Command(DRATAVIO_Command, "Inventario", "MAGA49", 0)

        Add_DRATAVIO_Command(DRATAVIO_Command, "Rimozione Movimenti Magazzino", "MAGA51", 0)

        VerPermit_DRATAVIO_Command(DRATAVIO_Command)

        Try
        Catch ex As Exception

        End Try


    End Sub

    Public Function GetMenu_Wpf(ByVal Mashall As Global_AddInModule_Marshall) As Global_AddInModule_Command() Implements ClsB_Base.Global.iBF_AddInModule.GetMenu_Wpf
        Set_DRATAVIO_Command()

        Return DRATAVIO_Command

    End Function
    Public Sub SetMenu(ByVal Menu As System.Windows.Forms.MenuItem, ByVal Treeview1 As System.Windows.Forms.TreeView, ByVal Mashall As Global_AddInModule_Marshall) Implements iBF_AddInModule.SetMenu
        'Inizializzo i comandi
        Set_DRATAVIO_Command()
        'e aggiungo il menu principale con i comandi al menu del padre
        SetBaseMenu_Menu(Menu, Treeview1, Me.ToString, DRATAVIO_Command, "&Magazzino", AddressOf Comando)

    End Sub


    Public Function SetSearch(ByVal FormName As String, ByVal ExternalWhere As String, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.SetSearch
        Return ""
    End Function
    Private Sub Comando(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer

        For i = 1 To UBound(DRATAVIO_Command)
            ' Matching is by displayed description, not code, so two commands sharing a
            ' description would both execute.
            If sender.text = DRATAVIO_Command(i).Description Then
                Execute_AddInModule_Command(DRATAVIO_Command(i))
            End If
        Next

    End Sub

    Private Function Execute_AddInModule_Command(ByVal Command As ClsB_Base.Global.Global_AddInModule_Command) As Boolean
        ' If either check returns False, the function exits before any window is opened.
        If IsPremiumVersion(False, True, Command.Command) = False Then Exit Function
        If IsPremiumVersion_AddInEnabled(Execute_AddInModule_MostraMessaggio, Command.Command) = False Then Exit Function

        Select Case Command.Command
            Case "MAGA11"
                GarroNor.ALRINO.FormElencoArticoli()

            Case "MAGA12"
                GarroNor.ALRINO.FormElencoMovMag()
            Case "MAGA21"
                Dim FrmSchedaArticoliStampa As PrintCardsWindow = New PrintCardsWindow()
                ClsB_Base.GlobForm.LanciaWindow(FrmSchedaArticoliStampa, True)

            Case "MAGA11RI" 'Riordino prodotti
                Dim Frm As ProductReorderWindow = New ProductReorderWindow()
                ClsB_Base.GlobForm.LanciaWindow(Frm, True)
            Case "MAGA13"
                Dim Frm As StockValuationWindow = New StockValuationWindow()
                ClsB_Base.GlobForm.LanciaWindow(Frm, True)
            Case "MAGA49"
                Dim Frm As InventoryListWindow = New InventoryListWindow()
                ClsB_Base.GlobForm.LanciaWindow(Frm, True)
            Case "MAGA51"
                Dim Frm As StockClosureWindow = New StockClosureWindow()
                ClsB_Base.GlobForm.LanciaWindow(Frm, True)
            ' MENU is accepted silently, while any unknown code reaches Case Else and shows a
            ' translated error naming this class.
            Case "MENU"

            Case Else
                Messaggio(Traduci("Comando non trovato nella classe", GlobalLanguage.Current) & " : " & Me.GetType.Name)

        End Select

    End Function

    Public Function StartForm(ByVal FormName As String, ByVal Parameters As String, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.StartForm
        Dim Dim_DRATAVIO_Command As ClsB_Base.Global.Global_AddInModule_Command
        If IsPremiumVersion(False, True, FormName) = False Then Return ""

        ' At this stage MAGA02 and MAGA12 skip the enablement check that other codes must pass.
        If FormName = "MAGA02" Or FormName = "MAGA12" Then

        Else
            If IsPremiumVersion_AddInEnabled(True, FormName) = False Then Return ""
        End If

        ' MAGA02 with parameters does nothing and returns an empty string. Without parameters it
        ' is executed and, having no Case, ends in the not-found message.
        If FormName = "MAGA02" And Parameters <> "" Then

        Else
            ' Only the Command field is set, because that field is the only one
            ' Execute_AddInModule_Command reads.
            Dim_DRATAVIO_Command = Nothing
            Dim_DRATAVIO_Command.Command = FormName
            Execute_AddInModule_Command(Dim_DRATAVIO_Command)

        End If

        Return ""
    End Function

    ''' <summary>
    ''' Every action name gives an empty string; no action is handled here.
    ''' </summary>
    Public Function DoSomething(ByVal ActionName As String, ByVal ActionObject As Object, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.DoSomething
        Return ""
    End Function

End Class
