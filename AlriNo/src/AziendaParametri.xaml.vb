Partial Public Class SettingsWindow
    Inherits Global.System.Windows.Window

End Class
