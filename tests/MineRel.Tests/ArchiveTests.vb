Imports MineRel

''' <summary>The document archive (GED01/GED31) on erp_minerel.</summary>
Public Class ArchiveTests

    ''' <summary>
    ''' Each test gets a new erp_minerel database built from the schema file, so rows and settings
    ''' left by another test never reach this one.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub DocumentArchive_SavedDocumentKeepsItsFileUntilDeleted()
        ' The archive folder under the temp path needs its DOCUMENTI subfolder before a file can
        ' be copied in; CreateDirectory does nothing when it already exists.
        Dim Cartella As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "minerel_ged")
        System.IO.Directory.CreateDirectory(System.IO.Path.Combine(Cartella, "DOCUMENTI"))
        Gea.GEA_APPL_GED_FOLDER = Cartella
        Dim Orig As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "contratto.pdf")
        System.IO.File.WriteAllText(Orig, "pdf")
        Dim K As GED_Documenti_Chiave = New GED_Documenti_Chiave().GetKeyDefaultValue()
        K.TipoDoc = "DOC" : K.NomeFile = "contratto.pdf"

        ' as the archive window saves: the row, then the file copied in under the archive's name
        Dim G As New GED_Documenti(K)
        G.CliFor = "C1" : G.Note = "Contratto" : G.Attivo = True
        Assert.Equal(0, G.Salva(True))
        ' Saving writes only the row; the test copies the file itself, as the window does, and
        ' overwrites any copy left by an earlier run.
        ClsB_Base.IOFileCopy(Orig, G.GetFileName(), True)
        Assert.True(System.IO.File.Exists(G.GetFileName()))
        Assert.Equal("Contratto", New GED_Documenti(K).Note)

        ' Deleting through a new instance checks that Elimina removes both the stored row and the
        ' archived file, not only the object in memory.
        Call New GED_Documenti(K).Elimina(K, True)
        Assert.False(New GED_Documenti(K).Exist)
        Assert.False(System.IO.File.Exists(G.GetFileName()))
    End Sub

End Class
