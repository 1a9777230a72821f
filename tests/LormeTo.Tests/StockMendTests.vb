''' <summary>Articles, price lists, lots and stock values on MariaDB, through the entities' own methods.</summary>
<Collection("erp_lormeto")>
Public Class StockMendTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub ExemptArticle_KeepsItsVatRateWhenPricesAreLoaded()
        Dim M As New Maga
        M.Descri = "LIBRO"
        M.IVA = 22
        M.Esenz = "N4"
        Assert.Equal(0, M.Salva(True, Nothing, Nothing, "LB1", False, False))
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
        Assert.NotEqual(0, L.Salva(False))
        Assert.Equal(8.0, New Maga("VM8").Costo)
    End Sub

End Class
