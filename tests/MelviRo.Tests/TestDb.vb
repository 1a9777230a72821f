Imports MySqlConnector

''' <summary>
''' The test database erp_melviro on the MariaDB of this machine, made from the part's schema file,
''' and the program's globals pointed at it.
''' </summary>
Module TestDb

    Public Const ConnString As String = "DRIVER={MySQL ODBC 3.51 Driver};SERVER=127.0.0.1;PORT=3306;DATABASE=erp_melviro;USER=erp;PASSWORD=erp;OPTION=3"

    Public Sub NewDatabase()
        ' WPF is not on this runtime: the first reference to a method taking a WPF list view fails once
        ' while the assembly is looked for, later ones go on without it.
        Try
            TouchWpfTypes()
        Catch ex As Exception
        End Try
        Dim Schema As String = System.IO.File.ReadAllText(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LormeTo_schema.sql"))
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=erp;Password=erp;AllowUserVariables=true")
            cn.Open()
            Using cmd As New MySqlCommand("DROP DATABASE IF EXISTS erp_melviro; CREATE DATABASE erp_melviro; USE erp_melviro; " & Schema, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("it-IT")   ' dates as the program writes them
        ClsB_Base.Global.APPLICATION_ISWEBSERVICE = True   ' messages go to the working monitor, not to a window
        ClsB_Base.Global.APPLICATION_DBCONNSTRING = ConnString
        ClsB_Base.DBFunct.SetTIPODB(ConnString)
    End Sub

    Private Sub TouchWpfTypes()
        TakesWpfListView(Nothing)
    End Sub

    Private Sub TakesWpfListView(ByVal L As ClsB_BaseUC.UCWPF_SuperListView)
    End Sub

    Public Function Scalar(ByVal Sql As String, ByVal ParamArray Values() As Object) As Object
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;Database=erp_melviro;User ID=erp;Password=erp")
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
