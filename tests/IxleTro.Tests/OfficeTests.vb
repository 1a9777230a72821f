Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing

''' <summary>
''' Writes spreadsheets and Word documents through MsOffice_OOXML and reads them back, either
''' through the same class or straight through the OpenXML SDK, so that both the visible values and
''' the stored XML are checked; the last test covers the Word replacement of MSOffice.
''' </summary>
Public Class OfficeTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID gives each instance its own folder, so tests in other classes that use the same
    ''' prefix never share files.
    ''' </summary>
    Private ReadOnly Dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "ixletro_" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        System.IO.Directory.CreateDirectory(Dir)
    End Sub

    ''' <summary>
    ''' Each test closes its MsOffice_OOXML objects before this runs, since files still held open
    ''' could block the recursive delete.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        System.IO.Directory.Delete(Dir, True)
    End Sub

    <Fact>
    Public Sub DataTable_ExportedToXlsx_ReadsBackSameCells()
        ' The table name becomes the sheet name read back below.
        Dim dt As New DataTable("Clienti")
        dt.Columns.Add("Codice") : dt.Columns.Add("Nome")
        dt.Rows.Add("C01", "Rossi") : dt.Rows.Add("C02", "Bianchi")
        Dim ds As New DataSet : ds.Tables.Add(dt)
        Dim F As String = System.IO.Path.Combine(Dir, "export.xlsx")

        Call New MsOffice_OOXML().Excel_CreateFile(F, ds)

        ' The tests pass False when reading an existing file and True when writing.
        Dim X As New MsOffice_OOXML(F, False)
        Dim Cells As New List(Of String)
        ' Row 1 holds the column headers and rows 2 and 3 the data; cells are collected row by
        ' row, so the expected list is the headers followed by each row in turn.
        For R As Integer = 1 To 3
            For C As Integer = 1 To 2
                Cells.Add(X.Excel_GetCellValue(R, C, "Clienti"))
            Next
        Next
        X.Close()
        Assert.Equal({"Codice", "Nome", "C01", "Rossi", "C02", "Bianchi"}, Cells)
    End Sub

    <Fact>
    Public Sub Docx_Placeholders_AreReplaced()
        Dim F As String = System.IO.Path.Combine(Dir, "lettera.docx")
        ' A minimal document with one run holding both placeholders, so each replacement has to
        ' act inside the same text element.
        Using D = WordprocessingDocument.Create(F, DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
            D.AddMainDocumentPart().Document = New W.Document(New W.Body(New W.Paragraph(New W.Run(New W.Text("Gentile [NOME], ordine [NUM]")))))
        End Using
        Dim Coll As New Collection
        Coll.Add(New OFFICE_WORD_ReplaceText With {.OldString = "[NOME]", .NewString = "Mario Rossi"})
        Coll.Add(New OFFICE_WORD_ReplaceText With {.OldString = "[NUM]", .NewString = "42"})

        Dim X As New MsOffice_OOXML(F, True)
        ' 0 is the success code; the file is reopened below to prove the change was saved, not
        ' only made in memory.
        Assert.Equal(0L, X.Word_ReplaceTextAndSave(Coll))
        X.Close()

        Using D = WordprocessingDocument.Open(F, False)
            Assert.Equal("Gentile Mario Rossi, ordine 42", D.MainDocumentPart.Document.Body.InnerText)
        End Using
    End Sub

    <Fact>
    Public Sub Docx_ReplacementWithAmpersand_KeepsDocumentReadable()
        Dim F As String = System.IO.Path.Combine(Dir, "ditta.docx")
        Using D = WordprocessingDocument.Create(F, DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
            D.AddMainDocumentPart().Document = New W.Document(New W.Body(New W.Paragraph(New W.Run(New W.Text("Spett. [NOME]")))))
        End Using
        Dim Coll As New Collection
        ' The replacement holds & and <, characters that are special in XML; the check below
        ' proves they are stored as plain text and that the document still opens.
        Coll.Add(New OFFICE_WORD_ReplaceText With {.OldString = "[NOME]", .NewString = "Rossi & Figli <srl>"})

        Dim X As New MsOffice_OOXML(F, True)
        Assert.Equal(0L, X.Word_ReplaceTextAndSave(Coll))
        X.Close()

        Using D = WordprocessingDocument.Open(F, False)
            Assert.Equal("Spett. Rossi & Figli <srl>", D.MainDocumentPart.Document.Body.InnerText)
        End Using
    End Sub

    <Fact>
    Public Sub Word_ReplaceTextAndSave_WithoutDocument_Returns102()
        ' An object built without a file has no document, and the method returns 102 instead of
        ' throwing.
        Assert.Equal(102L, New MsOffice_OOXML().Word_ReplaceTextAndSave(New Collection))
    End Sub

    <Fact>
    Public Sub Excel_SetCellValue_TypedCells_ReadBackByType()
        Dim F As String = System.IO.Path.Combine(Dir, "tipi.xlsx")
        Dim X As New MsOffice_OOXML(F, True)
        ' Four cells on row 1, each written with its own VariantType; the empty sheet name is
        ' passed in every call.
        Assert.True(X.Excel_SetCellValue("Totale", 1, 1, "", VariantType.String, W_Bold:=True, W_Border:=True))
        Assert.True(X.Excel_SetCellValue("3.5", 1, 2, "", VariantType.Double))
        Assert.True(X.Excel_SetCellValue("1", 1, 3, "", VariantType.Boolean))
        Assert.True(X.Excel_SetCellValue("2024-03-15", 1, 4, "", VariantType.Date))
        X.Close()

        X = New MsOffice_OOXML(F, False)
        ' Values come back as strings: the Double as "3.5", the Boolean "1" as "TRUE", the date in
        ' the current culture's short form, and a cell never written as "".
        Assert.Equal("Totale", X.Excel_GetCellValue(1, 1))
        Assert.Equal("3.5", X.Excel_GetCellValue(1, 2))
        Assert.Equal("TRUE", X.Excel_GetCellValue(1, 3))
        Assert.Equal(New Date(2024, 3, 15).ToShortDateString, X.Excel_GetCellValue(1, 4))
        Assert.Equal("", X.Excel_GetCellValue(5, 5))
        X.Close()
    End Sub

    <Fact>
    Public Sub Excel_SetCellValue_Date_StoredAsSerialNumber()
        Dim F As String = System.IO.Path.Combine(Dir, "data.xlsx")
        Dim Cultura = System.Threading.Thread.CurrentThread.CurrentCulture
        ' An Italian culture writes dates day first and uses a comma as its decimal separator, so
        ' this checks that the stored value does not depend on the culture; Finally restores the
        ' culture so later tests on this thread are not affected.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("it-IT")
        Try
            Dim X As New MsOffice_OOXML(F, True)
            Assert.True(X.Excel_SetCellValue("2024-03-15 12:00", 1, 1, "", VariantType.Date))
            X.Close()
            X = New MsOffice_OOXML(F, False)
            Assert.Equal(New Date(2024, 3, 15).ToShortDateString, X.Excel_GetCellValue(1, 1))
            X.Close()
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = Cultura
        End Try

        Using D = SpreadsheetDocument.Open(F, False)
            Dim Cella = D.WorkbookPart.WorksheetParts.First.Worksheet.Descendants(Of DocumentFormat.OpenXml.Spreadsheet.Cell)().First
            Assert.Null(Cella.DataType)
            ' The cell has no DataType, so it is a plain number; the .5 is the 12:00 time of day,
            ' written with a point even under the Italian culture.
            Assert.Equal("45366.5", Cella.CellValue.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Excel_GetCellValue_ForcedTypeInEditableWorkbook_LeavesCellType()
        Dim F As String = System.IO.Path.Combine(Dir, "lettura.xlsx")
        Dim X As New MsOffice_OOXML(F, True)
        Assert.True(X.Excel_SetCellValue("Totale", 1, 1, "", VariantType.String))
        Assert.True(X.Excel_SetCellValue("0", 1, 2, "", VariantType.Double))
        X.Close()

        X = New MsOffice_OOXML(F, True)
        ' A read that forces String on a workbook opened for editing must leave the stored numeric
        ' cell unchanged, as the read-only reopening below shows.
        X.Excel_GetCellValue(1, 2, "", VariantType.String)
        X.Close()

        X = New MsOffice_OOXML(F, False)
        Assert.Equal("0", X.Excel_GetCellValue(1, 2))
        X.Close()
    End Sub

    <Fact>
    Public Sub Excel_SetCellValue_LowerRowWrittenLater_KeepsRowsInOrder()
        Dim F As String = System.IO.Path.Combine(Dir, "ordine.xlsx")
        Dim X As New MsOffice_OOXML(F, True)
        ' Row 10 is written before row 3; the assertion below requires the Row elements to be
        ' stored in ascending index order all the same.
        Assert.True(X.Excel_SetCellValue("dieci", 10, 1))
        Assert.True(X.Excel_SetCellValue("tre", 3, 1))
        X.Close()

        Using D = SpreadsheetDocument.Open(F, False)
            Dim Righe = D.WorkbookPart.WorksheetParts.First.Worksheet.Descendants(Of DocumentFormat.OpenXml.Spreadsheet.Row)()
            Assert.Equal({3UI, 10UI}, Righe.Select(Function(r) r.RowIndex.Value))
        End Using
    End Sub

    <Fact>
    Public Sub ConvertFile_XLSX2CSV_WritesRowsAndTrimsEmptyColumns()
        Dim F As String = System.IO.Path.Combine(Dir, "listino.xlsx")
        ' Three semicolon-separated lines, passed with a third argument of 3, make the workbook
        ' converted below.
        Dim AL As New ArrayList From {"Articolo;Prezzo", "A1;10", "A2;20"}
        Call New MsOffice_OOXML().Excel_CreateFile(F, AL, 3)

        Assert.Equal(0, MsOffice_OOXML_Module.ConvertFile_XLSX2CSV(F))
        ' The CSV is written beside the source with the extension .CSV, and each value is followed
        ' by a semicolon, including the last one.
        Dim Lines = System.IO.File.ReadAllLines(System.IO.Path.ChangeExtension(F, ".CSV"))
        Assert.Equal({"Articolo;Prezzo;", "A1;10;", "A2;20;"}, Lines.Take(3))
        ' A workbook that does not exist gives the code 1.
        Assert.Equal(1, MsOffice_OOXML_Module.ConvertFile_XLSX2CSV(System.IO.Path.Combine(Dir, "manca.xlsx")))
    End Sub

    <Fact>
    Public Sub ConvertFile_XLSX2CSV_QuotesValueHoldingSeparator()
        Dim F As String = System.IO.Path.Combine(Dir, "clienti.xlsx")
        Dim X As New MsOffice_OOXML(F, True)
        ' The first value contains the separator, so the CSV has to enclose it in double quotes to
        ' keep Milano in the second column.
        Assert.True(X.Excel_SetCellValue("Rossi; Bianchi", 1, 1))
        Assert.True(X.Excel_SetCellValue("Milano", 1, 2))
        X.Close()

        Assert.Equal(0, MsOffice_OOXML_Module.ConvertFile_XLSX2CSV(F))
        Dim Lines = System.IO.File.ReadAllLines(System.IO.Path.ChangeExtension(F, ".CSV"))
        Assert.Equal("""Rossi; Bianchi"";Milano;", Lines(0))
    End Sub

    <Fact>
    Public Sub MSOffice_WordReplaceText_SavesReplacedCopy()
        ' The template is plain text with a .doc extension, so the result can be checked with
        ' ReadAllText.
        Dim F As String = System.IO.Path.Combine(Dir, "modello.doc")
        System.IO.File.WriteAllText(F, "Gentile [NOME], ordine [NUM]")
        Dim Coll As New Collection
        Coll.Add(New OFFICE_WORD_ReplaceText With {.OldString = "[NOME]", .NewString = "Mario Rossi"})
        Coll.Add(New OFFICE_WORD_ReplaceText With {.OldString = "[NUM]", .NewString = "42"})
        ' The out subfolder does not exist yet; the assertion below shows that Word_ReplaceText
        ' creates it.
        Dim Out As String = System.IO.Path.Combine(Dir, "out", "lettera.doc")

        Dim X As New MSOffice(F)
        X.Word_ReplaceText(Out, Coll)
        X.Close()

        Assert.Equal("Gentile Mario Rossi, ordine 42", System.IO.File.ReadAllText(Out))
        ' The template itself stays unchanged; only the copy holds the replacements.
        Assert.Equal("Gentile [NOME], ordine [NUM]", System.IO.File.ReadAllText(F))
    End Sub

End Class
