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

End Class
