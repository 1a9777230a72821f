''' <summary>
''' One test per job of the accounting module, through the classes its windows call, on data the
''' test writes into erp_selnomex.
''' </summary>
<Collection("erp_selnomex")>
Public Class JobTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub Balance_ExtractsAccountTotalsFromJournalEntries()
        ' CONT14 / CONT51: two entries cash (debit) against revenue (credit)
        TestDb.Exec("INSERT INTO PC_PIANOCONTI (PC_COD, PC_DESCR, PC_ATTIVITA) VALUES ('010100001', 'Cassa', 1)")
        TestDb.Exec("INSERT INTO PC_PIANOCONTI (PC_COD, PC_DESCR, PC_RICAVO) VALUES ('500100001', 'Ricavi', 1)")
        Dim Righe = {New Object() {1, 1, "010100001", 100.0, 0.0}, New Object() {1, 2, "500100001", 0.0, 100.0},
                     New Object() {2, 1, "010100001", 50.5, 0.0}, New Object() {2, 2, "500100001", 0.0, 50.5}}
        For Each R In Righe
            TestDb.Exec("INSERT INTO MC_DMOV (DM_NUMERO, DM_PROGR, DM_CODPC, DM_IMPDARE, DM_IMPAVERE, DM_DATAREG, DM_DATACOMP) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p5)",
                        R(0), R(1), R(2), R(3), R(4), New Date(2025, 3, 10))
        Next

        Dim Bil As New Global.SelnoMex.BilancioChiusure
        Assert.Equal(0, Bil.EstrazioneBilancio("", "zzzzzzzzz", New Date(2025, 1, 1), New Date(2025, 12, 31)))

        Assert.Equal(150.5, CDbl(TestDb.Exec("SELECT BI_IMPDARE - BI_IMPAVERE FROM MC_BILANCIO WHERE BI_CODPC = '010100001'")), 2)
        Assert.Equal(150.5, CDbl(TestDb.Exec("SELECT BI_IMPAVERE - BI_IMPDARE FROM MC_BILANCIO WHERE BI_CODPC = '500100001'")), 2)
    End Sub

    <Fact(Skip:="LormeTo schema: CE_CESPITI.CE_FORN is TINYINT(1) but holds the supplier code, so the asset save fails")>
    Public Sub Depreciation_TakesTheCategoryRateOfTheYear()
        ' CESP31 "Esegui Ammortamento": asset of 10000 bought in 2024, category at 20%
        TestDb.Exec("INSERT INTO TA_CATEGCESP (TA_COD, TA_DESCRI, TA_PERC_AO) VALUES ('MAC', 'Macchinari', 20)")
        TestDb.Exec("INSERT INTO CE_CESPITI (CE_COD, CE_DESCRI, CE_ANNOINS, CE_IMPORTO_ACQ, CE_CATEGORIA, CE_AMMORTIZZATO) VALUES ('C0001', 'Tornio', 2024, 10000, 'MAC', 0)")

        Dim CC As New LormeTo.Cespite
        CC.EseguiAmmortamentoAnnuale(New Date(2025, 12, 31), False)

        Assert.Equal(2000.0, CDbl(TestDb.Exec("SELECT CE_VALORE_AO FROM CE_AMMORTAM WHERE CE_COD = 'C0001'")), 2)
        Assert.Equal(20.0, CDbl(TestDb.Exec("SELECT CE_PERC_AO FROM CE_AMMORTAM WHERE CE_COD = 'C0001'")), 2)
    End Sub

    <Fact>
    Public Sub VatSettlement_DebitAndCreditFromSalesAndPurchasesAtTwoRates()
        ' TABE08LIQ "Calcolo liquidazione": sales at 22% and 10%, a purchase at 22%, first quarter 2025
        Movimento(1, "10", New Date(2025, 2, 10), 100, 22, 22)
        Movimento(2, "10", New Date(2025, 2, 20), 200, 10, 20)
        Movimento(3, "20", New Date(2025, 3, 5), 50, 22, 11)

        Dim Liq As New Global.SelnoMex.Liquidazione(New Date(2025, 3, 31))
        Assert.Equal(0, Liq.Stampa_Registri(New Date(2025, 1, 1), False, False, False, True, False, 0, 0, 0, 0, 0, 0))

        Assert.Equal(42.0, CDbl(TestDb.Exec("SELECT LT_TOTIVAVEN FROM MC_LIQUIDAZIONE_TESTATA")), 2)
        Assert.Equal(11.0, CDbl(TestDb.Exec("SELECT LT_TOTIVAACQ FROM MC_LIQUIDAZIONE_TESTATA")), 2)
        Assert.Equal(31.0, CDbl(TestDb.Exec("SELECT LT_IVADALIQ FROM MC_LIQUIDAZIONE_TESTATA")), 2)
        Assert.Equal(20.0, CDbl(TestDb.Exec("SELECT LI_TOTIVAVEN FROM MC_LIQUIDAZIONE WHERE LI_PERCIVA = 10")), 2)
    End Sub

    ' An invoice entry: party row, revenue/cost row, VAT account row carrying the taxable amount and rate.
    Private Sub Movimento(ByVal Numero As Integer, ByVal Causale As String, ByVal Data As Date, ByVal Impon As Double, ByVal PercIVA As Single, ByVal IVA As Double)
        Dim Vendita As Boolean = (Causale = "10")
        TestDb.Exec("INSERT INTO MC_TMOV (TM_NUMERO, TM_CAUSALE, TM_DATAREG, TM_DATACOMP, TM_NUMPROT, TM_DATAPROT) VALUES (@p0, @p1, @p2, @p2, @p0, @p2)", Numero, Causale, Data)
        Dim Righe = {New Object() {1, If(Vendita, "110100001", "300100001"), If(Vendita, Impon + IVA, 0), If(Vendita, 0, Impon + IVA), 0, 0, 0},
                     New Object() {2, If(Vendita, "500100001", "600100001"), If(Vendita, 0, Impon), If(Vendita, Impon, 0), 0, 0, 0},
                     New Object() {3, If(Vendita, "3001002", "3001003"), If(Vendita, 0, IVA), If(Vendita, IVA, 0), Impon, IVA, PercIVA}}
        For Each R In Righe
            TestDb.Exec("INSERT INTO MC_DMOV (DM_NUMERO, DM_PROGR, DM_CAUSALE, DM_DATAREG, DM_DATACOMP, DM_CODPC, DM_IMPDARE, DM_IMPAVERE, DM_FA_IMPON, DM_FA_IVA, DM_FA_PERCIVA) VALUES (@p0, @p1, @p2, @p3, @p3, @p4, @p5, @p6, @p7, @p8, @p9)",
                        Numero, R(0), Causale, Data, R(1), R(2), R(3), R(4), R(5), R(6))
        Next
    End Sub

End Class
