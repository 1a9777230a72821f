Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base.DBClass
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports GarroNor
Imports LormeTo
Public Class PlanProductionWindow

    ''' <summary>
    ''' Column list passed to the plan-mode grid loads in RefreshList; the row mode uses its own
    ''' fixed column set and ignores this array.
    ''' </summary>
    Dim SoloCampi() As String = {"TM_NUMERO", "TM_DATA", "TM_MAGAZ", "AN_ANAG.AN_RAGSOC", "TM_ESEGUITO"}
    ''' <summary>
    ''' Readable summary of the active filters, rebuilt from scratch by every ComponiSELEZ call,
    ''' e.g. "dal &lt;from&gt; al &lt;to&gt;, ID. 5, Magaz. &lt;code&gt;".
    ''' </summary>
    Dim Tipo_Estrazione As String = ""

    ''' <summary>
    ''' The filter panel stays hidden until the Loaded handler has filled its controls, and is shown
    ''' again at the end of that handler.
    ''' </summary>
    Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub PROD11_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Elenco Piani di Produzione", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Search, Nothing, "")
        ' A lambda is used so that Go calls RefreshList with its defaults, LoadCollectionManager
        ' True and ReloadDataSetOnly False.
        AddHandler UC_MenuBar.FGo, Sub() RefreshList()
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        ComboBoxTipoEstr.Items.Clear()
        ComboBoxTipoEstr.Items.Add([Global].Traduci("Piani di Produzione"))
        ComboBoxTipoEstr.Items.Add([Global].Traduci("Righe"))
        ComboBoxTipoEstr.SelectedIndex = 0
        ALRINO.SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino")
        ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz)
        ' The product filter starts hidden and only appears when the combo is switched to row
        ' mode.
        LinkTableArticolo.Visibility = Windows.Visibility.Hidden

        ' The date range defaults to the whole current calendar year, from 1 January to 31
        ' December.
        DateTimeDaDataDoc.DateValue = Conv("01/01/" & Now.Year.ToString, VariantType.Date)
        DateTimeADataDoc.DateValue = Conv("31/12/" & Now.Year.ToString, VariantType.Date)
        RBEvasiTutti.IsChecked = True

        SuperTextComandoSQL.SetControl(ClsB_BaseUC.UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.Piano_Prod, New PianoProduzione(0, False))
        CreaBarraMenu()
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = [Global].Traduci("Inserire il valore di filtro sulla selezione")
            SuperTextComandoSQL.ToolTip = [Global].Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") & vbCrLf & _
                [Global].Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If
        PanelSel.Visibility = Windows.Visibility.Visible

        ' The grid is filled on open only when the application-wide flag asks for it; otherwise it
        ' waits for the user to press Go.
        If ClsB_Base.[Global].APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            Call RefreshList(False, False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub

    Sub CreaBarraMenu()
        Dim RecuperaDati As Boolean = True

        Dim MI As MenuItem = GlobalF35.Wpf_SetMenuItem("Esporta")
        MI.Items.Add(GlobalF35.Wpf_SetMenuItem("Crea CSV per produzione", New RoutedEventHandler(AddressOf EsportaCSV), "LW_CSV.gif"))
        UC_MenuBar.AddMenu(MI)

    End Sub

    ''' <summary>
    ''' Exports the selected rows, or every listed row when none is selected; each plan is reloaded
    ''' by number and writes its own CSV.
    ''' </summary>
    Sub EsportaCSV(ByVal sender As Object, ByVal e As EventArgs)
        Dim ListView As IList = Nothing
        If UC_ListWiew.ListView1.SelectedItems.Count > 0 Then
            ListView = UC_ListWiew.ListView1.SelectedItems
        Else
            ListView = UC_ListWiew.ListView1.Items
        End If
        Dim DRV As System.Data.DataRowView
        For Each DRV In ListView
            Form.DoEvents()
            Dim ID As Long = Nothing
            ' A row without a usable TM_NUMERO column stops the whole export with a message; CSV
            ' files already written for earlier rows are kept.
            Try
                ID = Conv(DRV("TM_NUMERO"), VariantType.Long)
            Catch ex As Exception
                Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
                Exit Sub
            End Try
            Dim Piano As New PianoProduzione(ID, True)
            Piano.CreaCSV()
        Next
        Messaggio(Traduci("Operazione eseguita correttamente") & vbCrLf & vbCrLf & "File creati nella cartella" & vbCrLf & GetPath_Archivio("PRODUZ"))
    End Sub

    Sub FNewRecord()
        GestioneRecord(0, True)
    End Sub

    ''' <summary>
    ''' Opens the single selected row through the same path as a click on the list.
    ''' </summary>
    Sub FOpenRecord()
        Dim DRV As System.Data.DataRowView
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            DRV = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire")
            Exit Sub
        End If
    End Sub

    Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)
        Dim ID As Long = Nothing
        Try
            ' Both ID columns are tried so the handler works in plan mode and in row mode; when
            ' both convert, MM_NUMERO wins because it is read last.
            Try
                ID = Conv(DRV("TM_NUMERO"), VariantType.Long)
            Catch ex As Exception
            End Try
            Try
                ID = Conv(DRV("MM_NUMERO"), VariantType.Long)
            Catch ex As Exception
            End Try
            ' For a Long, Nothing equals 0, so an ID of 0 or an unreadable ID counts as no column
            ' chosen.
            If ID = Nothing Then
                Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
                Exit Sub
            End If
            GestioneRecord(ID, False)
        Catch ex As Exception
            Messaggio(ex.Message)
        End Try
    End Sub

    Sub GestioneRecord(ByVal Numero As Long, ByVal IsInsert As Boolean)

        Dim form As New ProductionPlanWindow(Numero, IsInsert)
        form.Owner = Me
        ' The list is refreshed only when the detail dialog returns True; a cancelled dialog
        ' leaves the grid untouched.
        If form.ShowDialog() = True Then
            RefreshList(False, True)
        End If
    End Sub

    Function ComponiSELEZ() As String
        ' "0 = 0" lets every filter below append " AND ..." without checking whether it is the
        ' first one, e.g. "WHERE 0 = 0 AND TM_DATA BETWEEN <from> AND <to> AND TM_ESEGUITO =
        ' <true> ORDER BY TM_DATA DESC".
        Dim strSQL As String = "WHERE 0 = 0"
        strSQL &= " AND TM_DATA BETWEEN " & CSQL(Conv(DateTimeDaDataDoc.DateValue, VariantType.Date), ConvSQL.DataSql)
        strSQL &= " AND " & CSQL(Conv(DateTimeADataDoc.DateValue, VariantType.Date), ConvSQL.DataSql)
        Tipo_Estrazione = ""
        Tipo_Estrazione += "dal " & Conv(DateTimeDaDataDoc.DateValue, VariantType.String)
        Tipo_Estrazione += " al " & Conv(DateTimeADataDoc.DateValue, VariantType.String)
        Dim strTmp As String = Conv(TextNumero.Text, VariantType.String)
        If strTmp <> "" Then
            strSQL &= " AND TM_NUMERO = " & CSQL(strTmp, ConvSQL.Numero)
            Tipo_Estrazione += ", ID. " & Conv(strTmp, VariantType.String)
        End If
        ' The product code filter uses a row column (MM_CODART); the combo handler clears it when
        ' leaving row mode, so plan queries never include it.
        strTmp = LinkTableArticolo.TxtCod.Text
        If strTmp <> "" Then
            strSQL &= " AND MM_CODART = " & CSQL(strTmp, ConvSQL.Text)
            Tipo_Estrazione += ", Cod.Prodotto " & Conv(strTmp, VariantType.String)
        End If
        strTmp = LinkTableMagaz.TxtCod.Text
        If strTmp <> "" Then
            strSQL &= " AND TM_MAGAZ = " & CSQL(strTmp, ConvSQL.Text)
            Tipo_Estrazione += ", Magaz. " & Conv(strTmp, VariantType.String)
        End If
        ' The done/not-done filter targets the row flag in row mode and the plan header flag
        ' otherwise; the "all" radio button adds no condition.
        If RBEvasiEvasi.IsChecked Then
            ' Both combo items were added already translated, so comparing with the translated
            ' label works in any language.
            If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Righe") Then
                strSQL &= " AND MM_ESEGUITO = " & CSQL(True, ConvSQL.Boolean)
            Else
                strSQL &= " AND TM_ESEGUITO = " & CSQL(True, ConvSQL.Boolean)
            End If
        End If
        If RBEvasiNonEvasi.IsChecked Then
            If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Righe") Then
                strSQL &= " AND MM_ESEGUITO = " & CSQL(False, ConvSQL.Boolean)
            Else
                strSQL &= " AND TM_ESEGUITO = " & CSQL(False, ConvSQL.Boolean)
            End If
        End If
        strTmp = TextNote.Text
        If strTmp <> "" Then
            ' In row mode the note text may match either the plan notes or the row notes; the
            ' parentheses keep the OR from swallowing the preceding AND conditions.
            If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Righe") Then
                strSQL &= " AND (TM_NOTE LIKE " & CSQL(strTmp, ConvSQL.Text, True)
                strSQL &= " OR MM_NOTE LIKE " & CSQL(strTmp, ConvSQL.Text, True) & ") "
            Else
                strSQL &= " AND TM_NOTE LIKE " & CSQL(strTmp, ConvSQL.Text, True)
            End If
        End If
        ' Free SQL typed by the user is wrapped in parentheses so any OR it contains stays inside
        ' its own condition.
        strTmp = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        If strTmp <> "" Then
            strSQL &= " AND (" & strTmp & ")"
        End If
        strSQL &= " ORDER BY TM_DATA DESC"
        ComponiSELEZ = strSQL
    End Function

    ''' <summary>
    ''' Called with defaults from Go, with (False, False) on open, and with (False, True) after the
    ''' detail dialog saves.
    ''' </summary>
    Sub RefreshList(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Dim Piano As New PianoProduzione(0, False)
        Dim strSelect As String = ComponiSELEZ()

        ' Any choice other than the plans label, which in practice means "Righe", loads the row
        ' listing with fixed columns and activates the grid directly.
        If ComboBoxTipoEstr.SelectedItem <> [Global].Traduci("Piani di Produzione") Then
            Piano.RefreshListView_Righe_FixedColumn(UC_ListWiew, strSelect)
            UC_ListWiew.SetGrigliaAttiva()
        Else
            ' After an edit only the data set is reloaded through LoadGridWpf_ReloadDataSet; the
            ' full LoadGridWpf path is used otherwise.
            If ReloadDataSetOnly Then
                Piano.LoadGridWpf_ReloadDataSet(UC_ListWiew, strSelect, SoloCampi)
            Else
                Piano.LoadGridWpf(UC_ListWiew, strSelect, SoloCampi, LoadCollectionManager)
            End If
        End If
    End Sub

    Private Sub ComboBoxTipoEstr_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged
        If ComboBoxTipoEstr.SelectedItem = [Global].Traduci("Righe") Then
            LinkTableArticolo.Visibility = Windows.Visibility.Visible
        Else
            LinkTableArticolo.Visibility = Windows.Visibility.Hidden
            ' Clearing the code when the field is hidden stops a stale product filter from
            ' reaching a plan-mode query.
            LinkTableArticolo.TxtCod.Text = ""
        End If
    End Sub
End Class
