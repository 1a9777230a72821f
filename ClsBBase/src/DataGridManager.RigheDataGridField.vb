' Handles rows in the DataSet table chosen by _DBM.TableIndex, and registers, edits and searches
' the FieldDataGrid entries of the master and details collections. Entries are keyed
' "table.field". Their order in a collection is the order in which GeneraStileGriglia maps them
' onto grid columns, so FDG_ChangeProperties puts an edited entry back in its old position.
Partial Public Class DataGridManager

    ''' <summary>
    ''' A row counts as empty when its first column is DBNull. A negative index returns False before
    ''' any table access, while an index past the end throws to the caller.
    ''' </summary>
    Private Function VerificaRigaNulla(ByVal RIGA As Integer) As Boolean
        'TORNA SE LA RIGA E' VUOTA O MENO
        'PER EVITARE ERRORE
        If RIGA < 0 Then
            Return False
        End If

        Return _DBM.DS.Tables(_DBM.TableIndex).Rows(RIGA).IsNull(0)
    End Function
    ''' <summary>
    ''' Records whether the row is empty, which IsInsertingLastRow later reports. For a valid row it
    ''' then asks the link object, resolved at run time, to fill default values using the master
    ''' table name. ClsLink falls back to ClsDbClass.
    ''' </summary>
    Public Sub GestioneRiga(ByVal RIGA As Integer, Optional ByVal ClsLink As Object = Nothing)
        'STABILISCE SE LA RIGA E' VUOTA E INIZIALIZZA I VALORI DI DEFAULT

        Dim TI As Integer = _DBM.TableIndex
        bGestioneRigaNulla = VerificaRigaNulla(RIGA)

        If ClsLink Is Nothing Then ClsLink = ClsDbClass

        If Not ClsLink Is Nothing AndAlso RIGA >= 0 Then

            Dim TMP As String = MasterTable
            ClsLink.CurrentTableDatails = TMP
            ClsLink.InitDefaultValueToDataRow(_DBM.DS.Tables(TI).Rows(RIGA), Nothing)
        End If
        Try
            ' A non-empty MasterRedirect only shows a message here.
            If MasterRedirect <> "" Then
                MsgBox("Form di gestione non definita")
            Else
            End If
        Catch Ex As Exception
        End Try
    End Sub
    Public Sub InserisciUltimaRigaVuota()
    End Sub

    Public Sub TogliUltimaRigaVuota()
    End Sub

    ''' <summary>
    ''' Inserts a blank DataRow built from the table schema at the given position.
    ''' DataRowCollection.InsertAt appends when the position is past the end. Any error, such as a
    ''' constraint rejecting the new row, is swallowed.
    ''' </summary>
    Public Sub InserisciRigaVuota(ByVal RIGA As Integer)

        Dim TI As Integer = _DBM.TableIndex
        Try
            Dim DR As DataRow = _DBM.DS.Tables(TI).NewRow

            _DBM.DS.Tables(TI).Rows.InsertAt(DR, RIGA)
        Catch ex As Exception
            Dim StrTmp As String = ""

        End Try
    End Sub
    ''' <summary>
    ''' RemoveAt takes the row out of the collection entirely instead of marking it Deleted. A bad
    ''' index is ignored.
    ''' </summary>
    Public Sub TogliRigaVuota(ByVal RIGA As Integer)

        Dim TI As Integer = _DBM.TableIndex
        Try

            _DBM.DS.Tables(TI).Rows.RemoveAt(RIGA)
        Catch
        End Try
    End Sub
#Region "FUNZIONI PER LA GESTIONE DEL DATAGRID"
    ''' <summary>
    ''' DataGridView.Rows.Count includes the blank new-row line whenever AllowUserToAddRows is on,
    ''' which GeneraStileGriglia enables for updatable grids.
    ''' </summary>
    Private Function CalcolaMaxRighe() As Integer
        Dim TOTRIG As Integer = 0

        TOTRIG = _DG.Rows.Count

        Return TOTRIG
    End Function

    Private Function CalcolaMaxColonne() As Integer
        Dim TOTCOL As Integer = 0

        TOTCOL = _DG.Columns.Count

        Return TOTCOL
    End Function
