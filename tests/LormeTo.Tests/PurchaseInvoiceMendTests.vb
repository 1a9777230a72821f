''' <summary>Supplier invoices and the helpers they use, on the faults mended for issue 31.</summary>
<Collection("erp_lormeto")>
Public Class PurchaseInvoiceMendTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub ReverseCharge_ExcludedVat_TakesTheRateOfItsGroup()
        ' 100 at 22% left out of the reverse charge, and a last row at 10%
        Dim F As New FatturaFornitore
        F.FattureFornitore_Righe.Add(Riga(100, 22, True))
        F.FattureFornitore_Righe.Add(Riga(50, 10, False))
        Dim Gruppo As New GEA_IVA
        Gruppo.PercIVA = 22
        Assert.Equal(22.0, F.EscludiDaReverseCharge_GetValue(Gruppo))
    End Sub

    <Fact>
    Public Sub CreditNoteTypes_AreNotFoundAtTheEndOfAnotherCode()
        ' "NC" is a credit note; "C" (receipts) is not, though "NC" ends with it
        TestDb.Scalar("INSERT INTO TA_TIPOFATTURA (TA_COD, TA_DESCRI, TA_NOTACREDITO) VALUES ('NC', 'Nota di credito', 1), ('C', 'Corrispettivi', 0)")
        Gea.GBL_ELENCO_TIPI_NOTECREDITO = ""
        Try
            Assert.True(Gea.IsNotaDiCredito("NC"))
            Assert.False(Gea.IsNotaDiCredito("C"))
        Finally
            Gea.GBL_ELENCO_TIPI_NOTECREDITO = ""
        End Try
    End Sub

    Private Function Riga(ByVal Importo As Double, ByVal PercIVA As Single, ByVal Escludi As Boolean) As FattureFornitore_Riga
        Dim R As New FattureFornitore_Riga
        R.SetDefault()
        R.Prodotto.Importo = Importo
        R.Prodotto.Iva.PercIVA = PercIVA
        R.EscludiDaReverseCharge = Escludi
        Return R
    End Function

End Class
