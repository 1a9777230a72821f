''' <summary>Delivery notes, documents and bank lists of the part, on plain input, through the entities' own methods.</summary>
<Collection("erp_lormeto")>
Public Class DeliveryNoteMendTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub SizeColourRules_LeaveTheBillOfAnotherArticleAlone()
        ' Saving the size/colour rules of ABC (children "ABC" padded to 10 + size + colour) with the 1044 option
        Gea.GBL_TAGLIECOLORI_COD1044 = True
        TestDb.Scalar("INSERT INTO MA_DISTINTA (MA_COD, MA_PROGR, MA_CODFIGLIO, MA_QTA) VALUES ('ABCD', 1, 'C1', 2)")
        Dim D As New Distinta_TC("ABC")
        Assert.Equal(0, D.Salva(True, Nothing, Nothing, "", True))
        Assert.Equal(1L, Convert.ToInt64(TestDb.Scalar("SELECT COUNT(*) FROM MA_DISTINTA WHERE MA_COD = 'ABCD'")))
    End Sub

End Class
