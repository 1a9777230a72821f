''' <summary>The part's jobs on MariaDB, through the classes its windows call.</summary>
<Collection("erp_quarobex")>
Public Class JobTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub ProcessingJob_IsSavedWithItsRowAndBooksItsStockMovement()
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
        Assert.Equal(0, L.Salva(True, , , True))
        Assert.NotEqual(0L, L.RifMovMag)
        Assert.Equal(1L, Convert.ToInt64(TestDb.Scalar("SELECT COUNT(*) FROM MM_DLAV WHERE DM_MACCHINA = 'M1' AND DM_CODPROD = 'P1'")))
        ' The job books its warehouse movement under the processing causale, in its warehouse.
        Assert.Equal("LA", TestDb.Scalar("SELECT TM_CAUSALE FROM MM_TMOV WHERE TM_NUMERO = @p0", L.RifMovMag))
        Assert.Equal("MAG01", TestDb.Scalar("SELECT TM_PROV FROM MM_TMOV WHERE TM_NUMERO = @p0", L.RifMovMag))
    End Sub

End Class
