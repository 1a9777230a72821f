Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor

Partial Public Class CrmContactWindow

    ''' <summary>
    ''' Column list handed to both grid loaders in FGo, so the list view shows only these fields,
    ''' including the customer name taken from the joined AN_ANAG table.
    ''' </summary>
    Dim SoloCampi() As String = {"CRM_CODCLI", "AN_ANAG.AN_RAGSOC", "CRM_DATAORA_IN", "CRM_DATAORA_FIN", "CRM_STATO", "CRM_DIPENDENTE", "CRM_NOMECONTATTO"}

    Public DataNew As Date
    Public OraNew As String

    ''' <summary>
    ''' Reset to the default key when the window loads and again at the start of every search in
    ''' FGo.
    ''' </summary>
    Private ContattiKey As CRM_Lavorazioni_Chiave

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The selection panel stays hidden until the Loaded handler has set up the combos, link
        ' tables and dates, and then makes it visible.
        UC_MenuBar.Loading_HideControls()

        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub CRM33_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded


        GlobalF35.SetWindow(Me, "Gestione Ticket Riparazioni", True, True)

        '----------------------------------------------------------
        'VERIFICA IL CODICE DI IDENTIFICAZIONE
        '----------------------------------------------------------
        VerificaCodiceIdentificazione(False)


        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager, Nothing, "")
        ' The handlers are attached in Loaded rather than in the constructor, after the menu bar
        ' has been set up as a manager bar.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        Gea.SetComboBox_CRM_TIPOLAVORAZIONI(ComboTipoContCRM)

        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)
        ALRINO.SetLinkTables(LinkTableArt, GEA_SetLinkTable.Magaz, "", "", True, True, False)

        Gea.SetComboBox_StatoOrdine(ComboStato)

        '----------------------------------------------------------------
        'SETTO LE DATE DI RICERCA SUGLI ORDINI
        '----------------------------------------------------------------
        DateTimeDaDataOrdine.DateValue = Conv("01/01/" & Year(Now) - 1, VariantType.Date, "")
        DateTimeADataOrdine.DateValue = Conv(UltimoDelMese(Month(Now), Year(Now)), VariantType.Date, "")

        '----------------------------------------------------------------
        'COMBO BOX DIPENDENTE
        '----------------------------------------------------------------
        Gea.SetComboBox_Dipendente(ComboDipendente)


        '----------------------------------------------------------------
        'PER DEFAULT SONO SU DA CONTATTARE
        '----------------------------------------------------------------
        RBDaCont.IsChecked = True
        ContattiKey = ContattiKey.GetKeyDefaultValue

        ' The custom SQL typed here is read back through TextBase in ComponiSELEZ and added to the
        ' WHERE clause.
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.CRM_Lavorazioni, New CRM_Lavorazioni(Nothing, Nothing))

        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.Corrente, True, True, False)
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", GlobalLanguage.Corrente, True, True, False) + vbNewLine +
                    Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", GlobalLanguage.Corrente, True, True, False)
        End If

        PanelSel.Visibility = Windows.Visibility.Visible


        ' When automatic loading is off, the grid is left waiting until the user starts a search
        ' from the menu bar.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            FGo(False)      'questa è per il collection manager
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

    ''' <summary>
    ''' Each key part is read in its own Try block, so a missing or unconvertible column leaves that
    ''' part at the value it already held instead of stopping the open.
    ''' </summary>
    Function GetPKContatto(DRV As DataRowView) As CRM_Lavorazioni_Chiave
        Dim PK As New CRM_Lavorazioni_Chiave

        Try
            PK.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
            ' If reading CRM_CODCLI from the row throws, CliFor keeps the code from the customer
            ' link field set on the previous line.
            PK.CliFor = Conv(DRV("CRM_CODCLI"), VariantType.String, "")
        Catch ex As Exception

        End Try

        Try
            PK.DataOraIn = Conv(DRV("CRM_DATAORA_IN"), VariantType.Date, "")
        Catch ex As Exception

        End Try

        Return PK
    End Function

    Sub FNewRecord()

        Dim PK As New CRM_Lavorazioni_Chiave

        ' A new ticket starts from the default key. GestioneRecord then fills the customer from
        ' the link field.
        PK = PK.GetKeyDefaultValue

        GestioneRecord(PK, IsInsert:=True)


    End Sub

    Sub FOpenRecord()

        ' SelectedIndex is -1 when no row is selected, and then only a message is shown.
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As DataRowView = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If

    End Sub

    Sub LV_Selection_Click(DRV As DataRowView)

        Dim PK As New CRM_Lavorazioni_Chiave

        PK = GetPKContatto(DRV)

        GestioneRecord(PK, IsInsert:=False)

    End Sub
    Sub GestioneRecord(PK As CRM_Lavorazioni_Chiave, IsInsert As Boolean)
        If IsInsert Then
            PK.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
        End If
        ' The ticket window is modal and owned by this window. The grid is refreshed only when it
        ' closes with DialogResult True; a Nothing result counts as False in the If.
        Dim f As New RepairTicketWindow(PK, IsInsert)
        f.Owner = Me
        f.ShowDialog()

        If f.DialogResult Then
            ' ReloadDataSetOnly reloads just the data with the current filters and keeps the
            ' existing grid setup.
            FGo(False, True)
        End If
    End Sub

    Function ComponiSELEZ() As String


        ' Starting with the always-true "0 = 0" lets every filter below be appended with AND,
        ' whether or not an earlier one was added.
        Dim SELEZ As String = "WHERE 0 = 0"
        Dim wrk As String

        wrk = GetComboBox_Value(ComboTipoContCRM, True)
        If wrk <> "" Then SELEZ = SELEZ & " AND CRM_TIPORIPARAZIONE = " & CSQL(wrk, ConvSQL.Stringa, False)

        wrk = LinkTableCliFor.TxtCod.Text
        If wrk <> "" Then SELEZ = SELEZ & " AND CRM_CODCLI = " & CSQL(wrk, ConvSQL.Stringa, False)

        wrk = LinkTableArt.TxtCod.Text
        If wrk <> "" Then SELEZ = SELEZ & " AND CRM_CODART = " & CSQL(wrk, ConvSQL.Stringa, False)

        wrk = TxtNome.Text
        ' The third CSQL argument is True only for the LIKE filters on name, serial number and
        ' notes.
        If wrk <> "" Then SELEZ = SELEZ & " AND CRM_NOMECONTATTO LIKE " & CSQL(wrk, ConvSQL.Stringa, True)

        wrk = TxtMatricola.Text
        If wrk <> "" Then SELEZ = SELEZ & " AND CRM_MATRICOLA LIKE " & CSQL(wrk, ConvSQL.Stringa, True)

        wrk = ComboDipendente.Text
        If wrk <> "" Then SELEZ = SELEZ & " AND CRM_DIPENDENTE = " & CSQL(wrk, ConvSQL.Stringa, False)

        ' The date range is always applied, even when every other filter is empty.
        SELEZ = SELEZ & " AND CRM_DATAORA_IN BETWEEN " & CSQL(Conv(DateTimeDaDataOrdine.DateValue, Microsoft.VisualBasic.VariantType.Date, ""), ConvSQL.Data, False)
        ' The end date is pushed to the last second of the chosen day: 31/03 00:00 becomes 31/03
        ' 23:59:59, so tickets opened during that day are included.
        SELEZ = SELEZ & " AND " & CSQL(Conv(DateTimeADataOrdine.DateValue.AddDays(1).AddSeconds(-1), Microsoft.VisualBasic.VariantType.Date, ""), ConvSQL.Data, False)

        wrk = ComboStato.Text
        If wrk <> "" Then SELEZ = SELEZ & " AND CRM_STATO = " & CSQL(wrk, ConvSQL.Stringa, False)

        ' Checked radio buttons turn into a filter on the recontact flag: RBDaCont gives True and
        ' RBCont gives False. When neither is checked, no filter is added.
        If RBDaCont.IsChecked Then SELEZ = SELEZ & " AND CRM_RICONTATTARE = " & CSQL(True, ConvSQL.Booleano, False)
        If RBCont.IsChecked Then SELEZ = SELEZ & " AND CRM_RICONTATTARE = " & CSQL(False, ConvSQL.Booleano, False)

        wrk = Conv(TxtNote.Text, VariantType.String, "")
        If wrk <> "" Then SELEZ = SELEZ & " AND (CRM_NOTE_PRE LIKE " & CSQL(wrk, ConvSQL.Stringa, True) & " OR CRM_NOTE_POST LIKE " & CSQL(wrk, ConvSQL.Stringa, True) & ")"


        wrk = Conv(SuperTextComandoSQL.TextBase, VariantType.String, "")
        ' The custom condition is wrapped in parentheses so that an OR inside it combines only
        ' within itself and not with the filters before it.
        If wrk <> "" Then SELEZ = SELEZ & " AND (" & wrk & ")"


        SELEZ = SELEZ & " ORDER BY CRM_DATAORA_IN"

        Return SELEZ

    End Function

    Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)

        ' The key is reset before the selection is built, so each search starts from the default
        ' key.
        ContattiKey = ContattiKey.GetKeyDefaultValue

        Dim SELEZIONE As String
        Dim lavorazioni As New CRM_Lavorazioni(Nothing, Nothing)

        SELEZIONE = ComponiSELEZ()
        If SELEZIONE = "" Then Return

        ' The full load also takes the collection manager flag, while a reload after editing a
        ' ticket only refreshes the data set.
        If ReloadDataSetOnly Then
            lavorazioni.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZIONE, SoloCampi)
        Else
            lavorazioni.LoadGridWpf(UC_ListWiew, SELEZIONE, SoloCampi, LoadCollectionManager)
        End If


    End Sub

End Class
