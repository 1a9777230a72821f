Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo.Global
Imports ClsB_Base.DBClass
Imports ClsB_Base.DBFunct
Imports ClsB_BaseUC
Imports GarroNor
Imports System.Windows.Controls
Imports System.Data
Imports LormeTo

Public Class PromotionListWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' These are the columns passed to the grid loaders. LV_Selection_Click needs LS_COD among the
    ''' visible columns to find the promotion code.
    ''' </summary>
    Private SoloCampi() As String = {"LS_COD", "LS_DATAINIZIO", "LS_DATAFINE", "LS_NOTE"}


    ''' <summary>
    ''' The filter described in words ("dal ... al ..., Lotto ...") is rebuilt from scratch on each
    ''' ComponiSELEZ call.
    ''' </summary>
    Private Tipo_Estrazione As String = ""

    Public Dipendente As String = ""
    Public DataIntervento As Date = #1/1/1900#

    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        ' The filter panel stays hidden until Loaded has finished setting it up, and is shown
        ' again further down.
        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub DDT18_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Elenco Promozioni", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)


        VENDOR_SITE_HELP_PAGETOVIEW = "LIST13"


        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")

        ' The lambda makes the Go button do a full load with LoadCollectionManager True, unlike
        ' the calls with False below.
        AddHandler UC_MenuBar.FGo, Sub() FGo(True, False)
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        AddHandler Me.UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        ' The date range defaults to the current year, 1 January to 31 December, built as
        ' day/month/year text.
        DateTimeDaDataDoc.DateValue = Conv("01/01/" & Now.Year.ToString, VariantType.Date, "")
        DateTimeADataDoc.DateValue = Conv("31/12/" & Now.Year.ToString, VariantType.Date, "")

        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", , New Promozioni("", False, Nothing, Nothing))

        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", 98, True, True, False)
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", 98, True, True, False) & vbCrLf & Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", 98, True, True, False)
        End If

        PanelSel.Visibility = Windows.Visibility.Visible

        ' With auto-load off, the grid shows its waiting state until the user presses Go.
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then
            Call FGo(False, False)
        Else
            Me.UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub


    Public Sub FNewRecord()
        Call GestioneRecord("", True)
    End Sub

    Public Sub FOpenRecord()
        ' SelectedIndex is -1 when no row is selected.
        If Me.UC_ListWiew.ListView1.SelectedIndex > -1 Then
            Dim DRV As System.Data.DataRowView
            DRV = Me.UC_ListWiew.ListView1.SelectedItem
            Call LV_Selection_Click(DRV)
        Else
            Call Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If
    End Sub

    Public Sub LV_Selection_Click(ByVal DRV As DataRowView)
        Dim CP As String = ""

        Try
            ' A grid without an LS_COD column throws here. The error is swallowed and CP stays "",
            ' which leads to the message below.
            Try
                CP = Conv(DRV("LS_COD"), VariantType.String, "")
            Catch ex As Exception
            End Try
            If CP = "" Then
                Call Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione", "", True, False, False)
                Exit Sub
            End If
            Call GestioneRecord(CP, False)
        Catch ex As Exception
            Call Messaggio(ex.Message, "", True, False, False)
        End Try

    End Sub

    Public Sub GestioneRecord(ByVal CodPromo As String, ByVal IsInsert As Boolean)
        Dim F As PromotionWindow

        F = New PromotionWindow(CodPromo, IsInsert)
        F.Owner = Me

        ' After a save, only the data set is reloaded; a cancel leaves the grid as it is.
        If F.ShowDialog() Then

            Call FGo(False, True)
        End If
    End Sub


    Public Function ComponiSELEZ(Optional RAGGRUPPA As Boolean = False) As String
        Dim S As String

        ' "0 = 0" lets every later condition start with AND.
        S = "WHERE 0 = 0"

        'DATA INIZIO
        S &= " AND LS_DATAINIZIO BETWEEN " & CSQL(Conv(Me.DateTimeDaDataDoc.DateValue, VariantType.Date, ""), ConvSQL.Data, False)
        ' BETWEEN includes both ends and tests only the start date, so a promotion starting 31/12
        ' is listed while LS_DATAFINE is ignored.
        S &= " AND " & CSQL(Conv(Me.DateTimeADataDoc.DateValue, VariantType.Date, ""), ConvSQL.Data, False)
        Tipo_Estrazione = ""
        Tipo_Estrazione = Tipo_Estrazione + "dal " + Conv(Me.DateTimeDaDataDoc.DateValue, VariantType.String, "")
        Tipo_Estrazione = Tipo_Estrazione + " al " + Conv(Me.DateTimeADataDoc.DateValue, VariantType.String, "")

        'LOTTO
        Dim VA As String

        VA = Me.TxtCodice.Text
        If VA <> "" Then
            ' The typed code becomes the operand of LIKE through CSQL.
            S &= " AND LS_COD LIKE " & CSQL(VA, ConvSQL.Stringa, True)
            Tipo_Estrazione = Tipo_Estrazione + ", Lotto " + Conv(VA, VariantType.String, "")
        End If


        'COMANDO SQL
        VA = Conv(Me.SuperTextComandoSQL.TextBase, VariantType.String, "")
        If VA <> "" Then
            ' The user's SQL text is added as written. The parentheses keep any OR inside it from
            ' escaping the AND chain.
            S &= " AND (" & VA & ")"
        End If

        ' The newest promotions by start date come first.
        S &= " ORDER BY LS_DATAINIZIO DESC"

        Return S
    End Function

    Public Sub FGo( _
                        Optional ByVal LoadCollectionManager As Boolean = True, _
                        Optional ByVal ReloadDataSetOnly As Boolean = False)
        Dim C As Promozioni

        C = New Promozioni()
        Dim selez As String
        selez = ComponiSELEZ()


        ' A reload after a save refreshes only the data set; Loaded and the Go button take the
        ' full LoadGridWpf path.
        If ReloadDataSetOnly Then
            Call C.LoadGridWpf_ReloadDataSet(Me.UC_ListWiew, selez, SoloCampi)
        Else
            Call C.LoadGridWpf(Me.UC_ListWiew, selez, SoloCampi, LoadCollectionManager)
        End If
    End Sub
End Class
