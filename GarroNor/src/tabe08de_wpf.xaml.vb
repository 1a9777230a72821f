' Lets the user edit the description of the size/colour row held in Riga through the TxtDescri
' box. On load the value is copied into the box, and OK copies it back before closing with
' DialogResult True. Riga must be assigned before the window loads.
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base

Public Class DescriptionWindow

    Public Riga As LormeTo.TaglieColori_Riga
    Private Sub TABE08DE_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        GlobalF35.SetWindow(Me, "", True)

        UC_MenuBarPopup.SetControl(False, True, False)

        AddHandler UC_MenuBarPopup.FSave, AddressOf Me.btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf Me.btnCancel_Click

        AssociaControlli(ClsB_Base.Global.GlobalIOMode.LoadFromFile)
        TxtDescri.Focus()
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub


    Private Sub btnOk_Click()
        ' Writing back first means the caller sees the edited Descri once ShowDialog returns True.
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.SaveToFile)
        ClsB_Base.Global.Wait(0.1)
        Me.DialogResult = True
    End Sub


    Public Sub AssociaControlli(ByVal Verso As ClsB_Base.Global.GlobalIOMode)
        ClsB_Base.Global.BindControl(Verso, Riga.Descri, Me.TxtDescri, 20, "", "")

    End Sub

End Class
