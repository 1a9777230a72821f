' Shows the size and colour lists in two combo boxes and opens an edit dialog for whichever entry
' the user picks. It also builds table definitions for TableManagerFunctions in two steps.
' CreateListFields is called once per field to stage it in ListFields. CreateTable then copies the
' staged fields into a new TableManagerFunction and clears the staging array, so each table takes
' only the fields queued since the previous CreateTable.
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base

Public Class TableListWindow

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ListFields = New FieldDataGrid(0) {}

    End Sub

    Private Sub TABE08E_WPF_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Me.Owner = Nothing
        Me.Hide()
    End Sub

    Private Sub TABE08E_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        GlobalF35.SetWindow(Me, "Elenco Tabelle", True)
        ' The window is hidden on Closing, so it can be reused as part of a list of windows.
        GeaForm.VerificaCodiceIdentificazione(False)

        Me.WindowStyle = Windows.WindowStyle.None

        Me.CaricaListe()

        ' Users without write permission on this form lose the cancel button.
        If Not ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.Write) Then
            Me.btnCancel.Visibility = Windows.Visibility.Hidden
        End If

    End Sub

    Public TableManagerFunctions As Collection = New Collection
    Private ListFields() As FieldDataGrid = Nothing

    Public Sub CaricaListe()
        LormeTo.Gea.SetComboBox_TaglieColori(Me.ComboBoxTC_Taglie, "T")
        ' The first item becomes the marker that the selection handlers treat as a request to
        ' create a new entry.
        Me.ComboBoxTC_Taglie.Items(0) = "* NUOVO *"
        LormeTo.Gea.SetComboBox_TaglieColori(Me.ComboBoxTC_Colori, "C")
        Me.ComboBoxTC_Colori.Items(0) = "* NUOVO *"

    End Sub


    Public Sub CreateListFields(ByVal FieldName As String, _
                                Optional ByVal TabName As String = "", _
                                Optional ByVal Description As String = "", _
                                Optional ByVal MaxLength As Integer = 0, _
                                Optional ByVal Width As Integer = 0)
        Dim TField As New FieldDataGrid

        TField.FieldName = FieldName
        TField.TabName = TabName
        TField.Description = Description
        TField.MaxLength = MaxLength
        TField.Width = Width

        ' This appends after the last slot. From the initial one-slot array, two calls leave
        ' fields at indexes 1 and 2 with UBound 2.
        Dim Cnt As Integer = UBound(ListFields) + 1
        ReDim Preserve ListFields(Cnt)
        ListFields(Cnt) = TField

    End Sub

    Public Sub CreateTable(ByVal Description As String, _
                           ByVal TableName As String, _
                           Optional ByVal TableWhere As String = "", _
                           Optional ByVal TableOrder As String = "", _
                           Optional ByVal FieldAutoIncr As String = "", _
                           Optional ByVal DbClassLnk As DBClass = Nothing, _
                           Optional ByVal XMLFileName As String = "", _
                           Optional ByVal PersForm As System.Windows.Forms.Form = Nothing)
        Dim Cnt As Integer
        Dim x As Integer

        '-------------------------------
        x = InStr(UCase(TableWhere), "WHERE", CompareMethod.Binary)
        If x = 0 And TableWhere <> "" Then TableWhere = "WHERE " & TableWhere

        x = InStr(UCase(TableOrder), "ORDER BY", CompareMethod.Binary)
        If x = 0 And TableOrder <> "" Then TableOrder = "ORDER BY " & TableOrder

        Dim TTab As New TableManagerFunction
        TTab.Description = Description
        TTab.TableName = TableName
        TTab.TableWhere = TableWhere
        TTab.TableOrder = TableOrder
        TTab.FieldAutoIncr = FieldAutoIncr
        ' Index 0 mirrors the placeholder slot of ListFields.
        ReDim TTab.AListFields(0)
        TTab.AListFields(0) = New FieldDataGrid


        ' If no fields were staged, UBound is 0 and the loop does not run.
        For Cnt = 1 To UBound(ListFields)
            ReDim Preserve TTab.AListFields(Cnt)
            TTab.AListFields(Cnt) = ListFields(Cnt)

        Next

        TTab.DbClassLnk = DbClassLnk
        TTab.XMLFile = XMLFileName
        TTab.PersForm = PersForm

        '-------------------------------
        TableManagerFunctions.Add(TTab)


        ' This resets staging to the single placeholder slot for the next table.
        ReDim ListFields(0)

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Try
                'Appartiene ad una lista di finestre
                Me.Owner = Nothing
            Catch ex As Exception
            End Try
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ComboBoxTC_Taglie_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTC_Taglie.SelectionChanged
        If Me.ComboBoxTC_Taglie.SelectedItem Is Nothing Then Exit Sub

        Dim sValue As String = ""
        Try
            ' The selected value is read as an object's text first. The next attempt overwrites it
            ' when the value converts directly to a string.
            sValue = Me.ComboBoxTC_Taglie.SelectedValue.text
        Catch ex As Exception
        End Try
        Try
            sValue = Me.ComboBoxTC_Taglie.SelectedValue
        Catch ex As Exception
        End Try


        Dim EN As Boolean = False
        ' Choosing the marker opens the dialog with an empty code and the new-entry flag set.
        If sValue = "* NUOVO *" Then
            sValue = ""
            EN = True
        End If


        Dim Dial As New SizeColorEditWindow("T", sValue, EN)

        Dial.Owner = Me
        Dial.ShowDialog()

        ' The list is reloaded because the dialog may have added or changed entries.
        CaricaListe()

        ' Clearing the selection lets the same item be picked again. The SelectionChanged this
        ' raises stops at the Nothing check.
        Me.ComboBoxTC_Taglie.SelectedItem = Nothing

    End Sub

    Private Sub ComboBoxTC_Colori_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTC_Colori.SelectionChanged
        If Me.ComboBoxTC_Colori.SelectedItem Is Nothing Then Exit Sub

        Dim sValue As String = ""
        Try
            sValue = Me.ComboBoxTC_Colori.SelectedValue.text
        Catch ex As Exception
        End Try
        Try
            sValue = Me.ComboBoxTC_Colori.SelectedValue
        Catch ex As Exception
        End Try


        Dim EN As Boolean = False
        If sValue = "* NUOVO *" Then
            sValue = ""
            EN = True
        End If


        ' This is the same flow as the sizes handler, with "C" selecting colours.
        Dim Dial As New SizeColorEditWindow("C", sValue, EN)

        Dial.Owner = Me
        Dial.ShowDialog()

        CaricaListe()

        Me.ComboBoxTC_Colori.SelectedItem = Nothing

    End Sub


End Class
