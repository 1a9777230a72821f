Imports MineRel

''' <summary>Shipments of goods (DDT08 "Gestione Spedizioni/Ricezioni Merce", listed by DDT18) on erp_minerel.</summary>
Public Class ShipmentTests

    ''' <summary>
    ''' Rebuilds erp_minerel before each test, so the shipment saved here is the first one and takes
    ''' number 1. The test saves a sales shipment with one row and duplicates it. It then reloads
    ''' both the copy and the original to compare them.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub SalesShipment_GetsItsSsccOnSaveAndItsCopyTheNextOneWithTheSameRows()
        ' as the window saves a new sales shipment, then "Duplica"
        Dim S As New ImballoSSCC("", False, Nothing, Nothing, "", Nothing)
        S.TipoTrasporto = GEA_TipoListino.Vendite : S.CliForFat = "C1"
        Dim R As New Imballi_Riga
        R.SetDefault() : R.Prodotto.Art = "ART1" : R.NumColli = 3
        S.Imballi_Righe.Add(R)
        Assert.Equal(0, S.Salva(True, Nothing, Nothing, "", True))
        Dim Cod As String = S.SSCC
        Assert.Equal(18, Len(Cod))
        Assert.Equal(1L, S.Numero)

        Dim Copia As String = New ImballoSSCC(Cod, True, Nothing, Nothing, "", Nothing).CreaNuovoTrasportoVendita(False)
        ' The copy is the second shipment: its first 17 characters are the company prefix followed
        ' by the serial 0000002, and the 18th character is not compared.
        Assert.Equal(Gea.SSCC_PrefissoAzienda & "0000002", Left(Copia, 17))
        Dim L As New ImballoSSCC(Copia, True, Nothing, Nothing, "", Nothing)
        Assert.Equal("C1", L.CliForFat)
        Assert.Equal(1, L.Imballi_Righe.Count)
        Assert.Equal(3.0F, CType(L.Imballi_Righe(1), Imballi_Riga).NumColli)
        Assert.Equal(1, New ImballoSSCC(Cod, True, Nothing, Nothing, "", Nothing).Imballi_Righe.Count)
    End Sub

End Class
