Imports MineRel

''' <summary>Agents' commissions (FATT12 archives them, FATT13/FATT03 read and print them) on erp_minerel.</summary>
Public Class CommissionTests

    ''' <summary>
    ''' Every test starts from a new database holding only the euro currency and invoice type FA.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
        Scalar("INSERT INTO TA_VALUTA (TA_COD, TA_DESCRI, TA_CAMBIO) VALUES (@p0, 'Euro', 1)", Gea.GetGBL_EURO)
        Scalar("INSERT INTO TA_TIPOFATTURA (TA_COD, TA_DESCRI, TA_MOVCONT) VALUES ('FA', 'Fattura', 1)")
    End Sub

    <Fact>
    Public Sub Archiving_RebuildsOneSettlementPerAgentFromItsInvoiceLines()
        ' invoices of March for agent A1: 5% of 1200 and a fixed 10; a line without commission left out
        Scalar("INSERT INTO FA_TFAT (TF_NUMERO, TF_TIPO, TF_TIPO_ES, TF_NUMERO_ES, TF_DATAFAT_ES, TF_CLIFAT, TF_AGENTE, TF_VALUTA) VALUES (1, 'FA', 'A', 5, '2024-03-10', 'C1', 'A1', @p0), (2, 'FA', 'A', 6, '2024-05-10', 'C1', 'A1', @p0)", Gea.GetGBL_EURO)
        ' Invoice 1 in March: 2 × 600 at 5% gives 60, the fixed amount adds 10, the third line
        ' carries neither; invoice 2 is dated May, so the settlement should come to 60 + 10 = 70.
        Scalar("INSERT INTO FA_DFAT (DF_NUMERO, DF_PROGR, DF_ART, DF_QTA, DF_PREZZO, DF_PROVVAG, DF_IMPPROVVAG) VALUES (1, 1, 'ART1', 2, 600, 5, 0), (1, 2, 'ART2', 1, 100, 0, 10), (1, 3, 'ART3', 1, 50, 0, 0), (2, 1, 'ART1', 1, 600, 5, 0)")
        ' Only invoices with an agent or subagent dated in March pass this condition, which leaves
        ' invoice 2 out.
        Dim Filtro As String = " AND (TF_AGENTE <> '' OR TF_SUBAGENTE <> '') AND TF_DATAFAT_ES BETWEEN '2024-03-01' AND '2024-03-31'"

        ' run twice for the same date: the second run replaces the first
        Call New Provvigioni(0, False, Nothing, Nothing, Nothing, Nothing).ArchiviazioneScadenze(#3/31/2024#, #3/1/2024#, Filtro, False)
        ' The second archiving for the same date must replace the first one: a single row in
        ' FA_TPROVV shows no duplicate settlement was kept.
        Call New Provvigioni(0, False, Nothing, Nothing, Nothing, Nothing).ArchiviazioneScadenze(#3/31/2024#, #3/1/2024#, Filtro, False)
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM FA_TPROVV")))

        ' The only settlement is read back by its number, with its lines.
        Dim P As New Provvigioni(CLng(Scalar("SELECT TF_NUMERO FROM FA_TPROVV")), True)
        Assert.Equal("A1", P.Agente)
        ' Two lines stay, the 5% line and the fixed 10 line; the line with no commission is not
        ' archived.
        Assert.Equal(2, P.Provvigioni_Righe.Count)
        ' 60 + 10 = 70, compared to two decimal places.
        Assert.Equal(70.0, P.Importo_Provvigioni, 2)
    End Sub

    <Fact>
    Public Sub CommissionScales_TheFamilyRowAndTheHighestDiscountReachedWin()
        ' FATT15: scales saved as the edit window saves them; invoice lines read them by discount
        Scala("A1", "", 0, 8)
        Scala("A1", "", 10, 6)
        Scala("A1", "FAM", 0, 4)
        Dim L As New Listino_ProvvAgente_XSconto(New Listino_ProvvAgente_XSconto_Chiave)
        ' A 5% discount is below the 10 threshold, so the 0 row's 8% applies; at 12% the highest
        ' threshold reached, 10, gives 6%.
        Assert.Equal(8.0F, L.GetProvvigione("A1", "ALTRA", "", "", 5))
        Assert.Equal(6.0F, L.GetProvvigione("A1", "ALTRA", "", "", 12))
        ' Family FAM gets its own 4% even at 12% discount, where the general 10 row would
        ' otherwise give 6%.
        Assert.Equal(4.0F, L.GetProvvigione("A1", "FAM", "", "", 12))
        ' An agent with no scale rows gets -1.
        Assert.Equal(-1.0F, L.GetProvvigione("A2", "FAM", "", "", 12))
    End Sub

    ''' <summary>
    ''' Saves one scale row the way the edit window does; any result other than 0 fails the test.
    ''' </summary>
    Private Sub Scala(ByVal Agente As String, ByVal Famiglia As String, ByVal DaSconto As Single, ByVal Provv As Single)
        Dim K As Listino_ProvvAgente_XSconto_Chiave = New Listino_ProvvAgente_XSconto_Chiave().GetKeyDefaultValue()
        K.CodAge = Agente : K.Famiglia = Famiglia : K.DaSconto = DaSconto
        Dim L As New Listino_ProvvAgente_XSconto(K)
        L.ProvvAg = Provv
        Assert.Equal(0, L.Salva(True, Nothing, Nothing))
    End Sub

End Class
