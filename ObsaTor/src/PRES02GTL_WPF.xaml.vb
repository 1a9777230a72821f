' A dialog edits one work-time row held in Riga: on load it copies the row's entry, exit, project
' and description into the controls and keeps text copies of entry and exit. On OK it writes the
' controls back into Riga and flags entry or exit as manually changed when their text differs.
Imports System.Windows
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo
Imports GarroNor

Partial Public Class TimeEntryWindow
    ''' <summary>
    ''' The caller must assign Riga before showing the window, because Loaded binds its fields
    ''' immediately.
    ''' </summary>
    Public Riga As PresenzeGiornata_TempiLav
    Dim SalvaEnt As String
    Dim SalvaUsc As String

    Private Sub PRES02GTL_WPF_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "", True, True)
        UC_MenuBarPopup.SetControl(False, True, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click
        Form.DoEvents()
        ' The project list is filled before AssociaControlli binds Riga.Progetto to the combo.
        Gea.SetComboBox_Progetto(ComboProgetto)
        Form.DoEvents()
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.Input)
        TimeEnt.Focus()
    End Sub

    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        AssociaControlli(GlobalIOMode.Output)
        Wait(0.1)
        ' True tells the caller that Riga now holds the edited values.
        DialogResult = True
    End Sub

    Sub AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode)
        ClsB_Base.Global.BindControl(Direction, Riga.Ent, TimeEnt, 0, "", "")
        ClsB_Base.Global.BindControl(Direction, Riga.Usc, TimeUsc, 0, "", "")
        ClsB_Base.Global.BindControl(Direction, Riga.Progetto, ComboProgetto, 10, "", "")
        ClsB_Base.Global.BindControl(Direction, Riga.DescrAtt, TxtDescri, 50, "", "")

        '****per gestire modifiche manuali
        If Direction = 1 Then
            SalvaEnt = ClsB_Base.Global.ConvOS(Riga.Ent)
            SalvaUsc = ClsB_Base.Global.ConvOS(Riga.Usc)
        End If
        If Direction = 2 Then
            Riga.Ent_S = ClsB_Base.Global.ConvOS(Riga.Ent)
            Riga.Usc_S = ClsB_Base.Global.ConvOS(Riga.Usc)
            ' These flags are only ever set here, never cleared, so a flag from an earlier edit
            ' stays True.
            If SalvaEnt <> Riga.Ent_S Then Riga.Ent_ModMan = True
            If SalvaUsc <> Riga.Usc_S Then Riga.Usc_ModMan = True
        End If

    End Sub
    Private Sub PRES02GTL_WPF_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub

End Class
