Partial Public Class ArticleEditWindow
    Inherits System.Windows.Window

    Friend WithEvents LinkTableContrVen As Global.ClsB_BaseUC.UCWPF_LinkTable

    Friend WithEvents LinkTableContrAcq As Global.ClsB_BaseUC.UCWPF_LinkTable

    Friend WithEvents LinkTableContrLav As Global.ClsB_BaseUC.UCWPF_LinkTable

    Friend WithEvents TextFPA_CodiceTipo As Global.System.Windows.Controls.TextBox

    Friend WithEvents TextFPA_CodiceValore As Global.System.Windows.Controls.TextBox

    Friend WithEvents ComboBilancia As Global.System.Windows.Controls.ComboBox

    Friend WithEvents TextTastoBilancia As Global.System.Windows.Controls.TextBox

    Friend WithEvents ComboImballo As Global.System.Windows.Controls.ComboBox

    Friend WithEvents TxtImportoConaiCobat As Global.System.Windows.Controls.TextBox

    Friend WithEvents SuperTextMultimedia1 As Global.ClsB_BaseUC.UCWPF_SuperText

    Friend WithEvents SuperTextMultimedia2 As Global.ClsB_BaseUC.UCWPF_SuperText

    Friend WithEvents SuperTextMultimedia3 As Global.ClsB_BaseUC.UCWPF_SuperText

    Friend WithEvents TxtLISTA_COD_SOST As Global.System.Windows.Controls.TextBox

    Friend WithEvents TxtLISTA_EAN_ALT As Global.System.Windows.Controls.TextBox

    Friend WithEvents LabelANJolly1 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents LabelANJolly2 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents LabelANJolly3 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents LabelANJolly4 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents LabelANJolly5 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents LabelANJolly6 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents LabelANJolly7 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents LabelANJolly8 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents LabelANJolly9 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents LabelANJolly10 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents TxtANJolly1 As Global.System.Windows.Controls.TextBox

    Friend WithEvents TxtANJolly2 As Global.System.Windows.Controls.TextBox

    Friend WithEvents TxtANJolly3 As Global.System.Windows.Controls.TextBox

    Friend WithEvents TxtANJolly4 As Global.System.Windows.Controls.TextBox

    Friend WithEvents TxtANJolly5 As Global.System.Windows.Controls.TextBox

    Friend WithEvents TxtANJolly6 As Global.System.Windows.Controls.TextBox

    Friend WithEvents TxtANJolly7 As Global.System.Windows.Controls.TextBox

    Friend WithEvents TxtANJolly8 As Global.System.Windows.Controls.TextBox

    Friend WithEvents TxtANJolly9 As Global.System.Windows.Controls.TextBox

    Friend WithEvents TxtANJolly10 As Global.System.Windows.Controls.TextBox

    Friend WithEvents TextDescriGB As Global.System.Windows.Controls.TextBox

    Friend WithEvents TextDesAggGB As Global.System.Windows.Controls.TextBox

    Friend WithEvents TextDescriF As Global.System.Windows.Controls.TextBox

    Friend WithEvents TextDesAggF As Global.System.Windows.Controls.TextBox

    Friend WithEvents TextDescriD As Global.System.Windows.Controls.TextBox

    Friend WithEvents TextDesAggD As Global.System.Windows.Controls.TextBox

    Friend WithEvents TextDescriE As Global.System.Windows.Controls.TextBox

    Friend WithEvents TextDesAggE As Global.System.Windows.Controls.TextBox

    Friend WithEvents PanelDistinta As Global.System.Windows.Controls.TabItem

    Friend WithEvents ComboPPROD_DALRIVIK As Global.System.Windows.Controls.ComboBox

    Friend WithEvents LinkTablePPROD_TERZISTA As Global.ClsB_BaseUC.UCWPF_LinkTable

    Friend WithEvents ChkPPROD_ESPLODERE As Global.System.Windows.Controls.CheckBox

    Friend WithEvents BtnCaricaTreeViewDB As Global.System.Windows.Controls.Button

    Friend WithEvents UC_ListWiewDistintaBase As Global.ClsB_BaseUC.UCWPF_SuperListView

    Friend WithEvents PanelCicli As Global.System.Windows.Controls.TabItem

    Friend WithEvents LinkTableDeriv_Cod As Global.ClsB_BaseUC.UCWPF_LinkTable

    Friend WithEvents ComboDeriv_Variante As Global.System.Windows.Controls.ComboBox

    Friend WithEvents TxtDeriv_Qta As Global.System.Windows.Controls.TextBox

    Friend WithEvents UC_ListWiewCicli As Global.ClsB_BaseUC.UCWPF_SuperListView

    Friend WithEvents PanelTC As Global.System.Windows.Controls.TabItem

    Friend WithEvents ComboBoxTC_Taglie As Global.System.Windows.Controls.ComboBox

    Friend WithEvents ComboBoxTC_Colori As Global.System.Windows.Controls.ComboBox

    Friend WithEvents TxtTC_Anno As Global.System.Windows.Controls.TextBox

    Friend WithEvents ComboBoxTC_Stagione As Global.System.Windows.Controls.ComboBox

    Friend WithEvents ComboBoxTC_Linea As Global.System.Windows.Controls.ComboBox

    Friend WithEvents TxtTC_Composiz As Global.System.Windows.Controls.TextBox

    Friend WithEvents TxtTC_Materiale As Global.System.Windows.Controls.TextBox

    Friend WithEvents PanelGDO As Global.System.Windows.Controls.TabItem

    Friend WithEvents ComboDipartimento As Global.System.Windows.Controls.ComboBox

    Friend WithEvents ComboSubDipartimento As Global.System.Windows.Controls.ComboBox

    Friend WithEvents TxtListaAssortimenti As Global.System.Windows.Controls.TextBox

    Friend WithEvents PanelMovim As Global.System.Windows.Controls.StackPanel

    Friend WithEvents btnOk As Global.System.Windows.Controls.Button

    Friend WithEvents btnCancel As Global.System.Windows.Controls.Button

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/AlriNo;component/maga01_wpf.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

End Class
