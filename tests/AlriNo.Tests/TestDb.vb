Imports MySqlConnector

''' <summary>
''' The test database erp_alrino on the MariaDB of this machine, and a fresh program folder per test.
''' The connection string has the form the program's settings window writes for MySQL.
''' </summary>
Module TestDb

    Public Const ConnString As String = "DRIVER={MySQL ODBC 3.51 Driver};SERVER=127.0.0.1;PORT=3306;DATABASE=erp_alrino;USER=erp;PASSWORD=erp;OPTION=3"

    ' The settings table Gea.SetBase reads (TA_CONFIG) and the tables the article save writes
    ' (MA_ANAG, and the sales and purchase price lists LS_LIST / LS_PREF).
    Private ReadOnly Ddl() As String = {
        "CREATE TABLE TA_CONFIG (FIELDNAME VARCHAR(100), VALORE TEXT)",
        "CREATE TABLE MA_ANAG (MA_COD VARCHAR(18) NOT NULL PRIMARY KEY, MA_DESCRI VARCHAR(50), MA_CODBAR VARCHAR(13), MA_UNMIS1 VARCHAR(3), MA_FAMIGLIA VARCHAR(5), MA_CATEG VARCHAR(5), MA_FORN VARCHAR(5))",
        "CREATE TABLE LS_LIST (LS_TIPO INT, LS_CODART VARCHAR(18), LS_VAR VARCHAR(4), LS_VALUTA VARCHAR(4), LS_NUMLIS VARCHAR(5), LS_PREZZO DOUBLE, LS_SC1 FLOAT, LS_SC2 FLOAT, LS_SC3 FLOAT, LS_PROVVAG FLOAT, LS_PROVVSUB FLOAT, LS_NOTE TEXT, LS_PRZXQTA TEXT, LS_STORICO TEXT, LS_DATAULT DATETIME, LS_DESAGG TEXT)",
        "CREATE TABLE LS_PREF (LS_TIPO INT, LS_CLIFOR VARCHAR(5), LS_CODART VARCHAR(18), LS_VAR TEXT, LS_VALUTA VARCHAR(4), LS_PREZZO DOUBLE, LS_SC1 FLOAT, LS_SC2 FLOAT, LS_SC3 FLOAT, LS_PROVVAG FLOAT, LS_PROVVSUB FLOAT, LS_NOTE TEXT, LS_PRZXQTA TEXT, LS_STORICO TEXT, LS_DATAULT DATETIME, LS_DESAGG TEXT)"}

    Public Sub NewDatabase()
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=erp;Password=erp")
            cn.Open()
            Using cmd As New MySqlCommand("DROP DATABASE IF EXISTS erp_alrino; CREATE DATABASE erp_alrino; USE erp_alrino; " & String.Join("; ", Ddl), cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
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
        ALRINO_MAIN.MainWpf()
    End Sub

End Module
