' Lists customer offer and order requests in a filtered grid and lets the user print them or
' accept them as orders. On load the window fills the filter controls and builds the menu, then
' either loads the grid at once or leaves it waiting for the Go button. ComponiSELEZ turns the
' filter controls into a WHERE and ORDER BY clause. LoadGrid passes that clause to a WWW_ECommerce
' helper, which fills UC_ListWiew with document headers or with line rows. Printing and acceptance
' work only on selected rows in document mode: each reads TO_NUMERO and loads a full WWW_ECommerce
' for that number, and acceptance writes per-order failures to a log file it then opens.
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.DBFunct
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.IO
Imports LormeTo
Imports GarroNor
Imports GarroNor.GeaForm
Imports System.Windows
Imports System.Windows.Controls


Partial Public Class OrdersListWindow

#Region "Variabili Private"
    ''' <summary>
    ''' Columns requested when the grid shows document headers, for both full and data-only loads.
    ''' TO_NUMERO must stay available, because opening, printing and accepting read it from the
    ''' selected row.
    ''' </summary>
    Private SoloCampi() As String = {"TO_NUMERO", "TO_DATAORD", "TO_TIPO", "TO_EVASO", "TO_CLIFAT", "TO_RAGSOC", "TO_INDI", "TO_COM", "TO_PAGAM", "TA_PAGAM.TA_DESCRI"}

    ''' <summary>
    ''' Readable summary of the active filters, rebuilt from empty by every ComponiSELEZ call, e.g.
    ''' " dal X al Y, numero 15, Stato Ordine Z".
    ''' </summary>
    Dim Tipo_Estrazione As String = ""

#End Region

#Region "Inizializzazione"

    Public Sub New()
        ' Chiamata richiesta da Progettazione Finestre WPF.
        InitializeComponent()
        ' Menu controls and the filter panel stay hidden until the Loaded handler has finished
        ' setting them up; the panel is shown again at the end of that handler.
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Visibility.Hidden
    End Sub


    ''' <summary>
    ''' Initializes Data - Control - Form
    ''' </summary>
    Private Sub ORDI18_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Call GlobalF35.SetWindow(Me, "Richieste Offerte/Ordini", True, True)

        Call VerificaCodiceIdentificazione()

        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard)

        ' Link agli eventi della MenuBar
        AddHandler UC_MenuBar.FGo, Sub() LoadGrid(True, False)
        ' New and Open both end in GestioneRecord, which refuses the operation, so requests can be
        ' viewed here but not created or edited.
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf Me.LV_Selection_Click


        ' These two entries are matched later by their translated text (Traduci("Documenti") /
        ' Traduci("Righe")), so they must stay identical to those checks; index 0 makes document
        ' mode the default.
        With ComboBoxTipoEstr
            .Items.Clear()
            .Items.Add(Traduci("Documenti"))
            .Items.Add(Traduci("Righe"))
            .SelectedIndex = 0
        End With

        ' The empty first entry means no type filter: ComponiSELEZ adds the TO_TIPO condition only
        ' when the selected value is not "".
        With ComboTipoOrdine
            .Items.Clear()
            .Items.Add("") ' per il vuoto
            .Items.Add(Gea.GetGBL_TIPOORDINE_ORDINE)
            .Items.Add(Gea.GetGBL_TIPOORDINE_PREVENTIVOCLIENTI)
            .SelectedIndex = 0
        End With

        Call ALRINO.SetLinkTables(Me.LinkTableCliFor, LormeTo.GEA_SetLinkTable.Anag, "Cliente")
        Call Gea.SetComboBox_StatoOrdine(Me.ComboStato)
        Call ALRINO.SetLinkTables(Me.LinkTableArticolo, LormeTo.GEA_SetLinkTable.Magaz)
        ' The article filter applies only in line mode, so it starts hidden to match the default
        ' document mode; ComboBoxTipoEstr_SelectionChanged toggles it.
        LinkTableArticolo.Visibility = Visibility.Hidden
        ' Default range covers the 60 days before today up to today, both ends included by the
        ' BETWEEN in ComponiSELEZ.
        Me.DateTimeDaDataDoc.DateValue = Conv(Now.Date.AddDays(-60), VariantType.Date)
        Me.DateTimeADataDoc.DateValue = Conv(Now.Date, VariantType.Date)
        ' By default only requests with TO_EVASO false are listed.
        Me.RBEvasiNonEvasi.IsChecked = True
        Me.SuperTextComandoSQL.SetControl(ClsB_BaseUC.UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.NONE, New WWW_ECommerce(0, False))
        Call CreaBarraMenu()
        PanelSel.Visibility = Visibility.Visible
        ' With automatic loading the grid is filled at once without rebuilding the collection
        ' manager; otherwise it waits for the Go button.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            LoadGrid(False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

        If GetGBL_MSG_TOOLTIP_SHOW() = True Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") & vbCrLf &
                                          Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If
    End Sub


    Public Sub CreaBarraMenu()
        Dim MNURoot As Controls.MenuItem
        'Primo livello Root
        MNURoot = GlobalF35.Wpf_SetMenuItem("Documenti", Nothing)

        ' Both items act on the rows currently selected in UC_ListWiew.
        MNURoot.Items.Add(GlobalF35.Wpf_SetMenuItem("Accettazione Richiesta", Sub() AcquisisciOrdini(), "import.png"))
        MNURoot.Items.Add(GlobalF35.Wpf_SetMenuItem("Stampa", AddressOf Me.StampaTutto, "print.png"))

        UC_MenuBar.AddMenu(MNURoot)
    End Sub

