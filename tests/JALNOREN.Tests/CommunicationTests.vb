''' <summary>The e-mail log (COMU11EM writes it, COMU11 / comu11g list and edit it) on erp_jalnoren.</summary>
<Collection("erp_jalnoren")>
Public Class CommunicationTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub SentMail_IsLoggedAgainstTheCustomerOfTheAddress()
        ' The customer has the same address as the message, so GetCodiceCliente can map it to that
        ' code.
        TestDb.Exec("INSERT INTO AN_ANAG (AN_COD, AN_RAGSOC, AN_EMAIL) VALUES ('C0001', 'ROSSI SRL', 'info@rossi.it')")
        ' as COMU11EM does after each message sent
        Dim K As New LormeTo.Comunicazioni_Chiave
        K.Canale = "EM"
        K.Oggetto = "Listino"
        K.IndirizzoDest = "info@rossi.it"
        K.DataCom = New Date(2025, 5, 6, 9, 30, 0)
        Dim C As New LormeTo.Comunicazioni(K, Nothing)
        C.CliFor = C.GetCodiceCliente("info@rossi.it", "")
        C.Note = "File Body : listino.html"
        ' The first argument to Salva is True here and False in the refusal test below.
        Assert.Equal(0, C.Salva(True, Nothing, Nothing))

        ' The stored row must carry the customer code resolved from the address.
        Assert.Equal("C0001", TestDb.Exec("SELECT LG_CLIFOR FROM LOG_COMUNICAZIONI WHERE LG_CANALE = 'EM' AND LG_OGGETTO = 'Listino'"))
        Dim R As New LormeTo.Comunicazioni(K, Nothing)
        Assert.True(R.Exist)
        Assert.Equal("File Body : listino.html", R.Note)
    End Sub

    <Fact>
    Public Sub LogWithoutAddress_IsRefused()
        Dim K As LormeTo.Comunicazioni_Chiave = New LormeTo.Comunicazioni_Chiave().GetKeyDefaultValue()
        K.Oggetto = "Listino"
        ' An empty address resolves to an empty customer code, and Salva returns a non-zero code
        ' and writes no row to LOG_COMUNICAZIONI.
        Assert.Equal("", New LormeTo.Comunicazioni(K, Nothing).GetCodiceCliente("", ""))
        Assert.NotEqual(0, New LormeTo.Comunicazioni(K, Nothing).Salva(False, Nothing, Nothing))
        Assert.Equal(0L, Convert.ToInt64(TestDb.Exec("SELECT COUNT(*) FROM LOG_COMUNICAZIONI")))
    End Sub

End Class
