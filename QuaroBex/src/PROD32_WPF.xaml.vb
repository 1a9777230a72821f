Imports System.Data
Imports ClsB_Base
Imports ClsB_Base.DBClass
Imports ClsB_Base.Form
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Global
Imports LormeTo
Imports ClsB_BaseUC
Imports ClsB_Base.HelpPrg
Imports GarroNor
Imports System.Windows
Imports System.Windows.Input


''' <summary>
''' Logica di interazione per PROD32_WPF.xaml
''' </summary>
Public Class SupplierOrderStatusWindow
    ''' <summary>
    ''' Counts the searches run since the window was opened: FGo adds one on each run and the Closed
    ''' handler sets it back to 0.
    ''' </summary>
    Public ProcessNumber As Integer = 0


    ''' <summary>
    ''' Resets the search counter to 0 when the window closes.
    ''' </summary>
    Private Sub PROD32_WPF_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ProcessNumber = 0
    End Sub

    ''' <summary>
    ''' Sets the window title and wires the menu and list events. It configures the supplier and
    ''' article lookups, fills the project combo and sets default filters. It hides the result list
    ''' until the first search, then warns that the function is obsolete.
    ''' </summary>
    Private Sub PROD32_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Stato Avanzamento Ordini Fornitore", True)
        GeaForm.VerificaCodiceIdentificazione(False)

        '-----------------------------------------------------
        'Menu
        '-----------------------------------------------------
        UC_MenuBar.SetControl()

        ' The menu's go command runs FGo, which builds the filter and fills the list.
        AddHandler UC_MenuBar.FGo, AddressOf FGo

        ' Clicking a result row opens that order through SelezionaRiga.
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Fornitore", "", True, True, False)
        ALRINO.SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "", "", True, True, False)

        '-----------------------------------------------------
        'Carica le combo
        '----------------------------------------------------- 
        Gea.SetComboBox_Progetto(ComboProgetto)

        '-----------------------------------------------------
        'DEFAULTVALUE
        '-----------------------------------------------------
        DateTimeDaDataOrdine.DateValue = Conv("01/01/" & Year(Now) - 1, VariantType.Date)
        ' By default the order date covers 1 January of the previous year through the last day of
        ' the current month. In year Y, for example, it runs from 01/01 of Y-1 to the month end of
        ' Y.
        DateTimeADataOrdine.DateValue = Conv(UltimoDelMese(Month(Now), Year(Now)), VariantType.Date)
        DateTimeDaDataRichConsegna.DateValue = Conv("01/01/" & Year(Now) - 1, VariantType.Date)
        DateTimeaDataRichConsegna.DateValue = Conv(UltimoDelMese(Month(Now), Year(Now)), VariantType.Date)
        ' These wide bounds mean "no delivery-date filter": ComponiSELEZ skips the
        ' DO_DATA_EVASIONE clause while the years stay at 2000 and 2100.
        DateTimeDaDataConsegna.DateValue = Conv("01/01/2000", VariantType.Date)
        DateTimeaDataConsegna.DateValue = Conv("31/12/2100", VariantType.Date)
        ' With this default, only orders not yet fulfilled are searched.
        RBEvasiNonEvasi.IsChecked = True


        '-----------------------------------------------------
        'FCOMANDO SQL
        '-----------------------------------------------------
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, , , New OrdineClienti)

        '-----------------------------------------------
        'NASCONDO LISTWIEW
        '-----------------------------------------------
        UC_ListWiew.Visibility = System.Windows.Visibility.Collapsed

        ' The warning appears only after setup, so the window stays fully usable.
        Messaggio("Questa funzione è obsoleta. Usare 'Piano di Produzione'")

    End Sub

    ''' <summary>
    ''' Passes the clicked row to SelezionaRiga.
    ''' </summary>
    Public Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)
        SelezionaRiga(DRV)
    End Sub

    ''' <summary>
    ''' Builds the WHERE and ORDER BY text for the search. "WHERE 0 = 0" lets every optional clause
    ''' start with AND. Each text or combo filter is added only when it is not empty.
    ''' </summary>
    Public Function ComponiSELEZ() As String
        '-----------------------------------------------------
        '----SELEZIONE DI BASE CHE RIDUCE IL DATASET
        '-----------------------------------------------------
        ComponiSELEZ = "WHERE 0 = 0"
        '-----------------------------------------------------

        ComponiSELEZ = ComponiSELEZ & " AND TO_TIPO = " & CSQL(Gea.GBL_TIPOORDINE_ORDFOR, ConvSQL.Text)

        Dim Stringa As String

        '-----------------------------------------------------
        '----ARTICOLI 
        '-----------------------------------------------------
        Stringa = LinkTableCodArt.TxtCod.Text
        ' An empty article code adds no article condition.
        If Stringa <> "" Then ComponiSELEZ = ComponiSELEZ & " AND DO_ART = " & CSQL(Stringa, ConvSQL.Text)

        '-----------------------------------------------------
        '----CLIENTI E FORNITORI
        '-----------------------------------------------------
        Stringa = LinkTableCliFor.TxtCod.Text
        If Stringa <> "" Then ComponiSELEZ = ComponiSELEZ & " AND TO_CLIFAT = " & CSQL(Stringa, ConvSQL.Text)

        'PROGETTO
        Stringa = GetComboBox_Value(ComboProgetto)
        If Stringa <> "" Then ComponiSELEZ = ComponiSELEZ & " AND TO_PROGETTO = " & CSQL(Stringa, ConvSQL.Text)

        '-----------------------------------------------------
        '----DOCUMENTI
        '-----------------------------------------------------
        Stringa = TxtNOrdine.Text
        If Stringa <> "" Then ComponiSELEZ = ComponiSELEZ & " AND TO_NUMERO_ES = " & CSQL(Stringa, ConvSQL.Stringa)
        Stringa = TxtVsRif.Text
        If Stringa <> "" Then ComponiSELEZ = ComponiSELEZ & " AND TO_VSRIF = " & CSQL(Stringa, ConvSQL.Text)

        '-----------------------------------------------------
        '----DATE
        '-----------------------------------------------------
        ComponiSELEZ = ComponiSELEZ & " AND TO_DATAORD BETWEEN " & CSQL(Conv(DateTimeDaDataOrdine.DateValue, VariantType.Date), ConvSQL.Data)
        ' Adding 23 hours moves the upper bound from midnight to 23:00 of the chosen day. Rows
        ' with a time part on that day can then fall inside BETWEEN.
        ComponiSELEZ = ComponiSELEZ & " AND " & CSQL(Conv(DateTimeADataOrdine.DateValue.AddHours(23), VariantType.Date), ConvSQL.Data)
        ComponiSELEZ = ComponiSELEZ & " AND DO_DATAPCONS BETWEEN " & CSQL(Conv(DateTimeDaDataRichConsegna.DateValue, VariantType.Date), ConvSQL.Data)
        ComponiSELEZ = ComponiSELEZ & " AND " & CSQL(Conv(DateTimeaDataRichConsegna.DateValue.AddHours(23), VariantType.Date), ConvSQL.Data)

        ' The delivery range is applied only if the from-year is after 2000 or the to-year is
        ' before 2100. With the defaults 2000 and 2100, both tests are false and no clause is
        ' added.
        If DateTimeDaDataConsegna.DateValue.Year > 2000 Or DateTimeaDataConsegna.DateValue.Year < 2100 Then
            '  SE C'E LA DATA
            ComponiSELEZ = ComponiSELEZ & " AND DO_DATA_EVASIONE BETWEEN " & CSQL(Conv(DateTimeDaDataConsegna.DateValue, VariantType.Date), ConvSQL.Data)
            ComponiSELEZ = ComponiSELEZ & " AND " & CSQL(Conv(DateTimeaDataConsegna.DateValue.AddHours(23), VariantType.Date), ConvSQL.Data)
        End If

        '-----------------------------------------------------
        '----EVASO
        '-----------------------------------------------------
        If RBEvasiEvasi.IsChecked Then
            ' Fulfilled orders only.
            ComponiSELEZ = ComponiSELEZ & " AND TO_EVASO = " & CSQL(True, ConvSQL.Boolean)
        End If
        ' If neither of these two options is checked, no TO_EVASO condition is added, so both
        ' states are returned.
        If RBEvasiNonEvasi.IsChecked Then
            ComponiSELEZ = ComponiSELEZ & " AND TO_EVASO = " & CSQL(False, ConvSQL.Boolean)
        End If

        '-----------------------------------------------------
        '----
        '-----------------------------------------------------
        Stringa = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        ' Free SQL typed in the command box is wrapped in parentheses and ANDed with the other
        ' conditions.
        If Stringa <> "" Then ComponiSELEZ = ComponiSELEZ & " AND (" & Stringa & ")"


        ' Newest orders come first.
        ComponiSELEZ = ComponiSELEZ & " ORDER BY TO_DATAORD DESC"
    End Function

    ''' <summary>
    ''' Shows a wait cursor and bumps the search counter. It then hands the filter, the article and
    ''' supplier codes and this window to OrdineClienti, which fills UC_ListWiew. Afterwards it
    ''' restores the cursor and makes the list visible.
    ''' </summary>
    Public Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)

        Me.Cursor = Cursors.Wait()
        ProcessNumber = ProcessNumber + 1

        Dim Ordine As New OrdineClienti
        Ordine.UCWPF_SLV_StatoAvanzamentoOrdini(Me.ComponiSELEZ, UC_ListWiew, Nothing, LinkTableCodArt.TxtCod.Text, LinkTableCliFor.TxtCod.Text, Me)

        Me.Cursor = Nothing
        UC_ListWiew.Visibility = Windows.Visibility.Visible

    End Sub

    ''' <summary>
    ''' Reads the row's PK column. Any error while reading leaves the key empty, and then nothing is
    ''' opened.
    ''' </summary>
    Private Sub SelezionaRiga(ByVal DRV As System.Data.DataRowView)
        Dim Chiave_Ordine As String = ""
        Try
            Chiave_Ordine = Conv(DRV("PK"), VariantType.String)
        Catch ex As Exception
        End Try
        If Chiave_Ordine <> "" Then
            ' Opens the order management form for that key with mode "P".
            ALRINO.FormGestioneOrdiniCliente(CLng(Chiave_Ordine), "P")
        End If
    End Sub


End Class
''' <summary>
''' Groups the numeric and code fields that together identify a stock record.
''' </summary>
Public Structure Scorte_Chiave
    Public NumInt As Long
    Public CodArt As String
    Public Var As String
    Public CliFor As String
    Public NumIntCli As Long
    ''' <summary>
    ''' Returns a new key with zeros and empty strings rather than Nothing. The instance it is
    ''' called on is left untouched.
    ''' </summary>
    Public Function GetKeyDefaultValue() As Scorte_Chiave
        '-----------------------------------------------
        'RITORNA VALORI DI DEFAULT "PULITI"
        '-----------------------------------------------
        Dim R As Scorte_Chiave
        R.NumInt = 0
        R.CodArt = ""
        R.Var = ""
        R.CliFor = ""
        R.NumIntCli = 0
        GetKeyDefaultValue = R
    End Function

End Structure
