' Shows a searchable list of alternative article codes per customer/supplier, filtered by a
' customer/supplier code and an article code entered in two link-table inputs. On Loaded the
' window wires the menu bar and list events, fills the filters from any codes passed to the
' constructor, then either loads the grid at once or leaves it waiting. FGo rebuilds ListKey, gets
' the WHERE/ORDER BY text from ComponiSELEZ and has CodiciArticoliClFor fill UC_ListWiew. New and
' open actions both build a key and go through GestioneRecord, which opens ArticleCodesWindow
' modally and reloads only the data set when it returns True.
Imports System.Windows
Imports System.Windows.Controls

Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo

Public Class AlternativeCodesWindow


    ''' <summary>
    ''' Columns passed to every grid load; joined columns are table-qualified while base-table
    ''' columns are not.
    ''' </summary>
    Private SoloCampi() As String = {"MA_CLIFOR", "AN_ANAG.AN_RAGSOC", "MA_CODBASE", "MA_ANAG.MA_DESCRI", "MA_CODALT"}
    Private SoloCampi_Salva() As String
    ''' <summary>
    ''' Filled from the constructor; used to prefill the filters on Loaded and as the key for new
    ''' records, not the current filter text.
    ''' </summary>
    Public iCliFor As String = ""
    Public iCodArt As String = ""
    Private LoadGridWpf_QueryString As String = ""
    Private ListKey As CodiciArticoliClFor_Chiave
    ''' <summary>
    ''' When True, the next FGo shows a message and closes the window instead of loading.
    ''' </summary>
    Private AccessDenied As Boolean = False


    ''' <summary>
    ''' Empty arguments leave the public fields unchanged; the codes reach the text boxes only in
    ''' Loaded, once the link tables are set up, and the selection panel stays hidden until then.
    ''' </summary>
    Public Sub New(Optional ByVal iForceCliFor As String = "", Optional ByVal iForceCodArt As String = "")


        ' Chiamata richiesta dalla finestra di progettazione.
        Me.InitializeComponent()
        If (iForceCliFor <> "") Then iCliFor = iForceCliFor
        If (iForceCodArt <> "") Then iCodArt = iForceCodArt

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub MAGA16_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Codici Alternativi Clienti/Fornitori", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        [Global].VENDOR_SITE_HELP_PAGETOVIEW = "ORDI00"
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Search, Nothing, "")


        ' The menu search passes True for LoadCollectionManager, while the automatic first load
        ' and post-dialog reloads pass False.
        AddHandler UC_MenuBar.FGo, Sub() FGo(True)
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        '--------------------------------------------------------------------------------------------
        ' LISTE LINK
        '--------------------------------------------------------------------------------------------
        GarroNor.ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente/Fornitore", "", True, True, False)
        GarroNor.ALRINO.SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "Ns.Codice Articolo", "", True, True, False)
        ListKey = ListKey.GetKeyDefaultValue()

        If ([Global].GetGBL_MSG_TOOLTIP_SHOW) Then PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", [Global].GlobalLanguage.Corrente, True, True, False)

        ' Set before the first FGo so that an automatic load is already filtered.
        If iCliFor <> "" Then LinkTableCliFor.TxtCod.Text = iCliFor
        If iCodArt <> "" Then LinkTableCodArt.TxtCod.Text = iCodArt

        PanelSel.Visibility = Windows.Visibility.Visible
        '--------------------------------------------------------------------------------------------
        ' LISTA
        '--------------------------------------------------------------------------------------------
        If ([Global].APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True) Then
            FGo(False) ' load the LW
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub


    ''' <summary>
    ''' Each field first takes the filter text, then the row's column; if reading the row throws,
    ''' the filter value is kept. Example: filter "C01", row MA_CLIFOR "C02" gives CliFor "C02".
    ''' </summary>
    Function GetPKCodArt(ByVal DRV As DataRowView) As CodiciArticoliClFor_Chiave
        Dim Key As New CodiciArticoliClFor_Chiave
        Try
            Key.CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
            Key.CliFor = Conv(DRV("MA_CLIFOR"), VariantType.String, "")
        Catch ex As Exception
        End Try
        Try
            Key.CodArt = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
            Key.CodArt = Conv(DRV("MA_CODBASE"), VariantType.String, "")
        Catch ex As Exception
        End Try
        Return Key
    End Function

    Public Sub FNewRecord()

        Dim TmpKey As New CodiciArticoliClFor_Chiave
        TmpKey = TmpKey.GetKeyDefaultValue()
        TmpKey.CliFor = iCliFor
        TmpKey.CodArt = iCodArt

        GestioneRecord(TmpKey, True)

    End Sub

    Public Sub FOpenRecord()

        ' SelectedIndex is -1 with no selection, so only a real row is passed on.
        If (UC_ListWiew.ListView1.SelectedIndex >= 0) Then
            Dim DRV = CType(UC_ListWiew.ListView1.SelectedItem, DataRowView)
            LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If

    End Sub

    Sub LV_Selection_Click(ByVal DRV As DataRowView)

        Dim TmpKey As New CodiciArticoliClFor_Chiave
        TmpKey = GetPKCodArt(DRV)
        GestioneRecord(TmpKey, False)
    End Sub

    ''' <summary>
    ''' Owner keeps the dialog over this window; DialogResult is nullable, so False or Nothing skips
    ''' the reload.
    ''' </summary>
    Sub GestioneRecord(ByVal PK As CodiciArticoliClFor_Chiave, ByVal IsInsert As Boolean)
        Dim fCodArt As New ArticleCodesWindow(PK)
        fCodArt.Owner = Me
        fCodArt.ShowDialog()
        If (fCodArt.DialogResult = True) Then
            ' Reloads only the data set, with the filter rebuilt from the current text boxes.
            Call FGo(False, True) ' reload data...

        End If

    End Sub

    ''' <summary>
    ''' Builds the clause from the text boxes and, as a side effect, copies each non-empty filter
    ''' into ListKey, which FGo resets first.
    ''' </summary>
    Function ComponiSELEZ() As String

        Dim sCampoCodice As String
        Dim strSEL As String

        ' The always-true start lets each filter append with AND. Example: CliFor "C01", no
        ' article gives "WHERE 0 = 0 AND MA_CLIFOR = <C01 via CSQL> ORDER BY MA_CLIFOR,
        ' MA_CODBASE".
        strSEL = "WHERE 0 = 0"

        sCampoCodice = (LinkTableCliFor.TxtCod.Text)
        If (sCampoCodice <> "") Then
            ' The code is passed through CSQL as a string rather than concatenated raw.
            strSEL &= " AND MA_CLIFOR = " & CSQL(sCampoCodice, ConvSQL.Stringa, False)
            ListKey.CliFor = sCampoCodice
        End If

        sCampoCodice = (LinkTableCodArt.TxtCod.Text)
        If (sCampoCodice <> "") Then
            strSEL &= " AND MA_CODBASE = " & CSQL(sCampoCodice, ConvSQL.Stringa, False)
            ListKey.CodArt = sCampoCodice
        End If

        strSEL &= " ORDER BY MA_CLIFOR, MA_CODBASE"

        Return strSEL

    End Function

    ''' <summary>
    ''' ReloadDataSetOnly selects LoadGridWpf_ReloadDataSet, which takes no LoadCollectionManager
    ''' flag; otherwise a full LoadGridWpf uses it.
    ''' </summary>
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        If (AccessDenied = True) Then
            Messaggio("Operazione non consentita", "", True, False, False)
            Me.Close()
            Exit Sub
        End If


        Dim iSEL As String


        ' ----------------------------------------------
        ' ----------------------------------------------
        ' CHIAVE
        ' ----------------------------------------------
        ' ----------------------------------------------
        ListKey = ListKey.GetKeyDefaultValue() ' inizializza

        ' ----------------------------------------------
        ' ----------------------------------------------
        ' ELENCO
        ' ----------------------------------------------
        ' ----------------------------------------------    
        iSEL = ComponiSELEZ()
        If (iSEL = "") Then Exit Sub

        ' A new instance per call, so the query string must be read back from it before this
        ' method ends.
        Dim iDBN As New CodiciArticoliClFor(Nothing, Nothing)


        '---------------------------------------------LISTA----------------------------------------------
        '------------------------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------
        If ReloadDataSetOnly = True Then
            iDBN.LoadGridWpf_ReloadDataSet(UC_ListWiew, iSEL, SoloCampi, Nothing, "")
        Else
            iDBN.LoadGridWpf(UC_ListWiew, iSEL, SoloCampi, LoadCollectionManager, False, Nothing, "")
        End If
        LoadGridWpf_QueryString = iDBN.LoadGridWpf_QueryString  ' cache del risultato azzerato da db.close dentro al load grid...

    End Sub

End Class
