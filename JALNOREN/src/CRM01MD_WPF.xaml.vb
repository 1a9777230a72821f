' Dialog for editing a date and a time. Loaded copies the public DataApp and OraApp into the
' controls, and save copies them back before setting DialogResult to True, so callers set both
' fields before showing the window and read them after a True result.
Imports System.Windows.Forms
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Windows
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls

Public Class DateTimeEntryWindow
    Public DataApp As Date = Now.Date
    Public OraApp As String = ""

    Private Sub CRM01MD_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Call SetWindow(Me, "", True, True)
        UC_MenuBarPopup.SetControl(False, True, False)

        ' The menu bar's save and exit events reuse the button handlers, so both paths end by
        ' setting DialogResult.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        Call AssociaControlli(ClsB_Base.Global.GlobalIOMode.Visualizza)
        UC_DataApp.Focus()

    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False

    End Sub

    Private Sub btnOk_Click()
        AssociaControlli(GlobalIOMode.Modifica)
        ClsB_Base.Global.Wait(0.1)
        Me.DialogResult = True

    End Sub



    Public Sub AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode)
        ClsB_Base.Global.BindControl(Direction, DataApp, UC_DataApp, 0, "", "")
        ' The Visualizza direction fills the controls from the fields, and every other direction
        ' reads the controls into the fields. OraApp stays a string, converted by ConvSO and
        ' ConvOS.
        If Direction = ClsB_Base.Global.GlobalIOMode.Visualizza Then
            UC_OraApp.DateTimeValue = ClsB_Base.Global.ConvSO(OraApp)
        Else
            OraApp = ClsB_Base.Global.ConvOS(UC_OraApp.DateTimeValue)
        End If

    End Sub

End Class
