''' <summary>
''' The attendance month card (PresenzeMese) and its payroll export, on the MariaDB test database.
''' </summary>
<Collection("db")>
Public Class AttendanceTests

    <Fact>
    Public Sub Month_LeaveDaysDividedByTheMinutesOfThatMonth()
        NewDatabase()
        AddEmployee("A1", "0001234")
        ' Half time through 2020 only: 240 minutes a day in March 2020, 480 today.
        Exec("UPDATE CA_ANAG SET AN_PARTTIME1 = 0.5, AN_PARTTIME1_DAL = '2020-01-01', AN_PARTTIME1_AL = '2020-12-31' WHERE AN_COD = 'A1'")
        Exec("INSERT INTO ST_GIOASS (GI_CODDIP, GI_ANNO, GI_MESE, GI_ASSENZA, GI_MMASS) VALUES ('A1', 2020, 3, 'FE', 960)")

        Dim M As New PresenzeMese("A1", 2020, 3)

        Assert.Equal(4.0F, M.GGFerieFatteNellAnno)
    End Sub

    <Fact>
    Public Sub Month_OtherAbsencesReadOnePerLine()
        NewDatabase()
        AddEmployee("A1", "0001234")
        Exec("INSERT INTO ST_GIORNATE (GI_CODDIP, GI_ANNO, GI_MESE) VALUES ('A1', 2020, 3)")
        Exec("INSERT INTO ST_GIOASS (GI_CODDIP, GI_ANNO, GI_MESE, GI_ASSENZA, GI_MMASS) VALUES ('A1', 2020, 3, 'XA', 60)")
        Exec("INSERT INTO ST_GIOASS (GI_CODDIP, GI_ANNO, GI_MESE, GI_ASSENZA, GI_MMASS) VALUES ('A1', 2020, 3, 'XB', 30)")

        Dim M As New PresenzeMese("A1", 2020, 3)

        Assert.Equal(2, ClsB_Base.Global.NRigheCampoMemo(M.ALTRE_ASSENZE))
        Assert.Equal("XB", Trim(ClsB_Base.Global.CampoMemoRigaColonna(M.ALTRE_ASSENZE, 2, 1, ";")))
    End Sub

    <Fact>
    Public Sub PayrollExport_FileNotWrittenIsReported()
        NewDatabase()
        AddEmployee("A1", "0001234")
        Exec("INSERT INTO ST_GIORNATE (GI_CODDIP, GI_ANNO, GI_MESE) VALUES ('A1', 2020, 3)")
        ' The name chosen is a folder, so no file can be written there.
        Dim Cartella As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "paghe_" & Guid.NewGuid.ToString("N"))
        System.IO.Directory.CreateDirectory(Cartella)

        Dim Esito As String = New PresenzeMese("", 0, 0).EsportaSWPaghe(Cartella, "STD", 2020, 3)

        Assert.NotEqual("", Esito)
    End Sub

End Class
