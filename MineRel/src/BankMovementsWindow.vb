' Lists the bank movements of one chosen current account over a date range, imports new movements
' from CBI or CSV files, and applies reconciliation or deletion to the rows selected in the grid.
' The Loaded handler wires the menu bar's FGo event and the list's selection event, restores the
' last used account from the registry and builds the extra menus. Every action first reads the
' account code from the combo and prepends Gea.GetGBL_MASTROBANCHE, so the same prefixed account
' reaches the list, the importers and the per-row keys. Imports and deletions end by calling FGo
' to reload the grid. Other actions write the new state back into the selected rows instead.
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.IO

Imports ClsB_BaseUC
Imports GarroNor
Imports ClsB_Base
Imports LormeTo


Partial Public Class BankMovementsWindow

    Dim Tipo_Estrazione As String = ""

    ''' <summary>
    ''' Hides the menu bar controls while loading; the Loaded handler sets the menu bar up
    ''' afterwards.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
    End Sub
    ''' <summary>
    ''' The order matters here: the combo is filled before the saved value is restored, so the
    ''' restored code can match an existing item. The menus are built only after the menu bar has
    ''' been set up.
    ''' </summary>
    Private Sub FINA14_WPF_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Movimenti Bancari", True, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        Gea.SetComboBox_ContoCorrente(ComboContoCorrente)

        'Memorizzo l'ultimo codice inserito
        Try
            ' Reads the account code that FGo saved under "FINA14_CC". Any failure, such as a
            ' missing key, is swallowed and the combo just stays unselected.
            Dim LastValue As String = Conv(Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "FINA14_CC", Nothing), VariantType.String, "")
            Form.SetComboBox_Value(ComboContoCorrente, LastValue)
        Catch ex As Exception
        End Try

        ' Default range starts on the first day of the month three months back. For example, if
        ' today is 15 May the range starts on 1 February, and it ends today.
        DateTimeDaDataEstr.DateValue = New Date(Now.AddMonths(-3).Year, Now.AddMonths(-3).Month, 1)
        DateTimeADataEstr.DateValue = Now().Date()

        CreaBarraMenu()
    End Sub

    ''' <summary>
    ''' Every entry runs a handler that either calls ImportList with a file type or calls
    ''' OperazioniMultiRiga with an action code. The one exception is Gestione Scadenzario, which is
    ''' bound through AddressOf with a sender/EventArgs signature and also receives Me and "Ctrl-S".
    ''' </summary>
    Sub CreaBarraMenu()
        Dim item As MenuItem = GlobalF35.Wpf_SetMenuItem("Importa/Esporta", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        item.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa File CBI (RH)", Sub() ImportaCBI(), "Import.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        item.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa CSV", Sub() ImportaCSV(), "Import.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        UC_MenuBar.AddMenu(item)

        Dim itFunzioni As MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        itFunzioni.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione Scadenzario", AddressOf GestioneScadenzario, "MineRel.png", "", AddressOf GestioneScadenzario, Me, "Ctrl-S", ModifierKeys.None, Key.None))

        Dim itRiconciliazione As MenuItem = GlobalF35.Wpf_SetMenuItem("Riconciliazione", Nothing, "INet.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        itRiconciliazione.Items.Add(GlobalF35.Wpf_SetMenuItem("Togli", Sub() Riconc_Del(), "DELALL.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        itRiconciliazione.Items.Add(GlobalF35.Wpf_SetMenuItem("Automatica", Sub() Riconc_Auto(), "reload.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        itRiconciliazione.Items.Add(GlobalF35.Wpf_SetMenuItem("Manuale", Sub() Riconc_Man(), "SchedaLavoro.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        itRiconciliazione.Items.Add(GlobalF35.Wpf_SetMenuItem("Senza Riferimento a Mov.Contabile", Sub() Riconc_Senza(), "auth.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        itFunzioni.Items.Add(itRiconciliazione)

        itFunzioni.Items.Add(GlobalF35.Wpf_SetMenuItem("Crea Movimento di Prima Nota", Sub() NuovoMovCont(), "new.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        itFunzioni.Items.Add(GlobalF35.Wpf_SetMenuItem("Elimina Movimenti Bancari", Sub() DelRecord(), "delete.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        UC_MenuBar.AddMenu(itFunzioni)

    End Sub

    ''' <summary>
    ''' Opens the accounting movement linked to the clicked row. A MOVCONT of zero means the row has
    ''' no linked movement, so only a message is shown.
    ''' </summary>
    Sub LV_Selection_Click(ByVal DRV As DataRowView)
        Dim wIDMovCont As Long = Conv(DRV.Item("MOVCONT"), VariantType.Long, "")
        If wIDMovCont = 0 Then
            Messaggio("Nessun documento trovato", "", True, False, False)
        Else
            ALRINO.FormGestioneMovCont(wIDMovCont)
        End If
    End Sub

    ''' <summary>
    ''' Loads the grid for the selected account and date range. With no account selected it stops
    ''' before touching the registry or the grid.
    ''' </summary>
    Sub FGo()
        Dim ContoBanca As String = Form.GetComboBox_Value(ComboContoCorrente, True)

        If ContoBanca = "" Then
            Messaggio("Inserire il Conto Corrente", "", True, False, False)
            Exit Sub
        End If

        'Memorizzo l'ultimo codice inserito
        Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "FINA14_CC", Conv(ContoBanca, VariantType.String, ""))

        ' From here on the account carries the bank ledger prefix, which is the form
        ' MovimentiBancari receives.
        ContoBanca = Gea.GetGBL_MASTROBANCHE & ContoBanca

        Me.Cursor = Cursors.Wait

        Dim wMovBanca As New MovimentiBancari(Nothing, Nothing)
        wMovBanca.UCWPF_ListaMovimenti(UC_ListWiew, Nothing, ContoBanca, DateTimeDaDataEstr.DateValue, DateTimeADataEstr.DateValue, Me)

        Me.Cursor = Nothing
    End Sub


    Sub ImportaCBI()
        ImportList("CBI")
    End Sub
    Sub ImportaCSV()
        ImportList("CSV")
    End Sub

    ''' <summary>
    ''' TIPO is "CBI" or "CSV" and selects both the file dialog filter and the importer. The dialog
    ''' asks whether imported rows should also be reconciled automatically, and its default answer
    ''' is No.
    ''' </summary>
    Sub ImportList(ByVal TIPO As String)
        Dim ContoBanca As String = Form.GetComboBox_Value(ComboContoCorrente, True)

        If ContoBanca = "" Then
            Messaggio("Inserire il Conto Corrente", "", True, False, False)
            Exit Sub
        End If

        ContoBanca = Gea.GetGBL_MASTROBANCHE & ContoBanca

        Dim wRiconcilia As Boolean = False

        Dim wMsg As String = ""
        wMsg &= "Questa funzione acquisisce i movimenti bancari da file " & TIPO & vbNewLine
        wMsg &= "Procedere solo DOPO avere effettuato una COPIA DEI DATI" & vbNewLine
        wMsg &= vbNewLine
        wMsg &= "E' possibile Riconciliare Automaticamente Movimenti Bancari e Contabili" & vbNewLine
        wMsg &= "Questa funzione collega movimenti con stesso importo e differenza sulla data contabile di 3 giorni al massimo" & vbNewLine
        wMsg &= "Se sono trovati più movimenti che soddisfano i requisiti collega quello che si ritiene  più attinente segnalando il possibile errore" & vbNewLine
        wMsg &= "L'operatore avrà la possibilità di modificare successivamente il collegamento ritenuto non idoneo" & vbNewLine
        wMsg &= vbNewLine
        wMsg &= "Si vuole fare la Riconciliazione Automatica ?" & vbNewLine
        wMsg &= vbNewLine
        If GlobalF35.Wpf_MessageBox(wMsg, "Importazione File " & TIPO & "", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.No, False, False) = System.Windows.Forms.DialogResult.Yes Then
            wRiconcilia = True
        End If

        Me.Cursor = System.Windows.Input.Cursors.Wait

        Dim wMovBanca As New MovimentiBancari(Nothing, Nothing)
        Select Case TIPO
            Case "CBI"
                Dim wFILE As String = GlobForm.OpenDialog("", "Seleziona file da importare", GlobalFileType.TXT)
                ' An empty path means the user cancelled the dialog. Nothing is imported, but the
                ' progress label is still cleared and the list still reloaded below.
                If wFILE <> "" Then
                    wMovBanca.ImportaDaCBI(wFILE, ContoBanca, wRiconcilia, UC_MenuBar.LabelEstr)
                End If
            Case "CSV"
                Dim wFILE As String = GlobForm.OpenDialog("", "Seleziona file da importare", GlobalFileType.CSV)
                If wFILE <> "" Then
                    wMovBanca.ImportaDaCSV(wFILE, ContoBanca, wRiconcilia, UC_MenuBar.LabelEstr, True)
                End If
        End Select

        Me.Cursor = Nothing

        ' The importers receive UC_MenuBar.LabelEstr, so the label is cleared here once the import
        ' ends.
        LabelEstr_SetText(UC_MenuBar.LabelEstr, "", True)

        ' Reloads the grid so newly imported movements appear; this also re-checks that an account
        ' is selected.
        FGo()

    End Sub

    Sub GestioneScadenzario(ByVal sender As Object, ByVal e As EventArgs)
        ALRINO.FormGestionePagamentiDaFatture("", False, 0)
    End Sub
    ''' <summary>
    ''' Each of these wrappers passes a fixed action code to OperazioniMultiRiga. The codes must
    ''' match its Select Case branches exactly, or the action is rejected as "Attività non gestita".
    ''' </summary>
    Sub Riconc_Del()
        Dim TIPOATT As String = "RIC_TOGLI"
        OperazioniMultiRiga(TIPOATT)
    End Sub
    Sub Riconc_Auto()
        Dim TIPOATT As String = "RIC_AUTO"
        OperazioniMultiRiga(TIPOATT)
    End Sub
    Sub Riconc_Man()
        Dim TIPOATT As String = "RIC_MAN"
        OperazioniMultiRiga(TIPOATT)
    End Sub
    Sub Riconc_Senza()
        Dim TIPOATT As String = "RIC_SENZA"
        OperazioniMultiRiga(TIPOATT)
    End Sub

    Sub NuovoMovCont()
        Dim TIPOATT As String = "NUOVOMOVCONT"
        OperazioniMultiRiga(TIPOATT)
    End Sub

    Sub DelRecord()
        Dim TIPOATT As String = "DELMOVBANCA"
        OperazioniMultiRiga(TIPOATT)
    End Sub


    ''' <summary>
    ''' Applies one action code to every selected grid row. Only the first selected row supplies the
    ''' accounting date, the credit/debit side and the CBI causale. These decide the confirmation
    ''' text and, for RIC_MAN, the kind of search used to pick a single accounting movement shared
    ''' by all rows.
    ''' </summary>
    Sub OperazioniMultiRiga(ByVal TIPOATT As String)
        Dim ContoBanca As String = Form.GetComboBox_Value(ComboContoCorrente, True)

        If ContoBanca = "" Then
            Messaggio("Inserire il Conto Corrente", "", True, False, False)
            Exit Sub
        End If

        ContoBanca = Gea.GetGBL_MASTROBANCHE & ContoBanca

        ' Fallback values: today's date, the giroconto causale and the credit side. They are
        ' replaced from the first selected row inside the Try below.
        Dim wDataCont_MovBanca As Date = DateAndTime.Now.Date
        Dim wCausale_MC_PrimaRiga As String = ""
        Dim wCausale_MC As String = Gea.GetGBL_CAUSCONT_GIROCONTO

        Dim wCredDeb_PrimaRiga As String = "C"

        Dim wDesCri As String = ""

        ' Selection is checked before any row is read, so SelectedItems(0) below always exists.
        If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )", "", True, False, False)
            Exit Sub
        End If

        Dim wDRV As DataRowView
        Try

            wDRV = UC_ListWiew.ListView1.SelectedItems(0)

            wDataCont_MovBanca = Conv(wDRV.Item("DATACONT"), VariantType.Date, "")
            wDesCri = Conv(wDRV.Item("DESCRI"), VariantType.String, "")

            Dim IMPORTO_C As Double = Conv(wDRV.Item("IMPORTO_C"), VariantType.Double, "")
            Dim IMPORTO_D As Double = Conv(wDRV.Item("IMPORTO_D"), VariantType.Double, "")

            ' The side becomes "D" only when the debit amount is positive. For example, IMPORTO_C
            ' 0 and IMPORTO_D 120 give "D", while both columns at 0 keep "C".
            If IMPORTO_D > 0 Then wCredDeb_PrimaRiga = "D"

            Dim Causale As String = Conv(wDRV.Item("CAUSALE"), VariantType.String, "")
            ' The CBI causale of the bank row is mapped to an accounting causale. RicercaIDMovCont
            ' later compares this against the incasso and pagamento causali.
            Dim wCausaleCBI As CausaleCBI = Gea.GetCausaleCBI(Causale)
            wCausale_MC = wCausaleCBI.CAUS_MOVCONT

        Catch ex As Exception
            ' Any missing column or failed conversion in the first row ends here, before the
            ' confirmation dialog.
            Messaggio("Err.99 : La griglia non contiene tutti i valori per gestire la Riconciliazione Bancaria", "", True, False, False)
            Exit Sub
        End Try

        Dim Testo As String = ""
        ' Builds the confirmation text for each action code. An unknown code shows a message and
        ' returns before any row is changed.
        Select Case TIPOATT
            Case "RIC_TOGLI"
                Testo = "Viene eliminata la Riconciliazione tra movimenti bancari e contabili" & vbNewLine
            Case "RIC_AUTO"
                Testo = "Tenta di creare la Riconciliazione Automatica tra movimenti bancari e contabili" & vbNewLine
            Case "RIC_MAN"
                Testo = "I movimenti bancari vengono Riconciliati ad un solo Movimento di Prima Nota scelto dall'operatore" & vbNewLine
                Dim wNomeControparte As String = ""
                ' Incasso asks for a debtor and pagamento for a creditor. For other causali the
                ' extra text is skipped, and RicercaIDMovCont goes straight to the accounting
                ' movement search.
                If wCausale_MC = Gea.GetGBL_CAUSCONT_INCASSO Then wNomeControparte = "Debitore"
                If wCausale_MC = Gea.GetGBL_CAUSCONT_PAGAMENTO Then wNomeControparte = "Creditore"
                If wNomeControparte <> "" Then
                    Testo &= vbNewLine
                    Testo &= "Verrà richiesto di associare il " & wNomeControparte & " quindi verranno "
                    Testo &= "mostrate tutte le scadenze chiuse ad esso associate." & vbNewLine
                    Testo &= "Selezionare il " & wNomeControparte & " SOLO se il movimento bancario fa riferimento a UNA SOLA RATA "
                    Testo &= "altrimenti continuare senza alcuna scelta." & vbNewLine
                    Testo &= "Se la scadenza non viene trovata assicurarsi che risulti Chiusa, associata al Conto Corrente "
                    Testo &= "e che riporti la Data Effettivo Pagamento." & vbNewLine
                End If
            Case "RIC_SENZA"
                Testo = "I movimenti bancari si intendono Riconciliati anche se non esiste relativo movimento contabile" & vbNewLine
            Case "NUOVOMOVCONT"
                Testo = "Viene creato un movimento di Prima Nota solo se il Movimento Bancario non è già Riconciliato e se non si tratta di Incasso o Pagamento" & vbNewLine
            Case "DELMOVBANCA"
                Testo = "Elimina i movimenti bancari e i relativi collegamenti con i movimenti contabili" & vbNewLine
            Case Else
                Messaggio("Attività non gestita", "", True, False, False)
                Exit Sub
        End Select
        Testo &= vbNewLine
        Testo &= "Questa operazione verrà svolta su tutte le righe selezionate" & vbNewLine

        Try
            ' The second default button, No, is preselected. Title is the window title, so the
            ' question carries the same caption as the window.
            If GlobalF35.Wpf_MessageBox(Testo & Traduci("Si vuole procedere ?", GlobalLanguage.Corrente, True, True, False) & vbNewLine, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then

                'Recupero l'ID di Prima Nota
                Dim wRifMovCont As Long = 0
                Select Case TIPOATT
                    Case "RIC_MAN"
                        ' The search runs once, and the chosen ID is linked to every selected row.
                        ' A result of zero (nothing picked) leaves the whole operation without
                        ' changing any row.
                        wRifMovCont = RicercaIDMovCont(wCausale_MC, wDataCont_MovBanca, wCredDeb_PrimaRiga, ContoBanca)
                        If wRifMovCont = 0 Then Exit Sub

                End Select

                Dim wDRV1 As DataRowView
                ' The selection is copied into a list before the loop. Writing STATO and MOVCONT
                ' into the rows therefore cannot disturb the enumeration.
                For Each wDRV1 In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()

                    ' Pumps pending UI messages so the window keeps repainting during long
                    ' selections.
                    Form.DoEvents()

                    Dim DATAMOV As Date = Conv(wDRV1.Item("DATACONT"), VariantType.Date, "")

                    Dim DESCRI As String = Conv(wDRV1.Item("DESCRI"), VariantType.String, "")
                    Dim IMPORTO_C As Double = Conv(wDRV1.Item("IMPORTO_C"), VariantType.Double, "")
                    Dim IMPORTO_D As Double = Conv(wDRV1.Item("IMPORTO_D"), VariantType.Double, "")

                    ' The credit amount is used when it is non-zero, otherwise the debit amount.
                    ' For example, C 0 and D 50 give IMPORTO 50 and SEGNO "D". Together with
                    ' account, date and description this forms the movement key.
                    Dim IMPORTO As Double = IMPORTO_C
                    Dim SEGNO As String = "C"
                    If IMPORTO = 0 Then
                        IMPORTO = IMPORTO_D
                        SEGNO = "D"
                    End If

                    Dim CAUSALE As String = Conv(wDRV1.Item("CAUSALE"), VariantType.String, "")

                    Dim wStato As String = ""
                    Dim wMovCont As Long = 0

                    ' Default values are set first, then account, date, amount, side and
                    ' description are copied from the row to address this bank movement.
                    Dim wMovBancaKey As New MovimentiBancari_Chiave()
                    wMovBancaKey.GetKeyDefaultValue()
                    wMovBancaKey.Conto = Conv(ContoBanca, VariantType.String, "")
                    wMovBancaKey.DataCont = Conv(DATAMOV, VariantType.Date, "")
                    wMovBancaKey.Importo = Conv(IMPORTO, VariantType.Double, "")
                    wMovBancaKey.Segno = Conv(SEGNO, VariantType.String, "")
                    wMovBancaKey.Descri = Conv(DESCRI, VariantType.String, "")

                    Dim wMovBanca As New MovimentiBancari(wMovBancaKey, Nothing)

                    ' Creo la descrizione da mettere a fianco della riga in elaborazione
                    Dim wDes As String = ""
                    ' The date and description label both the progress text and any error message
                    ' for this row.
                    wDes = wDes + Conv(DATAMOV, VariantType.String, "") + " - "
                    wDes += Conv(DESCRI, VariantType.String, "")

                    ' Mostro il progresso
                    Dim wLabelEstr As String = Traduci("Elaborazione in corso", GlobalLanguage.Corrente, True, True, False) & " : " & wDes
                    LabelEstr_SetText(UC_MenuBar.LabelEstr, wLabelEstr, True)

                    Form.DoEvents()

                    Try

                        Dim wRiconcilia As Boolean = False

                        ' Each branch sets the state and the linked movement ID, and says whether
                        ' to save them. RIC_TOGLI clears both values. RIC_AUTO and NUOVOMOVCONT
                        ' read their results from properties filled by the preceding call.
                        ' DELMOVBANCA deletes the movement and skips the save.
                        Select Case TIPOATT
                            Case "RIC_TOGLI"
                                wStato = ""
                                wMovCont = 0
                                wRiconcilia = True
                            Case "RIC_AUTO"
                                wMovBanca.RiconciliazioneAutomatica(wMovBancaKey)
                                wMovCont = wMovBanca.RiconciliazioneAutomatica_MovCont
                                wStato = wMovBanca.RiconciliazioneAutomatica_Stato
                                wRiconcilia = True
                            Case "RIC_MAN"
                                wStato = wMovBanca.StatoRiconciliazione_Manuale
                                wMovCont = wRifMovCont
                                wRiconcilia = True
                            Case "RIC_SENZA"
                                wStato = wMovBanca.StatoRiconciliazione_SenzaMovCont
                                wMovCont = 0
                                wRiconcilia = True
                            Case "NUOVOMOVCONT"
                                ' A zero return means no accounting movement was created, so the
                                ' row stays unchanged. On success the new movement is opened for
                                ' editing.
                                If wMovBanca.Riconciliazione_CreaMovCont(wMovBancaKey) <> 0 Then
                                    wMovCont = wMovBanca.RiconciliazioneAutomatica_MovCont
                                    wStato = wMovBanca.RiconciliazioneAutomatica_Stato
                                    wRiconcilia = True

                                    ALRINO.FormGestioneMovCont(wMovCont)
                                End If
                            Case "DELMOVBANCA"
                                wMovBanca.Elimina(Nothing)
                                wRiconcilia = False
                            Case Else
                        End Select

                        ' After saving, the new state and ID are written straight into the grid
                        ' row, so the display updates without a reload.
                        If wRiconcilia Then
                            wMovBanca.Stato = wStato
                            wMovBanca.MovCont = wMovCont

                            wMovBanca.Salva(True, Nothing, Nothing)

                            wDRV1.Item("STATO") = Conv(wStato, VariantType.String, "")
                            wDRV1.Item("MOVCONT") = Conv(wMovCont, VariantType.Long, "")
                        End If

                    Catch ex As Exception
                        ' A failure on one row is reported with its label, and the loop goes on
                        ' with the next selected row.
                        Messaggio("Errore durante l'elaborazione di " & wDes & " : " & ex.Message, "", True, False, False)
                    End Try
                Next
                LabelEstr_SetText(UC_MenuBar.LabelEstr, "", True)
                Me.Cursor = Nothing

                ' Only deletion reloads the list, because deleted rows would otherwise stay
                ' visible in the grid.
                Select Case TIPOATT
                    Case "DELMOVBANCA"
                        FGo()
                End Select

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick one accounting movement ID and returns 0 when nothing is picked or an
    ''' error is swallowed. For incasso or pagamento causali the user first chooses a counterparty.
    ''' The search then lists that party's schedule entries and returns their linked movement ID. In
    ''' every other case it searches accounting movement lines on the bank account for the matching
    ''' side.
    ''' </summary>
    Public Function RicercaIDMovCont(ByVal wCausale_MC_PrimaRiga As String, _
                                     ByVal wDataCont_MovBanca As Date, _
                                     ByVal wCredDeb_PrimaRiga As String, _
                                     ByVal ContoBanca As String) As Long

        Dim IDMovCont As Long = 0

        ' True means the accounting movement search below must still run. It is cleared once a
        ' counterparty has been chosen, even if no schedule entry is then picked.
        Dim SCADENZIARIO As Boolean = True

        Dim ENTINT As String = ""
        If wCausale_MC_PrimaRiga = Gea.GetGBL_CAUSCONT_INCASSO Then ENTINT = "I"
        If wCausale_MC_PrimaRiga = Gea.GetGBL_CAUSCONT_PAGAMENTO Then ENTINT = "P"

        Try

            If ENTINT = "I" Or ENTINT = "P" Then

                Dim CODICE As String = ""
                Dim A As New ANAGRIC_WPF()
                ' The chosen code is read from GBL_W_CODICE_MODIFICATO, and only when the dialog
                ' returns True. Cancelling leaves CODICE empty, and the movement search runs
                ' instead.
                If A.ShowDialog() = True Then CODICE = GBL_W_CODICE_MODIFICATO

                If CODICE <> "" Then


                    Dim wCond_Tipo As String = "Attiva"

                    ' The schedule is filtered on ContoBanca from its fifth character onward, not
                    ' on the full prefixed account passed in.
                    Dim mfiWhere As String = " SC_CONTOCORRENTE = " & CSQL(Mid(ContoBanca, 5), ConvSQL.Testo, False)

                    If CODICE <> "" Then
                        mfiWhere &= " AND SC_CLIFOR = " & CSQL(CODICE, ConvSQL.Testo, False)
                    End If

                    ' Incasso looks at active schedule entries and pagamento at passive ones;
                    ' wCond_Tipo only changes the search window caption.
                    If ENTINT = "I" Then
                        mfiWhere &= " AND SC_TIPO = " & CSQL(GEA_TipoScadenze.Attive, ConvSQL.Intero, False)
                        wCond_Tipo = "Attiva"
                    Else
                        mfiWhere &= " AND SC_TIPO = " & CSQL(GEA_TipoScadenze.Passive, ConvSQL.Intero, False)
                        wCond_Tipo = "Passiva"
                    End If

                    ' Only entries that already point to an accounting movement are listed, since
                    ' that reference is the value returned.
                    mfiWhere &= " AND SC_RIFMOVCONT > " & CSQL(0, ConvSQL.Lungo, False)

                    ' The header shows month/year of the bank date without zero padding, so a
                    ' March date starts with "3/".
                    Dim Intestazione As String = Month(wDataCont_MovBanca) & "/" & Year(wDataCont_MovBanca)

                    Dim LCOLN As String() = {"Num.Documento", "Data Documento", "Periodo/Data Eff.Pagamento", "Importo Pagato", "Note", "ID Mov.Cont"}
                    Dim LCOLC As String() = {"SC_NUMDOC", "SC_DATADOC", "SC_DATAEFFPAG", "SC_IMPPAGATO", "SC_DESCRIPAGAM", "SC_RIFMOVCONT"}
                    Dim LCOLW As Integer() = {80, 90, 90, 90, 130, 80}
                    Dim LRET As String() = {"", "", "", "", "", ""}
                    ' A non-empty result is treated as a selection. LRET then holds the chosen
                    ' row's values in LCOLC order, so index 5 is SC_RIFMOVCONT.
                    Dim ABC As String = GlobForm.LoadSearchForm("SC_SCADENZIARIO", "SC_NUMDOC", "SC_DATAEFFPAG", "", Intestazione, "Ricerca Scadenza " & wCond_Tipo, mfiWhere, Nothing, Nothing, LCOLN, LCOLC, LCOLW, LRET)
                    If ABC <> "" Then
                        Dim wNumero As String = LRET(5)
                        IDMovCont = Conv(wNumero, VariantType.Long, "")
                    End If
                    SCADENZIARIO = False

                End If

            End If
        Catch ex As Exception

        End Try

        Try

            If SCADENZIARIO = True Then
                Dim mfiWhere As String = ""
                Dim ColSearch As String = "DM_IMPDARE"
                mfiWhere = " DM_CODPC = " & CSQL(ContoBanca, ConvSQL.Testo, False)
                ' A bank credit is matched against movement lines with a positive DM_IMPDARE on
                ' the bank account, and a debit against DM_IMPAVERE. The matched column is also
                ' the one shown as "Importo".
                If wCredDeb_PrimaRiga = "C" Then
                    mfiWhere &= " AND DM_IMPDARE > " & CSQL(0, ConvSQL.Numero, False)
                    ColSearch = "DM_IMPDARE"
                Else
                    mfiWhere &= " AND DM_IMPAVERE > " & CSQL(0, ConvSQL.Numero, False)
                    ColSearch = "DM_IMPAVERE"
                End If

                Dim Intestazione As String = Month(wDataCont_MovBanca) & "/" & Year(wDataCont_MovBanca)

                Dim LCOLN As String() = {"Num.Documento", "Data Documento", "Periodo/Data Registrazione", "Importo", "Note", "ID Mov.Cont"}
                Dim LCOLC As String() = {"DM_NUMDOC", "DM_DATADOC", "DM_DATAREG", ColSearch, "DM_DESCRI", "DM_NUMERO"}
                Dim LCOLW As Integer() = {80, 90, 90, 90, 130, 80}
                Dim LRET As String() = {"", "", "", "", "", ""}
                Dim ABC As String = GlobForm.LoadSearchForm("MC_DMOV", "DM_NUMDOC", "DM_DATAREG", "", Intestazione, "Ricerca Movimento Contabile", mfiWhere, Nothing, Nothing, LCOLN, LCOLC, LCOLW, LRET)
                If ABC <> "" Then
                    ' Index 5 corresponds to DM_NUMERO, the accounting movement number returned as
                    ' the ID.
                    Dim wNumero As String = LRET(5)
                    IDMovCont = Conv(wNumero, VariantType.Long, "")
                End If
            End If

        Catch ex As Exception

        End Try
        ' Stays 0 if either search was cancelled or raised an error, which callers read as
        ' "nothing selected".
        RicercaIDMovCont = IDMovCont
    End Function
End Class
