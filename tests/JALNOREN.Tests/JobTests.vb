''' <summary>
''' The CRM jobs through the classes their windows call: contacts (CRM31/CRM01), repairs (CRM33/CRM03),
''' production defects (CRM41/CRM42), vehicles (MAGA19/MAGA09) and the add-in's menu, on erp_jalnoren.
''' </summary>
<Collection("erp_jalnoren")>
Public Class JobTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub Contact_IsSavedAndReadBackByItsKey()
        Dim K As CRM_Contatti_Chiave
        K.CliFor = "C0001"
        K.NomeContatto = "Mario Bianchi"
        K.Data = New Date(2025, 4, 2)
        K.Ora = "10:30"
        Dim C As New CRM_Contatti(K)
        C.Email = "mario@bianchi.it"
        C.Note_Pre = "Chiede offerta"
        Assert.Equal(0, C.Salva(False))

        Dim R As New CRM_Contatti(K)
        Assert.True(R.Exist)
        Assert.Equal("mario@bianchi.it", R.Email)
        Assert.Equal("Chiede offerta", R.Note_Pre)
    End Sub

    <Fact>
    Public Sub Contact_WithSpaceInEmailIsRefused()
        Dim C As New CRM_Contatti(New CRM_Contatti_Chiave().GetKeyDefaultValue())
        C.Email = "mario @bianchi.it"
        Assert.NotEqual(0, C.Salva(False))
        Assert.Equal(0L, Convert.ToInt64(TestDb.Exec("SELECT COUNT(*) FROM CRM_CONTATTI")))
    End Sub

    <Fact>
    Public Sub Repair_StartsInProgressAndTheShippedStatusClosesIt()
        Dim K As CRM_Lavorazioni_Chiave
        K.CliFor = "C0001"
        K.DataOraIn = New Date(2025, 4, 2, 9, 0, 0)
        Dim L As New CRM_Lavorazioni(K)
        Assert.Equal(Gea.GBL_STATOORDINE_INLAVORAZIONE, L.Stato)
        Assert.Equal(0, L.Salva(False))
        Assert.False(New CRM_Lavorazioni(K).Evaso)

        L.Stato = Gea.GBL_STATOORDINE_EVASO
        Assert.Equal(0, L.Salva(False))
        Assert.True(New CRM_Lavorazioni(K).Evaso)
    End Sub

    <Fact>
    Public Sub Defect_WithoutCodeTakesTheNextProgressive()
        Dim N As New NonConformita
        N.TipoNC = "01"
        N.DataSegn = New Date(2025, 4, 2)
        N.RifCliente = "Graffio sul pannello"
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
        Assert.NotEqual(0, N.Salva(False))
        Assert.Equal(0L, Convert.ToInt64(TestDb.Exec("SELECT COUNT(*) FROM CRM_DIFETTI")))
    End Sub

    <Fact>
    Public Sub Vehicle_NextRevisionIsCountedFromTheLastOne()
        TestDb.Exec("INSERT INTO TA_AUTO_TIPO (TA_DESCRI, TA_ANNI_PRIMA_REVISIONE, TA_ANNI_ALTRE_REVISIONI) VALUES ('AUTOVETTURA', 4, 2)")
        Dim A As New Automobili("ab 123 cd")
        A.TipoVeicolo = "AUTOVETTURA"
        A.DATA_IMMATR = New Date(2018, 3, 15)
        A.DATAUltRevisione = New Date(2024, 6, 10)
        Assert.Equal(0, A.Salva(False))
        Assert.Equal(New Date(2026, 6, 10), New Automobili("AB123CD").DATAProxRevisione)
    End Sub

    <Fact>
    Public Sub AddIn_MenuHoldsTheCrmCommands()
        Dim M As ClsB_Base.Global.Global_AddInModule_Command() = New JALNOREN().GetMenu_Wpf(Nothing)
        Dim Codes = M.Skip(1).Where(Function(C) Not C.NotAllowed).Select(Function(C) C.Command).ToArray()
        Assert.Equal({"CRM00", "CRM34", "CRM31", "CRM32", "CRM33", "CRM41", "COMU11"}, Codes)
    End Sub

End Class
