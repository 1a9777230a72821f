Imports ClsB_Base
Imports LormeTo
Imports Xunit

''' <summary>
''' The archives' jobs, each through the calls its window makes on OK (the windows themselves are WPF).
''' </summary>
Public Class ArchiviTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets an empty database and a
    ''' freshly started program with a DATI folder. Clearing GBL_WORKING_MONITOR here keeps messages
    ''' left by the start out of what a test reads.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
        TestDb.StartProgram(TestDb.NewProgramFolder(True))
        [Global].GBL_WORKING_MONITOR = ""
    End Sub

    <Fact>
    Public Sub CustomerAndSupplier_SavedAsTheirWindowSavesThem_GetOneLedgerAccountEach()
        ' AnagraficaWindow2.AssociaControlli(Write) with accounting on.
        Gea.GBL_CONTABILITA = True
        ' Gea.GBL_CONTABILITA is set before the record is built and saved, so the save runs with
        ' accounting on.
        Dim A As New Anag("C0001", True, Nothing, Nothing, Nothing, , Nothing, Nothing)
        A.DatiAnag.RagSoc = "Rossi Impianti"
        A.DatiAnag.Com = "Milano"
        A.PartitaIva = "01234567890"
        A.Cliente = True
        A.Fornitore = True

        ' A result of zero or below is how these tests read a successful save; the refused article
        ' further down returns a positive value.
        Assert.True(A.Salva(True, Nothing, Nothing, "C0001", False) <= 0)

        Dim R As New AnagRead("C0001", "*")
        Assert.True(R.Exist)
        Assert.Equal("Rossi Impianti", R.DatiAnag.RagSoc)
        ' Both flags were set, so one save should create two accounts in PC_PIANOCONTI, one under
        ' each code the object holds after the save.
        Assert.Equal(2L, CLng(TestDb.Scalar("SELECT COUNT(*) FROM PC_PIANOCONTI WHERE PC_COD IN (@p0, @p1)", A.ContoCliente, A.ContoFornitore)))
    End Sub

    <Fact>
    Public Sub Article_SavedAsItsWindowSavesIt_KeepsItsPrices_AndOneWithoutDescriptionIsRefused()
        ' ArticleEditWindow.AssociaControlli(fromControl): Salva(verify, , , code, rows, prices).
        Dim M As New Maga("ART100", True, True)
        M.Descri = "Quadro elettrico"
        M.Forn = "F01"
        M.PrezzoAcquisto.Prezzo = 80
        M.PrezzoVendita.Prezzo = 120
        Assert.True(M.Salva(False, Nothing, Nothing, "ART100", False, True) <= 0)

        Dim Senza As New Maga("ART101", True, True)
        Senza.PrezzoVendita.Prezzo = 5
        ' Without Descri the save must give a positive result. The last two asserts then show that
        ' nothing was written: no MA_ANAG article and no LS_LIST price row, even though a selling
        ' price was set.
        Assert.True(Senza.Salva(False, Nothing, Nothing, "ART101", False, True) > 0)

        Dim L As New Maga("ART100", , True)
        Assert.Equal("Quadro elettrico", L.Descri)
        Assert.Equal(80.0, L.PrezzoAcquisto.Prezzo, 2)
        Assert.Equal(120.0, L.PrezzoVendita.Prezzo, 2)
        Assert.False(New MagaRead("ART101").Exist)
        Assert.Equal(0L, CLng(TestDb.Scalar("SELECT COUNT(*) FROM LS_LIST WHERE LS_CODART = @p0", "ART101")))
    End Sub

    <Fact>
    Public Sub BillOfMaterials_ARowAddedInTheArticleWindow_IsStoredWithTheArticle()
        ' BomItemEditWindow: a component not in the archive is created with the row's description.
        Dim Riga As New Maga_DistintaBase
        Riga.CodFiglio = "VITE8"
        Riga.Descri = "Vite M8"
        Riga.Qta = 4
        ' The component is looked up first. Only when it does not exist is it saved with the row's
        ' description, and that happens before the parent's save.
        Dim Figlio As New Maga(Riga.CodFiglio, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        Assert.False(Figlio.Exist)
        Figlio.Descri = Riga.Descri
        Figlio.Salva(True, Nothing, Nothing, "", False, True)

        ' ArticleEditWindow: the row goes into DistintaBases, and the save rewrites the rows.
        Dim Padre As New Maga("STAFFA", True)
        Padre.Descri = "Staffa montata"
        ' The row is added through the list-view row management with GlobalManagementFunction.Add.
        ' The flag passed to Salva on the next line is what makes the save rewrite the stored rows
        ' from DistintaBases.
        Padre.DistintaBases = Padre.Load_WpfListView_RowManagement(GlobalManagementFunction.Add, "1", Padre.DistintaBases, Riga)
        Assert.True(Padre.Salva(False, Nothing, Nothing, "STAFFA", Padre.LoadListView_RowManagement_Accesso_Avvenuto, True) <= 0)

        Assert.Equal("Vite M8", New MagaRead("VITE8").Descri)
        Dim Letto As New Maga("STAFFA", True)
        Assert.Equal(1, Letto.DistintaBases.Count)
        Dim R As Maga_DistintaBase = Letto.DistintaBases(1)
        Assert.Equal("VITE8", R.CodFiglio)
        Assert.Equal(4.0, CDbl(R.Qta), 2)
    End Sub

    <Fact>
    Public Sub PriceList_MarkupFromPurchasePrice_SetsTheSellingPricesOfTheSelection()
        ' LIST11 "from purchase price": ComponiSELEZ's selection of the selling list 1.
        Dim M As New Maga("ART200", True, True)
        M.Descri = "Lampada"
        M.Forn = "F01"
        M.PrezzoAcquisto.Prezzo = 10
        M.PrezzoVendita.Prezzo = 11
        M.Salva(True, Nothing, Nothing, "ART200", False, True)

        ' The selection is selling list 1 of type 0, with a markup of 50 on the purchase price.
        ' For ART200 this gives 10 × 1.5 = 15, which replaces the old 11, and the purchase price
        ' stays 10. One row is matched, so the call returns 1.
        Dim Righe As Integer = New Listino(Nothing, Nothing).AggiornaPrezziConRicarico("DAACQ", "LS_LIST", "WHERE 0 = 0 AND LS_NUMLIS = 1 AND LS_TIPO = 0", 50, 0, False)

        Assert.Equal(1, Righe)
        Dim L As New Maga("ART200", , True)
        Assert.Equal(15.0, L.PrezzoVendita.Prezzo, 2)
        Assert.Equal(10.0, L.PrezzoAcquisto.Prezzo, 2)
    End Sub

    <Fact>
    Public Sub UserAndProfile_TheLoginChecksThePassword_AndTheMenuHidesWhatTheProfileDenies()
        ' A profile that may read the articles but not the customers (the rows USER13 / PermissionEditWindow write).
        TestDb.Scalar("INSERT INTO AN_PROFILO (AN_PROFILO, AN_FORMNAME, AN_FORMMOD, AN_LETTURA, AN_SCRITTURA, AN_LOG) VALUES ('MAGAZZ', 'ANAG11', '', 0, 0, 0), ('MAGAZZ', 'MAGA11', '', 1, 1, 0)")
        ' USER01: the user with that profile.
        Dim U As New Permessi("MARIO")
        U.Nome = "Mario Bianchi"
        U.Password = "segreta"
        U.Profilo = "MAGAZZ"
        Assert.True(U.Salva(True, , , "MARIO") <= 0)
        ' Profile checks start only once APPLICATION_FORMPERMIT_ENABLED is True, which
        ' StartProgram had set to False.
        [Global].APPLICATION_FORMPERMIT_ENABLED = True

        ' ChUser
        Assert.False(Gea.CaricaUtenteWindows("MARIO", "sbagliata"))
        Assert.True(Gea.CaricaUtenteWindows("MARIO", "segreta"))
        Assert.Equal("Mario Bianchi", [Global].GBLUSER_DESCRIPTION)

        ' The program's own menu group
        Dim Menu() As Global_AddInModule_Command = New DRATAVIO_AlriNo().GetMenu_Wpf(Nothing)
        ' The menu marks commands with NotAllowed instead of leaving them out. First throws if a
        ' command is missing, so both commands must be in the menu.
        Assert.True(Menu.First(Function(C) C.Command = "ANAG11").NotAllowed)
        Assert.False(Menu.First(Function(C) C.Command = "MAGA11").NotAllowed)
    End Sub

End Class
