Imports System.Data
Imports ClsB_Base
Imports ClsB_BaseUC
Imports System.Windows.Input

Class ProjectProfitabilityWindow
    Dim Tipo_Estrazione As String = ""

    Public Sub New()
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        UC_MenuBar.Loading_HideControls()
    End Sub

    Private Sub BUDG14_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'REM Se F35 è VERO apre la Windows in Modalità GRID, altrimenti lascia il setting del programmatore
        ClsB_Base.GlobalF35.SetWindow(Me, "Redditività Progetti", True, True)

        REM Inizializzo la WPF ( è stata istanziata nella Maschera Creata da @ )
        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        REM Aggancio l'evento
        AddHandler UC_MenuBar.FGo, AddressOf RefreshList
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        ' Item order is the extraction code, because RefreshList passes the selected index, so
        ' reordering items changes which report runs.
        ComboTipoEstr.Items.Clear()
        ComboTipoEstr.Items.Add("Totale Periodo")
        ComboTipoEstr.Items.Add("Mensile Completa")
        ComboTipoEstr.Items.Add("Mensile, solo Ricavi")
        ComboTipoEstr.Items.Add("Mensile, solo Costi")
        ComboTipoEstr.Items.Add("Mensile, solo Margine")
        ComboTipoEstr.SelectedIndex = 0

        ' Start is day 1 six months back; month and year come from the same AddMonths, so in month
        ' 2 it gives month 8 of the previous year.
        DateTimeDaDataEstr.DateValue = CDate(ClsB_Base.[Global].Conv("01/" & Now.AddMonths(-6).Month & "/" & Now.AddMonths(-6).Year, VariantType.Date, ""))
        ' Date drops the time of day, so the end value is today with no time part.
        DateTimeADataEstr.DateValue = Now.Date
        LormeTo.Gea.SetComboBox_Progetto(ComboProgetto)

        RefreshList()
    End Sub
    Public Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)
        Dim KeyToFind As String = ClsB_Base.[Global].Conv(DRV.Item("CODPRJ"), VariantType.String, "")
        ' Rows without a project code open nothing.
        If KeyToFind <> "" Then
            GarroNor.ALRINO.FormGestioneProgetto(KeyToFind)
        End If
    End Sub

    Public Sub RefreshList()
        Me.Cursor = Cursors.Wait
        ' Index 0 to 4 becomes the text "0" to "4".
        Dim TipoEstrazione As String = ClsB_Base.[Global].Conv(ComboTipoEstr.SelectedIndex, VariantType.String, "")
        Dim Progetto As String = ClsB_Base.Form.GetComboBox_Value(ComboProgetto, True)

        Dim MyDoc As LormeTo.Documenti = New LormeTo.Documenti
        MyDoc.UCWPF_SLV_RedditivitaProgetto(UC_ListWiew, Nothing, TipoEstrazione, DateTimeDaDataEstr.DateValue, DateTimeADataEstr.DateValue, Progetto, Me)

        Me.Cursor = Nothing
    End Sub

End Class
