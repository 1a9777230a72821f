' Shows one table in an editable grid and saves the user's edits back to where the rows came from,
' which is either an XML file or a database table. Callers pass the source and column settings
' through SetWindows before the window loads. The Loaded handler wires the menu bar and grid
' events and then calls LoadTable, which fills the grid and builds its columns. Columns come from
' a linked DBClass, from an explicit field list, or from the table itself. FSave asks for
' confirmation and then writes the whole DataSet to XML, pushes the changes through the grid's
' data adapter, or, under a web service, rewrites every row. Closing either hides the window or
' sets DialogResult, depending on the menu bar's DisableClose flag.
Imports Microsoft.Win32
Imports ClsB_Base
Imports System.ComponentModel
Imports System.Windows.Data
Imports System.Windows.Controls

Partial Public Class TableEditWindow
    Inherits System.Windows.Window
    Dim TableDescription As String = ""
    Dim TableName As String = ""
    ''' <summary>
    ''' When set, this supplies the table name, the grid columns, the defaults for new rows, row
    ''' validation and per-row saving.
    ''' </summary>
    Dim DbClassLnk As DBClass = Nothing
    Dim XMLFile As String = ""
    ''' <summary>
    ''' LoadTable reads this from index 1 upward, so element 0 is never used and an array of one
    ''' element counts as no field list.
    ''' </summary>
    Dim ListFields() As FieldDataGrid = Nothing
    ''' <summary>
    ''' The value "REUPDATEFROMCLASS", in any letter case, makes an adapter save also pass each
    ''' changed row to DbClassLnk.DataRow_Save.
    ''' </summary>
    Dim TypeSave As String = ""
    Public DataAdapter
    ''' <summary>
    ''' This is created only by LoadTable when no XML file is set, and its DataSet and adapter are
    ''' handed to the grid for later saves.
    ''' </summary>
    Private DBR As DBMaster
    ''' <summary>
    ''' FSave uses this index to pick the DataSet table it validates, updates and rewrites.
    ''' </summary>
    Dim NTab As Integer = 0
    ''' <summary>
    ''' This must run before the window loads, because the Loaded handler and LoadTable read these
    ''' fields. With every optional argument omitted, the window reads from the database and takes
    ''' its columns from the table itself.
    ''' </summary>
    Public Sub SetWindows(ByVal iTableDescription As String, ByVal iTableName As String, Optional ByVal iDbClassLnk As DBClass = Nothing, Optional ByVal iXMLFile As String = "", Optional ByVal iListFields() As FieldDataGrid = Nothing, Optional ByVal iTypeSave As String = "")
        TableDescription = iTableDescription
        TableName = iTableName
        DbClassLnk = iDbClassLnk
        XMLFile = iXMLFile
        ListFields = iListFields
        TypeSave = iTypeSave
    End Sub

    Public Sub New()
        Me.InitializeComponent()
    End Sub
    ''' <summary>
    ''' The button handlers test this menu-bar flag to hide the window instead of closing it.
    ''' Removing the window chrome also takes away the title-bar close button, so the menu bar
    ''' becomes the only way out.
    ''' </summary>
    Public Sub DisableClose()
        UC_MenuBar.DisableClose = True
        Me.WindowStyle = Windows.WindowStyle.None
    End Sub
    ''' <summary>
    ''' The handlers are attached before LoadTable so that grid events raised during loading already
    ''' have a target. The width is clamped to the screen width first, and the OK button is hidden
    ''' afterwards when the form is not permitted.
    ''' </summary>
    Private Sub TABE01_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Dim TmpTitolo As String
        TmpTitolo = [Global].Conv(Me.TableDescription, VariantType.String)
        If TmpTitolo = "" Then
            TmpTitolo = "Gestione Tabella"
        End If

        GlobalF35.SetWindow(Me, TmpTitolo)
        UC_MenuBar.SetControl(False, Nothing)
        AddHandler UC_MenuBar.FSave, AddressOf Me.btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf Me.btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf Me.EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        AddHandler UC_ListWiew_Table.Row_KeyManagement, AddressOf ListView_Row_KeyManagement
        AddHandler UC_ListWiew_Table.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        AddHandler UC_ListWiew_Table.Selection_Click, AddressOf LV_SelectionChanged

        If Me.Width > [Global].APPLICATION_SCREEN_WIDTH Then
            Me.Width = [Global].APPLICATION_SCREEN_WIDTH
        End If
        Me.LoadTable()
        If Not Form.IsFormPermit(Me.Name, "") Then
            btnOk.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
    Public Sub LV_SelectionChanged(DRV As DataRowView)

    End Sub
    Public Sub LV_Selection_Click_NRiga(ByVal NRiga As Integer)

    End Sub
    ''' <summary>
    ''' Fills the grid from XML or from a SELECT query, adds the columns, and finally sorts by the
    ''' first column.
    ''' </summary>
    Public Sub LoadTable()

        Dim I As Integer

        ' A linked DBClass overrides the table name given to SetWindows, which also changes the
        ' query below and which XML table is selected.
        If Not Me.DbClassLnk Is Nothing Then
            Me.TableName = Me.DbClassLnk.Table
        End If

        If Me.XMLFile <> "" Then
            Dim ds As New DataSet

            ds.ReadXml(Me.XMLFile)
            ' The grid is only told which table to show when the file holds several tables. In
            ' that case the last table whose name matches TableName wins, and with a single table
            ' the grid's own index is left unchanged.
            If ds.Tables.Count > 1 Then
                For I = 0 To ds.Tables.Count - 1
                    If ds.Tables(I).TableName = Me.TableName Then
                        UC_ListWiew_Table.NTab = I
                    End If
                Next
            End If

            UC_ListWiew_Table.SetControl(ds, False, True, "ALLOWINSDEL")
        Else
            DBR = New DBMaster
            ' This reads every row and column of the table. The adapter from this call is what
            ' FSave later uses to write changes back.
            DBR.Open("", Nothing, "SELECT * FROM " & Me.TableName)
            UC_ListWiew_Table.SetControl(DBR.DS, False, True, "ALLOWINSDEL", "", DBR.DataAdapter)
        End If

        If Not Me.DbClassLnk Is Nothing Then
            Me.DbClassLnk.LoadGridWpf_AddColumnFromDbClass(UC_ListWiew_Table)
        Else
            ' When there is no usable field list, every column of the loaded table is shown.
            If ListFields Is Nothing OrElse ListFields.Count <= 1 Then
                'Nessun campo specificato. Inserisce tutte le colonne della tabella
                UC_ListWiew_Table.AddColumnFromDataTable()
            Else
                Dim FieldName As String
                Dim Width As Integer
                Dim Title As String

                For I = 1 To UBound(ListFields)
                    FieldName = Me.ListFields(I).FieldName
                    Width = [Global].Conv(Me.ListFields(I).Width, VariantType.Integer)
                    ' A width of zero is derived from the field length times 10 and kept within 80
                    ' to 500. For example, length 5 gives 50, raised to 80; length 30 gives 300;
                    ' length 100 gives 1000, capped at 500.
                    If Width = 0 Then
                        Width = [Global].Conv(Me.ListFields(I).MaxLength, VariantType.Integer) * 10
                        If Width < 80 Then Width = 80
                        If Width > 500 Then Width = 500
                    End If
                    If Width = 0 Then Width = 120
                    Title = Me.ListFields(I).Description
                    UC_ListWiew_Table.AddColumn(FieldName, Width, Title, Nothing)
                Next
            End If
        End If
        ' Sorts ascending by the first column. Any failure here, such as a table with no columns,
        ' is ignored so that loading still completes.
        Try
            Dim Colonna As String = ""
            Colonna = UC_ListWiew_Table.table.Columns(0).ColumnName
            UC_ListWiew_Table.Sort(Colonna, ListSortDirection.Ascending)
        Catch ex As Exception
            Dim sRit = ""
        End Try
    End Sub
    ''' <summary>
    ''' Only the Insert function is acted on; every other function falls into the empty Case Else.
    ''' </summary>
    Public Sub ListView_Row_KeyManagement(ByVal Funct As [Global].GlobalManagementFunction, ByVal Riga As String)
        Select Case Funct
            Case [Global].GlobalManagementFunction.Insert
                ' The newly inserted row is taken to be the last row of the underlying table.
                Dim I As Integer = UC_ListWiew_Table.table.Rows.Count - 1

                If Not DbClassLnk Is Nothing Then

                    Dim DRW_new As System.Data.DataRow = UC_ListWiew_Table.table.Rows(I)
                    DbClassLnk.DataRow_SetDefault(DRW_new)
                End If

                ' The new row is assumed to appear at the top of the list unless the view's first
                ' sort is descending. In that case the last index is selected instead.
                Dim Top As Boolean = True
                Try
                    Dim view As ICollectionView
                    view = CollectionViewSource.GetDefaultView(UC_ListWiew_Table.ListView1.ItemsSource)
                    If view.SortDescriptions.Count > 0 Then
                        If view.SortDescriptions(0).Direction = ListSortDirection.Descending Then
                            Top = False
                        End If
                    End If
                Catch ex As Exception
                End Try

                ' Letting the UI process pending work gives the list a chance to create row
                ' containers before they are looked up below.
                Form.DoEvents()

                Try
                    UC_ListWiew_Table.ListView1.SelectedIndex = 0
                    If Top = False Then
                        UC_ListWiew_Table.ListView1.SelectedIndex = I
                    End If
                    Form.DoEvents()
                    UC_ListWiew_Table.ListView1.BringIntoView()
                    UC_ListWiew_Table.ListView1.Visibility = Windows.Visibility.Visible
                    UC_ListWiew_Table.Focus()
                    Form.DoEvents()
                    Try
                        ' The container is Nothing when the row has not been generated yet, for
                        ' example when it is scrolled out of view. The calls that follow then
                        ' throw, and the handler tells the user whether the row is at the top or
                        ' the bottom.
                        Dim Row As ListViewItem = CType(UC_ListWiew_Table.ListView1.ItemContainerGenerator.ContainerFromIndex(UC_ListWiew_Table.ListView1.SelectedIndex), ListViewItem)
                        Row.BringIntoView()
                        Row.Visibility = Windows.Visibility.Visible
                        Row.Focus()
                    Catch ex As Exception
                        Dim CommentoPosizione As String = "in testa"
                        If Top = False Then
                            CommentoPosizione = "in coda"
                        End If
                        Messaggio("La riga inserita si trova " & CommentoPosizione & " alla griglia")
                        Dim sRit As String = ""
                    End Try
                    Form.DoEvents()
                Catch ex As Exception
                    Dim sRit As String = ""
                End Try
            Case Else

        End Select
    End Sub
    ''' <summary>
    ''' When closing is disabled, the owner is detached and the window is only hidden, so the same
    ''' instance can be shown again. Otherwise DialogResult False ends the dialog.
    ''' </summary>
    Private Sub btnCancel_Click()
        If UC_MenuBar.DisableClose = True Then
            Try
                Me.Owner = Nothing
            Catch ex As Exception

            End Try
            Me.Hide()
            Exit Sub
        End If
        Me.ChiudeDBR()
        Me.DialogResult = False
    End Sub
    ''' <summary>
    ''' A False result from FSave keeps the window open. That covers a declined confirmation, a
    ''' failed validation and a caught error.
    ''' </summary>
    Private Sub btnOk_Click()
        If Me.FSave = False Then Exit Sub
        If UC_MenuBar.DisableClose = True Then

            Try
                Me.Owner = Nothing
            Catch ex As Exception

            End Try

            Me.Hide()
            Exit Sub
        End If
        Me.ChiudeDBR()
        Me.DialogResult = True
    End Sub
    Public Sub ChiudeDBR()
    End Sub
    ''' <summary>
    ''' Returns True only when the user confirms and no exception, validation failure or web-service
    ''' insert failure occurs. Save failures reported by DbClassLnk.DataRow_Save still return True.
    ''' </summary>
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim MsgText As String = ""
        ' The extra notes are added only when the XML path contains that text, compared
        ' case-sensitively.
        If InStr(Me.XMLFile, "WpfListView", CompareMethod.Binary) > 0 Then
            MsgText &= "Ricorda che per evitare errori involontari non è consentito 'Length' = 0" & vbCrLf
            MsgText &= "Se vuoi nascondere una colonna puoi valorizzare 'Length' = 1" & vbCrLf & vbCrLf
            MsgText &= "Per rendere attive le modifiche, dopo avere salvato occorre ripopolare la griglia" & vbCrLf & vbCrLf
        End If

        MsgText &= "Si vuole salvare la registrazione ?"
        Dim aa = Wpf_MessageBox(MsgText, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question)
        If aa = Windows.Forms.DialogResult.Yes Then
            Try
                ' In XML mode the whole DataSet and its schema overwrite the file, whether or not
                ' anything changed.
                If Me.XMLFile <> "" Then
                    Dim ds As DataSet

                    ds = Me.UC_ListWiew_Table.GetDataSet
                    ds.WriteXml(Me.XMLFile, XmlWriteMode.WriteSchema)
                Else

                    Dim DsClassChanged As DataSet
                    Dim DSClass As DataSet
                    Dim DataAdapter

                    DSClass = Me.UC_ListWiew_Table.GetDataSet
                    DataAdapter = Me.UC_ListWiew_Table.GetDataAdapter
                    ' With no pending changes nothing is written, and the function still returns
                    ' True.
                    If DSClass.HasChanges Then
                        DsClassChanged = DSClass.GetChanges
                        Dim Salva As Boolean = True
                        If Not Me.DbClassLnk Is Nothing Then
                            Dim DRW_new As DataRow
                            Dim Alfa As Integer = 0

                            ' DataRow_Verify returning True means the row failed validation. Alfa
                            ' counts every row in the change set, deleted rows included, so the
                            ' number in the message is the row's position among the changed rows.
                            ' All rows are checked before the save is refused.
                            For Each DRW_new In DsClassChanged.Tables(Me.NTab).Rows
                                Alfa += 1
                                If DRW_new.RowState = DataRowState.Deleted Then Continue For

                                If Me.DbClassLnk.DataRow_Verify(DRW_new) Then
                                    Wpf_MessageBox(Traduci("Errore sulla ") & Alfa & "' " & Traduci("riga modificata") & " : " & vbCrLf & [Global].Conv(Me.DbClassLnk.ValidateError))
                                    Salva = False
                                End If

                            Next

                        End If
                        If Salva = True Then
                            Cursor = System.Windows.Input.Cursors.Wait

                            ' Under a web service the adapter is not used, and the table is
                            ' rebuilt from every non-deleted row in the grid.
                            If DBFunct.WS_IsWebService = True Then
                                If Not Me.DbClassLnk Is Nothing Then
                                    'PER ORA IL METODO E' QUELLO DI CANCELLARE,
                                    'RINFRESCARE E RISALVARE TUTTO
                                    Me.DbClassLnk.DROPTABLE("DROPOK")
                                    Dim DRW_new As DataRow
                                    Dim Alfa As Integer = 0

                                    ' This loop walks the full table rather than only the changed
                                    ' rows, so unchanged rows are saved again as well.
                                    For Each DRW_new In DSClass.Tables(Me.NTab).Rows
                                        Alfa += 1
                                        If DRW_new.RowState = DataRowState.Deleted Then Continue For
                                        If Me.DbClassLnk.DataRow_Save(DRW_new) Then
                                            Wpf_MessageBox(Traduci("Dati ") & Alfa & "' " & Traduci("riga non salvati") & " : " & [Global].Conv(Me.DbClassLnk.ValidateError) & vbCrLf)
                                        End If
                                    Next
                                Else
                                    '---------------------------------------------------------------------
                                    'SALVATAGGIO SENZA CLASSE E CON PROVIDER PER WEB SERVICE
                                    '---------------------------------------------------------------------
                                    Dim sError As String = ""

                                    '-----------------------------------
                                    'DELETE
                                    '-----------------------------------
                                    Dim SQLDel As String = "DELETE FROM " & Me.TableName
                                    Dim CondDel As String = ""
                                    Dim NRecDeleted As Integer = 0
                                    ' An empty condition is passed, so every row of the table is
                                    ' deleted before the rows are inserted again.
                                    ExecuteSQL(SQLDel, Nothing, CondDel, Nothing, False, False, NRecDeleted, -1)

                                    '-----------------------------------
                                    'INSERT
                                    '-----------------------------------
                                    Dim I As Integer = 0
                                    Dim DRW_new As DataRow
                                    ' Each non-deleted row becomes its own INSERT, with column
                                    ' names taken from the change set, which shares the table's
                                    ' columns.
                                    For Each DRW_new In DSClass.Tables(Me.NTab).Rows
                                        I += 1
                                        If DRW_new.RowState = DataRowState.Deleted Then Continue For
                                        Dim SQLIns As String
                                        Dim SQLInsFields As String = "INSERT INTO " & Me.TableName & " ("
                                        Dim SQLInsValues As String = ") VALUES ("
                                        Dim FirstFields As Boolean = False
                                        Dim Rec_Field As DataColumn

                                        For Each Rec_Field In DsClassChanged.Tables(Me.NTab).Columns
                                            Dim colName As String = [Global].Conv(Rec_Field.ColumnName, VariantType.String)
                                            If colName <> "" Then
                                                Dim value As String = [Global].Conv(DRW_new(colName), VariantType.String)
                                                SQLInsFields &= [Global].Conv(colName, VariantType.String) & ", "
                                                ' Every value but a null is quoted as text, whatever
                                                ' the column type.
                                                SQLInsValues &= If(IsDBNull(DRW_new(colName)), "NULL", CSQL(value, ConvSQL.CHAR_CV)) & ", "
                                            End If
                                        Next
                                        'tolgo l'ultima virgola
                                        SQLInsFields = Mid(SQLInsFields, 1, Len(SQLInsFields) - 2)
                                        ' This trims the trailing ", " from the value list. For
                                        ' example, "INSERT INTO T (A, B" joined with ") VALUES
                                        ' ('x', NULL" and ")" gives the final statement.
                                        SQLInsValues = Mid(SQLInsValues, 1, Len(SQLInsValues) - 2)
                                        SQLIns = SQLInsFields & SQLInsValues & ")"

                                        Dim NRec As Integer = 0
                                        ExecuteSQL(SQLIns, Nothing, "", Nothing, False, False, NRec, -1)
                                        ' A reported count of zero marks the row as not saved. The
                                        ' messages are collected, shown once, and the function
                                        ' then returns False.
                                        If NRec = 0 Then
                                            sError &= Traduci("Dati ") & I & "' " & Traduci("riga non salvati") & vbCrLf
                                        End If
                                    Next

                                    If sError <> "" Then
                                        Wpf_MessageBox(sError)
                                        Cursor = Nothing
                                        Return False
                                    End If
                                End If
                            Else
                                ' Only the changed rows go through the adapter. They are then
                                ' merged back and accepted, so the grid no longer shows them as
                                ' pending.
                                DataAdapter.Update(DsClassChanged.Tables(Me.NTab))
                                DSClass.Merge(DsClassChanged, False)
                                DSClass.Tables(Me.NTab).AcceptChanges()

                                ' After the adapter update, each changed row is also passed to the
                                ' DBClass, and any failure is reported for that row.
                                If UCase(Me.TypeSave) = "REUPDATEFROMCLASS" Then
                                    If Not Me.DbClassLnk Is Nothing Then
                                        Dim DRW_new As DataRow
                                        Dim Alfa As Integer = 0

                                        For Each DRW_new In DsClassChanged.Tables(Me.NTab).Rows
                                            Alfa += 1
                                            If Me.DbClassLnk.DataRow_Save(DRW_new) Then
                                                Wpf_MessageBox(Traduci("Potrebbero non essere stati salvati i dati della ") & Alfa & "' " & Traduci("riga modificata") & " : " & vbCrLf & [Global].Conv(Me.DbClassLnk.ValidateError))
                                                Salva = False
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            Cursor = Nothing
                        Else
                            Return False
                        End If
                    End If

                End If

            Catch ex As Exception
                ' Any exception during saving is handed to the shared error handler under the
                ' SaveDB code. The wait cursor is then cleared and the function returns False.
                Dim Errore As New Errore
                Errore.ManagedInternalError("", Me.GetType.ToString, ErrInt.SaveDB, ex.Message, Nothing)
                Cursor = Nothing
                Return False
            End Try

            Return True
        Else
            Return False
        End If

    End Function
    Public Function FPrint() As Boolean

    End Function
    Public Sub EliminaRecord() 'Chiamato quando con la descrizione del Record(s) si vuole fare delete (tasto meno)

    End Sub
End Class
