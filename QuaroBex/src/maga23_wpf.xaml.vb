Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo

Partial Public Class LottiProduzioneWindow
    ''' <summary>
    ''' Columns requested from the grid loaders in FGo; Loaded appends MA_VAR at the end when
    ''' Gea.GBL_VARIANTI is set, so the variant column only appears in installations that use
    ''' variants.
    ''' </summary>
    Dim SoloCampi() As String = {"MA_COD", "MA_ANAG.MA_DESCRI", "MA_MAGAZ", "AN_ANAG.AN_RAGSOC" _
                         , "MA_LOTTO", "MA_QTA", "MA_DATAPROD", "MA_DATA_ESAUR_SCORTE"}

    ''' <summary>
    ''' Holds the current filter as a key: FGo resets it to defaults and ComponiSELEZ then copies
    ''' each non-empty filter value (lot, warehouse, article) into it.
    ''' </summary>
    Dim LottoKey As LottiProduzione_Chiave


    Sub New()

        InitializeComponent()
        ' The menu bar controls and the filter panel stay hidden until Loaded has finished
        ' configuring them; Loaded makes PanelSel visible again near its end.
        Me.UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Collapsed

    End Sub
    Private Sub MAGA22_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Call GlobalF35.SetWindow(Me, "Lotti Produzione", True, True)

        Call GeaForm.VerificaCodiceIdentificazione(False)

        Me.UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")

        AddHandler Me.UC_MenuBar.FGo, Sub() Call Me.FGo()
        AddHandler Me.UC_MenuBar.FNewRecord, AddressOf Me.FNewRecord
        AddHandler Me.UC_MenuBar.FOpenRecord, AddressOf Me.FOpenRecord
        AddHandler Me.UC_ListWiew.Selection_Click, AddressOf Me.LV_Selection_Click


        ' Both lookups are bound to their tables before the filters are read, because
        ' ComponiSELEZ, GetPKLotto and GestioneRecord all take codes from LinkTableDaArt.TxtCod
        ' and LinkTableMagaz.TxtCod.
        Call ALRINO.SetLinkTables(LinkTableDaArt, GEA_SetLinkTable.Magaz, "", "", True, True, False)
        Call ALRINO.SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino", "", True, True, False)

        ' Default production-date range is the last 90 days up to today, while the expiry range
        ' 2000–2100 is wide enough that, by default, only the production date narrows the
        ' selection.
        Me.DateTimeDaDataEstr.DateValue = Conv(Now.Date.AddDays(-90), VariantType.Date, "")
        Me.DateTimeADataEstr.DateValue = Conv(Now.Date, VariantType.Date, "")
        Me.DateTimeDaDataScad.DateValue = Conv("01/01/2000", VariantType.Date, "")
        Me.DateTimeADataScad.DateValue = Conv("31/12/2100", VariantType.Date, "")

        ' Resets the key, since ComponiSELEZ only overwrites the fields whose filters are filled.
        LottoKey = LottoKey.GetKeyDefaultValue

        If Gea.GBL_VARIANTI Then
            ' UBound + 1 is the index just past the last element; ReDim Preserve grows the array
            ' by one and keeps the existing column names, so with 8 columns MA_VAR lands at index
            ' 8.
            Dim Arr As Integer = UBound(SoloCampi) + 1
            ReDim Preserve Me.SoloCampi(Arr)
            Me.SoloCampi(Arr) = "MA_VAR"
        End If

        Me.SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", Nothing, New LottiProduzione("", "", "", "", False, Nothing, Nothing))
        'Carica immagine pulsante 
        Try
            ' The image and the tooltip share one Try, so an exception while loading the image
            ' also skips the tooltip; the window opens without them.
            Dim strImage As String = [Global].APPLICATION_PATH & "\registri.png"
            If ClsB_Base.IO.IOExist(strImage) Then
                Dim MyImageBig As System.Windows.Controls.Image = Nothing
                MyImageBig = GlobalF35.Wpf_CreaImagine(strImage, 32, 32)
                GlobalF35.ShowImageToButton(MyImageBig, Me.BtnGenera)
            End If
            Me.BtnGenera.ToolTip = "Estrae un flusso in formato CSV che può essere stampato e/o archiviato come Registro di Rintracciabilità"
        Catch EX As Exception
        End Try
        Call CreaBarraMenu()

        If [Global].GetGBL_MSG_TOOLTIP_SHOW() Then
            Me.PanelSel.ToolTip = [Global].Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.Corrente, True, True, False)
            Me.SuperTextComandoSQL.ToolTip = [Global].Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", GlobalLanguage.Corrente, True, True, False) _
                                          & vbCrLf & [Global].Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", GlobalLanguage.Corrente, True, True, False)
        End If
        Me.PanelSel.Visibility = Windows.Visibility.Visible

        ' Loads the grid immediately only when the application is set to auto-fill lists;
        ' otherwise the grid shows its waiting state until FGo is triggered from the menu bar.
        If [Global].APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            Call Me.FGo(False)
        Else
            Call Me.UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub
    Public Sub CreaBarraMenu()
        Dim UseEvents As Boolean = True

        Dim mnuFunzioni As System.Windows.Controls.MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        mnuFunzioni.Items.Add(GlobalF35.Wpf_SetMenuItem("Crea Registro Rintracciabilità", Sub() Call Me.CreaRegTraccCon(), "registri.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        mnuFunzioni.Items.Add(GlobalF35.Wpf_SetMenuItem("Crea Registro Rintracciabilità senza Riferimenti di Vendita", Sub() Call Me.CreaRegTraccSenza(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        mnuFunzioni.Items.Add(GlobalF35.Wpf_SetMenuItem("Verifica Congruenza Lotti Venduti", Sub() Call Me.VerificaLottiVenduti, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        Me.UC_MenuBar.AddMenu(mnuFunzioni)

    End Sub
    ''' <summary>
    ''' Builds the record key for a grid row. Each field is first set from the matching filter
    ''' control and then overwritten by the row column; if the row lacks that column the indexer
    ''' throws, the Catch is silent and the filter value stays. Example: a grid without MA_LOTTO
    ''' yields a key whose Lotto is the text in TxtLotto. Var falls back to an empty string instead.
    ''' </summary>
    Public Function GetPKLotto(ByVal DRV As System.Data.DataRowView) As LottiProduzione_Chiave
        Dim LottoKey As LottiProduzione_Chiave = New LottiProduzione_Chiave

        Try
            LottoKey.CodArt = Conv(Me.LinkTableDaArt.TxtCod.Text, VariantType.String, "")
            LottoKey.CodArt = Conv(DRV("MA_COD"), VariantType.String, "")
        Catch ex As Exception

        End Try

        Try
            LottoKey.Var = ""
            LottoKey.Var = Conv(DRV("MA_VAR"), VariantType.String, "")

        Catch ex As Exception

        End Try


        Try
            LottoKey.Magaz = Conv(Me.LinkTableMagaz.TxtCod.Text, VariantType.String, "")
            LottoKey.Magaz = Conv(DRV("MA_MAGAZ"), VariantType.String, "")
        Catch ex As Exception
        End Try

        Try
            LottoKey.Lotto = Conv(Me.TxtLotto.Text, VariantType.String, "")
            LottoKey.Lotto = Conv(DRV("MA_LOTTO"), VariantType.String, "")
        Catch ex As Exception
        End Try

        Return LottoKey
    End Function
    ''' <summary>
    ''' Opens the detail window for a new lot with a default key; GestioneRecord then fills
    ''' warehouse and article from the filters.
    ''' </summary>
    Public Sub FNewRecord()

        Dim LottoKey As LottiProduzione_Chiave

        LottoKey = LottoKey.GetKeyDefaultValue

        GestioneRecord(LottoKey, True)


    End Sub

    Public Sub FOpenRecord()

        ' SelectedIndex is -1 when nothing is selected, so the user is told to pick a row instead
        ' of passing Nothing to GetPKLotto.
        If Me.UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim OBJ_SelectedRow As System.Data.DataRowView = CType(Me.UC_ListWiew.ListView1.SelectedItem, System.Data.DataRowView)

            Call LV_Selection_Click(OBJ_SelectedRow)

        Else
            Call [Global].Messaggio("Selezionare la riga da gestire", "", True, False, False)

        End If

    End Sub

    Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)


        Dim LottoKey As LottiProduzione_Chiave = New LottiProduzione_Chiave


        LottoKey = Me.GetPKLotto(DRV)

        Call GestioneRecord(LottoKey, False)
    End Sub

    ''' <summary>
    ''' Shows the lot detail window modally. For an insert, the warehouse and article filter codes
    ''' overwrite those in PK, so a new lot starts with the codes currently being filtered on.
    ''' </summary>
    Public Sub GestioneRecord(ByVal PK As LottiProduzione_Chiave, ByVal IsInsert As Boolean)
        If IsInsert Then
            PK.Magaz = [Global].Conv(Me.LinkTableMagaz.TxtCod.Text, VariantType.String, "")
            PK.CodArt = [Global].Conv(Me.LinkTableDaArt.TxtCod.Text, VariantType.String, "")
        End If

        Dim Finestra As ProductionLotWindow = New ProductionLotWindow(PK, IsInsert)

        Finestra.Owner = Me
        Finestra.ShowDialog()
        ' DialogResult is a nullable Boolean; only True (the detail window reported a change)
        ' triggers a refresh, and that refresh reloads just the data set with the current filter.
        If Finestra.DialogResult Then

            Call Me.FGo(False, True)

        End If
    End Sub
    ''' <summary>
    ''' Returns the WHERE and ORDER BY text shared by the grid and the traceability export. "0 = 0"
    ''' is always true, so every filter can be appended uniformly with " AND ..." whether or not a
    ''' previous condition exists.
    ''' </summary>
    Function ComponiSELEZ() As String
        Dim WhereStr As String = "WHERE 0 = 0"

        Dim ValStr As String = Conv(TxtLotto.Text, VariantType.String, "")
        If ValStr <> "" Then
            WhereStr &= " AND MA_LOTTO = " & CSQL(ValStr, ConvSQL.FormatoStringa, False)
            LottoKey.Lotto = ValStr
        End If

        ValStr = Conv(LinkTableMagaz.TxtCod.Text, VariantType.String, "")
        If ValStr <> "" Then
            WhereStr &= " AND MA_MAGAZ = " & CSQL(ValStr, ConvSQL.FormatoStringa, False)
            LottoKey.Magaz = ValStr
        End If
        ValStr = Conv(LinkTableDaArt.TxtCod.Text, VariantType.String, "")
        If ValStr <> "" Then
            ' The article column is qualified with MA_LOTTI_VENDITA_T, as in the ORDER BY below.
            WhereStr &= " AND MA_LOTTI_VENDITA_T.MA_COD = " & CSQL(ValStr, ConvSQL.FormatoStringa, False)
            LottoKey.CodArt = ValStr
        End If

        WhereStr &= " AND MA_DATAPROD BETWEEN " & CSQL(Conv(DateTimeDaDataEstr.DateValue, VariantType.Date, ""), ConvSQL.FormatoData, False)
        ' The upper date is moved 23 hours forward before formatting, e.g. 10 Jan 00:00 becomes 10
        ' Jan 23:00, so rows timestamped later on the last day of the range can still match.
        WhereStr &= " AND " & CSQL(Conv(DateTimeADataEstr.DateValue.AddHours(23), VariantType.Date, ""), ConvSQL.FormatoData, False)

        WhereStr &= " AND MA_DATA_ESAUR_SCORTE BETWEEN " & CSQL(Conv(DateTimeDaDataScad.DateValue, VariantType.Date, ""), ConvSQL.FormatoData, False)
        WhereStr &= " AND " & CSQL(Conv(DateTimeADataScad.DateValue.AddHours(23), VariantType.Date, ""), ConvSQL.FormatoData, False)

        ValStr = Conv(SuperTextComandoSQL.TextBase, VariantType.String, "")
        If ValStr <> "" Then
            ' Free SQL from the super text is wrapped in parentheses so an OR inside it cannot
            ' escape the AND chain built above.
            WhereStr &= " AND (" & ValStr & ")"
        End If

        WhereStr &= " ORDER BY MA_LOTTI_VENDITA_T.MA_COD, MA_VAR, MA_MAGAZ, MA_LOTTO"

        Return WhereStr
    End Function

    ''' <summary>
    ''' Reloads the grid from the filters. With ReloadDataSetOnly only the data set is refreshed,
    ''' which is what GestioneRecord uses after a save; otherwise the grid is rebuilt with the
    ''' SoloCampi columns and, if requested, its collection manager.
    ''' </summary>
    Public Sub FGo(Optional LoadCollectionManager As Boolean = True _
                   , Optional ReloadDataSetOnly As Boolean = False)

        LottoKey = LottoKey.GetKeyDefaultValue

        Dim WhereStr As String = Me.ComponiSELEZ

        If WhereStr = "" Then Return

        Dim AnagLotti As LottiProduzione = New LottiProduzione(Nothing, "", "", "", False, Nothing, Nothing)

        If ReloadDataSetOnly Then

            Call AnagLotti.LoadGridWpf_ReloadDataSet(Me.UC_ListWiew, WhereStr, Me.SoloCampi, Nothing, "")

        Else

            Call AnagLotti.LoadGridWpf(Me.UC_ListWiew, WhereStr, Me.SoloCampi, LoadCollectionManager, False, Nothing, "")

        End If

        Me.UC_ListWiew.Visibility = Windows.Visibility.Visible

        ' An empty result leaves the grid visible with no check, since there is no row to test.
        If Me.UC_ListWiew.ListView1.Items.Count < 1 Then Return

        Dim DRV As System.Data.DataRowView = CType(Me.UC_ListWiew.ListView1.Items(0), System.Data.DataRowView)
        ' Only the first row is tested: all rows share the same columns, so one check tells
        ' whether GetPKLotto can build full keys from this grid.
        If Not Me.VerificaPresenzaCampiChiave(DRV) Then

            Call [Global].Messaggio([Global].Traduci("Le operazione di gestione sono possibili solo visualizzando tutte le colonne necessarie all'identificazione delle registrazioni (PK)", GlobalLanguage.Corrente, True, True, False) _
                                  & vbCrLf & [Global].Traduci("Devono sempre essere selezionati Codice Articolo, Variante, Magazzino e Lotto", GlobalLanguage.Corrente, True, True, False), "", True, False, False)

            ' The grid is hidden rather than cleared, so no row can be opened with a key partly
            ' filled from the filters.
            Me.UC_ListWiew.Visibility = Windows.Visibility.Collapsed

        End If
    End Sub
    ''' <summary>
    ''' Returns True only if MA_COD, MA_MAGAZ and MA_LOTTO can all be read from the row; a missing
    ''' column makes the indexer throw and the result is False. MA_VAR is not read, since GetPKLotto
    ''' defaults it to empty.
    ''' </summary>
    Public Function VerificaPresenzaCampiChiave(ByVal DRV As System.Data.DataRowView) As Boolean
        Try
            Dim StrCOD As String = Conv(DRV("MA_COD"), VariantType.String, "")
            StrCOD = Conv(DRV("MA_MAGAZ"), VariantType.String, "")
            StrCOD = Conv(DRV("MA_LOTTO"), VariantType.String, "")

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function
    Private Sub BtnGenera_Click(sender As Object, e As RoutedEventArgs) Handles BtnGenera.Click
        Call Me.CreaRegTraccCon()
    End Sub
    Public Sub CreaRegTraccCon()
        Call CreaRegTracc(True)
    End Sub
    Public Sub CreaRegTraccSenza()
        Call CreaRegTracc(False)
    End Sub
    Public Sub CreaRegTracc(ByVal bInserRifVendita As Boolean)
        Dim MsgStr As String = "Saranno riportate le produzioni incluse nel filtro di selezione"

        Call [Global].Messaggio(MsgStr, "", True, False, False)

        ' Proposes a file in the PRODUZ archive folder whose name carries the configured prefix
        ' and today's date in year-month-day order.
        Dim FileName As String = [Global].GetPath_Archivio("PRODUZ") & "\" & Gea.GED_AddPref2FileName() & "Tracc_" & [Global].ConvD_AAAAMMGG(Now.Date, False) & ".CSV"

        Dim OutFile As String = GlobForm.SaveDialog(FileName, "Esporta CSV", GlobalFileType.ExportFile)

        ' An empty path means the save dialog was cancelled, so nothing is generated.
        If OutFile <> "" Then
            Me.Cursor = Windows.Input.Cursors.Wait
            ' DoEvents and the one-second wait let the wait cursor be drawn before the long export
            ' blocks the UI thread.
            Call ClsB_Base.Form.DoEvents()
            Call [Global].Wait(1.0F)

            Dim AnagLotti As LottiProduzione = New LottiProduzione("", "", "", "", False, Nothing, Nothing)


            ' ComponiSELEZ is rebuilt here, so the register covers the rows the current filters
            ' select, even if the grid was loaded with older filters. bInserRifVendita chooses
            ' whether sales references are included.
            Call AnagLotti.CreaRegistroTracciabilita(Me.ComponiSELEZ, OutFile _
                                                     , bInserRifVendita, Me.UC_MenuBar.LabelEstr, Me.UC_MenuBar.ProgressBar1)

            Me.Cursor = Nothing
        End If

    End Sub
    Public Sub VerificaLottiVenduti()
        ' The production-date filter is reused as the range of modification dates for the delivery
        ' notes and invoices being checked.
        Dim DataDa As Date = [Global].Conv(Me.DateTimeDaDataEstr.DateValue, VariantType.Date, "")
        Dim DataA As Date = [Global].Conv(Me.DateTimeADataEstr.DateValue, VariantType.Date, "")

        Dim MsgStr As String = "Sarà verificato se tutti i lotti indicati su DdiT o Fatture" & vbCrLf
        MsgStr = MsgStr + "modificati tra il " + [Global].Conv(DataDa, VariantType.String, "") + " e il " + [Global].Conv(DataA, VariantType.String, "") + vbCrLf
        MsgStr &= "hanno una corrispondenza in Lotti di Produzione o Acquisto" & vbCrLf

        MsgStr &= [Global].Traduci("Si vuole procedere ?", GlobalLanguage.Corrente, True, True, False) & vbCrLf

        ' The default button is the second one (No), so pressing Enter does not start the check.
        If GlobalF35.Wpf_MessageBox(MsgStr, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, CType(System.Windows.Forms.MessageBoxDefaultButton.Button2, MessageBoxResult), False, False) = System.Windows.Forms.DialogResult.Yes Then

            Me.Cursor = Windows.Input.Cursors.Wait
            Call ClsB_Base.Form.DoEvents()
            Call [Global].Wait(1.0F)

            Dim AnagLotti As LottiProduzione = New LottiProduzione("", "", "", "", False, Nothing, Nothing)
            Dim ArrLotti As ArrayList = AnagLotti.VerificaLottiVenduti(DataDa, DataA, True, Me.UC_MenuBar.LabelEstr, Me.UC_MenuBar.ProgressBar1)

            ' Each returned entry is written as a line of the log file, which is then opened; an
            ' empty list means every sold lot matched a production or purchase lot.
            If ArrLotti.Count > 0 Then
                Dim LogFile As String = [Global].GetPath_Log("") & "\VerificaLottiVenduti.TXT"
                Call ClsB_Base.IO.IOWriteTextFile(LogFile, ArrLotti, False, False)
                Call [Global].ExecuteWinCmd(LogFile, "", False, True)
            Else
                Call [Global].Messaggio("Operazione eseguita correttamente" _
                                              & vbCrLf & [Global].Traduci("Nessun problema riscontrato", GlobalLanguage.Corrente, True, True, False), "", True, False, False)
            End If

            Me.Cursor = Nothing

        End If
    End Sub

End Class
