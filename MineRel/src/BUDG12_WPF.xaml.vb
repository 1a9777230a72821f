' A WPF window that runs a management-control extraction over a date range, with optional
' customer/supplier and article filters, then lists the results and opens the order, transport
' document or invoice behind a row. Loading sets the defaults, locks the temporary extract under
' the window's Name and wires the menu bar's go action to FGo. Closing releases that lock. FGo can
' recalculate through Budget after the user confirms, then fills the list view. Row clicks and the
' Funzioni menu both go through MostraDocumento, which reads a number from the row's reference
' column and picks a form by document type and cycle.
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base
Imports ClsB_Base.GlobalF35

Public Class DocumentFlowWindow
    ''' <summary>
    ''' Incremented on each FGo run that passes the Attivi/Passivi check and reset to zero when the
    ''' window closes.
    ''' </summary>
    Public ProcessNumber As Integer = 0

    Private Sub BUDG12_WPF_Closed(sender As Object, e As System.EventArgs) Handles Me.Closed
        ProcessNumber = 0
        ' Pairs with TemporaryExtractForm_Lock in Loaded, which uses the same Name key, so the
        ' lock lasts as long as the window.
        LormeTo.Gea.TemporaryExtractForm_UnLock(Name)
    End Sub


    Private Sub BUDG12_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Flusso Documenti", True)
        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        AddHandler UC_MenuBar.FGo, Sub() FGo(True, False)
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        'blocco funzioni
        LormeTo.Gea.TemporaryExtractForm_Lock(Name)
        'Link Table
        GarroNor.ALRINO.SetLinkTables(LinkTableCliFor, LormeTo.GEA_SetLinkTable.Anag, "Cliente/Fornitore", "", True, True, False)

        ' The default range starts on the first day of the previous month. Run on the 15th of
        ' month 3, D1 falls in month 2 and the string becomes "01/2/<year>". In January,
        ' AddMonths(-1) moves to December of the previous year, so D1.Year carries the right year.
        Dim D1 As Date = Now.AddMonths(-1)
        DateTimeDaDataEstr.DateValue = ClsB_Base.Conv("01" & "/" & D1.Month & "/" & D1.Year, VariantType.Date, "")
        ' The range ends on the last day of the current month.
        DateTimeADataEstr.DateValue = UltimoDelMese(Now.Month, Now.Year)

        GarroNor.ALRINO.SetLinkTables(LinkTableCodArt, LormeTo.GEA_SetLinkTable.Magaz, "", "", True, True, False)

        ' Setting CheckBoxEstrai fires its Checked handler when the value changes, which enables
        ' Panel1 and Panel2.
        CheckBoxEstrai.IsChecked = True
        CheckBoxAttivi.IsChecked = True
        CheckBoxPassivi.IsChecked = True
        CheckBoxEstrai.IsChecked = True

        CreaBarraMenu()

        ' The list stays hidden until the first FGo run makes it visible.
        UC_ListWiew.Visibility = Visibility.Collapsed
    End Sub

    Sub CreaBarraMenu()
        Dim Enabled As Boolean = True
        Dim MIPrima = Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None)
        MIPrima.Items.Add(Wpf_SetMenuItem("Visualizza Ordine", Sub() VisOrdine(), "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))
        MIPrima.Items.Add(Wpf_SetMenuItem("Visualizza Documento di Trasporto", Sub() VisDDT(), "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))
        MIPrima.Items.Add(Wpf_SetMenuItem("Visualizza Fattura", Sub() VisFATTURA(), "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))
        UC_MenuBar.AddMenu(MIPrima)
    End Sub

    Public Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)
        ' At least one of active or passive documents must be chosen; otherwise the message is
        ' shown and nothing is extracted or listed.
        If Not CheckBoxAttivi.IsChecked And Not CheckBoxPassivi.IsChecked Then
            Wpf_MessageBox("Selezionare Documenti Attivi e/o Passivi", "", Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
            Exit Sub
        End If

        Dim Budget As New Budget(Nothing, Nothing)

        ' Recalculation runs only when Estrai is checked and the user answers Yes. The default
        ' button is Button2 (No). Skipping or declining still fills the list below from the data
        ' already extracted.
        If CheckBoxEstrai.IsChecked Then
            Dim S As String = ""
            S += ClsB_Base.Traduci("Questa operazione esegue il calcolo per il controllo di gestione", 98, True, True, False) & " dal " & ClsB_Base.Conv(DateTimeDaDataEstr.DateValue.Date, VariantType.String, "") & " " & "al" & " " & ClsB_Base.Conv(DateTimeADataEstr.DateValue.Date, VariantType.String, "") & vbCrLf
            S += ClsB_Base.Traduci("Se questa operzione è appena stata eseguita si consiglia di non ripeterla", 98, True, True, False) & vbCrLf
            S += ClsB_Base.Traduci("L'operazione potrebbe durare alcuni minuti", 98, True, True, False) & vbCrLf
            S += ClsB_Base.Traduci("Si vuole procedere ?", 98, True, True, False) & vbCrLf

            If Wpf_MessageBox(S, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.Yes Then
                ' The wait cursor covers the possibly long extraction, whose progress goes to the
                ' menu bar's ProgressBar1.
                Cursor = Input.Cursors.Wait
                Budget.EstraiControlloGestione(CheckBoxAttivi.IsChecked, CheckBoxPassivi.IsChecked, DateTimeDaDataEstr.DateValue, DateTimeADataEstr.DateValue, LinkTableCliFor.TxtCod.Text, LinkTableCodArt.TxtCod.Text, UC_MenuBar.ProgressBar1)
                Cursor = Nothing
            End If
        End If

        UC_ListWiew.Visibility = Visibility.Visible

        ProcessNumber += 1

        ' The listing uses the same filters as the extraction, plus the payment-verification flag
        ' and this window.
        Budget.EstraiControlloGestione2ListView_Wpf(UC_ListWiew, CheckBoxAttivi.IsChecked, CheckBoxPassivi.IsChecked, DateTimeDaDataEstr.DateValue, DateTimeADataEstr.DateValue, LinkTableCliFor.TxtCod.Text, LinkTableCodArt.TxtCod.Text, CheckBoxVerifPagam.IsChecked, Me)

    End Sub

    Private Sub CheckBoxEstrai_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CheckBoxEstrai.Checked
        CheckBoxEstrai_CheckedChanged()
    End Sub

    Private Sub CheckBoxEstrai_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CheckBoxEstrai.Unchecked
        CheckBoxEstrai_CheckedChanged()
    End Sub

    ''' <summary>
    ''' Panel1 and Panel2 are enabled only while Estrai is checked.
    ''' </summary>
    Private Sub CheckBoxEstrai_CheckedChanged()
        If CheckBoxEstrai.IsChecked Then
            Panel1.IsEnabled = True
            Panel2.IsEnabled = True
        Else
            Panel1.IsEnabled = False
            Panel2.IsEnabled = False
        End If
    End Sub


    ''' <summary>
    ''' A row click opens all three document kinds in the order ORD, DDT, FAT. Each kind without a
    ''' reference shows its own "Documento non presente" message.
    ''' </summary>
    Sub LV_Selection_Click(ByVal DRV As DataRowView)
        MostraDocumento(DRV, "ORD")
        MostraDocumento(DRV, "DDT")
        MostraDocumento(DRV, "FAT")
    End Sub

    Sub VisOrdine()
        ' SelectedIndex -1 means no row is selected.
        If UC_ListWiew.ListView1.SelectedIndex <> -1 Then
            Dim DRV = UC_ListWiew.ListView1.SelectedItem
            MostraDocumento(DRV, "ORD")
        Else
            Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If
    End Sub

    Sub VisDDT()
        If UC_ListWiew.ListView1.SelectedIndex <> -1 Then
            Dim DRV = UC_ListWiew.ListView1.SelectedItem
            MostraDocumento(DRV, "DDT")
        Else
            Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If
    End Sub

    Sub VisFATTURA()
        If UC_ListWiew.ListView1.SelectedIndex <> -1 Then
            Dim DRV = UC_ListWiew.ListView1.SelectedItem
            MostraDocumento(DRV, "FAT")
        Else
            Messaggio("Selezionare la riga da gestire", "", True, False, False)
        End If
    End Sub

    Sub MostraDocumento(ByVal DRV As DataRowView, ByVal Tipo As String)
        ' Only the value "Attivo" selects the customer-side forms; any other CICLO value goes to
        ' the passive branches.
        Dim CICLO As String = ClsB_Base.Conv(DRV!CICLO, VariantType.String, "")

        Dim Doc As String = ""
        Select Case Tipo
            Case "ORD"
                Doc = ClsB_Base.Conv(DRV!RIFORD, VariantType.String, "")
            Case "DDT"
                Doc = ClsB_Base.Conv(DRV!RIFDDT, VariantType.String, "")
            Case "FAT"
                Doc = ClsB_Base.Conv(DRV!RIFFATT, VariantType.String, "")
        End Select

        ' Only the first line and first tab-separated column of the reference text is used. The
        ' document number is taken from the text starting at the first "(".
        Dim Riga = ClsB_Base.CampoMemoRigaColonna(Doc, 1, 1, vbTab)
        Dim Pos = InStr(Riga, "(")
        If Pos > 0 Then
            ' Mid from Pos keeps the parenthesis, and the whole remainder is passed to Conv for
            ' conversion to Long.
            Dim N As Long = ClsB_Base.Conv(Mid(Riga, Pos), VariantType.Long, "")
            Select Case Tipo
                Case "ORD"
                    ' Only orders skip a non-positive number; DDT and FAT pass N through
                    ' unchecked.
                    If N > 0 Then
                        If CICLO = "Attivo" Then
                            GarroNor.ALRINO.FormGestioneOrdiniCliente(N, "A")
                        Else
                            GarroNor.ALRINO.FormGestioneOrdiniCliente(N, "P")
                        End If
                    End If
                Case "DDT"
                    If CICLO = "Attivo" Then
                        GarroNor.ALRINO.FormGestioneDDTCliente(N)
                    Else
                        GarroNor.ALRINO.FormGestioneFatturaFornitore(N)
                    End If
                Case "FAT"
                    If CICLO = "Attivo" Then
                        GarroNor.ALRINO.FormGestioneFattureCliente(N)
                    Else
                        GarroNor.ALRINO.FormGestioneFatturaFornitore(N)
                    End If
            End Select
        Else
            ' A reference with no "(" is treated as having no document.
            Messaggio("Documento non presente", "", True, False, False)
        End If

    End Sub

End Class
