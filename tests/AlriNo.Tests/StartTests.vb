Imports ClsB_Base
Imports Xunit

Public Class StartTests

    <Fact>
    Public Sub MainWpf_BuildsTheDataFolder_ReadsTheConnectionFromSettings_AndPicksTheEngine()
        TestDb.NewDatabase()
        ' First start: no DATI yet; the template DB_Vuoti.zip (holding CONFIG.XML) and SharpZipLib lie beside the program.
        Dim Folder As String = TestDb.NewProgramFolder(False)
        Dim Template As String = System.IO.Path.Combine(Folder, "tpl")
        System.IO.Directory.CreateDirectory(Template)
        System.IO.File.WriteAllText(System.IO.Path.Combine(Template, "CONFIG.XML"), TestDb.ConfigXml())
        Call New ICSharpCode.SharpZipLib.Zip.FastZip().CreateZip(System.IO.Path.Combine(Folder, "DB_Vuoti.zip"), Template, False, "")
        Dim ZipLib As String = GetType(ICSharpCode.SharpZipLib.Zip.FastZip).Assembly.Location
        System.IO.File.Copy(ZipLib, System.IO.Path.Combine(Folder, "ICSharpCode.SharpZipLib.dll"))

        TestDb.StartProgram(Folder)

        Assert.True(System.IO.Directory.Exists(System.IO.Path.Combine(Folder, "DATI", "IMMAGINI")))
        Assert.Equal(Folder & "\DATI\CONFIG.XML", [Global].APPLICATION_CONFIG)
        Assert.Equal(TestDb.ConnString, [Global].APPLICATION_DBCONNSTRING)
        Assert.Equal(TestDb.ConnString, [Global].CN_GlobalConnectionString)
        Assert.True(DBFunct.GetTipo_IsMySqlLike())
        Assert.Equal(ConnectionState.Open, [Global].CN_GlobalConnection.State)

        ' The structure check of BaseMenuWpf: the newest column New_SetMe names, then the version that
        ' the company settings window (util01) writes on its first OK, read back against GBL_VDB.
        LormeTo.Gea.GBL_VDB = 507
        Assert.Equal(CInt(ErrInt.NoErr), DBFunct.ExecuteSQL("select DO_SSCC from OR_DETTAGLIO WHERE 1 = 0"))
        DBFunct.ExecuteSQL("INSERT INTO TA_CONFIG (FIELDNAME, DESCFIELDNAME, VALORE) VALUES ('COMPANY_VDB', 'COMPANY_VDB', " & DBFunct.CSQL(LormeTo.Gea.GBL_VDB, ConvSQL.None) & ")")
        Dim VersioneDB As Integer = [Global].Conv(LormeTo.Gea.GetDBVersion(), VariantType.Integer, "")
        Assert.Equal(LormeTo.Gea.GBL_VDB, VersioneDB)
    End Sub

    <Fact>
    Public Sub SavedSettings_TheConnectionAndTheProgramsOwn_ComeBackAtTheNextStart()
        ' What the settings windows (util01, UTIL02) do on OK: the values in their variables, then SaveConfig.
        TestDb.NewDatabase()
        Dim Folder As String = TestDb.NewProgramFolder(True)
        TestDb.StartProgram(Folder)
        Dim Nuova As String = TestDb.ConnString.Replace("OPTION=3", "OPTION=18475")
        [Global].APPLICATION_DBCONNSTRING = Nuova
        LormeTo.Gea.GBL_ANJOLLY1 = "Zona di consegna"   ' a field of the settings window (UTIL02), kept in TA_CONFIG
        LormeTo.Gea.SaveConfig()
        LormeTo.Gea.GBL_ANJOLLY1 = ""

        TestDb.StartProgram(Folder)

        Assert.Equal(Nuova, [Global].APPLICATION_DBCONNSTRING)
        Assert.Equal("Zona di consegna", LormeTo.Gea.GBL_ANJOLLY1)
        Assert.Equal(ConnectionState.Open, [Global].CN_GlobalConnection.State)
    End Sub

End Class
