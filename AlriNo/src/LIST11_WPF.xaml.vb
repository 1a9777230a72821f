Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor
Imports StdForm = ClsB_Base.Form

Partial Public Class PriceListWindow2
    ''' <summary>
    ''' Columns requested from the grid loader, in display order; FGo may append supplier columns to
    ''' it and restore it from SoloCampi_Salva when the table changes.
    ''' </summary>
    Dim SoloCampi() As String = New String() {"LS_CODART", "MA_ANAG.MA_DESCRI", "LS_VALUTA", "LS_PREZZO", "LS_SC1", "LS_SC2", "LS_SC3", "LS_PROVVAG", "LS_PROVVSUB"}
    ''' <summary>
    ''' Baseline column list captured once in the Loaded handler, after the optional variant column
    ''' is inserted; FGo falls back to it whenever the source table switches.
    ''' </summary>
    Dim SoloCampi_Salva() As String
    ''' <summary>
    ''' Table chosen by the last FGo, LS_PREF or LS_LIST; it is read by GetPKListino, GestioneRecord
    ''' and the bulk update buttons, so those rely on FGo having run first.
    ''' </summary>
    Dim UltimaForceTableName As String = ""
    ''' <summary>
    ''' Guards CreaBarraMenu so the extra menus are added only on the first FGo, not on every
    ''' reload.
    ''' </summary>
    Dim bAggiuntoMenu As Boolean = False
    ''' <summary>
    ''' Filled in by the opening code before the window loads; a non-empty value is copied into the
    ''' article, supplier or list controls at load time.
    ''' </summary>
    Public ForceCodArt As String = ""
    Public ForceListino As String = ""
    Public ForceClifor As String = ""
    ''' <summary>
    ''' Query text used by the most recent grid load, copied from the Listino object after each FGo.
    ''' </summary>
    Dim LoadGridWpf_QueryString As String = ""
    ''' <summary>
    ''' Key describing the current selection; FGo resets it and ComponiSELEZ fills its table name,
    ''' CliFor, type, article and currency as it builds the WHERE clause.
    ''' </summary>
    Dim ListKey As Listino_Chiave

#Region "Gestione Form"
    ''' <summary>
    ''' Only the form is built here; the menu bar controls and both panels stay hidden until the
    ''' Loaded handler has set up the combos, and then the selection panel is made visible.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Hidden
        PanelAggListino.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Sets up the window, its combos and link tables, applies any forced values, fixes the column
    ''' list and then either loads the grid or leaves it waiting.
    ''' </summary>
    Private Sub LIST11_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Listini", True, True)
        GeaForm.VerificaCodiceIdentificazione()

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard)


        ' The menu bar's Go, New and Open commands are routed to FGo, FNewRecord and FOpenRecord,
        ' and a row click in the list goes to LV_Selection_Click.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord

        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        Gea.SetComboBox_TipoListino(ComboListino)
        GarroNor.ALRINO.SetLinkTables(LinkTableDaArt, GEA_SetLinkTable.Magaz, "Articolo / Da Codice Articolo")
        GarroNor.ALRINO.SetLinkTables(LinkTableAdArt, GEA_SetLinkTable.Magaz, "Ad Articolo")

        Gea.SetComboBox_Divisa(ComboDivisa)
        GarroNor.ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente/Fornitore")

        Gea.SetComboBox_TipoArt(ComboTipoArt)
        Gea.SetComboBox_Famiglia(ComboFamiglia)
        Gea.SetComboBox_Categoria(ComboCategoria)

        ' Starts on the first list type, which GetPKListino and ComponiSELEZ treat as sales unless
        ' its text is "ACQUISTI".
        ComboListino.SelectedIndex = 0

        'Dal Dashboard è possibile forzare il codice
        Try
            ' Each forced value overrides the default just set; the Try ignores any failure while
            ' applying them, for example a list text the combo rejects.
            If ForceCodArt <> "" Then
                LinkTableDaArt.TxtCod.Text = ForceCodArt
            End If
            If ForceClifor <> "" Then
                LinkTableCliFor.TxtCod.Text = ForceClifor
            End If
            If ForceListino <> "" Then
                ComboListino.Text = ForceListino
            End If
        Catch ex As Exception
        End Try

        'Si potrebbe anche non fare . . . comunque finchè si carica gl listino vendita non si apre
        SetPanelAggListino()

        ' ListKey must have a value before FGo or any update uses it; FGo resets it again each
        ' time it runs.
        ListKey = ListKey.GetKeyDefaultValue()


        ' With variants on, LS_VAR is inserted at position 2 by shifting the tail right. Example:
        ' 9 columns (UBound 8) give update = 9; the array grows to 10, entries 3..9 take 2..8, and
        ' index 2 becomes LS_VAR, so the order is LS_CODART, MA_DESCRI, LS_VAR, LS_VALUTA,
        ' LS_PREZZO and so on.
        If Gea.GBL_VARIANTI = True Then
            Dim update As Integer = UBound(SoloCampi) + 1
            ReDim Preserve SoloCampi(update)
            For cnt = update To 3 Step -1
                SoloCampi(cnt) = SoloCampi(cnt - 1)
            Next
            SoloCampi(2) = "LS_VAR"
        End If
        ' The baseline is taken after the variant column is added, so restoring it in FGo keeps
        ' LS_VAR but drops any supplier columns that FGo appended.
        SoloCampi_Salva = SoloCampi

        ' When list updates are turned off in configuration, the bulk update panel can never be
        ' opened, because its checkbox is disabled.
        If Gea.GBL_AGGIORNA_LISTINI = False Then
            Messaggio("Aggiornamento Listini disabilitato da Configurazione Impostazioni. Da questa funzione non sarà possibile apportare alcuna modifica ai listini")
            CheckBoxAggListino.IsEnabled = False
        End If

        ' The SQL text box is bound to a Listino with no key, so it can help compose a condition
        ' on list fields; its text is later added to the WHERE clause by ComponiSELEZ.
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.Type_Excel, New Listino(Nothing, Nothing))

        BtnAggPrezzi.Content = Traduci("Ricarica Prezzi")
        BtnAggPrezzi_DaListAcq.Content = Traduci("Ricarico sul Prezzo Acquisto")
        BtnAggPrezzi_DaCostoMatPrima.Content = Traduci("Prezzo da Costo Materia Prima")
        BtnAggSconti.Content = Traduci("Aggiorna Sconti")
        BtnAggProvv.Content = Traduci("Aggiorna Provvigioni")

        If GetGBL_MSG_TOOLTIP_SHOW() = True Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
            Dim TTT As String = Traduci("Consente di fare operazioni massive di aggiornamento condizioni") + vbCrLf
            TTT += Traduci("Se non si conosce esattamente il funzionamento dei comandi prima di procedere su tutte le registrazioni") + vbCrLf
            TTT += Traduci("si consiglia di eseguire l'operazione solo su un piccolo numero di righe filtrandone la ricerca") + vbCrLf
            TTT += Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI")
            CheckBoxAggListino.ToolTip = TTT
            PanelAggListino.ToolTip = TTT
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") + vbCrLf
            SuperTextComandoSQL.ToolTip += Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If

        ' Clears the shared Gea list state before this window loads its own grid.
        Gea.W_ClsList = Nothing
        Gea.W_PKList = Nothing

        PanelSel.Visibility = Windows.Visibility.Visible

        ' The grid loads on open only when automatic loading is on and the user may see sales
        ' prices; otherwise it stays in its waiting state until Go is pressed.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True And Gea.VisualizzaPrezziVendita() = True Then
            FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

    ''' <summary>
    ''' Checked on every activation, not only the first, so a user without rights to either sales or
    ''' purchase prices is shut out even when the window is reached from another form.
    ''' </summary>
    Private Sub LIST11_WPF_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        'Prevenire accessi alla funzione da altre form come importo
        If Gea.VisualizzaPrezziVendita() = False And Gea.VisualizzaPrezziAcquisto() = False Then
            Messaggio("Operazione non consentita")
            Me.Close()
            Exit Sub
        End If
    End Sub
