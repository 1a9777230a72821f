''' <summary>
''' One test per job of the sales module, through LormeTo's classes as its windows call them, on data
''' the test writes into erp_melviro. Without a premium licence a document holds one row.
''' </summary>
<Collection("erp_melviro")>
Public Class JobTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    Private Function Cliente() As String
        Dim A As New Anag
        A.DatiAnag.RagSoc = "VERDI SNC"
        A.DatiAnag.Indi = "VIA ROMA 1"
        A.DatiAnag.Com = "MILANO"
        A.DatiAnag.Prov = "MI"
        A.PartitaIva = "01234567897"
        A.CodFiscale = "01234567897"
        A.Settore = "COM"
        A.DimensioniAtt = "PMI"
        A.Cliente = True
        Assert.Equal(0, A.Salva(True))
        Return A.Codice
    End Function

    <Fact>
    Public Sub Invoice_SavedThenMarkedUpAsTheWindowDoes()
        ' InvoiceWindow: FSave, then "Ricarica Prezzi" (RicaricaPrezzi + Salva) and reload by number.
        Dim F As New FatturaClienti(0, True, Nothing, Nothing, False, Nothing, Nothing, Nothing)
        F.CliForFat = Cliente()
        F.Num_Es.Data = New Date(2026, 4, 1)
        Dim R As New FattureCliente_Riga
        R.SetDefault()
        R.Prodotto.DescrArt = "Consulenza"
        R.Prodotto.Qta.Qta = 2
        R.Prodotto.Pre.Prezzo = 50
        R.Prodotto.Iva.PercIVA = 22
        F.FattureCliente_Righe.Add(R)
        Assert.Equal(0, F.Salva(False, Nothing, Nothing, 0, True, 0, True))
        F.RicaricaPrezzi(10, False)
        Assert.Equal(0, F.Salva(True, Nothing, Nothing, 0, True, 0, True))
        Dim L As New FatturaClienti(F.Numero, True, Nothing, Nothing, False, Nothing, Nothing, Nothing)
        Assert.Equal(1, L.FattureCliente_Righe.Count)
        Assert.Equal(55.0, CType(L.FattureCliente_Righe(1), FattureCliente_Riga).Prodotto.Pre.Prezzo)
        Assert.Equal(110.0, L.GetTotImpon())
    End Sub

    <Fact>
    Public Sub Invoice_RefusedForACustomerWithIncompleteData()
        ' The window's save validates the customer's registry data (no address here); the message
        ' is kept for the window in ValidateError_ForService.
        Dim A As New Anag
        A.DatiAnag.RagSoc = "NERI"
        A.Cliente = True
        Assert.Equal(0, A.Salva(True))
        Dim F As New FatturaClienti(0, True, Nothing, Nothing, False, Nothing, Nothing, Nothing)
        F.CliForFat = A.Codice
        F.Num_Es.Data = New Date(2026, 4, 1)
        Assert.NotEqual(0, F.Salva(False, Nothing, Nothing, 0, True, 0, True))
        Assert.Contains("Dati cliente incompleti", F.ValidateError_ForService)
        Assert.Equal(0L, Convert.ToInt64(TestDb.Scalar("SELECT COUNT(*) FROM FA_TFAT")))
    End Sub

    <Fact>
    Public Sub DeliveryNote_PrintedGetsNumberAndStockMovement()
        ' DdtDocumentWindow: a one-row note flagged printed is numbered and gets its warehouse
        ' movement out of its warehouse (DocumentoDDTClienti's Salva, rows rewritten).
        TestDb.Scalar("INSERT INTO TA_CAUSALE (TA_COD, TA_DESCRI, TA_SCARICO, TA_VENDITA) VALUES ('VE', 'Vendita', 1, 1)")
        Dim D As New DDTClienti
        D.CliForFat = Cliente()
        D.Num_Es.Data = New Date(2026, 4, 2)
        D.InizioTrasp = D.Num_Es.Data
        D.Causale = "VE"
        D.Magaz = "01"
        Dim R As New DDTCliente_Riga
        R.SetDefault()
        R.Prodotto.Art = "VM8"
        R.Prodotto.DescrArt = "VITE M8"
        R.Prodotto.Qta.Qta = 3
        D.DDTCliente_Righe.Add(R)
        D.DocumentoStampato = True
        Assert.Equal(0, D.Salva(False, Nothing, Nothing, 0, True))
        Assert.Equal(1, D.Num_Es.Numero)
        Assert.Equal("01", TestDb.Scalar("SELECT TM_PROV FROM MM_TMOV WHERE TM_NUMERO = @p0 AND TM_NUMDOC = 1 AND TM_CAUSALE = 'VE'", D.RifMovMag))
        Assert.Equal(3.0, CDbl(TestDb.Scalar("SELECT MM_QTASCAR FROM MM_MOV WHERE MM_NUMERO = @p0 AND MM_CODART = 'VM8' AND MM_MAGAZ = '01'", D.RifMovMag)))
    End Sub

    <Fact>
    Public Sub StockMovement_LoadRowIsSavedOnTheDestination()
        ' StockMovementWindow (MAGA02): quick-entry row, then Salva with the rows.
        TestDb.Scalar("INSERT INTO TA_CAUSALE (TA_COD, TA_DESCRI, TA_CARICO) VALUES ('CA', 'Carico', 1)")
        Dim M As New MovimentoMagazzino(0, True, Nothing, Nothing, Nothing, Nothing)
        M.DataMov = New Date(2026, 4, 3)
        M.Causale = "CA"
        M.MagazDest = "01"
        Dim R As MovimentiMagazzino_Riga = Nothing
        R.SetDefault()
        R.Art = "VM8"
        R.QtaCar.Qta = 10
        M.MovimentiMagazzino_Righe.Add(R)
        Assert.Equal(0, M.Salva(False, Nothing, Nothing, 0, True))
        Assert.Equal(10.0, CDbl(TestDb.Scalar("SELECT MM_QTACAR FROM MM_MOV WHERE MM_NUMERO = @p0 AND MM_CODART = 'VM8' AND MM_MAGAZ = '01'", M.Numero)))
    End Sub

    <Fact>
    Public Sub CustomerOrder_SavedWithItsRowAndReadBack()
        ' CustomerOrderWindow: Salva with the rows rewritten, then the order reloaded with its rows.
        Dim O As New OrdineClienti(0, True)
        O.CliForFat = Cliente()
        O.Num_Es.Data = New Date(2026, 4, 6)
        O.Magaz = "01"
        Dim R As New OrdiniCliente_Riga
        R.SetDefault()
        R.Prodotto.Art = "VM8"
        R.Prodotto.DescrArt = "VITE M8"
        R.Prodotto.Qta.Qta = 40
        R.Prodotto.Pre.Prezzo = 0.5
        O.OrdiniCliente_Righe.Add(R)
        Assert.Equal(0, O.Salva(False, Nothing, Nothing, 0, True))
        Dim L As New OrdineClienti(O.Numero, True)
        Assert.Equal(O.CliForFat, L.CliForFat)
        Assert.Equal(1, L.OrdiniCliente_Righe.Count)
        Assert.Equal(40.0F, CType(L.OrdiniCliente_Righe(1), OrdiniCliente_Riga).Prodotto.Qta.Qta)
    End Sub

    <Fact>
    Public Sub Accounting_AccountSavedButEntryStopsAtTheLicenceDateCheck()
        ' AccountEditWindow (CONT01) saves an account; AccountingEntryWindow (CONT02) saves the
        ' first-note entry, which without a licence never passes IsValidDateDoc.
        Dim C As New Conti("010100001", Nothing, False, Nothing)
        C.Descr = "Cassa"
        C.Attivita = True
        Assert.Equal(0, C.Salva(False, Nothing, Nothing, "010100001"))
        Assert.Equal("Cassa", New Conti("010100001").Descr)
        Dim M As New MovimentoContabilita(0, True, Nothing, Nothing, Nothing, Nothing, Nothing)
        M.DataReg = New Date(2026, 4, 7)
        Assert.Equal(213, M.Salva(False))
        Assert.Equal(0L, Convert.ToInt64(TestDb.Scalar("SELECT COUNT(*) FROM MC_TMOV")))
    End Sub

    <Fact>
    Public Sub Rental_PriceTakesDayDiscountAndOptionalsThenIsSaved()
        ' RentEditWindow: with automatic pricing, FSave prices the booking (CalcolaPrezzo) and saves.
        TestDb.Scalar("INSERT INTO NO_RENTOBJ (RENTOBJ, DESCRIZIONE, COSTO) VALUES ('A1', 'Auto', 100)")
        TestDb.Scalar("INSERT INTO NO_SCONTOGIORNI (GIORNI, SCONTO) VALUES (3, 10)")
        TestDb.Scalar("INSERT INTO NO_OPTIONAL (OPTIONAL, DESCRIZIONE, COSTO) VALUES ('GPS', 'Navigatore', 5)")
        Dim R As New Rent(0)
        R.Cliente = Cliente()
        R.RentObj = "A1"
        R.DataIn = New Date(2026, 5, 1)
        R.DataOut = New Date(2026, 5, 3)
        R.Optionals = "GPS"
        R.CalcPrezzoAuto = True
        ' Days 1 and 2 at 100, day 3 at 10% off, the optional 5 a day.
        Assert.Equal(305.0, R.CalcolaPrezzo(), 2)
        Assert.Equal(0, R.Salva(False))
        Assert.Equal(305.0, New Rent(R.Numero).Totale, 2)
    End Sub

    <Fact>
    Public Sub BomComponents_SavedPerPieceOnTheArticle()
        ' BomComponentWindow: 7 of a component for 3 pieces is stored as 2.33 a piece.
        For Each Cod In {"KIT", "VM8", "DM8"}
            Dim A As New Maga
            A.Descri = "ART " & Cod
            Assert.Equal(0, A.Salva(True, Nothing, Nothing, Cod, False, False))
        Next
        Dim K As New Maga("KIT", True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        K.DistintaBases.Clear()
        Dim B As New Maga_DistintaBase
        For Each Comp In {"VM8", "DM8"}
            B.Qta = CSng(Arrotonda(7 / 3, 0.01F, False))
            B.CodFiglio = Comp
            B.Descri = New Maga(Comp, True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing).Descri
            K.DistintaBases.Add(B, Nothing, Nothing, Nothing)
        Next
        Assert.Equal(0, K.Salva(True, Nothing, Nothing, "", True, False))
        Dim L As New Maga("KIT", True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        Assert.Equal(2, L.DistintaBases.Count)
        Dim D2 As Maga_DistintaBase = L.DistintaBases(2)
        Assert.Equal("DM8", D2.CodFiglio)
        Assert.Equal("ART DM8", D2.Descri)
        Assert.Equal(2.33F, D2.Qta)
    End Sub

    <Fact>
    Public Sub InvoicePrint_AssignsTheNextNumberOfTheYear()
        ' F_DOCUMENTI's print: an unnumbered invoice is flagged printed and saved, which numbers it.
        Dim F As New FatturaClienti(0, True, Nothing, Nothing, False, Nothing, Nothing, Nothing)
        F.CliForFat = Cliente()
        F.Num_Es.Data = New Date(2026, 4, 8)
        Assert.Equal(0, F.Salva(False, Nothing, Nothing, 0, True, 0, True))
        Assert.Equal(0L, CLng(F.Num_Es.Numero))
        F.DocumentoStampato = True
        F.Salva(True, Nothing, Nothing, 0, False, 0, True)
        Assert.Equal(1L, CLng(New FatturaClienti(F.Numero, False, Nothing, Nothing, False, Nothing, Nothing, Nothing).Num_Es.Numero))
    End Sub

    <Fact>
    Public Sub AddIn_MenuHoldsTheSalesLists()
        ' BaseMenuWpf loads MelviRo.DLL and asks MelviRo.MelviRo for its menu.
        Dim M As New Global.MelviRo.MelviRo
        Dim Codes = M.GetMenu_Wpf(Nothing).Skip(1).Select(Function(C) C.Command).ToArray()
        Assert.Equal({"ORDI11", "ORDI32", "ORDI18", "DDT11", "DDT21", "DDT06", "DDT43", "CONT11", "CONT12", "MAGA12", "RENT31"}, Codes)
    End Sub

End Class
