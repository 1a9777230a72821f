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

        Dim Bil As New SelnoMex.BilancioChiusure
        Assert.Equal(0, Bil.EstrazioneBilancio("", "zzzzzzzzz", New Date(2025, 1, 1), New Date(2025, 12, 31)))

        Assert.Equal(150.5, CDbl(TestDb.Exec("SELECT BI_IMPDARE - BI_IMPAVERE FROM MC_BILANCIO WHERE BI_CODPC = '010100001'")), 2)
        Assert.Equal(150.5, CDbl(TestDb.Exec("SELECT BI_IMPAVERE - BI_IMPDARE FROM MC_BILANCIO WHERE BI_CODPC = '500100001'")), 2)
    End Sub

    <Fact>
    Public Sub Depreciation_TakesTheCategoryRateOfTheYear()
        ' CESP31 "Esegui Ammortamento": asset of 10000 bought in 2024, category at 20%
        TestDb.Exec("INSERT INTO TA_CATEGCESP (TA_COD, TA_DESCRI, TA_PERC_AO) VALUES ('MAC', 'Macchinari', 20)")
        TestDb.Exec("INSERT INTO CE_CESPITI (CE_COD, CE_DESCRI, CE_ANNOINS, CE_IMPORTO_ACQ, CE_CATEGORIA, CE_AMMORTIZZATO) VALUES ('C0001', 'Tornio', 2024, 10000, 'MAC', 0)")

        Dim CC As New LormeTo.Cespite
        CC.EseguiAmmortamentoAnnuale(New Date(2025, 12, 31), False)

        Assert.Equal(2000.0, CDbl(TestDb.Exec("SELECT CE_VALORE_AO FROM CE_AMMORTAM WHERE CE_COD = 'C0001'")), 2)
        Assert.Equal(20.0, CDbl(TestDb.Exec("SELECT CE_PERC_AO FROM CE_AMMORTAM WHERE CE_COD = 'C0001'")), 2)
    End Sub

End Class
