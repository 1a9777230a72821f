' Shows a filterable list of customer orders and offers, and prints the selected ones in one
' batch. Loading the window sets up the menu bar, combos and date ranges with defaults, then calls
' FGo. FGo asks ComponiSELEZ for a WHERE/ORDER BY clause built from the current filter controls
' and loads the grid with the SoloCampi columns. StampaTuttiDoc reads TO_NUMERO from each selected
' grid row, loads that order and sends it to a printer chosen once for the whole batch. The
' date-changed handlers keep the delivery date pickers in step with the document date pickers
' until the user sets them apart.
Imports System.Windows
Imports System.Windows.Media
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor
Imports Global_Base = ClsB_Base.[Global]

Public Class OrderListWindow

    ''' <summary>
    ''' Columns loaded into the grid; TO_NUMERO must stay in this list, because printing reads it
    ''' from every selected row.
    ''' </summary>
    Dim SoloCampi() As String = {"TO_NUMERO",
                                 "TO_TIPO_ES",
                                 "TO_NUMERO_ES",
                                 "TO_DATAORD",
                                 "TO_STATO",
                                 "TO_TIPO",
                                 "TO_CLIFAT",
                                 "AN_ANAG.AN_RAGSOC",
                                 "TO_RAGSOC",
                                 "TO_VSRIF"}

    ''' <summary>
    ''' Readable summary of the active filters, rebuilt by each ComponiSELEZ call while filters
    ''' apply, e.g. ", Cod.Cliente C1 dal 01/01/2023 al 01/01/2024".
    ''' </summary>
    Dim Tipo_Estrazione As String = ""
    Public SoloProvvigioni As Boolean = False

    ''' <summary>
    ''' Last value seen in each document date picker; the date handlers compare the delivery pickers
    ''' against these to decide whether to move them too.
    ''' </summary>
    Dim UltDataDoc_Da As Date = #1/1/1900#
    Dim UltDataDoc_A As Date = #1/1/1900#

    ''' <summary>
    ''' When True, ComponiSELEZ skips every user filter, leaving only the agent restriction and the
    ''' ordering.
    ''' </summary>
    Dim IgnoraFiltriSelezione As Boolean = False


    ''' <summary>
    ''' The steps run in this order so that the combos, dates and radio buttons hold their defaults
    ''' before the first FGo builds its query from them.
    ''' </summary>
    Private Sub ORDI11_SH_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' ----------------------------
        ' INDICO A AIMreg QUESTA FINESTRA E IL TITOLO
        ' ----------------------------
        GlobalF35.SetWindow(Me, "Elenco Ordini e Offerte", True, True)

        ' ----------------------------
        ' CONTROLLO LA CHIAVE DI REGISTRAZIONE
        ' ----------------------------
        GeaForm.VerificaCodiceIdentificazione()

        ' ----------------------------
        ' COSTRUISCO LA BARRA DEI MENU
        ' ----------------------------
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard)
        ' The menu bar's go command reruns FGo with the current filters, using FGo's default
        ' arguments.
        AddHandler UC_MenuBar.FGo, AddressOf FGo

        ' carico Combo e Date
        Gea.SetComboBox_CliFor(ComboCli)
        Gea.SetComboBox_CliFor_ControllaDirittiStakeholder_AlriNoDeskTop(ComboCli)

        Gea.SetComboBox_TipoOrdine(ComboTipoOrdine, "A")
        Gea.SetComboBox_StatoOrdine(ComboStato)

        ' Default document range is the last year up to today; the delivery range spans one year
        ' back to one year ahead.
        DateTimeDaDataDoc.DateValue = Global_Base.Conv(Now.AddYears(-1), VariantType.Date, "")
        DateTimeADataDoc.DateValue = Global_Base.Conv(Now(), VariantType.Date, "")
        DateTimeDaDataCons.DateValue = Global_Base.Conv(Now.AddYears(-1), VariantType.Date, "")
        DateTimeADataCons.DateValue = Global_Base.Conv(Now.AddYears(+1), VariantType.Date, "")

        ' "All" adds no TO_EVASO condition in ComponiSELEZ.
        Me.RBEvasiTutti.IsChecked = True

        ' --------------
        ' Creo menu a tendina e Toolbar
        ' --------------
        CreaBarraMenu()

        ' --------------
        ' Carico la griglia
        ' --------------
        FGo(LoadCollectionManager:=False, ReloadDataSetOnly:=False)

    End Sub


    ''' <summary>
    ''' Adds a "Documenti" menu whose only entry, "Stampa", prints the selected rows through
    ''' StampaTutto.
    ''' </summary>
    Sub CreaBarraMenu()

        Dim MnuCrea As Controls.MenuItem = GlobalF35.Wpf_SetMenuItem("Documenti", Nothing)

        MnuCrea.Items.Add(GlobalF35.Wpf_SetMenuItem("Stampa", New System.Windows.RoutedEventHandler(AddressOf StampaTutto), "print.png", ""))

        UC_MenuBar.AddMenu(MnuCrea)

    End Sub

    ''' <summary>
    ''' Builds the SQL clause from the filter controls; each filter adds " AND ..." only when it has
    ''' a value, except the date range, which is always added.
    ''' </summary>
    Function ComponiSELEZ(Optional ByVal INCLUDI_ORDERBY As Boolean = True) As String

        ' The always-true start lets each later condition be appended with " AND " without
        ' checking whether it is the first.
        Dim SELEZ As String = "WHERE 0 = 0"

        ' -----------------------
        '  SE UTENTE ESTERNO LIMITO PER AGENTE
        ' -----------------------
        If Global_Base.APPLICATION_ISEXTERNALUSER_SELLER_CODE <> "" Then
            ' External sellers see only their own orders, even when IgnoraFiltriSelezione is True.
            SELEZ += " AND TO_AGENTE = " & DBFunct.CSQL(Global_Base.APPLICATION_ISEXTERNALUSER_SELLER_CODE, 1)
        End If

        Dim VALORE As String = ""

        If Not IgnoraFiltriSelezione Then

            Tipo_Estrazione = ""

            ' CLIENTI
            Try
                ' Se non è presente lo vede può darsi che sia un'agente e allora faccio vedere il primo che trova....
                VALORE = Global_Base.Conv(ComboCli.SelectedItem.Value, VariantType.String)
            Catch ex As Exception
            End Try
            ' With no customer selected, reading SelectedItem.Value throws, the empty Catch leaves
            ' VALORE as "", and no customer filter is added.
            If VALORE <> "" Then
                SELEZ += " AND TO_CLIFAT = " & DBFunct.CSQL(VALORE, 1)
                Tipo_Estrazione += ", Cod.Cliente " + Conv(VALORE, VariantType.String)
            End If

            ' DATE
            SELEZ += " AND TO_DATAORD BETWEEN " & DBFunct.CSQL(Conv(DateTimeDaDataDoc.DateValue, VariantType.Date), 3)
            ' BETWEEN includes both ends, so orders dated exactly on the "from" or "to" day are
            ' listed.
            SELEZ += " AND " & DBFunct.CSQL(Conv(DateTimeADataDoc.DateValue, VariantType.Date), 3)
            Tipo_Estrazione += " dal " + Conv(DateTimeDaDataDoc.DateValue, VariantType.String)
            Tipo_Estrazione += " al " + Conv(DateTimeADataDoc.DateValue, VariantType.String)


            ' Only one radio can be checked, so at most one TO_EVASO condition is added.
            If RBEvasiEvasi.IsChecked Then
                SELEZ += " AND TO_EVASO = " & DBFunct.CSQL(True, 2)
            End If

            If RBEvasiNonEvasi.IsChecked Then
                SELEZ += " AND TO_EVASO = " & DBFunct.CSQL(False, 2)
            End If

            ' TIPO DOCUMENTO
            VALORE = Form.GetComboBox_Value(ComboTipoOrdine)
            If VALORE <> "" Then
                SELEZ += " AND TO_TIPO = " & DBFunct.CSQL(VALORE, 1)
                Tipo_Estrazione += ", Tipo Documento " + Conv(VALORE, VariantType.String)
            End If

            ' STATO ORDINE
            VALORE = Conv(ComboStato.Text, VariantType.String)
            ' The state filter compares the combo's displayed text with TO_STATO, not a separate
            ' value.
            If VALORE <> "" Then
                SELEZ += " AND TO_STATO = " & DBFunct.CSQL(VALORE, 1)
                Tipo_Estrazione += ", Stato Ordine " + Conv(VALORE, VariantType.String)
            End If

        End If

        ' Newest orders come first; orders on the same date are ordered by TO_NUMERO_ES, highest
        ' first.
        If INCLUDI_ORDERBY Then
            SELEZ = SELEZ & " ORDER BY TO_DATAORD DESC"
            SELEZ = SELEZ & ", TO_NUMERO_ES DESC"
        End If

        Return SELEZ

    End Function

    ''' <summary>
    ''' Rebuilds the filter clause and refills the grid; ReloadDataSetOnly refreshes only the data
    ''' and skips setting the row colour trigger.
    ''' </summary>
    Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)

        Dim COLLPERGRID As New OrdineClienti(Nothing)
        Dim SELEZ As String = ComponiSELEZ(INCLUDI_ORDERBY:=True)

        If ReloadDataSetOnly Then
            COLLPERGRID.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampi)
            Exit Sub
        End If

        COLLPERGRID.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampi)

        ' Rows whose TO_STATO equals Gea.GBL_STATOORDINE_EVASO are shown in green.
        UC_ListWiew.AddRowDataTrigger("TO_STATO", Gea.GBL_STATOORDINE_EVASO, Colors.Green, Nothing, Nothing)


    End Sub


    Sub StampaTutto(ByVal sender As Object, ByVal e As EventArgs)
        StampaTuttiDoc()
    End Sub

    ''' <summary>
    ''' Prints every selected order on a single printer choice, showing progress in the menu bar
    ''' label.
    ''' </summary>
    Sub StampaTuttiDoc()

        If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        Dim NumPrimoDocum As Long

        ' Reading the first selected row checks that TO_NUMERO can be read before the printer
        ' dialog opens, so a failure costs no printing setup.
        Try
            Dim Vis1 As DataRowView = UC_ListWiew.ListView1.SelectedItems(0)
            NumPrimoDocum = Conv(Vis1.Item("TO_NUMERO"), VariantType.Long)
        Catch ex As Exception
            Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
            Exit Sub
        End Try

        Dim DocOrdVen As New DBClass

        ' The printer is chosen once, and a Nothing result ends the method with nothing printed.
        Dim StampaCustom = DocOrdVen.Stampa_DbClassSetPrinter(Printer.TypePrint.Laser, False, , , "ASK")
        If StampaCustom Is Nothing Then Exit Sub

        Dim X As Boolean = True
        Dim Riferimento As String = ""

        Try

            Me.Cursor = System.Windows.Input.Cursors.Wait()

            ' The selection is copied to a list first, so the loop walks a fixed set of rows even
            ' while DoEvents lets the UI run.
            For Each Vis As DataRowView In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()

                ' DoEvents lets the window repaint, so the cursor and progress label update during
                ' a long batch.
                Form.DoEvents()

                Dim NumOrdine As Long = Conv(Vis.Item("TO_NUMERO"), VariantType.Long)
                Dim SingoloDocumento As New OrdineClienti(NumOrdine, True)

                ' Kept outside the loop body so the failure message can name the order that was
                ' being printed, e.g. "N. 12 - 01/03/2024".
                Riferimento = ""
                Riferimento += "N. " + Conv(SingoloDocumento.Num_Es.Numero, VariantType.String)
                Riferimento += " - " + Conv(SingoloDocumento.Num_Es.Data, VariantType.String)

                Dim MsgLabelEstr As String = GLOBAL_BASE.Traduci("Elaborazione in corso", GLOBAL_BASE.GlobalLanguage.ENGLISH) & " : " & Riferimento
                GLOBAL_BASE.LabelEstr_SetText(Me.UC_MenuBar.LabelEstr, MsgLabelEstr)
                Form.DoEvents()

                SingoloDocumento.SetPrinterOffice(StampaCustom)
                SingoloDocumento.Stampa()

            Next

            Global_Base.LabelEstr_SetText(UC_MenuBar.LabelEstr, "")

            ' RIPRISTINO IL CURSORE
            Me.Cursor = Nothing

        Catch ex As Exception
            Me.Cursor = Nothing
            Messaggio(GLOBAL_BASE.Traduci("Operazione fallita", GLOBAL_BASE.GlobalLanguage.ENGLISH) & " : " & Riferimento)
        End Try

        ' Runs after the loop whether it finished or stopped in the Catch, so orders already sent
        ' to StampaCustom are still printed.
        DocOrdVen.Stampa_DbClassEseguiStampa(StampaCustom)

    End Sub


    ' -------------------------------------------
    ' CAMBIO DATA DALLE DATE DEL DDC ALLE DATE DI RICERCA DEL CONSUNTIVO
    ' -------------------------------------------
    Private Sub DateTimeDaDataDoc_DateChanged(DateValue As Date) Handles DateTimeDaDataDoc.DateChanged
        ' The delivery "from" date follows the document "from" date only while the two still
        ' match; e.g. if both are 01/03 and the document date becomes 15/03, delivery moves to
        ' 15/03, but if delivery was set to 10/03 it stays.
        Try
            If CDate(Global_Base.Conv(DateTimeDaDataCons.DateValue, VariantType.Date).Date) = CDate(Global_Base.Conv(UltDataDoc_Da, VariantType.Date).Date) Then
                DateTimeDaDataCons.DateValue = DateValue
            End If
            UltDataDoc_Da = DateValue
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same rule for the "to" dates: the delivery "to" date moves only if it still equals the
    ''' previous document "to" date saved in UltDataDoc_A.
    ''' </summary>
    Private Sub DateTimeADataDoc_DateChanged(DateValue As Date) Handles DateTimeADataDoc.DateChanged
        Try
            If CDate(Global_Base.Conv(DateTimeADataCons.DateValue, VariantType.Date).Date) = CDate(Global_Base.Conv(UltDataDoc_A, VariantType.Date).Date) Then
                DateTimeADataCons.DateValue = DateValue
            End If
            UltDataDoc_A = DateValue
        Catch ex As Exception
        End Try
    End Sub

End Class
