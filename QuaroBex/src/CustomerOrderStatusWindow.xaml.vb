Imports System.Windows.Controls.Primitives
Imports System.Windows.Ink
Imports System.Windows.Media.Effects
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Data
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Form
Imports LormeTo
Imports LormeTo.Gea
Imports ClsB_BaseUC
Imports ClsB_BaseUC.UCForm
Imports ClsB_BaseUC.UCForm.ActionConstants
Imports GarroNor
Imports GarroNor.GeaForm
Imports GarroNor.ALRINO
Public Class CustomerOrderStatusWindow
    Public ProcessNumber As Integer = 0

    ''' <summary>
    ''' Resetting the counter on close means a reopened instance starts counting FGo runs from zero
    ''' again.
    ''' </summary>
    Private Sub PROD31_WPF_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ProcessNumber = 0
    End Sub

    ''' <summary>
    ''' Wires the menu bar's FGo event and the list's selection click to this window's handlers,
    ''' fills the customer, article and project pickers, and sets the default filter values that
    ''' ComponiSELEZ reads when the user runs a search.
    ''' </summary>
    Private Sub PROD31_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        SetWindow(Me, "Stato Avanzamento Ordini Clienti", True)

        VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        AddHandler UC_MenuBar.FGo, AddressOf FGo

        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)
        SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "", "", True, True, False)
        SetComboBox_Progetto(ComboProgetto)

        ' Both date ranges start on the first of January of the previous year and end at the date
        ' UltimoDelMese returns for the current month and year.
        DateTimeDaDataConsegna.DateValue = CDate(Conv("01/01/" & Year(Now()) - 1, VariantType.Date, ""))
        DateTimeADataConsegna.DateValue = CDate(Conv(UltimoDelMese(Month(Now), Year(Now())), VariantType.Date, ""))
        DateTimeDaDataOrdine.DateValue = CDate(Conv("01/01/" & Year(Now()) - 1, VariantType.Date, ""))
        DateTimeADataOrdine.DateValue = CDate(Conv(UltimoDelMese(Month(Now), Year(Now())), VariantType.Date, ""))
        ' With this option checked, ComponiSELEZ restricts results to rows where TO_EVASO is
        ' false.
        RBEvasiNonEvasi.IsChecked = True

        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.SimpleText, "", GlobalFileType.Nessuno, New OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing))

        ' The list stays hidden until FGo fills it and makes it visible.
        UC_ListWiew.Visibility = Visibility.Hidden
        Messaggio("Questa funzione è obsoleta. Usare 'Piano di Produzione'", "", True, False)

    End Sub

    Public Sub LV_Selection_Click(ByVal DRV As DataRowView)
        SelezionaRiga(DRV)
    End Sub

    ''' <summary>
    ''' Builds the WHERE and ORDER BY text for the order-status query; starting from "WHERE 0 = 0"
    ''' lets every optional filter be appended as " AND ..." whether or not any earlier one was
    ''' added.
    ''' </summary>
    Function ComponiSELEZ() As String
        ComponiSELEZ = "WHERE 0 = 0"
        ComponiSELEZ &= " AND TO_TIPO = " & CSQL(GBL_TIPOORDINE_ORDINE, ConvSQL.Testo, False)

        ' Each text filter is skipped when its box is empty, so blank fields do not narrow the
        ' search.
        Dim sArt As String = LinkTableCodArt.TxtCod.Text
        If sArt <> "" Then _
            ComponiSELEZ &= " AND DO_ART = " & CSQL(sArt, ConvSQL.Testo, False)
        Dim sCliFor As String = LinkTableCliFor.TxtCod.Text
        If sCliFor <> "" Then _
            ComponiSELEZ &= " AND TO_CLIFAT = " & CSQL(sCliFor, ConvSQL.Testo, False)
        Dim sProgetto As String = GetComboBox_Value(ComboProgetto, True)
        If sProgetto <> "" Then _
            ComponiSELEZ &= " AND TO_PROGETTO = " & CSQL(sProgetto, ConvSQL.Testo, False)
        Dim sNumero As String = TxtNOrdine.Text
        If sNumero <> "" Then _
            ComponiSELEZ &= " AND TO_NUMERO_ES = " & CSQL(sNumero, ConvSQL.Intero, False)
        Dim sVsRif As String = TxtVsRif.Text
        If sVsRif <> "" Then _
            ComponiSELEZ &= " AND TO_VSRIF = " & CSQL(sVsRif, ConvSQL.Testo, False)
        Dim sLotto As String = TxtLotto.Text
        If sLotto <> "" Then _
            ComponiSELEZ &= " AND DO_LOTTO1 = " & CSQL(sLotto, ConvSQL.Testo, False)
        Dim sQtaOrd As String = TxtQtaOrd.Text
        If sQtaOrd <> "" Then _
            ComponiSELEZ &= " AND DO_QTA = " & CSQL(sQtaOrd, ConvSQL.Numero, False)
        Dim sQtaRes As String = TxtQtaRes.Text
        ' The residual quantity is computed in SQL as ordered minus delivered, so it matches only
        ' rows whose difference equals the typed value exactly.
        If sQtaRes <> "" Then _
            ComponiSELEZ &= " AND (DO_QTA - DO_QTACONS) = " & CSQL(sQtaRes, ConvSQL.Numero, False)

        ' Adding 23 hours to the upper bound widens it past midnight: an end date at 00:00 becomes
        ' 23:00 on the same day, so rows timestamped during most of that day still fall inside the
        ' range.
        ComponiSELEZ &= " AND TO_DATAORD BETWEEN " & CSQL(Conv(DateTimeDaDataOrdine.DateValue, VariantType.Date, ""), ConvSQL.Data, False)
        ComponiSELEZ &= " AND " & CSQL(Conv(DateTimeADataOrdine.DateValue.AddHours(23), VariantType.Date, ""), ConvSQL.Data, False)
        ComponiSELEZ &= " AND DO_DATAPCONS BETWEEN " & CSQL(Conv(DateTimeDaDataConsegna.DateValue, VariantType.Date, ""), ConvSQL.Data, False)
        ComponiSELEZ &= " AND " & CSQL(Conv(DateTimeADataConsegna.DateValue.AddHours(23), VariantType.Date, ""), ConvSQL.Data, False)

        ' When neither of these two options is checked, no TO_EVASO condition is added and both
        ' states are returned.
        If RBEvasiEvasi.IsChecked = True Then _
            ComponiSELEZ &= " AND TO_EVASO = " & CSQL(True, ConvSQL.Booleano, False)
        If RBEvasiNonEvasi.IsChecked = True Then _
            ComponiSELEZ &= " AND TO_EVASO = " & CSQL(False, ConvSQL.Booleano, False)

        ' The free SQL text is wrapped in parentheses so that any OR inside it combines only
        ' within itself and not with the preceding AND chain.
        Dim stext As String = CStr(Conv(SuperTextComandoSQL.TextBase, VariantType.String, ""))
        If stext <> "" Then _
            ComponiSELEZ &= " AND (" & stext & ")"

        ' Newest orders are listed first.
        ComponiSELEZ &= " ORDER BY TO_DATAORD DESC"
    End Function

    ''' <summary>
    ''' Shows a wait cursor, bumps ProcessNumber, and hands the composed selection plus the raw
    ''' article and customer codes to OrdineClienti, which fills UC_ListWiew.
    ''' </summary>
    Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Me.Cursor = Cursors.Wait
        ProcessNumber += 1
        Dim myOrdCli As New OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing)
        Dim Sel As String = ComponiSELEZ()
        myOrdCli.UCWPF_SLV_StatoAvanzamentoOrdineProduzione(Sel, UC_ListWiew, Nothing, LinkTableCodArt.TxtCod.Text, LinkTableCliFor.TxtCod.Text, Me)

        Me.Cursor = Nothing
        UC_ListWiew.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' Opens the order found in the row's PK column, then one DDT form for each line of the PKTerz
    ''' memo, where every line is read as a numeric key.
    ''' </summary>
    Private Sub SelezionaRiga(ByVal DRV As DataRowView)
        Dim Riga As String = ""
        Dim sResult As String = ""
        Dim Sottoprogetto As String
        Dim Values As Collection

        Values = New Collection
        ' If reading the row fails, execution continues with whatever values and collection
        ' entries were set before the failure.
        Try
            Riga = CStr(Conv(DRV("PK"), VariantType.String, ""))
            sResult = CStr(Conv(DRV("PKTerz"), VariantType.String, ""))

            Dim N As Integer = NRigheCampoMemo(sResult)
            For i = 1 To N
                Values.Add(Conv(RigaCampoMemo(sResult, i), VariantType.String, ""))
            Next
        Catch e As Exception
        End Try

        If Riga <> "" Then FormGestioneOrdiniCliente(CLng(Riga), "A")
        If sResult <> "" Then
            ' Forms open in the same order as the lines in the memo.
            For Each Sottoprogetto In Values
                FormGestioneDDTCliente(CLng(Sottoprogetto))
            Next
        End If

    End Sub
End Class
