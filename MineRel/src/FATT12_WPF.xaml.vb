' Drives a commission-calculation window for sales agents: it prepares the filter panel
' (calculation basis, date range, series, document numbers, client, agent, sub-agent), builds an
' SQL WHERE clause from it, and hands that clause to a customer-invoice object that fills
' UC_ListWiew. The menu bar's Go event calls RefreshResults, which calls ComponiSELEZ and then the
' list loader. Storicizza asks for confirmation and then passes its own condition string to a
' commissions object that archives the records. Tipo_Estrazione is shared state rebuilt by each
' ComponiSELEZ call.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base.Global.GlobalLanguage
Imports ClsB_Base.DBFunct
Imports LormeTo.Gea
Imports ClsB_BaseUC.UCWPF_SuperListView

''' <summary>
''' Interaction logic for FATT12_WPF.xaml
''' </summary>
Partial Public Class AgentCommissionWindow

    ''' <summary>
    ''' Readable summary of the active filters ("dal … al …, Serie …"), cleared and rebuilt by every
    ''' ComponiSELEZ call alongside the SQL.
    ''' </summary>
    Dim Tipo_Estrazione As String = ""
    ''' <summary>
    ''' Reused untranslated as the first line of the Storicizza confirmation, and translated as the
    ''' archive button's tooltip.
    ''' </summary>
    Dim MSG_BtnStorico As String = "Questa funzione archivierà le provvigioni agenti sovrascrivendo quelle presenti sullo storico"

#Region "Init form"

    '---------------------------------------------------------------------------------------
    ' Constructor
    '---------------------------------------------------------------------------------------
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call UC_MenuBar.Loading_HideControls()
        ' The filter panel stays hidden until the Loaded handler has filled its controls; its last
        ' step makes the panel visible again.
        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub
    '---------------------------------------------------------------------------------------
    Private Sub FATT12_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Call ClsB_Base.GlobalF35.SetWindow(Me, "Calcolo Provvigioni Agente", True, True)
        Call GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        Call UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        ' The menu bar's Go action is the only trigger for RefreshResults wired here.
        AddHandler UC_MenuBar.FGo, AddressOf RefreshResults

        ComboBoxTipoEstr.Items.Clear()
        ' The display text of these items is compared later in ComponiSELEZ and Storicizza against
        ' a fresh Traduci of the same literal, so literals must stay identical in all three
        ' places.
        ComboBoxTipoEstr.Items.Add(ClsB_Base.Global.Traduci("Su Fatturato", Corrente, True, True, False))
        ComboBoxTipoEstr.Items.Add(ClsB_Base.Global.Traduci("Su Pagato", Corrente, True, True, False))
        ' Index 1 is "Su Pagato". Setting it also raises SelectionChanged, so the date labels
        ' start as the due-date ("Scadenza") wording.
        ComboBoxTipoEstr.SelectedIndex = 1

        ListBoxDettProvv.Items.Clear() ' Resetto la lista
        ' Item order is the detail level: the selected index is passed as ipos to
        ' UCWPF_SLV_ProvvigioniAgente (0 TOTALE … 5 Per Fattura). Reordering these items changes
        ' which grouping is requested.
        ListBoxDettProvv.Items.Add(ClsB_Base.Global.Traduci("TOTALE", Corrente, True, True, False))
        ListBoxDettProvv.Items.Add(ClsB_Base.Global.Traduci("Per Provvigione", Corrente, True, True, False))
        ListBoxDettProvv.Items.Add(ClsB_Base.Global.Traduci("Per Cliente", Corrente, True, True, False))
        ListBoxDettProvv.Items.Add(ClsB_Base.Global.Traduci("Per Prodotto", Corrente, True, True, False))
        ListBoxDettProvv.Items.Add(ClsB_Base.Global.Traduci("Per Famiglia", Corrente, True, True, False))
        ListBoxDettProvv.Items.Add(ClsB_Base.Global.Traduci("Per Fattura", Corrente, True, True, False))
        ListBoxDettProvv.SelectedIndex = 0

        Call GarroNor.ALRINO.SetLinkTables(LinkTableCliFor, LormeTo.GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)
        LinkTableCliFor.TxtDesc.Background = LinkTableCliFor.TxtCod.Background

        Call LormeTo.Gea.SetComboBox_CliFor(ComboAgente, LormeTo.Gea.GetGBL_LISTE_TIPOLOGIAANAG_AGENTE())
        Call LormeTo.Gea.SetComboBox_CliFor(ComboSubAgente, LormeTo.Gea.GetGBL_LISTE_TIPOLOGIAANAG_AGENTE())

        ' Defaults to the whole month containing the date 14 days ago. On 10 March that is 25
        ' February, giving 1 to 28/29 February. On 20 March it is 6 March, giving 1 to 31 March.
        DateTimeDaDataDoc.DateValue = New Date((Now.AddDays(-14)).Year, (Now.AddDays(-14)).Month, 1)
        DateTimeADataDoc.DateValue = ClsB_Base.Global.UltimoDelMese((Now.AddDays(-14)).Month, (Now.AddDays(-14)).Year)

        UC_ListWiew.Visibility = Windows.Visibility.Hidden
        Call CreaBarraMenu()

        If ClsB_Base.Global.GetGBL_MSG_TOOLTIP_SHOW() = True Then
            PanelSel.ToolTip = ClsB_Base.Global.Traduci("Inserire il valore di filtro sulla selezione", Corrente, True, True, False)
            CheckBoxCalcoloSuMargine.ToolTip = ClsB_Base.Global.Traduci("Il valore della % provvigionale spettante" & vbCrLf & _
                                                                        "sarà calcolato sul Margine (Ricavo - Costo)" & vbCrLf & _
                                                                        "invece che sul Prezzo di Vendita (Ricavo)", Corrente, True, True, False)
            BtnStoricizza.ToolTip = ClsB_Base.Global.Traduci(MSG_BtnStorico, Corrente, True, True, False)
        End If

        PanelSel.Visibility = Windows.Visibility.Visible
    End Sub
    '---------------------------------------------------------------------------------------
    Public Sub CreaBarraMenu()
        Dim MnuFunzioni As MenuItem

        'CREAZIONE BARRA MENU FUNZIONI
        MnuFunzioni = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        'Creazione sottomenù
        MnuFunzioni.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Storicizza (Archiviazione Provvigioni)", AddressOf Storicizza, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        'Visualizzazione menu personalizzati
        Call UC_MenuBar.AddMenu(MnuFunzioni)

    End Sub
#End Region

    ''' <summary>
    ''' Every filter is appended as " AND …" after "WHERE 0 = 0", so any subset of filters,
    ''' including none, yields valid syntax. Each applied filter also extends Tipo_Estrazione.
    ''' </summary>
    Public Function ComponiSELEZ() As String
        Dim Selez As String = ""
        Dim pezzoSql As String = ""

        Selez = "WHERE 0 = 0"

        ' Always applied: keeps rows where the agent or the sub-agent differs from the quoted
        ' empty string.
        Selez = Selez & " AND (TF_AGENTE <> " & CSQL("", ClsB_Base.ConvSQL.Stringa, False) & " OR TF_SUBAGENTE <> " & CSQL("", ClsB_Base.ConvSQL.Stringa, False) & ") "


        ' The chosen basis selects the date column: the commission settlement date for "Su
        ' Pagato", the invoice date otherwise. The BETWEEN is completed on the following lines
        ' with the end date.
        If ComboBoxTipoEstr.SelectedItem = ClsB_Base.Global.Traduci("Su Pagato", Corrente, True, True, False) Then
            Selez = Selez & " AND TF_DATA_LIQPROVV BETWEEN " & CSQL(ClsB_Base.Global.Conv(DateTimeDaDataDoc.DateValue, VariantType.Date, ""), ClsB_Base.ConvSQL.DataAmericana, False)
        Else
            Selez = Selez & " AND TF_DATAFAT_ES BETWEEN " & CSQL(ClsB_Base.Global.Conv(DateTimeDaDataDoc.DateValue, VariantType.Date, ""), ClsB_Base.ConvSQL.DataAmericana, False)
        End If

        Selez = Selez & " AND " & CSQL(ClsB_Base.Global.Conv(DateTimeADataDoc.DateValue, VariantType.Date, ""), ClsB_Base.ConvSQL.DataAmericana, False)

        Tipo_Estrazione = ""
        Tipo_Estrazione += "dal " + ClsB_Base.Global.Conv(DateTimeDaDataDoc.DateValue, VariantType.String, "")
        Tipo_Estrazione += " al " + ClsB_Base.Global.Conv(DateTimeADataDoc.DateValue, VariantType.String, "")

        'compongo sezionale.
        pezzoSql = ClsB_Base.Global.Conv(TxtSezionale.Text, VariantType.String, "")
        If pezzoSql <> "" Then

            Selez = Selez & " AND TF_TIPO_ES = " & CSQL(pezzoSql, ClsB_Base.ConvSQL.Stringa, False)
            Tipo_Estrazione += ", Serie " + ClsB_Base.Global.Conv(pezzoSql, VariantType.String, "")

        End If

        'Compongo estremi da..a.. numero documento.
        If ClsB_Base.Global.Conv(txtDaNumero.Text, VariantType.String, "") <> "" And _
           ClsB_Base.Global.Conv(txtANumero.Text, VariantType.String, "") <> "" Then

            ' The number range is applied only when both ends are filled. A single bound is
            ' ignored, and it is not added to the summary.
            Selez = Selez & " AND TF_NUMERO_ES BETWEEN " & CSQL(ClsB_Base.Global.Conv(txtDaNumero.Text, VariantType.String, ""), ClsB_Base.ConvSQL.Numero, False)

            Selez = Selez & " AND " & CSQL(ClsB_Base.Global.Conv(txtANumero.Text, VariantType.String, ""), ClsB_Base.ConvSQL.Numero, False)

            Tipo_Estrazione += ", dal numero " + ClsB_Base.Global.Conv(txtDaNumero.Text, VariantType.String, "")
            Tipo_Estrazione += " al " + ClsB_Base.Global.Conv(txtANumero.Text, VariantType.String, "")
        End If

        'compongo cliente fatturazione
        pezzoSql = LinkTableCliFor.TxtCod.Text

        ' A client code takes precedence; the company-name LIKE match is used only when the code
        ' box is empty. CSQL's third argument is True only for this LIKE value.
        If pezzoSql <> "" Then

            Selez = Selez & " AND TF_CLIFAT = " & CSQL(pezzoSql, ClsB_Base.ConvSQL.Stringa, False)
            Tipo_Estrazione += ", Cod.Cliente " + ClsB_Base.Global.Conv(pezzoSql, VariantType.String, "")

        Else

            pezzoSql = LinkTableCliFor.TxtDesc.Text
            If pezzoSql <> "" Then
                Selez = Selez & " AND TF_RAGSOC LIKE " & CSQL(pezzoSql, ClsB_Base.ConvSQL.Stringa, True)
                Tipo_Estrazione += ", Rag.Soc.Cliente " + ClsB_Base.Global.Conv(pezzoSql, VariantType.String, "")
            End If

        End If


        'compongo agente
        pezzoSql = ClsB_Base.Form.GetComboBox_Value(ComboAgente, True)

        If pezzoSql <> "" Then
            Selez = Selez & " AND TF_AGENTE = " & CSQL(pezzoSql, ClsB_Base.ConvSQL.Stringa, False)
            Tipo_Estrazione += ", Cod.Agente " + ClsB_Base.Global.Conv(pezzoSql, VariantType.String, "")
        End If

        'compongo Sub-agente
        pezzoSql = ClsB_Base.Form.GetComboBox_Value(ComboSubAgente, True)

        If pezzoSql <> "" Then
            Selez = Selez & " AND TF_SUBAGENTE = " & CSQL(pezzoSql, ClsB_Base.ConvSQL.Stringa, False)
            Tipo_Estrazione += ", Cod.subAgente " + ClsB_Base.Global.Conv(pezzoSql, VariantType.String, "")
        End If


        Return Selez
    End Function

    ''' <summary>
    ''' Reads the panel, derives the flags, and lets the invoice object fill and populate
    ''' UC_ListWiew. The list becomes visible only after the first run.
    ''' </summary>
    Public Sub RefreshResults()


        Dim i As Integer
        Dim ipos As Integer = 0
        Dim SOLO_AG As Boolean
        Dim SOLO_SUBAG As Boolean
        Dim SOLO_VUOTI As Boolean

        ' Copies SelectedIndex into ipos when it is a valid item index. With no selection (-1),
        ' ipos stays 0, the TOTALE level.
        For i = 0 To ListBoxDettProvv.Items.Count - 1
            If ListBoxDettProvv.SelectedIndex = i Then
                ipos = i
                Exit For
            End If
        Next

        SOLO_AG = False
        SOLO_SUBAG = False
        SOLO_VUOTI = False

        ' SOLO_AG is True when no agent is chosen. SOLO_SUBAG additionally requires the sub-agent
        ' checkbox. SOLO_VUOTI simply mirrors that checkbox.
        If ClsB_Base.Form.GetComboBox_Value(ComboAgente, True) = "" Then
            SOLO_AG = True
        End If

        If CheckBoxVisuaSub.IsChecked And ClsB_Base.Form.GetComboBox_Value(ComboSubAgente, True) = "" Then
            SOLO_SUBAG = True
        End If

        If CheckBoxVisuaSub.IsChecked = True Then
            SOLO_VUOTI = True
        End If

        Cursor = Cursors.Wait

        Dim objFatt As New LormeTo.FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)

        ' ComponiSELEZ is called here, just before loading, so the clause and Tipo_Estrazione
        ' always reflect the panel at the moment Go was pressed.
        Dim Selez As String = Me.ComponiSELEZ
        objFatt.UCWPF_SLV_ProvvigioniAgente(UC_ListWiew, Selez, ipos, SOLO_AG, SOLO_SUBAG, SOLO_VUOTI, CheckBoxCalcoloSuMargine.IsChecked)

        UC_ListWiew.Visibility = Windows.Visibility.Visible
        Cursor = Nothing

    End Sub

    Private Sub BtnStoricizza_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnStoricizza.Click
        ' The button and the "Storicizza" menu item both end in this same procedure.
        Call Storicizza(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Shows a summary of basis, dates and period. Only on Yes does it build a condition and call
    ''' ArchiviazioneScadenze.
    ''' </summary>
    Public Sub Storicizza(sender As System.Object, e As System.EventArgs)
        Dim MsgTxt As String = ""
        Dim DataProvv As Date
        Dim AnnoMeseScad As Date
        Dim SQL As String = ""
        Dim objProvv As LormeTo.Provvigioni

        MsgTxt += MSG_BtnStorico + vbCrLf + vbCrLf
        MsgTxt += ClsB_Base.Global.Traduci("Tipologia di calcolo", Corrente, True, True, False) + " : " + ClsB_Base.Global.Conv(ComboBoxTipoEstr.SelectedItem, VariantType.String, "") + _
                  vbCrLf
        MsgTxt += ClsB_Base.Global.Traduci("Data Provvigione", Corrente, True, True, False) + " : " + ClsB_Base.Global.Conv(DateTimeADataDoc.DateValue, VariantType.String, "") + _
                  vbCrLf
        MsgTxt += ClsB_Base.Global.Traduci("Periodo", Corrente, True, True, False) + " : " + ClsB_Base.Global.Conv(DateTimeDaDataDoc.DateValue, VariantType.String, "") + " - " + _
                  ClsB_Base.Global.Conv(DateTimeADataDoc.DateValue, VariantType.String, "") + vbCrLf
        MsgTxt += "" + vbCrLf
        MsgTxt += ClsB_Base.Global.Traduci("Saranno ELIMINATE e RIGENERATE TUTTE le provvigioni ora archiviate in data", Corrente, True, True, False) + " " + ClsB_Base.Global.Conv(DateTimeADataDoc.DateValue, VariantType.String, "") + vbCrLf
        MsgTxt += "" + vbCrLf
        MsgTxt += ClsB_Base.Global.Traduci("Si vuole procedere ?", Corrente, True, True, False) + vbCrLf


        If ClsB_Base.GlobalF35.Wpf_MessageBox(MsgTxt, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, CType(256, MessageBoxResult), False, False) = Windows.Forms.DialogResult.Yes Then

            ' DataProvv takes the start date and AnnoMeseScad the end date. The end date is also
            ' shown in the dialog as the date whose archived commissions are replaced.
            DataProvv = ClsB_Base.Global.Conv(DateTimeDaDataDoc.DateValue, VariantType.Date, "")
            AnnoMeseScad = ClsB_Base.Global.Conv(DateTimeADataDoc.DateValue, VariantType.Date, "")

            ' Unlike ComponiSELEZ, this condition has no leading WHERE. It contains only the
            ' agent/sub-agent test and the date range; series, numbers, client and agent
            ' selections in the panel are not applied to archiving.
            If ComboBoxTipoEstr.SelectedItem = ClsB_Base.Global.Traduci("Su Pagato", Corrente, True, True, False) Then

                SQL += " AND (TF_AGENTE <> " + CSQL("", ClsB_Base.ConvSQL.Stringa, False) + " OR TF_SUBAGENTE <> " + CSQL("", ClsB_Base.ConvSQL.Stringa, False) + ") "
                SQL += " AND TF_DATA_LIQPROVV BETWEEN " & CSQL(DataProvv, ClsB_Base.ConvSQL.DataAmericana, False)
            Else

                SQL += " AND (TF_AGENTE <> " + CSQL("", ClsB_Base.ConvSQL.Stringa, False) + " OR TF_SUBAGENTE <> " + CSQL("", ClsB_Base.ConvSQL.Stringa, False) + ") "
                SQL += " AND TF_DATAFAT_ES BETWEEN " & CSQL(DataProvv, ClsB_Base.ConvSQL.DataAmericana, False)

            End If
            SQL += " AND " & CSQL(AnnoMeseScad, ClsB_Base.ConvSQL.DataAmericana, False)

            objProvv = New LormeTo.Provvigioni(0, False, Nothing, Nothing, Nothing, Nothing)
            Call objProvv.ArchiviazioneScadenze(AnnoMeseScad, DataProvv, SQL, CheckBoxCalcoloSuMargine.IsChecked)


            ' Reached after ArchiviazioneScadenze returns; this procedure does not check its
            ' outcome before showing the message.
            Call ClsB_Base.Global.Messaggio("Operazione eseguita correttamente", "", True, False, False)

        End If

    End Sub


    ''' <summary>
    ''' Relabels the date boxes to match the basis: index 0 ("Su Fatturato") uses document dates,
    ''' index 1 ("Su Pagato") uses due dates. Any other index leaves the labels unchanged.
    ''' </summary>
    Private Sub ComboBoxTipoEstr_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged

        Select Case ComboBoxTipoEstr.SelectedIndex
            Case 0
                LblDaData.Text = ClsB_Base.Global.Traduci("Da Data Documento", Corrente, True, True, False)
                LblAData.Text = ClsB_Base.Global.Traduci("A Data Documento", Corrente, True, True, False)
            Case 1
                LblDaData.Text = ClsB_Base.Global.Traduci("Da Data Scadenza", Corrente, True, True, False)
                LblAData.Text = ClsB_Base.Global.Traduci("A Data Scadenza", Corrente, True, True, False)
        End Select
    End Sub

End Class
