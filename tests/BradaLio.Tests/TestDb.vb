Imports MySqlConnector

''' <summary>
''' The test database erp_bradalio on the MariaDB of this machine, made from LormeTo's schema file,
''' and the program's globals pointed at it.
''' </summary>
Module TestDb

    Public Const ConnString As String = "DRIVER={MySQL ODBC 3.51 Driver};SERVER=127.0.0.1;PORT=3306;DATABASE=erp_bradalio;USER=erp;PASSWORD=erp;OPTION=3"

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
            Using cmd As New MySqlCommand("DROP DATABASE IF EXISTS erp_bradalio; CREATE DATABASE erp_bradalio; USE erp_bradalio; " & Schema, cn)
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

    Public Sub Sql(ByVal Text As String)
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;Database=erp_bradalio;User ID=erp;Password=erp")
            cn.Open()
            Using cmd As New MySqlCommand(Text, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>A list as the screens load it (fields, then the window's WHERE), read through the program's own data-set text.</summary>
    Public Function Lista(ByVal C As ClsB_Base.DBClass, ByVal Where As String, ByVal Campi() As String) As DataTable
        Return ClsB_Base.Global.ConvStringToDataSet(C.LoadGrid_DataSetString_Run(Where, Campi)).Tables(0)
    End Function

End Module
