''' <summary>Rental objects' prices and the instalments list, saved and read back.</summary>
<Collection("erp_lormeto")>
Public Class ScheduleAndCommissionMendTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub RentalObject_NewWithPrices_PricesTakeTheAssignedCode()
        Dim O As New RentObj
        O.Descrizione = "BARCA 6 POSTI"
        Dim P As New RentObj_Prezzi
        P.DaData = New Date(2026, 6, 1)
        P.AData = New Date(2026, 8, 31)
        P.Prezzo = 80
        O.Prezzis.Add(P)
        Assert.Equal(0, O.Salva(True, Nothing, Nothing, "*INS", True))
        Assert.NotEqual("*INS", O.Codice)
        Assert.Equal(80.0, Convert.ToDouble(TestDb.Scalar("SELECT PREZZO FROM NO_LISTINO WHERE RENTOBJ = @p0", O.Codice)))
    End Sub

End Class
