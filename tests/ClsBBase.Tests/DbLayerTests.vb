''' <summary>
''' An entity written the way the business classes write theirs: a DBClass over one table.
''' </summary>
Public Class ArticoloProva
    Inherits DBClass

    ''' <summary>
    ''' The key of the row: it is set only by the constructor and Salva, and TrattaListaChiavi maps
    ''' it to AR_COD.
    ''' </summary>
    Private _Cod As String
    Public Descri As String
    Public Prezzo As Double
    Public Attivo As Boolean
    Public DataIns As Date

    Public Sub New(Optional ByVal iCod As String = "")
        ' Defaults are set before the table name and the key, so a read that follows starts from
        ' known values.
        SetPropertiesDefault()
        Table = "T_ARTICOLI"
        _Cod = iCod
        ' With a code the row is read at once; without one the object keeps its defaults, ready to
        ' be filled and saved.
        If _Cod <> "" Then ReadTable()
    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        ' The same call serves whichever TIPO the base class passes, so this one line describes
        ' the key for every kind of pass; the key gets no default value.
        TrattaCampi(TIPO, ListPrimaryKeys, "AR_COD", _Cod, , 20, "Codice")
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        ' Each field comes with the value it takes when it is unset: empty text, 0, False, and a
        ' fixed early date for AR_DATAINS.
        TrattaCampi(TIPO, ListFields, "AR_DESCRI", Descri, "", 60, "Descrizione")
        TrattaCampi(TIPO, ListFields, "AR_PREZZO", Prezzo, 0, 12, "Prezzo")
        TrattaCampi(TIPO, ListFields, "AR_ATTIVO", Attivo, False, , "Attivo")
        TrattaCampi(TIPO, ListFields, "AR_DATAINS", DataIns, #1/1/1900#, 10, "Data")
    End Sub

    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As TipoTrattaCampi, ByRef StruttDetails As Object, Optional ByVal ValueType As String = "")
        ' The base class hands over one detail row as an Object; the cast means every row saved or
        ' printed through this class has to be a RigaProva, and since RigaProva is a class, values
        ' read into R land in the caller's own row object.
        Dim R As RigaProva = StruttDetails
        TrattaDettagliCampi(TIPO, ListFields_Details, "RG_DESCRI", R.Descri, "", 20, "Descrizione")
        ' The widths 20 and 6 show again in the print test's heading line, where each caption
        ' fills its width plus one character.
        TrattaDettagliCampi(TIPO, ListFields_Details, "RG_QTA", R.Qta, 0, 6, "Q.ta")
    End Sub

    Protected Overrides Sub Print_LoadModuleCollection_DefaultValue(ByVal CM As DbClass_Module, ByVal NameOfPrint As String)
        ' This default layout applies only when no saved layout file exists, which is why the
        ' print test deletes the saved ones; COLL.DETAILSPACE reserves the area the detail rows
        ' are printed in.
        SetPrintFieldValue("T_ARTICOLI.AR_DESCRI", 1, 3, 10, 4, 0, 1, 30, "Descrizione")
        SetPrintFieldValue("COLL.DETAILSPACE", 1, 5, 19, 6.5, 0, 100, 0, "RIGHE", 0, False, "", 8, True, True, True, "", 8)
    End Sub

    Protected Overrides Sub Print_LoadModuleCollection_Detail_DefaultValue(ByVal CM As DbClass_Module, ByVal NameOfPrint As String)
        ' The detail columns in the order 1 then 2; each one takes its text from the row field
        ' named after DETAIL.
        SetPrintFieldValue("DETAIL.RG_DESCRI", 1, 0, 0, 0, 0, 1, 20, "Descrizione", 0, True, "Arial", 0, True, True, False, "Arial", 8, True)
        SetPrintFieldValue("DETAIL.RG_QTA", 2, 0, 0, 0, 0, 1, 6, "Q.ta", 0, True, "Arial", 0, True, True, False, "Arial", 8, True)
    End Sub

    Public Function Salva(ByVal iCod As String) As Integer
        ' The key is set before Salva_Start, so the row is written under this code.
        _Cod = iCod
        Salva_Start(True, Nothing, Nothing)
        ' Salva_Stop receives the base class's last error and its value is returned; the tests
        ' expect 0 when the write succeeds.
        Return Salva_Stop(DBCLASS_ULTERR)
    End Function

    Public Function Cancella() As Integer
        ' The result of Elimina is passed on unchanged; the foreign-key test expects a non-zero
        ' value when the database refuses the delete.
        Return Elimina()
    End Function

    Public Function SalvaRighe(ByVal Righe As Collection) As Integer
        Dim Chiavi As New Collection
        ' Each row takes RG_COD from this article's code.
        Chiavi.Add(New Cls_ListFields With {.FieldName = "RG_COD", .FieldObject = _Cod})
        ' The *PROGR* marker becomes a running number per row; the tests show 1 for the first row
        ' and 2 for the second.
        Chiavi.Add(New Cls_ListFields With {.FieldName = "RG_PROGR", .FieldObject = "*PROGR*"})
        ' The WHERE selects the rows of this article in T_RIGHE.
        Return WriteRecordsDetails(Righe, Nothing, Chiavi, "T_RIGHE", "WHERE RG_COD = " & DBFunct.CSQL(_Cod, ConvSQL.CHAR_CV))
    End Function
End Class

Public Class RigaProva
    Public Descri As String
    Public Qta As Double
End Class

''' <summary>A PDF printer whose queued texts the test reads.</summary>
Public Class PrinterProva
    Inherits PrinterDoc
    Public Function Testi() As List(Of String)
        Dim L As New List(Of String)
        ' The texts are collected in the order the rows are queued, so the tests can count and
        ' find what the printer would print.
        For Each G As GraphPrint In wc_GraphRows
            L.Add(G.Text)
        Next
        Return L
    End Function
