' Shows a WPF list of offer/order requests, filtered by customer, order date range and fulfilment
' state, and lets the user open, create or batch-print them. On load the window wires the menu bar
' and list events and sets the filters to the last year and all states. It then calls FGo, which
' builds a WHERE/ORDER BY clause through ComponiSELEZ and fills the list through WWW_ECommerce.
' Opening or creating goes through GestioneRecord, which shows OrderRequestWindow modally and
' reloads only the data set when the dialog returns True. Printing loads each selected document
' and sends all of them to one printer chosen before the loop.
Imports ClsB_Base
Imports ClsB_Base.DBClass
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Form
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Grid
Imports ClsB_Base.Pict
Imports ClsB_Base.Printer
Imports GarroNor.GeaForm
Imports LormeTo
Imports LormeTo.Gea
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media


Partial Public Class OrderRequestListWindow
    ''' <summary>
    ''' Columns requested from the grid loader in both FGo paths. TO_NUMERO is among them because
    ''' opening and printing read it from the selected row.
    ''' </summary>
    Private SoloCampi As String() = {"TO_NUMERO", "TO_DATAORD", "TO_CLIFAT", "TO_RAGSOC", "TO_INDI",
                                     "TO_COM", "TO_TIPO", "TO_EVASO"}
    ''' <summary>
    ''' Human-readable summary of the current filter, rebuilt from empty on each ComponiSELEZ call,
    ''' e.g. ", Cod.Cliente C01 dal &lt;from&gt; al &lt;to&gt;".
    ''' </summary>
    Private Tipo_Estrazione As String = ""
#Region "FIGLIO"

    Private Sub ORDI18_SH_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Elenco Richieste Offerte/Ordini", True, True)
        VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord


        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click


        SetComboBox_CliFor(ComboCli, "", 0)
        ' Gestione Filtro Clienti/Agente solo in funzione dell’accesso
        SetComboBox_CliFor_ControllaDirittiStakeholder_AlriNoDeskTop(ComboCli)


        ' Both bounds are whole dates, so the inclusive BETWEEN built in ComponiSELEZ covers from
        ' one year ago up to and including today.
        DateTimeDaDataDoc.DateValue = CDate([Global].Conv(Now.Date.AddYears(-1), VariantType.Date, ""))
        DateTimeADataDoc.DateValue = CDate([Global].Conv(Now.Date, VariantType.Date, ""))
        RBEvasiTutti.IsChecked = True


        CreaBarraMenu()

        ' The first load takes the full path (ReloadDataSetOnly False), so the grid is built and
        ' the green row trigger is registered.
        FGo(False, False)
    End Sub

