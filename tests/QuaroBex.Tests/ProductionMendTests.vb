''' <summary>Production and stock jobs on MariaDB: the cases the mends of issue 31 put right.</summary>
<Collection("erp_quarobex")>
Public Class ProductionMendTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub Requirements_ExtractedAtAnEarlierDate_UseTheStockForDemandDueSinceThen()
        Gea.GBL_MAGAZ = "MAG01"
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1, MA_FORN) VALUES ('P1', 'Tavolo', 'PZ', ''), ('C1', 'Gamba', 'PZ', 'F01')")
        TestDb.Scalar("INSERT INTO MA_DISTINTA (MA_COD, MA_PROGR, MA_CODFIGLIO, MA_DESCRI, MA_QTA) VALUES ('P1', 1, 'C1', 'Gamba', 4)")
        TestDb.Scalar("INSERT INTO MM_MOV (MM_NUMERO, MM_PROGR, MM_CAUSALE, MM_DATAMOV, MM_MAGAZ, MM_CODART, MM_QTACAR) VALUES (1, 1, 'CA', '2025-01-10', 'MAG01', 'C1', 3)")
        TestDb.Scalar("INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO, TO_CLIFAT, TO_DATAORD) VALUES (301, 'OR', 'C0001', '2025-05-02')")
        TestDb.Scalar("INSERT INTO OR_DETTAGLIO (DO_NUMERO, DO_PROGR, DO_ART, DO_QTA, DO_QTA_TC, DO_DATAPCONS) VALUES (301, 1, 'P1', 2, '2', '" & Date.Today.AddDays(-5).ToString("yyyy-MM-dd") & "')")
        ' Extracted ten days ago: the two tables due five days ago want 8 legs, 3 of them in stock then.
        ALRINO_Prod.UCWPF_SLV_CalcolaFabbisogno(Date.Today.AddDays(-10), Date.MinValue, Date.MinValue, "MAG01", True)
        Assert.Equal(5.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(OC_QTA) FROM FC_COMMESSE WHERE OC_ART = 'C1' AND OC_RIFER LIKE 'Non presente a magazzino%'")))
    End Sub

End Class