End Class

Public Class DbLayerTests
    ''' <summary>
    ''' This connection string goes to the library; MySqlConnector is used directly only in the
    ''' constructor, to make the table.
    ''' </summary>
    Private Const MARIADB As String = "DRIVER={MySQL ODBC 3.51 Driver};SERVER=127.0.0.1;PORT=3306;DATABASE=erp_clsbbase;USER=erp;PASSWORD=erp;OPTION=3"

    Public Sub New()
        Using CN As New MySqlConnector.MySqlConnection("Server=127.0.0.1;Port=3306;User ID=erp;Password=erp")
            CN.Open()
            Using C = CN.CreateCommand()
                ' xUnit makes a new instance for each test, so T_ARTICOLI is dropped and made
                ' again before every test and each one starts on an empty table; the database
                ' itself is kept.
                C.CommandText = "CREATE DATABASE IF NOT EXISTS erp_clsbbase; USE erp_clsbbase; DROP TABLE IF EXISTS T_ARTICOLI; " &
                    "CREATE TABLE T_ARTICOLI (AR_COD VARCHAR(20) NOT NULL PRIMARY KEY, AR_DESCRI VARCHAR(60), AR_PREZZO DOUBLE, AR_ATTIVO TINYINT(1), AR_DATAINS DATETIME)"
                C.ExecuteNonQuery()
            End Using
        End Using
        ' As the program's settings do: the connection string, no dialogs while loading, logs under a temp folder.
        APPLICATION_LOADING = True
        ' The print test clears the layouts saved under this folder.
        APPLICATION_DBPATH = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "clsbbase_tests")
        ' The log tests pass the same name to GetPath_Log to find the log file.
        COMPANY_NAME = "PROVA"
        APPLICATION_DBCONNSTRING = MARIADB
        CN_GlobalConnectionString = MARIADB
        ' SetTIPODB picks the engine whose rules CSQL writes literals by; the CSQL test changes it
        ' and then sets it back.
        DBFunct.SetTIPODB(MARIADB)
    End Sub

    <Fact>
    Public Sub DBClass_SavesAndReadsBackARow()
        Dim A As New ArticoloProva
        ' The apostrophe in the text checks that the quote survives both the write and the read.
        A.Descri = "Vite dell'8"
        A.Prezzo = 12.5
        A.Attivo = True
        A.DataIns = #3/14/2026 10:30:00 AM#
        ' Salva takes the key; 0 means the row was written.
        Assert.Equal(0, A.Salva("V8"))

        Dim R As New ArticoloProva("V8")
        Assert.Equal("Vite dell'8", R.Descri)
        Assert.Equal(12.5, R.Prezzo)
        Assert.True(R.Attivo)
        ' The comparison includes the time, so the datetime column has to keep hours and minutes.
        Assert.Equal(#3/14/2026 10:30:00 AM#, R.DataIns)

        R.Prezzo = 13
        ' Saving again under the same key has to update the row, because a second insert would be
        ' refused by the primary key; the test expects 0.
        Assert.Equal(0, R.Salva("V8"))
        ' CastUguaglianzaBoolean writes the comparison as this engine needs it (the CSQL test
        ' shows each form); with the price now 13, the comparison with 12 is false, so AR_ATTIVO
        ' becomes 0.
        Assert.Equal(0, DBFunct.ExecuteSQL("UPDATE T_ARTICOLI SET AR_ATTIVO = " & DBFunct.CastUguaglianzaBoolean("(AR_PREZZO = 12)")))
        Assert.False(New ArticoloProva("V8").Attivo)
        ' Asked for two columns, LeggiTabella returns a DataRow; the line after asks for one and
        ' gets the value itself.
        Dim Riga As DataRow = DBFunct.LeggiTabella("T_ARTICOLI", "WHERE AR_COD = 'V8'", "AR_DESCRI, AR_PREZZO")
        Assert.Equal("Vite dell'8", Riga("AR_DESCRI"))
        Assert.Equal(13.0, CDbl(DBFunct.LeggiTabella("T_ARTICOLI", "WHERE AR_COD = " & DBFunct.CSQL("V8", ConvSQL.CHAR_CV), "AR_PREZZO")))
    End Sub

    <Fact>
    Public Sub Print_PutsTheRecordOnEveryPageAndTheRowsInTheDetailArea()
        ' Layouts saved by an earlier run would take the place of the defaults below
        If Directory.Exists(APPLICATION_DBPATH) Then
            ' Saved layouts have the class name in their file name.
            For Each F As String In Directory.GetFiles(APPLICATION_DBPATH, "*ArticoloProva*")
                File.Delete(F)
            Next
        End If
        Dim A As New ArticoloProva
        A.Descri = "Bullone"
        Dim Righe As New Collection
        For I As Integer = 1 To 5
            ' Five rows, with Qta from 1 to 5.
            Righe.Add(New RigaProva With {.Descri = "Riga " & I, .Qta = I})
        Next
        ' ViewFile False keeps the PDF from being opened; the file is only written.
        Dim P As New PrinterProva With {.ViewFile = False, .FileName_PDF = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "clsbbase_print.pdf")}
        ' The print reads its printer from this global; Finally clears it even when the print
        ' fails, so no later test prints to this object.
        APPLICATION_PRINTEROFFICE = P
        Try
            ' Prints the layout Base with the rows as the T_RIGHE detail.
            A.Print("Base", "T_RIGHE", Righe)
        Finally
            APPLICATION_PRINTEROFFICE = Nothing
        End Try
        Dim T As List(Of String) = P.Testi()
        ' 1.5 cm of detail area at 0.3 cm a line: the heading and 4 rows a page, so 2 pages
        Assert.Equal(2, T.FindAll(Function(X) X = "Bullone").Count)
        ' A single page-break marker lies between the two pages.
        Assert.Equal(1, T.FindAll(Function(X) X = "*AFTER PAGE*").Count)
        ' The heading line: each caption is padded to its width plus one, 20 + 1 and 6 + 1
        ' characters.
        Assert.Contains("Descrizione          Q.ta   ", T)
        ' All five rows are printed, none lost at the page break.
        Assert.Equal(5, T.FindAll(Function(X) X.StartsWith("Riga ")).Count)
        Assert.True(File.Exists(P.FileName_PDF))
    End Sub

    <Fact>
    Public Sub Print_XmlLayoutKeepsTextWithBraces()
        ' A layout file whose text holds braces is loaded and printed with that text as written
        Dim Xml As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "clsbbase_layout.xml")
        Dim Pdf As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "clsbbase_layout.pdf")
        File.WriteAllText(Xml, "<STAMPA><DOCUMENTO><NOMEFILE>" & Pdf & "</NOMEFILE><TIPOFILE>PDF</TIPOFILE>" &
                               "<RIGA><TIPO>T</TIPO><TEXT>Sconto {5%}</TEXT><X>2</X><Y>3</Y></RIGA></DOCUMENTO></STAMPA>")
        ' Deleting the PDF first means the File.Exists check at the end proves that this run wrote
        ' it; the layout's NOMEFILE names it.
        If File.Exists(Pdf) Then File.Delete(Pdf)
        Dim P As New PrinterProva With {.ViewFile = False}
        APPLICATION_ISWEBSERVICE = True   ' a failed load reports without a window
        Try
            P.XMLLoad(Xml)
        Finally
            ' The flag is a global that outlives this test, so it is put back in Finally.
            APPLICATION_ISWEBSERVICE = False
        End Try
        ' The braces come through exactly as written in the layout.
        Assert.Contains("Sconto {5%}", P.Testi())
        Assert.True(File.Exists(Pdf))
    End Sub

    <Fact>
    Public Sub DBMaster_OnATableName_RefreshesItsRows()
        Assert.Equal(0, DBFunct.ExecuteSQL("INSERT INTO T_ARTICOLI (AR_COD, AR_DESCRI) VALUES ('A1', 'uno')"))
        Dim M As New DBMaster(Nothing, Nothing, "T_ARTICOLI")
        Assert.True(M.Read)
        Assert.Equal(0, DBFunct.ExecuteSQL("INSERT INTO T_ARTICOLI (AR_COD, AR_DESCRI) VALUES ('A2', 'due')"))
        ' Refresh reads the table again, so MaxRows counts the row inserted after opening: 2, not
        ' 1.
        M.Refresh()
        Assert.Equal(2, M.MaxRows)
        M.Close()
    End Sub

    <Fact>
    Public Sub DBMaster_ReadsAndUpdatesTheRowsOfAQuery()
        Assert.Equal(0, DBFunct.ExecuteSQL("INSERT INTO T_ARTICOLI (AR_COD, AR_DESCRI) VALUES ('A1', 'uno'), ('A2', 'due')"))
        Dim M As New DBMaster(Nothing, Nothing, "SELECT * FROM T_ARTICOLI ORDER BY AR_COD")
        Assert.Equal(2, M.MaxRows)
        ' Read moves to the first row, ordered by AR_COD, so the field values come from A1.
        Assert.True(M.Read)
        Assert.Equal("uno", M.GetFieldValue("AR_DESCRI"))
        M.SetFieldValue("AR_DESCRI", "primo")
        ' UpdateDataset writes the changed row back; 0 on success.
        Assert.Equal(0, M.UpdateDataset())
        M.Close()
        ' The change is checked with a separate read after Close.
        Assert.Equal("primo", DBFunct.LeggiTabella("T_ARTICOLI", "WHERE AR_COD = 'A1'", "AR_DESCRI"))

        ' A reader opened again after Close opens its connection again
        Dim R As New DBReader(, , "SELECT * FROM T_ARTICOLI")
        R.Close()
        ' Open is called on the same object with a new query.
        R.Open(, , "SELECT * FROM T_ARTICOLI WHERE AR_COD = 'A2'")
        Assert.True(R.Read)
        R.Close()
    End Sub

    <Fact>
    Public Sub DBReader_ReadsTheTableNameSetAfterAQuery()
        Assert.Equal(0, DBFunct.ExecuteSQL("INSERT INTO T_ARTICOLI (AR_COD, AR_DESCRI) VALUES ('N1', 'uno')"))
        DBFunct.ExecuteSQL("DROP TABLE IF EXISTS T_NOTE")
        DBFunct.ExecuteSQL("CREATE TABLE T_NOTE (NT_TESTO VARCHAR(20))")
        Try
            Assert.Equal(0, DBFunct.ExecuteSQL("INSERT INTO T_NOTE VALUES ('nota')"))
            Dim R As New DBReader(, , "SELECT * FROM T_ARTICOLI")
            ' TableName is changed after the query and before the first Read; the test expects the
            ' row to come from T_NOTE.
            R.TableName = "T_NOTE"
            Assert.True(R.Read)
            Assert.Equal("nota", R.GetFieldValue("NT_TESTO"))
            R.Close()
        Finally
            ' The table is dropped in Finally so it never stays behind for the next test.
            DBFunct.ExecuteSQL("DROP TABLE IF EXISTS T_NOTE")
        End Try
    End Sub

    <Fact>
    Public Sub DBReader_ReadsEachOfTwoColumnsOfTheSameName()
        Assert.Equal(0, DBFunct.ExecuteSQL("INSERT INTO T_ARTICOLI (AR_COD, AR_DESCRI) VALUES ('D1', 'uno'), ('D2', 'due')"))
        Dim R As New DBReader(, , "SELECT A.AR_DESCRI, B.AR_DESCRI FROM T_ARTICOLI A, T_ARTICOLI B WHERE A.AR_COD = 'D1' AND B.AR_COD = 'D2'")
        Assert.True(R.Read)
        ' Both columns are named AR_DESCRI, and the alias prefix tells them apart: A is D1's row,
        ' B is D2's.
        Assert.Equal("uno", R.GetFieldValue("A.AR_DESCRI"))
        Assert.Equal("due", R.GetFieldValue("B.AR_DESCRI"))
        R.Close()
    End Sub

    <Fact>
    Public Sub DBReader_GetFieldValue_SQL_ReadsANameWithItsTableAndThroughTheService()
        ' The doubled apostrophe stores a single one, so the value is l'uno.
        Assert.Equal(0, DBFunct.ExecuteSQL("INSERT INTO T_ARTICOLI (AR_COD, AR_DESCRI) VALUES ('Q1', 'l''uno')"))
        Dim R As New DBReader(, , "SELECT A.AR_DESCRI FROM T_ARTICOLI A")
        Assert.True(R.Read)
        ' GetFieldValue_SQL gives the value back as an SQL literal, in quotes and with the
        ' apostrophe doubled again.
        Assert.Equal("'l''uno'", R.GetFieldValue_SQL("A.AR_DESCRI"))
        R.Close()
        ' The same database through the stand-in of the DB web service on this machine
        CN_GlobalConnectionString = "WS;SERVICE=http://127.0.0.1/DbService.asmx; TIPODB=S;NOMEDB=erp_clsbbase;USER=erp;PASSWORD=erp;"
        Try
            R = New DBReader(, , "SELECT AR_DESCRI FROM T_ARTICOLI")
            Assert.True(R.Read)
            ' Through the service, the unprefixed name gives the same literal.
            Assert.Equal("'l''uno'", R.GetFieldValue_SQL("AR_DESCRI"))
            R.Close()
        Finally
            CN_GlobalConnectionString = MARIADB
            ' The connection string is restored and both service objects that DBFunct keeps are
            ' cleared, so later tests do not go through the service.
            DBFunct.WS_ServizioDatabase = Nothing
            DBFunct.WS_LoginDataService = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub Elimina_ReportsADeleteTheDatabaseRefuses()
        ' An article with only a key, saved with its default values.
        Assert.Equal(0, New ArticoloProva().Salva("U1"))
        DBFunct.ExecuteSQL("DROP TABLE IF EXISTS T_USI")
        ' The foreign key from T_USI makes the database refuse to delete an article that is still
        ' listed there.
        DBFunct.ExecuteSQL("CREATE TABLE T_USI (US_COD VARCHAR(20), FOREIGN KEY (US_COD) REFERENCES T_ARTICOLI (AR_COD))")
        Try
            Assert.Equal(0, DBFunct.ExecuteSQL("INSERT INTO T_USI VALUES ('U1')"))
            ' An article still in use cannot be deleted, and the delete says so
            Assert.NotEqual(0, New ArticoloProva("U1").Cancella())
            ' The row is still there after the refused delete.
            Assert.Equal("U1", DBFunct.LeggiTabella("T_ARTICOLI", "WHERE AR_COD = 'U1'", "AR_COD"))
        Finally
            ' T_USI is dropped in Finally; otherwise its foreign key would block the constructor's
            ' DROP TABLE of T_ARTICOLI in the next test.
            DBFunct.ExecuteSQL("DROP TABLE IF EXISTS T_USI")
        End Try
    End Sub

    <Fact>
    Public Sub DBMaster_QueryThatFails_GivesNoRows()
        ' A filter on a column the table lacks: the error is reported and the data is empty
        Dim M As New DBMaster(Nothing, Nothing, "SELECT * FROM T_ARTICOLI WHERE AR_NESSUNO = 1")
        ' The failed query gives 0 rows and Read returns False instead of an exception reaching
        ' the test.
        Assert.Equal(0, M.MaxRows)
        Assert.False(M.Read)
        M.Close()
    End Sub

    <Fact>
    Public Sub ExecuteSQL_FailingQuery_ReturnsItsCodeAndLogsIt()
        Dim Righe As Integer
        ' In the SELECT form with a caption, the caption opens the log line, followed by "Query
        ' failed :" and the SQL text.
        Assert.Equal(CInt(ErrInt.DbSelectFailed), DBFunct.ExecuteSQL("SELECT * FROM T_NESSUNA", Nothing, "Lettura prova", Nothing, True, False, Righe))
        ' A failed UPDATE returns a different code from a failed SELECT.
        Assert.Equal(CInt(ErrInt.DbUpdateFailed), DBFunct.ExecuteSQL("UPDATE T_NESSUNA SET X = 1"))
        ' The log file is named after today's date through ConvD_AAAAMMGG, in the PROVA log
        ' folder.
        Dim LogFile As String = System.IO.Path.Combine(GetPath_Log("PROVA"), "ErrorLog_" & ConvD_AAAAMMGG(Now.Date) & ".txt")
        Dim Testo As String = File.ReadAllText(LogFile)
        Assert.Contains("errore n.211", Testo)
        Assert.Contains("Lettura prova Query failed : SELECT * FROM T_NESSUNA", Testo)
        ' The test expects 211 with the failed SELECT and 213 with the failed UPDATE in the log
        ' text.
        Assert.Contains("errore n.213", Testo)
    End Sub

    <Fact>
    Public Sub WriteRecordsDetails_WritesTheRowsOrReportsTheCommandsThatFailed()
        DBFunct.ExecuteSQL("DROP TABLE IF EXISTS T_RIGHE")
        ' The columns match the two keys plus the fields of TrattaDettagliListaCampi.
        DBFunct.ExecuteSQL("CREATE TABLE T_RIGHE (RG_COD VARCHAR(20), RG_PROGR INT, RG_DESCRI VARCHAR(20), RG_QTA DOUBLE)")
        Dim Righe As New Collection
        Righe.Add(New RigaProva With {.Descri = "a", .Qta = 1})
        Righe.Add(New RigaProva With {.Descri = "b", .Qta = 2})
        ' No article R1 exists, yet the code is still kept and becomes RG_COD of every row, as the
        ' logged INSERT shows.
        Dim A As New ArticoloProva("R1")
        Assert.Equal(0, A.SalvaRighe(Righe))
        ' The second row got RG_PROGR 2 and its Qta of 2.
        Assert.Equal(2.0, CDbl(DBFunct.LeggiTabella("T_RIGHE", "WHERE RG_COD = 'R1' AND RG_PROGR = 2", "RG_QTA")))

        ' A column the table lacks: the save fails and the error report (no window) logs the commands tried
        DBFunct.ExecuteSQL("ALTER TABLE T_RIGHE DROP COLUMN RG_QTA")
        Dim LogFile As String = System.IO.Path.Combine(GetPath_Log("PROVA"), "ErrorLog_" & ConvD_AAAAMMGG(Now.Date) & ".txt")
        ' Prima is the log length before the save, 0 if there is no file yet, so only the text
        ' this save adds is searched.
        Dim Prima As Integer = If(File.Exists(LogFile), File.ReadAllText(LogFile).Length, 0)
        ' With RG_QTA gone the detail write fails, and the test expects 272.
        Assert.Equal(272, A.SalvaRighe(Righe))
        Assert.Contains("Errore in scrittura sulla riga di dettaglio", A.ValidateError_ForService)
        ' The logged commands begin with the first row's INSERT: R1, running number 1, 'a', 1.
        Assert.Contains("I comandi che si è tentato di eseguire sono : " & vbCrLf & vbCrLf & "INSERT INTO T_RIGHE (RG_COD, RG_PROGR, RG_DESCRI, RG_QTA) VALUES ('R1', 1, 'a', 1)", File.ReadAllText(LogFile).Substring(Prima))
    End Sub

    <Fact>
    Public Sub CSQL_WritesLiteralsForEachEngine()
        Dim D As Date = #12/31/2025 11:05:09 PM#
        Try
            DBFunct.SetTIPODB(MARIADB)
            ' MariaDB: the quote is doubled and the backslash is doubled.
            Assert.Equal("'l''albero \\ c:'", DBFunct.CSQL("l'albero \ c:", ConvSQL.CHAR_CV))
            ' The third argument True wraps the text in % for a LIKE.
            Assert.Equal("'%50%'", DBFunct.CSQL("50", ConvSQL.CHAR_CV, True))
            ' The date is written as year-month-day with a 24-hour time.
            Assert.Equal("'2025-12-31 23:05:09'", DBFunct.CSQL(D, ConvSQL.DATE_CV))
            Assert.Equal("1", DBFunct.CSQL(True, ConvSQL.BOOL_CV))
            ' The decimal separator is a dot.
            Assert.Equal("1234.5", DBFunct.CSQL(1234.5, ConvSQL.DOUBLE_CV))
            ' ConvertSQL chooses the conversion from a type name.
            Assert.Equal("7", DBFunct.ConvertSQL(7, "System.Int32"))
            ' Without a conversion given, the value is written as text.
            Assert.Equal("'x'", DBFunct.CSQL("x"))

            ' A Jet connection string switches to Access rules: the backslash is kept, dates go
            ' between # signs, the boolean is True, joins are wrapped in parentheses, and the
            ' comparison is left as it is.
            DBFunct.SetTIPODB("Provider=Microsoft.Jet.OleDb.4.0;Data Source=C:\DATI\AZIENDA.MDB;")
            Assert.Equal("'l''albero \ c:'", DBFunct.CSQL("l'albero \ c:", ConvSQL.CHAR_CV))
            Assert.Equal("#12/31/2025 23:05:09#", DBFunct.CSQL(D, ConvSQL.DATE_CV))
            Assert.Equal("True", DBFunct.CSQL(1, ConvSQL.BOOL_CV))
            Assert.Equal("(A LEFT JOIN B ON A.K = B.K)", DBFunct.DBCreaJoin("A", "B", "A.K = B.K"))
            Assert.Equal("(X = Y)", DBFunct.CastUguaglianzaBoolean("(X = Y)"))

            ' On SQLOleDb, dates have no separators, false is 0, DBNull is NULL, and a comparison
            ' becomes CASE … THEN 1 ELSE 0.
            DBFunct.SetTIPODB("Provider=SQLOleDb.1;Data Source=localhost;Initial Catalog=GEA;")
            Assert.Equal("'20251231 23:05:09'", DBFunct.CSQL(D, ConvSQL.DATE_CV))
            Assert.Equal("0", DBFunct.CSQL(False, ConvSQL.BOOL_CV))
            Assert.Equal("NULL", DBFunct.CSQL(DBNull.Value, ConvSQL.DATE_CV))
            Assert.Equal("CASE WHEN (X = Y) THEN 1 ELSE 0 END", DBFunct.CastUguaglianzaBoolean("(X = Y)"))
        Finally
            ' Set back in Finally, so later tests write MariaDB literals.
            DBFunct.SetTIPODB(MARIADB)
        End Try
    End Sub
