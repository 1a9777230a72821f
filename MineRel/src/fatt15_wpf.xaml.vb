Imports ClsB_Base.Global
Imports ClsB_Base.Form
Imports ClsB_BaseUC
Imports ClsB_Base
Imports LormeTo
Imports LormeTo.Gea
Imports ClsB_BaseUC_Gruppi
Imports ClsB_BaseUC_Gruppi.Distinta_WPF
Imports GarroNor.GeaForm

''' <summary>
''' A WPF window that lists agent commission tiers keyed by agent, family, category, payment and
''' starting discount, and opens them for editing. The Loaded handler wires the menu-bar and list
''' events, fills the filter combos and either loads the grid or leaves it waiting. FGo builds a
''' WHERE clause with ComponiSELEZ and loads the grid through Listino_ProvvAgente_XSconto. New, open
''' and row-click all build a key and pass it to GestioneRecord, which opens AgentCommissionWindow2
''' modally and reloads the data when that dialog returns True.
''' </summary>
Public Class AgentCommissionWindow3

    ''' <summary>
    ''' Columns requested on each grid load; LV_Selection_Click reads the first five back from the
    ''' selected row to rebuild the record key.
    ''' </summary>
    Private SoloCampi() As String = {"TA_AGENTE", "TA_FAMIGLIA", "TA_CATEG", "TA_PAGAM", "TA_DASCONTO", "TA_PROVV"}

    ''' <summary>
    ''' Holds the query string reported by the last load in FGo; nothing in this class reads it
    ''' afterwards.
    ''' </summary>
    Private LoadGridWpf_QueryString As String = ""

    Sub New()
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        ' The selection panel stays hidden until the Loaded handler has filled the combos and set
        ' up the SQL box.
        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub FATT15_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Provvigioni Agenti a Scaglioni")
        VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager)
        ' The lambda calls FGo with its defaults, so a menu-triggered load passes True for
        ' LoadCollectionManager, unlike the automatic load below.
        AddHandler UC_MenuBar.FGo, Sub() FGo()
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click
        'SET-COMBO
        Gea.SetComboBox_CliFor(ComboAgente, Gea.GetGBL_LISTE_TIPOLOGIAANAG_AGENTE)
        Gea.SetComboBox_Pagamento(ComboPagam)
        Gea.SetComboBox_Famiglia(ComboFamiglia)
        Gea.SetComboBox_Categoria(ComboCategoria)
        ' The warning only informs the user; loading continues either way.
        If GBL_PROVVIGIONI_SCAGLIONI = False Then
            Messaggio("Per utilizzare i valori impostastati da questa funzione occorre attivare 'Provvigioni a Scaglioni'")
        End If
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, , , New Listino(Nothing))
        'OK
        PanelSel.Visibility = Windows.Visibility.Visible
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            FGo(False)
        Else
            ' Without auto-load the grid is left in its waiting state until the user runs FGo.
            UC_ListWiew.SetGrigliaInAttesa()
        End If
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") & vbCrLf &
                                          Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If
    End Sub

    Sub FNewRecord()
        Dim PK As Listino_ProvvAgente_XSconto_Chiave = New Listino_ProvvAgente_XSconto_Chiave()
        ' A default key marks the record as new for AgentCommissionWindow2.
        PK = PK.GetKeyDefaultValue
        GestioneRecord(PK)
    End Sub

    Sub FOpenRecord()
        Dim DRV As DataRowView
        If UC_ListWiew.ListView1.SelectedIndex < 0 Then
            Messaggio("Selezionare la riga da gestire")
        Else
            DRV = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(DRV)
        End If
    End Sub

    Sub LV_Selection_Click(DRV As DataRowView)
        Dim PK As Listino_ProvvAgente_XSconto_Chiave = New Listino_ProvvAgente_XSconto_Chiave()
        PK = PK.GetKeyDefaultValue
        ' Key fields come from the row's columns; only DaSconto is converted to Single.
        PK.CodAge = Conv(DRV("TA_AGENTE"))
        PK.Famiglia = Conv(DRV("TA_FAMIGLIA"))
        PK.Categoria = Conv(DRV("TA_CATEG"))
        PK.Pagam = Conv(DRV("TA_PAGAM"))
        PK.DaSconto = Conv(DRV("TA_DASCONTO"), VariantType.Single)
        GestioneRecord(PK)
    End Sub

    Sub GestioneRecord(PK As Listino_ProvvAgente_XSconto_Chiave)
        Dim FRM As New AgentCommissionWindow2(PK)
        FRM.Owner = Me
        FRM.ShowDialog()
        ' Only a True result triggers a reload, and it refreshes the data set without rebuilding
        ' the grid setup.
        If FRM.DialogResult Then FGo(False, True)
    End Sub

    Public Function ComponiSELEZ() As String
        ' Starting with "WHERE 0 = 0" lets every filter be appended with AND. For example, with
        ' only agent A1 chosen, the result is WHERE 0 = 0 AND TA_AGENTE = CSQL("A1") ORDER BY
        ' TA_AGENTE, TA_FAMIGLIA, TA_CATEG.
        Dim SELEZ As String = "WHERE 0 = 0"
        Dim Value As String
        Value = GetComboBox_Value(ComboAgente)
        If Value <> "" Then SELEZ += " AND TA_AGENTE = " & CSQL(Value)

        Value = GetComboBox_Value(ComboFamiglia)
        If Value <> "" Then SELEZ += " AND TA_FAMIGLIA = " & CSQL(Value)

        Value = GetComboBox_Value(ComboCategoria)
        If Value <> "" Then SELEZ += " AND TA_CATEG = " & CSQL(Value)

        Value = GetComboBox_Value(ComboPagam)
        If Value <> "" Then SELEZ += " AND TA_PAGAM = " & CSQL(Value)

        Value = Conv(SuperTextComandoSQL.TextBase)
        ' The free SQL text is wrapped in parentheses so any OR inside it stays grouped and does
        ' not bypass the combo filters.
        If Value <> "" Then SELEZ += " AND (" & Value & ")"

        SELEZ = SELEZ & " ORDER BY TA_AGENTE, TA_FAMIGLIA, TA_CATEG"
        Return SELEZ
    End Function

    Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)
        Dim SELEZ As String = ComponiSELEZ()
        If SELEZ = "" Then Exit Sub

        Dim OBJ As New Listino_ProvvAgente_XSconto()
        ' On the reload path LoadCollectionManager is not used.
        If ReloadDataSetOnly Then
            OBJ.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampi)
        Else
            OBJ.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampi, LoadCollectionManager)
        End If
        LoadGridWpf_QueryString = OBJ.LoadGridWpf_QueryString
    End Sub

    Private Sub ComboFamiglia_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboFamiglia.SelectionChanged
        ' The category text is saved so it can be restored after the category list is refilled for
        ' the new family.
        Dim Categoria As String = Conv(ComboCategoria.Text)
        Dim Famiglia As String = ""
        Try
            ' If SelectedValue is Nothing or has no text member, the exception is swallowed and
            ' Famiglia stays empty.
            Famiglia = Conv(ComboFamiglia.SelectedValue.text)
        Catch ex As Exception

        End Try
        Gea.SetComboBox_Categoria(ComboCategoria, Famiglia)
        ComboCategoria.Text = Categoria
    End Sub
End Class
