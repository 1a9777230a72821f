''' <summary>
''' One test per job of the import tools, through the module the import window calls, on files the
''' test writes and the database erp_brirevio.
''' </summary>
<Collection("erp_brirevio")>
Public Class JobTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    Private Function WriteFile(ByVal ParamArray Lines() As String) As String
        Dim F As String = System.IO.Path.GetTempFileName()
        System.IO.File.WriteAllLines(F, Lines, System.Text.Encoding.Default)
        Return F
    End Function

    <Fact>
    Public Sub CustomerImport_PrintFileGivesTheCustomerRow()
        ' Multigest customer list: four heading lines, then four lines per customer at fixed columns
        Dim L1 As String = Space(4) & "00012 " & "ROSSI MARIO SRL".PadRight(41) & "RSSMRA80A01F205X".PadRight(22) & "01234567897".PadRight(18) & "RIMESSA DIRETTA"
        Dim L2 As String = Space(10) & "VIA ROMA".PadRight(31) & "10".PadRight(32) & "02123456"
        Dim L3 As String = Space(10) & "MILANO".PadRight(36) & "20100 " & "MI " & "ITALIA"
        Dim F As String = WriteFile("h1", "h2", "h3", "h4", L1, L2, L3, "")
        AddIn_ImportaDati.ImportaAnag_Multigest(F, True, False)

        Assert.Equal("ROSSI MARIO SRL", CStr(TestDb.Exec("SELECT AN_RAGSOC FROM AN_ANAG WHERE AN_COD = '00012'")))
        Assert.Equal("01234567897", CStr(TestDb.Exec("SELECT AN_PIVA FROM AN_ANAG WHERE AN_COD = '00012'")))
        Assert.Equal("MILANO", CStr(TestDb.Exec("SELECT AN_COM FROM AN_ANAG WHERE AN_COD = '00012'")))
        Assert.Equal("RD", CStr(TestDb.Exec("SELECT AN_PAGAM FROM AN_ANAG WHERE AN_COD = '00012'")))
        Assert.NotEqual(0, CInt(TestDb.Exec("SELECT AN_CLIENTE FROM AN_ANAG WHERE AN_COD = '00012'")))
    End Sub

End Class
