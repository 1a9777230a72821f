Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports LormeTo
Imports GarroNor.GeaForm
Imports GarroNor.ALRINO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports ClsB_BaseUC
Imports ClsB_Base.DBClass


Partial Public Class QuotazioniListWindow

    ''' <summary>
    ''' Column names passed to both grid loaders in FGo, limiting which fields the list loads;
    ''' LV_Selection_Click reads TA_DESCRI and TA_DATA back from the selected row.
    ''' </summary>
    Private SoloCampi() As String = {"TA_DESCRI", "TA_DATA", "TA_QUOTAZIONE"}
    ''' <summary>
    ''' When set before the window loads, the Loaded handler copies it into the material filter box,
    ''' so the first search is already limited to that code.
    ''' </summary>
    Public ForceCodArt As String = ""
    ''' <summary>
    ''' Rebuilt by ComponiSELEZ on every search as a readable summary of the active filters, such as
    ''' "dal &lt;start&gt; al &lt;end&gt;, Materia Prima &lt;code&gt;".
    ''' </summary>
    Private Tipo_Estrazione As String = ""
    Public Dipendente As String = ""
    Public DataIntervento As Date = #1/1/1900#

    ''' <summary>
    ''' Menu-bar controls and the filter panel stay hidden until Loaded has wired the handlers and
    ''' set the defaults; Loaded then shows the panel again.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub DDT18_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        'Setto la Window
        SetWindow(Me, "Elenco Quotazioni", True, True)
        'Verifico che il Codice Identificazione Installazione non sia obbligatorio
        VerificaCodiceIdentificazione(False)

        VENDOR_SITE_HELP_PAGETOVIEW = "LIST14"


        'Setto la MenuBar
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")

        'Abilito gli eventi provenienti dal controllo MenuBar
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        ' New, Open and row-selection events all end in GestioneRecord, which opens the editor
        ' window.
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        SetLinkTables(LinkTableArt, GEA_SetLinkTable.Magaz, "Materia Prima", "", True, True, False)

        ' The default range covers the current calendar year, from 1 January to 31 December, built
        ' from day-first strings.
        DateTimeDaDataQuota.DateValue = CDate(Conv("01/01/" & Now.Year.ToString, VariantType.Date, ""))
        DateTimeADataQuota.DateValue = CDate(Conv("31/12/" & Now.Year.ToString, VariantType.Date, ""))

        ' Any error while pre-filling the material code is swallowed, so the window still opens.
        Try
            If ForceCodArt <> "" Then
                LinkTableArt.TxtCod.Text = ForceCodArt
            End If
        Catch ex As Exception

        End Try
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.PREINT_MOD_RIGHE, New Quotazioni("", #1/1/2000#))

        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.E_GB, True, True, False)
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", GlobalLanguage.E_GB, True, True, False) & Chr(13) & Chr(10) & _
                    Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", GlobalLanguage.E_GB, True, True, False)
        End If

        PanelSel.Visibility = Windows.Visibility.Visible
        ' Either the grid loads at once with the default filters, as a full load without the
        ' collection manager, or it waits until the user starts the search from the menu bar.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            FGo(False, False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If


    End Sub

    ''' <summary>
    ''' A new quotation starts with an empty code and today's date, in insert mode.
    ''' </summary>
    Public Sub FNewRecord()
        GestioneRecord("", Now.Date, True)
    End Sub

    Public Sub FOpenRecord()
        ' An index of -1 means no row is selected, so the user is asked to pick one.
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim Riga As DataRowView = DirectCast(UC_ListWiew.ListView1.SelectedItem, DataRowView)
            LV_Selection_Click(Riga)
        Else
            Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If
    End Sub

    Public Sub LV_Selection_Click(ByVal DRV As DataRowView)

        Dim CodQuota As String = ""
        Dim DataQuota As Date = Now.Date

        ' Any failure while reading the row or opening the editor is swallowed silently.
        Try
            Try
                CodQuota = Conv(DRV("TA_DESCRI"), VariantType.String, "")
                DataQuota = Conv(DRV("TA_DATA"), VariantType.String, "")
            Catch ex As Exception

            End Try
            ' The code stays empty when TA_DESCRI can't be read from the row, for example when
            ' that column is not among the displayed values.
            If CodQuota = "" Then
                Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione", "", True, False, False)
                Exit Sub
            End If

            GestioneRecord(CodQuota, DataQuota, False)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Opens the editor modally, owned by this window; only when ShowDialog returns True is the
    ''' grid refreshed by reloading just its data set.
    ''' </summary>
    Public Sub GestioneRecord(ByVal CodQuota As String, ByVal DataQuota As Date, ByVal IsInsert As Boolean)
        Dim FSchedeReclami_Wpf As New QuotationWindow(CodQuota, DataQuota, IsInsert)
        FSchedeReclami_Wpf.Owner = Me
        If FSchedeReclami_Wpf.ShowDialog Then
            FGo(False, True)
        End If
    End Sub

    Function ComponiSELEZ() As String

        Dim strCmdSQL As String

        ' "WHERE 0 = 0" is always true, so each later condition can simply be appended with " AND
        ' ".
        strCmdSQL = "WHERE 0 = 0"
