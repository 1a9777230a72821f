Imports System.Windows.Controls
Imports ClsB_Base
Imports ClsB_Base.Global
Imports System.Data
Imports System.Data.DataTable
Imports GarroNor.GeaForm
Imports LormeTo.Global2
Imports ClsB_BaseUC.UCWPF_MenuBar
Imports ClsB_BaseUC.UCWPF_SuperListView

Partial Public Class UserManagementWindow

    ''' <summary>
    ''' These column names are passed to both grid loaders in FGo to limit the columns shown.
    ''' </summary>
    Private SoloCampi As String() = {"AN_OPER", "AN_NOME", "AN_ADMIN", "AN_PROFILO", "AN_SIGLAOPERATORE"}

#Region "FormOverrides"

    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
    End Sub

    Private Sub USER02_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Gestione Utenti", True, True)

        VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard)

        AddHandler UC_MenuBar.FGo, AddressOf Me.FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf Me.FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf Me.FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click
        ' The profile combo is filled before the first FGo call, because ComponiSELEZ reads its
        ' value to build the filter.
        SetComboBox_Profilo(ComboProfilo)
        CreaBarraMenu()

        ' The grid is either loaded at once without the collection manager, or left waiting until
        ' the user asks for it.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            FGo(False)
        Else
            'Appare ora nella pagina la richiesta di caricamento elenchi!
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

#End Region

#Region "Costruisce le Toolbar e Menu delle varie pagine"

    Sub CreaBarraMenu()
        Dim AbilY As Boolean = True

        Dim MS0 As MenuItem = Wpf_SetMenuItem("Funzioni")

        MS0.Items.Add(Wpf_SetMenuItem("Gestione Profili", AddressOf Profili))

        MS0.Items.Add(Wpf_SetMenuItem("Inserisci " & ToDoList.GBL_MSG_TODOLIST, Sub() InsertTodoList(), "Todo.png"))

        UC_MenuBar.AddMenu(MS0)

    End Sub

    ''' <summary>
    ''' The profiles dialog's result is ignored, so the user grid is not reloaded after it closes.
    ''' </summary>
    Sub Profili(sender As Object, e As System.EventArgs)
        Dim OBJ1 As New ProfiliWindow
        OBJ1.Owner = Me
        If OBJ1.ShowDialog = True Then
        End If
    End Sub

    Sub InsertTodoList()
        If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        'inputbox  todolist unica per tutti
        Dim Answer0, Msg3 As String
        ' A cancelled or blank entry converts to an empty string and stops the operation before
        ' any user is touched.
        Answer0 = Wpf_InputBox("Inserire la nuova attività agli utenti selezionati", ToDoList.GBL_MSG_TODOLIST)
        If Conv(Answer0, VariantType.String, "") = "" Then Exit Sub

        Msg3 = Traduci("La seguente attività sta per essere inserita a tutti gli utenti selezionati") & " : " & vbCrLf
        Msg3 &= Answer0 & vbCrLf & vbCrLf
        Msg3 &= Traduci("Si vuole procedere ?") & vbCrLf

        If Wpf_MessageBox(Msg3, Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.Forms.DialogResult.Yes Then
            ' The selection is copied into a list first, so the loop does not walk the live
            ' collection while DoEvents lets the UI run. Rows with a blank AN_OPER are skipped,
            ' and the success message appears anyway.
            For Each ROWV0 As DataRowView In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
                DoEvents()
                Dim UserName0 As String = Conv(ROWV0.Item("AN_OPER"), VariantType.String, "")
                If UserName0 <> "" Then
                    ToDoList.WriteToDoList(Answer0, True, UserName0, True)
                End If
            Next

            Messaggio("Operazione eseguita correttamente")
        End If

    End Sub


#End Region

    Public Sub FNewRecord()
        GestioneRecord("", True)
    End Sub

    Public Sub FOpenRecord()
        ' A negative SelectedIndex means no row is selected.
        If UC_ListWiew.ListView1.SelectedIndex < 0 Then
            Messaggio("Selezionare la riga da gestire")
        Else
            Dim DRV As DataRowView = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(DRV)
        End If
    End Sub

    Public Sub LV_Selection_Click(ByVal DRV As DataRowView)
        Dim Cod As String = Conv(DRV.Item("AN_OPER"), VariantType.String, "")
        GestioneRecord(Cod, False)
    End Sub

    ''' <summary>
    ''' An empty code with IsInsert True opens a blank record. After a confirmed edit, the config is
    ''' saved and only the data set is reloaded, keeping the current grid setup.
    ''' </summary>
    Public Sub GestioneRecord(ByVal Cod As String, ByVal IsInsert As Boolean)
        Dim ER As New UserEditWindow(Cod, IsInsert)
        ER.Owner = Me
        If ER.ShowDialog = True Then
            LormeTo.Gea.SaveConfig()
            FGo(False, True)
        End If
    End Sub

    ''' <summary>
    ''' "WHERE 0 = 0" lets each optional filter be appended with AND. For example, profile ADM plus
    ''' the typed text "AN_ADMIN = 1" gives "WHERE 0 = 0 AND AN_PROFILO = " followed by CSQL of ADM,
    ''' then " AND AN_ADMIN = 1 ORDER BY AN_OPER".
    ''' </summary>
    Function ComponiSELEZ() As String
        Dim MySQL As String = "WHERE 0 = 0"
        Dim MyValue As String
        MyValue = GetComboBox_Value(ComboProfilo)
        If MyValue <> "" Then
            MySQL &= " AND AN_PROFILO = " & CSQL(MyValue)
        End If
        MyValue = Conv(TxtComandoSQL.Text, VariantType.String, "")
        If MyValue <> "" Then
            ' The text box content is appended as a raw SQL condition, unchanged.
            MySQL &= " AND " & MyValue
        End If
        MySQL &= " ORDER BY AN_OPER"
        Return MySQL
    End Function

    ''' <summary>
    ''' ReloadDataSetOnly refreshes the rows through LoadGridWpf_ReloadDataSet. Otherwise the grid
    ''' is fully reloaded, and LoadCollectionManager is passed on.
    ''' </summary>
    Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Dim DBL As New LormeTo.Permessi("")
        Dim COMANDO_SEL As String = ComponiSELEZ()

        If ReloadDataSetOnly Then
            DBL.LoadGridWpf_ReloadDataSet(UC_ListWiew, COMANDO_SEL, SoloCampi, Nothing, "")
        Else
            DBL.LoadGridWpf(UC_ListWiew, COMANDO_SEL, SoloCampi, LoadCollectionManager, False, Nothing, "")
        End If
    End Sub


End Class
