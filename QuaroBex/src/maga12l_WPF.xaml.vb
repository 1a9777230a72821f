Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor


Public Class ProcessingWindow2
    ''' <summary>
    ''' Column list passed to the grid loaders in "Movimenti" mode only. It includes the machine,
    ''' article and date columns that LV_Selection_Click reads back to open a record.
    ''' </summary>
    Private SoloCampi() As String = {"TM_MACCHINA", "TM_CODART", "TM_DATAMOV", "TM_NOTE"}

    Public Sub New()
        Me.InitializeComponent()
        Me.UC_MenuBar.Loading_HideControls()
        Me.PanelSel.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub MAGA12L_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Call SetWindow(Me, "Lavorazioni", True, True)

        '-0- Verifica licenza
        Call GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        ' The lambda calls FGo with its defaults, so a menu-bar run loads the grid with
        ' LoadCollectionManager True and reloads everything, not just the dataset.
        AddHandler UC_MenuBar.FGo, Sub() FGo()
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord

        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        Me.ComboBoxTipoEstr.Items.Clear()
        Me.ComboBoxTipoEstr.Items.Add(Traduci("Movimenti", GlobalLanguage.Default, True, True, False))
        Me.ComboBoxTipoEstr.Items.Add(Traduci("Righe", GlobalLanguage.Default, True, True, False))
        ' Setting the index fires ComboBoxTipoEstr_SelectionChanged, which hides and clears the
        ' product link table for "Movimenti".
        Me.ComboBoxTipoEstr.SelectedIndex = 0

        'Imposto le combos
        Call Gea.SetComboBox_Famiglia(Me.ComboFamiglia)
        Call Gea.SetComboBox_Categoria(Me.ComboCategoria, "")


        ALRINO.SetLinkTables(Me.LinkTableMateriaPrima, GEA_SetLinkTable.Magaz, "Materia Prima", "", True, True, False)
        ALRINO.SetLinkTables(Me.LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino", "", True, True, False)
        ALRINO.SetLinkTables(Me.LinkTableArticolo, GEA_SetLinkTable.Magaz, "", "", True, True, False)
        Me.LinkTableArticolo.Visibility = Windows.Visibility.Collapsed

        ' The default range starts the day after Gea.GBL_DATACH_MAGAZ and ends on 31 December of
        ' the current year.
        Me.DateTimeDaDataDoc.DateValue = Gea.GBL_DATACH_MAGAZ.AddDays(1)
        Me.DateTimeADataDoc.DateValue = CDate(Conv("31/12/" & Now.Year.ToString, VariantType.Date, ""))

        Me.SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.Table, New Global.QuaroBex.Lavorazioni("", "", #1/1/2000#, False, Nothing, Nothing, False, Nothing))

        If GetGBL_MSG_TOOLTIP_SHOW() = True Then
            Me.PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.Default, True, True, False)
            Me.SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", GlobalLanguage.Default, True, True, False) & ControlChars.NewLine & Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", GlobalLanguage.Default, True, True, False)
        End If

        Me.PanelSel.Visibility = Windows.Visibility.Visible

        ' An automatic first load passes LoadCollectionManager False. Otherwise the grid is left
        ' in its waiting state until the user runs the query.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            Call Me.FGo(False)
        Else
            Me.UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub

