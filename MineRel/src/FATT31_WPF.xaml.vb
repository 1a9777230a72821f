' A window that collects sales-statistics filters (a date range, customer, article, agent, zone,
' typology, article type, family, category, employee and an optional SQL command) plus a grouping
' and a report type, and passes them all to FatturaClienti. The menu bar's FGo event fills the
' UC_ListWiew grid through UCWPF_SLV_Statistiche_Vendite. The "Statistiche a 3 livelli" menu calls
' Statistiche_3Livelli instead, to write a CSV file or print. Loaded must run first: it fills
' every combo, sets the default dates and builds the menu. Grouping and report choices are stored
' as translated labels, so later code decides which case applies by comparing them with Traduci
' output.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LormeTo.Gea

Imports ClsB_Base.DBClass
Imports ClsB_Base.Global
Imports ClsB_Base.GlobForm
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Form
Imports ClsB_Base.File

Imports ClsB_BaseUC.UCWPF_MenuBar

Imports GarroNor.GeaForm
Imports GarroNor.ALRINO

Imports LormeTo


Public Class SalesStatisticsWindow
#Region "Init processo"

    Dim Tipo_Estrazione As String = ""
    ''' <summary>
    ''' FGo increments this before each grid load, and it is reset to zero when the window closes.
    ''' It is public, so its count is readable from outside the window.
    ''' </summary>
    Public ProcessNumber As Integer = 0


#End Region

