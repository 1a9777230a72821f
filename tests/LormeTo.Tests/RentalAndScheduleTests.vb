''' <summary>Rental objects' prices and the instalments list, saved and read back.</summary>
<Collection("erp_lormeto")>
Public Class RentalAndScheduleTests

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
        ' "*INS" is passed as the code to save. The assertion after it expects a real code to
        ' replace it.
        Assert.Equal(0, O.Salva(True, Nothing, Nothing, "*INS", True))
        Assert.NotEqual("*INS", O.Codice)
        ' The price row must be stored in NO_LISTINO under the assigned code, not under "*INS".
        Assert.Equal(80.0, Convert.ToDouble(TestDb.Scalar("SELECT PREZZO FROM NO_LISTINO WHERE RENTOBJ = @p0", O.Codice)))
    End Sub

    <Fact>
    Public Sub Instalment_UnpaidPastDueNotPresented_IsListedAsOverdue()
        TestDb.Scalar("INSERT INTO SC_SCADENZIARIO (SC_TIPO, SC_CLIFOR, SC_DATASCAD, SC_NUMDOC, SC_IMPORTO, SC_PAGATO, SC_PRESENTATO) VALUES ('0', 'C1', '2024-06-30', 5, 610, 0, 0)")
        ' Get_QS_SCADUTA gives a SQL expression that is put straight into the SELECT list. The
        ' result is read under the alias W_SCADUTA, so the expression must carry that alias
        ' itself.
        Dim R As New DBReader(Nothing, Nothing, "SELECT " & New Scadenzario().Get_QS_SCADUTA() & " FROM SC_SCADENZIARIO WHERE SC_NUMDOC = 5")
        Assert.True(R.Read())
        Assert.True(Conv(R.FieldValue("W_SCADUTA"), VariantType.Boolean))
        R.Close()
    End Sub

End Class
