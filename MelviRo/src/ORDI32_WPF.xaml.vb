Imports System.Windows.Threading
Imports System.Windows.Input
Imports ClsB_Base
Imports LormeTo
Imports ClsB_BaseUC.UCWPF_MenuBar
Imports ClsB_BaseUC
Imports LormeTo.Gea
Imports GarroNor
Imports System.Windows.Controls

Partial Public Class OrderStatusWindow
    ''' <summary>
    ''' Shows the progress status of orders in a WPF window, either active orders ("A"), passive
    ''' orders ("P") or both. The Loaded handler fills the filter controls and default dates, and
    ''' wires the menu bar's Go event to RefreshOrders. RefreshOrders builds a WHERE clause with
    ''' ComponiSELEZ and passes it to OrdineClienti, which fills UC_ListWiew. Clicking a row opens
    ''' order management for that row's PK. AttiviPassivi is shared state: it drives the title, the
    ''' order-type combo, the filter and the mode in which a row is opened.
    ''' </summary>
    Private AttiviPassivi As String = ""
    Public ProcessNumber As Integer = 0

    ''' <summary>
    ''' Only "A" or "P" is kept. Any other value leaves AttiviPassivi empty, which later means a
    ''' plain title and no active/passive restriction.
    ''' </summary>
    Public Sub New(ByVal iAttiviPassivi As String)
        Select Case iAttiviPassivi
            Case "A", "P"
                Me.AttiviPassivi = iAttiviPassivi
            Case Else
        End Select

        ' Chiamata richiesta da progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        Me.UC_MenuBar.Loading_HideControls()
        ' The filter panel stays hidden until the Loaded handler has finished filling it, and
        ' becomes visible at the end of that handler.
        Me.PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub ORDI32_WPF_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' ProcessNumber counts refreshes during the window's life and goes back to zero when the
        ' window closes.
        Me.ProcessNumber = 0
    End Sub

    ''' <summary>
    ''' For example, "P" gives "Stato Avanzamento Ordini PASSIVI", while an empty mode gives only
    ''' the base text.
    ''' </summary>
    Public Function GetWindowTitle() As String
        Dim s As String = "Stato Avanzamento Ordini"
        Select Case Me.AttiviPassivi
            Case "A"
                s += " ATTIVI"
            Case "P"
                s += " PASSIVI"
        End Select
        Return s
    End Function

    Private Sub ORDI32_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' The title depends on AttiviPassivi, so it relies on the constructor having already set
        ' the mode.
        GlobalF35.SetWindow(Me, GetWindowTitle, True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        Me.UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        ' The Go button refreshes with the default options. The list itself stays hidden until
        ' this first refresh runs.
        AddHandler Me.UC_MenuBar.FGo, Sub() Me.RefreshOrders()
        AddHandler Me.UC_ListWiew.Selection_Click, AddressOf Me.LV_Selection_Click

        ' The order types offered depend on the current mode. VisuaTutto fills this combo again
        ' when switching to all documents.
        SetComboBox_TipoOrdine(Me.ComboTipoOrdine, Me.AttiviPassivi)

        GarroNor.ALRINO.SetLinkTables(Me.LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente/Fornitore", "", True, True, False)

        GarroNor.ALRINO.SetLinkTables(Me.LinkTableCodArt, GEA_SetLinkTable.Magaz, "", "", True, True, False)

        SetComboBox_Progetto(Me.ComboProgetto)

        ' The default order-date range runs from 1 January of the previous year to the last day of
        ' the current month. For example, if the current year is Y, it starts on 1 January of Y-1.
        Me.DateTimeDaDataOrdine.DateValue = ClsB_Base.Conv("01/01/" & Year(Now) - 1, VariantType.Date, "")
        Me.DateTimeADataOrdine.DateValue = ClsB_Base.Conv([Global].UltimoDelMese(Month(Now), Year(Now)), VariantType.Date, "")
        ' The requested-delivery range gets the same defaults as the order-date range.
        Me.DateTimeDaDataRichConsegna.DateValue = ClsB_Base.Conv("01/01/" & Year(Now) - 1, VariantType.Date, "")
        Me.DateTimeaDataRichConsegna.DateValue = ClsB_Base.Conv([Global].UltimoDelMese(Month(Now), Year(Now)), VariantType.Date, "")

        ' By default only unfulfilled orders are selected, because ComponiSELEZ adds TO_EVASO =
        ' False for this button.
        Me.RBEvasiNonEvasi.IsChecked = True
        ' The user can type a custom condition here, and ComponiSELEZ appends it to the WHERE
        ' clause.
        Me.SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.OrdineClienti, New OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing))

        CreaBarraMenu()

        Me.UC_ListWiew.Visibility = Windows.Visibility.Hidden
        If [Global].GetGBL_MSG_TOOLTIP_SHOW Then
            Me.PanelSel.ToolTip = [Global].Traduci("Inserire il valore di filtro sulla selezione", ClsB_Base.GlobalLanguage.Lng_Italiano, True, True, False)
            Me.SuperTextComandoSQL.ToolTip = [Global].Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL", ClsB_Base.GlobalLanguage.Lng_Italiano, True, True, False) + vbNewLine + [Global].Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice", ClsB_Base.GlobalLanguage.Lng_Italiano, True, True, False)
        End If
        Me.PanelSel.Visibility = Windows.Visibility.Visible
    End Sub

    Public Sub CreaBarraMenu()
        Dim bAddYear As Boolean = True
        ' Adds a "Documenti" menu with a single item, which calls VisuaTutto.
        Dim k As MenuItem = GlobalF35.Wpf_SetMenuItem("Documenti", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        k.Items.Add(GlobalF35.Wpf_SetMenuItem("Mostra tutti i Documenti (Attivi e Passivi)", AddressOf VisuaTutto, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        Me.UC_MenuBar.AddMenu(k)
    End Sub

    Public Sub VisuaTutto(sender As Object, e As System.EventArgs)
        ' Clearing the mode removes the active/passive restriction. The title, the combo and the
        ' list are then refreshed in that order, so the combo and the filter match the new mode.
        Me.AttiviPassivi = ""
        Me.Title = Me.GetWindowTitle
        SetComboBox_TipoOrdine(Me.ComboTipoOrdine, Me.AttiviPassivi)
        Me.RefreshOrders()
    End Sub

    Public Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)
        SelezionaRiga(DRV)
    End Sub

    Public Function ComponiSELEZ() As String
        ' "0 = 0" is always true, so every later condition can be appended the same way with " AND
        ' ".
        Dim w As String = "WHERE 0 = 0"

        Select Case Me.AttiviPassivi
            Case "A", "P"
                ' Limits the rows to the order types of the active or passive set. This step is
                ' skipped when the mode is empty.
                w = w + " AND TO_TIPO IN " + GarroNor.ALRINO.CSQL_GetElencoTipoOrdine(Me.AttiviPassivi)
            Case Else
        End Select
        With Me
            ' An empty combo value means no order-type filter is added.
            Dim iTIPO_ORDINE As String = ClsB_Base.GetComboBox_Value(.ComboTipoOrdine, True)
            If iTIPO_ORDINE <> "" Then
                w = w + " AND TO_TIPO = " & CSQL(iTIPO_ORDINE, ConvSQL.Testo, False)
            End If
        End With

        With Me
            ' The article and customer/supplier codes are read from the link tables' text. An
            ' empty text adds no filter. RefreshOrders also passes these same texts on separately.
            Dim CODART As String = Me.LinkTableCodArt.TxtCod.Text
            If CODART <> "" Then
                w = w + " AND DO_ART = " & DBFunct.CSQL(CODART, ConvSQL.Testo, False)
            End If
        End With

        With Me
            Dim iCliFor As String = Me.LinkTableCliFor.TxtCod.Text
            If iCliFor <> "" Then
                w = w + " AND TO_CLIFAT = " & DBFunct.CSQL(iCliFor, ConvSQL.Testo, False)
            End If
        End With

        'TO_PROGETTO codice di progetto
        With Me
            Dim COD_PROGETTO As String = ClsB_Base.GetComboBox_Value(.ComboProgetto, True)
            If COD_PROGETTO <> "" Then
                w = w + " AND TO_PROGETTO = " & CSQL(COD_PROGETTO, ConvSQL.Testo, False)
            End If
        End With

        'TO_NUMERO_ES numero ordine
        With Me
            Dim NOR As String = .TxtNOrdine.Text
            If NOR <> "" Then
                ' The order number is converted as a number, unlike the other fields, which are
                ' converted as text.
                w = w + " AND TO_NUMERO_ES = " & CSQL(NOR, ConvSQL.Numero, False)
            End If
        End With

        'TO_VSRIF versus rif
        With Me
            Dim VSRIF As String = .TxtVsRif.Text
            If VSRIF <> "" Then
                w = w + " AND TO_VSRIF = " & CSQL(VSRIF, ConvSQL.Testo, False)
            End If
        End With

        With Me
            Dim DATAOD1 As Date = ClsB_Base.Conv(.DateTimeDaDataOrdine.DateValue, VariantType.Date, "")
            ' Adding 23 hours moves the upper bound later. A midnight end date therefore still
            ' covers orders dated that day up to 23:00.
            Dim DATAOD2 As Date = ClsB_Base.Conv(.DateTimeADataOrdine.DateValue.AddHours(23), VariantType.Date, "")
            w = w + " AND TO_DATAORD BETWEEN " & CSQL(DATAOD1, ConvSQL.Data, False)
            w = w + " AND " & CSQL(DATAOD2, ConvSQL.Data, False)
        End With

        'DO_DATAPCONS data richiesta consegna

        With Me
            Dim DATAOD1 As Date = ClsB_Base.Conv(.DateTimeDaDataRichConsegna.DateValue, VariantType.Date, "")
            Dim DATAOD2 As Date = ClsB_Base.Conv(.DateTimeaDataRichConsegna.DateValue.AddHours(23), VariantType.Date, "")
            w = w + " AND DO_DATAPCONS BETWEEN " & CSQL(DATAOD1, ConvSQL.Data, False)
            w = w + " AND " & CSQL(DATAOD2, ConvSQL.Data, False)
        End With

        'TO_EVASO SE EVASI O NON EVASI
        If Me.RBEvasiEvasi.IsChecked Then w = w + " AND TO_EVASO = " & CSQL(True, ConvSQL.Booleano, False)
        ' If neither radio button is checked, no TO_EVASO condition is added.
        If Me.RBEvasiNonEvasi.IsChecked Then w = w + " AND TO_EVASO = " & CSQL(False, ConvSQL.Booleano, False)

        'TEXT SQL
        Dim TEXTSQL As String = ClsB_Base.Conv(Me.SuperTextComandoSQL.TextBase, VariantType.String, "")
        If TEXTSQL <> "" Then
            ' The parentheses keep any OR inside the custom text from breaking out of the chain of
            ' AND conditions before it.
            w = w & " AND (" & TEXTSQL & ")"
        End If

        ' The returned string ends with ORDER BY, so callers get a complete clause with the newest
        ' orders first.
        w += " ORDER BY TO_DATAORD DESC"
        Return w
    End Function

    Public Sub RefreshOrders(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Me.Cursor = Cursors.Wait
        Me.ProcessNumber = Me.ProcessNumber + 1

        Dim objOrdine As New OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing)
        ' Passive mode switches the document type to the supplier-order type. Active mode and
        ' all-documents mode keep the default type.
        If (Me.AttiviPassivi = "P") Then
            objOrdine.TipoDocumento = Gea.GetGBL_TIPOORDINE_ORDFOR
        End If
        ' ComponiSELEZ runs on every refresh, so the filter always reflects the current state of
        ' the controls.
        objOrdine.UCWPF_SLV_StatoAvanzamentoOrdini(ComponiSELEZ, Me.UC_ListWiew, Nothing, Me.LinkTableCodArt.TxtCod.Text, Me.LinkTableCliFor.TxtCod.Text, Me)

        Me.Cursor = Nothing
        Me.UC_ListWiew.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub SelezionaRiga(ByVal DRV As System.Data.DataRowView)
        Try
            Dim PK As String = ""

            ' Rows with an empty PK are ignored.
            PK = Conv(DRV("PK"), VariantType.String, "")

            If PK <> "" Then
                ' The current mode is passed so the order form opens in the same mode. Any
                ' exception, including a PK that CLng cannot convert, is caught and discarded, so
                ' the click then does nothing.
                GarroNor.ALRINO.FormGestioneOrdiniCliente(CLng(PK), Me.AttiviPassivi)
            End If
        Catch ex As Exception
        End Try
    End Sub


End Class
