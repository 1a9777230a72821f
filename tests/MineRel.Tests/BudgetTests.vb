Imports MineRel

''' <summary>
''' The actual revenue and cost of a budget, on invoices of which only some carry a stored euro amount.
''' </summary>
Public Class BudgetTests

    ''' <summary>
    ''' Every test starts from a new database with the euro currency, invoice type FA that moves the
    ''' ledger, and budget P1 for customer C1 and supplier F1 over 2024.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
        Scalar("INSERT INTO TA_VALUTA (TA_COD, TA_DESCRI, TA_CAMBIO) VALUES (@p0, 'Euro', 1)", Gea.GetGBL_EURO)
        Scalar("INSERT INTO TA_TIPOFATTURA (TA_COD, TA_DESCRI, TA_MOVCONT) VALUES ('FA', 'Fattura', 1)")
        Scalar("INSERT INTO BU_BUDGET (BU_PROGETTO, BU_CONTO, BU_DESCRI, BU_DATASC, BU_DATAIN, BU_CLI, BU_FORN) VALUES ('P1', '', 'Sviluppo', '2024-12-31', '2024-01-01', 'C1', 'F1')")
    End Sub

    ''' <summary>
    ''' The key repeats the inserted budget row field by field: project P1, empty account,
    ''' description and end date 31/12/2024; any other date finds no budget.
    ''' </summary>
    Private Function Key() As Budget_Chiave
        Dim K As Budget_Chiave
        K.Progetto = "P1" : K.Conto = "" : K.Descri = "Sviluppo" : K.DataScad = #12/31/2024#
        Return K
    End Function

    <Fact>
    Public Sub Revenue_CountsInvoicesWithAndWithoutStoredEuroAmount()
        ' Invoice 1 stores 100 in both the currency and the euro column, invoice 2 stores 50 with
        ' a zero euro amount; expecting 100 + 50 = 150 means the second invoice is counted through
        ' its currency amount.
        Scalar("INSERT INTO FA_TFAT (TF_NUMERO, TF_TIPO_ES, TF_NUMERO_ES, TF_DATAFAT_ES, TF_CLIFAT, TF_PROGETTO, TF_VALUTA, TF_IMPONVAL, TF_IMPONLIRE) VALUES (1, 'A', 1, '2024-03-10', 'C1', 'P1', @p0, 100, 100), (2, 'A', 2, '2024-04-10', 'C1', 'P1', @p0, 50, 0)", Gea.GetGBL_EURO)

        Assert.Equal(150.0, New Budget(Key).GetRicavoConsuntivo())
    End Sub

    <Fact>
    Public Sub Cost_CountsInvoicesWithAndWithoutStoredEuroAmount()
        ' The same on supplier invoices: 420 with a stored euro amount plus 80 without one must
        ' give 500.
        Scalar("INSERT INTO FF_TFAT (TF_NUMERO, TF_TIPO, TF_TIPO_ES, TF_NUMERO_ES, TF_DATAFAT_ES, TF_FORN, TF_PROGETTO, TF_VALUTA, TF_IMPONVAL, TF_IMPONLIRE) VALUES (1, 'FA', 'B', 1, '2024-03-10', 'F1', 'P1', @p0, 420, 420), (2, 'FA', 'B', 2, '2024-04-10', 'F1', 'P1', @p0, 80, 0)", Gea.GetGBL_EURO)

        Assert.Equal(500.0, New Budget(Key).GetCostoConsuntivo())
    End Sub

    <Fact>
    Public Sub BankReconciliation_ReturnsItsConnection()
        ' One ledger line of 150 in DM_IMPDARE dated 11 March, a day after the bank line of 10
        ' March.
        Scalar("INSERT INTO MC_DMOV (DM_NUMERO, DM_PROGR, DM_CODPC, DM_DATAREG, DM_IMPDARE, DM_IMPAVERE) VALUES (77, 1, '1501001', '2024-03-11', 150, 0)")
        Dim K As MovimentiBancari_Chiave = New MovimentiBancari_Chiave().GetKeyDefaultValue()
        K.DataCont = #3/10/2024# : K.Importo = 150 : K.Segno = "C"
        Dim M As New MovimentiBancari(K)
        ' This first call stays outside the count, so connections opened once on first use are not
        ' taken for growth.
        M.RiconciliazioneAutomatica(K)
        ' Sessions on erp_minerel are counted through the server's process list; the connection
        ' Scalar opens for the count is there both times.
        Dim Before As Long = Convert.ToInt64(Scalar("SELECT COUNT(*) FROM information_schema.PROCESSLIST WHERE DB = 'erp_minerel'"))

        ' one call per imported bank line
        For i As Integer = 1 To 5
            Assert.Equal(77L, M.RiconciliazioneAutomatica(K))
        Next

        ' After five more calls, each still finding movement 77, the database has no more sessions
        ' than before, so repeated reconciliation leaves no connection open.
        Assert.True(Convert.ToInt64(Scalar("SELECT COUNT(*) FROM information_schema.PROCESSLIST WHERE DB = 'erp_minerel'")) <= Before)
    End Sub

End Class
