Imports ClsB_Base
Imports LormeTo
Imports System.Windows
Imports System.Windows.Controls
Imports GarroNor
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports IxleTro


Partial Public Class InvoiceWindow
    Inherits Window

    ''' <summary>
    ''' WithEvents lets methods attach to these fields through Handles clauses. Assigning a new
    ''' object to one of these fields moves those handlers to that object, and assigning Nothing
    ''' detaches them.
    ''' </summary>
    Friend WithEvents FATT01_WPF As InvoiceWindow
    Friend WithEvents MainBorder As Border
    Friend WithEvents BtnGoTarga As Button
    Friend WithEvents TxtKM As TextBox
    Friend WithEvents CheckBoxNonStampareNoteRighe As CheckBox
    Friend WithEvents LabelModuloStampa As TextBlock
    Friend WithEvents PanelTotali As WrapPanel
End Class
