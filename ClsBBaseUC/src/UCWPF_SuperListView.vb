' Sets up a WPF user control that shows a DataTable in a ListView with a GridView and reports user
' actions to its host through public events. SetControl is the entry point and runs in a fixed
' order: apply the style, clear triggers and columns, pick the data source, set the view and edit
' flags, bind the ListView, build the context menu, reset cached collections and the saved sort,
' hook the routed events, and finally show MainGrid. The quick-insert button keeps a toggled flag
' that the host receives through AllowInsRigheVeloci_Click.
Imports System
Imports System.Collections.ObjectModel                  '< per collezioni evolute
Imports System.ComponentModel                           '< per la definizione di SortDirection
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Text.RegularExpressions                  '< per Match
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports ClsB_Base
Imports System.Windows.Data
Imports System.Collections
Imports System.Linq
Imports System.Windows.Threading
Imports System.Globalization.CultureInfo

Partial Public Class UCWPF_SuperListView
    Inherits System.Windows.Controls.UserControl


#Region "VariabiliGlobali"

    ''' <summary>
    ''' Holds whatever adapter the caller passed to SetControl with an external dataset; it is
    ''' reassigned only on that branch, so a call without a dataset keeps the previous adapter.
    ''' </summary>
    Private DataAdapter As Object

    'Raised when a Checkbox is selected
    Public Event CheckBoxChecked As CheckBoxCheckedEventHandler

    'Raised when a Textbox is changed
    Public Event TextBoxModified As TextBoxModifiedEventHandler


    'Raised when the selection change in the listview
    Public Event Selection_Changed As Selection_ChangedEventHandler

    'Raised when the row is clicked
    Public Event Selection_Click As Selection_ClickEventHandler

    'Raised when a row is selected / focus change
    Public Event Selection_Click_NRiga As Selection_Click_NRigaEventHandler

    'Raised when a cell is selected
    Public Event Selection_Click_Cella As Selection_Click_CellaEventHandler

    'Raised when Ctrl-INS / SHIFT-CANC is pressed
    Public Event Row_KeyManagement As Row_KeyManagementEventHandler

    'Raised when BtnAllowInsRigheVeloce is clicked, normalmente su click inserimento righe consecutivi
    Public Event AllowInsRigheVeloci_Click As AllowInsRigheVeloci_ClickEventHandler


#End Region


#Region "Code"

    '______________________________________2017-06-07___________________________________
    '________________________________SUB ___________________________________________
    '______________________________GESTIONE BTNBOTTOMRIGHT_VELOCE__________________________________

    Private Sub BtnAllowInsRigheVeloce_Click(sender As Object, e As RoutedEventArgs) Handles BtnAllowInsRigheVeloce.Click
        ' Flips the quick-insert flag on each click, so two clicks return it to its starting
        ' value.
        If bAllowInsRigheVeloci Then
            bAllowInsRigheVeloci = False
        Else
            bAllowInsRigheVeloci = True
        End If
        ' The event carries the value after the flip, so a handler sees True when quick insertion
        ' has just been switched on.
        RaiseEvent AllowInsRigheVeloci_Click(bAllowInsRigheVeloci)
    End Sub

    Public Sub ShowBtnAllowInsRigheVeloce(Optional ByVal Show As Boolean = True)
        ' The button is reset to Hidden before the check, so Show = False leaves it hidden. Hidden
        ' rather than Collapsed keeps its layout space.
        BtnAllowInsRigheVeloce.Visibility = Visibility.Hidden
        If (Show) Then
            BtnAllowInsRigheVeloce.Visibility = Visibility.Visible
        End If
    End Sub

