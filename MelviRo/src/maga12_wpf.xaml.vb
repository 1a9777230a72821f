' Drives a window that lists warehouse stock movements in four extraction modes: whole movements,
' rows and lots, cost value, and an item with its stock. ComponiSELEZ turns the filter controls
' into a WHERE/ORDER BY text. LoadGrid passes that text either to a MovimentoMagazzino loader or
' to an ALRINO extraction routine, chosen by the mode selected in ComboBoxTipoEstr. The mode also
' decides whether filters target TM_ header columns or MM_ row columns. Menu-bar and list events
' open a movement in StockMovementWindow, and a confirmed dialog reloads only the data set;
' ValorizzaCarScar then totals the load and unload quantities of the rows shown.
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ClsB_Base
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Global
Imports LormeTo
Imports LormeTo.Gea
Imports IxleTro
Imports GarroNor
Imports ClsB_BaseUC
Partial Public Class StockMovementsWindow

    ''' <summary>
    ''' Columns loaded in the "Movimenti" mode, where each grid row is one movement header.
    ''' </summary>
    Dim SoloCampi() As String = {"TM_NUMERO", "TM_CAUSALE", "TM_DATAMOV", "TM_PROV", "AN_ANAG.AN_RAGSOC", "TM_DEST", "AN_ANAG_DE.AN_RAGSOC"}
    ''' <summary>
    ''' Stays Nothing until the first row-mode load, which builds it once. Later loads and data-set
    ''' reloads reuse the same list for the life of the window.
    ''' </summary>
    Dim SoloCampiDetails() As String = Nothing
    ''' <summary>
    ''' Filled by ComponiSELEZ with a readable summary of the filters it applied.
    ''' </summary>
    Dim Tipo_Estrazione As String = ""

    ''' <summary>
    ''' Panels stay hidden until the Loaded handler has filled their controls. PanelSel is made
    ''' visible again at the end of that handler.
    ''' </summary>
    Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Collapsed
        PanelRighe.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Setting ComboBoxTipoEstr.SelectedIndex here raises SelectionChanged, so the "Movimenti"
    ''' layout is applied before any grid load.
    ''' </summary>
    Private Sub MAGA12_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Elenco Movimenti di Magazzino")
        GeaForm.VerificaCodiceIdentificazione()
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard)
        AddHandler UC_MenuBar.FGo, AddressOf LoadGrid
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord

        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        ' Each mode is later identified by comparing SelectedItem with the same Traduci text, so
        ' these entries must match those comparisons exactly.
        ComboBoxTipoEstr.Items.Clear()
        ComboBoxTipoEstr.Items.Add(Traduci("Movimenti"))
        ComboBoxTipoEstr.Items.Add(Traduci("Righe e Lotti"))
        ComboBoxTipoEstr.Items.Add(Traduci("Valore (Costo)"))
        ComboBoxTipoEstr.Items.Add(Traduci("Articolo con Giacenza"))
        ComboBoxTipoEstr.SelectedIndex = 0

        Gea.SetComboBox_CausaleMagaz(ComboCausale)

        ALRINO.SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino")
        ' When the profile restricts the user to one warehouse, its code is fixed and the link is
        ' disabled, so ComponiSELEZ always filters by it.
        If Gea.Profili_VisualizzaSoloMagaz() <> "" Then
            LinkTableMagaz.TxtCod.Text = Gea.Profili_VisualizzaSoloMagaz()
            LinkTableMagaz.IsEnabled = False
        End If
        ' When the company name contains a particular text, the global warehouse is prefilled, but
        ' the link stays editable.
        If InStr(UCase([Global].COMPANY_NAME), "OVALE") > 0 Then LinkTableMagaz.TxtCod.Text = GetGBL_MAGAZ()
        ALRINO.SetLinkTables(LinkTableMagazProvDest, GEA_SetLinkTable.Anag, "Provenienza/Destinazione")
        ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz)

        Gea.SetComboBox_Variante(ComboVariante)
        If Not Gea.GBL_VARIANTI Then PanelVariante.Visibility = Visibility.Collapsed

        ' The default range starts the day after GBL_DATACH_MAGAZ and ends on 31/12 of the current
        ' year. For example, a value of 31/12 of last year gives a range from 1/1 to 31/12 of this
        ' year.
        DateTimeDaDataDoc.DateValue = LormeTo.Gea.GBL_DATACH_MAGAZ.AddDays(1)
        DateTimeADataDoc.DateValue = CDate(Conv("31/12/" & Now.Year.ToString, VariantType.Date))

        ' These texts are compared literally ("CARICO") in ComponiSELEZ, so they are not passed
        ' through Traduci.
        ListBoxCS.Items.Clear()
        ListBoxCS.Items.Add("CARICO")
        ListBoxCS.Items.Add("SCARICO")

        ' The selected sign is inserted as-is as the SQL comparison operator of the quantity
        ' filter.
        ListBoxCSSegno.Items.Clear()
        ListBoxCSSegno.Items.Add("=")
        ListBoxCSSegno.Items.Add(">")
        ListBoxCSSegno.Items.Add("<")

        'Campo di testo SQL
        Dim Gf As New MovimentoMagazzino
        ' Its TextBase is appended by ComponiSELEZ as an extra AND condition.
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.All, Gf)

        LabelTotCar.Foreground = Brushes.Black
        LabelTotScar.Foreground = Brushes.Black
        LabelSaldo.Foreground = Brushes.Black

        CreaBarraMenu()

        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") & vbCrLf & Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If

        PanelSel.Visibility = Windows.Visibility.Visible
        ' The automatic first load passes False for LoadCollectionManager.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            LoadGrid(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

        ' The drop-down is opened so the user picks the extraction mode first.
        ComboBoxTipoEstr.IsDropDownOpen = True

    End Sub

    Sub CreaBarraMenu()

        Dim OK As Boolean

        Dim Mi As MenuItem
        Dim Caricato As Boolean = True

        'Import - Export
        Mi = GlobalF35.Wpf_SetMenuItem("Importa/Esporta")
        Mi.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa Documenti", New System.Windows.RoutedEventHandler(AddressOf Importa), "Import.png"))
        Mi.Items.Add(New Separator())
        Mi.Items.Add(GlobalF35.Wpf_SetMenuItem("Esporta XML", New System.Windows.RoutedEventHandler(AddressOf EsportaXML), "ExpXML.png"))
        UC_MenuBar.AddMenu(Mi)

        'DDT
        OK = True
        ' The DDT menu is left out entirely when IsStartVersion is true.
        If IsStartVersion() Then OK = False
        If OK Then
            Mi = GlobalF35.Wpf_SetMenuItem("Inserisci DDT")
            Mi.Items.Add(GlobalF35.Wpf_SetMenuItem("Attivo", New System.Windows.RoutedEventHandler(Sub() DDTAttivi()), "New.png"))
            Mi.Items.Add(GlobalF35.Wpf_SetMenuItem("Passivo", New System.Windows.RoutedEventHandler(Sub() DDTPassivi()), "New.png"))
            UC_MenuBar.AddMenu(Mi)
        End If

    End Sub


    Sub DDTAttivi()
        ALRINO.FormGestioneDDTCliente(0)
    End Sub
    Sub DDTPassivi()
        ALRINO.FormGestioneDDTFornitore(0)
    End Sub


    ' Ricerca e GO
    Public Sub FNewRecord()
        ' Number 0 with IsInsert True opens an empty movement for insertion.
        GestioneRecord(0, True)
    End Sub
    Public Sub FOpenRecord()

        ' Needs a selected row; it then follows the same path as a click on the list.
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim Drv As System.Data.DataRowView
            Drv = DirectCast(UC_ListWiew.ListView1.SelectedItem, System.Data.DataRowView)
            LV_Selection_Click(Drv)
        Else
            Messaggio("Selezionare la riga da gestire")
        End If

    End Sub

    Public Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)

        ' Rows of the cost-value extraction are never opened for editing.
        If Me.ComboBoxTipoEstr.SelectedItem = Traduci("Valore (Costo)") Then
            Messaggio("Operazione non consentita")
        Else
            Dim Numero As Long = 0
            Try
                ' Each column is read in its own Try, so a column missing from the grid simply
                ' leaves Numero unchanged. MM_NUMERO is read second, so it wins when both exist.
                ' If neither is present, Numero stays 0 and the user is asked to add the ID
                ' column.
                Try
                    Numero = CLng(Conv(DRV.Item("TM_NUMERO"), VariantType.Long))
                Catch ex As Exception
                End Try
                Try
                    Numero = CLng(Conv(DRV.Item("MM_NUMERO"), VariantType.Long))
                Catch ex As Exception
                End Try
                If Numero = 0 Then
                    Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
                    Exit Sub
                End If
                GestioneRecord(Numero, False)
            Catch ex As Exception
            End Try
        End If
    End Sub

    'Gestione Documento
    Sub GestioneRecord(ByVal Numero As Long, ByVal IsInsert As Boolean)
        ' The dialog is owned by this window. A True result reloads only the data set with the
        ' current filters, keeping the grid layout.
        Dim Ff As New StockMovementWindow(Numero, IsInsert)
        Ff.Owner = Me
        If Ff.ShowDialog Then LoadGrid(False, True)
    End Sub

    ' SELEZ e GO

    Private Sub CheckIgnoraFiltroDate_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CheckIgnoraFiltroDate.Checked
        ' This only greys out the pickers. ComponiSELEZ and LoadGrid test CheckIgnoraFiltroDate
        ' themselves to drop the date range.
        DateTimeDaDataDoc.IsEnabled = False
        DateTimeADataDoc.IsEnabled = False
    End Sub
    Private Sub CheckIgnoraFiltroDate_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CheckIgnoraFiltroDate.Unchecked
        DateTimeDaDataDoc.IsEnabled = True
        DateTimeADataDoc.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Starts from "WHERE 0 = 0" so every filter can be appended as " AND ...", and always ends
    ''' with the ORDER BY. For example, with dates ignored and only causale CAR set, the result is
    ''' "WHERE 0 = 0 AND TM_CAUSALE = " + CSQL("CAR") + " ORDER BY TM_DATAMOV DESC, TM_NUMERO DESC".
    ''' </summary>
    Public Function ComponiSELEZ() As String
        Dim SELEZ, Tmp As String
        Dim Art As Boolean
        SELEZ = "WHERE 0 = 0"

        'Condizioni Standard (TM)
        If CheckIgnoraFiltroDate.IsChecked = False Then
            ' BETWEEN includes both the first and the last day.
            SELEZ &= " AND TM_DATAMOV BETWEEN " & CSQL(Conv(DateTimeDaDataDoc.DateValue, VariantType.Date), ConvSQL.CONV_DATE)
            SELEZ &= " AND " & CSQL(Conv(DateTimeADataDoc.DateValue, VariantType.Date), ConvSQL.CONV_DATE)
            Tipo_Estrazione = ""
            Tipo_Estrazione = Tipo_Estrazione & "dal " & Conv(DateTimeDaDataDoc.DateValue, VariantType.String)
            Tipo_Estrazione = Tipo_Estrazione & " al " & Conv(DateTimeADataDoc.DateValue, VariantType.String)
        End If

        Tmp = ClsB_Base.Form.GetComboBox_Value(ComboCausale, True)
        If Tmp <> "" Then
            SELEZ &= " AND TM_CAUSALE = " & CSQL(Tmp, ConvSQL.CONV_STRING)
            Tipo_Estrazione = Tipo_Estrazione & ", Tipo Documento " & Conv(Tmp, VariantType.String)
        End If
        ' Art is True only in the two row modes, "Righe e Lotti" and "Articolo con Giacenza". It
        ' switches the warehouse and note filters below to MM_ columns.
        Art = True
        If Me.ComboBoxTipoEstr.SelectedItem = Traduci("Movimenti") Then Art = False
        If Me.ComboBoxTipoEstr.SelectedItem = Traduci("Valore (Costo)") Then Art = False

        If Art Then
            'Condizioni Standard (MM)
            Tmp = LinkTableArticolo.TxtCod.Text
            If Tmp <> "" Then
                SELEZ &= " AND MM_CODART = " & CSQL(Tmp, ConvSQL.CONV_STRING)
                Tipo_Estrazione = Tipo_Estrazione & ", Cod.Prodotto " & Conv(Tmp, VariantType.String)
            End If
        End If

        ' In this mode the variant condition is always added, using whatever value the variant
        ' combo returns.
        If Me.ComboBoxTipoEstr.SelectedItem = Traduci("Articolo con Giacenza") Then
            Tmp = ClsB_Base.Form.GetComboBox_Value(Me.ComboVariante, True)
            Art = True
            SELEZ &= " AND MM_VAR = " & CSQL(Tmp, ConvSQL.CONV_STRING)
            Tipo_Estrazione = Tipo_Estrazione & ", Variante " & Conv(Tmp, VariantType.String)
        End If

        If Me.ComboBoxTipoEstr.SelectedItem = Traduci("Righe e Lotti") Then

            Tmp = TxtMatricola.Text
            If Tmp <> "" Then
                SELEZ &= " AND MM_MATR LIKE " & CSQL(Tmp, ConvSQL.CONV_STRING, True)
                Tipo_Estrazione = Tipo_Estrazione & ", Matricola " & Conv(Tmp, VariantType.String)
            End If

            Tmp = TxtLotto.Text
            If Tmp <> "" Then
                SELEZ &= " AND MM_LOTTO LIKE " & CSQL(Tmp, ConvSQL.CONV_STRING, True)
                Tipo_Estrazione = Tipo_Estrazione & ", Lotto " & Conv(Tmp, VariantType.String)
            End If

            Tmp = TxtQta.Text
            If Tmp <> "" Then
                Dim STmp, STmpS As String
                STmp = ""
                STmpS = ""
                Try
                    STmp = ListBoxCS.SelectedItem
                    STmpS = ListBoxCSSegno.SelectedItem
                Catch ex As Exception
                End Try
                ' The quantity filter applies only when both list boxes have a selection;
                ' otherwise the typed quantity is ignored. For example, CARICO, ">" and 5 give "
                ' AND MM_QTACAR >" followed by CSQL of 5 as a single.
                If Conv(STmp, VariantType.String) <> "" And Conv(STmpS, VariantType.String) <> "" Then
                    If STmp = "CARICO" Then
                        STmp = "MM_QTACAR"
                    Else
                        STmp = "MM_QTASCAR"
                    End If

                    SELEZ &= " AND " & STmp & " " & STmpS & CSQL(Tmp, ConvSQL.CONV_SINGLE)
                    Tipo_Estrazione = Tipo_Estrazione & ", Qta Car/Scar " & Conv(Tmp, VariantType.String)
                End If
            End If

        End If

        'Condizioni Standard	MM/TM
        '******** MAGAZZINO PROV DEST E PROVENIENZA
        Tmp = LinkTableMagaz.TxtCod.Text
        If Tmp <> "" Then
            ' Row modes filter the row's own warehouse; header modes match a movement whose
            ' provenance or destination is that warehouse.
            If Art Then
                SELEZ = SELEZ & " AND MM_MAGAZ = " & CSQL(Tmp, ConvSQL.CONV_STRING)
            Else
                SELEZ = SELEZ & " AND (TM_PROV = " & CSQL(Tmp, ConvSQL.CONV_STRING)
                SELEZ = SELEZ & " OR TM_DEST = " & CSQL(Tmp, ConvSQL.CONV_STRING) & ")"
            End If
            Tipo_Estrazione = Tipo_Estrazione & ", Magaz. " & Conv(Tmp, VariantType.String)
        End If

        Tmp = LinkTableMagazProvDest.TxtCod.Text
        If Tmp <> "" Then
            ' Row modes use MM_CONMAGAZ; header modes apply the same provenance-or-destination
            ' test as the warehouse filter above.
            If Art Then
                SELEZ = SELEZ & " AND MM_CONMAGAZ = " & CSQL(Tmp, ConvSQL.CONV_STRING)
            Else
                SELEZ = SELEZ & " AND (TM_PROV = " & CSQL(Tmp, ConvSQL.CONV_STRING)
                SELEZ = SELEZ & " OR TM_DEST = " & CSQL(Tmp, ConvSQL.CONV_STRING) & ")"
            End If
            Tipo_Estrazione = Tipo_Estrazione & ", Magaz. " & Conv(Tmp, VariantType.String)
        End If

        Tmp = TextNote.Text
        If Tmp <> "" Then
            ' Row modes search both the header notes and the row notes.
            If Art Then
                SELEZ &= " AND (TM_NOTE LIKE " & CSQL(Tmp, ConvSQL.CONV_STRING, True)
                SELEZ &= " OR MM_NOTE LIKE " & CSQL(Tmp, ConvSQL.CONV_STRING, True) & ") "
            Else
                SELEZ &= " AND TM_NOTE LIKE " & CSQL(Tmp, ConvSQL.CONV_STRING, True)
            End If
        End If

        Tmp = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        ' The custom text is wrapped in parentheses so its own OR terms cannot widen the earlier
        ' AND conditions.
        If Tmp <> "" Then SELEZ &= " AND (" & Tmp & ")"
        SELEZ &= " ORDER BY TM_DATAMOV DESC, TM_NUMERO DESC"

        ComponiSELEZ = SELEZ
    End Function

    ''' <summary>
    ''' Dispatches on the extraction mode. "Valore (Costo)" and "Articolo con Giacenza" use ALRINO
    ''' routines, while the two other modes use MovimentoMagazzino.LoadGridWpf. When
    ''' ReloadDataSetOnly is True (after a saved dialog), the grid is refilled through
    ''' LoadGridWpf_ReloadDataSet instead.
    ''' </summary>
    Public Sub LoadGrid(Optional ByVal LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)

        Dim Gf As New MovimentoMagazzino
        Dim SELEZ As String
        Dim GELArtG As MovimentiMagazzino_Riga

        SELEZ = ComponiSELEZ()


        If Me.ComboBoxTipoEstr.SelectedItem = Traduci("Valore (Costo)") Then
            ' The SELEZ text is not used here: an empty string is passed and the filters go as
            ' separate arguments. When dates are ignored, the range becomes 1/1/1900 to
            ' 31/12/2100.
            ALRINO.MovMagValoreCosto_Estrai_Wpf("", UC_ListWiew, ClsB_Base.Form.GetComboBox_Value(ComboCausale, True), If(CheckIgnoraFiltroDate.IsChecked = True, #1/1/1900#, DateTimeDaDataDoc.DateValue), If(CheckIgnoraFiltroDate.IsChecked = True, #12/31/2100#, DateTimeADataDoc.DateValue), LinkTableMagaz.TxtCod.Text, LinkTableMagazProvDest.TxtCod.Text)
            UC_ListWiew.SetGrigliaAttiva()

        Else

            If Me.ComboBoxTipoEstr.SelectedItem = Traduci("Articolo con Giacenza") Then
                ' This mode needs an item code; without one, nothing is loaded and the grid keeps
                ' its previous contents.
                If LinkTableArticolo.TxtCod.Text = "" Then
                    Messaggio("Articolo obbligatorio")
                Else
                    ALRINO.MovMagArticoloConGiacenza_Estrai_Wpf(SELEZ, UC_ListWiew, Me.ComboBoxTipoEstr.SelectedItem, If(CheckIgnoraFiltroDate.IsChecked = True, #1/1/1900#, DateTimeDaDataDoc.DateValue), If(CheckIgnoraFiltroDate.IsChecked = True, #12/31/2100#, DateTimeADataDoc.DateValue), LinkTableMagaz.TxtCod.Text, LinkTableArticolo.TxtCod.Text, ClsB_Base.Form.GetComboBox_Value(ComboVariante, True))
                    ValorizzaCarScar()
                    UC_ListWiew.SetGrigliaAttiva()
                End If
            Else
                If Me.ComboBoxTipoEstr.SelectedItem <> Traduci("Movimenti") Then
                    If ReloadDataSetOnly Then
                        Gf.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampiDetails, GELArtG, "MM_MOV")
                    Else
                        If SoloCampiDetails Is Nothing Then
                            ' ReDim(10) gives 11 slots, 0 to 10. With variants on, ReDim Preserve
                            ' to Length (11) gives 12 slots, and MM_VAR goes into slot 11.
                            ReDim SoloCampiDetails(10)
                            SoloCampiDetails(0) = "MM_NUMERO"
                            SoloCampiDetails(1) = "MM_CAUSALE"
                            SoloCampiDetails(2) = "MM_DATAMOV"
                            SoloCampiDetails(3) = "MM_MAGAZ"
                            SoloCampiDetails(4) = "AN_ANAG.AN_RAGSOC"
                            SoloCampiDetails(5) = "MM_CODART"
                            SoloCampiDetails(6) = "MA_ANAG.MA_DESCRI"
                            SoloCampiDetails(7) = "MM_QTACAR"
                            SoloCampiDetails(8) = "MM_QTASCAR"
                            SoloCampiDetails(9) = "MM_CONMAGAZ"
                            SoloCampiDetails(10) = "AN_ANAG_CON.AN_RAGSOC"
                            If GetGBL_VARIANTI() Then
                                ReDim Preserve SoloCampiDetails(SoloCampiDetails.Length)
                                SoloCampiDetails(SoloCampiDetails.Length - 1) = "MM_VAR"
                            End If
                        End If
                        Gf.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampiDetails, LoadCollectionManager, , GELArtG, "MM_MOV")
                    End If
                    ' Totals are shown only when the rows are narrowed to an item, serial or lot;
                    ' otherwise the totals group is hidden.
                    If LinkTableArticolo.TxtCod.Text <> "" Or TxtMatricola.Text <> "" Or TxtLotto.Text <> "" Then
                        ValorizzaCarScar()
                    Else
                        GroupScheda.Visibility = Visibility.Collapsed
                    End If
                    UC_ListWiew.SetGrigliaAttiva()
                Else
                    If ReloadDataSetOnly Then
                        Gf.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampi, Nothing)
                    Else
                        Gf.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampi, LoadCollectionManager)
                    End If
                    ' The mode drop-down is reopened after every "Movimenti" load.
                    ComboBoxTipoEstr.IsDropDownOpen = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sums MM_QTACAR and MM_QTASCAR over the rows currently in ListView1 and shows both totals
    ''' plus their difference. DoEvents runs once per row to keep the window responsive while
    ''' summing.
    ''' </summary>
    Public Sub ValorizzaCarScar()

        Dim MmQtaCar As Double
        Dim MmQtaScar As Double
        Dim DRV As DataRowView
        Dim Saldo As Double
        Dim xCar As Double
        Dim xScar As Double

        ' Any error, for example a grid without the MM_ quantity columns, leaves the labels and
        ' GroupScheda as they were.
        Try
            MmQtaCar = 0
            MmQtaScar = 0
            For Each DRV In UC_ListWiew.ListView1.Items
                ClsB_Base.Form.DoEvents()
                xCar = Conv(DRV.Item("MM_QTACAR"), VariantType.Single)
                xScar = Conv(DRV.Item("MM_QTASCAR"), VariantType.Single)
                MmQtaCar += xCar
                MmQtaScar += xScar
            Next
            LabelTotCar.Text = Conv(MmQtaCar, VariantType.String)
            LabelTotScar.Text = Conv(MmQtaScar, VariantType.String)

            Saldo = MmQtaCar - MmQtaScar
            ' Only the magnitude is shown, and colour carries the sign. For example, 10 loaded and
            ' 15 unloaded shows 5 in red; a balance of exactly 0 also falls into the red branch.
            If Saldo > 0 Then
                LabelSaldo.Foreground = Brushes.Green
            Else
                Saldo = Saldo * (-1)
                LabelSaldo.Foreground = Brushes.Red
            End If
            LabelSaldo.Text = Conv(Saldo, VariantType.String)
            GroupScheda.Visibility = Visibility.Visible
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Adapts the filter panels to the chosen mode. Widths split one row between the item, variant
    ''' and quantity/serial panels.
    ''' </summary>
    Private Sub ComboBoxTipoEstr_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged

        If Me.ComboBoxTipoEstr.SelectedItem = Traduci("Righe e Lotti") Then
            PanelRighe.Visibility = Visibility.Visible
            LinkTableArticolo.Width = 350
            PanelVariante.Width = 0
            ' 350 - 50 gives the quantity/serial panel 300 units beside the 350-wide item link.
            PanelQtaMatr.Width = 350 - 50
            GroupScheda.Visibility = Visibility.Collapsed
            PanelNote.Visibility = Visibility.Visible

        ElseIf Me.ComboBoxTipoEstr.SelectedItem = Traduci("Articolo con Giacenza") Then
            PanelRighe.Visibility = Visibility.Visible
            ' 650 - 200 leaves the item link 450 units, next to the 200-wide variant panel.
            LinkTableArticolo.Width = 650 - 200
            PanelVariante.Width = 200
            PanelQtaMatr.Width = 0
            GroupScheda.Visibility = Visibility.Collapsed
            PanelNote.Visibility = Visibility.Visible

        ElseIf Me.ComboBoxTipoEstr.SelectedItem = Traduci("Valore (Costo)") Then
            ' Cost-value mode only hides panels and keeps their values, which ComponiSELEZ still
            ' reads (for example the item code, when Art is False it is skipped).
            PanelRighe.Visibility = Visibility.Collapsed
            PanelNote.Visibility = Visibility.Collapsed

        Else
            PanelRighe.Visibility = Visibility.Collapsed
            PanelNote.Visibility = Visibility.Visible
            ' Switching back to "Movimenti" clears the row-level filters, so they are not silently
            ' reapplied when a row mode is chosen again.
            LinkTableArticolo.TxtCod.Text = ""
            TxtQta.Text = ""
            TxtMatricola.Text = ""
            TxtLotto.Text = ""
            Try
                Me.ListBoxCS.SelectedItem = Nothing
                ListBoxCSSegno.SelectedItem = Nothing
            Catch ex As Exception
            End Try

        End If

    End Sub

    Public Sub Importa(ByVal sender As Object, ByVal e As EventArgs)
        ALRINO.FormGestioneToolsImportaDati()
    End Sub
    Public Sub EsportaXML(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim PathFile As String

        ' Export is refused outright on a cloud connection.
        If IsCloudConnection() Then
            Messaggio(Traduci("Questa funzione serve per inviare dati dalle sedi distaccate (periferia) verso il database centrale.") & vbCrLf &
                      Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud)."))
            Exit Sub
        End If

        ' Warns before export that all visible rows will be written and that large sets may need
        ' splitting.
        Messaggio(Traduci("Stanno per essere esportate tutte le righe visualizzate.") & vbCrLf & vbCrLf &
                  Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud).") & vbCrLf &
                  Traduci("Se le righe sono troppe potrebbero verificarsi errori e potrebbe essere necessario esportare in blocchi più piccoli"))

        ' Proposes MOVMAG.XML in the export folder. An empty result means the dialog was
        ' cancelled, and nothing is exported.
        PathFile = GlobForm.SaveDialog(GetPath_Export() & "\MOVMAG.XML", "Esporta XML", GlobalFileType.XML)
        If PathFile <> "" Then
            Dim DF As New MovimentoMagazzino
            ' ComponiSELEZ is called afresh, so the export follows the current filter controls
            ' rather than the rows last loaded.
            Call DF.EsportaXML(PathFile, ComponiSELEZ, True)
            Exit Sub
        End If
    End Sub
End Class