#End Region

   
    ''' <summary>
    ''' Reflects only the most recent GestioneRiga call.
    ''' </summary>
    Public Function IsInsertingLastRow() As Boolean
        Return bGestioneRigaNulla
    End Function

   
    Public Function IsMasterUpdatable() As Boolean
        Return MasterUpdatable
    End Function
    Public Function IsMasterSelectable() As Boolean
        Return MasterSelectable
    End Function
    ''' <summary>
    ''' Registers a field definition. Print formats "{0:n2}" to "{0:n5}" become "0.00" to "0.00000".
    ''' Any other format not starting with "0.00" is cleared, so "{0:n1}" or "0.0" is dropped.
    ''' </summary>
    Public Sub CreateDataGridField(ByVal FieldName As String, Optional ByVal TabName As String = "", Optional ByVal Description As String = "", Optional ByVal IsDetails As Boolean = False, Optional ByVal MaxLength As Integer = 0, Optional ByVal Width As Integer = 0, Optional ByVal Height As Integer = 0, Optional ByVal AllowSort As Boolean = True, Optional ByVal ComputeTotalString As String = "", Optional ByVal ColumnType As FieldDataGrid_ColumnType = FieldDataGrid_ColumnType.Text, Optional ByVal DataNavigateUrlFormatString As String = "", Optional ByVal DataNavigateUrlField As String = "", Optional ByVal Target As String = "_blank", Optional ByVal DataTextFormatString As String = "{0}", Optional ByVal IsFormula As Boolean = False, Optional ByVal Format As String = "")

        'FORMATO MONETARIO
        Select Case Format
            Case "{0:n2}"
                Format = "0.00"
            Case "{0:n3}"
                Format = "0.000"
            Case "{0:n4}"
                Format = "0.0000"
            Case "{0:n5}"
                Format = "0.00000"
        End Select
        If Mid(Format, 1, 4) <> "0.00" Then
            Format = ""
        End If

        Dim FDG As FieldDataGrid
        Try

            ' The table defaults to the details or master table. If it is still empty, the field
            ' is not registered at all, and "*" stands for an empty table name.
            If IsDetails Then
                If TabName = "" Then TabName = _DetailsTable
            Else
                If TabName = "" Then TabName = _MasterTable
            End If
            If TabName = "" Then
                Exit Sub
            End If
            If TabName = "*" Then
                TabName = "" 'Se Campo è In Interrogazione sulla stessa tabella del client
            End If
            FDG.TabName = TabName
            FDG.FieldName = FieldName
            If FieldName <> Description Then
                ' The description is passed through Traduci only when it differs from the field
                ' name.
                Description = Traduci(Description, GlobalLanguage.Unknown, True, True, False)
            End If
            FDG.Description = Description
            FDG.Width = Width
            FDG.Height = Height
            FDG.MaxLength = MaxLength
            FDG.AllowSort = AllowSort
            FDG.ComputeTotalString = ComputeTotalString

            FDG.ColumnType = ColumnType
            FDG.DataNavigateUrlFormatString = DataNavigateUrlFormatString
            FDG.DataNavigateUrlField = DataNavigateUrlField
            If FDG.DataNavigateUrlField = "" Then FDG.DataNavigateUrlField = FieldName
            FDG.Target = Target
            FDG.DataTextFormatString = DataTextFormatString
            FDG.IsFormula = IsFormula

            'Se il campo contiene un operatore (Looppa 4 possibilità) è una formula
            Dim I As Integer
            ' Any of these characters anywhere in the name marks the field as a formula. This
            ' covers "QTA*PREZZO AS TOT", but also a name containing a hyphen.
            Dim A() As String = {"+", "-", "*", "/"}
            For I = 0 To UBound(A)
                If InStr(FieldName, A(I)) > 0 Then
                    FDG.IsFormula = True
                End If
            Next
            FDG.Format = Format
            If IsDetails Then
                ' The key is "table.field". Registering the same pair twice makes Collection.Add
                ' throw, and the catch below reports it as a developer error.
                FieldsDataGridsDetails.Add(FDG, TabName & "." & FieldName)
            Else
                FieldsDataGridsMaster.Add(FDG, TabName & "." & FieldName)
            End If
        Catch ex As Exception
            Dim ET As New Errore
            ET.ManagedInternalError("", Me.GetType.ToString, ErrInt.Developer, "Create Field failed : " & TabName & "." & FieldName & " (" & Description & ")" & vbCrLf & vbCrLf & ex.Message, Nothing, False)
        End Try


    End Sub

    ''' <summary>
    ''' Changes only the properties that are passed; Nothing leaves a property unchanged. The entry
    ''' is found by key, then removed and re-added at its former 1-based position so that grid
    ''' column order is kept.
    ''' </summary>
    Public Sub FDG_ChangeProperties(ByVal FieldName As String, Optional ByVal TabName As String = "", Optional ByVal IsDetails As Boolean = False, Optional ByVal Description As String = Nothing, Optional ByVal MaxLength As Object = Nothing, Optional ByVal Width As Object = Nothing, Optional ByVal Height As Object = Nothing, Optional ByVal AllowSort As Object = Nothing)
        'LEGGE CAMPO FDG
        Dim FieldsDataGrids As New Microsoft.VisualBasic.Collection
        If IsDetails Then
            FieldsDataGrids = FieldsDataGridsDetails
            If TabName = "" Then TabName = _DetailsTable
        Else
            FieldsDataGrids = FieldsDataGridsMaster
            If TabName = "" Then TabName = _MasterTable
        End If
        Dim FDG As FieldDataGrid, I As Integer = 1
        For Each FDG In FieldsDataGrids
            If Conv(FDG.TabName, VariantType.String, "") = TabName And Conv(FDG.FieldName, VariantType.String, "") = FieldName Then
                Exit For
            End If
            I = I + 1

        Next

        If I = 0 Then Exit Sub 'ON NOT FOUND 
        Try
            FDG = FieldsDataGrids(TabName & "." & FieldName)

            If IsNothing(Description) = False Then FDG.Description = Description
            If IsNothing(MaxLength) = False Then FDG.MaxLength = MaxLength
            If IsNothing(Width) = False Then FDG.Width = Width
            If IsNothing(Height) = False Then FDG.Height = Height
            If IsNothing(AllowSort) = False Then FDG.AllowSort = AllowSort
            FieldsDataGrids.Remove(TabName & "." & FieldName)
            If I > FieldsDataGrids.Count Then
                FieldsDataGrids.Add(FDG, TabName & "." & FieldName)
            Else
                FieldsDataGrids.Add(FDG, TabName & "." & FieldName, I)
            End If
        Catch x As Exception
            Dim Desc As String = ""
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether any field definition uses the given table name exactly. A name with " AS "
    ''' is reduced to its alias, so "ORDINI AS O" looks for "O". Errors return False.
    ''' </summary>
    Public Function FDG_IsTableInCollection(ByVal TableToFind As String, Optional ByVal IsDetails As Boolean = False) As Boolean
        Dim FDG As FieldDataGrid
        Dim Esito As Boolean = False
        Dim FoundIndex As Integer
        Try
            Dim FDC As New Microsoft.VisualBasic.Collection
            If IsDetails Then
                FDC = FieldsDataGridsDetails
            Else
                FDC = FieldsDataGridsMaster
            End If
            FoundIndex = InStr(TableToFind, " AS ")
            Dim NomeTabella As String
            If FoundIndex = 0 Then
                NomeTabella = TableToFind
            Else
                NomeTabella = Mid(TableToFind, FoundIndex + 4)
            End If

            For Each FDG In FDC
                If FDG.TabName = NomeTabella Then
                    Esito = True
                    Exit For
                End If
            Next
            Return Esito
        Catch ex As Exception
            Return Esito
        End Try
    End Function

    
End Class
