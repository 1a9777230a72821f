Imports System.Data.OleDb
Imports System
Imports System.Xml
Imports System.IO

''' <summary>
''' Keeps a DataSet stored as two files in the same folder: the data in name.XML and the schema in
''' name.XSD.
''' </summary>
Public Class XML_Table

    Private _FileName As String
    Private _FileName_Schema As String
    Private TABELLA As DataTable = Nothing
    Public DS As DataSet

    Private ErrorReadingXml As Boolean = False

    ''' <summary>
    ''' Inizializzazione dell'oggetto con la costruzione del dataSet ed assegnazione della tabella Principale
    ''' </summary>
    ''' <param name="FileName">Nome del file (estensione XML) senza estensione</param>
    ''' <param name="NomeTab">Opzionale, nome della table</param>
    ''' <remarks>
    ''' Se la tabella non è definita la crea automaticamente
    ''' </remarks>
    Public Sub New(ByVal FileName As String, Optional ByVal NomeTab As String = "TAB1")
        Try
            ' Both names come from the same path and base name, so the given extension is dropped
            ' and the data and schema files stay side by side.
            _FileName = IO.IOFileProperty_Path(FileName) & "\" & IO.IOFileProperty_NameWithoutExt(FileName) & ".XML"
            _FileName_Schema = IO.IOFileProperty_Path(FileName) & "\" & IO.IOFileProperty_NameWithoutExt(FileName) & ".XSD"

            DS = New DataSet
            ' Read the XML document into the DataSet.
            If IO.IOExist(_FileName) Then
                DS.ReadXmlSchema(_FileName_Schema)
                DS.ReadXml(_FileName)
            End If
        Catch ex As Exception
            ErrorReadingXml = True
        End Try

        Try
            ' FindTable creates the table if it is absent, so a new file still gets its named
            ' table (TAB1 by default).
            TABELLA = FindTable(NomeTab)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Se il file XML e stato letto correttamente restituisce FALSE
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property XmlError() As Boolean
        Get
            Return ErrorReadingXml
        End Get
    End Property

    ''' <summary>
    ''' Restituisce il riferimento al dataTable
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTable(Optional ByVal NomeTab As String = "") As DataTable
        ' With a name, this also makes that table current, creating it if missing. Later calls
        ' without a name then use it.
        Dim TABX As DataTable = TABELLA
        If NomeTab <> "" Then TABX = FindTable(NomeTab)
        Return TABX
    End Function


    Public Sub Write()
        Try

            ' HasChanges tracks row edits only, so adding a column alone does not cause a write.
            If DS.HasChanges Then
                DS.WriteXmlSchema(_FileName_Schema)
                DS.WriteXml(_FileName)
            End If


        Catch ex As Exception
            Dim objErr As New Errore
            objErr.UnExpectedError(ErrInt.Stream_Nowrite, "", Nothing, True, False)
        End Try
    End Sub

    Public Sub Close()
        Try
            ' After this, every member that uses DS fails, so create a new XML_Table instead.
            DS = Nothing
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Inserimento di un record nellaa tabella
    ''' </summary>
    ''' <param name="NamePK">Nome campo da processare della cheive primaria</param>
    ''' <param name="ValuePK">Valore della chiave primaria per la ricerca</param>
    ''' <param name="NomeTab">Se specificato inserisce/cerca nelle tabelle specificate</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function InsertRow(ByVal NamePK As Object, ByVal ValuePK As Object, Optional ByVal NomeTab As String = "") As System.Data.DataRow
        Try
            Dim TABX As DataTable = TABELLA
            ' Naming a table also makes it current (see FindTable).
            If NomeTab <> "" Then TABX = FindTable(NomeTab)
            If ValuePK = Nothing Then
            End If

            Dim RigaX As System.Data.DataRow
            ' FindRecord searches the current table, which is TABX after the line above. Rows.Find
            ' needs a primary key. Without one it throws, and Nothing is returned.
            RigaX = FindRecord(ValuePK)

            If RigaX Is Nothing Then
                RigaX = TABX.NewRow
                ' An existing row with the same key is returned unchanged. A new row gets only the
                ' key, and the other columns stay DBNull.
                RigaX.Item(NamePK) = ValuePK
                TABX.Rows.Add(RigaX)

            End If
            Return RigaX

        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Finds or adds the row for ValuePK, then fills its empty columns from Datarow_Marge. With
    ''' ForceNewValues, every column is overwritten. Unlike InsertRow, errors from the lookup are
    ''' not caught here.
    ''' </summary>
    Public Function MergeRow(ByVal NamePK As Object, ByVal ValuePK As Object, ByVal Datarow_Marge As DataRow, Optional ByVal NomeTab As String = "", Optional ByVal ForceNewValues As Boolean = False) As System.Data.DataRow
        Dim TABX As DataTable = TABELLA
        If NomeTab <> "" Then TABX = FindTable(NomeTab)
        If ValuePK = Nothing Then

        End If

        Dim RigaX As System.Data.DataRow
        RigaX = FindRecord(ValuePK)

        If RigaX Is Nothing Then
            RigaX = TABX.NewRow
            RigaX.Item(NamePK) = ValuePK
            TABX.Rows.Add(RigaX)
        End If

        'Processo tutte le colone e compatibile col TAB di partnza le Assegno
        Dim DataColumn As System.Data.DataColumn

        For Each DataColumn In TABX.Columns
            ' A column counts as empty when it is null, DBNull, "" or 0. Each test has its own
            ' Try, so a comparison that fails (a date against "") only skips that test. A column
            ' missing from Datarow_Marge is left as it is.
            Dim ValoreOriginale As Object = RigaX.Item(DataColumn.ColumnName)

            'ValoreOriginale e stato assegnato ?
            Try
                If ValoreOriginale Is Nothing Or IsDBNull(ValoreOriginale) Then
                    RigaX.Item(DataColumn.ColumnName) = Datarow_Marge.Item(DataColumn.ColumnName)
                End If
            Catch
            End Try

            '  Ha uno spazio vuoto
            Try
                If ValoreOriginale = "" Then
                    RigaX.Item(DataColumn.ColumnName) = Datarow_Marge.Item(DataColumn.ColumnName)
                End If
            Catch
            End Try

            'Ha uno zero
            Try
                If ValoreOriginale = 0 Then
                    RigaX.Item(DataColumn.ColumnName) = Datarow_Marge.Item(DataColumn.ColumnName)
                End If
            Catch
            End Try

            'Termino forzando il valore ammesso
            Try
                ' This runs last so forced values win over the fills above.
                If ForceNewValues Then
                    RigaX.Item(DataColumn.ColumnName) = Datarow_Marge.Item(DataColumn.ColumnName)
                End If
            Catch ex As Exception

            End Try
        Next

        Return RigaX
    End Function


    ''' <summary>
    ''' Cerco un record nella tabella
    ''' </summary>
    ''' <param name="ValuePK">Valore della chiave primaria per la ricerca</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindRecord(ByVal ValuePK As Object) As System.Data.DataRow
        ' The key is a single column, so Find gets a one-element array. It always searches the
        ' current table.
        Dim RigaX(0) As Object
        RigaX(0) = ValuePK
        FindRecord = TABELLA.Rows.Find(RigaX)
    End Function

    ''' <summary>
    ''' Create the column if Not exist
    ''' </summary>
    ''' <param name="ColumnName">Column name</param>
    ''' <returns>Nothing</returns>
    ''' <remarks></remarks>
    Public Sub CreateColumn(ByVal ColumnName As String, Optional ByVal ColumnType As Type = Nothing, Optional ByVal PK As Boolean = False, Optional ByVal NomeTab As String = "")
        If ColumnType Is Nothing Then ColumnType = Type.GetType("System.String")

        Dim TABX As DataTable = TABELLA
        If NomeTab <> "" Then TABX = FindTable(NomeTab)
        Dim ColumnX As DataColumn
        Dim FieldExist As Boolean = False

        'Verify the column exist
        For Each ColumnX In TABX.Columns
            ' The match is exact and case-sensitive. An existing column keeps its type and is not
            ' made a key, even when PK is True.
            If ColumnX.ColumnName = ColumnName Then
                FieldExist = True
                Exit For
            End If
        Next

        If Not FieldExist Then
            'Column will be add
            Dim ColumnNew As DataColumn = New DataColumn(ColumnName, ColumnType)
            TABX.Columns.Add(ColumnNew)

            If PK Then
                Dim ArrayColXPK(0) As DataColumn
                ArrayColXPK(0) = ColumnNew
                ' This replaces any existing key with this one column. On a table that already has
                ' rows it fails, because the new column holds DBNull in each of them.
                TABX.PrimaryKey = ArrayColXPK
            End If

        End If
    End Sub

    ''' <summary>
    ''' The found or new table also becomes current, so later calls without NomeTab use it. The name
    ''' match is case-sensitive. A new table has no columns.
    ''' </summary>
    Private Function FindTable(ByVal NomeTab As String) As DataTable
        For Each Tabellax As DataTable In DS.Tables
            If Tabellax.TableName = NomeTab Then
                TABELLA = Tabellax
                Return Tabellax
            End If
        Next
        Dim NewTabella As New DataTable(NomeTab)
        DS.Tables.Add(NewTabella)
        TABELLA = NewTabella
        Return NewTabella
    End Function

    Public Function GetListPK(ByVal TableName As String) As String()
        ' The array has Rows.Count+1 slots and slot 0 stays Nothing. For example, 3 rows give 4
        ' slots, filled at 1 to 3. Values come from the column FieldName, not from the key.
        Dim ArrayPK(DS.Tables.Item(TableName).Rows.Count) As String
        Dim IndexRow As Integer

        For IndexRow = 1 To DS.Tables.Item(TableName).Rows.Count
            ArrayPK(IndexRow) = (DS.Tables.Item(TableName).Rows.Item(IndexRow - 1)("FieldName"))
        Next
        Return ArrayPK
    End Function


End Class
