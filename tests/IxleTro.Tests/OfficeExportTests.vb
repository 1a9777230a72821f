''' <summary>
''' Checks that a sheet written into an existing workbook, through an instance opened on another
''' workbook, is added beside the target's sheets and does not replace them. Each test gets its own
''' temporary folder, made in the constructor and deleted with its files in Dispose.
''' </summary>
Public Class OfficeExportTests
    Implements IDisposable

    Private ReadOnly Dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "ixletro_" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        System.IO.Directory.CreateDirectory(Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        System.IO.Directory.Delete(Dir, True)
    End Sub

    Private Sub WriteSheet(ByVal OpenedFile As String, ByVal Target As String, ByVal Sheet As String, ByVal Value As String)
        ' The array runs 0 to 1 in each dimension, and only cell (1,1) gets a value.
        Dim Cells(1, 1) As OFFICE_Excel_Cells
        Cells(1, 1).Value = Value
        Dim X As New MSOffice(OpenedFile)
        X.Excel_ScriviFoglio(Target, Sheet, Cells)
        X.Close()
    End Sub

    <Fact>
    Public Sub Excel_ScriviFoglio_IntoAnExistingWorkbook_KeepsItsSheets()
        Dim Target As String = System.IO.Path.Combine(Dir, "conti.xls")
        Dim Other As String = System.IO.Path.Combine(Dir, "altro.xls")
        WriteSheet(Target, Target, "Gennaio", "100")
        WriteSheet(Other, Other, "Altro", "7")

        ' the instance is opened on another workbook and writes a second sheet into the target
        WriteSheet(Other, Target, "Febbraio", "200")

        ' Reading both values back from the target shows Gennaio survived the later write of
        ' Febbraio.
        Dim R As New MSOffice(Target)
        Assert.Equal("100", R.Excel_GetCellValue(1, 1, "Gennaio"))
        Assert.Equal("200", R.Excel_GetCellValue(1, 1, "Febbraio"))
        R.Close()
    End Sub

End Class
