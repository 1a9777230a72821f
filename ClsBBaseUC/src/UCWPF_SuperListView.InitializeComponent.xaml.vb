' Builds the list control's visual tree at run time: an inline XML literal is parsed by XamlReader
' and set as Content, then each named element is found with FindName and passed to Connect with a
' 1-based id. Connect stores the element in its field and attaches the Click handlers. The Names
' array and Connect's id numbering form one contract: position i in the array must be id i+1 in
' Connect. The file also declares the delegate signatures and a private structure used elsewhere
' by the class.
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base.Global

Partial Public Class UCWPF_SuperListView
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Set to True before parsing, so a repeated InitializeComponent call returns at once even if
    ''' the first parse threw partway; Connect also sets it when it gets an id it does not know.
    ''' </summary>
    Private _contentLoaded As Boolean

    ''' <summary>
    ''' The control's markup is not among the files: it is laid out here, its named elements handed
    ''' to Connect in the id order Connect expects.
    ''' </summary>
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then Return
        _contentLoaded = True
        Dim Markup = <Grid xmlns="http://schemas.microsoft.com/winfx/2006/xaml/presentation" xmlns:x="http://schemas.microsoft.com/winfx/2006/xaml" x:Name="MainGrid">
                         <Grid.RowDefinitions><RowDefinition Height="Auto"/><RowDefinition Height="*"/></Grid.RowDefinitions>
                         <StackPanel Orientation="Horizontal">
                             <StackPanel x:Name="PanelBtnRows" Orientation="Horizontal">
                                 <Button x:Name="Btn_LW_InsertRowBelow" Content="+v" ToolTip="Inserisci riga sotto"/>
                                 <Button x:Name="Btn_LW_InsertRow" Content="+" ToolTip="Inserisci riga"/>
                                 <Button x:Name="Btn_LW_DeleteRow" Content="-" ToolTip="Elimina riga"/>
                                 <Button x:Name="BtnInfo1" Content="?"/>
                                 <TextBlock x:Name="TextInfo1" Width="0" VerticalAlignment="Center"/>
                             </StackPanel>
                             <StackPanel x:Name="PanelBtnPrint" Orientation="Horizontal">
                                 <Button x:Name="Btn_LW_Print" Content="Stampa"/>
                                 <Button x:Name="Btn_LW_Cerca" Content="Cerca"/>
                                 <Button x:Name="Btn_LW_Total" Content="Totali"/>
                             </StackPanel>
                             <StackPanel x:Name="PanelBtnExport" Orientation="Horizontal">
                                 <Button x:Name="Btn_LW_EXCEL" Content="XLS"/>
                                 <Button x:Name="Btn_LW_EXCEL2" Content="XLSX"/>
                                 <Button x:Name="Btn_LW_CSV" Content="CSV"/>
                                 <Button x:Name="Btn_LW_HTML" Content="HTML"/>
                                 <Button x:Name="Btn_LW_XML" Content="XML"/>
                             </StackPanel>
                             <StackPanel x:Name="PanelBtnConfig" Orientation="Horizontal">
                                 <Button x:Name="Btn_LW_SelAll" Content="Tutte"/>
                                 <Button x:Name="Btn_LW_SAVE_CONFIG" Content="Salva"/>
                                 <Button x:Name="Btn_LW_GEST_CONFIG" Content="Impostazioni"/>
                             </StackPanel>
                             <Label x:Name="LabelAttivita"/>
                             <StackPanel x:Name="PanelBtnSeparatore" Orientation="Horizontal">
                                 <Button x:Name="BtnAllowInsRigheVeloce" Content="Righe veloci"/>
                             </StackPanel>
                         </StackPanel>
                         <ListView x:Name="List_View1" Grid.Row="1"/>
                     </Grid>
        Dim Root As FrameworkElement = System.Windows.Markup.XamlReader.Parse(Markup.ToString)
        Me.Content = Root
        Dim Names() As String = {"MainGrid", "PanelBtnRows", "Btn_LW_InsertRowBelow", "Btn_LW_InsertRow", "Btn_LW_DeleteRow", "BtnInfo1", "TextInfo1",
            "PanelBtnPrint", "Btn_LW_Print", "Btn_LW_Cerca", "Btn_LW_Total", "PanelBtnExport", "Btn_LW_EXCEL", "Btn_LW_EXCEL2", "Btn_LW_CSV", "Btn_LW_HTML", "Btn_LW_XML",
            "PanelBtnConfig", "Btn_LW_SelAll", "Btn_LW_SAVE_CONFIG", "Btn_LW_GEST_CONFIG", "LabelAttivita", "PanelBtnSeparatore", "BtnAllowInsRigheVeloce", "List_View1"}
        For i As Integer = 0 To Names.Length - 1
            Connect(i + 1, Root.FindName(Names(i)))
        Next
    End Sub

    ''' <summary>
    ''' Each id from 1 to 25 assigns exactly one field and returns. Ids 6 (BtnInfo1), 24
    ''' (BtnAllowInsRigheVeloce) and the panel, label and grid ids get no handler here. CType fails
    ''' with InvalidCastException if a name resolves to an element of another type, so a renamed or
    ''' retyped element must be changed in the markup, the Names array and here together.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.MainGrid = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.PanelBtnRows = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 3) Then
            Me.Btn_LW_InsertRowBelow = CType(target, System.Windows.Controls.Button)
            AddHandler Me.Btn_LW_InsertRowBelow.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Btn_LW_InsertRowBelow_Click)
            Return
        End If
        If (connectionId = 4) Then
            Me.Btn_LW_InsertRow = CType(target, System.Windows.Controls.Button)
            AddHandler Me.Btn_LW_InsertRow.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Btn_LW_InsertRow_Click)
            Return
        End If
        If (connectionId = 5) Then
            Me.Btn_LW_DeleteRow = CType(target, System.Windows.Controls.Button)
            AddHandler Me.Btn_LW_DeleteRow.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Btn_LW_DeleteRow_Click)
            Return
        End If
        If (connectionId = 6) Then
            Me.BtnInfo1 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 7) Then
            Me.TextInfo1 = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 8) Then
            Me.PanelBtnPrint = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 9) Then
            Me.Btn_LW_Print = CType(target, System.Windows.Controls.Button)
            AddHandler Me.Btn_LW_Print.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Btn_LW_Print_Click)
            Return
        End If
        If (connectionId = 10) Then
            Me.Btn_LW_Cerca = CType(target, System.Windows.Controls.Button)
            AddHandler Me.Btn_LW_Cerca.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Btn_LW_Cerca_Click)
            Return
        End If
        If (connectionId = 11) Then
            Me.Btn_LW_Total = CType(target, System.Windows.Controls.Button)
            AddHandler Me.Btn_LW_Total.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Btn_LW_Total_Click)
            Return
        End If
        If (connectionId = 12) Then
            Me.PanelBtnExport = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 13) Then
            Me.Btn_LW_EXCEL = CType(target, System.Windows.Controls.Button)
            ' The export buttons' handlers are named Btn_LW_Print*_Click rather than after their
            ' fields, so look up handlers by the names used in these AddHandler lines.
            AddHandler Me.Btn_LW_EXCEL.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Btn_LW_PrintEXCEL_Click)
            Return
        End If
        If (connectionId = 14) Then
            Me.Btn_LW_EXCEL2 = CType(target, System.Windows.Controls.Button)
            AddHandler Me.Btn_LW_EXCEL2.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Btn_LW_PrintEXCEL2_Click)
            Return
        End If
        If (connectionId = 15) Then
            Me.Btn_LW_CSV = CType(target, System.Windows.Controls.Button)
            AddHandler Me.Btn_LW_CSV.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Btn_LW_PrintCSV_Click)
            Return
        End If
        If (connectionId = 16) Then
            Me.Btn_LW_HTML = CType(target, System.Windows.Controls.Button)
            AddHandler Me.Btn_LW_HTML.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Btn_LW_PrintHTML_Click)
            Return
        End If
        If (connectionId = 17) Then
            Me.Btn_LW_XML = CType(target, System.Windows.Controls.Button)
            AddHandler Me.Btn_LW_XML.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Btn_LW_PrintXML_Click)
            Return
        End If
        If (connectionId = 18) Then
            Me.PanelBtnConfig = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 19) Then
            Me.Btn_LW_SelAll = CType(target, System.Windows.Controls.Button)
            AddHandler Me.Btn_LW_SelAll.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Btn_LW_SelAll_Click)
            Return
        End If
        If (connectionId = 20) Then
            Me.Btn_LW_SAVE_CONFIG = CType(target, System.Windows.Controls.Button)
            AddHandler Me.Btn_LW_SAVE_CONFIG.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Btn_LW_SAVE_CONFIG_Click)
            Return
        End If
        If (connectionId = 21) Then
            Me.Btn_LW_GEST_CONFIG = CType(target, System.Windows.Controls.Button)
            AddHandler Me.Btn_LW_GEST_CONFIG.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Btn_LW_GEST_CONFIG_Click)
            Return
        End If
        If (connectionId = 22) Then
            Me.LabelAttivita = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 23) Then
            Me.PanelBtnSeparatore = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 24) Then
            Me.BtnAllowInsRigheVeloce = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 25) Then
            Me.List_View1 = CType(target, System.Windows.Controls.ListView)
            ' The handler listens on the ListView for the routed ButtonBase.ClickEvent, so clicks
            ' on any button-derived element inside the list bubble up to it, including
            ' GridViewColumnHeader, which derives from ButtonBase; the handler itself must tell
            ' header clicks apart from other buttons.
            Me.List_View1.AddHandler(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf Me.GridViewColumnHeaderClickedHandler))
            Return
        End If
        ' Reached only when connectionId is outside 1–25.
        Me._contentLoaded = True
    End Sub

    Public Delegate Sub AllowInsRigheVeloci_ClickEventHandler(ByVal Allow As Boolean)
    Public Delegate Sub CheckBoxCheckedEventHandler(ByVal CheckBase As System.Windows.Controls.CheckBox, ByVal Fieldname As String, ByVal Header As String, ByVal Checked As Boolean)

    ''' <summary>
    ''' Groups three field-name strings with an Updatable flag for private use by the class.
    ''' </summary>
    Private Structure FieldName_TC_Qty
        Public FieldName_CodArt As String
        Public FieldName_Qty As String
        Public FieldName_Qty_TC As String
        Public Updatable As Boolean
    End Structure

    Public Delegate Function GetPositionDelegate(ByVal element As System.Windows.IInputElement) As System.Windows.Point
    Public Delegate Sub Row_KeyManagementEventHandler(ByVal Funct As GlobalManagementFunction, ByVal Riga As String)
    Public Delegate Sub Selection_ChangedEventHandler(ByVal DR As System.Data.DataRowView)
    Public Delegate Sub Selection_ClickEventHandler(ByVal DR As System.Data.DataRowView)
    ''' <summary>
    ''' Carries the row index, the column index, the column's field name and the cell value of the
    ''' clicked cell.
    ''' </summary>
    Public Delegate Sub Selection_Click_CellaEventHandler(ByVal NRiga As Integer, ByVal NColo As Integer, ByVal NomeCampoColo As String, ByVal Value As Object)
    Public Delegate Sub Selection_Click_NRigaEventHandler(ByVal NRiga As Integer)
    Public Delegate Sub TextBoxModifiedEventHandler(ByVal TextBase As System.Windows.Controls.TextBox, ByVal Fieldname As String, ByVal Header As String)

End Class
