Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports LormeTo
Imports ClsB_BaseUC
Imports GarroNor

''' <summary>
''' Window for reordering articles: the user sets filters, FGo fills UC_ListWiew with the articles
''' returned by Maga for those filters, and the menu actions work on the rows the user selects.
''' Those actions are changing the supplier, opening the price list or the next order, the
''' size/colour matrix, and purchase order proposals grouped by supplier.
''' </summary>
Class ProductReorderWindow
    'Per sapere se la form è aperura o chiusa, oppure se non è mai stata aperta
    Public ProcessNumber As Integer = 0

    ''' <summary>
    ''' SelRowCodArt holds the article code of the row last reported by the list view selection
    ''' event. FGo clears it and Statistiche refuses to run while it is empty. SelRowClsMaga is
    ''' rebuilt for that article on each selection.
    ''' </summary>
    Dim SelRowCodArt As String = "", SelRowClsMaga As Maga
    Dim SelRowListaForn As Collection = Nothing

    ''' <summary>
    ''' Both panels start hidden. Loaded shows the selection panel, while the statistics panel only
    ''' appears after a search or a row selection.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Hidden
        PanelStat.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Setting the counter back to zero marks the window as closed for any code that reads
    ''' ProcessNumber.
    ''' </summary>
    Private Sub MAGA11RI_WPF_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ProcessNumber = 0
    End Sub

    ''' <summary>
    ''' Setup order matters: the menu bar is configured before its handlers are attached and before
    ''' CreaBarraMenu adds the specific menus, and the combos and link tables are filled before the
    ''' selection panel is made visible.
    ''' </summary>
    Private Sub MAGA11RI_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Call GlobalF35.SetWindow(Me, "Riordino Prodotti", True)
        Call GeaForm.VerificaCodiceIdentificazione()

        '-- Controlla se esiste il menubar
        Call UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard)

        '--- Associa i links <F4>, <F9> e <F10> alla form chiamante
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        ' The menu bar raises FGo to start a search, and the list view passes the selected
        ' DataRowView to LV_Selection_Changed.
        AddHandler UC_ListWiew.Selection_Changed, AddressOf LV_Selection_Changed

        Call Gea.SetComboBox_TipoArt(ComboTipoArt)
        Call Gea.SetComboBox_Famiglia(ComboFamiglia)
        Call Gea.SetComboBox_Categoria(ComboCategoria)

        '--- Inizializza anagrafiche usate spesso
        Call ALRINO.SetLinkTables(LinkTableForn, GEA_SetLinkTable.Anag, "Fornitore Abituale")
        Call ALRINO.SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino")

        '--- Se è definito un profilo sola consultazione di mag, fissa questo
        If Gea.Profili_VisualizzaSoloMagaz <> "" Then
            ' With a view-only warehouse profile the warehouse code is fixed and the control
            ' disabled, so every search and every stock reading below uses that warehouse.
            LinkTableMagaz.TxtCod.Text = Gea.Profili_VisualizzaSoloMagaz()
            LinkTableMagaz.IsEnabled = False
        End If

        ' This very wide default range (01/01/2000 to 31/12/2100) is passed to the list query and
        ' to the stock readings, so by default no document date narrows the result.
        DateTimeDaDataDoc.DateValue = [Global].Conv("01/01/2000", VariantType.Date)
        DateTimeADataDoc.DateValue = [Global].Conv("31/12/2100", VariantType.Date)

        ' By default only articles below minimum stock are listed.
        CheckBoxSoloSottoScorta.IsChecked = True

        PanelStat.Visibility = Windows.Visibility.Hidden

        '--- Prepara comando SQL avanzato
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", [Global].GlobalFileType.Magazz, New Maga())

        '--- Crea MENU Specifici
        Call CreaBarraMenu()

        '-- Nasconde Listview
        UC_ListWiew.Visibility = Windows.Visibility.Hidden

        '--- Visualizza tooltip
        If [Global].GetGBL_MSG_TOOLTIP_SHOW() = True Then
            ' Tooltips are set only when the global tooltip option is on.
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") + vbCrLf +
                                          Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If

        '-- Mostra il pannelo di selezione e attendi pulsante
        PanelSel.Visibility = Windows.Visibility.Visible

        ' This warning is shown on every load, before any search, to push the user to filter
        ' first.
        Dim Msg As String = Traduci("Questa operazione potrebbe richiedere diversi secondi") + vbCrLf
        Msg += Traduci("Applicare il filtro solo sui codici da riordinare prima di proseguire")
        [Global].Messaggio(Msg)

    End Sub

    ''' <summary>
    ''' Lets a caller preset the family filter before the user starts the search.
    ''' </summary>
    Public Sub SetComboFamiglia(Famiglia As String)
        ComboFamiglia.Text = Famiglia
    End Sub

    ''' <summary>
    ''' Builds two menus, each entry wrapping a handler of this window in a lambda. It is called
    ''' once from Loaded.
    ''' </summary>
    Public Sub CreaBarraMenu()
        '--- Crea il menu
        Dim Msg_CambiaFornitore As String = Traduci("Assegna il fornitore selezionato al fine di eseguire ordine di acquisto")
        Dim Msg_Listino As String = Traduci("Gestione del listino del fornitore selezionato")
        Dim Msg_Ordini As String = Traduci("Visualizza l'ordine relativo alla prossima consegna")

        Dim MENU As Windows.Controls.MenuItem = Nothing
        '-----------------------------------------------------
        '--- menu di sinistra
        MENU = GlobalF35.Wpf_SetMenuItem("Funzioni",, "")
        ' Changes the supplier only on the selected grid rows, and the proposals created
        ' afterwards read it from those rows.
        MENU.Items.Add(GlobalF35.Wpf_SetMenuItem("Cambia Fornitore in Elenco", Sub() BtnCambioForn_Click(), "", Msg_CambiaFornitore))
        ' Creates one purchase order proposal per supplier found among the selected rows.
        MENU.Items.Add(GlobalF35.Wpf_SetMenuItem("Crea Proposte d'Ordine", Sub() Salva_ProposteDOrdineAFornitore(), "Acquista.png"))
        UC_MenuBar.AddMenu(MENU)
        '-----------------------------------------------------
        '--- menu di destra
        MENU = GlobalF35.Wpf_SetMenuItem("Visualizza",, "")
        MENU.Items.Add(GlobalF35.Wpf_SetMenuItem("Listino Fornitore ", Sub() BtnListini_Click(), "", Msg_Listino))
        MENU.Items.Add(GlobalF35.Wpf_SetMenuItem("Prossimo Ordine", Sub() BtnOrd_Click(), "", Msg_Ordini))
        ' The size/colour entry exists only when the global size/colour option is on.
        If Gea.GBL_TAGLIECOLORI = True Then
            MENU.Items.Add(GlobalF35.Wpf_SetMenuItem("Quantità per Taglie/Colori", Sub() ListView_EsplodiMatrice()))
        End If
        UC_MenuBar.AddMenu(MENU)

    End Sub

    ''' <summary>
    ''' Returns a chain of conditions, each beginning with " AND ", so it can be appended to an
    ''' existing WHERE clause, and it returns an empty string when no filter is set. For example,
    ''' code range A1 to A9 with no other filter gives " AND MA_ANAG.MA_COD BETWEEN 'A1' AND 'A9'",
    ''' assuming CSQL quotes the text.
    ''' </summary>
    Function ComponiSELEZ() As String
        Dim SELEZ As String = ""
        ' The code range is applied only when both ends are filled, so a single code on its own is
        ' ignored.
        If [Global].Conv(txtDaCod.Text, VariantType.String) <> "" And [Global].Conv(txtACod.Text, VariantType.String) <> "" Then
            SELEZ += " AND MA_ANAG.MA_COD BETWEEN " + CSQL([Global].Conv(txtDaCod.Text, VariantType.String))
            SELEZ += " AND " + CSQL([Global].Conv(txtACod.Text, VariantType.String))
        End If
        If [Global].Conv(TxtDaRagSoc.Text, VariantType.String) <> "" Then
            ' With both description ends filled the filter is a range on MA_DESCRI. With only the
            ' first end filled, the same text is matched with LIKE against four text columns
            ' joined by OR.
            If [Global].Conv(TxtARagSoc.Text, VariantType.String) <> "" Then
                SELEZ += " AND MA_ANAG.MA_DESCRI BETWEEN " + CSQL([Global].Conv(TxtDaRagSoc.Text, VariantType.String))
                SELEZ += " AND " + CSQL([Global].Conv(TxtARagSoc.Text, VariantType.String))
            Else
                SELEZ += " AND (MA_ANAG.MA_DESCRI LIKE " + CSQL([Global].Conv(TxtDaRagSoc.Text, VariantType.String), ConvSQL.Text, True)
                SELEZ += " OR MA_ANAG.MA_DESAGG LIKE " + CSQL([Global].Conv(TxtDaRagSoc.Text, VariantType.String), ConvSQL.Text, True)
                SELEZ += " OR MA_ANAG.MA_DESCRBREVE LIKE " + CSQL([Global].Conv(TxtDaRagSoc.Text, VariantType.String), ConvSQL.Text, True)
                SELEZ += " OR MA_ANAG.MA_NOTE LIKE " + CSQL([Global].Conv(TxtDaRagSoc.Text, VariantType.String), ConvSQL.Text, True)
                ' The closing parenthesis keeps the four OR tests together as one AND term.
                SELEZ += ") "
            End If
        End If
        '-----------------------------------------------------------
        Dim COMBO As String = Form.GetComboBox_Value(ComboTipoArt)
        ' Each combo adds an equality test only when it has a value. Empty combos leave the result
        ' unfiltered on that field.
        If COMBO <> "" Then SELEZ += " AND MA_ANAG.MA_TIPO = " + CSQL(COMBO)
        COMBO = Form.GetComboBox_Value(ComboFamiglia)
        If COMBO <> "" Then SELEZ += " AND MA_ANAG.MA_FAMIGLIA = " + CSQL(COMBO)
        COMBO = Form.GetComboBox_Value(ComboCategoria)
        If COMBO <> "" Then SELEZ += " AND MA_ANAG.MA_CATEG = " + CSQL(COMBO)
        '-----------------------------------------------------------
        COMBO = LinkTableForn.TxtCod.Text
        ' The supplier filter uses the code typed in the link control as it is.
        If COMBO <> "" Then SELEZ += " AND MA_ANAG.MA_FORN = " + CSQL(COMBO)

        '----------------------------------------
        COMBO = [Global].Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        ' The free SQL text is wrapped in parentheses so that any OR inside it stays one term of
        ' the AND chain.
        If COMBO <> "" Then SELEZ += " AND (" + COMBO + ")"
        Return SELEZ
    End Function

    '-----------------------------------------------------------------------------------------
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True,
                   Optional ByVal ReloadDataSetOnly As Boolean = False)

        ' The wait cursor stays on for the whole search and is cleared at the end even when the
        ' search raises an error, because the error is caught inside the Try.
        Me.Cursor = Cursors.Wait

        '--- Mostra subito ListView
        UC_ListWiew.Visibility = Windows.Visibility.Visible
        PanelStat.Visibility = Visibility.Visible

        ' Clearing the selected article means Statistiche cannot use a row from the previous
        ' result.
        SelRowCodArt = ""

        LabelAcquistatoGen.Text = ""
        '----------------------------------------------------------------------
        Dim Magazz As New Maga()
        '----------------------------------------------------------------------
        '-- Stringa di selezione riordini
        Dim ELENCO As String = ComponiSELEZ()
        '----------------------------------------------------------------------
        Try
            Dim CodMagaz As String = LinkTableMagaz.TxtCod.Text
            ' Counts the searches run since the window was last closed.
            ProcessNumber += 1

            '--- Popola ListView
            Dim MA As New Maga
            ' ComponiSELEZ is evaluated again here and its result is the filter actually passed to
            ' the list, together with the under-stock flag, the date range, the warehouse and this
            ' window, which fills UC_ListWiew.
            MA.UCWPF_SLV_ElencoSottoScorta(ComponiSELEZ, UC_ListWiew, CheckBoxSoloSottoScorta.IsChecked.Value,
                                          [Global].Conv(DateTimeDaDataDoc.DateValue, VariantType.Date),
                                          [Global].Conv(DateTimeADataDoc.DateValue, VariantType.Date),
                                          CodMagaz, Me)

            If Gea.GBL_TAGLIECOLORI = True Then
            End If

        Catch ex As Exception

        End Try

        Me.Cursor = Nothing


    End Sub

    Private Sub ComboFamiglia_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboFamiglia.SelectionChanged
        ' The current category text is saved first because refilling the combo would replace it,
        ' and it is put back after the refill.
        Dim Categ As String = [Global].Conv(ComboCategoria.Text, VariantType.String)
        Dim FAMIG As String = ""
        Try
            ' SelectedValue is read late-bound, so with no selected family the exception leaves
            ' FAMIG empty and the categories are reloaded with an empty family.
            FAMIG = [Global].Conv(ComboFamiglia.SelectedValue.text, VariantType.String)
        Catch ex As Exception

        End Try
        Call Gea.SetComboBox_Categoria(ComboCategoria, FAMIG)
        ComboCategoria.Text = Categ
    End Sub

    '-----------------------------------------------------------------------------
    Public Sub LV_Selection_Changed(DRV As DataRowView)
        Dim CODART As String = [Global].Conv(DRV.Item("CODART"), VariantType.String)
        Dim VAR As String = [Global].Conv(DRV.Item("VAR"), VariantType.String)
        SelRowCodArt = CODART
        PanelStat.Visibility = Windows.Visibility.Visible


        ' The article object is recreated on every selection, so it always matches SelRowCodArt.
        SelRowClsMaga = New Maga(CODART)
        '----------------------------------------------------------------------

        Dim Msg As String = ""


        Msg += Traduci("Acquistato") + " "
        Msg += Gea.Statistiche_VendAcq("A", "UA", SelRowCodArt) + vbCrLf
        '---------------------------------------------------
        Msg += Traduci("Acquistato") + " "
        Msg += Gea.Statistiche_VendAcq("A", "UM", SelRowCodArt) + vbCrLf
        '----------------------------------------------------------------------
        LabelAcquistatoGen.Text = Msg

    End Sub


    ''' <summary>
    ''' Returns the article code of the list's SelectedItem. When no row is selected, reading the
    ''' item fails, the user gets a message and the result is empty, and every caller stops on an
    ''' empty result.
    ''' </summary>
    Function GetCodArt() As String
        Dim CodArt As String = ""
        Try
            Dim DRV As DataRowView = UC_ListWiew.ListView1.SelectedItem
            CodArt = [Global].Conv(DRV.Item("CODART"), VariantType.String)
        Catch ex As Exception
            Call Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
        End Try
        Return CodArt
    End Function

    ''' <summary>
    ''' Opens the supplier lookup dialog, asks for confirmation, then writes the new code and its
    ''' company name into every selected row. Only the grid rows change, and
    ''' Salva_ProposteDOrdineAFornitore later groups rows by this CODFORN value.
    ''' </summary>
    Private Sub BtnCambioForn_Click()

        '-----------------------------------------
        '-- Estrae il nuovo fornitore
        Dim CodArt As String = GetCodArt()
        ' The code itself is not used, and the call only makes sure at least one row is selected.
        If CodArt = "" Then Exit Sub
        Dim NewForn As String = ""
        Dim FAnagr As New ANAGRIC_WPF
        Dim Rc As Boolean = FAnagr.ShowDialog().GetValueOrDefault()
        ' The chosen code is taken from the shared global only when the dialog returns True, and
        ' otherwise NewForn stays empty and nothing changes.
        If Rc = True Then NewForn = GBL_W_CODICE_MODIFICATO
        '-----------------------------------------
        If NewForn <> "" Then

            Dim Msg As String
            Msg = Traduci("Il fornitore selezionato sta per essere associato agli articoli selezionati") + vbCrLf
            Msg += Traduci("Si vuole procedere ?")
            Dim ris As Forms.DialogResult = GlobalF35.Wpf_MessageBox(Msg, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question)
            If ris <> Forms.DialogResult.Yes Then Exit Sub


            ' Each row has its own Try, so when the supplier lookup fails for a row, that row
            ' keeps the code already written and the loop moves on.
            For Each DRV As DataRowView In UC_ListWiew.ListView1.SelectedItems
                Try
                    DRV.Item("CODFORN") = NewForn
                    Dim AR As New AnagRead(NewForn)
                    DRV.Item("DESCRFORN") = AR.DatiAnag.RagSoc
                Catch ex As Exception

                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Works on SelectedItem only, so with several rows selected the price list opened is the one
    ''' for the first selected row's article and supplier.
    ''' </summary>
    Private Sub BtnListini_Click()
        Dim CodArt As String = GetCodArt()
        If CodArt = "" Then Exit Sub

        Dim CodFornitore As String = ""
        Try
            Dim DRV As DataRowView = UC_ListWiew.ListView1.SelectedItem
            CodFornitore = [Global].Conv(DRV.Item("CODFORN"), VariantType.String)
        Catch ex As Exception
            Call Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End Try


        ' Rows without a supplier open nothing.
        If CodArt <> "" And CodFornitore <> "" Then
            Call ALRINO.FormElencoListini(CodArt,
                                          "ACQUISTI", CodFornitore)
        End If
    End Sub

    ''' <summary>
    ''' Reads the ORDPROX column of the selected row and, when it is not empty, converts it to a
    ''' Long and opens that order with "P". For example, ORDPROX "125" gives 125.
    ''' </summary>
    Private Sub BtnOrd_Click()
        '--- Visualizza l'ordine relativo alla prossima consegna

        Try
            Dim Ordine As String = ""
            Try
                Dim DRV As DataRowView = UC_ListWiew.ListView1.SelectedItem
                Ordine = [Global].Conv(DRV.Item("ORDPROX"), VariantType.String)
            Catch ex As Exception
                Call Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
                Exit Sub
            End Try

            '-----------------------------------------------------
            If Ordine = "" Then
                Call Messaggio("Nessun ordine in consegna")
                Exit Sub
            End If
            Dim CodCli As Long = [Global].Conv(Ordine, VariantType.Long)
            Call ALRINO.FormGestioneOrdiniCliente(CodCli, "P")
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Asks which quantity to spread over sizes and colours: 1 is the minimum stock, 2 is the stock
    ''' for the date range and warehouse, and 3 is the minimum minus that stock. It then shows the
    ''' result in a grid.
    ''' </summary>
    Sub ListView_EsplodiMatrice()
        '--- Visualizza le giacenze per taglie/colori
        Dim CodArt As String = ""
        Dim VAR As String = ""
        Try
            Dim DRV As DataRowView = UC_ListWiew.ListView1.SelectedItem
            CodArt = [Global].Conv(DRV.Item("CODART"), VariantType.String)
            ' The inner Try keeps VAR empty when the row has no VAR column, so the matrix still
            ' opens for articles without variants.
            Try
                VAR = [Global].Conv(DRV.Item("VAR"), VariantType.String)
            Catch ex As Exception

            End Try
        Catch ex As Exception
            Call Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End Try

        If CodArt = "" Then Exit Sub

        '--- Scelta del tipo di calcolo

        Dim Msg_TipoQta As String = ""
        Msg_TipoQta += vbCrLf
        Msg_TipoQta += "1 - Giacenza Minima" + vbCrLf
        Msg_TipoQta += "2 - Giacenza Attuale" + vbCrLf
        Msg_TipoQta += "3 - Mancanti" + vbCrLf

        ' Answers outside 1 to 3 end the method without showing anything, and the default answer
        ' is "1".
        Dim TipoQta As Integer = [Global].Conv(GlobalF35.Wpf_InputBox(Msg_TipoQta, Traduci("Esplosione per Taglie e Colori"), "1"), VariantType.Integer)
        If TipoQta < 1 Or TipoQta > 3 Then Exit Sub

        '---- Calcola i dati per l'esplosione della matrice
        '---- ================================================================================
        Dim CodMagaz As String = [Global].Conv(LinkTableMagaz.TxtCod.Text, VariantType.String)
        '--- Legge articolo
        Dim MA As New Maga(CodArt)
        Dim Titolo As String = "Giacenza Minima"
        ' Choice 1 uses the size/colour string of the minimum stock directly.
        Dim QtaTCMin As String = MA.GIACMIN.Qta_TC

        '-----------------------------------------------------------------
        Dim QTATC As String = QtaTCMin
        '---
        If TipoQta = 2 Or TipoQta = 3 Then
            Titolo = "Giacenza Attuale"

            Dim CodMa As String = LinkTableMagaz.TxtCod.Text


            ' GetGiacenza_TC returns an indexable result, and only its first element is used as
            ' the stock string.
            QTATC = MA.GetGiacenza_TC([Global].Conv(DateTimeDaDataDoc.DateValue, VariantType.Date),
                                      [Global].Conv(DateTimeADataDoc.DateValue, VariantType.Date),
                                      VAR, CodMa)(0)
            If TipoQta = 3 Then
                Titolo = "Mancanti"
                ' Choice 3 subtracts the stock from the minimum on the size/colour strings.
                QTATC = Gea.GEAQTA_Sottrae(MA.GIACMIN.Qta_TC, QTATC)
            End If
        End If

        '-----------------------------------------------------------------
        Dim QTA As Single = Gea.GEAQTA_GetQtaFromTC(QTATC)
        '-----------------------------------------------
        '--- Mostra griglia corrente x quantità attuale
        Dim GV As New GrigliaTC1
        ' The grid receives the total, the size/colour string, the size list, the colour list and
        ' the title matching the choice.
        GV.SetTaglieColori(QTA, QTATC, Gea.GetLista_TaglieColori(MA.TC_Taglie, "T"), Gea.GetLista_TaglieColori(MA.TC_Colori, "C"), Titolo)
        GV.ShowDialog()
    End Sub

    ''' <summary>
    ''' Works in two passes. The first collects the distinct suppliers of selected rows with
    ''' MANCANTI above zero. The second creates one proposal per supplier, with a line for each
    ''' selected row of that supplier with MANCANTI above zero, and saves it. For example, rows
    ''' A(F1,5), B(F1,2), C(F2,0) give one proposal for F1 with two lines, and C is skipped.
    ''' </summary>
    Sub Salva_ProposteDOrdineAFornitore()

        If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
            Call Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        '---- Domanda se vuole continuare su forzatura
        Dim Msg As String
        Msg = Traduci("Verrà creata una proposta d'ordine") + " "

        ' The wording changes with the number of selected rows, and with several rows it warns
        ' that rows without a supplier are ignored.
        If UC_ListWiew.ListView1.SelectedItems.Count = 1 Then
            Msg += Traduci("per le sola riga SELEZIONATA") + vbCrLf
        Else
            Msg += Traduci("per tutte le righe SELEZIONATE a cui è associato un fornitore") + vbCrLf
            Msg += Traduci("Gli articoli senza fornitore preferenziale saranno ignorati") + vbCrLf
        End If

        Msg += Traduci("Si vuole procedere ?") + vbCrLf
        Dim ris As Forms.DialogResult = GlobalF35.Wpf_MessageBox(Msg, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question)
        If ris <> Forms.DialogResult.Yes Then Exit Sub
        '-----------------------------------------------------------------
        Me.Cursor = Cursors.Wait
        UC_MenuBar.LabelEstr.Visibility = Visibility.Visible
        '-------------------------------------------------
        Dim FornitoriDaAggiornare As New Collection
        Call [Global].ClearCollection(FornitoriDaAggiornare)

        For Each DRV As DataRowView In UC_ListWiew.ListView1.SelectedItems
            Try
                '-- Se risulterà mancante dopo l'ordine a fornitori

                If [Global].Conv(DRV.Item("MANCANTI"), VariantType.Single) > 0 Then
                    '--- aggiunge il fornitore all'elenco se diverso da vuoto
                    Dim CODFORN As String = [Global].Conv(DRV.Item("CODFORN"), VariantType.String)

                    If CODFORN <> "" Then
                        ' The supplier code is also the Collection key, so adding a supplier a
                        ' second time throws, the exception is caught, and each supplier is kept
                        ' once.
                        FornitoriDaAggiornare.Add([Global].Conv(CODFORN, VariantType.String), [Global].Conv(CODFORN, VariantType.String))
                    End If
                End If
            Catch ex As Exception

            End Try
        Next

        '-------------------------------------------------
        ' Esegue l'operazione x ogni fornitore determinato sopra
        Dim FORN As String = ""
        ' Each collected supplier came from a row that passes the same test used below, so every
        ' proposal gets at least one line.
        For Each FORN In FornitoriDaAggiornare
            Dim OC As New OrdineClienti()
            OC.DisableTransaction = True
            OC.TipoDocumento = Gea.GBL_TIPOORDINE_PROPOSTAORDINEACQUISTO
            ' The supplier is set both as the invoice party and as the destination, each followed
            ' by its change call.
            OC.CliForFat = FORN
            OC.CambioCliForFat(FORN)
            OC.CliForDest = FORN
            OC.CambioCliForDest(FORN)
            OC.Num_Es.Data = Now.Date
            OC.Num_Es.Numero = 0
            OC.Causale = Gea.GBL_CAUSALI_ACQUISTO
            '-------------------------------------------------------------
            '--- Legge le righe selezionate ed inserisce nell'ordine se il fornitore corrisponde
            For Each DRV As DataRowView In UC_ListWiew.ListView1.SelectedItems
                Dim CodArt As String = [Global].Conv(DRV.Item("CODART"), VariantType.String)
                Dim VAR As String = ""
                Try
                    VAR = [Global].Conv(DRV.Item("VAR"), VariantType.String)
                Catch ex As Exception

                End Try
                Dim FornRiga As String = [Global].Conv(DRV.Item("CODFORN"), VariantType.String)
                ' A new quantity object is created for each row, so each order line owns its own
                ' quantity. By default the size/colour value is the plain MANCANTI number.
                Dim Mancanti As New GEA_Quantita
                Mancanti.Qta = [Global].Conv(DRV.Item("MANCANTI"), VariantType.Single)
                Mancanti.Qta_TC = Mancanti.Qta
                '-----------------------------------------
                '--- Inserimento riga prodotto
                If FornRiga <> "" And Mancanti.Qta > 0 Then

                    ' With sizes and colours on, the size/colour value becomes the minimum minus
                    ' the stock for the date range and warehouse, the same calculation as choice 3
                    ' of the matrix. This runs for every qualifying row, before the supplier
                    ' check.
                    If Gea.GBL_TAGLIECOLORI = True Then
                        '-- Calcola la giacenza minima
                        Dim MA As New Maga(CodArt)
                        Dim QtaTCMin As String = MA.GIACMIN.Qta_TC

                        '-----------------------------------------------------------------
                        '--- Legge giacenza
                        Dim CodMa As String = LinkTableMagaz.TxtCod.Text

                        '----
                        QtaTCMin = MA.GetGiacenza_TC([Global].Conv(DateTimeDaDataDoc.DateValue, VariantType.Date),
                                                     [Global].Conv(DateTimeADataDoc.DateValue, VariantType.Date),
                                                     VAR, CodMa)(0)

                        ' Only the size/colour string is replaced, and Qta keeps the MANCANTI
                        ' value from the grid.
                        QtaTCMin = Gea.GEAQTA_Sottrae(MA.GIACMIN.Qta_TC, QtaTCMin)
                        Mancanti.Qta_TC = QtaTCMin

                    End If

                    ' Only rows whose supplier matches the document being built become lines of
                    ' it.
                    If [Global].Conv(FORN, VariantType.String) = [Global].Conv(FornRiga, VariantType.String) Then

                        Dim AR As New MagaRead([Global].Conv(CodArt, VariantType.String))
                        Dim RP As New OrdiniCliente_Riga
                        RP.SetDefault()
                        RP.Prodotto.Art = [Global].Conv(CodArt, VariantType.String)
                        RP.Prodotto.DescrArt = AR.Descri
                        RP.Prodotto.Var = [Global].Conv(VAR, VariantType.String)

                        RP.Prodotto.Qta = Mancanti

                        ' The price is read from the full price list for the article, the variant
                        ' and the ordered quantity.
                        RP.Prodotto.Pre = OC.LeggiListinoCompleto(RP.Prodotto.Art, RP.Prodotto.Var, RP.Prodotto.Qta.Qta)
                        OC.OrdiniCliente_Righe.Add(RP)

                    End If
                End If
            Next
            ' Saving happens once per supplier, after all of that supplier's lines are added.
            OC.Salva(True, Nothing, Nothing, 0, True)
        Next
        '---------------------------------------------

        UC_MenuBar.LabelEstr.Visibility = Visibility.Hidden
        ' The cursor and the extraction label are reset only when the loop ends without an
        ' exception.
        Me.Cursor = Nothing

        '--------------------------------------------
        '--- Messaggio fine operazione
        Call Messaggio("Operazione eseguita correttamente")
    End Sub

#Region "Statistiche"
    '-------------------------------------
    Private Sub BtnInfo_Click(sender As Object, e As RoutedEventArgs) Handles BtnInfo.Click
        ' The info button and any other caller share the same check on the selected article.
        Call Statistiche()
    End Sub
    '-------------------------------------
    Public Sub Statistiche()
        '---- Verifica selezione articolo
        If SelRowCodArt = "" Then
            ' SelRowCodArt is set only by the selection event, so a search without a later
            ' selection leaves it empty.
            Call Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If
        '-------------------------------------------
        Me.Opacity = 0.5
        Dim FStat As New MAGASTAT(SelRowCodArt)
        ' Setting the owner keeps the statistics window tied to this one while it is shown
        ' modally.
        FStat.Owner = Me
        Dim rc As Boolean = FStat.ShowDialog().GetValueOrDefault()
        If rc = True Then
        Else
        End If
        Me.Opacity = 1

    End Sub

#End Region

End Class
