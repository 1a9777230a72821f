' Dialog for editing one processing-cycle row held in Riga. On load it sets up the window and menu
' bar, fills the variant and CDL combos and the subcontractor link table, binds Riga into the
' controls, and computes the cost. Editing the working time or changing the CDL recomputes the
' total. Save, from the menu bar or the OK button, binds the controls back into Riga, including
' the cost and the combo descriptions, and closes with DialogResult True. Cancel closes with
' False.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports GarroNor.ALRINO

Partial Public Class CicliLavorazioneWindow

#Region "Main"
    ''' <summary>
    ''' The caller must assign this row before the window loads, because Loaded and the save path
    ''' both read it.
    ''' </summary>
    Public Riga As LormeTo.Maga_CicliLavorazione

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Load functions"
    Private Sub MAGA01CL_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles MAGA01CL_WPF.Loaded
        Call ClsB_Base.GlobalF35.SetWindow(Me, "", True, True)

        'inizializza il menubar
        Me.UC_MenuBarPopup.SetControl(False, True, False)

        'registra le funzioni del menu per salvare e uscire
        AddHandler Me.UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        ' The menu bar's save and exit commands use the same handlers as the OK and Cancel
        ' buttons.
        AddHandler Me.UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        LormeTo.Gea.SetComboBox_Variante(ComboVariante)
        LormeTo.Gea.SetComboBox_DALRIVIK(ComboCDL)

        Call GarroNor.ALRINO.SetLinkTables(Me.LinkTablePPROD_Terzista, LormeTo.GEA_SetLinkTable.Anag, "Terzista", "", True, True, False)

        Me.TxtTipoCalc.IsEnabled = False
        ' The fields are bound before the cost is computed. Setting TxtTempoLav and ComboCDL can
        ' also fire their change handlers, which compute the cost as well.
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.BindControlToField)
        ' This call makes the total match the loaded time and CDL, even if no change event fired
        ' during binding.
        CalcolaCosto()

        ComboVariante.Focus()

    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' DialogResult True closes the dialog, so the row must be updated before it is set.
    ''' </summary>
    Private Sub btnOk_Click()
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.BindFieldToControl)
        ClsB_Base.Global.Wait(0.1)
        Me.DialogResult = True
    End Sub

    Public Sub AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode)

        Call ClsB_Base.Global.BindControl(Direction, Riga.Variante, Me.ComboVariante, 4, "", "")
        Call ClsB_Base.Global.BindControl(Direction, Riga.CDL, Me.ComboCDL, 5, "", "")
        Call ClsB_Base.Global.BindControl(Direction, Riga.TLav, Me.TxtTempoLav, 0, "", "")
        Call ClsB_Base.Global.BindControl(Direction, Riga.TipoCalc, Me.TxtTipoCalc, 0, "", "")
        Call ClsB_Base.Global.BindControl(Direction, Riga.PPROD_Terzista, Me.LinkTablePPROD_Terzista, 5, "", "")
        Call ClsB_Base.Global.BindControl(Direction, Riga.ggProdCiclo, Me.TxtGGProd, 0, "", "")

        ' These bindings run only when saving. The cost is taken from the displayed total. Any
        ' exception in this block is caught and ignored, so closing goes ahead.
        Try
            If Direction = ClsB_Base.Global.GlobalIOMode.BindFieldToControl Then

                Call ClsB_Base.Global.BindControl(Direction, Riga.Costo, Me.TxtTotale, 0, "", "")

                '-----------------------------------------------------------------------------------------------
                '### CONTROLLO DEL BIND DEL CONTROLLO GLOBALE ###
                '-----------------------------------------------------------------------------------------------
                'bind controllo globale [Combo con i testi della DESCRIZIONE]
                Call ClsB_Base.Global.BindControl(Direction, Riga.Variante_Desc, Me.ComboVariante.SelectedValue, 50, "", "")

                'bind controllo globale [Combo con i testi della DESCRIZIONE]
                Call ClsB_Base.Global.BindControl(Direction, Riga.CDL_Desc, Me.ComboCDL.SelectedValue, 50, "", "")
                '-----------------------------------------------------------------------------------------------
                '### CONTROLLO DEL BIND DEL CONTROLLO GLOBALE ###
                '-----------------------------------------------------------------------------------------------

            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub TxtTempoLav_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TxtTempoLav.TextChanged
        CalcolaCosto()
    End Sub

    Sub CalcolaCosto()
        ' The cost per minute comes from the record of the selected CDL.
        Dim Dalrivik As LormeTo.DALRIVIK = LormeTo.Gea.GetDALRIVIK(ClsB_Base.Form.GetComboBox_Value(Me.ComboCDL, True))

        ' Cost is cost per minute times working time, rounded with 0.01 as the step; for example,
        ' 0.75 × 20 gives 15.
        Dim Importo As Double = ClsB_Base.Global.Arrotonda(Dalrivik.CostoMinuto * ClsB_Base.Global.Conv(Me.TxtTempoLav.Text, VariantType.Single, ""), 0.01, False)
        Me.TxtTotale.Text = ClsB_Base.Global.Conv(ClsB_Base.Global.ConvNSFormat(Importo, 2, 0, True, True, False, False), VariantType.String, "")
        Me.TxtTotale_Divisa.Text = LormeTo.Gea.GBL_EURO
    End Sub

    Private Sub ComboCDL_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboCDL.SelectionChanged
        CalcolaCosto()
    End Sub

    ''' <summary>
    ''' Pressing the left mouse button anywhere on the window lets the user drag it.
    ''' </summary>
    Private Sub MAGA01CL_WPF_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        DragMove()
    End Sub

#End Region


End Class
