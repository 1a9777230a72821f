Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo

Partial Public Class ShipmentReceiptsWindow

    Dim SoloCampi() As String = {"TI_SSCC", "TI_STATO", "TI_INIZIOTRASP", "TI_DATACONS", "TI_CLIFOR", "AN_ANAG.AN_RAGSOC", "TI_TIPODOC", "TI_NUMDOC", "TI_DATADOC"}
    ''' <summary>
    ''' Rebuilt from empty on each ComponiSELEZ call as a readable summary of the active filters.
    ''' Example: state S with dates D1 to D2 gives "dal D1 al D2, Stato S", because the date block
    ''' moves any earlier text to the end.
    ''' </summary>
    Dim Tipo_Estrazione As String = ""
    Public DataIntervento As Date = #1/1/1900#

    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
    End Sub

    Private Sub DDT18_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Set delle Proprieta' della Form e Mostro la Form
        GlobalF35.SetWindow(Me, "Elenco Spedizioni/Ricezioni Merce", True, True)
        'Controllo per Installazione Attiva
        GeaForm.VerificaCodiceIdentificazione(False)

        [Global].VENDOR_SITE_HELP_PAGETOVIEW = "DDT18"

        'Set del controllo UC_MenuBar
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager, Nothing, "")
        ' The lambda drops FGo's optional arguments, so the menu bar's Go action runs it with the
        ' defaults: LoadCollectionManager True and ReloadDataSetOnly False.
        AddHandler UC_MenuBar.FGo, New UCWPF_MenuBar.FGoEventHandler(Sub() FGo())
        AddHandler UC_MenuBar.FNewRecord, New UCWPF_MenuBar.FNewRecordEventHandler(AddressOf FNewRecord)
        AddHandler UC_MenuBar.FOpenRecord, New UCWPF_MenuBar.FOpenRecordEventHandler(AddressOf FOpenRecord)

        ' A selection in the grid takes the same path as FOpenRecord, through LV_Selection_Click.
        AddHandler UC_ListWiew.Selection_Click, New UCWPF_SuperListView.Selection_ClickEventHandler(AddressOf LV_Selection_Click)
        'Add della Barra dei Menu
        CreaBarraMenu()


        Gea.SetComboBox_TipoListino(ComboTipoTrasporto)

        ' Index 0 is selected so the combo always has a text. ComponiSELEZ and FNewRecord both
        ' branch on that text.
        ComboTipoTrasporto.SelectedIndex = 0


        ComboBoxTipoEstr.Items.Clear()
        ' The items are stored as translated strings. FGo and ComboBoxTipoEstr_SelectionChanged
        ' compare SelectedItem with Traduci("Righe e Lotti"), so that label must stay identical in
        ' all three places.
        ComboBoxTipoEstr.Items.Add(Traduci("Movimenti"))
        ComboBoxTipoEstr.Items.Add(Traduci("Righe e Lotti"))
        ComboBoxTipoEstr.SelectedIndex = 0

        Gea.SetComboBox_StatoTrasportoMerce(ComboStatoTrasporto)


        ALRINO.SetLinkTables(LinkTable_CliForFatt, GEA_SetLinkTable.Anag)

        ' Default delivery-date window runs from a week back to a month ahead. For example, on 15
        ' March it covers 8 March to 15 April. It is applied only while CheckIgnoraFiltroDate is
        ' unchecked.
        DateTimeDaDataDoc.DateValue = Conv(Now.AddDays(-7), VariantType.Date)
        DateTimeADataDoc.DateValue = Conv(Now.AddMonths(+1), VariantType.Date)

        ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz)

        ' These match the "Movimenti" default selected above: the article and lot filters apply
        ' only to the "Righe e Lotti" extraction.
        LinkTableArticolo.Visibility = Windows.Visibility.Hidden
        LabelLotto.Visibility = Windows.Visibility.Hidden
        TxtLotto.Visibility = Windows.Visibility.Hidden

        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.AllTypes, New LormeTo.ImballoSSCC)

        'Esecuzione Query e Visualizzazione della Listview
        If [Global].APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            ' The automatic first load passes LoadCollectionManager False. Otherwise the grid
            ' waits until Go is pressed.
            FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If


    End Sub

    Public Sub CreaBarraMenu()

        Dim MenuDatiAnagrafici As System.Windows.Controls.MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni")
        MenuDatiAnagrafici.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa Flusso Stato d'avanzamento", AddressOf Monitoraggio, "import.png"))

        UC_MenuBar.AddMenu(MenuDatiAnagrafici)

    End Sub

    Public Sub FNewRecord()
        Dim TipoTrasporto As GEA_TipoListino = GEA_TipoListino.Acquisti
        ' This is a literal text comparison. Any text other than "VENDITE" is treated as
        ' purchases. For sales, a company prefix of "0" counts as not set, and the editor is not
        ' opened.
        If ComboTipoTrasporto.Text = "VENDITE" Then
            TipoTrasporto = GEA_TipoListino.Vendite
            If Gea.GetGBL_EAN_CIFRAESTENSIONE() = "0" Then
                Messaggio("Perfisso Azienda x Cod. GS1 SSCC non valorizzato")
                Exit Sub
            End If
        End If
        ' An empty SSCC together with IsInsert True opens the editor in insert mode.
        GestioneRecord("", True, TipoTrasporto)
    End Sub

    Public Sub FOpenRecord()
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            'Mi Posiziono sulla Riga corretta
            Dim DRV As System.Data.DataRowView = DirectCast(UC_ListWiew.ListView1.SelectedItem, System.Data.DataRowView)
            LV_Selection_Click(DRV)
        Else
            Messaggio(Traduci("Selezionare la riga da gestire"))
            Exit Sub
        End If
    End Sub

    Public Sub LV_Selection_Click(DRV As System.Data.DataRowView)

        Dim IDRecord As String = ""

        Try
            ' Each column read has its own Try, so a missing column is silently skipped. DI_SSCC
            ' is read second, so when both columns exist its value is the one kept.
            Try
                IDRecord = Conv(DRV("TI_SSCC"), VariantType.String)
            Catch ex As Exception

            End Try

            Try
                IDRecord = Conv(DRV("DI_SSCC"), VariantType.String)
            Catch ex As Exception

            End Try

            ' The ID is empty when neither column is in the grid or the value is blank. The user
            ' must add the code column to the visible list.
            If IDRecord = "" Then
                Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione")
                Exit Sub
            End If

            Dim ImpballoSSCC As New LormeTo.ImballoSSCC(IDRecord)
            ' The transport type comes from the loaded ImballoSSCC, not from ComboTipoTrasporto,
            ' so a record opens with its own type whatever the current filter says.
            Dim TipoOrdine As GEA_TipoListino = ImpballoSSCC.TipoTrasporto

            GestioneRecord(IDRecord, False, TipoOrdine)

        Catch ex As Exception
            ' Any failure while building the object or running the editor ends up here as a
            ' message.
            Messaggio(ex.Message)
        End Try

    End Sub

    Public Sub GestioneRecord(ByVal NumeroSSCC As String, ByVal IsInsert As Boolean, ByVal wTipoTrasporto As LormeTo.GEA_TipoListino)
        Dim GestDDT18 As New DeliveryNoteWindow(NumeroSSCC, IsInsert, wTipoTrasporto)
        GestDDT18.Owner = Me

        ' ShowDialog returns a nullable Boolean, and only an explicit True refreshes the grid. In
        ' Movimenti mode that refresh reloads just the data set.
        If GestDDT18.ShowDialog = True Then
            FGo(False, True)
        End If
    End Sub

    Public Function ComponiSELEZ(Optional ByVal RAGGRUPPA As Boolean = False) As String

        ' The always-true base lets every later filter be appended with " AND ", whichever filters
        ' are present.
        ComponiSELEZ = "WHERE 0 = 0"
        Tipo_Estrazione = ""

        If ComboTipoTrasporto.Text = "ACQUISTI" Then
            ' Only "ACQUISTI" selects purchases. Any other text, including an empty one, filters
            ' on sales.
            ComponiSELEZ = ComponiSELEZ & " AND TI_TIPO = " & CSQL(GEA_TipoListino.Acquisti, ConvSQL.Intero, False)
        Else
            ComponiSELEZ = ComponiSELEZ & " AND TI_TIPO = " & CSQL(GEA_TipoListino.Vendite, ConvSQL.Intero, False)
        End If


        Dim DESTipoTrasporto As String = ComboStatoTrasporto.Text
        If DESTipoTrasporto <> "" Then
            ComponiSELEZ = ComponiSELEZ & " AND TI_STATO = " & CSQL(DESTipoTrasporto, ConvSQL.Stringa, False)
            Tipo_Estrazione = Tipo_Estrazione + ", " & "Stato " + Conv(DESTipoTrasporto, VariantType.String)
        End If

        If CheckIgnoraFiltroDate.IsChecked = False Then
            ' BETWEEN includes both end dates. The two fragments together form "TI_DATACONS
            ' BETWEEN d1 AND d2".
            ComponiSELEZ = ComponiSELEZ & " AND TI_DATACONS BETWEEN " & CSQL(Conv(DateTimeDaDataDoc.DateValue, VariantType.Date), ConvSQL.Data, False)
            ComponiSELEZ = ComponiSELEZ & " AND " & CSQL(Conv(DateTimeADataDoc.DateValue, VariantType.Date), ConvSQL.Data, False)
            Dim DescrStato As String = Tipo_Estrazione
            Tipo_Estrazione = ""
            Tipo_Estrazione = Tipo_Estrazione + "dal " + Conv(DateTimeDaDataDoc.DateValue, VariantType.String)
            Tipo_Estrazione = Tipo_Estrazione + " al " + Conv(DateTimeADataDoc.DateValue, VariantType.String) + DescrStato
        End If

        Dim CodCliente As String = LinkTable_CliForFatt.TxtCod.Text
        If CodCliente <> "" Then
            ComponiSELEZ = ComponiSELEZ & " AND TI_CLIFOR = " & CSQL(CodCliente, ConvSQL.Stringa, False)
            Tipo_Estrazione = Tipo_Estrazione + ", " & "Cod.Cliente " + Conv(CodCliente, VariantType.String)
        End If

        Dim CodArticolo As String = LinkTableArticolo.TxtCod.Text
        ' In Movimenti mode these DI_ filters stay empty, because switching away from "Righe e
        ' Lotti" clears both fields.
        If CodArticolo <> "" Then
            ComponiSELEZ = ComponiSELEZ & " AND DI_CODART = " & CSQL(CodArticolo, ConvSQL.Stringa, False)
            Tipo_Estrazione = Tipo_Estrazione + ", " & "Cod.Prodotto " + Conv(CodArticolo, VariantType.String)
        End If

        Dim Lotto As String = TxtLotto.Text
        If Lotto <> "" Then
            ComponiSELEZ = ComponiSELEZ & " AND DI_LOTTO LIKE " & CSQL(Lotto, ConvSQL.Stringa, True)
            Tipo_Estrazione = Tipo_Estrazione + ", " & "Lotto " + Conv(Lotto, VariantType.String)
        End If


        Dim TextQueryManuale As String = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        If TextQueryManuale <> "" Then
            ' The manual text is wrapped in parentheses so any OR inside it stays grouped and
            ' cannot bypass the preceding AND conditions.
            ComponiSELEZ = ComponiSELEZ & " AND (" & TextQueryManuale & ")"
        End If


        ' ORDER BY is appended after every WHERE fragment, so nothing may be added to the string
        ' after this point.
        ComponiSELEZ = ComponiSELEZ & " ORDER BY TI_SSCC DESC"

    End Function

    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        Dim Consolid As New LormeTo.ImballoSSCC

        Dim COMANDOSQL = ComponiSELEZ(False)
        ' Only the Movimenti branch uses SoloCampi and the ReloadDataSetOnly/LoadCollectionManager
        ' options. The lines branch always does a fixed-column refresh and then activates the
        ' grid.
        If Me.ComboBoxTipoEstr.SelectedItem = Traduci("Righe e Lotti") Then
            Consolid.RefreshListView_Righe_FixedColumn(UC_ListWiew, COMANDOSQL)
            UC_ListWiew.SetGrigliaAttiva()
        Else
            If ReloadDataSetOnly = True Then
                Consolid.LoadGridWpf_ReloadDataSet(UC_ListWiew, COMANDOSQL, SoloCampi)
            Else
                Consolid.LoadGridWpf(UC_ListWiew, COMANDOSQL, SoloCampi, LoadCollectionManager)
            End If
        End If


    End Sub

    Private Sub ComboBoxTipoEstr_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged
        If Me.ComboBoxTipoEstr.SelectedItem = Traduci("Righe e Lotti") Then
            Me.LinkTableArticolo.Visibility = Windows.Visibility.Visible
            Me.LabelLotto.Visibility = Windows.Visibility.Visible
            Me.TxtLotto.Visibility = Windows.Visibility.Visible
        Else
            Me.LinkTableArticolo.Visibility = Windows.Visibility.Hidden
            Me.LabelLotto.Visibility = Windows.Visibility.Hidden
            Me.TxtLotto.Visibility = Windows.Visibility.Hidden
            ' Clearing the hidden fields stops ComponiSELEZ from adding DI_CODART or DI_LOTTO
            ' conditions in Movimenti mode.
            Me.TxtLotto.Text = ""
            Me.LinkTableArticolo.TxtCod.Text = ""
        End If
    End Sub

    Private Sub CheckIgnoraFiltroDate_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles CheckIgnoraFiltroDate.Checked
        ' Only the controls are disabled. ComponiSELEZ reads the check box itself to decide
        ' whether to skip the date condition.
        Me.DateTimeDaDataDoc.IsEnabled = False
        Me.DateTimeADataDoc.IsEnabled = False
    End Sub

    Private Sub CheckIgnoraFiltroDate_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles CheckIgnoraFiltroDate.Unchecked
        Me.DateTimeDaDataDoc.IsEnabled = True
        Me.DateTimeADataDoc.IsEnabled = True
    End Sub

    Public Sub Monitoraggio()
        ' The menu's import entry leads only to this message.
        Messaggio("Contattare il servizio di assistenza ")
    End Sub


End Class
