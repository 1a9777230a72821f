' Builds a reduced copy of the parent DiagramsForm's Matrix, where row 0 holds column headers and
' column 0 holds row labels. On load, one list gets every header. Two more lists get the headers
' not named in the parent's NonNumColumn, so all of those columns start out selected. The add and
' remove buttons, and the double-clicks that reuse them, edit the selected list, and each edit
' rechecks the minimum-value box. OK writes the new matrix, the X title and the minimum value back
' to the parent, then closes.
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Global.Translate

Partial Public Class DiagramsForm_SelectColumn_WPF
    ''' <summary>
    ''' Must be set before the window loads, because every handler reads and writes the parent's
    ''' data through it.
    ''' </summary>
    Public fPadre As DiagramsForm = Nothing


    'Segue le procedure per operare sugli eventi
    Private Sub DiagramsForm_SelectColumn_WPF_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles MyBase.Loaded
        If fPadre Is Nothing Then Me.Close()
        SetWindow(Me, fPadre.Text, True, True)
        '
        txtHeader.Text = fPadre.Text
        '
        BtnDel.Content = "<"
        BtnDelAll.Content = "<<"
        '
        Dim c As Integer
        '
        For c = 1 To UBound(fPadre.Matrix, 2)
            ListBoxHeader.Items.Add(Conv(fPadre.Matrix(0, c), vbString))
            Dim FoundNonNumColumn As Boolean = False
            For Each NonNumColumn As String In fPadre.NonNumColumn
                ' The match ignores case, so "total" matches a NonNumColumn entry "TOTAL", and
                ' that header then appears only in ListBoxHeader.
                If UCase(Conv(fPadre.Matrix(0, c), vbString)) = UCase(NonNumColumn) Then FoundNonNumColumn = True
            Next
            '
            If FoundNonNumColumn = False Then
                ListBoxAll.Items.Add(Conv(fPadre.Matrix(0, c), vbString))
                ListBoxSelez.Items.Add(Conv(fPadre.Matrix(0, c), vbString))
            End If
        Next
        VerificaRigheSelezionate()
    End Sub
    '
    Public Sub VerificaRigheSelezionate()
        LabelValMin.Visibility = Windows.Visibility.Hidden
        TxtValMin.Visibility = Windows.Visibility.Hidden
        If ListBoxSelez.Items.Count = 1 Then
            LabelValMin.Visibility = Windows.Visibility.Visible
            TxtValMin.Visibility = Windows.Visibility.Visible
        End If
    End Sub
    Private Sub btnOk_Click(sender As Object, e As Windows.RoutedEventArgs)
        Dim c As Integer = 0
        Dim r As Integer = 0
        Dim i As Integer = 0
        Dim Indici As New ArrayList
        Indici.Clear()
        ' Indici collects the columns picked in ListBoxHeader, whose values are appended to each
        ' row's label below.
        For c = 0 To UBound(fPadre.Matrix, 2)
            For Each itm As Object In ListBoxHeader.SelectedItems
                If Conv(itm, vbString) = Conv(fPadre.Matrix(0, c), vbString) Then
                    Indici.Add(c)
                    Exit For
                End If
            Next
        Next
        Dim CColumn As New ArrayList
        Dim i2 As Integer
        CColumn.Clear()

        ' CColumn follows the order of ListBoxSelez, so the new matrix keeps the user's column
        ' order; a header repeated in the matrix adds each of its columns.
        For i = 0 To ListBoxSelez.Items.Count - 1
            For c = 0 To UBound(fPadre.Matrix, 2)
                If Conv(ListBoxSelez.Items(i), vbString) = Conv(fPadre.Matrix(0, c), vbString) Then CColumn.Add(c)
            Next
        Next
        '
        If CColumn.Count < 1 Then '1 xchè escludo già la colonna in posizione Zero
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If
        ' Has one column more than CColumn, because index 0 keeps the row label.
        Dim newMatrix(UBound(fPadre.Matrix, 1), CColumn.Count) As String

        r = 0
        c = 0
        For r = 0 To UBound(fPadre.Matrix, 1)
            '
            newMatrix(r, 0) = Conv(fPadre.Matrix(r, 0), vbString)
            '
            For Each c In Indici
                ' Each value is appended with a trailing space and no separator before the first
                ' one, so label "Jan" with values "2020" and "A" gives "Jan2020 A ".
                newMatrix(r, 0) = newMatrix(r, 0) + Conv(fPadre.Matrix(r, c), vbString) + " "
            Next
            '
            i2 = 0
            ' i2 reaches 1 for the first selected column, so the label column 0 is not
            ' overwritten.
            For Each c In CColumn
                i2 += 1
                newMatrix(r, i2) = Conv(fPadre.Matrix(r, c), vbString)
            Next
        Next

        ' Row 0's label cell, built from the headers in the same way, becomes the X title only
        ' when it is not empty.
        If Conv(newMatrix(0, 0), vbString) <> "" Then fPadre.Title_X = newMatrix(0, 0)
        fPadre.Matrix = newMatrix
        fPadre.ValueMinPieChart = Conv(TxtValMin.Text, vbDouble)
        Me.Close()
    End Sub
    '
    Private Sub ListBoxSelez_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles ListBoxSelez.MouseDoubleClick
        BtnDel_Click(Me, Nothing)
    End Sub
    '
    Private Sub ListBoxAll_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles ListBoxAll.MouseDoubleClick
        BtnSelez_Click(Me, Nothing)
    End Sub
    '
    Private Sub BtnSelez_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnSelez.Click
        ' Any failure during the duplicate check is ignored and the add goes ahead.
        Try
            Dim i As Integer
            For i = 0 To ListBoxSelez.Items.Count - 1
                ' Items are compared as strings, so a column already selected is refused with a
                ' message.
                If Conv(ListBoxSelez.Items(i), vbString) = Conv(ListBoxAll.SelectedValue, vbString) Then
                    Messaggio(Conv(ListBoxAll.SelectedValue, vbString) + " " + Traduci("già selezionato"))
                    Exit Sub
                End If
            Next
        Catch ex As Exception

        End Try
        If ListBoxAll.SelectedItem Is Nothing Then
            Messaggio("Selezionare la riga da aggiungere")
            Exit Sub
        End If
        ListBoxSelez.Items.Add(ListBoxAll.SelectedItem)
        VerificaRigheSelezionate()
    End Sub
    '
    Private Sub BtnDel_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnDel.Click
        If ListBoxSelez.SelectedItem Is Nothing Then
            Messaggio("Selezionare la riga da eliminare")
            Exit Sub
        End If
        ListBoxSelez.Items.Remove(ListBoxSelez.SelectedItem)
        VerificaRigheSelezionate()
    End Sub
    '
    Private Sub BtnDelAll_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnDelAll.Click
        ListBoxSelez.Items.Clear()
        VerificaRigheSelezionate()
    End Sub
    '
    Private Sub BtnSelAll_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnSelAll.Click
        ' Replaces the selection, rather than extending it, with every offered column in
        ' ListBoxAll order.
        ListBoxSelez.Items.Clear()
        Dim i As Integer
        For i = 0 To ListBoxAll.Items.Count - 1
            ListBoxSelez.Items.Add(ListBoxAll.Items(i))
        Next
        VerificaRigheSelezionate()
    End Sub
End Class