#Region "Controlli interni listview"

    Private _lastHeaderClicked As GridViewColumnHeader       '< Memorizza l'ultima colonna cliccata

    ''' <summary>
    ''' Can be called again to reload the control: every collection, column set and handler it
    ''' touches is cleared or detached before being set up again.
    ''' </summary>
    Public Sub SetControl(Optional ByVal DataSetExteral As DataSet = Nothing, Optional ByVal StaticView As Boolean = False, Optional ByVal AllowUpdate As Boolean = False, Optional ByVal Style As String = "", Optional ByVal ModifierKeysListView As String = "", Optional ByVal DataAdapterExternal As Object = Nothing, Optional ByVal wRowHeight As Double = 24)
        'DataSetExteral --> Dataset da caricare
        'StaticView --> visa statica  = True o dinamica = False
        'AllowUpdate --> aggiornamento permesso = True o no = False  
        'Style -->     stile lw bloccata = SEARCH ""


        sModifierKeysListView = ModifierKeysListView          'sKeyControl / Shift / CtrlShift 
        ' Row height defaults to 24 when the caller omits it.
        _RowHeight = wRowHeight
        ' Upper-casing makes the style match case-insensitively, e.g. "search" becomes "SEARCH"
        ' and selects the locked look below.
        sStileListView = UCase(Style)
        ' STYLE LOCKED 
        Select Case sStileListView
            ' Only the empty style and these three named styles get the gray locked appearance;
            ' any other style string leaves background and border as they were.
            Case "", "ALLOWPOPUP", "ALLOWINSDEL", "SEARCH"
                ListView1.Background = Brushes.LightGray
                ListView1.BorderThickness = New Thickness(1, 1, 1, 1)
                ListView1.BorderBrush = Brushes.DarkGray
        End Select

        ' setta YELLOW TRIGGERS
        '___________________________________________________________________________    
        EleTrigger.Clear()

        ' SetStyle runs for the same four styles, after EleTrigger was cleared, so triggers from
        ' an earlier call do not accumulate.
        Select Case sStileListView
            Case "", "ALLOWPOPUP", "ALLOWINSDEL", "SEARCH"
                SetStyle()                                              '< Vedi Settings
        End Select

        ' inizializzazione listview

        '___________________________________________________________________________ 
        Wpfgv.Columns.Clear()
        ' The GridView is reattached with no columns; columns have to be added later before any
        ' data appears.
        ListView1.View = Wpfgv

        ' Settings dataset
        '___________________________________________________________________________
        If DataSetExteral Is Nothing Then
            ' Without an external dataset the existing table object is kept but emptied of columns
            ' and rows, so the bound ListView shows nothing.
            table.Columns.Clear()
            table.Rows.Clear()
            bDataSetEsterno = False
        Else
            data = DataSetExteral
            ' A dataset with no tables ends setup here: flags, binding, handlers and MainGrid
            ' visibility are left as a previous call set them.
            If data.Tables.Count = 0 Then Exit Sub
            DataAdapter = DataAdapterExternal
            ' The table is chosen by index NTab, so NTab must be within the dataset's table count.
            table = data.Tables(NTab)

            bDataSetEsterno = True
        End If

        '___________________________________________________________________________ 
        If StaticView Then
            bVistaStatica = True
        Else
            bVistaStatica = False
        End If

        If (AllowUpdate) Then
            bEditabile = True
        Else
            bEditabile = False
        End If

        ' link ListView

        '___________________________________________________________________________
        ListView1.DataContext = table
        ' A static view binds directly to the table's DefaultView once, so later replacement of
        ' the table is not picked up. The dynamic branch uses an empty Binding, which takes the
        ' DataContext itself (the table), so a new DataContext refreshes the items.
        If bVistaStatica Then
            ListView1.ItemsSource = data.Tables(NTab).DefaultView
        Else
            ListView1.SetBinding(ItemsControl.ItemsSourceProperty, New Binding)
        End If

        'crea il context menu
        '___________________________________________________________________________
        CreaContextMenu()


        ' disconnecting collections and events
        '___________________________________________________________________________
        ClearCollection(_cEleFieldName_FromHeader)
        ' The header/field-name lookups and the colour collection are rebuilt for the new data, so
        ' stale entries from a previous table must be dropped.
        ClearCollection(_cEleHeader_FromFieldName)
        ClearCollection(_cEleTaglieColori)

        ' Forgetting the saved sort arguments stops a later load from re-applying a sort that
        ' belongs to the previous table.
        LoadGridWpf_SortClickedColumn = Nothing

        'Aggancia comportamenti
        '___________________________________________________________________________
        Try
            ' Removing before adding keeps a single subscription when SetControl runs repeatedly;
            ' delegates to the same method on the same instance compare equal, so the new delegate
            ' removes the old one.
            ListView1.RemoveHandler(UIElement.KeyUpEvent, New RoutedEventHandler(AddressOf TextBox_Modified))
            ListView1.RemoveHandler(ToggleButton.CheckedEvent, New RoutedEventHandler(AddressOf CheckBox_Checked))
            ListView1.RemoveHandler(ToggleButton.UncheckedEvent, New RoutedEventHandler(AddressOf CheckBox_UnChecked))
            ' KeyUp, Checked and Unchecked bubble up from TextBoxes and CheckBoxes inside the
            ' rows, so one handler on the ListView covers every cell.
            ListView1.AddHandler(UIElement.KeyUpEvent, New RoutedEventHandler(AddressOf TextBox_Modified))
            ListView1.AddHandler(ToggleButton.CheckedEvent, New RoutedEventHandler(AddressOf CheckBox_Checked))
            ListView1.AddHandler(ToggleButton.UncheckedEvent, New RoutedEventHandler(AddressOf CheckBox_UnChecked))
        Catch ex As Exception
            ' Any exception from hooking is swallowed and setup continues, so the control may show
            ' without some of these handlers.
            Dim ErrMsg As String = ""
        End Try

        'visibility collapesd --> .LoadGrid -> visibility visible
        '___________________________________________________________________________
        MainGrid.Visibility = Windows.Visibility.Visible

    End Sub