#Region "Lista"

    Public Sub FNewRecord()
        ' A new record starts with an empty machine and article, today's date and IsInsert True,
        ' so ProcessingWindow opens in insert mode.
        Call GestioneRecord("", "", Now.Date, True)
    End Sub
    Public Sub FOpenRecord()
        ' SelectedIndex is -1 when no row is selected, so the user gets a message instead of a
        ' cast of a missing item.
        If Me.UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As DataRowView = CType(Me.UC_ListWiew.ListView1.SelectedItem, DataRowView)
            Call LV_Selection_Click(DRV)
        Else
            Call Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If
    End Sub
    ''' <summary>
    ''' The three key columns must be present in the row's view. If any is missing or cannot be
    ''' converted, the first Try shows a message and exits before GestioneRecord runs.
    ''' </summary>
    Public Sub LV_Selection_Click(ByVal DRV As DataRowView)
        Dim Macchina As String = ""
        Dim CodArt As String = ""
        Dim DataMov As Date
        Try
            Macchina = CStr(Conv(DRV.Item("TM_MACCHINA"), VariantType.Char, ""))
            CodArt = CStr(Conv(DRV.Item("TM_CODART"), VariantType.Char, ""))
            DataMov = CDate(Conv(DRV.Item("TM_DATAMOV"), VariantType.Date, ""))

        Catch ex As Exception
            Call Messaggio(Traduci("Selezionare le colonne necessarie da 'Lista Valori da Visualizzare' per potere eseguire questa funzione tra cui", GlobalLanguage.Default, True, True, False) & ControlChars.NewLine & Traduci("la macchina, il codice articolo e la data", GlobalLanguage.Default, True, True, False), "", True, False, False)
            Exit Sub
        End Try
        Try
            Call GestioneRecord(Macchina, CodArt, DataMov, False)
        Catch ex As Exception
            Call Messaggio(ex.Message, "", True, False, False)
        End Try
    End Sub
    Public Sub GestioneRecord(ByVal Macchina As String, ByVal CodArt As String, ByVal DataMov As Date, ByVal IsInsert As Boolean)
        ' The editor opens modally with this window as its owner, so ShowDialog blocks here until
        ' it closes.
        Dim win As New ProcessingWindow(CStr(Conv(Macchina, VariantType.String, "")), CStr(Conv(CodArt, VariantType.String, "")), CDate(Conv(DataMov, VariantType.Date, "")), IsInsert)
        win.Owner = Me
        Dim result As Nullable(Of Boolean) = win.ShowDialog()
        'aspetta la chiusura della finestra andata in modalità modale con il ShowDialog()
        If result = True Then
            Call FGo(False, True)
        End If
    End Sub

#End Region

#Region "Form"
    ''' <summary>
    ''' Readable summary of the active filters. ComponiSELEZ rebuilds it on every call. The family
    ''' and category filters are not added to it.
    ''' </summary>
    Private Tipo_Estrazione As String = ""
    Public Function ComponiSELEZ() As String
        ' Starting with "0 = 0" lets every later filter be appended as " AND ..." whether or not
        ' an earlier one was added.
        Dim Selez As String = "WHERE 0 = 0"

        ' The BETWEEN lower bound and the upper bound on the next line must be appended in this
        ' order to form one condition.
        Selez += " AND TM_DATAMOV BETWEEN " & CSQL(Conv(Me.DateTimeDaDataDoc.DateValue, VariantType.Date, ""), ConvSQL.Date, False)
        Selez += " AND " & CSQL(Conv(Me.DateTimeADataDoc.DateValue, VariantType.Date, ""), ConvSQL.Date, False)

        Tipo_Estrazione = ""
        Tipo_Estrazione = Tipo_Estrazione + "dal " + Conv(Me.DateTimeDaDataDoc.DateValue, VariantType.String, "")
        Tipo_Estrazione = Tipo_Estrazione + " al " + Conv(Me.DateTimeADataDoc.DateValue, VariantType.String, "")
        Dim Dato As String = LinkTableMateriaPrima.TxtCod.Text
        If Dato <> "" Then
            Selez += " AND TM_CODART = " & CSQL(Dato, ConvSQL.Char, False)
            Tipo_Estrazione = Tipo_Estrazione + ", Materia Prima " + Conv(Dato, VariantType.String, "")
        End If

        Dato = GetComboBox_Value(Me.ComboFamiglia, True)
        ' Family and category filter on MA_ANAG columns, so the grid query must make that table
        ' available.
        If Dato <> "" Then Selez += " AND MA_ANAG.MA_FAMIGLIA = " & CSQL(Dato, ConvSQL.Char, False)

        Dato = GetComboBox_Value(Me.ComboCategoria, True)
        If Dato <> "" Then Selez += " AND MA_ANAG.MA_CATEG = " & CSQL(Dato, ConvSQL.Char, False)

        Dato = LinkTableMagaz.TxtCod.Text
        If Dato <> "" Then
            Selez += " AND TM_MAGAZ = " & CSQL(Dato, ConvSQL.Char, False)
            Tipo_Estrazione = Tipo_Estrazione + ", Magaz. " + Conv(Dato, VariantType.String, "")
        End If

        Dato = Conv(TxtMacchina.Text, VariantType.String, "")
        If Dato <> "" Then
            Selez += " AND TM_MACCHINA = " & CSQL(Dato, ConvSQL.Char, False)
            Tipo_Estrazione = Tipo_Estrazione + ", Macchina " + Conv(Dato, VariantType.String, "")
        End If

        Dato = LinkTableArticolo.TxtCod.Text
        If Dato <> "" Then
            ' This filter can only be non-empty in "Righe" mode, because switching back to
            ' "Movimenti" clears this field.
            Selez += " AND DM_CODPROD = " & CSQL(Dato, ConvSQL.Char, False)
            Tipo_Estrazione = Tipo_Estrazione + ", Cod.Prodotto " + Conv(Dato, VariantType.String, "")
        End If
        'Aggiungo il testo libero
        Dato = Conv(Me.SuperTextComandoSQL.TextBase, VariantType.String, "")
        ' The free SQL text is wrapped in parentheses so that an OR inside it cannot escape the
        ' AND chain. With dates and machine M1, the result is "WHERE 0 = 0 AND TM_DATAMOV BETWEEN
        ' <from> AND <to> AND TM_MACCHINA = <M1> AND (<text>) ORDER BY TM_DATAMOV DESC".
        If Dato <> "" Then Selez += " AND (" & Dato & ")"


        'ordino

        Selez &= " ORDER BY TM_DATAMOV DESC"

        Return Selez
    End Function

