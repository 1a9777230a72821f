' Shows purchase statistics filtered by period, supplier, article, zone, typology, article type,
' family, category, invoice type and a free SQL command. Loaded fills every filter, sets the
' defaults and attaches the menu bar's FGo event to FGo. FGo passes all filter values to
' FatturaFornitore.UCWPF_SLV_Statistiche_Acquisti, which fills the list view. A separate menu runs
' three-level statistics through Stat3Liv, which either exports a CSV or prints. Grouping and
' report choices are compared against the same Traduci labels that fill the combos, so both sides
' must use matching keys.
Option Explicit On
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Form
Imports ClsB_Base.GlobForm
Imports ClsB_Base.Global
Imports ClsB_Base.Global.GlobalFileType
Imports ClsB_BaseUC
Imports ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar
Imports GarroNor.ALRINO
Imports GarroNor.GeaForm
Imports LormeTo
Imports LormeTo.Gea
Imports LormeTo.GEA_SetLinkTable
Imports GarroNor.DIZ_PRIVACY
Imports System.Windows.Input

Public Class PurchaseStatisticsWindow

    ''' <summary>
    ''' Counts FGo runs while the window is open, and Closed sets it back to 0.
    ''' </summary>
    Public ProcessNumber As Integer = 0

    Dim SoloCampi() As String = {"MM_CODART"}
    Dim SoloCampi_Salva() As String
    Dim Tipo_Estrazione As String = ""

    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        ' The selection panel stays hidden until Loaded has filled every filter, and it is shown
        ' again at the end of Loaded.
        PanelSel.Visibility = System.Windows.Visibility.Hidden
    End Sub

    Private Sub ORDI41_WPF_Closed(sender As Object, e As System.EventArgs) Handles Me.Closed
        ProcessNumber = 0
    End Sub

    Private Sub ORDI41_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' --------------------------------
        ' inizializzo caratteristiche form
        ' --------------------------------
        SetWindow(CType(Me, Window), "Statistiche Acquistato", True)
        VerificaCodiceIdentificazione()

        ' --------------------------
        ' inizializzo menu principale
        ' --------------------------
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard)

        ' ----------------------------------
        ' richiamo l'esecuzione dell'elenco
        ' ----------------------------------
        AddHandler UC_MenuBar.FGo, AddressOf FGo

        '******Popolo i Combo1****************
        ComboBoxTipoEstr.Items.Clear()
        ComboBoxTipoEstr.Items.Add(Traduci("Articolo"))
        ComboBoxTipoEstr.Items.Add(Traduci("Fornitore"))
        ComboBoxTipoEstr.Items.Add(Traduci("Zona"))
        ComboBoxTipoEstr.Items.Add(Traduci("Tipologia"))
        ComboBoxTipoEstr.Items.Add(Traduci("Tipo Articolo"))
        ComboBoxTipoEstr.Items.Add(Traduci("Famiglia"))
        ComboBoxTipoEstr.Items.Add(Traduci("Categoria"))
        ComboBoxTipoEstr.Items.Add(Traduci("Mese"))
        ComboBoxTipoEstr.Items.Add(Traduci("Anno"))
        ' Grouping defaults to Articolo, the first item added.
        ComboBoxTipoEstr.SelectedIndex = 0

        '******Popolo i Combo2************
        ComboBoxTipoReport.Items.Clear()
        ComboBoxTipoReport.Items.Add(Traduci("Standard"))
        ComboBoxTipoReport.Items.Add(Traduci("Commerciale"))
        ComboBoxTipoReport.Items.Add(Traduci("Ultimi 12 mesi"))
        ' Report type defaults to Commerciale, and FGo reads this text to set its two report
        ' flags.
        ComboBoxTipoReport.SelectedIndex = 1

        '********** Imposto Date **********
        Dim TempDat1 As New Date
        TempDat1 = UltimoDelMese(Now.Month, Now.Year)
        ' TempDat1 is the last day of the current month. Adding one day gives the first day of the
        ' next month, and going back two years then gives a range of 24 whole months that ends
        ' with the current one. For example, if the month ends on the 30th of month 6, the range
        ' runs from day 1 of month 7 two years earlier to that 30th.
        DateTimeDaDataEstr.DateValue = CDate(Conv(TempDat1.AddDays(1).AddYears(-2), VariantType.Date))
        DateTimeADataEstr.DateValue = CDate(Conv(TempDat1, VariantType.Date))

        ' -----------------
        ' Imposto LinkTable
        ' -----------------
        SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Fornitore")

        ' -----------------
        ' Imposto ComboBox
        ' -----------------
        SetComboBox_Tipofattura(ComboTipoFattura)
        ' Preselects the invoice type from the global invoice setting.
        SetComboBox_Value(ComboTipoFattura, GetGBL_TIPOFATTURA_FATTURA())

        ' -----------------
        ' Imposto ComboBox
        ' -----------------
        SetComboBox_Zona(ComboZona)

        ' -----------------
        ' Imposto ComboBox
        ' -----------------
        SetComboBox_Tipologia(ComboTipologia)

        ' -----------------
        ' Imposto LinkTable
        ' -----------------
        SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz, "")

        ' -----------------
        ' Imposto ComboBox
        ' -----------------
        SetComboBox_TipoArt(ComboTipoArt)

        ' -----------------
        ' Imposto ComboBox
        ' -----------------
        SetComboBox_Famiglia(ComboFamiglia)

        ' -----------------
        ' Imposto ComboBox
        ' -----------------
        SetComboBox_Categoria(ComboCategoria)

        ' Sets the text box up to take an SQL command over the article file. Both FGo and Stat3Liv
        ' pass its TextBase on as an extra filter.
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.ARTI, New FatturaFornitore())

        ' ---------------------
        ' creazione Barra Menu
        ' ---------------------
        CreaBarraMenu()

        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") + ControlChars.NewLine _
                                          + Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If

        ' -----------------------------------------
        ' NON faccio il set ListView in quanto va fatto in pagina in attesa che sia LoadCollectionManager a 
        ' causa del set LinkTable. Ci deve essere quindi nella pagina per gestire il caricamento automatico
        ' -----------------------------------------
        PanelSel.Visibility = System.Windows.Visibility.Visible
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            UC_ListWiew.SetGrigliaInAttesa()
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

    ''' <summary>
    ''' Adds a single menu whose two entries both end in Stat3Liv and differ only in the output mode
    ''' string.
    ''' </summary>
    Sub CreaBarraMenu()
        Dim EndSep As Boolean = True

        Dim NewMenu As MenuItem
        ' ------------------------------------
        ' Analisi generica v3 a 3 livelli
        ' ------------------------------------
        NewMenu = Wpf_SetMenuItem("Statistiche a 3 livelli")
        NewMenu.Items.Add(Wpf_SetMenuItem("Esporta CSV", New RoutedEventHandler(AddressOf Stat3Liv_CSV), "LW_CSV.gif"))
        NewMenu.Items.Add(Wpf_SetMenuItem("Stampa", New RoutedEventHandler(AddressOf Stat3Liv_Stampa), "Print.png"))
        UC_MenuBar.AddMenu(NewMenu)
    End Sub

    Sub Stat3Liv_CSV()
        Stat3Liv("CSV")
    End Sub

    Sub Stat3Liv_Stampa()
        Stat3Liv("STAMPA")
    End Sub

    ''' <summary>
    ''' TipoStat is either CSV or STAMPA. The grouping label picked in ComboBoxTipoEstr is turned
    ''' into the level code passed to Statistiche_3Livelli.
    ''' </summary>
    Sub Stat3Liv(ByVal TipoStat As String)
        Dim strTipoStat As String
        strTipoStat = CStr(ComboBoxTipoEstr.SelectedItem)
        Select Case strTipoStat
            ' For these groupings the translated label itself is passed on unchanged as the level
            ' code.
            Case Traduci("Zona"), Traduci("Tipologia"), Traduci("Tipo Articolo"), Traduci("Famiglia"), Traduci("Categoria")
            Case Traduci("Articolo")
                strTipoStat = "M1"
            Case Traduci("Fornitore")
                strTipoStat = "M2"
            Case Traduci("Mese"), Traduci("Anno")
                strTipoStat = "M1" ' impostazione temporanea 
                ' Mese and Anno start as M1, and answering Yes switches them to M2, while any
                ' other answer keeps M1.
                Select Case Wpf_MessageBox("Si vuole raggruppare per Mese/Cliente/Articolo ?", "", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question)
                    Case System.Windows.Forms.DialogResult.Yes
                        strTipoStat = "M2"
                End Select
            Case Else
                ' Any other value, including an empty selection, stops here without exporting or
                ' printing.
                Messaggio("Esportazione non consentita per questo tipo di Raggruppamento")
                Exit Sub
        End Select

        Dim FileCsv As String
        FileCsv = ""
        ' STAMPA in place of a file name tells the library call to print. Otherwise the save
        ' dialog proposes Statistiche_ plus the level code in the export folder, such as
        ' Statistiche_M2.CSV when grouping by Fornitore.
        If TipoStat = "STAMPA" Then
            FileCsv = "STAMPA"
        Else
            FileCsv = SaveDialog(GetPath_Export() + "\Statistiche_" + strTipoStat + ".CSV", "Inserire il nome del file da creare", GlobalFileType.CSV)
        End If

        ' Nothing runs when the file name is empty.
        If FileCsv <> "" Then
            Cursor = Cursors.Wait
            ' Lets the wait cursor show before the long call runs.
            DoEvents()
            Dim Ris As Boolean = False
            Ris = New FatturaFornitore().Statistiche_3Livelli(FileCsv, DateTimeDaDataEstr.DateValue, DateTimeADataEstr.DateValue, strTipoStat _
                , CStr(Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)) _
                , CStr(Conv(LinkTableArticolo.TxtCod.Text, VariantType.String)) _
                , CStr(Conv(ComboZona.Text, VariantType.String)) _
                , CStr(Conv(ComboTipologia.Text, VariantType.String)) _
                , CStr(Conv(ComboTipoArt.Text, VariantType.String)) _
                , CStr(Conv(ComboFamiglia.Text, VariantType.String)) _
                , CStr(Conv(ComboCategoria.Text, VariantType.String)) _
                , CStr(Conv(SuperTextComandoSQL.TextBase, VariantType.String)) _
                , Me)
            ' Success is reported only when the call returns True, and a False result gives no
            ' message here.
            If Ris Then
                Messaggio("Operazione eseguita correttamente")
            End If
            Cursor = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The two report flags are derived from the report combo text. Standard leaves both False,
    ''' Commerciale sets only PerCommerciale and Ultimi 12 mesi sets only UltimiDodiciMesi. Unlike
    ''' Stat3Liv, this passes the grouping label as it stands, and it also includes the invoice type
    ''' and the quantity check box.
    ''' </summary>
    Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Me.Cursor = Cursors.Wait
        Dim PerCommerciale As Boolean = False
        Dim UltimiDodiciMesi As Boolean = False

        If ComboBoxTipoReport.Text = Traduci("Commerciale") Then
            PerCommerciale = True
        End If

        If ComboBoxTipoReport.Text = Traduci("Ultimi 12 mesi") Then
            UltimiDodiciMesi = True
        End If

        ProcessNumber += 1
        '*****************Lancio la procedura in libreria***************
        Dim Fatt As New LormeTo.FatturaFornitore()

        Fatt.UCWPF_SLV_Statistiche_Acquisti(UC_ListWiew, GetComboBox_Value(ComboTipoFattura) _
            , DateTimeDaDataEstr.DateValue, DateTimeADataEstr.DateValue, CStr(ComboBoxTipoEstr.SelectedItem) _
            , CStr(Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)) _
            , CStr(Conv(LinkTableArticolo.TxtCod.Text, VariantType.String)) _
            , CStr(Conv(ComboZona.Text, VariantType.String)) _
            , CStr(Conv(ComboTipologia.Text, VariantType.String)) _
            , CStr(Conv(ComboTipoArt.Text, VariantType.String)) _
            , CStr(Conv(ComboFamiglia.Text, VariantType.String)) _
            , CStr(Conv(ComboCategoria.Text, VariantType.String)) _
            , CheckPerQta.IsChecked.Value _
            , PerCommerciale, UltimiDodiciMesi _
            , CStr(Conv(SuperTextComandoSQL.TextBase, VariantType.String)) _
            , Me)
        ' Switches the grid from the waiting state set in Loaded to active once the library call
        ' has run.
        UC_ListWiew.SetGrigliaAttiva()

        Me.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Reloads the categories for the chosen family. The category text is saved before the reload
    ''' and written back after it, so the user's category entry is kept.
    ''' </summary>
    Private Sub ComboFamiglia_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboFamiglia.SelectionChanged
        Dim TmpCat As String = CStr(Conv(ComboCategoria.Text, VariantType.String))
        '******Popolo i Combo ****************

        Dim TmpFam As String = ""
        ' When nothing is selected, reading text from SelectedValue throws. The catch leaves
        ' TmpFam empty, so the categories are reloaded with an empty family.
        Try
            TmpFam = CStr(Conv(ComboFamiglia.SelectedValue.text, VariantType.String))
        Catch ex As Exception
            'Nel caso il Combo sia vuoto
        End Try
        SetComboBox_Categoria(ComboCategoria, TmpFam)
        ComboCategoria.Text = TmpCat

    End Sub
End Class
