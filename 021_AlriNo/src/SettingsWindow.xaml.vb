Imports ClsB_Base, LormeTo, ClsB_BaseUC
Imports System.Windows.Threading


Partial Public Class SettingsWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' This field has the window's own type and is declared WithEvents. A Handles clause that names
    ''' it reacts only to the instance currently held in the field. While the field is Nothing,
    ''' those handlers never run. Assigning a new instance detaches the handlers from the old one.
    ''' </summary>
    Friend WithEvents UTIL02_WPF As SettingsWindow


End Class
