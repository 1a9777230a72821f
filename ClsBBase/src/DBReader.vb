' Wraps a database connection and a forward-only data reader behind iBF_DataReader, or hands every
' call to a DBMaster instance when WS_IsWebService is set. Open gets a connection and sorts the
' text it receives into a SELECT or a table, procedure or SET/EXEC name. NewQS then runs CaricaQS,
' which builds the query or extracts the table name, and CaricaDataReader, which executes it.
' Callers loop on Read, fetch columns through FieldValue and finish with Close, which closes the
' connection only when this reader opened it. LastOrdinalRead links Read to GetFieldValue, and
' Rows caches the count computed by GetMaxRows until the next query loads.
Imports System.Data
Imports System.Data.SqlClient

Public Class DBReader
    Implements iBF_DataReader
    ''' <summary>
    ''' Decides whether query and read failures are reported through Errore; the failure to open a
    ''' connection in Open is reported either way.
    ''' </summary>
    Dim TracciaGliErrori As Boolean = True
    ''' <summary>
    ''' Set to True when a query or a read fails; nothing in this class clears it afterwards.
    ''' </summary>
    Public FoundError As Boolean = False
    Protected PrimaLettura As Boolean = True
    Protected WS_Dataset As DBMaster = Nothing
    ''' <summary>
    ''' Late-bound connection object; Close closes it only when bChiudereConnessione is True.
    ''' </summary>
    Friend _CN As Object
    ''' <summary>
    ''' A command given by the caller is reused for every query, and its CommandText is overwritten
    ''' each time CaricaDataReader runs.
    ''' </summary>
    Friend _CMD As Object
    Friend _QueryString As String = ""
    ''' <summary>
    ''' Holds the query text before any ORDER BY, so that CaricaQS can find the table name without
    ''' the sort clause getting in the way.
    ''' </summary>
    Friend _QueryString_NoOrderBy As String
    Friend _TableName As String = ""
    Protected bChiudereConnessione As Boolean
    Private dr As Object
    Friend IsStoredProcedure As Boolean = False
    ''' <summary>
    ''' Entries whose ParName converts to an empty string are skipped when the parameters are added.
    ''' </summary>
    Friend SPPar() As StoredProcedureParameters

    Public EOF, BOF As Boolean
    ''' <summary>
    ''' Holds -1 until GetMaxRows computes a count; CaricaDataReader resets it so that each new
    ''' query counts again.
    ''' </summary>
    Private Rows As Integer = -1
    ''' <summary>
    ''' Once set, Read returns False at once, so a reader whose connection never opened yields no
    ''' rows.
    ''' </summary>
    Private bConnessioneNonValida As Boolean = False
    Private LastOrdinalRead As Integer = 0

    ''' <summary>
    ''' When True, GetFieldValue tries the name exactly as given before any fallback; when False,
    ''' that exact-name lookup is the last attempt before "???".
    ''' </summary>
    Public GetFieldValue_PrimaTentaLetturaConNomeCampoCOMPLETO As Boolean = True

    Public Sub New(Optional ByVal CMD As Object = Nothing, Optional ByVal CN As Object = Nothing,
                   Optional ByVal QueryString As String = "", Optional ByVal StoredProcedure As Boolean = False, Optional ByVal Parameters() As StoredProcedureParameters = Nothing,
                   Optional ByVal bTracciaErrori As Boolean = True)
        ' _CMD must be set before Open, because Open can reach CaricaDataReader, which decides
        ' from _CMD whether to create a new command.
        TracciaGliErrori = bTracciaErrori
        _CMD = CMD
        'Apro la connessione...
        Open(, CN, QueryString, StoredProcedure, Parameters)
    End Sub
    ''' <summary>
    ''' Establishes the connection first and loads a query only when QueryString is non-empty; with
    ''' an empty one the reader only holds a connection until TableName is set or NewQS is called.
    ''' </summary>
    Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal CN As Object = Nothing, Optional ByVal QueryString As String = "",
                    Optional ByVal StoredProcedure As Boolean = False, Optional ByVal Parameters() As StoredProcedureParameters = Nothing) Implements iBF_DataReader.Open
        Try
            ' The previous connection is saved so that reopening the same instance can reuse it
            ' instead of opening another one.
            Dim _Old_CN As Object = _CN
            IsStoredProcedure = StoredProcedure
            SPPar = Parameters
            _CN = CN
            bChiudereConnessione = False
            ' With no connection passed in, the previous connection is reused while open, or a new one
            ' opened. Either way this reader owns it and Close will close it. A connection
            ' passed by the caller is never closed here.
            If IsNothing(_CN) Then
                bChiudereConnessione = True
                If IsNothing(_Old_CN) OrElse Not IsOpenConnection(_Old_CN) Then
                    _CN = ApriConnection(ConnectionString)
                Else
                    _CN = _Old_CN
                End If
            Else
                'devo verificare che la connessione sia aperta...
                NewCN()
            End If

        Catch ex As Exception
            Dim Err As New Errore
            Err.UnExpectedError(ErrInt.DbConnectionNotOpen, "", Nothing, True)
            Err.ManagedInternalError(, Me.GetType.ToString, ErrInt.DbConnectionNotOpen, "")
        End Try
        ' Runs even after the Catch above, so a failed open is reported with the connection string
        ' and database name, and the reader is marked invalid.
        If Not IsOpenConnection(_CN) = True Then
            Dim Err As New Errore
            Err.UnExpectedError(ErrInt.DbConnectionNotOpen, "", Nothing, True)
            Dim Msg = ""
            Msg &= "  ConnString = " & FindBasicConnectionString() & CRLF
            Msg = Msg + "        ( " + "APPLICATION_DBNAME = " + Conv(APPLICATION_DBNAME, VariantType.String) + " ) " + CRLF
            Err.ManagedInternalError(, Me.GetType.ToString, ErrInt.DbConnectionNotOpen, Msg)
            bConnessioneNonValida = True
        Else
            Try
                If Not QueryString = "" And Not QueryString Is Nothing Then
                    ' Any text that does not begin with SELECT is kept as a table name, procedure
                    ' name or SET/EXEC statement, and CaricaQS turns it into the query.
                    If Left(QueryString, 6).ToUpper = "SELECT" Then
                        _QueryString = QueryString
                        ' For "SELECT a FROM T ORDER BY a", iPos is 17 and Mid keeps the first 16
                        ' characters, "SELECT a FROM T ".
                        Dim iPos As Integer = InStr(UCase(_QueryString), "ORDER BY")
                        If iPos > 0 Then
                            _QueryString_NoOrderBy = Mid(_QueryString, 1, iPos - 1)
                        Else
                            _QueryString_NoOrderBy = _QueryString
                        End If
                    Else
                        _TableName = QueryString
                        _QueryString = ""
                    End If
                    If Not _CN Is Nothing Then
                        NewQS()
                    End If
                End If
            Catch ex As Exception
                FoundError = True
                If TracciaGliErrori Then
                    Dim Err As New Errore
                    Err.ManagedInternalError(, Me.GetType.ToString, ErrInt.DbSelectFailed, "Query failed : " & _QueryString & CRLF & CRLF & ex.Message)
                End If
            End Try
        End If
    End Sub

    Public ReadOnly Property CN() As Object
        Get
            Return _CN
        End Get
    End Property
    Public ReadOnly Property QueryString() As String
        Get
            Return _QueryString
        End Get
    End Property
    Public Property TableName() As String
        Get
            Return _TableName
        End Get
        Set(ByVal Value As String)
            ' Clearing _QueryString makes CaricaQS build the query from the new name rather than
            ' parse the old query.
            _TableName = Value
            _QueryString = ""
            NewQS()
        End Set
    End Property

    ''' <summary>
    ''' Used only for a connection supplied by the caller; it opens that connection if needed, but
    ''' Close will not close it later.
    ''' </summary>
    Private Sub NewCN()
        If Not IsOpenConnection(_CN) Then
            _CN.Open()
        End If
    End Sub
    ''' <summary>
    ''' Overridable so that subclasses can change how a query is prepared and run; the query text
    ''' must be settled before the reader executes.
    ''' </summary>
    Public Overridable Sub NewQS()
        CaricaQS()
        CaricaDataReader()
    End Sub
    ''' <summary>
    ''' Runs in one of two directions. With no query it builds one from _TableName; with a query
    ''' present it extracts _TableName from the FROM clause.
    ''' </summary>
    Friend Sub CaricaQS()
        If Conv(_QueryString, VariantType.String, "") = "" Then
            If IsStoredProcedure Then
                _QueryString = _TableName
            Else
                ' For a plain table name T the result is "SELECT * FROM T"; statements that begin
                ' with "SET " or "EXEC " are passed through unchanged.
                If Left(UCase(_TableName), 4) <> "SET " And Left(UCase(_TableName), 5) <> "EXEC " Then
                    _QueryString = "SELECT * FROM " & _TableName
                Else
                    _QueryString = _TableName
                End If
            End If
            ' Kept for the next load, which parses the table name back from it.
            _QueryString_NoOrderBy = _QueryString
        Else
            Dim PosFrom As Integer = 0
            Dim PosWhere As Integer = 0
            Dim PosInner As Integer = 0

            PosFrom = InStr(_QueryString_NoOrderBy.ToUpper, " FROM ")
            PosWhere = InStr(_QueryString_NoOrderBy.ToUpper, " WHERE ")
            PosInner = InStr(_QueryString_NoOrderBy.ToUpper, " INNER ")
            If PosFrom > 0 Then
                ' A join ends the table name at the first INNER, and a query with no WHERE ends it
                ' at the end of the text.
                If PosInner > 0 Then PosWhere = PosInner
                If PosWhere = 0 Then
                    PosWhere = _QueryString_NoOrderBy.Length + 1
                End If
                If PosFrom < PosWhere Then
                    ' For "SELECT a FROM T WHERE x=1", PosFrom is 9 and PosWhere is 16, so
                    ' Substring(14, 1) returns "T", which is stored in upper case.
                    _TableName = Conv(_QueryString_NoOrderBy.Substring(PosFrom + 5, PosWhere - (PosFrom + 6)).ToUpper, VariantType.String)
                End If
            End If
        End If
    End Sub
    Private Sub CaricaDataReader()
        Try
            GC.Collect()
        Catch ex As Exception
        End Try
        If WS_IsWebService Then
            WS_Dataset = New DBMaster(Nothing, Nothing, "", False, Nothing, TracciaGliErrori)
            WS_Dataset.TracciaGliErrori = TracciaGliErrori
            ' In web-service mode the DBMaster runs the same query text, procedure flag and
            ' parameters, and later reads are forwarded to it.
            WS_Dataset.Open("", Nothing, QueryString, IsStoredProcedure, SPPar)

        Else
            Try
                Rows = -1
                ' The reader of the previous query is closed, so the connection can run the new one.
                If Not dr Is Nothing Then dr.Close()
                Dim mCMD As Object
                If _CMD Is Nothing Then
                    mCMD = ApriCommand(_QueryString, _CN, Nothing)
                Else
                    mCMD = _CMD
                    mCMD.CommandText = _QueryString
                End If
                If IsStoredProcedure Then
                    mCMD.CommandType = CommandType.StoredProcedure
                    ' The parameter list is cleared before the stored-procedure parameters are
                    ' added, so a reused _CMD does not keep the previous call's values.
                    mCMD.CreateParameter()
                    mCMD.Parameters.Clear()
                    If Not SPPar Is Nothing Then
                        For i As Integer = 0 To UBound(SPPar)
                            If Conv(SPPar(i).ParName, VariantType.String) <> "" Then
                                mCMD.Parameters.Add(SPPar(i).ParName, SPPar(i).ParValue)
                            End If
                        Next
                    End If
                End If
                ' A failure here is caught below; FoundError is set and, when tracing is enabled,
                ' the query text and the exception message are reported.
                dr = mCMD.ExecuteReader(CommandBehavior.Default)
            Catch ex As Exception
                FoundError = True
                If TracciaGliErrori Then
                    Dim Err As New Errore
                    Err.ManagedInternalError(, Me.GetType.ToString, ErrInt.DbSelectFailed, "Query failed : " & _QueryString & CRLF & CRLF & ex.Message)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns False when the connection is invalid or when the underlying Read throws, because
    ''' Exit Function returns the Boolean default.
    ''' </summary>
    Public Overridable Function Read() As Boolean Implements iBF_DataReader.Read
        Dim bTmp As Boolean
        If bConnessioneNonValida Then Return False
        If WS_IsWebService Then
            bTmp = WS_Dataset.Read
            Return bTmp
        Else
            'ADO DB .... 
            Try
                ' Reset on every row so duplicate-name lookups in GetFieldValue start again
                ' from the first columns; -1 lets column 0 be picked.
                LastOrdinalRead = -1

                bTmp = dr.Read()
            Catch ex As Exception
                FoundError = True
                If TracciaGliErrori Then
                    Dim Err As New Errore
                    Err.UnExpectedError(ErrInt.DbSelectFailed, "", Nothing, True)
                    Err.ManagedInternalError(, Me.GetType.ToString & ".Read", ErrInt.DbSelectFailed, "Read failed or EOF")
                End If
                Exit Function
            End Try
            Return bTmp
        End If
    End Function
    ''' <summary>
    ''' Runs a separate SELECT COUNT(*) on its own connection, using the FROM part of the current
    ''' query, and caches the result in Rows; if there is no FROM or the count fails, the result is
    ''' 100.
    ''' </summary>
    Public Overridable Function GetMaxRows() As Integer
        If Rows = -1 Then
            Dim RetVal As Integer = 100
            Try
                Dim PosFrom As Integer = 0
                Dim PosWhere As Integer = 0

                PosFrom = InStr(UCase(_QueryString), "FROM")
                PosWhere = InStr(UCase(_QueryString), "ORDER BY")
                Dim PosGroup As Integer = InStr(UCase(_QueryString), "GROUP BY")
                ' A GROUP BY takes precedence over ORDER BY as the end of the clause, so the count
                ' covers the FROM and WHERE part only.
                If PosGroup > 0 Then PosWhere = PosGroup
                If PosFrom > 0 Then
                    Dim SQL As String = ""

                    If PosWhere > PosFrom Then
                        ' For "SELECT a FROM T ORDER BY a", PosFrom is 10 and PosWhere is 17, so
                        ' SQL becomes "FROM T " and the count query is "SELECT COUNT(*) AS TOTROWS
                        ' FROM T ".
                        SQL = Mid(_QueryString, PosFrom, PosWhere - PosFrom)
                    Else
                        SQL = Mid(_QueryString, PosFrom)
                    End If
                    Try
                        Dim db As New DBReader(Nothing, Nothing, "SELECT COUNT(*) AS TOTROWS " & SQL, False, Nothing, True)
                        If db.Read Then
                            RetVal = Conv(db.FieldValue("TOTROWS"), VariantType.String)
                        End If
                        db.Close()
                        db = Nothing
                    Catch ex As Exception

                    End Try
                End If
            Catch ex As Exception
            End Try
            Rows = RetVal
        End If
        Return Rows
    End Function
    ''' <summary>
    ''' Lookup failures are passed to the caller; GetFieldValue depends on this, catching them to
    ''' move on to its next candidate name.
    ''' </summary>
    Public Overridable Function GetOrdinal(ByVal FieldName As String) As Integer
        Return dr.getOrdinal(FieldName)
    End Function
    Public Overridable Function FieldValue(ByVal FieldName As Object) As Object Implements iBF_DataReader.FieldValue
        If WS_IsWebService Then
            Return WS_Dataset.GetFieldValue(FieldName)
        Else
            'ADO DB
            Return GetFieldValue(FieldName)
        End If
    End Function
    ''' <summary>
    ''' Formats the value for SQL text through ConvertSQL, passing its runtime type name (for
    ''' example "System.String") and the LIKE flag.
    ''' </summary>
    Public Function GetFieldValue_SQL(ByVal FieldName As Object, Optional ByVal bLIKE As Boolean = False) As String
        Dim Valore As Object = FieldValue(FieldName)
        Return ConvertSQL(Valore, Valore.GetType.ToString, bLIKE)
    End Function
    ''' <summary>
    ''' Tries several forms of the name in turn and returns the first that resolves: the full name,
    ''' the name without its table, the name with the dot replaced by "_", and the name without an
    ''' AS part; if none resolves, it returns "???".
    ''' </summary>
    Public Overridable Function GetFieldValue(ByVal FieldName As Object) As Object Implements iBF_DataReader.GetFieldValue
        Dim Name2 As String
        Dim Name3 As String
        Try
            If GetFieldValue_PrimaTentaLetturaConNomeCampoCOMPLETO Then
                LastOrdinalRead = GetOrdinal(FieldName)
                GetFieldValue = dr(FieldName)
                Exit Function
            End If
        Catch ex As Exception

        End Try
        'ADO DB
        Name2 = DB_NomeCampo_SenzaTable(FieldName)
        If FieldName <> Name2 Then
            Dim i, PosTrovata As Integer
            Dim NumColumns As Integer
            PosTrovata = -1
            NumColumns = 0
            Try
                Dim mMax As Integer = dr.FieldCount - 1
                For i = 0 To mMax
                    If Name2 = dr.GetName(i) Then
                        NumColumns += 1
                        ' With duplicate names, the first match after the last column read is
                        ' chosen. For columns ID, NAME, ID, once ordinal 0 has been read, a lookup
                        ' of "B.ID" picks ordinal 2.
                        If PosTrovata = -1 And i > LastOrdinalRead Then
                            PosTrovata = i
                        End If
                    End If
                Next
                ' If no duplicate lies beyond LastOrdinalRead, the count is cleared so that the
                ' plain by-name lookup below is used.
                If PosTrovata = -1 Then
                    NumColumns = 0
                End If

            Catch ex As Exception
            End Try
            If NumColumns <= 1 Then
                Try
                    LastOrdinalRead = GetOrdinal(Name2)
                    GetFieldValue = dr(Name2)
                    Exit Function
                Catch ex As Exception

                End Try
            Else
                'C'è la query che legge più di una volta lo stesso campo (es sort-join)
                'non posso cercare il nome del campo
                Try
                    LastOrdinalRead = PosTrovata
                    GetFieldValue = dr(PosTrovata)
                    Exit Function
                Catch ex As Exception

                End Try
            End If
        End If
        Try
            If InStr(FieldName, ".") > 0 Then
                Dim TmpFieldName As String = Conv(FieldName, VariantType.String)
                ' A lookup of "T.COL" tries the column "T_COL"; this path and the AS path below
                ' leave LastOrdinalRead unchanged.
                TmpFieldName = TmpFieldName.Replace(".", "_")
                GetFieldValue = dr(TmpFieldName)              'TABLE.COLUMN
                Exit Function
            End If
        Catch ex As Exception

        End Try

        Name3 = DB_NomeCampo_SenzaFormulaAS(FieldName, False)
        If FieldName <> Name3 Then
            Try
                GetFieldValue = dr(Name3)  'Toglie la parte Dopo AS.....
                Exit Function
            Catch ex As Exception

            End Try
        End If
        'ADO DB
        Try
            If Not GetFieldValue_PrimaTentaLetturaConNomeCampoCOMPLETO Then
                LastOrdinalRead = GetOrdinal(FieldName)
                GetFieldValue = dr(FieldName)
                Exit Function
            End If
        Catch ex As Exception
        End Try

        GetFieldValue = "???"
    End Function

    ''' <summary>
    ''' Releases the reader first so that the connection is free, then closes the connection only if
    ''' Open obtained it itself; errors in both steps are ignored.
    ''' </summary>
    Public Overridable Sub Close() Implements iBF_DataReader.Close
        If WS_IsWebService Then
            WS_Dataset.Close()
        Else
            Try
                dr.close()
                dr = Nothing
            Catch ex As Exception

            End Try
            Try
                If bChiudereConnessione Then
                    ChiudiConnection(_CN)
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns the live underlying reader, or Nothing after Close; advancing it directly bypasses
    ''' the LastOrdinalRead reset done in Read.
    ''' </summary>
    Public Function GetDataReader() As Object
        Return dr
    End Function

End Class
