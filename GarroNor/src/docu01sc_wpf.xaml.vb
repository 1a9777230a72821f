' Shows a dialog for editing a list of payment installments, each a due date and an amount. On
' load, the text in LS_Scadenze is parsed line by line into the shared eScadenze value and stored
' in cScadenze, keyed by date. The list box is then rebuilt from that collection. Add and delete
' act on the date in the date picker, and selecting a row loads its values back into the inputs.
' On confirm the collection is written back into LS_Scadenze and the dialog returns True.
#Region " Imports "

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo

#End Region

Partial Public Class PaymentScheduleWindow

#Region " Membri e Proprietà Pubbliche "

    ''' <summary>
    ''' Caller-supplied input and output text: one installment per line, with the date in column 1
    ''' and the amount in column 2, separated by ";".
    ''' </summary>
    Public LS_Scadenze As String = ""
    Public eScadenze As Documenti_Scadenza

    ''' <summary>
    ''' Keyed by the date as a string, so there is at most one installment per date.
    ''' </summary>
    Public cScadenze As New Collection

#End Region

#Region " Event Handlers "

#Region " Mouse "

    Private Sub DOCU01SC_WPF_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles DOCU01SC_WPF.MouseLeftButtonDown
        Me.DragMove() ' permette di trascinare la Window tenendo premuto il tasto sinistro del mouse
    End Sub

#End Region

    Private Sub DOCU01SC_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' setta la Window corrente 
        GlobalF35.SetWindow(Me, "Scadenze", True, False)

        GeaForm.VerificaCodiceIdentificazione(False)

        ' determina la pagina di help in linea
        [Global].VENDOR_SITE_HELP_PAGETOVIEW = "ORDI00"

        Dim DisabledAutoSaveClose As Boolean = False
        ' Auto-save on close is disabled when the user lacks write permission on this form or the
        ' global update flag is off.
        If Not Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) Or Not Gea.GBL_AGGIORNA_LISTINI Then
            DisabledAutoSaveClose = True
        End If

        UC_MenuBarPopup.SetControl(False, True, DisabledAutoSaveClose)

        ' The menu bar's save and exit commands run the same handlers as OK and Cancel.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        Me.DT_DataDoc.DateValue = Now.Date

        [Global].ClearCollection(cScadenze)
        Dim ks As ArrayList = [Global].ConvMemoToArrayList(LS_Scadenze)

        For Each R As String In ks
            ' Parsing stops at the first empty line, so any lines after a blank one are ignored.
            If R = "" Then Exit For
            eScadenze.ScadRata = [Global].Conv([Global].GetValueFromColumn(R, 1, ";"), VariantType.Date, "")
            eScadenze.ImpRata = [Global].Arrotonda([Global].Conv([Global].GetValueFromColumn(R, 2, ";"), VariantType.Double, ""), Gea.GBL_ARROTONDAMENTO_EURO, False)
            cScadenze.Add(eScadenze, eScadenze.ScadRata)
        Next

        CaricaListBox()

        Me.DT_DataDoc.ToolTip = "Data Scadenza della Rata"
        Me.TextImporto.ToolTip = "Importo della Rata"
        Me.ListBoxScadenze.ToolTip = "Lista Scadenze Convenute"

        Me.DT_DataDoc.Focus()

    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        [Global].Wait(0.1!)
        Dim eDocumenti As New Documenti

        LS_Scadenze = ""
        ' Builds one line per installment in collection order, each ending with a line break, so
        ' the result ends with vbCrLf.
        For Each eScadenze In cScadenze
            Dim R As String = eDocumenti.Format_RigaScadenza(eScadenze)
            LS_Scadenze = LS_Scadenze & R & vbCrLf
        Next

        Me.DialogResult = True


    End Sub

    Private Sub BtnSelez_Click(sender As Object, e As RoutedEventArgs) Handles BtnSelez_Up.Click

        Dim DataPag As Date = [Global].Conv(Me.DT_DataDoc.DateValue, VariantType.Date, "")
        Dim ImpPags As Double = [Global].Arrotonda([Global].Conv(Me.TextImporto.Text, VariantType.Double, ""), Gea.GBL_ARROTONDAMENTO_EURO, False)

        ' An amount that rounds to zero is rejected with a message, and nothing is stored.
        If ImpPags = 0 Then
            [Global].Messaggio("Inserire l'importo", "", True, False, False)
            Exit Sub
        End If

        eScadenze.ScadRata = DataPag
        eScadenze.ImpRata = ImpPags

        ' Removing first lets the following Add replace an existing installment for that date
        ' instead of failing on a duplicate key. A replaced entry moves to the end of the list.
        Try
            cScadenze.Remove(CStr(DataPag))
        Catch ex As Exception
        End Try
        Try
            cScadenze.Add(eScadenze, CStr(DataPag))
        Catch ex As Exception
        End Try

        CaricaListBox()

    End Sub

    ''' <summary>
    ''' Deletes the installment whose date is in the picker, not the selected row. Errors, such as
    ''' the date not being present, are ignored.
    ''' </summary>
    Private Sub BtnDel_Click(sender As Object, e As RoutedEventArgs) Handles BtnDel_Up.Click
        Try
            Dim DataPag As Date = [Global].Conv(Me.DT_DataDoc.DateValue, VariantType.Date, "")

            Try
                cScadenze.Remove(CStr(DataPag))
                CaricaListBox()
            Catch ex As Exception
            End Try

        Catch ex As Exception
        End Try

    End Sub

    Public Sub CaricaListBox()

        Dim R As String

        ' A monospaced font keeps the fixed-width date column (10 characters) and amount column
        ' (15 characters) aligned.
        Me.ListBoxScadenze.FontFamily = New FontFamily("Courier New")
        Me.ListBoxScadenze.Items.Clear()
        For Each eScadenze In cScadenze
            R = ""
            R &= [Global].ConvSSFixedLength([Global].ConvDS(eScadenze.ScadRata), 10, False) & " - "
            R &= [Global].ConvNSFormat(eScadenze.ImpRata, 2, 15, True, True, False, False)
            Me.ListBoxScadenze.Items.Add(R)
        Next

    End Sub

    Private Sub ListBoxScadenze_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBoxScadenze.SelectionChanged
        Try

            ' The first 10 characters are the date written by CaricaListBox and serve as the
            ' collection key. Errors, such as having no selection after the list is cleared, are
            ' ignored.
            Dim DataScad As Date = [Global].Conv(Mid(CStr(ListBoxScadenze.SelectedItem), 1, 10), VariantType.Date, "")
            eScadenze = cScadenze(CStr(DataScad))

            Me.DT_DataDoc.DateValue = DataScad
            Me.TextImporto.Text = [Global].Arrotonda(eScadenze.ImpRata, Gea.GBL_ARROTONDAMENTO_EURO, False)

        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
