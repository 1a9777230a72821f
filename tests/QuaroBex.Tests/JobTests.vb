''' <summary>The part's jobs on MariaDB, through the classes its windows call.</summary>
<Collection("erp_quarobex")>
Public Class JobTests

    ''' <summary>
    ''' Runs the production jobs end to end on erp_quarobex, which this constructor rebuilds before
    ''' every test. Each test seeds its tables with TestDb.Scalar and sets the Gea globals it relies
    ''' on, such as warehouse, processing causale or lots. It then calls the classes the windows use
    ''' and reads the outcome back with SQL. The cases cover processing jobs, plan simulation, plan
    ''' save and partial execution, stock allocation, reorder quantities, assembly, requirements and
    ''' plan printing. OrderRow builds the customer-order rows fed to each simulation.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub ProcessingJob_IsSavedWithItsRowAndBooksItsStockMovement()
        ' Salva books the job's movement with these two globals, so the causale and warehouse
        ' asserted on MM_TMOV come from here; LA is seeded in TA_CAUSALE with both load and unload
        ' flags.
        Gea.GBL_MAGAZ = "MAG01"
        Gea.GBL_CAUSALI_LAVORAZIONE = "LA"
        TestDb.Scalar("INSERT INTO TA_CAUSALE (TA_COD, TA_DESCRI, TA_CARICO, TA_SCARICO) VALUES ('LA', 'Lavorazione', 1, 1)")
        Dim L As New Lavorazioni("M1", "LAM", New Date(2025, 3, 10))
        L.Magaz = "MAG01"
        Dim R As New Lavorazioni_Riga
        R.MinLav = 30
        R.CodProd = "P1"
        R.Qta.Qta = 5
        R.Peso = 2.5
        L.Lavorazioni_Righe.Add(R)
        ' Salva returns 0 on success, as every save here expects, and a nonzero RifMovMag
        ' afterwards shows that a movement was linked.
        Assert.Equal(0, L.Salva(True, , , True))
        Assert.NotEqual(0L, L.RifMovMag)
        Assert.Equal(1L, Convert.ToInt64(TestDb.Scalar("SELECT COUNT(*) FROM MM_DLAV WHERE DM_MACCHINA = 'M1' AND DM_CODPROD = 'P1'")))
        ' The job books its warehouse movement under the processing causale, in its warehouse.
        Assert.Equal("LA", TestDb.Scalar("SELECT TM_CAUSALE FROM MM_TMOV WHERE TM_NUMERO = @p0", L.RifMovMag))
        Assert.Equal("MAG01", TestDb.Scalar("SELECT TM_PROV FROM MM_TMOV WHERE TM_NUMERO = @p0", L.RifMovMag))
        ' Five P1 made in it.
        Assert.Equal(5.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(MM_QTACAR) FROM MM_MOV WHERE MM_NUMERO = @p0 AND MM_CODART = 'P1'", L.RifMovMag)))
    End Sub

    <Fact>
    Public Sub Plan_SimulatedFromTwoCustomerOrdersAndABillOfMaterials_GivesTheQuantitiesToOrder()
        ' A table (P1) takes 4 legs (C1) and 1 top (C2); 5 legs are in stock, no tops.
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1, MA_FORN) VALUES ('P1', 'Tavolo', 'PZ', ''), ('C1', 'Gamba', 'PZ', 'F01'), ('C2', 'Piano', 'PZ', 'F02')")
        TestDb.Scalar("INSERT INTO MA_DISTINTA (MA_COD, MA_PROGR, MA_CODFIGLIO, MA_DESCRI, MA_QTA) VALUES ('P1', 1, 'C1', 'Gamba', 4), ('P1', 2, 'C2', 'Piano', 1)")
        ' The 5 legs in stock come from one load row in MAG01; tops have no movement, so none are
        ' available.
        TestDb.Scalar("INSERT INTO MM_MOV (MM_NUMERO, MM_PROGR, MM_CAUSALE, MM_DATAMOV, MM_MAGAZ, MM_CODART, MM_QTACAR) VALUES (1, 1, 'CA', '2025-01-10', 'MAG01', 'C1', 5)")
        Dim PP As New PianoProduzione
        PP.Simula_SetUp()
        ' Orders 101 and 102 ask for 2 and 3 tables, 5 in all: 5 × 4 = 20 legs less the 5 in stock
        ' gives 15, and 5 × 1 = 5 tops with none in stock.
        PP.Simula_AggiungiArtDaProdurre(OrderRow(101, 2))
        PP.Simula_AggiungiArtDaProdurre(OrderRow(102, 3))
        PP.Simula_Esegui("", False)
        ' One plan row per order, and to buy: 20 legs less the 5 in stock, and 5 tops.
        Assert.Equal(2, PP.PianiProduzione_Righe.Count)
        ' The dictionary is keyed by article, and the count of 2 shows that the finished table P1
        ' itself is not proposed for purchase.
        Dim Buy As New Dictionary(Of String, Single)
        For Each R As PianiProduzione_Simula_RigaDaOrdinare In PP.PianiProduzione_Simula_RigheDaOrdinare
            Buy(R.Art) = R.QtaDaAcq.Qta
        Next
        Assert.Equal(15.0F, Buy("C1"))
        Assert.Equal(5.0F, Buy("C2"))
        Assert.Equal(2, Buy.Count)
    End Sub

    <Fact>
    Public Sub Plan_Saved_CommitsTheComponentsAndShowsTheOrderLinesInProduction()
        Gea.GBL_MAGAZ = "MAG01"
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1) VALUES ('P1', 'Tavolo', 'PZ'), ('C1', 'Gamba', 'PZ')")
        TestDb.Scalar("INSERT INTO MA_DISTINTA (MA_COD, MA_PROGR, MA_CODFIGLIO, MA_DESCRI, MA_QTA) VALUES ('P1', 1, 'C1', 'Gamba', 4)")
        ' Customer order 101 has one line of 2 tables, and the plan row built by OrderRow points
        ' to it through RifOrd.
        TestDb.Scalar("INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO, TO_DATAORD) VALUES (101, 'OR', '2025-05-02')")
        TestDb.Scalar("INSERT INTO OR_DETTAGLIO (DO_NUMERO, DO_PROGR, DO_ART, DO_QTA) VALUES (101, 1, 'P1', 2)")
        Dim PP As New PianoProduzione
        PP.DataMov = New Date(2025, 5, 5)
        PP.Simula_SetUp()
        PP.Simula_AggiungiArtDaProdurre(OrderRow(101, 2))
        PP.Simula_Esegui("", True)
        Assert.Equal(0, PP.Salva(True, , , , True))
        ' The saved plan holds one row for P1 that still refers to order 101.
        Assert.Equal(1L, Convert.ToInt64(TestDb.Scalar("SELECT COUNT(*) FROM MM_PPROD_D WHERE MM_NUMERO = @p0 AND MM_CODART = 'P1' AND MM_RIFORD = 101", PP.Numero)))
        ' The plan commits 8 legs in its warehouse, and the order line shows its 2 tables in production.
        Assert.Equal(8.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(MM_QTA) FROM MM_IMPEGNATO WHERE MM_TIPO = 'P' AND MM_NUMERO = @p0 AND MM_CODART = 'C1' AND MM_MAGAZ = 'MAG01'", PP.Numero)))
        ' After the save, the order line shows as launched the 2 tables the plan took on.
        Assert.Equal(2.0, Convert.ToDouble(TestDb.Scalar("SELECT DO_QTALAN FROM OR_DETTAGLIO WHERE DO_NUMERO = 101")))
        ' The 8 legs missing are proposed to buy.
        Assert.Equal(8.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(DO_QTA) FROM OR_DETTAGLIO INNER JOIN OR_TESTATA ON TO_NUMERO = DO_NUMERO WHERE TO_TIPO = 'P2' AND DO_ART = 'C1'")))
    End Sub

    <Fact>
    Public Sub Plan_Saved_ShowsInProductionOnlyTheOrderLineOfItsLot()
        Gea.GBL_MAGAZ = "MAG01"
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1) VALUES ('P1', 'Tavolo', 'PZ'), ('C1', 'Gamba', 'PZ')")
        TestDb.Scalar("INSERT INTO MA_DISTINTA (MA_COD, MA_PROGR, MA_CODFIGLIO, MA_DESCRI, MA_QTA) VALUES ('P1', 1, 'C1', 'Gamba', 4)")
        TestDb.Scalar("INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO, TO_DATAORD) VALUES (101, 'OR', '2025-05-02')")
        ' Two lines have the same article and quantity and differ only by lot and delivery date,
        ' so the plan row has to pick its line by those two fields.
        TestDb.Scalar("INSERT INTO OR_DETTAGLIO (DO_NUMERO, DO_PROGR, DO_ART, DO_QTA, DO_LOTTO1, DO_DATAPCONS) VALUES (101, 1, 'P1', 2, 'L1', '2025-06-10'), (101, 2, 'P1', 2, 'L2', '2025-06-20')")
        ' Two tables planned for the order line of lot L2.
        Dim R As PianiProduzione_Simula_RigaOrdCli = OrderRow(101, 2)
        R.LottoOrdine = "L2"
        R.DataConsegnaOrdine = New Date(2025, 6, 20)
        Dim PP As New PianoProduzione
        PP.DataMov = New Date(2025, 5, 5)
        PP.Simula_SetUp()
        PP.Simula_AggiungiArtDaProdurre(R)
        PP.Simula_Esegui("", True)
        Assert.Equal(0, PP.Salva(True, , , , True))
        Assert.Equal(2.0, Convert.ToDouble(TestDb.Scalar("SELECT DO_QTALAN FROM OR_DETTAGLIO WHERE DO_NUMERO = 101 AND DO_PROGR = 2")))
        Assert.Equal(0.0, Convert.ToDouble(TestDb.Scalar("SELECT DO_QTALAN FROM OR_DETTAGLIO WHERE DO_NUMERO = 101 AND DO_PROGR = 1")))
    End Sub

    <Fact>
    Public Sub StockAllocation_ToACustomerOrder_CountsAsLaunchedOnItsLine()
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1) VALUES ('P1', 'Tavolo', 'PZ')")
        TestDb.Scalar("INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO, TO_CLIFAT, TO_DATAORD) VALUES (201, 'OR', 'C0001', '2025-05-02')")
        TestDb.Scalar("INSERT INTO OR_DETTAGLIO (DO_NUMERO, DO_PROGR, DO_ART, DO_QTA) VALUES (201, 1, 'P1', 5)")
        ' This is the allocation record of stock order 900 for P1, with no variant, to order 201
        ' of customer C0001; the same key reloads the record below.
        Dim K As New Scorte_Chiave With {.NumInt = 900, .CodArt = "P1", .Var = "", .CliFor = "C0001", .NumIntCli = 201}
        Dim S As New Scorte(K)
        S.Qta = Gea.GEAQTA_SetQta(S.Qta, 3, "3")
        Assert.Equal(0, S.Salva(True))
        ' The first save puts the allocated 3 on the order line as launched.
        Assert.Equal(3.0, Convert.ToDouble(TestDb.Scalar("SELECT DO_QTALAN FROM OR_DETTAGLIO WHERE DO_NUMERO = 201")))
        ' Two more allocated as the assignment window does it: the record's total replaces the old one on the order.
        S = New Scorte(K)
        ' The record is reloaded, so S.Qta holds the saved 3; adding 2 gives 5, which is saved as
        ' the new total.
        S.Qta = Gea.GEAQTA_Somma(S.Qta, Gea.GEAQTA_SetQta(New GEA_Quantita, 2, "2"))
        Assert.Equal(0, S.Salva(True))
        Assert.Equal(5.0, Convert.ToDouble(TestDb.Scalar("SELECT OR_QTA FROM OR_SCORTE WHERE OR_NUMERO = 900 AND OR_NUMORDCLI = 201")))
        ' The result is 5, not 3 + 5 = 8, because the order line takes the record's total in place
        ' of the earlier 3.
        Assert.Equal(5.0, Convert.ToDouble(TestDb.Scalar("SELECT DO_QTALAN FROM OR_DETTAGLIO WHERE DO_NUMERO = 201")))
        ' The stock order lists the customer order it now goes to.
        Dim Dest As Collection = New OrdineClienti(900, False).GetListaOrdiniDestinazioneScorte("P1")
        Assert.Equal(1, Dest.Count)
        Dim D As OrdiniCliente_Scorte = Dest(1)
        Assert.Equal(201L, D.NumIntCli)
        Assert.Equal("C0001", D.CliFor)
        Assert.Equal(5.0F, D.Prodotto.Qta.Qta)
    End Sub

    <Fact>
    Public Sub PlanRow_ExecutedInPart_BooksTheWarehouseMovementAndKeepsTheRestPlanned()
        Gea.GBL_MAGAZ = "MAG01"
        Gea.GBL_CAUSALI_LAVORAZIONE = "LA"
        TestDb.Scalar("INSERT INTO TA_CAUSALE (TA_COD, TA_DESCRI, TA_CARICO, TA_SCARICO) VALUES ('LA', 'Lavorazione', 1, 1)")
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1) VALUES ('P1', 'Tavolo', 'PZ'), ('C1', 'Gamba', 'PZ')")
        TestDb.Scalar("INSERT INTO MA_DISTINTA (MA_COD, MA_PROGR, MA_CODFIGLIO, MA_DESCRI, MA_QTA) VALUES ('P1', 1, 'C1', 'Gamba', 4)")
        Dim PP As New PianoProduzione
        PP.DataMov = New Date(2025, 5, 5)
        PP.Simula_SetUp()
        ' A plan for 2 tables with order reference 0, since no customer order is seeded in this
        ' test.
        PP.Simula_AggiungiArtDaProdurre(OrderRow(0, 2))
        PP.Simula_Esegui("", True)
        Assert.Equal(0, PP.Salva(True, , , , True))
        ' One of the two tables made, as the plan-progress window runs it on a saved plan.
        PP = New PianoProduzione(PP.Numero, True)
        Dim Done As New GEA_Quantita
        Done.Qta = 1
        Done.Qta_TC = "1"
        ' With lots on, execution records lot L1, the last argument, in MA_LOTTI_VENDITA_T.
        Gea.GBL_LOTTI = True
        Dim MovId As Long = PP.Esegui_Produzione(1, "A", "", "P1", Done, "L1")
        ' The call returns the number of the warehouse movement it booked, which is positive here.
        Assert.True(MovId > 0)
        ' The table made is recorded as production lot L1 of the movement.
        Assert.Equal(MovId, Convert.ToInt64(TestDb.Scalar("SELECT MA_RIFMOVMAG FROM MA_LOTTI_VENDITA_T WHERE MA_COD = 'P1' AND MA_LOTTO = 'L1' AND MA_QTA = 1")))
        Assert.Equal(1.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(MM_QTACAR) FROM MM_MOV WHERE MM_NUMERO = @p0 AND MM_CODART = 'P1' AND MM_MAGAZ = 'MAG01'", MovId)))
        ' The one table made unloads 1 × 4 = 4 legs from the same warehouse it is loaded into.
        Assert.Equal(4.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(MM_QTASCAR) FROM MM_MOV WHERE MM_NUMERO = @p0 AND MM_CODART = 'C1' AND MM_MAGAZ = 'MAG01'", MovId)))
        ' The executed row keeps the movement; a new row carries the table still to make, and only it commits legs.
        Assert.Equal(MovId, Convert.ToInt64(TestDb.Scalar("SELECT MM_RIFMOVMAG FROM MM_PPROD_D WHERE MM_NUMERO = @p0 AND MM_ESEGUITO = 1 AND MM_QTA = 1", PP.Numero)))
        ' The plan row of 2 is split: the executed part keeps quantity 1 and the movement, and an
        ' open row of 1 remains.
        Assert.Equal(1L, Convert.ToInt64(TestDb.Scalar("SELECT COUNT(*) FROM MM_PPROD_D WHERE MM_NUMERO = @p0 AND MM_ESEGUITO = 0 AND MM_QTA = 1", PP.Numero)))
        ' The commitment drops to the legs for the one table still open, 1 × 4 = 4.
        Assert.Equal(4.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(MM_QTA) FROM MM_IMPEGNATO WHERE MM_TIPO = 'P' AND MM_NUMERO = @p0 AND MM_CODART = 'C1'", PP.Numero)))
    End Sub

    <Fact>
    Public Sub Reorder_KeepsTheMinimumStockAndBuysAtLeastTheMinimumLot()
        Gea.GBL_MAGAZ = "MAG01"
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1, MA_GIACMIN) VALUES ('C1', 'Gamba', 'PZ', 5)")
        TestDb.Scalar("INSERT INTO MM_MOV (MM_NUMERO, MM_PROGR, MM_CAUSALE, MM_DATAMOV, MM_MAGAZ, MM_CODART, MM_QTACAR) VALUES (1, 1, 'CA', '2025-01-10', 'MAG01', 'C1', 10)")
        TestDb.Scalar("INSERT INTO MM_IMPEGNATO (MM_TIPO, MM_NUMERO, MM_MAGAZ, MM_CODART, MM_QTA) VALUES ('P', 7, 'MAG01', 'C1', 4)")
        TestDb.Scalar("INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO, TO_MAGAZ) VALUES (401, 'OF', 'MAG01')")
        ' An open purchase order line of 2 legs is counted as arriving.
        TestDb.Scalar("INSERT INTO OR_DETTAGLIO (DO_NUMERO, DO_PROGR, DO_ART, DO_QTA, DO_QTA_UNMIS1, DO_DATAPCONS) VALUES (401, 1, 'C1', 2, 2, '2025-06-01')")
        Dim Need As New GEA_Quantita
        Need.Qta = 6
        Need.Qta_TC = "6"
        ' 10 in stock, 4 committed, 2 on order leave 8; 6 needed and 5 kept back: buy 3.
        Dim PP As New PianoProduzione
        Assert.Equal(3.0F, PP.Simula_CalcolaQtaDaOrdinare_VerificaDispo("C1", "", Need, "", False).QtaDaAcq.Qta)
        ' A minimum purchase lot of 10 raises it.
        TestDb.Scalar("UPDATE MA_ANAG SET MA_LOTTOMIN = 10 WHERE MA_COD = 'C1'")
        ' The same 3 computed above is below the minimum lot of 10, so the whole lot is ordered.
        Assert.Equal(10.0F, PP.Simula_CalcolaQtaDaOrdinare_VerificaDispo("C1", "", Need, "", False).QtaDaAcq.Qta)
    End Sub

    <Fact>
    Public Sub Assembly_LoadsTheProductAndUnloadsItsComponents()
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1) VALUES ('P1', 'Tavolo', 'PZ'), ('C1', 'Gamba', 'PZ')")
        TestDb.Scalar("INSERT INTO MA_DISTINTA (MA_COD, MA_PROGR, MA_CODFIGLIO, MA_DESCRI, MA_QTA) VALUES ('P1', 1, 'C1', 'Gamba', 4)")
        TestDb.Scalar("INSERT INTO TA_CAUSALE (TA_COD, TA_DESCRI, TA_CARICO, TA_SCARICO) VALUES ('AS', 'Assemblaggio', 1, 1)")
        Dim Qta As New GEA_Quantita
        Qta.Qta = 3
        Qta.Qta_TC = "3"
        ' Books an assembly of 3 tables in MAG01 under causale AS, seeded with both load and
        ' unload flags, and returns the movement number, which is asserted nonzero.
        Dim Id As Long = Gea.Produzione_CreaAssemblaggio("Assemblaggio (1' Livello)", New Date(2025, 4, 1), "MAG01", "AS", "P1", Qta, "", "", 0, "", 0, "", "", "")
        Assert.NotEqual(0L, Id)
        ' Three tables in, twelve legs out of the same warehouse (more rows are the premium edition's).
        Assert.Equal(3.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(MM_QTACAR) FROM MM_MOV WHERE MM_NUMERO = @p0 AND MM_CODART = 'P1' AND MM_MAGAZ = 'MAG01'", Id)))
        Assert.Equal(12.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(MM_QTASCAR) FROM MM_MOV WHERE MM_NUMERO = @p0 AND MM_CODART = 'C1' AND MM_MAGAZ = 'MAG01'", Id)))
    End Sub

    <Fact>
    Public Sub Requirements_FromACustomerOrder_ExplodeTheBillAndOrderTheMissingComponents()
        Gea.GBL_MAGAZ = "MAG01"
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1, MA_FORN) VALUES ('P1', 'Tavolo', 'PZ', ''), ('C1', 'Gamba', 'PZ', 'F01')")
        TestDb.Scalar("INSERT INTO MA_DISTINTA (MA_COD, MA_PROGR, MA_CODFIGLIO, MA_DESCRI, MA_QTA) VALUES ('P1', 1, 'C1', 'Gamba', 4)")
        TestDb.Scalar("INSERT INTO MM_MOV (MM_NUMERO, MM_PROGR, MM_CAUSALE, MM_DATAMOV, MM_MAGAZ, MM_CODART, MM_QTACAR) VALUES (1, 1, 'CA', '2025-01-10', 'MAG01', 'C1', 3)")
        TestDb.Scalar("INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO, TO_CLIFAT, TO_DATAORD) VALUES (301, 'OR', 'C0001', '2025-05-02')")
        ' The delivery date is set 30 days after the Date.Today that the calculation below is
        ' given.
        TestDb.Scalar("INSERT INTO OR_DETTAGLIO (DO_NUMERO, DO_PROGR, DO_ART, DO_QTA, DO_QTA_TC, DO_DATAPCONS) VALUES (301, 1, 'P1', 2, '2', '" & Date.Today.AddDays(30).ToString("yyyy-MM-dd") & "')")
        ' Two tables want 8 legs; 3 are in stock, so 5 are ordered from the legs' supplier.
        ALRINO_Prod.UCWPF_SLV_CalcolaFabbisogno(Date.Today, Date.MinValue, Date.MinValue, "MAG01", True)
        ' The calculation writes its shortages to FC_COMMESSE, and the rows for missing stock are
        ' found by the text their OC_RIFER begins with.
        Assert.Equal(5.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(OC_QTA) FROM FC_COMMESSE WHERE OC_ART = 'C1' AND OC_RIFER LIKE 'Non presente a magazzino%'")))
        ALRINO_Prod.CalcolaFabbisogno_GeneraOrdiniAcquisto(0)
        ' The purchase order goes to F01, the supplier in MA_FORN for C1, as an OF order for the 5
        ' legs.
        Assert.Equal(5.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(DO_QTA) FROM OR_DETTAGLIO INNER JOIN OR_TESTATA ON TO_NUMERO = DO_NUMERO WHERE TO_TIPO = 'OF' AND TO_CLIFAT = 'F01' AND DO_ART = 'C1'")))
    End Sub

    <Fact>
    Public Sub Plan_PrintedToPdf_ShowsItsRows()
        ' PROD01 "Stampa" of a plan with one row
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1) VALUES ('P1', 'Tavolo', 'PZ')")
        TestDb.Scalar("INSERT INTO MM_PPROD_T (TM_NUMERO, TM_DATA, TM_DESCRI) VALUES (1, '2025-05-05', 'Piano maggio')")
        ' Plan 1 and its row are written straight into the tables, so the print reads them back
        ' without any simulation or save.
        TestDb.Scalar("INSERT INTO MM_PPROD_D (MM_NUMERO, MM_PROGR, MM_CODART, MM_UNMIS, MM_QTA) VALUES (1, 1, 'P1', 'PZ', 2)")
        Dim Pdf As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "quarobex_piano.pdf")
        Dim PP As New PianoProduzione(1, True)
        ' Printing goes to the PDF file without opening a viewer, and the fixed temp path is
        ' rewritten on each run.
        PP.SetPrinterOffice(New PrinterDoc With {.ViewFile = False, .FileName_PDF = Pdf}, False, Pdf)
        PP.Stampa()
        Dim R As New iTextSharp.text.pdf.PdfReader(Pdf)
        ' The raw content of page 1 is decoded byte for byte as ISO-8859-1, so plain strings in
        ' the page can be found with Assert.Contains.
        Dim T As String = System.Text.Encoding.GetEncoding("ISO-8859-1").GetString(R.GetPageContent(1))
        R.Close()
        Assert.Contains("Piano maggio", T)
        ' The row: article and quantity (the joined description is the window's, which loads the row list).
        Assert.Contains("P1", T)
        Assert.Contains("2,00", T)
    End Sub

    ''' <summary>
    ''' Builds a customer-order row for the simulation. It holds article P1 with no variant, the
    ''' quantity to produce as a number, as text and in unit PZ, nothing already in work, the given
    ''' order reference and a due date. Tests change the lot or delivery date on the returned row
    ''' when they need a specific order line.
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
