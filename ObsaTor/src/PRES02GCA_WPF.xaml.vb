' Lets the user review and edit one day's attendance row held in Riga, which must be assigned
' before the window loads because the Loaded handler reads it at once. On load, the shift combos
' are filled, the row's values are pushed into the controls, and the original entry and exit times
' are kept as strings. The menu bar's save and exit events call the OK and cancel handlers. OK
' pulls the controls back into Riga, refreshes the string copies and flags manually changed times
' before closing with DialogResult True.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base.GlobalF35

Public Class AttendanceDayDialog


    '************************************************
    '* Dim
    '************************************************
    Public Riga As PresenzeGiornata_Cartellino
    ''' <summary>
    ''' Entry and exit times as strings, captured right after the Load binding; Save compares
    ''' against them to detect manual edits.
    ''' </summary>
    Private SalvaEnt As String
    Private SalvaUsc As String


    '************************************************
    '* Eventi
    '************************************************
    '
    'Carica Finestra
    '
    Private Sub MAGA01DB_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        'Setta Dimensioni Finestra
        ClsB_Base.GlobalF35.SetWindow(Me, "", True, True)

        'Setta Control
        UC_MenuBarPopup.SetControl(False, True, False)

        'Rimappa Btn
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        'Carica le Combo
        LormeTo.Gea.SetComboBox_Pres_Turni(ComboTurno)
        ' The assigned shift is shown but cannot be changed here; only the forced shift combo
        ' stays editable.
        ComboTurno.IsEnabled = False
        '
        LormeTo.Gea.SetComboBox_Pres_Turni(ComboTurnoForz)

        'Associa Controlli
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.Load)

        'Set Focus
        TimeEnt.Focus()

    End Sub
    '
    'Move Form
    '
    Private Sub PRES02GCA_WPF_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub
    '
    'Annulla
    '
    Private Sub btnCancel_Click()
        ' Setting DialogResult closes the modal window; the Save pass is skipped, so control
        ' values are not copied back into Riga.
        Me.DialogResult = False
    End Sub
    '
    'Memorizza
    '
    Private Sub btnOk_Click()

        'Legge i Dati
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.Save)

        'Wait
        ClsB_Base.Global.Wait(0.1F)

        'OK
        Me.DialogResult = True

    End Sub

    '*********************************************************************
    '* Leggo l'Orario selezionato dalla Finestra e lo memorizzo sulla Tab
    '*********************************************************************
    Sub AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode)

        '
        ClsB_Base.Global.BindControl(Direction, Riga.Ent, TimeEnt, 0, "", "")
        ClsB_Base.Global.BindControl(Direction, Riga.Usc, TimeUsc, 0, "", "")
        '
        ClsB_Base.Global.BindControl(Direction, Riga.Turno, ComboTurno, 3, "", "")
        '
        ClsB_Base.Global.BindControl(Direction, Riga.TaglioEnt_Forz, TimeEnt_Forzata, 0, "", "")
        ClsB_Base.Global.BindControl(Direction, Riga.TaglioUsc_Forz, TimeUsc_Forzata, 0, "", "")
        ClsB_Base.Global.BindControl(Direction, Riga.TurnoForz, ComboTurnoForz, 3, "", "")
        '
        ClsB_Base.Global.BindControl(Direction, Riga.IsReper, CheckBoxReperibilita, 0, "", "")

        '
        If Direction = ClsB_Base.Global.GlobalIOMode.Load Then
            SalvaEnt = ClsB_Base.Global.ConvOS(Riga.Ent)
            SalvaUsc = ClsB_Base.Global.ConvOS(Riga.Usc)
        End If
        '
        If Direction = ClsB_Base.Global.GlobalIOMode.Save Then
            Riga.Ent_S = ClsB_Base.Global.ConvOS(Riga.Ent)
            Riga.Usc_S = ClsB_Base.Global.ConvOS(Riga.Usc)
            ' If the entry string was 08:00 at load and 08:15 at save, Ent_ModMan becomes True; an
            ' unchanged time leaves the flag as it was rather than resetting it.
            If SalvaEnt <> Riga.Ent_S Then Riga.Ent_ModMan = True
            If SalvaUsc <> Riga.Usc_S Then Riga.Usc_ModMan = True
            '
            Riga.TaglioEnt_Forz_S = ClsB_Base.Global.ConvOS(Riga.TaglioEnt_Forz)
            Riga.TaglioUsc_Forz_S = ClsB_Base.Global.ConvOS(Riga.TaglioUsc_Forz)
            '
            Try
                'Turno
                ClsB_Base.Global.BindControl(Direction, Riga.TurnoForz_Desc, Convert.ToString(ComboTurnoForz.SelectedValue), 0, "", "")
                ' Convert.ToString gives an empty string when nothing is selected, while ToString
                ' on a null ComboTurno selection throws; the empty Catch then drops that
                ' description update without stopping the save.
                ClsB_Base.Global.BindControl(Direction, Riga.Turno_Desc, ComboTurno.SelectedValue.ToString, 0, "", "")
            Catch ex As Exception
            End Try
        End If
        '

    End Sub


End Class
