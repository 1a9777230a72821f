' A WPF window that collects filters for quality-control statistics on supplier purchases and
' shows the results in a list. On load it sets up the window, a search menu bar whose go event
' runs RunStatistics, supplier and article lookup fields, and default date ranges, and it keeps
' the list hidden. RunStatistics turns the filters into a WHERE clause through ComponiSELEZ and
' passes it to FatturaFornitore.CQ_Statistiche_Wpf together with the list and the merge-suppliers
' checkbox.
Imports System.Windows
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports System.Windows.Controls
Imports GarroNor
Imports LormeTo

Public Class PurchaseQualityStatsWindow

    Private Tipo_Estrazione As String = ""
    ''' <summary>
    ''' Set to False at the start of RunStatistics and back to True at its end.
    ''' </summary>
    Private EventoChecked_Enabled As Boolean = True
    Private EleTag() As String
    Private EleCol() As String
    Private DescrizGriglia As String

    Sub New()
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
    End Sub

    Private Sub FORN41_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim ThisFrm As String = "Statistiche Controllo Qualità sugli Acquisti"
        Call GlobalF35.SetWindow(Me, ThisFrm, True, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        Call UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.SEARCH, Nothing, "")
        ' Pressing go on the menu bar calls RunStatistics with its default arguments.
        AddHandler UC_MenuBar.FGo, AddressOf RunStatistics

        Call ALRINO.SetLinkTables(LinkTableTerzista, GEA_SetLinkTable.Anag, "Fornitore", "", True, True, False)
        Call ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz, "", "", True, True, False)

        ' These check-date defaults fall at the bounds tested in ComponiSELEZ, so by default no
        ' check-date condition is added.
        DateTimeDaDataVer.DateValue = Conv("01/01/2000", VariantType.Date, "")
        DateTimeADataVer.DateValue = Conv("31/12/2100", VariantType.Date, "")
        DateTimeDaDataProd.DateValue = Conv("01/01/" & Year(Now), VariantType.Date, "")
        DateTimeADataProd.DateValue = Conv("31/12/2100", VariantType.Date, "")

        UC_ListWiew.Visibility = Visibility.Hidden

        'ToolTip sul Pannello
        If GetGBL_MSG_TOOLTIP_SHOW() Then PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.LinguaCorrente, True, True, False)
    End Sub

    Public Function ComponiSELEZ() As String
        Dim Sel, strAppo As String

        ' The always-true start lets every later condition be appended with " AND ".
        Sel = "WHERE 0 = 0"

        ' The check-date range is added only when narrowed. For example, a From date of 1/3/2020
        ' is later than 1/1/2000, so the BETWEEN is added.
        If DateTimeDaDataVer.DateValue > #1/1/2000# Or DateTimeADataVer.DateValue < #1/1/2100# Then
            Sel = Sel & " AND " & "DF_CQ_DATAVERIFICA BETWEEN " & CSQL(Conv(DateTimeDaDataVer.DateValue, VariantType.Date, ""), ConvSQL.Data, False)
            Sel = Sel & " AND " & CSQL(Conv(DateTimeADataVer.DateValue, VariantType.Date, ""), ConvSQL.Data, False)
        End If

        ' The invoice-date range is applied on every run.
        Sel = Sel & " AND " & "TF_DATAFAT_ES BETWEEN " & CSQL(Conv(DateTimeDaDataProd.DateValue, VariantType.Date, ""), ConvSQL.Data, False)
        Sel = Sel & " AND " & CSQL(Conv(DateTimeADataProd.DateValue, VariantType.Date, ""), ConvSQL.Data, False)

        strAppo = LinkTableTerzista.TxtCod.Text
        ' An empty code adds no supplier condition.
        If strAppo <> "" Then Sel = Sel & " AND " & "TF_FORN = " & CSQL(strAppo, ConvSQL.Stringa, False)

        strAppo = LinkTableArticolo.TxtCod.Text
        If strAppo <> "" Then Sel = Sel & " AND " & "DF_ART = " & CSQL(strAppo, ConvSQL.Stringa, False)


        ComponiSELEZ = Sel

    End Function


    Sub RunStatistics(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Me.Cursor = Cursors.Wait

        EventoChecked_Enabled = False

        Dim fattura As New FatturaFornitore(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
        Dim Sel As String


        Sel = ComponiSELEZ()
        fattura = New FatturaFornitore(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
        fattura.CQ_Statistiche_Wpf(UC_ListWiew, Sel, CheckUnisciFornitori.IsChecked.Value)

        UC_ListWiew.Visibility = Visibility.Visible

        EventoChecked_Enabled = True
        Me.Cursor = Nothing

    End Sub

End Class
