''' <summary>Production defects (CRM41 / CRM42) through NonConformita on erp_jalnoren.</summary>
<Collection("erp_jalnoren")>
Public Class DefectTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub Defect_WithoutCodeTakesTheNextProgressive()
        Dim N As New NonConformita
        N.TipoNC = "01"
        N.DataSegn = New Date(2025, 4, 2)
        N.RifCliente = "Graffio sul pannello"
        ' IdNonConf is empty before Salva and filled in by it with the next progressive; the
        ' second defect must get a different one.
        Assert.Equal(0, N.Salva(False))
        Assert.NotEqual("", N.IdNonConf)
        Assert.Equal("Graffio sul pannello", New NonConformita(N.IdNonConf).RifCliente)

        Dim N2 As New NonConformita
        N2.TipoNC = "01"
        N2.DataSegn = New Date(2025, 4, 3)
        Assert.Equal(0, N2.Salva(False))
        Assert.NotEqual(N.IdNonConf, N2.IdNonConf)
    End Sub

    <Fact>
    Public Sub Defect_WithoutTypeIsRefused()
        Dim N As New NonConformita
        N.DataSegn = New Date(2025, 4, 2)
        ' Without TipoNC the save is refused and CRM_DIFETTI stays empty.
        Assert.NotEqual(0, N.Salva(False))
        Assert.Equal(0L, Convert.ToInt64(TestDb.Exec("SELECT COUNT(*) FROM CRM_DIFETTI")))
    End Sub

End Class
