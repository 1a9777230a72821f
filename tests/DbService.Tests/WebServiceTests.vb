''' <summary>
''' The stand-in of the DB web service (stubs/DbService), started on a free port of this machine for
''' the tests, with its files in a temp folder, and stopped after them.
''' </summary>
Public Class ServizioAvviato
    Implements IDisposable

    ''' <summary>
    ''' Base address of the service's asmx endpoint on the chosen port. It is set only after the
    ''' child process has printed its first line, so the tests never see an address before the
    ''' service answers on it.
    ''' </summary>
    Public ReadOnly Url As String
    ''' <summary>
    ''' The folder is passed to the service as its third argument. The failing-command test deletes
    ''' and then reads dbservice.log in it, so the tests and the service must agree on this path.
    ''' </summary>
    Public ReadOnly Cartella As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "dbservice_tests")
    Private ReadOnly P As Process

    Public Sub New()
        ' Binding the loopback listener to port 0 lets the system pick a free port. The listener
        ' is stopped again before the child starts, so that the service itself can bind the port.
        Dim L As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        L.Start()
        Dim Porta As Integer = CType(L.LocalEndpoint, Net.IPEndPoint).Port
        L.Stop()
        Dim Exe As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DbService.exe")
        ' The arguments are the port, then the database server address, then the folder. The last
        ' two are wrapped in quotes, so the semicolon and any spaces in the temp path stay inside
        ' one argument each.
        Dim Args As String = Porta & " ""Server=127.0.0.1;Port=3306"" """ & Cartella & """"
        Dim PSI As New ProcessStartInfo(Exe, Args)
        ' When the Mono runtime type is found, the service is launched through the same executable
        ' that hosts this process. The service's path is passed quoted, ahead of the usual
        ' arguments.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then PSI = New ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName, """" & Exe & """ " & Args)
        ' Output can only be redirected with shell execution turned off. Reading the first line
        ' below depends on that redirection.
        PSI.UseShellExecute = False
        PSI.RedirectStandardOutput = True
        P = Process.Start(PSI)
        ' This blocks until the service writes its line, so the constructor returns only when
        ' requests can be served.
        P.StandardOutput.ReadLine() ' written once it listens
        Url = "http://127.0.0.1:" & Porta & "/DbService.asmx"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The service is killed rather than asked to stop, and the temp folder and its log are
        ' left behind.
        P.Kill()
    End Sub
End Class

''' <summary>
''' As a class fixture, one started service is shared by every test in this class. xUnit creates it
''' before the first test and disposes it after the last.
''' </summary>
Public Class WebServiceTests
    Implements IClassFixture(Of ServizioAvviato)

    Private ReadOnly Servizio As ServizioAvviato

    ''' <summary>
    ''' Opens a direct MySQL connection that bypasses the service. The tests use it to prepare
    ''' tables and to check what the service calls really wrote.
    ''' </summary>
    Private Function Apri() As MySqlConnector.MySqlConnection
        Dim CN As New MySqlConnector.MySqlConnection("Server=127.0.0.1;Port=3306;User ID=erp;Password=erp;Database=erp_dbservice")
        CN.Open()
        Return CN
    End Function

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test. It recreates
    ''' T_CLIENTI with rows C1 and C2, undoing the credit limit changed by the update test.
    ''' </summary>
    Public Sub New(ByVal S As ServizioAvviato)
        Servizio = S
        Using CN As New MySqlConnector.MySqlConnection("Server=127.0.0.1;Port=3306;User ID=erp;Password=erp")
            CN.Open()
            Using C = CN.CreateCommand()
                C.CommandText = "CREATE DATABASE IF NOT EXISTS erp_dbservice; USE erp_dbservice; DROP TABLE IF EXISTS T_CLIENTI; " &
                    "CREATE TABLE T_CLIENTI (CL_COD VARCHAR(10) NOT NULL PRIMARY KEY, CL_RAGSOC VARCHAR(60), CL_FIDO DOUBLE); " &
                    "INSERT INTO T_CLIENTI VALUES ('C1', 'Rossi Srl', 100), ('C2', 'Bianchi Spa', 200)"
                C.ExecuteNonQuery()
            End Using
        End Using
        ' As the settings window writes it: the database reached through the service on this machine.
        Dim CS As String = "WS;SERVICE=" & S.Url & "; TIPODB=S;NOMEDB=erp_dbservice;USER=erp;PASSWORD=erp;"
        ' These globals are set again before every test. This restores the database-name form of
        ' the connection string after WS_ExecuteSelect_SignsIn replaces it.
        APPLICATION_LOADING = True
        APPLICATION_DBPATH = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "dbservice_tests_app")
        COMPANY_NAME = "PROVA"
        APPLICATION_DBCONNSTRING = CS
        CN_GlobalConnectionString = CS
        DBFunct.SetTIPODB(CS)
        ' Both service objects are cleared here, so each test begins with neither one set.
        DBFunct.WS_ServizioDatabase = Nothing
        DBFunct.WS_LoginDataService = Nothing
        DBFunct.GNDBSERVICE_URL = S.Url
    End Sub

    <Fact>
    Public Sub DBMaster_ReadsTheRowsThroughTheService()
        ' The connection string set in the constructor must send calls through the service, or the
        ' read below would bypass what is under test.
        Assert.True(DBFunct.WS_IsWebService())
        ' The ORDER BY fixes the order as C1 then C2, which is the order the array assertion
        ' expects.
        Dim R As New DBMaster(, , "SELECT CL_COD, CL_RAGSOC FROM T_CLIENTI ORDER BY CL_COD")
        Dim Righe As New List(Of String)
        While R.Read()
            Righe.Add(R.GetFieldValue("CL_COD") & "=" & R.GetFieldValue("CL_RAGSOC"))
        End While
        R.Close()
        Assert.Equal({"C1=Rossi Srl", "C2=Bianchi Spa"}, Righe.ToArray)
    End Sub

    <Fact>
    Public Sub WS_ExecuteSelect_SignsInWithTheConnectionStringGiven()
        ' The TIPODB=S form of the settings window: the service is handed the database's own connection string.
        Dim CS As String = "WS;SERVICE=" & Servizio.Url & "; TIPODB=S;CONNECTIONSTRING=Persist Security Info=True;User ID=erp;Password=erp;Initial Catalog=erp_dbservice;Data Source=127.0.0.1;|"
        APPLICATION_DBCONNSTRING = CS
        CN_GlobalConnectionString = CS
        ' The count is 2 because the constructor inserted two rows. CLng makes the comparison
        ' independent of the numeric type the service returns.
        Assert.Equal(2L, CLng(DBFunct.WS_ExecuteSelect("SELECT COUNT(*) AS N FROM T_CLIENTI").Tables(0).Rows(0)("N")))
    End Sub

    <Fact>
    Public Sub ExecuteSQL_ChangesARowThroughTheService()
        Dim N As Integer
        ' ExecuteSQL returns 0 on success and reports the affected rows through RowCount. Only C2
        ' matches the condition, so N must be 1.
        Assert.Equal(0, DBFunct.ExecuteSQL("UPDATE T_CLIENTI SET CL_FIDO = 350 WHERE CL_COD = " & DBFunct.CSQL("C2", ConvSQL.CHAR_CV), RowCount:=N))
        Assert.Equal(1, N)
        Using CN = Apri(), C As New MySqlConnector.MySqlCommand("SELECT CL_FIDO FROM T_CLIENTI WHERE CL_COD = 'C2'", CN)
            Assert.Equal(350.0, CDbl(C.ExecuteScalar()))
        End Using
    End Sub

    <Fact>
    Public Sub InsertTACONFIG_WritesTheSettingThroughTheService()
        ' Each setting Gea.SaveConfig writes (settings window, first run), replaced on a second save.
        Using CN = Apri(), C As New MySqlConnector.MySqlCommand("DROP TABLE IF EXISTS TA_CONFIG; CREATE TABLE TA_CONFIG (FIELDNAME VARCHAR(100) NOT NULL PRIMARY KEY, VALORE TEXT)", CN)
            C.ExecuteNonQuery()
        End Using
        LormeTo.Gea.InsertTACONFIG("COMPANY_CITY", "Milano")
        LormeTo.Gea.InsertTACONFIG("COMPANY_CITY", "L'Aquila")
        Using CN = Apri(), C As New MySqlConnector.MySqlCommand("SELECT VALORE FROM TA_CONFIG WHERE FIELDNAME = 'COMPANY_CITY'", CN)
            Assert.Equal("L'Aquila", C.ExecuteScalar())
        End Using
    End Sub

    <Fact>
    Public Sub ExecuteSQL_FailedCommandGivesItsCodeAndIsReportedToTheService()
        ' The old log is removed first, so the later assertion can only match an entry written by
        ' this call.
        File.Delete(System.IO.Path.Combine(Servizio.Cartella, "dbservice.log"))
        ' Error reporting is a shared global. The Finally block switches it off even when the
        ' assertion fails, so other tests do not report.
        APPLICATION_TRACEERROR_GNDBSERVICE = True
        Try
            ' T_NESSUNA does not exist, so the update fails. ExecuteSQL returns the failure code
            ' instead of throwing.
            Assert.Equal(CInt(ErrInt.DbUpdateFailed), DBFunct.ExecuteSQL("UPDATE T_NESSUNA SET X = 1"))
        Finally
            APPLICATION_TRACEERROR_GNDBSERVICE = False
        End Try
        Assert.Contains("T_NESSUNA", File.ReadAllText(System.IO.Path.Combine(Servizio.Cartella, "dbservice.log")))
    End Sub

    <Fact>
    Public Sub WS_UTL_DownloadFile_ReturnsTheFileUploaded()
        ' The ticks make the content differ on each run, so a file left by an earlier run cannot
        ' pass the comparison.
        Dim Dati As Byte() = Text.Encoding.UTF8.GetBytes("copia del database " & Now.Ticks)
        Dim R = DBFunct.GetServizioDatabase().UTL_UploadFile(DBFunct.GetLoginDataService(), Dati, "", "erp_dbservice.bak")
        Assert.Null(R.ReturnMessage)
        Dim Dest As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "dbservice_tests_download.bak")
        ' A return of 0 means the download succeeded, and the bytes written to Dest must match
        ' exactly what was uploaded.
        Assert.Equal(0L, DBFunct.WS_UTL_DownloadFile("erp_dbservice.bak", Dest))
        Assert.Equal(Dati, File.ReadAllBytes(Dest))
    End Sub

    <Fact>
    Public Sub UTIL93Sync_ExportOfATableImportedIntoASecondDatabaseMovesItsRows()
        Using CN = Apri(), C = CN.CreateCommand()
            C.CommandText = "DROP TABLE IF EXISTS WWW_CLIENTI; CREATE TABLE WWW_CLIENTI (AN_COD VARCHAR(5) NOT NULL PRIMARY KEY, AN_RAGSOC VARCHAR(30), DATAULTMOD DATETIME); " &
                "INSERT INTO WWW_CLIENTI VALUES ('W1', 'Verdi Snc', '2024-05-02'), ('W2', 'Neri Srl', '2009-12-31'); CREATE DATABASE IF NOT EXISTS erp_dbservice2; " &
                "DROP TABLE IF EXISTS erp_dbservice2.WWW_CLIENTI; CREATE TABLE erp_dbservice2.WWW_CLIENTI LIKE WWW_CLIENTI"
            ' The second database gets an empty table with the same structure, so any rows found
            ' there afterwards came from the import.
            C.ExecuteNonQuery()
        End Using
        ' As DbSyncWindow signs in and asks: the rows changed since the last sync, then the file sent to the other database.
        Dim WS = DBFunct.GetServizioDatabase()
        ' Only rows whose DATAULTMOD is after the cutoff are exported. W1 qualifies and W2 does
        ' not, so the XML carries one row.
        Dim XML As Byte() = WS.UTL_EsportXML(WS.Init_SetUser("erp_dbservice", "", "erp", "erp", "IT"), "WWW_CLIENTI", #1/1/2010#, False)
        Dim Dest = WS.Init_SetUser("erp_dbservice2", "", "erp", "erp", "IT")
        ' The import returns "1", the number of rows it took. The monitor message then names the
        ' table and repeats that count.
        Assert.Equal("1", WS.UTL_ImportXML(Dest, "ANAG", XML, False, False))
        Assert.Equal("UTL_ImportXML ANAG: WWW_CLIENTI rows: 1", WS.Utl_GetLast_WORKING_MONITOR(Dest))
        Using CN = Apri(), C As New MySqlConnector.MySqlCommand("SELECT GROUP_CONCAT(AN_COD, '=', AN_RAGSOC) FROM erp_dbservice2.WWW_CLIENTI", CN)
            ' GROUP_CONCAT over the target gives only the W1 pair, showing that W2 never crossed.
            Assert.Equal("W1=Verdi Snc", C.ExecuteScalar())
        End Using
    End Sub

    <Fact>
    Public Sub LicenceChecksOfTheServiceAreRefused()
        Dim WS = DBFunct.GetServizioDatabase()
        ' All three licence calls must refuse: the verification and key calls return an empty
        ' result, and registration returns False.
        Assert.True(String.IsNullOrEmpty(WS.UTL_GN_VerifyPREMIUMLic("PROVA", "", "", "", "", "", "", "", "", APPLICATION_VERSION, Today, "GN5000001", "CHIAVE", "erp", "")))
        Assert.True(String.IsNullOrEmpty(WS.UTL_GN_GetPremiumKey("PROVA")))
        Assert.False(WS.UTL_GN_Register("PROVA", "", "", "", "", "", "", "", "", APPLICATION_VERSION, Today, ""))
    End Sub

End Class
