' Shows a filterable list window of supplier invoices and transport documents, opening at the
' document level, at the article-line level, or, for invoices only, at the payment-instalment
' level. When the window loads it wires the menu bar and grid events, fills the filter controls,
' and either loads the grid or leaves it waiting. Each load, export and batch action calls
' ComponiSELEZ, which turns the current filter controls into one WHERE clause. Double-click, Open
' and New all go through GestioneRecord, which opens the edit window modally and reloads the data
' only when that dialog returns True.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor

Class PurchaseInvoiceListWindow
    ''' <summary>
    ''' Document kind, fixed by the constructor: "D" for transport documents, "F" for invoices, or
    ''' empty when any other value was passed, in which case neither kind is filtered out and the
    ''' combined title is used.
    ''' </summary>
    Dim DDT_Fatt As String = ""
    ''' <summary>
    ''' Order number passed to the constructor; when above zero, Loaded opens the grid directly in
    ''' line mode filtered on this order.
    ''' </summary>
    Dim ParRighe_RifNumOrd As Long = 0
    ''' <summary>
    ''' Columns for the document-level grid; the initializer calls TotalSqlExpression while the
    ''' instance is being created, so the rounding form is chosen from the database type known at
    ''' that moment.
    ''' </summary>
    Dim SoloCampi() As String = {"TF_NUMERO", "TF_DATAFAT", "MC_TMOV.TM_TIPOPROT", "MC_TMOV.TM_NUMPROT", "TF_NUMERO_ES", "TF_DATAFAT_ES", "TF_TIPO", "TF_FORN", "AN_ANAG.AN_RAGSOC", "TF_VALUTA", "TF_IMPONVAL", "TF_IMPOSVAL", TotalSqlExpression()}
    ''' <summary>
    ''' Column list for line mode, built on the first full line-mode load and reused by every later
    ''' load in that mode.
    ''' </summary>
    Dim SoloCampiDetails() As String = Nothing
    ''' <summary>
    ''' Readable description of the active filters, appended to by ComponiSELEZ; it is cleared only
    ''' at the date step, when the date filter is applied.
    ''' </summary>
    Dim Tipo_Estrazione As String = ""
    ''' <summary>
    ''' Builds the computed total column SALDOTOTFAT as taxable plus tax in document currency,
    ''' wrapped in Round(...,2) for Access-like and SQL Server-like databases and left as a plain
    ''' sum for others.
    ''' </summary>
    Public Function TotalSqlExpression() As String
        Dim sql As String = "(TF_IMPONVAL + TF_IMPOSVAL) AS SALDOTOTFAT"
        If (DBFunct.GetTipo_IsAccessLike() Or DBFunct.GetTipo_IsSQLServerLike()) Then
            sql = "(Round(TF_IMPONVAL + TF_IMPOSVAL, 2)) AS SALDOTOTFAT"
        End If
        Return sql
    End Function
    ''' <summary>
    ''' Same pattern as TotalSqlExpression for the amount still to pay (instalment total minus
    ''' paid), used only by the instalment-mode column list.
    ''' </summary>
    Public Function AmountDueSqlExpression() As String
        Dim sql As String = "(TF_SCAD_TOTIMPORTO - TF_SCAD_TOTIMPPAGATO) AS DAPAGARE"
        If (DBFunct.GetTipo_IsAccessLike() Or DBFunct.GetTipo_IsSQLServerLike()) Then sql = "(Round(TF_SCAD_TOTIMPORTO - TF_SCAD_TOTIMPPAGATO, 2)) AS DAPAGARE"
        Return sql
    End Function
    Public Sub New(ByVal iDDT_Fatt As String, Optional ByVal iRifNumOrd As Long = 0)
        ' Values other than "D" and "F" are ignored, so DDT_Fatt keeps its empty default.
        Select Case iDDT_Fatt
            Case "D", "F"
                Me.DDT_Fatt = iDDT_Fatt

            Case Else
        End Select

        If iRifNumOrd > 0 Then ParRighe_RifNumOrd = iRifNumOrd

        ' Chiamata richiesta dalla finestra di progettazione.
        Me.InitializeComponent()

        ' Controls are hidden here and made visible again at the end of Loaded, once the combos
        ' and link tables have been filled.
        UC_MenuBar.Loading_HideControls()

        PanelSel.Visibility = Windows.Visibility.Hidden
        PanelRighe.Visibility = Windows.Visibility.Hidden
        LabelTotali.Text = ""


    End Sub
    Public Function GetWindowTitle() As String
        Dim WindowTitle As String = "Elenco Fatture e Documenti di Trasporto Passivi"
        Select Case DDT_Fatt
            Case "D"
                WindowTitle = "Elenco Documenti di Trasporto Passivi"
            Case "F"
                WindowTitle = "Elenco Fatture Passive"
            Case Else
        End Select
        Return WindowTitle
    End Function
    ''' <summary>
    ''' Wiring and filling happen before any load, because LoadData and ComponiSELEZ read every
    ''' control set up here.
    ''' </summary>
    Private Sub FATT11_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, GetWindowTitle())

        GeaForm.VerificaCodiceIdentificazione()
        ' Creazione Programmatica delle Toolbar (Barra di Salvataggio e di Menu) ------------------
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager)


        AddHandler UC_MenuBar.FGo, AddressOf Me.LoadData
        AddHandler UC_MenuBar.FNewRecord, AddressOf Me.FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf Me.FOpenRecord

        ' LISTVIEW -------------------------------------------------------------------------------------
        AddHandler UC_ListWiew.Selection_Click, AddressOf Me.LV_Selection_Click
        ' Menu Tipo Estrazione
        ComboBoxTipoEstr.Items.Clear()
        ' The extraction-mode items are translated strings, and the rest of the window tells modes
        ' apart by comparing SelectedItem with the same Traduci call, so a mode's label and its
        ' checks must use the same source text.
        ComboBoxTipoEstr.Items.Add([Global].Traduci("Documenti", [Global].GlobalLanguage.ENG))
        ComboBoxTipoEstr.Items.Add([Global].Traduci("Righe", [Global].GlobalLanguage.ENG))
        ' The instalment mode exists only for invoices; transport documents have no payment
        ' schedule here.
        If DDT_Fatt = "F" Then
            ComboBoxTipoEstr.Items.Add([Global].Traduci("Scadenze", [Global].GlobalLanguage.ENG))
        End If
        ' Setting the index raises SelectionChanged, which hides the line-filter panel for the
        ' document mode.
        ComboBoxTipoEstr.SelectedIndex = 0

        ' The shared combo means movement reason for transport documents and invoice type
        ' otherwise; ComboTipoDocCausale is read back the same way in ComponiSELEZ.
        Select Case DDT_Fatt
            Case "D"
                LabelTipoDocCausale.Text = [Global].Traduci("Causale", [Global].GlobalLanguage.ENG)
                Gea.SetComboBox_CausaleMagaz(ComboTipoDocCausale)
            Case Else
                Gea.SetComboBox_Tipofattura(ComboTipoDocCausale, DDT_Fatt)
        End Select
        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Fornitore / Provenienza Merce")
        ALRINO.SetLinkTables(LinkTable_Magaz, GEA_SetLinkTable.Anag, "Destinazione Merce")
        Gea.SetComboBox_Tipologia(ComboTipologia)
        Gea.SetComboBox_Progetto(ComboProgetto)
        ' Dettagli 2º PANEL --------------------------------------------------------
        ' Link Table ARTICOLI
        ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz)
        LinkTableArticolo.TxtDesc.Background = Brushes.White

        PanelRighe.Visibility = Windows.Visibility.Hidden
        ' Default start date: in January to March it is three months back, otherwise January 1 of
        ' the current year. Worked example: run in February, the start falls in the previous
        ' November; run in May, it is 01/01 of this year. The end is always December 31 of the
        ' current year.
        DateTimeDaDataDoc.DateValue = Conv(Now.AddMonths(-3), VariantType.Date)
        If Month(Now) > 3 Then
            DateTimeDaDataDoc.DateValue = Conv("01/01/" & Now.Year.ToString, VariantType.Date)
        End If
        DateTimeADataDoc.DateValue = Conv("31/12/" & Now.Year.ToString, VariantType.Date)

        '------------------------------------------------------------------------------------------------------------
        'SUPER TEXT COMANDO SQL -----------------------------------------------
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.ePaginaNonDefinito, New FatturaFornitore)

        LabelTotali.Text = ""


        CreaBarraMenu()

        If [Global].GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = [Global].Traduci("Inserire il valore di filtro sulla selezione", [Global].GlobalLanguage.ENG)

            SuperTextComandoSQL.ToolTip = [Global].Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", [Global].GlobalLanguage.ENG) & vbNewLine &
                                          [Global].Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", [Global].GlobalLanguage.ENG)
        End If


        PanelSel.Visibility = Windows.Visibility.Visible
        ' GO -------------------------------------------------------------------
        If ParRighe_RifNumOrd > 0 Then
            WindowState = Windows.WindowState.Normal
            ComboBoxTipoEstr.SelectedIndex = 1
            CheckIgnoraFiltroDate.IsChecked = True
            TextRifOrd.Text = Conv(ParRighe_RifNumOrd, VariantType.String)

            LoadData(False)
        End If

        ' A global option decides whether the grid loads on opening; otherwise the grid is left
        ' waiting until the user presses Go.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            LoadData(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub


    ''' <summary>
    ''' Builds two extra menus: import/export, and a Documents menu holding the batch action that
    ''' sets registration dates from document dates.
    ''' </summary>
    Sub CreaBarraMenu()

        Dim MenuItemAlfa As MenuItem

        MenuItemAlfa = GlobalF35.Wpf_SetMenuItem("Importa/Esporta")

        ' Importa keeps the sender/e signature and is passed by AddressOf, while the parameterless
        ' handlers are wrapped in lambdas.
        MenuItemAlfa.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa Documenti", AddressOf Importa, "Import.png"))
        MenuItemAlfa.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa File Fattura Elettronica (XML o P7M)", Sub() ImpFatturaPA1, "Import.png"))
        MenuItemAlfa.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa File Fattura Elettronica con Righe Articoli (XML o P7M)", Sub() ImpFatturaPA2, "Import.png"))

        MenuItemAlfa.Items.Add(New Separator())

        MenuItemAlfa.Items.Add(GlobalF35.Wpf_SetMenuItem("Esporta XML", AddressOf EsportaXML, "ExpXML.png"))

        UC_MenuBar.AddMenu(MenuItemAlfa)

        MenuItemAlfa = GlobalF35.Wpf_SetMenuItem("Documenti")

        MenuItemAlfa.Items.Add(GlobalF35.Wpf_SetMenuItem("Imposta Data Registrazione uguale a Data Documento", Sub() RicreaMovimenti))

        UC_MenuBar.AddMenu(MenuItemAlfa)
    End Sub
    ''' <summary>
    ''' Imports electronic-invoice files without article lines, then refreshes the grid's data set.
    ''' </summary>
    Sub ImpFatturaPA1()
        ALRINO.Importa_EFATT_DaXML("P", False, UC_MenuBar.LabelEstr)
        LoadData(False, True)
    End Sub
    ''' <summary>
    ''' Same import with the second flag set to True, which the menu text ties to importing article
    ''' lines, followed by the same refresh.
    ''' </summary>
    Sub ImpFatturaPA2()
        ALRINO.Importa_EFATT_DaXML("P", True, UC_MenuBar.LabelEstr)
        LoadData(False, True)
    End Sub
    ''' <summary>
    ''' A new record is opened with number 0 and the insert flag set.
    ''' </summary>
    Public Sub FNewRecord()
        GestioneRecord(0, True)
    End Sub

    ''' <summary>
    ''' Open uses the same path as a grid click, so both need the grid to contain an identifying
    ''' column.
    ''' </summary>
    Public Sub FOpenRecord()
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As DataRowView = DirectCast(UC_ListWiew.ListView1.SelectedItem, DataRowView)
            LV_Selection_Click(DRV)
        Else
            [Global].Messaggio("Selezionare la riga da gestire")
        End If

    End Sub
    ''' <summary>
    ''' Tries TF_NUMERO first and then DF_NUMERO, each read in its own Try, so a missing column
    ''' leaves key unchanged; when both reads succeed, DF_NUMERO supplies the key. The line-mode
    ''' column list has DF_NUMERO but not TF_NUMERO. A key of 0 means neither column is shown, and
    ''' the user is asked to add the ID column.
    ''' </summary>
    Sub LV_Selection_Click(ByVal DRV As DataRowView)
        Dim key As Long = 0
        Try

            Try
                key = Conv(DRV("TF_NUMERO"), VariantType.Long)
            Catch ex As Exception
            End Try
            Try
                key = Conv(DRV("DF_NUMERO"), VariantType.Long)
            Catch ex As Exception
            End Try

            If key = 0 Then
                [Global].Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
            Else

                GestioneRecord(key, False)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Opens the edit window modally with this window as owner; when the dialog returns True, only
    ''' the data set is reloaded, so the grid keeps its column setup.
    ''' </summary>
    Sub GestioneRecord(ByVal Numero As Long, ByVal IsInsert As Boolean)
        Dim FF As New PurchaseInvoiceWindow(Numero, IsInsert, DDT_Fatt)

        FF.Owner = Me

        If FF.ShowDialog = True Then
            LoadData(False, True)
        End If

    End Sub
    ''' <summary>
    ''' Disabling the pickers is only visual; ComponiSELEZ reads IsChecked itself to decide whether
    ''' to skip the date range.
    ''' </summary>
    Private Sub CheckIgnoraFiltroDate_Checked(sender As Object, e As RoutedEventArgs) Handles CheckIgnoraFiltroDate.Checked
        DateTimeDaDataDoc.IsEnabled = False
        DateTimeADataDoc.IsEnabled = False

    End Sub
    Private Sub CheckIgnoraFiltroDate_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckIgnoraFiltroDate.Unchecked
        DateTimeDaDataDoc.IsEnabled = True
        DateTimeADataDoc.IsEnabled = True

    End Sub
    ''' <summary>
    ''' Starts from "WHERE 0 = 0" so that every filter can be appended as " AND ...", whatever
    ''' filters come before it. RAGGRUPPA=True leaves out the ORDER BY. Example: with kind "F", only
    ''' a supplier code chosen and dates ignored, the result is WHERE 0 = 0 And TF_TIPO &lt;&gt;
    ''' &lt;DDT type&gt; AND TF_FORN = &lt;code&gt; ORDER BY TF_DATAFAT DESC, TF_DATAFAT_ES DESC,
    ''' TF_NUMERO_ES.
    ''' </summary>
    Function ComponiSELEZ(Optional ByVal RAGGRUPPA As Boolean = False) As String
        Dim SELEZ As String = "WHERE 0 = 0"
        Dim ls1 As String

        ' Separates the two kinds by one type code: transport documents have exactly that type,
        ' and invoices are every other type.
        Select Case DDT_Fatt
            Case "D"
                SELEZ &= " And TF_TIPO = " & CSQL(Gea.GetGBL_TIPOFATTURA_DDTFORN())
            Case "F"
                SELEZ &= " And TF_TIPO <> " & CSQL(Gea.GetGBL_TIPOFATTURA_DDTFORN())
            Case Else
        End Select

        Dim FirstSep As Boolean = True
        Select Case DDT_Fatt
            Case "D"
                ls1 = Form.GetComboBox_Value(ComboTipoDocCausale, True)
                If ls1 <> "" Then
                    SELEZ &= " And TF_CAUSALE = " & CSQL(ls1)
                    Tipo_Estrazione += ", Causale " & Conv(ls1, VariantType.String)
                End If
            Case Else
                ' For invoices the combo narrows to one invoice type, on top of the exclusion
                ' above.
                ls1 = Form.GetComboBox_Value(ComboTipoDocCausale, True)
                If ls1 <> "" Then
                    SELEZ &= " And TF_TIPO = " & CSQL(ls1)
                    Tipo_Estrazione += ", Tipo Fattura " & Conv(ls1, VariantType.String)
                End If
        End Select


        ' IsChecked is a nullable Boolean, so an unset (Nothing) state also counts as not checked
        ' and applies the date range.
        If CheckIgnoraFiltroDate.IsChecked <> True Then
            SELEZ &= " AND TF_DATAFAT_ES BETWEEN " & CSQL(Conv(DateTimeDaDataDoc.DateValue, VariantType.Date), ConvSQL.eDATE)
            SELEZ &= " AND " & CSQL(Conv(DateTimeADataDoc.DateValue, VariantType.Date), ConvSQL.eDATE)

            Tipo_Estrazione = ""
            Tipo_Estrazione += "dal " & Conv(DateTimeDaDataDoc.DateValue, VariantType.String)
            Tipo_Estrazione += " al " & Conv(DateTimeADataDoc.DateValue, VariantType.String)

        End If

        ls1 = Conv(TxtSezionale.Text, VariantType.String)
        If ls1 <> "" Then
            SELEZ &= " AND TF_TIPO_ES = " & CSQL(ls1)
            Tipo_Estrazione += ", Serie " & Conv(ls1, VariantType.String)

        End If


        'se abbiamo scelto solo un numero fattura
        If Conv(txtDaNumero.Text, VariantType.String) <> "" And Conv(txtANumero.Text, VariantType.String) = "" Then
            SELEZ &= " AND TF_NUMERO_ES = " & CSQL(Conv(txtDaNumero.Text, VariantType.String), ConvSQL.CHAR_CV)
            Tipo_Estrazione += ", numero " & Conv(txtDaNumero.Text, VariantType.String)

        End If

        'se abbiamo scelto un range di numero fattura WHERE TF_NUMFAT BETWEEN "10" AND "20"
        If Conv(txtDaNumero.Text, VariantType.String) <> "" And Conv(txtANumero.Text, VariantType.String) <> "" Then
            ' Numbers are compared as quoted character values, so the range follows text ordering
            ' of TF_NUMERO_ES.
            SELEZ &= " AND TF_NUMERO_ES BETWEEN " & CSQL(Conv(txtDaNumero.Text, VariantType.String), ConvSQL.CHAR_CV)
            SELEZ &= " AND " & CSQL(Conv(txtANumero.Text, VariantType.String), ConvSQL.CHAR_CV)
            Tipo_Estrazione += ", dal numero " & Conv(txtDaNumero.Text, VariantType.String)
            Tipo_Estrazione += " al " & Conv(txtANumero.Text, VariantType.String)

        End If

        ' Article and order-reference filters use DF_ columns, so they are added only in line
        ' mode, where line fields are part of the query.
        If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Righe", [Global].GlobalLanguage.ENG) Then

            'se abbiamo chiesto un articolo particolare
            ls1 = LinkTableArticolo.TxtCod.Text
            ' An article code takes precedence; the description is used with a LIKE match only
            ' when no code is given.
            If ls1 <> "" Then
                SELEZ &= " AND DF_ART = " & CSQL(ls1)
                Tipo_Estrazione += ", Cod.Prodotto " & Conv(ls1, VariantType.String)

            Else
                ls1 = LinkTableArticolo.TxtDesc.Text
                If ls1 <> "" Then
                    SELEZ &= " And DF_DESCRART Like " & CSQL(ls1, , True)
                    Tipo_Estrazione += ", Desc.Prodotto " & Conv(ls1, VariantType.String)
                End If
            End If

            ' Rif Ordine
            ls1 = Conv(TextRifOrd.Text, VariantType.String)
            If ls1 <> "" Then
                SELEZ &= " AND DF_NUMORD = " & CSQL(ls1, ConvSQL.CHAR_CV)
            End If
        End If

        'se abbiamo chiesto un cliente/fornitore particolare
        ls1 = LinkTableCliFor.TxtCod.Text
        If ls1 <> "" Then
            SELEZ &= " AND TF_FORN = " & CSQL(ls1)
            Tipo_Estrazione += ", Cod.Fornitore " & Conv(ls1, VariantType.String)

        End If

        ls1 = LinkTable_Magaz.TxtCod.Text
        If ls1 <> "" Then
            SELEZ &= " AND TF_MAGAZ = " & CSQL(ls1)
            Tipo_Estrazione += ", Destimazione Merce " & Conv(ls1, VariantType.String)
        End If

        ' With no project chosen, the query is still limited to the list returned for the
        ' reference project whenever that list is non-empty.
        ls1 = Form.GetComboBox_Value(ComboProgetto, True)
        If ls1 <> "" Then
            SELEZ &= " And TF_PROGETTO = " & CSQL(ls1)
            Tipo_Estrazione += ", Cod.Progetto " & Conv(ls1, VariantType.String)

        Else
            Dim str As String = ALRINO.CSQL_GetElencoProgetti_FromProgettoDiRiferimento()
            If str <> "" Then
                SELEZ &= " AND TF_PROGETTO IN " & str
            End If
        End If

        ls1 = Form.GetComboBox_Value(ComboTipologia, True)
        If ls1 <> "" Then
            SELEZ &= " AND AN_ANAG.AN_TIPOLOGIA = " & CSQL(ls1)
            Tipo_Estrazione += ", Cod.Tipologia " & Conv(ls1, VariantType.String)

        End If

        ' Comando SQL Manuale
        ls1 = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        ' The user's SQL text is appended as-is inside parentheses, ANDed with the other filters.
        If ls1 <> "" Then
            SELEZ &= " AND (" & ls1 & ")"
        End If

        If RAGGRUPPA = False Then
            SELEZ &= " ORDER BY TF_DATAFAT DESC"
            SELEZ &= ", TF_DATAFAT_ES DESC"
            SELEZ &= ", TF_NUMERO_ES"

        End If

        Return SELEZ

    End Function
    ''' <summary>
    ''' Chooses the query by extraction mode. LoadCollectionManager is passed through to the full
    ''' load, and ReloadDataSetOnly selects the ReloadDataSet call instead of LoadGridWpf. Callers
    ''' after an import or an edit pass (False, True).
    ''' </summary>
    Public Sub LoadData(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        Dim FF As New FatturaFornitore()

        Dim SELEZ As String = ComponiSELEZ()


        ' Line mode: rows come from the line table, sorted by FF_DFAT, and no totals are shown.
        If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Righe", [Global].GlobalLanguage.ENG) Then
            ' QUERY RIGHE MOVIMENTI --------------------------------------------------------------------
            Dim MD As FattureFornitore_Riga = Nothing
            Dim SortingKey As String = "FF_DFAT"
            If ReloadDataSetOnly Then
                FF.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampiDetails, MD, SortingKey)
            Else
                ' The column list is built once; after that, layout changes made on
                ' SoloCampiDetails stay in use for the rest of the window's life.
                If SoloCampiDetails Is Nothing Then SoloCampiDetails = {"DF_NUMERO", "FF_TFAT.TF_NUMERO_ES", "FF_TFAT.TF_DATAFAT_ES",
                                                    "FF_TFAT.TF_FORN", "FF_TFAT.TF_RAGSOCFORN",
                                                    "DF_ART", "DF_DESCRART", "DF_VAR", "DF_UNMIS", "DF_QTA",
                                                    "DF_PREZZO", "DF_SC1", "DF_SC2", "DF_SC3",
                                                    FF.CreaStringaImporto()
                                                    }
                FF.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampiDetails, LoadCollectionManager, False, MD, SortingKey)
            End If

            UC_ListWiew.SetGrigliaAttiva()

        ElseIf ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Scadenze", [Global].GlobalLanguage.ENG) Then
            ' Instalment mode has its own column set, including the payment-due and next-due
            ' columns, and shows the wait cursor during extraction.
            Me.Cursor = Cursors.Wait
            ' tipo scadenze
            Dim arCampi() As String = {"TF_NUMERO", "TF_TIPO_ES", "TF_NUMERO_ES", "TF_DATAFAT_ES", "TF_FORN", "AN_ANAG.AN_RAGSOC", "TF_VALUTA",
                                      "TF_IMPONVAL", "TF_IMPOSVAL", TotalSqlExpression(),
                                      "FF_TOTSCAD.TF_SCAD_PAGATE", AmountDueSqlExpression(), "TF_PAGAM", "TA_PAGAM.TA_DESCRI",
                                      "('') AS DATAPROXSCAD", "FF_TOTSCAD.TF_SCAD_DATAPROXSCAD",
                                      "TF_BLOB"}
            ' Passes a newly built filter rather than SELEZ, so ComponiSELEZ runs a second time in
            ' this mode.
            FF.ScadenzeFATT01_Estrai_Wpf(UC_ListWiew, arCampi, ComponiSELEZ(), Me)

            UC_ListWiew.SetGrigliaAttiva()

            VisuaTotali()

            Me.Cursor = Nothing
        Else
            ' Document mode is the default for any other item, including the first one.
            If ReloadDataSetOnly Then
                FF.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampi)
            Else
                FF.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampi, LoadCollectionManager, False)
            End If
            ' Totals are recomputed after each document or instalment load from whatever rows the
            ' grid now holds.
            VisuaTotali()


        End If


    End Sub
    ''' <summary>
    ''' Sums two groups over the grid rows: euro amounts (TF_IMPONLIRE, TF_IMPOSLIRE,
    ''' SALDOTOTFAT_EURO) and document-currency amounts (TF_IMPONVAL, TF_IMPOSVAL, SALDOTOTFAT).
    ''' Euro totals are shown when their document total is above zero; otherwise currency totals are
    ''' shown, and the label is cleared when both are zero or negative. When purchase prices are not
    ''' to be shown, the method returns before touching the label.
    ''' </summary>
    Sub VisuaTotali()
        If Gea.VisualizzaPrezziAcquisto() = False Then Exit Sub
        Dim TotImp As Double = 0
        Dim TotIVA As Double = 0
        Dim TotDoc As Double = 0
        Dim TotImpValuta As Double = 0
        Dim TotIVAValuta As Double = 0
        Dim TotDocValuta As Double = 0

        Dim DRV As DataRowView
        For Each DRV In UC_ListWiew.ListView1.Items

            ' Lets the UI process messages while looping over a possibly long list.
            Form.DoEvents()

            ' All three reads happen before any addition, so a row missing one of the columns adds
            ' nothing to that group, and the error is swallowed.
            Try
                Dim TF_IMPONLIRE As Double = CDbl(Conv(DRV("TF_IMPONLIRE"), VariantType.Double, ""))
                Dim TF_IMPOSLIRE As Double = CDbl(Conv(DRV("TF_IMPOSLIRE"), VariantType.Double, ""))
                Dim SALDOTOTFAT_EURO As Double = CDbl(Conv(DRV("SALDOTOTFAT_EURO"), VariantType.Double, ""))

                TotImp = TotImp + TF_IMPONLIRE
                TotIVA = TotIVA + TF_IMPOSLIRE
                TotDoc = TotDoc + SALDOTOTFAT_EURO
            Catch ex As Exception
            End Try

            Try
                Dim TF_IMPONVAL As Double = CDbl(Conv(DRV("TF_IMPONVAL"), VariantType.Double, ""))
                Dim TF_IMPOSVAL As Double = CDbl(Conv(DRV("TF_IMPOSVAL"), VariantType.Double, ""))
                Dim SALDOTOTFAT As Double = CDbl(Conv(DRV("SALDOTOTFAT"), VariantType.Double, ""))

                TotImpValuta = TotImpValuta + TF_IMPONVAL
                TotIVAValuta = TotIVAValuta + TF_IMPOSVAL
                TotDocValuta = TotDocValuta + SALDOTOTFAT
            Catch ex As Exception
            End Try


        Next

        Dim s As String = Traduci("Tot.Doc.", [Global].GlobalLanguage.ENG) & " : "

        If TotDoc > 0 Then
            s &= [Global].ConvNSFormat([Global].Arrotonda(TotDoc, Gea.GBL_ARROTONDAMENTO_EURO), 2, 0, True) & " " & Gea.GetGBL_EURO() & vbNewLine
            s &= Traduci("Tot.Impon.", [Global].GlobalLanguage.ENG) & " : " & [Global].ConvNSFormat([Global].Arrotonda(TotImp, Gea.GBL_ARROTONDAMENTO_EURO), 2, 0, True) & ", "
            s &= Traduci("Tot.IVA", [Global].GlobalLanguage.ENG) & " : " & [Global].ConvNSFormat([Global].Arrotonda(TotIVA, Gea.GBL_ARROTONDAMENTO_EURO), 2, 0, True)

            LabelTotali.Text = s

        Else
            If TotDocValuta > 0 Then
                ' Currency totals are shown without the euro symbol, but they are rounded with the
                ' same euro rounding setting.
                s &= [Global].ConvNSFormat([Global].Arrotonda(TotDocValuta, Gea.GBL_ARROTONDAMENTO_EURO), 2, 0, True) & vbNewLine
                s &= Traduci("Tot.Impon.", [Global].GlobalLanguage.ENG) & " : " & [Global].ConvNSFormat([Global].Arrotonda(TotImpValuta, Gea.GBL_ARROTONDAMENTO_EURO), 2, 0, True) & ", "
                s &= Traduci("Tot.IVA", [Global].GlobalLanguage.ENG) & " : " & [Global].ConvNSFormat([Global].Arrotonda(TotIVAValuta, Gea.GBL_ARROTONDAMENTO_EURO), 2, 0, True)

                LabelTotali.Text = s
            Else
                LabelTotali.Text = ""
            End If
        End If

        ' When the grid's configuration button is hidden, the label is moved up by 20 units.
        If [Global].GBL_LISTVIEW_BTNCONFIG_HIDE Then
            LabelTotali.Margin = New Thickness(0, -20, 10, 0)
        End If


    End Sub

    ''' <summary>
    ''' Shows the hint about the accounting module's schedule only in instalment mode and only
    ''' outside the start edition, and shows the line filters only in line mode.
    ''' </summary>
    Private Sub ComboBoxTipoEstr_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged
        TxtNoteTipoSel.Visibility = Windows.Visibility.Hidden

        If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Scadenze", [Global].GlobalLanguage.ENG) Then
            If Gea.IsStartVersion() = False Then
                TxtNoteTipoSel.Text = "Se Tipo Estr. 'Scadenze' non soddisfa le tue esigenze usa 'Scadenziario' presente nel modulo 'Contabilità'"
                TxtNoteTipoSel.Visibility = Windows.Visibility.Visible

            End If
        End If

        If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Righe", [Global].GlobalLanguage.ENG) Then
            PanelRighe.Visibility = Windows.Visibility.Visible
        Else
            PanelRighe.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
    Sub Importa(ByVal sender As Object, ByVal e As System.EventArgs)
        ALRINO.FormGestioneToolsImportaDati()
    End Sub
    ''' <summary>
    ''' Export is refused on cloud connections. Otherwise it warns about size, asks for a file (an
    ''' empty name means cancel), and exports the records matched by the same filter the grid uses.
    ''' </summary>
    Sub EsportaXML(ByVal sender As Object, ByVal e As System.EventArgs)
        If [Global].IsCloudConnection() Then
            [Global].Messaggio([Global].Traduci("Questa funzione serve per inviare dati dalle sedi distaccate (periferia) verso il database centrale.", [Global].GlobalLanguage.ENG) & vbNewLine &
                             [Global].Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud).", [Global].GlobalLanguage.ENG))
            Exit Sub
        End If

        [Global].Messaggio([Global].Traduci("Stanno per essere esportate tutte le righe visualizzate.", [Global].GlobalLanguage.ENG) & vbNewLine & vbNewLine &
                           [Global].Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud).", [Global].GlobalLanguage.ENG) & vbNewLine &
                           [Global].Traduci("Se le righe sono troppe potrebbero verificarsi errori e potrebbe essere necessario esportare in blocchi più piccoli", [Global].GlobalLanguage.ENG))


        Dim NomeFileDest As String = GlobForm.SaveDialog([Global].GetPath_Export() & "\FATTFORN.XML", "Esporta XML", GlobalFileType.eXML)

        If NomeFileDest = "" Then Exit Sub

        Dim FF As New FatturaFornitore

        Dim SELEZ As String = ComponiSELEZ()
        FF.EsportaXML(NomeFileDest, SELEZ)
    End Sub
    ''' <summary>
    ''' Batch action that sets each selected invoice's registration and accrual dates to its
    ''' document date and saves it. The confirmation says this rebuilds the payment schedule and
    ''' ledger entries. It requires a selection, a TF_NUMERO column (checked on the first selected
    ''' row) and document mode, and the confirmation box defaults to No.
    ''' </summary>
    Sub RicreaMovimenti()
        If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
            [Global].Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        Dim DRV1 As DataRowView
        Dim Doc_Num As Long

        Try
            DRV1 = DirectCast(UC_ListWiew.ListView1.SelectedItems(0), DataRowView)
            Doc_Num = Conv(DRV1("TF_NUMERO"), VariantType.Long)
        Catch ex As Exception
            [Global].Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
            Exit Sub
        End Try

        ' Only document mode is allowed, because the loop below reads TF_NUMERO from every
        ' selected row.
        If ComboBoxTipoEstr.SelectedItem <> [Global].Traduci("Documenti", [Global].GlobalLanguage.ENG) Then
            [Global].Messaggio("Questa funzione è disponibile solo selezionando 'Documenti' su Tipo Estrazione")
            Exit Sub
        End If

        Dim s As String = ""
        s &= [Global].Traduci("Attenzione !!", [Global].GlobalLanguage.ENG) & vbNewLine
        s &= [Global].Traduci("Questa funzione imposta Date di Registrazione e Competenza uguali alla Data del Documento", [Global].GlobalLanguage.ENG) & vbNewLine
        s &= [Global].Traduci("Questa possibilità non è consentita qualora la fattura sia stata caricata in ritardo sullo SDI", [Global].GlobalLanguage.ENG) & vbNewLine & vbNewLine
        s &= [Global].Traduci("Saranno ricreati lo scadenzario e i movimenti di prima nota", [Global].GlobalLanguage.ENG) & vbNewLine & vbNewLine
        s &= [Global].Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI", [Global].GlobalLanguage.ENG) & vbNewLine & vbNewLine
        s &= [Global].Traduci("Si vuole procedere ?", [Global].GlobalLanguage.ENG) & vbNewLine
        If GlobalF35.Wpf_MessageBox(s,
                                 Me.Title,
                                 System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        Dim sDelta As String = ""
        Try
            Dim FirstExec As Boolean = True

            Me.Cursor = Cursors.Wait

            Dim DRV As DataRowView
            ' Iterates over a copy of the selection, so the loop is not affected if the selection
            ' changes while DoEvents lets the UI run.
            For Each DRV In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()

                Form.DoEvents()

                Dim key As Long = Conv(DRV("TF_NUMERO"), VariantType.Long)
                ' Each invoice is reloaded from its key before being changed, so saves work on
                ' stored data rather than on grid values.
                Dim XDocFattPass As New FatturaFornitore(key, True)

                ' sDelta holds the invoice being processed, so the failure message names the one
                ' that raised the error; invoices saved earlier in the loop are not undone here.
                sDelta = ""
                sDelta &= "Fatt. numero " & Conv(XDocFattPass.Num_Es.Serie, VariantType.String) & Conv(XDocFattPass.Num_Es.Numero, VariantType.String)
                sDelta &= " del " & Conv(XDocFattPass.Num_Es.Data, VariantType.String)

                Dim SMsg As String = [Global].Traduci("Elaborazione in corso", [Global].GlobalLanguage.ENG) & " : " & sDelta
                [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, SMsg)
                Form.DoEvents()

                XDocFattPass.DataReg = XDocFattPass.Num_Es.Data
                XDocFattPass.DataComp = XDocFattPass.Num_Es.Data

                ' Saving applies the new dates; the first exception stops the whole batch and goes
                ' to the Catch, which resets the label and cursor.
                XDocFattPass.Salva()
            Next

            [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            Me.Cursor = Nothing

        Catch ex As Exception
            [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            Me.Cursor = Nothing
            [Global].Messaggio([Global].Traduci("Operazione fallita", [Global].GlobalLanguage.ENG) & " : " & sDelta)
        End Try

    End Sub

End Class
