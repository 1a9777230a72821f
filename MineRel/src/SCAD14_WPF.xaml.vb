' The window filters schedule rows by effective date (SC_DATAEFFPAG), document date, counterparty,
' bank account and mode, and shows the resulting cash flow in UC_ListWiew. On load it sets the
' default filter values and wires the menu bar's FGo event to FGo and the list's Selection_Click
' event to LV_Selection_Click. FGo gets a WHERE/ORDER BY string from ComponiSELEZ and passes it,
' with the start date and opening balance, to Scadenzario.CashFlow_Wpf. Clicking a row rebuilds
' that row's key with GetPKScad and opens it through FormGestioneScadenza.
Imports System.Windows
Imports ClsB_Base
Imports LormeTo
Imports ClsB_BaseUC
Imports ClsB_BaseUC.UCWPF_Logic
Imports ClsB_Base.Form
Imports GarroNor
Imports GarroNor.ALRINO

Public Class CashFlowWindow

    Private SoloCampi() As String = {"SC_CLIFOR", "AN_ANAG.AN_RAGSOC", "SC_DATASCAD", "SC_TIPODOC", "SC_NUMDOC", "SC_DATADOC", "SC_MODALITA", "SC_IMPORTO", "SC_IMPPAGATO", "SC_NOTE", "SC_DESCRIPAGAM", "SC_CONTOCORRENTE", "TA_CONTOCORRENTE.TA_BANCA", "SC_COMMISSIONI"}

    Private LoadGridWpf_QueryString As String = ""
    Private bAggiuntoMenu As Boolean = False
    Public NumMovCont As Long = 0
    Public ChiamataDaCont02 As Boolean = False

    Private ComandoSQL As String = ""
    ''' <summary>
    ''' ComponiSELEZ writes CliFor here when a counterparty filter is set; LV_Selection_Click
    ''' declares its own local key with the same name.
    ''' </summary>
    Dim ListKey As Scadenzario_Chiave

    Public Par_Clifor As String = ""
    Public Par_Tipo As String = ""

    Friend WithEvents LabelWarningMod As System.Windows.Forms.Label
    Public Par_AutoStart As Boolean = False


    Private Sub SCAD14_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        GlobalF35.SetWindow(Me, "Flusso di Cassa", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        AddHandler UC_MenuBar.FGo, AddressOf FGo

        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        Gea.SetComboBox_ContoCorrente(ComboContoCorrente)

        DateTimePicker_DaDataScad.DateValue = Now.Date
        ' The default payment window runs from today to one month ahead.
        DateTimePicker_ADataScad.DateValue = Now.Date.AddMonths(1)

        RBSaldoAdOggi.IsChecked = True
        TxtSaldoIniziale.Text = 0

        Gea.SetComboBox_Modalita(ComboModalita)

        ' The document-date bounds sit exactly at the years ComponiSELEZ tests, so by default the
        ' window adds no SC_DATADOC clause.
        DateTimeDaDataFat.DateValue = Conv("01/01/2000", VariantType.Date, "")
        DateTimeADataFat.DateValue = Conv("31/12/2100", VariantType.Date, "")

        SetLinkTables(LinkTableForn, GEA_SetLinkTable.Anag, "Anagrafica Debitore/Creditore", "", True, True, False)

        ' A caller can set Par_Clifor before the window loads to preset the counterparty filter.
        If Par_Clifor <> "" Then
            LinkTableForn.TxtCod.Text = Par_Clifor
        End If


        UC_ListWiew.Visibility = Visibility.Hidden

        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.LinguaCorrente, True, True, False)

        End If

    End Sub

    ''' <summary>
    ''' Builds the row's key from its columns; IsATTIVA true gives Attive, and anything else gives
    ''' Passive.
    ''' </summary>
    Public Function GetPKScad(DRV As System.Data.DataRowView) As Scadenzario_Chiave

        If Conv(DRV("IsATTIVA"), VariantType.Boolean, "") Then
            GetPKScad.Tipo = GEA_TipoScadenze.Attive
        Else
            GetPKScad.Tipo = GEA_TipoScadenze.Passive
        End If

        GetPKScad.CliFor = Conv(DRV("CliFor"), VariantType.String, "")

        GetPKScad.DataScad = Conv(DRV("DataScad"), VariantType.Date, "")

        GetPKScad.TipoDoc = Conv(DRV("TIPODOC"), VariantType.String, "")
        GetPKScad.NumDoc = Conv(DRV("NUMDOC"), VariantType.Long, "")
        GetPKScad.DataDoc = Conv(DRV("DATADOC"), VariantType.Date, "")


    End Function

    Public Sub LV_Selection_Click(DRV As System.Data.DataRowView)

        ' Check the selected item

        Dim ListKey As New Scadenzario_Chiave

        ListKey = GetPKScad(DRV)

        GestioneRecord(ListKey, False)

    End Sub

    Public Sub GestioneRecord(PK As Scadenzario_Chiave, ByVal IsInsert As Boolean)
        FormGestioneScadenza(PK)
    End Sub


    Public Function ComponiSELEZ() As String


        ' "0 = 0" lets every later filter be appended with a uniform " AND ...".
        ComponiSELEZ = "WHERE 0 = 0"

        Dim DDAttuale As Date = Conv(DateTimePicker_DaDataScad.DateValue, VariantType.Date, "")
        ' With the 1 January option, the range starts at the start of the from-date's year, e.g.
        ' 15/03/2024 becomes 01/01/2024.
        If RBSaldoA1Gen.IsChecked Then
            DDAttuale = Conv("01/01/" & CStr(DDAttuale.Year), VariantType.Date, "")
        End If
        Dim DAAttuale As Date = Conv(DateTimePicker_ADataScad.DateValue, VariantType.Date, "")
        ' The clause is skipped only if both ends are at the bounds, e.g. from 2000 and to 2100; a
        ' from-date in 2024 alone is enough to add it.
        If DDAttuale.Year > 2000 Or DAAttuale.Year < 2100 Then
            ComponiSELEZ = ComponiSELEZ & " AND SC_DATAEFFPAG BETWEEN " & DBFunct.CSQL(DDAttuale, ConvSQL.Data, False) & " AND " & DBFunct.CSQL(DAAttuale, ConvSQL.Data, False)
        End If

        Dim DDDoc As Date = Conv(DateTimeDaDataFat.DateValue, VariantType.Date, "")
        Dim DADoc As Date = Conv(DateTimeADataFat.DateValue, VariantType.Date, "")
        ' With the defaults 01/01/2000 and 31/12/2100, 2000 > 2000 and 2100 < 2100 are both false,
        ' so no clause is added.
        If DDDoc.Year > 2000 Or DADoc.Year < 2100 Then
            ComponiSELEZ = ComponiSELEZ & " AND SC_DATADOC BETWEEN " & DBFunct.CSQL(DDDoc, ConvSQL.Data, False) & " AND " & DBFunct.CSQL(DADoc, ConvSQL.Data, False)
        End If

        Dim intStr As String = LinkTableForn.TxtCod.Text
        If intStr <> "" Then
            ComponiSELEZ = ComponiSELEZ & " AND SC_CLIFOR = " & DBFunct.CSQL(intStr, ConvSQL.Stringa, False)
            ListKey.CliFor = intStr
        End If

        intStr = GetComboBox_Value(ComboContoCorrente, True)
        If intStr <> "" Then
            ComponiSELEZ = ComponiSELEZ & " AND SC_CONTOCORRENTE = " & DBFunct.CSQL(intStr, ConvSQL.Stringa, False)
        End If

        intStr = ComboModalita.Text
        If intStr <> "" Then
            ' Only the first two characters of the shown mode text are used as the code, e.g. "AB
            ' xyz" gives "AB".
            intStr = Mid(intStr, 1, 2)
            ComponiSELEZ = ComponiSELEZ & " AND SC_MODALITA = " & DBFunct.CSQL(intStr, ConvSQL.Stringa, False)
        End If

        ' Rows come back in effective-date order, the order the running balance needs.
        ComponiSELEZ = ComponiSELEZ & " ORDER BY SC_DATAEFFPAG"


    End Function

    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        Dim mySCAD As Scadenzario = New Scadenzario(Nothing, Nothing)
        Dim sSQL As String = ComponiSELEZ()
        ' The balance date passed is the raw from-date even when the 1 January option widened the
        ' SQL range; the opening balance text is converted to Double.
        mySCAD.CashFlow_Wpf(UC_ListWiew, sSQL, Conv(DateTimePicker_DaDataScad.DateValue, VariantType.Date, ""), Conv(TxtSaldoIniziale.Text, VariantType.Double, ""))

    End Sub

    ''' <summary>
    ''' Keeps the two balance option captions in step with the from-date, e.g. 15/03/2024 shows
    ''' "01/01/2024" and that date.
    ''' </summary>
    Private Sub DateTimePicker_DaDataScad_DateChanged(ByVal DateValue As Date) Handles DateTimePicker_DaDataScad.DateChanged
        Dim DaData As Date = Conv(DateTimePicker_DaDataScad.DateValue, VariantType.Date, "").Date
        Dim DataSaldo1 As Date = Conv("01/01/" & CStr(DaData.Year), VariantType.Date, "")
        RBSaldoA1Gen.Content = Conv(DataSaldo1, VariantType.String, "")
        RBSaldoAdOggi.Content = Conv(DaData, VariantType.String, "")
    End Sub

End Class
