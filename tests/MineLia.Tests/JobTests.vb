Imports MineLia

''' <summary>
''' One test per job of MineLia (stock closure, physical inventory), on the MariaDB database
''' erp_minelia, through the code its windows call.
''' </summary>
Public Class JobTests

    Public Sub New()
        TestDb.NewDatabase()
        Gea.GBL_DATACH_MAGAZ = #12/31/1999#   ' no closure yet (the all-warehouse closure moves it)
        ' opening and closing causals move both ways, as the closure window asks; CA is a purchase load
        Scalar("INSERT INTO TA_CAUSALE (TA_COD, TA_DESCRI, TA_CARICO, TA_SCARICO) VALUES (@p0, 'Apertura', 1, 1), (@p1, 'Chiusura', 1, 1), ('CA', 'Acquisto', 1, 0), ('SC', 'Scarico', 0, 1)", Gea.GetGBL_CAUSALI_APERTURA, Gea.GetGBL_CAUSALI_CHIUSURA)
        ' 2024 in warehouse M1: A1 loaded 6 at 2 and 4 at 4.5, unloaded 3 (stock 7); A2 unloaded 2 (stock -2)
        Scalar("INSERT INTO MM_TMOV (TM_NUMERO, TM_CAUSALE, TM_DATAMOV, TM_PROV, TM_DEST) VALUES (1, 'CA', '2024-02-01', 'M1', 'M1'), (2, 'SC', '2024-06-01', 'M1', 'M1')")
        Scalar("INSERT INTO MM_MOV (MM_NUMERO, MM_PROGR, MM_CAUSALE, MM_DATAMOV, MM_MAGAZ, MM_CODART, MM_QTACAR, MM_QTASCAR, MM_COSTO) VALUES (1, 1, 'CA', '2024-02-01', 'M1', 'A1', 6, 0, 2), (1, 2, 'CA', '2024-02-01', 'M1', 'A1', 4, 0, 4.5), (2, 1, 'SC', '2024-06-01', 'M1', 'A1', 0, 3, 0), (2, 2, 'SC', '2024-06-01', 'M1', 'A2', 0, 2, 0)")
    End Sub

    ''' <summary>Load, unload and cost of the rows of an article moved with a causal on a day.</summary>
    Private Function Riga(ByVal Causale As String, ByVal Giorno As String, ByVal CodArt As String) As String
        Return CStr(Scalar("SELECT CONCAT(MM_QTACAR, '/', MM_QTASCAR, '/', MM_COSTO) FROM MM_MOV WHERE MM_CAUSALE = @p0 AND MM_DATAMOV = @p1 AND MM_CODART = @p2 AND MM_MAGAZ = 'M1'", Causale, Giorno, CodArt))
    End Function

    <Fact>
    Public Sub StockClosure_ClosesThePeriodStockAndOpensItTheNextDayAtAverageCost()
        ' movements kept, one warehouse, opening valued at the average purchase cost
        Assert.Equal(0L, ALRINO_Magazzino.ChiusuraMagazzino("M1", #1/1/2024#, #12/31/2024#, True, False, "Costo Medio"))

        ' closing on the last day: A1's 7 unloaded, A2's -2 loaded back; the year's stock is then 0
        Assert.Equal("0/7/0", Riga(Gea.GetGBL_CAUSALI_CHIUSURA, "2024-12-31", "A1"))
        Assert.Equal("2/0/0", Riga(Gea.GetGBL_CAUSALI_CHIUSURA, "2024-12-31", "A2"))
        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM (SELECT MM_CODART FROM MM_MOV WHERE MM_DATAMOV <= '2024-12-31' GROUP BY MM_CODART HAVING SUM(MM_QTACAR - MM_QTASCAR) <> 0) T")))
        ' opening on the next day: A1 loaded 7 at (6 * 2 + 4 * 4.5) / 10 = 3, A2 unloaded 2
        Assert.Equal("7/0/3", Riga(Gea.GetGBL_CAUSALI_APERTURA, "2025-01-01", "A1"))
        Assert.Equal("0/2/0", Riga(Gea.GetGBL_CAUSALI_APERTURA, "2025-01-01", "A2"))
        Assert.Equal(2L, CLng(Scalar("SELECT COUNT(*) FROM MM_TMOV WHERE TM_DATAMOV = '2025-01-01' AND TM_CAUSALE = @p0 AND TM_DEST = 'M1'", Gea.GetGBL_CAUSALI_APERTURA)))   ' one movement per article
        ' one warehouse only: the closing date of the settings stays
        Assert.Equal(#12/31/1999#, Gea.GBL_DATACH_MAGAZ)
    End Sub

    <Fact>
    Public Sub StockClosure_AllWarehousesDeletingThePeriod_KeepsOnlyTheOpeningAndStoresTheClosingDate()
        Assert.Equal(0L, ALRINO_Magazzino.ChiusuraMagazzino("", #1/1/2024#, #12/31/2024#, True, True, ""))

        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM MM_MOV WHERE MM_DATAMOV <= '2024-12-31'")))
        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM MM_TMOV WHERE TM_DATAMOV <= '2024-12-31'")))
        Assert.Equal("7/0/0", Riga(Gea.GetGBL_CAUSALI_APERTURA, "2025-01-01", "A1"))
        Assert.Equal("0/2/0", Riga(Gea.GetGBL_CAUSALI_APERTURA, "2025-01-01", "A2"))
        Assert.Equal(#12/31/2024#, Gea.GBL_DATACH_MAGAZ)
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM TA_CONFIG WHERE FIELDNAME = 'GBL_DATACH_MAGAZ'")))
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

        ' counted 10 against a stock of 7: the movement loads the difference, 3, on the count day
        Assert.True(Letto.GeneraMovMag())
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM MM_TMOV WHERE TM_NUMERO = @p0 AND TM_DATAMOV = '2024-12-31' AND TM_CAUSALE = @p1", Letto.RifMovMag, Gea.GetGBL_CAUSALI_DIFFERENZA_INVENTARIALE)))
        Assert.Equal("A1 3/0", CStr(Scalar("SELECT GROUP_CONCAT(CONCAT(MM_CODART, ' ', MM_QTACAR, '/', MM_QTASCAR)) FROM MM_MOV WHERE MM_NUMERO = @p0 AND MM_MAGAZ = 'M1' AND MM_DATAMOV = '2024-12-31'", Letto.RifMovMag)))
        ' a count already booked is not booked twice
        Assert.False(Letto.GeneraMovMag())
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM MM_TMOV WHERE TM_CAUSALE = @p0", Gea.GetGBL_CAUSALI_DIFFERENZA_INVENTARIALE)))
    End Sub

End Class
