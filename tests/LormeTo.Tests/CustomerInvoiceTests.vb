''' <summary>Customer invoices built from other documents keep what their rows carry.</summary>
<Collection("erp_lormeto")>
Public Class CustomerInvoiceTests

    ''' <summary>
    ''' The constructor runs before every test, so each one starts from the database state
    ''' NewDatabase leaves.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    ''' <summary>
    ''' The row gets its defaults and a description, and no article code, which makes it a free-text
    ''' note row.
    ''' </summary>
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
        ' True asks for grouping; the test expects rows without an article never to be merged by
        ' it.
        F.CreaNuovoDocumento(True)
        Assert.Equal(2, F.FattureCliente_Righe.Count)
        ' The row collection is 1-based, so index 2 is the second note, which must still hold its
        ' own text.
        Assert.Equal("Consegna al piano", CType(F.FattureCliente_Righe(2), FattureCliente_Riga).Prodotto.DescrArt)
    End Sub

    <Fact>
    Public Sub RowFromDeliveryNote_KeepsTheNoteEmployee()
        Dim D As New DDTClienti
        D.Dipendente = "MARIO"
        D.Iva.PercIVA = 22
        Dim R As New DDTCliente_Riga
        R.SetDefault()
        R.Prodotto.DescrArt = "Consegna"
        R.Prodotto.Qta.Qta = 1
        R.Prodotto.Pre.Prezzo = 10
        Dim F As New FatturaClienti
        ' A result of 0 is success; the employee set on the delivery note header must reach the
        ' invoice row built from the note's row.
        Assert.Equal(0L, F.AggiungiRigaDaRigaDDT(D, R))
        Assert.Equal("MARIO", CType(F.FattureCliente_Righe(1), FattureCliente_Riga).Dipendente)
    End Sub

    <Fact>
    Public Sub OrderPrintOnTheFly_WithoutCustomerRecord_Prints()
        ' The customer record is optional: without it the order prints for the placeholder "_____"
        Dim Pdf As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "lormeto_ordine_alvolo.pdf")
        ' The file is deleted first, so the existence check below can only pass if this print
        ' wrote it.
        If System.IO.File.Exists(Pdf) Then System.IO.File.Delete(Pdf)
        Dim O As New OrdineClienti
        ' ViewFile False keeps the print from opening the file; the same PDF path is given both in
        ' the printer settings and as the output argument.
        O.SetPrinterOffice(New PrinterDoc With {.ViewFile = False, .FileName_PDF = Pdf}, False, Pdf)
        O.StampaPDF_OnTheFly()
        Assert.True(System.IO.File.Exists(Pdf))
    End Sub

End Class
