' Dialog for editing one alternative-code record held in Riga, which the caller must set before
' the window loads because AssociaControlli reads its members. On load, the menu bar's save and
' exit events go to the OK and cancel handlers, and the record's fields are bound to the controls
' with IOMode_IO. Saving binds them again with IOMode_O, then sets DialogResult to True, which
' ends the caller's ShowDialog.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo
Imports GarroNor.GeaForm
Imports System.Windows.Controls

Public Class ArticleCodeAltWindow
    Public Riga As Anag_CodAlt


    Private Sub ANAG01CA_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles ANAG01CA_WPF.Loaded
        GlobalF35.SetWindow(Me, "", True)
        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBarPopup.SetControl(False, True, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        GarroNor.ALRINO.SetLinkTables(LinkTableCodAlt, GEA_SetLinkTable.Magaz, "", "", True, True, False)

        AssociaControlli(GlobalIOMode.IOMode_IO)

        LinkTableCodAlt.Focus()
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        AssociaControlli(GlobalIOMode.IOMode_O)
        [Global].Wait(0.1)
        Me.DialogResult = True
    End Sub

    Sub AssociaControlli(ByVal Verso As GlobalIOMode)
        ' Loading and saving both use this same list of field-control pairs, so a new field needs
        ' one line here.
        [Global].BindControl(Verso, Riga.CodBase, LinkTableCodAlt.TxtCod, 18, "", "")
        [Global].BindControl(Verso, Riga.CodBase_Desc, LinkTableCodAlt.TxtDesc, 50, "", "")

        [Global].BindControl(Verso, Riga.CodAlt, TxtCodAlt, 100, "", "")
    End Sub

    Private Sub ANAG01CA_WPF_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' Pressing the left button anywhere on the window lets the user drag it.
        Me.DragMove()
    End Sub



End Class
