''' <summary>
''' One test per job of RentaRen (the code tables), on the MariaDB database erp_rentaren, through the
''' classes its windows and its add-in class call.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Each test starts from a freshly rebuilt erp_rentaren.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub AddIn_FillsTheComboOfTheCodeTableItsCallerNames()
        ' The zone list is one global string with its entries separated by CRLF; here there are
        ' two.
        Gea.GBL_LISTE_ZONA = "Nord" & vbCrLf & "Sud"
        Dim CB As New FakeCombo
        ' The add-in is reached by name through DoSomething and gets FakeCombo in place of a WPF
        ' combo. An empty string back is the success the assertion expects.
        Assert.Equal("", New Global.RentaRen.RentaRen().DoSomething("SetComboBoxTA_ZONA", CB, Nothing))
        Assert.Equal(3, CB.Items.Count)   ' the empty entry, then each zone
        ' Index 0 is the empty entry, so index 2 is the second zone. Value is read late-bound on
        ' whatever object the filler added.
        Assert.Equal("Sud", CB.Items(2).Value)
    End Sub

    <Fact>
    Public Sub CodeTableEditor_SavesARowReadsItBackAndDeletesIt()
        ' as the code/description window (TABE08CD_WPF, TABE08PC_WPF) saves a new row
        Dim T As New TabellaCD("TA_PRCONT", "")
        T.Descri = "Protocollo"
        Assert.Equal(0, T.Salva(True, Nothing, Nothing, "01"))
        Assert.Equal("Protocollo", New TabellaCD("TA_PRCONT", "01").Descri)

        ' The row is deleted through a fresh object loaded with code 01, as a window would do
        ' after reopening it.
        Call New TabellaCD("TA_PRCONT", "01").Elimina("01", True, Nothing, True)
        Assert.False(New TabellaCD("TA_PRCONT", "01").Exist)
    End Sub

    <Fact>
    Public Sub CbiCausal_IsRefusedWithAnUnknownCounterpartAndSavedWithAKnownOne()
        ' The counterpart is an account code that the chart does not hold yet.
        Dim C As New CausaleCBI("")
        C.Descri = "Bonifico" : C.Controp = "1501001"
        ' The save must return non-zero, and the reload below must find no causal 48.
        Assert.NotEqual(0, C.Salva(False, Nothing, Nothing, "48"))
        Assert.False(New CausaleCBI("48").Exist)

        ' Once the account is in PC_PIANOCONTI, the same object saves and reads back its
        ' counterpart.
        Scalar("INSERT INTO PC_PIANOCONTI (PC_COD, PC_DESCR) VALUES ('1501001', 'Banca')")
        Assert.Equal(0, C.Salva(False, Nothing, Nothing, "48"))
        Assert.Equal("1501001", New CausaleCBI("48").Controp)
    End Sub

    <Fact>
    Public Sub PaymentTerms_SavedAsTheWindowDoes_GiveMonthEndInstalmentsToDocuments()
        Dim P As New Pagamento("")
        P.Descrizione = "Ri.Ba. 30/60 FM" : P.Modalita = "RB"
        ' Instalments at 30 and 60 days, pay day 75.
        P.GGScad(1) = 30 : P.GGScad(2) = 60 : P.GGPag = 75
        Assert.Equal(0, P.Salva(False, Nothing, Nothing, "R36"))

        Dim R As Pagamento = Gea.GetPagam("R36")   ' the terms as a document takes them
        Assert.Equal(30, R.GGPag)                   ' past 59 days the pay day is the month end
        ' The expected dates are month ends. Worked: 15 Jan 2026 + 30 days = 14 Feb, giving 28
        ' Feb; + 60 days = 16 Mar, giving 31 Mar.
        Dim S As Collection = R.CalcolaScadenze(100, New Date(2026, 1, 15))
        Assert.Equal(New Date(2026, 2, 28), CType(S(1), Scadenze).DataScad)
        Assert.Equal(New Date(2026, 3, 31), CType(S(2), Scadenze).DataScad)
    End Sub

    <Fact>
    Public Sub EuChart_NeedsACodeAndKeepsTaxonomyAndNotesInTheirColumns()
        Dim C As New PianoCEE("")
        C.Descri = "Crediti verso clienti" : C.TassionomiaXBRL = "itcc-ci:CreditiClienti" : C.Note = "entro l'esercizio"
        ' Saving without a code must return non-zero. The same object then saves once the code
        ' CII1 is passed.
        Assert.NotEqual(0, C.Salva(False))
        Assert.Equal(0, C.Salva(False, Nothing, Nothing, "CII1"))

        Dim R As New PianoCEE("CII1")
        Assert.True(R.IsMastro)   ' a new account is a ledger unless cleared
        ' The taxonomy value is read straight from the PC_NOTE column, while the note is read back
        ' through the Note property.
        Assert.Equal("itcc-ci:CreditiClienti", Scalar("SELECT PC_NOTE FROM PC_PIANOCEE WHERE PC_CODCEE = 'CII1'"))
        Assert.Equal("entro l'esercizio", R.Note)
    End Sub

    <Fact>
    Public Sub Shift_TimesSavedAsTheWindowDoesAreStoredAsTimeAndText()
        Dim T As New Turni("")
        T.Descri = "Mattino"
        T.Ent = #8:30:00 AM# : T.Usc = #12:45:00 PM#
        ' ConvOS gives the text form of each time. Both the Date and the text fields are set
        ' before saving.
        T.Ent_S = ConvOS(T.Ent) : T.Usc_S = ConvOS(T.Usc)
        Assert.Equal(0, T.Salva(False, Nothing, Nothing, "M1"))

        Dim R As New Turni("M1")
        ' The text form reads back with a two-digit hour and a dot as separator.
        Assert.Equal("08.30", R.Ent_S)
        Assert.Equal(12, R.Usc.Hour) : Assert.Equal(45, R.Usc.Minute)
        ' The raw column check shows the text form is stored, not only derived on load.
        Assert.Equal("12.45", Scalar("SELECT TU_USC_STRING FROM TU_TURNI WHERE TU_COD = 'M1'"))
    End Sub

    <Fact>
    Public Sub WebUser_FirstMustBeAnAdministratorAndAdminCannotBeDeleted()
        Dim U As New WWW_Permessi("")
        U.Nome = "Rossi" : U.Password = "x1"
        ' The first user saved must be an administrator, so this non-admin save must return
        ' non-zero.
        Assert.NotEqual(0, U.Salva(False, Nothing, Nothing, "ROSSI"))   ' no administrator yet

        Dim A As New WWW_Permessi("")
        A.Nome = "Amministratore" : A.Password = "a1" : A.Profilo = "ADMIN"
        Assert.Equal(0, A.Salva(False, Nothing, Nothing, "ADMIN"))
        Assert.True(New WWW_Permessi("ADMIN").Admin)                      ' the ADMIN profile makes it one
        ' The same object U now saves, because an administrator exists.
        Assert.Equal(0, U.Salva(False, Nothing, Nothing, "ROSSI"))

        ' Elimina is called on ADMIN. The next line asserts the row is still there.
        Call New WWW_Permessi("ADMIN").Elimina("ADMIN")
        Assert.True(New WWW_Permessi("ADMIN").Exist)
    End Sub

    <Fact>
    Public Sub SizesAndColours_ListIsRewrittenFromTheTypedLinesAndDeleted()
        ' as TABE02TC's OK button does: the list's rows are replaced by the lines typed, in their order
        For Each Righe As String() In {New String() {"XL", "S", "M"}, New String() {"S", "M"}}
            ' The list S1 is saved twice: first with XL, S, M and then with S, M. Reading back
            ' only the second set shows the rows are replaced, not added to.
            Dim T As New TaglieColori("T", "S1", True, Nothing, Nothing, False, Nothing)
            ' The rows loaded with the list are cleared first, so only the typed lines are saved.
            T.TaglieColori_Righe.Clear()
            For Each D As String In Righe
                Dim R As New TaglieColori_Riga
                R.Descri = D
                T.TaglieColori_Righe.Add(R)
            Next
            Assert.Equal(0, T.Salva(True, Nothing, Nothing, "", True))
        Next
        Dim L As New TaglieColori("T", "S1", True, Nothing, Nothing, False, Nothing)
        ' Both order and content are checked: S, M.
        Assert.Equal({"S", "M"}, L.TaglieColori_Righe.Cast(Of TaglieColori_Riga).Select(Function(r) r.Descri).ToArray())

        Call New TaglieColori("T", "S1", True, Nothing, Nothing, False, Nothing).Elimina("S1", Nothing, True, Nothing)
        ' After the delete, no row of TA_TAGLIECOLORI remains.
        Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM TA_TAGLIECOLORI")))
    End Sub

    <Fact>
    Public Sub BankAccount_OpensItsBankAndBillsAccountsInTheChartOfAccounts()
        Dim C As New ContoCorrente("")
        C.CC.Banca = "Banca Test" : C.CC.Sportello = "Milano"
        C.CC.Abi = "3069" : C.CC.Cab = "9400" : C.CC.NumCC = "1234"
        ' Saves bank account 001 with its ABI, CAB and account number.
        Assert.Equal(0, C.Salva(False, Nothing, Nothing, "001"))

        Dim R As New ContoCorrente("001")
        ' The ABI typed as 3069 reads back padded to five digits.
        Assert.Equal("03069", R.CC.Abi)
        ' 27 characters is the length of an Italian IBAN, so an IBAN is built on save from the
        ' fields given.
        Assert.Equal(27, Len(R.CC.IBAN))
        ' Saving the bank account also opens these two chart accounts, their descriptions taken
        ' from the bank name.
        Assert.Equal("Banca Test", New Conti("1501001").Descr)
        Assert.Equal("PORTAFOGLIO Banca Test", New Conti("1101001").Descr)
    End Sub

    <Fact>
    Public Sub Currency_IsRefusedWithoutARoundingStepUpToOneAndAPositiveRate()
        Dim V As New Valuta("")
        V.Descrizione = "Dollaro USA"
        ' Three rejected cases, given as (rounding, rate): (0, 1.1) has no rounding step, (2, 1.1)
        ' has a step above 1, and (0.01, 0) has no positive rate. Each must return non-zero.
        For Each Caso As Single() In {New Single() {0, 1.1F}, New Single() {2, 1.1F}, New Single() {0.01F, 0}}
            V.Arrotondamento = Caso(0) : V.Cambio = Caso(1)
            Assert.NotEqual(0, V.Salva(False, Nothing, Nothing, "USD"))
        Next
        ' A step of 0.01 and a rate of 1.1 pass, and the rate reads back unchanged.
        V.Arrotondamento = 0.01F : V.Cambio = 1.1F
        Assert.Equal(0, V.Salva(False, Nothing, Nothing, "USD"))
        Assert.Equal(1.1F, New Valuta("USD").Cambio)
    End Sub

End Class

''' <summary>A combo box that takes the items a filler adds (the WPF one does not run on this runtime).</summary>
Public Class FakeCombo
    ''' <summary>
    ''' Items is an untyped ArrayList, so whatever the filler adds is kept and read back late-bound.
    ''' </summary>
    Public Items As New ArrayList
End Class
