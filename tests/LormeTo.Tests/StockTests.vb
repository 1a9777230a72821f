''' <summary>Articles, price lists, lots and stock values on MariaDB, through the entities' own methods.</summary>
<Collection("erp_lormeto")>
Public Class StockTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub ExemptArticle_KeepsItsVatRateWhenPricesAreLoaded()
        Dim M As New Maga
        M.Descri = "LIBRO"
        M.IVA = 22
        M.Esenz = "N4"
        ' Rate 22 and exemption code N4 are saved together.
        Assert.Equal(0, M.Salva(True, Nothing, Nothing, "LB1", False, False))
        ' On the reload, the exemption code must not replace the stored rate of 22.
        Dim R As New Maga("LB1", False, True)
        Assert.Equal(22.0F, R.IVA)
    End Sub

    <Fact>
    Public Sub PurchasePriceListRefused_LeavesTheArticleCost()
        Dim M As New Maga
        M.Descri = "VITE M8"
        M.Forn = "F01"
        M.Costo = 8
        Assert.Equal(0, M.Salva(True, Nothing, Nothing, "VM8", False, False))
        Dim L As New Listino(New Listino_Chiave With {.Tipo = GEA_TipoListino.Acquisti, .CodArt = "VM8", .CliFor = "F01", .Var = "", .Valuta = Gea.GetGBL_EURO})
        L.Pre.Prezzo = 0
        ' A purchase price list with price 0 is expected to be refused: Salva returns non-zero.
        Assert.NotEqual(0, L.Salva(False))
        ' The refused list must leave the article's cost at the 8 set when it was created.
        Assert.Equal(8.0, New Maga("VM8").Costo)
    End Sub

    <Fact>
    Public Sub SoldLotsCheck_TakesRowsChangedLateOnTheLastDay()
        TestDb.Scalar("INSERT INTO BO_DETTAGLIO (DB_NUMERO, DB_PROGR, DB_ART, DB_LOTTO1, DATAULTMOD) VALUES (1, 1, 'VM8', 'L9', '2024-03-01 23:30:00')")
        ' The range starts and ends on the same day. The 23:30 change is included only if the end
        ' date covers the whole day, not just its midnight.
        Dim Righe As ArrayList = New LottiProduzione().VerificaLottiVenduti(New Date(2024, 3, 1), New Date(2024, 3, 1), False)
        Assert.Contains(Righe.ToArray(), Function(R) CStr(R).StartsWith("DDT - Lotto: L9"))
    End Sub

End Class
