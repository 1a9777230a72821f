Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Form
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor

''' <summary>
''' Lists CRM assistance tickets filtered by the selection panel and opens a detail window for new
''' or selected tickets. The Loaded handler wires the menu bar and list events, fills combos and
''' link tables, and sets a default date range. It then either loads the grid through FGo or leaves
''' it waiting. FGo turns the filters into a WHERE/ORDER BY string via ComponiSELEZ and hands it to
''' a CRM_Assistenze manager that fills UC_ListWiew. Opening a row builds its key with
''' GetPKContatto, GestioneRecord shows ServiceTicketWindow modally, and the grid's data is reloaded
''' when the dialog returns True.
''' </summary>
Public Class CrmTicketWindow

    ''' <summary>
    ''' Columns passed to every grid load in FGo, restricting what the list shows.
    ''' </summary>
    Dim SoloCampi() As String = {"CRM_CODCLI", "AN_ANAG.AN_RAGSOC", "CRM_DATAORA_IN", "CRM_DATAORA_FIN", "CRM_DIPENDENTE", "CRM_NOMECONTATTO"}
    ''' <summary>
    ''' Must be set before the window loads: Loaded copies it into the customer filter, so it
    ''' narrows ComponiSELEZ and pre-fills the customer of new tickets.
    ''' </summary>
    Public Input_CodCli As String = ""

    ''' <summary>
    ''' Reset to its default at the start of each FGo and passed to the manager that loads the grid.
    ''' </summary>
    Dim ContattiKey As CRM_Assistenze_Chiave

    Sub New()
        ' Chiamata richiesta da progettazione
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        UC_MenuBar.Loading_HideControls()

        ' Kept hidden until Loaded has configured every filter control, then shown again there.
        PanelSel.Visibility = Visibility.Hidden
    End Sub

    Private Sub CRM32_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Call GlobalF35.SetWindow(Me, "Gestione Ticket Chiamate e Servizio Assistenza", True, True)
        Call GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager, Nothing, "")

        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord

        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        '*----- Setto Combo box e link table su SELEZIONE -----

        Call Gea.SetComboBox_CRM_TIPOCONTATTO((ComboTipoContCRM))

        Call ALRINO.SetLinkTables((LinkTableCliFor),
                              LormeTo.GEA_SetLinkTable.Anag,
                              "Cliente", "", True, True, False)

        ' Assigned after SetLinkTables so the link table is already configured when it receives
        ' the code.
        LinkTableCliFor.TxtCod.Text = Input_CodCli

        Call ALRINO.SetLinkTables((LinkTableArt),
                              LormeTo.GEA_SetLinkTable.Magaz,
                              "", "", True, True, False)

        ' Year(Now) - 1 is computed before the & concatenation, so a current year Y yields
        ' 01/01/(Y-1) as the start date.
        DateTimeDaDataOrdine.DateValue = CDate(Conv("01/01/" & Year(Now) - 1, VariantType.Date, ""))
        ' The end date is the last day of the current month; ComponiSELEZ extends it to that day's
        ' final second.
        DateTimeADataOrdine.DateValue = CDate(Conv(UltimoDelMese(Month(Now), Year(Now)), VariantType.Date, ""))
        RBTutti.IsChecked = True

        Gea.SetComboBox_Dipendente(ComboDipendente)

        ContattiKey = ContattiKey.GetKeyDefaultValue


        ' Whatever text is entered here is appended as an extra condition by ComponiSELEZ.
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.Nessuno,
                                       New CRM_Assistenze(Nothing, Nothing))

        If GetGBL_MSG_TOOLTIP_SHOW Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.FormAutoTraduz, True, True, False)

            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", GlobalLanguage.FormAutoTraduz, True, True, False) & vbNewLine &
                Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", GlobalLanguage.FormAutoTraduz, True, True, False)

        End If
        PanelSel.Visibility = Visibility.Visible

        ' False for LoadCollectionManager, so the automatic first load skips the collection
        ' manager.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            Call FGo(False)
        Else
            Call UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

    Function GetPKContatto(ByVal DRV As DataRowView) As CRM_Assistenze_Chiave

        ' Each key field is read in its own Try, so a missing or unconvertible column leaves only
        ' that field unset and errors are swallowed.
        GetPKContatto = Nothing

        Try
            ' The filter's customer code is a fallback: it survives only if reading CRM_CODCLI
            ' from the row throws.
            GetPKContatto.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
            GetPKContatto.CliFor = Conv(DRV("CRM_CODCLI"), VariantType.String, "")
        Catch ex As Exception

        End Try

        Try
            GetPKContatto.DataOraIn = Conv(DRV("CRM_DATAORA_IN"), VariantType.Date, "")
        Catch ex As Exception

        End Try

    End Function

    Sub FNewRecord()
        Dim PK As New CRM_Assistenze_Chiave
        ' GestioneRecord will overwrite CliFor with the current customer filter, because IsInsert
        ' is True.
        PK = PK.GetKeyDefaultValue
        Call GestioneRecord(PK, True)
    End Sub

    Sub FOpenRecord()

        ' SelectedIndex is -1 when nothing is selected, which shows a message instead of opening a
        ' record.
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As DataRowView = UC_ListWiew.ListView1.SelectedItem
            Call LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If

    End Sub

    Sub LV_Selection_Click(ByVal DRV As DataRowView)
        Dim PK As New CRM_Assistenze_Chiave
        PK = GetPKContatto(DRV)
        Call GestioneRecord(PK, False)
    End Sub

    Sub GestioneRecord(ByVal PK As CRM_Assistenze_Chiave, ByVal IsInsert As Boolean)
        If IsInsert = True Then
            ' New tickets inherit the customer currently typed in the filter, empty if none.
            PK.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
        End If

        Dim WndDet As New ServiceTicketWindow(PK, IsInsert)
        WndDet.Owner = Me
        WndDet.ShowDialog()

        ' After a confirmed dialog only the data set is reloaded, using the current filters.
        If WndDet.DialogResult = True Then
            Call FGo(False, True)
        End If
    End Sub

    Public Function ComponiSELEZ() As String
        ' Starting with an always-true condition lets every filter below append " AND ..." without
        ' checking whether it is the first.
        Dim Str As String = "WHERE 0 = 0"

        '-- Gestione Tipo Contatto.
        Dim CRM_TIPOASS As String = Form.GetComboBox_Value(ComboTipoContCRM, True)
        If CRM_TIPOASS <> "" Then
            Str = Str & " AND CRM_TIPOASS = " & CSQL(CRM_TIPOASS, ConvSQL.Stringa, False)
        End If

        '-- Gestione Cliente.
        Dim CLIENTE As String = LinkTableCliFor.TxtCod.Text
        If CLIENTE <> "" Then
            Str = Str & " AND CRM_CODCLI = " & CSQL(CLIENTE, ConvSQL.Stringa, False)
        End If

        '-- Gestione Articolo.
        Dim CODICE As String = LinkTableArt.TxtCod.Text
        If CODICE <> "" Then
            Str = Str & " AND CRM_CODART = " & CSQL(CODICE, ConvSQL.Stringa, False)
        End If

        '-- Gestione Nome Contatto.
        Dim NOME As String = TxtNome.Text
        If NOME <> "" Then
            ' The True flag is used only for LIKE operands here and for the notes below; exact
            ' matches pass False.
            Str = Str & " AND CRM_NOMECONTATTO LIKE " & CSQL(NOME, ConvSQL.Stringa, True)
        End If

        '-- Gestione Matricola Contatto.
        Dim MATRICOLA As String = TxtMatricola.Text
        If MATRICOLA <> "" Then
            Str = Str & " AND CRM_MATRICOLA LIKE " & CSQL(MATRICOLA, ConvSQL.Stringa, True)
        End If

        '-- Gestione Responsabile.
        Dim RESPONSIBILE As String = ComboDipendente.Text
        If RESPONSIBILE <> "" Then
            Str = Str & " AND CRM_DIPENDENTE = " & CSQL(RESPONSIBILE, ConvSQL.Stringa, False)
        End If

        '-- Gestione Intervallo Date.
        Str = Str & " AND CRM_DATAORA_IN BETWEEN " & CSQL(Conv(DateTimeDaDataOrdine.DateValue, VariantType.Date, ""), ConvSQL.Data, False)
        ' The end date plus one day minus one second gives 23:59:59 of that day, so tickets opened
        ' on the last day are included.
        Str = Str & " AND " & CSQL(Conv(DateTimeADataOrdine.DateValue.AddDays(1).AddSeconds(-1), VariantType.Date, ""), ConvSQL.Data, False)

        '-- Gestione Ricontattare e Da Ricontattare.
        If RBDaCont.IsChecked = True Then
            Str = Str & " AND CRM_RICONTATTARE = " & CSQL(True, ConvSQL.Booleano, False)
        End If

        If RBCont.IsChecked = True Then
            Str = Str & " AND CRM_RICONTATTARE = " & CSQL(False, ConvSQL.Booleano, False)
        End If

        '-- Gestione Note.
        CRM_TIPOASS = Conv(TxtNote.Text, VariantType.String, "")
        If CRM_TIPOASS <> "" Then
            Str = Str & " AND (CRM_NOTE_PRE LIKE " & CSQL(CRM_TIPOASS, ConvSQL.Stringa, True)
            Str = Str & " OR CRM_NOTE_POST LIKE " & CSQL(CRM_TIPOASS, ConvSQL.Stringa, True) & ")"
        End If

        '-- Gestione Selezione Avanzata.
        CRM_TIPOASS = Conv(SuperTextComandoSQL.TextBase, VariantType.String, "")
        If CRM_TIPOASS <> "" Then
            ' Parentheses keep an OR inside the custom command from escaping the preceding AND
            ' conditions.
            Str = Str & " AND (" & CRM_TIPOASS & ")"
        End If

        ' The returned string includes the ordering, so callers receive the whole WHERE ... ORDER
        ' BY tail.
        Str = Str & " ORDER BY CRM_DATAORA_IN"

        Return Str

    End Function

    Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True,
                Optional ByVal ReloadDataSetOnly As Boolean = False)

        ' The key is reset on every load, so a manager never starts from a key left by an earlier
        ' call.
        ContattiKey = ContattiKey.GetKeyDefaultValue

        Dim Str As String = ComponiSELEZ()
        If Str = "" Then Exit Sub

        Dim Mng1 As New CRM_Assistenze(ContattiKey)

        ' ReloadDataSetOnly is used after the detail dialog to refresh rows without the full grid
        ' setup done by LoadGridWpf.
        If ReloadDataSetOnly = True Then
            Call Mng1.LoadGridWpf_ReloadDataSet(UC_ListWiew, Str, SoloCampi)
        Else
            Call Mng1.LoadGridWpf(UC_ListWiew, Str, SoloCampi, LoadCollectionManager)
        End If

    End Sub

End Class