End Class

Public Class CrypterTests
    <Fact>
    Public Sub Crypter_EncryptsAndDecryptsBack()
        ' Each of the three modes is checked: the encrypted text differs from the plain text, the
        ' same key gives it back, and a different key does not.
        For Each Modo As CryptMode In {CryptMode.CryptoService, CryptMode.Rijndael, CryptMode.TripleDES}
            Dim C As New Crypter("chiave segreta", Modo)
            Dim E As String = C.Encrypt("Password=erp;")
            Assert.NotEqual("Password=erp;", E)
            Assert.Equal("Password=erp;", New Crypter("chiave segreta", Modo).Decrypt(E))
            Assert.NotEqual("Password=erp;", New Crypter("altra chiave", Modo).Decrypt(E))
        Next
    End Sub

    <Fact>
    Public Sub Crypter_KeepsAccentedLetters()
        ' The default mode; accented letters come back unchanged.
        Dim C As New Crypter("chiave segreta")
        Assert.Equal("Società Perù", C.Decrypt(C.Encrypt("Società Perù")))
    End Sub
End Class

Public Class ConfAcqTests
    <Fact>
    Public Sub Leggi_AppliesEachFunctionOnceInARecordOfTwoLines()
        ' Index 0 is unused; fields 1 to 3 are read by line, start position counted from 1, and
        ' length.
        Dim Campi(3) As GBL_ConfAcq
        Campi(1).NOMECAMPO = "ARTICOLO" : Campi(1).Linea = 1 : Campi(1).DaPos = 1 : Campi(1).NCar = 4 : Campi(1).FunzSpeciali = "PREF A-"
        Campi(2).NOMECAMPO = "QTA" : Campi(2).Linea = 1 : Campi(2).DaPos = 6 : Campi(2).NCar = 4 : Campi(2).FunzSpeciali = "NDIV 100"
        Campi(3).NOMECAMPO = "NOTE" : Campi(3).Linea = 2 : Campi(3).DaPos = 1 : Campi(3).NCar = 5 : Campi(3).FunzSpeciali = "SUFF !"
        Dim C As New ConfAcq
        C.Leggi("1234 1250" & vbCrLf & "fragi", 2, Campi)
        Assert.Equal("A-1234", Campi(1).VALORE)
        Assert.Equal(12.5, CDbl(Campi(2).VALORE))
        Assert.Equal("fragi!", Campi(3).VALORE)
    End Sub
