Imports MineRel

''' <summary>
''' One test per job of MineRel, on the MariaDB database erp_minerel, through the classes its windows call.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Every test shares one customer invoice of 1200 on project P1 whose line refers to order 7
    ''' and delivery note 3, one supplier invoice of 420 on P1 dated 1 April, and a due item of 1464
    ''' with 464 paid, linked to invoice 1.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
        Scalar("INSERT INTO TA_VALUTA (TA_COD, TA_DESCRI, TA_CAMBIO) VALUES (@p0, 'Euro', 1)", Gea.GetGBL_EURO)
        Scalar("INSERT INTO TA_TIPOFATTURA (TA_COD, TA_DESCRI, TA_MOVCONT) VALUES ('FA', 'Fattura', 1)")
        Scalar("INSERT INTO FA_TFAT (TF_NUMERO, TF_TIPO_ES, TF_NUMERO_ES, TF_DATAFAT_ES, TF_CLIFAT, TF_RAGSOC, TF_PROGETTO, TF_VALUTA, TF_IMPONVAL, TF_IMPONLIRE) VALUES (1, 'A', 5, '2024-03-10', 'C1', 'Cliente Uno', 'P1', @p0, 1200, 1200)", Gea.GetGBL_EURO)
        Scalar("INSERT INTO FA_DFAT (DF_NUMERO, DF_PROGR, DF_ART, DF_DESCRART, DF_QTA, DF_IMPORTORIGA, DF_NUMORD, DF_TIPOBOL, DF_NUMBOL) VALUES (1, 1, 'ART1', 'Articolo uno', 2, 1200, 7, 'A', 3)")
        Scalar("INSERT INTO FF_TFAT (TF_NUMERO, TF_TIPO, TF_TIPO_ES, TF_NUMERO_ES, TF_DATAFAT_ES, TF_FORN, TF_PROGETTO, TF_VALUTA, TF_IMPONVAL, TF_IMPONLIRE) VALUES (1, 'FA', 'B', 9, '2024-04-01', 'F1', 'P1', @p0, 420, 420)", Gea.GetGBL_EURO)
        Scalar("INSERT INTO FF_DFAT (DF_NUMERO, DF_PROGR, DF_ART, DF_QTA, DF_IMPORTORIGA) VALUES (1, 1, 'ART2', 1, 420)")
        Scalar("INSERT INTO SC_SCADENZIARIO (SC_TIPO, SC_CLIFOR, SC_NUMDOC, SC_IMPORTO, SC_IMPPAGATO, SC_RIFFATT) VALUES ('0', 'C1', 5, 1464, 464, 1)")
    End Sub

    <Fact>
    Public Sub Budget_ExtractionSavesActualsAndTheirDifferenceFromPlan()
        ' The plan of budget P1: revenue 1000 and cost 500.
        Scalar("INSERT INTO BU_BUDGET (BU_PROGETTO, BU_CONTO, BU_DESCRI, BU_DATASC, BU_DATAIN, BU_CLI, BU_FORN, BU_RICAVO_PREV, BU_COSTO_PREV) VALUES ('P1', '', 'Sviluppo', '2024-12-31', '2024-01-01', 'C1', 'F1', 1000, 500)")
        ' 90 minutes worked on P1, expected back as 90 / 60 = 1.5 hours.
        Scalar("INSERT INTO CA_TEMPILAV (TL_CODDIP, TL_DATA, TL_PROGR, TL_MINCALC, TL_PROGETTO) VALUES ('D1', '2024-05-01', 1, 90, 'P1')")

        ' Extraction over all of 2024 returns 1, the one budget present.
        Assert.Equal(1, New Budget(Nothing, Nothing).EstraiControlloGestione(True, True, #1/1/2024#, #12/31/2024#, "", ""))

        Dim K As Budget_Chiave
        K.Progetto = "P1" : K.Conto = "" : K.Descri = "Sviluppo" : K.DataScad = #12/31/2024#
        Dim B As New Budget(K)
        ' Actuals come from the shared invoices, 1200 of revenue and 420 of cost, while the
        ' planned 1000 written by the insert stays as it was.
        Assert.Equal(1200.0, B.Ricavo_Cons)
        Assert.Equal(420.0, B.Costo_Cons)
        Assert.Equal(1.5, B.OreLav_Cons)
        Assert.Equal(1000.0, B.Ricavo_Prev)
    End Sub

    <Fact>
    Public Sub Budget_PlanFromQuotesAndOrdersAndANewEndDate()
        ' BUDG11's budget window: customer quotes and orders of the project in the period, then "Cambia data fine"
        Scalar("INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO, TO_TIPO_ES, TO_NUMERO_ES, TO_CLIFAT, TO_PROGETTO, TO_DATAORD, TO_VALUTA, TO_IMPONVAL) VALUES (1, @p0, 'P', 1, 'C1', 'P1', '2024-02-01', @p2, 300), (2, @p1, 'O', 2, 'C1', 'P1', '2024-02-10', @p2, 700), (3, @p1, 'O', 3, 'C1', 'P2', '2024-02-10', @p2, 50)",
               Gea.GetGBL_TIPOORDINE_PREVENTIVOCLIENTI, Gea.GetGBL_TIPOORDINE_ORDINE, Gea.GetGBL_EURO)
        ' Quote 300 and order 700 of P1 in February; the order of 50 belongs to P2 and must not
        ' count.
        Scalar("INSERT INTO BU_BUDGET (BU_PROGETTO, BU_CONTO, BU_DESCRI, BU_DATASC, BU_DATAIN, BU_CLI) VALUES ('P1', '', 'Sviluppo', '2024-12-31', '2024-01-01', 'C1')")
        Dim K As Budget_Chiave
        K.Progetto = "P1" : K.Conto = "" : K.Descri = "Sviluppo" : K.DataScad = #12/31/2024#
        Dim B As New Budget(K)
        Dim L As New FakeList
        ' Quote and order together give 300 + 700 = 1000, and each becomes one row in the list.
        Assert.Equal(1000.0, B.GetOfferteAttive(L))
        Assert.Equal(2, L.table.Rows.Count)
        ' Called with no list and these two flags, only the order's 700 is returned.
        Assert.Equal(700.0, B.GetOfferteAttive(Nothing, False, True))

        ' Moving the end date returns 0; since the key holds the end date, the budget is then
        ' looked for under the new date.
        Assert.Equal(0L, B.CambioDataFine(#6/30/2025#))
        K.DataScad = #6/30/2025#
        Assert.True(New Budget(K).Exist)
    End Sub

    <Fact>
    Public Sub DocumentFlow_ListsBothCyclesWithKeysTheWindowOpens()
        Dim L As New FakeList
        ' From 1 March to 1 April the customer invoice of 10 March gives an active row and the
        ' supplier invoice of 1 April a passive row: 2 rows.
        Assert.Equal(2, New Budget(Nothing, Nothing).EstraiControlloGestione2ListView_Wpf(L, True, True, #3/1/2024#, #4/1/2024#, "", "", True))

        ' Row 0 is the active cycle, the customer side.
        Dim Att As DataRow = L.table.Rows(0)
        Assert.Equal("Attivo", Att("CICLO"))
        Assert.Equal("Ordine (7)", Att("RIFORD"))
        ' the window reads the number after the first "(" of each reference
        Assert.Equal(3L, ClsB_Base.Conv(Mid(Att("RIFDDT"), InStr(Att("RIFDDT"), "(")), VariantType.Long))
        Assert.Equal(1L, ClsB_Base.Conv(Mid(Att("RIFFATT"), InStr(Att("RIFFATT"), "(")), VariantType.Long))
        ' What is left to collect on the due item: 1464 - 464 = 1000.
        Assert.Equal(1000.0, Att("RESIDUO"))
        Assert.Equal("Passivo", L.table.Rows(1)("CICLO"))

        Dim SoloForn As New FakeList
        ' With supplier F1 and the last flag False only the passive row comes back, and the list
        ' gets no RESIDUO column at all.
        Assert.Equal(1, New Budget(Nothing, Nothing).EstraiControlloGestione2ListView_Wpf(SoloForn, True, True, #3/1/2024#, #4/1/2024#, "F1", "", False))
        Assert.False(SoloForn.table.Columns.Contains("RESIDUO"))
    End Sub

    <Fact>
    Public Sub BankMovements_ReconciliationFindsTheLedgerLineAndFlagsAnAmbiguousOne()
        Scalar("INSERT INTO MC_DMOV (DM_NUMERO, DM_PROGR, DM_CODPC, DM_DATAREG, DM_IMPDARE, DM_IMPAVERE) VALUES (77, 1, '1501001', '2024-03-11', 150, 0)")
        Dim K As MovimentiBancari_Chiave = New MovimentiBancari_Chiave().GetKeyDefaultValue()
        K.DataCont = #3/10/2024# : K.Importo = 150 : K.Segno = "C" : K.Descri = "Bonifico Rossi"
        Dim M As New MovimentiBancari(K)
        ' The match is found and marked as automatic.
        Assert.Equal(77L, M.RiconciliazioneAutomatica(K))
        Assert.Equal(M.StatoRiconciliazione_Automatica, M.RiconciliazioneAutomatica_Stato)
        ' The found movement and state are copied onto the record before saving, since only saved
        ' fields are read back below.
        M.MovCont = M.RiconciliazioneAutomatica_MovCont : M.Stato = M.RiconciliazioneAutomatica_Stato
        Assert.Equal(0, M.Salva())
        Assert.Equal(77L, New MovimentiBancari(K).MovCont)

        ' a second ledger line of the same amount in the window: kept, but to be checked
        Scalar("INSERT INTO MC_DMOV (DM_NUMERO, DM_PROGR, DM_CODPC, DM_DATAREG, DM_IMPDARE, DM_IMPAVERE) VALUES (78, 1, '1501001', '2024-03-10', 150, 0)")
        ' Movement 78 is now returned, but with two lines of the same amount the state becomes
        ' to-be-checked.
        Assert.Equal(78L, M.RiconciliazioneAutomatica(K))
        Assert.Equal(M.StatoRiconciliazione_DaVerificare, M.RiconciliazioneAutomatica_Stato)
        ' Both ledger lines carry their amount in DM_IMPDARE, so with sign D nothing matches and 0
        ' comes back.
        K.Segno = "D"
        Assert.Equal(0L, M.RiconciliazioneAutomatica(K))
    End Sub

End Class

''' <summary>A list that takes the columns and rows a budget method gives a grid (the WPF list does not run on this runtime).</summary>
Public Class FakeList
    ''' <summary>
    ''' Holds the columns and rows a budget method fills in place of a grid.
    ''' </summary>
    Public table As New DataTable
    Public Sub SetControl()
        ' Starts an empty table, so columns from an earlier fill do not remain.
        table = New DataTable
    End Sub
    Public Sub AddColumn(ByVal FieldName As String, ByVal Width As Integer, ByVal Caption As String, ByVal Tipo As Type, Optional ByVal A As Object = Nothing, Optional ByVal B As Object = Nothing, Optional ByVal C As Object = Nothing, Optional ByVal D As Object = Nothing, Optional ByVal Formato As String = "")
        ' Only the field name and type are kept; width, caption, format and the other options are
        ' ignored.
        table.Columns.Add(FieldName, Tipo)
    End Sub
End Class