#End Region

#Region "Menu"
    ''' <summary>
    ''' Builds the Import/Export, Management and Print menus; it is called once from FGo, after the
    ''' first load, and the Management and Print menus appear only for users who may see sales
    ''' prices.
    ''' </summary>
    Sub CreaBarraMenu()
        Dim VW As MenuItem
        VW = GlobalF35.Wpf_SetMenuItem("Importa/Esporta")
        VW.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa Listino Metel", AddressOf ImportMETEL, "Import.png"))
        VW.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa Listino Angaisa", AddressOf ImportANGAISA, "Import.png"))
        ' An extra import entry is added only when the first 14 characters of the company name, in
        ' upper case, match a fixed value.
        If UCase(Mid(GetCOMPANY_NAME(), 1, 14)) = "GIULIO BIANCHI" Then
            VW.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa Listino Meldarel Gloves", AddressOf ImportBellaRiaMeldarelGloves, "Import.png"))
        End If
        VW.Items.Add(New Controls.Separator)
        VW.Items.Add(GlobalF35.Wpf_SetMenuItem("Esporta XML", AddressOf EsportaXML, "ExpXML.png"))
        UC_MenuBar.AddMenu(VW)

        If Gea.VisualizzaPrezziVendita() = True Then
            Dim VW5 As MenuItem
            Dim Vt1 As MenuItem
            Dim Vt2 As MenuItem
            VW5 = GlobalF35.Wpf_SetMenuItem("Gestione")
            Vt1 = GlobalF35.Wpf_SetMenuItem("Sconti", AddressOf GestSconti)
            Vt2 = GlobalF35.Wpf_SetMenuItem("Promozioni", AddressOf GestPromozioni)
            ' Discount and promotion management stay visible but are disabled when promotions are
            ' off in configuration.
            If Gea.GetGBL_PROMOZIONI() = False Then
                Vt1.IsEnabled = False
                Vt2.IsEnabled = False
            End If
            VW5.Items.Add(Vt1)
            VW5.Items.Add(Vt2)
            VW5.Items.Add(GlobalF35.Wpf_SetMenuItem("Quotazioni Materie Prime", AddressOf GestQuotazioni))
            ' Duplicating a list changes data, so the entry is offered only when list updates are
            ' allowed.
            If Gea.GBL_AGGIORNA_LISTINI = True Then
                VW5.Items.Add(GlobalF35.Wpf_SetMenuItem("Duplica Listino", AddressOf DuplicaListino, "copy.png"))
            End If
            UC_MenuBar.AddMenu(VW5)
        End If

        If Gea.VisualizzaPrezziVendita() = True Then
            Dim VW1_WPF As MenuItem = GlobalF35.Wpf_SetMenuItem("Stampe")
            ' Tiered price printing is offered only when tiered lists are enabled.
            If Gea.GetGBL_LISTINI_SCAGLIONI() = True Then
                VW1_WPF.Items.Add(GlobalF35.Wpf_SetMenuItem("Stampa Listino con Scaglioni", AddressOf StampaConScaglioni))
            End If

            Dim VW1_PDB As Boolean = True

            Dim VW3 As MenuItem = GlobalF35.Wpf_SetMenuItem("Etichette", , "barcode.png")
            VW3.Items.Add(GlobalF35.Wpf_SetMenuItem("Configurazione Formato Etichette", AddressOf GarroNor.ALRINO.Configurazione_Etichette_FromWindow, "iService.png"))


            VW3.Items.Add(GlobalF35.Wpf_SetMenuItem(GetLabel_StampaEtichetteArticolo(), AddressOf NewStampaEtic, "barcode.png"))

            VW1_WPF.Items.Add(VW3)

            UC_MenuBar.AddMenu(VW1_WPF)
        End If
    End Sub

    ''' <summary>
    ''' Thin wrapper so the menu item can call ImportList with a fixed format tag.
    ''' </summary>
    Sub ImportMETEL()
        ImportList("METEL")
    End Sub

    Sub ImportANGAISA()
        ImportList("ANGAISA")
    End Sub


    ''' <summary>
    ''' Imports a supplier price file of the given format after a confirmation and a file choice;
    ''' the supplier in the client/supplier link table is required, and the import routine writes
    ''' progress to the menu bar label, which is cleared at the end.
    ''' </summary>
    Sub ImportList(TIPO As String)
        Dim CODICE_FORN As String = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)
        Dim DESC_FORN As String = Conv(LinkTableCliFor.TxtDesc.Text, VariantType.String)
        If CODICE_FORN = "" Then
            Messaggio("Inserire il fornitore")
            Exit Sub
        End If


        Dim Desc As String = ""
        Desc &= "Questa funzione acquisisce informazioni dal file " + TIPO + " che verrà selezionato : " + vbCrLf
        Desc &= "- Aggiornando descrizione, codice Barre, Famiglia, Un.Misura" + vbCrLf
        Desc &= "- Importando il prezzo di acquisto del fornitore " + DESC_FORN + " (" + CODICE_FORN + ")" + vbCrLf
        Desc &= "- Aggiornando il listino di vendita comune n.1 . Eventuali altri listini di vendita comuni o listini di vendita preferenziali non saranno modificati." + vbCrLf

        Desc += vbCrLf
        Desc += Traduci("Attenzione !!") + " " + Traduci("Tutti gli articoli presenti nel listino ") + TIPO + " saranno importati." + vbCrLf
        Desc += vbCrLf
        Desc += "Procedere solo DOPO avere effettuato una COPIA DEI DATI" + vbCrLf

        Dim RIS As Forms.DialogResult
        RIS = GlobalF35.Wpf_MessageBox(Desc, "Importazione Listino " + TIPO, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
        If RIS = Forms.DialogResult.Yes Then
            Dim PathImportFile As String = ""
            PathImportFile = GlobForm.OpenDialog("", "Seleziona file Listino", GlobalFileType.Type_Listain)
            If PathImportFile <> "" Then
                ' Only the two known tags reach an import routine; any other value skips the
                ' import and only clears the label.
                Select Case TIPO
                    Case "METEL"
                        Dim righe As Integer = ALRINO_MAIN.ImportaListinoMETEL(PathImportFile, CODICE_FORN, UC_MenuBar.LabelEstr)
                        Messaggio("Inseriti i prezzi di " & righe & " articoli")
                    Case "ANGAISA"
                        Dim righe As Integer = ALRINO_MAIN.ImportaListinoANGAISA(PathImportFile, CODICE_FORN, UC_MenuBar.LabelEstr)
                        Messaggio("Inseriti i prezzi di " & righe & " articoli")
                End Select
            End If
        End If
        LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
    End Sub

    ''' <summary>
    ''' Exports every row matching the current filters to an XML file; it needs the premium check to
    ''' pass, at least one row in the grid, and a local database connection.
    ''' </summary>
    Sub EsportaXML(sender As Object, e As System.EventArgs)
        If IsPremiumVersion(False, True, "LIST11.EsportaXML") = False Then Exit Sub


        'Selezionare almeno una riga dalla grigli
        If UC_ListWiew.ListView1.Items.Count < 1 Then
            GlobalF35.Wpf_MessageBox("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        ' Cloud connections are refused before the save dialog is shown, so no file is created for
        ' them.
        If IsCloudConnection() = True Then
            Messaggio(Traduci("Questa funzione serve per inviare dati dalle sedi distaccate (periferia) verso il database centrale.") + vbCrLf + Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud)."))
            Exit Sub
        End If


        Messaggio(Traduci("Stanno per essere esportate tutte le righe visualizzate.") + vbCrLf + vbCrLf + Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud).") + vbCrLf + Traduci("Se le righe sono troppe potrebbero verificarsi errori e potrebbe essere necessario esportare in blocchi più piccoli"))

        Dim PathFile As String = GlobForm.SaveDialog(GetPath_Export() + "\LISTINO.XML", "Esporta XML", GlobalFileType.XML)
        If PathFile = "" Then Exit Sub

        'Prendere la chiave dalla prima riga e quindi creare la mia selez.
        'In cli.net e forn.net non sempre ho una riga selezionata
        Dim DRV As DataRowView = UC_ListWiew.ListView1.Items.Item(0)
        Dim KEY As New Listino_Chiave
        KEY = GetPKListino(DRV)


        Dim ANAG As New Listino(KEY, Nothing)

        ANAG.EsportaXML(PathFile, ComponiSELEZ(), True)
    End Sub
#End Region

    ''' <summary>
    ''' Builds the key of one grid row. Each field is first set from the filter controls and then
    ''' replaced from the row; when the row has no such column, reading it throws and the filter
    ''' value is kept. For example, if LS_VAR is not shown, Var stays "".
    ''' </summary>
    Public Function GetPKListino(DRV As DataRowView) As Listino_Chiave
        Dim VWOutput As New Listino_Chiave

        'TipoListino
        If ComboListino.Text = "ACQUISTI" Then
            VWOutput.Tipo = GEA_TipoListino.Acquisti
        Else
            VWOutput.Tipo = GEA_TipoListino.Vendite
        End If

        'CodArt
        Try 'Da Link Table
            VWOutput.CodArt = Conv(LinkTableDaArt.TxtCod.Text, VariantType.String)
            VWOutput.CodArt = Conv(DRV("LS_CODART"), VariantType.String)
        Catch ex As Exception
        End Try

        'CliFor
        Try
            ' For common sales lists the CliFor part of the key holds the list number from
            ' TxtNLis, not a customer or supplier code.
            If UltimaForceTableName = "LS_LIST" Then
                VWOutput.CliFor = Conv(TxtNLis.Text, VariantType.String)
            Else
                VWOutput.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)
                VWOutput.CliFor = Conv(DRV("LS_CLIFOR"), VariantType.String)
            End If
        Catch ex As Exception
        End Try

        'Var
        Try
            VWOutput.Var = ""
            VWOutput.Var = Conv(DRV("LS_VAR"), VariantType.String)
        Catch ex As Exception
        End Try

        'Divisa
        Try
            ' Currency falls back from the combo, then to the euro code, and is replaced by the
            ' row's LS_VALUTA when that column is present.
            VWOutput.Valuta = StdForm.GetComboBox_Value(ComboDivisa)
            If VWOutput.Valuta = "" Then VWOutput.Valuta = Gea.GBL_EURO
            VWOutput.Valuta = Conv(DRV("LS_VALUTA"), VariantType.String)
        Catch ex As Exception
        End Try

        ' The key keeps the table of the last load, so Listino reads the same table the grid
        ' showed.
        VWOutput.ForceTableName = UltimaForceTableName

        Return VWOutput
    End Function

    ''' <summary>
    ''' A new record starts from the default key; GestioneRecord then fills type, CliFor and
    ''' currency from the filters.
    ''' </summary>
    Sub FNewRecord()
        Dim KEY As New Listino_Chiave
        KEY = KEY.GetKeyDefaultValue()
        GestioneRecord(KEY, True)
    End Sub

    Sub FOpenRecord()
        ' Without a selected row a message is shown and nothing opens; with one, it takes the same
        ' path as a click on the row.
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire")
            Exit Sub
        End If
    End Sub

    Sub LV_Selection_Click(DRV As System.Data.DataRowView)
        Dim KEY As New Listino_Chiave
        KEY = GetPKListino(DRV)
        GestioneRecord(KEY, False)
    End Sub

    ''' <summary>
    ''' Opens the record editor as a modal child and, if it closes with a True DialogResult, reloads
    ''' only the grid data with the current filters.
    ''' </summary>
    Sub GestioneRecord(PK As Listino_Chiave, IsInsert As Boolean)
        ' The editor is bound to the table last loaded, whatever table the key had before.
        PK.ForceTableName = UltimaForceTableName

        ' For an insert, the key's owner and currency depend on the table. On LS_PREF the
        ' client/supplier code is used and the currency is taken from that party's master record.
        ' On LS_LIST the list number from TxtNLis is used, and the combo currency, or else the
        ' euro code.
        If IsInsert = True Then
            If ComboListino.Text = "ACQUISTI" Then
                PK.Tipo = GEA_TipoListino.Acquisti
            Else
                PK.Tipo = GEA_TipoListino.Vendite
            End If

            If UltimaForceTableName = "LS_PREF" Then
                PK.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)
                'Impostare Valuta associata
                Dim CF As Anag = Gea.GetAnag(Conv(PK.CliFor, VariantType.String))
                PK.Valuta = Conv(CF.VALUTA, VariantType.String)
            Else
                PK.CliFor = Conv(TxtNLis.Text, VariantType.String)
                PK.Valuta = StdForm.GetComboBox_Value(ComboDivisa)
                If PK.Valuta = "" Then PK.Valuta = Gea.GBL_EURO
            End If
        End If

        Dim FF As New PriceListWindow(PK, IsInsert)
        FF.Owner = Me
        FF.ShowDialog()
        If FF.DialogResult = True Then
            FGo(False, True)
        End If
    End Sub

    ''' <summary>
    ''' Builds the WHERE and ORDER BY text for the list table from the filter controls and fills
    ''' ListKey on the way. It returns "" after a message when a purchase list has no supplier,
    ''' unless MostraListiniDiTuttiIForn is True. Callers stop on "".
    ''' </summary>
    Function ComponiSELEZ(Optional MostraListiniDiTuttiIForn As Boolean = False) As String
        ' "0 = 0" lets every later condition be added with a leading AND, whatever filters are
        ' set.
        Dim SELEZ As String = "WHERE 0 = 0"
        Dim VwVal As String

        ' Defaults to the client/supplier-specific table; it switches to LS_LIST below only for a
        ' common sales list.
        ListKey.ForceTableName = "LS_PREF"

        'CliFor
        VwVal = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)
        ' A client/supplier code restricts the rows to that party and keeps LS_PREF as the table.
        If VwVal <> "" Then
            SELEZ += " AND LS_CLIFOR = " + CSQL(VwVal, ConvSQL.Stringa)
            ListKey.CliFor = VwVal
        Else 'Tutti i clifor
            Dim NLISTINO As Integer

            ' With no party, purchase lists are allowed only from FGo (flag True); the update
            ' buttons, export and printing call without the flag and are stopped here.
            If ComboListino.Text = "ACQUISTI" Then
                If MostraListiniDiTuttiIForn = True Then
                    'Permette di visualizzare tutti i listini anche l'NLISTINO comune 1
                Else
                    Dim MSG As String = ""
                    MSG &= "Non è possibile gestire un listino di acquisto comune." + vbCrLf
                    MSG &= "Se si vuole gestire un listino di acquisto indicare il fornitore." + vbCrLf
                    GlobalF35.Wpf_MessageBox(MSG)
                    Return ""
                End If
            Else
                ' A common sales list needs a number; when the box converts to 0 the number 1 is
                ' used and written back to the box. Example: an empty box gives " AND LS_NUMLIS =
                ' " plus the SQL form of 1, and the table becomes LS_LIST.
                NLISTINO = Conv(TxtNLis.Text, VariantType.Integer)
                If NLISTINO = 0 Then
                    NLISTINO = 1
                    TxtNLis.Text = "1"
                End If

                SELEZ += " AND LS_NUMLIS = " + CSQL(NLISTINO, ConvSQL.Intero)
                ' The form is brought in line with the selection just built: sales type and no
                ' party code.
                ComboListino.Text = "VENDITE"
                LinkTableCliFor.TxtCod.Text = ""

                ' ListKey.CliFor holds the list number, written as its SQL literal, because common
                ' lists are keyed by number instead of by party.
                ListKey.CliFor = CSQL(NLISTINO, ConvSQL.Intero).ToString
                ListKey.ForceTableName = "LS_LIST"
            End If
        End If


        'TipoListino
        If ComboListino.Text = "ACQUISTI" Then
            SELEZ += " AND LS_TIPO = " + CSQL(GEA_TipoListino.Acquisti, ConvSQL.Intero)
            ListKey.Tipo = GEA_TipoListino.Acquisti
        Else
            SELEZ += " AND LS_TIPO = " + CSQL(GEA_TipoListino.Vendite, ConvSQL.Intero)
            ListKey.Tipo = GEA_TipoListino.Vendite
        End If

        'COD FORNIT - CODART
        VwVal = LinkTableDaArt.TxtCod.Text
        ' Setting both article codes gives a BETWEEN range; setting only the first gives an exact
        ' match, and only that case puts the code in ListKey. The second code alone is ignored.
        If VwVal <> "" Then
            If Conv(LinkTableAdArt.TxtCod.Text, VariantType.String) <> "" Then
                SELEZ += " AND LS_CODART BETWEEN " + CSQL(Conv(LinkTableDaArt.TxtCod.Text, VariantType.String), ConvSQL.Stringa)
                SELEZ += " AND " + CSQL(Conv(LinkTableAdArt.TxtCod.Text, VariantType.String), ConvSQL.Stringa)
            Else
                SELEZ += " AND LS_CODART = " + CSQL(VwVal, ConvSQL.Stringa)
                ListKey.CodArt = VwVal
            End If
        End If


        'DIVISA
        VwVal = StdForm.GetComboBox_Value(ComboDivisa)
        If VwVal <> "" Then
            SELEZ += " AND LS_VALUTA = " + CSQL(VwVal, ConvSQL.Stringa)
            ListKey.Valuta = VwVal
        End If

        'TIPO ARTICOLO
        VwVal = StdForm.GetComboBox_Value(ComboTipoArt)
        ' Article type, family and category filter on MA_ columns of the article master, so the
        ' grid loader must join that table, as the MA_ANAG column in SoloCampi shows.
        If VwVal <> "" Then
            SELEZ += " AND MA_TIPO = " + CSQL(VwVal, ConvSQL.Stringa)
        End If

        'FAMIGLIA
        VwVal = StdForm.GetComboBox_Value(ComboFamiglia)
        If VwVal <> "" Then
            SELEZ += " AND MA_FAMIGLIA = " + CSQL(VwVal, ConvSQL.Stringa)
        End If

        'CATEGORIA
        VwVal = StdForm.GetComboBox_Value(ComboCategoria)
        If VwVal <> "" Then
            SELEZ += " AND MA_CATEG = " + CSQL(VwVal, ConvSQL.Stringa)
        End If

        'COMANDO SQL
        VwVal = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        If VwVal <> "" Then
            ' The custom text is wrapped in parentheses so that any OR inside it cannot escape the
            ' AND chain before it.
            SELEZ += " AND (" + VwVal + ")"
        End If

        ' Ordering is appended last; the discount and commission buttons cut the text at "ORDER
        ' BY" before using it as an update condition. Common lists are also ordered by list
        ' number.
        SELEZ += " ORDER BY LS_CODART, LS_VAR, LS_VALUTA"
        If ListKey.ForceTableName = "LS_LIST" Then
            SELEZ += ", LS_NUMLIS"
        End If

        Return SELEZ
    End Function

    ''' <summary>
    ''' Runs the search and loads the grid. With LoadCollectionManager True the loader also uses its
    ''' collection manager. With ReloadDataSetOnly True only the data is refreshed; the update
    ''' buttons and the record editor use this after saving.
    ''' </summary>
    Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)

        ListKey = ListKey.GetKeyDefaultValue()

        ' ComponiSELEZ is called with True so a purchase list can be shown for every supplier; it
        ' also refills ListKey, whose table is then LS_PREF or LS_LIST.
        Dim SELEZ As String = ComponiSELEZ(True)
        If SELEZ = "" Then Exit Sub

        Dim ANAG As New Listino(Nothing, Nothing)

        If ListKey.ForceTableName <> "" Then
            ANAG.Table = ListKey.ForceTableName
            If LoadCollectionManager = True Then
                ' When a full load switches table, the column list goes back to its baseline so
                ' supplier columns added for the other table are dropped.
                If UltimaForceTableName <> ListKey.ForceTableName Then
                    SoloCampi = SoloCampi_Salva
                End If
            End If
            ' Recorded after each successful selection, so the later key building and updates
            ' target the table now shown.
            UltimaForceTableName = ListKey.ForceTableName
        End If

        If ListKey.Tipo = GEA_TipoListino.Acquisti Then
            ANAG.DescrizioneHeaderCodCliFor = "Cod.Fornitore"
            ANAG.DescrizioneHeaderDescCliFor = "Fornitore"
            ' A purchase list with no supplier filter mixes suppliers, so supplier code and name
            ' columns are appended once. Example: 9 columns (UBound 8) grow to 11, with index 9
            ' LS_CLIFOR and index 10 AN_RAGSOC.
            If Conv(LinkTableCliFor.TxtCod.Text, VariantType.String) = "" Then
                Dim VWMax As Integer = UBound(SoloCampi)
                Dim Inserito As Boolean = False
                Dim VWX As Integer
                For VWX = 0 To VWMax - 1
                    If InStr(UCase(SoloCampi(VWX)), "LS_CLIFOR") > 0 Then
                        Inserito = True
                    End If
                Next
                If Inserito = False Then
                    ReDim Preserve SoloCampi(VWMax + 2)
                    SoloCampi(VWMax + 1) = "LS_CLIFOR"
                    SoloCampi(VWMax + 2) = "AN_ANAG.AN_RAGSOC"
                End If
            End If
        Else
            ANAG.DescrizioneHeaderCodCliFor = "Cod.Cliente"
            ANAG.DescrizioneHeaderDescCliFor = "Cliente"
        End If

        If ReloadDataSetOnly = True Then
            ANAG.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampi)
        Else
            'Carico la lista utilizzando le collection manager
            ANAG.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampi, LoadCollectionManager)
        End If

        ' Keeps the query text of the load just done.
        LoadGridWpf_QueryString = ANAG.LoadGridWpf_QueryString

        If bAggiuntoMenu = False Then
            CreaBarraMenu()
            bAggiuntoMenu = True
        End If

        ' Editing needs LS_CODART and LS_VALUTA in the rows; if the first row lacks either, the
        ' list is hidden so no record can be opened from it.
        If UC_ListWiew.ListView1.Items.Count >= 1 Then
            'VERIFICA CAMPI CHIAVE
            Dim DRV As DataRowView
            DRV = UC_ListWiew.ListView1.Items.Item(0)
            If VerificaPresenzaCampiChiave(DRV) = False Then
                Messaggio(Traduci("Le operazione di gestione sono possibili solo visualizzando tutte le colonne necessarie all'identificazione delle registrazioni (PK)") + vbCrLf + "Devono sempre essere selezionati Codice Articolo e Divisa")
                UC_ListWiew.Visibility = Windows.Visibility.Hidden
                Exit Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reading a column that is not in the row throws, which turns into False; the value read is
    ''' not used.
    ''' </summary>
    Function VerificaPresenzaCampiChiave(DRV As DataRowView) As Boolean
        Try
            Dim CodArt As String = Conv(DRV("LS_CODART"), VariantType.String)
            CodArt = Conv(DRV("LS_VALUTA"), VariantType.String)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


