Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo
Imports System.Windows.Input

''' <summary>
''' Logica di interazione per FATT13_WPF.xaml
''' </summary>
Partial Public Class StoricoProvvigioniWindow
    ''' <summary>
    ''' Columns shown in the grid for the "Storico Provvigioni" extraction; they are passed to both
    ''' LoadGridWpf calls in ReloadGrid, while the "Righe" extraction loads without this list.
    ''' </summary>
    Dim SoloCampi() As String = {"TF_NUMERO", "TF_DATAPROVV", "TF_AGENTE", "AN_ANAG.AN_RAGSOC", "TF_IMP_PROVV"}
    ''' <summary>
    ''' Readable summary of the active filter (date range and agent); ComponiSELEZ clears and
    ''' rebuilds it on every call.
    ''' </summary>
    Dim Tipo_Estrazione As String = ""

    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        ' The filter panel stays hidden until the Loaded handler has filled the combos and dates,
        ' and becomes visible again at the end of that handler.
        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Al caricamento della maschera
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FATT13_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ''-------------------------------------------------------------------
        ''Impostazione Iniziale del FORM con i parametri caratteristici creati dallo sviluppatore
        Call GlobalF35.SetWindow(Me, "Elenco Storico Provvigioni", True, True)
        ''Controllo del coice identificazione
        Call GeaForm.VerificaCodiceIdentificazione(False)

        ' The menu-bar events are wired here, so Go reloads the grid, New opens an empty record
        ' and Open reuses the same row-opening path as a list click.
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager, Nothing, "")
        AddHandler UC_MenuBar.FGo, AddressOf ReloadGrid
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        'Aggancio delle funzioni di Filtro
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click
        ''-------------------------------------------------------------------
        ComboBoxTipoEstr.Items.Clear()
        ' ReloadGrid and StampaTuttiDoc identify the mode by comparing SelectedItem with a freshly
        ' translated string, so these Traduci calls must keep the same text and arguments as those
        ' comparisons, or neither mode matches.
        ComboBoxTipoEstr.Items.Add([Global].Traduci("Storico Provvigioni", [Global].GlobalLanguage.Corrente, True, True, False))
        ComboBoxTipoEstr.Items.Add([Global].Traduci("Righe", [Global].GlobalLanguage.Corrente, True, True, False))
        ComboBoxTipoEstr.SelectedIndex = 0
        ''-------------------------------------------------------------------
        Call Gea.SetComboBox_CliFor(ComboAgente, Gea.GetGBL_LISTE_TIPOLOGIAANAG_AGENTE(), 0)
        ' The default date range runs from six months before now to December 31 of the current
        ' year.
        DateTimeDaDataDoc.DateValue = [Global].Conv(Now.AddMonths(-6), VariantType.Date, "")
        DateTimeADataDoc.DateValue = [Global].Conv("31/12/" & Now.Year.ToString, VariantType.Date, "")

        ''Inizializzo la TextBox di scrittura della SELEZIONE SQL
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", Nothing, New Provvigioni(0, False, Nothing, Nothing, Nothing, Nothing))

        ''Creazione Barra Menu
        Call CreaBarraMenu()

        '-----------------------
        PanelSel.Visibility = Windows.Visibility.Visible

        '------------------------------------------------------
        ''Se impostato Caricamento Grigla Automatico
        If [Global].APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            ' The automatic first load passes False, so the collection manager is not loaded on
            ' startup.
            Call ReloadGrid(False)
        Else
            ''Ai sensi delle specifiche ( vedi 'Linee Guida con Specifiche Generali.doc' )
            'Solo con 'Verifica esistenza Archivi al caricamento' abilitato
            'Gestione LAMPEGGIO 'Dati in Attensa'
            UC_ListWiew.SetGrigliaInAttesa()
        End If
        '----------------------------------------------------------

        '----------------------------------------------------------
        If [Global].GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = [Global].Traduci("Inserire il valore di filtro sulla selezione", [Global].GlobalLanguage.Corrente, True, True, False)
            ' The SQL box tooltip joins two translated sentences with a line break.
            SuperTextComandoSQL.ToolTip = [Global].Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", [Global].GlobalLanguage.Corrente, True, True, False) + vbCrLf + [Global].Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", [Global].GlobalLanguage.Corrente, True, True, False)
        End If
        '----------------------------------------------------------
    End Sub

    Sub CreaBarraMenu()
        ' Adds a "Documenti" menu whose only item, "Stampa", prints the selected rows through
        ' StampaTutto.
        Dim Men_Documenti = GlobalF35.Wpf_SetMenuItem("Documenti", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        Men_Documenti.Items.Add(GlobalF35.Wpf_SetMenuItem("Stampa", AddressOf StampaTutto, "print.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        UC_MenuBar.AddMenu(Men_Documenti)
    End Sub

    Public Sub FNewRecord()
        ' Number 0 together with IsInsert True opens the detail window for a new record.
        GestioneRecord(0, True)
    End Sub


    ''' <summary>
    ''' Needs a selected row; the row is handed to LV_Selection_Click so that both ways of opening a
    ''' record read the id the same way.
    ''' </summary>
    Public Sub FOpenRecord()
        'Controllo Lista Record vuota
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then

            Dim DRV As Data.DataRowView = UC_ListWiew.ListView1.SelectedItem

            Call LV_Selection_Click(DRV)

        Else

            [Global].Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If
    End Sub


    ''' <summary>
    ''' Reads the id from TF_NUMERO, then from DF_NUMERO, each inside its own Try so a missing
    ''' column is skipped. When both columns exist, the DF_NUMERO value wins because it is read
    ''' last. If neither gives a value other than 0, the user is told to add the #ID column.
    ''' </summary>
    Public Sub LV_Selection_Click(ByVal DRV As Data.DataRowView)
        Dim Numero As Long = 0

        Try
            Try
                Numero = [Global].Conv(DRV!TF_NUMERO, VariantType.Long, "")
            Catch ex As Exception
            End Try
            Try
                Numero = [Global].Conv(DRV!DF_NUMERO, VariantType.Long, "")
            Catch ex As Exception
            End Try

            If Numero = 0 Then

                [Global].Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ", "", True, False, False)

                Exit Sub
            End If

            GestioneRecord(Numero, False)
        Catch ex As Exception
            Call [Global].Messaggio([Global].Traduci("Operazione fallita", [Global].GlobalLanguage.Corrente, True, True, False) + " : " + ex.Message, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Opening a record needs Gea.VisualizzaPrezziVendita to be True. The detail window is modal
    ''' and owned by this window, and the grid is reloaded only when ShowDialog returns True.
    ''' </summary>
    Public Sub GestioneRecord(Numero As Long, IsInsert As Boolean)
        If Gea.VisualizzaPrezziVendita() = False Then

            Call [Global].Messaggio("Operazione non consentita", "", True, False, False)

        Else
            Dim Finestra As New CommissionHistoryWindow(Numero, IsInsert)
            Finestra.Owner = Me

            If Finestra.ShowDialog Then

                ' ReloadDataSetOnly True refreshes only the data on the "Storico Provvigioni" path
                ' and keeps the current grid setup.
                Call ReloadGrid(False, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the full WHERE and ORDER BY text. It starts with "WHERE 0 = 0" so that every filter
    ''' can be appended as " AND ...". For example, with only agent A1 set the result is "WHERE 0 =
    ''' 0 AND TF_DATAPROVV BETWEEN &lt;from&gt; AND &lt;to&gt; AND TF_AGENTE = &lt;A1&gt; ORDER BY
    ''' TF_AGENTE, TF_DATAPROVV DESC".
    ''' </summary>
    Public Function ComponiSELEZ() As String


        'Compongo il SELECT
        Dim TmpSQLString As String = "WHERE 0 = 0"

        '------------------------------------------------

        TmpSQLString += " AND TF_DATAPROVV BETWEEN " & DBFunct.CSQL([Global].Conv(DateTimeDaDataDoc.DateValue, VariantType.Date, ""), ConvSQL.Data, False)
        ' BETWEEN includes both bounds, so records dated exactly on the from or to date are kept.
        TmpSQLString += " AND " & DBFunct.CSQL([Global].Conv(DateTimeADataDoc.DateValue, VariantType.Date, ""), ConvSQL.Data, False)

        Tipo_Estrazione = ""
        Tipo_Estrazione += "dal "
        Tipo_Estrazione += [Global].Conv(DateTimeDaDataDoc.DateValue, VariantType.String, "")
        Tipo_Estrazione += " al "
        Tipo_Estrazione += [Global].Conv(DateTimeADataDoc.DateValue, VariantType.String, "")


        ' An empty combo value means no agent filter.
        Dim ctrVal As String = Form.GetComboBox_Value(ComboAgente, True)
        If ctrVal <> "" Then
            TmpSQLString += " AND TF_AGENTE = " & DBFunct.CSQL(ctrVal, ConvSQL.Stringa, False)
            Tipo_Estrazione += ", Agente "
            Tipo_Estrazione += [Global].Conv(ctrVal, VariantType.String, "")
        End If

        'Note
        ctrVal = TextNote.Text
        If ctrVal <> "" Then
            ' In "Righe" mode the note text is also searched in the row columns DF_NOTE and
            ' DF_NOTE_RIFERIMENTO. The parentheses keep the ORs from escaping the AND chain. The
            ' LIKE operands use CSQL with its third argument set to True, unlike the other
            ' filters.
            If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Righe", [Global].GlobalLanguage.Corrente, True, True, False) Then
                TmpSQLString += " AND (TF_NOTE LIKE " & DBFunct.CSQL(ctrVal, ConvSQL.Stringa, True)
                TmpSQLString += " OR DF_NOTE LIKE " & DBFunct.CSQL(ctrVal, ConvSQL.Stringa, True)
                TmpSQLString += " OR DF_NOTE_RIFERIMENTO LIKE " & DBFunct.CSQL(ctrVal, ConvSQL.Stringa, True) & ") "
            Else
                TmpSQLString += " AND TF_NOTE LIKE " & DBFunct.CSQL(ctrVal, ConvSQL.Stringa, True)
            End If
        End If

        ''------------------------------
        'Filtro via CONDIZIONI SELEZIONE SQL Avanzati
        ctrVal = [Global].Conv(SuperTextComandoSQL.TextBase, VariantType.String, "")
        If ctrVal <> "" Then
            ' The user's SQL is appended verbatim inside parentheses, so any OR it contains stays
            ' inside the filter.
            TmpSQLString += " AND (" & ctrVal & ")"
        End If

        ' ORDER BY is appended last, and both loading paths in ReloadGrid receive this same
        ' complete string.
        TmpSQLString += " ORDER BY TF_AGENTE, TF_DATAPROVV DESC"

        ComponiSELEZ = TmpSQLString
    End Function
    ''Nuovo standard 2011 ClsB_Base
    Public Sub ReloadGrid(Optional LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        '-----------------------------------------------------------
        '' CREO UNA CLASSE VUOTA per poter invocare le funzioni
        Dim TmpClass As New Provvigioni(0, False, Nothing, Nothing, Nothing, Nothing)


        'Compongo il WHERE
        Dim TmpSQLString As String = ComponiSELEZ()

        '-----------------------------------------------------------

        If ComboBoxTipoEstr.SelectedItem <> [Global].Traduci("Storico Provvigioni", [Global].GlobalLanguage.Corrente, True, True, False) Then

            'Uso la procedura dedicata

            Call TmpClass.RefreshListView_Righe_FixedColumn(UC_ListWiew, TmpSQLString)


            ' The "Righe" path uses its own loader without SoloCampi and ignores both optional
            ' flags, so the grid has to be marked active explicitly here.
            UC_ListWiew.SetGrigliaAttiva()

        Else

            'NON USO LOG
            If ReloadDataSetOnly Then
                ' Used after a successful edit dialog to reload only the data.
                Call TmpClass.LoadGridWpf_ReloadDataSet(UC_ListWiew, TmpSQLString, SoloCampi, Nothing, "")
            Else
                ' Full grid load that forwards the caller's LoadCollectionManager flag.
                Call TmpClass.LoadGridWpf(UC_ListWiew, TmpSQLString, SoloCampi, LoadCollectionManager, False, Nothing, "")
            End If

        End If
    End Sub
    ''' <summary>
    ''' Adapts the menu-item click signature to StampaTuttiDoc.
    ''' </summary>
    Sub StampaTutto(sender As Object, e As EventArgs)
        StampaTuttiDoc()
    End Sub
    Sub StampaTuttiDoc()
        Dim DRV As Data.DataRowView
        Dim Numero As Long

        ' Printing reads TF_NUMERO from each selected row, so it is allowed only in "Storico
        ' Provvigioni" mode.
        If ComboBoxTipoEstr.SelectedItem <> [Global].Traduci("Storico Provvigioni", [Global].GlobalLanguage.Corrente, True, True, False) Then
            [Global].Messaggio("Questa funzione è disponibile solo selezionando 'Storico Provvigioni' su Tipo Estrazione", "", True, False, False)
            Exit Sub
        End If

        If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
            Call [Global].Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )", "", True, False, False)
            Exit Sub
        End If

        Try
            DRV = UC_ListWiew.ListView1.SelectedItems(0)
            ' The first selected row is checked for TF_NUMERO before the printer dialog opens, so
            ' a missing #ID column stops the print early.
            Numero = [Global].Conv(DRV!TF_NUMERO, VariantType.Long, "")
        Catch ex As Exception
            [Global].Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ", "", True, False, False)
            Exit Sub
        End Try

        Dim TmpClass As New Global.ClsB_Base.DBClass


        ' One printer is chosen for all selected rows, and Nothing means the user cancelled.
        Dim Printer = TmpClass.Stampa_DbClassSetPrinter(Global.ClsB_Base.Printer.TypePrint.Graphic, False, "", True, "ASK", "", False)

        '--------------------------------------------------------------------
        'ANNULLA .. CI RINUNCIO
        If Printer Is Nothing Then Exit Sub

        Dim Success As Boolean = True
        Dim TmpNome As String = ""

        Try
            Cursor = Cursors.Wait

            ' The loop walks a list copied from SelectedItems, because DoEvents can let the user
            ' change the selection while the loop runs. DRV is reused as the loop variable.
            For Each DRV In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
                Call Form.DoEvents()

                Dim Numero2 As Long = [Global].Conv(DRV!TF_NUMERO, VariantType.Long, "")

                ' Each commission record is loaded by its number, and its agent and date form the
                ' progress text, for example "A1 del <date>".
                Dim TmpFattura As New Provvigioni(Numero2, True, Nothing, Nothing, Nothing, Nothing)

                TmpNome = ""
                TmpNome += TmpFattura.Agente
                TmpNome += " del "
                TmpNome += [Global].Conv(TmpFattura.Data_Provvigioni, VariantType.String, "")

                Dim PrSt As String = [Global].Traduci("Elaborazione in corso", [Global].GlobalLanguage.Corrente, True, True, False) + " : " + TmpNome

                Call [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, PrSt, True)
                Call Form.DoEvents()

                ' Every record prints to the shared printer chosen above.
                TmpFattura.SetPrinterOffice(Printer, True, "", Nothing, "", "", "")
                TmpFattura.Stampa("")

            Next

            ' The progress label and the wait cursor are reset on success and on error alike.
            Call [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, "", True)

            Cursor = Nothing
        Catch ex As Exception
            Call [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, "", True)
            Cursor = Nothing
            ' An exception stops the loop, and the message names the last record reached.
            Call [Global].Messaggio([Global].Traduci("Operazione fallita", [Global].GlobalLanguage.Corrente, True, True, False) + " : " + TmpNome, "", True, False, False)
        End Try

        ' Called after the Try block, so it runs whether the loop finished or stopped on an error.
        Call TmpClass.Stampa_DbClassEseguiStampa(Printer, False, True, False, True)
    End Sub


End Class
