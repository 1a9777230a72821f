' Lists open customer-order lines matching the filter fields in a selectable grid and feeds the
' ticked lines into a PianoProduzione simulation. It then shows the resulting production rows and
' purchase proposals in two further grids. Saving persists the simulated plan and stamps each
' simulated order line with the plan number, and the search filter then drops those lines. Two
' fields carry state from simulation to save: ClsPP holds the last simulation and RigheSimulate
' holds the keys of the lines fed into it, so a save needs a simulation first. Loaded wires the
' menu-bar events, builds the grids and may run the first search.
#Region " Imports "
Imports ClsB_Base

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC
#End Region

Public Class ProductionPlanWindow2


    Private EleTag() As String
    Private EleCol() As String


    Private DescrizGriglia As String

    ''' <summary>
    ''' Stays Nothing until the first confirmed simulation and is replaced by a new instance on
    ''' every later one. SalvaPianoProduzione refuses to save while it is Nothing.
    ''' </summary>
    Private ClsPP As PianoProduzione

    ''' <summary>
    ''' Holds one (DO_NUMERO, DO_PROGR) pair per ticked line passed to the simulation, in the order
    ''' they were added. It is cleared at the start of each simulation and read by
    ''' SalvaPianoProduzione to know which OR_DETTAGLIO rows to update.
    ''' </summary>
    Private RigheSimulate As New List(Of KeyValuePair(Of Long, Integer))

    ''' <summary>
    ''' The value "PO" forces the 'solo proposte' option on in Loaded, so only purchase proposals
    ''' are shown after a simulation.
    ''' </summary>
    Private TipoGestione As String = ""

#Region " Finestra - Load - Close "
    ' =====================================================================================
    Public Sub New(ByVal iTipo As String)
        InitializeComponent()
        ' Must be set here because Loaded reads it later to decide whether to force
        ' CheckSoloProposte.
        TipoGestione = iTipo

        UC_MenuBar.Loading_HideControls()

        ' The selection panel stays hidden until Loaded has finished filling in its defaults, and
        ' is shown again further down.
        PanelSel.Visibility = Windows.Visibility.Hidden

    End Sub


    ' =============================================================================================================
    Private Sub PROD05_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' =====================================================================================

        GlobalF35.SetWindow(Me, "Genera Piano Produzione e Proposte Acquisto", True, True)


        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "Filtro Ordini")

        ' FGo is raised to run the search and FExit when the window is closing; FExit can cancel
        ' the close through AbortExit.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FExit, AddressOf FExit

        '------------ Gestione UltraGrid
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        '------------ Gestione Selezione

        Dim LibData As Date = UltimoDelMese(Now.Month, Now.Year)

        ' The delivery-date filter starts wide: from 01/01/2000 to 31 December of the current
        ' year, so in 2025 it covers 01/01/2000–31/12/2025. The strings are in day/month/year
        ' form.
        DateTimeDaDataCons.DateValue = CDate(Conv("01/01/2000", VariantType.Date))
        DateTimeADataCons.DateValue = CDate(Conv("31/12/" & Now.Year.ToString, VariantType.Date))


        '------------ Gestione Link Table

        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente")
        ' The article code typed in this link table becomes the DO_ART filter in
        ' CaricaDataGrid_OrdiniDaEvadere.
        ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz)


        '------------ Gestione Opzioni Elenco

        If Gea.GBL_DISTINTABASE = False And Gea.GBL_VARIANTI = False Then CheckSoloProposte.IsChecked = True
        '-- Seleziona obbligatoriamente la spunta 'solo Proposte' in quanto
        '-- essendoci solo la gestione ARTICOLO non ha senso gestire gli ordini
        '-- in produzione
        If TipoGestione = "PO" Then CheckSoloProposte.IsChecked = True

        ' The main-warehouse option is the default. The registry value written by FGo restores the
        ' subcontractor-warehouse option when it reads back as "True". Any read failure is
        ' swallowed and keeps the default.
        RBVerMagaz.IsChecked = True
        Try
            Dim Val As String = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "PROD05_RBVerMagazTerzista")
            If Val = True.ToString Then RBVerMagazTerzista.IsChecked = True

        Catch ex As Exception
        End Try

        '------------ Gestione Griglie

        CreaGriglie_PianoProduzione()

        ' The menu items built here call the simulation and save methods, which work on the grids
        ' that CreaGriglie_PianoProduzione has just defined.
        CreaBarraMenu()

        ' The filter tooltip is set only when the global tooltip setting is on.
        If GetGBL_MSG_TOOLTIP_SHOW() = True Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
        End If

        ' Shown again now that dates, link tables and options hold their defaults.
        PanelSel.Visibility = Windows.Visibility.Visible

        ' With automatic loading on, the search runs at once and without the confirmation prompt.
        ' Otherwise the order grid is left in its waiting state until FGo is raised.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            RicercaOrdini(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

    '' =====================================================================================
    Sub CreaBarraMenu()
        ' =====================================================================================
        Dim ModificaVisibility As Boolean = True

        '------------ Menu Esporta

        Dim mnuEsporta As MenuItem = GlobalF35.Wpf_SetMenuItem("Esporta", Nothing, "", "")

        ' The same handler is bound both to the menu click and to the Ctrl-P command, so the
        ' shortcut runs a simulation without the diagnostic file.
        mnuEsporta.Items.Add(GlobalF35.Wpf_SetMenuItem("Simula Piano di Produzione e Proposte di Acquisto", New RoutedEventHandler(AddressOf SimulaPianoProduzioneSenzaDiagnostico), "Assembly.png", "", New ExecutedRoutedEventHandler(AddressOf SimulaPianoProduzioneSenzaDiagnostico), Me, "Ctrl-P"))

        ' This entry has no shortcut. It is the only route to the diagnostic text file written at
        ' the end of SimulaPianoProduzione.
        mnuEsporta.Items.Add(GlobalF35.Wpf_SetMenuItem("Simula e Mostra Diagnostico", New RoutedEventHandler(AddressOf SimulaPianoProduzioneConDiagnostico), "", ""))

        ' F5 saves. SalvaPianoProduzione still asks for confirmation and checks that a simulation
        ' exists.
        mnuEsporta.Items.Add(GlobalF35.Wpf_SetMenuItem("Salva Piano di Produzione e Proposte di Acquisto", New RoutedEventHandler(AddressOf SalvaPianoProduzione), "save.png", "", New ExecutedRoutedEventHandler(AddressOf SalvaPianoProduzione), Me, "F5"))

        UC_MenuBar.AddMenu(mnuEsporta)


    End Sub


    ' =============================================================================================================
    Sub CreaGriglie_PianoProduzione()
        ' =====================================================================================

        ' -------------- Griglia Da Ordinare
        UC_ListWiew_DaOrdinare.SetControl(Nothing, False, False)

        ' This grid receives one row per PianiProduzione_Simula_RigaDaOrdinare after a simulation.
        ' Its column names must match the keys written in SimulaPianoProduzione.
        UC_ListWiew_DaOrdinare.AddColumn("CODART", 100, "Cod.", GetType(String))
        UC_ListWiew_DaOrdinare.AddColumn("DESCRART", 120, "Articolo", GetType(String))

        Dim W As Integer = 0
        If Gea.GBL_VARIANTI = True Then W = 40
        ' A width of 0 hides the variant column when variants are not managed, while the column
        ' still exists for the code that fills it.
        UC_ListWiew_DaOrdinare.AddColumn("VAR", W, "Variante", GetType(String))

        UC_ListWiew_DaOrdinare.AddColumn("CODFORN", 40, "Cod.", GetType(String))
        UC_ListWiew_DaOrdinare.AddColumn("DESCRFORN", 100, "Fornitore", GetType(String))

        UC_ListWiew_DaOrdinare.AddColumn("QTA", 90, "Qta Da Acquistare", GetType(Single))
        ' The TC text columns have width 0. AddQty_TC pairs each numeric quantity column with its
        ' TC column, keyed on the article code column.
        UC_ListWiew_DaOrdinare.AddColumn("QTA_TC", 0, "Qta Da Acquistare TC", GetType(String))
        UC_ListWiew_DaOrdinare.AddColumn("UM", 40, "U.M.", GetType(String))
        UC_ListWiew_DaOrdinare.AddQty_TC("CODART", "QTA", "QTA_TC")

        ' The same numeric/TC pairing is repeated for the required, on-hand, committed and
        ' on-order quantities.
        UC_ListWiew_DaOrdinare.AddColumn("QTANECESS", 90, "Qta x Produzione", GetType(Single))
        UC_ListWiew_DaOrdinare.AddColumn("QTANECESS_TC", 0, "Qta x Produzione TC", GetType(String))
        UC_ListWiew_DaOrdinare.AddQty_TC("CODART", "QTANECESS", "QTANECESS_TC")
        UC_ListWiew_DaOrdinare.AddColumn("QTAGIAC", 90, "Qta Giacente", GetType(Single))
        UC_ListWiew_DaOrdinare.AddColumn("QTAGIAC_TC", 0, "Qta Giacente TC", GetType(String))
        UC_ListWiew_DaOrdinare.AddQty_TC("CODART", "QTAGIAC", "QTAGIAC_TC")

        UC_ListWiew_DaOrdinare.AddColumn("QTAIMPEGN", 90, "Qta Impegnata", GetType(Single))
        UC_ListWiew_DaOrdinare.AddColumn("QTAIMPEGN_TC", 0, "Qta Impegnata TC", GetType(String))
        UC_ListWiew_DaOrdinare.AddQty_TC("CODART", "QTAIMPEGN", "QTAIMPEGN_TC")

        UC_ListWiew_DaOrdinare.AddColumn("QTAORD", 90, "Qta da Ricevere", GetType(Single))
        UC_ListWiew_DaOrdinare.AddColumn("QTAORD_TC", 0, "Qta da Ricevere TC", GetType(String))
        UC_ListWiew_DaOrdinare.AddQty_TC("CODART", "QTAORD", "QTAORD_TC")

        UC_ListWiew_DaOrdinare.AddColumn("DATACONS", 90, "Data 1^Consegna", GetType(Date))

        '------------ Griglia Da Produrre

        UC_ListWiew_DaOrdinare.table.Rows.Clear()

        ' This grid receives one row per PianiProduzione_Riga after a simulation.
        UC_ListWiew_DaProdurre.SetControl(Nothing, False, False)

        ' STATOPROD has width 0 and exists only to drive the row trigger added below.
        UC_ListWiew_DaProdurre.AddColumn("STATOPROD", 0, "Stato", GetType(String))

        UC_ListWiew_DaProdurre.AddColumn("DATA_PRODUZIONE", 90, "Data Produzione", GetType(Date))
        UC_ListWiew_DaProdurre.AddColumn("CAUSALE_LAVORAZIONE", 30, "Tipo (A/C)", GetType(String))
        UC_ListWiew_DaProdurre.AddColumn("TIPO_LAVORAZIONE", 50, "Causale", GetType(String))

        UC_ListWiew_DaProdurre.AddColumn("CODART", 100, "Cod.", GetType(String))
        UC_ListWiew_DaProdurre.AddColumn("DESCRART", 120, "Articolo", GetType(String))

        UC_ListWiew_DaProdurre.AddColumn("QTA", 90, "Qta Da Produrre", GetType(Single))
        UC_ListWiew_DaProdurre.AddColumn("QTA_TC", 0, "Qta Da Produrre TC", GetType(String))
        UC_ListWiew_DaProdurre.AddColumn("UM", 40, "U.M.", GetType(String))
        UC_ListWiew_DaProdurre.AddQty_TC("CODART", "QTA", "QTA_TC")

        UC_ListWiew_DaProdurre.AddColumn("DALRIVIK", 40, "CDL", GetType(String))
        UC_ListWiew_DaProdurre.AddColumn("DESCCDC", 80, "Centro di Lavorazione", GetType(String))

        UC_ListWiew_DaProdurre.AddColumn("TERZISTA", 40, "Cod.Terzista", GetType(String))
        UC_ListWiew_DaProdurre.AddColumn("DESCTERZISTA", 80, "Terzista", GetType(String))

        UC_ListWiew_DaProdurre.AddColumn("TIPOORD", 30, "Serie Ordine", GetType(String))
        UC_ListWiew_DaProdurre.AddColumn("NUMORD", 50, "Numero Ordine", GetType(Int64))
        UC_ListWiew_DaProdurre.AddColumn("DATAORD", 90, "Data Ordine", GetType(Date))
        UC_ListWiew_DaProdurre.AddColumn("VSRIF", 50, "Vs.Rif", GetType(String))

        ' Rows whose STATOPROD is "RITARDO" are coloured light coral. SimulaPianoProduzione sets
        ' that value when the production date is before today.
        UC_ListWiew_DaProdurre.AddRowDataTrigger("STATOPROD", "RITARDO", Colors.LightCoral)

        UC_ListWiew_DaProdurre.table.Rows.Clear()

    End Sub


    ' =====================================================================================
    Sub FExit()
        ' =====================================================================================

        If UC_ListWiew_DaProdurre.table.Rows.Count = 0 And UC_ListWiew_DaOrdinare.table.Rows.Count = 0 Then Exit Sub

        ' The prompt appears when either result grid holds rows. If both grids are empty, the
        ' window closes without asking.
        Dim Rc As Windows.Forms.DialogResult = GlobalF35.Wpf_MessageBox("Si vuole uscire senza salvare ?", Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2)
        ' Answering Yes leaves AbortExit untouched, so the close goes ahead.
        If Rc = Windows.Forms.DialogResult.Yes Then

            '-- Esce

        Else

            ' Any answer other than Yes cancels the close and keeps the unsaved results.
            UC_MenuBar.AbortExit = True

        End If

    End Sub


    ' =====================================================================================
    Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True,
            Optional ByVal ReloadDataSetOnly As Boolean = False)
        ' =====================================================================================

        '------------ Memorizza Opzioni Elenco

        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "PROD05_RBVerMagazTerzista", Conv(RBVerMagazTerzista.IsChecked, VariantType.String))

        ' The option is persisted before the search, so it is restored on the next Loaded even if
        ' the search is cancelled at its prompt.
        RicercaOrdini()
    End Sub


    '' =====================================================================================
    Sub CaricaDataGrid_OrdiniDaEvadere()
        ' =====================================================================================

        ' -------------- Griglia Righe Ordini Clienti
        UC_ListWiew.Visibility = Windows.Visibility.Hidden

        ' Any failure while building or running the query ends up in the catch at the bottom and
        ' is shown as a message. Rows already added stay in the grid.
        Try

            Dim DescrizGriglia As String = "Carico Ordini"
            Dim VisibileSN As Integer = 0

            '-- Crea le Join tra le tabelle

            Dim Selezione As String = "OR_DETTAGLIO"
            ' The header join supplies TO_* filter and display fields. The article join supplies
            ' MA_FORN, which marks a line as resold.
            Selezione = DBFunct.DBCreaJoin(Selezione, "OR_TESTATA", "OR_DETTAGLIO.DO_NUMERO = OR_TESTATA.TO_NUMERO")
            Selezione = DBFunct.DBCreaJoin(Selezione, "MA_ANAG", "OR_DETTAGLIO.DO_ART = MA_ANAG.MA_COD")


            '-- Crea la Where con i parametri che leggo dalla maschera di selezione

            Dim Where As String = ""

            Where &= " WHERE TO_TIPO = " & DBFunct.CSQL(Gea.GBL_TIPOORDINE_ORDINE, ConvSQL.Stringa)

            Where &= " AND DO_QTACONS < DO_QTA "
            Where &= " AND DO_QTALAN < DO_QTA "
            Where &= " AND DO_QTAPRO < DO_QTA "

            Where &= " AND (DO_RIFPIANOPROD = " & DBFunct.CSQL(0, ConvSQL.Numero) & " or DO_RIFPIANOPROD IS NULL) "

            Where &= " AND DO_DATAPCONS BETWEEN " & DBFunct.CSQL(Conv(DateTimeDaDataCons.DateValue, VariantType.Date), ConvSQL.Data)
            Where &= " AND " & DBFunct.CSQL(Conv(DateTimeADataCons.DateValue, VariantType.Date), ConvSQL.Data)

            '------------ Inserimento Ordine

            If Conv(txtDaNumero.Text, VariantType.String) <> "" And
               Conv(txtANumero.Text, VariantType.String) = "" Then

                Where &= " AND TO_NUMERO_ES = " & DBFunct.CSQL(Conv(txtDaNumero.Text, VariantType.String), ConvSQL.Numero)

            End If

            ' The order-number filter has three cases. "From" alone gives an exact match: From 120
            ' with To empty adds TO_NUMERO_ES = 120. Both filled give a BETWEEN range. "To" alone
            ' adds no number filter at all.
            If Conv(txtDaNumero.Text, VariantType.String) <> "" And
               Conv(txtANumero.Text, VariantType.String) <> "" Then

                Where &= " AND TO_NUMERO_ES BETWEEN " & DBFunct.CSQL(Conv(txtDaNumero.Text, VariantType.String), ConvSQL.Numero)
                Where &= " AND " & DBFunct.CSQL(Conv(txtANumero.Text, VariantType.String), ConvSQL.Numero)

            End If

            '------------ Inserimento Articolo

            Dim W As String = LinkTableArticolo.TxtCod.Text
            ' An empty article code adds no article filter.
            If W <> "" Then

                Where &= " AND DO_ART = " & DBFunct.CSQL(W, ConvSQL.Stringa)

            End If

            '------------ Inserimento ClienteFor

            W = LinkTableCliFor.TxtCod.Text
            ' The customer code takes precedence. The LIKE match on the company name is used only
            ' when the code is empty.
            If W <> "" Then

                Where &= " AND TO_CLIFAT = " & DBFunct.CSQL(W, ConvSQL.Stringa)
            Else
                ' The description text is read only in this branch, so any description is ignored
                ' when a code is present.
                W = LinkTableCliFor.TxtDesc.Text
                If W <> "" Then
                    Where &= " AND TO_RAGSOC LIKE " & DBFunct.CSQL(W, ConvSQL.Stringa, True)
                End If

            End If


            '------------ Gestione SortedBY

            Where &= " ORDER BY DO_DATAPCONS, TO_DATAORD DESC"
            Where &= ", TO_NUMERO_ES DESC"

            '------------ Compone Totale

            Selezione = "SELECT OR_DETTAGLIO.*, OR_TESTATA.*, MA_ANAG.MA_FORN FROM " & Selezione
            ' The WHERE text already ends with its ORDER BY clause, so it is appended last.
            Selezione &= Where

            '------------ Gestione UltraGrid

            UC_ListWiew.SetControl(Nothing, False, False)

            ' SELCOL is the tick read by SimulaPianoProduzione. Only rows with it set are
            ' simulated.
            UC_ListWiew.AddSelectionColumn("SELCOL", 55, "Selezione")
            UC_ListWiew.AddColumn("CODART", 70, "Cod.Articolo", GetType(String))
            UC_ListWiew.AddColumn("DESCRART", 150, "Articolo", GetType(String))

            ' As in the other grids, a width of 0 hides the variant column when variants are off.
            Dim W12 As Integer = 0
            If Gea.GBL_VARIANTI = True Then W12 = 40
            UC_ListWiew.AddColumn("VAR", W12, "Variante", GetType(String))

            UC_ListWiew.AddColumn("DATACONS", 90, "Data Consegna", GetType(Date))
            UC_ListWiew.AddColumn("QTA", 90, "Qta Da Produrre", GetType(Single))
            UC_ListWiew.AddColumn("QTA_TC", 0, "Qta Da Produrre TC", GetType(String))
            UC_ListWiew.AddColumn("UM", 30, "U.M.", GetType(String))
            UC_ListWiew.AddQty_TC("CODART", "QTA", "QTA_TC")

            ' Unlike QTA, the in-progress quantity is not paired through AddQty_TC. Its TC column
            ' is filled directly from the reader.
            UC_ListWiew.AddColumn("QTA_GIAINLAV", 50, "Q.In Lavorzione", GetType(Single))
            UC_ListWiew.AddColumn("QTA_GIAINLAV_TC", 0, "Qta In Lavorzione TC", GetType(String))

            ' PK_NUMERO and PK_PROGR are the keys of the order line. LV_Selection_Click and
            ' SimulaPianoProduzione read PK_NUMERO, and the simulation records the pair in
            ' RigheSimulate for the save.
            UC_ListWiew.AddColumn("PK_NUMERO", 5, "ID", GetType(Int64))
            UC_ListWiew.AddColumn("PK_PROGR", 0, "Progr.", GetType(Integer))

            UC_ListWiew.AddColumn("TIPOORD", 30, "Serie Ordine", GetType(String))
            UC_ListWiew.AddColumn("NUMORD", 60, "Numero Ordine", GetType(Int64))
            UC_ListWiew.AddColumn("DATAORD", 90, "Data Ordine", GetType(Date))
            UC_ListWiew.AddColumn("VSRIF", 50, "Vs.Rif", GetType(String))
            UC_ListWiew.AddColumn("CLI", 50, "Cod.Cliente", GetType(String))
            UC_ListWiew.AddColumn("DESCCLI", 130, "Cliente", GetType(String))
            UC_ListWiew.AddColumn("RIVENDUTO", 50, "Rivenduto", GetType(Boolean))

            '------------ Carica Ordini Cliente

            Dim rd As DBReader
            ' Rows are streamed one at a time. Each one becomes a grid row unless its own
            ' conversion fails.
            rd = New DBReader(Nothing, Nothing, Selezione, False, Nothing, True)

            ' Set when any loaded line has a supplier on its article. After the loop it decides
            ' whether the explanatory notice is shown.
            Dim NOorigin As Boolean = False
            While rd.Read

                ' A per-row catch: a line that fails conversion is silently left out and reading
                ' continues.
                Try
                    ' Lets the UI process messages during long loads.
                    ClsB_Base.Form.DoEvents()

                    Dim Art As String = Conv(rd.FieldValue("DO_ART"), VariantType.String)
                    Dim DataCons As Date = CDate(Conv(rd.FieldValue("DO_DATAPCONS"), VariantType.Date))
                    ' The default quantity to produce is the undelivered remainder: ordered 100,
                    ' delivered 20 gives 80.
                    Dim Qta As Single = Conv(rd.FieldValue("DO_QTA"), VariantType.Single) - Conv(rd.FieldValue("DO_QTACONS"), VariantType.Single)
                    ' The TC text goes through the same subtraction with
                    ' Gea.GEAQTA_Sottrae, and is replaced below by whichever rule wins for
                    ' the numeric quantity.
                    Dim Qta_TC As String = Gea.GEAQTA_Sottrae(Conv(rd.FieldValue("DO_QTA_TC"), VariantType.String),
                                                              Conv(rd.FieldValue("DO_QTACONS_TC"), VariantType.String))
                    ' The in-progress quantity is DO_QTALAN, falling back to DO_QTAPRO only when
                    ' DO_QTALAN is zero.
                    Dim Qta_GiaInLav As Single = Conv(rd.FieldValue("DO_QTALAN"), VariantType.Single)
                    Dim Qta_GiaInLav_TC As String = Conv(rd.FieldValue("DO_QTALAN_TC"), VariantType.String)

                    If Qta_GiaInLav = 0 Then
                        Qta_GiaInLav = Conv(rd.FieldValue("DO_QTAPRO"), VariantType.Single)
                        Qta_GiaInLav_TC = Conv(rd.FieldValue("DO_QTAPRO_TC"), VariantType.String)
                    End If

                    ' When more has been launched than delivered, the remainder is counted from
                    ' the launched quantity instead. Ordered 100, delivered 20, launched 50 gives
                    ' 100 − 50 = 50 rather than 80.
                    If Conv(rd.FieldValue("DO_QTALAN"), VariantType.Single) > Conv(rd.FieldValue("DO_QTACONS"), VariantType.Single) Then

                        Qta = Conv(rd.FieldValue("DO_QTA"), VariantType.Single) - Conv(rd.FieldValue("DO_QTALAN"), VariantType.Single)
                        Qta_TC = Gea.GEAQTA_Sottrae(Conv(rd.FieldValue("DO_QTA_TC"), VariantType.String),
                                                    Conv(rd.FieldValue("DO_QTALAN_TC"), VariantType.String))

                    Else
                        ' Otherwise DO_QTAPRO is tried the same way. Ordered 100, delivered 20,
                        ' launched 10, DO_QTAPRO 30 gives 100 − 30 = 70. If neither exceeds the
                        ' delivered quantity, the value stays at 80.
                        If Conv(rd.FieldValue("DO_QTAPRO"), VariantType.Single) > Conv(rd.FieldValue("DO_QTACONS"), VariantType.Single) Then

                            Qta = Conv(rd.FieldValue("DO_QTA"), VariantType.Single) - Conv(rd.FieldValue("DO_QTAPRO"), VariantType.Single)
                            Qta_TC = Gea.GEAQTA_Sottrae(Conv(rd.FieldValue("DO_QTA_TC"), VariantType.String),
                                                        Conv(rd.FieldValue("DO_QTAPRO_TC"), VariantType.String))

                        End If

                    End If


                    Dim Um As String = Conv(rd.FieldValue("DO_UNMIS"), VariantType.String)

                    ' A non-empty supplier on the article master flags the line as resold and arms
                    ' the notice shown after loading.
                    Dim ClfRif As String = Conv(rd.FieldValue("MA_FORN"), VariantType.String)

                    Dim Rivenduto As Boolean = False
                    If Conv(ClfRif, VariantType.String) <> "" Then
                        Rivenduto = True
                        NOorigin = True
                    End If


                    '------------ Memorizza righe ordini da gestire

                    Dim salva As Boolean = True
                    Dim Row As DataRow

                    Row = UC_ListWiew.table.NewRow

                    Row("SELCOL") = Conv(False, VariantType.Boolean)

                    Row("PK_NUMERO") = Conv(rd.FieldValue("DO_NUMERO"), VariantType.Long)
                    Row("PK_PROGR") = Conv(rd.FieldValue("DO_PROGR"), VariantType.Integer)

                    Row("TIPOORD") = Conv(rd.FieldValue("TO_TIPO_ES"), VariantType.String)
                    Row("NUMORD") = Conv(rd.FieldValue("TO_NUMERO_ES"), VariantType.Long)
                    Row("DATAORD") = Conv(rd.FieldValue("TO_DATAORD"), VariantType.Date)
                    Row("VSRIF") = Conv(rd.FieldValue("TO_VSRIF"), VariantType.String)
                    Row("CLI") = Conv(rd.FieldValue("TO_CLIFAT"), VariantType.String)
                    Row("DESCCLI") = Conv(rd.FieldValue("TO_RAGSOC"), VariantType.String)

                    Row("CODART") = Conv(rd.FieldValue("DO_ART"), VariantType.String)
                    Row("DESCRART") = Conv(rd.FieldValue("DO_DESCRART"), VariantType.String)
                    Row("VAR") = Conv(rd.FieldValue("DO_VAR"), VariantType.String)

                    Row("DATACONS") = Conv(DataCons, VariantType.Date)

                    Row("QTA") = Conv(Qta, VariantType.Single)
                    Row("QTA_TC") = Conv(Qta_TC, VariantType.String)

                    Row("QTA_GIAINLAV") = Conv(Qta_GiaInLav, VariantType.Single)
                    Row("QTA_GIAINLAV_TC") = Conv(Qta_GiaInLav_TC, VariantType.String)

                    ' Without size/colour management the TC columns carry the plain numeric
                    ' quantities as text, replacing the values computed with GEAQTA_Sottrae.
                    If Gea.GBL_TAGLIECOLORI = False Then
                        Row("QTA_TC") = Conv(Qta, VariantType.String)
                        Row("QTA_GIAINLAV_TC") = Conv(Qta_GiaInLav, VariantType.String)
                    End If

                    Row("UM") = Conv(Um, VariantType.String)

                    Row("RIVENDUTO") = Conv(Rivenduto, VariantType.Boolean)


                    UC_ListWiew.table.Rows.Add(Row)

                Catch ex As Exception
                End Try

            End While

            ' The reader is closed only on the normal path. An exception thrown inside the loop
            ' but outside the per-row catch jumps straight to the outer catch.
            rd.Close()
            rd = Nothing

            ' With 'solo proposte' ticked the notice is suppressed even if resold lines were
            ' found.
            If CheckSoloProposte.IsChecked = True Then NOorigin = False
            UC_ListWiew.Visibility = Windows.Visibility.Visible


            ' The notice explains that such lines keep reappearing in this list until delivered to
            ' the customer.
            If NOorigin = True Then
                Messaggio("Gli articoli senza distinta " &
                          "base o ciclo di produzione non " &
                          "generano processo produttivo " &
                          "pertanto vengono " &
                          "presentati in questa lista " &
                          "anche se precedentemente selezionati. " &
                          "Saranno riproposti fino alla effettiva consegna al cliente.")
            End If

        Catch ex As Exception
            Messaggio(ex.Message)
        End Try

    End Sub

    '' =====================================================================================
    Public Sub LV_Selection_Click(ByVal DRV As DataRowView)
        '' =====================================================================================

        Dim IDCOL As Int64 = 0

        Try

            ' A missing or unconvertible PK_NUMERO leaves IDCOL at 0, which the next check turns
            ' into a message.
            Try
                IDCOL = Conv(DRV("PK_NUMERO"), VariantType.Long)
            Catch ex As Exception
            End Try

            ' Zero is treated as "no ID available", and the order form is not opened.
            If IDCOL = 0 Then
                Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere " &
                          "eseguire questa funzione ")
                Exit Sub
            End If

            ' Opens the customer-order management for the clicked line's order number. Errors here
            ' are swallowed.
            ALRINO.FormGestioneOrdiniCliente(IDCOL, "A")

        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region " Carica Ordini Cliente in Griglia Righe Da Evadere / Aggiorna Griglia Scarico Componenti "
    ' =============================================================================================================
    Sub RicercaOrdiniMenu()
        ' A wrapper that always asks for confirmation before searching.
        RicercaOrdini()
    End Sub

    ' =============================================================================================================
    Sub RicercaOrdini(Optional ByVal ChiediConferma As Boolean = True)
        ' =============================================================================================================

        If ChiediConferma = True Then
            ' Builds the confirmation text. The overwrite warning is added only when both result
            ' grids hold rows, because the first branch catches the case where either one is
            ' empty.
            Dim ss As String = ""
            ss &= Traduci("Saranno estratti gli articoli da produrre dalle righe ordini clienti selezionate") & vbCrLf

            If UC_ListWiew_DaProdurre.table.Rows.Count = 0 Or UC_ListWiew_DaOrdinare.table.Rows.Count = 0 Then
            Else
                ss &= Traduci("La simulazione eseguita precedentemente sarà ricoperta") & vbCrLf

            End If

            ss &= Traduci("Si vuole procedere ?") & vbCrLf

            Dim Rc As Windows.Forms.DialogResult = GlobalF35.Wpf_MessageBox(ss, Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2)
            ' Any answer other than Yes leaves grids and layout unchanged.
            If Rc = Windows.Forms.DialogResult.Yes Then
            Else
                Exit Sub
            End If
        End If

        ' Both heights drop to zero until SimulaPianoProduzione sets them again after a
        ' simulation.
        R3.Height = New GridLength(0)
        R4.Height = New GridLength(0)


        ' The wait cursor and status label cover the synchronous load and are reset at the end.
        Me.Cursor = Cursors.Wait

        LabelEstr_SetText(UC_MenuBar.LabelEstr, Traduci("Elaborazione in corso"))

        ' Rebuilds the order grid columns and rows from the current filter values.
        CaricaDataGrid_OrdiniDaEvadere()


        ' Attaches a 'Seleziona Tutto' context-menu entry to the freshly built order grid; it
        ' calls SelTutto.
        Dim mnuSeleziona As New MenuItem
        mnuSeleziona.Header = Traduci("Seleziona Tutto")
        AddHandler mnuSeleziona.Click, AddressOf SelTutto
        UC_ListWiew.AddContextMenu(mnuSeleziona)
        ' Switches the grid out of the waiting state set in Loaded.
        UC_ListWiew.SetGrigliaAttiva()

        LabelEstr_SetText(UC_MenuBar.LabelEstr, "")

        Me.Cursor = Nothing
    End Sub


    ' =====================================================================================
    Public Sub SelTutto()
        ' =====================================================================================

        Dim rowV As DataRowView
        ' Ticks SELCOL on every item the list view enumerates. It never clears ticks, so running
        ' it twice changes nothing.
        For Each rowV In UC_ListWiew.ListView1.Items
            rowV("SELCOL") = True
        Next

    End Sub


#End Region


#Region " Effettua Selezione Ordini Cliente della Griglia"
    ' =============================================================================================================
    Sub SimulaPianoProduzioneSenzaDiagnostico()
        ' =============================================================================================================
        SimulaPianoProduzione(False)
    End Sub


    ' =============================================================================================================
    Sub SimulaPianoProduzioneConDiagnostico()
        ' =============================================================================================================
        SimulaPianoProduzione(True)
    End Sub


    ' =============================================================================================================
    Sub SimulaPianoProduzione(ByVal VisuaDiagnostico As Boolean)
        ' =============================================================================================================

        Dim Rc As Windows.Forms.DialogResult
        ' Used only with the subcontractor-warehouse option. It keeps the first non-empty
        ' subcontractor code met among the ticked articles and later becomes the warehouse passed
        ' to Simula_Esegui.
        Dim VerMagazTerzista As String = ""

        ' The prompt states that simulation does not touch the database. It also names the
        ' warehouse scope chosen by the radio buttons, and exactly one of the three lines is
        ' appended.
        Dim Msg As String = ""
        Msg &= Traduci("Questo comando simula il piano di produzione e le proposte di acquisto.") & vbCrLf
        Msg &= Traduci("In questa fase non saranno modificate le informazioni registrate sul database.") & vbCrLf
        Msg &= vbCrLf

        Msg &= Traduci("IGNORA GIACENZA PRODOTTO FINITO") & vbCrLf
        Msg &= Traduci("Saranno ignorate eventuali giacenze del prodotto finito che se non utilizzate in sede di ordine " &
                       "sono da considerare scorta minima volutamente mantenuta.") & vbCrLf
        Msg &= Traduci("Per evitare di realizzare prodotti già disponibili caricare la quantità PRONTA nella riga dell'ordine.") & vbCrLf
        Msg &= Traduci("Si possono vedere le disponibilità con la funzione 'Verifica disponibilità in giacenza' " &
                       "presente nella gestione dell'ordine.") & vbCrLf
        Msg &= Traduci("Oppure consultare 'Elenco Giacenze e Valorizzazioni' selezionando 'Giacenze, Impegnato ed Ordinato'.") & vbCrLf

        Msg &= vbCrLf

        Msg &= Traduci("MAGAZZINI DI PRELIEVO COMPONENTI") & vbCrLf

        Msg &= Traduci("Saranno analizzate giacenze e disponibilità dei componenti") & " "

        If RBVerMagaz.IsChecked = True Then Msg &= Traduci("solo su magazzino principale") & " " & Gea.GetGBL_MAGAZ() & vbCrLf

        If RBVerMagazTerzista.IsChecked = True Then Msg &= Traduci("solo su magazzino principale") & " " & Gea.GetGBL_MAGAZ() & " " &
            Traduci("e sul magazzino del terzista addetto all'assemblaggio") & vbCrLf

        If RBVerTutti.IsChecked = True Then Msg &= Traduci("su tutti i magazzini") & vbCrLf

        Msg &= vbCrLf

        Msg &= Traduci("Si vuole procedere ?") & vbCrLf

        Msg &= vbCrLf
        Msg &= vbCrLf

        ' One instance is refilled for each ticked row before being handed to
        ' Simula_AggiungiArtDaProdurre.
        Dim RParams As New PianiProduzione_Simula_RigaOrdCli


        Rc = GlobalF35.Wpf_MessageBox(Msg, Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2)

        If Rc = Windows.Forms.DialogResult.Yes Then

            Me.Cursor = Cursors.Wait

            LabelEstr_SetText(UC_MenuBar.LabelEstr, "Simulazione in corso")

            ' Each simulation starts from scratch: both result grids are cleared, a new
            ' PianoProduzione replaces ClsPP and the recorded keys are dropped, all before
            ' Simula_SetUp.
            UC_ListWiew_DaProdurre.table.Rows.Clear()
            UC_ListWiew_DaOrdinare.table.Rows.Clear()

            ClsPP = New PianoProduzione
            RigheSimulate.Clear()

            ClsPP.Simula_SetUp()

            Dim Riga As DataRowView
            For Each Riga In UC_ListWiew.ListView1.Items

                ' Keeps the UI responsive while many rows are processed.
                ClsB_Base.Form.DoEvents()

                ' Unticked rows are skipped entirely, so they never reach the simulation or
                ' RigheSimulate.
                If Conv(Riga("SELCOL"), VariantType.Boolean) = True Then

                    '------------ Carica Testata dati

                    RParams.Art = CStr(Conv(Riga("CODART"), VariantType.String))
                    RParams.Var = CStr(Conv(Riga("VAR"), VariantType.String))
                    RParams.QtaDaProdurre.Qta = CSng(Conv(Riga("QTA"), VariantType.Single))
                    RParams.QtaDaProdurre.Qta_TC = CStr(Conv(Riga("QTA_TC"), VariantType.String))
                    RParams.QtaDaProdurre.UnMis = CStr(Conv(Riga("UM"), VariantType.String))

                    RParams.QtaGiaInLav.Qta = CSng(Conv(Riga("QTA_GIAINLAV"), VariantType.Single))
                    RParams.QtaGiaInLav.Qta_TC = CStr(Conv(Riga("QTA_GIAINLAV_TC"), VariantType.String))
                    RParams.QtaGiaInLav.UnMis = CStr(Conv(Riga("UM"), VariantType.String))

                    ' PK_NUMERO is both the order reference for the simulation and the key half
                    ' saved in RigheSimulate.
                    RParams.RifOrd = CLng(Conv(Riga("PK_NUMERO"), VariantType.Long))

                    ' These defaults are used when the order or its line cannot be loaded: an
                    ' empty lot, a 01/01/2000 delivery date and no accessory components.
                    Dim Lot As String = ""
                    Dim DataConsOrd As Date = #1/1/2000#
                    Dim CompAcces As String = ""

                    Try

                        ' Loads the full order and picks the line by PK_PROGR to read lot, planned
                        ' delivery date and accessory articles. Any failure keeps the defaults
                        ' above.
                        Dim Ord As New OrdineClienti(RParams.RifOrd, True)
                        Dim OrdR As OrdiniCliente_Riga = Ord.OrdiniCliente_Righe(Conv(Riga("PK_PROGR"), VariantType.Integer))

                        Lot = OrdR.Prodotto.Lotto
                        DataConsOrd = OrdR.DataPCons
                        CompAcces = OrdR.Prodotto.Articoli_Accessori

                    Catch ex As Exception
                    End Try

                    RParams.LottoOrdine = CStr(Conv(Lot, VariantType.String))
                    RParams.DataConsegnaOrdine = CDate(Conv(DataConsOrd, VariantType.Date))
                    RParams.ComponentiAccessori = CStr(Conv(CompAcces, VariantType.String))

                    ' The due date comes from the grid's DATACONS (DO_DATAPCONS), separate from
                    ' the order-line delivery date loaded above.
                    RParams.DataScad = Conv(Riga("DATACONS"), VariantType.Date)
                    RParams.GGProd = 0

                    ' The key is recorded right after the row is added, so RigheSimulate matches
                    ' exactly the rows given to this simulation.
                    ClsPP.Simula_AggiungiArtDaProdurre(RParams)
                    RigheSimulate.Add(New KeyValuePair(Of Long, Integer)(RParams.RifOrd, CInt(Conv(Riga("PK_PROGR"), VariantType.Integer))))

                    '------------ Verifica che il terzista assembli sempre gli stessi articoli

                    If RBVerMagazTerzista.IsChecked = True Then
                        ' Each ticked article whose subcontractor differs from the first one found
                        ' raises its own warning. Processing does not stop, and only the first
                        ' code is kept.
                        Dim Art As New Maga(RParams.Art)
                        If Conv(Art.PPROD_Terzista, VariantType.String) <> "" Then
                            If VerMagazTerzista = "" Then VerMagazTerzista = Conv(Art.PPROD_Terzista, VariantType.String)

                            If Conv(Art.PPROD_Terzista, VariantType.String) <> Conv(VerMagazTerzista, VariantType.String) Then

                                Dim ss As String = ""

                                ss &= Traduci("Attenzione !!") & " "
                                ss &= Traduci("Gli articoli selezionati sono assemblati da terzisti diversi.") & vbCrLf
                                ss &= Traduci("Si consiglia di non procedere")
                                Messaggio(ss)
                            End If
                        End If
                    End If

                    '------------ Verifica che tutti gli articoli attivino una griglia taglie colori

                    If Gea.GBL_TAGLIECOLORI = True And Gea.GBL_TAGLIECOLORI_COD1044 = True Then
                        ' Only codes of at most 10 characters are checked. A 10-character parent
                        ' code is inspected, while a longer composed code skips the check.
                        If Len(RParams.Art) <= 10 Then
                            Dim MA As New MagaRead(Conv(RParams.Art, VariantType.String), "*")
                            ' The warning appears when the article defines either sizes or
                            ' colours, and processing continues.
                            If Conv(MA.TC_Taglie, VariantType.String) <> "" Or Conv(MA.TC_Colori, VariantType.String) <> "" Then
                                Dim ss As String = ""
                                ss &= Traduci("Attenzione !!") & " "
                                ss &= Conv(RParams.Art, VariantType.String) & " " & Traduci("prevede una gestione di taglie e colori su griglia") & vbCrLf
                                ss &= Traduci("La gestione della produzione con codice conposto (10+4+4) necessita che siano riportati i codici figli") + vbCrLf + "Altrimenti occorrerà intervenire successivamente sull'ordine ed indicare in modo manuale la quantità in produzione e pronta." + vbCrLf
                                ss &= "Prima di proseguire si consiglia di : " & vbCrLf
                                ss &= "  - riaprire l'ordine" & vbCrLf
                                ss &= "  - convertire la riga del codice padre in tante righe codici figli (la procedura è automatica)" & vbCrLf
                                ss &= Traduci("Per mantanare la gestione su griglia al fine di riportarlo sui DDT e Fatture si consiglia" & " " &
                                              "di attivare la doppia gestione" & " " &
                                              "degli ordini Attivi / Commerciali (OC+OR).") & vbCrLf
                                Messaggio(ss)
                            End If

                        End If
                    End If

                End If

            Next


            '------------ Luetti da produrre

            Dim KeepTerzista As Boolean = False
            ' 'Solo proposte' is passed to the simulation as the KeepTerzista flag.
            If CheckSoloProposte.IsChecked = True Then KeepTerzista = True

            Dim KeepMagaz As String = ""
            ' The warehouse scope resolves to the main warehouse code, or to the first
            ' subcontractor code found (empty if no ticked article had one), or stays empty for
            ' the all-warehouses option.
            If RBVerMagaz.IsChecked = True Then KeepMagaz = Gea.GetGBL_MAGAZ()
            If RBVerMagazTerzista.IsChecked = True Then KeepMagaz = VerMagazTerzista

            ' Runs the simulation. Its results are then read from PianiProduzione_Righe and
            ' PianiProduzione_Simula_RigheDaOrdinare.
            ClsPP.Simula_Esegui(KeepMagaz, KeepTerzista)


            Dim rR As PianiProduzione_Riga
            Dim row As DataRow

            For Each rR In ClsPP.PianiProduzione_Righe

                row = UC_ListWiew_DaProdurre.table.NewRow

                row("STATOPROD") = ""
                ' A production date before today marks the row "RITARDO", which the trigger set in
                ' CreaGriglie_PianoProduzione colours.
                If Conv(rR.Data_Produzione, VariantType.Date) < Now.Date Then row("STATOPROD") = "RITARDO"

                row("DATA_PRODUZIONE") = Conv(rR.Data_Produzione, VariantType.Date)
                row("CAUSALE_LAVORAZIONE") = Conv(rR.CAUSALE_LAVORAZIONE, VariantType.String)
                row("TIPO_LAVORAZIONE") = Conv(rR.TIPO_LAVORAZIONE, VariantType.String)
                row("CODART") = Conv(rR.Art, VariantType.String)
                row("DESCRART") = Conv(rR.Art_Desc, VariantType.String)
                row("QTA") = Conv(rR.QtaPP.Qta, VariantType.Single)
                row("QTA_TC") = Conv(rR.QtaPP.Qta_TC, VariantType.String)
                row("UM") = Conv(rR.QtaPP.UnMis, VariantType.String)
                Dim Desc As String = ""
                ' The work-centre description is looked up only when a code is present. Otherwise
                ' it stays empty.
                If Conv(rR.DALRIVIK, VariantType.String) <> "" Then
                    Dim DALRIVIK As DALRIVIK = Gea.GetDALRIVIK(CStr(Conv(rR.DALRIVIK, VariantType.String)))
                    Desc = Conv(DALRIVIK.Descri, VariantType.String)
                End If
                row("DALRIVIK") = Conv(rR.DALRIVIK, VariantType.String)
                row("DESCCDC") = Conv(Desc, VariantType.String)

                Dim DescTerz As String = ""
                ' Likewise, the subcontractor name is read only for a non-empty code.
                If Conv(rR.Terzista, VariantType.String) <> "" Then
                    Dim Terzista As AnagRead = Gea.GetAnagRead(CStr(Conv(rR.Terzista, VariantType.String)))
                    DescTerz = Conv(Terzista.DatiAnag.RagSoc, VariantType.String)
                End If

                row("TERZISTA") = Conv(rR.Terzista, VariantType.String)
                row("DESCTERZISTA") = Conv(DescTerz, VariantType.String)

                ' Each production row reloads its order to fill the series, number, date and
                ' reference columns.
                Dim ord As New OrdineClienti(rR.RifOrd, False)
                row("TIPOORD") = Conv(ord.Num_Es.Serie, VariantType.String)
                row("NUMORD") = Conv(ord.Num_Es.Numero, VariantType.Long)
                row("DATAORD") = Conv(ord.Num_Es.Data, VariantType.Date)
                row("VSRIF") = Conv(ord.VsRif, VariantType.String)

                UC_ListWiew_DaProdurre.table.Rows.Add(row)
            Next


            '------------ Proposte di acquisto

            Dim rA As PianiProduzione_Simula_RigaDaOrdinare
            For Each rA In ClsPP.PianiProduzione_Simula_RigheDaOrdinare

                row = UC_ListWiew_DaOrdinare.table.NewRow

                row("CODART") = Conv(rA.Art, VariantType.String)
                row("DESCRART") = Conv(rA.DescArt, VariantType.String)
                row("VAR") = Conv(rA.Var, VariantType.String)
                row("CODFORN") = Conv(rA.CodForn, VariantType.String)
                ' The supplier name is read for every proposal row, with no check for an empty
                ' supplier code.
                Dim A As AnagRead = Gea.GetAnagRead(CStr(Conv(rA.CodForn, VariantType.String)))
                row("DESCRFORN") = Conv(A.DatiAnag.RagSoc, VariantType.String)

                row("QTA") = Conv(rA.QtaDaAcq.Qta, VariantType.Single)
                row("QTA_TC") = Conv(rA.QtaDaAcq.Qta_TC, VariantType.String)
                row("UM") = Conv(rA.QtaDaAcq.UnMis, VariantType.String)
                row("QTANECESS") = Conv(rA.QtaNecessaria.Qta, VariantType.Single)
                row("QTANECESS_TC") = Conv(rA.QtaNecessaria.Qta_TC, VariantType.String)
                row("QTAGIAC") = Conv(rA.QtaGiac.Qta, VariantType.Single)
                row("QTAGIAC_TC") = Conv(rA.QtaGiac.Qta_TC, VariantType.String)

                row("QTAIMPEGN") = Conv(rA.QtaImpegn.Qta, VariantType.Single)
                row("QTAIMPEGN_TC") = Conv(rA.QtaImpegn.Qta_TC, VariantType.String)

                row("DATACONS") = Conv(rA.DataProxConsegna, VariantType.Date)
                row("QTAORD") = Conv(rA.QtaInOrd.Qta, VariantType.Single)
                row("QTAORD_TC") = Conv(rA.QtaInOrd.Qta_TC, VariantType.String)

                UC_ListWiew_DaOrdinare.table.Rows.Add(row)


            Next


            ' After a simulation R3 gets 230 and R4 160. With 'solo proposte', R3 collapses and R4
            ' takes 390, the sum of the two.
            R3.Height = New GridLength(230)
            R4.Height = New GridLength(160)
            If CheckSoloProposte.IsChecked = True Then
                R3.Height = New GridLength(0)
                R4.Height = New GridLength(390)
            End If

            ' Only the diagnostic variant writes Simula_Diagnostico to PP_DIAGNOSTICO.TXT under
            ' the PRODUZ archive path and then opens that file.
            If VisuaDiagnostico = True Then

                Dim File As String = GetPath_Archivio("PRODUZ") & "\PP_DIAGNOSTICO.TXT"
                Dim AR As New ArrayList
                AR.Add(ClsPP.Simula_Diagnostico)
                IOWriteTextFile(File, AR)

                ExecuteWinCmd(File)
            End If

            ' The status label and cursor are reset only on the Yes path. Declining leaves both
            ' untouched, since they were never changed.
            LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            Me.Cursor = Nothing

        End If
    End Sub
#End Region

#Region " Genera Piano Di Produzione "
    ' =============================================================================================================
    Sub SalvaPianoProduzione()
        ' =============================================================================================================

        Dim Msg As String = ""
        ' The prompt lists what saving does: purchase proposals, component commitments, order
        ' lines marked as in production, and work orders.
        Msg &= Traduci("Questo comando genera il piano di produzione.") & vbCrLf
        Msg &= Traduci("Saranno generate le proposte d'acquisto e l'impegnato dei componenti.") & vbCrLf
        Msg &= Traduci("Gli articoli delle righe d'ordine cliente saranno identificate come già in produzione.") & vbCrLf
        Msg &= Traduci("Le lavorazioni saranno notificate ai vari reparti produttivi e saranno creati ordini a terzisti.") & vbCrLf
        Msg &= vbCrLf
        Msg &= Traduci("Si vuole procedere ?") & vbCrLf

        Dim Rc As Windows.Forms.DialogResult = GlobalF35.Wpf_MessageBox(Msg, Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2)
        ' Declining leaves the simulation and the grids intact.
        If Rc = Windows.Forms.DialogResult.Yes Then

            ' Without a prior simulation there is nothing to save.
            If ClsPP Is Nothing = True Then
                Messaggio("Non è ancora stata lanciata la simulazione")
                Exit Sub

            End If

            ' The wait cursor and status label cover the save, the stamping and the reload.
            Me.Cursor = Cursors.Wait

            LabelEstr_SetText(UC_MenuBar.LabelEstr, "Salvataggio in corso")

            ' Only a return of 0 from Salva leads to stamping and reloading.
            Dim Esit As Integer = ClsPP.Salva(True, , , , True)

            If Esit = 0 Then

                ' A plan number of 0 or less skips the stamping, but the order list is still
                ' reloaded.
                Dim PPNUMERO As Long = ClsPP.Numero
                If PPNUMERO > 0 Then


                    '------------ Battute d'ordine secondo la griglia

                    Dim Riga As KeyValuePair(Of Long, Integer)
                    ' The lines stamped are the ones that were ticked when the saved plan was
                    ' simulated.
                    For Each Riga In RigheSimulate

                        ' Keeps the UI responsive while each order line is updated.
                        ClsB_Base.Form.DoEvents()

                        Dim NINT As Long = Riga.Key
                        Dim Prog As Integer = Riga.Value

                        Dim Sql As String = ""
                        Sql = Sql & "UPDATE OR_DETTAGLIO "
                        ' Writing the plan number into DO_RIFPIANOPROD excludes the line from
                        ' later searches, whose filter keeps only 0 or NULL.
                        Sql = Sql & " SET DO_RIFPIANOPROD = " & DBFunct.CSQL(PPNUMERO, ConvSQL.NumLong)
                        Sql = Sql & " WHERE DO_NUMERO = " & DBFunct.CSQL(NINT, ConvSQL.Numero)
                        Sql = Sql & " AND DO_PROGR = " & DBFunct.CSQL(Prog, ConvSQL.Intero)

                        ' A non-zero result is reported for that line only, and the loop goes on
                        ' with the remaining lines.
                        Dim Esito As Long = ExecuteSQL(Sql)
                        If Esito <> 0 Then Messaggio("Non aggiornato il rif.Piano Prod. sulla riga ordine con " & vbCrLf &
                                                     "N.Int. " & NINT & " / Riga " & Prog)

                    Next  '---- Fine Ciclo Leggi Righe da Usare

                End If

                '------------ Ricarica Ordini

                RicercaOrdini(False)

            End If

            ' The status label and cursor are reset whether or not the save succeeded.
            LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            Me.Cursor = Nothing

            '------------ Cancella righe appena generate

            UC_ListWiew_DaProdurre.table.Rows.Clear()
            ' Both result grids are emptied after any confirmed save attempt, so FExit no longer
            ' prompts unless the reloaded order grid has rows.
            UC_ListWiew_DaOrdinare.table.Rows.Clear()

        End If
    End Sub
#End Region

End Class
