Imports ClsB_Base
Imports LormeTo
Imports Xunit

Public Class ImportListinoTests

    ' A fixed-width record: each pair is (1-based column, text).
    Private Shared Function Record(ByVal ParamArray Fields() As Object) As String
        ' This builds a 260-character blank line and lays each text over it starting at its
        ' 1-based column, so later pairs overwrite earlier ones where they overlap. For example,
        ' Record(1, "R", 2, "ABC") gives "RABC". Trailing blanks are trimmed off. A text that runs
        ' past column 260, or an odd number of arguments, throws.
        Dim Row As New String(" "c, 260)
        For i As Integer = 0 To Fields.Length - 1 Step 2
            Dim Pos As Integer = Fields(i) - 1
            Dim Txt As String = Fields(i + 1)
            Row = Row.Substring(0, Pos) & Txt & Row.Substring(Pos + Txt.Length)
        Next
        Return Row.TrimEnd()
    End Function

    Private Shared Function Metel(Cod As String, Ean As String, Descri As String, Acquisto As String, Vendita As String, UnMis As String, Famiglia As String) As String
        ' These are METEL columns: code 1, EAN 20, description 33, purchase price 98, selling
        ' price 109, unit 129, a fixed category 142, family 160. The asserts read the prices with
        ' two implied decimals, so "00000012345" becomes 123.45.
        Return Record(1, Cod, 20, Ean, 33, Descri, 98, Acquisto, 109, Vendita, 129, UnMis, 142, "CAT01", 160, Famiglia)
    End Function

    Private Shared Function Angaisa(Prefisso As String, Cod As String, Descri As String, Prezzo As String) As String
        ' These are ANGAISA columns, with the record type "R" in column 1. The prefix and the code
        ' make up the article code, so "ABC" and "0001" give ABC0001. The 15-digit price is read
        ' with four implied decimals, so 123456 becomes 12.3456, which the asserts check to two
        ' places as 12.35.
        Return Record(1, "R", 2, Prefisso, 61, "8001234567890", 74, Cod, 89, Descri, 189, "FAM01", 209, "PZ", 225, Prezzo)
    End Function

    Private Shared Function WriteFile(ParamArray Rows() As String) As String
        ' Each call writes a new temp file, and nothing deletes it.
        Dim F As String = System.IO.Path.GetTempFileName()
        System.IO.File.WriteAllLines(F, Rows)
        Return F
    End Function

    ''' <summary>
    ''' Each test starts from an empty database and a fresh program folder, with the message monitor
    ''' cleared.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
        TestDb.StartProgram(TestDb.NewProgramFolder(True))
        [Global].GBL_WORKING_MONITOR = ""
    End Sub

    <Fact>
    Public Sub METEL_StoresArticlesWithPrices_AndReportsAFailingRowWithoutStoringIt()
        ' The database refuses the third article (as a constraint of the installation would).
        TestDb.Scalar("CREATE TRIGGER RIFIUTA_ART003 BEFORE INSERT ON MA_ANAG FOR EACH ROW BEGIN IF NEW.MA_COD = 'ART003' THEN SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'rifiutato'; END IF; END")
        ' ART001 has leading blanks in its code field, and the asserts expect it to be stored as
        ' ART001.
        Dim F As String = WriteFile(
            Metel("   ART001", "8001111111111", "Cavo unipolare 1,5 mmq", "00000012345", "00000020000", "MT", "FAM01"),
            Metel("ART002", "8002222222222", "Interruttore bipolare", "00000000990", "00000001500", "PZ", "FAM02"),
            Metel("ART003", "8003333333333", "Rifiutato dal database", "00000000100", "00000000200", "PZ", "FAM01"))

        Dim Righe As Integer = ALRINO_MAIN.ImportaListinoMETEL(F, "F01")

        ' The count is 3 even though ART003 was refused, so it counts every row read, including
        ' the one that failed. The asserts after it check that ART003 left no article and no price
        ' row.
        Assert.Equal(3, Righe)
        Dim A As New Maga("ART001", , True)
        Assert.True(A.Exist)
        Assert.Equal("Cavo unipolare 1,5 mmq", A.Descri)
        Assert.Equal("8001111111111", A.CodBar)
        Assert.Equal("MT", A.UnMis1)
        Assert.Equal("F01", A.Forn)
        Assert.Equal(123.45, A.PrezzoAcquisto.Prezzo, 2)
        Assert.Equal(200.0, A.PrezzoVendita.Prezzo, 2)
        Assert.Equal(15.0, New Maga("ART002", , True).PrezzoVendita.Prezzo, 2)
        Assert.Equal(0L, CLng(TestDb.Scalar("SELECT COUNT(*) FROM MA_ANAG WHERE MA_COD = @p0", "ART003")))
        Assert.Equal(0L, CLng(TestDb.Scalar("SELECT COUNT(*) FROM LS_LIST WHERE LS_CODART = @p0", "ART003")))
        ' The failed row is reported as a message that names it.
        Assert.Contains("ART003", [Global].GBL_WORKING_MONITOR.Substring([Global].GBL_WORKING_MONITOR.IndexOf("MESSAGGIO : ")))
    End Sub

    <Fact>
    Public Sub ANGAISA_ImportsOnlyRRecords_AndKeepsASellingPriceSetApart()
        ' ABC0002 already has its own selling price (50) above its purchase price (10).
        Dim Old As New Maga("ABC0002")
        Old.Descri = "Vecchia descrizione"
        Old.Forn = "F01"
        Old.PrezzoAcquisto.Prezzo = 10
        Old.PrezzoVendita.Prezzo = 50
        Old.Salva(True, , , , , True)

        Dim F As String = WriteFile(
            Record(1, "T", 2, "TESTATA LISTINO"),
            Angaisa("ABC", "0001", "Miscelatore lavabo", "000000000123456"),
            Angaisa("ABC", "0002", "Sifone", "000000000120000"))

        ' The "T" header row is skipped, so only the two R records are counted.
        Dim Righe As Integer = ALRINO_MAIN.ImportaListinoANGAISA(F, "F01")

        Assert.Equal(2, Righe)
        Dim A As New Maga("ABC0001", , True)
        Assert.Equal("Miscelatore lavabo", A.Descri)
        Assert.Equal(12.35, A.PrezzoAcquisto.Prezzo, 2)
        Assert.Equal(12.35, A.PrezzoVendita.Prezzo, 2)
        Dim B As New Maga("ABC0002", , True)
        Assert.Equal("Sifone", B.Descri)
        Assert.Equal(12.0, B.PrezzoAcquisto.Prezzo, 2)
        ' ABC0002 gets the new purchase price of 12 but keeps its selling price of 50. ABC0001 is
        ' new, and its selling price is set equal to its purchase price.
        Assert.Equal(50.0, B.PrezzoVendita.Prezzo, 2)
    End Sub

End Class
