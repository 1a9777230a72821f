' Shows a filtered list of sales invoices, a totals label and a batch print of the selected rows.
' On load the window sets up its menu bar, customer combo and a date range for the current
' calendar year, then calls RefreshGrid. RefreshGrid gets a WHERE/ORDER BY clause from
' ComponiSELEZ, loads the grid with the SoloCampi column list, and then VisuaTotali sums the
' listed rows. StampaTuttiDoc asks for one printer object, sends each selected invoice to it, and
' then runs the print step once.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC
Partial Public Class SalesInvoiceListWindow

    ''' <summary>
    ''' Column list passed to every grid load. Two entries are SQL expressions built by
    ''' TotalAmountQuery and PaymentDueQuery when the field is initialized, so the database type is
    ''' checked once per window instance.
    ''' </summary>
    Private SoloCampi() As String = {
     "TF_NUMERO", "TF_TIPO_ES", "TF_NUMERO_ES", "TF_DATAFAT_ES",
     "TF_CLIFAT", "AN_ANAG.AN_RAGSOC",
       "TF_VALUTA", "TF_IMPONVAL", "TF_IMPOSVAL", TotalAmountQuery(),
       "FA_TOTSCAD.TF_SCAD_PAGATE", PaymentDueQuery()}  'FA_TOTSCAD_TF_SCAD_PAGATE

    ''' <summary>
    ''' Readable description of the active filter. ComponiSELEZ clears and rebuilds it, but only
    ''' when the selection filters are applied.
    ''' </summary>
    Private Tipo_Estrazione As String = ""

    Public SoloProvvigioni As Boolean = False
    ''' <summary>
    ''' When True, ComponiSELEZ skips the customer and date filters but keeps the seller filter and
    ''' the ordering.
    ''' </summary>
    Private IgnoraFiltriSelezione As Boolean = False


    ''' <summary>
    ''' Returns a select-list expression aliased SALDOTOTFAT: taxable plus tax. On Access-like or
    ''' SQL Server-like databases the sum is wrapped in Round(...,2), so 10.004 + 2.2 is listed as
    ''' 12.2 rather than 12.204.
    ''' </summary>
    Public Function TotalAmountQuery() As String
        Dim ST As String = "(TF_IMPONVAL + TF_IMPOSVAL) AS SALDOTOTFAT"
        If DBFunct.GetTipo_IsAccessLike() Or DBFunct.GetTipo_IsSQLServerLike() Then
            ST = "(Round(TF_IMPONVAL + TF_IMPOSVAL, 2)) AS SALDOTOTFAT"
        End If
        Return ST
    End Function

    ''' <summary>
    ''' Same pattern as TotalAmountQuery: the amount still due is instalment total minus amount
    ''' paid, aliased DAPAGARE and rounded to 2 decimals on Access-like or SQL Server-like
    ''' databases.
    ''' </summary>
    Public Function PaymentDueQuery() As String
        Dim ST As String = "(TF_SCAD_TOTIMPORTO - TF_SCAD_TOTIMPPAGATO) AS DAPAGARE"
        If DBFunct.GetTipo_IsAccessLike() Or DBFunct.GetTipo_IsSQLServerLike() Then
            ST = "(Round(TF_SCAD_TOTIMPORTO - TF_SCAD_TOTIMPPAGATO, 2)) AS DAPAGARE"
        End If
        Return ST
    End Function


    ''' <summary>
    ''' Order matters here: the date pickers must hold their defaults before RefreshGrid(False)
    ''' runs, because ComponiSELEZ reads them.
    ''' </summary>
    Private Sub FATT11_SH_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Elenco Fatture", True, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        Me.UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard_Print, Nothing, "")
        ' Each FGo from the menu bar reruns RefreshGrid, so the filter is rebuilt from the
        ' controls' current values every time.
        AddHandler Me.UC_MenuBar.FGo, AddressOf Me.RefreshGrid

        Gea.SetComboBox_CliFor(Me.ComboCli, "", 0)
        Gea.SetComboBox_CliFor_ControllaDirittiStakeholder_AlriNoDeskTop(Me.ComboCli)

        ' Builds dd/MM/yyyy text for 1 January and 31 December of the current year and converts
        ' it. For year Y the range is 01/01/Y to 31/12/Y, which relies on Conv reading day first.
        Me.DateTimeDaDataDoc.DateValue = CDate(Conv("01/01/" & Now.Year.ToString, VariantType.Date))
        Me.DateTimeADataDoc.DateValue = CDate(Conv("31/12/" & Now.Year.ToString, VariantType.Date))

        Me.LabelTotali.Text = ""

        Me.CreaBarraMenu()

        Me.RefreshGrid(False)

    End Sub

    Public Sub CreaBarraMenu()

        Dim BarraMenu As MenuItem

        BarraMenu = GlobalF35.Wpf_SetMenuItem("Documenti")
        BarraMenu.Items.Add(GlobalF35.Wpf_SetMenuItem("Stampa", AddressOf Me.StampaTutto, "print.png"))
        Me.UC_MenuBar.AddMenu(BarraMenu)


    End Sub

    ''' <summary>
    ''' Starts from "WHERE 0 = 0" so that every filter can be appended as " AND ...", whether or not
    ''' an earlier filter was added.
    ''' </summary>
    Public Function ComponiSELEZ(Optional RAGGRUPPA As Boolean = False) As String
        Dim K, Cliente_Format As String

        K = "WHERE 0 = 0"

        ' The seller restriction is outside the IgnoraFiltriSelezione check, so it applies even
        ' when the other filters are skipped.
        If GetAPPLICATION_ISEXTERNALUSER_SELLER_CODE() <> "" Then
            K = K & " AND TF_AGENTE = " & CSQL(APPLICATION_ISEXTERNALUSER_SELLER_CODE, ConvSQL.Stringa, False)
        End If

        Cliente_Format = ""

        If Me.IgnoraFiltriSelezione = False Then

            Try
                ' With no customer selected, SelectedItem is Nothing and the exception is
                ' swallowed. Cliente_Format stays empty, so no customer filter is added.
                Cliente_Format = CStr(Conv(Me.ComboCli.SelectedItem.Value, VariantType.String))
            Catch ex As Exception
            End Try

            Tipo_Estrazione = ""
            If Cliente_Format <> "" Then
                K = K & " AND TF_CLIFAT = " & CSQL(Cliente_Format, ConvSQL.Stringa, False)
                Tipo_Estrazione = Tipo_Estrazione + ", Cod.Cliente " + Conv(Cliente_Format, VariantType.String)
            End If


            ' BETWEEN includes both ends, so invoices dated on either boundary day are listed.
            K = K & " AND TF_DATAFAT_ES BETWEEN " & CSQL(Conv(Me.DateTimeDaDataDoc.DateValue, VariantType.Date), ConvSQL.Data, False)
            K = K & " AND " & CSQL(Conv(Me.DateTimeADataDoc.DateValue, VariantType.Date), ConvSQL.Data, False)

            Tipo_Estrazione = Tipo_Estrazione + " dal " + Conv(Me.DateTimeDaDataDoc.DateValue, VariantType.String)
            Tipo_Estrazione = Tipo_Estrazione + " al " + Conv(Me.DateTimeADataDoc.DateValue, VariantType.String)

        End If

        ' With RAGGRUPPA True the clause ends after the WHERE conditions. Otherwise rows are
        ' sorted newest first by date, then by number.
        If Not RAGGRUPPA Then
            K = K & " ORDER BY TF_DATAFAT_ES DESC, TF_NUMERO_ES DESC "
        End If

        Return K
    End Function


    Public Sub RefreshGrid(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)
        ' Shown until VisuaTotali writes the totals. If VisualizzaPrezziVendita is False,
        ' VisuaTotali exits early and the "." stays on screen.
        Me.LabelTotali.Text = "."

        Dim FCM As New FatturaClienti
        Dim SqlDic As String

        SqlDic = ComponiSELEZ()


        If Not ReloadDataSetOnly Then
            FCM.LoadGridWpf(Me.UC_ListWiew, SqlDic, SoloCampi)
            ' Rows whose FA_TOTSCAD_TF_SCAD_PAGATE value is "True" are drawn green. The
            ' ReloadDataSetOnly path reloads the data without adding this trigger again.
            Me.UC_ListWiew.AddRowDataTrigger("FA_TOTSCAD_TF_SCAD_PAGATE", "True", Colors.Green)
        Else
            FCM.LoadGridWpf_ReloadDataSet(Me.UC_ListWiew, SqlDic, SoloCampi)
        End If

        Me.VisuaTotali()

    End Sub


    Public Sub VisuaTotali()
        Dim IMPON_SUM As Double
        Dim IVA_SUM As Double
        Dim DOC_SUM As Double

        Dim IMPON_SUM_EURO As Double
        Dim IVA_SUM_EURO As Double
        Dim DOC_SUM_EURO As Double

        Dim ST As String

        If Not Gea.VisualizzaPrezziVendita Then
            Exit Sub
        End If

        IMPON_SUM = 0
        IVA_SUM = 0
        DOC_SUM = 0

        IMPON_SUM_EURO = 0
        IVA_SUM_EURO = 0
        DOC_SUM_EURO = 0

        ' DoEvents on each row keeps the window responsive while large lists are summed.
        For Each MyRv As DataRowView In Me.UC_ListWiew.ListView1.Items

            Form.DoEvents()


            ' Each Try block converts all three values before adding any of them, so a row adds
            ' either all of its block's amounts or none. A row without one of these columns only
            ' skips the block that failed.
            Try
                Dim MyTotalEur As Double = CDbl(Conv(MyRv("TF_IMPONLIRE"), VariantType.Double))
                Dim MyTotalivaEur As Double = (CDbl(Conv(MyRv("TF_IMPOSLIRE"), VariantType.Double)))
                Dim MyTotalDocEur As Double = CDbl(Conv(MyRv("SALDOTOTFAT_EURO"), VariantType.Double))

                IMPON_SUM = IMPON_SUM + MyTotalEur
                IVA_SUM = IVA_SUM + MyTotalivaEur
                DOC_SUM_EURO = DOC_SUM_EURO + MyTotalDocEur

            Catch ex As Exception
            End Try


            Try
                Dim MyTotalEur As Double = CDbl(Conv(MyRv("TF_IMPONVAL"), VariantType.Double))
                Dim MyTotalivaEur As Double = (CDbl(Conv(MyRv("TF_IMPOSVAL"), VariantType.Double)))
                Dim MyTotalDocEur As Double = CDbl(Conv(MyRv("SALDOTOTFAT"), VariantType.Double))

                IMPON_SUM_EURO = IMPON_SUM_EURO + MyTotalEur
                IVA_SUM_EURO = IVA_SUM_EURO + MyTotalivaEur
                DOC_SUM = DOC_SUM + MyTotalDocEur

            Catch ex As Exception
            End Try

        Next

        ST = Traduci("Tot.Doc.") + " : "

        ' Each branch uses three sums from the same block: the first uses DOC_SUM_EURO, IMPON_SUM
        ' and IVA_SUM from the first block, and the second uses the sums from the second block.
        ' The label is cleared when both document totals are zero or negative, for example when
        ' credit notes of -50 outweigh invoices of 30.
        If DOC_SUM_EURO > 0 Then
            ST = ST + ConvNSFormat(Arrotonda(DOC_SUM_EURO, Gea.GBL_ARROTONDAMENTO_EURO), 2) + " " + Gea.GetGBL_EURO + vbNewLine
            ST = ST + Traduci("Tot.Impon.") + " : " + ConvNSFormat(Arrotonda(IMPON_SUM, Gea.GBL_ARROTONDAMENTO_EURO), 2) + ", "
            ST = ST + Traduci("Tot.IVA") + " : " + ConvNSFormat(Arrotonda(IVA_SUM, Gea.GBL_ARROTONDAMENTO_EURO), 2)
            Me.LabelTotali.Text = ST
        ElseIf DOC_SUM > 0 Then
            ST = ST + ConvNSFormat(Arrotonda(DOC_SUM, Gea.GBL_ARROTONDAMENTO_EURO), 2) + vbNewLine
            ST = ST + Traduci("Tot.Impon.") + " : " + ConvNSFormat(Arrotonda(IMPON_SUM_EURO, Gea.GBL_ARROTONDAMENTO_EURO), 2) + ", "
            ST = ST + Traduci("Tot.IVA") + " : " + ConvNSFormat(Arrotonda(IVA_SUM_EURO, Gea.GBL_ARROTONDAMENTO_EURO), 2)
            Me.LabelTotali.Text = ST
        Else
            Me.LabelTotali.Text = ""
        End If

        ' When the list's configuration button is hidden, the label is moved up by 20 units.
        If GBL_LISTVIEW_BTNCONFIG_HIDE Then
            Me.LabelTotali.Margin = New Thickness(0, -20, 10, 0)
        End If

    End Sub

    Public Sub StampaTutto(ByVal sender As Object, ByVal e As System.EventArgs)

        StampaTuttiDoc()


    End Sub
    Public Sub StampaTuttiDoc()
        Dim MyDigiDoc_EsDoc As DBClass

        ' Ctrl or Shift selection lets many invoices be printed in one run.
        If Me.UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        Dim MyPrintDoc As Object
        Dim MyRv As DataRowView
        Dim MyNumDoc As Long

        ' Reading TF_NUMERO from the first selected row checks that the column is in the grid
        ' before any printer is asked for.
        Try
            MyRv = CType(Me.UC_ListWiew.ListView1.SelectedItems.Item(0), DataRowView)
            MyNumDoc = CLng(Conv(MyRv("TF_NUMERO"), VariantType.Long))
        Catch ex As Exception
            Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
            Exit Sub
        End Try

        MyDigiDoc_EsDoc = New DBClass
        ' The printer is chosen once for the whole batch. Nothing means no printer was chosen, and
        ' the method stops.
        MyPrintDoc = MyDigiDoc_EsDoc.Stampa_DbClassSetPrinter(Printer.TypePrint.Laser, False, , True)
        If IsNothing(MyPrintDoc) Then
            Exit Sub
        End If

        Dim NoErr As Boolean = True
        Dim Stato As String = ""

        Try
            Me.Cursor = Input.Cursors.Wait

            ' The selection is copied to a list before the loop, so it is not enumerated live
            ' while DoEvents runs.
            For Each MyRv In Me.UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()

                Form.DoEvents()

                Dim TmpCod As Long = CLng(Conv(MyRv("TF_NUMERO"), VariantType.Long))

                ' Each invoice is reloaded by its number and sent to the shared printer object.
                Dim ElabDoc As New FatturaClienti(TmpCod, True)

                Stato = ""
                Stato = Stato + "N. " + Conv(ElabDoc.Num_Es.Serie, VariantType.String)
                Stato = Stato + Conv(ElabDoc.Num_Es.Numero, VariantType.String)
                Stato = Stato + " - " + Conv(ElabDoc.Num_Es.Data, VariantType.String)

                Dim StatoMsg As String = Traduci("Elaborazione in corso") + " : " + Stato

                LabelEstr_SetText(UC_MenuBar.LabelEstr, StatoMsg)
                Form.DoEvents()

                ElabDoc.SetPrinterOffice(MyPrintDoc)
                ElabDoc.Stampa()

            Next

            LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            Me.Cursor = Nothing

        Catch ex As Exception
            LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
            Me.Cursor = Nothing
            Messaggio(Traduci("Operazione fallita") + " : " + Stato, "", True)
            NoErr = False
        End Try

        ' This print step runs even after a failure, so invoices handled before the error are
        ' still passed to it.
        MyDigiDoc_EsDoc.Stampa_DbClassEseguiStampa(MyPrintDoc, False, True, False, True)

    End Sub


End Class
