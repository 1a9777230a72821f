''' <summary>Customer orders and payment terms, on MariaDB, through the entities' own methods.</summary>
<Collection("erp_lormeto")>
Public Class CustomerOrderMendTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub Order_OpenedWithoutExternalNumber_LeavesTheOtherOrdersAlone()
        ' an order and an order proposal, both still without an external number
        TestDb.Scalar("INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO, TO_NUMERO_ES) VALUES (1, 'OR', 0), (2, 'P1', 0)")
        Dim O As New OrdineClienti(1)
        Assert.Equal(1L, Convert.ToInt64(O.Num_Es.Numero))
        Assert.Equal(0L, Convert.ToInt64(TestDb.Scalar("SELECT TO_NUMERO_ES FROM OR_TESTATA WHERE TO_NUMERO = 2")))
    End Sub

End Class