#End Region


    Private ClsMagaTC As Object

    ' sort

    ' Per Editing di dati

    Private _RowHeight As Double

    ''' <summary>
    ''' Cleared by SetControl; being Public, the host can also set or read it.
    ''' </summary>
    Public LoadGridWpf_SortClickedColumn As RoutedEventArgs             'serve per re-ordinare le righe correttamente al micro-caricamento con listview notvisible

    'preocupazioni con mouseenter

#End Region


    ''' <summary>
    ''' These controls are declared WithEvents so that Handles clauses, such as the one on
    ''' BtnAllowInsRigheVeloce_Click, can attach to them. MainGrid is the panel that SetControl
    ''' makes visible as its last step.
    ''' </summary>
    Friend WithEvents MainGrid As System.Windows.Controls.Grid
    Friend WithEvents PanelBtnRows As System.Windows.Controls.StackPanel
    Friend WithEvents Btn_LW_InsertRowBelow As System.Windows.Controls.Button
    Friend WithEvents Btn_LW_InsertRow As System.Windows.Controls.Button
    Friend WithEvents Btn_LW_DeleteRow As System.Windows.Controls.Button
    Friend WithEvents BtnInfo1 As System.Windows.Controls.Button
    Friend WithEvents TextInfo1 As System.Windows.Controls.TextBlock
    Friend WithEvents PanelBtnPrint As System.Windows.Controls.StackPanel
    Friend WithEvents Btn_LW_Print As System.Windows.Controls.Button
    Friend WithEvents Btn_LW_Cerca As System.Windows.Controls.Button
    Friend WithEvents Btn_LW_Total As System.Windows.Controls.Button
    Friend WithEvents PanelBtnExport As System.Windows.Controls.StackPanel        '< stackpanel per l'export
    Friend WithEvents Btn_LW_EXCEL As System.Windows.Controls.Button
    Friend WithEvents Btn_LW_EXCEL2 As System.Windows.Controls.Button
    Friend WithEvents Btn_LW_CSV As System.Windows.Controls.Button
    Friend WithEvents Btn_LW_HTML As System.Windows.Controls.Button
    Friend WithEvents Btn_LW_XML As System.Windows.Controls.Button
    Friend WithEvents PanelBtnConfig As System.Windows.Controls.StackPanel
    Friend WithEvents Btn_LW_SelAll As System.Windows.Controls.Button
    Friend WithEvents Btn_LW_SAVE_CONFIG As System.Windows.Controls.Button
    Friend WithEvents Btn_LW_GEST_CONFIG As System.Windows.Controls.Button
    Friend WithEvents LabelAttivita As System.Windows.Controls.Label
    Friend WithEvents PanelBtnSeparatore As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' Its visibility is driven by ShowBtnAllowInsRigheVeloce and its clicks toggle the
    ''' quick-insert flag.
    ''' </summary>
    Friend WithEvents BtnAllowInsRigheVeloce As System.Windows.Controls.Button
    Friend WithEvents List_View1 As System.Windows.Controls.ListView

End Class
