' Window for editing one Conti_RipXCDC row held in Riga: on load it runs AssociaControlli with
' GlobalIOMode.Input, and on save it runs it with GlobalIOMode.Output before closing with
' DialogResult True.
Imports ClsB_Base
Imports System.Windows
Imports ClsB_Base.Global
Imports LormeTo

Public Class CONT01CD_WPF

    ''' <summary>
    ''' The caller must set this before the window loads, because the Loaded handler reads
    ''' Riga.DALRIVIK and Riga.Perc, and Nothing here would throw.
    ''' </summary>
    Public Riga As LormeTo.Conti_RipXCDC

    Private Sub FATT01DT_WPF_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles FATT01DT_WPF.Loaded
        Global.ClsB_Base.GlobalF35.SetWindow(Me, "",True,True)
        UC_MenuBarPopup.SetControl(False, True, False)
        ' The menu bar's save and exit events run the same handlers as the OK and Cancel actions.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        Gea.SetComboBox_DALRIVIK(ComboDALRIVIK)

        AssociaControlli(GlobalIOMode.Input)

        ComboDALRIVIK.Focus()

    End Sub

    Private Sub btnCancel_Click()
        MyClass.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        ' The Output pass must come before DialogResult is set, because setting DialogResult on a
        ' dialog closes it.
        AssociaControlli(GlobalIOMode.Output)
        Wait(0.1)
        MyClass.DialogResult = True
    End Sub

    ''' <summary>
    ''' Both directions use the same two bindings, so adding a field here covers both loading and
    ''' saving.
    ''' </summary>
    Public Sub AssociaControlli(ByVal Verso As GlobalIOMode)
        BindControl(Verso, Riga.DALRIVIK, ComboDALRIVIK, 5, "", "")
        BindControl(Verso, Riga.Perc, TxtPercDALRIVIK, 0, "", "")
    End Sub


End Class
