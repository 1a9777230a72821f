Imports System.Windows.Markup
Imports System.Windows.Input
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi


''' <summary>
''' Shows a vehicle list grid filtered by plate, chassis, brand, type, customer, collaborator,
''' deadline dates and free SQL, and lets the user open, create or export vehicles or send revision
''' reminders. The Loaded handler fills the filter controls, wires menu-bar events and either loads
''' the grid or leaves it waiting. ComponiSELEZ turns the current filter state into one WHERE…ORDER
''' BY string, which FGo, EsportaXML and the grid reload after an edit all use. Row selection leads
''' through LV_SelectionChanged to GestioneRecord, which opens VehicleForm modally and refreshes the
''' grid on a True result. The three reminder menu items all call InvioScadRev with a code that
''' picks printed letters, email or SMS.
''' </summary>
Public Class VehicleListWindow
    Dim TextOut = Nothing


    '*****************************************************************
    '*
    '*****************************************************************
    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        UC_MenuBar.Loading_HideControls()

    End Sub

    Private Sub MAGA19_WPF_Closed(sender As System.Object, e As System.EventArgs) Handles Me.Closed

    End Sub


    Private Sub MAGA19_WPF_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

    End Sub

    '*****************************************************************
    '*
    '*****************************************************************
    Private Sub MAGA19_WPF_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Elenco Veicoli", True, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager, Nothing, "")
        ' The menu "go" button reloads with the collection manager, unlike the automatic first
        ' load below, which passes False.
        AddHandler UC_MenuBar.FGo, Sub() FGo(True, False)
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        ' Clicking a grid row goes straight to the editor through LV_SelectionChanged, the same
        ' path FOpenRecord uses.
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_SelectionChanged

        ' These combos, the customer link table and the collaborator combo are read back by
        ' ComponiSELEZ, and only a non-empty value adds a filter.
        LormeTo.Gea.SetComboBox_Auto_Marche(ComboMarca)
        LormeTo.Gea.SetComboBox_Auto_Tipo(ComboTipologia)

        ALRINO.SetLinkTables(LinkTableCliente, GEA_SetLinkTable.Anag, "", "", True, True, False)
        LormeTo.Gea.SetComboBox_Dipendente(ComboConsegna_Collaboratore)

        ' The default deadline window runs from 01/01/2001 to today plus 30 days, so it takes in
        ' every overdue deadline and those due within the next month. InvioScadRev refuses to run
        ' with this default start date because it lies before today.
        DateTimeDaDataUltRev.DateValue = [Global].Conv("01/01/2001", VariantType.Date, "")
        DateTimeADataUltRev.DateValue = Now.Date.AddDays(30)

        ' Whatever text the user puts in this control is added by ComponiSELEZ as one more AND
        ' clause.
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.COMANDI_SQL, New Automobili(""))

        Call CreaBarraMenu()

        ' Tooltips are set only when the global tooltip option is on, and the text goes through
        ' Traduci.
        If [Global].GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = [Global].Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.CORRENTE, True, True, False)
            SuperTextComandoSQL.ToolTip = [Global].Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", GlobalLanguage.CORRENTE, True, True, False) + vbCrLf +
                                          [Global].Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", GlobalLanguage.CORRENTE, True, True, False)
        End If

        ' With automatic loading off, the grid stays in its waiting state until the user presses
        ' go, so no query runs when the window opens.
        If [Global].APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            FGo(False, False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

    ''' <summary>
    ''' An empty code with IsInsert True opens the editor for a new vehicle.
    ''' </summary>
    Public Sub FNewRecord()

        GestioneRecord("", True)


    End Sub

    ''' <summary>
    ''' Uses the single SelectedItem, the first selected row, and hands it to LV_SelectionChanged,
    ''' so both ways of opening a row share the same plate check.
    ''' </summary>
    Public Sub FOpenRecord()

        Dim DRV As System.Data.DataRowView

        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            DRV = UC_ListWiew.ListView1.SelectedItem

            LV_SelectionChanged(DRV)
        Else
            [Global].Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If


    End Sub

    '*****************************************************************
    '*
    '*****************************************************************
    Public Sub LV_SelectionChanged(ByVal DRV As System.Data.DataRowView)

        ' Reading MA_TARGA throws when the user has removed that column from the grid's
        ' projection. The inner Catch keeps Targa empty in that case, so the user gets the message
        ' below instead of an error. The outer Catch also hides any failure raised while the
        ' editor runs.
        Dim Targa As String = ""

        Try

            Try
                Targa = [Global].Conv(DRV("MA_TARGA"), VariantType.String, "")
            Catch ex As Exception

            End Try

            If Targa = "" Then
                [Global].Messaggio([Global].Traduci("Selezionare le colonne necessarie da 'Lista Valori da Visualizzare' per potere eseguire questa funzione tra cui", GlobalLanguage.CORRENTE, True, True, False) + vbCrLf +
                                   [Global].Traduci("la targa", GlobalLanguage.CORRENTE, True, True, False), "", True, False, False)
                Exit Sub
            End If

            GestioneRecord(Targa, False)

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' The editor gets this window as owner and runs modally. On a True result only the dataset is
    ''' reloaded with the same filter (FGo with ReloadDataSetOnly), and on any other result the grid
    ''' is left as it was.
    ''' </summary>
    Public Sub GestioneRecord(ByVal Cod As String, ByVal IsInsert As Boolean)
        Dim Manut As VehicleForm

        Manut = New VehicleForm(Cod, IsInsert)
        Manut.Owner = Me

        If Manut.ShowDialog Then
            'OK, Conferma, stampa ecc...
            'Aggiorna la griglia
            FGo(False, True)
        Else
            'Chiuso da X, Annulla, Esci
        End If

    End Sub

    ''' <summary>
    ''' Starts from "WHERE 0 = 0" so that every filter can be added as " AND …". For example, plate
    ''' "AB" and brand "FIAT" give WHERE 0 = 0 AND (MA_TARGA LIKE … OR MA_TARGA LIKE …) AND MA_MARCA
    ''' = … ORDER BY MA_MARCA. FGo and EsportaXML both use the result, so the export matches the
    ''' grid filter.
    ''' </summary>
    Public Function ComponiSELEZ(Optional OrderBY As Boolean = True) As String
        Dim SQL_WHERE As String = "WHERE 0 = 0"
        Dim Val As String


        Val = [Global].Conv(txtTarga.Text, VariantType.String, "")
        ' A non-empty plate adds a LIKE group on MA_TARGA, and its OR sits inside parentheses so
        ' it does not break the AND chain. The chassis filter below follows the same pattern.
        If Val <> "" Then
            SQL_WHERE &= " AND (MA_TARGA LIKE " + CSQL(Val, ConvSQL.STRINGA, True)
            SQL_WHERE &= " OR MA_TARGA LIKE " + CSQL(Val, ConvSQL.STRINGA, True) + ") "
        End If

        Val = [Global].Conv(txtTelaio.Text, VariantType.String, "")
        If Val <> "" Then
            SQL_WHERE &= " AND (MA_TELAIO LIKE " + CSQL(Val, ConvSQL.STRINGA, True)
            SQL_WHERE &= " OR MA_TELAIO LIKE " + CSQL(Val, ConvSQL.STRINGA, True) + ") "
        End If

        ' The selected collaborator is compared by equality against MA_PROPR_COGNOME.
        Val = GetComboBox_Value(ComboConsegna_Collaboratore, True)
        If Val <> "" Then
            SQL_WHERE &= " AND MA_PROPR_COGNOME = " + CSQL(Val, ConvSQL.STRINGA, False)
        End If

        Val = GetComboBox_Value(ComboMarca, True)
        If Val <> "" Then
            SQL_WHERE &= " AND MA_MARCA = " + CSQL(Val, ConvSQL.STRINGA, False)
        End If

        Val = GetComboBox_Value(ComboTipologia, True)
        If Val <> "" Then
            SQL_WHERE &= " AND MA_TIPO_VEICOLO = " + CSQL(Val, ConvSQL.STRINGA, False)
        End If


        'From Table LinkTable
        Val = LinkTableCliente.TxtCod.Text
        ' A customer chosen in the link table filters on MA_CODCLI through the code held in its
        ' TxtCod box.
        If Val <> "" Then
            SQL_WHERE &= " AND MA_CODCLI = " & CSQL(Val, ConvSQL.STRINGA, False)
        End If

        ' Both dates are converted once and shared by every deadline test below. SQL BETWEEN
        ' includes both ends.
        Dim DaData = CSQL(DateTimeDaDataUltRev.DateValue, ConvSQL.DATA, False)
        Dim AData = CSQL(DateTimeADataUltRev.DateValue, ConvSQL.DATA, False)

        If True Then
            Dim SQL_APP As String = ""

            ' The "0 = 1" seed lets each ticked deadline start with "or", and the checks end up as
            ' one parenthesised OR group. A row passes if any one of the ticked deadlines falls in
            ' the window.
            SQL_APP &= " AND ( 0 = 1 " ' Evito il primo Or!

            If ChkRevAuto.IsChecked.GetValueOrDefault Then
                SQL_APP &= " or (MA_DATA_PROX_REVISIONE Between " + DaData + " And " + AData + ") "
            End If

            If ChkRevBollinoBlu.IsChecked.GetValueOrDefault Then
                SQL_APP &= " or (MA_DATA_PROX_BOLLINOBLU Between " + DaData + " And " + AData + ") "
            End If

            If ChkRevTechigrafo.IsChecked.GetValueOrDefault Then
                SQL_APP &= " or (MA_DATA_PROX_TACHIGRAFO Between " + DaData + " And " + AData + ") "
            End If

            If ChkAssicurazione.IsChecked.GetValueOrDefault Then
                SQL_APP &= " or (MA_DATA_SCAD_GARANZIA Between " + DaData + " And " + AData + ") "
            End If

            SQL_APP &= ") "

            ' With nothing ticked, SQL_APP is " AND ( 0 = 1 " plus ") ", which is 15 characters
            ' and would match no rows. Each ticked box adds more than 20 characters, so the group
            ' is added only when at least one deadline is ticked.
            If SQL_APP.Length > 20 Then
                SQL_WHERE &= SQL_APP
            End If


        End If

        ' Only a ticked box filters, and only for a true value. An unticked box puts no condition
        ' on MA_USATO, so it does not mean "not used". MA_STORICO below works the same way.
        If ChkUsato.IsChecked.GetValueOrDefault Then
            SQL_WHERE &= " AND MA_USATO = " + CSQL(ChkUsato.IsChecked, ConvSQL.BOOLEANO, False)
            'False non si mette ma bisogna verificare anche nel database
        End If
        If ChkStorico.IsChecked.GetValueOrDefault Then
            SQL_WHERE &= " AND MA_STORICO = " + CSQL(ChkStorico.IsChecked, ConvSQL.BOOLEANO, False)
            'False non si mette ma bisogna verificare anche nel database
        End If

        Val = [Global].Conv(SuperTextComandoSQL.TextBase, VariantType.String, "")

        ' The free SQL text is wrapped in parentheses so that any OR inside it stays inside this
        ' clause and the earlier filters still apply.
        If Val <> "" Then
            SQL_WHERE &= " AND (" + Val + ")"
        End If

        SQL_WHERE &= " ORDER BY MA_MARCA"

        ComponiSELEZ = SQL_WHERE

    End Function

    '*****************************************************************
    '*
    '*****************************************************************
    Public Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)

        ' A fresh Automobili with an empty code serves only as the loader. Its grid is limited to
        ' the SoloCampi columns and filtered by the current ComponiSELEZ string.
        Dim Target As New Automobili("")

        Dim SQL_WHERE = ComponiSELEZ(True)


        ' ReloadDataSetOnly refreshes the rows only and is used after the editor closes. The full
        ' load also takes the LoadCollectionManager flag.
        If ReloadDataSetOnly Then
            Target.LoadGridWpf_ReloadDataSet(UC_ListWiew, SQL_WHERE, SoloCampi, Nothing, "")
        Else
            Target.LoadGridWpf(UC_ListWiew, SQL_WHERE, SoloCampi, LoadCollectionManager, False, Nothing, "")
        End If

    End Sub

    ''' <summary>
    ''' The default projection includes MA_TARGA, which LV_SelectionChanged and InvioScadRev read,
    ''' and the joined AN_ANAG.AN_RAGSOC customer name. Field initializers run in the constructor,
    ''' so this is set before Loaded calls FGo.
    ''' </summary>
    Dim SoloCampi As String() = {"MA_TARGA", "MA_MARCA", "MA_MODELLO", "MA_CODCLI", "AN_ANAG.AN_RAGSOC", "MA_DATA_PROX_REVISIONE", "MA_DATA_SCAD_GARANZIA"}

    '*****************************************************************
    '*
    '*****************************************************************
    Public Sub CreaBarraMenu()

        Dim Smenu As System.Windows.Controls.MenuItem

        ' Builds one "Funzioni" menu. Export XML is always added, and the three reminder items are
        ' added only when GetGBL_AUTOFFICINE is true.
        Smenu = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        If Gea.GetGBL_AUTOFFICINE() Then
            Smenu.Items.Add(GlobalF35.Wpf_SetMenuItem("Stampa Lettere Richiamo Scadenza Revisione", AddressOf StampaLettereCircolari, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            Smenu.Items.Add(GlobalF35.Wpf_SetMenuItem("Invia Email Scadenza Revisione", AddressOf EmailLettereCircolari, "mail.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            Smenu.Items.Add(GlobalF35.Wpf_SetMenuItem("Invia SMS Scadenza Revisione", AddressOf SMSCircolari, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End If

        Smenu.Items.Add(GlobalF35.Wpf_SetMenuItem("Esporta XML", AddressOf EsportaXML, "ExpXML.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        UC_MenuBar.AddMenu(Smenu)

    End Sub

    '*****************************************************************
    '*
    '*****************************************************************
    Public Sub EsportaXML(sender As Object, e As System.EventArgs)
        Dim Path As String

        ' Cloud connections stop here with an explanation. Otherwise the user is warned that every
        ' row matching the filter will be exported and that large sets may need smaller batches.
        If [Global].IsCloudConnection() Then
            [Global].Messaggio([Global].Traduci("Questa funzione serve per inviare dati dalle sedi distaccate (periferia) verso il database centrale.", GlobalLanguage.CORRENTE, True, True, False) + vbCrLf +
                               [Global].Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud).", GlobalLanguage.CORRENTE, True, True, False), "", True, False, False)
            Exit Sub
        End If

        [Global].Messaggio([Global].Traduci("Stanno per essere esportate tutte le righe visualizzate.", GlobalLanguage.CORRENTE, True, True, False) + vbCrLf & vbCrLf +
                           [Global].Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud).", GlobalLanguage.CORRENTE, True, True, False) + vbCrLf +
                           [Global].Traduci("Se le righe sono troppe potrebbero verificarsi errori e potrebbe essere necessario esportare in blocchi più piccoli", GlobalLanguage.CORRENTE, True, True, False), "", True, False, False)

        ' The save dialog proposes AUTO.XML in the export folder. An empty path means the user
        ' cancelled, and nothing is exported then.
        Path = GlobForm.SaveDialog([Global].GetPath_Export("") + "\AUTO.XML", "Esporta XML", GlobalFileType.XML)

        If Path <> "" Then
            Dim Macchine As New Automobili("")

            ' Exports the rows matching the current filter by reapplying ComponiSELEZ, rather than
            ' reading them from the grid.
            Macchine.EsportaXML(Path, ComponiSELEZ(True), True)
        End If

    End Sub

    '*****************************************************************
    '*
    '*****************************************************************
    Public Sub StampaLettereCircolari(sender As Object, e As System.EventArgs)

        InvioScadRev(1)

    End Sub

    Public Sub EmailLettereCircolari(sender As Object, e As System.EventArgs)

        InvioScadRev(2)

    End Sub

    Public Sub SMSCircolari(sender As Object, e As System.EventArgs)

        InvioScadRev(3)

    End Sub

    Public Sub InvioScadRev(ByVal TipoStampa As Integer)
        Dim Msg As String
        Dim AutoDRV As System.Data.DataRowView
        Dim Targa As Long
        Dim Body As String
        Dim Soggetto As String

        Dim str As String

        ' The start of the deadline window must be later than now. With the default 01/01/2001
        ' start date this always stops here until the user moves the date.
        If DateTimeDaDataUltRev.DateValue < Now Then
            [Global].Messaggio("Il periodo di filtro scadenza revisione deve essere successivo alla data odierna", "", True, False, False)
            Exit Sub
        End If

        ' Needs at least one selected row. Every selected row is processed, not only the first
        ' one.
        If UC_ListWiew.ListView1.SelectedItems.Count < 1 Then
            [Global].Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )", "", True, False, False)
            Exit Sub
        End If

        Try
            ' Reads MA_TARGA from the first selected row only to check that the column is in the
            ' grid. If that fails, the user is told to add it and nothing is sent.
            AutoDRV = UC_ListWiew.ListView1.SelectedItems(0)
            Targa = [Global].Conv(AutoDRV("MA_TARGA"), VariantType.Long, "")
        Catch ex As Exception
            [Global].Messaggio([Global].Traduci("Selezionare le colonne necessarie da 'Lista Valori da Visualizzare' per potere eseguire questa funzione tra cui", GlobalLanguage.CORRENTE, True, True, False) + vbCrLf +
                               [Global].Traduci("la targa", GlobalLanguage.CORRENTE, True, True, False), "", True, False, False)
            Exit Sub
        End Try

        ' The confirmation text is chosen by TipoStampa. Any value other than 1, 2 or 3 leaves Msg
        ' empty.
        Msg = ""
        If TipoStampa = 1 Then
            Msg = "Verrà creata la stampa delle Lettere di Richiamo di Scadenza Revisione per le righe selezionate "
        ElseIf TipoStampa = 2 Then
            Msg = "Verrà inviata email di avviso Scadenza Revisione per le righe selezionate "
        ElseIf TipoStampa = 3 Then
            Msg = "Verrà inviato SMS di avviso Scadenza Revisione per le righe selezionate "
        End If

        Try
            str = [Global].Traduci(Msg, GlobalLanguage.CORRENTE, True, True, False) + vbCrLf
            str = str & [Global].Traduci("Si vuole procedere ?", GlobalLanguage.CORRENTE, True, True, False) + vbCrLf

            ' Nothing runs unless the user answers Yes. The second button is passed as the
            ' default.
            If GlobalF35.Wpf_MessageBox(str, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo,
                                                        System.Windows.MessageBoxImage.Question, CType(System.Windows.Forms.MessageBoxDefaultButton.Button2, System.Windows.MessageBoxResult), False, False) =
                                                        System.Windows.Forms.DialogResult.Yes Then

                Dim Print As Printer
                Dim DBC As DBClass
                Dim Primo As Boolean
                Dim Errori As Boolean = False

                Print = Nothing
                DBC = New DBClass()

                If TipoStampa = 1 Then
                    ' Only the letter mode needs a printer. If the printer setup returns Nothing,
                    ' the method returns before any row is processed.
                    Print = DBC.Stampa_DbClassSetPrinter(Printer.TypePrint.PDF, False, "", True, "ASK", "", False)
                    If Print Is Nothing Then
                        Exit Sub
                    End If

                End If

                ' Primo stays True until the first letter is written, so the first letter uses the
                ' current page and each later letter starts a new one with AddAfterPage.
                Primo = True

                Me.Cursor = Cursors.Wait

                ' The selection is copied into a list before the loop, so DoEvents, which keeps
                ' the window responsive on each row, works against a fixed set of rows.
                For Each RigaDRV As System.Data.DataRowView In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()

                    DoEvents()

                    ' Each row has its own Try, so a failure only sets Errori and the loop moves
                    ' on. The final message then says the operation failed even if other rows went
                    ' through.
                    Try
                        Dim TargaVeicolo As String = [Global].Conv(RigaDRV("MA_TARGA"), VariantType.String, "")
                        Dim Auto As New Automobili(TargaVeicolo)

                        ' A row whose vehicle or customer record does not exist is skipped
                        ' silently and does not count as an error.
                        If Auto.Exist Then
                            Dim Anag As LormeTo.Anag = Gea.GetAnag(Auto.CodCli)

                            If Anag.Exist Then

                                Soggetto = "Scadenza Revisione Vs.veicolo targato " & TargaVeicolo


                                ' Body and Soggetto are filled for every mode, but only email and
                                ' SMS send Body. The letter lays out its own text with AddText
                                ' below.
                                Body = ""
                                Body = Body + "Spett. " + [Global].Conv(Anag.DatiAnag.RagSoc, VariantType.Empty, "") + vbCrLf
                                Body &= vbCrLf
                                Body = Body + "Le ricordiamo che il Vs.veicolo " + [Global].Conv(Auto.Marca, VariantType.String, "") + " " + [Global].Conv(Auto.Modello, VariantType.String, "") + " targato " + TargaVeicolo
                                Body = Body + " deve essere revisionato entro il " + [Global].Conv(Auto.DATAProxRevisione, VariantType.String, "") + vbCrLf
                                Body = Body & "Per maggiori informazioni e prenotazioni può contattare il nostro servizio assistenza al n. " + COMPANY_TEL + vbCrLf
                                Body &= vbCrLf
                                Body = Body & "Cordiali Saluti" + vbCrLf
                                Body = Body & COMPANY_NAME + vbCrLf


                                If TipoStampa = 1 Then

                                    If Not Primo Then

                                        Print.AddAfterPage(False)

                                    Else

                                        Primo = False

                                    End If

                                    ' The recipient block is placed with the same first
                                    ' coordinate, 10.5, and a second coordinate rising from 5 to
                                    ' 6.9, one line per address part.
                                    Print.AddText("Spett.", 10.5, 5, 0, 0, "Arial", 0, False, False, Nothing, Nothing)

                                    str = Conv(Anag.DatiAnag.RagSoc, VariantType.String, "") + " " + Conv(Anag.DatiAnag.RagSoc2, VariantType.String, "")
                                    Print.AddText(str, 10.5, 5.5, 0, 0, "Arial", 12, True, False, Nothing, Nothing)

                                    str = Conv(Anag.DatiAnag.Indi, VariantType.String, "") + " " + Conv(Anag.DatiAnag.Indi2, VariantType.String, "")
                                    Print.AddText(str, 10.5, 6.1, 0, 0, "Arial", 0, False, False, Nothing, Nothing)

                                    str = Conv(Anag.DatiAnag.Zip, VariantType.String, "") + " " + Conv(Anag.DatiAnag.Com, VariantType.String, "")
                                    ' The province is added in parentheses only when present, and
                                    ' the nation line is printed only when non-empty.
                                    If Conv(Anag.DatiAnag.Prov, VariantType.String, "") <> "" Then
                                        str = str + " (" + Conv(Anag.DatiAnag.Prov, VariantType.String, "") + ")"
                                    End If
                                    Print.AddText(str, 10.5, 6.5, 0, 0, "Arial", 0, False, False, Nothing, Nothing)

                                    If Conv(Anag.DatiAnag.Naz, VariantType.String, "") <> "" Then
                                        str = Conv(Anag.DatiAnag.Naz, VariantType.String, "")
                                        Print.AddText(str, 10.5, 6.9, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
                                    End If

                                    Print.AddText("Oggetto : " + Soggetto, 3, 9.5, 0, 0, "Arial", 0, True, False, Nothing, Nothing)

                                    Print.AddText("Le ricordiamo che il Vs.veicolo " + [Global].Conv(Auto.Marca, VariantType.String, "") + " " + [Global].Conv(Auto.Modello, VariantType.String, "") + " targato ", 2, 12, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
                                    Print.AddText([Global].Conv(TargaVeicolo, VariantType.String, ""), 2, 13, 0, 0, "Arial", 14, True, False, Nothing, Nothing)
                                    Print.AddText("deve essere revisionato entro il ", 7, 13, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
                                    Print.AddText([Global].Conv(Auto.DATAProxRevisione, VariantType.String, ""), 14, 13, 0, 0, "Arial", 14, True, False, Nothing, Nothing)
                                    Print.AddText("Per maggiori informazioni e prenotazioni può contattare il nostro servizio assistenza al n. " + COMPANY_TEL, 2, 14, 0, 0, "Arial", 0, False, False, Nothing, Nothing)

                                    Print.AddText("Cordiali Saluti", 10.5, 18, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
                                    Print.AddText(COMPANY_NAME, 10.5, 18.6, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
                                Else

                                    If TipoStampa = 2 Then
                                        ' The email goes from COMPANY_EMAIL to the customer's
                                        ' address with the same subject used on the letter.
                                        Gea.InvioEMail_e_LogComunicazione(COMPANY_EMAIL, Anag.DatiAnag.EMail,
                                                                          Soggetto, Body,
                                                                          "", "", "", "", False, False, False, False)

                                    ElseIf TipoStampa = 3 Then
                                        ' The SMS goes to the customer's mobile number and carries
                                        ' the whole letter body as its text.
                                        Gea.InvioSMS_e_LogComunicazione(Anag.Cellulare, Conv(Body, VariantType.String, ""), "", "")
                                    End If

                                End If

                            End If

                        End If
                    Catch ex As Exception
                        Errori = True
                    End Try


                Next

                If TipoStampa = 1 Then

                    ' One print job holds all the letters, one page per customer, and it is run
                    ' once after the loop.
                    DBC.Stampa_DbClassEseguiStampa(Print, False, True, False, True)

                End If

                ' The wait cursor is restored before the outcome message is shown.
                Me.Cursor = Nothing

                If Errori Then
                    [Global].Messaggio("Operazione fallita", "", True, False, False)
                Else
                    [Global].Messaggio("Operazione eseguita correttamente", "", True, False, False)
                End If

            End If

        Catch ex As Exception
            ' Catches failures outside the per-row handling, such as a failing confirmation
            ' dialog, printer setup or final print call.
            [Global].Messaggio("Operazione fallita", "", True, False, False)
        End Try


    End Sub

End Class
