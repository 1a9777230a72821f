Imports System.Windows.Controls.Primitives
Imports ClsB_Base

Partial Public Class CustomerOrderWindow

    Inherits System.Windows.Window

    ''' <summary>
    ''' This field has the window's own type. WithEvents lets handlers for the window be bound
    ''' with a Handles clause on this field. Assigning a new instance moves those handlers from
    ''' the old window to the new one.
    ''' </summary>
    Friend WithEvents ORDI01_WPF As CustomerOrderWindow
    ''' <summary>
    ''' Friend fields are reachable from any code in the same assembly, not only from this
    ''' window. WithEvents wires each Handles clause when the field is assigned, so a field left
    ''' as Nothing raises no events to its handlers.
    ''' </summary>
    Friend WithEvents MainBorder As System.Windows.Controls.Border
    Friend WithEvents UC_MenuBar As ClsB_BaseUC.UCWPF_MenuBarGestione
    Friend WithEvents PanelKey As System.Windows.Controls.WrapPanel
    Friend WithEvents PanelAutoff As System.Windows.Controls.StackPanel
    Friend WithEvents TxtTarga As System.Windows.Controls.TextBox
    Friend WithEvents BtnGoTarga As System.Windows.Controls.Button
    Friend WithEvents TxtKM As System.Windows.Controls.TextBox
    Friend WithEvents ComboTipoOrdine As System.Windows.Controls.ComboBox
    Friend WithEvents ComboCausale As System.Windows.Controls.ComboBox
    Friend WithEvents LabelStato As System.Windows.Controls.TextBlock
    Friend WithEvents ComboStato As System.Windows.Controls.ComboBox
    Friend WithEvents UC_Documenti_CliFor1 As GarroNor.UCWPF_Documenti_CliFor
    Friend WithEvents TxtVsRif As System.Windows.Controls.TextBox
    Friend WithEvents PanelAmministratore As System.Windows.Controls.WrapPanel
    Friend WithEvents TxtOperatore As System.Windows.Controls.TextBox
    Friend WithEvents DateTimeDataUltMod As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents CheckBoxEvaso As System.Windows.Controls.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Controls.TabControl
    Friend WithEvents GridRighe As System.Windows.Controls.Grid
    Friend WithEvents UC_ListWiewRighe As ClsB_BaseUC.UCWPF_SuperListView
    Friend WithEvents PanelInsRighe As System.Windows.Controls.WrapPanel
    Friend WithEvents LinkTableCodArt As ClsB_BaseUC.UCWPF_LinkTable
    Friend WithEvents UC_Qta As GarroNor.UCWPF_Quantita
    Friend WithEvents UC_Prezzo As GarroNor.UCWPF_Prezzo
    Friend WithEvents TxtPercProvvAg As System.Windows.Controls.TextBox
    Friend WithEvents TxtPercProvvSub As System.Windows.Controls.TextBox
    Friend WithEvents UC_DataConsInsRighe As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents TxtLottoInsRighe As System.Windows.Controls.TextBox
    Friend WithEvents BtnInsertRow As System.Windows.Controls.Button
    Friend WithEvents UC_Documenti_DatiFatt1 As GarroNor.UCWPF_Documenti_DatiFatt
    ''' <summary>
    ''' These PA fields are plain TextBoxes except the date, so their text reaches other code
    ''' without any numeric or date parsing.
    ''' </summary>
    Friend WithEvents TextPA_ORDACQ_NUM As System.Windows.Controls.TextBox
    Friend WithEvents TextPA_ORDACQ_DATA As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents TextPA_NUMITEM As System.Windows.Controls.TextBox
    Friend WithEvents TextPA_COD_COMMESSA_CONVENZIONE As System.Windows.Controls.TextBox
    Friend WithEvents TextPA_CUP As System.Windows.Controls.TextBox
    Friend WithEvents TextPA_CIG As System.Windows.Controls.TextBox
    Friend WithEvents TextPA_Contratto As System.Windows.Controls.TextBox
    Friend WithEvents PanelDatiSped As System.Windows.Controls.StackPanel
    Friend WithEvents UC_Documenti_DatiSped1 As GarroNor.UCWPF_Documenti_DatiSped
    Friend WithEvents LinkTable_Magaz As ClsB_BaseUC.UCWPF_LinkTable
    Friend WithEvents UC_DataRCons As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents UC_DataEvasione As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents UC_Documenti_Jolly1 As GarroNor.UCWPF_Documenti_Jolly
    Friend WithEvents TxtNote As System.Windows.Controls.TextBox
    Friend WithEvents TxtNoteDoc As System.Windows.Controls.TextBox
    Friend WithEvents CheckBoxStNoteTesta As System.Windows.Controls.CheckBox

    Friend WithEvents CheckBoxStNoteCoda As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxNonStampareNoteRighe As System.Windows.Controls.CheckBox

    Friend WithEvents LabelModuloStampa As System.Windows.Controls.TextBlock
    Friend WithEvents ComboModuloStampa As System.Windows.Controls.ComboBox

    Friend WithEvents SuperTextNomeFileCliFor As ClsB_BaseUC.UCWPF_SuperText

    Friend WithEvents UC_MenuBarPopup As ClsB_BaseUC.UCWPF_MenuBarPopup

End Class
