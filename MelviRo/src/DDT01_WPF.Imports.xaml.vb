Imports ClsB_Base.MyStringRes
Imports ClsB_Base.Constants
Imports ClsB_Base.B_BuilderDB
Imports ClsB_Base.B_TBL
Imports ClsB_Base.B_UTIL_FILE
Imports ClsB_Base.B_UTIL
Imports ClsB_Base.B_VALIDAZ
Imports ClsB_Base.B_GEAdb
Imports ClsB_Base.B_Variant
Imports ClsB_BaseUC
Imports GarroNor

Partial Class DdtDocumentWindow
    Inherits System.Windows.Window

End Class
