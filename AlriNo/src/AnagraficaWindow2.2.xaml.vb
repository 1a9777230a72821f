Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi

Partial Public Class AnagraficaWindow2
    Inherits System.Windows.Window

End Class
