Partial Public Class SettingsWindow
    Inherits System.Windows.Window

    Friend WithEvents CheckEfattSDI_InserisciSempreCodArt As System.Windows.Controls.CheckBox
    Friend WithEvents CheckEfattSDI_NascondiSconti As System.Windows.Controls.CheckBox
    Friend WithEvents CheckEfattSDI_Raggruppa_NRighe_RifDDT As System.Windows.Controls.CheckBox
    Friend WithEvents CheckEFATT_InsertAllegatoPDF As System.Windows.Controls.CheckBox
    Friend WithEvents TxtEfattSDI_Intermediario_CodDest As System.Windows.Controls.TextBox
    Friend WithEvents TxtEfattSDI_Dir As System.Windows.Controls.TextBox
    Friend WithEvents CheckEfattSDI_Intermediario_Invia_Tramite As System.Windows.Controls.CheckBox
    Friend WithEvents TxtEfattSDI_Intermediario_RagioneSociale As System.Windows.Controls.TextBox
    Friend WithEvents TxtEfattSDI_Intermediario_PartitaIVA As System.Windows.Controls.TextBox
    Friend WithEvents TxtEfattSDI_Intermediario_Telefono As System.Windows.Controls.TextBox
    Friend WithEvents TxtEfattSDI_Intermediario_Email As System.Windows.Controls.TextBox
    Friend WithEvents TxtEfattSDI_UserName As System.Windows.Controls.TextBox
    Friend WithEvents TxtEfattSDI_Password As System.Windows.Controls.PasswordBox
    Friend WithEvents TxtPECxEFattura As System.Windows.Controls.TextBox
    Friend WithEvents LabelPasswordSito As System.Windows.Controls.TextBlock
    Friend WithEvents TxtApplWeb_Database As System.Windows.Controls.TextBox
    Friend WithEvents LabelUserNameSito As System.Windows.Controls.TextBlock
    Friend WithEvents TxtApplWeb_UserName As System.Windows.Controls.TextBox
    Friend WithEvents Panel_APPL_FTP_USERNAME As System.Windows.Controls.WrapPanel
    Friend WithEvents Txt_APPL_FTP_USERNAME As System.Windows.Controls.TextBox
    Friend WithEvents Txt_APPL_FTP_Password As System.Windows.Controls.PasswordBox
    Friend WithEvents Txt_APPL_FTP_GED_REMOTEFOLDER As System.Windows.Controls.TextBox
    Friend WithEvents ComboFaxServer As System.Windows.Controls.ComboBox
    Friend WithEvents Txt_Appl_Fax_Folder As System.Windows.Controls.TextBox
    Friend WithEvents Txt_Appl_Fax_Certificato_Sicurezza As System.Windows.Controls.TextBox
    Friend WithEvents ComboSMSServer As System.Windows.Controls.ComboBox
    Friend WithEvents Txt_SMS_URL As System.Windows.Controls.TextBox
    Friend WithEvents Txt_SMS_UID As System.Windows.Controls.TextBox
    Friend WithEvents Txt_SMS_PWD As System.Windows.Controls.PasswordBox
    Friend WithEvents Txt_SMS_Quality As System.Windows.Controls.TextBox
    Friend WithEvents BtnTestSMS As System.Windows.Controls.Button
    Friend WithEvents TxtGED_Dir As System.Windows.Controls.TextBox
    Friend WithEvents TxtCOMMONFILES_Dir As System.Windows.Controls.TextBox
    Friend WithEvents PanelImmagini_Dir As System.Windows.Controls.StackPanel
    Friend WithEvents TxtImmagini_Dir As System.Windows.Controls.TextBox
    Friend WithEvents TxtSchede_Dir As System.Windows.Controls.TextBox
    Friend WithEvents TxtImpExp_MagazVerticale As System.Windows.Controls.TextBox
    Friend WithEvents DateTime_DataProxBackup As ClsB_BaseUC.UCWPF_Date
    Friend WithEvents btnOk As System.Windows.Controls.Button
    Friend WithEvents btnCancel As System.Windows.Controls.Button
    Friend WithEvents LabelStato As System.Windows.Controls.Label
End Class