#End Region

#Region "Gestione UC_MenuBar"

    ''' <summary>
    ''' Inserimento Nuova Record
    ''' </summary>
    Public Sub FNewRecord()
        Call GestioneRecord(0, True)
    End Sub

    ''' <summary>
    ''' Record Selezionata
    ''' </summary>
    Public Sub FOpenRecord()
        ' Open needs a selected row and hands it to the same handler used by a double click.
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As DataRowView
            DRV = CType(UC_ListWiew.ListView1.SelectedItem, DataRowView)
            LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire")
        End If
    End Sub

#End Region

#Region "Doppio Click su ListView"

    ''' <summary>
    ''' Reads TO_NUMERO, then DO_NUMERO, each in its own Try, so a column missing from the grid is
    ''' skipped. If both are present, DO_NUMERO wins because it is read second. A result of 0 means
    ''' no number column was visible, and the user is asked to add it.
    ''' </summary>
    Public Sub LV_Selection_Click(ByVal DRV As DataRowView)
        Dim Numero As Long = 0
        Try
            Try
                Numero = Conv(DRV.Item("TO_NUMERO"), VariantType.Long)
            Catch ex As Exception
            End Try
            Try
                Numero = Conv(DRV.Item("DO_NUMERO"), VariantType.Long)
            Catch ex As Exception
            End Try
            If Numero = 0 Then
                Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
            Else
                Call GestioneRecord(Numero, False)
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Modifica Database"

    ''' <summary>
    ''' Numero and IsInsert do not change the outcome: every call only shows the refusal message.
    ''' </summary>
    Public Sub GestioneRecord(ByVal Numero As Long, ByVal IsInsert As Boolean)
        Dim Msg As String
        Msg = ""
        Msg = Msg & "Operazione non consentita" & vbCrLf
        Msg = Msg & "Non è possibile modificare una richiesta ricevuta" & vbCrLf
        Messaggio(Msg)
    End Sub


#End Region

