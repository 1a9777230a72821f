''' <summary>
''' One test per job of the accounting module, through the classes its windows call, on data the
''' test writes into erp_selnomex.
''' </summary>
<Collection("erp_selnomex")>
Public Class JobTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, so erp_selnomex is rebuilt before every one. The
    ''' Collection attribute keeps other classes using this database from running alongside.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub Balance_ExtractsAccountTotalsFromJournalEntries()
        ' CONT14 / CONT51: two entries cash (debit) against revenue (credit)
        DueIncassi()

        ' The code range "" to "zzzzzzzzz" takes in every account; the period is the whole of
        ' 2025.
        Dim Bil As New Global.SelnoMex.BilancioChiusure
        Assert.Equal(0, Bil.EstrazioneBilancio("", "zzzzzzzzz", New Date(2025, 1, 1), New Date(2025, 12, 31)))

        ' Worked: the cash debits 100 + 50.5 = 150.5 with no credits. Revenue mirrors it on the
        ' credit side. Both are compared to 2 decimals.
        Assert.Equal(150.5, CDbl(TestDb.Exec("SELECT BI_IMPDARE - BI_IMPAVERE FROM MC_BILANCIO WHERE BI_CODPC = '010100001'")), 2)
        Assert.Equal(150.5, CDbl(TestDb.Exec("SELECT BI_IMPAVERE - BI_IMPDARE FROM MC_BILANCIO WHERE BI_CODPC = '500100001'")), 2)
    End Sub

    <Fact>
    Public Sub CeeStatement_TakesTheLinkOfTheAccountOrElseOfItsMastro_AndIsExported()
        ' The CEE statement of the balance: cash linked on itself, revenue only through its mastro 50
        DueIncassi()
        ' Cash is linked to ACIV3 on its own debit column. Revenue 500100001 gets no link of its
        ' own; its mastro "50" carries EA1 on the credit column.
        TestDb.Exec("UPDATE PC_PIANOCONTI SET PC_CODCEE_D = 'ACIV3' WHERE PC_COD = '010100001'")
        TestDb.Exec("INSERT INTO PC_PIANOCONTI (PC_COD, PC_DESCR, PC_CODCEE_A) VALUES ('50', 'Ricavi', 'EA1')")
        ' Both statement codes must exist in PC_PIANOCEE for the extraction to use them.
        TestDb.Exec("INSERT INTO PC_PIANOCEE (PC_CODCEE, PC_DESCR) VALUES ('ACIV3', 'Disponibilita liquide'), ('EA1', 'Ricavi delle vendite')")
        Dim Bil As New Global.SelnoMex.BilancioChiusure
        Assert.Equal(0, Bil.EstrazioneBilancio("", "zzzzzzzzz", New Date(2025, 1, 1), New Date(2025, 12, 31)))

        ' Worked: the whole 150.5 of each account lands on its statement item: cash on the debit
        ' of ACIV3, and revenue, through mastro 50, on the credit of EA1.
        Assert.Equal(150.5, CDbl(TestDb.Exec("SELECT BI_IMPDARE FROM MC_BILANCIO_CEE WHERE BI_ANNO = 2025 AND BI_CODCEE = 'ACIV3'")), 2)
        Assert.Equal(150.5, CDbl(TestDb.Exec("SELECT BI_IMPAVERE FROM MC_BILANCIO_CEE WHERE BI_ANNO = 2025 AND BI_CODCEE = 'EA1'")), 2)

        ' CONT14 "Esporta Bilancio CEE in formato CSV e XBRL": the CSV of the items; the XBRL file only
        ' with a licence valid at the year's end
        Dim Dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "erp_selnomex_xbrl")
        ' The folder is emptied so the checks for .xbrl files below see only what this test
        ' writes.
        If System.IO.Directory.Exists(Dir) Then System.IO.Directory.Delete(Dir, True)
        System.IO.Directory.CreateDirectory(Dir)
        Bil.EstraiBilancioCEE_Estrai_Stampa("X", New Date(2025, 1, 1), New Date(2025, 12, 31), False, False, System.IO.Path.Combine(Dir, "bil_2025.csv"))
        Dim Csv As String = System.IO.File.ReadAllText(System.IO.Path.Combine(Dir, "bil_2025.csv"))
        ' The amount is formatted with N2 in the thread's current culture, so the expected text
        ' follows the culture the test database sets. The (?m) flag lets ^ match at the start of
        ' any CSV line.
        Assert.Matches("(?m)^ACIV3;.*;" & 150.5.ToString("N2") & ";", Csv)
        Assert.Matches("(?m)^EA1;.*;" & 150.5.ToString("N2") & ";", Csv)
        ' Without a licence, only the CSV is written.
        Assert.Empty(System.IO.Directory.GetFiles(Dir, "*.xbrl"))
        ' With one (in this test only) the XBRL file is written, its amounts with a decimal point
        GeaPRM.PRM_Verificato = True : APPLICATION_FUNZIONI_PREMIUM = "ALL" : GeaPRM.PRM_DataValidita = New Date(2099, 12, 31)
        Try
            Bil.EstraiBilancioCEE_Estrai_Stampa("X", New Date(2025, 1, 1), New Date(2025, 12, 31), False, False, System.IO.Path.Combine(Dir, "bil_2025.csv"))
        Finally
            GeaPRM.PRM_Verificato = False : APPLICATION_FUNZIONI_PREMIUM = "" : GeaPRM.PRM_DataValidita = Date.MinValue
        End Try
        ' The XBRL amount uses a decimal point and carries decimals="2", unlike the CSV above.
        Assert.Contains("decimals=""2"">150.50<", System.IO.File.ReadAllText(System.IO.Directory.GetFiles(Dir, "*.xbrl")(0)))
    End Sub

    <Fact>
    Public Sub CeeStatement_NotMadeForPartOfTheAccounts()
        ' A balance of the cash account alone is extracted, but no CEE statement is made from it
        DueIncassi()
        ' The same statement link as before, but the extraction below is limited to the cash
        ' account alone.
        TestDb.Exec("UPDATE PC_PIANOCONTI SET PC_CODCEE_D = 'ACIV3' WHERE PC_COD = '010100001'")
        TestDb.Exec("INSERT INTO PC_PIANOCEE (PC_CODCEE, PC_DESCR) VALUES ('ACIV3', 'Disponibilita liquide')")
        Dim Bil As New Global.SelnoMex.BilancioChiusure
        Assert.Equal(0, Bil.EstrazioneBilancio("010100001", "010100001", New Date(2025, 1, 1), New Date(2025, 12, 31)))

        Assert.Equal(150.5, CDbl(TestDb.Exec("SELECT BI_IMPDARE FROM MC_BILANCIO WHERE BI_CODPC = '010100001'")), 2)
        ' The balance row exists, yet MC_BILANCIO_CEE stays empty when only part of the accounts
        ' is extracted.
        Assert.Equal(0L, CLng(TestDb.Exec("SELECT COUNT(*) FROM MC_BILANCIO_CEE")))
    End Sub

    <Fact>
    Public Sub SuspendedVat_CollectedShareOfTheInvoiceVat()
        ' CONT32 "Calcola incassi IVA sospesa": 610 collected in 2025 on a 2014 invoice of 1000 + 220
        ' with VAT in suspension gives 500 taxable and 110 VAT for the settlement
        TestDb.Exec("INSERT INTO FA_TFAT (TF_NUMERO, TF_IMPONVAL, TF_IMPOSVAL) VALUES (7, 1000, 220)")
        ' SC_RIFFATT 7 ties the collection to invoice 7. Worked: 610 of 1220 is one half, so the
        ' taxable share is 1000 / 2 = 500 and the VAT share is 220 / 2 = 110.
        TestDb.Exec("INSERT INTO SC_SCADENZIARIO (SC_TIPO, SC_CLIFOR, SC_DATASCAD, SC_TIPODOC, SC_NUMDOC, SC_DATADOC, SC_DATAEFFPAG, SC_IMPPAGATO, SC_VALUTA, SC_IVAINSOSPENSIONE, SC_RIFFATT) " &
                    "VALUES ('0', 'C0001', '2025-02-28', 'F', 7, '2014-12-01', '2025-02-15', 610, 'EUR', 1, 7)")
        Dim St As New Global.SelnoMex.Contab_StampeElenchi
        ' The results are read from the object's properties after the call, not from the database.
        St.IncassoFattIVASosp_Stampa(False, New Date(2025, 1, 1), New Date(2025, 3, 31), True, False)

        Assert.Equal(500.0, St.CalcoloIVASOSP_Impon, 2)
        Assert.Equal(110.0, St.CalcoloIVASOSP_Imposta, 2)
    End Sub

    <Fact>
    Public Sub VatCommunication_WritesTheInvoiceWithItsVatSummary()
        ' CONT38 "Spesometro": a sales invoice of 2 x 50 at 22% into the XML of issued invoices
        TestDb.Exec("INSERT INTO AN_ANAG (AN_COD, AN_RAGSOC, AN_CAP, AN_PIVA, AN_NAZ) VALUES ('C0001', 'ROSSI SRL', '20100', '01234567890', 'ITA')")
        ' The invoice is numbered 5 and dated 10 March 2018, inside the quarter passed to the
        ' export below.
        TestDb.Exec("INSERT INTO FA_TFAT (TF_NUMERO, TF_CLIFAT, TF_NUMERO_ES, TF_DATAFAT_ES, TF_SPESOMETRO_INCLUDI_SEMPRE) VALUES (1, 'C0001', 5, '2018-03-10', 1)")
        TestDb.Exec("INSERT INTO FA_DFAT (DF_NUMERO, DF_PROGR, DF_QTA, DF_PREZZO, DF_PERCIVA) VALUES (1, 1, 2, 50, 22)")
        Dim Dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "erp_selnomex_spesometro")
        ' The folder is deleted so GetFiles(...)(0) can only find the file this run writes.
        If System.IO.Directory.Exists(Dir) Then System.IO.Directory.Delete(Dir, True)

        ' The two flags True, False go with the sales invoice here. The purchase test below passes
        ' False, True. A return of 0 is success.
        Assert.Equal(0, Global.SelnoMex.Spesometro2017.Spesometro_2017(Dir, New Date(2018, 1, 1), New Date(2018, 3, 31), "RSSMRA80A01H501U", "1", 1000, True, False, Nothing))

        Dim Xml As String = System.IO.File.ReadAllText(System.IO.Directory.GetFiles(Dir, "*.XML")(0))
        Assert.Contains("<IdCodice>01234567890</IdCodice>", Xml)
        ' Worked: 2 × 50 = 100 taxable, and 22% of it = 22.00, both with a decimal point.
        Assert.Contains("<ImponibileImporto>100.00</ImponibileImporto>", Xml)
        Assert.Contains("<Imposta>22.00</Imposta>", Xml)
    End Sub

    <Fact>
    Public Sub VatCommunication_TypeCodeInsideAnotherCodeKeepsItsOwnSetting()
        ' CONT38 "Spesometro": an invoice of type F, accounted; the corrispettivi type FC holds the
        ' letter F but is another type, so the invoice stays in the XML
        TestDb.Exec("INSERT INTO TA_TIPOFATTURA (TA_COD, TA_DESCRI, TA_MOVCONT, TA_CORRISPETTIVI) VALUES ('F', 'Fattura', 1, 0), ('FC', 'Fattura corrispettivi', 1, 1)")
        ' The invoice below has type F and no include-always flag, so whether it is written
        ' depends only on type F's own row, not on FC.
        TestDb.Exec("INSERT INTO AN_ANAG (AN_COD, AN_RAGSOC, AN_CAP, AN_PIVA, AN_NAZ) VALUES ('C0001', 'ROSSI SRL', '20100', '01234567890', 'ITA')")
        TestDb.Exec("INSERT INTO FA_TFAT (TF_NUMERO, TF_TIPO, TF_CLIFAT, TF_NUMERO_ES, TF_DATAFAT_ES) VALUES (1, 'F', 'C0001', 5, '2018-03-10')")
        TestDb.Exec("INSERT INTO FA_DFAT (DF_NUMERO, DF_PROGR, DF_QTA, DF_PREZZO, DF_PERCIVA) VALUES (1, 1, 2, 50, 22)")
        Dim Dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "erp_selnomex_spesometro")
        If System.IO.Directory.Exists(Dir) Then System.IO.Directory.Delete(Dir, True)

        Assert.Equal(0, Global.SelnoMex.Spesometro2017.Spesometro_2017(Dir, New Date(2018, 1, 1), New Date(2018, 3, 31), "RSSMRA80A01H501U", "1", 1000, True, False, Nothing))

        ' The taxable amount 100.00 in the file shows the type-F invoice was kept.
        Assert.Contains("<ImponibileImporto>100.00</ImponibileImporto>", System.IO.File.ReadAllText(System.IO.Directory.GetFiles(Dir, "*.XML")(0)))
    End Sub

    <Fact>
    Public Sub VatCommunication_ReverseChargePurchaseCarriesAValidNature()
        ' CONT38 "Spesometro": a reverse-charge purchase invoice of 100 at 22% into the XML of
        ' received invoices, its summary with the reverse-charge nature N6 of the DAT20 list
        TestDb.Exec("INSERT INTO AN_ANAG (AN_COD, AN_RAGSOC, AN_CAP, AN_PIVA, AN_NAZ) VALUES ('F0001', 'BIANCHI SRL', '20100', '01234567890', 'ITA')")
        ' The supplier invoice is received on 12 March 2018 and flagged as reverse charge.
        TestDb.Exec("INSERT INTO FF_TFAT (TF_NUMERO, TF_FORN, TF_NUMERO_ES, TF_DATAFAT_ES, TF_DATAFAT, TF_REVERSE_CHARGE, TF_SPESOMETRO_INCLUDI_SEMPRE) VALUES (1, 'F0001', 5, '2018-03-10', '2018-03-12', 1, 1)")
        TestDb.Exec("INSERT INTO FF_DFAT (DF_NUMERO, DF_PROGR, DF_QTA, DF_PREZZO, DF_PERCIVA) VALUES (1, 1, 2, 50, 22)")
        Dim Dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "erp_selnomex_spesometro")
        If System.IO.Directory.Exists(Dir) Then System.IO.Directory.Delete(Dir, True)

        ' The flags are reversed from the sales test, False, True, to export received invoices.
        Assert.Equal(0, Global.SelnoMex.Spesometro2017.Spesometro_2017(Dir, New Date(2018, 1, 1), New Date(2018, 3, 31), "RSSMRA80A01H501U", "1", 1000, False, True, Nothing))

        Dim Xml As String = System.IO.File.ReadAllText(System.IO.Directory.GetFiles(Dir, "*.XML")(0))
        Assert.Contains("<ImponibileImporto>100.00</ImponibileImporto>", Xml)
        ' The same 100 taxable at 22%, with nature N6 in its summary.
        Assert.Contains("<Natura>N6</Natura>", Xml)
    End Sub

    <Fact>
    Public Sub PaymentSchedule_SelectedInstalmentsPaidAtTheGivenDate()
        ' SCAD12 (its collections import closes instalments this way): the open instalment paid on 20/03/2025
        TestDb.Exec("INSERT INTO AN_ANAG (AN_COD, AN_RAGSOC, AN_CAP) VALUES ('C0001', 'ROSSI SRL', '20100')")
        ' An open instalment of 610 with no paid amount or payment date.
        TestDb.Exec("INSERT INTO SC_SCADENZIARIO (SC_TIPO, SC_CLIFOR, SC_DATASCAD, SC_TIPODOC, SC_NUMDOC, SC_DATADOC, SC_IMPORTO, SC_VALUTA) " &
                    "VALUES ('0', 'C0001', '2025-03-31', 'F', 7, '2025-01-31', 610, 'EUR')")
        ' The table holds only the key columns that identify each instalment to pay; its one row
        ' matches the instalment inserted above.
        Dim DT As New DataTable
        DT.Columns.Add("SC_TIPO") : DT.Columns.Add("SC_CLIFOR") : DT.Columns.Add("SC_DATASCAD", GetType(Date))
        DT.Columns.Add("SC_TIPODOC") : DT.Columns.Add("SC_NUMDOC", GetType(Long)) : DT.Columns.Add("SC_DATADOC", GetType(Date))
        DT.Rows.Add("0", "C0001", New Date(2025, 3, 31), "F", 7L, New Date(2025, 1, 31))

        Dim Scad As New Scadenzario()
        ' The instalments are receivable, the two empty strings are passed as given, and payment
        ' is dated 20 March 2025.
        Scad.PagamentoMultiplo(DT, GEA_TipoScadenze.Attive, "", "", New Date(2025, 3, 20))

        ' The whole 610 is marked paid, and the effective payment date is the one passed in.
        Assert.Equal(610.0, CDbl(TestDb.Exec("SELECT SC_IMPPAGATO FROM SC_SCADENZIARIO WHERE SC_NUMDOC = 7")), 2)
        Assert.Equal(New Date(2025, 3, 20), CDate(TestDb.Exec("SELECT SC_DATAEFFPAG FROM SC_SCADENZIARIO WHERE SC_NUMDOC = 7")))
    End Sub

    <Fact>
    Public Sub Journal_PrintCarriesItsProgressivesAndMarksTheEntries()
        ' CONT31 "Stampa Libro Giornale" (to PDF): four lines, their totals carried to the next print
        DueIncassi()
        Dim St As New Global.SelnoMex.Contab_StampeElenchi
        ' The 2025 journal is printed; a return of 0 is success.
        Assert.Equal(0, St.Stampa_LibroGiornale(New Date(2025, 1, 1), New Date(2025, 12, 31), 0, 0, 0, 0, 90, False, True))

        ' Worked: the two entries of DueIncassi have four lines, so the progressive GR is "4". The
        ' progressive GD is 100 + 50.5 = 150.5, the sum of the debits.
        Assert.Equal("4", Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GR", 2025))
        Assert.Equal(150.5, CDbl(Conv(Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GD", 2025), VariantType.Double)), 2)
        ' Both entry headers get a non-zero journal mark.
        Assert.Equal(2L, CLng(TestDb.Exec("SELECT COUNT(*) FROM MC_TMOV WHERE TM_GIORNALE <> 0")))
    End Sub

    <Fact>
    Public Sub Journal_PrintFromDecemberIntoJanuaryKeepsItsProgressivesInTheStartYear()
        ' CONT31: an entry of 10/12/2024 and one of 10/01/2025 printed together, from 01/12/2024
        For N As Integer = 1 To 2
            ' One entry on each side of the year end, both inside the print range.
            Dim Data As Date = If(N = 1, New Date(2024, 12, 10), New Date(2025, 1, 10))
            ' The same parameter @p1 fills both the registration and accrual dates.
            TestDb.Exec("INSERT INTO MC_TMOV (TM_NUMERO, TM_DATAREG, TM_DATACOMP) VALUES (@p0, @p1, @p1)", N, Data)
            TestDb.Exec("INSERT INTO MC_DMOV (DM_NUMERO, DM_PROGR, DM_CODPC, DM_IMPDARE, DM_DATAREG, DM_DATACOMP) VALUES (@p0, 1, '010100001', 100, @p1, @p1)", N, Data)
        Next
        Dim St As New Global.SelnoMex.Contab_StampeElenchi
        Assert.Equal(0, St.Stampa_LibroGiornale(New Date(2024, 12, 1), New Date(2025, 1, 31), 0, 0, 0, 0, 90, False, True))

        ' Worked: both lines are counted in 2024, the year the print starts in, and 2025 gets no
        ' progressive (empty string).
        Assert.Equal("2", Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GR", 2024))
        Assert.Equal("", Gea.LeggiScriviTabellaProgressivi_NoSomma("TA_PRCONT", "GR", 2025))
    End Sub

    <Fact>
    Public Sub Closing_EntriesRefusedWithoutLicence()
        ' CONT51 "Chiusura": the year's balance, then the closing and opening entries, which the
        ' journal refuses to save without a licence valid at their date
        DueIncassi()
        Dim Bil As New Global.SelnoMex.BilancioChiusure
        ' The extended overload is used here, with the flags given as in the closing job.
        Assert.Equal(0, Bil.EstrazioneBilancio("", "zzzzzzzzz", New Date(2025, 1, 1), New Date(2025, 12, 31), "", "", False, False, True, False, False, Nothing))
        Dim MC As New MovimentoContabilita
        ' The closing is called with the period 2025, an opening date of 1 January 2026 and a
        ' closing date of 31 December 2025.
        MC.ChiusuraContabilePeriodo(New Date(2025, 1, 1), New Date(2025, 12, 31), New Date(2026, 1, 1), New Date(2025, 12, 31))

        ' No line with causal 98 or 99 is written, and the four lines of DueIncassi are still the
        ' only ones.
        Assert.Equal(0L, CLng(TestDb.Exec("SELECT COUNT(*) FROM MC_DMOV WHERE DM_CAUSALE IN ('98', '99')")))
        Assert.Equal(4L, CLng(TestDb.Exec("SELECT COUNT(*) FROM MC_DMOV")))
    End Sub

    <Fact>
    Public Sub Depreciation_TakesTheCategoryRateOnTheValueWithItsVariations()
        ' CESP31 "Esegui Ammortamento": asset of 10000 bought in 2024, raised by 2000 in June 2025
        ' (CESP01VA), category at 20%
        TestDb.Exec("INSERT INTO TA_CATEGCESP (TA_COD, TA_DESCRI, TA_PERC_AO) VALUES ('MAC', 'Macchinari', 20)")
        TestDb.Exec("INSERT INTO CE_CESPITI (CE_COD, CE_DESCRI, CE_ANNOINS, CE_IMPORTO_ACQ, CE_CATEGORIA, CE_AMMORTIZZATO) VALUES ('C0001', 'Tornio', 2024, 10000, 'MAC', 0)")
        ' The variation of 2000 dated 30 June 2025 belongs to asset C0001.
        TestDb.Exec("INSERT INTO CE_VARIAZ (CE_COD, CE_PROGR, CE_DATA, CE_VARIAZ, CE_DESCRI) VALUES ('C0001', 1, '2025-06-30', 2000, 'Revisione')")

        Dim CC As New LormeTo.Cespite
        CC.EseguiAmmortamentoAnnuale(New Date(2025, 12, 31), False)

        ' Worked: (10000 + 2000) × 20% = 2400. The June variation counts in full, with no share by
        ' month.
        Assert.Equal(2400.0, CDbl(TestDb.Exec("SELECT CE_VALORE_AO FROM CE_AMMORTAM WHERE CE_COD = 'C0001'")), 2)
        Assert.Equal(20.0, CDbl(TestDb.Exec("SELECT CE_PERC_AO FROM CE_AMMORTAM WHERE CE_COD = 'C0001'")), 2)
    End Sub

    <Fact>
    Public Sub VatSettlement_DebitAndCreditFromSalesAndPurchasesAtTwoRates()
        ' TABE08LIQ "Calcolo liquidazione": sales at 22% and 10%, a purchase at 22%, first quarter 2025
        Movimento(1, "10", New Date(2025, 2, 10), 100, 22, 22)
        ' Movimento takes the number, causal ("10" sale, anything else purchase), date, taxable
        ' amount, rate and VAT.
        Movimento(2, "10", New Date(2025, 2, 20), 200, 10, 20)
        Movimento(3, "20", New Date(2025, 3, 5), 50, 22, 11)

        Dim Liq As New Global.SelnoMex.Liquidazione(New Date(2025, 3, 31))
        ' File.Delete does not throw when the file is missing. It clears an older OFFICE.pdf, so
        ' the reads below see only this print.
        System.IO.File.Delete("OFFICE.pdf")
        Assert.Equal(0, Liq.Stampa_Registri(New Date(2025, 1, 1), False, False, False, True, False, 0, 0, 0, 0, 0, 0))

        ' Worked: sales VAT 22 + 20 = 42, purchase VAT 11, and VAT due 42 − 11 = 31. The 10% row
        ' holds only the 20.
        Assert.Equal(42.0, CDbl(TestDb.Exec("SELECT LT_TOTIVAVEN FROM MC_LIQUIDAZIONE_TESTATA")), 2)
        Assert.Equal(11.0, CDbl(TestDb.Exec("SELECT LT_TOTIVAACQ FROM MC_LIQUIDAZIONE_TESTATA")), 2)
        Assert.Equal(31.0, CDbl(TestDb.Exec("SELECT LT_IVADALIQ FROM MC_LIQUIDAZIONE_TESTATA")), 2)
        Assert.Equal(20.0, CDbl(TestDb.Exec("SELECT LI_TOTIVAVEN FROM MC_LIQUIDAZIONE WHERE LI_PERCIVA = 10")), 2)
        ' The print (to OFFICE.pdf without a window): the totals line of the VAT table adds up the VAT
        Dim Pdf As New iTextSharp.text.pdf.PdfReader("OFFICE.pdf")
        ' The raw content stream of page 1 is searched. Text is drawn with Tj, and the totals line
        ' shows 11,00 and then 42,00 with decimal commas.
        Assert.Matches("IMPOSTE DEDUCIBILI\)Tj[\s\S]*?\(TOTALI +11,00 +42,00 ", System.Text.Encoding.GetEncoding(1252).GetString(Pdf.GetPageContent(1)))
    End Sub

    <Fact>
    Public Sub AccountCards_FromAStartingCodeWithNoEndPrintTheAccountsFromIt()
        ' CONT13 "Schede Contabili": only the starting account filled in
        DueIncassi()
        System.IO.File.Delete("OFFICE.pdf")
        Dim St As New Global.SelnoMex.Contab_StampeElenchi
        ' The end code is empty; only the start code is given.
        St.Stampa_Schede("500100001", "", New Date(2025, 1, 1), New Date(2025, 12, 31), False, False)

        Dim Testo As String = System.Text.Encoding.GetEncoding(1252).GetString(New iTextSharp.text.pdf.PdfReader("OFFICE.pdf").GetPageContent(1))
        Assert.Contains("500100001", Testo)
        ' The cash account sorts before the start code, so its absence shows the cards begin at
        ' 500100001.
        Assert.DoesNotContain("010100001", Testo)
    End Sub

    <Fact>
    Public Sub Balance_SideBySidePrintRepeatsTheHeadingOnANewPage()
        ' CONT14 "Stampa" with "Sezioni contrapposte": 100 asset accounts do not fit on one page
        For N As Integer = 1 To 100
            ' Worked: N = 7 gives "0101" & "00007" = "010100007", so the codes run from 010100001
            ' to 010100100.
            Dim Cod As String = "0101" & N.ToString("00000")
            TestDb.Exec("INSERT INTO PC_PIANOCONTI (PC_COD, PC_DESCR, PC_ATTIVITA) VALUES (@p0, @p1, 1)", Cod, "Conto " & N)
            ' Balance rows are written directly, so the print reads MC_BILANCIO without an
            ' extraction first.
            TestDb.Exec("INSERT INTO MC_BILANCIO (BI_CODPC, BI_IMPDARE) VALUES (@p0, 10)", Cod)
        Next
        System.IO.File.Delete("OFFICE.pdf")
        Dim Bil As New Global.SelnoMex.BilancioChiusure
        Bil.EstraiBilancio_Stampa(New Date(2025, 1, 1), New Date(2025, 12, 31), "", "", False, False, True)

        Dim Pdf As New iTextSharp.text.pdf.PdfReader("OFFICE.pdf")
        Dim Testate As Integer = 0
        For P As Integer = 1 To Pdf.NumberOfPages
            ' Occurrences of the heading are counted page by page across the whole PDF.
            Testate += System.Text.RegularExpressions.Regex.Matches(System.Text.Encoding.GetEncoding(1252).GetString(Pdf.GetPageContent(P)), "Stato Patrimoniale\)").Count
        Next
        ' Exactly two headings: one on the first page and one repeated on the next, so the 100
        ' rows span two pages.
        Assert.Equal(2, Testate)
    End Sub

    <Fact>
    Public Sub VatSettlement_RateWithAmountsThatCancelOutIsStillInTheSummary()
        ' A sale of 100 at 22% and a purchase credit note of -100 at 22%: the rate's row and the
        ' totals of the summary table carry both amounts
        Movimento(1, "10", New Date(2025, 2, 10), 100, 22, 22)
        ' A purchase credit note, with negative taxable and VAT.
        Movimento(2, "20", New Date(2025, 3, 5), -100, 22, -22)

        Dim Liq As New Global.SelnoMex.Liquidazione(New Date(2025, 3, 31))
        System.IO.File.Delete("OFFICE.pdf")
        Assert.Equal(0, Liq.Stampa_Registri(New Date(2025, 1, 1), False, False, False, True, False, 0, 0, 0, 0, 0, 0))

        Dim Pdf As New iTextSharp.text.pdf.PdfReader("OFFICE.pdf")
        ' The totals line must show -100,00 and then 100,00, although the VAT at 22% nets to zero.
        Assert.Matches("RIASSUNTIVA IMPONIBILI\)Tj[\s\S]*?\(TOTALI +-100,00 +100,00 ", System.Text.Encoding.GetEncoding(1252).GetString(Pdf.GetPageContent(1)))
    End Sub

    <Fact>
    Public Sub CashVat_CollectionInThePeriodOfAnInvoiceDatedOneYearBeforeItsStart()
        ' CONT32 "IVA per Cassa" on sales: invoice of 01/01/2024 (100 + 22), collected on 15/02/2025
        TestDb.Exec("INSERT INTO FA_TFAT (TF_NUMERO, TF_TIPO, TF_CLIFAT, TF_NUMERO_ES, TF_DATAFAT_ES, TF_IMPONVAL, TF_IMPOSVAL, TF_VALUTA, TF_IVAXCASSA) VALUES (1, 'F', 'C0001', 1, '2024-01-01', 100, 22, 'EUR', 1)")
        ' The invoice of 1 January 2024 is one year before the period start, paid in full on 15
        ' February 2025.
        TestDb.Exec("INSERT INTO SC_SCADENZIARIO (SC_TIPO, SC_CLIFOR, SC_DATASCAD, SC_TIPODOC, SC_NUMDOC, SC_DATADOC, SC_IMPORTO, SC_IMPPAGATO, SC_DATAEFFPAG, SC_VALUTA, SC_RIFFATT, SC_IVAXCASSA) " &
                    "VALUES ('0', 'C0001', '2024-01-31', 'F', 1, '2024-01-01', 122, 122, '2025-02-15', 'EUR', 1, 1)")
        ' The cash VAT global is turned on only inside Try and reset in Finally, so no later test
        ' inherits it.
        Gea.GBL_GESTIONE_IVAXCASSA = True
        Try
            Dim St As New Global.SelnoMex.Contab_StampeElenchi
            St.StampaRegIva_DifferenzeLIQIVA_FattAttive(False, New Date(2025, 1, 1), New Date(2025, 3, 31))

            ' The 22 of VAT from the 2024 invoice counts in the first quarter of 2025, when it was
            ' collected.
            Assert.Equal(22.0, St.CalcoloIVASOSP_Imposta, 2)
        Finally
            Gea.GBL_GESTIONE_IVAXCASSA = False
        End Try
    End Sub

    <Fact>
    Public Sub CashVat_PaymentInThePeriodOfAPurchaseInvoiceDatedOneYearBeforeItsStart()
        ' The same on purchases: supplier invoice of 01/01/2024 (100 + 22), paid on 15/02/2025
        TestDb.Exec("INSERT INTO FF_TFAT (TF_NUMERO, TF_FORN, TF_NUMERO_ES, TF_DATAFAT_ES, TF_IMPONVAL, TF_IMPOSVAL, TF_VALUTA, TF_IVAXCASSA) VALUES (1, 'F0001', 1, '2024-01-01', 100, 22, 'EUR', 1)")
        ' Type "1" and SC_RIFFATTFORN link the instalment to the supplier invoice, where the sales
        ' test uses "0" and SC_RIFFATT.
        TestDb.Exec("INSERT INTO SC_SCADENZIARIO (SC_TIPO, SC_CLIFOR, SC_DATASCAD, SC_TIPODOC, SC_NUMDOC, SC_DATADOC, SC_IMPORTO, SC_IMPPAGATO, SC_DATAEFFPAG, SC_VALUTA, SC_RIFFATTFORN, SC_IVAXCASSA) " &
                    "VALUES ('1', 'F0001', '2024-01-31', 'F', 1, '2024-01-01', 122, 122, '2025-02-15', 'EUR', 1, 1)")
        Gea.GBL_GESTIONE_IVAXCASSA = True
        Try
            Dim St As New Global.SelnoMex.Contab_StampeElenchi
            ' The same period and the same expected 22, for the purchase side.
            St.StampaRegIva_DifferenzeLIQIVA_FattPassive(False, New Date(2025, 1, 1), New Date(2025, 3, 31))

            Assert.Equal(22.0, St.CalcoloIVASOSP_Imposta, 2)
        Finally
            Gea.GBL_GESTIONE_IVAXCASSA = False
        End Try
    End Sub

    <Fact>
    Public Sub CashVat_UnpaidForeignCurrencyInstalmentCountedInEuro()
        ' Invoices of 01/02/2024 in USD (1 EUR = 2 USD) of 200 + 44, their instalment of 244 unpaid:
        ' sales and purchases each count 100 + 22 in euro
        TestDb.Exec("INSERT INTO TA_VALUTA (TA_COD, TA_DESCRI, TA_CAMBIO) VALUES ('USD', 'Dollaro', 2)")
        ' Worked: 200 USD / 2 = 100 EUR taxable and 44 / 2 = 22 EUR VAT.
        TestDb.Exec("INSERT INTO FA_TFAT (TF_NUMERO, TF_TIPO, TF_CLIFAT, TF_NUMERO_ES, TF_DATAFAT_ES, TF_IMPONVAL, TF_IMPOSVAL, TF_VALUTA, TF_IVAXCASSA) VALUES (1, 'F', 'C0001', 1, '2024-02-01', 200, 44, 'USD', 1)")
        TestDb.Exec("INSERT INTO FF_TFAT (TF_NUMERO, TF_FORN, TF_NUMERO_ES, TF_DATAFAT_ES, TF_IMPONVAL, TF_IMPOSVAL, TF_VALUTA, TF_IVAXCASSA) VALUES (1, 'F0001', 1, '2024-02-01', 200, 44, 'USD', 1)")
        ' One instalment on each side, each linked only to its own invoice with the other link set
        ' to 0, and neither paid.
        TestDb.Exec("INSERT INTO SC_SCADENZIARIO (SC_TIPO, SC_CLIFOR, SC_DATASCAD, SC_TIPODOC, SC_NUMDOC, SC_DATADOC, SC_IMPORTO, SC_VALUTA, SC_RIFFATT, SC_RIFFATTFORN, SC_IVAXCASSA) " &
                    "VALUES ('0', 'C0001', '2024-03-31', 'F', 1, '2024-02-01', 244, 'USD', 1, 0, 1), ('1', 'F0001', '2024-03-31', 'F', 1, '2024-02-01', 244, 'USD', 0, 1, 1)")
        Gea.GBL_GESTIONE_IVAXCASSA = True
        Try
            Dim St As New Global.SelnoMex.Contab_StampeElenchi
            ' The unpaid instalment of an invoice from early 2024 is still counted in the 2025
            ' period, converted to euro.
            St.StampaRegIva_DifferenzeLIQIVA_FattAttive(False, New Date(2025, 1, 1), New Date(2025, 3, 31))
            Assert.Equal(22.0, St.CalcoloIVASOSP_Imposta, 2)
            Assert.Equal(100.0, St.CalcoloIVASOSP_Impon, 2)
            ' The second call overwrites the same properties, so the sales values are asserted
            ' before it runs.
            St.StampaRegIva_DifferenzeLIQIVA_FattPassive(False, New Date(2025, 1, 1), New Date(2025, 3, 31))
            Assert.Equal(22.0, St.CalcoloIVASOSP_Imposta, 2)
            Assert.Equal(100.0, St.CalcoloIVASOSP_Impon, 2)
        Finally
            Gea.GBL_GESTIONE_IVAXCASSA = False
        End Try
    End Sub

    <Fact>
    Public Sub Balance_SpreadPerYearTakesTheShareOfAPostingFromAnotherYear()
        ' CONT14 with the spread per year: a cost of 100 booked on 01/12/2024, spread 40 to 2024 and
        ' 60 to 2025 on centre CDC1, gives 60 in the balance of 2025
        TestDb.Exec("INSERT INTO PC_PIANOCONTI (PC_COD, PC_DESCR) VALUES ('600100001', 'Affitti')")
        ' The spread is passed as a parameter: lines of "date;centre;amount" separated by CRLF.
        ' The cost itself is booked in 2024.
        TestDb.Exec("INSERT INTO MC_DMOV (DM_NUMERO, DM_PROGR, DM_CODPC, DM_IMPDARE, DM_DATAREG, DM_DATACOMP, DM_DALRIVIK_IMPO) VALUES (1, 1, '600100001', 100, '2024-12-01', '2024-12-01', @p0)",
                    "31/12/2024;CDC1;40" & vbCrLf & "30/06/2025;CDC1;60")
        Dim Bil As New Global.SelnoMex.BilancioChiusure
        ' The balance is extracted for 2025 only.
        Assert.Equal(0, Bil.EstrazioneBilancio("", "zzzzzzzzz", New Date(2025, 1, 1), New Date(2025, 12, 31), "", "", False, False, False, False, False, Nothing))

        ' Worked: of 40 + 60, only the 60 dated in 2025 enters the 2025 balance.
        Assert.Equal(60.0, CDbl(TestDb.Exec("SELECT BI_IMPDARE FROM MC_BILANCIO WHERE BI_CODPC = '600100001'")), 2)
    End Sub

    <Fact>
    Public Sub Ledger_FromAStartingCodeWithNoEndPrintsTheAccountsFromIt()
        ' CONT13P "Partitario": only the starting account filled in
        DueIncassi()
        ' Any older PDF is cleared first.
        System.IO.File.Delete("OFFICE.pdf")
        Dim St As New Global.SelnoMex.Contab_StampeElenchi
        ' Only the start code is passed, the end left empty.
        St.Stampa_Partitario("500100001", "", New Date(2025, 1, 1), New Date(2025, 12, 31), False)

        Dim Testo As String = System.Text.Encoding.GetEncoding(1252).GetString(New iTextSharp.text.pdf.PdfReader("OFFICE.pdf").GetPageContent(1))
        Assert.Contains("500100001", Testo)
        ' The cash account sorts before the start code and must not appear.
        Assert.DoesNotContain("010100001", Testo)
    End Sub

    Private Sub DueIncassi()
        ' Cash is flagged as an asset, and revenue below as revenue.
        TestDb.Exec("INSERT INTO PC_PIANOCONTI (PC_COD, PC_DESCR, PC_ATTIVITA) VALUES ('010100001', 'Cassa', 1)")
        TestDb.Exec("INSERT INTO PC_PIANOCONTI (PC_COD, PC_DESCR, PC_RICAVO) VALUES ('500100001', 'Ricavi', 1)")
        ' Each row holds the entry number, line number, account, debit and credit. Entry 1 moves
        ' 100 and entry 2 moves 50.5, each one balanced.
        Dim Righe = {New Object() {1, 1, "010100001", 100.0, 0.0}, New Object() {1, 2, "500100001", 0.0, 100.0},
                     New Object() {2, 1, "010100001", 50.5, 0.0}, New Object() {2, 2, "500100001", 0.0, 50.5}}
        For Each R In Righe
            ' @p5 fills both the registration and the accrual date, 10 March 2025.
            TestDb.Exec("INSERT INTO MC_DMOV (DM_NUMERO, DM_PROGR, DM_CODPC, DM_IMPDARE, DM_IMPAVERE, DM_DATAREG, DM_DATACOMP) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p5)",
                        R(0), R(1), R(2), R(3), R(4), New Date(2025, 3, 10))
        Next
        ' Two headers match the two entry numbers used by the lines above.
        For N As Integer = 1 To 2
            TestDb.Exec("INSERT INTO MC_TMOV (TM_NUMERO, TM_DATAREG, TM_DATACOMP) VALUES (@p0, @p1, @p1)", N, New Date(2025, 3, 10))
        Next
    End Sub

    <Fact>
    Public Sub VatSettlement_MorePurchaseVatLeavesACreditAndNothingToPay()
        ' Sale 100 + 22, purchase 300 + 66: 44 of VAT credit, nothing paid
        Movimento(1, "10", New Date(2025, 2, 10), 100, 22, 22)
        ' Worked: 22 − 66 = −44, left as a credit of 44, with nothing paid.
        Movimento(2, "20", New Date(2025, 3, 5), 300, 22, 66)

        ' No older PDF is deleted here, since only table values are checked.
        Dim Liq As New Global.SelnoMex.Liquidazione(New Date(2025, 3, 31))
        Assert.Equal(0, Liq.Stampa_Registri(New Date(2025, 1, 1), False, False, False, True, False, 0, 0, 0, 0, 0, 0))

        ' The credit of 44 is stored in LT_IVAACREDITO.
        Assert.Equal(44.0, CDbl(TestDb.Exec("SELECT LT_IVAACREDITO FROM MC_LIQUIDAZIONE_TESTATA")), 2)
        Assert.Equal(0.0, CDbl(TestDb.Exec("SELECT LT_IVAVERSATA FROM MC_LIQUIDAZIONE_TESTATA")), 2)
    End Sub

    <Fact>
    Public Sub Ventilation_SharesOfPurchasesByRateTheLastTakingTheRemainder()
        ' CONT32 "Calcola % ventilazione": purchases of 100 at 10% and 200 at 22% give 33.33 and 66.67
        Movimento(1, "20", New Date(2025, 2, 10), 100, 10, 10)
        ' Both movements are purchases (causal "20").
        Movimento(2, "20", New Date(2025, 2, 20), 200, 22, 44)
        Dim St As New Global.SelnoMex.Contab_StampeElenchi

        ' Worked: total 300, so 100 / 300 = 33.33. The last rate takes the remainder, 100 − 33.33
        ' = 66.67, making the shares add up to 100. The Single values are joined into text in the
        ' current culture.
        Assert.Equal("10" & vbTab & 33.33F & vbCrLf & "22" & vbTab & 66.67F & vbCrLf,
                     St.VentilazioneIVA_CalcolaPercentuale(New Date(2025, 1, 1), New Date(2025, 3, 31)))
    End Sub

    ' An invoice entry: party row, revenue/cost row, VAT account row carrying the taxable amount and rate.
    Private Sub Movimento(ByVal Numero As Integer, ByVal Causale As String, ByVal Data As Date, ByVal Impon As Double, ByVal PercIVA As Single, ByVal IVA As Double)
        ' Only causal "10" is a sale; any other causal is built as a purchase.
        Dim Vendita As Boolean = (Causale = "10")
        ' The protocol number is the entry number, and the protocol date is the entry date.
        TestDb.Exec("INSERT INTO MC_TMOV (TM_NUMERO, TM_CAUSALE, TM_DATAREG, TM_DATACOMP, TM_NUMPROT, TM_DATAPROT) VALUES (@p0, @p1, @p2, @p2, @p0, @p2)", Numero, Causale, Data)
        ' Worked for a sale of 100 + 22: the customer account is debited 122, revenue is credited
        ' 100, and the VAT account is credited 22. A purchase mirrors these on the supplier, cost
        ' and VAT accounts. Only the VAT row carries the taxable amount, VAT and rate.
        Dim Righe = {New Object() {1, If(Vendita, "110100001", "300100001"), If(Vendita, Impon + IVA, 0), If(Vendita, 0, Impon + IVA), 0, 0, 0},
                     New Object() {2, If(Vendita, "500100001", "600100001"), If(Vendita, 0, Impon), If(Vendita, Impon, 0), 0, 0, 0},
                     New Object() {3, If(Vendita, "3001002", "3001003"), If(Vendita, 0, IVA), If(Vendita, IVA, 0), Impon, IVA, PercIVA}}
        For Each R In Righe
            ' The causal and date are repeated on every line, and the same @p3 gives both the
            ' registration and accrual dates.
            TestDb.Exec("INSERT INTO MC_DMOV (DM_NUMERO, DM_PROGR, DM_CAUSALE, DM_DATAREG, DM_DATACOMP, DM_CODPC, DM_IMPDARE, DM_IMPAVERE, DM_FA_IMPON, DM_FA_IVA, DM_FA_PERCIVA) VALUES (@p0, @p1, @p2, @p3, @p3, @p4, @p5, @p6, @p7, @p8, @p9)",
                        Numero, R(0), Causale, Data, R(1), R(2), R(3), R(4), R(5), R(6))
        Next
    End Sub

End Class