#Region "Init"

    ''' <summary>
    ''' Menu bar controls and the selection panel stay hidden until Loaded has filled the combos;
    ''' the panel is shown again near the end of Loaded.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Visibility.Hidden
    End Sub

    Private Sub FATT31_WPF_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ProcessNumber = 0

    End Sub

    Private Sub FATT31_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        SetWindow(Me, "Statistiche Fatturato", True, True)

        VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(TypeOfMenuBar.Standard, Nothing, "")
        ' Routes the menu bar's FGo event to this window's FGo, which is the only path in this
        ' class that loads the grid.
        AddHandler UC_MenuBar.FGo, AddressOf FGo

        ComboBoxTipoEstr.Items.Clear()
        ComboBoxTipoEstr.Items.Add(Traduci("Articolo", GlobalLanguage.Corrente, True, True, False))
        ComboBoxTipoEstr.Items.Add(Traduci("Cliente", GlobalLanguage.Corrente, True, True, False))
        ComboBoxTipoEstr.Items.Add(Traduci("Zona", GlobalLanguage.Corrente, True, True, False))
        ComboBoxTipoEstr.Items.Add(Traduci("Tipologia", GlobalLanguage.Corrente, True, True, False))
        ComboBoxTipoEstr.Items.Add(Traduci("Tipo Articolo", GlobalLanguage.Corrente, True, True, False))
        ComboBoxTipoEstr.Items.Add(Traduci("Famiglia", GlobalLanguage.Corrente, True, True, False))
        ComboBoxTipoEstr.Items.Add(Traduci("Categoria", GlobalLanguage.Corrente, True, True, False))
        ComboBoxTipoEstr.Items.Add(Traduci("Mese", GlobalLanguage.Corrente, True, True, False))
        ComboBoxTipoEstr.Items.Add(Traduci("Anno", GlobalLanguage.Corrente, True, True, False))
        ' Index 0 is "Articolo", the only grouping that FGo accepts for the "Ricavato" report, so
        ' the default never blocks it.
        ComboBoxTipoEstr.SelectedIndex = 0

        ComboBoxTipoReport.Items.Clear()
        ComboBoxTipoReport.Items.Add(Traduci("Standard", GlobalLanguage.Corrente, True, True, False))
        ComboBoxTipoReport.Items.Add(Traduci("Commerciale", GlobalLanguage.Corrente, True, True, False))
        ComboBoxTipoReport.Items.Add(Traduci("Ultimi 12 mesi", GlobalLanguage.Corrente, True, True, False))
        ComboBoxTipoReport.Items.Add(Traduci("Ricavato", GlobalLanguage.Corrente, True, True, False))
        ' Index 1 makes "Commerciale" the default report type.
        ComboBoxTipoReport.SelectedIndex = 1

        ' The end date is the last day of the current month. The start date adds one day to it and
        ' subtracts two years, so the start is the first day of the next month two years back.
        ' Together they cover the 24 months ending with the current one.
        Dim VarDataIniz As Date = UltimoDelMese(Now.Month, Now.Year)
        DateTimeDaDataEstr.DateValue = CDate(Conv(VarDataIniz.AddDays(1).AddYears(-2), VariantType.Date, ""))
        DateTimeADataEstr.DateValue = CDate(Conv(VarDataIniz, VariantType.Date, ""))

        SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)

        SetComboBox_CliFor(ComboAgente, GetGBL_LISTE_TIPOLOGIAANAG_AGENTE(), 0)
        SetComboBox_Zona(ComboZona)
        SetComboBox_Tipologia(ComboTipologia)
        SetComboBox_Dipendente(ComboDipendente)

        SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz, "", "", True, True, False)

        SetComboBox_TipoArt(ComboTipoArt)
        SetComboBox_Famiglia(ComboFamiglia)
        SetComboBox_Categoria(ComboCategoria, "")

        ' These cost methods are not translated. The empty first entry means "not chosen", and FGo
        ' replaces it with "Costo Corrente" for the "Ricavato" report.
        ComboBoxValPerRicavo.Items.Clear()
        ComboBoxValPerRicavo.Items.Add("")
        ComboBoxValPerRicavo.Items.Add("Costo Corrente")
        ComboBoxValPerRicavo.Items.Add("Costo Medio")
        ComboBoxValPerRicavo.Items.Add("LIFO")
        ComboBoxValPerRicavo.Items.Add("FIFO")
        ComboBoxValPerRicavo.SelectedIndex = 0

        ' Sets the SQL text box to command mode, with a FatturaClienti instance as the context for
        ' building the command.
        SuperTextComandoSQL.SetControl(ClsB_BaseUC.UCWPF_SuperText.TypeOfText.ComandoSQL, "", ClsB_Base.Global.GlobalFileType.Xls, New FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing))

        CreaBarraMenu()

        If ClsB_Base.Global.GetGBL_MSG_TOOLTIP_SHOW() = True Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.Corrente, True, True, False)
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", GlobalLanguage.Corrente, True, True, False) & ControlChars.NewLine &
                                          Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", GlobalLanguage.Corrente, True, True, False)
        End If

        PanelSel.Visibility = Visibility.Visible

        ' The grid is left in its waiting state, and nothing is loaded until FGo runs.
        If ClsB_Base.Global.APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            UC_ListWiew.SetGrigliaInAttesa()
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Builds one parent menu with two children. Both call Stat3Liv, differing only in the mode
    ''' string they pass: "CSV" or "STAMPA".
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim TmpPermessoMod As Boolean = True

        Dim BtStampaCSV As MenuItem

        Dim BtMnuStampa3Liv As MenuItem


        BtMnuStampa3Liv = Wpf_SetMenuItem("Statistiche a 3 livelli", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        BtStampaCSV = Wpf_SetMenuItem("Esporta CSV", AddressOf Stat3Liv_CSV, "LW_CSV.gif", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        BtMnuStampa3Liv.Items.Add(BtStampaCSV)
        BtMnuStampa3Liv.Items.Add(Wpf_SetMenuItem("Stampa", AddressOf Stat3Liv_Stampa, "Print.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        UC_MenuBar.AddMenu(BtMnuStampa3Liv)
    End Sub

    Public Sub Stat3Liv_CSV()
        Stat3Liv("CSV")
    End Sub
    Public Sub Stat3Liv_Stampa()
        Stat3Liv("STAMPA")
    End Sub


    ''' <summary>
    ''' Turns the chosen grouping into the code that Statistiche_3Livelli expects. "Articolo"
    ''' becomes M1 and "Cliente" becomes M2. "Mese" and "Anno" become M1, or M2 if the user answers
    ''' Yes. Zone, typology, article type, family and category keep their translated label
    ''' unchanged. Any other value, such as no selection, is refused.
    ''' </summary>
    Public Sub Stat3Liv(TipoStat As String)
        ' VERIFICA RAGGRUPPAMENTO5
        Dim StrTmp As String = CStr(ComboBoxTipoEstr.SelectedItem)
        Select Case StrTmp
            Case Traduci("Zona", GlobalLanguage.Corrente, True, True, False), Traduci("Tipologia", GlobalLanguage.Corrente, True, True, False), Traduci("Tipo Articolo", GlobalLanguage.Corrente, True, True, False), Traduci("Famiglia", GlobalLanguage.Corrente, True, True, False), Traduci("Categoria", GlobalLanguage.Corrente, True, True, False)
                'NO ENTRATA CUSTOM

            Case Traduci("Articolo", GlobalLanguage.Corrente, True, True, False)
                StrTmp = "M1"

            Case Traduci("Cliente", GlobalLanguage.Corrente, True, True, False)
                StrTmp = "M2"

            Case Traduci("Mese", GlobalLanguage.Corrente, True, True, False), Traduci("Anno", GlobalLanguage.Corrente, True, True, False)
                StrTmp = "M1"
                ' Button2 is the default button, so just confirming the dialog keeps M1.
                If Wpf_MessageBox("Si vuole raggruppare per Mese/Cliente/Articolo ?", "", Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.Yes Then StrTmp = "M2"

            Case Else
                Messaggio("Esportazione non consentita per questo tipo di Raggruppamento", "", True, False, False)
                Exit Sub

        End Select


        Dim VarFileDest As String = ""

        ' For printing, the literal "STAMPA" is passed as the destination instead of a file path.
        ' For CSV the suggested file name carries the grouping code, e.g. Statistiche_M1.CSV.
        If TipoStat = "STAMPA" Then
            VarFileDest = "STAMPA"
        Else
            VarFileDest = SaveDialog(GetPath_Export("") & "\Statistiche_" & StrTmp & ".CSV", "Inserire il nome del file da creare", GlobalFileType.Csv)
        End If

        ' An empty destination skips the whole export.
        If VarFileDest <> "" Then
            Me.Cursor = Cursors.Wait
            ' DoEvents lets the wait cursor show before the long call blocks the UI thread.
            ClsB_Base.Form.DoEvents()

            ' STAMPA CON PROCESS
            Dim VarFatt As New FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
            ' The agent is passed by its combo value, not its displayed text, while the other
            ' combos pass their text. The window itself is passed in as the last argument.
            Dim VarEsito As Boolean = VarFatt.Statistiche_3Livelli(VarFileDest, DateTimeDaDataEstr.DateValue, DateTimeADataEstr.DateValue, StrTmp,
                        Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, ""),
                        Conv(LinkTableArticolo.TxtCod.Text, VariantType.String, ""),
                        Conv(ClsB_Base.Form.GetComboBox_Value(ComboAgente, True), VariantType.String, ""),
                        Conv(ComboZona.Text, VariantType.String, ""),
                        Conv(ComboTipologia.Text, VariantType.String, ""),
                        Conv(ComboTipoArt.Text, VariantType.String, ""),
                        Conv(ComboFamiglia.Text, VariantType.String, ""),
                        Conv(ComboCategoria.Text, VariantType.String, ""),
                        Conv(ComboDipendente.Text, VariantType.String, ""),
                        Conv(SuperTextComandoSQL.TextBase, VariantType.String, ""),
                        Me)
            ' Only success is reported here. The cursor is restored either way, unless the call
            ' throws.
            If VarEsito = True Then Messaggio("Operazione eseguita correttamente", "", True, False, False)

            Me.Cursor = Nothing
        End If
    End Sub

#Region "Funzioni pulsanti"


    ''' <summary>
    ''' Refuses to run if selling prices may not be shown. It sets at most one report flag, because
    ''' each flag compares the report text with a single label. "Standard" leaves all three flags
    ''' false.
    ''' </summary>
    Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)

        If VisualizzaPrezziVendita() = False Then
            Messaggio("Operazione non consentita")
            Exit Sub
        End If

        Me.Cursor = Cursors.Wait

        Dim VarValPerRicavo As String = CStr(ComboBoxValPerRicavo.SelectedItem)
        Dim VarCommerciale As Boolean = False
        Dim VarUlt12Mesi As Boolean = False
        Dim VarSoloRicavato As Boolean = False

        If ComboBoxTipoReport.Text = Traduci("Commerciale") Then VarCommerciale = True
        If ComboBoxTipoReport.Text = Traduci("Ultimi 12 mesi") Then VarUlt12Mesi = True
        If ComboBoxTipoReport.Text = Traduci("Ricavato") Then
            ' "Ricavato" only works with the article grouping. The cursor was already set to Wait,
            ' so it must be reset before leaving early.
            If ComboBoxTipoEstr.SelectedItem <> Traduci("Articolo") Then
                Messaggio("La statistica 'Ricavato' è possibile solo se il 'Raggruppamento' è per 'Articolo'")
                Me.Cursor = Nothing
                Exit Sub
            End If
            VarSoloRicavato = True
            If VarValPerRicavo = "" Then VarValPerRicavo = "Costo Corrente"
        End If

        ' Counts this run before loading. DoEvents and Wait give the UI a moment to redraw with
        ' the wait cursor.
        ProcessNumber = ProcessNumber + 1
        ClsB_Base.Form.DoEvents()
        Wait(1)

        Dim VarFatt As New FatturaClienti

        VarFatt.UCWPF_SLV_Statistiche_Vendite(UC_ListWiew, Nothing,
                        DateTimeDaDataEstr.DateValue, DateTimeADataEstr.DateValue, ComboBoxTipoEstr.SelectedItem,
                        Conv(LinkTableCliFor.TxtCod.Text, VariantType.String),
                        Conv(LinkTableArticolo.TxtCod.Text, VariantType.String),
                        Conv(GetComboBox_Value(ComboAgente), VariantType.String),
                        Conv(ComboZona.Text, VariantType.String),
                        Conv(ComboTipologia.Text, VariantType.String),
                        Conv(ComboTipoArt.Text, VariantType.String),
                        Conv(ComboFamiglia.Text, VariantType.String),
                        Conv(ComboCategoria.Text, VariantType.String),
                        Conv(ComboDipendente.Text, VariantType.String),
                        VarValPerRicavo,
                        CheckPerQta.IsChecked,
                        VarCommerciale, VarUlt12Mesi, VarSoloRicavato,
                        Conv(SuperTextComandoSQL.TextBase, VariantType.String),
                        Me)

        ' Switches the grid out of its waiting state once the data has been passed in.
        UC_ListWiew.SetGrigliaAttiva()

        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Reloads the category list filtered by the newly chosen family, keeping the category text the
    ''' user had.
    ''' </summary>
    Private Sub ComboFamiglia_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboFamiglia.SelectionChanged
        Dim VarCategoria As String = Conv(ComboCategoria.Text, VariantType.String, "")
        Dim VarFam As String = ""

        Try
            ' If nothing is selected, or the selected value has no text member, the late-bound
            ' access throws. The family then stays empty, which is the same unfiltered load that
            ' Loaded performs.
            VarFam = Conv(ComboFamiglia.SelectedValue.text, VariantType.String, "")
        Catch ex As Exception

        End Try
        SetComboBox_Categoria(ComboCategoria, VarFam)
        ' Restores the earlier category text after the refill, so a category typed or chosen
        ' before the family change is not lost.
        ComboCategoria.Text = VarCategoria
    End Sub


#End Region

End Class