#Region "Elaborazione Dati"

    ''' <summary>
    ''' Componi SELEZ
    ''' </summary>
    Public Function ComponiSELEZ(Optional ByVal RAGGRUPPA As Boolean = False) As String
        ' "0 = 0" is an always-true seed, so every later filter can be appended as " AND ..."
        ' without checking whether it is the first.
        Dim Selez As String = "WHERE 0 = 0"

        ' The date range is always applied and includes both bounds.
        Selez &= " AND TO_DATAORD BETWEEN " & CSQL(Conv(DateTimeDaDataDoc.DateValue, VariantType.Date), ConvSQL.Data)
        Selez &= " AND " & CSQL(Conv(DateTimeADataDoc.DateValue, VariantType.Date), ConvSQL.Data)
        Tipo_Estrazione = ""
        Tipo_Estrazione += " dal " & Conv(DateTimeDaDataDoc.DateValue, VariantType.String)
        Tipo_Estrazione += " al " & Conv(DateTimeADataDoc.DateValue, VariantType.String)
        ' Number filter cases: From only gives an exact match (From 15 gives "TO_NUMERO = 15");
        ' From and To give a range (15 and 20 give "BETWEEN 15 AND 20"); To alone adds no number
        ' filter.
        If Conv(txtDaNumero.Text, VariantType.String) <> "" And Conv(txtANumero.Text, VariantType.String) = "" Then
            Selez &= " AND TO_NUMERO = " & CSQL(Conv(txtDaNumero.Text, VariantType.String), ConvSQL.Numero)
            Tipo_Estrazione += ", numero " & Conv(txtDaNumero.Text, VariantType.String)
        End If
        If Conv(txtDaNumero.Text, VariantType.String) <> "" And Conv(txtANumero.Text, VariantType.String) <> "" Then
            Selez &= " AND TO_NUMERO BETWEEN " & CSQL(Conv(txtDaNumero.Text, VariantType.String), ConvSQL.Numero)
            Selez &= " AND " & CSQL(Conv(txtANumero.Text, VariantType.String), ConvSQL.Numero)
            Tipo_Estrazione += ", dal numero " & Conv(txtDaNumero.Text, VariantType.String)
            Tipo_Estrazione += " al " & Conv(txtANumero.Text, VariantType.String)
        End If

        ' Processed gives TO_EVASO true, Not processed gives false, and the third option (neither
        ' checked) adds no condition.
        If RBEvasiEvasi.IsChecked = True Then
            Selez &= " AND TO_EVASO = " & CSQL(True, ConvSQL.Logico)
        End If
        If RBEvasiNonEvasi.IsChecked = True Then
            Selez &= " AND TO_EVASO = " & CSQL(False, ConvSQL.Logico)
        End If

        Dim TIPODOC As String = Form.GetComboBox_Value(ComboTipoOrdine, True)
        If TIPODOC <> "" Then
            Selez &= " AND TO_TIPO = " & CSQL(TIPODOC, ConvSQL.Testo)
            Tipo_Estrazione += ", Tipo Documento " & Conv(TIPODOC, VariantType.String)
        End If

        Dim STATO As String
        ' The state is taken from the combo's Text and matched exactly; empty text means no state
        ' filter.
        STATO = Conv(ComboStato.Text, VariantType.String)
        If STATO <> "" Then
            Selez &= " AND TO_STATO = " & CSQL(STATO, ConvSQL.Testo)
            Tipo_Estrazione += ", Stato Ordine " & Conv(STATO, VariantType.String)
        End If

        Dim COD As String
        COD = LinkTableArticolo.TxtCod.Text
        ' DO_ART is a line column, so the article code is used only in line mode; a code left in
        ' the hidden field during document mode is ignored.
        If COD <> "" AndAlso ComboBoxTipoEstr.SelectedItem = Traduci("Righe") Then
            Selez &= " AND DO_ART = " & CSQL(COD, ConvSQL.Testo)
            Tipo_Estrazione += ", Cod.Prodotto " & Conv(COD, VariantType.String)
        End If

        ' The customer code takes precedence; the company-name LIKE match on TO_RAGSOC is used
        ' only when the code is empty.
        COD = LinkTableCliFor.TxtCod.Text
        If COD <> "" Then
            Selez &= " AND TO_CLIFAT = " & CSQL(COD, ConvSQL.Testo)
            Tipo_Estrazione += ", Cod.Cliente " & Conv(COD, VariantType.String)
        Else
            COD = LinkTableCliFor.TxtDesc.Text
            If COD <> "" Then
                Selez &= " AND TO_RAGSOC LIKE " & CSQL(COD, ConvSQL.Testo, True)
                Tipo_Estrazione += ", Rag.Soc.Cliente " & Conv(COD, VariantType.String)
            End If
        End If

        Dim SelezCom As String
        SelezCom = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        ' The free SQL is wrapped in parentheses so an OR inside it stays grouped and cannot
        ' bypass the AND chain of the other filters.
        If SelezCom <> "" Then
            Selez &= " AND (" & SelezCom & ")"
        End If

        ' Newest date first, with ties broken by number descending; since the clause ends with
        ' ORDER BY, callers must use it as the tail of a query.
        Selez &= " ORDER BY TO_DATAORD DESC"
        Selez &= ", TO_NUMERO DESC"

        Return Selez
    End Function


    ''' <summary>
    ''' Carica ListView
    ''' </summary>
    Public Sub LoadGrid(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        ' Created with number 0 and False and used here only as a grid loader, whereas printing
        ' and acceptance load real documents with (Numero, True).
        Dim HEC As New LormeTo.WWW_ECommerce(0, False)
        Dim Selezione As String

        Selezione = ComponiSELEZ(False)

        ' Line mode uses fixed columns and ignores both flags and SoloCampi. Document mode either
        ' reloads only the data or does a full load and colours green the rows whose TO_EVASO is
        ' "True".
        If ComboBoxTipoEstr.SelectedItem = Traduci("Righe") Then
            Call HEC.RefreshListView_Righe_FixedColumn(UC_ListWiew, Selezione)
            UC_ListWiew.SetGrigliaAttiva()
        Else

            ' Data-only reload is used after acceptance to refresh values without rebuilding the
            ' grid.
            If ReloadDataSetOnly = True Then
                HEC.LoadGridWpf_ReloadDataSet(UC_ListWiew, Selezione, SoloCampi)
            Else
                HEC.LoadGridWpf(UC_ListWiew, Selezione, SoloCampi, LoadCollectionManager)
                Call UC_ListWiew.AddRowDataTrigger("TO_EVASO", "True", Windows.Media.Colors.Green)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Keeps the article filter visible only in line mode, matching the condition in ComponiSELEZ.
    ''' </summary>
    Private Sub ComboBoxTipoEstr_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged
        If ComboBoxTipoEstr.SelectedItem = Traduci("Righe") Then
            LinkTableArticolo.Visibility = Visibility.Visible
        Else
            LinkTableArticolo.Visibility = Visibility.Hidden
        End If
    End Sub

#End Region

#Region "Stampa Elenco"

    ''' <summary>
    ''' Adapts the menu item's event signature to StampaTuttiDoc.
    ''' </summary>
    Public Sub StampaTutto(ByVal sender As Object, ByVal e As System.EventArgs)
        Call StampaTuttiDoc()
    End Sub

    ''' <summary>
    ''' Stamper i documenti selezionati nell'elenco se presente il documento
    ''' </summary>
    Public Sub StampaTuttiDoc()
        Dim Log(0) As String
        Dim DRV As DataRowView
        Dim NumeroT As Long
        If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
            Call Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If
        Try
            ' Only the first selected row is tested for TO_NUMERO, so a missing column is reported
            ' before any printer is requested.
            DRV = CType(UC_ListWiew.ListView1.SelectedItems(0), DataRowView)
            NumeroT = Conv(DRV.Item("TO_NUMERO"), VariantType.Long)
        Catch ex As Exception
            Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
            Exit Sub
        End Try


        ' Checked after the column test, so in line mode a missing TO_NUMERO produces the column
        ' message first.
        If ComboBoxTipoEstr.SelectedItem <> Traduci("Documenti") Then
            Messaggio("Questa funzione è disponibile solo selezionando 'Documenti' su Tipo Estrazione")
            Exit Sub
        End If

        Dim Primo As Boolean = True
        Dim OutStatus As String = ""
        Try
            Dim TipoStampa As ClsB_Base.Printer.TypePrint
            TipoStampa = ClsB_Base.Printer.TypePrint.PrinterTabloidDaDefinire
            Dim AnnoFisc As Boolean = True

            ' salvo la stampante attuale di windows
            Dim DBO As New ClsB_Base.DBClass
            ' Nothing means no printer was obtained; the method then leaves before the cursor
            ' changes or anything is printed.
            Dim defPrinter = DBO.Stampa_DbClassSetPrinter(TipoStampa, False, "", True, "ASK", "", False)
            If defPrinter Is Nothing Then Exit Sub

            Me.Cursor = Windows.Input.Cursors.Wait

            Try
            ' Each selected row is reloaded as a full document and sent to the chosen printer; the
            ' DoEvents calls let the status label repaint between documents.
            For Each DRV In UC_ListWiew.ListView1.SelectedItems

                ClsB_Base.Form.DoEvents()
                Dim Numero As Long = Conv(DRV.Item("TO_NUMERO"), VariantType.Long)
                Dim DOC As New WWW_ECommerce(Numero, True)
                OutStatus = ""
                OutStatus &= "Richiesta Numero " & Conv(DOC.Numero, VariantType.String)
                OutStatus &= " del " & Conv(DOC.Num_Es.Data, VariantType.String)

                Dim TestoStato As String = Traduci("Elaborazione in corso") & " : " & OutStatus
                Call LabelEstr_SetText(UC_MenuBar.LabelEstr, TestoStato)
                Call Form.DoEvents()

                Call DOC.SetPrinterOffice(defPrinter, True)
                Call DOC.Stampa()

            Next
            Finally
            ' Running in Finally, so the label, cursor and previous printer are restored even when
            ' a document fails; the outer Catch then reports OutStatus, naming the document being
            ' printed at the time.
            Call LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            Me.Cursor = Nothing

            ' rimetto la stampante precedente
            Call DBO.Stampa_DbClassEseguiStampa(defPrinter, False, True)
            End Try
        Catch ex As Exception
            Call Messaggio(Traduci("Operazione fallita") & " : " & OutStatus)
        End Try



        Try
            'SCRIVO il file di log in caso di errori
            If UBound(Log) > 0 Then
                Dim pathlog = GetPath_Log() & "\Errori_Elenco_Ordini_" & ConvD_AAAAMMGG(Now) & "_" & Now.Hour & Now.Minute & Now.Second & ".txt"
                Call IOWriteTextFile(pathlog, Log)
                Call ExecuteWinCmd(pathlog)
            End If
        Catch ex As Exception
        End Try
    End Sub


#End Region

#Region "Acquisizione da Ecom"

    Public Sub AcquisisciOrdini()
        ' Index 0 is never filled and entries start at 1, so UBound(Log) > 0 means at least one
        ' failure was recorded.
        Dim Log(0) As String
        If UC_ListWiew.ListView1.SelectedItems.Count < 1 Then
            Call Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        If ComboBoxTipoEstr.SelectedItem <> Traduci("Documenti") Then
            Messaggio("Questa funzione è disponibile solo selezionando 'Documenti' su Tipo Estrazione")
            Exit Sub
        End If

        Dim Primo As Boolean = True
        Dim OutStatus As String = ""
        Try
            Dim RISP As String
            RISP = Traduci("Saranno acquisiti gli ordini selezionati") & vbCrLf
            RISP &= Traduci("Si vuole procedere ?") & vbCrLf
            ' Answering No skips all processing, but the log check and the grid reload at the end
            ' still run.
            If Wpf_MessageBox(RISP, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Forms.DialogResult.Yes Then

                Me.Cursor = Windows.Input.Cursors.Wait

                For Each DRV As DataRowView In UC_ListWiew.ListView1.SelectedItems
                    ClsB_Base.Form.DoEvents()

                    Dim Numero As Long = 0
                    Try
                        ' A missing TO_NUMERO column stops the whole loop; orders already
                        ' confirmed earlier in the loop stay confirmed.
                        Numero = Conv(DRV.Item("TO_NUMERO"), VariantType.Long)
                    Catch ex As Exception
                        Call Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
                        Exit For
                    End Try

                    Dim DOC As New WWW_ECommerce(Numero, True)
                    OutStatus = ""
                    OutStatus &= "N. " & Conv(DOC.Numero, VariantType.String)
                    OutStatus &= " del " & Conv(DOC.Num_Es.Data, VariantType.String)

                    Dim TestoStato As String = Traduci("Elaborazione in corso") & " : " & OutStatus
                    Call LabelEstr_SetText(UC_MenuBar.LabelEstr, TestoStato)
                    Call Form.DoEvents()

                    Dim STRLOG As String
                    ' Common prefix for every log line of this order, naming its number, the
                    ' shipping company name and the billing customer code.
                    STRLOG = "Ordine # " & DOC.Numero & " di " & DOC.DatiAnagSped.RagSoc & " (Cod." & DOC.CliForFat & "). "

                    ' Only results -1 to -5 are logged. Any other value adds no log line.
                    Dim Esito As Integer = DOC.ConfermaOrdine()

                    ' Each logged result grows the array by one with ReDim Preserve, e.g. two
                    ' failed orders leave UBound(Log) = 2.
                    Select Case Esito
                        Case -1
                            ReDim Preserve Log(UBound(Log) + 1)
                            Log(UBound(Log)) = STRLOG & "Anagrafica cliente non trovata."
                        Case -2
                            ReDim Preserve Log(UBound(Log) + 1)
                            Log(UBound(Log)) = STRLOG & "Anagrafica cliente non inserita."
                        Case -3
                            ReDim Preserve Log(UBound(Log) + 1)
                            Log(UBound(Log)) = STRLOG & "Ordine non inserito."
                        Case -4
                            ReDim Preserve Log(UBound(Log) + 1)
                            Log(UBound(Log)) = STRLOG & "Ordine già importato."
                        Case -5
                            ReDim Preserve Log(UBound(Log) + 1)
                            Log(UBound(Log)) = STRLOG & "Ordine inserito, richiesta web non confermata."
                    End Select

                Next

                Call LabelEstr_SetText(UC_MenuBar.LabelEstr, "")

                Me.Cursor = Nothing
            End If


        Catch ex As Exception
            ' An exception ends the loop early; the label and cursor are reset and the message
            ' names the order being processed.
            Call LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            Me.Cursor = Nothing
            Call Messaggio(Traduci("Operazione fallita") & " : " & OutStatus)
        End Try

        Try
            'SCRIVO il file di log in caso di errori
            If UBound(Log) > 0 Then
                ' Time parts are concatenated without padding, e.g. 9:05:07 gives "_957.txt".
                Dim pathlog = GetPath_Log() & "\Errori_Elenco_ECommerce_" & ConvD_AAAAMMGG(Now) & "_" & Now.Hour & Now.Minute & Now.Second & ".txt"
                Call IOWriteTextFile(pathlog, Log)
                ' Opens the written log so the user sees the failures at once.
                Call ExecuteWinCmd(pathlog)
            End If
        Catch ex As Exception
        End Try
        ' Data-only reload so confirmed requests show their new state; it runs even after No or an
        ' error.
        Call LoadGrid(False, True)
    End Sub

#End Region

End Class