#Region "Panel Aggiorna Listini"
    Private Sub CheckBoxAggListino_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles CheckBoxAggListino.Unchecked
        SetPanelAggListino()
    End Sub

    Private Sub CheckBoxAggListino_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles CheckBoxAggListino.Checked
        SetPanelAggListino()
    End Sub

    ''' <summary>
    ''' Opening the bulk update panel resets every input to neutral values (no markup, rounding 0,01
    ''' written with a comma decimal, no discounts or commissions), so earlier values are not
    ''' applied by mistake.
    ''' </summary>
    Sub SetPanelAggListino()
        If CheckBoxAggListino.IsChecked = True Then
            PanelAggListino.Visibility = Windows.Visibility.Visible

            TxtRicarico.Text = "0"
            TxtArrotondamento.Text = "0,01"
            TxtSc1.Text = "0"
            TxtSc2.Text = "0"
            TxtSc3.Text = "0"
            TxtProvvAg.Text = "0"
            TxtProvvSub.Text = "0"

            ' The commission button is hidden when commissions are off in configuration.
            If Gea.GBL_PROVVIGIONI = False Then
                BtnAggProvv.Visibility = Windows.Visibility.Hidden
            End If
        Else
            PanelAggListino.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
#End Region


#Region "Stampe"
    ''' <summary>
    ''' Prints the list with tiers for the current filters, list type, list number and party;
    ''' ComponiSELEZ may return "" after its message, and that is passed on as it is.
    ''' </summary>
    Sub StampaConScaglioni(sender As Object, e As System.EventArgs)
        Dim RIDOTTA As Boolean = True

        Me.Cursor = Cursors.Wait

        Dim ANAG As New Listino(Nothing, Nothing)
        ANAG.StampaConScaglioni(ComboListino.Text, ComponiSELEZ(), Conv(TxtNLis.Text, VariantType.Integer), Conv(LinkTableCliFor.TxtCod.Text, VariantType.String))

        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Builds one label line per selected row from that row's key and current list price, then
    ''' sends the whole set to the label printer.
    ''' </summary>
    Sub NewStampaEtic(sender As Object, e As System.EventArgs)
        Me.Cursor = Cursors.Wait

        Dim CodArt As String = ""
        Dim CliFor As String = ""
        Dim Var As String = ""
        Dim Valuta As String = ""

        Dim NLIST As Integer = 0

        'Loop su Lista Valori
        Dim Coll As New Microsoft.VisualBasic.Collection
        ' Only rows selected in the grid are printed; DoEvents keeps the window responsive during
        ' long loops.
        For Each DRV As DataRowView In UC_ListWiew.ListView1.SelectedItems()

            StdForm.DoEvents()

            'CodArt
            Try 'Da Link Table
                CodArt = Conv(LinkTableDaArt.TxtCod.Text, VariantType.String)
                CodArt = Conv(DRV("LS_CODART"), VariantType.String)
            Catch ex As Exception
                Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione")
                Exit For
            End Try


            'CliFor
            Try 'Da LinkTable
                CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)
                CliFor = Conv(DRV("LS_CLIFOR"), VariantType.String)
            Catch ex As Exception
            End Try

            'Var
            Try
                Var = ""
                Var = Conv(DRV("LS_VAR"), VariantType.String)
            Catch ex As Exception
            End Try

            'NLIST
            Try
                NLIST = Conv(TxtNLis.Text, VariantType.Integer)
                NLIST = Conv(DRV("LS_NUMLIS"), VariantType.Integer)
            Catch ex As Exception
            End Try

            'Divisa
            Try
                Valuta = StdForm.GetComboBox_Value(ComboDivisa)
                If Valuta = "" Then Valuta = Gea.GBL_EURO
                Valuta = Conv(DRV("LS_VALUTA"), VariantType.String)
            Catch ex As Exception
            End Try

            ' The row key starts from ListKey, so it takes the current table and type, and only
            ' the article, variant, owner and currency are set per row.
            Dim KEY As New Listino_Chiave
            KEY = ListKey
            KEY.CodArt = CodArt
            KEY.Var = Var
            ' On LS_PREF the owner is the party code; on the common list table it is the list
            ' number, taken from the row's LS_NUMLIS when shown, else from TxtNLis.
            If KEY.ForceTableName = "LS_PREF" Then
                KEY.CliFor = CliFor
            Else
                KEY.CliFor = NLIST
            End If
            KEY.Valuta = Valuta

            'Leggo il listino del singolo articolo

            'Carico il prezzo di listino sull'articolo char/etic della valuta corrente
            Dim ANAG As New Listino(KEY, Nothing)
            Dim Desc1 As String = Conv(KEY.Valuta, VariantType.String)
            Dim Desc2 As String = ConvNSFormat(ANAG.Pre.Importo)

            ' Each entry is code;price;0;currency; for example article A100 in EUR gives "A100;" +
            ' formatted price + ";0;EUR;".
            Coll.Add(Conv(CodArt, VariantType.String) + ";" + Desc2 + ";0;" + Desc1 + ";")

        Next

        Dim MAG As New Maga
        MAG.StampaEtichette("", Coll)

        Me.Cursor = Nothing
    End Sub
#End Region

#Region "Pulsanti Gestione"
    ''' <summary>
    ''' Copies common sales list n. TxtNLis into a target number typed by the user, after a
    ''' confirmation; a source of 0 means no common list is chosen, so nothing runs.
    ''' </summary>
    Sub DuplicaListino(sender As Object, e As System.EventArgs)
        Dim RIS As Forms.DialogResult

        Dim NLISTINO_Partenza As Integer = 0
        Dim NLISTINO_Arrivo As Integer = 0

        NLISTINO_Partenza = Conv(TxtNLis.Text, VariantType.Integer)
        If NLISTINO_Partenza = 0 Then
            Messaggio("E' possibile duplicare solo un listino comune di vendita")
            Exit Sub
        End If

        NLISTINO_Arrivo = Conv(GlobalF35.Wpf_InputBox("Inserire il numero del listino da creare", "Duplica Listino", 0), VariantType.Integer)
        ' A target that converts to 0 cancels, which covers the input box default and an empty
        ' reply.
        If NLISTINO_Arrivo = 0 Then Exit Sub

        Dim Desc As String = Traduci("Attenzione !!") + " " + Traduci("Sta per essere creato il listino n.") & NLISTINO_Arrivo & " " + Traduci("copiando i prezzi dal listino n.") & NLISTINO_Partenza & vbCrLf
        Desc += Traduci("Se esiste già, verranno sovrascritti tutti i prezzi contenuti nel listino degli articoli visualizzati") + vbCrLf
        Desc += Traduci("Si vuole procedere ?") + vbCrLf
        RIS = GlobalF35.Wpf_MessageBox(Desc, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
        If RIS <> Forms.DialogResult.Yes Then
            Exit Sub
        End If

        Me.Cursor = Cursors.Wait

        Dim ANAG As New Listino(Nothing, Nothing)
        ANAG.DuplicaListinoBase(NLISTINO_Partenza, NLISTINO_Arrivo, UC_MenuBar.ProgressBar1)

        Me.Cursor = Nothing
        Messaggio("Operazione eseguita correttamente")
    End Sub


    ''' <summary>
    ''' Each management window opens as a modal child of this one; nothing here reloads the grid
    ''' afterwards.
    ''' </summary>
    Sub GestSconti(sender As Object, e As System.EventArgs)
        Dim FF As New DiscountListWindow
        FF.Owner = Me
        FF.ShowDialog()
    End Sub

    Sub GestPromozioni(sender As Object, e As System.EventArgs)
        Dim FF As New PromotionListWindow
        FF.Owner = Me
        FF.ShowDialog()
    End Sub

    Sub GestQuotazioni(sender As Object, e As System.EventArgs)
        Dim FF As New QuotazioniListWindow
        FF.Owner = Me
        FF.ShowDialog()
    End Sub




    ''' <summary>
    ''' When the family changes, the category combo is refilled for that family and the category
    ''' text the user had is put back. Reading the text of the selected item can throw, for example
    ''' with no selection; then an empty family is passed.
    ''' </summary>
    Private Sub ComboFamiglia_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboFamiglia.SelectionChanged
        Dim CATEG As String = Conv(ComboCategoria.Text, VariantType.String)

        Dim FAMIG = ""
        Try
            FAMIG = Conv(ComboFamiglia.SelectedValue.text, VariantType.String)
        Catch ex As Exception
        End Try

        Gea.SetComboBox_Categoria(ComboCategoria, FAMIG)

        ComboCategoria.Text = CATEG
    End Sub

    ''' <summary>
    ''' Marking up from the purchase price has no meaning on a purchase list, so that button is
    ''' hidden there.
    ''' </summary>
    Private Sub ComboListino_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboListino.SelectionChanged
        If ComboListino.Text = "ACQUISTI" Then
            BtnAggPrezzi_DaListAcq.Visibility = Windows.Visibility.Hidden
        Else
            BtnAggPrezzi_DaListAcq.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Applies a percent markup, with rounding, to the prices of every row matching the filters,
    ''' after confirmation, then reloads only the data. The empty first argument selects a plain
    ''' markup on the current list price.
    ''' </summary>
    Private Sub BtnAggPrezzi_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnAggPrezzi.Click
        Dim SELEZ As String = ComponiSELEZ()
        If SELEZ = "" Then Exit Sub

        Dim Desc As String
        Desc = Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") + vbCrLf
        Desc += Traduci("Stanno per essere modificati i prezzi su tutte le righe selezionate") + vbCrLf
        Desc += Traduci("Ad esse sarà applicato un ricarico del") + " " + Conv(TxtRicarico.Text, VariantType.String) + "%" + vbCrLf
        If CheckBoxRicaricoSuPrezzoScontato.IsChecked = True Then
            Desc += Traduci("Attenzione !!") + " " + Traduci("Il nuovo prezzo sarà il prezzo di listino al netto negli sconti") + vbCrLf
        End If
        Desc += vbCrLf
        Desc += Traduci("Si vuole procedere ?") + vbCrLf
        Dim RIS As Forms.DialogResult
        RIS = GlobalF35.Wpf_MessageBox(Desc, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
        If RIS <> Forms.DialogResult.Yes Then
            Exit Sub
        End If

        Me.Cursor = Cursors.Wait

        Dim MODE As New Listino(Nothing, Nothing)
        Dim RIS_Lng As Long

        ' The table of the last load tells the update which table to change; the optional argument
        ' left empty is the raw material cost, used only by the raw material button.
        RIS_Lng = MODE.AggiornaPrezziConRicarico("", UltimaForceTableName, SELEZ, Conv(TxtRicarico.Text, VariantType.Single), Conv(TxtArrotondamento.Text, VariantType.Single), CheckBoxRicaricoSuPrezzoScontato.IsChecked, , UC_MenuBar.ProgressBar1)
        Messaggio("Registrazioni Modificate : " & RIS_Lng)
        Me.Cursor = Nothing

        FGo(False, True)

    End Sub

    ''' <summary>
    ''' Like the plain markup, but the "DAACQ" mode starts from the purchase price and falls back to
    ''' the sales price where no purchase price exists, as the confirmation says; a markup of 0 is
    ''' rejected first.
    ''' </summary>
    Private Sub BtnAggPrezzi_DaListAcq_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnAggPrezzi_DaListAcq.Click
        If Conv(TxtRicarico.Text, VariantType.Single) = 0 Then
            Messaggio("Manca la percentuale di ricarico sul prezzo di acquisto")
            Exit Sub
        End If

        Dim SELEZ As String = ComponiSELEZ()
        If SELEZ = "" Then Exit Sub

        Dim Desc As String
        Desc = Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") + vbCrLf
        Desc += Traduci("Stanno per essere modificati i prezzi su tutte le righe selezionate") + vbCrLf
        Desc += Traduci("Ad esse sarà applicato un ricarico del") + " " + Conv(TxtRicarico.Text, VariantType.String) + "% " + Traduci("sul prezzo di ACQUISTO") + vbCrLf
        Desc += Traduci("Se non è presente un prezzo sul listino di acquisto, sarà ricaricato il prezzo di vendita") + vbCrLf
        If CheckBoxRicaricoSuPrezzoScontato.IsChecked = True Then
            Desc += Traduci("Attenzione !!") + " " + Traduci("Il nuovo prezzo sarà il prezzo di listino al netto negli sconti") + vbCrLf
        End If
        Desc += vbCrLf
        Desc += Traduci("Si vuole procedere ?") + vbCrLf
        Dim RIS As Forms.DialogResult
        RIS = GlobalF35.Wpf_MessageBox(Desc, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
        If RIS <> Forms.DialogResult.Yes Then
            Exit Sub
        End If

        Me.Cursor = Cursors.Wait

        Dim MODE As New Listino(Nothing, Nothing)
        Dim RIGHE As Integer
        RIGHE = MODE.AggiornaPrezziConRicarico("DAACQ", UltimaForceTableName, SELEZ, Conv(TxtRicarico.Text, VariantType.Single), Conv(TxtArrotondamento.Text, VariantType.Single), CheckBoxRicaricoSuPrezzoScontato.IsChecked, , UC_MenuBar.ProgressBar1)
        Me.Cursor = Nothing
        Messaggio("Registrazioni Modificate : " & RIGHE)

        FGo(False, True)
    End Sub

    ''' <summary>
    ''' Sets prices from a cost per kilogram of raw material; the cost must not be 0, and the
    ''' confirmation says articles with no weight are not priced.
    ''' </summary>
    Private Sub BtnAggPrezzi_DaCostoMatPrima_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnAggPrezzi_DaCostoMatPrima.Click
        If Conv(TxtCostoMatPrima.Text, VariantType.Single) = 0 Then
            Messaggio("Manca il costo della materia prima")
            Exit Sub
        End If

        Dim SELEZ As String = ComponiSELEZ()
        If SELEZ = "" Then Exit Sub

        Dim Desc As String
        Desc = Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") + vbCrLf
        Desc += Traduci("Stanno per essere modificati i prezzi su tutte le righe selezionate") + vbCrLf
        Desc += Traduci("Per tutti gli articoli visualizzati sarà inserito il prezzo di") + " " + Conv(TxtCostoMatPrima.Text, VariantType.String) + "E./Kg." + vbCrLf
        Desc += Traduci("Il prezzo non sarà calcolato qualora non sia presente il peso sull'anagrafica articolo") + vbCrLf
        If CheckBoxRicaricoSuPrezzoScontato.IsChecked = True Then
            Desc += Traduci("Attenzione !!") + " " + Traduci("Il nuovo prezzo sarà il prezzo di listino al netto negli sconti") + vbCrLf
        End If
        Desc += vbCrLf
        Desc += Traduci("Si vuole procedere ?") + vbCrLf
        Dim RIS As Forms.DialogResult
        RIS = GlobalF35.Wpf_MessageBox(Desc, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
        If RIS <> Forms.DialogResult.Yes Then
            Exit Sub
        End If

        Me.Cursor = Cursors.Wait

        Dim MODE As New Listino(Nothing, Nothing)
        Dim RIS_Int As Integer
        ' "DAMATPRIMA" mode also receives the markup, rounding and the raw material cost as a
        ' Double.
        RIS_Int = MODE.AggiornaPrezziConRicarico("DAMATPRIMA", UltimaForceTableName, SELEZ, Conv(TxtRicarico.Text, VariantType.Single), Conv(TxtArrotondamento.Text, VariantType.Single), CheckBoxRicaricoSuPrezzoScontato.IsChecked, Conv(TxtCostoMatPrima.Text, VariantType.Double), UC_MenuBar.ProgressBar1)
        Me.Cursor = Nothing
        Messaggio("Registrazioni Modificate : " & RIS_Int)

        FGo(False, True)

    End Sub

    ''' <summary>
    ''' Sets the three discounts on all matching rows with one set-based update, then, if any row
    ''' changed, saves each displayed row again through Listino, and finally reloads the data.
    ''' </summary>
    Private Sub BtnAggSconti_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnAggSconti.Click

        Dim SELEZ As String = ComponiSELEZ()
        If SELEZ = "" Then Exit Sub

        Dim RIGHE As Long

        Dim Desc As String
        Desc = Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") + vbCrLf
        Desc += Traduci("Stanno per essere modificati gli sconti su tutte le righe visualizzate") + vbCrLf
        Desc += Traduci("Si vuole procedere ?") + vbCrLf
        Dim RIS As Forms.DialogResult
        RIS = GlobalF35.Wpf_MessageBox(Desc, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
        If RIS <> Forms.DialogResult.Yes Then
            Exit Sub
        End If

        ' The update needs only the condition, so everything from "ORDER BY" on is cut. InStr is
        ' 1-based, so for "WHERE 0 = 0 AND X ORDER BY ..." LENG points at the O and Mid keeps
        ' "WHERE 0 = 0 AND X ".
        Dim LENG As Integer = InStr(SELEZ, "ORDER BY")
        If LENG > 0 Then SELEZ = Mid(SELEZ, 1, LENG - 1)

        Dim MODE As New Listino(Nothing, Nothing)
        RIGHE = MODE.AggiornaSconti(UltimaForceTableName, SELEZ, Conv(TxtSc1.Text, VariantType.Single), Conv(TxtSc2.Text, VariantType.Single), Conv(TxtSc3.Text, VariantType.Single))
        If RIGHE <> 0 Then
            AggiornaScontiProvvigioni_RigaPerRiga("SCONTI")
        End If

        FGo(False, True)

    End Sub

    ''' <summary>
    ''' Same flow as the discount update, for the agent and sub-agent commissions.
    ''' </summary>
    Private Sub BtnAggProvv_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnAggProvv.Click
        Dim SELEZ As String = ComponiSELEZ()
        If SELEZ = "" Then Exit Sub

        Dim RIGHE As Long

        Dim Desc As String
        Desc = Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") + vbCrLf
        Desc += Traduci("Stanno per essere modificate le provvigioni su tutte le righe visualizzate") + vbCrLf
        Desc += Traduci("Si vuole procedere ?") + vbCrLf
        Dim RIS As Forms.DialogResult
        RIS = GlobalF35.Wpf_MessageBox(Desc, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
        If RIS <> Forms.DialogResult.Yes Then
            Exit Sub
        End If

        Dim LENG As Integer = InStr(SELEZ, "ORDER BY")
        If LENG > 0 Then SELEZ = Mid(SELEZ, 1, LENG - 1)

        Dim MODE As New Listino(Nothing, Nothing)
        RIGHE = MODE.AggiornaProvvigioni(UltimaForceTableName, SELEZ, Conv(TxtProvvAg.Text, VariantType.Single), Conv(TxtProvvSub.Text, VariantType.Single))
        If RIGHE <> 0 Then
            AggiornaScontiProvvigioni_RigaPerRiga("PROVVIGIONI")
        End If

        FGo(False, True)
    End Sub


    ''' <summary>
    ''' Gives other code access to the list type combo and lets it replace it.
    ''' </summary>
    Public Property ComboBoxListino As ComboBox
        Set(value As ComboBox)
            ComboListino = value
        End Set
        Get
            Return ComboListino
        End Get
    End Property

    ''' <summary>
    ''' Saves each row now in the grid, still the rows from before the coming reload, through
    ''' Listino with the panel's discounts or commissions; OPZ picks which group is written, and the
    ''' progress label shows each code and is cleared at the end.
    ''' </summary>
    Private Sub AggiornaScontiProvvigioni_RigaPerRiga(OPZ As String)
        'Loop su Lista Valori
        For Each DRV As DataRowView In UC_ListWiew.ListView1.Items
            StdForm.DoEvents()

            Dim Sc1 As Single = Conv(TxtSc1.Text, VariantType.Single)
            Dim Sc2 As Single = Conv(TxtSc2.Text, VariantType.Single)
            Dim Sc3 As Single = Conv(TxtSc3.Text, VariantType.Single)

            Dim ProvvAg As Single = Conv(TxtProvvAg.Text, VariantType.Single)
            Dim ProvvSub As Single = Conv(TxtProvvSub.Text, VariantType.Single)

            Dim KEY As New Listino_Chiave
            ' The key comes from the grid row as GetPKListino builds it, so it depends on
            ' UltimaForceTableName from the last load.
            KEY = GetPKListino(DRV)
            LabelEstr_SetText(UC_MenuBar.LabelEstr, "Codice : " + Conv(KEY.CodArt, VariantType.String))

            Dim ANAG As New Listino(KEY, Nothing)

            If OPZ = "SCONTI" Then
                ANAG.Pre.Sc1 = Sc1
                ANAG.Pre.Sc2 = Sc2
                ANAG.Pre.Sc3 = Sc3
            End If

            If OPZ = "PROVVIGIONI" Then
                ANAG.Pre.ProvvAg = ProvvAg
                ANAG.Pre.ProvvSub = ProvvSub
            End If

            ANAG.Salva(True)
        Next
        LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
    End Sub
#End Region

#Region "Controllo NLISTINO"
    ''' <summary>
    ''' Shows "con IVA" next to the list number when that list's prices include VAT; the label is
    ''' cleared first so a number without VAT leaves it empty.
    ''' </summary>
    Private Sub TxtNLis_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles TxtNLis.TextChanged
        LabelNLis.Text = ""
        Dim NLISTINO As Integer
        NLISTINO = Conv(TxtNLis.Text, VariantType.Integer)
        If Gea.IsListinoIvato(NLISTINO) = True Then LabelNLis.Text = "con IVA"
    End Sub
#End Region

    ''' <summary>
    ''' Updates supplier purchase prices from a semicolon CSV. The supplier typed on screen must
    ''' match column 3 on every data row, each row needs a non-zero price, and only list rows that
    ''' already exist are changed.
    ''' </summary>
    Public Sub ImportBellaRiaMeldarelGloves()
        Dim CODICE_FORN As String = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)
        Dim DESC_FORN As String = Conv(LinkTableCliFor.TxtDesc.Text, VariantType.String)
        If CODICE_FORN = "" Then
            Messaggio("Inserire il fornitore. Servirà come verifica del codice presente su file CSV.")
            Exit Sub
        End If


        Dim Desc As String = ""
        Desc &= "Questa funzione acquisisce informazioni dal file CSV che verrà selezionato e dovrà contenere : " + vbCrLf
        Desc &= "- Col.1 - Prefisso Codice Articolo " + vbCrLf
        Desc &= "- Col.2 - Prezzo di Acquisto" + vbCrLf
        Desc &= "- Col.3 - Codice Fornitore (deve essere lo stesso impostato a video)" + vbCrLf
        Desc += vbCrLf
        Desc &= "La prima riga (intestazione) verrà ignorata." + vbCrLf
        Desc &= "Verranno aggiornati i prezzi sul listino di Acquisto del fornitore (divisa EURO) dei soli articoli già presenti." + vbCrLf
        Desc &= "Per articoli con lo stesso prefisso (es. 3203 e 3203.2B) potrebbe essere necessario intervenire, manualmente in un secondo momento, per correggere il prezzo." + vbCrLf
        Desc &= "Se fossero riscontrate anomalie su una riga del file CSV, per sicurezza, il processo verrà terminato ma tutte le righe precedenti risulteranno trattate correttamente." + vbCrLf
        Desc &= "Se da una modifica successiva si riscontrano errori solo su alcune righe il processo potrà essere rilanciato solo per queste righe." + vbCrLf
        Desc += vbCrLf
        Desc += vbCrLf
        Dim RIS As Forms.DialogResult
        RIS = GlobalF35.Wpf_MessageBox(Desc, "Importazione Listino ", Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
        If RIS = Forms.DialogResult.Yes Then
            Dim PathImportFile As String = ""
            PathImportFile = GlobForm.OpenDialog("", "Seleziona file Listino", GlobalFileType.Type_CSV)
            If PathImportFile <> "" Then

                Dim righe As Integer = 0
                '
                'Verifica se file esiste
                'Apertura FILE
                'scansione righe
                '
                If IOExist(PathImportFile) = True Then
                    Me.Cursor = Cursors.Wait

                    Dim Riga As String = ""
                    Dim REC() As String = IOReadTextFile(PathImportFile)
                    Dim NRiga As Integer = 0

                    REC = IOReadTextFile(PathImportFile)

                    '[Ciclo su Tutte le Righe del File]
                    Dim PrefissoCodArt As String
                    Dim PrezzoAcquisto As Double
                    Dim CodFornitore As String
                    For Each Riga In REC
                        NRiga += 1
                        PrefissoCodArt = Conv(GetValueFromColumn(Riga, 1, ";"), VariantType.String)

                        PrezzoAcquisto = Conv(GetValueFromColumn(Riga, 2, ";"), VariantType.Double)
                        CodFornitore = Conv(GetValueFromColumn(Riga, 3, ";"), VariantType.String)

                        ' Row 1 is the header and is skipped; a bad data row stops the import at
                        ' once, and rows before it stay saved.
                        If NRiga > 1 Then
                            If CodFornitore <> CODICE_FORN Then
                                Messaggio("Riga n." & NRiga & " : Codice fornitore diverso da quanto selezionato")
                                Me.Cursor = Nothing
                                Exit Sub
                            End If
                            If PrezzoAcquisto = 0 Then
                                Messaggio("Riga n." & NRiga & " : Prezzo mancante")
                                Me.Cursor = Nothing
                                Exit Sub
                            End If

                            Dim AR_Col As New ArrayList
                            AR_Col.Clear()

                            Dim CODICE As String = ""
                            Dim SQL As String

                            SQL = "SELECT * "
                            SQL += " FROM LS_PREF "
                            SQL += " WHERE LS_TIPO = " + CSQL(GEA_TipoListino.Acquisti, ConvSQL.Intero)
                            SQL += " AND LS_CLIFOR = " + CSQL(CodFornitore, ConvSQL.Stringa)
                            ' Matches every purchase code from the prefix up to the prefix
                            ' followed by "zzz". Example: prefix 3203 matches 3203 and 3203.2B, so
                            ' both get the same price, which the confirmation warns may need
                            ' manual correction.
                            SQL += " AND LS_CODART BETWEEN " + CSQL(Conv(PrefissoCodArt, VariantType.String), ConvSQL.Stringa)
                            SQL += " AND " + CSQL(Conv(PrefissoCodArt + "zzz", VariantType.String), ConvSQL.Stringa)
                            SQL += " AND LS_VAR = " + CSQL("", ConvSQL.Stringa)
                            SQL += " AND LS_VALUTA = " + CSQL(Gea.GetGBL_EURO(), ConvSQL.Stringa)

                            ' The codes are collected into a list and the reader is closed before
                            ' any save, so no reader is open while records are written.
                            Dim MyRecord As New DBReader(Nothing, Nothing, SQL)
                            Do While MyRecord.Read = True
                                CODICE = MyRecord.FieldValue("LS_CODART").ToString
                                AR_Col.Add(CODICE)
                            Loop
                            MyRecord.Close()
                            MyRecord = Nothing

                            For Each CODICE In AR_Col
                                Dim Key As New Listino_Chiave
                                Key = Key.GetKeyDefaultValue
                                Key.Tipo = GEA_TipoListino.Acquisti
                                Key.CliFor = CodFornitore
                                Key.CodArt = CODICE
                                Key.Valuta = Gea.GBL_EURO
                                Dim LIST As New Listino(Key, Nothing)

                                ' Only existing records are changed; a Salva return of 0 is
                                ' counted as a successful save.
                                If LIST.Exist = True Then
                                    'Modifica prezzi
                                    LabelEstr_SetText(UC_MenuBar.LabelEstr, "Modifica prezzo cod. " + CODICE)
                                    LIST.Pre.Prezzo = Conv(PrezzoAcquisto, VariantType.Double)
                                    If LIST.Salva(True) = 0 Then
                                        righe += 1
                                    End If
                                End If
                            Next

                        End If

                    Next
                End If

                Messaggio("Modificati i prezzi di " & righe & " articoli")
            End If
        End If

        ' Progress label and cursor are reset here, both when the user cancels and after a full
        ' run.
        LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
        Me.Cursor = Nothing
    End Sub

End Class
