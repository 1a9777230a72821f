''' <summary>Customer orders and payment terms, on MariaDB, through the entities' own methods.</summary>
<Collection("erp_lormeto")>
Public Class CustomerOrderTests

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

    <Fact>
    Public Sub PaymentTerm_WithAnEmptyMiddleSlot_LastInstalmentKeepsItsDate()
        ' 30 and 60 days, the second slot left at 0
        Dim P As New Pagamento
        P.GGScad(1) = 30 : P.GGScad(2) = 0 : P.GGScad(3) = 60
        Dim S As Collection = P.CalcolaScadenze(100, New Date(2024, 1, 15))
        Assert.Equal(2, S.Count)
        Assert.Equal(New Date(2024, 2, 15), CType(S(1), Scadenze).DataScad)
        Assert.Equal(New Date(2024, 3, 15), CType(S(2), Scadenze).DataScad)
    End Sub

    <Fact>
    Public Sub User_AdministratorDelete_IsRefusedAndReportedAsAnError()
        ' USER01's delete: a result of 0 closes the window as if the user were gone
        TestDb.Scalar("INSERT INTO AN_UTENTE (AN_OPER, AN_ADMIN) VALUES ('ADMIN', 1), ('ROSSI', 0)")
        Assert.NotEqual(0, New Permessi("ADMIN").Elimina("ADMIN"))
        Assert.Equal(1L, Convert.ToInt64(TestDb.Scalar("SELECT COUNT(*) FROM AN_UTENTE WHERE AN_OPER = 'ADMIN'")))
    End Sub

    <Fact>
    Public Sub OrderLinesToCsv_ALineLeftOut_IsReportedToTheCaller()
        ' "Esporta Righe Ordine su file CSV" of two lines, the second one with no note at all
        Dim O As New OrdineClienti
        Dim R As New OrdiniCliente_Riga
        R.SetDefault()
        R.Prodotto.Art = "A1" : R.Prodotto.Qta.Qta = 2
        O.OrdiniCliente_Righe.Add(R)
        R.Prodotto.Note = Nothing
        O.OrdiniCliente_Righe.Add(R)
        Assert.Equal(1L, O.EsportaRighe_SuCSV(System.IO.Path.GetTempFileName()))
    End Sub

End Class