#End Region

#Region "Screen"

    ''' <summary>
    ''' ReloadDataSetOnly takes priority over LoadCollectionManager. Both are used only in
    ''' "Movimenti" mode.
    ''' </summary>
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True _
                   , Optional ByVal ReloadDataSetOnly As Boolean = False)

        Dim Riv As New Lavorazioni("", "", #1/1/2000#, False, Nothing, Nothing, False, Nothing)
        Dim SELEZIONE As String = ComponiSELEZ()
        ' The mode is found by comparing the selected item with the translated "Movimenti" label.
        ' Any other item takes the "Righe" path, which ignores SoloCampi and both optional flags.
        If ComboBoxTipoEstr.SelectedItem <> Traduci("Movimenti", GlobalLanguage.Default, True, True, False) Then
            Call Riv.RefreshListView_Righe_FixedColumn(Me.UC_ListWiew, SELEZIONE)
            Call Me.UC_ListWiew.SetGrigliaAttiva()
        Else
            If ReloadDataSetOnly = True Then
                Call Riv.LoadGridWpf_ReloadDataSet(Me.UC_ListWiew, SELEZIONE, SoloCampi, Nothing, "")
            Else
                Call Riv.LoadGridWpf(Me.UC_ListWiew, SELEZIONE, SoloCampi, LoadCollectionManager, False, Nothing, "")
            End If
        End If


    End Sub

#End Region

    Private Sub ComboBoxTipoEstr_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged

        ' "Righe" exposes the product link table. Any other mode hides it and empties its code so
        ' a stale product filter is not applied.
        If Me.ComboBoxTipoEstr.SelectedItem = Traduci("Righe", GlobalLanguage.Default, True, True, False) Then
            Me.LinkTableArticolo.Visibility = Windows.Visibility.Visible
        Else
            Me.LinkTableArticolo.Visibility = Windows.Visibility.Collapsed
            Me.LinkTableArticolo.TxtCod.Text = ""
        End If

    End Sub
    Private Sub ComboFamiglia_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboFamiglia.SelectionChanged
        Dim Combo As String = CStr(Conv(CStr(Me.ComboCategoria.Text), VariantType.String, ""))
        Dim ValoreSelezionato_FAMIGLIA As String = ""
        Try
            ' Any failure reading the selected family leaves the value empty, so categories are
            ' reloaded with an empty family argument, the same as the initial load.
            ValoreSelezionato_FAMIGLIA = CStr(Conv(Me.ComboFamiglia.SelectedValue.text, VariantType.String, ""))
        Catch ex As Exception

        End Try

        Call Gea.SetComboBox_Categoria(Me.ComboCategoria, ValoreSelezionato_FAMIGLIA)
        Me.ComboCategoria.Text = Combo
    End Sub


End Class
