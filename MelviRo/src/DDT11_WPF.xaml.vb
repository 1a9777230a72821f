' Lists transport documents, or technical interventions when TIPO_FORM is "I", in a filterable
' grid and launches editing, import, XML export, batch printing and electronic DDT creation from
' it. Loaded fills the filter controls and menus, then FGo builds a query through ComponiSELEZ and
' loads either document headers or detail rows into UC_ListWiew. Opening or creating a record goes
' through GestioneRecord, which shows a modal DdtDocumentWindow and reloads only the grid data
' when that dialog returns True. TIPO_FORM, Dipendente and the constructor's order reference must
' be set before the window loads, because Loaded reads them once. StampaTuttiDoc walks the
' selected grid rows and either prints each document or writes one XML file per document.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor

Partial Public Class DdtListWindow
    Inherits Window

    ''' <summary>
    ''' Order number passed to the constructor; when above zero, Loaded opens the window in the rows
    ''' view already filtered on this order.
    ''' </summary>
    Dim ParRighe_RifNumOrd As Long = 0
    ''' <summary>
    ''' Grid columns used for the document header view in normal mode; FGo passes this array to
    ''' LoadGridWpf.
    ''' </summary>
    Dim SoloCampi_DDT As String() = {"TB_NUMERO", "TB_TIPO_ES", "TB_NUMERO_ES", "TB_DATABOL_ES", "TB_CAUSALE", _
                                     "TB_CLISPED", "TB_RAGSOC", "TB_INIZIOTRASP"}
    ''' <summary>
    ''' Header columns for intervention mode ("I"); compared with the DDT list it adds TB_DIPENDENTE
    ''' and TB_RESA.
    ''' </summary>
    Dim SoloCampi_INT As String() = {"TB_NUMERO", "TB_TIPO_ES", "TB_NUMERO_ES", "TB_DATABOL_ES", "TB_CAUSALE", _
                                     "TB_CLISPED", "TB_RAGSOC", "TB_DIPENDENTE", "TB_INIZIOTRASP", "TB_RESA"}
    ''' <summary>
    ''' Starts as Nothing and is filled on the first full load of the rows view in FGo, then reused
    ''' by later loads and dataset reloads.
    ''' </summary>
    Dim SoloCampiDetails As String() = Nothing
    ''' <summary>
    ''' "I" switches the window to technical interventions: the title, help page, TB_TIPO_ES filter,
    ''' date range, employee label and grid columns all change; any other value gives the DDT list.
    ''' </summary>
    Public TIPO_FORM As String = ""
    ''' <summary>
    ''' Window title; Loaded replaces it before passing it to SetWindow when TIPO_FORM is "I".
    ''' </summary>
    Dim Desc_Form As String = "Elenco Documenti di Trasporto"

    ''' <summary>
    ''' Readable summary of the active filters, built up by ComponiSELEZ next to the SQL text, such
    ''' as "dal &lt;date&gt; al &lt;date&gt;, Serie A".
    ''' </summary>
    Dim Tipo_Estrazione As String = ""
    ''' <summary>
    ''' When not empty, Loaded copies it into ComboDipendente, so ComponiSELEZ filters TB_DIPENDENTE
    ''' on it from the first load.
    ''' </summary>
    Public Dipendente As String = ""
    Public DataIntervento As Date = #1/1/1900#
    Dim UltDataDoc_Da As Date = #1/1/1900#
    Dim UltDataDoc_A As Date = #1/1/1900#


    ''' <summary>
    ''' Returns a select expression named SALDOTOTFAT that adds taxable amount and tax; on
    ''' Access-like or SQL Server-like databases the sum is rounded to 2 decimals, otherwise it is
    ''' the plain sum.
    ''' </summary>
    Function QS_TotFat() As String
        'Totale delle fatture emesse
        Dim S As String
        S = "(TB_IMPONVAL + TB_IMPOSVAL) AS SALDOTOTFAT"
        If DBFunct.GetTipo_IsAccessLike = True Or DBFunct.GetTipo_IsSQLServerLike = True Then
            S = "(Round(TB_IMPONVAL + TB_IMPOSVAL, 2)) AS SALDOTOTFAT"
        End If
        Return S
    End Function
    ''' <summary>
    ''' A positive iRifNumOrd is stored for Loaded; zero or a negative value leaves the normal list
    ''' behaviour.
    ''' </summary>
    Sub New(Optional ByVal iRifNumOrd As Long = 0)
        MyBase.New()

        If iRifNumOrd > 0 Then ParRighe_RifNumOrd = iRifNumOrd

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        ' Menu bar controls stay hidden here and are configured later by SetControl in Loaded.
        UC_MenuBar.Loading_HideControls()

        ' Both filter panels stay hidden until Loaded has filled them; PanelRighe is later shown
        ' only in the "Righe e Lotti" view.
        PanelSel.Visibility = Windows.Visibility.Hidden
        PanelRighe.Visibility = Windows.Visibility.Hidden

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
    End Sub
    ''' <summary>
    ''' Runs once after the caller has set TIPO_FORM and Dipendente. It sets the title and help
    ''' page, hooks the menu bar and grid events, fills every filter control, applies the
    ''' intervention defaults, builds the menus and, depending on the order reference and the
    ''' auto-load setting, loads the grid.
    ''' </summary>
    Private Sub DDT11_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If TIPO_FORM = "I" Then Desc_Form = "Elenco Interventi Tecnici"
        GlobalF35.SetWindow(Me, Desc_Form, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        [Global].VENDOR_SITE_HELP_PAGETOVIEW = "DDT11A"
        If TIPO_FORM = "I" Then [Global].VENDOR_SITE_HELP_PAGETOVIEW = "DDT11B"


        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard)

        ' The menu bar raises these events; FGo runs through its default arguments, so a Go press
        ' does a full grid load.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord

        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click


        ' The filter code later compares the selected item with the translated text "Righe e
        ' Lotti", so these entries have to be added with the same Traduci call.
        ComboBoxTipoEstr.Items.Clear()
        ComboBoxTipoEstr.Items.Add([Global].Traduci("Documenti", [Global].GlobalLanguage.NomeFunzione))
        ComboBoxTipoEstr.Items.Add([Global].Traduci("Righe e Lotti", [Global].GlobalLanguage.NomeFunzione))
        ComboBoxTipoEstr.SelectedIndex = 0

        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Nessuno, "Cliente / Magazzino di Destinazione")
        LinkTableCliFor.TxtDesc.Background = Brushes.White

        Gea.SetComboBox_CausaleMagaz(ComboCausale)

        ALRINO.SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Nessuno, "Magazzino di Provenienza")

        Gea.SetComboBox_Progetto(ComboProgetto)

        Gea.SetComboBox_Pagamento(ComboPagam)

        Gea.SetComboBox_CliFor(ComboAgente, Gea.GetGBL_LISTE_TIPOLOGIAANAG_AGENTE)

        ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz)
        LinkTableArticolo.TxtDesc.Background = Brushes.White

        ' Default document date range runs from three months before today to today.
        DateTimeDaDataDoc.DateValue = CDate([Global].Conv(Now.AddMonths(-3), VariantType.Date))
        DateTimeADataDoc.DateValue = CDate([Global].Conv(Now, VariantType.Date))

        Gea.SetComboBox_Dipendente(ComboDipendente)

        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, , , New DDTClienti)

        'Visualizzazione dipendente
        If Dipendente <> "" Then ComboDipendente.Text = Dipendente
        ' Interventions can be scheduled ahead, so the upper date moves to two months after today.
        If TIPO_FORM = "I" Then
            DateTimeADataDoc.DateValue = CDate([Global].Conv(Now.AddMonths(2), VariantType.Date))
            LabelDipendente.Text = "Tecnico"
        End If


        CreaBarraMenu()

        If [Global].GetGBL_MSG_TOOLTIP_SHOW() = True Then
            PanelSel.ToolTip = [Global].Traduci("Inserire il valore di filtro sulla selezione", [Global].GlobalLanguage.NomeFunzione)
            SuperTextComandoSQL.ToolTip = [Global].Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", [Global].GlobalLanguage.NomeFunzione) & vbCrLf & [Global].Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", [Global].GlobalLanguage.NomeFunzione)
        End If

        PanelSel.Visibility = Windows.Visibility.Visible

        ' Setting SelectedIndex to 1 fires the selection handler that shows PanelRighe, and
        ' checking the box fires the handler that disables the date pickers, so the order filter
        ' applies to rows of any date.
        If ParRighe_RifNumOrd > 0 Then
            Me.WindowState = Windows.WindowState.Normal

            ComboBoxTipoEstr.SelectedIndex = 1
            CheckIgnoraFiltroDate.IsChecked = True

            TextRifOrd.Text = [Global].Conv(ParRighe_RifNumOrd, VariantType.String)
            ' The order-reference path loads the grid here, and the auto-load setting below can
            ' load it a second time.
            Call Me.FGo(False)
        End If

        ' When auto-load is off, the grid is left in its waiting state until the user presses Go.
        If [Global].APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            Call Me.FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub
    ''' <summary>
    ''' Shows the new-user help pointing at the New button only while no DDT exist; the flag keeps
    ''' it from reappearing on each later activation of this window instance.
    ''' </summary>
    Private Sub DDT11_WPF_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Gea.IsNewUserAlriNo = True Then
            If Gea.GBL_TOTALI_NUMDDT < 1 Then
                If bVisualizzatoAiutoNuovoUtente = True Then Exit Sub
                bVisualizzatoAiutoNuovoUtente = True

                [Global].ShowInfoHTML("WDOC11_I.HTM", "Per inserire una nuova registrazione premi 'Ctrl-N'" & vbCrLf & "oppure fai click sull'icona qui sopra", True, 3, UC_MenuBar.Btn_New)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Set on the first help display and never reset, so the help appears at most once per window
    ''' instance.
    ''' </summary>
    Dim bVisualizzatoAiutoNuovoUtente As Boolean = False

    ''' <summary>
    ''' Builds two extra menus: one for import and XML export, and one for printing and electronic
    ''' DDT creation, each wired to a method of this window.
    ''' </summary>
    Sub CreaBarraMenu()
        Dim M1 As MenuItem
        M1 = GlobalF35.Wpf_SetMenuItem("Importa/Esporta")
        M1.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa Documenti", AddressOf Me.Importa, "Import.png"))
        M1.Items.Add(GlobalF35.Wpf_SetMenuItem("Importazione DDT da flussi esterni Personalizzati", AddressOf Me.ImportaDDT, "Import.png"))
        M1.Items.Add(New Windows.Controls.Separator)
        M1.Items.Add(GlobalF35.Wpf_SetMenuItem("Esporta XML", AddressOf Me.EsportaXML, "ExpXML.png"))

        UC_MenuBar.AddMenu(M1)

        Dim M2 As MenuItem
        M2 = GlobalF35.Wpf_SetMenuItem("Documenti")
        M2.Items.Add(GlobalF35.Wpf_SetMenuItem("Stampa", AddressOf Me.StampaTutto, "print.png"))
        M2.Items.Add(GlobalF35.Wpf_SetMenuItem("Crea DDT Elettronici (Peppol)", AddressOf Me.E_DDT, "ExpXML.png"))

        UC_MenuBar.AddMenu(M2)
    End Sub
    ''' <summary>
    ''' Zero with IsInsert True opens an empty document in the detail window.
    ''' </summary>
    Sub FNewRecord()
        Call Me.GestioneRecord(0, True)
    End Sub
    ''' <summary>
    ''' Sends the highlighted row through the same path as a grid click, so both ways of opening use
    ''' the same ID lookup.
    ''' </summary>
    Sub FOpenRecord()
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim ROWSEL As DataRowView
            ROWSEL = CType(UC_ListWiew.ListView1.SelectedItem, DataRowView)
            LV_Selection_Click(ROWSEL)
        Else
            [Global].Messaggio("Selezionare la riga da gestire")
        End If
    End Sub
    ''' <summary>
    ''' Reads the document ID from TB_NUMERO and then from DB_NUMERO, ignoring errors from a missing
    ''' column. If both columns exist, DB_NUMERO wins. If neither gives a value, Numero stays 0 and
    ''' the user is asked to show the ID column.
    ''' </summary>
    Sub LV_Selection_Click(ByVal DRV As DataRowView)
        Dim Numero As Long = 0
        Try
            Try
                Numero = CLng([Global].Conv(DRV("TB_NUMERO"), VariantType.Long))
            Catch ex As Exception

            End Try
            Try
                Numero = CLng([Global].Conv(DRV("DB_NUMERO"), VariantType.Long))
            Catch ex As Exception

            End Try

            If Numero = 0 Then
                [Global].Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
                Exit Sub
            End If
            Me.GestioneRecord(Numero, False)

        Catch ex As Exception
            [Global].Messaggio([Global].Traduci("Operazione fallita", [Global].GlobalLanguage.NomeFunzione) & " : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the document modally with this window as owner and passes on the intervention mode.
    ''' Only a True dialog result triggers a refresh, and that refresh reloads the data set without
    ''' a full grid load.
    ''' </summary>
    Sub GestioneRecord(ByVal Numero As Long, ByVal IsInsert As Boolean)
        Dim F As New DdtDocumentWindow(Numero, IsInsert)
        F.TIPO_FORM = TIPO_FORM
        F.Owner = Me
        If F.ShowDialog = True Then Call Me.FGo(False, True)
    End Sub

    ''' <summary>
    ''' Disabling the pickers matches ComponiSELEZ, which adds the date condition only while this
    ''' box is unchecked.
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
    ''' Builds the WHERE and ORDER BY text used by FGo and EsportaXML from the current filter
    ''' controls. "WHERE 0 = 0" lets every later condition start with " AND ". Empty controls add
    ''' nothing. Each applied filter also extends Tipo_Estrazione. The RAGGRUPPA parameter does not
    ''' change the result.
    ''' </summary>
    Function ComponiSELEZ(Optional ByVal RAGGRUPPA As Boolean = False) As String
        Dim S As String
        S = "WHERE 0 = 0"

        'Filtro DDT/Intervento Tecnico
        If TIPO_FORM = "I" Then
            ' Interventions are the documents whose TB_TIPO_ES equals the services type; the DDT
            ' list shows every other type.
            S = S & " AND TB_TIPO_ES = " & DBFunct.CSQL(Gea.GBL_TIPODDT_PRESTAZIONI)
        Else
            S = S & " AND TB_TIPO_ES <> " & DBFunct.CSQL(Gea.GBL_TIPODDT_PRESTAZIONI)
        End If

        'Sezionale
        Dim S_Sezionale As String

        'Filtro Date
        If CheckIgnoraFiltroDate.IsChecked = False Then
            ' The range includes both ends, from the "da" picker to the "a" picker.
            S = S & " AND TB_DATABOL_ES BETWEEN " & DBFunct.CSQL([Global].Conv(DateTimeDaDataDoc.DateValue, VariantType.Date), ConvSQL.Data)
            S = S & " AND " & DBFunct.CSQL([Global].Conv(DateTimeADataDoc.DateValue, VariantType.Date), ConvSQL.Data)

            'Tipo_Estrazione
            Tipo_Estrazione = ""
            Tipo_Estrazione = Tipo_Estrazione & "dal " + [Global].Conv(DateTimeDaDataDoc.DateValue, VariantType.String)
            Tipo_Estrazione = Tipo_Estrazione & " al " + [Global].Conv(DateTimeADataDoc.DateValue, VariantType.String)
        End If

        ' A series entered here adds a second TB_TIPO_ES condition alongside the DDT/intervention
        ' one, so in intervention mode any other series gives an empty result.
        S_Sezionale = [Global].Conv(TxtSezionale.Text, VariantType.String)
        If S_Sezionale <> "" Then
            S = S & " AND TB_TIPO_ES = " & DBFunct.CSQL(S_Sezionale)
            'Tipo_Estrazione
            Tipo_Estrazione = Tipo_Estrazione & ", Serie " & [Global].Conv(S_Sezionale, VariantType.String)
        End If

        ' With only the "from" number filled, the filter is an exact match, for example "10"
        ' selects number 10 alone; with only the "to" number filled, no number filter is applied.
        If [Global].Conv(txtDaNumero.Text, VariantType.String) <> "" And [Global].Conv(txtANumero.Text, VariantType.String) = "" Then
            S = S & " AND TB_NUMERO_ES = " & DBFunct.CSQL([Global].Conv(txtDaNumero.Text, VariantType.String), ConvSQL.AddDelimitatoreDestra)
            'Tipo_Estrazione
            Tipo_Estrazione = Tipo_Estrazione & ", numero " & [Global].Conv(txtDaNumero.Text, VariantType.String)
        End If

        ' With both numbers filled, for example "10" and "20", the filter keeps numbers 10 to 20
        ' inclusive.
        If [Global].Conv(txtDaNumero.Text, VariantType.String) <> "" And [Global].Conv(txtANumero.Text, VariantType.String) <> "" Then
            S = S & " AND TB_NUMERO_ES BETWEEN " & DBFunct.CSQL([Global].Conv(txtDaNumero.Text, VariantType.String), ConvSQL.AddDelimitatoreDestra)
            S = S & " AND " & DBFunct.CSQL([Global].Conv(txtANumero.Text, VariantType.String), ConvSQL.AddDelimitatoreDestra)
            'Tipo_Estrazione
            Tipo_Estrazione = Tipo_Estrazione & ", dal numero " & [Global].Conv(txtDaNumero.Text, VariantType.String)
            Tipo_Estrazione = Tipo_Estrazione & " al " & [Global].Conv(txtANumero.Text, VariantType.String)
        End If

        Dim S_FiltroRighe As String
        ' Row-level filters on DB_ columns are added only in the rows view, because FGo queries
        ' the BO_DETTAGLIO table only there.
        If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Righe e Lotti", [Global].GlobalLanguage.NomeFunzione) Then

            ' An article code takes precedence; the description LIKE filter is used only when the
            ' code box is empty.
            S_FiltroRighe = LinkTableArticolo.TxtCod.Text
            If S_FiltroRighe <> "" Then
                S = S & " AND DB_ART = " & DBFunct.CSQL(S_FiltroRighe)
                'Tipo_Estrazione
                Tipo_Estrazione = Tipo_Estrazione & ", Cod.Prodotto " & [Global].Conv(S_FiltroRighe, VariantType.String)
            Else
                S_FiltroRighe = LinkTableArticolo.TxtDesc.Text
                If S_FiltroRighe <> "" Then
                    S = S & " And DB_DESCRART Like " & DBFunct.CSQL(S_FiltroRighe, , True)
                    'Tipo_Estrazione
                    Tipo_Estrazione = Tipo_Estrazione & ", Desc.Prodotto " & [Global].Conv(S_FiltroRighe, VariantType.String)
                End If
            End If


            S_FiltroRighe = TxtLotto.Text
            If S_FiltroRighe <> "" Then
                S = S & " AND DB_LOTTO1 LIKE " & DBFunct.CSQL(S_FiltroRighe, , True)
                'Tipo_Estrazione
                Tipo_Estrazione = Tipo_Estrazione & ", Lotto " & [Global].Conv(S_FiltroRighe, VariantType.String)
            End If

            ' The order reference set by the constructor path ends up here as a DB_NUMORD
            ' condition.
            S_FiltroRighe = [Global].Conv(TextRifOrd.Text, VariantType.String)
            If S_FiltroRighe <> "" Then
                S = S & " AND DB_NUMORD = " & DBFunct.CSQL(S_FiltroRighe, ConvSQL.AddDelimitatoreDestra)
            End If

        End If

        ' Client code takes precedence over a LIKE match on the business name, in the same way as
        ' the article filter.
        S_FiltroRighe = LinkTableCliFor.TxtCod.Text
        If S_FiltroRighe <> "" Then
            S = S & " AND TB_CLIFAT = " & DBFunct.CSQL(S_FiltroRighe)
            'Tipo_Estrazione
            Tipo_Estrazione = Tipo_Estrazione & ", Cod.Cliente " & [Global].Conv(S_FiltroRighe, VariantType.String)
        Else
            S_FiltroRighe = LinkTableCliFor.TxtDesc.Text
            If S_FiltroRighe <> "" Then
                S = S & " AND TB_RAGSOC LIKE " & DBFunct.CSQL(S_FiltroRighe, , True)
                'Tipo_Estrazione
                Tipo_Estrazione = Tipo_Estrazione & ", Rag.Soc.Cliente " & [Global].Conv(S_FiltroRighe, VariantType.String)
            End If
        End If

        S_FiltroRighe = Form.GetComboBox_Value(ComboCausale)
        If S_FiltroRighe <> "" Then
            S = S & " AND TB_CAUSALE = " & DBFunct.CSQL(S_FiltroRighe)
            'Tipo_Estrazione
            Tipo_Estrazione = Tipo_Estrazione & ", Causale " & [Global].Conv(S_FiltroRighe, VariantType.String)
        End If


        S_FiltroRighe = LinkTableMagaz.TxtCod.Text
        If S_FiltroRighe <> "" Then
            S = S & " AND TB_MAGAZ = " & DBFunct.CSQL(S_FiltroRighe)
            'Tipo_Estrazione
            Tipo_Estrazione = Tipo_Estrazione & ", Cod.Magaz " & [Global].Conv(S_FiltroRighe, VariantType.String)
        End If

        ' An explicitly chosen project filters on that project alone; otherwise, when ALRINO
        ' returns a non-empty project list, TB_PROGETTO is limited to that list.
        S_FiltroRighe = Form.GetComboBox_Value(ComboProgetto)
        If S_FiltroRighe <> "" Then
            S = S & " AND TB_PROGETTO = " & DBFunct.CSQL(S_FiltroRighe)
            'Tipo_Estrazione
            Tipo_Estrazione = Tipo_Estrazione & ", Cod.Progetto " & [Global].Conv(S_FiltroRighe, VariantType.String)
        Else
            'filtro progetto
            Dim QSProg As String = ""
            QSProg = ALRINO.CSQL_GetElencoProgetti_FromProgettoDiRiferimento

            If QSProg <> "" Then
                S = S & " AND " & "TB_PROGETTO IN " & QSProg
            End If
        End If

        S_FiltroRighe = Form.GetComboBox_Value(ComboPagam)
        If S_FiltroRighe <> "" Then
            S = S & " And TB_PAGAM = " & DBFunct.CSQL(S_FiltroRighe)
            'Tipo_Estrazione
            Tipo_Estrazione = Tipo_Estrazione & ", Cod.Pagamento " & [Global].Conv(S_FiltroRighe, VariantType.String)
        End If

        S_FiltroRighe = Form.GetComboBox_Value(ComboAgente)
        If S_FiltroRighe <> "" Then
            S = S & " And TB_AGENTE = " & DBFunct.CSQL(S_FiltroRighe)
            'Tipo_Estrazione
            Tipo_Estrazione = Tipo_Estrazione & ", Cod.Agente " & [Global].Conv(S_FiltroRighe, VariantType.String)
        End If

        ' Uses the combo's displayed text, which is where Loaded puts the Dipendente value passed
        ' in by the caller.
        S_FiltroRighe = ComboDipendente.Text
        If S_FiltroRighe <> "" Then
            S = S & " AND TB_DIPENDENTE = " & DBFunct.CSQL(S_FiltroRighe)
            'Tipo_Estrazione
            Tipo_Estrazione = Tipo_Estrazione & ", Addetto " & [Global].Conv(S_FiltroRighe, VariantType.String)
        End If

        ' Free SQL from the command box is wrapped in parentheses so that any OR inside it cannot
        ' widen the earlier AND conditions.
        S_FiltroRighe = [Global].Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        If S_FiltroRighe <> "" Then
            S = S & " AND (" & S_FiltroRighe & ")"
        End If

        ' Newest documents come first; documents with the same date are ordered by number, highest
        ' first.
        S = S & " ORDER BY TB_DATABOL_ES DESC "

        S = S & ", TB_NUMERO_ES DESC"

        Return S
    End Function

    ''' <summary>
    ''' Loads the grid with the current filters. The rows view uses DDTCliente_Riga and BO_DETTAGLIO
    ''' columns, and the documents view uses the DDT or INT header columns. ReloadDataSetOnly True
    ''' refreshes the data with the existing layout. LoadCollectionManager is passed through to
    ''' LoadGridWpf on full loads.
    ''' </summary>
    Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Dim Doc11 As New DDTClienti
        Dim S As String

        S = ComponiSELEZ()

        If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Righe e Lotti", [Global].GlobalLanguage.NomeFunzione) Then
            Dim RigaVuota As New DDTCliente_Riga

            If ReloadDataSetOnly = True Then
                Doc11.LoadGridWpf_ReloadDataSet(UC_ListWiew, S, SoloCampiDetails, RigaVuota, "BO_DETTAGLIO")
            Else
                ' The detail column list is built only once, because it includes the amount
                ' expression from Doc11.CreaStringaImporto; later calls reuse the stored array.
                If SoloCampiDetails Is Nothing Then SoloCampiDetails = {"DB_NUMERO", "BO_TESTATA.TB_NUMERO_ES", "BO_TESTATA.TB_DATABOL_ES", "BO_TESTATA.TB_CLISPED", "BO_TESTATA.TB_RAGSOC", _
                                                                        "DB_ART", "DB_DESCRART", "DB_VAR", "DB_UNMIS", "DB_QTA", "DB_PREZZO", "DB_SC1", "DB_SC2", "DB_SC3", _
                                                                        Doc11.CreaStringaImporto, "DB_LOTTO1"}
                Doc11.LoadGridWpf(UC_ListWiew, S, SoloCampiDetails, LoadCollectionManager, False, RigaVuota, "BO_DETTAGLIO")
            End If

            UC_ListWiew.SetGrigliaAttiva()
        Else
            Dim SoloCampi As String()
            SoloCampi = SoloCampi_DDT

            ' The grid heading key follows the mode: "DDT" for transport documents and "INT" for
            ' interventions.
            Doc11.sIntestazioneGriglie = "DDT"
            If TIPO_FORM = "I" Then
                SoloCampi = SoloCampi_INT
                Doc11.sIntestazioneGriglie = "INT"
            End If

            If ReloadDataSetOnly = True Then
                Doc11.LoadGridWpf_ReloadDataSet(UC_ListWiew, S, SoloCampi)
            Else
                Doc11.LoadGridWpf(UC_ListWiew, S, SoloCampi, LoadCollectionManager)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Leaving the rows view hides the row filters and clears the lot and article code, so they
    ''' start empty when the user returns to that view.
    ''' </summary>
    Private Sub ComboBoxTipoEstr_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged
        If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Righe e Lotti", [Global].GlobalLanguage.NomeFunzione) Then
            PanelRighe.Visibility = Windows.Visibility.Visible
        Else
            PanelRighe.Visibility = Windows.Visibility.Hidden
            TxtLotto.Text = ""
            LinkTableArticolo.TxtCod.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' Exports the documents matching the current filters to an XML file chosen by the user. Cloud
    ''' connections are refused before any dialog, and cancelling the save dialog (empty path) stops
    ''' the export.
    ''' </summary>
    Sub EsportaXML(ByVal sender As Object, ByVal e As System.EventArgs)
        '---------------------------------------------------------------------------------------------------------------
        If [Global].IsCloudConnection = True Then
            [Global].Messaggio([Global].Traduci("Questa funzione serve per inviare dati dalle sedi distaccate (periferia) verso il database centrale.", [Global].GlobalLanguage.NomeFunzione) & vbCrLf & [Global].Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud).", [Global].GlobalLanguage.NomeFunzione))
            Exit Sub
        End If
        '---------------------------------------------------------------------------------------------------------------
        [Global].Messaggio([Global].Traduci("Stanno per essere esportate tutte le righe visualizzate.", [Global].GlobalLanguage.NomeFunzione) & vbCrLf & vbCrLf & [Global].Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud).", [Global].GlobalLanguage.NomeFunzione) & vbCrLf & [Global].Traduci("Se le righe sono troppe potrebbero verificarsi errori e potrebbe essere necessario esportare in blocchi più piccoli", [Global].GlobalLanguage.NomeFunzione))
        Dim sFileOut As String

        sFileOut = GlobForm.SaveDialog([Global].GetPath_Export & "\" & "DDT.XML", "Esporta XML", [Global].GlobalFileType.XML)
        If sFileOut = "" Then Exit Sub


        Dim Doc11 As New DDTClienti
        ' Uses the same WHERE text as the grid, so the export follows the visible filters rather
        ' than the selected rows.
        Doc11.EsportaXML(sFileOut, ComponiSELEZ(), True)

    End Sub

    Sub Importa(ByVal sender As Object, ByVal e As System.EventArgs)
        ALRINO.FormGestioneToolsImportaDati()
    End Sub

    ''' <summary>
    ''' Opens the custom-flow import window modally; the list is not reloaded afterwards.
    ''' </summary>
    Sub ImportaDDT(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim f As New DdtImportWindow
        f.ShowDialog()
    End Sub

    Sub StampaTutto(ByVal sender As Object, ByVal e As System.EventArgs)
        Call StampaTuttiDoc()
    End Sub
    ''' <summary>
    ''' The premium check must pass before electronic DDT files are created; otherwise nothing
    ''' happens.
    ''' </summary>
    Sub E_DDT(ByVal sender As Object, ByVal e As System.EventArgs)
        'Chiave Utilizzata
        If GeaPRM.IsPremiumVersion(False, , "DDT01.EFattura") = False Then Exit Sub
        '----------------------------------------------------------------------------------

        Call StampaTuttiDoc(True)
    End Sub
    ''' <summary>
    ''' Works on the selected grid rows, only in the Documents view. It either sends each document
    ''' to a printer chosen once at the start, or, with CREADDTELETTRONICO True, writes one XML file
    ''' per printed document into the e-invoice folder.
    ''' </summary>
    Sub StampaTuttiDoc(Optional ByVal CREADDTELETTRONICO As Boolean = False)

        If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
            [Global].Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        Dim DRV As DataRowView
        Dim Numero As Long
        '-------------------------------------------
        Try
            ' The first selected row must contain TB_NUMERO; without that column the function
            ' stops before anything is processed.
            DRV = CType(UC_ListWiew.ListView1.SelectedItems(0), DataRowView)
            Numero = CLng([Global].Conv(DRV("TB_NUMERO"), VariantType.Long))
        Catch ex As Exception
            [Global].Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
            Exit Sub
        End Try
        '-------------------------------------------


        If ComboBoxTipoEstr.SelectedItem <> [Global].Traduci("Documenti", [Global].GlobalLanguage.NomeFunzione) Then
            [Global].Messaggio("Questa funzione è disponibile solo selezionando 'Documenti' su Tipo Estrazione")
            Exit Sub
        End If

        Dim RisErr As String()
        ReDim RisErr(0)


        'DestFolder
        Dim DestFolder As String = ""
        DestFolder = Gea.GetPath_EFATTURE()
        '---------------------------------------------------------------------------------------------------------------
        Dim Doc_Errore As String = ""


        Try
            Dim ObjIdentEff As Object
            Dim sMes As String = ""

            Dim StampaDoc As New DBClass
            ObjIdentEff = Nothing

            sMes = ""
            If CREADDTELETTRONICO = True Then
                sMes = sMes & [Global].Traduci("Verranno creati i files XML dei documenti selezionati nella cartella", [Global].GlobalLanguage.NomeFunzione) & vbCrLf & _
                DestFolder & vbCrLf
            Else
                sMes = sMes & [Global].Traduci("Questa funzione stamperà i documenti selezionati", [Global].GlobalLanguage.NomeFunzione) & vbCrLf
                sMes = sMes & [Global].Traduci("Saranno creati i movimenti di magazzino", [Global].GlobalLanguage.NomeFunzione) & vbCrLf
                sMes = sMes & [Global].Traduci("Si vuole procedere ?", [Global].GlobalLanguage.NomeFunzione) & vbCrLf
                ' Shows the confirmation message and printer choice; a Nothing result means the
                ' user cancelled, and nothing is printed.
                ObjIdentEff = StampaDoc.Stampa_DbClassSetPrinter(Printer.TypePrint.Printer, False, "", True, "ASK", sMes, False)
                If ObjIdentEff Is Nothing Then Exit Sub
            End If

            Me.Cursor = Cursors.Wait

            ' The selection is copied into a list before the loop, and DoEvents keeps the window
            ' repainting while each document is loaded and processed.
            For Each DRV In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
                Call Form.DoEvents()

                Numero = CLng([Global].Conv(DRV("TB_NUMERO"), VariantType.Long))

                ' Doc_Errore is rebuilt from series, number and date for each document, so a
                ' failure message names the document that was being processed.
                Dim Docu As New DDTClienti(Numero, True)
                Doc_Errore = ""
                Doc_Errore = Doc_Errore & "DDT numero " & [Global].Conv(Docu.Num_Es.Serie, VariantType.String) & [Global].Conv(Docu.Num_Es.Numero, VariantType.String)
                Doc_Errore = Doc_Errore & " del " & [Global].Conv(Docu.Num_Es.Data, VariantType.String)

                Dim ssMail As String = [Global].Traduci("Elaborazione in corso", [Global].GlobalLanguage.NomeFunzione) & " : " & Doc_Errore
                Call [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, ssMail)

                Call Form.DoEvents()

                If CREADDTELETTRONICO = True Then
                    ' A document number of 0 means the DDT has not been printed yet; it is
                    ' reported and skipped, and the loop moves on to the next one.
                    If Docu.Num_Es.Numero = 0 Then
                        [Global].Messaggio("Il DDT del " & [Global].Conv(Docu.Num_Es.Data, VariantType.String) & " (ID" & [Global].Conv(Docu.Numero, VariantType.String) & ") non è stato stampato." & vbCrLf & "Per generare il file occorre prima stamparlo.")
                    Else
                        ' The file name joins series and number, so series "A" with number 12
                        ' gives E_DDT_A12.xml in DestFolder.
                        Dim FileNome As String = DestFolder & "\E_DDT_" & [Global].Conv(Docu.Num_Es.Serie, VariantType.String) & [Global].Conv(Docu.Num_Es.Numero, VariantType.String) & ".xml"
                        Docu.Crea_E_DDT_Peppol(FileNome, False)
                    End If
                Else
                    ' Every document is queued on the same printer object, and the actual print
                    ' runs once after the loop through Stampa_DbClassEseguiStampa.
                    Docu.SetPrinterOffice(ObjIdentEff)
                    Docu.Stampa("", False)
                End If
            Next DRV
            Call [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            Me.Cursor = Nothing

            If CREADDTELETTRONICO = True Then
            Else
                Call StampaDoc.Stampa_DbClassEseguiStampa(ObjIdentEff)
            End If

        Catch ex As Exception
            ' On failure the progress label and cursor are reset before the message naming the
            ' current document is shown.
            Call [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            Me.Cursor = Nothing
            [Global].Messaggio([Global].Traduci("Operazione fallita", [Global].GlobalLanguage.NomeFunzione) & " : " & Doc_Errore)
        End Try

        Try
            ' A log is written only when RisErr has more than its single starting element. The
            ' name joins the ConvD_AAAAMMGG date with hour, minute and second, the file is opened
            ' through ExecuteWinCmd, and any failure in this step is ignored.
            If UBound(RisErr) > 0 Then
                Dim FileLog As String
                FileLog = [Global].GetPath_Log() & "\" & "Errori_Elenco_Fatture_" & [Global].ConvD_AAAAMMGG(Now, False) & "_" & Now.Hour & Now.Minute & Now.Second & ".txt"
                ClsB_Base.IO.IOWriteTextFile(FileLog, RisErr)
                Call [Global].ExecuteWinCmd(FileLog)
            End If
        Catch ex As Exception

        End Try

    End Sub

End Class
