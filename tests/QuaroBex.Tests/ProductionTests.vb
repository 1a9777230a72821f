''' <summary>Production and stock jobs on MariaDB: requirements, stock allocations, the production plan, reorders and the plan's XML export.</summary>
<Collection("erp_quarobex")>
Public Class ProductionTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so this constructor drops and
    ''' rebuilds the database before every test and no rows carry over between them. The Collection
    ''' attribute stops other classes sharing this database from running at the same time.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub Requirements_ExtractedAtAnEarlierDate_UseTheStockForDemandDueSinceThen()
        ' The global warehouse is set to the same MAG01 that the stock movement and the extraction
        ' call below both name.
        Gea.GBL_MAGAZ = "MAG01"
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1, MA_FORN) VALUES ('P1', 'Tavolo', 'PZ', ''), ('C1', 'Gamba', 'PZ', 'F01')")
        TestDb.Scalar("INSERT INTO MA_DISTINTA (MA_COD, MA_PROGR, MA_CODFIGLIO, MA_DESCRI, MA_QTA) VALUES ('P1', 1, 'C1', 'Gamba', 4)")
        TestDb.Scalar("INSERT INTO MM_MOV (MM_NUMERO, MM_PROGR, MM_CAUSALE, MM_DATAMOV, MM_MAGAZ, MM_CODART, MM_QTACAR) VALUES (1, 1, 'CA', '2025-01-10', 'MAG01', 'C1', 3)")
        TestDb.Scalar("INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO, TO_CLIFAT, TO_DATAORD) VALUES (301, 'OR', 'C0001', '2025-05-02')")
        ' The due date is counted back from today, so the line is always five days old whatever
        ' day the test runs. The extraction date ten days back then falls before it.
        TestDb.Scalar("INSERT INTO OR_DETTAGLIO (DO_NUMERO, DO_PROGR, DO_ART, DO_QTA, DO_QTA_TC, DO_DATAPCONS) VALUES (301, 1, 'P1', 2, '2', '" & Date.Today.AddDays(-5).ToString("yyyy-MM-dd") & "')")
        ' Extracted ten days ago: the two tables due five days ago want 8 legs, 3 of them in stock then.
        ALRINO_Prod.UCWPF_SLV_CalcolaFabbisogno(Date.Today.AddDays(-10), Date.MinValue, Date.MinValue, "MAG01", True)
        ' Worked: 2 tables × 4 legs = 8 needed, less the 3 loaded = 5. The LIKE keeps only rows
        ' whose reference starts with that text, and the SUM adds them up in case the shortfall is
        ' split over several rows.
        Assert.Equal(5.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(OC_QTA) FROM FC_COMMESSE WHERE OC_ART = 'C1' AND OC_RIFER LIKE 'Non presente a magazzino%'")))
    End Sub

    <Fact>
    Public Sub StockAllocation_LoweredOnItsRecord_LowersTheLaunchedQuantityOfTheOrderLine()
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1) VALUES ('P1', 'Tavolo', 'PZ')")
        TestDb.Scalar("INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO, TO_CLIFAT, TO_DATAORD) VALUES (201, 'OR', 'C0001', '2025-05-02')")
        TestDb.Scalar("INSERT INTO OR_DETTAGLIO (DO_NUMERO, DO_PROGR, DO_ART, DO_QTA) VALUES (201, 1, 'P1', 10)")
        ' The key joins allocation record 900 to order 201, its customer and item P1. Those are
        ' the fields that tie the record to the order line it updates.
        Dim K As New Scorte_Chiave With {.NumInt = 900, .CodArt = "P1", .Var = "", .CliFor = "C0001", .NumIntCli = 201}
        Dim S As New Scorte(K)
        ' The quantity is set both as a number and as its text form, kept equal. A return of 0
        ' from Salva is what every assertion here takes as a good save.
        S.Qta = Gea.GEAQTA_SetQta(S.Qta, 3, "3")
        Assert.Equal(0, S.Salva(True))
        ' The record changed from 3 to 1: the order line now has 1 launched, not 3.
        S = New Scorte(K)
        S.Qta = Gea.GEAQTA_SetQta(S.Qta, 1, "1")
        Assert.Equal(0, S.Salva(True))
        ' The value asserted is 1, not the 4 that adding both saves would give.
        Assert.Equal(1.0, Convert.ToDouble(TestDb.Scalar("SELECT DO_QTALAN FROM OR_DETTAGLIO WHERE DO_NUMERO = 201")))
    End Sub

    <Fact>
    Public Sub Plan_ComponentThatWouldFallBelowItsMinimumStock_IsProposedToBuy()
        ' 10 legs in stock, 5 to be kept; two tables take 8, so 3 are to buy.
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1, MA_FORN, MA_GIACMIN) VALUES ('P1', 'Tavolo', 'PZ', '', 0), ('C1', 'Gamba', 'PZ', 'F01', 5)")
        TestDb.Scalar("INSERT INTO MA_DISTINTA (MA_COD, MA_PROGR, MA_CODFIGLIO, MA_DESCRI, MA_QTA) VALUES ('P1', 1, 'C1', 'Gamba', 4)")
        TestDb.Scalar("INSERT INTO MM_MOV (MM_NUMERO, MM_PROGR, MM_CAUSALE, MM_DATAMOV, MM_MAGAZ, MM_CODART, MM_QTACAR) VALUES (1, 1, 'CA', '2025-01-10', 'MAG01', 'C1', 10)")
        ' The calls run in this order: Simula_SetUp first, then the items to produce are added,
        ' then Simula_Esegui runs the simulation.
        Dim PP As New PianoProduzione
        PP.Simula_SetUp()
        PP.Simula_AggiungiArtDaProdurre(OrderRow(101, 2))
        PP.Simula_Esegui("", False)
        Dim Buy As Single = 0
        ' More than one row may name C1, so the buy quantities of all of them are summed rather
        ' than taking the first.
        For Each R As PianiProduzione_Simula_RigaDaOrdinare In PP.PianiProduzione_Simula_RigheDaOrdinare
            If R.Art = "C1" Then Buy += R.QtaDaAcq.Qta
        Next
        ' Worked: 10 in stock − 8 taken = 2 left; the minimum of 5 − 2 = 3 to buy.
        Assert.Equal(3.0F, Buy)
    End Sub

    <Fact>
    Public Sub Reorder_ForAllWarehouses_CountsWhatIsOnOrderInEachOfThem()
        ' The default warehouse is MAG01, but the supplier order's header names MAG02. With
        ' nothing in either warehouse, a result of 2 shows the MAG02 order was counted.
        Gea.GBL_MAGAZ = "MAG01"
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1) VALUES ('C1', 'Gamba', 'PZ')")
        TestDb.Scalar("INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO, TO_MAGAZ) VALUES (401, 'OF', 'MAG02')")
        ' The quantity is given both as ordered and in the first unit, 4 in each.
        TestDb.Scalar("INSERT INTO OR_DETTAGLIO (DO_NUMERO, DO_PROGR, DO_ART, DO_QTA, DO_QTA_UNMIS1, DO_DATAPCONS) VALUES (401, 1, 'C1', 4, 4, '2025-06-01')")
        Dim Need As New GEA_Quantita
        Need.Qta = 6
        Need.Qta_TC = "6"
        ' Nothing in stock, 4 on order in the second warehouse: 2 to buy.
        Dim PP As New PianoProduzione
        ' Worked: need 6 − stock 0 − on order 4 = 2. The item is C1 with an empty variant.
        Assert.Equal(2.0F, PP.Simula_CalcolaQtaDaOrdinare_VerificaDispo("C1", "", Need, "", False).QtaDaAcq.Qta)
    End Sub

    <Fact>
    Public Sub Plan_ExportedToXml_CarriesTheRowsOfTheChosenPlan()
        ' Two plans are written so the WHERE clause passed to the export has one to leave out.
        TestDb.Scalar("INSERT INTO MM_PPROD_T (TM_NUMERO, TM_DATA, TM_DESCRI) VALUES (1, '2025-05-05', 'Piano maggio'), (2, '2025-05-06', 'Piano giugno')")
        TestDb.Scalar("INSERT INTO MM_PPROD_D (MM_NUMERO, MM_PROGR, MM_CODART, MM_UNMIS, MM_QTA) VALUES (1, 1, 'P1', 'PZ', 2), (2, 1, 'P2', 'PZ', 3)")
        Dim Xml As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "quarobex_piano.xml")
        ' The export returns 1, the number of plans the filter on TM_NUMERO = 1 selects.
        Assert.Equal(1, New PianoProduzione().EsportaXML(Xml, "WHERE TM_NUMERO = 1"))
        Dim DS As New System.Data.DataSet
        DS.ReadXml(Xml)
        ' DataSet.ReadXml rebuilds tables by element name. Only plan 1's detail row, item P1, may
        ' be in MM_PPROD_D.
        Dim Righe As System.Data.DataTable = DS.Tables("MM_PPROD_D")
        Assert.Equal(1, Righe.Rows.Count)
        Assert.Equal("P1", Righe.Rows(0)("MM_CODART"))
        ' The file must carry the named parent relation between header and detail, not just flat
        ' rows.
        Assert.NotNull(Righe.ParentRelations("R_MM_PPROD_D"))
    End Sub

    ''' <summary>
    ''' Builds a customer order line for P1 with the order number and quantity given. The text
    ''' quantity is kept equal to the number, the quantity already in work is "0" as text, and the
    ''' due date is fixed at 30 June 2025.
    ''' </summary>
    Private Function OrderRow(ByVal RifOrd As Long, ByVal Qta As Single) As PianiProduzione_Simula_RigaOrdCli
        Dim R As New PianiProduzione_Simula_RigaOrdCli
        R.Art = "P1"
        R.Var = ""
        R.QtaDaProdurre.Qta = Qta
        R.QtaDaProdurre.Qta_TC = CStr(Qta)
        R.QtaDaProdurre.UnMis = "PZ"
        R.QtaGiaInLav.Qta_TC = "0"
        R.RifOrd = RifOrd
        R.DataScad = New Date(2025, 6, 30)
        Return R
    End Function

End Class
