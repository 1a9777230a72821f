Imports ClsB_Base
Imports LormeTo
Imports System.Data.SqlClient

Partial Public Class ArticleEditWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' KeyCod and IsInsert have no initializer, so until set KeyCod is Nothing (not an empty
    ''' string) and IsInsert is False.
    ''' </summary>
    Private KeyCod As String
    Private IsInsert As Boolean
    ''' <summary>
    ''' ClsObj starts as Nothing, so any member reached through it needs an instance assigned first.
    ''' </summary>
    Private ClsObj As LormeTo.Maga

    ''' <summary>
    ''' This field has the window's own type. A Handles clause on it reacts to events of whatever
    ''' instance is stored here, not to this window by default. Until something assigns it, the
    ''' field is Nothing and those handlers never run.
    ''' </summary>
    Friend WithEvents MAGA01_WPF As AlriNo.ArticleEditWindow
    ''' <summary>
    ''' Each WithEvents field is wrapped in a property. Assigning a new object moves every
    ''' Handles-clause handler to that object. Assigning Nothing detaches them. Replacing a control
    ''' through its field therefore re-targets its event code, while the old control stays wherever
    ''' it sits in the visual tree.
    ''' </summary>
    Friend WithEvents MainBorder As System.Windows.Controls.Border
    ''' <summary>
    ''' Friend makes these control fields readable and replaceable from anywhere in the assembly,
    ''' not only from this window.
    ''' </summary>
    Friend WithEvents UC_MenuBar As ClsB_BaseUC.UCWPF_MenuBarGestione
    Friend WithEvents PanelKey As System.Windows.Controls.StackPanel
    Friend WithEvents TxtCod As System.Windows.Controls.TextBox
    Friend WithEvents DateTimeDataUltMod As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents PanelMovim2 As System.Windows.Controls.StackPanel
    Friend WithEvents UC_QtaDaCaricare As GarroNor.UCWPF_Quantita
    Friend WithEvents LabelQtaCar_D As System.Windows.Controls.TextBlock
    Friend WithEvents LabelQtaCar As System.Windows.Controls.TextBlock
    Friend WithEvents LabelQtaScar_D As System.Windows.Controls.TextBlock
    Friend WithEvents LabelQtaScar As System.Windows.Controls.TextBlock
    Friend WithEvents LabelGiac As System.Windows.Controls.TextBlock
    Friend WithEvents BtnInfo As System.Windows.Controls.Button
    Friend WithEvents txtDescri As System.Windows.Controls.TextBox
    Friend WithEvents TxtCodBar As System.Windows.Controls.TextBox
    Friend WithEvents TxtCodRFID As System.Windows.Controls.TextBox
    Friend WithEvents ComboReparto As System.Windows.Controls.ComboBox
    Friend WithEvents TxtUbicazione As System.Windows.Controls.TextBox
    Friend WithEvents ComboTipoArt As System.Windows.Controls.ComboBox
    Friend WithEvents LabelFamiglia As System.Windows.Controls.TextBlock
    Friend WithEvents ComboFamiglia As System.Windows.Controls.ComboBox
    Friend WithEvents ComboCategoria As System.Windows.Controls.ComboBox
    Friend WithEvents ComboGrMerceologico As System.Windows.Controls.ComboBox
    Friend WithEvents ComboBoxUnMis As System.Windows.Controls.ComboBox
    Friend WithEvents ComboBoxUnMis2 As System.Windows.Controls.ComboBox
    Friend WithEvents TextCoeffConv As System.Windows.Controls.TextBox
    Friend WithEvents TabControl1 As System.Windows.Controls.TabControl
    Friend WithEvents TxtDesAgg As System.Windows.Controls.TextBox
    Friend WithEvents TxtNote As System.Windows.Controls.TextBox
    Friend WithEvents TxtDescrBreve As System.Windows.Controls.TextBox
    Friend WithEvents TxtNoteEtich As System.Windows.Controls.TextBox
    Friend WithEvents ChkDesAggInDoc As System.Windows.Controls.CheckBox
    Friend WithEvents ChkListinoNonModif As System.Windows.Controls.CheckBox
    Friend WithEvents ChkNonAttivo As System.Windows.Controls.CheckBox
    Friend WithEvents ChkNoMovMag As System.Windows.Controls.CheckBox
    Friend WithEvents CheckRIGHEACORPO As System.Windows.Controls.CheckBox
    Friend WithEvents CheckCALCOLAVALORE_DAQUOTAZIONE As System.Windows.Controls.CheckBox
    Friend WithEvents Panel1 As System.Windows.Controls.StackPanel
    Friend WithEvents TextQtaMinAcq As System.Windows.Controls.TextBox
    Friend WithEvents TextQtaMinVend As System.Windows.Controls.TextBox
    Friend WithEvents UC_QtaGiacMin As GarroNor.UCWPF_Quantita
    Friend WithEvents LabelQtaUMXConfez As System.Windows.Controls.TextBlock
    Friend WithEvents TextQtaUMXConfez As System.Windows.Controls.TextBox
    Friend WithEvents TxtGGEvasione As System.Windows.Controls.TextBox
    Friend WithEvents TxtGGApprovvigionamento As System.Windows.Controls.TextBox
    Friend WithEvents TxtGGProduzione As System.Windows.Controls.TextBox
    Friend WithEvents TxtGGScad As System.Windows.Controls.TextBox
    Friend WithEvents TextLunghezza As System.Windows.Controls.TextBox
    Friend WithEvents TextLarghezza As System.Windows.Controls.TextBox
    Friend WithEvents TextAltezza As System.Windows.Controls.TextBox
    Friend WithEvents TextDiametro As System.Windows.Controls.TextBox
    Friend WithEvents TextPezziXCartone As System.Windows.Controls.TextBox
    Friend WithEvents TextCartoniXStrato As System.Windows.Controls.TextBox
    Friend WithEvents TextStratiXPallet As System.Windows.Controls.TextBox
    Friend WithEvents TextPesoUnit As System.Windows.Controls.TextBox
    Friend WithEvents TextTara As System.Windows.Controls.TextBox
    Friend WithEvents TextPercCaloPeso As System.Windows.Controls.TextBox
    Friend WithEvents TextPesoSpecifico As System.Windows.Controls.TextBox
    Friend WithEvents UC_PrezzoVendita As GarroNor.UCWPF_Prezzo
    Friend WithEvents TextPercIVA As System.Windows.Controls.TextBox
    Friend WithEvents ComboEsenz As System.Windows.Controls.ComboBox
    Friend WithEvents UC_PrezzoAcquisto As GarroNor.UCWPF_Prezzo
    Friend WithEvents LinkTableForn As ClsB_BaseUC.UCWPF_LinkTable
    Friend WithEvents TextCosto As System.Windows.Controls.TextBox
    Friend WithEvents TxtMargine As System.Windows.Controls.TextBox
    Friend WithEvents CheckCALCOLAPREZZOV_DAVALORE As System.Windows.Controls.CheckBox
    Friend WithEvents PanelCALCOLAPREZZOV_DAVALORE As System.Windows.Controls.WrapPanel
    Friend WithEvents TextCALCOLAPREZZOV_DAVAL_RICARICO_PERC As System.Windows.Controls.TextBox
    Friend WithEvents TextCALCOLAPREZZOV_DAVAL_RICARICO_IMPORTO As System.Windows.Controls.TextBox
    Friend WithEvents TxtPercRifatturazione As System.Windows.Controls.TextBox

End Class
