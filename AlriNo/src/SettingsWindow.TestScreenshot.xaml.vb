' Prepares the settings window for a screenshot test by giving it a light background, binding its
' colour, bold-font, tooltip and shadow settings to their controls, then styling the window with a
' temporary black foreground when none is set.
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35

Partial Public Class SettingsWindow
    Inherits Global.System.Windows.Window

    Public Sub TestScreenshot()

        ' Leaves the window untouched unless screenshot testing is enabled.
        If TestScreenshot_Enabled = False Then Exit Sub

        ' --- PER AVERE LO SFONDO CHIARO DI QUEST FINESTRA E DEI CONTROLLI
        MainBorder.Background = Wpf_SetWindow_Recursive_BorderBackground_FromResource

        Call BindControl(GlobalIOMode.UControls, GBL_WINDOW_BACKGROUND_COLOR, ComboWindowBackGroundColor, 0, "", "")
        Call BindControl(GlobalIOMode.UControls, GBL_WINDOW_FOREGROUND_COLOR, ComboWindowForeGroundColor, 0, "", "")
        ' Records whether an empty foreground colour was swapped for "Black" just for the
        ' SetWindow call, so the empty value can be put back.
        Dim Restore_GBL_WINDOW_FOREGROUND_COLOR As Boolean = False
        If GBL_WINDOW_FOREGROUND_COLOR = "" Then
            GBL_WINDOW_FOREGROUND_COLOR = "Black"
            Restore_GBL_WINDOW_FOREGROUND_COLOR = True
        End If

        ' --- FONT BOLD
        Call BindControl(GlobalIOMode.UControls, GBL_FONT_BOLD, CheckBoxFontBold, 0, "", "")
        Call BindControl(GlobalIOMode.UControls, GBL_MSG_TOOLTIP_SHOW, CheckGBL_MSG_TOOLTIP_SHOW, 0, "", "")
        ' --- 2018-08-05 SHADOW ENABLE WINDOWS
        Call BindControl(GlobalIOMode.UControls, GBL_WPF_SHADOW_ENABLED, CheckBoxShadowEnabled, 0, "", "")

        Call SetWindow(Me, "", True, True)
        ' Restores the empty foreground setting so the temporary black does not persist globally.
        If Restore_GBL_WINDOW_FOREGROUND_COLOR = True Then GBL_WINDOW_FOREGROUND_COLOR = ""

    End Sub

End Class
