Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports System.Windows
Imports System.Windows.Controls

Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.DBFunct

''' <summary>
''' Shows a filterable list of CRM contacts for one window and opens the chosen one for viewing,
''' editing or insertion. On load it wires the menu bar and list events, fills the filter controls
''' with defaults, and then either loads the grid at once or leaves it waiting. Each load or refresh
''' goes through FGo, which builds a WHERE and ORDER BY string from the filter controls in
''' ComponiSELEZ and passes it to CRM_Contatti's grid loader. The selected grid row becomes a
''' CRM_Contatti_Chiave built from its code, contact name, date and time columns. The Gestione menu
''' actions and the detail window use that key, and a confirmed change triggers a grid refresh.
''' </summary>
Public Class ContactsWindow

    ''' <summary>
    ''' Columns passed to the grid loader on every load; the company name is read from AN_ANAG, so
    ''' the query behind the grid must expose that table.
    ''' </summary>
    Dim SoloCampi() As String = New String() {"CRM_CODCLI", "AN_ANAG.AN_RAGSOC", "CRM_DATA", "CRM_ORA", "CRM_DIPENDENTE", "CRM_NOMECONTATTO"}

    Public DataNew As Date
    Public OraNew As String

    ''' <summary>
    ''' Reset to the default key on load and again at the start of every FGo.
    ''' </summary>
    Private ContattiKey As CRM_Contatti_Chiave

    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        ' The filter panel stays hidden until the Loaded handler has filled its controls, and is
        ' shown again near the end of that handler.
        PanelSel.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Al caricamento della pagina form
    '''</summary>
    Private Sub CRM31_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Gestione Contatti", True, True)
        Call GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        Call UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Manager)
        ' The menu bar and list raise events; these handlers route New, Open, Go and row clicks
        ' back into this window.
        AddHandler UC_MenuBar.FGo, AddressOf Me.FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf Me.FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf Me.FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        LormeTo.Gea.SetComboBox_CRM_TIPOCONTATTO(ComboTipoContCRM)

        GarroNor.ALRINO.SetLinkTables(LinkTableCliFor, LormeTo.GEA_SetLinkTable.Anag, "Cliente")

        ' The default range begins on 1 January of the previous year: if the current year is Y,
        ' the start is 01/01/(Y-1).
        DateTimeDaDataOrdine.DateValue = Conv("01/01/" & Year(Now()) - 1, VariantType.Date)
        ' The range ends on the last day of the current month, so the newest contacts of this
        ' month are included.
        DateTimeADataOrdine.DateValue = Conv(UltimoDelMese(Month(Now()), Year(Now())), VariantType.Date)

        RBTutti.IsChecked = True

        '--ComboDipendente
        LormeTo.Gea.SetComboBox_Dipendente(ComboDipendente)

        ContattiKey = ContattiKey.GetKeyDefaultValue()

        Call SuperTextComandoSQL.SetControl(ClsB_BaseUC.UCWPF_SuperText.TypeOfText.ComandoSQL, "", , New CRM_Contatti(Nothing, Nothing))

        Call CreaBarraMenu()

        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") & ControlChars.CrLf & _
                Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If

        PanelSel.Visibility = Visibility.Visible
        ' When automatic loading is off, the grid shows a waiting state until the user presses Go.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then '--se true carica subito l'elenco senza che mi debba chiedere quale assortimento inserire
            Call FGo(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

    ''' <summary>
    ''' Creazione barra specifica tendina menu
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim MenuItem_Prodotti As MenuItem = Wpf_SetMenuItem("Gestione", Nothing, "")
        ' Each menu entry acts on the row currently selected in the list and does nothing else
        ' when no row is selected.
        MenuItem_Prodotti.Items.Add(Wpf_SetMenuItem("Sposta Appuntamento", New RoutedEventHandler(Sub()
                                                                                                       Call Me.SpostaAppuntamento()
                                                                                                   End Sub)))
        MenuItem_Prodotti.Items.Add(Wpf_SetMenuItem("Esporta su Calendario di Windows", New RoutedEventHandler(Sub()
                                                                                                                   Call Me.InserisciCalendario()
                                                                                                               End Sub), "Calendar.png"))
        MenuItem_Prodotti.Items.Add(Wpf_SetMenuItem("Manda Invito", New RoutedEventHandler(Sub()
                                                                                               Call Me.MandaInvito()
                                                                                           End Sub)))
        UC_MenuBar.AddMenu(MenuItem_Prodotti)

    End Sub

    Public Sub SpostaAppuntamento()
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then

            Dim Row As System.Data.DataRowView

            Row = UC_ListWiew.ListView1.SelectedItem

            ' Rebuilds the full key from the four grid columns. The record is changed only if that
            ' key still finds it, as checked by Exist.
            Dim bb As New CRM_Contatti(New CRM_Contatti_Chiave With {.CliFor = Conv(Row.Item("CRM_CODCLI"), VariantType.String), _
                                                                     .NomeContatto = Conv(Row.Item("CRM_NOMECONTATTO"), VariantType.String), _
                                                                     .Data = Conv(Row.Item("CRM_DATA"), VariantType.Date), _
                                                                     .Ora = Conv(Row.Item("CRM_ORA"), VariantType.String)}, Nothing)
            If (bb.Exist = True) Then
                Dim B As New DateTimeEntryWindow
                ' ShowDialog returns a nullable Boolean, so a cancelled or closed dialog skips the
                ' move.
                If B.ShowDialog() Then
                    If (bb.SpostaAppuntamento(Conv(B.DataApp, VariantType.Date), Conv(B.OraApp, VariantType.String)) = False) Then
                        Call Messaggio("Operazione fallita")
                    Else
                        ' After a successful move the grid is reloaded with the current filters,
                        ' so the new date and time appear.
                        Call FGo(False)
                    End If
                Else
                    'no carica nulla.
                End If
            End If

        Else
            Messaggio("Selezionare la riga da gestire")
        End If
    End Sub

    Public Sub MandaInvito()
        Dim Msg As String = "Si sta per inviare un invito allo stakeholder senza tenere traccia sul proprio Calendario" & ControlChars.NewLine
        Msg = Msg & "Per ottimizzare la funzione è preferibile eseguire 'Inserisci in Agenda (Calendario)'" & ControlChars.NewLine
        Msg = Msg & "Successivamente potrà essere mandato l'invito direttamente dal proprio Calendario anche ad altri contatti" & ControlChars.NewLine
        Msg = Msg & "Si vuole procedere ?"
        ' The "E" export is sent only after the user answers Yes. InserisciCalendario sends "I"
        ' without asking.
        If Wpf_MessageBox(Msg, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = System.Windows.Forms.DialogResult.Yes Then
            InviaFileICS("E")
        End If
    End Sub

    Public Sub InserisciCalendario()
        InviaFileICS("I")
    End Sub

    Public Sub InviaFileICS(ByVal IntEst As String)

        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then

            Dim Row As System.Data.DataRowView
            Row = UC_ListWiew.ListView1.SelectedItem

            Dim bb As New CRM_Contatti(New CRM_Contatti_Chiave With {.CliFor = Conv(Row.Item("CRM_CODCLI"), VariantType.String), _
                                                                     .NomeContatto = Conv(Row.Item("CRM_NOMECONTATTO"), VariantType.String), _
                                                                     .Data = Conv(Row.Item("CRM_DATA"), VariantType.Date), _
                                                                     .Ora = Conv(Row.Item("CRM_ORA"), VariantType.String)}, Nothing)
            ' If no record matches the row's key, nothing is exported and no message is shown.
            If (bb.Exist = True) Then
                bb.InserisciSuCalendario(IntEst)
            End If

        Else
            Messaggio("Selezionare la riga da gestire")
        End If
    End Sub

    ''' <summary>
    ''' Each field is read in its own Try block. When a column cannot be read, the field keeps its
    ''' earlier value rather than failing the whole key.
    ''' </summary>
    Public Function GetPKContatto(ByVal DRV As System.Data.DataRowView) As CRM_Contatti_Chiave

        Dim K As New CRM_Contatti_Chiave
        Try
            ' The link-table code is assigned first and stays only if reading CRM_CODCLI from the
            ' row throws.
            K.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)
            K.CliFor = Conv(DRV.Item("CRM_CODCLI"), VariantType.String)
        Catch ex As Exception
        End Try
        Try
            K.NomeContatto = Conv(TxtNote, VariantType.String)
            K.NomeContatto = Conv(DRV.Item("CRM_NOMECONTATTO"), VariantType.String)
        Catch ex As Exception
        End Try
        Try : K.Data = Conv(DRV.Item("CRM_DATA"), VariantType.Date) : Catch ex As Exception : End Try
        Try : K.Ora = Conv(DRV.Item("CRM_ORA"), VariantType.String) : Catch ex As Exception : End Try
        Return K

    End Function

    Public Sub FNewRecord()
        Dim K As New CRM_Contatti_Chiave
        ' Starts from the default key. GestioneRecord then fills the customer and contact name
        ' from the current filter boxes.
        K = K.GetKeyDefaultValue
        GestioneRecord(K, True)
    End Sub

    Public Sub FOpenRecord()
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim Row As System.Data.DataRowView = UC_ListWiew.ListView1.SelectedItem
            Call LV_Selection_Click(Row)
        Else
            Messaggio("Selezionare la riga da gestire")
        End If
    End Sub

    ''' <summary>
    ''' Caricamento del dettaglio Contatto dalla riga selezionata lista di tutti i Contatti.
    ''' </summary>
    Public Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)
        Dim K As New CRM_Contatti_Chiave
        K = GetPKContatto(DRV)
        Me.GestioneRecord(K, False)
    End Sub

    Public Sub GestioneRecord(ByVal PK As CRM_Contatti_Chiave, ByVal IsInsert As Boolean)

        ' For an insert, the new record is pre-filled with whatever customer code and name are
        ' typed in the filters. A blank filter gives a blank field.
        If IsInsert Then 'è un inserimento
            PK.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)
            PK.NomeContatto = Conv(TxtNome.Text, VariantType.String)
        End If

        Dim FormGes As New ContactWindow(PK, IsInsert)

        FormGes.Owner = Me
        ' The detail window is modal and owned by this list, so the list cannot change while it is
        ' open.
        FormGes.ShowDialog()
        If FormGes.DialogResult Then
            ' Only a True result refreshes, and the refresh reloads just the data set with the
            ' current filter string.
            FGo(False, True)
        End If

    End Sub

    Public Function ComponiSELEZ() As String
        Dim SQL As String

        ' The constant-true condition lets every filter below be appended uniformly as " AND ...",
        ' even when no earlier filter applied.
        SQL = "WHERE 0 = 0"

        Dim sVal As String

        sVal = ClsB_Base.Form.GetComboBox_Value(ComboTipoContCRM, True)
        ' An empty combo value means no filter on contact type. The same empty-means-skip rule
        ' holds for the other text filters.
        If (sVal = "") = False Then
            SQL = SQL & " AND CRM_TIPOCONT = " & CSQL(sVal)
        End If

        sVal = LinkTableCliFor.TxtCod.Text
        If (sVal = "") = False Then
            SQL = SQL & " AND CRM_CODCLI = " & CSQL(sVal)
        End If

        sVal = TxtNome.Text
        If (sVal = "") = False Then
            SQL = SQL & " AND CRM_NOMECONTATTO LIKE " & CSQL(sVal, , True)
        End If

        sVal = ComboDipendente.Text
        If (sVal = "") = False Then
            SQL = SQL & " AND CRM_DIPENDENTE = " & CSQL(sVal)
        End If

        ' The date range is always applied, unlike the optional filters, so no selection returns
        ' contacts outside it.
        SQL = SQL & " AND CRM_DATA BETWEEN " & CSQL(Conv(DateTimeDaDataOrdine.DateValue, VariantType.Date), 3)
        ' Adding 23 hours to the end date admits contacts on that last day up to 23:00. An end of
        ' the 31st includes a contact on the 31st at 10:00.
        SQL = SQL & " AND " & CSQL(Conv(DateTimeADataOrdine.DateValue.AddHours(23), VariantType.Date), 3)

        ' When the "all" option is checked, neither recontact condition is added, so both values
        ' are listed.
        If RBDaCont.IsChecked Then
            SQL = SQL & " AND CRM_RICONTATTARE = " & CSQL(True, 2)
        End If
        If RBCont.IsChecked Then
            SQL = SQL & " AND CRM_RICONTATTARE = " & CSQL(False, 2)
        End If

        sVal = Conv(TxtNote.Text, VariantType.String)
        If (sVal = "") = False Then
            ' The three note and location LIKE tests are joined with OR inside one parenthesised
            ' group, so a match in any of them satisfies a single AND term.
            SQL = SQL & " AND (CRM_SEDE LIKE " & CSQL(sVal, , True)

            SQL = SQL & " OR CRM_NOTE_PRE LIKE " & CSQL(sVal, , True)

            SQL = SQL & " OR CRM_NOTE_POST LIKE " & CSQL(sVal, , True) & ")"
        End If

        sVal = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        If (sVal = "") = False Then
            ' The user's SQL text is inserted verbatim inside parentheses, so an OR within it
            ' stays bound to this one condition.
            SQL = SQL & " AND (" & sVal & ")"
        End If

        ' The returned string carries both the WHERE clause and the ordering by contact date, and
        ' FGo uses it as is.
        SQL = SQL & " ORDER BY CRM_DATA"

        Return SQL

    End Function

    ''' <summary>
    ''' Caricamento tutti i contatti.
    ''' </summary>
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        ' The key is reset before each load, so no earlier selection is carried into the new
        ' result.
        ContattiKey = ContattiKey.GetKeyDefaultValue

        Dim SELECT_COMMAND_BYSELECTFILERECORD As String = ComponiSELEZ()
        If SELECT_COMMAND_BYSELECTFILERECORD = "" Then Exit Sub

        Dim TB As New CRM_Contatti(Nothing, Nothing)
        If ReloadDataSetOnly Then
            ' A refresh after editing reloads only the data set. A full load also takes the
            ' collection-manager flag and rebuilds the grid.
            TB.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELECT_COMMAND_BYSELECTFILERECORD, SoloCampi, Nothing, "")
        Else
            TB.LoadGridWpf(UC_ListWiew, SELECT_COMMAND_BYSELECTFILERECORD, SoloCampi, LoadCollectionManager, False, Nothing, "")
        End If

    End Sub

End Class
