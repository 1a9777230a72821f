Imports System.Windows.Forms
Imports ClsB_Base
Imports ClsB_Base.ClsB_MsgBox
Imports ClsB_BaseUC
Imports LormeTo
Imports LormeTo.Anag
Imports GarroNor
Imports System.Windows
Imports System.Windows.Controls

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class AnagraficaWindow2
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' These five private fields start at their type defaults: Nothing, False, False, Nothing
    ''' and 0. Code that reads them before assigning them gets those values.
    ''' </summary>
    Private KeyCod As String
    Private IsInsert As Boolean
    Private CostoForzato As Boolean
    ''' <summary>
    ''' ClsObj is Nothing until it is assigned, so any member access on it before then fails
    ''' with NullReferenceException.
    ''' </summary>
    Private ClsObj As Anag

    Friend WithEvents TxtPromemoriaOrdini As System.Windows.Controls.TextBox

    Friend WithEvents TxtPromemoriaDDT As System.Windows.Controls.TextBox

    Friend WithEvents TxtPromemoriaFatture As System.Windows.Controls.TextBox

    Friend WithEvents TxtNsCodPressoCliente As System.Windows.Controls.TextBox

    Friend WithEvents TextEmailOrdCli As Global.ClsB_BaseUC.UCWPF_SuperText

    Friend WithEvents TextEmailOrdFor As Global.ClsB_BaseUC.UCWPF_SuperText

    Friend WithEvents TextEmailFattFor As Global.ClsB_BaseUC.UCWPF_SuperText

    Friend WithEvents DateTimeContattareIl As Global.ClsB_BaseUC_Gruppi.UCWPF_DateTime

    Friend WithEvents BtnExpCalendar As System.Windows.Controls.Button

    Friend WithEvents PanelLogo As System.Windows.Controls.StackPanel

    Friend WithEvents SuperTextLogo As Global.ClsB_BaseUC.UCWPF_SuperText

    Friend WithEvents TextPercIVA As System.Windows.Controls.TextBox

    Friend WithEvents ComboEsenz As System.Windows.Controls.ComboBox

    Friend WithEvents TextPercRitAcc As System.Windows.Controls.TextBox

    Friend WithEvents LinkTableFiliale As Global.ClsB_BaseUC.UCWPF_LinkTable

    Friend WithEvents ComboCapoArea As System.Windows.Controls.ComboBox

    Friend WithEvents ComboAgente As System.Windows.Controls.ComboBox

    Friend WithEvents ComboSubAgente As System.Windows.Controls.ComboBox

    Friend WithEvents ChkPrivacy_Trattamento As System.Windows.Controls.CheckBox

    Friend WithEvents ChkPrivacy_ComunicazioneTerzi As System.Windows.Controls.CheckBox

    Friend WithEvents ChkPrivacy_Marketing As System.Windows.Controls.CheckBox

    Friend WithEvents ChkPrivacy_Altro As System.Windows.Controls.CheckBox

    ''' <summary>
    ''' The free-field labels and text boxes come in numbered pairs from 1 to 10. Adding or
    ''' removing one side without the other breaks that pairing.
    ''' </summary>
    Friend WithEvents LabelANJolly1 As System.Windows.Controls.TextBlock

    Friend WithEvents TxtANJolly1 As System.Windows.Controls.TextBox

    Friend WithEvents LabelANJolly2 As System.Windows.Controls.TextBlock

    Friend WithEvents TxtANJolly2 As System.Windows.Controls.TextBox

    Friend WithEvents LabelANJolly3 As System.Windows.Controls.TextBlock

    Friend WithEvents TxtANJolly3 As System.Windows.Controls.TextBox

    Friend WithEvents LabelANJolly4 As System.Windows.Controls.TextBlock

    Friend WithEvents TxtANJolly4 As System.Windows.Controls.TextBox

    Friend WithEvents LabelANJolly5 As System.Windows.Controls.TextBlock

    Friend WithEvents TxtANJolly5 As System.Windows.Controls.TextBox

    Friend WithEvents LabelANJolly6 As System.Windows.Controls.TextBlock

    Friend WithEvents TxtANJolly6 As System.Windows.Controls.TextBox

    Friend WithEvents LabelANJolly7 As System.Windows.Controls.TextBlock

    Friend WithEvents TxtANJolly7 As System.Windows.Controls.TextBox

    Friend WithEvents LabelANJolly8 As System.Windows.Controls.TextBlock

    Friend WithEvents TxtANJolly8 As System.Windows.Controls.TextBox

    Friend WithEvents LabelANJolly9 As System.Windows.Controls.TextBlock

    Friend WithEvents TxtANJolly9 As System.Windows.Controls.TextBox

    Friend WithEvents LabelANJolly10 As System.Windows.Controls.TextBlock

    Friend WithEvents TxtANJolly10 As System.Windows.Controls.TextBox

    Friend WithEvents BtnAssociaArticoli As System.Windows.Controls.Button

    Friend WithEvents TabItem_DatiCliente As System.Windows.Controls.TabItem

    Friend WithEvents ComboBoxPagam As System.Windows.Controls.ComboBox

    Friend WithEvents ComboDivisa As System.Windows.Controls.ComboBox

    Friend WithEvents ComboBoxContoCorrente As System.Windows.Controls.ComboBox

    Friend WithEvents ComboBoxVettore As System.Windows.Controls.ComboBox

    Friend WithEvents ComboBoxPorto As System.Windows.Controls.ComboBox

    Friend WithEvents ComboBoxResa As System.Windows.Controls.ComboBox

    Friend WithEvents TextSped As System.Windows.Controls.TextBox

    Friend WithEvents LinkTableContrVen As Global.ClsB_BaseUC.UCWPF_LinkTable

    Friend WithEvents LinkTableArticoloSempreInFattura As Global.ClsB_BaseUC.UCWPF_LinkTable

    Friend WithEvents TextFido As System.Windows.Controls.TextBox

    Friend WithEvents TextPlafondArt8c As System.Windows.Controls.TextBox

    Friend WithEvents TextScontoBase As System.Windows.Controls.TextBox

    Friend WithEvents TextPercConai As System.Windows.Controls.TextBox

    Friend WithEvents TxtSEPA_IdMandato As System.Windows.Controls.TextBox

    Friend WithEvents DateTimeSEPA_DataMandato As Global.ClsB_BaseUC.UCWPF_Date

    Friend WithEvents PanelContenitori As System.Windows.Controls.StackPanel

    Friend WithEvents TxtContenitore1 As System.Windows.Controls.TextBox

    Friend WithEvents TxtContenitore2 As System.Windows.Controls.TextBox

    Friend WithEvents TxtContenitore3 As System.Windows.Controls.TextBox

    Friend WithEvents TxtContenitore4 As System.Windows.Controls.TextBox

    Friend WithEvents TxtContenitore5 As System.Windows.Controls.TextBox

    Friend WithEvents SuperRadioButtonMezzo As Global.ClsB_BaseUC.UCWPF_RadioButton

    Friend WithEvents CheckBoxARischio As System.Windows.Controls.CheckBox

    Friend WithEvents CheckBoxInsolvente As System.Windows.Controls.CheckBox

    Friend WithEvents CheckIgnoraCtrlPIVA As System.Windows.Controls.CheckBox

    Friend WithEvents CheckBoxPrBolla As System.Windows.Controls.CheckBox

    Friend WithEvents CheckMAIRIGHEACORPO As System.Windows.Controls.CheckBox

    Friend WithEvents CheckBoxFattManuale As System.Windows.Controls.CheckBox

    Friend WithEvents CheckBoxFATTFM As System.Windows.Controls.CheckBox

    ''' <summary>
    ''' This flag is private and starts as False.
    ''' </summary>
    Private _contentLoaded As Boolean

End Class
