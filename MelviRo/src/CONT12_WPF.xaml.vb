Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.DBFunct
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor

Partial Public Class JournalEntriesWindow

    ''' <summary>
    ''' Columns loaded into the grid for the "Movimenti" extraction; the TA_CAUSCONT.TA_DESCRI entry
    ''' brings in the description of the causal code next to TM_CAUSALE.
    ''' </summary>
    Dim SoloCampi() As String = {"TM_NUMERO", "TM_CAUSALE", "TA_CAUSCONT.TA_DESCRI", "TM_DESCRI", "TM_DATAREG", "TM_DATACOMP", "TM_TIPOPROT", "TM_NUMPROT", "TM_DATAPROT", "TM_TOTDAREAVERE"}
    ''' <summary>
    ''' Column list for the "Righe" extraction, left Nothing until FGo first loads that view and
    ''' then fills it with seven DM_ and PC_ columns; later loads reuse the same array.
    ''' </summary>
    Dim SoloCampiDetails() As String = Nothing
    ''' <summary>
    ''' Readable summary of the active filters, rebuilt by ComponiSELEZ alongside the WHERE clause.
    ''' </summary>
    Dim Tipo_Estrazione As String = ""

    Public Sub New()

        ' La chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata InitializeComponent().

        UC_MenuBar.Loading_HideControls()

        ' Every filter area starts hidden; the Loaded handler makes PanelSel visible once the
        ' controls have been set up, while the detail panel and the ledger totals appear only for
        ' the extraction types that use them.
        PanelSel.Visibility = Visibility.Hidden
        PanelDettaglio.Visibility = Visibility.Hidden
        GroupScheda.Visibility = Visibility.Hidden

    End Sub

    Private Sub CONT12_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Sets up the window with the title shown to the user before any other control is
        ' configured.
        Call ClsB_Base.GlobalF35.SetWindow(Me, "Elenco Movimenti di Prima Nota")

        Call GeaForm.VerificaCodiceIdentificazione()

        ' The menu bar must be configured as a manager bar before its FGo, FNewRecord and
        ' FOpenRecord events are wired to this window's handlers.
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager)

        AddHandler UC_MenuBar.FGo, AddressOf Me.FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf Me.FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf Me.FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf Me.LV_Selection_Click

        ' The four extraction types are added in a fixed order and index 0 ("Movimenti") is
        ' preselected; FGo and the SelectionChanged handler pick the branch by comparing the
        ' selected text with the translated names.
        ComboBoxTipoEstr.Items.Clear()
        ComboBoxTipoEstr.Items.Add(ClsB_Base.Global.Traduci("Movimenti", GlobalLanguage.BASIC))
        ComboBoxTipoEstr.Items.Add(ClsB_Base.Global.Traduci("Righe", GlobalLanguage.BASIC))
        ComboBoxTipoEstr.Items.Add(ClsB_Base.Global.Traduci("Schede", GlobalLanguage.BASIC))
        ComboBoxTipoEstr.Items.Add(ClsB_Base.Global.Traduci("Bilancio", GlobalLanguage.BASIC))
        ComboBoxTipoEstr.SelectedIndex = 0

        Call Gea.SetComboBox_CausaleCont(ComboCausale)
        Call AlriNo.SetLinkTables(LinkTableCodPC, GEA_SetLinkTable.Contropartita, , , True)

        PanelDettaglio.Visibility = Visibility.Hidden

        ' The default period is the whole current year, built as day-first date strings, for
        ' example "01/01/" plus the year through "31/12/" plus the year.
        DateTimeDaDataDoc.DateValue = [Global].Conv("01/01/" & Now.Year.ToString, VariantType.Date)
        DateTimeADataDoc.DateValue = [Global].Conv("31/12/" & Now.Year.ToString, VariantType.Date)

        GroupScheda.Visibility = Visibility.Hidden
        LabelTotDare.Foreground = Brushes.Black
        LabelTotAvere.Foreground = Brushes.Black
        LabelSaldo.Foreground = Brushes.Black

        ' Whatever the user types here is appended verbatim by ComponiSELEZ as an extra AND
        ' condition on the query.
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", [Global].GlobalFileType.FT_ALL, New MovimentoContabilita)

        Call CreaBarraMenu()

        If GetGBL_MSG_TOOLTIP_SHOW() = True Then
            PanelSel.ToolTip = ClsB_Base.Global.Traduci("Inserire il valore di filtro sulla selezione")
            SuperTextComandoSQL.ToolTip = ClsB_Base.Global.Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") + vbNewLine + ClsB_Base.Global.Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If

        PanelSel.Visibility = Visibility.Visible

        ' With automatic loading enabled the grid is filled at once with the default filters;
        ' otherwise it is only put in its waiting state until the user presses Go.
        If [Global].APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            Call FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

        ' Opens the extraction type list so the user chooses the view first.
        ComboBoxTipoEstr.IsDropDownOpen = True

    End Sub

    ''' <summary>
    ''' Builds the "Inserimento" menu with six entries, each opening an entry form; the whole menu
    ''' is added only when this form is permitted for the current user.
    ''' </summary>
    Public Sub CreaBarraMenu()

        Dim MenuIns As MenuItem
        Dim SubMenuIns As MenuItem

        If Form.IsFormPermit(Me.Name) = True Then

            MenuIns = GlobalF35.Wpf_SetMenuItem("Inserimento")

            SubMenuIns = GlobalF35.Wpf_SetMenuItem("Piano Dei Conti", AddressOf Me.InsPianoDeiConti)
            MenuIns.Items.Add(SubMenuIns)

            SubMenuIns = GlobalF35.Wpf_SetMenuItem("Fattura Vendita", AddressOf Me.InsFattVen)
            MenuIns.Items.Add(SubMenuIns)

            SubMenuIns = GlobalF35.Wpf_SetMenuItem("Fattura Acquisto", AddressOf Me.InsFattAcq)
            MenuIns.Items.Add(SubMenuIns)

            SubMenuIns = GlobalF35.Wpf_SetMenuItem("Corrispettivi", AddressOf Me.InsCorr)
            MenuIns.Items.Add(SubMenuIns)

            SubMenuIns = GlobalF35.Wpf_SetMenuItem("Incasso", AddressOf Me.InsIncasso)
            MenuIns.Items.Add(SubMenuIns)

            SubMenuIns = GlobalF35.Wpf_SetMenuItem("Pagamento", AddressOf Me.InsPagamento)
            MenuIns.Items.Add(SubMenuIns)

            UC_MenuBar.AddMenu(MenuIns)

        End If


    End Sub

    Public Sub InsPianoDeiConti(sender As System.Object, e As System.EventArgs)

        Dim Win As New ChartOfAccountsWindow

        Call GlobForm.LanciaWindow(Win)

    End Sub

    ''' <summary>
    ''' After the sales invoice form closes the grid is refreshed by reloading only the data set,
    ''' keeping the current columns.
    ''' </summary>
    Public Sub InsFattVen(sender As System.Object, e As System.EventArgs)

        Call AlriNo.FormGestioneFattureCliente(0)

        Call Me.FGo(False, True)

    End Sub

    ''' <summary>
    ''' The dialog exposes the number of the accounting entry it created; only a value above zero
    ''' opens that entry for editing and then refreshes the grid.
    ''' </summary>
    Public Sub InsCorr(sender As System.Object, e As System.EventArgs)

        Dim Win As New CorrispettiviWindow

        Win.ShowDialog()

        If Win.NumMovCont > 0 Then
            Call Me.GestioneRecord(Win.NumMovCont, False)
            Call Me.FGo(False, True)
        End If

    End Sub

    Public Sub InsFattAcq(sender As System.Object, e As System.EventArgs)

        Dim VRB As Boolean = False

        Call AlriNo.FormGestioneFatturaFornitore(0)

        Call Me.FGo(False, True)

    End Sub

    ''' <summary>
    ''' Same pattern as InsCorr: when the supplier invoice dialog reports a new entry number, the
    ''' entry is opened and the list reloaded.
    ''' </summary>
    Public Sub InsFattAcq_GNSTART()

        Dim Win As New SupplierInvoiceWindow

        Win.ShowDialog()

        If Win.NumMovCont > 0 Then
            Call Me.GestioneRecord(Win.NumMovCont, False)
            Call Me.FGo(False, True)
        End If

    End Sub

    Public Sub InsIncasso(sender As System.Object, e As System.EventArgs)

        Call InsIncPag("A")

    End Sub

    Public Sub InsPagamento(sender As System.Object, e As System.EventArgs)

        Call InsIncPag("P")

    End Sub

    ''' <summary>
    ''' Both receipts ("A") and payments ("P") arrive here; only the first character is checked,
    ''' case-insensitively, so "p" or "Pagamento" give a passive due date and any other value an
    ''' active one.
    ''' </summary>
    Public Sub InsIncPag(ByVal IB As String)

        ' In the start edition receipts and payments are recorded directly as accounting entries
        ' instead of going through the due-date form.
        If Gea.IsStartVersion Then
            Call InsIncPag_GNSTART(IB)
            Exit Sub
        End If

        Dim V As LormeTo.Scadenzario_Chiave

        V = V.GetKeyDefaultValue()

        If UCase(Microsoft.VisualBasic.Mid(IB, 1, 1)) = "P" Then
            V.Tipo = GEA_TipoScadenze.Passive
        Else
            V.Tipo = GEA_TipoScadenze.Attive
        End If

        AlriNo.FormGestioneScadenza(V)

        Call Me.FGo(False, True)

    End Sub

    ''' <summary>
    ''' Records a receipt or payment as a two-row accounting entry: it asks for an amount, a
    ''' registry entry and an optional bank account, then saves the entry and opens it for editing.
    ''' </summary>
    Public Sub InsIncPag_GNSTART(ByVal IB As String)

        Dim Pagamento As Boolean = False
        Dim Err As Boolean = True
        Dim TotNumDoc As String = ""
        Dim Anag As LormeTo.Anag
        Dim CodicePc As String = ""
        Dim CodicePcSuperconto As String = ""
        Dim Contocoge As String = ""
        Dim Impo As Double = 0
        Dim NUMMOVCONT As Long = 0
        Dim M As MovimentoContabilita = Nothing
        Dim R As MovimentiContabilita_Riga = Nothing

        If UCase(IB) = "P" Then Pagamento = True

        Err = True

        Impo = CDbl(Conv(GlobalF35.Wpf_InputBox("Inserire l'importo"), VariantType.Double))

        ' A zero amount, or one that converts to zero, ends the operation before any dialog or
        ' number is used.
        If Impo = 0 Then Exit Sub

        TotNumDoc = ""

        Dim DLG_Anagra As New ANAGRIC_WPF
        Dim Result As Boolean? = DLG_Anagra.ShowDialog()
        ' The selected code is read from a global value only when the dialog returns True; a
        ' cancelled dialog leaves it empty and the message below ends the operation.
        If Result = True Then TotNumDoc = GBL_W_CODICE_MODIFICATO

        If TotNumDoc = "" Then
            [Global].Messaggio("Anagrafica non selezionata" & vbNewLine & "Operazione fallita")
            Exit Sub
        End If

        Anag = Gea.GetAnag(TotNumDoc)

        Contocoge = ""
        ' A payment is booked against the supplier account of the registry entry, a receipt
        ' against its customer account.
        If Pagamento = True Then
            Contocoge = Anag.ContoFornitore
        Else
            Contocoge = Anag.ContoCliente
        End If

        CodicePc = ""
        ' Cash is the default side of the movement; choosing a current account replaces it with
        ' the banks master prefix followed by the account code, while cancelling the search keeps
        ' cash.
        CodicePcSuperconto = Gea.GBL_CONTOCASSA

        CodicePc = GlobForm.LoadSearchForm("TA_CONTOCORRENTE", "TA_COD", "TA_BANCA", "", "", "Conto Corrente (Annulla=CASSA)", "", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        If CodicePc <> "" Then
            CodicePcSuperconto = Gea.GBL_MASTROBANCHE & CodicePc
        End If

        NUMMOVCONT = 0
        M = Nothing
        R = Nothing

        ' The entry number is taken from the progressive counter table before the entry object is
        ' created, so the number exists even if saving later fails.
        NUMMOVCONT = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MC")

        M = New MovimentoContabilita(NUMMOVCONT, True)

        ' This first assignment is always overwritten by the If just below.
        M.Causale = Gea.GetGBL_CAUSCONT_INCASSO

        If Pagamento = True Then
            M.Causale = Gea.GetGBL_CAUSCONT_PAGAMENTO
        Else
            M.Causale = Gea.GetGBL_CAUSCONT_INCASSO
        End If

        M.DataComp = Now.Date
        M.DataReg = Now.Date
        M.Descri = ""

        Call ClearCollection(M.MovimentiContabilita_Righe)

        R.SetDefault()

        R.CodPC = CodicePcSuperconto
        R.Controp = Contocoge

        ' Receipt of 100: the cash or bank row gets Dare 100 and the customer row Avere 100; for a
        ' payment the sides are swapped, so Dare and Avere always balance.
        If Pagamento = True Then
            R.ImpAvere = Impo
        Else
            R.ImpDare = Impo
        End If

        M.MovimentiContabilita_Righe.Add(R)

        R.SetDefault()

        R.CodPC = Contocoge
        R.Controp = CodicePcSuperconto

        If Pagamento = True Then
            R.ImpDare = Impo
        Else
            R.ImpAvere = Impo
        End If

        M.MovimentiContabilita_Righe.Add(R)

        ' After saving, the new entry is opened in the editing window and the grid is reloaded.
        Call M.Salva(True, Nothing, Nothing, 0, True)

        If NUMMOVCONT > 0 Then

            Call Me.GestioneRecord(NUMMOVCONT, False)

            Call Me.FGo(False, True)

        End If

    End Sub

    ''' <summary>
    ''' Number 0 with IsInsert True opens an empty entry for insertion.
    ''' </summary>
    Public Sub FNewRecord()

        Call Me.GestioneRecord(0, True)

    End Sub

    Public Sub FOpenRecord()

        Dim DRV As System.Data.DataRowView

        ' SelectedIndex is -1 when no row is selected, so the user is told to pick one instead of
        ' passing Nothing on.
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then

            DRV = UC_ListWiew.ListView1.SelectedItem

            Call LV_Selection_Click(DRV)

        Else
            [Global].Messaggio("Selezionare la riga da gestire")

        End If

    End Sub

    ''' <summary>
    ''' Opens the entry behind a grid row; the number can come from either column, because the
    ''' "Movimenti" grid carries TM_NUMERO and the "Righe" and "Schede" grids carry DM_NUMERO.
    ''' </summary>
    Public Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)

        Dim NUM As Long = 0

        Try

            ' Each read has its own Try, so a column missing from the current grid leaves NUM
            ' unchanged; when both columns exist the DM_NUMERO value wins.
            Try
                NUM = CLng(Conv(DRV.Item("TM_NUMERO"), VariantType.Long))
            Catch ex As Exception
            End Try

            Try
                NUM = CLng(Conv(DRV.Item("DM_NUMERO"), VariantType.Long))
            Catch ex As Exception
            End Try

            ' NUM stays 0 when the grid shows neither column, which happens if the user has hidden
            ' the #ID column.
            If NUM = 0 Then
                [Global].Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
                Exit Sub

            End If

            Call GestioneRecord(NUM, False)

        Catch ex As Exception
            [Global].Messaggio(ex.Message)
        End Try


    End Sub

    Public Sub GestioneRecord(ByVal Numero As Long, ByVal IsInsert As Boolean)

        Dim V As New AccountingEntryWindow(Numero, IsInsert)

        ' Setting the owner keeps the modal editor above this window; the grid is reloaded only
        ' when the editor closes with a True result.
        V.Owner = Me

        If V.ShowDialog = True Then Call Me.FGo(False, True)

    End Sub

    Private Sub CheckIgnoraFiltroDate_Checked(sender As Object, e As RoutedEventArgs) Handles CheckIgnoraFiltroDate.Checked

        ' While dates are ignored both pickers are disabled, matching ComponiSELEZ, which then
        ' adds no date clause.
        DateTimeDaDataDoc.IsEnabled = False
        DateTimeADataDoc.IsEnabled = False

    End Sub

    Private Sub CheckIgnoraFiltroDate_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckIgnoraFiltroDate.Unchecked

        DateTimeDaDataDoc.IsEnabled = True
        DateTimeADataDoc.IsEnabled = True

    End Sub

    ''' <summary>
    ''' Builds the WHERE and ORDER BY part shared by every extraction; each filter is added only
    ''' when its control is not empty, and Tipo_Estrazione records the same filters in words.
    ''' </summary>
    Public Function ComponiSELEZ() As String

        Dim SELEZ As String
        Dim Chiave1 As String

        ' Ricava i campi chiave di selezione

        SELEZ = "WHERE 0 = 0"

        If CheckIgnoraFiltroDate.IsChecked <> True Then
            ' Period filter on registration date, for example "AND TM_DATAREG BETWEEN" the first
            ' date "AND" the last date, with both dates formatted for SQL by CSQL.
            SELEZ = SELEZ & " AND TM_DATAREG BETWEEN " & CSQL([Global].Conv(DateTimeDaDataDoc.DateValue, VariantType.Date), ConvSQL.DATE)
            SELEZ = SELEZ & " AND " & CSQL([Global].Conv(DateTimeADataDoc.DateValue, VariantType.Date), ConvSQL.DATE)
            Tipo_Estrazione = ""
            Tipo_Estrazione += "dal " + Conv(DateTimeDaDataDoc.DateValue, VariantType.String)
            Tipo_Estrazione += " al " + Conv(DateTimeADataDoc.DateValue, VariantType.String)
        End If

        Chiave1 = LinkTableCodPC.TxtCod.Text
        If Chiave1 <> "" Then
            ' DM_CODPC and DM_DESCRI are row columns, so these filters narrow the result to
            ' entries that have a matching row; they are cleared when the detail panel is hidden.
            SELEZ = SELEZ & " AND DM_CODPC = " & CSQL(Chiave1, ConvSQL.STRING)
            Tipo_Estrazione += ", Cod.Prodotto " + Conv(Chiave1, VariantType.String)
        End If

        Chiave1 = TxtNumDoc.Text
        If Chiave1 <> "" Then
            ' The third CSQL argument is passed only on the LIKE filters, for the partial document
            ' number and row description matches.
            SELEZ = SELEZ & " AND TM_NUMDOC LIKE " & CSQL(Chiave1, ConvSQL.STRING, True)
            Tipo_Estrazione += ", Numero Documento " + Conv(Chiave1, VariantType.String)
        End If


        Chiave1 = TxtDescrDettaglio.Text
        If Chiave1 <> "" Then
            SELEZ = SELEZ & " AND DM_DESCRI LIKE " & CSQL(Chiave1, ConvSQL.STRING, True)
            Tipo_Estrazione += ", DescrDettaglio " + Conv(Chiave1, VariantType.String)
        End If

        Chiave1 = Form.GetComboBox_Value(ComboCausale, True)
        If Chiave1 <> "" Then
            SELEZ = SELEZ & " AND TM_CAUSALE = " & CSQL(Chiave1, ConvSQL.STRING)
            Tipo_Estrazione += ", Tipo Documento " + Conv(Chiave1, VariantType.String)
        End If

        Chiave1 = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        If Chiave1 <> "" Then
            SELEZ = SELEZ & " AND (" & Chiave1 & ")"
        End If

        ' Newest first: by competence date, then by entry number for entries on the same date.
        SELEZ = SELEZ & " ORDER BY TM_DATACOMP DESC, TM_NUMERO DESC"

        Return SELEZ

    End Function

    ''' <summary>
    ''' Fills the grid according to the selected extraction type; ReloadDataSetOnly refreshes the
    ''' data of the current layout, while a full load also rebuilds columns and, if asked, the
    ''' collection manager.
    ''' </summary>
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        Dim C As New LormeTo.MovimentoContabilita
        Dim SELEZ As String

        SELEZ = ComponiSELEZ()

        GroupScheda.Visibility = Visibility.Hidden

        ' "Righe" shows single entry rows from MC_DMOV with their account description.
        If ComboBoxTipoEstr.SelectedItem = ClsB_Base.Global.Traduci("Righe") Then

            Dim R As LormeTo.MovimentiContabilita_Riga = Nothing
            Dim TA_COD As String = "MC_DMOV"

            If ReloadDataSetOnly = True Then

                Call C.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampiDetails, R, TA_COD)

            Else

                If SoloCampiDetails Is Nothing Then

                    ' ReDim with upper bound 6 gives seven slots, indices 0 to 6.
                    ReDim SoloCampiDetails(6)

                    SoloCampiDetails(0) = "DM_NUMERO"
                    SoloCampiDetails(1) = "DM_DATAREG"
                    SoloCampiDetails(2) = "DM_DATACOMP"
                    SoloCampiDetails(3) = "DM_CODPC"
                    SoloCampiDetails(4) = "PC_PIANOCONTI.PC_DESCR"
                    SoloCampiDetails(5) = "DM_IMPDARE"
                    SoloCampiDetails(6) = "DM_IMPAVERE"

                End If

                Call C.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampiDetails, LoadCollectionManager, False, R, TA_COD)

            End If

            UC_ListWiew.SetGrigliaAttiva()


        ElseIf ComboBoxTipoEstr.SelectedItem = ClsB_Base.Global.Traduci("Schede") Then


            ' "Schede" is the ledger of a single account and needs an account code; without one
            ' only a message is shown.
            If LinkTableCodPC.TxtCod.Text <> "" Then

                ' SELEZ already starts with WHERE and ends with ORDER BY, so prefixing the SELECT
                ' and join yields a full query over the rows of every entry.
                SELEZ = "SELECT * FROM MC_DMOV" & _
                        " LEFT JOIN MC_TMOV ON MC_DMOV.DM_NUMERO = MC_TMOV.TM_NUMERO " & _
                        SELEZ


                Dim Dbm As New ClsB_Base.DBMaster

                Dbm.Open("", , SELEZ, False)

                UC_ListWiew.SetControl(Dbm.DS, False, , , , , 24)

                Dbm.Close()
                Dbm = Nothing

                ' Columns are declared by hand here, since this branch loads a raw data set
                ' instead of using LoadGridWpf.
                UC_ListWiew.AddColumn("DM_NUMERO", 10, "#ID", GetType(String), True)
                UC_ListWiew.AddColumn("DM_DATAREG", 90, "Data Reg.", GetType(Date), True)
                UC_ListWiew.AddColumn("DM_DATACOMP", 90, "Data Comp.", GetType(Date), True)
                UC_ListWiew.AddColumn("TM_TIPOPROT", 30, "Serie", GetType(String), True)
                UC_ListWiew.AddColumn("TM_NUMPROT", 70, "N.Prot.", GetType(Long), True)
                UC_ListWiew.AddColumn("TM_DATAPROT", 100, "Data Prot.", GetType(Date), True)
                UC_ListWiew.AddColumn("DM_TIPODOC", 30, "Serie", GetType(String), True)
                UC_ListWiew.AddColumn("DM_NUMDOC", 70, "Num.Doc.", GetType(Long), True)
                UC_ListWiew.AddColumn("DM_DATADOC", 80, "Data Doc.", GetType(Date), True)
                UC_ListWiew.AddColumn("TM_CAUSALE", 40, "Causale", GetType(String), True)
                UC_ListWiew.AddColumn("DM_DESCRI", 70, "Descrizione Riga", GetType(String), True)
                UC_ListWiew.AddColumn("DM_CONTROP", 90, "Contropartita", GetType(String), True)
                UC_ListWiew.AddColumn("DM_IMPDARE", 90, "Dare", GetType(Double), True, , , , "{0:n2}")
                UC_ListWiew.AddColumn("DM_IMPAVERE", 90, "Avere", GetType(Double), True, , , , "{0:n2}")

                ' Totals are computed from the rows now bound to the grid, so they reflect the
                ' filters just applied.
                Call ValorizzaDareAvere()

                Dim TROVATO_PRIMA As Boolean = False
                Dim SL As String = ""

                ' First check: rows of this account registered inside the period but with a
                ' competence date outside it.
                SL = "SELECT * FROM MC_DMOV "
                SL = SL & " WHERE DM_DATAREG BETWEEN " & CSQL(Conv(DateTimeDaDataDoc.DateValue, VariantType.Date), ConvSQL.DATE)
                SL = SL & " AND " & CSQL(Conv(DateTimeADataDoc.DateValue, VariantType.Date), ConvSQL.DATE)
                SL = SL & " AND (DM_DATACOMP < " & CSQL(Conv(DateTimeDaDataDoc.DateValue, VariantType.Date), ConvSQL.DATE)
                SL = SL & " OR DM_DATACOMP > " & CSQL(Conv(DateTimeADataDoc.DateValue, VariantType.Date), ConvSQL.DATE) & ") "

                ' Filtro sul codice PC
                SL = SL & " AND DM_CODPC = " & CSQL(LinkTableCodPC.TxtCod.Text, ConvSQL.STRING)

                Dim Dbr As New ClsB_Base.DBReader

                Dbr.Open("", , SL)

                If Dbr.Read = True Then TROVATO_PRIMA = True

                Dbr.Close()
                Dbr = Nothing

                ' Verifica delle date di registrazione

                Dim TROVATO_DOPO As Boolean = False
                Dim DDR As Date = CDate(Conv(DateTimeDaDataDoc.DateValue, VariantType.Date))
                Dim ADR As Date = CDate(Conv(DateTimeADataDoc.DateValue, VariantType.Date))

                ' Second check: rows with competence inside the period but registered outside it;
                ' their registration dates widen the suggested period held in DDR and ADR.
                SL = "SELECT * FROM MC_DMOV "

                SL = SL & " WHERE DM_DATACOMP BETWEEN " & CSQL(Conv(DateTimeDaDataDoc.DateValue, VariantType.Date), ConvSQL.DATE)
                SL = SL & " AND " & CSQL(Conv(DateTimeADataDoc.DateValue, VariantType.Date), ConvSQL.DATE)
                SL = SL & " AND (DM_DATAREG < " & CSQL(Conv(DateTimeDaDataDoc.DateValue, VariantType.Date), ConvSQL.DATE)
                SL = SL & " OR DM_DATAREG > " & CSQL(Conv(DateTimeADataDoc.DateValue, VariantType.Date), ConvSQL.DATE) & ") "

                SL = SL & " AND DM_CODPC = " & CSQL(LinkTableCodPC.TxtCod.Text, ConvSQL.STRING)

                Dbr = New ClsB_Base.DBReader

                Dbr.Open("", , SL)

                Do While Dbr.Read = True
                    TROVATO_DOPO = True

                    Dim XR As Date = CDate(Conv(Dbr.FieldValue("DM_DATAREG"), VariantType.Date))

                    ' Example: for a period from 01/01 to 31/12, a row with competence 20/12
                    ' registered on 10/01 of the next year moves ADR to that 10/01.
                    If XR < DDR Then DDR = XR
                    If XR > ADR Then ADR = XR
                Loop

                Dbr.Close()
                Dbr = Nothing

                ' Avvisa
                If TROVATO_DOPO = True Or TROVATO_PRIMA = True Then

                    Dim M As String = [Global].Traduci("Attenzione !!") & vbNewLine

                    If TROVATO_PRIMA = True Then
                        M += [Global].Traduci("Sono presenti movimenti con data di competenza fuori del periodo prescelto.") & vbNewLine
                    End If

                    If TROVATO_DOPO = True Then

                        M += [Global].Traduci("Ci sono altri movimenti con data di competenza nel periodo prescelto ma con data registrazione diversa.") & vbNewLine
                        M += [Global].Traduci("Per avere vedere anche gli altri movimenti presenti sul bilancio, impostare il periodo di selezione ") & Conv(DDR, VariantType.String) & " - " & Conv(ADR, VariantType.String) & vbNewLine

                    End If

                    M += [Global].Traduci("Questo comporta che il saldo riportato sia diverso da quanto presente a bilancio.")

                    GlobalF35.Wpf_MessageBox(M)

                End If

            Else
                GlobalF35.Wpf_MessageBox("Il conto deve essere indicato")
            End If

            UC_ListWiew.SetGrigliaAttiva()

        ElseIf ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Bilancio") Then

            ' Estrae
            If Conv(TxtNumDoc.Text, VariantType.String) <> "" Or Form.GetComboBox_Value(ComboCausale, True) <> "" Or Conv(SuperTextComandoSQL.TextBase, VariantType.String) <> "" Then

                Call GlobalF35.Wpf_MessageBox("Il bilancio considera sempre tutti i movimenti del periodo e non tiene conto dei filtri aggiuntivi richiesti oltre alle date")

            End If

            Call AlriNo.MovContBilancio_Estrai_Wpf(UC_ListWiew, DateTimeDaDataDoc.DateValue, DateTimeADataDoc.DateValue)

            UC_ListWiew.SetGrigliaAttiva()

        Else

            ' Default "Movimenti" view: one line per entry header, using the SoloCampi columns.
            If ReloadDataSetOnly = True Then
                Call C.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampi, , )
            Else
                Call C.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampi, LoadCollectionManager)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Sums the Dare and Avere columns over every row shown in the grid and fills the ledger totals
    ''' with two decimals.
    ''' </summary>
    Public Sub ValorizzaDareAvere()

        Dim ImportoTotDare As Double = 0
        Dim ImportoTotAvere As Double = 0
        Dim I As Double

        Try

            For Each DRV As System.Data.DataRowView In UC_ListWiew.ListView1.Items

                Dim ImportoDare As Double
                Dim ImportoAvere As Double

                Call Form.DoEvents()

                ImportoDare = CDbl([Global].Conv(DRV.Item("DM_IMPDARE"), VariantType.Double))
                ImportoAvere = CDbl([Global].Conv(DRV.Item("DM_IMPAVERE"), VariantType.Double))

                ImportoTotDare += ImportoDare
                ImportoTotAvere += ImportoAvere

            Next

            LabelTotDare.Text = String.Format("{0:n2}", ImportoTotDare)

            LabelTotAvere.Text = String.Format("{0:n2}", ImportoTotAvere)

            ' A positive balance is shown in green; otherwise its absolute value is shown in red,
            ' for example Dare 150 and Avere 200 give 50.00 in red, and a zero balance also takes
            ' the red branch.
            I = ImportoTotDare - ImportoTotAvere

            If I > 0 Then
                LabelSaldo.Foreground = Brushes.Green
            Else
                I = I * -1
                LabelSaldo.Foreground = Brushes.Red
            End If

            LabelSaldo.Text = String.Format("{0:n2}", I)

            ' The totals group becomes visible only after the totals are filled; FGo hides it
            ' again on every load.
            GroupScheda.Visibility = Visibility.Visible

        Catch ex As Exception

        End Try

    End Sub

    Private Sub ComboBoxTipoEstr_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged

        Dim VRB As String

        VRB = ComboBoxTipoEstr.SelectedItem

        ' Only "Righe" and "Schede" work on entry rows, so only they show the account and row
        ' description filters.
        If VRB = [Global].Traduci("Righe") OrElse VRB = [Global].Traduci("Schede") Then
            PanelDettaglio.Visibility = Visibility.Visible

        Else
            ' Clearing the hidden filters keeps ComponiSELEZ from adding DM_CODPC or DM_DESCRI
            ' conditions that the user can no longer see.
            LinkTableCodPC.TxtCod.Text = ""
            TxtDescrDettaglio.Text = ""
            PanelDettaglio.Visibility = Visibility.Hidden
        End If

    End Sub
End Class
