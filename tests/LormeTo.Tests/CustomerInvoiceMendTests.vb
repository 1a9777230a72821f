''' <summary>Customer invoices built from other documents keep what their rows carry.</summary>
<Collection("erp_lormeto")>
Public Class CustomerInvoiceMendTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    Private Function RigaDescrittiva(ByVal Descrizione As String) As FattureCliente_Riga
        Dim R As New FattureCliente_Riga
        R.SetDefault()
        R.Prodotto.DescrArt = Descrizione
        Return R
    End Function

    <Fact>
    Public Sub NewDocumentWithGrouping_KeepsFreeTextRowsApart()
        ' "Crea nuovo documento" with grouping: two note rows without an article stay two rows
        Dim F As New FatturaClienti
        F.FattureCliente_Righe.Add(RigaDescrittiva("Rif. vs. ordine 12"))
        F.FattureCliente_Righe.Add(RigaDescrittiva("Consegna al piano"))
        F.CreaNuovoDocumento(True)
        Assert.Equal(2, F.FattureCliente_Righe.Count)
        Assert.Equal("Consegna al piano", CType(F.FattureCliente_Righe(2), FattureCliente_Riga).Prodotto.DescrArt)
    End Sub

End Class
