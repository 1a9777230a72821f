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

    <Fact>
    Public Sub StructureExport_LightFilesKeepOnlyTheNewColumnsAndTheirTables()
        ' UTIL90 export: from the column and table lists of the database, the light lists keep the
        ' columns marked NUOVO and the tables holding them
        Dim Dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "brirevio_struct")
        System.IO.Directory.CreateDirectory(Dir)
        ClsB_Base.Global.APPLICATION_PATH = Dir
        System.IO.File.WriteAllLines(System.IO.Path.Combine(Dir, "LIST_COLUMNS.XML"), {"<DocumentElement>",
            "<Columns>", "<TABLE_NAME>MA_ANAG</TABLE_NAME>", "<COLUMN_NAME>MA_COD</COLUMN_NAME>", "</Columns>",
            "<Columns>", "<TABLE_NAME>AN_ANAG</TABLE_NAME>", "<COLUMN_NAME>AN_WEB</COLUMN_NAME>", "<DESCRIPTION>NUOVO* 5.2</DESCRIPTION>", "</Columns>",
            "</DocumentElement>"})
        System.IO.File.WriteAllLines(System.IO.Path.Combine(Dir, "LIST_TABLES.XML"), {"<DocumentElement>",
            "<Tables>", "<TABLE_NAME>MA_ANAG</TABLE_NAME>", "</Tables>",
            "<Tables>", "<TABLE_NAME>AN_ANAG</TABLE_NAME>", "</Tables>",
            "</DocumentElement>"})

        ALRINO_TOOLS.UDB_Export_VerLight()

        Dim Cols As String = System.IO.File.ReadAllText(System.IO.Path.Combine(Dir, "LIST_COLUMNS_LIGHT.XML"))
        Dim Tabs As String = System.IO.File.ReadAllText(System.IO.Path.Combine(Dir, "LIST_TABLES_LIGHT.XML"))
        Assert.Contains("<COLUMN_NAME>AN_WEB</COLUMN_NAME>", Cols)
        Assert.DoesNotContain("MA_COD", Cols)
        Assert.Contains("<TABLE_NAME>AN_ANAG</TABLE_NAME>", Tabs)
        Assert.DoesNotContain("MA_ANAG", Tabs)
        Assert.Contains("</DocumentElement>", Tabs)
    End Sub

    <Fact>
    Public Sub StructureExport_ColumnMarkedNuovoWithoutAsteriskIsInTheLightFiles()
        ' UTIL90 export: a column whose description starts with NUOVO and goes on with the version
        Dim Dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "brirevio_nuovo")
        System.IO.Directory.CreateDirectory(Dir)
        ClsB_Base.Global.APPLICATION_PATH = Dir
        System.IO.File.WriteAllLines(System.IO.Path.Combine(Dir, "LIST_COLUMNS.XML"), {"<DocumentElement>",
            "<Columns>", "<TABLE_NAME>AN_ANAG</TABLE_NAME>", "<COLUMN_NAME>AN_WEB</COLUMN_NAME>", "<DESCRIPTION>NUOVO 5.2</DESCRIPTION>", "</Columns>",
            "</DocumentElement>"})
        System.IO.File.WriteAllLines(System.IO.Path.Combine(Dir, "LIST_TABLES.XML"), {"<DocumentElement>",
            "<Tables>", "<TABLE_NAME>AN_ANAG</TABLE_NAME>", "</Tables>", "</DocumentElement>"})

        ALRINO_TOOLS.UDB_Export_VerLight()

        Assert.Contains("<COLUMN_NAME>AN_WEB</COLUMN_NAME>", System.IO.File.ReadAllText(System.IO.Path.Combine(Dir, "LIST_COLUMNS_LIGHT.XML")))
        Assert.Contains("<TABLE_NAME>AN_ANAG</TABLE_NAME>", System.IO.File.ReadAllText(System.IO.Path.Combine(Dir, "LIST_TABLES_LIGHT.XML")))
    End Sub

    <Fact>
    Public Sub StructureImport_StaysBehindThePremiumCheck()
        ' UTIL90 import: with both list files there, redefining the database's structure is a
        ' premium function; without a confirmed licence it is refused before the database is touched
        Dim Dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "brirevio_import")
        System.IO.Directory.CreateDirectory(Dir)
        ClsB_Base.Global.APPLICATION_PATH = Dir
        System.IO.File.WriteAllText(System.IO.Path.Combine(Dir, "LIST_TABLES.XML"), "<DocumentElement><Tables><TABLE_NAME>ZZ_NEW</TABLE_NAME></Tables></DocumentElement>")
        System.IO.File.WriteAllText(System.IO.Path.Combine(Dir, "LIST_COLUMNS.XML"), "<DocumentElement><Columns><TABLE_NAME>ZZ_NEW</TABLE_NAME><COLUMN_NAME>ZZ_COD</COLUMN_NAME></Columns></DocumentElement>")

        Assert.False(ALRINO_TOOLS.UDB_RedefineStruct())
        Assert.Equal(0L, CLng(TestDb.Exec("SELECT COUNT(*) FROM information_schema.TABLES WHERE TABLE_SCHEMA = 'erp_brirevio' AND TABLE_NAME = 'ZZ_NEW'")))
    End Sub

    <Fact>
    Public Sub PaymentImport_FreeTextDescriptionGivesThePaymentCode()
        ' The database imports turn the old program's payment text into a payment code
        Assert.Equal("26", AddIn_ImportaDati.ImportaDB_TipoPagamentoEsteso("RB 30/60 FM"))
        Assert.Equal("2P", AddIn_ImportaDati.ImportaDB_TipoPagamentoEsteso("Ricevuta 30/60/90/120/150"))
        Assert.Equal("50", AddIn_ImportaDati.ImportaDB_TipoPagamentoEsteso("Bonifico"))
        Assert.Equal("12", AddIn_ImportaDati.ImportaDB_TipoPagamentoEsteso("rimessa 30 fine mese"))
    End Sub

    <Fact>
    Public Sub AddIn_MenuListsTheToolsTheHostStarts()
        ' The host loads BRIREVIO.BRIREVIO and builds the "Utilita Database" menu from GetMenu_Wpf
        Dim Cmds() As Global_AddInModule_Command = New Global.BRIREVIO.BRIREVIO().GetMenu_Wpf(Nothing)
        Dim Codes = Cmds.Skip(1).Select(Function(C) C.Command).ToArray()
        Assert.Equal({"ConsAmm", "TABE98", "UTIL91", "UTIL92", "UTIL93", "TOOLS39"}, Codes)
    End Sub

    <Fact>
    Public Sub InvoiceExport_PaidInstalmentGivesItsReceiptLineAfterTheCount()
        ' TOOLS39 with payments: the instalments paid in the period follow the invoices, each as a
        ' receipt (INC) against a sales invoice, after the line counting them all
        TestDb.Exec("INSERT INTO AN_ANAG (AN_COD, AN_RAGSOC, AN_PIVA) VALUES ('C0001', 'ROSSI SPA', '01234567897')")
        TestDb.Exec("INSERT INTO SC_SCADENZIARIO (SC_TIPO, SC_CLIFOR, SC_DATASCAD, SC_TIPODOC, SC_NUMDOC, SC_DATADOC, SC_DATAEFFPAG, SC_IMPORTO, SC_IMPPAGATO) " &
                    "VALUES ('0', 'C0001', '2026-03-31', 'F', 15, '2026-02-28', '2026-03-10', 122, 122)")
        Dim F As String = System.IO.Path.GetTempFileName()

        Assert.True(AddIn_ImportaDati.EsportaFatture_TeamSystem(F, "", #3/1/2026#, #3/31/2026#, True))

        Dim Lines() As String = System.IO.File.ReadAllLines(F)
        Assert.Equal(2, Lines.Length)
        Assert.StartsWith("1;4.0;", Lines(0))
        Assert.StartsWith("10/03/2026;INC;FV;28/02/2026;;F15;;122;;01234567897;", Lines(1))
        Assert.Contains(";ROSSI SPA;", Lines(1))
    End Sub

    <Fact>
    Public Sub InvoiceExport_FileThatCannotBeWrittenIsAFailure()
        ' TOOLS39 "Standard": the file name chosen is a folder, so no file can be written there
        Dim Cartella As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "brirevio_" & Guid.NewGuid.ToString("N"))
        System.IO.Directory.CreateDirectory(Cartella)

        Assert.False(AddIn_ImportaDati.EsportaFatture_Altri(Cartella, #3/1/2026#, #3/31/2026#))
    End Sub

    <Fact>
    Public Sub InvoiceExport_PaymentsFileNotWrittenLeavesTheInvoiceFile()
        ' TOOLS39 "Standard" with payments: the payments file name chosen is a folder
        TestDb.Exec("INSERT INTO SC_SCADENZIARIO (SC_TIPO, SC_CLIFOR, SC_DATASCAD, SC_TIPODOC, SC_NUMDOC, SC_DATADOC, SC_DATAEFFPAG, SC_IMPORTO, SC_IMPPAGATO) " &
                    "VALUES ('0', 'C0001', '2026-03-31', 'F', 15, '2026-02-28', '2026-03-10', 122, 122)")
        Dim F As String = System.IO.Path.GetTempFileName()
        Dim Cartella As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "brirevio_" & Guid.NewGuid.ToString("N"))
        System.IO.Directory.CreateDirectory(Cartella)

        Assert.False(AddIn_ImportaDati.EsportaFatture_Altri(F, #3/1/2026#, #3/31/2026#, True, Cartella))
        Assert.StartsWith("NUMERO;DATA;", System.IO.File.ReadAllText(F))
    End Sub

    <Fact>
    Public Sub InvoiceExport_TeamSystemMultiGivesTheCustomerNameAndItsSecondLine()
        ' TOOLS39 "Team System MULTI": the invoice record carries the customer's name, first and second line
        TestDb.Exec("INSERT INTO AN_ANAG (AN_COD, AN_RAGSOC, AN_RAGSOC2) VALUES ('C0001', 'ROSSI', 'SPA')")
        TestDb.Exec("INSERT INTO FA_TFAT (TF_NUMERO, TF_NUMERO_ES, TF_DATAFAT_ES, TF_CLIFAT) VALUES (7, 7, '2026-03-10', 'C0001')")
        Dim F As String = System.IO.Path.GetTempFileName()

        Assert.True(AddIn_ImportaDati.EsportaFatture_TeamSystemMULTI(F, "1234530", #3/1/2026#, #3/31/2026#))
        Assert.StartsWith("123453000000" & "ROSSI SPA".PadRight(32), System.IO.File.ReadAllText(F))
    End Sub

    <Fact>
    Public Sub AdminConsole_FillingEmptyValuesDatesInvoicesAndTotalsTheirInstalments()
        ' ConsAmm "Valorizza Null": an invoice without its last-instalment date takes the invoice
        ' date, and the instalment totals per invoice are built while there are none yet
        TestDb.Exec("INSERT INTO FA_TFAT (TF_NUMERO, TF_DATAFAT_ES) VALUES (7, '2026-02-28')")
        TestDb.Exec("INSERT INTO SC_SCADENZIARIO (SC_TIPO, SC_CLIFOR, SC_DATASCAD, SC_TIPODOC, SC_NUMDOC, SC_DATADOC, SC_IMPORTO, SC_IMPPAGATO, SC_RIFFATT) VALUES " &
                    "('0', 'C0001', '2026-03-31', 'F', 7, '2026-02-28', 100, 100, 7), ('0', 'C0001', '2026-04-30', 'F', 7, '2026-02-28', 50, 0, 7)")

        LormeTo.Gea.UDB_ValorizzaNull()

        Assert.Equal(#2/28/2026#, CDate(TestDb.Exec("SELECT TF_DATA_ULTIMARATA FROM FA_TFAT WHERE TF_NUMERO = 7")))
        Assert.Equal(#2/28/2026#, CDate(TestDb.Exec("SELECT TF_DATA_LIQPROVV FROM FA_TFAT WHERE TF_NUMERO = 7")))
        Assert.Equal("150/100/0", CStr(TestDb.Exec("SELECT CONCAT(TF_SCAD_TOTIMPORTO, '/', TF_SCAD_TOTIMPPAGATO, '/', TF_SCAD_PAGATE) FROM FA_TOTSCAD WHERE TF_NUMERO = 7")))
    End Sub

End Class
