' Gathers filter criteria for order statistics and hands them to an OrdineClienti object, either
' to fill the on-screen list or to produce a three-level export or print. The Loaded handler fills
' the combos and sets the default date range. It then links the menu bar's FGo event to
' LoadStatistics, which fills UC_ListWiew. CreaBarraMenu adds a second menu whose CSV and print
' entries both go through Stat3Liv. Stat3Liv turns the chosen grouping into a code before calling
' Statistiche_3Livelli. Both paths read the same filter controls, so their values are shared state
' between the list and the export.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports ClsB_Base.Global
Imports ClsB_Base.Form
Imports ClsB_Base.GlobForm
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.ControlsWPF
Imports ClsB_Base.ControlsWPF.GlobalControlsWPF
Imports ClsB_BaseUC
Imports GarroNor
Imports GarroNor.GeaForm
Imports GarroNor.ALRINO

Imports LormeTo
Imports LormeTo.Gea


Partial Public Class OrderStatisticsWindow
    Dim SoloCampi As String() = {"MM_CODART"}
    Dim SoloCampi_Salva As String()
    Dim Tipo_Estrazione As String = ""

    ''' <summary>
    ''' Public counter that each LoadStatistics run increments and that the Closed handler resets to
    ''' zero.
    ''' </summary>
    Public ProcessNumber As Integer = 0

    Public Sub New()
        InitializeComponent()

        UC_MenuBar.Loading_HideControls()
        ' The selection panel stays hidden while the window is built. The end of the Loaded
        ' handler makes it visible again, after all the filters are set up.
        PanelSel.Visibility = Visibility.Hidden
    End Sub

    Private Sub ORDI41_WPF_Closed(sender As System.Object, e As System.EventArgs) Handles Me.Closed
        ProcessNumber = 0
    End Sub

    Private Sub ORDI41_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Statistiche Ordini", True, True)

        '--------------------------------------------------------------------
        'Verifica del modulo
        '--------------------------------------------------------------------
        VerificaCodiceIdentificazione(False)
        '--------------------------------------------------------------------


        UC_MenuBar.SetControl(Nothing, Nothing, "")

        ' With this handler in place, the menu bar's FGo action runs LoadStatistics with its
        ' optional parameters left at their defaults.
        AddHandler UC_MenuBar.FGo, AddressOf LoadStatistics

        ' Stat3Liv compares the selected item against these same translated strings in its Case
        ' labels. Any text changed here must also change there.
        ComboBoxTipoEstr.Items.Clear()
        ComboBoxTipoEstr.Items.Add(Traduci("Articolo"))
        ComboBoxTipoEstr.Items.Add(Traduci("Cliente/Fornitore"))
        ComboBoxTipoEstr.Items.Add(Traduci("Zona"))
        ComboBoxTipoEstr.Items.Add(Traduci("Tipologia"))
        ComboBoxTipoEstr.Items.Add(Traduci("Tipo Articolo"))
        ComboBoxTipoEstr.Items.Add(Traduci("Famiglia"))
        ComboBoxTipoEstr.Items.Add(Traduci("Categoria"))
        ComboBoxTipoEstr.Items.Add(Traduci("Mese"))
        ComboBoxTipoEstr.Items.Add(Traduci("Anno"))

        ComboBoxTipoEstr.SelectedIndex = 0 'Prima estrazione

        ComboBoxTipoReport.Items.Clear()
        ComboBoxTipoReport.Items.Add(Traduci("Standard"))
        ComboBoxTipoReport.Items.Add(Traduci("Commerciale"))
        ComboBoxTipoReport.Items.Add(Traduci("Ultimi 12 mesi"))

        ' Index 1 is "Commerciale", so by default LoadStatistics runs with IsCommerciale set to
        ' True.
        ComboBoxTipoReport.SelectedIndex = 1

        Dim x As Date
        x = UltimoDelMese(Now.Month, Now.Year)

        ' x is what UltimoDelMese returns for the current month and year, and it closes the range.
        ' The range opens at x plus one day minus two years. When x is a month's last day, that is
        ' the first day of the next month two years back, so the range spans 24 whole months.
        DateTimeDaDataEstr.DateValue = Conv(x.AddDays(1).AddYears(-2), VariantType.Date)
        DateTimeADataEstr.DateValue = Conv(x, VariantType.Date)

        'Link su INTESTAZLORO
        '--------------------------------------------------------------------
        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag,
                             "Cliente/Fornitore",
                             "",
                             True)
        '--------------------------------------------------------------------


        'Per Tipo Ordine
        '--------------------------------------------------------------------
        Gea.SetComboBox_TipoOrdine(ComboTipoOrdine, "")
        ' LoadStatistics reads this order type back through GetComboBox_Value. Stat3Liv does not
        ' pass it on.
        SetComboBox_Value(ComboTipoOrdine, Gea.GetGBL_TIPOORDINE_ORDINE)
        '--------------------------------------------------------------------


        Gea.SetComboBox_Zona(ComboZona)
        Gea.SetComboBox_Tipologia(ComboTipologia)



        'Link su ART_ICOLI
        '--------------------------------------------------------------------
        ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz,
                             "",
                             "",
            True)
        '--------------------------------------------------------------------

        'Tipo articolo
        '--------------------------------------------------------------------
        Gea.SetComboBox_TipoArt(ComboTipoArt)
        '--------------------------------------------------------------------

        Gea.SetComboBox_Famiglia(ComboFamiglia)
        ' Categories are loaded here without a family. ComboFamiglia_SelectionChanged reloads them
        ' for the chosen family.
        Gea.SetComboBox_Categoria(ComboCategoria)


        '--------------------------------------------------------------------
        'Gestione linguaggio SQL
        '--------------------------------------------------------------------
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.DBFiles, New OrdineClienti)
        '--------------------------------------------------------------------

        '--------------------------------------------------------------------
        'Crea la barra che serve ad effettuare estrazione su ListView
        '--------------------------------------------------------------------
        CreaBarraMenu()
        '--------------------------------------------------------------------


        'ToolTips
        '-------------------------------------------------------------
        If GetGBL_MSG_TOOLTIP_SHOW() Then

            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")

            SuperTextComandoSQL.ToolTip = "" & Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") & vbCrLf &
                                    Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If
        '-------------------------------------------------------------

        PanelSel.Visibility = Visibility.Visible  'Questa impostazione deve essere fatta qui, prima viene automaticamente nascosta

        ' Both branches leave the grid in the waiting state. Rows appear only after LoadStatistics
        ' fills the list and calls SetGrigliaAttiva.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            UC_ListWiew.SetGrigliaInAttesa()
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

    ''' <summary>
    ''' Adds one top-level menu with two entries. Each entry's lambda calls a wrapper that passes a
    ''' mode string to Stat3Liv.
    ''' </summary>
    Sub CreaBarraMenu()
        Dim m As MenuItem
        '------------------------------------------------------------

        m = Wpf_SetMenuItem("Statistiche a 3 livelli")
        m.Items.Add(Wpf_SetMenuItem("Esporta CSV", Sub() Stat3Liv_CSV(), "LW_CSV.gif"))
        m.Items.Add(Wpf_SetMenuItem("Stampa", Sub() Stat3Liv_Stampa(), "Print.png"))
        UC_MenuBar.AddMenu(m)
    End Sub

    Sub Stat3Liv_CSV()
        Stat3Liv("CSV")
    End Sub

    Sub Stat3Liv_Stampa()
        Stat3Liv("STAMPA")
    End Sub

    ''' <summary>
    ''' TipoStat is either "CSV" or "STAMPA". Only "STAMPA" is tested, so any other value takes the
    ''' file dialog path.
    ''' </summary>
    Sub Stat3Liv(ByVal TipoStat As String)
        Dim Raggruppamento$
        Dim FileName$
        Dim tmp_Record As OrdineClienti

        Raggruppamento = CType(ComboBoxTipoEstr.SelectedItem, String)
        Select Case Raggruppamento
            ' This empty case leaves Raggruppamento as the translated label itself. For these five
            ' groupings the label text is passed on and used in the default file name.
            Case Traduci("Zona"), Traduci("Tipologia"), Traduci("Tipo Articolo"), Traduci("Famiglia"), Traduci("Categoria")
            Case Traduci("Articolo")
                Raggruppamento = "M1"
            Case Traduci("Cliente/Fornitore")
                Raggruppamento = "M2"
            Case Traduci("Mese"), Traduci("Anno")
                Raggruppamento = "M1"
                ' The default button is Button2 (No), so pressing Enter keeps M1. Only an explicit
                ' Yes switches Mese or Anno to M2.
                If Wpf_MessageBox("Si vuole raggruppare per Mese/Cliente/Articolo ?", "", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                    Raggruppamento = "M2"
                End If
            ' Any item not matched above, such as no selection, ends here with a message, and
            ' nothing is exported.
            Case Else
                Messaggio("Esportazione non consentita per questo tipo di Raggruppamento")
                Exit Sub
        End Select

        FileName = ""
        If TipoStat = "STAMPA" Then
            ' "STAMPA" is passed as the file name to ask for printing instead of writing a file.
            FileName = "STAMPA"
        Else
            ' The suggested name is built from the export path and the grouping code. For example,
            ' grouping by Articolo proposes Statistiche_M1.CSV in the export folder. If SaveDialog
            ' returns an empty string, the block below is skipped.
            FileName = SaveDialog(GetPath_Export("") & "\" & "Statistiche_" & Raggruppamento & ".CSV", "Inserire il nome del file da creare")
        End If

        If FileName <> "" Then
            Me.Cursor = Cursors.Wait

            ' Lets the wait cursor appear before the call that follows.
            DoEvents()

            tmp_Record = New OrdineClienti
            ' This call gets the same customer, article and classification filters as
            ' LoadStatistics. It does not get the order type, the quantity check box or the report
            ' type. The success message shows only when the call returns True.
            If tmp_Record.Statistiche_3Livelli(FileName,
                                         DateTimeDaDataEstr.DateValue,
                                         DateTimeADataEstr.DateValue,
                                         Raggruppamento,
                                         Conv(LinkTableCliFor.TxtCod.Text, VariantType.String),
                                         Conv(LinkTableArticolo.TxtCod.Text, VariantType.String),
                                         Conv(ComboZona.Text, VariantType.String),
                                         Conv(ComboTipologia.Text, VariantType.String),
                                         Conv(ComboTipoArt.Text, VariantType.String),
                                         Conv(ComboFamiglia.Text, VariantType.String),
                                         Conv(ComboCategoria.Text, VariantType.String),
                                         Conv(SuperTextComandoSQL.TextBase, VariantType.String),
                                         Me) Then
                Messaggio("Operazione eseguita correttamente")
            End If

            Me.Cursor = Nothing
        End If
    End Sub

    'Viene chiamata dalla classe UCWPF_MenuBar. La classe mi passa l'oggetto via parametro
    Public Sub LoadStatistics(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Dim IsCommerciale As Boolean = False
        Dim IsPeriodoAnno As Boolean = False
        Dim tmp_Record As OrdineClienti

        ' Without sales-price visibility the method stops before the cursor is changed or
        ' ProcessNumber is incremented.
        If VisualizzaPrezziVendita = False Then
            Messaggio("Operazione non consentita")
            Exit Sub
        End If

        Me.Cursor = Cursors.Wait

        ' The texts are compared with the translated labels. "Standard" leaves both flags False,
        ' and at most one of them can be True.
        If ComboBoxTipoReport.Text = Traduci("Commerciale") Then IsCommerciale = True

        If ComboBoxTipoReport.Text = Traduci("Ultimi 12 mesi") Then IsPeriodoAnno = True

        ProcessNumber += 1

        DoEvents()

        ' The UI is refreshed and paused briefly before the query starts.
        Wait(1.0)

        tmp_Record = New OrdineClienti
        ' Unlike Stat3Liv, this call passes the raw translated grouping label, not an M code.
        ' CheckPerQta.IsChecked is passed as a nullable Boolean.
        tmp_Record.UCWPF_SLV_Statistiche_OrdiniCl(UC_ListWiew, Nothing,
                                                  GetComboBox_Value(ComboTipoOrdine),
                                                  DateTimeDaDataEstr.DateValue,
                                                  DateTimeADataEstr.DateValue,
                                                  ComboBoxTipoEstr.SelectedItem,
                                                  Conv(LinkTableCliFor.TxtCod.Text, VariantType.String),
                                                  Conv(LinkTableArticolo.TxtCod.Text, VariantType.String),
                                                  Conv(ComboZona.Text, VariantType.String),
                                                  Conv(ComboTipologia.Text, VariantType.String),
                                                  Conv(ComboTipoArt.Text, VariantType.String),
                                                  Conv(ComboFamiglia.Text, VariantType.String),
                                                  Conv(ComboCategoria.Text, VariantType.String),
                                                  CheckPerQta.IsChecked,
                                                  IsCommerciale,
                                                  IsPeriodoAnno,
                                                  Conv(SuperTextComandoSQL.TextBase, VariantType.String),
                                                  Me)
        ' Marks the grid as active once the list has been filled. This matches the waiting state
        ' set during Loaded.
        UC_ListWiew.SetGrigliaAttiva()

        Me.Cursor = Nothing
    End Sub

    Private Sub ComboFamiglia_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles ComboFamiglia.SelectionChanged
        ' The current category text is saved before the combo is refilled, so the user's category
        ' survives a change of family.
        Dim Tmp_Categoria As String = Conv(ComboCategoria.Text, VariantType.String)
        Dim Tmp_Famiglia As String = ""

        Try
            ' When nothing is selected, SelectedValue is Nothing and the late-bound .text access
            ' throws. The empty Catch then leaves Tmp_Famiglia as "", and the categories are
            ' reloaded with an empty family.
            Tmp_Famiglia = Conv(ComboFamiglia.SelectedValue.text, VariantType.String)
        Catch ex As Exception

        End Try

        Gea.SetComboBox_Categoria(ComboCategoria, Tmp_Famiglia)
        ' Restores the saved category text after the refill.
        ComboCategoria.Text = Tmp_Categoria
    End Sub
End Class
