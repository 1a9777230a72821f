' Shows a filtered list of active payment schedule entries in a WPF window. On load the window
' wires the menu bar's go action to FGo, fills the client combo, sets wide default date ranges and
' runs a first full load. FGo asks ComponiSELEZ for a WHERE and ORDER BY clause built from the
' filter controls. It hands that clause and the SoloCampi column list to a Scadenzario instance,
' which fills UC_ListWiew, and rows are then coloured by paid and overdue state.
Imports System.Windows.Media

Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor

Public Class PaymentScheduleWindow
    ''' <summary>
    ''' Columns requested from the grid loader; the last entry comes from QS_SCAD, which supplies
    ''' the W_SCADUTA value that the red row trigger in FGo reads.
    ''' </summary>
    Dim SoloCampi() As String = {
        "SC_CLIFOR",
        "AN_ANAG.AN_RAGSOC",
        "SC_DATASCAD",
        "SC_TIPODOC",
        "SC_NUMDOC",
        "SC_DATADOC",
        "SC_IMPORTO",
        "SC_IMPPAGATO",
        "SC_PAGATO",
        QS_SCAD()}   ' questa query string aggiunge il calcolo del campo W_SCADUTA per indivuare le date gia scadute

    Dim LoadGridWpf_QueryString As String = ""
    Dim bAggiuntoMenu As Boolean = False

    Public NumMovCont As Long = 0
    Public ChiamataDaCont02 As Boolean = False
    Dim ComandoSQL As String = ""

    Dim ListKey As LormeTo.Scadenzario_Chiave   ' variabile di lavoro lista

    Public Par_Clifor As String = ""
    Public Par_Tipo As String = ""
    Public Par_AutoStart As Boolean = False
    '-------------------------------------------

    Public Function QS_SCAD() As String
        Dim Classe As New Scadenzario(Nothing)
        Return Classe.Get_QS_SCADUTA()
    End Function

    Friend WithEvents LabelWarningMod As System.Windows.Forms.Label

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub SCAD12_SH_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Scadenza", True)
        GeaForm.VerificaCodiceIdentificazione()

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard)

        ' Each go request from the menu bar runs the query again through FGo with the current
        ' filter values.
        AddHandler UC_MenuBar.FGo, AddressOf FGo

        Gea.SetComboBox_CliFor(ComboCli)
        Gea.SetComboBox_CliFor_ControllaDirittiStakeholder_AlriNoDeskTop(ComboCli)    ' includo i filtri sui diritti !!!

        CheckBoxScadenzeAperte.IsChecked = True

        ' Imposto i Filtro sulla data
        DateTimePicker_DaDataScad.DateValue = Conv("01/01/2000", VariantType.Date)      ' "01/01/2000"
        ' These defaults fall in the years 2000 and 2100, which ComponiSELEZ treats as meaning no
        ' date filter.
        DateTimePicker_ADataScad.DateValue = Conv("31/12/2100", VariantType.Date)
        DateTimeDaDataFat.DateValue = Conv("01/01/2000", VariantType.Date)      ' "01/01/2000"
        DateTimeADataFat.DateValue = Conv("31/12/2100", VariantType.Date)
        UC_ListWiew.Visibility = Windows.Visibility.Hidden

        ' The first load passes ReloadDataSetOnly as False, so the grid is fully built and the row
        ' colour triggers are added.
        FGo(False, False)
    End Sub

    Public Function ComponiSELEZ() As String
        ' Starting with the always-true 0 = 0 lets every later condition be appended with AND,
        ' whether or not any optional filter applies.
        Dim STR_Query As String = "WHERE 0 = 0"
        Dim CLIFOR As String = ""
        ' With no client selected, reading SelectedItem.Value throws and the error is swallowed,
        ' leaving CLIFOR empty so no client condition is added.
        Try
            CLIFOR = Conv(ComboCli.SelectedItem.Value, VariantType.String)
        Catch ex As Exception

        End Try
        If CLIFOR <> "" Then
            STR_Query += " AND SC_CLIFOR = " & CSQL(CLIFOR, ConvSQL.Stringa)
        End If
        STR_Query += " AND SC_TIPO = " & CSQL(GEA_TipoScadenze.Attive, ConvSQL.YesOnlyNumbers)
        Dim iDaSC_DATASCAD As Date = Conv(DateTimePicker_DaDataScad.DateValue, VariantType.Date)
        Dim iASC_DATASCAD As Date = Conv(DateTimePicker_ADataScad.DateValue, VariantType.Date)
        ' The range is added when either bound leaves the defaults: from 15/03/2005 to 31/12/2100
        ' gives 2005 > 2000, so BETWEEN those two dates is appended; with both defaults neither
        ' test holds.
        If iDaSC_DATASCAD.Year > 2000 Or iASC_DATASCAD.Year < 2100 Then
            STR_Query = STR_Query & " AND SC_DATASCAD BETWEEN " & CSQL(iDaSC_DATASCAD, ConvSQL.Data)
            STR_Query = STR_Query & " AND " & CSQL(iASC_DATASCAD, ConvSQL.Data)
        End If

        Dim iDaSC_DATADOC As Date = Conv(DateTimeDaDataFat.DateValue, VariantType.Date)
        Dim iASC_DATADOC As Date = Conv(DateTimeADataFat.DateValue, VariantType.Date)
        ' Same rule as above, applied to the document date range.
        If iDaSC_DATADOC.Year > 2000 Or iASC_DATADOC.Year < 2100 Then
            STR_Query = STR_Query & " AND SC_DATADOC BETWEEN " & CSQL(iDaSC_DATADOC, ConvSQL.Data)
            STR_Query = STR_Query & " AND " & CSQL(iASC_DATADOC, ConvSQL.Data)
        End If

        ' Open entries are those not flagged as paid whose paid amount still differs from the
        ' total.
        If CheckBoxScadenzeAperte.IsChecked Then
            STR_Query = STR_Query & " AND ((SC_IMPPAGATO <> SC_IMPORTO) AND (SC_PAGATO = " & CSQL(False, ConvSQL.YesBoolean) & "))"
        End If


        ' The ordering is appended last so that it follows every WHERE condition.
        STR_Query = STR_Query & " ORDER BY SC_DATASCAD"
        Return STR_Query
    End Function

    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Dim Classe As New Scadenzario(Nothing)
        '-- Gestione della stringa di selezione
        Dim STR_Query As String = ComponiSELEZ()
        ' A dataset-only reload refreshes the rows without rebuilding the grid or adding the
        ' colour triggers a second time.
        If ReloadDataSetOnly Then

            Classe.LoadGridWpf_ReloadDataSet(UC_ListWiew, STR_Query, SoloCampi)
        Else
            Classe.LoadGridWpf(UC_ListWiew, STR_Query, SoloCampi)
            '-- Impostazione della colorazione delle righe
            UC_ListWiew.AddRowDataTrigger("SC_PAGATO", "True", Colors.Green, Nothing, False, True)
            ' Overdue rows turn red; this match uses DBFunct.ConvertSQLBoolean(True) rather than
            ' the literal "True" used for SC_PAGATO.
            UC_ListWiew.AddRowDataTrigger("W_SCADUTA", DBFunct.ConvertSQLBoolean(True), Colors.Red, Nothing, True, True)
        End If
    End Sub


End Class
