''' <summary>Supplier invoices and the helpers they use: reverse charge, credit note types, delivery notes in boxes.</summary>
<Collection("erp_lormeto")>
Public Class PurchaseInvoiceTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    ''' <summary>
    ''' The expected 22 is the VAT on the flagged row at the group's 22%: 100 × 22 / 100. The 50 row
    ''' is not flagged, so it adds nothing. Because it is the last row, its 10% rate must not be the
    ''' one applied.
    ''' </summary>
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
        ' The global is emptied first, so no value left by an earlier test in the same collection
        ' is in it. The answer then comes from the two rows just inserted.
        Gea.GBL_ELENCO_TIPI_NOTECREDITO = ""
        Try
            Assert.True(Gea.IsNotaDiCredito("NC"))
            Assert.False(Gea.IsNotaDiCredito("C"))
        Finally
            ' The global is emptied again in Finally, even when an assertion fails, so whatever
            ' this test put there does not reach later tests.
            Gea.GBL_ELENCO_TIPI_NOTECREDITO = ""
        End Try
    End Sub

    <Fact>
    Public Sub DeliveryNoteInBoxes_LoadsThePiecesAtTheCostOfOnePiece()
        ' 5 boxes of 12 screws at 50 a box: 60 pieces at 4.17 each
        Dim A As New Anag
        A.DatiAnag.RagSoc = "VERDI SRL"
        A.Fornitore = True
        ' The supplier must be saved first: the invoice takes its generated Codice as CliForFat.
        Assert.Equal(0, A.Salva(True))
        ' The article counts in PZ, with CF as its second unit and 12 as the conversion
        ' coefficient. A row quantity given in CF is multiplied by 12.
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_UNMIS1, MA_UNMIS2, MA_COEFFCONV) VALUES ('VITI12', 'Viti', 'PZ', 'CF', 12)")
        ' The reason is flagged as a load (TA_CARICO = 1). That is why the movement is read from
        ' MM_QTACAR below.
        TestDb.Scalar("INSERT INTO TA_CAUSALE (TA_COD, TA_DESCRI, TA_CARICO) VALUES ('CA', 'Carico', 1)")
        Dim F As New FatturaFornitore
        F.TipoDocumento = Gea.GetGBL_TIPOFATTURA_DDTFORN()
        F.CliForFat = A.Codice
        F.Num_Es.Numero = 12
        F.Num_Es.Data = New Date(2026, 3, 2)
        F.Magaz = "MAG01"
        F.Causale = "CA"
        Dim R As New FattureFornitore_Riga
        R.SetDefault()
        R.Prodotto.Art = "VITI12"
        R.Prodotto.Qta.Qta = 5
        R.Prodotto.Qta.UnMis = "CF"
        R.Prodotto.Pre.Prezzo = 50
        R.Prodotto.Importo = 250
        F.FattureFornitore_Righe.Add(R)
        Assert.Equal(0, F.Salva(True, Nothing, Nothing, 0, True))
        ' 5 CF × 12 = 60 pieces loaded, not 5.
        Assert.Equal(60.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(MM_QTACAR) FROM MM_MOV WHERE MM_CODART = 'VITI12'")))
        ' 250 / 60 = 4.1666…. Compared at 4 decimals, this passes only if the stored cost has
        ' already been rounded to 4.17.
        Assert.Equal(4.17, Convert.ToDouble(TestDb.Scalar("SELECT MAX(MM_COSTO) FROM MM_MOV WHERE MM_CODART = 'VITI12'")), 4)
    End Sub

    ''' <summary>
    ''' Builds a row from its defaults with only the amount, the VAT rate and the reverse-charge
    ''' exclusion flag set.
    ''' </summary>
    Private Function Riga(ByVal Importo As Double, ByVal PercIVA As Single, ByVal Escludi As Boolean) As FattureFornitore_Riga
        Dim R As New FattureFornitore_Riga
        R.SetDefault()
        R.Prodotto.Importo = Importo
        R.Prodotto.Iva.PercIVA = PercIVA
        R.EscludiDaReverseCharge = Escludi
        Return R
    End Function

End Class
