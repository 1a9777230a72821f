Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports ClsB_Base
Imports ClsB_Base.Constants
Imports LormeTo
Imports LormeTo.Gea
Imports ClsB_Base.IO
Imports System.Net.Mail
Imports System.ComponentModel
Imports ClsB_BaseUC
Imports GarroNor
Imports ClsB_Base.Enums.BaseEnums


''' <summary>
''' A WPF window that lists payment deadlines of one type, active or passive, chosen with ComboTipo.
''' ComponiSELEZ turns the filter panel into a WHERE clause, and FGo hands that clause to
''' LormeTo.Scadenzario to fill UC_ListWiew. Row events open ScadenzaWindow for a single deadline.
''' The menu actions (payments, effects, CSV closing, statements, export) read the selected grid
''' rows, the rows of the current filter, or the query the grid last ran, and most of them end by
''' calling FGo to reload the rows.
''' </summary>
Public Class PaymentDeadlinesWindow

    ''' <summary>
    ''' Columns the grid is limited to, passed to the Scadenzario loader on both full and
    ''' dataset-only loads. SC_CLIFOR, SC_DATASCAD, SC_TIPODOC, SC_NUMDOC and SC_DATADOC must stay
    ''' because GetPKScad and VerificaPresenzaCampiChiave read them. SC_CONTOCORRENTE,
    ''' SC_COMMISSIONI, SC_DESCRIPAGAM, SC_IMPORTO and SC_IMPPAGATO are also required by
    ''' VerificaColonneObbligatorie before payments are registered. The twelfth entry is not a
    ''' column name but the text returned by QS_SCAD, evaluated once while the window is being
    ''' constructed.
    ''' </summary>
    Dim SoloCampi() As String = {"SC_CLIFOR",
                                "AN_ANAG.AN_RAGSOC",
                                "SC_DATASCAD",
                                "SC_DATAEFFPAG",
                                "SC_TIPODOC",
                                "SC_NUMDOC",
                                "SC_DATADOC",
                                "SC_MODALITA",
                                "SC_IMPORTO",
                                "SC_IMPPAGATO",
                                "SC_PAGATO",
                                Me.QS_SCAD,
                                "SC_NOTE",
                                "SC_DESCRIPAGAM",
                                "SC_CONTOCORRENTE",
                                "TA_CONTOCORRENTE.TA_BANCA",
                                "SC_COMMISSIONI"
                                }

    ''' <summary>
    ''' Returns the column expression supplied by a fresh LormeTo.Scadenzario through
    ''' Get_QS_SCADUTA; this window only places it in SoloCampi and never reads the text itself.
    ''' </summary>
    Public Function QS_SCAD() As String
        Dim a_TK_SC As New LormeTo.Scadenzario()
        Return a_TK_SC.Get_QS_SCADUTA
    End Function

    ''' <summary>
    ''' Full query text the grid last ran, copied from the Scadenzario object at the end of every
    ''' FGo. Effetti_PresentaCC and StampaEstrConto reopen this text, so they work on the rows of
    ''' the last load and not on filter changes made since. Before the first FGo it is empty.
    ''' </summary>
    Dim LoadGridWpf_QueryString As String = ""
    ''' <summary>
    ''' Set by FGo after CreaBarraMenu has run, so the Funzioni, Effetti and Stampe menus are added
    ''' to the bar once, on the first load, and not again on each reload.
    ''' </summary>
    Private bAggiuntoMenu As Boolean = False

    '
    ' Chiamata da Contabilità
    '
    Public NumMovCont As Long = 0
    ''' <summary>
    ''' When ChiamataDaCont02 is True, CreaBarraMenu leaves out the Effetti and Stampe menus.
    ''' Pagato_Esegui then stores the number of the accounting movement it creates in NumMovCont and
    ''' closes the window instead of reloading the grid, so the caller reads NumMovCont after the
    ''' window has closed.
    ''' </summary>
    Public ChiamataDaCont02 As Boolean = False

    '
    ' Creazione della finestra SCAD12 con filtro o comando SQL fisso
    '
    Private ComandoSQL As String = ""

    '     
    ' Chiave corrente dell'elenco
    '
    Dim ListKey As Scadenzario_Chiave

    '
    ' Parametri di ingresso gestiti attraverso i campi di filtro della maschera
    '
    Public Par_Clifor As String = ""
    ''' <summary>
    ''' Par_Clifor and Par_Tipo are read only in the Loaded handler, so a caller must set them
    ''' before the window is shown. Par_Tipo replaces the default "ATTIVE" text of ComboTipo, and
    ''' Par_Clifor is written into the customer/supplier code box.
    ''' </summary>
    Public Par_Tipo As String = ""
    ''' <summary>
    ''' When greater than zero, Loaded unticks the open-only box and seeds the free SQL text with a
    ''' document reference condition. For example, 1234 with type ATTIVE gives "SC_RIFFATT = 1234",
    ''' and with any other type it gives "SC_RIFFATTFORN = 1234".
    ''' </summary>
    Public Par_RifFatt As Long = 0

    Friend WithEvents LabelWarningMod As System.Windows.Forms.Label

    '
    ' Indica se la chiamata arriva da una maschera di Cliente/Fornitore e deve
    ' quindi passare anche il parametro di auto start della query e selezionare
    ' automaticamente gli elementi filtrati sui Cliente/Fornitore
    '
    Public Par_AutoStart As Boolean = False

    ''' <summary>
    ''' The menu bar controls and the filter panel stay hidden here and are shown again only at the
    ''' end of the Loaded handler, after the combos and defaults are in place.
    ''' </summary>
    Sub New()
        ' Chiamata richiesta da designer.
        InitializeComponent()

        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Collapsed
        Label_Totali.Text = ""
    End Sub

    ''' <summary>
    ''' Set-up order matters: handlers and combos come first, then the default filter values, then
    ''' the caller's parameters overriding them, then the SQL editor. Last, the panel is shown and
    ''' the grid is either loaded or left waiting.
    ''' </summary>
    Private Sub SCAD12_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        SetWindow(Me, "Incassi e Pagamenti", True)
        GeaForm.VerificaCodiceIdentificazione(False)

        '
        ' Inizializzazione barra dei menu
        '
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager, Nothing, "")
        ' The menu bar's Go, New and Open events are routed to FGo, FNewRecord and FOpenRecord.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord

        ' Routines selezione e change 
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click
        ' A double click on a row opens it through LV_Selection_Click, while a change of selection
        ' recomputes the totals label through LV_Selection_Changed.
        AddHandler UC_ListWiew.Selection_Changed, AddressOf LV_Selection_Changed

        '
        ' Riempimento combo
        '
        Gea.SetComboBox_TipoScadenze(ComboTipo)
        ' The combos are filled before the initial values below, so that SelectedIndex 0 and the
        ' "ATTIVE" text refer to items that already exist.
        Gea.SetComboBox_Modalita(ComboModalita)
        ALRINO.SetLinkTables(LinkTableForn, GEA_SetLinkTable.Anag, "Debitore/Creditore", "", True, True, False)
        Gea.SetComboBox_CliFor(ComboAgente, Gea.GetGBL_LISTE_TIPOLOGIAANAG_AGENTE())
        Gea.SetComboBox_ContoCorrente(ComboContoCorrente)
        Gea.SetComboBox_Progetto(ComboProgetto)

        '
        ' Valori iniziali
        '
        ComboTipo.SelectedIndex = 0
        CheckBoxScadenzeAperte.IsChecked = True
        ' The default bounds 01/01/2000 and 31/12/2100 mean no filter, because ComponiSELEZ adds a
        ' date range only when the from-date year is above 2000 or the to-date year is below 2100.
        ' For example, a from-date of 15/03/2023 with the default end date gives a BETWEEN clause
        ' on that column, while the untouched defaults add none.
        DateTimePicker_DaDataScad.DateValue = ClsB_Base.Conv("01/01/2000", VariantType.Date)
        DateTimePicker_ADataScad.DateValue = ClsB_Base.Conv("31/12/2100", VariantType.Date)
        DateTimeDaDataFat.DateValue = ClsB_Base.Conv("01/01/2000", VariantType.Date)
        DateTimeADataFat.DateValue = ClsB_Base.Conv("31/12/2100", VariantType.Date)
        DateTimeDaDataEffPag.DateValue = ClsB_Base.Conv("01/01/2000", VariantType.Date)
        DateTimeADataEffPag.DateValue = ClsB_Base.Conv("31/12/2100", VariantType.Date)

        ComboTipo.Text = "ATTIVE"

        If Par_Tipo <> "" Then
            ComboTipo.Text = Par_Tipo
        End If

        If Par_Clifor <> "" Then
            LinkTableForn.TxtCod.Text = Par_Clifor
        End If

        ' A document reference disables the open-only filter, so that deadlines already paid for
        ' that document are listed as well.
        If Par_RifFatt > 0 Then
            CheckBoxScadenzeAperte.IsChecked = False
            If ComboTipo.Text = "ATTIVE" Then
                SuperTextComandoSQL.TextBase = "SC_RIFFATT = " & Par_RifFatt
            Else
                SuperTextComandoSQL.TextBase = "SC_RIFFATTFORN = " & Par_RifFatt
            End If
        End If

        If Me.ComandoSQL <> "" Then
            SuperTextComandoSQL.TextBase = Me.ComandoSQL
            FGo()
        End If

        Label_Totali.Text = ""
        UC_ListWiew.Visibility = Windows.Visibility.Collapsed

        ' The SQL editor's TextBase is appended by ComponiSELEZ inside "AND ( ... )". Whatever is
        ' typed here, or seeded from Par_RifFatt, therefore narrows the normal filters rather than
        ' replacing them.
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.AllFile, New LormeTo.Scadenzario())

        ' Tooltips are set only when the global tooltip option is on.
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", Global.ClsB_Base.GlobalLanguage.Language_IT)
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) + Chr(10) &
                Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", Global.ClsB_Base.GlobalLanguage.Language_IT)
        End If

        PanelSel.Visibility = Windows.Visibility.Visible
        ' With automatic loading, the grid is filled at once through FGo(False), a full load
        ' without the collection manager. Otherwise the grid stays in its waiting state until the
        ' user presses Go.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub

    ''' <summary>
    ''' Builds the extra menus and is called only from FGo, guarded by bAggiuntoMenu. The Funzioni
    ''' menu is added in every case, while the Effetti and Stampe menus are left out when the window
    ''' was opened from accounting (ChiamataDaCont02).
    ''' </summary>
    Public Sub CreaBarraMenu()

        '
        ' Funzioni
        '
        Dim MenuItem_File As MenuItem = Wpf_SetMenuItem("Funzioni")
        ' Items added with a handler are bound to methods that take (sender, e), so
        ' PagatoS_Multiplo and ChiudiScadAttiveDaCSV must keep that signature.
        MenuItem_File.Items.Add(Wpf_SetMenuItem("Registrazione Pagamenti con SINGOLO Movimento di Contabilità (DISCONNESSO)", AddressOf PagatoS_Multiplo))
        MenuItem_File.Items.Add(Wpf_SetMenuItem("Chiudi Scadenze Attive da File CSV", AddressOf ChiudiScadAttiveDaCSV))
        UC_MenuBar.AddMenu(MenuItem_File)

        If ChiamataDaCont02 Then
        Else

            '
            ' Menu effetti
            '
            Dim MenuItem_Effetti As MenuItem = Wpf_SetMenuItem("Effetti")
            MenuItem_Effetti.Items.Add(Wpf_SetMenuItem("Assegnazione Effetti", AddressOf Effetti_AssegnaCC))
            MenuItem_Effetti.Items.Add(Wpf_SetMenuItem("Presentazione Effetti (Stampa e file)", AddressOf Effetti_PresentaCC, "INet.png"))
            MenuItem_Effetti.Items.Add(Wpf_SetMenuItem("Registrazione Pagamenti", AddressOf Effetti_Pagamento, "Imoney.png"))
            UC_MenuBar.AddMenu(MenuItem_Effetti)

            Dim MenuItem_Stampe As MenuItem = Wpf_SetMenuItem("Stampe")
            MenuItem_Stampe.Items.Add(Wpf_SetMenuItem("Stampa Scadenze Per Clienti", AddressOf StampaPerClienti))
            MenuItem_Stampe.Items.Add(Wpf_SetMenuItem("Stampa Estratto Conto", AddressOf StampaEstrattoContoSTA))
            MenuItem_Stampe.Items.Add(Wpf_SetMenuItem("Invia Email Estratto Conto", AddressOf StampaEstrattoContoEMAIL, "mail.png"))
            MenuItem_Stampe.Items.Add(Wpf_SetMenuItem("Invia Email Estratto Conto a tutti i Clienti", AddressOf StampaEstrattoContoEMAILMultiple, "mail.png"))
            UC_MenuBar.AddMenu(MenuItem_Stampe)

        End If
    End Sub


    ''' <summary>
    ''' Prints per customer using the WHERE clause of the current filter panel, not the query last
    ''' loaded into the grid.
    ''' </summary>
    Public Sub StampaPerClienti()
        Dim a_SC As New LormeTo.Scadenzario()
        a_SC.StampaPerCliente(ComponiSELEZ(), True)
    End Sub


    '
    ' Ricostruisce la chiave partendo dalla collection
    '
    Public Function GetPKScad(ByVal DRV As DataRowView) As Scadenzario_Chiave

        ' Rebuilds the deadline key of one grid row. The type comes from ComboTipo, not from the
        ' row; the other parts come from the row's key columns. A missing SC_TIPODOC column just
        ' gives an empty series. Any other missing column throws and shows the PK message, and the
        ' key is returned with only the parts filled before the failure.
        Dim a_Chiave_Scad As New Scadenzario_Chiave()

        Try

            ' Any text other than "PASSIVE" yields an active key, matching the SC_TIPO condition
            ' that ComponiSELEZ writes for the same combo text.
            If ComboTipo.Text = "PASSIVE" Then
                a_Chiave_Scad.Tipo = LormeTo.GEA_TipoScadenze.Passive
            Else
                a_Chiave_Scad.Tipo = LormeTo.GEA_TipoScadenze.Attive
            End If
            a_Chiave_Scad.CliFor = Conv(DRV("SC_CLIFOR"), VariantType.String)
            a_Chiave_Scad.DataScad = Conv(DRV("SC_DATASCAD"), VariantType.Date)

            Try
                a_Chiave_Scad.TipoDoc = Conv(DRV("SC_TIPODOC"), VariantType.String)
            Catch ex As Exception
                a_Chiave_Scad.TipoDoc = ""
            End Try

            a_Chiave_Scad.NumDoc = Conv(DRV("SC_NUMDOC"), VariantType.String)
            a_Chiave_Scad.DataDoc = Conv(DRV("SC_DATADOC"), VariantType.Date)


        Catch ex As Exception
            Messaggio(Traduci("Attenzione !!", GlobalLanguage.Language_IT) & " " & Traduci("Operazione fallita", GlobalLanguage.Language_IT) & Chr(13) & Chr(10) & Traduci("Le operazione di gestione sono possibili solo visualizzando tutte le colonne necessarie all'identificazione delle registrazioni (PK)", Global.ClsB_Base.GlobalLanguage.Language_IT))
        End Try

        Return a_Chiave_Scad

    End Function


    ''' <summary>
    ''' Starts an insertion from the default key, switching only the type to passive when ComboTipo
    ''' says so; the other key parts are left for ScadenzaWindow to fill.
    ''' </summary>
    Public Sub FNewRecord()

        Dim Chiave_Scad As New Scadenzario_Chiave()
        Chiave_Scad = Chiave_Scad.GetKeyDefaultValue()

        If ComboTipo.Text = "PASSIVE" Then
            Chiave_Scad.Tipo = LormeTo.GEA_TipoScadenze.Passive
        End If
        GestioneRecord(Chiave_Scad, True)

    End Sub

    Public Sub FOpenRecord()

        ' Controllo presenza riga in collection
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then

            Dim DRV As DataRowView = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(DRV)

        Else

            Messaggio("Selezionare la riga da gestire")

        End If

    End Sub

    '
    ' Double click su DataGrid
    '
    Public Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)

        Dim Chiave_Scad As New Scadenzario_Chiave()
        Chiave_Scad = GetPKScad(DRV)
        GestioneRecord(Chiave_Scad, False)

    End Sub

    ''' <summary>
    ''' Sums SC_IMPORTO and SC_IMPPAGATO over every selected row, ignoring the DRV argument; a row
    ''' whose column is missing or cannot be converted adds 0. For example, rows of 100.00 and
    ''' 250.50 with 50.00 paid show "Totale Importo : 350.50" and "Importo Pagato : 50.00", each on
    ''' its own line and formatted with two decimals by ConvNSFormat.
    ''' </summary>
    Public Sub LV_Selection_Changed(ByVal DRV As System.Data.DataRowView)

        Dim a_ImportoTot As Double = 0
        Dim a_ImportoPag As Double = 0

        Try
            For Each a_DRV As System.Data.DataRowView In Me.UC_ListWiew.ListView1.SelectedItems

                Dim a_Imp As Double = 0
                Dim a_ImpPag As Double = 0

                Try
                    a_Imp = Conv(a_DRV("SC_IMPORTO"), VariantType.Double)
                Catch ex As Exception
                End Try

                Try
                    a_ImpPag = Conv(a_DRV("SC_IMPPAGATO"), VariantType.Double)
                Catch ex As Exception
                End Try

                a_ImportoTot += a_Imp
                a_ImportoPag += a_ImpPag

            Next
        Catch ex As Exception
        End Try

        Dim a_TotLabel = ""
        a_TotLabel = a_TotLabel & "Totale Importo : " & Conv(ClsB_Base.ConvNSFormat(a_ImportoTot, 2), VariantType.String) & Chr(13) + Chr(10)

        ' The paid line is added only when the paid total is not zero, so a selection with nothing
        ' paid shows just the amount total.
        If a_ImportoPag <> 0 Then
            a_TotLabel = a_TotLabel & "Importo Pagato : " & Conv(ClsB_Base.ConvNSFormat(a_ImportoPag, 2), VariantType.String) & Chr(13) + Chr(10)
        End If

        Label_Totali.Text = a_TotLabel

    End Sub


    ''' <summary>
    ''' Shows ScadenzaWindow modally, with this window as owner. Only when it closes with
    ''' DialogResult True is the grid refreshed, through the dataset-only reload. Cancelling or
    ''' closing the dialog leaves the rows as they were.
    ''' </summary>
    Public Sub GestioneRecord(ByVal PK As Scadenzario_Chiave, ByVal IsInsert As Boolean)

        Dim w As New ScadenzaWindow(PK, IsInsert)

        w.Owner = Me
        w.ShowDialog()

        If (w.DialogResult.GetValueOrDefault()) Then

            FGo(False, True)

        End If

    End Sub

    ''' <summary>
    ''' Returns the WHERE and ORDER BY tail used by FGo, StampaPerClienti and the effect functions;
    ''' some callers prepend "Select * FROM SC_SCADENZIARIO ". As a side effect it writes the type
    ''' and the customer or agent code into ListKey. Example: type PASSIVE, supplier F001, open-only
    ''' ticked and other filters at their defaults give "WHERE 0 = 0 AND SC_TIPO = &lt;passive&gt;
    ''' AND SC_CLIFOR = &lt;F001&gt; AND ((SC_IMPPAGATO &lt;&gt; SC_IMPORTO) AND (SC_PAGATO =
    ''' &lt;false&gt;)) ORDER BY SC_DATASCAD", with each value in its CSQL form.
    ''' </summary>
    Public Function ComponiSELEZ() As String

        ' "0 = 0" is true for every row, so each later filter can be appended as " AND ..."
        ' without checking whether it is the first.
        Dim a_SELECT As String = "WHERE 0 = 0"


        If ComboTipo.Text = "PASSIVE" Then
            a_SELECT = a_SELECT & " AND SC_TIPO = " & ClsB_Base.CSQL(LormeTo.GEA_TipoScadenze.Passive, ConvSQL.TypeInteger, False)
            ListKey.Tipo = LormeTo.GEA_TipoScadenze.Passive
        Else
            a_SELECT = a_SELECT & " AND SC_TIPO = " & ClsB_Base.CSQL(LormeTo.GEA_TipoScadenze.Attive, ConvSQL.TypeInteger, False)
            ListKey.Tipo = LormeTo.GEA_TipoScadenze.Attive
        End If

        Dim a_Var As String
        '
        ' Date Scadenza
        '
        Dim a_Date_Da_Scad As Date = Conv(DateTimePicker_DaDataScad.DateValue, VariantType.Date)
        Dim a_Date_A_Scad As Date = Conv(DateTimePicker_ADataScad.DateValue, VariantType.Date)
        ' The Or means one changed bound is enough, and the other bound then keeps its default.
        ' For example, moving only the end date to 31/12/2024 gives a range from 01/01/2000 to
        ' 31/12/2024.
        If a_Date_Da_Scad.Year > 2000 Or a_Date_A_Scad.Year < 2100 Then
            a_SELECT = a_SELECT & " AND SC_DATASCAD BETWEEN " & ClsB_Base.CSQL(a_Date_Da_Scad, ConvSQL.TypeDate, False)
            a_SELECT = a_SELECT & " AND " & ClsB_Base.CSQL(a_Date_A_Scad, ConvSQL.TypeDate, False)
        End If

        '
        ' Date Fattura
        '
        Dim a_Date_Da_Doc As Date = Conv(DateTimeDaDataFat.DateValue, VariantType.Date)
        Dim a_Date_A_Doc As Date = Conv(DateTimeADataFat.DateValue, VariantType.Date)
        If a_Date_Da_Doc.Year > 2000 Or a_Date_A_Doc.Year < 2100 Then
            a_SELECT = a_SELECT & " AND SC_DATADOC BETWEEN " & ClsB_Base.CSQL(a_Date_Da_Doc, ConvSQL.TypeDate, False)
            a_SELECT = a_SELECT & " AND " & ClsB_Base.CSQL(a_Date_A_Doc, ConvSQL.TypeDate, False)
        End If

        '
        ' Date Effettivo pagamento
        '
        If CheckBoxScadenzeAperte.IsChecked = False Then
            ' The effective payment range is applied only when the open-only box is unticked,
            ' which is also when PanelEffPag is visible; open deadlines are not filtered by this
            ' date.
            Dim a_Date_Da_EffPag As Date = Conv(DateTimeDaDataEffPag.DateValue, VariantType.Date)
            Dim a_Date_A_EffPag As Date = Conv(DateTimeADataEffPag.DateValue, VariantType.Date)
            If a_Date_Da_EffPag.Year > 2000 Or a_Date_A_EffPag.Year < 2100 Then
                a_SELECT = a_SELECT & " AND SC_DATAEFFPAG BETWEEN " & ClsB_Base.CSQL(a_Date_Da_EffPag, ConvSQL.TypeDate, False)
                a_SELECT = a_SELECT & " AND " & ClsB_Base.CSQL(a_Date_A_EffPag, ConvSQL.TypeDate, False)
            End If
        End If

        '
        ' Cliente/fornitore
        '
        a_Var = LinkTableForn.TxtCod.Text
        If a_Var <> "" Then
            a_SELECT = a_SELECT & " AND SC_CLIFOR = " & ClsB_Base.CSQL(a_Var, ConvSQL.TypeString, False)
            ListKey.CliFor = a_Var
        End If

        '
        ' Filro Agente
        '
        a_Var = GetComboBox_Value(ComboAgente)
        ' The agent filter uses TF_AGENTE. It also writes the agent code into ListKey.CliFor,
        ' replacing the customer code stored just above when both filters are set.
        If a_Var <> "" Then
            a_SELECT = a_SELECT & " AND TF_AGENTE = " & ClsB_Base.CSQL(a_Var, ConvSQL.TypeString, False)
            ListKey.CliFor = a_Var
        End If

        '
        ' Conto corrente
        '
        a_Var = GetComboBox_Value(ComboContoCorrente)
        If a_Var <> "" Then
            a_SELECT = a_SELECT & " AND SC_CONTOCORRENTE = " & ClsB_Base.CSQL(a_Var, ConvSQL.TypeString, False)
        End If

        '
        ' Progetto
        '
        a_Var = GetComboBox_Value(ComboProgetto)
        If a_Var <> "" Then
            a_SELECT = a_SELECT & " AND SC_PROGETTO = " & ClsB_Base.CSQL(a_Var, ConvSQL.TypeString, False)
        End If

        '
        ' Modalita
        '
        a_Var = ComboModalita.Text
        If a_Var <> "" Then
            ' Only the first two characters of the modality text are used as the code, so an entry
            ' whose text starts with "RB" filters on SC_MODALITA equal to "RB".
            a_Var = Mid(a_Var, 1, 2)
            a_SELECT = a_SELECT & " AND SC_MODALITA = " & ClsB_Base.CSQL(a_Var, ConvSQL.TypeString, False)
        End If

        '
        ' Scadenze non ancora assegnate
        '
        If CheckBoxScadenzeNonAssegn.IsChecked = True Then
            ' Not yet assigned means an empty bank account. When an account is also chosen in
            ' ComboContoCorrente, the two conditions cannot both hold and no rows are returned.
            a_SELECT = a_SELECT & " AND SC_CONTOCORRENTE = '' "
        End If

        a_Var = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        If a_Var <> "" Then
            ' The custom text is wrapped in parentheses so that an OR inside it, such as
            ' "SC_IMPORTO > 100 OR SC_NOTE <> ''", stays grouped and cannot widen the type and
            ' date conditions before it.
            a_SELECT = a_SELECT & " AND (" & a_Var & ")"
        End If

        If CheckBoxScadenzeAperte.IsChecked = True Then
            ' A deadline counts as open when the paid amount differs from the amount and the paid
            ' flag is false; a row flagged as paid is excluded even if the amounts differ.
            a_SELECT = a_SELECT & " AND ((SC_IMPPAGATO <> SC_IMPORTO) AND (SC_PAGATO = " & ClsB_Base.CSQL(False, ConvSQL.TypeBoolean, False) & "))"
        End If

        ' Sorting by due date is part of the returned text, so callers cannot append further
        ' conditions after it.
        a_SELECT = a_SELECT & " ORDER BY SC_DATASCAD"
        Return a_SELECT

    End Function

    '
    ' Richiamo la lista
    '
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        ' Loads the grid from ComponiSELEZ. With ReloadDataSetOnly only the rows are refreshed, as
        ' done after each saving action. Otherwise the grid is built anew, the colour triggers are
        ' added and the context menu gets the export item. In both modes the query text is kept,
        ' the menu bar is built on the first call, the totals are cleared and the first row is
        ' checked for the key columns.
        Dim a_Sql As String
        Dim a_Mast As New LormeTo.Scadenzario()

        a_Sql = ComponiSELEZ()


        If ReloadDataSetOnly = True Then

            a_Mast.LoadGridWpf_ReloadDataSet(UC_ListWiew, a_Sql, SoloCampi)

        Else

            a_Mast.LoadGridWpf(UC_ListWiew, a_Sql, SoloCampi, LoadCollectionManager)

            ' Rows with SC_PAGATO true turn green, and rows whose W_SCADUTA matches the SQL form
            ' of True turn red; these triggers are added on full loads only.
            UC_ListWiew.AddRowDataTrigger("SC_PAGATO", "True", Colors.Green)
            UC_ListWiew.AddRowDataTrigger("W_SCADUTA", DBFunct.ConvertSQLBoolean(True), Colors.Red, Nothing, True)

            Try
                ' Manca il ciclo su tutte le voci del menu. Va usato Wpf_GetMenuItem che cicli in modo ricorsivo.
                ' Per ora assumo che il sottomenu è direttamente nella contextmenu.
                For Each Voice As MenuItem In UC_ListWiew.ListView1.ContextMenu.Items

                    If InStr(UCase(Voice.Header), "ESPOR") > 0 Then
                        Dim NewMenuItem As New MenuItem
                        NewMenuItem.Header = Traduci("Esporta Tracciato IW Bank", Global.ClsB_Base.GlobalLanguage.Language_IT)
                        AddHandler NewMenuItem.Click, AddressOf ExportIWBank
                        Voice.Items.Add(NewMenuItem)
                    End If
                Next
            Catch ex As Exception

            End Try

        End If

        ' Stored after both kinds of load, so LoadGridWpf_QueryString matches what the grid now
        ' shows.
        LoadGridWpf_QueryString = a_Mast.LoadGridWpf_QueryString
        If Me.bAggiuntoMenu = False Then
            CreaBarraMenu()
            bAggiuntoMenu = True
        End If

        Label_Totali.Text = ""

        ' Verifica che siano inserite le chiavi
        '
        If UC_ListWiew.ListView1.Items.Count >= 1 Then

            ' Only the first row is checked, and an empty grid skips the check. If a key column is
            ' missing, the grid is hidden, because GetPKScad could not build keys for opening or
            ' paying rows.
            Dim DRV As DataRowView = UC_ListWiew.ListView1.Items.Item(0)
            If VerificaPresenzaCampiChiave(DRV) = False Then

                Messaggio(Traduci("Le operazione di gestione sono possibili solo visualizzando tutte le colonne necessarie all'identificazione delle registrazioni (PK)", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10) &
"Devono sempre essere selezionati Cliente, Data Scadenza, Serie, Numero e Data Documento")
                UC_ListWiew.Visibility = Windows.Visibility.Collapsed

            End If
        End If

    End Sub


    '
    ' Controllo correttezza dei campi presenti per identificare la selezione
    '
    Public Function VerificaPresenzaCampiChiave(ByVal DRV As DataRowView) As Boolean
        ' Reading a key column through the row indexer throws when that column is not in the grid.
        ' The values are discarded, so the result is True only when all five columns exist.
        Try
            Dim a_Var As String
            a_Var = Conv(DRV("SC_CLIFOR"), VariantType.String)
            a_Var = Conv(DRV("SC_DATASCAD"), VariantType.String)
            a_Var = Conv(DRV("SC_TIPODOC"), VariantType.String)
            a_Var = Conv(DRV("SC_NUMDOC"), VariantType.String)
            a_Var = Conv(DRV("SC_DATADOC"), VariantType.String)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Label of the first missing column found by the last VerificaColonneObbligatorie call, shown
    ''' by Pagato_Esegui in its warning; it is reset at the start of each check.
    ''' </summary>
    Private VerificaColonneObbligatorie_CampoMancante As String = ""


    '
    ' Controllo correttezza dei campi presenti per identificare la selezione
    '
    Public Function VerificaColonneObbligatorie(ByVal DRV As DataRowView) As Boolean
        Dim a_Var As String
        Dim a_Campo As String = ""
        Me.VerificaColonneObbligatorie_CampoMancante = ""

        ' a_Campo is set before each read, so the catch reports the first column that is missing.
        ' For example, a grid with every key column but without SC_CONTOCORRENTE gives "Nella
        ' griglia manca la colonna : Cod.Conto Corrente".
        Try
            a_Campo = "Cliente/Fornitore"
            a_Var = Conv(DRV("SC_CLIFOR"), VariantType.String)
            a_Campo = "Data Scadenza"
            a_Var = Conv(DRV("SC_DATASCAD"), VariantType.String)
            a_Campo = "Serie Documento"
            a_Var = Conv(DRV("SC_TIPODOC"), VariantType.String)
            a_Campo = "Numero Documento"
            a_Var = Conv(DRV("SC_NUMDOC"), VariantType.String)
            a_Campo = "Data Documento"
            a_Var = Conv(DRV("SC_DATADOC"), VariantType.String)
            a_Campo = "Cod.Conto Corrente"
            a_Var = Conv(DRV("SC_CONTOCORRENTE"), VariantType.String)
            a_Campo = "Commissioni"
            a_Var = Conv(DRV("SC_COMMISSIONI"), VariantType.String)
            a_Campo = "Descrizione Pagamento"
            a_Var = Conv(DRV("SC_DESCRIPAGAM"), VariantType.String)
            a_Campo = "Importo"
            a_Var = Conv(DRV("SC_IMPORTO"), VariantType.String)
            a_Campo = "Importo Pagato"
            a_Var = Conv(DRV("SC_IMPPAGATO"), VariantType.String)
            Return True
        Catch ex As Exception
            Me.VerificaColonneObbligatorie_CampoMancante = "Nella griglia manca la colonna : " & a_Campo
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes one semicolon-separated line per row shown in the grid (all items, not only the
    ''' selection), with no header line. For each row the key is rebuilt, the deadline is read for
    ''' the bank ABI and CAB, and the customer registry is read for name, VAT number and address.
    ''' The ordering account is the number of bank account "001" when it exists, otherwise empty.
    ''' </summary>
    Public Sub ExportIWBank()

        Dim FileOut As String = ""
        Dim Rows As New ArrayList
        Rows.Clear()

        Try

            Messaggio("Stanno per essere esportate tutte le righe visualizzate.")
            FileOut = SaveDialog(GetPath_Export & "\IWBANK.CSV", "Esporta Scadenze per IW BANK", ClsB_Base.GlobalFileType.ExportCSV)
            If FileOut <> "" Then

                Dim CC_DefaultPerIWBANK As String = ""
                Dim CC As ContoCorrente = GetContoCorrente("001")
                If CC.Exist = True Then
                    CC_DefaultPerIWBANK = ClsB_Base.Conv(CC.CC.NumCC, VariantType.String)
                End If

                For Each DRV As DataRowView In Me.UC_ListWiew.ListView1.Items

                    Dim Chiave_Scad As Scadenzario_Chiave
                    Chiave_Scad = GetPKScad(DRV)

                    Dim Scad As New LormeTo.Scadenzario(Chiave_Scad)

                    Dim DataScad As String

                    ' The date comes back as eight digits, day-month-year, and is then cut into
                    ' two, two and four characters; for example "05032024" becomes "05/03/2024".
                    DataScad = ClsB_Base.ConvD_GGMMAAAA(ClsB_Base.Conv(Chiave_Scad.DataScad, VariantType.Date))
                    DataScad = Mid(DataScad, 1, 2) & "/" & Mid(DataScad, 3, 2) & "/" & Mid(DataScad, 5, 4)

                    Dim BA_abi As String = ClsB_Base.Conv(Scad.BANCAAPP.Abi, VariantType.String)
                    Dim BA_cab As String = ClsB_Base.Conv(Scad.BANCAAPP.Cab, VariantType.String)

                    Dim Cliente As String = ClsB_Base.Conv(Chiave_Scad.CliFor, VariantType.String)
                    Dim Anag As New LormeTo.AnagRead(Cliente)
                    Dim Importo As Double = ClsB_Base.Conv(Scad.Importo, VariantType.Double)

                    Dim Riga As String = ""

                    ' Field order per line: name; ABI; CAB; VAT number; address; ZIP; town;
                    ' province; due date; amount; the constant 0; invoice reference; ordering
                    ' account number. That makes 13 fields, each followed by ";", so every line
                    ' ends with a separator.
                    Riga = Riga & ClsB_Base.Conv(Anag.DatiAnag.RagSoc, VariantType.String) & ";"
                    Riga = Riga & ClsB_Base.Conv(Scad.BANCAAPP.Abi, VariantType.String) & ";"
                    Riga = Riga & ClsB_Base.Conv(Scad.BANCAAPP.Cab, VariantType.String) & ";"
                    Riga = Riga & ClsB_Base.Conv(Anag.PartitaIva, VariantType.String) & ";"
                    Riga = Riga & ClsB_Base.Conv(Anag.DatiAnag.Indi, VariantType.String) & ";"
                    Riga = Riga & ClsB_Base.Conv(Anag.DatiAnag.Zip, VariantType.String) & ";"
                    Riga = Riga & ClsB_Base.Conv(Anag.DatiAnag.Com, VariantType.String) & ";"
                    Riga = Riga & ClsB_Base.Conv(Anag.DatiAnag.Prov, VariantType.String) & ";"
                    Riga = Riga & ClsB_Base.Conv(DataScad, VariantType.String) & ";"
                    Riga = Riga & ClsB_Base.Conv(Importo, VariantType.String) & ";"
                    Riga = Riga & "0;"
                    ' Reference text; for example, number 57 gives "Rif.Fatt.N. 57 del " followed
                    ' by the document date as Conv renders it.
                    Riga = Riga & "Rif.Fatt.N. " & ClsB_Base.Conv(Chiave_Scad.NumDoc, VariantType.String) & " del " & ClsB_Base.Conv(Chiave_Scad.DataDoc, VariantType.String) & ";"
                    Riga = Riga & ClsB_Base.Conv(CC_DefaultPerIWBANK, VariantType.String) & ";"

                    Rows.Add(Riga)


                Next

                ' The file is written once, after every row has been built, so nothing is written
                ' while the loop runs.
                IOWriteTextFile(FileOut, Rows)

                Messaggio("Operazione eseguita correttamente")

            End If


        Catch ex As Exception
            Dim ErrGen As New Errore()
            ErrGen.UnExpectedError(Global.ClsB_Base.ErrInt.Generic, Traduci("Operazione fallita", Global.ClsB_Base.GlobalLanguage.Language_IT), ex)
            ' On an error, the rows collected up to the failure are still written to the chosen
            ' file after the error report.
            IOWriteTextFile(FileOut, Rows)
        End Try

    End Sub

    ''' <summary>
    ''' Closes active deadlines from a CSV of collections. It explains the expected columns and asks
    ''' for the file. Except under one company name, it also asks for a bank account. After
    ''' confirmation, it delegates the matching and saving to
    ''' Scadenzario.ImportaDaCSV_ChiudiScadAttive and then reloads the rows. Cancelling the file or
    ''' account dialog ends without changes.
    ''' </summary>
    Public Sub ChiudiScadAttiveDaCSV(ByVal sender As Object, ByVal e As EventArgs)

        Dim a_Msg As String = ""

        a_Msg = a_Msg & Traduci("Questa funzione ha lo scopo di chiudere le scadenze attive in base agli incassi registrati e presenti su file CSV", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) + Chr(10)

        a_Msg = a_Msg & Traduci("Le scadenze, riconosciute in base a Numero, Data Fattura e Importo, saranno considerate incassate (chiuse) sul conto corrente selezionato di seguito", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) + Chr(10)
        a_Msg = a_Msg & Chr(13) + Chr(10)
        a_Msg = a_Msg & Traduci("Il file CSV selezionato deve avere una riga di intestazione che sarà ignorata. Le colonne devono avere come separatore ';' e devono contenere", Global.ClsB_Base.GlobalLanguage.Language_IT) & " :" & Chr(13) + Chr(10)
        a_Msg = a_Msg & Traduci("- Colonna C : Data Fattura", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) + Chr(10)
        a_Msg = a_Msg & Traduci("- Colonna D : Numero Fattura", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) + Chr(10)
        a_Msg = a_Msg & Traduci("- Colonna E : Data Incasso", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) + Chr(10)
        a_Msg = a_Msg & Traduci("- Colonna F : Importo Incassato", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) + Chr(10)
        a_Msg = a_Msg & Traduci("- Colonna G : Descrizione Pagamento", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) + Chr(10)
        a_Msg = a_Msg & Chr(13) + Chr(10)
        a_Msg = a_Msg & Traduci("Gli incassi presenti sul file CSV che non possono essere accoppiati verranno evidenziati e dovranno essere processati con altre modalità", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) + Chr(10)
        a_Msg = a_Msg & Chr(13) + Chr(10)
        a_Msg = a_Msg & Chr(13) + Chr(10)
        a_Msg = a_Msg & Chr(13) + Chr(10)

        Messaggio(a_Msg)

        Dim a_FileCSV = ClsB_Base.GlobForm.OpenDialog(ClsB_Base.APPLICATION_DBPATH & "\INCASSI.CSV", "Importa Righe Incassi", ClsB_Base.GlobalFileType.ExportCSV)
        If a_FileCSV = "" Then
            Exit Sub
        End If

        Dim a_ContoCorr As String = ""
        ' When the company name contains a specific text, no account is requested and a_ContoCorr
        ' stays empty, which also drops the account line from the confirmation message.
        If InStr(UCase(ClsB_Base.COMPANY_NAME), "ENERGY OK") > 0 Then
        Else

            a_ContoCorr = ClsB_Base.GlobForm.LoadSearchForm("TA_CONTOCORRENTE",
                                                                    "TA_COD",
                                                                    "TA_BANCA",
                                                                    "", "", "Selezionare il Conto Corrente", ""
                                                                    )
            If a_ContoCorr = "" Then
                Exit Sub
            End If
        End If


        Try

            a_Msg = ""
            a_Msg = a_Msg & Traduci("Sta per essere processato il file ", Global.ClsB_Base.GlobalLanguage.Language_IT) & a_FileCSV & Chr(13) + Chr(10)
            If a_ContoCorr <> "" Then
                a_Msg = a_Msg & Traduci("La scadenze saranno registrate sul conto corrente ", Global.ClsB_Base.GlobalLanguage.Language_IT) & a_ContoCorr & Chr(13) + Chr(10)
            End If
            a_Msg = a_Msg & Chr(13) + Chr(10) & Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) + Chr(10) & Chr(13) + Chr(10)
            a_Msg = a_Msg & Traduci("Si vuole procedere ?", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) + Chr(10)

            ' The default button is No (Button2), so pressing Enter does not start the import.
            If Wpf_MessageBox(a_Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

                Me.Cursor = Cursors.Wait

                Dim a_scad As New LormeTo.Scadenzario()

                ' The menu bar's LabelEstr is passed so the import can report progress on it.
                a_scad.ImportaDaCSV_ChiudiScadAttive(a_FileCSV,
                                                     UC_MenuBar.LabelEstr,
                                                     a_ContoCorr)

                Me.Cursor = Nothing

                ' Only the dataset is reloaded, keeping the grid layout and the filters.
                FGo(, True)

            End If
        Catch ex As Exception
            Me.Cursor = Nothing
            Messaggio("Errore nella chiamata a ImportaDaCSV_ChiudiScadAttive")
        End Try

    End Sub

    ''' <summary>
    ''' Multi-row payments need at least two selected rows; a single row is refused here even though
    ''' Pagato_Esegui itself accepts one.
    ''' </summary>
    Public Sub PagatoS_Multiplo(ByVal sender As Object, ByVal e As EventArgs)

        If UC_ListWiew.ListView1.SelectedItems.Count <= 1 Then
            Messaggio("Selezionare almeno due righe")
            Exit Sub
        End If

        Pagato(True)

    End Sub


    ''' <summary>
    ''' Wraps Pagato_Esegui with the wait cursor and a visible progress label, and restores both
    ''' afterwards.
    ''' </summary>
    Public Sub Pagato(Optional MovimentoMultiplo As Boolean = False)

        Me.Cursor = Cursors.Wait
        UC_MenuBar.LabelEstr.Visibility = Windows.Visibility.Visible

        Pagato_Esegui(MovimentoMultiplo)

        UC_MenuBar.LabelEstr.Visibility = Windows.Visibility.Collapsed
        Me.Cursor = Nothing

    End Sub


    ''' <summary>
    ''' Registers the selected rows as paid. With MovimentoMultiplo, each row's deadline is saved as
    ''' paid and a row is added to one new accounting movement. That movement is then completed with
    ''' a commissions row and a balancing row on the chosen account, and saved. The user confirms up
    ''' to twice, once for missing columns and once before starting, and the payment date is asked
    ''' in a loop.
    ''' </summary>
    Public Sub Pagato_Esegui(Optional MovimentoMultiplo As Boolean = False)

        If UC_ListWiew.ListView1.SelectedItems.Count() < 1 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If


        Dim DRV As System.Data.DataRowView

        '
        ' Verifica delle colonne necessarie
        '
        DRV = UC_ListWiew.ListView1.Items.Item(0)
        ' The column check reads the first grid row, not a selected one, since all rows share the
        ' same columns. Continuing without a column is allowed, but the default answer is No.
        If VerificaColonneObbligatorie(DRV) = False Then

            Dim a_msg = Traduci("Le operazione di gestione sono possibili solo visualizzando tutte le colonne necessarie all'identificazione delle registrazioni (PK)", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10) &
                    Me.VerificaColonneObbligatorie_CampoMancante & Chr(13) & Chr(10) &
                    Traduci("Si consiglia di non procedere", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10) &
                    Traduci("Si vuole procedere ?", Global.ClsB_Base.GlobalLanguage.Language_IT)

            If Wpf_MessageBox(a_msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If

        End If


        Try

            Dim a_msg As String = ""

            ' The modality code comes from the first two characters of the filter combo. It is
            ' empty when no modality is selected, and each row then falls back to its own saved
            ' modality.
            Dim Modalita_RBATT As String = ComboModalita.Text
            Modalita_RBATT = Mid(Modalita_RBATT, 1, 2)

            Dim CC_MovimentoMult As String = ""
            Dim CC_Banca As String = ""
            ' Di default il CC di contabilità scelto
            Dim GBL_MASTRO_CC_DA_STAMPARE_MOV_CONTAB As String = Gea.GBL_CONTOCASSA

            ' The counter-account starts as the cash account. In multi mode the user picks a bank
            ' account: a code X makes it GBL_MASTROBANCHE & X, or GBL_MASTROPORTAFOGLIOEFFETTI & X
            ' for active deadlines with modality RB, TR or RI. Cancelling the search returns ""
            ' and keeps the cash account, as the dialog title "Annulla=CASSA" states.
            If MovimentoMultiplo = True Then
                CC_MovimentoMult = ClsB_Base.GlobForm.LoadSearchForm("TA_CONTOCORRENTE",
                                                                     "TA_COD",
                                                                     "TA_BANCA",
                                                                     "", "",
                                                                     "Conto Corrente (Annulla=CASSA)", ""
                                                                     )
                ' The bank description is built even for an empty code and is used only in the
                ' confirmation message.
                Dim CC_CC As ContoCorrente = GetContoCorrente(CC_MovimentoMult)
                CC_Banca = CC_CC.CC.Banca & " " & CC_CC.CC.Sportello

                If CC_MovimentoMult <> "" Then
                    ' Altrimenti verrà usato quello del movimento di origine
                    GBL_MASTRO_CC_DA_STAMPARE_MOV_CONTAB = GBL_MASTROBANCHE & CC_MovimentoMult
                    If Me.ComboTipo.Text <> "PASSIVE" Then
                        If Modalita_RBATT = "RB" Or Modalita_RBATT = "TR" Or Modalita_RBATT = "RI" Then
                            GBL_MASTRO_CC_DA_STAMPARE_MOV_CONTAB = GBL_MASTROPORTAFOGLIOEFFETTI & CC_MovimentoMult
                        End If
                    End If
                End If

            End If

            a_msg = ""
            a_msg = a_msg & Traduci("Saranno considerate come pagate SOLO le righe selezionate", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10) & Chr(13) & Chr(10)
            If MovimentoMultiplo = True Then
                a_msg = a_msg & Traduci("Verrà creato un movimento di contabilità cumulativo per tutte le righe e girato sul conto", Global.ClsB_Base.GlobalLanguage.Language_IT) & " " & GBL_MASTRO_CC_DA_STAMPARE_MOV_CONTAB & " (" & CC_Banca & ")" & Chr(13) & Chr(10)
                If ChiamataDaCont02 = False Then
                    a_msg = a_msg & Traduci("Il movimento contabile rimarrà disconnesso dallo scadenzario, pertanto una modifica successiva allo scadenziario non influenzerà la contabilità", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10)
                End If
            End If
            a_msg = a_msg & Traduci("Si vuole procedere ?", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10)

            If Wpf_MessageBox(a_msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

                Me.Cursor = Cursors.Wait

                Dim a_TOT_IMPORTO As Double = 0
                Dim a_TOT_COMMISSIONI As Double = 0

                Dim NumeroNuovoMovimento As Long = 0
                Dim NuovoMovCont As MovimentoContabilita = Nothing

                Dim NuovoMovContRIGA As New MovimentiContabilita_Riga

                ' The movement number is taken from the progressive table (TA_PRGEST, key "MC")
                ' before the date is asked. The causal code is the collection one unless the type
                ' is PASSIVE.
                If MovimentoMultiplo = True Then
                    NumeroNuovoMovimento = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True)
                    NuovoMovCont = New MovimentoContabilita(NumeroNuovoMovimento)
                    ' Causale PAGAMENTI
                    '11	M	PAGAMENTI 	          S	S	MP		SC
                    '20	M	INCASSI	              S	S	ME		SC
                    NuovoMovCont.Causale = GetGBL_CAUSCONT_INCASSO()
                    If Me.ComboTipo.Text = "PASSIVE" Then
                        NuovoMovCont.Causale = GetGBL_CAUSCONT_PAGAMENTO()
                    End If

                    NuovoMovCont.DataComp = Now.Date
                    NuovoMovCont.DataReg = Now.Date
                    NuovoMovCont.Descri = ""
                    ClearCollection(NuovoMovCont.MovimentiContabilita_Righe)
                End If

                ' The date prompt repeats until the text converts to a date in year 2000 or later;
                ' for example, "10/04/2024" is accepted and an earlier year is rejected with a
                ' message. An empty answer restores the cursor and leaves through Exit Try, so
                ' nothing is saved and only the progress label is cleared at the end.
                Dim DataPagam As Date = Now.Date
                If MovimentoMultiplo = True Then
                    Dim ok As Boolean
                    Do
                        ok = False
                        Dim txt As String = Wpf_InputBox("Inserire la Data di Effettivo Pagamento delle scadenze", "", ClsB_Base.Conv(Now.Date, VariantType.String))
                        If txt <> "" Then
                            Dim a_Data As Date = ClsB_Base.Conv(txt, VariantType.Date)
                            If a_Data.Year >= 2000 Then
                                DataPagam = a_Data.Date
                                ok = True
                            Else
                                Messaggio("Inserire una data valida")
                            End If
                        Else
                            Me.Cursor = Nothing
                            Exit Try
                        End If
                    Loop Until ok = True
                End If

                ' The chosen date becomes the competence, registration, document and protocol date
                ' of the new movement.
                If MovimentoMultiplo = True Then
                    NuovoMovCont.DataComp = DataPagam
                    NuovoMovCont.DataReg = DataPagam
                    NuovoMovCont.NumDoc.Data = DataPagam
                    NuovoMovCont.NumProt.Data = DataPagam
                End If

                Dim CasOKSingolo As Boolean = True
                Dim NumRiga As Integer = 0

                ' The loop runs over a list copy of the selection, so DoEvents, which lets the
                ' interface process input during the work, cannot change the collection being
                ' enumerated.
                For Each DRV In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()

                    Try

                        NumRiga = NumRiga + 1

                        Dim a_DRV_LoopVar As String = ""
                        Try
                            a_DRV_LoopVar = Conv(DRV("SC_CLIFOR"), VariantType.String)
                        Catch ex As Exception
                        End Try

                        ' A row without the customer/supplier code stops the loop with a message.
                        ' Rows already handled stay saved, and the closing rows after the loop are
                        ' still added.
                        If Conv(a_DRV_LoopVar, VariantType.String) <> "" Then

                            ClsB_Base.LabelEstr_SetText(UC_MenuBar.LabelEstr, "Operazione in corso : riga " & NumRiga)
                            DoEvents()

                            Dim ImportoPagato As Double = 0
                            Try
                                ' The paid amount is the full SC_IMPORTO of the row, not the
                                ' remaining open amount; a missing column gives 0.
                                ImportoPagato = Conv(DRV("SC_IMPORTO"), VariantType.Double)
                            Catch ex As Exception
                            End Try

                            If MovimentoMultiplo = True Then

                                If CasOKSingolo = True Then

                                    '
                                    ' Incrementa importo totale pagamenti
                                    '
                                    a_TOT_IMPORTO = a_TOT_IMPORTO + ImportoPagato
                                    '
                                    ' Movimento contabile
                                    '
                                    Dim DescrPag As String = ""
                                    Try
                                        DescrPag = Conv(DRV("SC_DESCRIPAGAM"), VariantType.String)
                                    Catch ex As Exception
                                    End Try

                                    Dim PK As Scadenzario_Chiave
                                    PK = GetPKScad(DRV)

                                    ' Without a payment description, one is built from the
                                    ' document; for example, number 57 gives "Rif.Doc.57-"
                                    ' followed by the document date as Conv renders it.
                                    If DescrPag = "" Then
                                        DescrPag = "Rif.Doc." & Conv(PK.NumDoc, VariantType.String) & "-" & Conv(PK.DataDoc, VariantType.String)
                                    End If

                                    ' The deadline is read again by key and saved with the
                                    ' description, a paid amount equal to SC_IMPORTO, and the
                                    ' chosen account code, which is empty when the account search
                                    ' was cancelled.
                                    Dim Scad As New LormeTo.Scadenzario(PK)

                                    Scad.DescriPagam = DescrPag
                                    Scad.ImportoPagato = ImportoPagato

                                    Scad.ContoCorrente = CC_MovimentoMult
                                    '
                                    ' Modalità
                                    '
                                    Dim NewModalita As String = Modalita_RBATT
                                    If Conv(NewModalita, VariantType.String) = "" Then
                                        NewModalita = Scad.Modalita
                                    End If
                                    ' The effective payment date is left unset for active RB and
                                    ' passive BO; every other combination, such as active TR or
                                    ' passive RB, gets DataPagam.
                                    If Me.ComboTipo.Text <> "PASSIVE" And NewModalita = "RB" Then
                                    Else
                                        If Me.ComboTipo.Text = "PASSIVE" And NewModalita = "BO" Then
                                        Else
                                            Scad.DataEffPag = DataPagam
                                        End If
                                    End If

                                    Scad.RifMovCont = -1

                                    Scad.Salva()

                                    ' Commissions are only summed here; they are booked in a
                                    ' single row after the loop.
                                    Dim Commissioni As Double = 0
                                    Try
                                        Commissioni = Conv(DRV("SC_COMMISSIONI"), VariantType.Double)
                                    Catch ex As Exception
                                    End Try

                                    a_TOT_COMMISSIONI = a_TOT_COMMISSIONI + Commissioni

                                    ' The account is the supplier or customer account from the
                                    ' registry. For active deadlines with effect option 1 and
                                    ' modality RB, TR or RI, it becomes GBL_CONTOEFFETTIDAPRES
                                    ' instead.
                                    Dim CodPC As String = ""
                                    Dim NewCliFor As New Anag(a_DRV_LoopVar)
                                    If Me.ComboTipo.Text = "PASSIVE" Then
                                        CodPC = NewCliFor.ContoFornitore
                                    Else
                                        CodPC = NewCliFor.ContoCliente
                                    End If
                                    If Me.ComboTipo.Text <> "PASSIVE" Then
                                        If GetGBL_OPZIONEEFFETTI() = 1 Then
                                            If NewModalita = "RB" Or NewModalita = "TR" Or NewModalita = "RI" Then
                                                CodPC = GBL_CONTOEFFETTIDAPRES
                                            End If
                                        End If
                                    End If

                                    ' The same row object is reset with SetDefault and refilled
                                    ' for each deadline before being added to the movement's rows.
                                    NuovoMovContRIGA.SetDefault()
                                    NuovoMovContRIGA.CodPC = CodPC
                                    NuovoMovContRIGA.Controp = GBL_MASTRO_CC_DA_STAMPARE_MOV_CONTAB

                                    ' Passive rows go in Dare and active rows in Avere, so the
                                    ' balancing row after the loop takes the opposite side.
                                    If Me.ComboTipo.Text = "PASSIVE" Then
                                        NuovoMovContRIGA.ImpDare = ImportoPagato
                                    Else
                                        NuovoMovContRIGA.ImpAvere = ImportoPagato
                                    End If
                                    NuovoMovContRIGA.Descri = DescrPag

                                    ' Missing document columns fall back to an empty series,
                                    ' number 0 and date 1/1/2000; a number of 0 also forces that
                                    ' date.
                                    Try
                                        NuovoMovContRIGA.NumDoc.Serie = Conv(DRV("SC_TIPODOC"), VariantType.String)
                                    Catch ex As Exception
                                        NuovoMovContRIGA.NumDoc.Serie = ""
                                    End Try

                                    Try
                                        NuovoMovContRIGA.NumDoc.Numero = Conv(DRV("SC_NUMDOC"), VariantType.Long)
                                    Catch ex As Exception
                                        NuovoMovContRIGA.NumDoc.Numero = 0
                                    End Try

                                    Try
                                        NuovoMovContRIGA.NumDoc.Data = Conv(DRV("SC_DATADOC"), VariantType.Date)
                                        If NuovoMovContRIGA.NumDoc.Numero = 0 Then
                                            NuovoMovContRIGA.NumDoc.Data = #1/1/2000#
                                        End If
                                    Catch ex As Exception
                                        NuovoMovContRIGA.NumDoc.Data = #1/1/2000#
                                    End Try

                                    NuovoMovCont.MovimentiContabilita_Righe.Add(NuovoMovContRIGA)

                                End If

                            End If

                        Else
                            Messaggio("Per poter eseguire questa funzione è necessario riportare sulla griglia anche la colonna del codice cliente/fornitore")
                            Exit For
                        End If

                    Catch ex As Exception
                        ' An error inside a row is rethrown to the outer handler, which reports
                        ' it; rows saved before the failure stay saved.
                        Throw
                    End Try

                Next

                ' Closing rows: total commissions go in Dare on the bank-charges account, and the
                ' chosen account takes the balance. Active example: rows of 1000 and 500 with
                ' commissions of 2 and 3 give Avere 1500, commissions Dare 5 and account Dare
                ' 1495, so both sides total 1500. Passive example: Dare 1500 plus Dare 5 against
                ' account Avere 1505.
                If MovimentoMultiplo = True Then
                    If a_TOT_COMMISSIONI > 0 Then
                        NuovoMovContRIGA.SetDefault()
                        NuovoMovContRIGA.CodPC = GBL_CONTOSPESECOMMISSIONIBANCA
                        NuovoMovContRIGA.Controp = CONST_DIVERSI
                        NuovoMovContRIGA.ImpDare = a_TOT_COMMISSIONI
                        NuovoMovCont.MovimentiContabilita_Righe.Add(NuovoMovContRIGA)
                        ' When commissions exist, the movement is saved here already, before the
                        ' balancing row is added and before the final save below.
                        NuovoMovCont.Salva()
                    End If

                    NuovoMovContRIGA.SetDefault()
                    NuovoMovContRIGA.CodPC = GBL_MASTRO_CC_DA_STAMPARE_MOV_CONTAB
                    NuovoMovContRIGA.Controp = CONST_DIVERSI

                    If Me.ComboTipo.Text = "PASSIVE" Then
                        NuovoMovContRIGA.ImpAvere = a_TOT_IMPORTO + a_TOT_COMMISSIONI
                    Else
                        NuovoMovContRIGA.ImpDare = a_TOT_IMPORTO - a_TOT_COMMISSIONI
                    End If
                    NuovoMovCont.MovimentiContabilita_Righe.Add(NuovoMovContRIGA)
                    NuovoMovCont.Salva(True, Nothing, Nothing, 0, True)
                End If

                ClsB_Base.LabelEstr_SetText(UC_MenuBar.LabelEstr, "Salvataggio in corso")
                DoEvents()
                Me.Cursor = Nothing

                ' When called from accounting, the new movement number is handed back through
                ' NumMovCont and the window closes, skipping the reload and the label reset.
                ' Otherwise the rows are reloaded and the new movement is opened.
                If ChiamataDaCont02 = True Then
                    NumMovCont = NuovoMovCont.Numero
                    Me.Close()
                    Exit Sub
                Else
                    FGo(, True)
                    If NumeroNuovoMovimento > 0 Then
                        ALRINO.FormGestioneMovCont(NumeroNuovoMovimento)
                    Else
                        If CasOKSingolo = True Then
                            Messaggio("Operazione eseguita correttamente")
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Me.Cursor = Nothing
            Dim ErrGen As New Errore()
            ErrGen.UnExpectedError(Global.ClsB_Base.ErrInt.Generic, Traduci("Operazione fallita", Global.ClsB_Base.GlobalLanguage.Language_IT), ex)
        End Try

        ' Reached after success, after the date prompt is cancelled, or after an error has been
        ' reported.
        ClsB_Base.LabelEstr_SetText(UC_MenuBar.LabelEstr, "")

    End Sub


    '
    ' Verifica che le righe siano di uno stesso banca e mod.ri.ba.
    '
    Public Function Effetti_Verifica2(AncheConto As Boolean) As Boolean

        ' Pre-check for the effect functions. The premium check comes first, then a warning that
        ' the whole list is affected when several rows are selected, then the modality rule (BO
        ' for passive; RB, RI or MV for active). With AncheConto, a bank account must also be
        ' chosen in the filter. For example, an active list filtered on TR is refused.
        If GeaPRM.IsPremiumVersion(False, True, "SCAD12.EsportaXML") = False Then
            Return False
        End If

        If UC_ListWiew.ListView1.SelectedItems.Count > 1 Then
            Dim msg As String = ""
            msg = Traduci("Anche se sono state selezionate solo alcune righe, questa operazione avrà effetto su tutte le righe presenti in elenco.", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10)
            msg = msg & Traduci("Per agire solo su alcune di esse intervenire sui filtri di selezione.", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10)
            Messaggio(msg)
        End If

        Dim a_msg As String = ""
        Dim a_ModalitaSel As String = ComboModalita.Text
        a_ModalitaSel = Mid(a_ModalitaSel, 1, 2)
        Dim a_CasOK As Boolean = False

        '
        ' Solo alcune moadlità sono accettabili per questa operazione
        '
        If ComboTipo.Text = "PASSIVE" Then
            If a_ModalitaSel = "BO" Then
                a_CasOK = True
            End If
        Else
            If a_ModalitaSel = "RB" Then                ' Quasi sempre le operazioni sulle RB sono considerate standard
                a_CasOK = True
            End If
            If a_ModalitaSel = "RI" Then                ' RIBA Cartacee
                a_CasOK = True
            End If
            If a_ModalitaSel = "MV" Then                ' Effetti MAV
                a_CasOK = True
            End If
        End If

        If a_CasOK = False Then
            a_msg = ""
            a_msg = a_msg & Traduci("Operazione consentita solo per Ri.Ba./RID/MAV Attivi o Bonifici Passivi", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10)
            a_msg = a_msg & Traduci("Selezionare la modalità richiesta nel pannello di selezione", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10)
            Messaggio(a_msg)
            Return False
        End If

        '
        ' Verifica omogeneità conto corrente di origine
        '
        If AncheConto = True Then

            Dim CC As String = GetComboBox_Value(ComboContoCorrente)
            If CC = "" Then
                a_msg = ""
                a_msg = a_msg & Traduci("Operazione consentita solo per una banca alla volta", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10)
                a_msg = a_msg & Traduci("Selezionare il conto corrente nel pannello di selezione", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10)
                Messaggio(a_msg)
                Return False
            End If

        End If


        Return True

    End Function


    '
    ' Assegnazione degli effetti al conto corrente d'appoggio
    '
    Public Sub Effetti_AssegnaCC(ByVal sender As Object, ByVal e As EventArgs)

        ' Assigns the listed, not yet assigned effects to a support bank account, up to a maximum
        ' amount. The rows are read again with "Select *" and the current filter, so
        ' Scadenzario.Effetti_AssegnaCC receives every column, not only the grid's.
        If Effetti_Verifica2(False) = False Then
            Exit Sub
        End If
        Dim a_ModalitaSel As String = ComboModalita.Text
        a_ModalitaSel = Mid(a_ModalitaSel, 1, 2)

        Dim CC_Origine As String = ClsB_Base.GlobForm.LoadSearchForm("TA_CONTOCORRENTE",
                                                                     "TA_COD",
                                                                     "TA_BANCA",
                                                                     "", "", "Selezionare il Conto Corrente d'Appoggio", ""
                                                                     )
        If CC_Origine = "" Then
            Exit Sub
        End If

        ' The default 999999999 acts as no limit; an answer that converts to 0 cancels.
        Dim BollImportoMaxRisp As Double = Conv(GlobalF35.Wpf_InputBox("Selezionare l'importo massimo da assegnare", "Importo Massimo", "999999999", False), VariantType.Double)
        If BollImportoMaxRisp = 0 Then
            Exit Sub
        End If

        Dim a_MSG As String = ""
        a_MSG = ""
        a_MSG = a_MSG & Traduci("Tutti gli effetti visualizzati e non ancora assegnati saranno associati al conto banca", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) + Chr(10)
        a_MSG = a_MSG & CC_Origine & " (Max. " & BollImportoMaxRisp & " " & GetGBL_EURO() & ")" & Chr(13) + Chr(10)
        a_MSG = a_MSG & Traduci("Si vuole procedere ?", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) + Chr(10)

        If GlobalF35.Wpf_MessageBox(a_MSG, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then


            Dim Sql As String = "Select * FROM SC_SCADENZIARIO " & ComponiSELEZ()
            Dim From As New ClsB_Base.DBMaster(, , "", False)
            From.Open("", , Sql)
            Dim DT As DataTable = From.DS.Tables(0)
            From.Close()
            From = Nothing

            Dim a_scad As New LormeTo.Scadenzario()
            a_scad.Effetti_AssegnaCC(DT, CC_Origine, BollImportoMaxRisp, a_ModalitaSel)

            ' Ricarica il data set
            FGo(, True)

        End If


    End Sub


    Public Sub Effetti_Pagamento(ByVal sender As Object, ByVal e As EventArgs)

        ' Needs a bank account in the filter, which becomes the account of the payments. After the
        ' date loop and confirmation, the filtered rows are passed to
        ' Scadenzario.Effetti_Pagamento. Its return value is handed to ALRINO.FormGestioneMovCont
        ' before the rows are reloaded.
        If Effetti_Verifica2(True) = False Then
            Exit Sub
        End If

        Dim a_ModalitaSel As String = ComboModalita.Text
        a_ModalitaSel = Mid(a_ModalitaSel, 1, 2)

        Dim CC_Origine As String = ClsB_Base.Form.GetComboBox_Value(ComboContoCorrente)
        Dim CC_Tipo As LormeTo.GEA_TipoScadenze = LormeTo.GEA_TipoScadenze.Attive
        If ComboTipo.Text = "PASSIVE" Then
            CC_Tipo = LormeTo.GEA_TipoScadenze.Passive
        End If

        ' Richiesta data
        '
        Dim a_MSG As String = ""
        ' Same date rule as Pagato_Esegui: year 2000 or later, and an empty answer cancels before
        ' anything is read or saved.
        Dim DataPagam As Date = Now.Date
        Dim ok As Boolean
        Do
            ok = False
            Dim a_txt As String = Wpf_InputBox("Inserire la Data di Effettivo Pagamento delle scadenze", "", ClsB_Base.Conv(Now.Date, VariantType.String))
            If a_txt <> "" Then
                Dim a_Data As Date = ClsB_Base.Conv(a_txt, VariantType.Date)
                If a_Data.Year >= 2000 Then
                    DataPagam = a_Data.Date
                    ok = True
                Else
                    Messaggio("Inserire una data valida")
                End If
            Else
                Exit Sub
            End If
        Loop Until ok = True

        a_MSG = ""
        a_MSG = a_MSG & Traduci("Si stanno per registrare i pagamenti degli effetti sul conto", Global.ClsB_Base.GlobalLanguage.Language_IT) & " " & CC_Origine & " " & Chr(13) + Chr(10)
        a_MSG = a_MSG & Traduci("Si vuole procedere ?", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) + Chr(10)

        If Wpf_MessageBox(a_MSG, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then


            Dim Sql As String = "Select * FROM SC_SCADENZIARIO " & ComponiSELEZ()
            Dim From As New ClsB_Base.DBMaster(, , "", False)
            From.Open("", , Sql)
            Dim DT As DataTable = From.DS.Tables(0)
            From.Close()
            From = Nothing

            Me.Cursor = Cursors.Wait

            Dim a_scad As New LormeTo.Scadenzario()
            Dim a_msg2 = a_scad.Effetti_Pagamento(DT, CC_Tipo, a_ModalitaSel, CC_Origine, DataPagam)
            Me.Cursor = Nothing

            ' Apertura del movimento creato
            ALRINO.FormGestioneMovCont(a_msg2)

            ' Ricarica il data set
            FGo(, True)

        End If


    End Sub

    Public Sub Effetti_PresentaCC(ByVal sender As Object, ByVal e As EventArgs)

        ' Prints and produces the effect file for the rows of the last grid load, read through
        ' LoadGridWpf_QueryString rather than ComponiSELEZ. Filter edits not yet loaded with Go
        ' are therefore not reflected. Any error gives only a generic message.
        If Effetti_Verifica2(True) = False Then
            Exit Sub
        End If
        Dim a_ModalitaSel As String = ComboModalita.Text
        a_ModalitaSel = Mid(a_ModalitaSel, 1, 2)

        Dim CC_Origine As String = ClsB_Base.Form.GetComboBox_Value(ComboContoCorrente)

        Try

            Dim a_msg = ""
            Dim AncheCU As Boolean = True

            Dim From As New ClsB_Base.DBMaster(, , "", False)
            From.Open("", , LoadGridWpf_QueryString)
            Dim DT As DataTable = From.DS.Tables(0)
            From.Close()
            From = Nothing

            Me.Cursor = Cursors.Wait
            Dim a_scad As New LormeTo.Scadenzario()
            a_scad.Effetti_StampaEffetti(DT, a_ModalitaSel, CC_Origine)
            Me.Cursor = Nothing

        Catch ex As Exception
            Messaggio("Operazione fallita")
        End Try

    End Sub


    Public Sub StampaEstrattoContoSTA(ByVal sender As Object, ByVal e As EventArgs)

        Dim msg As String = ""

        ' Statements need a customer/supplier code in the filter box; without one, nothing is
        ' printed. The file name is the export path plus "\SCAD_<code>.PDF" (for example, code
        ' C001 gives "SCAD_C001.PDF"), and it is passed with IsPDF False and ViewFile True.
        Dim a_CliFor As String = Conv(LinkTableForn.TxtCod.Text, VariantType.String)
        If a_CliFor = "" Then
            msg = ""
            msg = msg & "Selezionare il cliente/fornitore" & Chr(13) & Chr(10)
            Messaggio(msg)
            Exit Sub
        End If


        Dim a_VisualizzareFile As Boolean = True
        Dim a_NomeFilePDF As String = GetPath_Export() & "\SCAD_" & a_CliFor & ".PDF"
        Me.StampaEstrConto(a_CliFor, a_NomeFilePDF, False, True)

    End Sub


    Public Sub StampaEstrattoContoEMAIL(ByVal sender As Object, ByVal e As EventArgs)

        Dim msg As String = ""

        ' The single-statement mail uses the code in the filter box and lets the user edit the
        ' address before sending.
        Dim a_CliFor As String = Conv(LinkTableForn.TxtCod.Text, VariantType.String)
        If a_CliFor = "" Then
            msg = ""
            msg = msg & "Selezionare il cliente/fornitore" & Chr(13) & Chr(10)
            Messaggio(msg)
            Exit Sub
        End If

        msg = ""

        msg = msg & Traduci("Si sta inviare un email con l'estratto conto visualizzato", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10)
        msg = msg & Traduci("Si vuole procedere ?", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10)

        If Wpf_MessageBox(msg,
                          Me.Title,
                          System.Windows.Forms.MessageBoxButtons.YesNo,
                          System.Windows.MessageBoxImage.Question,
                          System.Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

            InvioEMailEstrattoConto(a_CliFor, True)
            Messaggio("Operazione eseguita correttamente")

        End If

    End Sub


    Public Sub StampaEstrattoContoEMAILMultiple(ByVal sender As Object, ByVal e As EventArgs)

        Dim msg As String = ""

        ' Sends one statement to each distinct customer/supplier among the selected rows, without
        ' asking for addresses.
        If UC_ListWiew.ListView1.SelectedItems.Count() < 1 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If


        Dim ChiedereIndirizzo As Boolean = True

        msg = ""
        msg = msg & Traduci("Si sta per inviare un email con l'estratto conto a tutti i clienti/fornitori selezionati", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10)
        msg = msg & Traduci("Si vuole procedere ?", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10)

        If Wpf_MessageBox(msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            Dim CliFor_Collection As New Collection
            ClearCollection(CliFor_Collection)
            Dim CliForOk As Boolean = False
            For Each DRV As System.Data.DataRowView In Me.UC_ListWiew.ListView1.SelectedItems
                Try
                    Dim a_Var As String = Conv(DRV("SC_CLIFOR"), VariantType.String)
                    If a_Var <> "" Then
                        ' Collection.Add with the code as key throws on a repeated code, and the
                        ' catch skips it, so rows C1, C1, C2 produce sends to C1 and C2 only.
                        CliFor_Collection.Add(a_Var, a_Var)
                        CliForOk = True
                    End If
                Catch ex As Exception
                End Try
            Next

            ' The flag stays False when no selected row yielded a code, for instance when
            ' SC_CLIFOR is not a grid column.
            If CliForOk = False Then
                Messaggio("Per poter eseguire questa funzione è necessario riportare sulla griglia anche la colonna del codice cliente/fornitore")
                Exit Sub
            End If

            Dim a_CliFor As String = ""
            For Each a_CliFor In CliFor_Collection
                InvioEMailEstrattoConto(a_CliFor, False)
            Next

            Messaggio("Operazione eseguita correttamente")

        End If

    End Sub

    '
    ' Invio di un singolo estratto conto
    '
    Public Sub InvioEMailEstrattoConto(ByVal CodCliFor As String, ByVal ChiedereIndirizzo As Boolean)

        ' Sends the statement of one customer/supplier to the registry email, which can optionally
        ' be edited first. An empty address shows a message with the registry name and sends
        ' nothing. Otherwise the PDF is generated at the same export path as the printed
        ' statement, overwriting it, and attached to a mail sent from COMPANY_EMAIL.
        Dim a_ANAG As New AnagRead(CodCliFor)
        Dim a_EMail As String = Conv(a_ANAG.DatiAnag.EMail, VariantType.String)
        If ChiedereIndirizzo = True Then
            a_EMail = GlobalF35.Wpf_InputBox("Invio Estratto conto", "", a_EMail, False)
        End If
        If a_EMail = "" Then
            Messaggio(Traduci("Indirizzo email mancante", Global.ClsB_Base.GlobalLanguage.Language_IT) & " : " & a_ANAG.DatiAnag.RagSoc)
        Else

            Dim msg As String = ""
            msg = msg & Traduci("Ci permettiamo di trasmettere l'estratto conto con elencate le fatture in scadenza", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10)
            msg = msg & Chr(13) & Chr(10)
            msg = msg & Traduci("Cordiali Saluti", Global.ClsB_Base.GlobalLanguage.Language_IT) & Chr(13) & Chr(10)
            msg = msg & COMPANY_NAME & Chr(13) & Chr(10)

            Dim FileDaAllegare As String = GetPath_Export() & "\SCAD_" & CodCliFor & ".PDF"

            ' The PDF must exist before InvioEMail attaches it, so printing comes first.
            StampaEstrConto(CodCliFor, FileDaAllegare, True)

            InvioEMail(COMPANY_EMAIL,
                       a_EMail,
                       Traduci("Estratto Conto", Global.ClsB_Base.GlobalLanguage.Language_IT) & " " & COMPANY_NAME,
                       msg, "", "", "", FileDaAllegare)
        End If

    End Sub


    ''' <summary>
    ''' Prints the statement of one code from the rows of the last grid load. The Cliente flag
    ''' passed on is True when ComboTipo is PASSIVE. ListKey is reset to the default key before the
    ''' Scadenzario is built, discarding the values ComponiSELEZ stored in it. Errors show a generic
    ''' message, and the progress label is cleared in either case.
    ''' </summary>
    Public Sub StampaEstrConto(ByVal CodCliFor As String, ByVal NomeFilePDF As String, Optional ByVal IsPDF As Boolean = False, Optional ByVal ViewFile As Boolean = False)

        ClsB_Base.LabelEstr_SetText(UC_MenuBar.LabelEstr, "Stampa Estratto Conto in corso : cod. " & CodCliFor)

        Try

            Dim NomeFileOUT As String = ""
            Dim Cliente As Boolean = False
            Dim Tipo As String
            Dim Tipo_Testo As String

            Tipo = "C"
            Tipo_Testo = "cliente"
            If Me.ComboTipo.Text = "PASSIVE" Then
                Tipo = "F"
                Tipo_Testo = "fornitore"
                Cliente = True
            End If

            ListKey = ListKey.GetKeyDefaultValue
            Dim a_Scadenzario As New Scadenzario(ListKey)

            Dim From As New ClsB_Base.DBMaster(, , "", False)
            From.Open("", , LoadGridWpf_QueryString)
            Dim DT As DataTable = From.DS.Tables(0)
            From.Close()
            From = Nothing

            a_Scadenzario.StampaEstrattoConto(DT, CodCliFor, Cliente, NomeFilePDF, ViewFile, IsPDF)

        Catch ex As Exception
            Messaggio("Operazione fallita")
        End Try
        ClsB_Base.LabelEstr_SetText(UC_MenuBar.LabelEstr, "")

    End Sub


    ''' <summary>
    ''' Showing only open deadlines hides the effective payment date range, which ComponiSELEZ
    ''' ignores in that state; unticking the box shows the range again.
    ''' </summary>
    Private Sub CheckBoxScadenzeAperte_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxScadenzeAperte.Checked

        PanelEffPag.Visibility = System.Windows.Visibility.Collapsed

    End Sub

    Private Sub CheckBoxScadenzeAperte_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxScadenzeAperte.Unchecked

        PanelEffPag.Visibility = System.Windows.Visibility.Visible

    End Sub

End Class
