Imports LormeTo
Imports ClsB_Base
Imports ClsB_BaseUC
Imports System.Data
Imports System.Windows.Input

Class AgentEarningsWindow
    Dim Tipo_Estrazione As String = ""

    Public Sub New()
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        UC_MenuBar.Loading_HideControls()
    End Sub

    Private Sub BUDG13_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'REM Se F35 è VERO apre la Windows in Modalità GRID, altrimenti lascia il setting del programmatore
        ClsB_Base.GlobalF35.SetWindow(Me, "Maturato Agenti", True, True)

        REM Inizializzo la WPF ( è stata istanziata nella Maschera Creata da @ )
        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        REM Aggancio l'evento
        AddHandler UC_MenuBar.FGo, AddressOf RefreshList
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        ' Default start is day 1 of the current month; the text is built day first, as "01/", then
        ' month, then year.
        DateTimeDaDataEstr.DateValue = CDate(ClsB_Base.[Global].Conv("01/" & Now.Month & "/" & Now.Year, VariantType.Date, ""))
        ' Default end is month 12 of 2099, so by default only the start date limits the range.
        DateTimeADataEstr.DateValue = ClsB_Base.[Global].UltimoDelMese(12, 2099)

        LormeTo.Gea.SetComboBox_CliFor(ComboAgente, LormeTo.Gea.GetGBL_LISTE_TIPOLOGIAANAG_AGENTE(), 0)
        GarroNor.ALRINO.SetLinkTables(LinkTableCliFor, LormeTo.GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)
        CheckBoxSoloScadAperte.IsChecked = True

        ' This runs last because RefreshList reads the combo, dates and checkbox set above.
        RefreshList()
    End Sub

    Public Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)
        Dim pk As Long = ClsB_Base.[Global].Conv(DRV.Item("Fat_RifNum"), VariantType.Long, "")
        ' Rows without an invoice reference convert to 0 and open nothing.
        If pk > 0 Then
            GarroNor.ALRINO.FormGestioneFattureCliente(pk)
        End If
    End Sub

    Public Sub RefreshList()
        Me.Cursor = Cursors.Wait
        Dim CodAgente As String = ClsB_Base.Form.GetComboBox_Value(ComboAgente, True)

        Dim MyDoc As LormeTo.FatturaClienti = New LormeTo.FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
        ' IsChecked.Value needs a non-null value; the checkbox is not three-state and starts
        ' checked.
        MyDoc.UCWPF_SLV_MaturatoAgente2ListView_Wpf(UC_ListWiew, DateTimeDaDataEstr.DateValue, DateTimeADataEstr.DateValue, CodAgente, LinkTableCliFor.TxtCod.Text, CheckBoxSoloScadAperte.IsChecked.Value)

        Me.Cursor = Nothing
    End Sub
End Class
