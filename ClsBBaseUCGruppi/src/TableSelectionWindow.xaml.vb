' Presents a list of tables that the caller registers and opens the chosen one in an editor.
' Callers first call CreateListFields once for each field, then CreateTable, which moves those
' pending fields into a new entry. On load, each entry's translated description fills the list
' box. A single entry, or one whose table name matches TableName_Redirect, is opened right away
' and the window closes. ApriTabella decides which form edits the selected table.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.Form
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Global

Public Class TABE00_WPF
    ''' <summary>
    ''' This is a 1-based VB Collection filled in CreateTable call order, so list box index i maps
    ''' to item i + 1.
    ''' </summary>
    Public TableManagerFunctions As New Collection
    ''' <summary>
    ''' Slot 0 is never used: fields start at index 1, and the array is reset to one empty slot
    ''' after each CreateTable.
    ''' </summary>
    Private ListFields As FieldDataGrid() = Nothing 'Campi per la nuova creazione

    Public TableName_Redirect As String = ""

    Public Sub New()
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ReDim ListFields(0)
        ' Aggiungere il codice di inizializzazione dopo la chiamata InitializeComponent().
    End Sub

    Private Sub TABE00_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Elenco Tabelle", True, True)
        Dim StrTab As TableManagerFunction
        For Each StrTab In TableManagerFunctions
            ListBoxTable.Items.Add(ClsB_Base.Global.Traduci(StrTab.Description, 98, True, True, False))
        Next
        ' When the form permission check fails, the cancel button is hidden.
        If Not IsFormPermit(Me.Name, "", FormPermit_Verify.AllowEnter) Then btnCancel.Visibility = Windows.Visibility.Hidden

        ' With only one table there is nothing to choose, so it is opened directly and the window
        ' closes.
        If ListBoxTable.Items.Count = 1 Then
            ListBoxTable.SelectedIndex = 0
            ApriTabella()
            btnCancel_Click(Me, Nothing)
            Exit Sub
        End If

        ' n counts 1-based positions, so position n selects list index n - 1.
        Dim n As Integer = 0
        For Each StrTab In TableManagerFunctions
            n += 1
            If StrTab.TableName <> "" Then
                If StrTab.TableName = TableName_Redirect Then
                    ListBoxTable.SelectedIndex = n - 1
                    ApriTabella()
                    btnCancel_Click(Me, Nothing)
                    Exit For
                End If
            End If
        Next
        ' With no entries, Items(0) throws; the error is swallowed.
        Try
            ListBoxTable.ScrollIntoView(ListBoxTable.Items(0))
        Catch ex As Exception

        End Try
    End Sub

    Public Sub CreateListFields(ByVal FieldName As String, Optional TabName As String = "", Optional Description As String = "",
                                Optional MaxLength As Integer = Nothing, Optional Width As Integer = Nothing)

        Dim wField As New FieldDataGrid
        wField.FieldName = FieldName
        wField.TabName = TabName
        wField.Description = Description
        wField.MaxLength = MaxLength
        wField.Width = Width
        ' For example, after two calls on a fresh array, UBound goes from 0 to 1 to 2, so the
        ' fields sit at indices 1 and 2.
        Dim n As Integer = UBound(ListFields) + 1
        ReDim Preserve ListFields(n)
        ListFields(n) = wField
    End Sub

    Public Sub CreateTable(ByVal Description As String, ByVal TableName As String, Optional ByVal TableWhere As String = "", Optional ByVal TableOrder As String = "", Optional ByVal TypeSave As String = "", Optional ByVal DbClassLnk As DBClass = Nothing, Optional ByVal XMLFileName As String = "", Optional PersForm As System.Windows.Forms.Form = Nothing, Optional PersFormWpf As Object = Nothing)
        Dim i As Integer
        ' InStr is 1-based and returns 0 when the text is absent. So "ID > 5" becomes "WHERE ID >
        ' 5", while text that already contains WHERE in any case is kept as is.
        Dim n As Integer = InStr(UCase(TableWhere), "WHERE")
        If n = 0 And TableWhere <> "" Then
            TableWhere = "WHERE " & TableWhere
        End If
        n = InStr(UCase(TableOrder), "ORDER BY")
        If n = 0 And TableOrder <> "" Then
            TableOrder = "ORDER BY " & TableOrder
        End If

        Dim wStrTab As TableManagerFunction
        wStrTab.Description = Description
        wStrTab.TableName = TableName
        wStrTab.TableWhere = TableWhere
        wStrTab.TableOrder = TableOrder
        wStrTab.FieldAutoIncr = TypeSave
        ' Slot 0 is kept as Nothing so that field indices match those of ListFields.
        ReDim wStrTab.AListFields(0)
        wStrTab.AListFields(0) = Nothing
        For i = 1 To UBound(ListFields)
            ReDim Preserve wStrTab.AListFields(i)
            wStrTab.AListFields(i) = ListFields(i)
        Next
        wStrTab.DbClassLnk = DbClassLnk
        wStrTab.XMLFile = XMLFileName
        wStrTab.PersForm = PersForm
        wStrTab.PersFormWpf = PersFormWpf

        TableManagerFunctions.Add(wStrTab)
        ReDim ListFields(0)
    End Sub


    Private Sub ListBoxTable_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListBoxTable.SelectionChanged
        ApriTabella()
    End Sub

    ''' <summary>
    ''' Tries the handlers in order: the WinForms PersForm, then the WPF PersFormWpf, then a
    ''' DbClassLnk that names a management DLL, then TableEditWindow as the default. It returns True
    ''' once a dialog closes and False after showing an exception's message. With no selection it
    ''' exits with the default False.
    ''' </summary>
    Public Function ApriTabella() As Boolean
        Try
            Dim wStr As New TableManagerFunction
            If ListBoxTable.SelectedIndex < 0 Then Exit Function

            wStr = TableManagerFunctions.Item(ListBoxTable.SelectedIndex + 1)
            If Not wStr.PersForm Is Nothing Then

                wStr.PersForm.ShowDialog()
                ' Clearing the selection lets the same entry be picked again. The resulting
                ' SelectionChanged stops at the index < 0 check.
                ListBoxTable.SelectedIndex = -1
                Return True
            ElseIf Not wStr.PersFormWpf Is Nothing Then
                wStr.PersFormWpf.Owner = Me
                wStr.PersFormWpf.ShowDialog()
                ListBoxTable.SelectedIndex = -1
                Return True
            End If

            If Not wStr.DbClassLnk Is Nothing Then
                If wStr.DbClassLnk.WindowGestione_DLL <> "" Then
                    Dim frm As TableEditorWindow
                    ' An error while checking or running the TABE02 handler is ignored, and the
                    ' code falls through to TableEditorWindow.
                    Try
                        If Mid(wStr.DbClassLnk.WindowGestione_Nome, 1, 6) = "TABE02" Then
                            wStr.DbClassLnk.WindowGestione_Esegui(Nothing)
                            ListBoxTable.SelectedIndex = -1
                            Return True
                        End If
                    Catch ex As Exception
                    End Try
                    frm = New TableEditorWindow
                    frm.SetWindows(wStr.Description,
                                   wStr.TableName, _
                                   wStr.DbClassLnk, _
                                   wStr.XMLFile, _
                                   wStr.AListFields, _
                                   wStr.FieldAutoIncr)
                    frm.ShowDialog()
                    ListBoxTable.SelectedIndex = -1
                    Return True
                End If
            End If

            ' This is reached when there is no custom form and no DbClassLnk with a management DLL
            ' name.
            Dim frmc As New TableEditWindow
            frmc.SetWindows(wStr.Description, _
                     wStr.TableName, _
                     wStr.DbClassLnk, _
                     wStr.XMLFile, _
                     wStr.AListFields, _
                     wStr.FieldAutoIncr)
            frmc.ShowDialog()

            ListBoxTable.SelectedIndex = -1
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs)
        ' Setting DialogResult closes a window that was opened with ShowDialog.
        DialogResult = True
    End Sub

End Class
