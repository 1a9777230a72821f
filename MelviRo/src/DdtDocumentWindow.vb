' A window for editing a document and its rows. The Loaded handler configures the menu bars, the
' child controls and the combos, relabels the form when TIPO_FORM is "I", loads the data through
' CaricaControlli and, unless it is switched off by configuration, sets up the quick row-insert
' panel. Row actions from the list control go through ListView_Row_KeyManagement. For add and
' select, that method opens a modal DdtRowWindow seeded with header values, then hands the edited
' row back to ClsObj to update and refresh the rows. ClsObj, IsInsert and TIPO_FORM are shared
' state read by most methods here.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports ClsB_Base, ClsB_BaseUC, ClsB_BaseUC_Gruppi
Imports LormeTo, GarroNor
Imports IxleTro

Partial Public Class DdtDocumentWindow
    Inherits System.Windows.Window


    '******************************************************************************
    Private Sub DDT01_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        '******************************************************************************
        Me.Opacity = 0.05
        ' Desc_Form must be replaced before SetWindow on the next line uses it, so the window is
        ' set up with the intervention description.
        If TIPO_FORM = "I" Then Desc_Form = "Gestione Interventi Tecnici"
        GlobalF35.SetWindow(Me, Desc_Form, True, True)
        GeaForm.VerificaCodiceIdentificazione(False)

        'GESTIONE MENUBAR PERLE
        Dim bPuoModificare As Boolean = False
        ' The write permission decides whether the menu bar allows modification. The same check is
        ' repeated further down to hide the popup bar's OK button.
        If Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) = True Then
            bPuoModificare = True
        End If
        ' The menu bar receives IsInsert, the permission flag and a newly constructed DDTClienti
        ' object. Its save, exit, delete, print and cancel-print events are wired to this window's
        ' handlers just below.
        Me.UC_MenuBar.SetControl(IsInsert, New DDTClienti(0L, False, Nothing, Nothing, Nothing, Nothing), bPuoModificare, Nothing, False, False, False, False)
        AddHandler Me.UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler Me.UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler Me.UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler Me.UC_MenuBar.FPrint, AddressOf FPrint
        AddHandler Me.UC_MenuBar.FPrintDelete, AddressOf AnnullaStampa
        ' Row clicks go through LV_Selection_Click_NRiga, which passes SELECTION to
        ' ListView_Row_KeyManagement. Key actions on the list reach ListView_Row_KeyManagement
        ' directly.
        AddHandler Me.UC_ListWiewRighe.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        AddHandler Me.UC_ListWiewRighe.Row_KeyManagement, AddressOf ListView_Row_KeyManagement

        ' The popup bar only has save and exit wired, both to the same handlers as the main menu
        ' bar.
        UC_MenuBarPopup.SetControl(False, True, False)
        AddHandler Me.UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler Me.UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        CreaBarraMenu()

        'imposta Controllo NumDoc
        UC_NumDoc.SetControl("Documento", True, 1000)

        'carica combo Causale
        Gea.SetComboBox_CausaleMagaz(ComboCausale)

        'imposta Controllo Cli/For
        UC_Documenti_CliFor1.SetControl(True, True, "D")
        AddHandler Me.UC_Documenti_CliFor1.CodCliForFattChanged, AddressOf CodCliForFattChanged

        'imposta controllo Dati fatture
        UC_Documenti_DatiFatt1.SetControl(UC_Documenti_CliFor1)
        ' In this window the IBAN panel is hidden and the bill-grouping radio button is shown.
        UC_Documenti_DatiFatt1.PanelIBAN.Visibility = Visibility.Hidden
        UC_Documenti_DatiFatt1.SuperRadioButton_RaggrBolle.Visibility = Visibility.Visible
        AddHandler Me.UC_Documenti_DatiFatt1.CodCliForFatChanged, AddressOf DatiFatt_CodCliforFatChanged
        AddHandler Me.UC_Documenti_DatiFatt1.PagamChanged, AddressOf DatiFatt_PagamChanged

        'imposta controllo Dati spedizioni
        UC_Documenti_DatiSped1.SetControl(UC_Documenti_CliFor1)
        AddHandler Me.UC_Documenti_DatiSped1.CalcolaAspettoColliPeso, AddressOf CalcolaAspettoColliPeso

        'imposta controllo Documenti Jolly
        UC_Documenti_Jolly1.SetControl(Me.UC_Documenti_CliFor1)

        'carica combo Dipendente
        Gea.SetComboBox_Dipendente(Me.ComboDipendente)
        ' Changing the transport start date/time also overwrites the document date (see
        ' DataOraInizTrasp_DateChanged).
        AddHandler Me.DateTimePicker_OraInizTrasp.DateChanged, AddressOf DataOraInizTrasp_DateChanged
        ALRINO.SetLinkTables(Me.LinkTable_Magaz, GEA_SetLinkTable.Anag, "Mag. Provenienza Merce", "", True, True, False)
        AddHandler Me.LinkTable_Magaz.CodChanged, AddressOf MagazChanged

        ' Any exception raised while clearing the checkbox effects is swallowed, so loading always
        ' continues.
        Try
            CheckBoxStampata.Effect = Nothing
            CheckBoxDaFatturare.Effect = Nothing
            CheckBoxFatturata.Effect = Nothing
        Catch ex As Exception

        End Try
        ' The admin panel is hidden by default. For admin users it is shown but kept disabled, so
        ' it can be seen but not edited.
        PanelAmministratore.Visibility = Visibility.Hidden
        If GBLUSER_ADMIN = True Then
            PanelAmministratore.IsEnabled = False
            PanelAmministratore.Visibility = Visibility.Visible
        End If

        ' Only the visibility of the price control changes. Its text fields are still reset to "0"
        ' below when quick insertion is enabled.
        If Gea.VisualizzaPrezziVendita() = False Then
            Me.UC_Prezzo.Visibility = Visibility.Hidden
        End If
        BtnExpCalendar.Visibility = System.Windows.Visibility.Hidden

        ' In intervention mode the shipping panel is hidden, the labels are renamed and the
        ' calendar button is shown. The "invoiced" checkbox is also made read-only.
        If TIPO_FORM = "I" Then
            TabSpedizione.Header = Traduci("Dati Intervento", GlobalLanguage.LINGUA_CORRENTE, True, True, False)
            LabelDipendente.Text = "Tecnico"
            LabelDataOraTrasp.Text = "Data/Ora Inizio Intervento"
            BtnExpCalendar.Visibility = System.Windows.Visibility.Visible
            LabelVsRif.Text = "Difetto Segnalato"
            LabelNote.Text = "Difetto Riscontrato / Note"
            PanelDatiSped.Visibility = Visibility.Hidden
            PanelSegueFattura.IsEnabled = True
            CheckBoxFatturata.IsEnabled = False
        End If

        CheckBoxStampata.Foreground = Brushes.Navy
        CheckBoxDaFatturare.Foreground = Brushes.Navy
        CheckBoxFatturata.Foreground = Brushes.Navy
        ' The data is loaded only after the combos, link tables and labels above are configured,
        ' so the loaded values land in ready controls.
        CaricaControlli()

        If APPLICATION_INSVELOCERIGHE_DISABLE = True Then
            Me.ListView_AllowInsRigheVeloci(False)
        Else
            UC_ListWiewRighe.ShowBtnAllowInsRigheVeloce(True)
            AddHandler Me.UC_ListWiewRighe.AllowInsRigheVeloci_Click, AddressOf ListView_AllowInsRigheVeloci

            PanelInsRighe.Background = Brushes.DarkGray
            ALRINO.SetLinkTables(Me.LinkTableCodArt, GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo", "", True, True, False)
            Me.LinkTableCodArt.TxtDesc.Background = Brushes.White
            Me.LinkTableCodArt.TxtDesc.MaxLength = 50

            SettaControlQta("")
            ' The quantity field starts from the global default quantity, passed both as a value
            ' and as its string form.
            Me.UC_Qta.Quantita = Gea.GEAQTA_SetQta(Me.UC_Qta.Quantita, Gea.GBL_DEFAULTQTA, CStr(Gea.GBL_DEFAULTQTA))

            Me.UC_Prezzo.TxtPrezzo.Text = "0"
            Me.UC_Prezzo.TxtSc1.Text = "0"
            Me.UC_Prezzo.TxtSc2.Text = "0"
            Me.UC_Prezzo.TxtSc3.Text = "0"
            Me.TxtPercProvvAg.Text = "0"
            Me.TxtPercProvvSub.Text = "0"
            Me.TxtLottoInsRighe.Text = ""
            PanelInsRighe.ToolTip = Traduci("Per inserire velocemente una nuova riga senza dover accedere alla pagina di popup occorre" & vbNewLine & _
                                          "inserire i dati in questi spazi e confermare con il comando di 'Inserimento Nuova Riga' posizionato a destra", GlobalLanguage.LINGUA_CORRENTE, True, True, True)

            AddHandler Me.LinkTableCodArt.CodChanged, AddressOf CodArtChanged
            AddHandler Me.UC_Prezzo.ScontiChanged, AddressOf ScontiChanged
            AddHandler Me.UC_Qta.QtaChanged, AddressOf QtaDocChanged

            Me.BtnInsertRow.ToolTip = Traduci("Inserisci Ultima Riga (Ctrl-I)", GlobalLanguage.LINGUA_CORRENTE, True, True, False)
            Dim commandIns As New RoutedCommand
            commandIns.InputGestures.Add(New KeyGesture(Key.I, ModifierKeys.Control))
            Me.CommandBindings.Add(New CommandBinding(commandIns, AddressOf InsRigaVeloce))

        End If

        ' When editing an existing document the key panel is disabled, so the document key cannot
        ' be changed after loading.
        If IsInsert = False Then
            PanelKey.IsEnabled = False
        End If
        If Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) = False Then
            UC_MenuBarPopup.BtnOK.Visibility = Visibility.Hidden
        End If

        ' This flag is set to True only after every control above has been configured and loaded.
        PagamChanged_Enabled = True

        ' The opacity rises from 0.05 to 1 only here, so the window becomes fully visible only
        ' after setup completes without an exception.
        Me.Opacity = 1
    End Sub

    '******************************************************************************
    Private Sub DDT01_WPF_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        '******************************************************************************
        If Gea.IsNewUserAlriNo() = True Then
            ' The help is shown only for a new user whose document total is still below 1.
            If Gea.GBL_TOTALI_NUMDDT < 1 Then
                'è ancora il primo utilizzo dell'utente?
                If bVisualizzatoAiutoNuovoUtente = True Then
                    ' Once the help has been shown, later activations of the window exit here
                    ' without showing it again.
                    Exit Sub
                End If
                bVisualizzatoAiutoNuovoUtente = True
                [Global].ShowInfoHTML("WDOC01_I.HTM", "Inserisci i dati e le righe del documento quindi premi 'F9'" & vbNewLine & _
                                    "oppure fai click sulle icona qui sopra per stamparlo", True, 5, UC_MenuBar.Btn_Print)
            End If
        End If
    End Sub

    '******************************************************************************
    Private Sub DataOraInizTrasp_DateChanged(ByVal Data As DateTime)
        '******************************************************************************
        Me.UC_NumDoc.DateDataDoc.DateValue = Data
    End Sub

    '******************************************************************************
    Public Sub CaricaControlli()
        '******************************************************************************
        UC_Documenti_DatiFatt1.EventDisabled = True
        ' Key controls are loaded before the other controls. The DatiFatt control's EventDisabled
        ' flag is on during both calls and cleared only afterwards.
        Me.AssociaControlliKey(GlobalIOMode.IM_LOAD)
        Me.AssociaControlli(GlobalIOMode.IM_LOAD, True, False)
        UC_Documenti_DatiFatt1.EventDisabled = False
    End Sub

    '******************************************************************************
    Public Sub LV_Selection_Click_NRiga(ByVal NRiga As Integer)
        '******************************************************************************
        If ClsObj.ListView_Row_EventRowClickEnabled = False Then Exit Sub
        ' The click flag is cleared while the row is handled, so clicks arriving while the row
        ' dialog is open are ignored. ListView_Row_KeyManagement catches every exception, so the
        ' flag is always restored.
        ClsObj.ListView_Row_EventRowClickEnabled = False
        ListView_Row_KeyManagement(GlobalManagementFunction.SELECTION, NRiga)
        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub

    '******************************************************************************
    Public Sub ListView_Row_KeyManagement(ByVal Funct As GlobalManagementFunction, ByVal Riga As String)
        '******************************************************************************
        Try

            ' If no document object is loaded, nothing happens. Any exception below is reported
            ' and not rethrown, and the list is then left as it was.
            If ClsObj Is Nothing = False Then

                ' For ADDNEW the current row is reset to defaults before the index check further
                ' down. A new row therefore starts empty even if its index is within range.
                If Funct = GlobalManagementFunction.ADDNEW Then
                    ClsObj.DDTCliente_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.DDTCliente_Riga_Current)
                End If

                Dim bHideInsRowFast As Boolean = False
                Dim bTornaIndietro As Boolean = False
                ' For SELECTION, cancelling the dialog returns early and leaves the list
                ' untouched. For ADDNEW the list update still runs.
                If Funct = GlobalManagementFunction.SELECTION Then
                    bTornaIndietro = True
                End If

                ' First-use hint: for a new user with no documents and no rows yet, the
                ' quick-insert panel is highlighted yellow and a tooltip is shown.
                If Funct = GlobalManagementFunction.ADDNEW Then
                    If Gea.IsNewUserAlriNo() = True Then
                        If Gea.GBL_TOTALI_NUMDDT < 1 Then
                            If ClsObj.DDTCliente_Righe.Count = 0 Then
                                PanelInsRighe.Background = Brushes.Yellow
                                [Global].Wait(0.1)
                                Form.DoEvents()
                                Dim s As String
                                s = "Per rendere più veloce l'inserimento delle righe" & vbNewLine & _
                                    "puoi usare i controlli posti sopra la griglia"
                                GlobalF35.MessaggioToolTop(s, 4, Me.UC_MenuBar.Btn_Print, 0, 0, Nothing)
                            End If
                        End If
                    End If
                End If

                Select Case Funct
                    Case GlobalManagementFunction.ADDNEW, GlobalManagementFunction.SELECTION
                        ' An index beyond the row count is treated as a new row. For example, with
                        ' 3 rows and Riga "4", the current row gets defaults and bTornaIndietro
                        ' becomes False, so even a SELECTION that is cancelled still runs the list
                        ' update.
                        If Conv(Riga, VariantType.Integer, "") > ClsObj.DDTCliente_Righe.Count Then
                            ClsObj.DDTCliente_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.DDTCliente_Riga_Current)
                            bTornaIndietro = False
                        ElseIf Funct = GlobalManagementFunction.SELECTION Then
                            ClsObj.DDTCliente_Riga_Current = ClsObj.DDTCliente_Righe.Item(Conv(Riga, VariantType.Integer, ""))
                        End If

                        ' The window is dimmed while the modal row dialog is open. Every path
                        ' restores the opacity, including the early exit and the Catch block.
                        Me.Opacity = 0.5
                        Dim w As New DdtRowWindow()
                        w.Riga = ClsObj.DDTCliente_Riga_Current
                        ' The row dialog is seeded with header values (customer, site, currency,
                        ' agents, payment, language, date, CONAI percent, warehouse, reason) read
                        ' from the header controls at the moment it opens.
                        w.CodCliFor = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String, "")
                        w.CodSedeOp = Conv(UC_Documenti_CliFor1.TextCodSedeOp.Text, VariantType.String, "")
                        If TIPO_FORM = "I" Then
                            w.IsIntervento = True
                        End If
                        w.Valuta = Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa, True)
                        w.CodAgente = Conv(Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Agente, True), VariantType.String, "")
                        w.CodSubAgente = Conv(Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_SubAgente, True), VariantType.String, "")
                        w.CodPagam = Conv(Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Pagam, True), VariantType.String, "")
                        w.Lingua = Conv(UC_Documenti_DatiFatt1.SuperRadioButton_Lingua.SelectedIndex, VariantType.Integer, "")
                        w.DataDoc = Conv(UC_NumDoc.DateDataDoc.DateValue, VariantType.Date, "")
                        w.PercCONAI = Conv(UC_Documenti_DatiSped1.TxtPercConai.Text, VariantType.Single, "")
                        w.Magaz = Conv(Me.LinkTable_Magaz.TxtCod.Text, VariantType.String, "")
                        w.Causale = Form.GetComboBox_Value(Me.ComboCausale, True)
                        w.Owner = Me

                        ' ShowDialog returns a nullable Boolean. Only True takes the edited row
                        ' back; False or Nothing counts as cancel and sets bHideInsRowFast.
                        If w.ShowDialog Then
                            ClsObj.DDTCliente_Riga_Current = w.Riga
                        Else
                            bHideInsRowFast = True
                            If bTornaIndietro = True Then
                                Me.Opacity = 1
                                Exit Sub
                            End If
                        End If
                        Me.Opacity = 1
                End Select
                ' The list is rebuilt with the original function, row index and current row. After
                ' a cancel, a second call with HIDE_INSROWFAST follows.
                ClsObj.DDTCliente_Righe = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.DDTCliente_Righe, ClsObj.DDTCliente_Riga_Current)

                If bHideInsRowFast = True Then
                    ClsObj.DDTCliente_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.HIDE_INSROWFAST, Riga, ClsObj.DDTCliente_Righe, ClsObj.DDTCliente_Riga_Current)
                End If

                ClsObj.RefreshListView_Righe(True, True, False)
            End If

        Catch ex As Exception
            ' On error the opacity is restored and the message is shown instead of being rethrown.
            Me.Opacity = 1
            MessageBox.Show(ex.Message, Me.Title, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

End Class
