''' <summary>The part's jobs on MariaDB, through the entities' own methods, without a premium licence.</summary>
<Collection("erp_lormeto")>
Public Class EntityTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub Customer_IsSavedAndReadBack()
        Dim A As New Anag
        A.DatiAnag.RagSoc = "ROSSI SRL"
        A.DatiAnag.Com = "MILANO"
        A.PartitaIva = "01234567897"
        A.Cliente = True
        Assert.Equal(0, A.Salva(True))
        Dim B As New Anag(A.Codice)
        Assert.True(B.Exist)
        Assert.Equal("ROSSI SRL", B.DatiAnag.RagSoc)
        Assert.Equal("01234567897", B.PartitaIva)
    End Sub

    <Fact>
    Public Sub FixedAsset_FirstYearDepreciationIsHalved()
        Dim C As New Cespite
        C.AnnoIns = 2024
        C.Importo_Acq = 10000
        C.Categoria_PercAO = 20
        C.Categoria_PercAA = 15
        Dim R As Cespite_CalcolaAmmortamento = C.CalcolaAmmortamento(New Date(2024, 12, 31))
        Assert.Equal(1000.0, R.ValAO)
        Assert.Equal(750.0, R.ValAA)
        ' From the fourth year the accelerated part is gone.
        Assert.Equal(0.0, C.CalcolaAmmortamento(New Date(2027, 12, 31)).ValAA)
    End Sub

    <Fact>
    Public Sub PremiumOnly_MultiLineDeliveryNoteIsRefused()
        Assert.False(GeaPRM.IsPremiumVersion(False, False, "test"))
        Dim D As New DDTClienti
        For i As Integer = 1 To 2
            Dim R As New DDTCliente_Riga
            R.SetDefault()
            R.Prodotto.DescrArt = "Riga " & i
            D.DDTCliente_Righe.Add(R)
        Next
        Assert.Equal(213, D.Salva(True))
        Assert.Equal(0L, Convert.ToInt64(TestDb.Scalar("SELECT COUNT(*) FROM BO_TESTATA")))
    End Sub

End Class
