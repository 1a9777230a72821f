Imports MySqlConnector

''' <summary>
''' The test database erp_garronor on the MariaDB of this machine, made from LormeTo's schema file
''' plus the production tables the stock query reads, and the program's globals pointed at it.
''' </summary>
Module TestDb

    ''' <summary>
    ''' ODBC-style string handed to the program's globals; the helpers below reach the same server
    ''' and database with their own MySqlConnector strings.
    ''' </summary>
    Public Const ConnString As String = "DRIVER={MySQL ODBC 3.51 Driver};SERVER=127.0.0.1;PORT=3306;DATABASE=erp_garronor;USER=erp;PASSWORD=erp;OPTION=3"

    ''' <summary>
    ''' Tables and columns appended after the schema file; the IF NOT EXISTS clauses let the batch
    ''' run even when the schema already holds some of them.
    ''' </summary>
    Private Const ProductionTables As String =
        "ALTER TABLE OR_TESTATA ADD COLUMN IF NOT EXISTS TO_NUMERO BIGINT NOT NULL DEFAULT 0; " &
        "CREATE TABLE IF NOT EXISTS MM_IMPEGNATO (MM_MAGAZ VARCHAR(5) NOT NULL DEFAULT '', MM_CODART VARCHAR(18) NOT NULL DEFAULT '', MM_VAR VARCHAR(4) NOT NULL DEFAULT '', MM_QTA DOUBLE NOT NULL DEFAULT 0); " &
        "CREATE TABLE IF NOT EXISTS MM_PPROD_T (TM_NUMERO BIGINT NOT NULL DEFAULT 0, TM_MAGAZ VARCHAR(5) NOT NULL DEFAULT ''); " &
        "CREATE TABLE IF NOT EXISTS MM_PPROD_D (MM_NUMERO BIGINT NOT NULL DEFAULT 0, MM_PROGR INT NOT NULL DEFAULT 0, MM_CODART VARCHAR(18) NOT NULL DEFAULT '', MM_VAR VARCHAR(4) NOT NULL DEFAULT '', MM_QTA DOUBLE NOT NULL DEFAULT 0, MM_CAUSALE_LAVORAZIONE VARCHAR(1) NOT NULL DEFAULT '', MM_ESEGUITO TINYINT(1) NOT NULL DEFAULT 0); "

    ''' <summary>
    ''' Drops and recreates the database, runs the whole schema as one batch, then points the
    ''' program's globals at the result, so it must run before any program code touches the
    ''' database.
    ''' </summary>
    Public Sub NewDatabase()
        Dim Schema As String = System.IO.File.ReadAllText(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LormeTo_schema.sql"))
        ' No database is named here because this same batch drops and recreates it;
        ' AllowUserVariables lets the schema text use @ user variables, which MySqlConnector would
        ' otherwise read as command parameters.
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=erp;Password=erp;AllowUserVariables=true")
            cn.Open()
            ' USE switches the batch to the new database, so every schema statement lands there.
            Using cmd As New MySqlCommand("DROP DATABASE IF EXISTS erp_garronor; CREATE DATABASE erp_garronor; USE erp_garronor; " & Schema & ProductionTables, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ClsB_Base.Global.APPLICATION_ISWEBSERVICE = True   ' messages go to the working monitor, not to a window
        ' The connection string and the database type are set from the same ConnString, so the
        ' program's SQL follows the MySQL branch.
        ClsB_Base.Global.APPLICATION_DBCONNSTRING = ConnString
        ClsB_Base.DBFunct.SetTIPODB(ConnString)
    End Sub

    ''' <summary>
    ''' Opens a fresh connection for each call; callers pass several statements separated by
    ''' semicolons in one string.
    ''' </summary>
    Public Sub Execute(ByVal Sql As String)
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;Database=erp_garronor;User ID=erp;Password=erp")
            cn.Open()
            Using cmd As New MySqlCommand(Sql, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns only the first row of the result; a query giving no rows fails on Rows(0). The row
    ''' stays readable after the connection closes, because the DataTable lives in memory.
    ''' </summary>
    Public Function Row(ByVal Sql As String) As DataRow
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;Database=erp_garronor;User ID=erp;Password=erp")
            Dim T As New DataTable
            Using da As New MySqlDataAdapter(Sql, cn)
                da.Fill(T)
            End Using
            Return T.Rows(0)
        End Using
    End Function

End Module
