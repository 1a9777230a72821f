Partial Public Class SettingsWindow
    Inherits System.Windows.Window

End Class
