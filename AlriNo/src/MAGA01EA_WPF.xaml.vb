' Shows the row held in Riga in a dialog: loading binds its fields to the controls in Edit mode,
' and the menu bar's save binds them in Save mode and closes with a true result, while exit closes
' with false. Riga must be set before loading.
#Region "Imports"

Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBGlobal
Imports ClsB_BaseUC

#End Region

Partial Public Class ProductEditWindow

#Region "Common"

    Public Riga As LormeTo.MagaGDO_EanAlt

    Private Sub MAGA01EA_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MAGA01EA_WPF.Loaded
        SetWindow(Me)
        UC_MenuBarPopup.SetControl(False, True, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click
        AssociaControlli(GlobalIOMode.Edit)

        TxtCod.Focus()
    End Sub

    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        AssociaControlli(GlobalIOMode.Save)

        ClsB_Base.Global.Wait(0.1)

        DialogResult = True
    End Sub

    ''' <summary>
    ''' Load and save both use these four field-control pairs, so a new field needs one line here.
    ''' </summary>
    Public Sub AssociaControlli(Verso As GlobalIOMode)
        BindControl(Verso, Riga.CodEan, TxtCod)
        BindControl(Verso, Riga.PrezzoVenditaCassa, TxtPrezzo)
        BindControl(Verso, Riga.Pezzi, TxtPezziXCartone)
        BindControl(Verso, Riga.InvioACassa, ChkInvioCassa)
    End Sub

#End Region

End Class
