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
End Class