#Disable Warning BC42016 ' Conversione implicita da 'Object' a 'String'.
        ' This BETWEEN is completed by the next append, which adds " AND " and the upper date,
        ' giving "TA_DATA BETWEEN <from> AND <to>".
        strCmdSQL = strCmdSQL & " AND TA_DATA BETWEEN " & CSQL(Conv(DateTimeDaDataQuota.DateValue, VariantType.Date, ""), ConvSQL.Data, False)
#Enable Warning BC42016 ' Conversione implicita da 'Object' a 'String'.
        strCmdSQL = strCmdSQL & " AND " & CSQL(Conv(DateTimeADataQuota.DateValue, Microsoft.VisualBasic.VariantType.Date, ""), ConvSQL.Data, False)
        'Tracciato
        Tipo_Estrazione = ""
        Tipo_Estrazione += "dal " + Conv(DateTimeDaDataQuota.DateValue, VariantType.String, "")
        Tipo_Estrazione += " al " + Conv(DateTimeADataQuota.DateValue, VariantType.String, "")

        Dim Conv1 As String = Conv(LinkTableArt.TxtCod.Text, VariantType.String, "")
        If Conv1 <> "" Then
            ' The material filter is applied only when a code was typed or picked.
            strCmdSQL = strCmdSQL & " AND TA_DESCRI LIKE " & CSQL(Conv1, ConvSQL.Text, True)
            Tipo_Estrazione = Tipo_Estrazione + ", Materia Prima " + Conv(Conv1, VariantType.String, "")
        End If

        Conv1 = Conv(SuperTextComandoSQL.TextBase, VariantType.String, "")
        If Conv1 <> "" Then
            ' Free text from the SQL box is wrapped in parentheses, so any OR inside it can't
            ' escape the date and material conditions.
            strCmdSQL = strCmdSQL & " AND (" & Conv1 & ")"
        End If

        ' Rows are sorted by code, and within each code the newest date comes first.
        strCmdSQL &= " ORDER BY TA_DESCRI, TA_DATA DESC"

        ComponiSELEZ = strCmdSQL
    End Function

    Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        'Se deve ricaricare solo l'OBJECTSET e la GRIGLIA
        'faccio la selezione delle righe e carico l'objectset (collectionm) poi ricollego i 2 OBJECTSET alla griglia
        'iif NON deve ricaricare solo l'OBJECTSET e la GRIGLIA
        'carico l'objectset (collectionm), carico la griglia (itemsource) e il database

        Dim o As New Quotazioni()

        'Compongo la SELEZIONE da dare al Database
        Dim CmdSql As String = ComponiSELEZ()

        'Elenco Quotazioni
        If ReloadDataSetOnly Then
            ' This only refreshes the data behind the existing grid; the other branch reloads the
            ' grid fully and passes LoadCollectionManager through.
            o.LoadGridWpf_ReloadDataSet(UC_ListWiew, CmdSql, SoloCampi)
        Else
            o.LoadGridWpf(UC_ListWiew, CmdSql, SoloCampi, LoadCollectionManager)
        End If

    End Sub

End Class
