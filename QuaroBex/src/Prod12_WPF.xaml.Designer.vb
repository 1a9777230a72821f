Imports System
Imports System.Diagnostics
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Ink
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Media3D
Imports System.Windows.Media.TextFormatting
Imports System.Windows.Shell
Imports ClsB_BaseUC


<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class RequirementsWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents PROD12_WPF As Global.QuaroBex.RequirementsWindow
    Friend WithEvents MainBorder As System.Windows.Controls.Border
    Friend WithEvents UC_MenuBar As ClsB_BaseUC.UCWPF_MenuBar
    Friend WithEvents DateTimeDataEstr As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents CheckBoxEstrai As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxDistBase As System.Windows.Controls.CheckBox
    Friend WithEvents txtNumero As System.Windows.Controls.TextBox
    Friend WithEvents DateTimeDaDataCons As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents DateTimeADataCons As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents LinkTableMagaz As ClsB_BaseUC.UCWPF_LinkTable
    Friend WithEvents UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/QuaroBex;component/prod12_wpf.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.PROD12_WPF = CType(target,Global.QuaroBex.RequirementsWindow)
            Return
        End If
        If (connectionId = 2) Then
            Me.MainBorder = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 3) Then
            Me.UC_MenuBar = CType(target,ClsB_BaseUC.UCWPF_MenuBar)
            Return
        End If
        If (connectionId = 4) Then
            Me.DateTimeDataEstr = CType(target,ClsB_BaseUC.UCWPF_Date)
            Return
        End If
        If (connectionId = 5) Then
            Me.CheckBoxEstrai = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.CheckBoxDistBase = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.txtNumero = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 8) Then
            Me.DateTimeDaDataCons = CType(target,ClsB_BaseUC.UCWPF_Date)
            Return
        End If
        If (connectionId = 9) Then
            Me.DateTimeADataCons = CType(target,ClsB_BaseUC.UCWPF_Date)
            Return
        End If
        If (connectionId = 10) Then
            Me.LinkTableMagaz = CType(target,ClsB_BaseUC.UCWPF_LinkTable)
            Return
        End If
        If (connectionId = 11) Then
            Me.UC_ListWiew = CType(target,ClsB_BaseUC.UCWPF_SuperListView)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
