' Window that collects the filters for the account-ledger print and then hands them to the print
' routine. The constructor keeps the selection panel hidden, and the Loaded handler sets up the
' menu bar, the account lookups, default dates, checkboxes, the note and optional tooltips before
' showing it. When the menu bar raises FGo, FGo reads every filter and passes it to
' Contab_StampeElenchi.Stampa_Partitario.
Imports System.Windows
Imports System.Windows.Input
Imports ClsB_Base
Imports LormeTo
Imports GarroNor


Public Class PartitarioPrintWindow
    '
    Private InviaNetSend As Boolean = False
    '
    Public Sub New()
        '
        ' La chiamata a InitializeComponent è richiesta dalla finestra di progettazione.
        InitializeComponent()
        '
        UC_MenuBar.Loading_HideControls()
        ' The panel stays hidden until the end of the Loaded handler, so it appears only once its
        ' lookups, defaults and tooltips are set.
        PanelSel.Visibility = Visibility.Hidden
        '
    End Sub
    '
    Private Sub CONT13P_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        '
        GlobalF35.SetWindow(Me, "Stampa Partitario", True, True)
        '
        GeaForm.VerificaCodiceIdentificazione(False)
        '
        VENDOR_SITE_HELP_PAGETOVIEW = "CONT13"
        '
        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard_Print, Nothing, "")
        '
        ALRINO.SetLinkTables(LinkTableDaCodPC, GEA_SetLinkTable.Contropartita, "Da Conto", "", True, True, False)
        ' Both lookups use the same Contropartita table, so the From and To codes bound a range
        ' within one account list.
        ALRINO.SetLinkTables(LinkTableACodPC, GEA_SetLinkTable.Contropartita, "A Conto", "", True, True, False)
        '
        DateTimeDaDataComp.DateValue = CDate(Conv("01/01/" & Now.Year.ToString, VariantType.Date, ""))
        ' The default period is the whole current year: for year N, 01/01/N to 31/12/N, built as
        ' text in day/month order and converted by Conv.
        DateTimeADataComp.DateValue = CDate(Conv("31/12/" & Now.Year.ToString, VariantType.Date, ""))
        '
        CheckSoloPartiteAp.IsChecked = True
        ' Clients and suppliers both start checked, so by default neither group is excluded.
        ChkClienti.IsChecked = True
        ChkFornitori.IsChecked = True
        '
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        '
        LabelNote.Text = Traduci("Attenzione !!", GlobalLanguage.Current, True, True, False) & vbCrLf & _
                         Traduci("Su questa stampa appaiono i movimenti contabili per partita", GlobalLanguage.Current, True, True, False) & vbCrLf & _
                         Traduci("La tabella da cui vengono ricavati i dati è la prima nota contabile pertanto non necessariamente deve combaciare con l’estratto conto dello scadenziario", GlobalLanguage.Current, True, True, False)
        '
        If GetGBL_MSG_TOOLTIP_SHOW() = True Then
            '
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.Current, True, True, False)
            PanelPeriodo.ToolTip = Traduci("Periodo di competenza della stampa", GlobalLanguage.Current, True, True, False)
            CheckSoloPartiteAp.ToolTip = Traduci("Possono essere escluse le partite chiuse", GlobalLanguage.Current, True, True, False)
            '
            Dim ToolTip As String = Traduci("Include/Esclude le partite relative a conti clienti/fornitori", GlobalLanguage.Current, True, True, False)
            ' The same translated tooltip serves both checkboxes because they filter the same way.
            ChkClienti.ToolTip = ToolTip
            ChkFornitori.ToolTip = ToolTip
            '
        End If
        '
        PanelSel.Visibility = Visibility.Visible
        '
    End Sub
    '
    Public Sub FGo()
        '
        Dim SI As Boolean = True
        '
        Me.Cursor = Cursors.Wait
        '
        Dim winContab_stampe As New Contab_StampeElenchi()
        ' IsChecked is a nullable Boolean, and .Value relies on each checkbox holding True or
        ' False.
        winContab_stampe.Stampa_Partitario(LinkTableDaCodPC.TxtCod.Text, LinkTableACodPC.TxtCod.Text, DateTimeDaDataComp.DateValue, DateTimeADataComp.DateValue, _
                                            CheckSoloPartiteAp.IsChecked.Value, ChkClienti.IsChecked.Value, ChkFornitori.IsChecked.Value)
        '
        Me.Cursor = Nothing
        '
    End Sub
    '
End Class
