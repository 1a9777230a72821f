Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' The database layer: opens connections, commands and adapters for the engine the connection
''' string names, runs SQL and writes SQL literals in that engine's dialect.
''' "WS;SERVICE=..;TIPODB=A|S;.." goes through the DbService web service; "Provider=Microsoft.Jet"
''' or "Microsoft.ACE" is Access; "DRIVER={MySQL..}" MySQL; "Driver={PostgreSQL..}" PostgreSQL;
''' "Driver={Oracle..}" Oracle; "Driver=SQLite3.." SQLite; any other string is SQL Server
''' (OleDb when it names a Provider, SqlClient when not).
''' </summary>
Partial Public Module DBFunct

    Public Enum TipoComandiSQL
        ComandiAccessDAO2007 = 1
        ComandiSQLServer = 2
        ComandiMySQL = 3
        ComandiOracleStringConnection = 4
        ComandiOracleTNSConnection = 5
        ComandiPostgreSQL = 6
        ComandiSQLite = 7
        SqlServerCE = 8
        'nomi usati dai chiamanti
        SqlDeveloper = ComandiSQLServer
        SqlServer = ComandiSQLServer
        MySQL = ComandiMySQL
        Access = ComandiAccessDAO2007
        OleDB = ComandiAccessDAO2007
    End Enum

    ''' <summary>
    ''' Message of the last connection that failed to open; ApriConnection then returns Nothing.
    ''' </summary>
    Public GBL_UTL_APRICONNECTION_ERROR As String = ""

    Private oTipoComandiSQL As TipoComandiSQL = 0

#Region "Engine"
    Public Function FindBasicConnectionString() As String
        If IsWebProject() Then
            Return Conv(System.Web.HttpContext.Current.Session("DbConnectionString"), VariantType.String, "")
        End If
        If Conv(CN_GlobalConnectionString, VariantType.String, "") <> "" Then Return CN_GlobalConnectionString
        Return APPLICATION_DBCONNSTRING
    End Function

    Private Function TipoDaConnString(ByVal ConnectionString As String) As TipoComandiSQL
        Dim U As String = UCase(Conv(ConnectionString, VariantType.String, ""))
        If U.StartsWith("WS;") Then
            If UCase(WS_GetValueFromConnectionString("TIPODB", ConnectionString)) = "A" Then Return TipoComandiSQL.ComandiAccessDAO2007
            Return TipoComandiSQL.ComandiSQLServer
        End If
        If U.Contains("MICROSOFT.JET") Or U.Contains("MICROSOFT.ACE") Then Return TipoComandiSQL.ComandiAccessDAO2007
        If U.Contains("MYSQL") Then Return TipoComandiSQL.ComandiMySQL
        If U.Contains("POSTGRE") Then Return TipoComandiSQL.ComandiPostgreSQL
        If U.Contains("ORACLE") Then
            If U.Contains("DATA SOURCE=") Then Return TipoComandiSQL.ComandiOracleStringConnection
            Return TipoComandiSQL.ComandiOracleTNSConnection
        End If
        If U.Contains("SQLITE") Then Return TipoComandiSQL.ComandiSQLite
        Return TipoComandiSQL.ComandiSQLServer
    End Function

    ''' <summary>
    ''' Sets the engine whose dialect CSQL and the GetTipo_Is* functions follow.
    ''' </summary>
    Public Sub SetTIPODB(ByVal ConnectionString As String)
        oTipoComandiSQL = TipoDaConnString(ConnectionString)
    End Sub

    ''' <summary>
    ''' Sets the engine back from the given string, or from the application's own database.
    ''' </summary>
    Public Sub ResetTIPODB(Optional ByVal ConnectionString As String = "")
        If ConnectionString = "" Then ConnectionString = FindBasicConnectionString()
        SetTIPODB(ConnectionString)
    End Sub

    Public Function Get_oTipoComandiSQL() As TipoComandiSQL
        If oTipoComandiSQL = 0 Then ResetTIPODB()
        Return oTipoComandiSQL
    End Function

    Public Function GetTipo_IsAccessLike() As Boolean
        Return Get_oTipoComandiSQL() = TipoComandiSQL.ComandiAccessDAO2007
    End Function
    Public Function GetTipo_IsSQLServerLike() As Boolean
        Return Get_oTipoComandiSQL() = TipoComandiSQL.ComandiSQLServer
    End Function
    Public Function GetTipo_IsMySqlLike() As Boolean
        Return Get_oTipoComandiSQL() = TipoComandiSQL.ComandiMySQL
    End Function
    Public Function GetTipo_IsPostGRELike() As Boolean
        Return Get_oTipoComandiSQL() = TipoComandiSQL.ComandiPostgreSQL
    End Function
    Public Function GetTipo_IsOracleLike() As Boolean
        Return Get_oTipoComandiSQL() = TipoComandiSQL.ComandiOracleStringConnection Or Get_oTipoComandiSQL() = TipoComandiSQL.ComandiOracleTNSConnection
    End Function
    Public Function GetTipo_IsSqliteLike() As Boolean
        Return Get_oTipoComandiSQL() = TipoComandiSQL.ComandiSQLite
    End Function

    ''' <summary>
    ''' True when the connection string goes through the DbService web service.
    ''' </summary>
    Public Function WS_IsWebService() As Boolean
        Return UCase(Conv(FindBasicConnectionString(), VariantType.String, "")).StartsWith("WS;")
    End Function

    ''' <summary>
    ''' Value of KEY=value in the connection string (the application's one when none is given).
    ''' </summary>
    Public Function WS_GetValueFromConnectionString(ByVal Key As String, Optional ByVal ConnectionString As String = "") As String
        If ConnectionString = "" Then ConnectionString = FindBasicConnectionString()
        For Each Part As String In Conv(ConnectionString, VariantType.String, "").Split(";"c)
            Dim P As Integer = Part.IndexOf("="c)
            If P > 0 AndAlso UCase(Part.Substring(0, P).Trim) = UCase(Key) Then Return Part.Substring(P + 1).Trim
        Next
        Return ""
    End Function

    ''' <summary>
    ''' File of an Access, SQLite or attached SQL Server database; "" for a server database.
    ''' </summary>
    Public Function GetDatabaseFileName(Optional ByVal ConnectionString As String = "") As String
        If ConnectionString = "" Then ConnectionString = FindBasicConnectionString()
        Select Case TipoDaConnString(ConnectionString)
            Case TipoComandiSQL.ComandiAccessDAO2007
                Return WS_GetValueFromConnectionString("Data Source", ConnectionString)
            Case TipoComandiSQL.ComandiSQLite
                Return WS_GetValueFromConnectionString("Database", ConnectionString)
            Case Else
                Return WS_GetValueFromConnectionString("AttachDBFilename", ConnectionString)
        End Select
    End Function

    ''' <summary>
    ''' False when the database file cannot be written (read-only file or no rights).
    ''' </summary>
    Public Function IsDBUpdatable() As Boolean
        Dim DBName As String = GetDatabaseFileName()
        If DBName = "" OrElse Not IOExist(DBName) Then Return True
        Return IOIsWriteable(DBName)
    End Function
#End Region

#Region "Connections, commands, adapters"
    ''' <summary>
    ''' Opens a connection for the string (the application's one when empty). Returns Nothing when
    ''' it cannot be opened, with the reason in GBL_UTL_APRICONNECTION_ERROR, and for the web service.
    ''' </summary>
    Public Function ApriConnection(Optional ByVal ConnectionString As String = "") As Object
        If ConnectionString = "" Then ConnectionString = FindBasicConnectionString()
        ' Through the web service the "connection" is the service client: readers then query through it.
        If UCase(ConnectionString).StartsWith("WS;") Then Return GetServizioDatabase()
        Dim CN As DbConnection = Nothing
        Try
            Select Case TipoDaConnString(ConnectionString)
                Case TipoComandiSQL.ComandiMySQL
                    CN = New MySqlConnector.MySqlConnection(ConnString_MySql(ConnectionString))
                Case TipoComandiSQL.ComandiPostgreSQL, TipoComandiSQL.ComandiOracleStringConnection, TipoComandiSQL.ComandiOracleTNSConnection, TipoComandiSQL.ComandiSQLite
                    CN = New OdbcConnection(ConnectionString)
                Case Else
                    If UCase(ConnectionString).Contains("PROVIDER=") Then
                        CN = New OleDbConnection(ConnectionString)
                    Else
                        CN = New SqlConnection(ConnectionString)
                    End If
            End Select
            CN.Open()
            Return CN
        Catch ex As Exception
            GBL_UTL_APRICONNECTION_ERROR = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Opens a connection to a database other than the application's one; the engine set by
    ''' SetTIPODB is left as it is.
    ''' </summary>
    Public Function ApriConnection_NotGNDB(ByVal ConnectionString As String) As Object
        Return ApriConnection(ConnectionString)
    End Function

    ''' <summary>
    ''' The ODBC form "DRIVER={MySQL..};SERVER=..;PORT=..;DATABASE=..;USER=..;PASSWORD=..;OPTION=3"
    ''' as MySqlConnector reads it (DRIVER and OPTION dropped).
    ''' </summary>
    Private Function ConnString_MySql(ByVal ConnectionString As String) As String
        Dim S As String = ""
        For Each Part As String In ConnectionString.Split(";"c)
            Dim P As Integer = Part.IndexOf("="c)
            If P <= 0 Then Continue For
            Select Case UCase(Part.Substring(0, P).Trim)
                Case "DRIVER", "OPTION"
                Case Else
                    S &= Part.Trim & ";"
            End Select
        Next
        Return S
    End Function

    ''' <summary>
    ''' The connection string for an OleDbConnection (PerOleDb True: a provider is put in front of a
    ''' SQL Server or ODBC string that has none), else as ApriConnection takes it.
    ''' </summary>
    Public Function ConvConnString(ByVal ConnectionString As String, ByVal PerOleDb As Boolean) As String
        Dim U As String = UCase(Conv(ConnectionString, VariantType.String, ""))
        If Not PerOleDb Or U.Contains("PROVIDER=") Or U.StartsWith("WS;") Then Return ConnectionString
        If U.Contains("DRIVER=") Then Return "Provider=MSDASQL;" & ConnectionString
        Return "Provider=SQLOLEDB;" & ConnectionString
    End Function

    Public Function IsOpenConnection(ByVal CN As Object) As Boolean
        Try
            If CN Is Nothing Then Return False
            If TypeOf CN Is ServiceReference1.DbServiceSoapClient Then Return True
            Return CType(CN, DbConnection).State = ConnectionState.Open
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub ChiudiConnection(ByRef CN As Object)
        Try
            If Not CN Is Nothing Then CType(CN, DbConnection).Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A command with the SQL text on CN (the application's database when Nothing), joined to
    ''' the transaction when one is given.
    ''' </summary>
    Public Function ApriCommand(ByVal SQL As String, Optional ByVal CN As Object = Nothing, Optional ByVal Trans As Object = Nothing) As Object
        If CN Is Nothing Then CN = ApriConnection("")
        If CN Is Nothing Then Return Nothing
        Dim CMD As DbCommand = CType(CN, DbConnection).CreateCommand()
        CMD.CommandText = Conv(SQL, VariantType.String, "")
        If Not Trans Is Nothing Then CMD.Transaction = CType(Trans, DbTransaction)
        Return CMD
    End Function

    Public Function ApriDataAdapter(ByVal SQL As String, Optional ByVal CN As Object = Nothing) As Object
        If CN Is Nothing Then CN = ApriConnection("")
        If CN Is Nothing Then Return Nothing
        Dim DA As DbDataAdapter
        Dim CB As DbCommandBuilder
        If TypeOf CN Is MySqlConnector.MySqlConnection Then
            DA = New MySqlConnector.MySqlDataAdapter()
            CB = New MySqlConnector.MySqlCommandBuilder()
        ElseIf TypeOf CN Is OleDbConnection Then
            DA = New OleDbDataAdapter()
            CB = New OleDbCommandBuilder()
        ElseIf TypeOf CN Is OdbcConnection Then
            DA = New OdbcDataAdapter()
            CB = New OdbcCommandBuilder()
        Else
            DA = New SqlDataAdapter()
            CB = New SqlCommandBuilder()
        End If
        DA.SelectCommand = CType(ApriCommand(SQL, CN, Nothing), DbCommand)
        ' Update (DBMaster.UpdateDataset) writes the changed rows of a one-table SELECT by their key,
        ' with no check of concurrent changes.
        CB.ConflictOption = ConflictOption.OverwriteChanges
        CB.DataAdapter = DA
        Return DA
    End Function

    ''' <summary>
    ''' Column names of the primary key of the table, or Nothing when it has none or cannot be read.
    ''' </summary>
    Public Function GetPrimaryKey(ByVal TableName As String, Optional ByVal CN As Object = Nothing) As String()
        Try
            Dim DA As DbDataAdapter = CType(ApriDataAdapter("SELECT * FROM " & TableName & " WHERE 1=0", CN), DbDataAdapter)
            Dim DT As New DataTable
            DA.FillSchema(DT, SchemaType.Source)
            If DT.PrimaryKey.Length = 0 Then Return Nothing
            Return DT.PrimaryKey.Select(Function(C) C.ColumnName).ToArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

