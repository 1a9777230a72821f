''' <summary>
''' The jobs of BelneNor (purchases) through the classes its windows call, on the MariaDB test database.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' NewDatabase drops and rebuilds erp_belnenor, so each test starts from the empty schema and
    ''' no row written by one test reaches another.
    ''' </summary>
    Public Sub New()
        NewDatabase()
    End Sub

    <Fact>
    Public Sub AddIn_ListsItsCodes()
        ' The menu array starts at index 0, which is not checked; UBound of 1 means there is
        ' exactly one command after it, at index 1.
        Dim Menu() As ClsB_Base.Global.Global_AddInModule_Command = New Global.BelneNor.BelneNor().GetMenu_Wpf(Nothing)
        Assert.Equal(1, UBound(Menu))
        Assert.Equal("FORN01V", Menu(1).Command)
        Assert.Equal("Inserimento Veloce Fatture Fornitori", Menu(1).Description)
    End Sub

    ''' <summary>What the supplier invoice window (FORN01) shows after each row: totals and the amounts due.</summary>
    <Fact>
    Public Sub SupplierInvoice_TotalsAndAmountsDue()
        Dim P As New Pagamento
        P.Descrizione = "30-60 GG"
        P.GGScad(1) = 30
        P.GGScad(2) = 60
        ' The payment terms are saved first under code P36, because the invoice below takes them
        ' by that code to build its instalments; 0 is the success result.
        Assert.Equal(0, P.Salva(True, Nothing, Nothing, "P36"))
        Dim F As New FatturaFornitore
        F.Pagam = "P36"
        F.Num_Es.Data = New Date(2026, 1, 15)
        F.FattureFornitore_Righe.Add(Riga(2, 50, 22))
        F.FattureFornitore_Righe.Add(Riga(1, 100, 10))
        ' Worked numbers: 2 × 50 at 22% and 1 × 100 at 10% give taxable 100 + 100 = 200 and tax 22
        ' + 10 = 32, so 232 in all, split over the two instalments of P36, which fall on the same
        ' day of the following two months.
        F.Valorizza()
        Assert.Equal(200.0, F.GetTotImpon())
        Assert.Equal(32.0, F.GetTotImpos())
        Assert.Equal(232.0, F.GetTotFat())
        Assert.Equal(2, F.CollScadenze.Count)
        Dim S1 As Scadenze = F.CollScadenze(1)
        Dim S2 As Scadenze = F.CollScadenze(2)
        Assert.Equal(232.0, S1.ImpRata + S2.ImpRata)
        Assert.Equal(New Date(2026, 2, 15), S1.DataScad)
        Assert.Equal(New Date(2026, 3, 15), S2.DataScad)
    End Sub

    Private Function Riga(ByVal Qta As Single, ByVal Prezzo As Double, ByVal PercIVA As Single) As FattureFornitore_Riga
        ' SetDefault runs before any article field is filled, so the values set below are not
        ' overwritten by defaults.
        Dim R As New FattureFornitore_Riga
        R.SetDefault()
        R.Prodotto.DescrArt = "Riga IVA " & PercIVA
        R.Prodotto.Qta.Qta = Qta
        R.Prodotto.Pre.Prezzo = Prezzo
        R.Prodotto.Iva.PercIVA = PercIVA
        Return R
    End Function

End Class
