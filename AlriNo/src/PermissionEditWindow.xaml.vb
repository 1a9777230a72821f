Imports System.Windows.Controls
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_BaseUC.UCWPF_MenuBarPopup
Imports System.Data.DataTableExtensions

Public Class PermissionEditWindow

    Public Riga As LormeTo.ProfiliUtente_Riga

#Region "FormOverrides"

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Riga must be assigned before the window loads, because AssociaControlli reads its fields
    ''' here and again on save.
    ''' </summary>
    Private Sub USER03DT_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me)

        UC_MenuBarPopup.SetControl()

        ' The menu bar's save and exit events are routed to the OK and Cancel handlers, so the
        ' toolbar is the only way this window reports a result.
        AddHandler UC_MenuBarPopup.FSave, AddressOf Me.btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf Me.btnCancel_Click

        AssociaControlli(GlobalIOMode.LoadControl)

        TxtNome.Focus()
    End Sub

    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub

    ''' <summary>
    ''' The controls are written back into Riga before closing, so the caller reads the edited
    ''' values from Riga after ShowDialog returns True.
    ''' </summary>
    Private Sub btnOk_Click()
        AssociaControlli(GlobalIOMode.SaveControl)

        ' The warning only informs the user; the permission is still saved with logging enabled.
        If CheckBoxLog.IsChecked Then
            If APPLICATION_LOG_ENABLED = False Then Messaggio("Per potere tracciare i log si deve attivare questa opzione anche in 'Configurazioni'")
        End If

        DialogResult = True

    End Sub

    ''' <summary>
    ''' One field-to-control mapping serves both loading and saving, chosen by Direction, so a field
    ''' added here is handled both ways.
    ''' </summary>
    Sub AssociaControlli(ByVal Direction As GlobalIOMode)
        BindControl(Direction, Riga.AN_FORMNAME, TxtNome, 10, "", "AN_FORMNAME")
        BindControl(Direction, Riga.AN_FORMMOD, TextMod, 3, "", "AN_FORMMOD")
        BindControl(Direction, Riga.AN_LETTURA, CheckBoxLettura, 0, "", "AN_LETTURA")
        BindControl(Direction, Riga.AN_SCRITTURA, CheckBoxScrittura, 0, "", "AN_SCRITTURA")
        BindControl(Direction, Riga.AN_LOG, CheckBoxLog, 0, "", "AN_LOG")

    End Sub


#End Region


End Class
