Imports ClsB_Base
Imports LormeTo
Imports DorroVo
Imports GarroNor
Imports IxleTro
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports Microsoft.Office.Interop
Imports System.Data.SqlClient
Imports System.Windows


Partial Public Class AnagraficaWindow2
    Inherits System.Windows.Window

#Region " Finestra FOR Generica"

#Region "CheckBoxBolloInFatt"

    ''' <summary>
    ''' WithEvents lets any method of this class bind to these controls with a Handles clause.
    ''' Removing it, or renaming a field, breaks each such clause at compile time.
    ''' </summary>
    Friend WithEvents CheckBoxListPref As System.Windows.Controls.CheckBox
    Friend WithEvents SuperRadioButtonLingua As ClsB_BaseUC.UCWPF_RadioButton
    Friend WithEvents SuperRadioButtonRaggrDDT As ClsB_BaseUC.UCWPF_RadioButton
    Friend WithEvents TxtSPSCADAGO As System.Windows.Controls.TextBox
    Friend WithEvents TxtSPSCADDIC As System.Windows.Controls.TextBox
    Friend WithEvents CheckBoxBolloInFatt As System.Windows.Controls.CheckBox
    Friend WithEvents CheckIVASosp As System.Windows.Controls.CheckBox
    Friend WithEvents CheckIVAXCASSA_NO As System.Windows.Controls.CheckBox
    Friend WithEvents CheckEscludiDaSpesometro As System.Windows.Controls.CheckBox
#End Region

#End Region

#Region " Finestra FOR "

#Region "Tab di Fornitore"

#Region "Dati corrente"
    ''' <summary>
    ''' Friend fields can be reached from any code in this assembly, so a rename can affect callers
    ''' outside this class.
    ''' </summary>
    Friend WithEvents TabItem_DatiFornitore As System.Windows.Controls.TabItem
    Friend WithEvents TextListino As System.Windows.Controls.TextBox
#End Region

#Region "Dati secondari sul Fornitore"

#Region "Tab Contrattuali"

    Friend WithEvents ComboBoxPagam_F As System.Windows.Controls.ComboBox
    Friend WithEvents ComboDivisa_F As System.Windows.Controls.ComboBox
    Friend WithEvents ComboBoxContoCorrente_F As System.Windows.Controls.ComboBox
    Friend WithEvents ComboBoxVettore_F As System.Windows.Controls.ComboBox
    Friend WithEvents ComboBoxPorto_F As System.Windows.Controls.ComboBox
    Friend WithEvents ComboBoxResa_F As System.Windows.Controls.ComboBox
    Friend WithEvents TextSped_F As System.Windows.Controls.TextBox
    Friend WithEvents LinkTableContrAcq As ClsB_BaseUC.UCWPF_LinkTable
#End Region

#Region "Acquisti"
    Friend WithEvents ComboEsenz_F As System.Windows.Controls.ComboBox
    Friend WithEvents PanelValutazioni As System.Windows.Controls.StackPanel
    Friend WithEvents TextValutazioneFornitore As System.Windows.Controls.TextBox
    Friend WithEvents SuperRadioButtonMezzo_F As ClsB_BaseUC.UCWPF_RadioButton
    Friend WithEvents ChkFornServizi As System.Windows.Controls.CheckBox
    Friend WithEvents ChkIVAArrotMat As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' This is a separate field from CheckEscludiDaSpesometro, and each one refers to its own
    ''' control.
    ''' </summary>
    Friend WithEvents CheckEscludiDaSpesometro_F As System.Windows.Controls.CheckBox
#End Region

#End Region

#End Region

#Region "Tab dei Contatti del Fornitore"

#Region "Marketing"
    Friend WithEvents TabItem_Contatti As System.Windows.Controls.TabItem
    Friend WithEvents UC_ListWiewMarketing As ClsB_BaseUC.UCWPF_SuperListView



#End Region

#End Region

#Region "Indirizzi del Fornitore"
    Friend WithEvents TabItem_Indirizzi As System.Windows.Controls.TabItem
    Friend WithEvents UC_ListWiewIndAlt As ClsB_BaseUC.UCWPF_SuperListView
#End Region

#End Region

#Region "Pulsante OK della Finestra"

    ''' <summary>
    ''' Assigning another control to a WithEvents field moves its Handles-bound handlers from the
    ''' old control to the new one.
    ''' </summary>
    Friend WithEvents btnOk As System.Windows.Controls.Button
#End Region

#Region "Pulsante Cancel della Finestra"
    Friend WithEvents btnCancel As System.Windows.Controls.Button

#End Region

End Class
