Imports ClsB_Base
Imports ClsB_BaseUC
Partial Public Class OrderLineWindow

End Class
