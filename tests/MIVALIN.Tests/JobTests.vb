Imports MIVALIN

''' <summary>The jobs ClsB_Base hands to MIVALIN.DLL by reflection, as the program calls them.</summary>
<Collection("mivalin globals")>
Public Class JobTests
    Implements IDisposable

    ' The program folder as installed, one for the whole run (the runtime keeps MIVALIN.DLL loaded
    ' from it): ClsB_Base looks for "MIVALIN.DLL" there, and on Linux the case of a name counts.
    Private Shared ReadOnly ProgramFolder As String = NewProgramFolder()
    ''' <summary>
    ''' Each test instance gets its own subfolder of the shared program folder. Dispose removes it.
    ''' </summary>
    Private ReadOnly Dir As String = System.IO.Path.Combine(ProgramFolder, Guid.NewGuid.ToString("N"))

    ''' <summary>
    ''' Runs once for the whole class. The DLL is renamed to upper case while copying, and the two
    ''' libraries are copied into the same folder beside it.
    ''' </summary>
    Private Shared Function NewProgramFolder() As String
        Dim Folder As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "mivalin_" & Guid.NewGuid.ToString("N"))
        System.IO.Directory.CreateDirectory(Folder)
        Dim Bin As String = AppDomain.CurrentDomain.BaseDirectory
        System.IO.File.Copy(System.IO.Path.Combine(Bin, "MIVALIN.dll"), System.IO.Path.Combine(Folder, "MIVALIN.DLL"))
        For Each F As String In {"ThoughtWorks.QRCode.dll", "ZedGraph.dll"}
            System.IO.File.Copy(System.IO.Path.Combine(Bin, F), System.IO.Path.Combine(Folder, F))
        Next
        Return Folder
    End Function

    Public Sub New()
        System.IO.Directory.CreateDirectory(Dir)
        [Global].APPLICATION_ISWEBSERVICE = True   ' messages go to GBL_WORKING_MONITOR, not to a window
        [Global].APPLICATION_PATH = ProgramFolder
    End Sub

    ''' <summary>
    ''' Only this test's subfolder is removed. ProgramFolder stays, as the loaded MIVALIN.DLL comes
    ''' from it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        System.IO.Directory.Delete(Dir, True)
    End Sub

    <Fact>
    Public Sub QrCode_WrittenToFile_ReadsBackSameText()
        Dim F As String = System.IO.Path.Combine(Dir, "art.JPG")
        Dim Testo As String = "ART001 - Vite M6 | 1,25 EUR"
        Reflection.QrCode_CreaFile(Testo, F)
        Assert.Equal(Testo, Reflection.QrCode_LeggiFile(F))
    End Sub

    <Fact>
    Public Sub Fax_ThroughZetaFax_LeavesMessageWithNumberAndAttachment()
        [Global].APPLICATION_FAX_FOLDER = Dir
        [Global].APPLICATION_FAX_PRODUCT = "ZETAFAX"
        [Global].APPLICATION_NAME = "Mivalin"
        Dim Pdf As String = System.IO.Path.Combine(Dir, "ordine.pdf")
        System.IO.File.WriteAllText(Pdf, "%PDF-1.4")
        ' The output folder is cleared first, so Single() below finds only the message this test
        ' leaves.
        Dim OutDir As String = System.IO.Path.Combine(zfapi32.ZfAPI.Root, "MIVALIN", "OUT")
        If System.IO.Directory.Exists(OutDir) Then System.IO.Directory.Delete(OutDir, True)

        Assert.True([Global].InvioFax("02 123-456", "Rossi Srl", "Ordine 7", "Vedi allegato", "", Pdf))

        Dim Msg As String = System.IO.File.ReadAllText(System.IO.Directory.GetFiles(OutDir).Single())
        ' The number is written digits only: "02 123-456" becomes "02123456". It follows the name
        ' after two tabs.
        Assert.Contains("Rossi Srl" & vbTab & vbTab & "02123456", Msg)
        Assert.Contains("File: " & Pdf, Msg)
    End Sub

    <Fact>
    Public Sub EFattura_SentThroughProvider_OnlyWithItsDestinationCode()
        Dim F As String = System.IO.Path.Combine(Dir, "IT01234567890_00001.xml")
        System.IO.File.WriteAllText(F, "<FatturaElettronica/>")
        ' With the destination code "0000000", the call returns the message asking for the
        ' provider's code and does not send. A real code gets "OK".
        Assert.Equal("Inserire nelle Impostazioni il Codice Destinazione del provider", Reflection.EFatturaToSDI_InviaFileXML(F, "0000000", "erp", "pwd"))
        Assert.Equal("OK", Reflection.EFatturaToSDI_InviaFileXML(F, "H348Q01", "erp", "pwd"))
        Assert.Equal("OK", Reflection.EFatturaToSDI_VerificaEsito(F, "H348Q01", "erp", "pwd"))
    End Sub

    ' Rows as the grid gives them: headers in row 0, each row's label in column 0.
    Private Shared Function Griglia() As String(,)
        ' A 3 × 4 grid: row 0 holds the headers, and column 0 holds the empty row labels.
        Return {{"", "Articolo", "Qta", "Colli"}, {"", "Vite", "10", "2"}, {"", "Dado", "4", "1"}}
    End Function

    <Fact>
    Public Sub Chart_OfTheGrid_HasOneSeriesPerNumericColumn()
        ' The second array names "Articolo" as the non-numeric column. That leaves Qta and Colli
        ' as the numeric ones.
        Reflection.GRAFICI_CaricaGrafico(Griglia(), {Nothing, "Articolo"})

        ' The chart opens as a DiagramsForm. It is closed before the assertions, so a failure
        ' cannot leave it open for a later test's Single().
        Dim F As DiagramsForm = System.Windows.Forms.Application.OpenForms.OfType(Of DiagramsForm).Single()
        Dim Curve = F.Grafico.GraphPane.CurveList
        F.Close()
        Assert.Equal({"Qta", "Colli"}, Curve.Select(Function(c) c.Label.Text))
        ' Curve 0 is Qta: its points are Vite's 10 and Dado's 4.
        Assert.Equal({10.0, 4.0}, Enumerable.Range(0, 2).Select(Function(i) Curve(0).Points(i).Y))
    End Sub

    <Fact>
    Public Sub ColumnSelection_LabelsRowsWithTheChosenColumn()
        Dim F As New DiagramsForm With {.Matrix = Griglia(), .NonNumColumn = {Nothing, "Articolo"}}
        Dim S As New DiagramsForm_SelectColumn With {.fPadre = F}
        S.Show()
        ' Item 0 of the header list is chosen and OK is clicked, as a user would, so the form's
        ' own handlers rewrite fPadre's matrix.
        CType(S.Controls.Find("ListBoxHeader", True)(0), System.Windows.Forms.ListBox).SetSelected(0, True)
        CType(S.Controls.Find("BtnOK", True)(0), System.Windows.Forms.Button).PerformClick()

        ' The chosen column's values, each with a trailing space, become the row labels in column
        ' 0.
        Assert.Equal({"Articolo ", "Vite ", "Dado "}, {F.Matrix(0, 0), F.Matrix(1, 0), F.Matrix(2, 0)})
        ' The numeric headers move to columns 1 and 2.
        Assert.Equal({"Qta", "Colli"}, {F.Matrix(0, 1), F.Matrix(0, 2)})
        Assert.Equal("Articolo ", F.Title_X)
    End Sub

    <Fact>
    Public Sub MapDistance_MilanToRome_InKilometres()
        ' These are the coordinates of Milan and Rome. "K" asks for kilometres.
        Dim Km As Double = New ClsBingMaps().Points_Distance(45.4642, 9.19, 41.9028, 12.4964, "K"c)
        ' The range leaves room for the rounding of the coordinates around a distance of about 477
        ' km.
        Assert.InRange(Km, 470, 485)
    End Sub
End Class
