Option Strict On
Option Explicit On


Partial Public Class SettingsWindow
    Inherits System.Windows.Window
    
End Class