#End Region

    Public Sub CreaBarraMenu()
        Dim mnuStampa As MenuItem
        mnuStampa = Wpf_SetMenuItem("Documenti", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        mnuStampa.Items.Add(Wpf_SetMenuItem("Stampa", AddressOf StampaTutto, "print.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        UC_MenuBar.AddMenu(mnuStampa)
    End Sub

    Public Sub FNewRecord()
        GestioneRecord(0, True)
    End Sub

    Public Sub FOpenRecord()
        ' Reuses the row-click handler, so the menu command and a click open a record the same
        ' way.
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim DRV As DataRowView = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(DRV)
        Else
            Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If
    End Sub
    Public Sub LV_Selection_Click(DRV As DataRowView)
        ' Nothing for a Long is 0, so 0 later means no usable id was found.
        Dim ValoreSelezionato As Long = Nothing

        Try
            Try
                ValoreSelezionato = [Global].Conv(DRV("TO_NUMERO"), VariantType.Long, "")
            Catch ex As Exception

            End Try
            ' DO_NUMERO is read after TO_NUMERO, so if both columns exist its value wins. A
            ' missing column throws and is swallowed, leaving the earlier value.
            Try
                ValoreSelezionato = [Global].Conv(DRV("DO_NUMERO"), VariantType.Long, "")
            Catch ex As Exception

            End Try

            ' This comparison is against 0, so a row whose number is 0 is treated as having no id.
            If ValoreSelezionato <> Nothing Then
                GestioneRecord(ValoreSelezionato, False)
            Else
                Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ", "", True, False, False)
            End If
        Catch ex As Exception

        End Try

    End Sub
    Public Sub GestioneRecord(Numero As Long, IsInsert As Boolean)
        ' The same gate applies to new and existing records. When it returns False, no child
        ' window is opened.
        If VisualizzaPrezziVendita() = False Then
            Messaggio("Operazione non consentita", "", True, False, False)
            Exit Sub
        End If


        ' Dims this window while the child dialog is modal. Opacity is restored after the dialog
        ' closes, whatever its result.
        Me.Opacity = 0.5
        Dim GestioneFIGLIO As New OrderRequestWindow With {
            .Owner = Me
            }
        ' In insert mode Numero is left at the child window's own default.
        If IsInsert = False Then
            GestioneFIGLIO.Numero = Numero
        End If


        Dim R As Boolean? = GestioneFIGLIO.ShowDialog
        ' A False or Nothing dialog result skips the refresh. True reloads only the data set,
        ' keeping the existing grid and its trigger.
        If R Then
            FGo(False, True)
        End If


        Me.Opacity = 1
    End Sub

    ' ..............................
    Public Function ComponiSELEZ(Optional ByVal RAGGRUPPA As Boolean = False) As String
        Dim Where As String


        ' The always-true seed lets every optional filter be appended with a leading AND.
        Where = "WHERE 0 = 0"
        Tipo_Estrazione = ""


        ' ......... CLIENTE
        Dim CodiceCliente As String = ""
        Try
            ' SelectedItem can be Nothing. The exception then leaves CodiceCliente empty, which
            ' means no customer filter.
            CodiceCliente = [Global].Conv(ComboCli.SelectedItem.Value, VariantType.String, "")
        Catch ex As Exception
        End Try
        If CodiceCliente <> "" Then
            Where = Where & " AND TO_CLIFAT = " & CSQL(CodiceCliente, ClsB_Base.ConvSQL.String, False)
            Tipo_Estrazione += ", Cod.Cliente "
            Tipo_Estrazione += [Global].Conv(CodiceCliente, VariantType.String, "")
        End If

        ' ......... DATA
        Where = Where & " AND TO_DATAORD BETWEEN " & CSQL([Global].Conv(DateTimeDaDataDoc.DateValue, VariantType.Date, ""), ClsB_Base.ConvSQL.Date, False)
        Where = Where & " AND " & CSQL([Global].Conv(DateTimeADataDoc.DateValue, VariantType.Date, ""), ClsB_Base.ConvSQL.Date, False)
        Tipo_Estrazione += " dal "
        Tipo_Estrazione += [Global].Conv(DateTimeDaDataDoc.DateValue, VariantType.String, "")
        Tipo_Estrazione += " al "
        Tipo_Estrazione += [Global].Conv(DateTimeADataDoc.DateValue, VariantType.String, "")

        ' ......... EVASIONE
        If RBEvasiEvasi.IsChecked = True Then
            ' RBEvasiTutti adds no condition, so both fulfilled and open requests are returned.
            Where = Where & " AND TO_EVASO = " & CSQL(True, ClsB_Base.ConvSQL.Boolean, False)
        End If
        If RBEvasiNonEvasi.IsChecked = True Then
            Where = Where & " AND TO_EVASO = " & CSQL(False, ClsB_Base.ConvSQL.Boolean, False)
        End If


        ' SELEZIONE FINALE
        '--------------------------

        Where = Where & " ORDER BY " & "TO_DATAORD" & " DESC"
        ' Rows with the same order date are ordered by number, highest first.
        Where = Where & ", " & "TO_NUMERO" & " DESC"

        Return Where
    End Function

    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        '----------------------

        If APPLICATION_ISEXTERNALUSER_SELLER_CODE <> "" Then
            Dim Cli As String = ""
            Try
                Cli = [Global].Conv(ComboCli.SelectedItem.Value, VariantType.String, "")
            Catch ex As Exception
            End Try
            If Cli = "" Then
                Messaggio("Inserire il cliente", "", True, False, False)
            End If
        End If

        '---------------------------


        Dim DD As New WWW_ECommerce(0, False, Nothing, Nothing, Nothing, Nothing)


        Dim SLC As String = ComponiSELEZ(False)
        ' The refresh path replaces the rows only and returns before the row trigger is added a
        ' second time.
        If ReloadDataSetOnly = True Then
            DD.LoadGridWpf_ReloadDataSet(UC_ListWiew, SLC, SoloCampi, Nothing, "")
            Exit Sub
        End If
        DD.LoadGridWpf(UC_ListWiew, SLC, SoloCampi, False, False, Nothing, "")

        ' Rows whose TO_EVASO is True are drawn in green.
        Me.UC_ListWiew.AddRowDataTrigger("TO_EVASO", "True", Colors.Green, Nothing, Nothing, True, Nothing)

    End Sub
#Region "Crea File XML"

    Public Sub StampaTutto(ByVal sender As Object, ByVal e As System.EventArgs)
        StampaTuttiDoc()
    End Sub

    Public Sub StampaTuttiDoc()
        Dim DD As ClsB_Base.DBClass
        Dim Printer As Object

        If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )", "", True, False, False)
            Exit Sub
        End If

        Dim DataRowView As DataRowView

        Dim cod_font As Long
        Try
            ' Only the first selected row is checked for TO_NUMERO. This means a hidden id column
            ' is reported before the printer dialog appears.
            DataRowView = UC_ListWiew.ListView1.SelectedItems(0)
            cod_font = [Global].Conv(DataRowView("TO_NUMERO"), VariantType.Long, "")
        Catch ex As Exception
            Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ", "", True, False, False)
            Exit Sub
        End Try

        DD = New ClsB_Base.DBClass
        ' When no printer is returned (for example the choice is abandoned), nothing is printed.
        Printer = DD.Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Office, False, "", True, "ASK", "", False)
        If Printer Is Nothing Then
            Exit Sub
        End If

        Dim OK As Boolean = True
        Dim numero As String = ""
        Try
            Me.Cursor = Cursors.Wait
            ' The selection is copied to a list before looping, so selection changes made during
            ' DoEvents do not alter the iteration.
            For Each DataRowView2 As DataRowView In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
                Form.DoEvents()

                Dim NUM As Long = [Global].Conv(DataRowView2("TO_NUMERO"), VariantType.Long, "")
                Dim Doc As New WWW_ECommerce(NUM, True, Nothing, Nothing, Nothing, Nothing)

                ' Rebuilt for each row, e.g. "N. 125 - <date>". If a document fails, the error
                ' message names the one being processed.
                numero = ""
                numero += "N. "
                numero += [Global].Conv(Doc.Numero, VariantType.String, "")
                numero += " - "
                numero += [Global].Conv(Doc.Num_Es.Data, VariantType.String, "")


                Dim Msg As String = Traduci("Elaborazione in corso", GlobalLanguage.Current, True, True, False) & " : " & numero
                LabelEstr_SetText(UC_MenuBar.LabelEstr, Msg, True)
                Form.DoEvents()
                ' forza la stampante
                Doc.SetPrinterOffice(Printer, True, "", Nothing, "", "", "")
                Doc.Stampa("")
            Next


            LabelEstr_SetText(UC_MenuBar.LabelEstr, "", True)
            Me.Cursor = Nothing
        Catch ex As Exception
            Me.Cursor = Nothing
            Messaggio(Traduci("Operazione fallita", GlobalLanguage.Current, True, True, False) & " : " & numero, "", True, False, False)
        End Try


        ' This runs even after a failure, so the documents handled before the error are still sent
        ' to the printer.
        DD.Stampa_DbClassEseguiStampa(Printer, False, True, False, True)

    End Sub


#End Region

End Class
