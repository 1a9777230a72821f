''' <summary>
''' Edits one purchase document, backed by a LormeTo.FatturaFornitore held in ClsObj: a supplier
''' invoice, or a supplier transport document when DDT_Fatt is "D". On load the window wires the
''' menu bar, the line list and the linked-field events. CaricaControlli then builds ClsObj from
''' KeyID and copies it into the controls through AssociaControlli in Read mode; saving runs the
''' same bindings in Write mode and calls ClsObj.Salva. Lines change through
''' ListView_Row_KeyManagement or the quick-insert panel. Each change to lines, expenses or payment
''' triggers ValorizzaTotaliFattura, which pushes the controls into ClsObj without saving and
''' refreshes the totals. Most menu commands save, remember the document number, run an operation
''' and reload the window from that number, while several Boolean fields act as gates that silence
''' events while the form is being filled.
''' </summary>
Public Class PurchaseInvoiceWindow
    ''' <summary>
    ''' Document mode passed by the caller. "D" selects the transport-document variant: a causal
    ''' combo, hidden invoice panels and fewer menu items. Any other value is passed on as the
    ''' filter for the invoice-type combo.
    ''' </summary>
    Private DDT_Fatt As String = ""
    ''' <summary>
    ''' Saved, cleared while ClsObj.Valorizza runs, and then restored to its previous value by
    ''' ValorizzaTotaliFattura.
    ''' </summary>
    Protected DataGridEvent_Enabled As Boolean = False

    ''' <summary>
    ''' Document number used to load ClsObj. Menu commands overwrite it with the number assigned by
    ''' a save, or returned by an operation, before reloading the window.
    ''' </summary>
    Private KeyID As Long
    ''' <summary>
    ''' True for a new document. It keeps the key panel editable, lets AssociaControlliKey write the
    ''' key back, and makes a Read prefill the dates with the values kept from the last inserted
    ''' document.
    ''' </summary>
    Private IsInsert As Boolean
    ''' <summary>
    ''' Gate for DatiFatt_PagamChanged. It stays False until the end of the Loaded handler, so
    ''' binding the stored document does not overwrite its bank and payment fields with defaults.
    ''' </summary>
    Private PagamChanged_Enabled As Boolean = False

    ''' <summary>
    ''' The document being edited. A fresh instance replaces it on every Read in AssociaControlli
    ''' and in EliminaRecord, so any reference to the previous object is stale after
    ''' CaricaControlli.
    ''' </summary>
    Private ClsObj As LormeTo.FatturaFornitore
    ''' <summary>
    ''' Accounting movement number copied from ClsObj after each successful save. While it is 0,
    ''' saving an insert shows the assigned protocol number.
    ''' </summary>
    Public NumMovCont As Long = 0
    ''' <summary>
    ''' Default counter-account proposed in the quick-insert panel. It starts from the global
    ''' setting and is replaced by the supplier's own value when the invoicing supplier changes.
    ''' </summary>
    Private wContrAcq_Default As String = LormeTo.Gea.GetGBL_CONTRACQ
    ''' <summary>
    ''' Gate for ValorizzaTotaliFattura, turned off during CaricaControlli so the Read binding does
    ''' not recalculate halfway through loading.
    ''' </summary>
    Private ValorizzaTotaliFattura_Enabled As Boolean = True
    ''' <summary>
    ''' Line count taken right after the last Read. A different count at save time forces the lines
    ''' to be rewritten. Example: 5 lines are loaded and one is deleted, so 4 &lt;&gt; 5 and
    ''' LoadRighe becomes True.
    ''' </summary>
    Private AssociaControlli_Read_NRighe As Integer = 0
    ''' <summary>
    ''' Price last returned by LeggiListino, or 0 when none was found. A positive quick-insert price
    ''' that differs from it is written back to the purchase price list.
    ''' </summary>
    Private wPrezzoLetto As Double = 0

    ''' <summary>
    ''' Only stores the arguments; all loading happens in the Loaded handler, so these values must
    ''' be set before the window is shown.
    ''' </summary>
    Sub New(ByVal iKeyID As Long, ByVal iIsInsert As Boolean, ByVal iDDT_Fatt As String)

        ' La chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        KeyID = iKeyID
        IsInsert = iIsInsert
        DDT_Fatt = iDDT_Fatt
    End Sub

    ''' <summary>
    ''' Picks the title from DDT_Fatt. "D" and "F" get their own titles; any other value keeps the
    ''' combined default set on the first line.
    ''' </summary>
    Public Function GetWindowTitle() As String

        GetWindowTitle = "Gestione Fatture e Documenti di Trasporto Passivi"
        Select Case DDT_Fatt
            Case "D" : GetWindowTitle = "Gestione Documenti di Trasporto Passivi"
            Case "F" : GetWindowTitle = "Gestione Fatture Passive"
        End Select

    End Function

    ''' <summary>
    ''' Builds the window in a fixed order: handlers and menus first, then combos and link tables,
    ''' then CaricaControlli, and only after that the quick-insert panel and PagamChanged_Enabled.
    ''' This way events raised while the controls are filled find their gates closed. The window
    ''' stays almost transparent until setup is over.
    ''' </summary>
    Private Sub FORN01_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Me.Opacity = 0.05
        ClsB_Base.GlobalF35.SetWindow(Me, GetWindowTitle, True, True)
        GarroNor.GeaForm.VerificaCodiceIdentificazione()

        ' The menu bar first gets a blank FatturaFornitore; AssociaControlli later hands it the
        ' loaded ClsObj through SetClsLink.
        Me.UC_MenuBar.SetControl(Me.IsInsert, New LormeTo.FatturaFornitore)
        AddHandler Me.UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler Me.UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler Me.UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler Me.UC_MenuBar.FPrint, AddressOf FPrint
        AddHandler Me.UC_ListWiewRighe.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        AddHandler Me.UC_ListWiewRighe.Row_KeyManagement, AddressOf ListView_Row_KeyManagement

        AddHandler Me.DateTimeDataProt.DateChanged, AddressOf DataOraDataProt_DateChanged
        AddHandler Me.UC_NumDoc.DateDataDoc.DateChanged, AddressOf DataOraDataDoc_DateChanged

        CreaBarraMenu()

        Me.UC_NumDoc.SetControl("Documento", True, 1000)
        Me.UC_NumPartita.SetControl("Partita", False, 1000)

        ' In transport mode the shared combo lists warehouse causals and both invoice panels are
        ' hidden. Otherwise it lists invoice types filtered by DDT_Fatt and the invoiced checkbox
        ' is hidden.
        Select Case Me.DDT_Fatt
            Case "D"
                Me.LabelTipoDocCausale.Text = ClsB_Base.Global.Traduci("Causale")
                LormeTo.Gea.SetComboBox_CausaleMagaz(Me.ComboTipoDocCausale)
                Me.PanelFatture1.Visibility = System.Windows.Visibility.Hidden
                Me.PanelFatture2.Visibility = System.Windows.Visibility.Hidden

            Case Else
                LormeTo.Gea.SetComboBox_Tipofattura(Me.ComboTipoDocCausale, Me.DDT_Fatt)
                Me.CheckBoxFatturato.Visibility = System.Windows.Visibility.Hidden

        End Select

        LormeTo.Gea.SetComboBox_ContoCorrente(Me.ComboContoCorrente)
        AddHandler Me.UC_Documenti_DatiFatt1.PagamChanged, AddressOf DatiFatt_PagamChanged

        ' Each change of the supplier code fires CodCliForFattChanged, which refreshes the service
        ' and VAT-cash flags and the advance note.
        GarroNor.ALRINO.SetLinkTables(Me.LinkTable_CliFor, LormeTo.GEA_SetLinkTable.Anag, "Fornitore", "", True, True, False)
        AddHandler Me.LinkTable_CliFor.CodChanged, AddressOf CodCliForFattChanged
        GarroNor.ALRINO.SetLinkTables(Me.LinkTable_Magaz, LormeTo.GEA_SetLinkTable.Anag, "Destinazione Merce", "", True, True, False)
        Me.UC_Documenti_DatiFatt1.SetControl_LT(LinkTable_CliFor)
        Me.UC_Documenti_DatiFatt1.SuperRadioButton_RaggrBolle.Visibility = System.Windows.Visibility.Hidden
        AddHandler Me.UC_Documenti_DatiFatt1.SpeseChanged, AddressOf DatiFatt_SpeseChanged
        AddHandler Me.UC_Documenti_DatiFatt1.CodCliForFatChanged, AddressOf DatiFatt_CodCliforFatChanged

        Me.SuperTextNomeFileCliFor.SetControl(ClsB_BaseUC.UCWPF_SuperText.TypeOfText.SimpleText, "Nome File Fornitore")
        Me.SuperTextNomeFileCliFor2.SetControl(ClsB_BaseUC.UCWPF_SuperText.TypeOfText.SimpleText, "Nome File Cert. Conformità")

        If LormeTo.Gea.VisualizzaPrezziAcquisto = False Then Me.UC_Prezzo.Visibility = System.Windows.Visibility.Hidden

        ' The VAT settlement date panel is shown only when the global option for that date is on.
        If LormeTo.Gea.GetGBL_LIQIVAxDATADOC_DATAUTENTE = False Then Me.PanelDataLiqIVA.Visibility = System.Windows.Visibility.Hidden

        Me.LabelNoteCliFor.Background = System.Windows.Media.Brushes.Transparent
        Me.LabelNoteCliFor.Text = ""

        Me.CheckBoxNotUpdatable.Foreground = System.Windows.Media.Brushes.Navy
        Me.CheckBoxFatturato.Foreground = System.Windows.Media.Brushes.Navy
        Me.LabelTotImpon.Foreground = System.Windows.Media.Brushes.Blue
        Me.LabelTotImpos.Foreground = System.Windows.Media.Brushes.Blue
        Me.LabelTotFat.Foreground = System.Windows.Media.Brushes.Blue
        ' The administrator panel is visible only to admin users, and even then it is disabled, so
        ' its fields can be read but not edited.
        Me.PanelAmministratore.Visibility = System.Windows.Visibility.Hidden
        If ClsB_Base.Global.GBLUSER_ADMIN = True Then
            Me.PanelAmministratore.IsEnabled = False
            Me.PanelAmministratore.Visibility = System.Windows.Visibility.Visible
        End If

        ' Must run before the quick-insert setup below and before PagamChanged_Enabled is opened.
        CaricaControlli()

        ' When quick insert is disabled globally, the panel is collapsed. Otherwise it is prepared
        ' with the default counter-account, the default quantity, and a zero price and zero
        ' discounts.
        If ClsB_Base.Global.APPLICATION_INSVELOCERIGHE_DISABLE = True Then
            Me.ListView_AllowInsRigheVeloci(False)
        Else
            Me.UC_ListWiewRighe.ShowBtnAllowInsRigheVeloce()
            AddHandler Me.UC_ListWiewRighe.AllowInsRigheVeloci_Click, AddressOf ListView_AllowInsRigheVeloci
            Me.PanelInsRighe.Background = System.Windows.Media.Brushes.DarkGray

            ' Without accounting, the counter-account field is hidden but still configured and
            ' filled, so quick-inserted lines still carry the default value.
            If LormeTo.Gea.GBL_CONTABILITA = False Then
                Me.LinkTableContr.Visibility = System.Windows.Visibility.Hidden
            End If

            GarroNor.ALRINO.SetLinkTables(Me.LinkTableContr, LormeTo.GEA_SetLinkTable.Contropartita, "", "", True, True, False)
            GarroNor.ALRINO.SetLinkTables(Me.LinkTableCodArt, LormeTo.GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo", "", True, True, False)
            Me.LinkTableContr.TxtCod.Text = wContrAcq_Default
            ' Called with an empty article code, so the quantity control is set up without an
            ' article-specific unit.
            Me.SettaControlQta("")

            Me.UC_Qta.Quantita = LormeTo.Gea.GEAQTA_SetQta(Me.UC_Qta.Quantita,
                                                  LormeTo.Gea.GBL_DEFAULTQTA, LormeTo.Gea.GBL_DEFAULTQTA)
            Me.UC_Prezzo.TxtPrezzo.Text = "0"
            Me.UC_Prezzo.TxtSc1.Text = "0"
            Me.UC_Prezzo.TxtSc2.Text = "0"
            Me.UC_Prezzo.TxtSc3.Text = "0"

            Me.PanelInsRighe.ToolTip = ClsB_Base.Global.Traduci("Per inserire velocemente una nuova riga senza dover accedere alla pagina di popup occorre" & vbCrLf &
                       "inserire i dati in questi spazi e confermare con il comando di 'Inserimento Nuova Riga' posizionato a destra", , , , True)

            AddHandler Me.LinkTableCodArt.CodChanged, AddressOf CodArtChanged
            AddHandler Me.UC_Qta.QtaChanged, AddressOf QtaDocChanged

            Me.BtnInsertRow.ToolTip = ClsB_Base.Global.Traduci("Inserisci Ultima Riga (Ctrl-I)")
            ' Ctrl-I is bound through a routed command to InsRigaVeloce, which does the same as
            ' pressing BtnInsertRow.
            Dim rc As New System.Windows.Input.RoutedCommand
            rc.InputGestures.Add(New System.Windows.Input.KeyGesture(System.Windows.Input.Key.I, System.Windows.Input.ModifierKeys.Control))
            Me.CommandBindings.Add(New System.Windows.Input.CommandBinding(rc, AddressOf InsRigaVeloce))

        End If
        ' The key fields are locked for existing documents; AssociaControlliKey also never writes
        ' the key back in that case.
        If Me.IsInsert = False Then
            Me.PanelKey.IsEnabled = False
        End If

        ' Without add permission the OK button is hidden; FSave checks the same permission again
        ' before writing.
        If ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.NoPermitAdd) = False Then
            Me.btnOk.Visibility = System.Windows.Visibility.Hidden
        End If

        ' Opened only now, after CaricaControlli, so loading the record did not trigger the bank
        ' and payment defaults.
        Me.PagamChanged_Enabled = True

        Me.Opacity = 1

    End Sub

    ''' <summary>
    ''' Reloads everything from KeyID. Recalculation and the DatiFatt control's events are off while
    ''' the key and the fields are bound, so intermediate states are ignored. A single
    ''' ValorizzaTotaliFattura at the end pushes the loaded values back into ClsObj and refreshes
    ''' the totals. Callers change KeyID and call this to switch the window to another document.
    ''' </summary>
    Sub CaricaControlli()

        Me.ValorizzaTotaliFattura_Enabled = False
        Me.UC_Documenti_DatiFatt1.EventDisabled = True
        ' The key comes first because AssociaControlli builds ClsObj from KeyID.
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Read)
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.Read)
        Me.UC_Documenti_DatiFatt1.EventDisabled = False
        Me.ValorizzaTotaliFattura_Enabled = True
        ValorizzaTotaliFattura()

    End Sub

    ''' <summary>
    ''' Row-click handler. The flag on ClsObj blocks re-entry while the line dialog is open and is
    ''' set again afterwards; ListView_Row_KeyManagement catches its own exceptions, so the reset is
    ''' reached.
    ''' </summary>
    Public Sub LV_Selection_Click_NRiga(ByVal NRiga As Integer)
        If Me.ClsObj.ListView_Row_EventRowClickEnabled = False Then Exit Sub

        Me.ClsObj.ListView_Row_EventRowClickEnabled = False

        ListView_Row_KeyManagement(ClsB_Base.Global.GlobalManagementFunction.Open, NRiga)

        Me.ClsObj.ListView_Row_EventRowClickEnabled = True

    End Sub

    ''' <summary>
    ''' Opens the line dialog for Open or Insert and applies the result to ClsObj's line list; other
    ''' functions skip the dialog and go straight to Load_WpfListView_RowManagement. Riga is a
    ''' position given as text, and a value above Count means a new line. Cancelling on an existing
    ''' line returns with nothing changed. Cancelling on a new line still applies the entry and then
    ''' removes it with a Delete at the same position, and totals are not recalculated.
    ''' </summary>
    Public Sub ListView_Row_KeyManagement(ByVal Funct As ClsB_Base.Global.GlobalManagementFunction, ByVal Riga As String)
        Dim v_V As Boolean
        Dim ConfermaSalva As Boolean

        Try
            If Not (ClsObj Is Nothing) Then

                Select Case Funct
                    Case ClsB_Base.Global.GlobalManagementFunction.Insert
                        ' Insert always starts from a default line, whatever line was current
                        ' before.
                        Me.ClsObj.FattureFornitore_Riga_Current = Me.ClsObj.LoadListView_RowManagement_SetDefault(Me.ClsObj.FattureFornitore_Riga_Current)
                End Select
                ConfermaSalva = False
                v_V = False
                ' v_V marks an edit of an existing line; it is cleared below when the position is
                ' past the end.
                If Funct = ClsB_Base.Global.GlobalManagementFunction.Open Then v_V = True

                Select Case Funct
                    Case ClsB_Base.Global.GlobalManagementFunction.Open, _
                        ClsB_Base.Global.GlobalManagementFunction.Insert

                        ' Example: with 3 lines, Riga "4" gives a default line and sets v_V to
                        ' False even for Open, so a cancel removes the placeholder instead of
                        ' returning early.
                        If ClsB_Base.Global.Conv(Riga, VariantType.Integer) > Me.ClsObj.FattureFornitore_Righe.Count Then
                            Me.ClsObj.FattureFornitore_Riga_Current = Me.ClsObj.LoadListView_RowManagement_SetDefault(Me.ClsObj.FattureFornitore_Riga_Current)
                            v_V = False
                        ElseIf Funct = ClsB_Base.Global.GlobalManagementFunction.Open Then

                            ' Open within range: the selected line becomes current before the
                            ' dialog receives it.
                            Me.ClsObj.FattureFornitore_Riga_Current = Me.ClsObj.FattureFornitore_Righe.Item(ClsB_Base.Global.Conv(Riga, VariantType.Integer))

                        End If

                        Me.Opacity = 0.5 '' Disattiva l'opacità in modo da far capire che la finestra è disattivata 

                        ' The dialog receives the header context it needs to price and validate
                        ' the line: supplier, currency, document date and warehouse.
                        Dim Finestra As New SupplierInvoiceLineWindow()
                        Finestra.DDT_Fatt = Me.DDT_Fatt
                        Finestra.Riga = Me.ClsObj.FattureFornitore_Riga_Current
                        Finestra.CodCliFor = ClsB_Base.Global.Conv(Me.LinkTable_CliFor.TxtCod.Text, VariantType.String)
                        Finestra.Valuta = ClsB_Base.Form.GetComboBox_Value(Me.UC_Documenti_DatiFatt1.Combo_Divisa)
                        Finestra.DataDoc = ClsB_Base.Global.Conv(Me.UC_NumDoc.DateDataDoc.DateValue, VariantType.Date)
                        Finestra.Magaz = ClsB_Base.Global.Conv(Me.LinkTable_Magaz.TxtCod.Text, VariantType.String)

                        Finestra.Owner = Me

                        If Finestra.ShowDialog Then
                            Me.ClsObj.FattureFornitore_Riga_Current = Finestra.Riga

                        Else
                            ConfermaSalva = True
                            ' Cancelling on an existing line leaves the list and the totals
                            ' untouched.
                            If v_V Then
                                Me.Opacity = 1
                                Exit Sub
                            End If

                        End If

                        Me.Opacity = 1
                End Select
                Me.ClsObj.FattureFornitore_Righe = Me.ClsObj.Load_WpfListView_RowManagement(Funct, Riga,
                                                                                            Me.ClsObj.FattureFornitore_Righe,
                                                                                            Me.ClsObj.FattureFornitore_Riga_Current)
                ' A new line that was cancelled is removed from the same position where it was
                ' just applied.
                If ConfermaSalva Then Me.ClsObj.FattureFornitore_Righe = Me.ClsObj.Load_WpfListView_RowManagement(ClsB_Base.Global.GlobalManagementFunction.Delete, Riga, Me.ClsObj.FattureFornitore_Righe, Me.ClsObj.FattureFornitore_Riga_Current)

                Me.ClsObj.RefreshListView_Righe()

                ' Totals are recalculated only when a line was accepted.
                If ConfermaSalva = False Then
                    ValorizzaTotaliFattura()

                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds the Funzioni, Importa and Stampe menus. Items depend on add permission, on DDT_Fatt
    ''' (invoice-only items are skipped for "D") and on global options; commands that create or
    ''' import data are added only with add permission. The linked-movement items also register the
    ''' Ctrl-S, Ctrl-P and Ctrl-M shortcuts.
    ''' </summary>
    Sub CreaBarraMenu()

        Dim MnuFunzioni As New System.Windows.Controls.MenuItem

        MnuFunzioni.Header = ClsB_Base.Global.Traduci("Funzioni")

        If LormeTo.Gea.VisualizzaPrezziAcquisto = True Then
            MnuFunzioni.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Riconciliazione Contabile Quantità e Prezzi", AddressOf RiconciliazioneContabile, "IMoney.png"))
        End If


        If ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.NoPermitAdd) = True Then
            Dim MnuGenera As System.Windows.Controls.MenuItem = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Genera", , "inew.png")
            MnuGenera.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Duplica Documento", AddressOf DuplicaDocumento, "copy.png"))

            If Me.DDT_Fatt <> "D" Then
                MnuGenera.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Autofattura", AddressOf CreaAutoFattura, "MelviRo.png"))

                MnuGenera.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Movimento di Prima Nota di Anticipo", AddressOf CreaMovcAnticipo, "IMoney.png"))
            End If

            If LormeTo.Gea.GetGBL_DISTINTABASE = True Then MnuGenera.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Movimento di Assemblaggio Primo Livello (presso Fornitore)", AddressOf Assemblaggio, "Assembly.png"))

            MnuGenera.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Versamento in Magazzino Verticale", AddressOf EsportaMagazVerticale, "LW_CSV.gif"))

            MnuFunzioni.Items.Add(MnuGenera)
        End If

        Dim MnuMovColl As System.Windows.Controls.MenuItem

        Dim VisualizzaOpzioniCont As Boolean = True

        MnuMovColl = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Movimenti Collegati", , "ifolder.png")
        ' Transport documents get no schedule or accounting-movement items; the warehouse-movement
        ' item is added in every mode.
        Select Case Me.DDT_Fatt
            Case "D"
            Case Else
                MnuMovColl.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Gestione Scadenzario", AddressOf GestioneScadenzario, "MineRel.png", , AddressOf GestioneScadenzario, Me, "Ctrl-S"))
                MnuMovColl.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Gestione Movimento Contabile", AddressOf GestioneMovCont, "SelnoMex.png", , AddressOf GestioneMovCont, Me, "Ctrl-P"))
        End Select

        MnuMovColl.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Gestione Movimento Magazzino", AddressOf GestioneMovMag, "MineLia.png", , AddressOf GestioneMovMag, Me, "Ctrl-M"))


        MnuFunzioni.Items.Add(MnuMovColl)

        Me.UC_MenuBar.AddMenu(MnuFunzioni)


        If ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.NoPermitAdd) = True Then
            Dim MnuImporta As System.Windows.Controls.MenuItem = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Importa")

            MnuImporta.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Righe Offerte", AddressOf ImportaPreventivi, "Import.png"))

            MnuImporta.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Righe Ordini", AddressOf ImportaOrdini, "Import.png"))
            If Me.DDT_Fatt <> "D" Then
                MnuImporta.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Documenti di Trasporto", AddressOf ImportaDDT))
            End If

            MnuImporta.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Fatture da Compensare", AddressOf ImportaFattureDaCompensare))

            Me.UC_MenuBar.AddMenu(MnuImporta)

        End If


        Dim MnuStampe As System.Windows.Controls.MenuItem = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Stampe")
        Dim VisualizzaOpzioniContStampe As Boolean = True


        Dim MnuEtic As System.Windows.Controls.MenuItem = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Etichette", , "barcode.png")
        MnuEtic.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Configurazione Formato Etichette", AddressOf GarroNor.ALRINO.Configurazione_Etichette_FromWindow, "iService.png"))
        MnuEtic.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem(ClsB_Base.Global.GetLabel_StampaEtichetteArticolo, AddressOf NewStampaEtic, "barcode.png"))

        MnuStampe.Items.Add(MnuEtic)

        Me.UC_MenuBar.AddMenu(MnuStampe)


    End Sub
    ''' <summary>
    ''' Closes the dialog with False; unsaved edits are discarded.
    ''' </summary>
    Private Sub btnCancel_Click()
        Me.DialogResult = False

    End Sub

    ''' <summary>
    ''' Closes with True only after a successful save, so a failed validation or a No at the
    ''' confirmation keeps the window open.
    ''' </summary>
    Private Sub btnOk_Click()
        If Not FSave() Then Exit Sub
        Me.DialogResult = True
    End Sub


    ''' <summary>
    ''' Binds the key and all fields back, saves through AssociaControlli and returns its result.
    ''' Without write permission it shows a message and returns True without writing anything. The
    ''' window is disabled during the save and then restored to its previous IsEnabled state. For
    ''' inserts, the registration and document dates are kept in LormeTo.Gea, where the next Read of
    ''' a new document picks them up. Menu commands pass False to skip the confirmation prompt.
    ''' </summary>
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean

        If ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.NoPermitAdd) = False Then
            ClsB_Base.Global.Messaggio("Non si posseggono i permessi in scrittura")
            Return True
        End If

        Dim Stato As Boolean = Me.IsEnabled
        Me.IsEnabled = False

        Me.AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Write)

        FSave = Me.AssociaControlli(ClsB_Base.Global.GlobalIOMode.Write, ChiediConferma)

        If Me.IsInsert Then
            LormeTo.Gea.FORN01WPF_SalvaDataReg = Me.DateTimeDataProt.DateValue
            LormeTo.Gea.FORN01WPF_SalvaDataDoc = Me.UC_NumDoc.DateDataDoc.DateValue
        End If

        Me.IsEnabled = Stato

    End Function
    ''' <summary>
    ''' On Read it always shows KeyID in TxtCod. On Write it binds only for new documents, so an
    ''' existing document's key is never taken from TxtCod.
    ''' </summary>
    Public Sub AssociaControlliKey(ByVal Direction As ClsB_Base.Global.GlobalIOMode)
        If Direction = ClsB_Base.Global.GlobalIOMode.Read Or Me.IsInsert Then
            ClsB_Base.Global.BindControl(Direction, Me.KeyID, Me.TxtCod)
        End If
    End Sub

    ''' <summary>
    ''' Copies data between ClsObj and the controls in the given direction, using one list of
    ''' BindControl calls for both ways. Read first rebuilds ClsObj from KeyID and ends by filling
    ''' the read-only fields. Write can ask for confirmation, then saves unless SaltaScritturaRecord
    ''' is set. Returns True only when it reaches the end; a declined prompt, save errors or a
    ''' skipped save return False.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True, Optional ByVal SaltaScritturaRecord As Boolean = False) As Boolean

        If Direction = ClsB_Base.Global.GlobalIOMode.Read Then
            ' The new object loads the document and its lines into UC_ListWiewRighe; the KeyID = 0
            ' check below treats a zero key as a new document.
            Me.ClsObj = New LormeTo.FatturaFornitore(Me.KeyID, True, Nothing, Nothing, False, Nothing, Nothing, Me.UC_ListWiewRighe)

            Me.AssociaControlli_Read_NRighe = Me.ClsObj.FattureFornitore_Righe.Count

            If Me.KeyID = 0 Then
                If (Me.DDT_Fatt = "D") Then
                    ' New transport documents get the global default type for supplier transport
                    ' documents.
                    Me.ClsObj.TipoDocumento = LormeTo.Gea.GetGBL_TIPOFATTURA_DDTFORN
                End If
            End If
        End If


        If Direction = ClsB_Base.Global.GlobalIOMode.Write Then
            ' Saving an insert always starts from KeyID 0; callers read the assigned number back
            ' from ClsObj.Numero.
            If Me.IsInsert Then Me.KeyID = 0

            If ChiediConferma Then
                Dim Msg As String = ClsB_Base.Global.Traduci("Si vuole salvare la registrazione ?")

                If ClsB_Base.GlobalF35.Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then
                    ' Declining returns False before any binding, so ClsObj does not receive the
                    ' edited values.
                    Exit Function

                End If
            End If
        End If

        ' The same combo holds the causal for transport documents and the document type for
        ' invoices, so it binds to a different field in each mode.
        Select Case Me.DDT_Fatt
            Case "D"
                ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Causale, Me.ComboTipoDocCausale, 2, "", "TF_CAUSALE")

            Case Else
                ClsB_Base.Global.BindControl(Direction, Me.ClsObj.TipoDocumento, Me.ComboTipoDocCausale, 2, "", "TF_TIPO")

        End Select

        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Num_Es.Serie, Me.UC_NumDoc.TxtSerie, 1, "", "TF_TIPO_ES")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Num_Es.Numero, Me.UC_NumDoc.TxtNumero, 0, "", "TF_NUMERO_ES")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Num_Es.Ext, Me.UC_NumDoc.TxtExt, 50, "", "TF_TIPOEXT_ES")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Num_Es.Data, Me.UC_NumDoc.DateDataDoc, 0, "", "TF_DATAFAT_ES")

        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.DataReg, Me.DateTimeDataProt, 0, "", "TF_DATAFAT")

        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.CliForFat, Me.LinkTable_CliFor.TxtCod, 5, "", "TF_FORN")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.VsRif, Me.TxtVsRif, 50, "", "TF_VSRIF")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.NomeFileCliFor, Me.SuperTextNomeFileCliFor, 90, "", "TF_NOMEFILE_CLIFOR")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.NomeFileCliFor2, Me.SuperTextNomeFileCliFor2, 90, "", "Documento fornito dalla controparte come certificato di conformità del materiale consegnato")

        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Magaz, Me.LinkTable_Magaz, 0, "", "TF_MAGAZ")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Note, Me.TxtNote, 0, "", "TF_NOTE")

        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.RitAcc, Me.TxtRitAcc, 0, "", "TF_RITACC")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.RitCassaProf, Me.TxtRitCassaProf, 0, "", "TF_RITENASARCO")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.FattServizi, Me.CheckBoxFattServizi, 0, "", "TF_FATT_DI_SERVIZI")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.IVAxCassa, Me.CheckBoxIVAxCassa, 0, "", "TF_IVAXCASSA")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.FattReverseCharge, Me.CheckBoxFattReverseCharge, 0, "", "TF_REVERSE_CHARGE")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.FatturaDiNoleggio, Me.CheckBoxFattNoleggio, 0, "", "TF_FATT_DI_NOLEGGIO")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.FatturaDiTurismo, Me.CheckBoxFattTurismo, 0, "", "TF_FATT_DI_TURISMO")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.IncludiSempreInSpesometro, Me.CheckBoxSpesometroAggiungi, 0, "", "TF_SPESOMETRO_INCLUDI_SEMPRE")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.TogliSempreDaSpesometro, Me.CheckBoxSpesometroTogli, 0, "", "TF_SPESOMETRO_TOGLI_SEMPRE")

        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.ContoCorrente, Me.ComboContoCorrente, 5, "", "TF_CONTOCORRENTE")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.BancaAppoggio.Banca, Me.UC_Documenti_DatiFatt1.TxtBancaAppoggio, 70, "", "TF_BANCAAPP")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.BancaAppoggio.IBAN, Me.UC_Documenti_DatiFatt1.TxtIBAN, 50, "", "TF_IBAN")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.BancaAppoggio.BIC, Me.UC_Documenti_DatiFatt1.TxtBIC, 11, "", "TF_IBAN")

        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Pagam, Me.UC_Documenti_DatiFatt1.Combo_Pagam, 3, "", "TF_PAGAM")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.PagamConv, Me.UC_Documenti_DatiFatt1.TxtPagamConv, 250, "", "TF_PAGAMCONV")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Documenti_Scadenze_RigheSuTesto, Me.UC_Documenti_DatiFatt1.TxtScadenze, 1000, "", "TF_PAGAMCONV")


        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Valuta, Me.UC_Documenti_DatiFatt1.Combo_Divisa, 4, "", "TF_VALUTA")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Iva.Esenz, Me.UC_Documenti_DatiFatt1.Combo_Esenz, 3, "", "TF_ESENZ")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Iva.PercIVA, Me.UC_Documenti_DatiFatt1.TxtPercIVA)
        ' The VAT percentage box is disabled after each binding, so it only shows the value held
        ' by ClsObj.
        Me.UC_Documenti_DatiFatt1.TxtPercIVA.IsEnabled = False


        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Progetto, Me.UC_Documenti_DatiFatt1.Combo_Progetto, 10, "", "TF_PROGETTO")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.SpTrasp, Me.UC_Documenti_DatiFatt1.TxtSpTrasp, 0, "", "TF_SPTRASP")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.SpImb, Me.UC_Documenti_DatiFatt1.TxtSpImb, 0, "", "TF_SPIMB")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.SpMontaggio, Me.UC_Documenti_DatiFatt1.TxtSpMontaggio, 0, "", "TF_SPMONTAGGIO")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.SpIncasso, Me.UC_Documenti_DatiFatt1.TxtSpIncasso, 0, "", "TF_SPINCASSO")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.ScontoAgg, Me.UC_Documenti_DatiFatt1.TxtScontoAgg, 0, "", "TF_SCONTOAGG")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.AnticipoPagato, Me.UC_Documenti_DatiFatt1.TxtAnticipoPagato, 0, "", "TF_PAGATO")

        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.DataComp, Me.DateTimeDataComp, 0, "", "Data Competenza")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.DataLiqIVA, Me.DateTimeDataLiqIVA, 0, "", "Data Liquidazione IVA")

        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Num_Partita.Serie, Me.UC_NumPartita.TxtSerie, 1, "", "TF_TIPO_PARTITA")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Num_Partita.Numero, Me.UC_NumPartita.TxtNumero, 0, "", "TF_NUMERO_PARTITA")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Num_Partita.Ext, Me.UC_NumPartita.TxtExt, 50, "", "TF_TIPOEXT_PARTITA")
        ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Num_Partita.Data, Me.UC_NumPartita.DateDataDoc, 0, "", "TF_DATAFAT_PARTITA")

        If Direction = ClsB_Base.Global.GlobalIOMode.Read Then
            ' New documents take their dates from the last inserted document: the document date
            ' also fills the VAT settlement date, and the registration date also fills the
            ' competence date.
            If Me.IsInsert Then
                Me.UC_NumDoc.DateDataDoc.DateValue = LormeTo.Gea.FORN01WPF_SalvaDataDoc
                Me.DateTimeDataLiqIVA.DateValue = LormeTo.Gea.FORN01WPF_SalvaDataDoc
                Me.DateTimeDataProt.DateValue = LormeTo.Gea.FORN01WPF_SalvaDataReg
                Me.DateTimeDataComp.DateValue = LormeTo.Gea.FORN01WPF_SalvaDataReg
            End If
            ' When called from CaricaControlli this is gated off; CaricaControlli runs it once
            ' itself after loading.
            Me.ValorizzaTotaliFattura()
            ClsB_Base.Global.BindControl(Direction, Me.ClsObj.RifMovMag, Me.TxtRifMovMag)
            ClsB_Base.Global.BindControl(Direction, Me.ClsObj.RifMovCont, Me.TxtRifMovCont)

            ' CheckBoxNotUpdatable shows the inverse of IsUpdatable. Example: IsUpdatable False
            ' ticks the box.
            Dim NoModif As Boolean = ClsB_Base.Global.Conv(Me.ClsObj.IsUpdatable, VariantType.Boolean)
            If NoModif Then
                NoModif = False
            Else
                NoModif = True
            End If
            ClsB_Base.Global.BindControl(Direction, NoModif, Me.CheckBoxNotUpdatable)

            ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Fatturata, Me.CheckBoxFatturato)
            ClsB_Base.Global.BindControl(Direction, Me.ClsObj.Operatore, Me.TxtOperatore)
            ClsB_Base.Global.BindControl(Direction, Me.ClsObj.DataUltMod, Me.DateTimeDataUltMod)

        End If


        ' ValorizzaTotaliFattura uses this to push the edited values into ClsObj without prompting
        ' or saving; it returns False and skips SetClsLink.
        If SaltaScritturaRecord = True Then Return False

        If Direction = ClsB_Base.Global.GlobalIOMode.Write Then
            ' If ClsObj is still valuing the document, the user is asked before saving, and No
            ' returns False.
            If Me.ClsObj.Valorizzazione_FatturaInCorso Then
                Dim M_Err As String = ClsB_Base.Global.Traduci("Valorizzazione fattura ancora in corso. Si consiglia di riprovare tra qualche secondo per non intaccare i saldi del documento.")
                M_Err &= vbCrLf & ClsB_Base.Global.Traduci("Si vuole procedere comunque ?")

                If ClsB_Base.GlobalF35.Wpf_MessageBox(M_Err, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then
                    Exit Function

                End If
            End If

            ' Lines are rewritten only if the line list was accessed, the count changed since the
            ' last Read, or the global option forces it; otherwise LoadRighe stays False.
            Dim LoadRighe As Boolean = Me.ClsObj.LoadListView_RowManagement_Accesso_Avvenuto
            If Me.AssociaControlli_Read_NRighe <> Me.ClsObj.FattureFornitore_Righe.Count Then LoadRighe = True
            If LormeTo.Gea.GBL_DB_RISCRIVISEMPRERIGHEDOC Then LoadRighe = True
            ' Returns the number of validation errors; the menu bar option can skip validation.
            Dim NErrori As Integer = Me.ClsObj.Salva(Me.UC_MenuBar.SaltaControlliValidazione, , , ClsB_Base.Global.Conv(Me.TxtCod.Text, VariantType.String), LoadRighe)

            ' On errors the messages are shown, the faulty lines are highlighted, and False is
            ' returned with the window still open.
            If NErrori > 0 Then
                Me.ClsObj.WPF_VisuaErrore()
                Me.UC_ListWiewRighe.Righe_Evidenzia(Me.ClsObj.Salva_ValidaClasseDettagli_ErroriRiga)
                Exit Function
            End If

            If Me.IsInsert Then   'scrive il num prot nella windows di dialogo  
                ' The protocol message appears only with accounting enabled, a protocol number
                ' assigned, and no accounting movement recorded yet for this window.
                If (LormeTo.Gea.GetGBL_CONTABILITA = True) And (Me.NumMovCont = 0) And (Me.ClsObj.Num_Prot.Numero > 0) Then
                    Dim StrMsg As String = ""
                    StrMsg &= ClsB_Base.Global.Traduci("Protocollo assegnato") & " : " & ClsB_Base.Global.Conv(Me.ClsObj.Num_Prot.Serie, VariantType.String) & ClsB_Base.Global.Conv(Me.ClsObj.Num_Prot.Numero, VariantType.String) & vbCrLf
                    StrMsg &= vbCrLf
                    ClsB_Base.Global.Messaggio(StrMsg)
                End If
            End If
            ' Once a save creates a movement this value is non-zero, which suppresses the protocol
            ' message on later saves from the same window.
            Me.NumMovCont = Me.ClsObj.RifMovCont


        End If

        ' Links the menu bar to the object now held in ClsObj, which a Read has just replaced.
        Me.UC_MenuBar.SetClsLink(Me.ClsObj)


        AssociaControlli = True


    End Function


    ''' <summary>
    ''' Saves without asking, then prints the base layout. Returns True only when the save
    ''' succeeded.
    ''' </summary>
    Function FPrint() As Boolean
        If FSave(False) Then

            Me.ClsObj.Print("Base")

            FPrint = True

        End If


    End Function

    ''' <summary>
    ''' Reloads the document by key and asks it to delete itself. With no errors from Elimina the
    ''' window closes with True; otherwise the messages are shown and the window stays open.
    ''' </summary>
    Sub EliminaRecord()

        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.Write)

        ' Built without the line list control, so the lines on screen are not touched.
        Me.ClsObj = New LormeTo.FatturaFornitore(Me.KeyID, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)

        Dim i As Integer = Me.ClsObj.Elimina(Me.KeyID, Me.UC_MenuBar.SaltaControlliValidazione, True, Nothing)

        If i > 0 Then
            Me.ClsObj.WPF_VisuaErrore()
            Exit Sub
        End If

        Me.DialogResult = True

    End Sub
    ''' <summary>
    ''' Invoice mode only: the selected document type is passed to ClsObj. If reading SelectedValue
    ''' fails, for example with nothing selected, an empty string is passed.
    ''' </summary>
    Private Sub ComboTipoFattura_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboTipoDocCausale.SelectionChanged
        Dim Cod_TF As String

        Select Case Me.DDT_Fatt
            Case "D"
                Exit Sub


        End Select

        Cod_TF = ""
        Try
            Cod_TF = ClsB_Base.Global.Conv(Me.ComboTipoDocCausale.SelectedValue.Value, VariantType.String)
        Catch ex As Exception

        End Try

        Me.ClsObj.CambioTipoDocumento(Cod_TF)

    End Sub


    ''' <summary>
    ''' Reacts to a typed supplier code. While GBL_MINCAR_ANAG is above 0, shorter codes are
    ''' ignored: with 3, "AB" does nothing. Unknown codes also change nothing. A known supplier sets
    ''' the services and VAT-cash boxes; when advances and accounting are both enabled, a positive
    ''' balance on its account is shown as an active advance.
    ''' </summary>
    Sub CodCliForFattChanged(ByVal Cod As String, ByVal DR As System.Data.DataRow)
        Dim M As String

        If LormeTo.Gea.GBL_MINCAR_ANAG > 0 And Cod.Length < LormeTo.Gea.GBL_MINCAR_ANAG Then Exit Sub

        Dim Cli As LormeTo.Anag = LormeTo.Gea.GetAnag(Cod)
        If Cli.Exist = False Then

            Exit Sub
        End If

        Me.CheckBoxFattServizi.IsChecked = Cli.FornDiServizi_F
        Me.CheckBoxIVAxCassa.IsChecked = Cli.HasIVAxCassa

        Me.LabelNoteCliFor.Background = System.Windows.Media.Brushes.Transparent
        Me.LabelNoteCliFor.Text = ""
        If LormeTo.Gea.GBL_GESTIONE_ANTICIPI = True And LormeTo.Gea.GetGBL_CONTABILITA = True Then
            M = ""
            ' The supplier's account code is the supplier master prefix followed by the supplier
            ' code.
            Dim C_Forn As New LormeTo.Conti(LormeTo.Gea.GBL_MASTROFORNITORE & Cod)
            Dim Saldo As Double = C_Forn.GetSaldo

            ' Only a positive balance is shown; zero or negative leaves the label empty and
            ' transparent.
            If Saldo > 0 Then
                M &= ClsB_Base.Global.Traduci("Anticipo attivo") & " : " & String.Format(ClsB_Base.Global.GBL_FORMAT_DOUBLE_S, ClsB_Base.Global.Conv(Saldo, VariantType.Double))
                Me.LabelNoteCliFor.Background = System.Windows.Media.Brushes.LightSalmon
            End If

            Me.LabelNoteCliFor.Text = M
        End If

    End Sub
    ''' <summary>
    ''' Expense fields enter the totals, so any change recalculates them.
    ''' </summary>
    Sub DatiFatt_SpeseChanged()
        Me.ValorizzaTotaliFattura()
    End Sub


    ''' <summary>
    ''' Changing the bank account refreshes the supporting bank exactly like a payment change.
    ''' </summary>
    Private Sub ComboContoCorrente_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboContoCorrente.SelectionChanged
        Me.DatiFatt_PagamChanged()
    End Sub

    ''' <summary>
    ''' Fills bank, IBAN, BIC, cash discount and collection fee from the supplier, the selected
    ''' payment and the chosen account, overwriting whatever the user typed there. Does nothing
    ''' until the Loaded handler opens PagamChanged_Enabled.
    ''' </summary>
    Sub DatiFatt_PagamChanged()
        Dim CCApp As ClsB_Base.Global.Global_ContiCorrente
        Dim Paga As LormeTo.Pagamento


        If Me.PagamChanged_Enabled = False Then Exit Sub


        CCApp = LormeTo.Gea.CaricaBancaAppoggio(Me.LinkTable_CliFor.TxtCod.Text, ClsB_Base.Form.GetComboBox_Value(Me.UC_Documenti_DatiFatt1.Combo_Pagam), ClsB_Base.Form.GetComboBox_Value(Me.ComboContoCorrente))

        ' When no IBAN is stored, CCApp derives it through GetIban_FromAbiCabCC before the fields
        ' are filled.
        If CCApp.IBAN = "" Then CCApp.GetIban_FromAbiCabCC()

        Me.UC_Documenti_DatiFatt1.TxtIBAN.Text = ClsB_Base.Global.Conv(CCApp.IBAN, VariantType.String)
        Me.UC_Documenti_DatiFatt1.TxtBIC.Text = ClsB_Base.Global.Conv(CCApp.BIC, VariantType.String)

        Me.UC_Documenti_DatiFatt1.TxtBancaAppoggio.Text = ClsB_Base.Global.Conv(CCApp.Banca, VariantType.String)


        ' Discount and collection fee come from the payment terms currently selected in the combo.
        Paga = LormeTo.Gea.GetPagam(ClsB_Base.Form.GetComboBox_Value(Me.UC_Documenti_DatiFatt1.Combo_Pagam))

        Me.UC_Documenti_DatiFatt1.TxtScontoAgg.Text = ClsB_Base.Global.Conv(Paga.ScontoCassa, VariantType.String)
        Me.UC_Documenti_DatiFatt1.TxtSpIncasso.Text = ClsB_Base.Global.Conv(Paga.SpIncasso, VariantType.String)

    End Sub

    ''' <summary>
    ''' Invoicing supplier changed inside the DatiFatt control. ClsObj is updated first. For a known
    ''' supplier, its bank account (only once loading has ended), service flag and default
    ''' counter-account are then applied. Bank and payment fields are refreshed in every case, while
    ''' short codes are ignored as in CodCliForFattChanged.
    ''' </summary>
    Sub DatiFatt_CodCliforFatChanged(ByVal NewCod As String)
        If LormeTo.Gea.GBL_MINCAR_ANAG > 0 And NewCod.Length < LormeTo.Gea.GBL_MINCAR_ANAG Then Exit Sub


        Me.ClsObj.CambioCliForFat(NewCod)
        Dim A As LormeTo.Anag = LormeTo.Gea.GetAnag(NewCod)
        If A.EOF = False Then

            If Me.PagamChanged_Enabled Then ClsB_Base.Form.SetComboBox_Value(Me.ComboContoCorrente, ClsB_Base.Global.Conv(A.ContoCorrente_F, VariantType.String))
            Me.CheckBoxFattServizi.IsChecked = A.FornDiServizi_F

            Me.wContrAcq_Default = A.CONTRACQ
            ' The quick-insert counter-account follows the new supplier at once.
            Me.LinkTableContr.TxtCod.Text = Me.wContrAcq_Default

        End If

        DatiFatt_PagamChanged()
    End Sub

    ''' <summary>
    ''' Recalculates the totals. It writes every control into ClsObj without saving and without a
    ''' prompt, runs ClsObj.Valorizza and shows the results, returning at once while the gate is
    ''' closed. Example: taxable 100.00 and exempt 20.00 show as 120.00 in LabelTotImpon, because
    ''' the two are summed.
    ''' </summary>
    Sub ValorizzaTotaliFattura()
        Try
            If Me.ValorizzaTotaliFattura_Enabled = False Then Exit Sub

            ClsB_Base.Global.LabelEstr_SetText(Me.UC_MenuBar.LabelEstr, "Elaborazione in corso")

            Me.Cursor = System.Windows.Input.Cursors.Wait

            Me.AssociaControlli(ClsB_Base.Global.GlobalIOMode.Write, False, True)

            Dim DataGridEvent_Enabled_OK As Boolean = Me.DataGridEvent_Enabled
            Me.DataGridEvent_Enabled = False
            Me.ClsObj.Valorizza()
            Me.DataGridEvent_Enabled = DataGridEvent_Enabled_OK


            ' Shown with two decimals using the current culture's number format.
            Me.LabelTotImpon.Text = String.Format("{0:n2}", Me.ClsObj.GetTotImpon + Me.ClsObj.GetTotEsenz)
            Me.LabelTotImpos.Text = String.Format("{0:n2}", Me.ClsObj.GetTotImpos)
            Me.LabelTotFat.Text = String.Format("{0:n2}", Me.ClsObj.GetTotFat)

            ClsB_Base.Global.LabelEstr_SetText(Me.UC_MenuBar.LabelEstr, "")

            Me.Cursor = Nothing

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Requires a document number, saves, then creates a first-level assembly movement and opens
    ''' it; 0 from CreaAssemblaggioLivello1 means no article has a bill of materials. The window is
    ''' then reloaded from the saved number.
    ''' </summary>
    Sub Assemblaggio(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim n As Long

        If ClsB_Base.Global.Conv(Me.UC_NumDoc.TxtNumero.Text, VariantType.Long) = 0 Then
            ClsB_Base.Global.Messaggio("Inserire il numero documento")
            Exit Sub
        End If

        n = Me.ClsObj.Numero

        If FSave(False) = False Then
            Exit Sub
        End If

        ' A new document has number 0 until FSave assigns one, so the number is read again after
        ' saving; the other generating commands repeat this step.
        If n = 0 Then
            n = Me.ClsObj.Numero
        End If

        Dim NumDoc As Long = Me.ClsObj.CreaAssemblaggioLivello1()

        If NumDoc = 0 Then
            ClsB_Base.Global.Messaggio("Nessun Articolo possiede Distinta Base")
        Else
            GarroNor.ALRINO.FormGestioneMovMag(NumDoc)

        End If

        Me.KeyID = n
        Me.CaricaControlli()

    End Sub


    Sub GestioneMovMag(ByVal sender As Object, ByVal e As System.EventArgs)

        ' 0 means no warehouse movement exists yet; one is created only by a save or a print.
        If Me.ClsObj.RifMovMag = 0 Then
            ClsB_Base.Global.Messaggio("Il movimento sarà creato, se dovuto, solo dopo il salvataggio/la stampa")
            Exit Sub
        End If

        GarroNor.ALRINO.FormGestioneMovMag(Me.ClsObj.RifMovMag)

    End Sub

    Sub GestioneScadenzario(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Opens the payment schedule for this supplier and this document key.
        GarroNor.ALRINO.FormGestionePagamentiDaFatture(Me.LinkTable_CliFor.TxtCod.Text, True, Me.KeyID)

    End Sub

    Sub GestioneMovCont(ByVal sender As Object, ByVal e As System.EventArgs)

        ' As for the warehouse movement, 0 means the accounting movement has not been created yet.
        If Me.ClsObj.RifMovCont = 0 Then
            ClsB_Base.Global.Messaggio("Il movimento sarà creato, se dovuto, solo dopo il salvataggio/la stampa")
            Exit Sub
        End If

        GarroNor.ALRINO.FormGestioneMovCont(Me.ClsObj.RifMovCont)

    End Sub


    ''' <summary>
    ''' After confirmation and a save, CreaNuovoDocumento returns the copy's number, and the window
    ''' reloads to show the copy instead of the original.
    ''' </summary>
    Sub DuplicaDocumento()
        Dim M As String

        M = ""
        M &= ClsB_Base.Global.Traduci("Questo comando crea una copia del documento corrente. Procedere alla duplicazione ?") & vbCrLf
        If ClsB_Base.GlobalF35.Wpf_MessageBox(M, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then

            Exit Sub

        End If


        If FSave(False) Then
            Me.KeyID = Me.ClsObj.CreaNuovoDocumento()
            Me.CaricaControlli()
        End If


    End Sub


    ''' <summary>
    ''' Asks, saves, and imports the lines of the month's transport documents; ImportaDDT returns
    ''' the key that the window then reloads.
    ''' </summary>
    Sub ImportaDDT()
        Dim Messaggio As String

        Messaggio = ""
        Messaggio &= ClsB_Base.Global.Traduci("Saranno importate tutte le righe presenti nei Documenti di Trasporto del mese") & vbCrLf
        Messaggio &= ClsB_Base.Global.Traduci("Si vuole procedere ?") & vbCrLf


        If ClsB_Base.GlobalF35.Wpf_MessageBox(Messaggio, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then

            Exit Sub

        End If

        If FSave(False) Then
            Me.Cursor = System.Windows.Input.Cursors.Wait

            Me.KeyID = Me.ClsObj.ImportaDDT(-1)
            Me.CaricaControlli()

            Me.Cursor = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Quote lines use the same import path as order lines, with the document type switched.
    ''' </summary>
    Sub ImportaPreventivi()
        fImportaOrdini(True)
    End Sub

    Sub ImportaOrdini()
        fImportaOrdini()
    End Sub

    ''' <summary>
    ''' Premium-only. Saves, then lets the user pick supplier orders or quotes for this supplier and
    ''' imports the selection into ClsObj. The window is reloaded from the saved number whether or
    ''' not the picker was confirmed.
    ''' </summary>
    Sub fImportaOrdini(Optional ByVal Preventivi As Boolean = False)
        If LormeTo.GeaPRM.IsPremiumVersion(, True, "FORN01.fImportaOrdini") = False Then Exit Sub

        Dim n As Long
        Dim i As Integer

        n = Me.ClsObj.Numero

        If FSave(False) = False Then
            Exit Sub
        End If

        If n = 0 Then
            n = Me.ClsObj.Numero
        End If

        Me.KeyID = n

        Me.Opacity = 0.5 '' Disattiva l'opacità in modo da far capire che la finestra è disattivata

        Dim Finestra As New GarroNor.SelectDocument_WPF()
        Finestra.TipoDocumento = LormeTo.GEA_TipoDocumento.OrdineFornitori
        If Preventivi = True Then Finestra.TipoDocumento = LormeTo.GEA_TipoDocumento.PreventivoFornitori
        Finestra.InputCodCli = Me.ClsObj.CliForFat

        If Finestra.ShowDialog Then

            Me.Cursor = System.Windows.Input.Cursors.Wait
            i = Me.ClsObj.ImportaOrdini(Finestra.OutputSelected)
            Me.Cursor = Nothing

        End If

        Me.Opacity = 1

        Me.KeyID = n
        Me.CaricaControlli()

    End Sub

    ''' <summary>
    ''' Offsets this supplier invoice against opposite invoices settled by compensation. Checks, in
    ''' order: premium version, valid document date, supplier present, document in euro, a document
    ''' number, and no advance already set. After saving, the chosen invoices are marked and saved,
    ''' and their AnticipoPagato values are summed into this invoice's advance and payment note. A
    ''' giro movement between the customer and supplier accounts is then booked for the sum.
    ''' </summary>
    Sub ImportaFattureDaCompensare()
        Dim M As String
        Dim NumFatt As Long


        If LormeTo.GeaPRM.IsPremiumVersion(, True, "FORN01.ImportaFattDaComp") = False Then Exit Sub


        If LormeTo.GeaPRM.IsValidDateDoc(ClsB_Base.Global.Conv(Me.ClsObj.Num_Es.Data, VariantType.Date)) = False Then Exit Sub


        If ClsB_Base.Global.Conv(Me.LinkTable_CliFor.TxtCod.Text, VariantType.String) = "" Then
            ClsB_Base.Global.Messaggio("Inserire il cliente/fornitore")
            Exit Sub
        End If
        Dim Valuta_Documento As String = ClsB_Base.Global.Conv(ClsB_Base.Form.GetComboBox_Value(Me.UC_Documenti_DatiFatt1.Combo_Divisa), VariantType.String)
        If Valuta_Documento <> LormeTo.Gea.GetGBL_EURO Then
            ClsB_Base.Global.Messaggio("Funzione non disponibile : il documento deve essere in EURO")
            Exit Sub
        End If

        If ClsB_Base.Global.Conv(Me.UC_NumDoc.TxtNumero.Text, VariantType.Long) = 0 Then
            ClsB_Base.Global.Messaggio("Inserire il numero documento")
            Exit Sub
        End If

        If ClsB_Base.Global.Conv(Me.UC_Documenti_DatiFatt1.TxtAnticipoPagato.Text, VariantType.Long) > 0 Then
            ClsB_Base.Global.Messaggio("Anticipo/Compensazione già assegnata : prima di procedere occorre azzerare il valore della cella 'Anticipo Pagato o Compensazione'")
            Exit Sub
        End If

        M = ""
        M &= ClsB_Base.Global.Traduci("Importa le fatture di segno opposto con pagamento 'A COMPENSAZIONE' e genera movimento contabile di giroconto tra il conto cliente e quello fornitore") & vbCrLf
        M &= vbCrLf
        M &= ClsB_Base.Global.Traduci("Si vogliono importare le fatture da compensare ?") & vbCrLf
        If ClsB_Base.GlobalF35.Wpf_MessageBox(M, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) <> System.Windows.Forms.DialogResult.Yes Then

            Exit Sub

        End If

        NumFatt = Me.ClsObj.Numero

        If Me.FSave(False) = False Then
            Exit Sub
        End If

        If NumFatt = 0 Then
            NumFatt = Me.ClsObj.Numero
        End If

        Me.KeyID = NumFatt

        Me.Cursor = System.Windows.Input.Cursors.Wait

        Me.Opacity = 0.5 '' Disattiva l'opacità in modo da far capire che la finestra è disattivata

        Dim Finestra As New GarroNor.SelectDocument_WPF()
        Finestra.TipoDocumento = LormeTo.GEA_TipoDocumento.FatturaFornitori
        Finestra.TipoDocumentoModalita = "DACOMPENSARE"
        Finestra.InputCodCli = Me.ClsObj.CliForFat
        ' Candidates are limited by this invoice's total.
        Finestra.InputImportoMax = Me.ClsObj.GetTotFat()

        If Finestra.ShowDialog Then
            If Finestra.OutputSelected.Count > 0 Then
                ' A separate instance read from the saved number; the window only shows the result
                ' after CaricaControlli below.
                Dim Fatt_Compensazione As New LormeTo.FatturaFornitore(NumFatt, True)
                Dim TestoCompensazione As String
                Dim AnticipoPagato As Double
                TestoCompensazione = "Compensazione Fatture:" & vbCrLf
                AnticipoPagato = 0
                Dim SingolaRiga As Integer
                ' Each selected value loads a customer invoice. Example: two invoices with
                ' AnticipoPagato 150 and 50 give AnticipoPagato 200 and a note ending "Totale :
                ' 200".
                For Each SingolaRiga In Finestra.OutputSelected
                    Dim FattureFaC As New LormeTo.FatturaClienti(SingolaRiga)
                    ' Selections that cannot be loaded are skipped and add nothing to the sum.
                    If FattureFaC.Exist Then
                        TestoCompensazione &= LormeTo.Gea.ConvertiNumDocToDesc(FattureFaC.Num_Es) & "-" & ClsB_Base.Global.Conv(FattureFaC.AnticipoPagato, VariantType.String) & " " & ClsB_Base.Global.Conv(FattureFaC.Valuta, VariantType.String) & vbCrLf
                        AnticipoPagato += ClsB_Base.Global.Conv(FattureFaC.AnticipoPagato, VariantType.Double)
                        ' Each compensated invoice records this invoice's number in its payment
                        ' note before it is saved.
                        FattureFaC.PagamConv = "Compensata con Fatt.N." & LormeTo.Gea.ConvertiNumDocToDesc(Fatt_Compensazione.Num_Es)
                        FattureFaC.Salva(True, , , , False)
                    End If
                Next
                Fatt_Compensazione.AnticipoPagato = AnticipoPagato
                TestoCompensazione &= "Totale : " & ClsB_Base.Global.Conv(AnticipoPagato, VariantType.String)
                Fatt_Compensazione.PagamConv = TestoCompensazione
                Fatt_Compensazione.Salva(True, , , , True)

                ' Giro entry for the summed amount, booked after this invoice has been saved with
                ' it.
                Fatt_Compensazione.GirocontoCliForPerCompensazioni(AnticipoPagato)

            End If
        End If

        Me.Opacity = 1

        Me.Cursor = Nothing

        Me.KeyID = NumFatt
        Me.CaricaControlli()
        Exit Sub

    End Sub

    ''' <summary>
    ''' Saves, reloads, then fills a list window comparing the quantities and prices of the lines
    ''' with the linked orders and transport documents.
    ''' </summary>
    Sub RiconciliazioneContabile(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim M As String
        Dim NRec As ClsB_BaseUC_Gruppi.ListViewWindow

        M = ""
        M &= ClsB_Base.Global.Traduci("Questa funzione verifica quantità e prezzi delle righe con gli ordini e i DDT collegati per evidenziare eventuali differenze") & vbCrLf
        M &= vbCrLf
        M &= ClsB_Base.Global.Traduci("Si vuole procedere ?") & vbCrLf
        If ClsB_Base.GlobalF35.Wpf_MessageBox(M, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then

            Exit Sub

        End If

        Dim Numero_OLD As Long

        Numero_OLD = Me.ClsObj.Numero

        If FSave(False) = False Then
            Exit Sub
        End If

        If Numero_OLD = 0 Then
            Numero_OLD = Me.ClsObj.Numero
        End If

        Me.KeyID = Numero_OLD

        Me.CaricaControlli()

        NRec = New ClsB_BaseUC_Gruppi.ListViewWindow("Riconciliazione Contabile")

        Me.ClsObj.UCWPF_SLV_RiconciliazioneContabile(NRec.ListWiew1, Nothing)

        NRec.ShowDialog()

        Me.Cursor = Nothing


    End Sub
    ''' <summary>
    ''' Needs the globally configured self-invoice document type to exist. After confirmation and a
    ''' save, GeneraAutoFattura builds a customer-side self-invoice from this document and opens it
    ''' when the returned number is positive. The window is then reloaded from the saved number.
    ''' </summary>
    Sub CreaAutoFattura(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim n As Long
        Dim TipoFAT As LormeTo.TipoFatture

        TipoFAT = LormeTo.Gea.GetTipoFat(LormeTo.Gea.GBL_TIPOFATTURA_AUTOFATTURAESTERO)
        ' A missing self-invoice type stops the command before any prompt or save.
        If TipoFAT.Exist = False Then
            ClsB_Base.Global.Messaggio("Tipo fattura " & LormeTo.Gea.GBL_TIPOFATTURA_AUTOFATTURAESTERO & " non trovato" & vbCrLf &
                  "Operazione non consentita")
            Exit Sub
        End If

        Dim Messaggio As String

        Messaggio = ""
        Messaggio &= ClsB_Base.Global.Traduci("Sarà creata la autofattura dal presente documento") & vbCrLf
        Messaggio &= vbCrLf
        Messaggio &= ClsB_Base.Global.Traduci("Attenzione, AlriNo non necessita di creare autofattura per fini contabili interni") & vbCrLf
        Messaggio &= ClsB_Base.Global.Traduci("Questa funzione serve solo per creare il file xml di fattura elettronica da inviare a SDI") & vbCrLf
        Messaggio &= ClsB_Base.Global.Traduci("Una volta generato il file xml anche la autofattura che si sta creando dovrebbe essere eliminata") & vbCrLf
        Messaggio &= ClsB_Base.Global.Traduci("In caso contrario questo avrebbe un impatto sulle statistiche di vendita") & vbCrLf
        Messaggio &= vbCrLf
        Messaggio &= ClsB_Base.Global.Traduci("Se il tipo autofattura non è definito in tabella 'Tipi Fatture' verrà predisposta con codice TD17 (Acquisto Servizi Estero)") & vbCrLf
        Messaggio &= ClsB_Base.Global.Traduci("Qualora si dovesse inviare il file xml con una causale diversa, ricordarsi di verificare, e nel caso cambiare, il tipo documento nella scheda dell'autofattura che verrà mostrata") & vbCrLf
        Messaggio &= vbCrLf
        Messaggio &= ClsB_Base.Global.Traduci("Si vuole procedere ?") & vbCrLf


        If ClsB_Base.GlobalF35.Wpf_MessageBox(Messaggio, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then

            Exit Sub

        End If


        n = Me.ClsObj.Numero

        If FSave(False) = False Then
            Exit Sub
        End If


        Me.Cursor = System.Windows.Input.Cursors.Wait

        If n = 0 Then
            n = Me.ClsObj.Numero
        End If

        Dim NDoc As Long

        NDoc = Me.ClsObj.GeneraAutoFattura


        If NDoc > 0 Then
            GarroNor.ALRINO.FormGestioneFattureCliente(NDoc)

        End If


        Me.KeyID = n
        Me.CaricaControlli()

        Me.Cursor = Nothing

    End Sub

    ''' <summary>
    ''' Books a payment movement for the advance typed in the DatiFatt control, dated with the
    ''' document date and using the chosen bank account, then opens it. Requires a document number
    ''' and a non-zero amount.
    ''' </summary>
    Sub CreaMovcAnticipo(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim n As Long
        Dim Importo As Double
        Dim ValutaFatt As String
        Dim M As String
        Dim DescrMovcont As String
        Dim NumMovc As Long


        If ClsB_Base.Global.Conv(Me.UC_NumDoc.TxtNumero.Text, VariantType.Long) = 0 Then
            ClsB_Base.Global.Messaggio("Inserire il numero documento")
            Exit Sub
        End If

        Importo = ClsB_Base.Global.Conv(Me.UC_Documenti_DatiFatt1.TxtAnticipoPagato.Text, VariantType.Double)

        If ClsB_Base.Global.Conv(Importo, VariantType.Double) = 0 Then
            ClsB_Base.Global.Messaggio("Inserire l'importo pagato")
            Exit Sub
        End If

        ValutaFatt = ClsB_Base.Global.Conv(ClsB_Base.Form.GetComboBox_Value(Me.UC_Documenti_DatiFatt1.Combo_Divisa), VariantType.String)
        ' Amounts in another currency are divided by that currency's rate and rounded to euro
        ' precision. Example: 110 with Cambio 1.10 gives 100.
        If ValutaFatt <> LormeTo.Gea.GetGBL_EURO() Then
            Dim ValutaRecord As LormeTo.Valuta

            ValutaRecord = LormeTo.Gea.GetValuta(ValutaFatt)
            Importo = ClsB_Base.Global.Arrotonda(Importo / ValutaRecord.Cambio, LormeTo.Gea.GBL_ARROTONDAMENTO_EURO)
        End If

        M = ""
        M &= ClsB_Base.Global.Traduci("Sarà creato un movimento contabile di anticipo") & vbCrLf
        M &= ClsB_Base.Global.Traduci("Si vuole procedere ?") & vbCrLf

        If ClsB_Base.GlobalF35.Wpf_MessageBox(M, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) <> System.Windows.Forms.DialogResult.Yes Then

            Exit Sub

        End If


        n = Me.ClsObj.Numero

        If FSave(False) = False Then
            Exit Sub
        End If


        If n = 0 Then
            n = Me.ClsObj.Numero
        End If
        ' The description uses the series, number and date of the document as just saved.
        DescrMovcont = "Anticipo su Fatt. n." & ClsB_Base.Global.Conv(Me.ClsObj.Num_Es.Serie, VariantType.String) & ClsB_Base.Global.Conv(Me.ClsObj.Num_Es.Numero, VariantType.String) & " del " & ClsB_Base.Global.Conv(Me.ClsObj.Num_Es.Data, VariantType.String)
        NumMovc = LormeTo.Gea.Contabilita_CreaMovC_Pagamento(Me.ClsObj.CliForFat, Me.ClsObj.Num_Es.Data, Importo, DescrMovcont, Me.ClsObj.ContoCorrente)

        ' 0 from the movement creation means nothing was booked; the window is reloaded either
        ' way.
        If NumMovc = 0 Then
            ClsB_Base.Global.Messaggio("Il movimento non è stato generato")
        Else
            GarroNor.ALRINO.FormGestioneMovCont(NumMovc)
        End If

        Me.KeyID = n
        Me.CaricaControlli()

    End Sub

    ''' <summary>
    ''' Prints article labels from the lines shown in the list. Each line with an article code and a
    ''' positive quantity adds one "code;-1;quantity;" entry to the collection passed to
    ''' StampaEtichette. The quantity is converted to Integer before the check.
    ''' </summary>
    Sub NewStampaEtic(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Cursor = System.Windows.Input.Cursors.Wait

        Dim A As New Collection
        Dim R As System.Data.DataRowView
        Dim Magaz As LormeTo.Maga

        For Each R In Me.UC_ListWiewRighe.ListView1.Items
            ' Lets the UI process pending events between rows.
            ClsB_Base.Form.DoEvents()
            Dim Art As String = ClsB_Base.Global.Conv(R("DF_ART"), VariantType.String)
            Dim Qta As Integer = ClsB_Base.Global.Conv(R("DF_QTA"), VariantType.Integer)

            If Art <> "" And Qta > 0 Then
                A.Add(ClsB_Base.Global.Conv(Art, VariantType.String) & ";-1;" & ClsB_Base.Global.Conv(Qta, VariantType.String) & ";")
            End If
        Next

        Magaz = New LormeTo.Maga()


        Magaz.StampaEtichette("", A, False)


        Me.Cursor = Nothing

    End Sub

    ''' <summary>
    ''' Same action as the warehouse-movement menu item.
    ''' </summary>
    Private Sub BtnGoMovMag_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnGoMovMag.Click
        GestioneMovMag(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Same action as the accounting-movement menu item.
    ''' </summary>
    Private Sub BtnGoMovCont_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnGoMovCont.Click
        GestioneMovCont(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the quick-insert panel or collapses it by setting the first grid row to 45 or 0 units
    ''' high.
    ''' </summary>
    Sub ListView_AllowInsRigheVeloci(ByVal Abilita As Boolean)
        If Abilita Then
            Me.PanelInsRighe.Visibility = System.Windows.Visibility.Visible
            Me.GridRighe.RowDefinitions(0).Height = New System.Windows.GridLength(45)
        Else
            Me.PanelInsRighe.Visibility = System.Windows.Visibility.Hidden
            Me.GridRighe.RowDefinitions(0).Height = New System.Windows.GridLength(0)
        End If
    End Sub

    Sub InsRigaVeloce()
        BtnInsertRow_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' If neither the counter-account nor the article has a description, the full line dialog opens
    ''' for a new line at Count + 1. Otherwise a line is built from the panel fields, enriched with
    ''' VAT, exemption and flags from the article when it exists, added to ClsObj, and the totals
    ''' are recalculated. A positive price that differs from the price-list value is stored back.
    ''' The panel is then reset for the next line.
    ''' </summary>
    Private Sub BtnInsertRow_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnInsertRow.Click
        Dim x As Integer

        If ClsB_Base.Global.Conv(Me.LinkTableContr.TxtDesc.Text, VariantType.String) = "" And
           ClsB_Base.Global.Conv(Me.LinkTableCodArt.TxtDesc.Text, VariantType.String) = "" Then
            x = ClsB_Base.Global.Conv(Me.UC_ListWiewRighe.ListView1.Items.Count + 1, VariantType.String)
            ListView_Row_KeyManagement(ClsB_Base.Global.GlobalManagementFunction.Insert, x)
        Else
            ' Marks the lines as accessed so the next save rewrites them.
            Me.ClsObj.LoadListView_RowManagement_Accesso_Avvenuto = True

            Dim RowRigaDoc As New LormeTo.FattureFornitore_Riga()
            RowRigaDoc.SetDefault()

            RowRigaDoc.Prodotto.Contropartita = ClsB_Base.Global.Conv(Me.LinkTableContr.TxtCod.Text, VariantType.String)
            RowRigaDoc.Prodotto.Contropartita_Desc = ClsB_Base.Global.Conv(Me.LinkTableContr.TxtDesc.Text, VariantType.String)
            RowRigaDoc.Prodotto.Art = ClsB_Base.Global.Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String)
            RowRigaDoc.Prodotto.DescrArt = ClsB_Base.Global.Conv(Me.LinkTableCodArt.TxtDesc.Text, VariantType.String)
            RowRigaDoc.Prodotto.Qta = Me.UC_Qta.Quantita
            RowRigaDoc.Prodotto.Pre = Me.UC_Prezzo.Prezzo

            Dim Art As LormeTo.MagaRead = LormeTo.Gea.GetMagaRead(RowRigaDoc.Prodotto.Art)
            If Art.Exist Then
                RowRigaDoc.Prodotto.Iva.PercIVA = Art.IVA
                RowRigaDoc.Prodotto.Iva.Esenz = Art.Esenz
                RowRigaDoc.Prodotto.Jolly = Art.Jolly
                ' Inactive articles get the inactive marker placed in front of the line note.
                If Art.NonAttivo Then
                    RowRigaDoc.Prodotto.Note = LormeTo.Gea.CONST_NONATTIVO & " " & RowRigaDoc.Prodotto.Note
                End If
                RowRigaDoc.Prodotto.NoMovMag = Art.NoMovMag
            End If

            ' With no VAT rate and no exemption, the document's default VAT rate applies.
            If RowRigaDoc.Prodotto.Iva.PercIVA = 0 And RowRigaDoc.Prodotto.Iva.Esenz = "" Then
                RowRigaDoc.Prodotto.Iva.PercIVA = Me.ClsObj.PercIvaDefault
            End If


            ClsObj.FattureFornitore_Righe.Add(RowRigaDoc)
            Me.ClsObj.RefreshListView_Righe()

            ValorizzaTotaliFattura()

            ' Example: the price list gave 10.00 and 12.00 was typed, so 12.00 is written; a typed
            ' 0 never updates the list.
            If ClsB_Base.Global.Conv(Me.UC_Prezzo.Prezzo.Prezzo, VariantType.Double) > 0 Then
                If ClsB_Base.Global.Conv(Me.UC_Prezzo.Prezzo.Prezzo, VariantType.Double) <> ClsB_Base.Global.Conv(Me.wPrezzoLetto, VariantType.Double) Then
                    Me.ScriviListino()
                End If
            End If

            Me.LinkTableContr.TxtCod.Text = Me.wContrAcq_Default
            Me.LinkTableCodArt.TxtCod.Text = ""
            Me.LinkTableCodArt.TxtDesc.Text = ""

            ' Called with the now empty code so the dependent fields follow; when GBL_MINCAR_MAGA
            ' is above 0 it returns at once.
            Me.CodArtChanged(LinkTableCodArt.TxtCod.Text, Nothing)
            Me.SettaControlQta("")
            Me.UC_Qta.Quantita = LormeTo.Gea.GEAQTA_SetQta(Me.UC_Qta.Quantita,
                                                  LormeTo.Gea.GBL_DEFAULTQTA, LormeTo.Gea.GBL_DEFAULTQTA)
            Me.UC_Prezzo.TxtPrezzo.Text = "0"
            Me.UC_Prezzo.TxtSc1.Text = "0"
            Me.UC_Prezzo.TxtSc2.Text = "0"
            Me.UC_Prezzo.TxtSc3.Text = "0"

            Me.LinkTableContr.TxtCod.Focus()
        End If

    End Sub

    ''' <summary>
    ''' For a known article whose code passes the GBL_MINCAR_MAGA length check, raises the typed
    ''' quantity to the article's minimum invoiceable quantity, sets up the quantity control and
    ''' unit, then reads the price list. Example: minimum 10 and typed 4 set the quantity to 10;
    ''' typed 12 is kept.
    ''' </summary>
    Sub CodArtChanged(ByVal Cod As String, ByVal DR As System.Data.DataRow)
        Dim R As LormeTo.MagaRead
        Dim Qta_Articolo As Single

        If LormeTo.Gea.GBL_MINCAR_MAGA > 0 And Cod.Length < LormeTo.Gea.GBL_MINCAR_MAGA Then Exit Sub

        R = LormeTo.Gea.GetMagaRead(Cod)
        If R.Exist = False Then Exit Sub

        Qta_Articolo = ClsB_Base.Global.Conv(Me.UC_Qta.QuantityInput.Text, VariantType.Single)
        If ClsB_Base.Global.Conv(R.QTAMIN_FATTURABILE, VariantType.Single) > Qta_Articolo Then Me.UC_Qta.QuantityInput.Text = R.QTAMIN_FATTURABILE
        Me.SettaControlQta(Cod)
        Me.UC_Qta.SetUnMis(R.UnMis1)
        ' Pending UI events are processed before the price lookup reads the quantity text.
        ClsB_Base.Form.DoEvents()

        Me.LeggiListino()

    End Sub

    Sub SettaControlQta(ByVal CodiceArticolo As String)
        Me.UC_Qta.SetControl("Quantità", True, CodiceArticolo)

    End Sub

    ''' <summary>
    ''' Reads the purchase price for the article and quantity in the panel, using a temporary
    ''' FatturaFornitore that carries supplier, currency, agent and document date. The price control
    ''' is filled only for a non-zero price, but wPrezzoLetto always takes the result, so a missing
    ''' price leaves it at 0.
    ''' </summary>
    Sub LeggiListino()
        Dim F As New LormeTo.FatturaFornitore()
        F.CliForFat = ClsB_Base.Global.Conv(Me.LinkTable_CliFor.TxtCod.Text, VariantType.String)
        F.Valuta = ClsB_Base.Form.GetComboBox_Value(Me.UC_Documenti_DatiFatt1.Combo_Divisa)
        F.Agente = ClsB_Base.Global.Conv(ClsB_Base.Form.GetComboBox_Value(Me.UC_Documenti_DatiFatt1.Combo_Agente), VariantType.String)
        F.Num_Es.Data = ClsB_Base.Global.Conv(Me.UC_NumDoc.DateDataDoc.DateValue, VariantType.Date)

        Dim Prezz As LormeTo.GEA_Prezzi = F.LeggiListinoCompleto(
            ClsB_Base.Global.Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String), "",
            ClsB_Base.Global.Conv(Me.UC_Qta.QuantityInput.Text, VariantType.Single), Nothing)

        If Prezz.Prezzo <> 0 Then
            ClsB_Base.Global.BindControl(ClsB_Base.Global.GlobalIOMode.Read, Prezz, Me.UC_Prezzo.Prezzo, 0, "UC")
        End If


        Me.wPrezzoLetto = Prezz.Prezzo

    End Sub

    ''' <summary>
    ''' Writes the price in UC_Prezzo into the purchase price list, under a key made of supplier,
    ''' currency and article with an empty variant.
    ''' </summary>
    Sub ScriviListino()
        Dim Chiave As LormeTo.Listino_Chiave
        Dim Prezz As LormeTo.GEA_Prezzi


        Chiave = New LormeTo.Listino_Chiave
        Chiave.Tipo = LormeTo.GEA_TipoListino.Acquisti
        Chiave.CliFor = ClsB_Base.Global.Conv(Me.LinkTable_CliFor.TxtCod.Text, VariantType.String)
        Chiave.Valuta = ClsB_Base.Form.GetComboBox_Value(Me.UC_Documenti_DatiFatt1.Combo_Divisa)

        Chiave.CodArt = ClsB_Base.Global.Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String)
        Chiave.Var = ""


        Prezz = New LormeTo.GEA_Prezzi
        ClsB_Base.Global.BindControl(ClsB_Base.Global.GlobalIOMode.Write, Prezz, Me.UC_Prezzo.Prezzo, 0, "UC")

        LormeTo.Gea.AggiornaListino(Chiave, Prezz)

    End Sub
    ''' <summary>
    ''' Changing the protocol date moves the competence date to the same day.
    ''' </summary>
    Private Sub DataOraDataProt_DateChanged(ByVal Data As Date)
        Me.DateTimeDataComp.DateValue = Data
    End Sub

    ''' <summary>
    ''' Changing the document date moves the VAT settlement date to the same day.
    ''' </summary>
    Private Sub DataOraDataDoc_DateChanged(ByVal Data As Date)
        Me.DateTimeDataLiqIVA.DateValue = Data
    End Sub

    ''' <summary>
    ''' With tiered price lists the price depends on quantity, so it is read again.
    ''' </summary>
    Sub QtaDocChanged(ByVal V As Double, ByVal V_TC As String)
        If LormeTo.Gea.GetGBL_LISTINI_SCAGLIONI Then Me.LeggiListino()

    End Sub

    ''' <summary>
    ''' Saves, then adds each line with a positive quantity to the vertical warehouse as a "V" line,
    ''' and closes the list with a header carrying the document number and a description. Only an
    ''' explicit No at the prompt stops it. A TipoEstrazione of "X" aborts with the class's own
    ''' message before anything is added.
    ''' </summary>
    Private Sub EsportaMagazVerticale(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Messaggio As String

        Messaggio = ""
        Messaggio &= ClsB_Base.Global.Traduci("Sta per essere creato il file per eseguire il Versamento nel Magazzino Verticale degli Articoli ricevuti") & vbCrLf
        Messaggio &= vbCrLf
        Messaggio &= ClsB_Base.Global.Traduci("Si vuole procedere ?") & vbCrLf

        If ClsB_Base.GlobalF35.Wpf_MessageBox(Messaggio, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
            Exit Sub
        End If

        Me.Cursor = System.Windows.Input.Cursors.Wait
        ClsB_Base.Form.DoEvents()

        If FSave(False) = False Then
            Me.Cursor = Nothing
            Exit Sub
        End If
        Dim OKClick As Boolean = True

        Dim DescrRiga As Long
        Dim OldDescrRiga As Long = 0

        Dim ClsMagaVert As New LormeTo.MagazzinoVerticale

        If ClsMagaVert.TipoEstrazione = "X" Then

            ClsB_Base.Global.Messaggio(ClsMagaVert.MsgErrore_TipoEstrazione)
            Me.Cursor = Nothing
            Exit Sub
        End If
        Dim Riga_NumDoc As String = ""
        Dim RowRig As LormeTo.FattureFornitore_Riga
        Dim CodMag As String
        For Each RowRig In Me.ClsObj.FattureFornitore_Righe
            ClsB_Base.Form.DoEvents()
            CodMag = ClsB_Base.Global.Conv(RowRig.Prodotto.Art, VariantType.String)
            ' Quantity and its text form are rebuilt into a GEA_Quantita for the warehouse line.
            Dim Qta As Single = ClsB_Base.Global.Conv(RowRig.Prodotto.Qta.Qta, VariantType.Single)
            Dim Qta_TC As String = ClsB_Base.Global.Conv(RowRig.Prodotto.Qta.Qta_TC, VariantType.String)
            If ClsB_Base.Global.Conv(Qta, VariantType.Single) > 0 Then
                Dim ArticoloMag As String
                ArticoloMag = ClsB_Base.Global.Conv(CodMag, VariantType.String)
                Dim QUANTITA As New LormeTo.GEA_Quantita
                QUANTITA = New LormeTo.GEA_Quantita
                QUANTITA = LormeTo.Gea.GEAQTA_SetQta(QUANTITA, ClsB_Base.Global.Conv(Qta, VariantType.Single), ClsB_Base.Global.Conv(Qta_TC, VariantType.String))

                DescrRiga = ClsMagaVert.AggiungiRiga_CaricoScarico("V", ArticoloMag, QUANTITA)
            End If
        Next

        'Scrittura titolo lista carichi scarichi
        Dim DescrTestMag As String = "VDF_ID:" & ClsB_Base.Global.Conv(Me.ClsObj.Numero, VariantType.String)
        Dim DescrizioneRigaMag As String
        ' Example: DDT_Fatt "D" and number 12 give "Rif.DF n.12 del ", followed by the document
        ' date and the supplier name.
        DescrizioneRigaMag = "Rif." & ClsB_Base.Global.Conv(DDT_Fatt, VariantType.String) & "F n." & ClsB_Base.Global.Conv(Me.ClsObj.Num_Es.Numero, VariantType.String) _
                             & " del " & ClsB_Base.Global.Conv(Me.ClsObj.Num_Es.Data, VariantType.String) _
                             & " di " & ClsB_Base.Global.Conv(Me.ClsObj.RagSocForn, VariantType.String)

        DescrRiga = ClsMagaVert.InserisciLista_CarichiScarichi(DescrTestMag, DescrizioneRigaMag)

        ' An empty error text after InserisciLista_CarichiScarichi means the export succeeded.
        If ClsMagaVert.InserisciLista_CarichiScarichi_MsgErr = "" Then
            ClsB_Base.Global.Messaggio("Operazione eseguita correttamente")
        Else
            ClsB_Base.Global.Messaggio("Errori su Export a Magazzino Verticale" & vbCrLf &
                            ClsMagaVert.InserisciLista_CarichiScarichi_MsgErr)

        End If

        Me.Cursor = Nothing

    End Sub

End Class
