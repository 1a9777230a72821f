''' <summary>Documents the program builds by itself are saved with their rows.</summary>
<Collection("erp_lormeto")>
Public Class DocumentRowsTests
    Implements IDisposable

    ''' <summary>
    ''' The constructor runs before every test, so each one starts from the database state
    ''' NewDatabase leaves.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    ''' <summary>The licence stand-in answers again for the tests that follow.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit disposes the class instance after each test, so the verified flag set by
        ' BehindTheLicenceCheck never carries into the next test; the premium functions and the
        ' validity date it sets are left as they are.
        GeaPRM.PRM_Verificato = False
    End Sub

    ''' <summary>
    ''' Used by the tests whose jobs stop at the licence check: it sets the check as passed, every
    ''' premium function and a validity date far ahead.
    ''' </summary>
    Private Sub BehindTheLicenceCheck()
        GeaPRM.PRM_Verificato = True
        APPLICATION_FUNZIONI_PREMIUM = "ALL"
        GeaPRM.PRM_DataValidita = New Date(2099, 12, 31)
    End Sub

    ''' <summary>
    ''' Saves a customer with only a name and the customer flag, and returns the code the save
    ''' assigned; the assert stops the test at once if the save fails.
    ''' </summary>
    Private Function Cliente() As String
        Dim A As New Anag
        A.DatiAnag.RagSoc = "BIANCHI SPA"
        A.Cliente = True
        Assert.Equal(0, A.Salva(True))
        Return A.Codice
    End Function

    <Fact>
    Public Sub InvoiceFromDeliveryNote_CarriesItsRows()
        BehindTheLicenceCheck()
        Dim D As New DDTClienti
        D.CliForFat = Cliente()
        D.Num_Es.Data = New Date(2026, 3, 2)
        ' The note is marked as printed and still to be invoiced, the state of a note that is
        ' waiting for its invoice.
        D.DocumentoStampato = True
        D.DaFatturare = True
        Dim R As New DDTCliente_Riga
        R.SetDefault()
        R.Prodotto.DescrArt = "Consegna"
        R.Prodotto.Qta.Qta = 3
        R.Prodotto.Pre.Prezzo = 10
        R.Prodotto.Iva.PercIVA = 22
        D.DDTCliente_Righe.Add(R)
        Assert.Equal(0, D.Salva(True, Nothing, Nothing, 0, True))
        Dim Elenco As New Collection
        Elenco.Add(D.Numero)
        ' An empty string is the success result; the same call without the licence returns "ERROR"
        ' in EntityTests.
        Assert.Equal("", D.GeneraFattureDaDDT_Veloce_CreaNewFatt(Elenco, "", New Date(2026, 3, 31), System.IO.Path.GetTempFileName(), True))
        ' Joining FA_TFAT checks that the row hangs under an invoice header, and the note's
        ' quantity of 3 must come through unchanged.
        Assert.Equal(3.0, Convert.ToDouble(TestDb.Scalar("SELECT DF_QTA FROM FA_DFAT JOIN FA_TFAT ON DF_NUMERO = TF_NUMERO WHERE DF_DESCRART = 'Consegna'")))
    End Sub

    <Fact>
    Public Sub RentalInvoice_CarriesItsRows()
        BehindTheLicenceCheck()
        Dim N As New Rent
        N.Cliente = Cliente()
        N.RentObj = "A1"
        N.DataIn = New Date(2026, 4, 1)
        N.DataOut = New Date(2026, 4, 5)
        N.Totale = 150
        ' GeneraFattura leaves the number of the invoice it made in RifFatt, and 0 would mean that
        ' no invoice was made.
        N.GeneraFattura()
        Assert.NotEqual(0L, N.RifFatt)
        ' The rental invoice must have two rows, and their price times quantity must add up to the
        ' rental total of 150.
        Assert.Equal(2L, Convert.ToInt64(TestDb.Scalar("SELECT COUNT(*) FROM FA_DFAT WHERE DF_NUMERO = @p0", N.RifFatt)))
        Assert.Equal(150.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(DF_PREZZO * DF_QTA) FROM FA_DFAT WHERE DF_NUMERO = @p0", N.RifFatt)))
    End Sub

    <Fact>
    Public Sub NsoOrderFile_GivesAnOrderWithItsLines()
        Dim Xml As String = System.IO.Path.GetTempFileName()
        ' The order is minimal: one line of 4 units of article CA4 at 2.50, and a buyer known only
        ' by name and VAT number, with the issue date written as dd/MM/yyyy.
        System.IO.File.WriteAllText(Xml,
            "<Messaggio xmlns:cac=""urn:cac"" xmlns:cbc=""urn:cbc""><Order>" &
            "<cbc:ID>PO-7</cbc:ID><cbc:IssueDate>02/03/2026</cbc:IssueDate>" &
            "<cac:BuyerCustomerParty><cac:Party><cac:PartyName><cbc:Name>COMUNE DI PROVA</cbc:Name></cac:PartyName>" &
            "<cac:PartyTaxScheme><cbc:CompanyID>IT01234567897</cbc:CompanyID></cac:PartyTaxScheme></cac:Party></cac:BuyerCustomerParty>" &
            "<cac:OrderLine><cac:LineItem><cbc:ID>1</cbc:ID><cbc:Quantity>4</cbc:Quantity>" &
            "<cac:Price><cbc:PriceAmount>2.50</cbc:PriceAmount></cac:Price>" &
            "<cac:Item><cbc:Name>Carta A4</cbc:Name><cac:SellersItemIdentification><cbc:ID>CA4</cbc:ID></cac:SellersItemIdentification></cac:Item>" &
            "</cac:LineItem></cac:OrderLine></Order></Messaggio>")
        ' Each entry of the result is an imported order's number, and the query below uses it as
        ' DO_NUMERO.
        Dim Ordini As ArrayList = New Documenti().Importa_OrdiniNSO_DaXML(Xml, Nothing, False, "A")
        Assert.Equal(1, Ordini.Count)
        Assert.Equal(4.0, Convert.ToDouble(TestDb.Scalar("SELECT DO_QTA FROM OR_DETTAGLIO WHERE DO_NUMERO = @p0 AND DO_ART = 'CA4'", Ordini(0))))
    End Sub

    <Fact>
    Public Sub QuickPurchaseInvoice_KeepsItsRow()
        Dim A As New Anag
        A.DatiAnag.RagSoc = "VERDI SRL"
        A.Fornitore = True
        ' The supplier is saved first because the invoice refers to it by the code this save
        ' assigns.
        Assert.Equal(0, A.Salva(True))
        Dim R As New FattureFornitore_Riga
        R.SetDefault()
        ' The row has an account, a price and a rate, but no article and no quantity.
        R.Prodotto.Contropartita = "6001"
        R.Prodotto.Pre.Prezzo = 100
        R.Prodotto.Iva.PercIVA = 22
        Dim NumDoc As New GEA_Numero_Esterno
        NumDoc.Numero = 7
        NumDoc.Data = New Date(2026, 3, 2)
        Dim F As New FatturaFornitore
        ' left out of the VAT communication, so the supplier needs no full address here
        Assert.Equal(0L, F.InserisciFattura(A.Codice, "", "", New Date(2026, 3, 5), NumDoc, 0, 0, New ArrayList From {R}, 22, False, False, False, True, 0))
        ' The price of 100 must be read back from the supplier invoice row saved under the number
        ' InserisciFattura set on F.
        Assert.Equal(100.0, Convert.ToDouble(TestDb.Scalar("SELECT DF_PREZZO FROM FF_DFAT WHERE DF_NUMERO = @p0", F.Numero)))
    End Sub

    <Fact>
    Public Sub AssemblyFromStockMovement_LoadsTheProductAndUnloadsItsComponents()
        ' MAGA02 "Crea Movimento di Assemblaggio Primo Livello" of a movement of 4 P1 (bill C1 x2, C2 x3)
        BehindTheLicenceCheck()
        ' The causal code LA both loads and unloads (TA_CARICO and TA_SCARICO are both 1), so one
        ' movement can take in the product and take out its components.
        Gea.GBL_CAUSALI_LAVORAZIONE = "LA"
        TestDb.Scalar("INSERT INTO TA_CAUSALE (TA_COD, TA_DESCRI, TA_CARICO, TA_SCARICO) VALUES ('LA', 'Lavorazione', 1, 1)")
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI) VALUES ('P1', 'TAVOLO'), ('C1', 'GAMBA'), ('C2', 'PIANO')")
        ' Bill of P1: 2 of C1 and 3 of C2 for each unit.
        TestDb.Scalar("INSERT INTO MA_DISTINTA (MA_COD, MA_PROGR, MA_CODFIGLIO, MA_QTA) VALUES ('P1', 1, 'C1', 2), ('P1', 2, 'C2', 3)")
        Dim M As New MovimentoMagazzino
        M.NumDoc.Data = New Date(2026, 3, 2)
        M.MagazProv = "MAG01"
        Dim R As New MovimentiMagazzino_Riga
        R.SetDefault()
        R.Art = "P1" : R.QtaCar.Qta = 4
        M.MovimentiMagazzino_Righe.Add(R)
        ' The result is the number of the movement created, and 0 would mean none was made.
        Dim N As Long = M.CreaAssemblaggioLivello1()
        Assert.NotEqual(0L, N)
        ' The 4 units of P1 are loaded once, and not again through the source movement.
        Assert.Equal(4.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(MM_QTACAR) FROM MM_MOV WHERE MM_NUMERO = @p0 AND MM_CODART = 'P1'", N)))
        ' 4 units of P1 × 2 gives 8 of C1 unloaded; the next line checks 4 × 3 = 12 of C2.
        Assert.Equal(8.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(MM_QTASCAR) FROM MM_MOV WHERE MM_NUMERO = @p0 AND MM_CODART = 'C1'", N)))
        Assert.Equal(12.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(MM_QTASCAR) FROM MM_MOV WHERE MM_NUMERO = @p0 AND MM_CODART = 'C2'", N)))
    End Sub

    <Fact>
    Public Sub PaymentInALockedPeriod_GivesNoMovementNumber()
        ' an advance on an invoice of 2 March 2026, with accounting locked up to 31 March 2026
        BehindTheLicenceCheck()
        ' A lock date of 31 March covers the payment date of 2 March, so the call must return 0
        ' and make no movement.
        Gea.GBL_DATABLOCCO_CONTAB = New Date(2026, 3, 31)
        Try
            Assert.Equal(0L, Gea.Contabilita_CreaMovC_Pagamento(Cliente(), New Date(2026, 3, 2), 100, "Anticipo"))
        Finally
            ' The lock date is put back in Finally, so a failing assert cannot leave later tests
            ' with locked accounting.
            Gea.GBL_DATABLOCCO_CONTAB = #12/31/1999#
        End Try
    End Sub

    <Fact>
    Public Sub OrderExportedAndImportedAsXml_KeepsBothLines()
        ' UTIL91 "Importa Ordini" of a file written by the export, into a database without the order
        BehindTheLicenceCheck()
        ' CambioCliForFat is given the customer, so the saved order, and the file written from it,
        ' carry a real customer code.
        Dim O As New OrdineClienti
        O.CambioCliForFat(Cliente())
        For i As Integer = 1 To 2
            Dim R As New OrdiniCliente_Riga
            R.SetDefault()
            R.Prodotto.DescrArt = "Riga " & i : R.Prodotto.Qta.Qta = i
            O.OrdiniCliente_Righe.Add(R)
        Next
        ' The order is saved first, so that the export's WHERE on TO_NUMERO finds it.
        Assert.Equal(0, O.Salva(True, Nothing, Nothing, 0, True))
        Dim Xml As String = System.IO.Path.GetTempFileName() & ".XML"
        ' The export returns the number of orders it wrote, which must be 1 here.
        Assert.Equal(1, O.EsportaXML(Xml, "WHERE TO_NUMERO = " & O.Numero))
        ' Both tables are emptied, so the import cannot match an existing order and has to create
        ' the order and both of its lines anew.
        TestDb.Scalar("DELETE FROM OR_DETTAGLIO; DELETE FROM OR_TESTATA")
        Assert.Equal(1, New OrdineClienti().ImportaXML(Xml, Nothing, False, False))
        ' The line quantities 1 + 2 give 3, so a lost or duplicated line changes the sum.
        Assert.Equal(3.0, Convert.ToDouble(TestDb.Scalar("SELECT SUM(DO_QTA) FROM OR_DETTAGLIO WHERE DO_DESCRART LIKE 'Riga %'")))
    End Sub

End Class
