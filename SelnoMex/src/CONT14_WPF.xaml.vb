' Runs a window that extracts a trial balance for a date range and then shows, prints or exports
' it. On load it locks the window's temporary extract under the window name, fills in defaults and
' hooks the menu bar's FGo event; the lock is released when the window closes. FGo can run the
' extraction through BilancioChiusure after the user confirms, then fills the list view and warns
' if the stored extraction is old. Printing and the CSV/XBRL export call BilancioChiusure for the
' period in the date pickers. The stored progressive values under "TA_PRCONT" supply the last
' extraction date and, when no new extraction runs, the period shown.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports LormeTo
Imports ClsB_Base
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports GarroNor

Partial Public Class TrialBalanceWindow
    ''' <summary>
    ''' Counts FGo runs in this window and is set back to 0 on close. FGo passes the window itself
    ''' to the list-filling call, so other code can read this field through that reference.
    ''' </summary>
    Public ProcessNumber As Integer = 0
    ''' <summary>
    ''' Confirmation and tooltip text for the extraction option. It is kept in a field because both
    ''' the Loaded tooltip and the FGo confirmation prompt translate this same string.
    ''' </summary>
    Private TT_BtnEstrai As String = "Questa operazione esegue il calcolo del bilancio del periodo indicato e potrebbe durare alcuni minuti." & vbCrLf _
                                        & "Se è appena stata eseguita non è necessario ripeterla." & vbCrLf & vbCrLf _
                                        & "Quando i dati estratti e mostrati di seguito o stampati saranno da considerare definitivi," & vbCrLf _
                                        & "si consiglia di bloccare le modifiche dei Movimenti Contabili del periodo dalla funzione 'Impostazioni'."

    ''' <summary>
    ''' Hides the menu bar's loading controls and the selection panel until Loaded has finished
    ''' filling the defaults. Loaded makes the panel visible again at its end.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Pairs with the lock taken in Loaded under the same Me.Name, so the extract lock is always
    ''' released when the window closes. The run counter is reset at the same time.
    ''' </summary>
    Private Sub CONT14_WPF_Closed(sender As Object, e As System.EventArgs) Handles Me.Closed
        ProcessNumber = 0
        Gea.TemporaryExtractForm_UnLock(Me.Name)
    End Sub

    ''' <summary>
    ''' Builds the window state in a fixed order: window setup, then menu bar and FGo hook, then the
    ''' lock, then the default values. Only after that does it show the selection panel and hide the
    ''' result list.
    ''' </summary>
    Private Sub CONT14_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Bilancio di verifica", True, True)
        Call GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        AddHandler UC_MenuBar.FGo, AddressOf FGo

        ' Lock key is the window name; the Closed handler unlocks with the same key.
        Call Gea.TemporaryExtractForm_Lock(Me.Name)


        Call Gea.SetComboBox_DALRIVIK(ComboDALRIVIK)
        CheckBoxEstrai.IsChecked = True

        ' Default period is a whole calendar year chosen by the current month. Before July the
        ' previous year is used, otherwise the current one. For example, in month 3 the range is
        ' 01/01 to 31/12 of last year; in month 9 it is this year.
        Dim AnnoSerialePartenza As String = Now.Year.ToString
        If Now.Month < 7 Then
            AnnoSerialePartenza = Now.AddYears(-1).Year.ToString
        End If
        ' Dates are built as day/month/year text and converted through Conv.
        Me.DateTimeDaDataEstr.DateValue = Conv("01/01/" & AnnoSerialePartenza, VariantType.Date, "")
        Me.DateTimeADataEstr.DateValue = Conv("31/12/" & AnnoSerialePartenza, VariantType.Date, "")

        ' Both account pickers use the same link-table type. FGo reads their code text boxes as
        ' the lower and upper bound of the account range.
        Call ALRINO.SetLinkTables(LinkTableDaConto, GEA_SetLinkTable.Contropartita, "Da conto", "", True, True, False)
        Call ALRINO.SetLinkTables(LinkTableAConto, GEA_SetLinkTable.Contropartita, "A conto", "", True, True, False)

        ' Item order matters because StampaBilancio maps SelectedIndex 0–3 to the print codes "S",
        ' "NOC", "A" and "CEE".
        ComboTipoStampa.Items.Clear()
        ComboTipoStampa.Items.Add("Sintetica")
        ComboTipoStampa.Items.Add("Analitica senza Cl./Forn.")
        ComboTipoStampa.Items.Add("Analitica")
        ComboTipoStampa.Items.Add("Bilancio CEE")
        ComboTipoStampa.SelectedIndex = 0

        ' Both print options start checked and are passed unchanged to EstraiBilancio_Stampa for
        ' non-CEE prints.
        CheckBoxStampaContiPatrSemprePos.IsChecked = True
        CheckBoxNonStampaSaldoZero.IsChecked = True


        ' Loads the stored last extraction date, which StampaBilancio and FGo use to measure how
        ' many days old the data is. The picker is disabled because it only displays that date.
        DateTimeDataUltimaEstr.DateValue = Conv(Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "BE", 0, ""), VariantType.Date, "")
        DateTimeDataUltimaEstr.IsEnabled = False

        ' Builds the Funzioni and Visualizza menus on the menu bar after SetControl has prepared
        ' it.
        Call CreaBarraMenu()

        ' Tooltips are set only when the global tooltip setting is on; each text goes through
        ' Traduci.
        If GetGBL_MSG_TOOLTIP_SHOW() = True Then
            '**************************
            'Gestione messaggi di Help dell'operatore (Tooltip)
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.English, True, True, False)
            CheckBoxEstrai.ToolTip = Traduci(TT_BtnEstrai, GlobalLanguage.English, True, True, False)
            ComboDALRIVIK.ToolTip = Traduci("Se indicato estrae solo le scritture di un determinato Centro di Costo", GlobalLanguage.English, True, True, False)
            CheckBoxMovAnnoPrecXPatrimoniali.ToolTip = Traduci("Nel caso l'anno precedente non fosse ancora stato chiuso questa opzione", GlobalLanguage.English, True, True, False) & vbCrLf _
                                                     & Traduci("permette di includere anche il saldo dei conti patrimoniali nell'anno precedente", GlobalLanguage.English, True, True, False) & vbCrLf _
                                                     & Traduci("pur trattandosi di un valore presunto fino ad effettiva chiusura dell'anno", GlobalLanguage.English, True, True, False)

            CheckBoxNoMovAp.ToolTip = Traduci("Esclude i movimenti di apertura per verificare lo stato dei conti patrimoniali per le sole scritture del periodo", GlobalLanguage.English, True, True, False)
            CheckBoxNoMovCh.ToolTip = Traduci("Esclude i movimenti di chiusura ricreare il bilancio di un anno già chiuso", GlobalLanguage.English, True, True, False)
            CheckBoxNoRipartAnno.ToolTip = Traduci("Non analizzare i conti ripartiti su più anni come i ratei o i risconti", GlobalLanguage.English, True, True, False) & vbCrLf _
                                                     & Traduci("L'estrazione del bilancio potrebbe essere più approssimativa ma più veloce", GlobalLanguage.English, True, True, False)
            CheckBoxRipartisciSuDALRIVIKTuttiConti.ToolTip = Traduci("In caso di bilancio per Centro di Costo tutti i conti per cui non è stata", GlobalLanguage.English, True, True, False) & vbCrLf _
                                                     & Traduci("stabilita esplicita ripartizione saranno ripartiti in egual misura per tutti i Centri di costo", GlobalLanguage.English, True, True, False)
            ' One translated text is shared by the client and supplier grouping checkboxes.
            Dim str_RaggrgClienti As String = Traduci("Raggruppa in un'unica voce tutti i conti dei clienti/fornitori", GlobalLanguage.English, True, True, False)
            CheckBoxRaggrClienti.ToolTip = str_RaggrgClienti
            CheckBoxRaggrFornitori.ToolTip = str_RaggrgClienti
            CheckBoxNonStampaSaldoZero.ToolTip = Traduci("Stampa i dati di bilancio con la possibilità di non riportare conti con saldo a zero", GlobalLanguage.English, True, True, False)
            CheckBoxStampaContiPatrSemprePos.ToolTip = Traduci("I valori di stato patrimoniale sono sempre positivi ignorando quanto indicato sul piano dei conti", GlobalLanguage.English, True, True, False) & vbCrLf _
                                                     & "E' possibile definire se i conti patrimoniali attivi devono comparire tra le attività anche quando hanno saldo negativo" & vbCrLf _
                                                     & "In caso contrario comparirebbero tra le passività" & vbCrLf _
                                                     & "Stessa comportamento per le passività che in caso di saldo negativo potrebbero comparire tra le attività"
        End If
        ' The hidden list view tells StampaBilancio that FGo has not yet run in this window, which
        ' makes printing ask for confirmation first.
        UC_ListWiew.Visibility = Windows.Visibility.Hidden
        PanelSel.Visibility = Windows.Visibility.Visible

    End Sub

    ''' <summary>
    ''' Print goes through StampaBilancio_St because the menu helper takes a handler with sender and
    ''' event arguments. The export and view entries use lambdas instead.
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim menuF As MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        menuF.Items.Add(GlobalF35.Wpf_SetMenuItem("Stampa", AddressOf StampaBilancio_St, "print.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        menuF.Items.Add(GlobalF35.Wpf_SetMenuItem("Esporta Bilancio CEE in formato CSV e XBRL", Sub() Me.CreaXBRL(), "ExpXML.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        UC_MenuBar.AddMenu(menuF)

        Dim bPERMESSO_VISUALIZZA As Boolean = True
        Dim menuV As MenuItem = GlobalF35.Wpf_SetMenuItem("Visualizza", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        menuV.Items.Add(GlobalF35.Wpf_SetMenuItem("Dati Contabili Clienti", Sub() SHOW_DatiContabCli(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        menuV.Items.Add(GlobalF35.Wpf_SetMenuItem("Dati Contabili Fornitori", Sub() SHOW_DatiContabForn(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        menuV.Items.Add(GlobalF35.Wpf_SetMenuItem("Dati Contabili Clienti/Fornitori", Sub() SHOW_DatiContabTutti(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        UC_MenuBar.AddMenu(menuV)
    End Sub


    ''' <summary>
    ''' These three wrappers choose which parties the grid shows: clients only, suppliers only, or
    ''' both.
    ''' </summary>
    Public Sub SHOW_DatiContabCli()
        SHOW_DatiContabCliFor(True, False)
    End Sub
    Public Sub SHOW_DatiContabForn()
        SHOW_DatiContabCliFor(False, True)
    End Sub
    Public Sub SHOW_DatiContabTutti()
        SHOW_DatiContabCliFor(True, True)
    End Sub

    ''' <summary>
    ''' Opens a modal grid of client/supplier accounting data for the period in the date pickers.
    ''' The title names clients when only bCli is set and suppliers when only bForn is set. In every
    ''' other case, including both false, it keeps the combined "Clienti/Fornitori" label.
    ''' </summary>
    Public Sub SHOW_DatiContabCliFor(Optional ByVal bCli As Boolean = True, Optional ByVal bForn As Boolean = True)
        Dim cDateDA As DateTime = Conv(Me.DateTimeDaDataEstr.DateValue, VariantType.Date, "")
        Dim cDateA As DateTime = Conv(Me.DateTimeADataEstr.DateValue, VariantType.Date, "")

        ' The wait cursor stays on this window until the modal grid is closed, because it is reset
        ' only after ShowDialog returns.
        Me.Cursor = Cursors.Wait

        Dim objTabFunction As New Contab_StampeElenchi


        '**************************************
        'Apertura Window di visualizzazione SuperListView
        Dim Titolo As String = "Griglia Dati Contabili"
        Dim SuperListViewWindow1 As New ClsB_BaseUC_Gruppi.ListViewWindow(Titolo)
        Try
            ' Title building sits in a Try so a failure there still leaves the window with its
            ' base title.
            Dim strClienteFornitore As String = Traduci("Clienti/Fornitori", GlobalLanguage.English, True, True, False)
            If bCli = True And bForn = False Then strClienteFornitore = Traduci("Clienti", GlobalLanguage.English, True, True, False)
            If bCli = False And bForn = True Then strClienteFornitore = Traduci("Fornitori", GlobalLanguage.English, True, True, False)
            Titolo = Titolo + " " + strClienteFornitore + " " + Traduci("dal", GlobalLanguage.English, True, True, False) + " " + Conv(cDateDA, VariantType.String, "") + " " + Traduci("al", GlobalLanguage.English, True, True, False) + " " + Conv(cDateA, VariantType.String, "")
            SuperListViewWindow1.SetTitolo(Titolo)
        Catch ex As Exception

        End Try

        ' Fills the grid before it is shown, using the same dates and client/supplier flags used
        ' for the title.
        objTabFunction.UCWPF_SLV_DatiContabiliCliFor(SuperListViewWindow1.ListWiew1, Nothing, cDateDA, cDateA, bCli, bForn)

        SuperListViewWindow1.Width = 1000

        SuperListViewWindow1.ShowDialog()

        '************************
        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' The button and the menu entry both end in the same StampaBilancio logic.
    ''' </summary>
    Private Sub BtnPrint_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnPrint.Click
        StampaBilancio()
    End Sub

    Public Sub StampaBilancio_St(ByVal sender As Object, ByVal e As System.EventArgs)
        StampaBilancio()
    End Sub

    ''' <summary>
    ''' Prints the balance of the selected type for the picker period. When FGo has not yet run in
    ''' this window, it first asks the user to confirm.
    ''' </summary>
    Public Sub StampaBilancio()
        ' The list is hidden only until FGo runs, so the age warning and confirmation appear only
        ' before the first extraction or view in this window.
        If UC_ListWiew.Visibility = Windows.Visibility.Hidden Then
            Dim msg As String = ""
            ' Age in days of the stored extraction. Over 300 days gives the "must be recalculated"
            ' warning. From 1 to 300 days shows the count, for example "(45)" for 45 days. At 0
            ' days there is no warning, and a negative value, meaning a future date, also adds
            ' nothing.
            Dim GiorniDalUltimoCalcolo As Integer = Conv(Date_DiffGiorni(DateTimeDataUltimaEstr.DateValue, Now.Date), VariantType.Integer, "")
            If GiorniDalUltimoCalcolo > 300 Then
                msg = msg & Traduci("Attenzione !!", GlobalLanguage.English, True, True, False) & " " & Traduci("Il bilancio deve essere ricalcolato", GlobalLanguage.English, True, True, False) & vbCrLf & vbCrLf
            ElseIf GiorniDalUltimoCalcolo > 0 Then
                msg = msg + Traduci("Attenzione !!", GlobalLanguage.English, True, True, False) + " " + Traduci("Il bilancio è stato calcolato alcuni giorni fa", GlobalLanguage.English, True, True, False) + " (" + Conv(GiorniDalUltimoCalcolo, VariantType.String, "") + ") " + vbCrLf _
                                  + vbCrLf
            ElseIf GiorniDalUltimoCalcolo = 0 Then
                'Nulla, già appena eseguito
            End If
            ' These lines are always appended, so the prompt is shown even when the extraction is
            ' from today.
            msg = msg & Traduci("Se non si esegue il ricalcolo i dati riportati in stampa sono quelli dell'estrazione precedente", GlobalLanguage.English, True, True, False) & vbCrLf
            msg = msg & Traduci("Prima di procedere si consiglia di fare click su 'Esegui' anche se non si desidera il ricalcolo", GlobalLanguage.English, True, True, False) & vbCrLf
            msg = msg & Traduci("Si vuole stampare ?", GlobalLanguage.English, True, True, False) & vbCrLf

            ' No is the default button, and any answer other than Yes cancels printing.
            If GlobalF35.Wpf_MessageBox(msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> Windows.Forms.DialogResult.Yes Then
                Exit Sub
            End If
        End If

        ' Maps the combo position to the print code; "S" is the fallback.
        Dim strTipoStampa As String = "S"
        Select Case ComboTipoStampa.SelectedIndex
            Case "0" : strTipoStampa = "S"
            Case "1" : strTipoStampa = "NOC"
            Case "2" : strTipoStampa = "A"
            ' A CEE print is not allowed with a value in ComboDALRIVIK, which the tooltip
            ' describes as a cost centre filter. The user is told, and the combo is cleared before
            ' printing.
            Case "3"
                strTipoStampa = "CEE"
                If Conv(Form.GetComboBox_Value(ComboDALRIVIK, True), VariantType.String, "") <> "" Then
                    Messaggio("La stampa del bilancio CEE non può essere presentata per Centro di Costo", "", True, False, False)
                    Form.SetComboBox_Value(ComboDALRIVIK, "")
                End If
        End Select


        Me.Cursor = Cursors.Wait

        ' DoEvents lets the "extracting" label render before the long print call blocks the UI
        ' thread.
        UC_MenuBar.LabelEstr.Visibility = Windows.Visibility.Visible
        Call Form.DoEvents()

        Dim objTabFunction As New BilancioChiusure

        ' CEE uses the CEE routine in mode "S" with no file name. The other types pass the combo
        ' filter, print code and three print checkboxes.
        If strTipoStampa = "CEE" Then
            objTabFunction.EstraiBilancioCEE_Estrai_Stampa("S", Me.DateTimeDaDataEstr.DateValue, Me.DateTimeADataEstr.DateValue, False, False, "", UC_MenuBar.ProgressBar1)
        Else
            objTabFunction.EstraiBilancio_Stampa(Me.DateTimeDaDataEstr.DateValue, Me.DateTimeADataEstr.DateValue, Form.GetComboBox_Value(ComboDALRIVIK, True), strTipoStampa, False, False, CheckBoxSezioniContrapposte.IsChecked, CheckBoxStampaContiPatrSemprePos.IsChecked, CheckBoxNonStampaSaldoZero.IsChecked, UC_MenuBar.ProgressBar1)
        End If

        UC_MenuBar.LabelEstr.Visibility = Windows.Visibility.Hidden
        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Exports the CEE balance as CSV and XBRL for the year of the from-date. The user picks the
    ''' CSV path in a save dialog before the export routine runs in mode "X".
    ''' </summary>
    Public Sub CreaXBRL()
        Dim annoRIF As Int64 = Me.DateTimeDaDataEstr.DateValue.Year
        ' Default name is the "CONTAB" archive folder plus the prefix from GED_AddPref2FileName,
        ' then "Bil_", the year and ".csv". For example, a from-date in year 2023 gives
        ' "…Bil_2023.csv".
        Dim strFILENAME As String = GetPath_Archivio("CONTAB") & "\" & Gea.GED_AddPref2FileName() & "Bil_" & annoRIF & ".csv"
        Dim strMessaggio As String = ""
        strMessaggio = ""
        strMessaggio = strMessaggio & Traduci("Saranno creati i file in formato CSV e XBRL del bilancio dell'anno ", GlobalLanguage.English, True, True, False) & annoRIF & vbCrLf
        ' An empty result means the dialog was cancelled. The method then exits before the wait
        ' cursor is set.
        strFILENAME = GlobForm.SaveDialog(strFILENAME, strMessaggio, GlobalFileType.CSV)
        If strFILENAME = "" Then Exit Sub

        Me.Cursor = Cursors.Wait

        Dim objTabFunction As New BilancioChiusure
        ' Same routine as the CEE print, but in mode "X" with the chosen file name as output.
        objTabFunction.EstraiBilancioCEE_Estrai_Stampa("X", Me.DateTimeDaDataEstr.DateValue, Me.DateTimeADataEstr.DateValue, False, False, strFILENAME, UC_MenuBar.ProgressBar1)

        ' The success message depends only on the CSV file existing afterwards. If no file is
        ' found, no message is shown.
        If IOExist(strFILENAME) = True Then
            Dim strMsg As String = "I flussi sono stati generati correttamente nella cartella" & vbCrLf _
                                   & IOFileProperty_Path(strFILENAME) & vbCrLf & vbCrLf
            strMsg = strMsg & "Per verificarne la correttezza del file XBRL si acceda a " & vbCrLf _
                            & "http://tebeni.infocamere.it/teniWeb/jsp/index.jsp" & vbCrLf & vbCrLf
            Messaggio(strMsg, "", True, False, False)
        End If


        Me.Cursor = Nothing
    End Sub


    ''' <summary>
    ''' Main action raised by the menu bar. It can extract the balance, then always fills the list
    ''' and warns about stale data. The two optional parameters are not used in this body.
    ''' </summary>
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Dim conto1 As String = LinkTableDaConto.TxtCod.Text
        Dim conto2 As String = LinkTableAConto.TxtCod.Text
        ' An empty "to account" becomes nine 'z' characters, the same width the grouping codes are
        ' padded to below. The account range therefore always has an explicit upper limit.
        If Conv(conto2, VariantType.String, "") = "" Then conto2 = "zzzzzzzzz"


        ' The to-date is checked three months back; AddMonths keeps the day within the shorter
        ' month. If the check fails, the method stops before any extraction or list refresh.
        If GeaPRM.IsValidDateFunction(Me.DateTimeADataEstr.DateValue.Date.AddMonths(-3)) = False Then
            Messaggio("Data di Estrazione non compatibile con codice funzioni PREMIUM", "", True, False, False)
            Exit Sub
        End If

        Dim objTabFunction As New BilancioChiusure

        ' Extraction runs only when the option is checked and the user answers Yes. Otherwise the
        ' pickers are overwritten with the stored period, so the list that follows matches the
        ' last extraction.
        If CheckBoxEstrai.IsChecked = True Then
            Dim msgConferma As String = ""
            msgConferma = msgConferma & Traduci(TT_BtnEstrai, GlobalLanguage.English, True, True, False) & vbCrLf & vbCrLf
            msgConferma = msgConferma & Traduci("Si vuole procedere ?", GlobalLanguage.English, True, True, False) & vbCrLf

            ' No is the default button.
            If GlobalF35.Wpf_MessageBox(msgConferma, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.Yes Then
                Me.Cursor = Cursors.Wait

                UC_MenuBar.LabelEstr.Visibility = Windows.Visibility.Visible

                ' Builds a string of the client and/or supplier master codes, each padded to 9
                ' characters. For example, with both boxes checked it becomes two 9-character
                ' blocks, 18 characters in total. It stays empty when neither box is checked.
                Dim strAnalizzaClientiFornitori As String = ""
                If Me.CheckBoxRaggrClienti.IsChecked = True Then strAnalizzaClientiFornitori = strAnalizzaClientiFornitori & Gea.GetGBL_MASTROCLIENTE().PadRight(9)
                If Me.CheckBoxRaggrFornitori.IsChecked = True Then strAnalizzaClientiFornitori = strAnalizzaClientiFornitori & Gea.GetGBL_MASTROFORNITORE().PadRight(9)

                ' All extraction options are passed straight from the checkboxes and the combo,
                ' with the menu bar progress bar used for progress.
                objTabFunction.EstrazioneBilancio(conto1, conto2, Me.DateTimeDaDataEstr.DateValue, Me.DateTimeADataEstr.DateValue, Form.GetComboBox_Value(ComboDALRIVIK, True), strAnalizzaClientiFornitori, CheckBoxNoMovAp.IsChecked, CheckBoxNoMovCh.IsChecked, CheckBoxNoRipartAnno.IsChecked, CheckBoxMovAnnoPrecXPatrimoniali.IsChecked, CheckBoxRipartisciSuDALRIVIKTuttiConti.IsChecked, UC_MenuBar.ProgressBar1)

                UC_MenuBar.LabelEstr.Visibility = Windows.Visibility.Hidden
                Me.Cursor = Nothing
            Else
                ' Runs when the confirmation is declined: the stored period replaces whatever
                ' dates the user typed.
                Me.DateTimeDaDataEstr.DateValue = Conv(Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "BI", 0, ""), VariantType.Date, "")
                Me.DateTimeADataEstr.DateValue = Conv(Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "BF", 0, ""), VariantType.Date, "")
            End If
        Else
            ' Same reload of the stored period as the declined branch, used when extraction is not
            ' requested.
            Me.DateTimeDaDataEstr.DateValue = Conv(Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "BI", 0, ""), VariantType.Date, "")
            Me.DateTimeADataEstr.DateValue = Conv(Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "BF", 0, ""), VariantType.Date, "")
        End If

        ' Showing the list also switches StampaBilancio to print without the confirmation prompt.
        UC_ListWiew.Visibility = Windows.Visibility.Visible
        ' Counter is incremented before the window is passed to the list-filling call.
        ProcessNumber += 1
        objTabFunction.UCWPF_SLV_EstraiBilancio2ListView(UC_ListWiew, Nothing, conto1, conto2, Me)

        ' Reloads the last extraction date after a possible new extraction, so a run made just now
        ' reads as 0 days old.
        DateTimeDataUltimaEstr.DateValue = Conv(Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "BE", 0, ""), VariantType.Date, "")
        ' Same day thresholds as StampaBilancio: over 300 days gives the recalculate warning,
        ' 1–300 days gives the dated warning, and 0 or negative days gives no message.
        Dim GiorniDalUltimoCalcolo As Integer = Conv(Date_DiffGiorni(DateTimeDataUltimaEstr.DateValue, Now.Date), VariantType.Integer, "")
        Dim msg As String = ""
        If GiorniDalUltimoCalcolo > 300 Then
            msg = msg & Traduci("Attenzione !!", GlobalLanguage.English, True, True, False) & vbCrLf & Traduci("Il bilancio deve essere ricalcolato.", GlobalLanguage.English, True, True, False) & vbCrLf
            Messaggio(msg, "", True, False, False)
        ElseIf GiorniDalUltimoCalcolo > 0 Then
            msg = msg + Traduci("Attenzione !!", GlobalLanguage.English, True, True, False) + vbCrLf + Traduci("Il bilancio è stato calcolato alcuni giorni fa", GlobalLanguage.English, True, True, False) + " (" + Conv(GiorniDalUltimoCalcolo, VariantType.String, "") + ") " + " e potrebbe riportare dati non attuali" + vbCrLf
            Messaggio(msg, "", True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Shows the help page together with an explanation of why balance totals, which use the
    ''' accrual date, can differ from account cards, which use the registration date.
    ''' </summary>
    Private Sub BTNINFO16_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BTNINFO16.Click
        Dim s2 As String = ""
        s2 = s2 & Traduci("Il bilancio viene estratto per data di competenza mentre la visualizzazione delle schede viene mostrata per data di registrazione. I due saldi potrebbero non coincidere. ", GlobalLanguage.English, True, True, False) & vbCrLf
        s2 = s2 & vbCrLf
        s2 = s2 & Traduci("Nel caso non coincidessero verificare", GlobalLanguage.English, True, True, False) & " : " & vbCrLf
        s2 = s2 & Traduci("- Che non siano state inserite scritture con data registrazione diversa a data di competenza. Da 'Movimenti di Prima Nota' Selezionare 'Tipo Estrazione'='Schede' filtrando prima per il periodo che interessa ed eventualmente anche per periodi diversi.", GlobalLanguage.English, True, True, False) & vbCrLf
        s2 = s2 & Traduci("- Che il periodo precedente sia stato chiuso correttamente. Ovvero il saldo dei conti patrimoniali sia a zero e non siano intervenute modifiche dopo la chiusura senza rettificare le scritture di chiusura e riapertura.", GlobalLanguage.English, True, True, False) & vbCrLf
        ShowInfoHTML("CONT14.HTM", s2, False, 0, Nothing)
    End Sub

    ''' <summary>
    ''' Both the Checked and Unchecked events go through one method, so the two panels always follow
    ''' the checkbox state.
    ''' </summary>
    Private Sub CheckBoxEstrai_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles CheckBoxEstrai.Checked
        CheckBoxEstrai_CheckedChanged()
    End Sub

    Private Sub CheckBoxEstrai_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles CheckBoxEstrai.Unchecked
        CheckBoxEstrai_CheckedChanged()
    End Sub

    ''' <summary>
    ''' Panel1 and Panel2 can be edited only while extraction is requested. With extraction off, FGo
    ''' ignores their options and uses the stored period.
    ''' </summary>
    Private Sub CheckBoxEstrai_CheckedChanged()
        If CheckBoxEstrai.IsChecked = True Then
            Me.Panel1.IsEnabled = True
            Me.Panel2.IsEnabled = True
        Else
            Me.Panel1.IsEnabled = False
            Me.Panel2.IsEnabled = False
        End If
    End Sub
End Class
