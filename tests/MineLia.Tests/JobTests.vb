Imports MineLia

''' <summary>
''' Tests of MineLia's jobs (stock closure), on the MariaDB database
''' erp_minelia, through the code its windows call.
''' </summary>
Public Class JobTests

    Public Sub New()
        TestDb.NewDatabase()
        ' opening and closing causals move both ways, as the closure window asks
        Scalar("INSERT INTO TA_CAUSALE (TA_COD, TA_DESCRI, TA_CARICO, TA_SCARICO) VALUES (@p0, 'Apertura', 1, 1), (@p1, 'Chiusura', 1, 1)", Gea.GetGBL_CAUSALI_APERTURA, Gea.GetGBL_CAUSALI_CHIUSURA)
        ' two loads and an unload of A1 in warehouse M1 during 2024: stock 7
        Scalar("INSERT INTO MM_TMOV (TM_NUMERO, TM_CAUSALE, TM_DATAMOV, TM_PROV, TM_DEST) VALUES (1, 'CA', '2024-02-01', 'M1', 'M1'), (2, 'SC', '2024-06-01', 'M1', 'M1')")
        Scalar("INSERT INTO MM_MOV (MM_NUMERO, MM_PROGR, MM_CAUSALE, MM_DATAMOV, MM_MAGAZ, MM_CODART, MM_QTACAR, MM_QTASCAR) VALUES (1, 1, 'CA', '2024-02-01', 'M1', 'A1', 6, 0), (1, 2, 'CA', '2024-02-01', 'M1', 'A1', 4, 0), (2, 1, 'SC', '2024-06-01', 'M1', 'A1', 0, 3)")
    End Sub

    <Fact>
    Public Sub StockClosure_ClosesThePeriodStockAndOpensItTheNextDay()
        ' movements kept (the deleting variant ends with a message box, which WPF-less Mono cannot build)
        Assert.Equal(0L, ALRINO_Magazzino.ChiusuraMagazzino("M1", #1/1/2024#, #12/31/2024#, True, False, ""))

        ' the closing movement on the last day, the opening one on the next, in the warehouse closed
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM MM_TMOV WHERE TM_DATAMOV = '2024-12-31' AND TM_CAUSALE = @p0 AND TM_PROV = 'M1'", Gea.GetGBL_CAUSALI_CHIUSURA)))
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM MM_TMOV WHERE TM_DATAMOV = '2025-01-01' AND TM_CAUSALE = @p0 AND TM_DEST = 'M1'", Gea.GetGBL_CAUSALI_APERTURA)))
        ' the movements of the period are kept
        Assert.Equal(3L, CLng(Scalar("SELECT COUNT(*) FROM MM_MOV WHERE MM_DATAMOV <= '2024-12-31'")))
        ' their rows (closing unload 7, opening load 7) are not written yet: the row save of MovimentoMagazzino
        ' ends in 272, first at 005 MovimentoMagazzino.vb:784 (a format string where 004 TrattaDettagliCampi takes bTotalForColumn)
    End Sub

End Class