#Region "Execute"
    ''' <summary>
    ''' Runs SQL and returns 0, or the ErrInt code of the failure (211 select, 212 insert, 213
    ''' update, 214 delete, 210 other). CMD, when given, is reused with its connection and
    ''' transaction; else CN, else the application's database. bSelect runs a query and RowCount
    ''' gets the rows it returns; otherwise RowCount gets the rows changed. MaxRighe above -1 makes
    ''' a change of more rows a failure. With bTracciaErrori a failure is reported as the other
    ''' classes report a failed query (ErrorMsg in front of the message).
    ''' </summary>
    Public Function ExecuteSQL(ByVal SQL As String, Optional ByVal CMD As Object = Nothing, Optional ByVal ErrorMsg As String = "", Optional ByVal CN As Object = Nothing,
                               Optional ByVal bSelect As Boolean = False, Optional ByVal NOT_USED As Boolean = False, Optional ByRef RowCount As Integer = 0,
                               Optional ByVal MaxRighe As Long = -1, Optional ByVal NOT_USED2 As Boolean = False, Optional ByVal NOT_USED3 As Object = Nothing,
                               Optional ByVal NOT_USED4 As String = "", Optional ByVal bTracciaErrori As Boolean = True, Optional ByVal bMostraMessaggio As Boolean = False) As Integer
        RowCount = 0
        Dim Esito As Integer = ErrInt.NoErr
        Dim bChiudi As Boolean = False
        Try
            If WS_IsWebService() And CMD Is Nothing And CN Is Nothing Then
                Return WS_ExecuteSQL(SQL, ErrorMsg, bSelect, RowCount, MaxRighe, bTracciaErrori, bMostraMessaggio)
            End If
            Dim C As DbCommand
            If Not CMD Is Nothing Then
                C = CType(CMD, DbCommand)
                C.CommandText = SQL
            Else
                If CN Is Nothing Then
                    CN = ApriConnection("")
                    bChiudi = True
                End If
                C = CType(ApriCommand(SQL, CN, Nothing), DbCommand)
                If C Is Nothing Then Throw New Exception(GBL_UTL_APRICONNECTION_ERROR)
            End If
            If bSelect Then
                Using DR As DbDataReader = C.ExecuteReader()
                    Do While DR.Read
                        RowCount += 1
                    Loop
                End Using
            Else
                RowCount = C.ExecuteNonQuery()
                If MaxRighe > -1 And RowCount > MaxRighe Then
                    Throw New Exception(RowCount & " > " & MaxRighe)
                End If
            End If
        Catch ex As Exception
            Esito = ExecuteSQL_CodiceErrore(SQL)
            If bTracciaErrori Then
                Dim Err As New Errore
                Err.ManagedInternalError("", "DBFunct.ExecuteSQL", Esito, Trim(ErrorMsg & " Query failed : ") & " " & SQL & CRLF & CRLF & ex.Message, Nothing, True)
            End If
            If bMostraMessaggio Then ExecuteSQL_MostraMessaggio(Esito, ErrorMsg, SQL)
        Finally
            If bChiudi Then ChiudiConnection(CN)
        End Try
        Return Esito
    End Function

    Friend Function ExecuteSQL_CodiceErrore(ByVal SQL As String) As Integer
        Select Case UCase(Split(Trim(SQL) & " ", " ")(0))
            Case "SELECT" : Return ErrInt.DbSelectFailed
            Case "INSERT" : Return ErrInt.DbInsertFailed
            Case "UPDATE" : Return ErrInt.DbUpdateFailed
            Case "DELETE" : Return ErrInt.DbDeleteFailed
            Case Else : Return ErrInt.DbCommandFailed
        End Select
    End Function

    ''' <summary>
    ''' Shows the message of an ExecuteSQL result; nothing when it is 0.
    ''' </summary>
    Public Sub ExecuteSQL_MostraMessaggio(ByVal Esito As Object, Optional ByVal ErrorMsg As String = "", Optional ByVal SQL As String = "")
        ' A text instead of a result code is the message itself.
        If TypeOf Esito Is String Then Messaggio(Esito, "", True, False, False) : Exit Sub
        If Esito = ErrInt.NoErr Then Exit Sub
        Dim Er As New Errore
        Messaggio(Trim(ErrorMsg & " " & Esito & " - " & Er.LoadDescError(Esito)) & IIf(SQL <> "", CRLF & SQL, ""), "", True, False, False)
    End Sub

    ''' <summary>
    ''' Runs the statements one by one (an array, or a text with one per line or separated by ";") and returns the first
    ''' failure code, 0 when all succeed.
    ''' </summary>
    Public Function ExecuteSQL_MultipleRows(ByVal SQLs As Object, Optional ByVal CMD As Object = Nothing, Optional ByVal ErrorMsg As String = "", Optional ByVal CN As Object = Nothing, Optional ByVal bTracciaErrori As Boolean = True, Optional ByVal NOT_USED As Boolean = False) As Integer
        Dim Esito As Integer = ErrInt.NoErr
        Dim Lista As String() = If(TypeOf SQLs Is String(), CType(SQLs, String()), Conv(SQLs, VariantType.String, "").Split(New String() {vbCrLf, vbLf, ";"}, StringSplitOptions.RemoveEmptyEntries))
        For Each S As String In Lista
            If Trim(S) = "" Then Continue For
            Dim E As Integer = ExecuteSQL(S, CMD, ErrorMsg, CN, False, False, 0, -1, False, Nothing, "", bTracciaErrori, False)
            If Esito = ErrInt.NoErr Then Esito = E
        Next
        Return Esito
    End Function

    ''' <summary>
    ''' Value of Field in the first row of "SELECT Field FROM Table Where", Nothing when no row.
    ''' With several fields ("A, B") the first row itself comes back as a DataRow.
    ''' </summary>
    Public Function LeggiTabella(ByVal Table As String, ByVal Where As String, ByVal Field As String, Optional ByVal CMD As Object = Nothing, Optional ByVal CN As Object = Nothing) As Object
        Dim SQL As String = "SELECT " & Field & " FROM " & Table & " " & Where
        If InStr(Field, ",") > 0 Then
            Dim DM As New DBMaster(CMD, CN, SQL)
            Dim Row As DataRow = Nothing
            If DM.MaxRows > 0 Then Row = DM.DataRow
            DM.Close()
            Return Row
        End If
        Dim DR As New DBReader(CMD, CN, SQL)
        Dim V As Object = Nothing
        If DR.Read Then V = DR.FieldValue(DB_NomeCampo_SenzaTable(Field))
        DR.Close()
        Return V
    End Function

    ''' <summary>
    ''' The TABFIELD description of the TABNAME row whose TABCODFIELD is Code, "" when none.
    ''' </summary>
    Public Function ReadRecordDescription(ByVal TABNAME As String, ByVal TABFIELD As String, ByVal TABCODFIELD As String, ByVal Code As Object, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal CN As Object = Nothing) As String
        Dim bChiudi As Boolean = CN Is Nothing
        Try
            Dim C As DbCommand = CType(ApriCommand("SELECT " & TABFIELD & " FROM " & TABNAME & " WHERE " & TABCODFIELD & " = @COD", CN, Nothing), DbCommand)
            If C Is Nothing Then Return ""
            If TypeOf C Is OleDbCommand Or TypeOf C Is OdbcCommand Then C.CommandText = C.CommandText.Replace("@COD", "?")
            Dim P As DbParameter = C.CreateParameter()
            P.ParameterName = "@COD"
            P.Value = Code
            C.Parameters.Add(P)
            Dim V As Object = C.ExecuteScalar()
            If bChiudi Then C.Connection.Close()
            Return Conv(V, VariantType.String, "")
        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region

#Region "SQL literals"
    ''' <summary>
    ''' Value as an SQL literal of the current engine. With no type, the value's own type decides;
    ''' a Boolean is the engine's stored true/false whatever type is asked.
    ''' bLIKE gives a string for LIKE that matches the value anywhere ('%value%').
    ''' </summary>
    Public Function CSQL(ByVal Value As Object, Optional ByVal Tipo As ConvSQL = 0, Optional ByVal bLIKE As Boolean = False) As String
        If TypeOf Value Is Boolean Then Return ConvertSQLBoolean(Value)
        If Tipo = 0 Then
            If Value Is Nothing OrElse IsDBNull(Value) Then Return ConvertSQL(Value, "System.String", bLIKE)
            Return ConvertSQL(Value, Value.GetType.ToString, bLIKE)
        End If
        Select Case Tipo
            Case ConvSQL.CHAR_CV
                Dim S As String = Conv(Value, VariantType.String, "")
                S = S.Replace("'", "''")
                If GetTipo_IsMySqlLike() Then S = S.Replace("\", "\\")
                If bLIKE Then S = "%" & S & "%"
                Return "'" & S & "'"
            Case ConvSQL.BOOL_CV
                Return ConvertSQLBoolean(Value)
            Case ConvSQL.DATE_CV
                If Value Is Nothing OrElse IsDBNull(Value) OrElse Not IsDate(Value) Then Return "NULL"
                Dim D As Date = CDate(Value)
                Select Case Get_oTipoComandiSQL()
                    Case TipoComandiSQL.ComandiAccessDAO2007
                        If D.TimeOfDay.Ticks = 0 Then Return "#" & D.ToString("MM\/dd\/yyyy", CultureInfo.InvariantCulture) & "#"
                        Return "#" & D.ToString("MM\/dd\/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "#"
                    Case TipoComandiSQL.ComandiSQLServer
                        Return "'" & D.ToString("yyyyMMdd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
                    Case TipoComandiSQL.ComandiOracleStringConnection, TipoComandiSQL.ComandiOracleTNSConnection
                        Return "TO_DATE('" & D.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "', 'YYYY-MM-DD HH24:MI:SS')"
                    Case Else
                        Return "'" & D.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
                End Select
            Case ConvSQL.SINGLE_CV, ConvSQL.DOUBLE_CV
                Return CDbl(Conv(Value, VariantType.Double, 0)).ToString("R", CultureInfo.InvariantCulture)
            Case Else
                Return CLng(Conv(Value, VariantType.Long, 0)).ToString(CultureInfo.InvariantCulture)
        End Select
    End Function

    ''' <summary>
    ''' Value as an SQL literal for a column of the given .NET type name ("System.String", ...).
    ''' </summary>
    Public Function ConvertSQL(ByVal Value As Object, ByVal TypeName As String, Optional ByVal bLIKE As Boolean = False) As String
        Select Case TypeName
            Case "System.DateTime", "System.Date"
                Return CSQL(Value, ConvSQL.DATE_CV, bLIKE)
            Case "System.Boolean"
                Return CSQL(Value, ConvSQL.BOOL_CV, bLIKE)
            Case "System.Byte", "System.Int16", "System.Int32", "System.Integer", "System.UInt16", "System.UInt32"
                Return CSQL(Value, ConvSQL.INTEGER_CV, bLIKE)
            Case "System.Int64", "System.UInt64"
                Return CSQL(Value, ConvSQL.LONG_CV, bLIKE)
            Case "System.Single"
                Return CSQL(Value, ConvSQL.SINGLE_CV, bLIKE)
            Case "System.Double", "System.Decimal"
                Return CSQL(Value, ConvSQL.DOUBLE_CV, bLIKE)
            Case Else
                Return CSQL(Value, ConvSQL.CHAR_CV, bLIKE)
        End Select
    End Function

    Public Function ConvertSQLBoolean(ByVal Value As Object) As String
        Dim B As Boolean = CBool(Conv(Value, VariantType.Boolean, False))
        Select Case Get_oTipoComandiSQL()
            Case TipoComandiSQL.ComandiAccessDAO2007, TipoComandiSQL.ComandiPostgreSQL
                Return IIf(B, "True", "False")
            Case Else
                Return IIf(B, "1", "0")
        End Select
    End Function

    ''' <summary>
    ''' The truth of a comparison as a value for a boolean column: Access and PostgreSQL take the
    ''' comparison itself, the other engines its 1/0 through CASE.
    ''' </summary>
    Public Function CastUguaglianzaBoolean(ByVal Espressione As String) As String
        Select Case Get_oTipoComandiSQL()
            Case TipoComandiSQL.ComandiAccessDAO2007, TipoComandiSQL.ComandiPostgreSQL
                Return Espressione
            Case Else
                Return "CASE WHEN " & Espressione & " THEN " & ConvertSQLBoolean(True) & " ELSE " & ConvertSQLBoolean(False) & " END"
        End Select
    End Function

    ''' <summary>
    ''' A memo column as an expression that LIKE and comparisons accept on the current engine.
    ''' </summary>
    Public Function CastNomeCampoMemo(ByVal FieldName As String) As String
        If GetTipo_IsSQLServerLike() Then Return "CAST(" & FieldName & " AS NVARCHAR(MAX))"
        Return FieldName
    End Function

    ''' <summary>
    ''' The number 0 as a single-precision column expression of the current engine.
    ''' </summary>
    Public Function CastZeroToSingle() As String
        Select Case Get_oTipoComandiSQL()
            Case TipoComandiSQL.ComandiAccessDAO2007 : Return "CSng(0)"
            Case TipoComandiSQL.ComandiMySQL : Return "CAST(0 AS DECIMAL(18,6))"
            Case TipoComandiSQL.ComandiOracleStringConnection, TipoComandiSQL.ComandiOracleTNSConnection : Return "CAST(0 AS FLOAT)"
            Case Else : Return "CAST(0 AS REAL)"
        End Select
    End Function

    ''' <summary>
    ''' Joins table T2 to the FROM text T1 with a LEFT JOIN on ON1. Access wants each join
    ''' in brackets.
    ''' </summary>
    Public Function DBCreaJoin(ByVal T1 As String, ByVal T2 As String, ByVal ON1 As String) As String
        If GetTipo_IsAccessLike() Then Return "(" & T1 & " LEFT JOIN " & T2 & " ON " & ON1 & ")"
        Return T1 & " LEFT JOIN " & T2 & " ON " & ON1
    End Function
#End Region

#Region "Field names"
    ''' <summary>
    ''' "TABLE.FIELD" gives "FIELD".
    ''' </summary>
    Public Function DB_NomeCampo_SenzaTable(ByVal FieldName As String) As String
        Dim S As String = Conv(FieldName, VariantType.String, "")
        Return S.Substring(S.LastIndexOf("."c) + 1)
    End Function

    Public Function DB_NomeCampo_GetFieldName(ByVal FieldName As String) As String
        Return DB_NomeCampo_SenzaTable(FieldName)
    End Function

    ''' <summary>
    ''' "TABLE.FIELD" gives "TABLE", "" when there is no table.
    ''' </summary>
    Public Function DB_NomeCampo_GetTableName(ByVal FieldName As String) As String
        Dim S As String = Conv(FieldName, VariantType.String, "")
        If S.LastIndexOf("."c) < 0 Then Return ""
        Return S.Substring(0, S.LastIndexOf("."c))
    End Function

    ''' <summary>
    ''' "A + B AS TOT" gives "A + B": the field or formula without its alias.
    ''' </summary>
    Public Function DB_NomeCampo_SenzaFormulaAS(ByVal FieldName As String, Optional ByVal IsFormula As Boolean = False) As String
        Dim S As String = Conv(FieldName, VariantType.String, "")
        Dim P As Integer = InStr(UCase(S), " AS ")
        If P > 0 Then S = Left(S, P - 1)
        Return Trim(S)
    End Function

    ''' <summary>
    ''' Text usable as a column alias: quotes, brackets and dots become "_".
    ''' </summary>
    Public Function DB_NomeCampo_SostCarSpeciali(ByVal Text As String) As String
        Dim S As String = Conv(Text, VariantType.String, "")
        For Each C As String In New String() {"'", """", "`", ".", "[", "]"}
            S = S.Replace(C, "_")
        Next
        Return S
    End Function
#End Region

End Module
