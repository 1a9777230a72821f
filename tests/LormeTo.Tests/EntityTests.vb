''' <summary>The part's jobs on MariaDB, through the entities' own methods, without a premium licence.</summary>
<Collection("erp_lormeto")>
Public Class EntityTests

    ''' <summary>
    ''' The constructor runs before every test, so each one starts from the database state
    ''' NewDatabase leaves.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub Customer_IsSavedAndReadBack()
        Dim A As New Anag
        A.DatiAnag.RagSoc = "ROSSI SRL"
        A.DatiAnag.Com = "MILANO"
        A.PartitaIva = "01234567897"
        A.Cliente = True
        ' Salva(True) returns 0 on success and fills Codice with the code it assigned, which the
        ' read below relies on.
        Assert.Equal(0, A.Salva(True))
        ' Building Anag with a code reads the record back from the table, and Exist tells whether
        ' it was found.
        Dim B As New Anag(A.Codice)
        Assert.True(B.Exist)
        Assert.Equal("ROSSI SRL", B.DatiAnag.RagSoc)
        Assert.Equal("01234567897", B.PartitaIva)
        ' the reader the documents use, on a customer whose postcode is blank (as imports leave it)
        TestDb.Scalar("UPDATE AN_ANAG SET AN_CAP = '' WHERE AN_COD = @p0", A.Codice)
        ' AnagRead is a reader separate from Anag; the test expects a blank postcode not to stop
        ' it from returning the VAT number.
        Assert.Equal("01234567897", New AnagRead(A.Codice).PartitaIva)
    End Sub

    <Fact>
    Public Sub Customer_OtherPrivacyConsent_IsReadBack()
        Dim A As New Anag
        A.DatiAnag.RagSoc = "ROSSI SRL"
        A.Cliente = True
        A.Privacy_Altro = True
        Assert.Equal(0, A.Salva(True))
        ' The flag is read back through a fresh Anag, so it must have been both written by the
        ' save and read by the constructor.
        Assert.True(New Anag(A.Codice).Privacy_Altro)
    End Sub

    <Fact>
    Public Sub FixedAsset_FirstYearDepreciationIsHalved()
        Dim C As New Cespite
        C.AnnoIns = 2024
        C.Importo_Acq = 10000
        C.Categoria_PercAO = 20
        C.Categoria_PercAA = 15
        ' 2024 is both the year of entry and the year of the date, so the first-year rule applies:
        ' 10000 × 20% = 2000 halved gives 1000, and 10000 × 15% = 1500 halved gives 750.
        Dim R As Cespite_CalcolaAmmortamento = C.CalcolaAmmortamento(New Date(2024, 12, 31))
        Assert.Equal(1000.0, R.ValAO)
        Assert.Equal(750.0, R.ValAA)
        ' From the fourth year the accelerated part is gone.
        Assert.Equal(0.0, C.CalcolaAmmortamento(New Date(2027, 12, 31)).ValAA)
    End Sub

    <Fact>
    Public Sub PremiumOnly_MultiLineDeliveryNoteIsRefused()
        ' This confirms that no licence is in force at the start, so the save below meets the
        ' limits of the version without one.
        Assert.False(GeaPRM.IsPremiumVersion(False, False, "test"))
        Dim D As New DDTClienti
        For i As Integer = 1 To 2
            Dim R As New DDTCliente_Riga
            R.SetDefault()
            R.Prodotto.DescrArt = "Riga " & i
            D.DDTCliente_Righe.Add(R)
        Next
        ' The save must refuse the two-line note with result 213, and nothing may reach
        ' BO_TESTATA.
        Assert.Equal(213, D.Salva(True))
        Assert.Equal(0L, Convert.ToInt64(TestDb.Scalar("SELECT COUNT(*) FROM BO_TESTATA")))
    End Sub

    <Fact>
    Public Sub Article_WithPrices_IsSavedAndReadBack()
        Dim M As New Maga
        M.Descri = "VITE M8"
        M.Forn = "F01"
        M.PrezzoVendita.Prezzo = 12.5
        M.PrezzoAcquisto.Prezzo = 8
        ' The article code VM8 is given to the save, and the record is read back below with the
        ' same last two flags.
        Assert.Equal(0, M.Salva(True, Nothing, Nothing, "VM8", False, True))
        Dim R As New Maga("VM8", False, True)
        Assert.True(R.Exist)
        Assert.Equal("VITE M8", R.Descri)
        ' 12.5 and 8 are exact in binary floating point, so exact equality is a fair test of the
        ' round trip.
        Assert.Equal(12.5, R.PrezzoVendita.Prezzo)
        Assert.Equal(8.0, R.PrezzoAcquisto.Prezzo)
    End Sub

    <Fact>
    Public Sub Invoice_TwoRatesGiveTotalsVatAndInstalments()
        Dim P As New Pagamento
        P.Descrizione = "30-60 GG"
        P.GGScad(1) = 30
        P.GGScad(2) = 60
        ' The payment term is saved under code P36 with instalments at 30 and 60 days, and the
        ' invoice below refers to it by that code.
        Assert.Equal(0, P.Salva(True, Nothing, Nothing, "P36"))
        Dim F As New FatturaClienti
        F.Pagam = "P36"
        F.Num_Es.Data = New Date(2026, 1, 15)
        ' The rows are 2 × 50 at 22% and 1 × 100 at 10%.
        F.FattureCliente_Righe.Add(Riga(2, 50, 22))
        F.FattureCliente_Righe.Add(Riga(1, 100, 10))
        F.Valorizza()
        ' Taxable 100 + 100 gives 200, VAT 22 + 10 gives 32, and the total to pay is 232.
        Assert.Equal(200.0, F.GetTotImpon())
        Assert.Equal(32.0, F.GetTotImpos())
        Assert.Equal(232.0, F.GetTotDaPagare())
        ' One VAT summary is expected for each rate, so two.
        Assert.Equal(2, F.GetColl_Valorizza_IVA().Count)
        Assert.Equal(2, F.CollScadenze.Count)
        Dim S1 As Scadenze = F.CollScadenze(1)
        Dim S2 As Scadenze = F.CollScadenze(2)
        ' The instalments share the whole amount to pay including VAT, so they add up to 232.
        Assert.Equal(232.0, S1.ImpRata + S2.ImpRata)
        ' The expected dates, 15 February and 15 March, are one and two calendar months after 15
        ' January; plain counts of 30 and 60 days would give 14 February and 16 March.
        Assert.Equal(New Date(2026, 2, 15), S1.DataScad)
        Assert.Equal(New Date(2026, 3, 15), S2.DataScad)
    End Sub

    ''' <summary>
    ''' Builds an invoice row from a quantity, a price and a VAT rate, with the rate in its
    ''' description, which the PDF test below searches for.
    ''' </summary>
    Private Function Riga(ByVal Qta As Single, ByVal Prezzo As Double, ByVal PercIVA As Single) As FattureCliente_Riga
        Dim R As New FattureCliente_Riga
        R.SetDefault()
        R.Prodotto.DescrArt = "Riga IVA " & PercIVA
        R.Prodotto.Qta.Qta = Qta
        R.Prodotto.Pre.Prezzo = Prezzo
        R.Prodotto.Iva.PercIVA = PercIVA
        Return R
    End Function

    <Fact>
    Public Sub DeliveryNote_InvoicingStopsAtTheLicenceDateCheck()
        ' An invoice made from a delivery note refers to it, so its date must pass IsValidDateDoc,
        ' which without a licence it never does: the invoice is rolled back and the note stays open.
        Dim A As New Anag
        A.DatiAnag.RagSoc = "BIANCHI SPA"
        A.Cliente = True
        Assert.Equal(0, A.Salva(True))
        Dim D As New DDTClienti
        D.CliForFat = A.Codice
        D.Num_Es.Data = New Date(2026, 3, 2)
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
        ' Here the invoicing call returns "ERROR", and True as the last argument is the
        ' transaction case of the comment above.
        Assert.Equal("ERROR", D.GeneraFattureDaDDT_Veloce_CreaNewFatt(Elenco, "", New Date(2026, 3, 31), System.IO.Path.GetTempFileName(), True))
        ' No invoice header may remain after the rollback.
        Assert.Equal(0L, Convert.ToInt64(TestDb.Scalar("SELECT COUNT(*) FROM FA_TFAT")))
        ' The note is read anew from the table, so Fatturata shows what was actually stored.
        Assert.False(New DDTClienti(D.Numero).Fatturata)
    End Sub

    <Fact>
    Public Sub DeliveryNote_InvoicingWithoutTransaction_FailedInvoiceLeavesTheNoteOpen()
        ' As above, without a transaction: the invoice is not saved, so the note must stay to bill
        Dim A As New Anag
        A.DatiAnag.RagSoc = "BIANCHI SPA"
        A.Cliente = True
        Assert.Equal(0, A.Salva(True))
        Dim D As New DDTClienti
        D.CliForFat = A.Codice
        D.Num_Es.Data = New Date(2026, 3, 2)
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
        ' False is the case without a transaction; only the note's state is checked here, which
        ' must still be open.
        Assert.Equal("ERROR", D.GeneraFattureDaDDT_Veloce_CreaNewFatt(Elenco, "", New Date(2026, 3, 31), System.IO.Path.GetTempFileName(), False))
        Assert.False(New DDTClienti(D.Numero).Fatturata)
    End Sub

    <Fact>
    Public Sub StockMovement_LinesAreSaved()
        ' The causal code CA only loads (TA_SCARICO 0).
        TestDb.Scalar("INSERT INTO TA_CAUSALE (TA_COD, TA_DESCRI, TA_CARICO, TA_SCARICO) VALUES ('CA', 'Carico', 1, 0)")
        Dim M As New MovimentoMagazzino
        M.Causale = "CA"
        M.DataMov = New Date(2026, 2, 10)
        ' A load goes to the destination warehouse, so M1 is what the saved line must hold in
        ' MM_MAGAZ.
        M.MagazDest = "M1"
        Dim R As New MovimentiMagazzino_Riga
        R.SetDefault()
        R.Art = "VM8"
        R.QtaCar.Qta = 5
        R.CostoUnitario = 2.5
        M.MovimentiMagazzino_Righe.Add(R)
        Assert.Equal(0, M.Salva(True, Nothing, Nothing, 0, True))
        Assert.Equal(5.0, Convert.ToDouble(TestDb.Scalar("SELECT MM_QTACAR FROM MM_MOV WHERE MM_NUMERO = @p0 AND MM_MAGAZ = 'M1' AND MM_CODART = 'VM8'", M.Numero)))
        ' The date read back must equal midnight of 10 February, so the saved movement date
        ' carries no time of day.
        Assert.Equal(New Date(2026, 2, 10), Convert.ToDateTime(TestDb.Scalar("SELECT MM_DATAMOV FROM MM_MOV WHERE MM_NUMERO = @p0", M.Numero)))
    End Sub

    <Fact>
    Public Sub Collections_FromCsv_CloseTheMatchingInstalment()
        ' There is one open instalment: invoice 15 of 10 January 2026, 122 due on 28 February.
        TestDb.Scalar("INSERT INTO SC_SCADENZIARIO (SC_TIPO, SC_CLIFOR, SC_DATASCAD, SC_TIPODOC, SC_NUMDOC, SC_DATADOC, SC_IMPORTO) VALUES ('0', 'C01', '2026-02-28', 'F', 15, '2026-01-10', 122)")
        Dim Csv As String = System.IO.Path.GetTempFileName()
        ' Rows are matched on invoice date and number (the third and fourth columns); the first
        ' data row fits invoice 15, while the second names invoice 99, which has no instalment.
        System.IO.File.WriteAllLines(Csv, {"A;B;Data Fattura;Numero;Data Incasso;Importo;Descrizione",
                                           "x;y;10/01/2026;15;03/03/2026;122,00;Bonifico",
                                           "x;y;10/01/2026;99;03/03/2026;50,00;Bonifico"})
        ' The result is the count of instalments closed: 1, because the unmatched row does not
        ' count.
        Assert.Equal(1, New Scadenzario().ImportaDaCSV_ChiudiScadAttive(Csv, Nothing, ""))
        Assert.Equal(122.0, Convert.ToDouble(TestDb.Scalar("SELECT SC_IMPPAGATO FROM SC_SCADENZIARIO WHERE SC_NUMDOC = 15 AND SC_PAGATO = 1")))
        ' The payment date comes from the Data Incasso column, 03/03/2026 read as day/month.
        Assert.Equal(New Date(2026, 3, 3), Convert.ToDateTime(TestDb.Scalar("SELECT SC_DATAEFFPAG FROM SC_SCADENZIARIO WHERE SC_NUMDOC = 15")))
    End Sub

    <Fact>
    Public Sub PaymentAsAgreed_InstalmentsFromTheText_LastTakesWhatIsLeft()
        ' One instalment is given on each line as date;amount, and the second line has no amount;
        ' out of 250, the first takes 100.
        Dim C As Collection = Gea.GeneraCollectionScadenze("CC", "28/02/2026;100" & vbCrLf & "31/03/2026;" & vbCrLf, 250, New Date(2026, 1, 31), "")
        Assert.Equal(2, C.Count)
        Assert.Equal(New Date(2026, 3, 31), CType(C(2), Scadenze).DataScad)
        ' The last instalment takes what is left: 250 − 100 = 150.
        Assert.Equal(150.0, CType(C(2), Scadenze).ImpRata)
    End Sub

    <Fact>
    Public Sub Packaging_IsSavedAndReadBack()
        Dim I As New ImballoTab("PAL")
        I.COSTOXTONN = 12.5
        I.CodArt = "PALLET"
        ' Salva(True) returns 0 on success, and the record is read back below under the same code
        ' PAL.
        Assert.Equal(0, I.Salva(True))
        Dim R As New ImballoTab("PAL")
        Assert.True(R.Exist)
        Assert.Equal(12.5, R.COSTOXTONN)
        Assert.Equal("PALLET", R.CodArt)
    End Sub

    <Fact>
    Public Sub UserProfile_WithItsWindowRights_IsSavedAndReadBack()
        Dim P As New ProfiliUtente("MAGAZZ")
        P.VISUAPREZZI = False
        Dim R As New ProfiliUtente_Riga
        R.AN_FORMNAME = "MAGA11" : R.AN_LETTURA = True
        P.ProfiliUtente_Rigas.Add(R)
        ' The profile is saved with one window right: read access to MAGA11.
        Assert.Equal(0, P.Salva(True, Nothing, Nothing, "", True))
        ' The second argument True is the read that the test expects to load the profile's window
        ' rows too.
        Dim L As New ProfiliUtente("MAGAZZ", True)
        Assert.False(L.VISUAPREZZI)
        Assert.Equal(1, L.ProfiliUtente_Rigas.Count)
        ' The rows are 1-based, so index 1 is the only one saved.
        Assert.Equal("MAGA11", CType(L.ProfiliUtente_Rigas(1), ProfiliUtente_Riga).AN_FORMNAME)
        Assert.True(CType(L.ProfiliUtente_Rigas(1), ProfiliUtente_Riga).AN_LETTURA)
    End Sub

    <Fact>
    Public Sub ArticleStatistics_PurchasesFromTheSupplier()
        ' As the article statistics window asks them: bought of article VM8 from supplier F01 in the last year
        TestDb.Scalar("INSERT INTO FF_TFAT (TF_NUMERO, TF_FORN, TF_DATAFAT) VALUES (1, 'F01', @p0), (2, 'F02', @p0)", Today)
        ' VM8 was bought as 4 at 2.50 (amount 10) from F01 and 1 at 3 from F02; only F01's row may
        ' count.
        TestDb.Scalar("INSERT INTO FF_DFAT (DF_NUMERO, DF_PROGR, DF_ART, DF_QTA, DF_PREZZO, DF_IMPORTORIGA_INEURO) VALUES (1, 1, 'VM8', 4, 2.5, 10), (2, 1, 'VM8', 1, 3, 3)")
        ' The results are not returned; they are left in the Gea fields read below.
        Gea.Statistiche_VendAcq("A", "UA", "VM8", "F01", Date.MinValue, Date.MinValue)
        ' The quantity total is a Single, hence 4.0F.
        Assert.Equal(4.0F, Gea.Statistiche_VendAcq_TotQta)
        Assert.Equal(10.0, Gea.Statistiche_VendAcq_TotImpo)
    End Sub

    <Fact>
    Public Sub DailyReceipts_TheRegistrationFindsTheStoredReceipts()
        ' FATT22: receipts (an invoice type flagged as takings, stored as 1) of 2 and 3 March give one
        ' takings number a day (the entries themselves are refused without a licence)
        TestDb.Scalar("INSERT INTO TA_TIPOFATTURA (TA_COD, TA_DESCRI, TA_CORRISPETTIVI) VALUES ('RF', 'Ricevuta fiscale', 1)")
        ' There are two receipts, one on 2 March and one on 3 March, each with a 22% row.
        TestDb.Scalar("INSERT INTO FA_TFAT (TF_NUMERO, TF_TIPO, TF_NUMERO_ES, TF_DATAFAT_ES) VALUES (1, 'RF', 1, '2026-03-02'), (2, 'RF', 2, '2026-03-03')")
        TestDb.Scalar("INSERT INTO FA_DFAT (DF_NUMERO, DF_PROGR, DF_QTA, DF_PREZZO, DF_PERCIVA) VALUES (1, 1, 1, 50, 22), (2, 1, 2, 10, 22)")
        Dim F As New FatturaClienti
        F.RegistraCorrispettivi(New Date(2026, 3, 1), New Date(2026, 3, 31))
        ' The ZC progressive for 2026 must read "2", one takings number for each of the two days.
        Assert.Equal("2", Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRGEST", "ZC", 2026))
    End Sub

    <Fact>
    Public Sub Customer_ContactSentToTheCalendarAtItsTime()
        ' "Inserisci su calendario" of a customer to call at 15:00 (as a web project, so no address is asked)
        Dim A As New Anag
        A.DatiAnag.RagSoc = "ROSSI SRL"
        ' The contact is due on 10 March 2026 at 15:00 local time.
        A.ContattareIl = New Date(2026, 3, 10, 15, 0, 0)
        ' A fresh folder for each run makes sure that the ICS file read below was written by this
        ' test.
        ClsB_Base.Global.APPLICATION_DBPATH = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        ClsB_Base.Global.APPLICATION_ISWEBPROJECT = True
        Try
            Try
                A.InserisciSuCalendario()   ' the first reach of GlobalF35 (it holds a WPF window) fails once here
            Catch ex As TypeLoadException
            End Try
            ' This second call does the work; the outer Finally puts the web-project flag back
            ' even if it throws.
            A.InserisciSuCalendario()
        Finally
            ClsB_Base.Global.APPLICATION_ISWEBPROJECT = False
        End Try
        ' The calendar file is written under Export in the data folder set above.
        Dim Ics As String = System.IO.File.ReadAllText(System.IO.Path.Combine(ClsB_Base.Global.APPLICATION_DBPATH, "Export", "EVENTI_CLASSNET.ICS"))
        ' The start is kept as local time with the Europe/Rome zone id and is not turned into UTC.
        Assert.Contains("DTSTART;TZID=Europe/Rome:20260310T150000", Ics)
    End Sub

    <Fact>
    Public Sub ReceivedEInvoice_IsStoredUnderItsNumber()
        ' FORN11 "Importa fattura elettronica" of a supplier's invoice A123/26, behind the licence check
        ' (set in this test only)
        Dim Xml As String = System.IO.Path.GetTempFileName()
        ' The e-invoice is minimal: supplier VERDI SRL with its VAT number and address, invoice
        ' A123/26 of 2 March 2026, and one 22% summary of 100.
        System.IO.File.WriteAllText(Xml, "<p:FatturaElettronica xmlns:p=""http://ivaservizi.agenziaentrate.gov.it/docs/xsd/fatture/v1.2""><FatturaElettronicaHeader>" &
            "<CedentePrestatore><DatiAnagrafici><IdFiscaleIVA><IdPaese>IT</IdPaese><IdCodice>01234567897</IdCodice></IdFiscaleIVA><Anagrafica><Denominazione>VERDI SRL</Denominazione></Anagrafica></DatiAnagrafici>" &
            "<Sede><Indirizzo>Via Roma 1</Indirizzo><CAP>20100</CAP><Comune>MILANO</Comune><Provincia>MI</Provincia></Sede></CedentePrestatore></FatturaElettronicaHeader>" &
            "<FatturaElettronicaBody><DatiGenerali><DatiGeneraliDocumento><TipoDocumento>TD01</TipoDocumento><Divisa>EUR</Divisa><Data>2026-03-02</Data><Numero>A123/26</Numero></DatiGeneraliDocumento></DatiGenerali>" &
            "<DatiBeniServizi><DatiRiepilogo><AliquotaIVA>22.00</AliquotaIVA><ImponibileImporto>100.00</ImponibileImporto><Imposta>22.00</Imposta></DatiRiepilogo></DatiBeniServizi></FatturaElettronicaBody></p:FatturaElettronica>")
        ' The licence values are set by hand here, and the Finally below resets them to empty and
        ' Date.MinValue.
        GeaPRM.PRM_Verificato = True : ClsB_Base.Global.APPLICATION_FUNZIONI_PREMIUM = "ALL" : GeaPRM.PRM_DataValidita = New Date(2099, 12, 31)
        Try
            ' The import must return exactly one document.
            Assert.Equal(1, New Documenti().Importa_EFATT_DaXML(Xml, New Date(2026, 3, 5)).Count)
        Finally
            GeaPRM.PRM_Verificato = False : ClsB_Base.Global.APPLICATION_FUNZIONI_PREMIUM = "" : GeaPRM.PRM_DataValidita = Date.MinValue
        End Try
        ' The number "A123/26" must be stored split: series "A" in TF_TIPO_ES and 123 in
        ' TF_NUMERO_ES.
        Assert.Equal("A", TestDb.Scalar("SELECT TF_TIPO_ES FROM FF_TFAT"))
        Assert.Equal(123L, Convert.ToInt64(TestDb.Scalar("SELECT TF_NUMERO_ES FROM FF_TFAT")))
    End Sub

    <Fact>
    Public Sub ProductionLot_New_IsSavedUnderItsArticleAndLot()
        ' The lot is built from warehouse, article, an empty third part and lot code; Exist is
        ' False because nothing is stored yet.
        Dim L As New LottiProduzione("MAG01", "P1", "", "L1")
        Assert.False(L.Exist)
        Assert.Equal(0, L.Salva(True))
        ' The stored lot id joins the four parts with "/", and the empty third part gives the
        ' "//".
        Assert.Equal("P1", TestDb.Scalar("SELECT MA_COD FROM MA_LOTTI_VENDITA_T WHERE MA_IDLOTTO = 'MAG01/P1//L1' AND MA_LOTTO = 'L1'"))
    End Sub

    <Fact>
    Public Sub OrderAndInvoice_PrintedToPdf_HoldCustomerRowsAndTotal()
        ' The documents' print on their default layouts, to PDF: header, totals and the rows in their columns
        Dim A As New Anag
        A.DatiAnag.RagSoc = "ROSSI SRL"
        A.Cliente = True
        Assert.Equal(0, A.Salva(True))
        Dim Pdf As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "lormeto_ordine.pdf")
        Dim O As New OrdineClienti
        O.CambioCliForFat(A.Codice)
        Dim R As New OrdiniCliente_Riga
        R.SetDefault()
        ' 2 × 10 = 20 plus 22% VAT of 4.40 gives 24.40, printed in Italian format as "24,40".
        R.Prodotto.Art = "VM8" : R.Prodotto.DescrArt = "VITE M8" : R.Prodotto.Qta.Qta = 2 : R.Prodotto.Pre.Prezzo = 10 : R.Prodotto.Iva.PercIVA = 22
        O.OrdiniCliente_Righe.Add(R)
        O.SetPrinterOffice(New PrinterDoc With {.ViewFile = False, .FileName_PDF = Pdf}, False, Pdf)
        O.Stampa()
        ' The text is taken from the raw page content, so the checks only hold where the print
        ' writes the text as plain strings.
        Dim T As String = TestoPdf(Pdf)
        Assert.Contains("ROSSI SRL", T)
        ' The column spacing is part of the match, so the code and the description must land in
        ' their columns.
        Assert.Contains("VM8                VITE M8", T)
        Assert.Contains("24,40", T)
        Assert.DoesNotContain("?", T)
        Dim F As New FatturaClienti
        F.CambioCliForFat(A.Codice)
        F.FattureCliente_Righe.Add(Riga(2, 10, 22))
        F.SetPrinterOffice(New PrinterDoc With {.ViewFile = False, .FileName_PDF = Pdf}, False, Pdf)
        ' The invoice is printed to the same path, and the file is read again after this print
        ' overwrites it.
        F.Stampa("", True)
        T = TestoPdf(Pdf)
        Assert.Contains("ROSSI SRL", T)
        Assert.Contains("Riga IVA 22", T)
        Assert.Contains("24,40", T)
        Assert.DoesNotContain("?", T)
    End Sub

    <Fact>
    Public Sub Order_DocumentFromWordTemplate_HasItsFieldsReplaced()
        ' "Documento su File MS Word (da modello)": the copy of the template is saved with the order's values
        Dim Dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "lormeto_docx")
        ' The copy of the template is written under Archivio\DOCUMENTI in this folder, which is
        ' where it is opened below.
        APPLICATION_DBPATH = Dir
        ' TrimEnd removes only trailing forward slashes from the base directory.
        APPLICATION_PATH = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
        Dim Modello As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "lormeto_ordine.docx")
        Using D = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Create(Modello, DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
            ' The template holds one field, #TO_VSRIF#, which must be replaced with the order's
            ' VsRif.
            D.AddMainDocumentPart().Document = New W.Document(New W.Body(New W.Paragraph(New W.Run(New W.Text("Vs.Rif. #TO_VSRIF#")))))
        End Using
        Dim O As New OrdineClienti
        O.VsRif = "ORD-77"
        Try
            O.GeneraFileDoc(Modello)
        Finally
            ' Both paths are emptied in Finally, so later tests do not write into these folders.
            APPLICATION_DBPATH = "" : APPLICATION_PATH = ""
        End Try
        ' The file name is the document's GED name with ".PDF" changed to ".DOCX"; Replace is
        ' case-sensitive, so only an upper-case extension is changed.
        Using D = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(System.IO.Path.Combine(Dir, "Archivio", "DOCUMENTI", O.GetGEDNomeFile().Replace(".PDF", ".DOCX")), False)
            Assert.Equal("Vs.Rif. ORD-77", D.MainDocumentPart.Document.Body.InnerText)
        End Using
    End Sub

    <Fact>
    Public Sub OrderLine_OfAnArticleWithBillOfMaterials_ExplodesIntoItsComponents()
        TestDb.Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI) VALUES ('KIT', 'KIT VITI'), ('V1', 'VITE'), ('D1', 'DADO')")
        ' The bill of KIT is 2 of V1 and 4 of D1 for each kit.
        TestDb.Scalar("INSERT INTO MA_DISTINTA (MA_COD, MA_PROGR, MA_CODFIGLIO, MA_QTA) VALUES ('KIT', 1, 'V1', 2), ('KIT', 2, 'D1', 4)")
        Dim O As New OrdineClienti
        Dim R As New OrdiniCliente_Riga
        R.SetDefault()
        R.Prodotto.Art = "KIT" : R.Prodotto.Qta.Qta = 3
        O.OrdiniCliente_Righe.Add(R)
        ' The list names the articles whose bills are exploded, here only KIT.
        O.EsplodiDistintaBase(New ArrayList From {"KIT"})
        ' The KIT row is replaced by its two component rows and is not kept.
        Assert.Equal(2, O.OrdiniCliente_Righe.Count)
        Dim C1 As OrdiniCliente_Riga = O.OrdiniCliente_Righe(1)
        Dim C2 As OrdiniCliente_Riga = O.OrdiniCliente_Righe(2)
        Assert.Equal("V1", C1.Prodotto.Art)
        ' 3 kits × 2 gives 6 of V1, and 3 × 4 gives 12 of D1 below.
        Assert.Equal(6.0F, C1.Prodotto.Qta.Qta)
        Assert.Equal("D1", C2.Prodotto.Art)
        Assert.Equal(12.0F, C2.Prodotto.Qta.Qta)
    End Sub

    <Fact>
    Public Sub CustomerList_LabelsForTwoCustomers()
        ' ANAG11 passes each selected code as "code;" (codes shorter than the field's five characters)
        Dim Lista As New Collection
        For Each Nome As String In {"ROSSI SRL", "BIANCHI SPA"}
            Dim A As New Anag
            A.DatiAnag.RagSoc = Nome
            A.Cliente = True
            ' Each customer is saved under the first letter of its name, R and B, and the list
            ' gets "R;" and "B;".
            Assert.Equal(0, A.Salva(True, Nothing, Nothing, Left(Nome, 1)))
            Lista.Add(Left(Nome, 1) & ";")
        Next
        Dim Pdf As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "lormeto_etichette.pdf")
        ' Call is needed because a Visual Basic statement cannot begin with New.
        Call New Anag().StampaEtichette("S", Lista, True, Pdf, False)
        Dim T As String = TestoPdf(Pdf)
        Assert.Contains("ROSSI SRL", T)
        Assert.Contains("BIANCHI SPA", T)
    End Sub

    <Fact>
    Public Sub ArticleLabel_OfTheOpenArticle_PriceMinusOneTakesItsSalePrice()
        ' MAGA11 "Etichette" passes "code;-1;0;": -1 asks for the article's own sale price, here on the article already loaded
        Dim M As New Maga
        M.Descri = "VITE M8"
        M.PrezzoVendita.Prezzo = 12.5
        Assert.Equal(0, M.Salva(True, Nothing, Nothing, "VM8", False, True))
        Dim Pdf As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "lormeto_etichetta_articolo.pdf")
        Call New Maga("VM8").StampaEtichette("S", New Collection From {"VM8;-1;1;"}, True, Pdf, False)
        ' The price of 12.5 must appear printed in Italian format as "12,50".
        Assert.Contains("12,50", TestoPdf(Pdf))
    End Sub

    <Fact>
    Public Sub CommissionStatement_PrintedToPdf_ShowsItsRowValues()
        ' FATT13 "Stampa" of an agent's settlement with one invoice line
        TestDb.Scalar("INSERT INTO FA_TPROVV (TF_NUMERO, TF_AGENTE) VALUES (1, 'A1')")
        ' 2 × 600 gives 1200, printed in Italian format as "1.200,00".
        TestDb.Scalar("INSERT INTO FA_DPROVV (DF_NUMERO, DF_PROGR, DF_ART, DF_DESCRART, DF_QTA, DF_PREZZO, DF_IMPPROVVAG) VALUES (1, 1, 'ART1', 'VITE M8', 2, 600, 60)")
        Dim Pdf As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "lormeto_provvigioni.pdf")
        Dim P As New Provvigioni(1, True)
        P.SetPrinterOffice(New PrinterDoc With {.ViewFile = False, .FileName_PDF = Pdf}, False, Pdf)
        P.Stampa()
        Dim T As String = TestoPdf(Pdf)
        Assert.Contains("ART1", T)
        Assert.Contains("VITE M8", T)
        Assert.Contains("1.200,00", T)
        Assert.DoesNotContain("?DETAIL", T)
    End Sub

    <Fact>
    Public Sub PrintLayoutRow_IsSavedAndReadBack()
        ' TABE09DT: a field of a print layout, its LINES written by INSERT and then by UPDATE
        Dim S As New TabellaStampe
        S.LINES = 3
        ' The first save inserts the field, so it is given the layout's class, layout name and
        ' field.
        Assert.Equal(0, S.Salva(True, Nothing, Nothing, "LormeTo.OrdineClienti", "Base", "OR_TESTATA.TO_NOTE"))
        S = New TabellaStampe("LormeTo.OrdineClienti", "Base", "OR_TESTATA.TO_NOTE")
        Assert.Equal(3, S.LINES)
        S.LINES = 4
        ' This second save updates the loaded record, so Salva(True) is given no keys.
        Assert.Equal(0, S.Salva(True))
        Assert.Equal(4, New TabellaStampe("LormeTo.OrdineClienti", "Base", "OR_TESTATA.TO_NOTE").LINES)
    End Sub

    ''' <summary>
    ''' Decodes the raw content stream of each page as ISO-8859-1, one character per byte, so
    ''' searches find only text that the PDF writes as plain single-byte strings. Pages are numbered
    ''' from 1.
    ''' </summary>
    Private Function TestoPdf(ByVal File As String) As String
        Dim R As New iTextSharp.text.pdf.PdfReader(File)
        Dim T As String = ""
        For P As Integer = 1 To R.NumberOfPages
            T &= System.Text.Encoding.GetEncoding("ISO-8859-1").GetString(R.GetPageContent(P))
        Next
        ' Closing the reader releases the file, so the next print can overwrite the same path.
        R.Close()
        Return T
    End Function

End Class
