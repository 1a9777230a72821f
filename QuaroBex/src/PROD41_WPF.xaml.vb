' Lets the user filter production quality-control statistics and runs the query from the menu bar.
' The constructor hides the selection panel. Loaded sets up the window, menu bar, combo and link
' tables, fills default date ranges, then reveals the panel. FGo is wired to the menu bar's FGo
' event. It calls ComponiSELEZ to turn the controls into a WHERE clause and hands that clause, the
' merge checkbox value and UC_ListWiew to PianoProduzione.CQ_Statistiche_Wpf.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_BaseUC.UCWPF_MenuBar
Imports ClsB_Base                  'ConvSQL
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Form
Imports LormeTo
Imports LormeTo.Gea
Imports GarroNor.ALRINO
Imports GarroNor.GeaForm

Public Class QualityStatsWindow

    Dim Tipo_Estrazione As String = ""
    Dim EventoChecked_Enabled As Boolean = True
    Dim EleTag() As String
    Dim EleCol() As String
    Dim DescrizGriglia As String

    Public Sub New()

        ' La chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Visibility.Hidden

    End Sub


    Private Sub PROD41_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ClsB_Base.GlobalF35.SetWindow(Me, "Statistiche Controllo Qualità della Produzione", True, True)
        VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(TypeOfMenuBar.Standard, Nothing, "")
        ' The menu bar's FGo event is the only shown trigger of the query method below.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        SetComboBox_DALRIVIK(ComboDALRIVIK)
        ' The codes typed into these two link tables are read by ComponiSELEZ as the Terzista and
        ' article filters.
        SetLinkTables(LinkTableTerzista, GEA_SetLinkTable.Anag, "Terzista", "", True, True, False)
        SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz, "", "", True, True, False)

        ' The verification range defaults to 2000 through 2100, so it does not narrow the query.
        ' The production range starts on 1 January of the current year, so in year Y it starts on
        ' 01/01/Y.
        DateTimeDaDataVer.DateValue = CType(Conv("01/01/2000", VariantType.Date, ""), Date)   'inizio data collaudo
        DateTimeADataVer.DateValue = CType(Conv("31/12/2100", VariantType.Date, ""), Date)    'fine data collaudo
        DateTimeDaDataProd.DateValue = CType(Conv("01/01/" & Year(Now), VariantType.Date, ""), Date)  'inizio data produzione
        DateTimeADataProd.DateValue = CType(Conv("31/12/2100", VariantType.Date, ""), Date)   'fine data produzione

        CQPrFin.IsChecked = True
        ' The list stays hidden until the first FGo run makes it visible.
        UC_ListWiew.Visibility = Visibility.Hidden

        'MESSAGGIO DI AVVISO
        If GetGBL_MSG_TOOLTIP_SHOW() Then PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.User_DB, True, True, False)

        ' Sblocco della griglia solo dopo la valorizzazione delle variabili e campi necessari 
        ' al corretto filtraggio dei dati.
        PanelSel.Visibility = Visibility.Visible

    End Sub

    Public Function ComponiSELEZ() As String
        Dim cond As String
        ' Starting from the always-true WHERE 0 = 0 lets each filter be appended as " AND cond"
        ' without checking whether it is the first one. With no combo value, empty codes and
        ' CQPrFin checked, the result is WHERE 0 = 0, then the two date BETWEEN conditions, then
        ' the causale A condition.
        ComponiSELEZ = "WHERE 0 = 0"

        '    'Compongo la condizione  WHERE di selezione degli articoli/varianti da visualizzare
        cond = "MM_CQ_DATAVERIFICA BETWEEN " & CSQL(Conv(DateTimeDaDataVer.DateValue, VariantType.Date, ""), ConvSQL.Date, False)
        cond = cond & " AND " & CSQL(Conv(DateTimeADataVer.DateValue, VariantType.Date, ""), ConvSQL.Date, False)
        ComponiSELEZ = ComponiSELEZ & " AND " & cond

        cond = "MM_DATA_PRODUZIONE BETWEEN " & CSQL(Conv(DateTimeDaDataProd.DateValue, VariantType.Date, ""), ConvSQL.Date, False)
        cond = cond & " AND " & CSQL(Conv(DateTimeADataProd.DateValue, VariantType.Date, ""), ConvSQL.Date, False)
        ComponiSELEZ = ComponiSELEZ & " AND " & cond

        Dim Appo As String
        ' An empty combo value skips this filter, and so does an empty code text, so a blank field
        ' means any value.
        Appo = GetComboBox_Value(ComboDALRIVIK, True)
        If Appo <> "" Then
            cond = "MM_DALRIVIK = " & CSQL(Appo, ConvSQL.Text, False)
            ComponiSELEZ = ComponiSELEZ & " AND " & cond
        End If

        Appo = LinkTableTerzista.TxtCod.Text
        If Appo <> "" Then
            cond = "MM_TERZISTA = " & CSQL(Appo, ConvSQL.Text, False)
            ComponiSELEZ = ComponiSELEZ & " AND " & cond
        End If

        Appo = LinkTableArticolo.TxtCod.Text
        If Appo <> "" Then
            cond = "MM_CODART = " & CSQL(Appo, ConvSQL.Text, False)
            ComponiSELEZ = ComponiSELEZ & " AND " & cond
        End If

        ' CQPrFin adds causale A and CQLav adds causale C. Loaded checks CQPrFin, so by default
        ' only causale A rows are selected.
        If CQPrFin.IsChecked Then ComponiSELEZ = ComponiSELEZ & " AND " & "MM_CAUSALE_LAVORAZIONE = " & CSQL("A", ConvSQL.Text, False)
        If CQLav.IsChecked Then ComponiSELEZ = ComponiSELEZ & " AND " & "MM_CAUSALE_LAVORAZIONE = " & CSQL("C", ConvSQL.Text, False)

    End Function

    ''' <summary>
    ''' Sets the wait cursor, builds the clause, runs the statistics call, shows the list and resets
    ''' the cursor.
    ''' </summary>
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True,
                              Optional ByVal ReloadDataSetOnly As Boolean = False)

        Me.Cursor = Input.Cursors.Wait
        ' The flag is cleared for the whole run and set back to True at the end.
        EventoChecked_Enabled = False

        ' mostra la videata
        Dim PP As New PianoProduzione(0, False, Nothing, Nothing, Nothing, Nothing)

        ' compone SELEZ
        Dim SELEZIONE As String = ComponiSELEZ()

        ' visualizza la tabella con modalità simile ad una query
        PP = New PianoProduzione(0, False, Nothing, Nothing, Nothing, Nothing)
        ' IsChecked is a nullable Boolean, and .Value assumes it is not null.
        PP.CQ_Statistiche_Wpf(UC_ListWiew, SELEZIONE, CheckUnisciDALRIVIKTerzista.IsChecked.Value)

        UC_ListWiew.Visibility = Visibility.Visible

        'Alla fine riabilita gli eventi
        EventoChecked_Enabled = True
        ' Setting Cursor to Nothing returns the window to its default cursor.
        Me.Cursor = Nothing


    End Sub


End Class
