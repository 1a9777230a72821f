Imports MySqlConnector

' The tests share the program's globals and one database: one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The test database erp_alrino on the MariaDB of this machine, and a fresh program folder per test.
''' The connection string has the form the program's settings window writes for MySQL.
''' </summary>
Module TestDb

    Public Const ConnString As String = "DRIVER={MySQL ODBC 3.51 Driver};SERVER=127.0.0.1;PORT=3306;DATABASE=erp_alrino;USER=erp;PASSWORD=erp;OPTION=3"

    ' The database from the shipped schema files, in the order the README loads them.
    Public Sub NewDatabase()
        ' WPF is not on this runtime: the first reference to a method taking a WPF list view fails once
        ' while the assembly is looked for, later ones go on without it.
        Try
            TouchWpfTypes()
        Catch ex As Exception
        End Try
        Dim Schema As String = ""
        For Each Part As String In {"LormeTo", "SelnoMex", "ObsaTor", "MineRel", "JALNOREN"}
            Schema &= System.IO.File.ReadAllText(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Part & "_schema.sql"))
        Next
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=erp;Password=erp;AllowUserVariables=true")
            cn.Open()
            Using cmd As New MySqlCommand("DROP DATABASE IF EXISTS erp_alrino; CREATE DATABASE erp_alrino; USE erp_alrino; " & Schema, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("it-IT")   ' dates as the program writes them
    End Sub

    Private Sub TouchWpfTypes()
        TakesWpfListView(Nothing)
    End Sub

    Private Sub TakesWpfListView(ByVal L As ClsB_BaseUC.UCWPF_SuperListView)
    End Sub

    Public Function Scalar(ByVal Sql As String, ByVal ParamArray Values() As Object) As Object
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;Database=erp_alrino;User ID=erp;Password=erp")
            cn.Open()
            Using cmd As New MySqlCommand(Sql, cn)
                For i As Integer = 0 To Values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, Values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>A program folder with DATI\CONFIG.XML holding DBCONNSTRING, as a new install has it.</summary>
    Public Function NewProgramFolder(ByVal WithDataFolder As Boolean) As String
        Dim Dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "alrino_" & Guid.NewGuid.ToString("N"))
        System.IO.Directory.CreateDirectory(Dir)
        If WithDataFolder Then
            System.IO.Directory.CreateDirectory(System.IO.Path.Combine(Dir, "DATI"))
            System.IO.File.WriteAllText(System.IO.Path.Combine(Dir, "DATI", "CONFIG.XML"), ConfigXml())
        End If
        Return Dir
    End Function

    Public Function ConfigXml() As String
        Return "<?xml version=""1.0""?><ArrayOfXMLConfSet xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" &
               "<XMLConfSet><FieldName>DBCONNSTRING</FieldName><Fieldvalue xsi:type=""xsd:string"">" & ConnString & "</Fieldvalue></XMLConfSet></ArrayOfXMLConfSet>"
    End Function

    ''' <summary>Starts the program's base the way BaseMenuWpf does before it opens any window.</summary>
    Public Sub StartProgram(ByVal ProgramFolder As String)
        ClsB_Base.Global.APPLICATION_ISWEBSERVICE = True   ' messages go to GBL_WORKING_MONITOR, not to a window
        ClsB_Base.Global.APPLICATION_PATH = ProgramFolder
        ClsB_Base.Global.APPLICATION_NAME = "AlriNo"
        ClsB_Base.Global.APPLICATION_CONFIG = ""
        ClsB_Base.Global.APPLICATION_DBNAME = ""
        ClsB_Base.Global.APPLICATION_DBCONNSTRING = ""
        ClsB_Base.Global.HAVE_INIZIALIZE_Start = False
        ClsB_Base.Global.HAVE_INIZIALIZE_Finish = False
        ClsB_Base.Global.APPLICATION_FORMPERMIT_ENABLED = False
        ALRINO_MAIN.MainWpf()
    End Sub

End Module
