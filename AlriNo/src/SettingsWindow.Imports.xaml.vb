Imports System.Data.SqlClient

Imports Microsoft
Imports System.Drawing.Color

Imports LormeTo.ClsGlobal


Partial Public Class SettingsWindow

    Inherits System.Windows.Window

End Class
