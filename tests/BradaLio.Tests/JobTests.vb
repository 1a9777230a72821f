''' <summary>
''' One test per job of the shop screens, on the MariaDB database erp_bradalio: each list with the
''' fields and filters its window passes, through the LormeTo class the window loads it with.
''' </summary>
Public Class JobTests

    Public Sub New()
        TestDb.NewDatabase()
        ' Two customers are written for every test; the lists below filter on C1, so rows given to
        ' C2 show that the customer filter excludes them.
        Sql("INSERT INTO AN_ANAG (AN_COD, AN_RAGSOC) VALUES ('C1', 'Cliente Uno'), ('C2', 'Cliente Due')")
    End Sub

    <Fact>
    Public Sub AddIn_MenuHoldsTheShopCommands()
        Dim M As ClsB_Base.Global.Global_AddInModule_Command() = New Global.BradaLio.BradaLio().GetMenu_Wpf(Nothing)
        ' Skip(1) leaves out the first menu entry, so only the commands after it are compared, in
        ' their order.
        Dim Codes = M.Skip(1).Select(Function(C) C.Command).ToArray()
        Assert.Equal({"ORDI08PV", "ORDI08", "ORDI18_SH", "ORDI11_SH", "FATT11_SH", "SCAD12_SH"}, Codes)
    End Sub

    <Fact>
    Public Sub Invoices_ListShowsTheCustomersInvoicesOfThePeriodWithWhatIsStillDue()
        ' FATT11_SH: fields and WHERE as SalesInvoiceListWindow builds them on MariaDB
        Sql("INSERT INTO FA_TFAT (TF_NUMERO, TF_TIPO_ES, TF_NUMERO_ES, TF_DATAFAT_ES, TF_CLIFAT, TF_IMPONVAL, TF_IMPOSVAL) VALUES " &
            "(1, 'A', 5, '2024-03-10', 'C1', 1000, 220), (2, 'A', 6, '2023-12-31', 'C1', 50, 11), (3, 'A', 7, '2024-04-01', 'C2', 10, 2)")
        ' Only invoice 1 gets a totals row: 1220 due and 400 paid.
        Sql("INSERT INTO FA_TOTSCAD (TF_NUMERO, TF_SCAD_PAGATE, TF_SCAD_TOTIMPORTO, TF_SCAD_TOTIMPPAGATO) VALUES (1, 0, 1220, 400)")
        Dim Campi() As String = {"TF_NUMERO", "TF_TIPO_ES", "TF_NUMERO_ES", "TF_DATAFAT_ES", "TF_CLIFAT", "AN_ANAG.AN_RAGSOC",
            "TF_VALUTA", "TF_IMPONVAL", "TF_IMPOSVAL", "(TF_IMPONVAL + TF_IMPOSVAL) AS SALDOTOTFAT",
            "FA_TOTSCAD.TF_SCAD_PAGATE", "(TF_SCAD_TOTIMPORTO - TF_SCAD_TOTIMPPAGATO) AS DAPAGARE"}
        ' Of the three invoices only number 1 passes both filters: number 2 is C1's but dated
        ' before the range, and number 3 belongs to C2.
        Dim Where As String = "WHERE 0 = 0 AND TF_CLIFAT = " & CSQL("C1", ConvSQL.Stringa, False) &
            " AND TF_DATAFAT_ES BETWEEN " & CSQL(#1/1/2024#, ConvSQL.Data, False) & " AND " & CSQL(#12/31/2024#, ConvSQL.Data, False) &
            " ORDER BY TF_DATAFAT_ES DESC, TF_NUMERO_ES DESC "

        Dim T As DataTable = Lista(New FatturaClienti, Where, Campi)
        Assert.Equal(1, T.Rows.Count)
        ' A joined field written as AN_ANAG.AN_RAGSOC comes back as the column AN_ANAG_AN_RAGSOC,
        ' with the dot turned into an underscore.
        Assert.Equal("Cliente Uno", T.Rows(0)("AN_ANAG_AN_RAGSOC"))
        ' SALDOTOTFAT is taxable plus tax: 1000 + 220 = 1220.
        Assert.Equal(1220.0, CDbl(T.Rows(0)("SALDOTOTFAT")))
        ' DAPAGARE is the instalment total less what is paid: 1220 − 400 = 820.
        Assert.Equal(820.0, CDbl(T.Rows(0)("DAPAGARE")))
    End Sub

    <Fact>
    Public Sub Orders_ListShowsTheCustomersOpenOrders()
        ' ORDI11_SH with "not evaded" ticked
        Sql("INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO_ES, TO_NUMERO_ES, TO_DATAORD, TO_CLIFAT, TO_EVASO) VALUES " &
            "(1, 'A', 1, '2024-05-02', 'C1', 0), (2, 'A', 2, '2024-05-03', 'C1', 1), (3, 'A', 3, '2024-05-04', 'C2', 0)")
        Dim Campi() As String = {"TO_NUMERO", "TO_TIPO_ES", "TO_NUMERO_ES", "TO_DATAORD", "TO_STATO", "TO_TIPO", "TO_CLIFAT", "AN_ANAG.AN_RAGSOC", "TO_RAGSOC", "TO_VSRIF"}
        ' The same filters are written here with the numeric form of the CSQL conversion; with
        ' TO_EVASO false only order 1 is left, since order 2 is evaded and order 3 belongs to C2.
        Dim Where As String = "WHERE 0 = 0 AND TO_CLIFAT = " & DBFunct.CSQL("C1", 1) &
            " AND TO_DATAORD BETWEEN " & DBFunct.CSQL(#1/1/2024#, 3) & " AND " & DBFunct.CSQL(#12/31/2024#, 3) &
            " AND TO_EVASO = " & DBFunct.CSQL(False, 2) & " ORDER BY TO_DATAORD DESC, TO_NUMERO_ES DESC"

        Dim T As DataTable = Lista(New OrdineClienti(Nothing), Where, Campi)
        Assert.Equal(1, T.Rows.Count)
        Assert.Equal(1L, CLng(T.Rows(0)("TO_NUMERO")))
        Assert.Equal("Cliente Uno", T.Rows(0)("AN_ANAG_AN_RAGSOC"))
    End Sub

    <Fact>
    Public Sub OrderRequest_SavedWithItsLineAndListedAmongTheRequests()
        ' ORDI08 saves the request as its OK button does; ORDI18_SH lists it and reopens it with its lines
        Dim R As New WWW_ECommerce(0, False, Nothing, Nothing)
        ' The request's document type is taken from the program's order-type setting, so it is
        ' saved as an order.
        R.TipoDocumento = Gea.GetGBL_TIPOORDINE_ORDINE()
        R.CliForFat = "C1" : R.CliForDest = "C1"
        ' The codes are assigned and then passed to both Cambio methods; the list check below
        ' expects TO_RAGSOC to hold the customer's name afterwards.
        R.CambioCliForFat("C1") : R.CambioCliForDest("C1")
        Dim Riga As WWW_ECommerce_Riga = Nothing
        ' Riga is a value type: it can start from Nothing and still take SetDefault, and Add below
        ' stores it only after all its fields are filled.
        Riga.SetDefault()
        Riga.Prodotto.Art = "ART1" : Riga.Prodotto.DescrArt = "Articolo uno" : Riga.Prodotto.Qta.Qta = 3
        R.WWW_ECommerce_Righe.Add(Riga)
        ' SaveDetails:=True writes the row along with the head, which the reload at the end of the
        ' test depends on; 0 means saved.
        Assert.Equal(0, R.Salva(True, SaveDetails:=True))

        ' The range runs from a year before today up to today, and the test expects the request
        ' saved just now to be dated inside it.
        Dim Where As String = "WHERE 0 = 0 AND TO_CLIFAT = " & CSQL("C1", ConvSQL.String, False) &
            " AND TO_DATAORD BETWEEN " & CSQL(Now.Date.AddYears(-1), ConvSQL.Date, False) & " AND " & CSQL(Now.Date, ConvSQL.Date, False) &
            " ORDER BY TO_DATAORD DESC, TO_NUMERO DESC"
        ' This instance is built with six arguments, unlike the four-argument one saved above;
        ' only its grid query is used here.
        Dim T As DataTable = Lista(New WWW_ECommerce(0, False, Nothing, Nothing, Nothing, Nothing), Where,
            {"TO_NUMERO", "TO_DATAORD", "TO_CLIFAT", "TO_RAGSOC", "TO_INDI", "TO_COM", "TO_TIPO", "TO_EVASO"})
        Assert.Equal(1, T.Rows.Count)
        Assert.Equal("Cliente Uno", T.Rows(0)("TO_RAGSOC"))

        ' The request is read back by the number its save assigned; the collection of rows counts
        ' from 1, so the single row is at index 1.
        Dim Letta As New WWW_ECommerce(R.Numero, True, Nothing, Nothing)
        Assert.Equal(1, Letta.WWW_ECommerce_Righe.Count)
        Assert.Equal("ART1", CType(Letta.WWW_ECommerce_Righe(1), WWW_ECommerce_Riga).Prodotto.Art)
    End Sub

    <Fact>
    Public Sub Schedules_ListShowsTheCustomersOpenInstalments()
        ' SCAD12_SH with "open only" ticked and the default (no) date bounds
        Sql("INSERT INTO SC_SCADENZIARIO (SC_TIPO, SC_CLIFOR, SC_DATASCAD, SC_NUMDOC, SC_IMPORTO, SC_IMPPAGATO, SC_PAGATO) VALUES " &
            "('0', 'C1', '2024-06-30', 5, 610, 0, 0), ('0', 'C1', '2024-07-31', 5, 610, 610, 1), ('1', 'C1', '2024-06-30', 9, 100, 0, 0), ('0', 'C2', '2024-06-30', 7, 50, 0, 0)")
        ' Get_QS_SCADUTA supplies one more computed field, and the test expects its column to be
        ' named W_SCADUTA.
        Dim Campi() As String = {"SC_CLIFOR", "AN_ANAG.AN_RAGSOC", "SC_DATASCAD", "SC_TIPODOC", "SC_NUMDOC", "SC_DATADOC", "SC_IMPORTO", "SC_IMPPAGATO", "SC_PAGATO",
            New Scadenzario(Nothing).Get_QS_SCADUTA()}
        ' The test expects only the first of the four instalments: the second is fully paid, the
        ' third has a different SC_TIPO, and the fourth belongs to C2.
        Dim Where As String = "WHERE 0 = 0 AND SC_CLIFOR = " & CSQL("C1", ConvSQL.Stringa) &
            " AND SC_TIPO = " & CSQL(GEA_TipoScadenze.Attive, ConvSQL.YesOnlyNumbers) &
            " AND ((SC_IMPPAGATO <> SC_IMPORTO) AND (SC_PAGATO = " & CSQL(False, ConvSQL.YesBoolean) & ")) ORDER BY SC_DATASCAD"

        Dim T As DataTable = Lista(New Scadenzario(Nothing), Where, Campi)
        Assert.Equal(1, T.Rows.Count)
        Assert.Equal(610.0, CDbl(T.Rows(0)("SC_IMPORTO")))
        Assert.Equal("Cliente Uno", T.Rows(0)("AN_ANAG_AN_RAGSOC"))
        Assert.True(T.Columns.Contains("W_SCADUTA"))
    End Sub

End Class
