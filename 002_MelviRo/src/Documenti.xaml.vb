Partial Public Class InvoiceWindow
    Inherits System.Windows.Window

    '''<summary>
    '''BtnGoMovCont control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents BtnGoMovCont As Global.System.Windows.Controls.Button

    '''<summary>
    '''BtnGoMovMag control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents BtnGoMovMag As Global.System.Windows.Controls.Button

    '''<summary>
    '''TabControl1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TabControl1 As Global.System.Windows.Controls.TabControl

    '''<summary>
    '''GridRighe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents GridRighe As Global.System.Windows.Controls.Grid

    '''<summary>
    '''TxtVsRif control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TxtVsRif As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''PanelRitAcc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents PanelRitAcc As Global.System.Windows.Controls.StackPanel

    '''<summary>
    '''PanelRitCassaProf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents PanelRitCassaProf As Global.System.Windows.Controls.StackPanel

    '''<summary>
    '''CheckBoxFattServizi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxFattServizi As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''PanelFattServizio control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents PanelFattServizio As Global.System.Windows.Controls.StackPanel

    '''<summary>
    '''CheckBoxFattNoleggio control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxFattNoleggio As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''CheckBoxFattTurismo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxFattTurismo As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''TextPA_ORDACQ_NUM control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextPA_ORDACQ_NUM As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextPA_ORDACQ_DATA control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextPA_ORDACQ_DATA As Global.ClsB_BaseUC.UCWPF_Date

    '''<summary>
    '''TextPA_NUMITEM control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextPA_NUMITEM As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextPA_COD_COMMESSA_CONVENZIONE control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextPA_COD_COMMESSA_CONVENZIONE As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextPA_CUP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextPA_CUP As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextPA_CIG control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextPA_CIG As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextPA_Contratto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextPA_Contratto As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''TextFattureCollegate_Numero control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextFattureCollegate_Numero As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''DateTimeDataFattureCollegate_Data control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents DateTimeDataFattureCollegate_Data As Global.ClsB_BaseUC.UCWPF_Date

    '''<summary>
    '''CheckBoxSpesometroAggiungi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxSpesometroAggiungi As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''CheckBoxSpesometroTogli control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxSpesometroTogli As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''DateTimeDataComp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents DateTimeDataComp As Global.ClsB_BaseUC.UCWPF_Date

    '''<summary>
    '''DateTimeDataLiqIVA control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents DateTimeDataLiqIVA As Global.ClsB_BaseUC.UCWPF_Date

    '''<summary>
    '''BtnInsCodiceMAV control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents BtnInsCodiceMAV As Global.System.Windows.Controls.Button

    '''<summary>
    '''TxtSpBolli control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TxtSpBolli As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''DateTimePicker_OraInizTrasp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents DateTimePicker_OraInizTrasp As Global.ClsB_BaseUC_Gruppi.UCWPF_DateTime

    '''<summary>
    '''TabAltriDati control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TabAltriDati As Global.System.Windows.Controls.TabItem

    '''<summary>
    '''TxtNoteDoc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TxtNoteDoc As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''CheckBoxStNoteTesta control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxStNoteTesta As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''CheckBoxStNoteCoda control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxStNoteCoda As Global.System.Windows.Controls.CheckBox

End Class
