Imports System.Windows.Controls
Imports LormeTo
Imports ClsB_Base

''' <summary>
''' Logica di interazione per Rent02Prezzi.xaml
''' </summary>
Partial Public Class RentPriceDialog

    ''' <summary>
    ''' Must be set before the window loads, because Loaded reads its fields at once.
    ''' </summary>
    Public Riga As RentObj_Prezzi

    Private Sub RENT02PR_WPF_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        GlobalF35.SetWindow(Me, "", True, True)
        UC_MenuBarPopup.SetControl(False, True, False)

        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        ' Exit closes with DialogResult False and leaves Riga untouched.
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        AssociaControlli(GlobalIOMode.vtc)

        UC_DaData.Focus()
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        AssociaControlli(GlobalIOMode.vtr)

        Wait(0.1F)
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' Verso goes unchanged to BindControl for all five field and control pairs.
    ''' </summary>
    Public Sub AssociaControlli(ByVal Verso As GlobalIOMode)
        BindControl(Verso, Riga.DaData, UC_DaData, 0, "", "")
        BindControl(Verso, Riga.AData, UC_AData, 0, "", "")
        BindControl(Verso, Riga.Prezzo, TxtPrezzo, 0, "", "")
        BindControl(Verso, Riga.Sconto, TxtSconto, 0, "", "")
        BindControl(Verso, Riga.Aumento, TxtAumento, 0, "", "")

    End Sub
End Class
