Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports IxleTro
Imports ClsB_BaseUC_Gruppi
Imports GarroNor
Imports System.Array
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Xps.Packaging
Imports System.Printing

Partial Public Class DdtDocumentWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Protected rather than Private, so a derived window can read and change this flag too.
    ''' </summary>
    Protected DataGridEvent_Enabled As Boolean = False

    Private IsInsert As Boolean
    Private PagamChanged_Enabled As Boolean = False

    ''' <summary>
    ''' Unlike the other two enable flags in this class, this one starts True.
    ''' </summary>
    Private ValorizzaTotaliFattura_Enabled As Boolean = True

    Public TIPO_FORM As String = ""

    Private Desc_Form As String = "Gestione Documenti di Trasporto"

    ''' <summary>
    ''' Flag Aiuto Utente
    ''' </summary>
    Private bVisualizzatoAiutoNuovoUtente As Boolean = False
    ''' <summary>
    ''' Integer field, starting at 0 when the window is created.
    ''' </summary>
    Private AssociaControlli_Read_NRighe As Integer = 0

    Private wMA_CodArt As String = ""
    Private wMA_DescrArt As String = ""
    ''' <summary>
    ''' Single keeps only about seven significant digits, so a quantity such as 1234567.89 is held
    ''' as 1234568.
    ''' </summary>
    Private wMA_Qta As Single = 1

    ''' <summary>
    ''' The three signatures stay Nothing until assigned, so code that reads them must allow for a
    ''' missing signature.
    ''' </summary>
    Private FirmaCompilatore As Byte() = Nothing
    Private FirmaConducente As Byte() = Nothing
    Private FirmaDestinatario As Byte() = Nothing

    Private wPrezzoLetto As Double = 0

    Friend WithEvents DDT01_WPF As DdtDocumentWindow
    Friend WithEvents MainBorder As System.Windows.Controls.Border
    Friend WithEvents UC_MenuBar As ClsB_BaseUC.UCWPF_MenuBarGestione
    Friend WithEvents PanelKey As System.Windows.Controls.WrapPanel
    Friend WithEvents UC_NumDoc As NumDocPanel
    Friend WithEvents LinkTable_Magaz As ClsB_BaseUC.UCWPF_LinkTable
    Friend WithEvents PanelSegueFattura As System.Windows.Controls.StackPanel
    Friend WithEvents PanelAmministratore As System.Windows.Controls.StackPanel
    Friend WithEvents TxtRifMovMag As System.Windows.Controls.TextBox
    Friend WithEvents TxtOperatore As System.Windows.Controls.TextBox
    Friend WithEvents DateTimeDataUltMod As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents BtnGoMovMag As System.Windows.Controls.Button
    Friend WithEvents TabControl1 As System.Windows.Controls.TabControl
    Friend WithEvents GridRighe As System.Windows.Controls.Grid
    Friend WithEvents PanelInsRighe As System.Windows.Controls.WrapPanel
    Friend WithEvents LinkTableCodArt As ClsB_BaseUC.UCWPF_LinkTable
    Friend WithEvents UC_Qta As GarroNor.UCWPF_Quantita
    Friend WithEvents UC_Prezzo As GarroNor.UCWPF_Prezzo
    Friend WithEvents TxtPercProvvAg As System.Windows.Controls.TextBox
    Friend WithEvents TxtPercProvvSub As System.Windows.Controls.TextBox
    Friend WithEvents TxtLottoInsRighe As System.Windows.Controls.TextBox
    Friend WithEvents BtnInsertRow As System.Windows.Controls.Button
    Friend WithEvents TabSpedizione As System.Windows.Controls.TabItem
    Friend WithEvents LabelDipendente As System.Windows.Controls.TextBlock
    Friend WithEvents ComboDipendente As System.Windows.Controls.ComboBox
    Friend WithEvents LabelVsRif As System.Windows.Controls.TextBlock
    Friend WithEvents TxtVsRif As System.Windows.Controls.TextBox
    Friend WithEvents LabelDataOraTrasp As System.Windows.Controls.TextBlock
    Friend WithEvents DateTimePicker_OraInizTrasp As ClsB_BaseUC_Gruppi.UCWPF_DateTime
    Friend WithEvents TextDurata As System.Windows.Controls.TextBox
    Friend WithEvents BtnExpCalendar As System.Windows.Controls.Button
    Friend WithEvents PanelDatiSped As System.Windows.Controls.StackPanel
    Friend WithEvents TextTrasp_Committente As System.Windows.Controls.TextBox
    Friend WithEvents TextTrasp_Caricatore As System.Windows.Controls.TextBox
    Friend WithEvents TextTrasp_ProprietarioMerce As System.Windows.Controls.TextBox
    Friend WithEvents TextTrasp_Conducente As System.Windows.Controls.TextBox
    Friend WithEvents TextTrasp_Compilatore As System.Windows.Controls.TextBox
    Friend WithEvents TextTrasp_LuogoData_Compilazione As System.Windows.Controls.TextBox
    Friend WithEvents UC_Documenti_Jolly1 As GarroNor.UCWPF_Documenti_Jolly
    Friend WithEvents LabelNote As System.Windows.Controls.TextBlock
    Friend WithEvents TxtNote As System.Windows.Controls.TextBox
    Friend WithEvents TxtNoteDoc As System.Windows.Controls.TextBox
    Friend WithEvents CheckBoxStNoteTesta As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxStNoteCoda As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxNonStampareNoteRighe As System.Windows.Controls.CheckBox
    Friend WithEvents LabelModuloStampa As System.Windows.Controls.TextBlock
    Friend WithEvents ComboModuloStampa As System.Windows.Controls.ComboBox
    Friend WithEvents UC_MenuBarPopup As ClsB_BaseUC.UCWPF_MenuBarPopup

    ''' <summary>
    ''' InitializeComponent runs before KeyID and IsInsert are assigned, so any handler fired while
    ''' the XAML loads still sees KeyID as 0 and IsInsert as False.
    ''' </summary>
    Public Sub New(ByVal iKeyID As Long, ByVal iIsInsert As Boolean)
        InitializeComponent()
        KeyID = iKeyID
        IsInsert = iIsInsert
    End Sub

End Class
