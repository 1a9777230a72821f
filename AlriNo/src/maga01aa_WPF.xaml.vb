' Dialog for setting the substitute alternative article of the record in Riga, which the caller
' must assign before loading because AssociaControlli reads its members. The menu bar's save and
' exit events go to the OK and cancel handlers. The two fields are bound to the link table with
' IOMode_IO on load and with IOMode_O on save, and setting DialogResult closes the dialog.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo
Imports GarroNor.GeaForm
Public Class WarehouseAltArticleWindow

    Public Riga As MagaGDO_ArtAlt

    Private Sub MAGA01AA_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles MAGA01AA_WPF.Loaded
        GlobalF35.SetWindow(Me, "", True)

        UC_MenuBarPopup.SetControl(False, True, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        GarroNor.ALRINO.SetLinkTables(LinkTableCodAlt, GEA_SetLinkTable.Magaz, "Articolo Alternativo", "", True, True, False)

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
        ' Only the link table's code and description are bound, so this dialog has no separate
        ' text box.
        [Global].BindControl(Verso, Riga.CodAltSost, LinkTableCodAlt.TxtCod, 18, "", "")
        [Global].BindControl(Verso, Riga.CodAltSost_Desc, LinkTableCodAlt.TxtDesc, 50, "", "")
    End Sub

End Class