End Class

Public Class GlobalTests
    <Fact>
    Public Sub ConvertiImportoInLettere_WritesTheAmountOfADocument()
        Assert.Equal("ventuno", [Global].ConvertiImportoInLettere(21D))
        ' The integer part is in words and the cents follow after a slash as digits; with False,
        ' as on the next line, the cents are in words too.
        Assert.Equal("centotrentotto/50", [Global].ConvertiImportoInLettere(138.5D))
        Assert.Equal("uno e ventotto centesimi", [Global].ConvertiImportoInLettere(1.28D, False))
        ' A credit note
        Assert.Equal("dodici/50", [Global].ConvertiImportoInLettere(-12.5D))
    End Sub

    <Fact>
    Public Sub MergeIndirizziEMail_KeepsEveryDistinctAddress()
        ' Distinct addresses are joined with ';', those of the second argument first, and one
        ' address contained in another is still kept.
        Assert.Equal("mario.info@rossi.it;info@rossi.it", [Global].MergeIndirizziEMail("info@rossi.it", "mario.info@rossi.it"))
        ' An address given twice is kept only once.
        Assert.Equal("mario.info@rossi.it", [Global].MergeIndirizziEMail("mario.info@rossi.it", "mario.info@rossi.it"))
        Assert.Equal("info@rossi.it", [Global].MergeIndirizziEMail("rossi@pec.it;info@rossi.it", "", True))
    End Sub

    <Fact>
    Public Sub GetStringBetween_ReadsBetweenEqualMarksAndFromTheEnd()
        ' When both marks are the same, the text between the first pair is returned.
        Assert.Equal("Rossi", [Global].GetStringBetween("Cliente ""Rossi"" Srl", """", """"))
        ' True searches from the end, so the last pair is read.
        Assert.Equal("b@x.it", [Global].GetStringBetween("<a@x.it>, <b@x.it>", "<", ">", True))
    End Sub

    <Fact>
    Public Sub ByteArrays_KeepTheirLastByte()
        ' The round trip keeps all four letters, including the last.
        Assert.Equal("QUIT", ConvByteArrayStr(ConvSByteArray("QUIT")))
        Assert.Equal("2112", ConvByteArraySChr(New Byte() {2, 1, 1, 2}))
    End Sub

    <Fact>
    Public Sub Numbers_RoundToNoDecimalsAndReadEightHexDigits()
        ' 2.6 at no decimals rounds up to 3.
        Assert.Equal(3.0, Arrotonda_FromNDecimali(2.6, 0))
        ' Eight hex digits with the top bit set exceed the Int32 range, hence the Long result.
        Assert.Equal(2147483648L, ConvHexToDec("80000000"))
    End Sub

    <Fact>
    Public Sub IO_ListsFilesOnlyAndReportsAWriteThatFails()
        Dim Cartella As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "clsbbase_lista")
        ' The folder is rebuilt on every run so the list holds only what this test writes.
        If Directory.Exists(Cartella) Then Directory.Delete(Cartella, True)
        Dim Nascosta As DirectoryInfo = Directory.CreateDirectory(System.IO.Path.Combine(Cartella, ".nascosta"))
        ' The hidden subfolder is not listed; only the file is.
        Nascosta.Attributes = Nascosta.Attributes Or FileAttributes.Hidden
        File.WriteAllText(System.IO.Path.Combine(Cartella, "a.txt"), "a")
        Assert.Equal({System.IO.Path.Combine(Cartella, "a.txt")}, IOGetFileList(Cartella))
        ' A list that cannot be written, here under a file taken for a folder, reports the failure
        Assert.Equal(903, IOWriteTextFile(System.IO.Path.Combine(Cartella, "a.txt", "b.txt"), New ArrayList From {"riga"}))
    End Sub

    ' A POP3 server on a free local port: "+OK" to every line, an empty mailbox to STAT.
    Private Shared Function ServerPOP3() As System.Net.Sockets.TcpListener
        ' Port 0 lets the system pick a free port, which the tests read back from LocalEndpoint.
        Dim L As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0)
        L.Start()
        ' Only the first client is served: a greeting, then "+OK" to each line and "+OK 0 0" to
        ' stat, until the client closes.
        L.AcceptTcpClientAsync().ContinueWith(
            Sub(A)
                Using C As System.Net.Sockets.TcpClient = A.Result, R As New StreamReader(C.GetStream()), W As New StreamWriter(C.GetStream())
                    W.AutoFlush = True
                    W.Write("+OK" & vbCrLf)
                    Dim Riga As String = R.ReadLine()
                    Do While Riga IsNot Nothing
                        W.Write(If(Riga = "stat", "+OK 0 0", "+OK") & vbCrLf)
                        Riga = R.ReadLine()
                    Loop
                End Using
            End Sub)
        Return L
    End Function

    <Fact>
    Public Sub InvioFax_ByMail_ReportsAMailThatIsNotSent()
        Dim Cartella As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "clsbbase_fax")
        Directory.CreateDirectory(Cartella)
        Dim Pdf As String = System.IO.Path.Combine(Cartella, "ordine.pdf")
        File.WriteAllText(Pdf, "%PDF-1.4")
        ' A local port no server listens on: the mail cannot be sent
        Dim L As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0)
        L.Start()
        Dim Porta As Integer = CType(L.LocalEndpoint, System.Net.IPEndPoint).Port
        ' The port is taken and then released, so nothing listens on it when the mail is
        ' attempted.
        L.Stop()
        Try
            APPLICATION_ISWEBSERVICE = True
            APPLICATION_FAX_FOLDER = Cartella
            APPLICATION_FAX_PRODUCT = "FAXATOR"
            APPLICATION_FAX_CERTIFICATO_SICUREZZA = Pdf
            COMPANY_EMAIL = "ufficio@prova.example"
            COMPANY_SMTP = "127.0.0.1"
            COMPANY_SMTPPORT = Porta
            ' The test expects False because the mail cannot reach the SMTP port.
            Assert.False(InvioFax("02 123-456", "Rossi Srl", "Ordine 7", "Vedi allegato", "", Pdf))
        Finally
            APPLICATION_ISWEBSERVICE = False
            APPLICATION_FAX_FOLDER = ""
            APPLICATION_FAX_PRODUCT = ""
            APPLICATION_FAX_CERTIFICATO_SICUREZZA = ""
            COMPANY_EMAIL = ""
            COMPANY_SMTP = ""
            COMPANY_SMTPPORT = 25
        End Try
    End Sub

    <Fact>
    Public Sub ReadMail_UsesThePOP3PortOfTheSettings()
        Dim L As System.Net.Sockets.TcpListener = ServerPOP3()
        Try
            ' The listener's port goes into the settings, so ReadMail has to connect there and not
            ' on the default.
            COMPANY_POP3PORT = CType(L.LocalEndpoint, System.Net.IPEndPoint).Port
            ' The first line of the result reports the connected user after the server's +OK
            ' replies.
            Assert.Contains("Utente correttamente collegato", ReadMail("mario", "segreta", "127.0.0.1")(0))
        Finally
            ' Back to the default port 110 whatever the outcome.
            COMPANY_POP3PORT = 110
            L.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub DeleteMail_UsesThePOP3PortOfTheSettings()
        Dim L As System.Net.Sockets.TcpListener = ServerPOP3()
        Try
            ' As for ReadMail, DeleteMail has to use the port from the settings.
            COMPANY_POP3PORT = CType(L.LocalEndpoint, System.Net.IPEndPoint).Port
            Assert.Contains("Utente correttamente collegato", DeleteMail("mario", "segreta", "127.0.0.1")(0))
        Finally
            COMPANY_POP3PORT = 110
            L.Stop()
        End Try
    End Sub
End Class
