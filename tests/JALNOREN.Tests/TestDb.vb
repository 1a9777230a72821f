Imports MySqlConnector

''' <summary>
''' The test database erp_jalnoren on the MariaDB of this machine, made from the schema files of
''' LormeTo and of this part, and the program's globals pointed at it.
''' </summary>
Module TestDb

    Public Const ConnString As String = "DRIVER={MySQL ODBC 3.51 Driver};SERVER=127.0.0.1;PORT=3306;DATABASE=erp_jalnoren;USER=erp;PASSWORD=erp;OPTION=3"

    Private Made As Boolean = False
    Private ReadOnly Written As String() = {"CRM_CONTATTI", "CRM_ASSISTENZA", "CRM_LAVORAZIONI", "CRM_DIFETTI", "LOG_COMUNICAZIONI",
                                            "AN_ANAG", "CA_ANAG", "TA_AUTO_TIPO", "MA_AUTOMOBILI", "TA_PRGEST"}

    ''' <summary>Makes the database once per run; later calls empty the tables the tests write.</summary>
    Public Sub NewDatabase()
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("it-IT")   ' dates as the program writes them
        If Made Then
            For Each T As String In Written
                Exec("DELETE FROM " & T)
            Next
            Return
        End If
        Made = True
        Dim Dir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim Schema As String = System.IO.File.ReadAllText(System.IO.Path.Combine(Dir, "LormeTo_schema.sql")) &
                               System.IO.File.ReadAllText(System.IO.Path.Combine(Dir, "JALNOREN_schema.sql"))
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=erp;Password=erp;AllowUserVariables=true")
            cn.Open()
            Using cmd As New MySqlCommand("DROP DATABASE IF EXISTS erp_jalnoren; CREATE DATABASE erp_jalnoren; USE erp_jalnoren; " & Schema, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ClsB_Base.Global.APPLICATION_ISWEBSERVICE = True   ' messages without windows
        ClsB_Base.Global.APPLICATION_DBCONNSTRING = ConnString
        ClsB_Base.DBFunct.SetTIPODB(ConnString)
    End Sub

    Public Function Exec(ByVal Sql As String, ByVal ParamArray Values() As Object) As Object
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;Database=erp_jalnoren;User ID=erp;Password=erp")
            cn.Open()
            Using cmd As New MySqlCommand(Sql, cn)
                For i As Integer = 0 To Values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, Values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

End Module
