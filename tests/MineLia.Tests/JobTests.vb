Imports MineLia

''' <summary>
''' One test per job of MineLia (stock closure, physical inventory), on the MariaDB database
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
        ' the movements of the period are kept, and the closing unload is one more row
        Assert.Equal(4L, CLng(Scalar("SELECT COUNT(*) FROM MM_MOV WHERE MM_DATAMOV <= '2024-12-31'")))
    End Sub

    <Fact>
    Public Sub Inventory_CountSavedReadBackAndBookedAsAMovement()
        Conta()
    End Sub

    Private Sub Conta()   ' apart: Inventario's constructor names a WPF list, looked for once on this runtime
        Dim I As New Inventario("INV1")
        I.DataInv = #12/31/2024# : I.Magaz = "M1" : I.DiffInv = True
        Dim R As Inventario_Riga = Nothing
        R.CodArt = "A1" : R.Var = "" : R.Qta = Gea.GEAQTA_SetQta(R.Qta, 10, "10")
        I.Inventario_Rigas.Add(R)
        Assert.Equal(0, I.Salva(True, Nothing, Nothing, "", True))

        Dim Letto As New Inventario("INV1", True)
        Assert.Equal("M1", Letto.Magaz)
        Assert.Equal(1, Letto.Inventario_Rigas.Count)
        Assert.Equal(10.0F, CType(Letto.Inventario_Rigas(1), Inventario_Riga).Qta.Qta)

        ' counted 10 against a stock of 7: the movement books the difference
        Assert.True(Letto.GeneraMovMag())
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM MM_TMOV WHERE TM_NUMERO = @p0 AND TM_DATAMOV = '2024-12-31'", Letto.RifMovMag)))
    End Sub

End Class
