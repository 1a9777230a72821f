''' <summary>Vehicles (MAGA19 / MAGA09) through the Automobili record their windows edit, on erp_jalnoren.</summary>
<Collection("erp_jalnoren")>
Public Class VehicleTests

    ''' <summary>
    ''' The constructor runs before every test, so NewDatabase either builds the database or empties
    ''' the tables the tests write, TA_AUTO_TIPO among them; this is why each test inserts its own
    ''' vehicle type.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub Vehicle_NextRevisionIsCountedFromTheLastOne()
        TestDb.Exec("INSERT INTO TA_AUTO_TIPO (TA_DESCRI, TA_ANNI_PRIMA_REVISIONE, TA_ANNI_ALTRE_REVISIONI) VALUES ('AUTOVETTURA', 4, 2)")
        ' The plate is given in lower case with a space and read back below as "AB123CD", so the
        ' test expects the record to be stored under the plate in that form.
        Dim A As New Automobili("ab 123 cd")
        A.TipoVeicolo = "AUTOVETTURA"
        A.DATA_IMMATR = New Date(2018, 3, 15)
        A.DATAUltRevisione = New Date(2024, 6, 10)
        Assert.Equal(0, A.Salva(False))
        ' A last revision on 10 June 2024, plus the type's 2 years for later revisions, gives 10
        ' June 2026.
        Assert.Equal(New Date(2026, 6, 10), New Automobili("AB123CD").DATAProxRevisione)
    End Sub

    <Fact>
    Public Sub Vehicle_RevisionOn29February_NextFallsOn28February()
        TestDb.Exec("INSERT INTO TA_AUTO_TIPO (TA_DESCRI, TA_ANNI_PRIMA_REVISIONE, TA_ANNI_ALTRE_REVISIONI) VALUES ('AUTOVETTURA', 4, 2)")
        Dim A As New Automobili("CD456EF")
        A.TipoVeicolo = "AUTOVETTURA"
        A.DATA_IMMATR = New Date(2016, 2, 29)
        A.DATAUltRevisione = New Date(2024, 2, 29)
        Assert.Equal(0, A.Salva(False))
        ' 29 February 2024 plus 2 years lands in 2026, which has no 29 February, so the expected
        ' date is the 28th.
        Assert.Equal(New Date(2026, 2, 28), New Automobili("CD456EF").DATAProxRevisione)
    End Sub

End Class
