''' <summary>Appointments of the CRM contact class (CRM_Contatti) moved to another date, on erp_jalnoren.</summary>
<Collection("erp_jalnoren")>
Public Class AppointmentTests

    ''' <summary>
    ''' Each test runs on a freshly rebuilt erp_jalnoren, so no appointment carries over.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub Appointment_MovedAsTheListWindowDoes_GetsTheNewDateAndTheMoveNote()
        ' The key is declared without New and its fields are set directly, so it is a value type.
        Dim K As CRM_Contatti_Chiave
        K.CliFor = "C0001"
        K.NomeContatto = "Mario Bianchi"
        K.Data = New Date(2025, 4, 2)
        K.Ora = "10:30"
        Assert.Equal(0, New CRM_Contatti(K).Salva(False))

        ' A move replaces the record under the old key: the old key no longer exists, the new one
        ' does, and its post-note begins with the move text.
        Assert.True(New CRM_Contatti(K).SpostaAppuntamento(New Date(2025, 4, 9), "11:00"))
        Assert.False(New CRM_Contatti(K).Exist)
        K.Data = New Date(2025, 4, 9)
        K.Ora = "11:00"
        Dim R As New CRM_Contatti(K)
        Assert.True(R.Exist)
        Assert.StartsWith("Spostato dal ", R.Note_Post)
    End Sub

    <Fact>
    Public Sub MovedAppointment_EditedAndSavedAfterTheMove_KeepsTheMoveNote()
        Dim K As CRM_Contatti_Chiave
        K.CliFor = "C0001"
        K.NomeContatto = "Mario Bianchi"
        K.Data = New Date(2025, 4, 2)
        K.Ora = "10:30"
        Dim C As New CRM_Contatti(K)
        C.Note_Post = "Offerta inviata"
        Assert.Equal(0, C.Salva(False))

        ' C still holds the original key when it is moved, so this checks that the object switches
        ' to the moved key and the later save does not bring back the old record.
        Assert.True(C.SpostaAppuntamento(New Date(2025, 4, 9), "11:00"))
        C.Email = "mario@bianchi.it"
        Assert.Equal(0, C.Salva(False))

        ' C.Chiave is read after the move, so it is the new key; the note must hold the move text
        ' first and the earlier note at its end.
        Dim R As New CRM_Contatti(C.Chiave)
        Assert.True(R.Exist)
        Assert.StartsWith("Spostato dal ", R.Note_Post)
        Assert.EndsWith("Offerta inviata", R.Note_Post)
    End Sub

End Class
