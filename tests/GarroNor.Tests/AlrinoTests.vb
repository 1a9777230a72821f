Imports GarroNor

''' <summary>The library's jobs below the windows, on MariaDB, without a premium licence.</summary>
<Collection("erp_garronor")>
Public Class AlrinoTests

    ''' <summary>
    ''' Every test starts on a freshly dropped and rebuilt erp_garronor, so rows inserted by one
    ''' test never reach the next; the Collection attribute keeps the classes that share this
    ''' database from running in parallel.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub AddIn_IsCreatedAsTheProgramNamesItAndListsItsWindows()
        ' The add-in type is looked up by name in the library's assembly through reflection and
        ' created with its parameterless constructor.
        Dim T As Type = GetType(ALRINO).Assembly.GetType("GarroNor.DRATAVIO_GeaForm")
        Dim AddIn As ClsB_Base.Global.iBF_AddInModule = CType(Activator.CreateInstance(T), ClsB_Base.Global.iBF_AddInModule)
        Dim Codes As New List(Of String)
        For Each C As ClsB_Base.Global.Global_AddInModule_Command In AddIn.GetMenu_Wpf(Nothing)
            Codes.Add(C.Command)
        Next
        ' The first menu entry carries no command; the window codes follow in menu order.
        Assert.Equal({Nothing, "ANAGRIC_WPF", "MAGARIC_WPF", "RICMATR", "TABE08E_WPF"}, Codes.ToArray)
    End Sub

    <Fact>
    Public Sub StockQuery_MySqlBranch_GivesFreeAndAvailableStock()
        ' Article A1 is loaded with 120 and unloaded by 20, so its stock is 100, and at a cost of
        ' 2.5 its value is 250; the committed row, the two orders of different types and the two
        ' production lines with different process codes feed the free and available figures
        ' asserted below.
        TestDb.Execute("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_COSTO) VALUES ('A1', 'Vite', 2.5);" &
            "INSERT INTO MM_MOV (MM_NUMERO, MM_PROGR, MM_MAGAZ, MM_CODART, MM_QTACAR) VALUES (1, 1, 'MAGAZ', 'A1', 120);" &
            "INSERT INTO MM_MOV (MM_NUMERO, MM_PROGR, MM_MAGAZ, MM_CODART, MM_QTASCAR) VALUES (2, 1, 'MAGAZ', 'A1', 20);" &
            "INSERT INTO MM_IMPEGNATO (MM_MAGAZ, MM_CODART, MM_QTA) VALUES ('MAGAZ', 'A1', 10);" &
            "INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO, TO_MAGAZ) VALUES (1, 'OR', 'MAGAZ'), (2, 'OF', 'MAGAZ');" &
            "INSERT INTO OR_DETTAGLIO (DO_NUMERO, DO_PROGR, DO_ART, DO_QTA_UNMIS1, DO_QTACONS_UNMIS1) VALUES (1, 1, 'A1', 40, 10), (2, 1, 'A1', 20, 0);" &
            "INSERT INTO MM_PPROD_T (TM_NUMERO, TM_MAGAZ) VALUES (1, 'MAGAZ');" &
            "INSERT INTO MM_PPROD_D (MM_NUMERO, MM_PROGR, MM_CODART, MM_QTA, MM_CAUSALE_LAVORAZIONE) VALUES (1, 1, 'A1', 5, 'A'), (1, 2, 'A1', 7, 'E');")
        ' The generated SELECT stops before any WHERE clause, so the test appends its own filter
        ' on A1 and a GROUP BY over every non-aggregated column to get a single row.
        Dim Sql As String = ALRINO.CreaSelez_GiacenzaImpegnato(True, False) &
            " WHERE MM_MOV.MM_CODART = 'A1' GROUP BY MM_MOV.MM_MAGAZ, AN_ANAG.AN_RAGSOC, MM_MOV.MM_CODART, MA_ANAG.MA_DESCRI, MA_ANAG.MA_UNMIS1, MM_MOV.MM_VAR, MA_ANAG.MA_COSTO"
        Dim R As DataRow = TestDb.Row(Sql)
        Assert.Equal(100.0, CDbl(R("GIAC")))
        Assert.Equal(250.0, CDbl(R("VALORE")))
        Assert.Equal(60.0, CDbl(R("GIACNOIMPEG")))
        Assert.Equal(85.0, CDbl(R("DISPO")))
    End Sub

    <Fact>
    Public Sub OrderTypeList_KeepsPassiveOrActiveTypes_AndStaysValidWhenEmpty()
        ' With TA_TIPOORDINE empty the list still comes back as a parenthesised placeholder, so an
        ' IN clause built from it stays valid SQL.
        Assert.Equal(" ('??')", ALRINO.CSQL_GetElencoTipoOrdine("P"))
        ' TA_PASSIVI 1 marks OF as a passive type and 0 marks OR as active, so "P" selects only
        ' the first and "A" only the second.
        TestDb.Execute("INSERT INTO TA_TIPOORDINE (TA_COD, TA_PASSIVI) VALUES ('OF', 1), ('OR', 0)")
        Assert.Equal("( 'OF' )", ALRINO.CSQL_GetElencoTipoOrdine("P"))
        Assert.Equal("( 'OR' )", ALRINO.CSQL_GetElencoTipoOrdine("A"))
    End Sub

End Class
