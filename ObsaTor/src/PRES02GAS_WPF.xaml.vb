' Dialog for editing one absence row held in Riga: loading fills the absence combo and copies Riga
' into the controls, confirming copies the controls back into Riga and closes with DialogResult
' True, and cancelling closes with False without writing back.
Imports System.Windows
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_BaseUC.UC
Imports System.Data.SqlClient
Imports ClsB_BaseUC_Gruppi.Gru
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base.TipoGriglie
Imports ClsB_BaseUC.UCWPF_MenuBarPopup
Imports LormeTo.Gea

Public Class AbsenceWindow
    ''' <summary>
    ''' Must be assigned before the window is shown, since loading reads its fields and confirming
    ''' writes them.
    ''' </summary>
    Public Riga As PresenzeGiornata_Assenze

    ' ----------------- METODI MODULE PRIVATI -----------------

    Private Sub PRES02GAS_WPF_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        SetWindow(Me, "", True, True)
        UC_MenuBarPopup.SetControl(False, True, False)
        ' The popup bar's save and exit buttons drive the same handlers as OK and Cancel.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        SetComboBox_Pres_Assenze(ComboAssenza)

        AssociaControlli(GlobalIOMode.formDataToControls)

        ComboAssenza.Focus()
    End Sub

    Private Sub PRES02GAS_WPF_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        AssociaControlli(GlobalIOMode.ControlsToFormData)

        Wait(0.1F)

        Me.DialogResult = True
    End Sub

    ' ----------------- METODI MODULE PUBBLICI -----------------
    Public Sub AssociaControlli(Verso As GlobalIOMode)

        BindControl(Verso, Riga.Assenza, ComboAssenza, 4, "", "")

        BindControl(Verso, Riga.Minuti, TxtMinuti, 0, "", "")

        Try
            If Verso = GlobalIOMode.ControlsToFormData Then
                ' With no selection, SelectedValue is Nothing and ToString throws; the catch
                ' swallows it, so Assenza_Desc keeps its previous value.
                Riga.Assenza_Desc = ComboAssenza.SelectedValue.ToString
            End If
        Catch ex As Exception

        End Try

    End Sub

End Class
