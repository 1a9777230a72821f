''' <summary>
''' Runs the program's Zip routines on real files and checks both their return codes and what lands
''' on disk. xUnit builds a new instance for each test, so the constructor gives every test its own
''' GUID-named temporary folder and Dispose deletes that folder with everything inside. The
''' constructor also sets APPLICATION_PATH to the test's base folder before any Zip call runs.
''' Contenuto turns a tree into sorted lines of relative path plus Base64 content, so two trees
''' compare equal only when their names and bytes match. Damaged archives, locked sources,
''' drive-named entries and missing files are set up on purpose to check the error codes and that
''' nothing stray is written.
''' </summary>
Public Class ZipTests
    Implements IDisposable

    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "dorrovo_" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        ' As the program does at start: the application folder, where SharpZipLib ships.
        APPLICATION_PATH = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        Directory.CreateDirectory(Cartella)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Cartella, True)
    End Sub

    Private Shared Function Contenuto(ByVal Radice As String) As String()
        Return Directory.GetFiles(Radice, "*", SearchOption.AllDirectories).OrderBy(Function(f) f).
            Select(Function(f) f.Substring(Radice.Length) & "=" & Convert.ToBase64String(File.ReadAllBytes(f))).ToArray()
    End Function

    <Fact>
    Public Sub ZipDirectory_ThenUnzip_GivesTheSameFiles()
        Dim src = Path.Combine(Cartella, "src")
        Directory.CreateDirectory(Path.Combine(src, "sub"))
        File.WriteAllText(Path.Combine(src, "a.txt"), "alpha")
        File.WriteAllBytes(Path.Combine(src, "sub", "b.bin"), New Byte() {1, 2, 3, 0, 255})
        Dim z = Path.Combine(Cartella, "dir.zip")

        Assert.Equal(0, DorroVo.Zip.ZipDirectory(z, src))
        Assert.Equal(0, DorroVo.Zip.Unzip(z, Path.Combine(Cartella, "dst")))
        Assert.Equal(Contenuto(src), Contenuto(Path.Combine(Cartella, "dst")))
        Assert.Contains("Name: sub/b.bin", DorroVo.Zip.ZipView(z))
    End Sub

    <Fact>
    Public Sub ZipFile_WithPassword_UnzipsOnlyWithIt()
        Dim f = Path.Combine(Cartella, "doc.txt")
        File.WriteAllText(f, "riservato riservato")
        Dim z = Path.Combine(Cartella, "pwd.zip")

        Assert.Equal(0, DorroVo.Zip.ZipFile(z, f, 6, 0, "segreta"))
        Assert.Equal(1, DorroVo.Zip.Unzip(z, Path.Combine(Cartella, "senza"), ""))
        Assert.Equal(0, DorroVo.Zip.Unzip(z, Path.Combine(Cartella, "con"), "segreta"))
        Assert.Equal("riservato riservato", File.ReadAllText(Path.Combine(Cartella, "con", "doc.txt")))
    End Sub

    <Fact>
    Public Sub Unzip_EntryWithADrivePath_WritesNothingOutsideTheDestination()
        ' An archive made elsewhere that kept the drive in its entry names
        Dim z = Path.Combine(Cartella, "disco.zip")
        Using S As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Create(z))
            S.NameTransform = Nothing
            S.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry("C:/Dati/a.txt"))
            S.Write(New Byte() {65}, 0, 1)
        End Using
        Dim Lavoro = Path.Combine(Cartella, "lavoro")
        Directory.CreateDirectory(Lavoro)
        Dim Prima = Environment.CurrentDirectory
        Environment.CurrentDirectory = Lavoro
        Try
            DorroVo.Zip.Unzip(z, Path.Combine(Cartella, "dst"))
        Finally
            Environment.CurrentDirectory = Prima
        End Try
        Assert.Empty(Directory.GetFileSystemEntries(Lavoro))
    End Sub

    <Fact>
    Public Sub Unzip_EntryFailingItsCrc_ReturnsAnErrorAndLeavesNoFile()
        Dim f = Path.Combine(Cartella, "doc.txt")
        File.WriteAllText(f, "alpha alpha alpha")
        Dim z = Path.Combine(Cartella, "rotto.zip")
        Assert.Equal(0, DorroVo.Zip.ZipFile(z, f, 0))
        ' One byte of the stored data changed: the entry no longer matches its CRC
        Dim b = File.ReadAllBytes(z)
        b(Text.Encoding.ASCII.GetString(b).IndexOf("alpha")) = AscW("A"c)
        File.WriteAllBytes(z, b)

        Assert.Equal(1, DorroVo.Zip.Unzip(z, Path.Combine(Cartella, "dst")))
        Assert.False(File.Exists(Path.Combine(Cartella, "dst", "doc.txt")))
    End Sub

    <Fact>
    Public Sub ZipDirectory_LockedFileInASubfolder_ReturnsNotCreate()
        Dim src = Path.Combine(Cartella, "src")
        Directory.CreateDirectory(Path.Combine(src, "sub"))
        File.WriteAllText(Path.Combine(src, "a.txt"), "alpha")
        File.WriteAllText(Path.Combine(src, "sub", "b.txt"), "beta")
        Dim z = Path.Combine(Cartella, "dir.zip")

        Using Bloccato As New FileStream(Path.Combine(src, "sub", "b.txt"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Assert.Equal(CInt(ErrInt.ZipFile_NotCreate), DorroVo.Zip.ZipDirectory(z, src))
        End Using
        Assert.False(File.Exists(z))
    End Sub

    <Fact>
    Public Sub Unzip_MissingFile_Returns932()
        Assert.Equal(932, DorroVo.Zip.Unzip(Path.Combine(Cartella, "nessuno.zip"), Cartella))
    End Sub

End Class
