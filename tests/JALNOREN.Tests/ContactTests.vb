''' <summary>Contacts (CRM31 / CRM01) and repairs (CRM33 / CRM03) through CRM_Contatti and CRM_Lavorazioni on erp_jalnoren.</summary>
<Collection("erp_jalnoren")>
Public Class ContactTests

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
        ' 0 means saved; a new object built from the same key must load the same fields from the
        ' database.
        Assert.Equal(0, C.Salva(False))

        Dim R As New CRM_Contatti(K)
        Assert.True(R.Exist)
        Assert.Equal("mario@bianchi.it", R.Email)
        Assert.Equal("Chiede offerta", R.Note_Pre)
    End Sub

    <Fact>
    Public Sub Contact_WithSpaceInEmailIsRefused()
        ' The default key is enough here because the address check refuses the save before any row
        ' is written, as the row count shows.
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
        ' A new repair starts as in progress and is not closed, either in memory or after saving.
        Assert.Equal(Gea.GBL_STATOORDINE_INLAVORAZIONE, L.Stato)
        Assert.Equal(0, L.Salva(False))
        Assert.False(New CRM_Lavorazioni(K).Evaso)

        ' Setting the shipped status and saving again is what makes a reloaded repair report
        ' Evaso.
        L.Stato = Gea.GBL_STATOORDINE_EVASO
        Assert.Equal(0, L.Salva(False))
        Assert.True(New CRM_Lavorazioni(K).Evaso)
    End Sub

End Class
