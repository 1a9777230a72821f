Imports MySqlConnector

''' <summary>
''' The test database erp_obsator on the MariaDB of this machine, made from the schema files of
''' LormeTo and of this part, and the program's globals pointed at it.
''' </summary>
Module TestDb

    Public Const ConnString As String = "DRIVER={MySQL ODBC 3.51 Driver};SERVER=127.0.0.1;PORT=3306;DATABASE=erp_obsator;USER=erp;PASSWORD=erp;OPTION=3"

    Public Sub NewDatabase()
        Dim Dir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim Schema As String = System.IO.File.ReadAllText(System.IO.Path.Combine(Dir, "LormeTo_schema.sql")) &
                               System.IO.File.ReadAllText(System.IO.Path.Combine(Dir, "ObsaTor_schema.sql"))
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=erp;Password=erp;AllowUserVariables=true")
            cn.Open()
            Using cmd As New MySqlCommand("DROP DATABASE IF EXISTS erp_obsator; CREATE DATABASE erp_obsator; USE erp_obsator; " & Schema, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ClsB_Base.Global.APPLICATION_ISWEBSERVICE = True   ' messages without windows
        ClsB_Base.Global.APPLICATION_DBCONNSTRING = ConnString
        ClsB_Base.DBFunct.SetTIPODB(ConnString)
        Gea.GBL_DATAULTACQ = #1/1/2000#
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("it-IT")   ' dates as the program writes them
    End Sub

    Public Function Exec(ByVal Sql As String, ByVal ParamArray Values() As Object) As Object
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;Database=erp_obsator;User ID=erp;Password=erp")
            cn.Open()
            Using cmd As New MySqlCommand(Sql, cn)
                For i As Integer = 0 To Values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, Values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>An employee in service with a clock badge.</summary>
    Public Sub AddEmployee(ByVal Cod As String, ByVal Badge As String)
        Exec("INSERT INTO CA_ANAG (AN_COD, AN_COGNOME, AN_NOME, AN_BADGE, AN_DATAASS, AN_DATADIM) VALUES (@p0, @p1, 'Test', @p2, '2000-01-01', '2100-01-01')", Cod, "Dip" & Cod, Badge)
    End Sub

End Module
