''' <summary>Service calls (CRM32 / ServiceTicketWindow) through CRM_Assistenze on erp_jalnoren.</summary>
<Collection("erp_jalnoren")>
Public Class ServiceTicketTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub NewCall_IsSavedWithItsDurationAndReadBack()
        Dim Key As CRM_Assistenze_Chiave
        Key.CliFor = "C0001"
        ' The call starts ten and a half minutes before the save, so the stored duration is about
        ' 10.5 minutes, and its text form begins with 10 minutes and thirty-odd seconds.
        Key.DataOraIn = Now.AddMinutes(-10).AddSeconds(-30)
        Dim A As New CRM_Assistenze(Key)
        A.Note_Pre = "Stampante ferma"
        Assert.Equal(0, A.Salva(False))

        ' The object is rebuilt from A.Chiave, the key as saved, not from the local Key.
        Dim B As New CRM_Assistenze(A.Chiave)
        Assert.True(B.Exist)
        Assert.Equal("Stampante ferma", B.Note_Pre)
        Assert.InRange(B.MinutiAss_N, 10.5, 10.6)
        Assert.StartsWith("10'3", B.MinutiAss)
        Assert.StartsWith("Assistenza eseguita da", B.LabelInfo)
    End Sub

    <Fact>
    Public Sub CallWithoutCustomer_IsRefused()
        ' The default key carries no customer, so the save is refused and CRM_ASSISTENZA stays
        ' empty.
        Dim Key As CRM_Assistenze_Chiave = New CRM_Assistenze_Chiave().GetKeyDefaultValue()
        Dim A As New CRM_Assistenze(Key)
        Assert.NotEqual(0, A.Salva(False))
        Assert.Equal(0L, Convert.ToInt64(TestDb.Exec("SELECT COUNT(*) FROM CRM_ASSISTENZA")))
    End Sub

End Class
