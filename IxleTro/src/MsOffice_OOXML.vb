' Reads and writes Word and Excel files through the Open XML SDK, keeping one open Word package,
' one open Excel package and a file name that every method shares. The constructors and OpenFile
' fill these handles, and Close releases both and can launch the file. Excel writes go through
' Excel_SetCellValue, which turns a row and column into an address, gets a style index from
' E_GetSetCellFormat (which calls E_GetSetFont and E_GetSetFill), stores strings in the shared
' string table and finds or creates the cell. Reads go through Excel_GetCellValue, E_GetCellValue
' and E_IsDateCell. The create methods and Word_ReplaceTextAndSave build or rewrite whole files
' and close them when they finish.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Partial Public Class MsOffice_OOXML
    ''' <summary>
    ''' Path of the current document. It is set by the constructors, OpenFile and the create
    ''' methods, and Close uses it to launch the file.
    ''' </summary>
    Dim FileName As String = ""
    ''' <summary>
    ''' Open Word package, or Nothing when none is open; Word_ReplaceTextAndSave refuses to run
    ''' while it is Nothing.
    ''' </summary>
    Dim OBJWORD As WordprocessingDocument = Nothing
    ''' <summary>
    ''' Open spreadsheet package that every Excel_* and E_* style or cell method reads and extends,
    ''' so one of the open or create paths must set it first.
    ''' </summary>
    Dim OBJEXCEL As SpreadsheetDocument = Nothing

    ''' <summary>
    ''' Leaves both handles empty, so OpenFile must be called before any cell call; until then
    ''' Excel_GetCellValue returns an empty string and Excel_SetCellValue ends with False.
    ''' </summary>
    Public Sub New()
        OBJWORD = Nothing
        OBJEXCEL = Nothing
    End Sub

    ''' <summary>
    ''' Opens an existing file straight away, read-only unless IsEditable is True.
    ''' </summary>
    Public Sub New(ByVal FileNameInput As String, Optional ByVal IsEditable As Boolean = False)
        OBJWORD = Nothing
        OBJEXCEL = Nothing
        FileName = FileNameInput
        OpenFile(FileName, IsEditable)
    End Sub

    ''' <summary>
    ''' Starts a new file from a template: the template is copied to FileNameToGen and the copy is
    ''' opened, so the template itself is never modified.
    ''' </summary>
    Public Sub New(ByVal FileNameTemplate As String, ByVal FileNameToGen As String, ByVal IsEditable As Boolean)
        OBJWORD = Nothing
        OBJEXCEL = Nothing
        FileName = FileNameToGen
        ' The True argument overwrites a file already at FileNameToGen, so a second run replaces
        ' the earlier output.
        System.IO.File.Copy(FileNameTemplate, FileNameToGen, True)
        ' Setting Normal clears attributes such as read-only that the copy takes from the
        ' template, so the copy can be opened for editing.
        System.IO.File.SetAttributes(FileName, System.IO.FileAttributes.Normal)
        OpenFile(FileName, IsEditable)
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Apre un file
    ''' </summary>
    ''' <param name="FileNameInput"></param>
    ''' <param name="IsEditable"></param>
    ''' <remarks></remarks>
    Public Sub OpenFile(ByVal FileNameInput As String, ByVal IsEditable As Boolean)
        Try
            FileName = FileNameInput.Trim

            ' Chooses the package type from the upper-cased extension, so "docx" and "DOCX" both
            ' match. Any other extension opens nothing and leaves both handles as they were.
            Select Case UCase(ClsB_Base.IO.IOFileProperty_Extension(FileName))
                Case "DOCX" 'WORD
                    ' A Word file must already exist: Open throws otherwise, and the outer Catch
                    ' ends the call silently with OBJWORD unchanged.
                    OBJWORD = WordprocessingDocument.Open(FileName, IsEditable)
                Case "XLSX" 'EXCEL
                    Dim bo_OnlyCreate As Boolean = False
                    ' A missing workbook is created instead of opened. Creation always yields a
                    ' writable package, whatever IsEditable says.
                    If ClsB_Base.IO.IOExist(FileName) = False Then
                        OBJEXCEL = SpreadsheetDocument.Create(FileName, SpreadsheetDocumentType.Workbook)
                        bo_OnlyCreate = True
                    Else
                        OBJEXCEL = SpreadsheetDocument.Open(FileName, IsEditable)
                    End If
                    ' Only a workbook created here, with IsEditable True, gets a skeleton: a
                    ' workbook element, the base stylesheet and a single sheet. An existing
                    ' workbook keeps its own parts.
                    If IsEditable = True And bo_OnlyCreate = True Then
                        Dim OBJBOOK As WorkbookPart = OBJEXCEL.AddWorkbookPart()
                        OBJBOOK.Workbook = New Workbook

                        Try
                            ' The base stylesheet gives the style lists that E_GetSetFont,
                            ' E_GetSetFill and E_GetSetCellFormat search and extend. If this step
                            ' fails the error is swallowed, and those functions then fall back to
                            ' their default results.
                            Dim Stylesheet As WorkbookStylesPart = OBJBOOK.AddNewPart(Of WorkbookStylesPart)("ss")
                            Stylesheet.Stylesheet = E_CreaStyleSheet()
                            Stylesheet.Stylesheet.Save()
                        Catch ex As Exception
                        End Try

                        Try
                            ' The single sheet gets id 1 and the name "Foglio". Cell calls that
                            ' pass any other sheet name still land on it, because they fall back
                            ' to the first sheet.
                            Dim Intero As Integer = 1
                            Dim worksheetPart As WorksheetPart = OBJBOOK.AddNewPart(Of WorksheetPart)()
                            worksheetPart.Worksheet = New Worksheet(New SheetData())

                            ' The new workbook has no Sheets element yet, so one is appended and
                            ' the sheet is registered in it with the relationship id of its
                            ' worksheet part.
                            Dim sheets As Sheets = OBJEXCEL.WorkbookPart.Workbook.AppendChild(Of Sheets)(New Sheets())
                            Dim sheet As New Sheet() With {
                                .Id = OBJEXCEL.WorkbookPart.GetIdOfPart(worksheetPart),
                                .SheetId = CType(Intero, UInt32Value),
                                .Name = "Foglio"
                            }
                            sheets.Append(sheet)
                        Catch ex As Exception
                        End Try
                    End If
            End Select
        Catch ex As Exception
            ' Any failure while opening ends the call without a message. The handle for the failed
            ' type keeps its previous value.
            Exit Sub
        End Try
    End Sub


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' FUNC-ESTRAE FORMATO BINARIO DAL COLORE PASSATO
    ''' </summary>
    ''' <param name="W_Color"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function E_GetBinaryColor(ByVal W_Color As System.Drawing.Color) As HexBinaryValue
        ' Fixed fallback, returned when the color cannot be turned into a hex value.
        Dim FN_Return As HexBinaryValue = DocumentFormat.OpenXml.HexBinaryValue.FromString("00ff9728")
        Try
            ' The hex text is "00" followed by the lower-cased text from ConvColorToRGB. Font and
            ' fill lookups compare the ToString of these values, so one color always gives the
            ' same text. Text that is not valid hex makes FromString throw, and the fallback is
            ' kept.
            Dim cColorString As String = "00" + LCase(ClsB_Base.Global.ConvColorToRGB(W_Color))
            FN_Return = DocumentFormat.OpenXml.HexBinaryValue.FromString(cColorString)
        Catch ex As Exception
        End Try
        Return FN_Return
    End Function

    ''' <summary>
    ''' Builds the stylesheet for a newly created workbook. Later code depends on the positions set
    ''' here: font 0 is Calibri 11 black, fills 0 to 2 are none, gray125 and solid yellow, border 1
    ''' is thin on all four sides, and cell format 1 uses number format 14.
    ''' </summary>
    Private Function E_CreaStyleSheet() As Stylesheet
        Dim stylesheet = New Stylesheet
        '---------------------------------------------------------------------------------------'
        'creazione Fonts
        Dim fonts = New Fonts()
        ' Font 0 is the default font. E_GetSetFont returns 0 when a lookup fails, and its defaults
        ' for a new font (Calibri, 11, black) are the same as this one.
        Dim font0 = New Font()
        Dim fontName0 = New FontName() With {.Val = StringValue.FromString("Calibri")}
        Dim fontSize0 = New FontSize() With {.Val = DoubleValue.FromDouble(11)}
        font0.FontName = fontName0
        font0.FontSize = fontSize0
        font0.Color = New Color
        font0.Color.Rgb = E_GetBinaryColor(System.Drawing.Color.Black)
        Dim bold1 = New Bold() With {.Val = BooleanValue.FromBoolean(False)}
        font0.Bold = bold1
        fonts.Append(font0)
        ' Count is taken from the real number of children. E_GetSetFont loops up to Count, so the
        ' two numbers must agree.
        fonts.Count = UInt32Value.FromUInt32(CType(fonts.ChildElements.Count, UInteger))
        '---------------------------------------------------------------------------------------'
        'creazione Fills
        Dim fills = New Fills
        ' The None and Gray125 fills at positions 0 and 1 are the two entries that spreadsheet
        ' applications reserve at the start of the fill list.
        Dim fill0 = New Fill
        Dim patternFill0 = New PatternFill
        patternFill0.PatternType = PatternValues.None
        fill0.PatternFill = patternFill0
        fills.Append(fill0)
        Dim fill1 = New Fill
        Dim patternFill1 = New PatternFill
        patternFill1.PatternType = PatternValues.Gray125
        fill1.PatternFill = patternFill1
        fills.Append(fill1)
        Dim fill2 = New Fill
        Dim patternFill2 = New PatternFill
        patternFill2.PatternType = PatternValues.Solid
        patternFill2.ForegroundColor = New ForegroundColor
        ' A solid fill stores its color as both foreground and background. E_GetSetFill matches on
        ' BackgroundColor, so copying the value keeps that lookup working.
        patternFill2.ForegroundColor.Rgb = E_GetBinaryColor(System.Drawing.Color.Yellow)
        patternFill2.BackgroundColor = New BackgroundColor
        patternFill2.BackgroundColor.Rgb = patternFill2.ForegroundColor.Rgb
        fill2.PatternFill = patternFill2
        fills.Append(fill2)
        fills.Count = UInt32Value.FromUInt32(CType(fills.ChildElements.Count, UInteger))
        '---------------------------------------------------------------------------------------'
        'creazione Borders
        Dim borders = New Borders
        ' Border 0, with no lines, is the default that cell formats use when no border is
        ' requested.
        Dim border0 = New Border
        border0.LeftBorder = New LeftBorder
        border0.LeftBorder.Style = BorderStyleValues.None
        border0.RightBorder = New RightBorder
        border0.RightBorder.Style = BorderStyleValues.None
        border0.TopBorder = New TopBorder
        border0.TopBorder.Style = BorderStyleValues.None
        border0.BottomBorder = New BottomBorder
        border0.BottomBorder.Style = BorderStyleValues.None
        border0.DiagonalBorder = New DiagonalBorder
        borders.Append(border0)

        ' Border 1 sits at position 1 because Excel_SetCellValue asks for index 1 directly when
        ' W_Border is True, without searching the list.
        Dim border1 = New Border
        border1.LeftBorder = New LeftBorder
        border1.LeftBorder.Style = BorderStyleValues.Thin
        border1.RightBorder = New RightBorder
        border1.RightBorder.Style = BorderStyleValues.Thin
        border1.TopBorder = New TopBorder
        border1.TopBorder.Style = BorderStyleValues.Thin
        border1.BottomBorder = New BottomBorder
        border1.BottomBorder.Style = BorderStyleValues.Thin
        border1.DiagonalBorder = New DiagonalBorder
        borders.Append(border1)
        borders.Count = UInt32Value.FromUInt32(CType(borders.ChildElements.Count, UInteger))
        '---------------------------------------------------------------------------------------'
        'creazione CellStyleFormats
        Dim cellStyleFormats = New CellStyleFormats
        ' Number format 14 is the built-in short date format. This is the single cell style format
        ' that every cell format below points to through FormatId 0.
        Dim cellFormat0 = New CellFormat With {
            .NumberFormatId = 14,
            .FontId = 0,
            .FillId = 0,
            .BorderId = 0
        }
        cellStyleFormats.Append(cellFormat0)
        cellStyleFormats.Count = UInt32Value.FromUInt32(CType(cellStyleFormats.ChildElements.Count, UInteger))
        '---------------------------------------------------------------------------------------'
        'creazione cellFormats
        Dim cellFormats = New CellFormats
        ' Cell format 0 is the general format. Any cell without a StyleIndex uses it.
        Dim cellFormat1 As CellFormat = New CellFormat With {
            .NumberFormatId = 0,
            .FontId = 0,
            .FillId = 0,
            .BorderId = 0,
                .FormatId = 0
        }
        cellFormats.Append(cellFormat1)
        ' Cell format 1 applies date format 14. Because 14 lies in the 14 to 22 range that
        ' E_IsDateCell checks, untyped cells with this style read back as dates.
        Dim cellFormat2 As CellFormat = New CellFormat With {
            .NumberFormatId = 14,
            .FontId = 0,
            .FillId = 0,
            .BorderId = 0,
                .FormatId = 0,
                .ApplyNumberFormat = True
        }
        cellFormats.Append(cellFormat2)
        cellFormats.Count = UInt32Value.FromUInt32(CType(cellFormats.ChildElements.Count, UInteger))
        '---------------------------------------------------------------------------------------'
        'append di tutti gli elementi
        stylesheet.Append(fonts)
        ' Fonts, fills, borders, cell style formats and cell formats are appended in this order
        ' because the stylesheet schema requires these elements in this sequence.
        stylesheet.Append(fills)
        stylesheet.Append(borders)
        stylesheet.Append(cellStyleFormats)
        stylesheet.Append(cellFormats)
        '---------------------------------------------------------------------------------------'
        Return stylesheet
    End Function

    ''' <summary>
    ''' Turns a 1-based column number into column letters. Traces: 1 gives "A", 26 gives "Z", 27
    ''' gives "AA", 28 gives "AB", 703 gives "AAA". A number of 0 or less gives an empty string,
    ''' because the loop never runs.
    ''' </summary>
    Private Function E_ConvNColToAddress(ByVal Numero As Long) As String
        ' Shifts to a 0-based value so that "A" is 0 and the value can index the letter string.
        Numero = Numero - 1
        Dim FN_RET As String = ""
        Dim BB As Integer = 0
        Dim W_Loop As Integer = 0

        Dim W_NumLetter As Integer = 26
        Dim W_Lettere As String = Left("ABCDEFGHIJKLMNOPQRSTUVWXYZ", W_NumLetter)

        BB = Numero
        W_Loop = Numero
        ' Each pass prepends one letter. Take 27: the value becomes 26, the quotient is 1 and the
        ' remainder 0 gives "A"; the quotient minus 1 is 0, and the next pass gives a second "A",
        ' making "AA". The minus 1 is needed because letter columns have no zero digit.
        While Not (W_Loop < 0)
            If Not (W_Loop >= W_NumLetter) Then
                BB = W_Loop
                W_Loop = -1
            Else
                ' Int floors the Double result of the division, so the quotient is a whole number.
                W_Loop = Int(Numero / W_NumLetter)
                BB = Numero - (W_Loop * W_NumLetter)
                W_Loop = W_Loop - 1
                Numero = W_Loop
            End If
            FN_RET = Mid(W_Lettere, BB + 1, 1) + FN_RET
        End While
        Return FN_RET
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Crea un nuovo file WORD
    ''' </summary>
    ''' <param name="FileNameOutput"></param>
    ''' <param name="CollPar">file Output</param>
    ''' <remarks></remarks>
    Public Sub Word_CreateFile(ByVal FileNameOutput As String, ByVal CollPar As Collection)
        ' Writes a new Word file with one paragraph per item and closes it at the end, so OBJWORD
        ' cannot be used for further editing afterwards.
        FileName = FileNameOutput
        OBJWORD = WordprocessingDocument.Create(FileName, WordprocessingDocumentType.Document)
        Try
            Dim mainPart As MainDocumentPart = OBJWORD.AddMainDocumentPart()
            mainPart.Document = New DocumentFormat.OpenXml.Wordprocessing.Document()
            Dim body As DocumentFormat.OpenXml.Wordprocessing.Body = New DocumentFormat.OpenXml.Wordprocessing.Body()
            ' Every element of CollPar must be an OFFICE_Paragraph, otherwise the cast throws.
            ' Each item becomes a paragraph with a single run holding its text.
            For Each OB_PAR As OFFICE_Paragraph In CollPar
                Dim text As New DocumentFormat.OpenXml.Wordprocessing.Text(OB_PAR.Text)
                Dim Run As New DocumentFormat.OpenXml.Wordprocessing.Run(text)
                Dim runProperties As New DocumentFormat.OpenXml.Wordprocessing.RunProperties

                ' A font name is added only when it is non-empty. RunFonts sets only the Ascii
                ' font, which covers ASCII text.
                If ClsB_Base.Global.Conv(OB_PAR.FontName, VariantType.String, "") <> "" Then
                    Dim fontName = New DocumentFormat.OpenXml.Wordprocessing.RunFonts() With {.Ascii = OB_PAR.FontName}
                    runProperties.Append(fontName)
                End If

                If ClsB_Base.Global.Conv(OB_PAR.FontSize, VariantType.Integer, "") <> 0 Then
                    ' Word sizes fonts in half-points, so the size in points is doubled: 12
                    ' becomes "24". A size that converts to 0 adds no size, so the document
                    ' default applies.
                    Dim FontSz = New DocumentFormat.OpenXml.Wordprocessing.FontSize() With {.Val = CType(OB_PAR.FontSize * 2, String)}
                    runProperties.Append(FontSz)
                End If

                ' The run was built with its text already inside. PrependChild puts the properties
                ' before the text, which is the order the run schema requires.
                Run.PrependChild(Of DocumentFormat.OpenXml.Wordprocessing.RunProperties)(runProperties)
                Dim Par As DocumentFormat.OpenXml.Wordprocessing.Paragraph = New DocumentFormat.OpenXml.Wordprocessing.Paragraph(Run)
                body.Append(Par)
            Next
            mainPart.Document.Append(body)
            mainPart.Document.Save()
        Catch ex As Exception
            Dim W_Appo As String = ""
        End Try
        OBJWORD.Close()
    End Sub

    '' START ''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Imposta valore cella, il foglio va istanziato prima dell'utilizzo, comprese le proprieta' della cella
    ''' </summary>
    ''' <param name="ValCella"></param>
    ''' <param name="Row"></param>
    ''' <param name="Col"></param>
    ''' <param name="sheetName"></param>
    ''' <param name="TypeCol"></param>
    ''' <param name="W_BackColor">Colore di sfondo della cella</param>
    ''' <param name="W_ForeColor">Colore scrittura del carattere</param>
    ''' <param name="W_Bold">opzione e carattere grassetto.</param>
    ''' <param name="W_Border">Imposta il bordo della cella o meno</param>
    ''' <param name="W_FontName">Nome del carattere es: Arial, Calibri, etc.</param>
    ''' <param name="W_FontSize">Dimensione in PT del carattere</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Excel_SetCellValue(ByVal ValCella As String, ByVal Row As Integer, ByVal Col As Integer, Optional ByVal sheetName As String = "", Optional ByVal TypeCol As VariantType = VariantType.Empty, Optional ByVal W_BackColor As System.Drawing.Color = Nothing, Optional ByVal W_ForeColor As System.Drawing.Color = Nothing, Optional ByVal W_Bold As Boolean = False, Optional ByVal W_Border As Boolean = False, Optional ByVal W_FontName As String = "", Optional ByVal W_FontSize As Single = 0) As Boolean
        ' Writes one cell: build the address, find the sheet, get a style index, then store the
        ' value by TypeCol. Because the cell is found or created by E_InsertCellInWorksheet,
        ' writing the same address again replaces its value. With no workbook open the call ends
        ' with False.
        Dim ColAddresRow As String = ""
        Try
            If OBJEXCEL Is Nothing Then Return ""
            If ColAddresRow = "" Then
                ColAddresRow = E_ConvNColToAddress(Col)
                ' Column 3 and row 5 give "C5".
                ColAddresRow = ColAddresRow & Row
            End If
            'recuperare informzioni sul fogli di lavoro
            Dim wbPart As WorkbookPart = OBJEXCEL.WorkbookPart
            ' Looks up the sheet by name. An empty or unknown name falls back to the first sheet.
            ' If the workbook has no sheets the exception is caught and the result is False.
            Dim theSheet As Sheet = wbPart.Workbook.Descendants(Of Sheet)().Where(Function(s) s.Name = sheetName).FirstOrDefault()
            If theSheet Is Nothing Then
                theSheet = wbPart.Workbook.Descendants(Of Sheet)().FirstOrDefault()
                If theSheet Is Nothing Then Throw New ArgumentException("sheetName")
            End If

            Dim wsPart As WorksheetPart = CType(wbPart.GetPartById(theSheet.Id), WorksheetPart)
            ' 'recupera la cella
            Dim theCell As Cell = wsPart.Worksheet.Descendants(Of Cell)().Where(Function(c) c.CellReference = ColAddresRow).FirstOrDefault()

            Dim W_CellAddress As String = String.Empty
            Dim W_SharedIndexString As Integer = 0
            Dim W_NewCell As Cell = Nothing
            '' COL
            W_CellAddress = E_ConvNColToAddress(Col)
            ' Reuses the first shared string table, or adds one when the workbook has none. All
            ' string cells index into this one table.
            Dim shareStringPart As SharedStringTablePart
            If OBJEXCEL.WorkbookPart.GetPartsOfType(Of SharedStringTablePart).Count > 0 Then
                shareStringPart = OBJEXCEL.WorkbookPart.GetPartsOfType(Of SharedStringTablePart)().First
            Else
                shareStringPart = OBJEXCEL.WorkbookPart.AddNewPart(Of SharedStringTablePart)()
            End If
            ' imposta formato cella in base al tipo colonna
            Dim W_TypeFormat As Integer = -1
            ' Only date columns get a number format (14, the short date). Other types keep -1,
            ' which means "not set".
            Dim W_TypeBorder As Integer = -1
            Select Case TypeCol
                Case VariantType.Date : W_TypeFormat = 14 ''data : gg/mm/aa
            End Select
            ' Index 1 refers to the thin border at position 1 of the base stylesheet.
            If W_Border = True Then W_TypeBorder = 1 'ALL: tutti i border
            Dim W_ToApplyCellFormatIndex As Integer = -1
            ' Returns -1 when no formatting is asked for. In that case no StyleIndex is written
            ' below, and any style the cell already had stays.
            W_ToApplyCellFormatIndex = E_GetSetCellFormat(W_TypeFormat, W_TypeBorder, W_BackColor, W_ForeColor, W_FontName, W_FontSize, W_Bold)

            Select Case TypeCol
                Case VariantType.Integer, VariantType.Single, VariantType.Double, VariantType.Long
                    ' Numbers are stored with a dot as decimal separator, so a comma from culture
                    ' formatting is replaced: "3,5" is stored as "3.5". The cell keeps DataType
                    ' Number, so E_GetCellValue returns it with the dot.
                    W_NewCell = E_InsertCellInWorksheet(W_CellAddress, Row, wsPart)
                    W_NewCell.DataType = CellValues.Number
                    Dim W_NumberCob As String = ClsB_Base.Global.Conv(ValCella, TypeCol, "")
                    W_NumberCob = W_NumberCob.Replace(",", ".")
                    W_NewCell.CellValue = New CellValue(W_NumberCob)
                Case VariantType.Boolean
                    W_NewCell = E_InsertCellInWorksheet(W_CellAddress, Row, wsPart)
                    W_NewCell.DataType = CellValues.Boolean
                    ' The text is stored exactly as given. On reading, E_GetCellValue treats "0"
                    ' as FALSE and any other text as TRUE.
                    W_NewCell.CellValue = New CellValue(ValCella)
                Case VariantType.Date
                    W_NewCell = E_InsertCellInWorksheet(W_CellAddress, Row, wsPart)
                    ' Dates are stored as OLE Automation serial day numbers with a dot, in a
                    ' cell without a type: the date format 14 makes E_IsDateCell read it back
                    ' through Date.FromOADate.
                    Dim W_GetDate As String = CDate(ClsB_Base.Global.Conv(ValCella, TypeCol, "")).ToOADate().ToString(System.Globalization.CultureInfo.InvariantCulture)
                    W_NewCell.CellValue = New CellValue(W_GetDate)
                    W_NewCell.DataType = Nothing
                Case Else
                    ' Text is stored once in the shared string table, and the cell holds only its
                    ' index, so equal strings share one entry.
                    W_SharedIndexString = E_InsertSharedStringItem(Convert.ToString(ValCella), shareStringPart)
                    W_NewCell = E_InsertCellInWorksheet(W_CellAddress, Row, wsPart)
                    W_NewCell.CellValue = New CellValue(W_SharedIndexString.ToString())
                    W_NewCell.DataType = New EnumValue(Of CellValues)(CellValues.SharedString)
            End Select

            'visualizza il formato assegnato alla cella
            Try
                ' The style is applied after the value. The Integer index is converted to the
                ' unsigned value that StyleIndex expects.
                If Not W_ToApplyCellFormatIndex = -1 Then W_NewCell.StyleIndex = W_ToApplyCellFormatIndex
            Catch ex As Exception
            End Try
            ' New cells are saved to the worksheet as they are created. The other changes reach
            ' the file when the package is closed through Close.
            Return True
        Catch ex As Exception
            Dim AppoInt As String = ""
            Return False
        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Se il font richiesto esist,e ritorna l'indice inpossesso , altrimenti lo crea e ritorna il nuovo indice
    ''' </summary>
    ''' <param name="In_FontName"></param>
    ''' <param name="In_FontSize"></param>
    ''' <param name="In_ForeColor"></param>
    ''' <param name="In_IsBold"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function E_GetSetFont(Optional ByVal In_FontName As String = "", Optional ByVal In_FontSize As Single = Nothing, Optional ByVal In_ForeColor As System.Drawing.Color = Nothing, Optional ByVal In_IsBold As Boolean = False) As Integer
        ' Returns the index of the first font that matches every criterion given, or adds a new
        ' font. A criterion is checked only when it is given: a non-empty name, a non-zero size,
        ' bold True, or a non-empty color. So a request for bold False can match a bold font when
        ' its other criteria fit.
        Dim W_FN_Return As Integer = 0
        Try
            Dim WsPart As WorkbookStylesPart = OBJEXCEL.WorkbookPart.WorkbookStylesPart
            Dim W_stylesheet = WsPart.Stylesheet
            ' The loop bound comes from the Count attribute. Every writer in this class keeps
            ' Count equal to the number of child fonts.
            Dim W_countb As Integer = ClsB_Base.Global.Conv(W_stylesheet.Fonts.Count.Value, VariantType.Integer, "")
            Dim W_val As Integer = 0
            For W_val = 0 To W_countb - 1
                Dim W_ElemXml As Font = CType(W_stylesheet.Fonts.ChildElements(W_val), Font)
                Dim W_OkFind As Boolean = True
                If Not In_FontName = "" Then
                    Try
                        Dim W_FontName As FontName = W_ElemXml.FontName
                        ' A font without a FontName element throws here; the exception is caught
                        ' and counted as no match.
                        If Not In_FontName = W_FontName.Val.Value Then W_OkFind = False
                    Catch ex As Exception
                        W_OkFind = False
                    End Try
                End If
                ' For a Single, Nothing is 0, so a size of 0 means "any size".
                If Not In_FontSize = Nothing Then
                    Try
                        Dim W_FontSize As FontSize = W_ElemXml.FontSize
                        If Not In_FontSize = W_FontSize.Val.Value Then W_OkFind = False
                    Catch ex As Exception
                        W_OkFind = False
                    End Try
                End If
                If In_IsBold = True Then
                    Try
                        Dim W_Bold As Bold = W_ElemXml.Bold
                        If Not In_IsBold = W_Bold.Val.Value Then W_OkFind = False
                    Catch ex As Exception
                        W_OkFind = False
                    End Try
                End If
                ' Nothing for a Color is Color.Empty. Colors are compared as the hex text from
                ' E_GetBinaryColor, so a font without a Color element counts as no match.
                If Not In_ForeColor = Nothing Then
                    Try
                        Dim W_Color As Color = W_ElemXml.Color
                        If Not W_Color.Rgb.ToString = E_GetBinaryColor(In_ForeColor).ToString Then W_OkFind = False
                    Catch ex As Exception
                        W_OkFind = False
                    End Try
                End If
                If W_OkFind = True Then
                    W_FN_Return = W_val
                    Return W_FN_Return
                End If
            Next
            ' The loop returns as soon as a font matches, so reaching this point means none did,
            ' and W_FN_Return is still 0. The new font is therefore always added here.
            If W_FN_Return = 0 Then
                ' creazione nuovo font
                ''''''''''''''''''''''''
                If In_FontName = "" Then In_FontName = "Calibri"
                If In_FontSize = Nothing Then In_FontSize = 11
                If In_ForeColor = Nothing Then In_ForeColor = System.Drawing.Color.Black
                Dim font0 = New Font()
                Dim fontName0 = New FontName() With {.Val = StringValue.FromString(In_FontName)}
                Dim fontSize0 = New FontSize() With {.Val = DoubleValue.FromDouble(In_FontSize)}
                font0.FontName = fontName0
                font0.FontSize = fontSize0
                font0.Color = New Color
                font0.Color.Rgb = E_GetBinaryColor(In_ForeColor)
                Dim bold1 = New Bold() With {.Val = BooleanValue.FromBoolean(In_IsBold)}
                font0.Bold = bold1
                W_stylesheet.Fonts.Append(font0)
                W_stylesheet.Fonts.Count = UInt32Value.FromUInt32(CType(W_stylesheet.Fonts.ChildElements.Count, UInteger))
                'salvataggio Stylesheet
                W_stylesheet.Save()
                ' salvataggio WsPart
                WsPart.Stylesheet.Save()
                ' The new font is the last child. With the single base font it gets index 1. If
                ' the workbook has no stylesheet, the Catch leaves the result at 0.
                W_FN_Return = W_stylesheet.Fonts.Count.Value - 1
            End If
        Catch ex As Exception

        End Try
        Return W_FN_Return
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Se la fill richiesta esiste ritorna l'indice in possesso, altrimenti lo crea e ritorna il nuovo indice
    ''' </summary>
    ''' <param name="In_BackColor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function E_GetSetFill(Optional ByVal In_BackColor As System.Drawing.Color = Nothing) As Integer
        ' Returns the first fill whose BackgroundColor matches the requested color, or adds a
        ' solid fill. With no color given, fill 0 matches at once. Fills 0 and 1 have no
        ' BackgroundColor, so for a given color they throw, are caught and count as no match.
        Dim W_FN_Return As Integer = 0
        Try
            Dim WsPart As WorkbookStylesPart = OBJEXCEL.WorkbookPart.WorkbookStylesPart
            Dim W_stylesheet = WsPart.Stylesheet
            Dim W_countb As Integer = ClsB_Base.Global.Conv(W_stylesheet.Fills.Count.Value, VariantType.Integer, "")
            Dim W_val As Integer = 0
            For W_val = 0 To W_countb - 1
                Dim W_ElemXml As Fill = CType(W_stylesheet.Fills.ChildElements(W_val), Fill)
                Dim W_PatternFill As PatternFill = W_ElemXml.PatternFill
                Dim W_OkFind As Boolean = True
                If Not In_BackColor = Nothing Then
                    Try
                        ' Colors are compared as hex text. In a new workbook, Yellow finds fill 2
                        ' without adding anything.
                        If Not W_PatternFill.BackgroundColor.Rgb.ToString = E_GetBinaryColor(In_BackColor).ToString Then W_OkFind = False
                    Catch ex As Exception
                        W_OkFind = False
                    End Try
                End If
                If W_OkFind = True Then
                    W_FN_Return = W_val
                    Return W_FN_Return
                End If
            Next
            If W_FN_Return = 0 Then
                ' creazione nuova fill
                ''''''''''''''''''''''
                Dim fill2 = New Fill
                ' As in the base stylesheet, the color goes into both foreground and background,
                ' so the next lookup for the same color finds this fill.
                Dim patternFill2 = New PatternFill
                patternFill2.PatternType = PatternValues.Solid
                patternFill2.ForegroundColor = New ForegroundColor
                patternFill2.ForegroundColor.Rgb = E_GetBinaryColor(In_BackColor)
                patternFill2.BackgroundColor = New BackgroundColor
                patternFill2.BackgroundColor.Rgb = patternFill2.ForegroundColor.Rgb
                fill2.PatternFill = patternFill2
                W_stylesheet.Fills.Append(fill2)
                W_stylesheet.Fills.Count = UInt32Value.FromUInt32(CType(W_stylesheet.Fills.ChildElements.Count, UInteger))
                'salvataggio Stylesheet
                W_stylesheet.Save()
                ' salvataggio WsPart
                WsPart.Stylesheet.Save()
                ' The new fill is the last child. In a new workbook the first color added gets
                ' index 3.
                W_FN_Return = W_stylesheet.Fills.Count.Value - 1
            End If
        Catch ex As Exception

        End Try
        Return W_FN_Return
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Se il Border richiesto esiste ritorna l'indice in possesso, altrimenti lo crea e ritorna il nuovo indice
    ''' </summary>
    ''' <param name="BorderStValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function E_GetSetBorder(ByVal BorderStValue As BorderStyleValues) As Integer
        ' Compares only the left side's style. The first border whose left style equals
        ' BorderStValue wins, and a border without a left style throws and is skipped.
        Dim W_FN_Return As Integer = 0
        Try
            Dim WsPart As WorkbookStylesPart = OBJEXCEL.WorkbookPart.WorkbookStylesPart
            Dim W_stylesheet = WsPart.Stylesheet
            Dim W_countb As Integer = ClsB_Base.Global.Conv(W_stylesheet.Borders.Count.Value, VariantType.Integer, "")
            Dim W_val As Integer = 0
            For W_val = 0 To W_countb - 1
                Dim W_ElemXml As Border = CType(W_stylesheet.Borders.ChildElements(W_val), Border)
                Try
                    If W_ElemXml.LeftBorder.Style.Value = BorderStValue Then
                        W_FN_Return = W_val
                        Return W_FN_Return
                    End If
                Catch ex As Exception
                End Try
            Next
            If W_FN_Return = 0 Then
                ' creazione nuovo border
                ''''''''''''''''''''''
                Dim border1 = New Border
                ' The requested style is set on all four sides, and the diagonal is left empty, as
                ' in the base borders.
                border1.LeftBorder = New LeftBorder
                border1.LeftBorder.Style = CType(BorderStValue, EnumValue(Of BorderStyleValues))
                border1.RightBorder = New RightBorder
                border1.RightBorder.Style = CType(BorderStValue, EnumValue(Of BorderStyleValues))
                border1.TopBorder = New TopBorder
                border1.TopBorder.Style = CType(BorderStValue, EnumValue(Of BorderStyleValues))
                border1.BottomBorder = New BottomBorder
                border1.BottomBorder.Style = CType(BorderStValue, EnumValue(Of BorderStyleValues))
                border1.DiagonalBorder = New DiagonalBorder
                W_stylesheet.Borders.Append(border1)
                W_stylesheet.Borders.Count = UInt32Value.FromUInt32(CType(W_stylesheet.Borders.ChildElements.Count, UInteger))
                'salvataggio Stylesheet
                W_stylesheet.Save()
                ' salvataggio WsPart
                WsPart.Stylesheet.Save()
                ' Index of the appended border. If the stylesheet is missing, the Catch leaves 0.
                W_FN_Return = W_stylesheet.Borders.Count.Value - 1
            End If
        Catch ex As Exception

        End Try
        Return W_FN_Return
    End Function

    ''' <summary>
    ''' Se il formato cella richiesto esiste ritorna l'indice in possesso, altrimenti lo crea e ritorna il nuovo indice.
    ''' -1 (nessun formato) quando non e' richiesto nulla; -1 per formato numero e bordo significa "non impostato".
    ''' </summary>
    Public Function E_GetSetCellFormat(ByVal In_NumberFormat As Integer, ByVal In_Border As Integer, ByVal In_BackColor As System.Drawing.Color, ByVal In_ForeColor As System.Drawing.Color, ByVal In_FontName As String, ByVal In_FontSize As Single, ByVal In_IsBold As Boolean) As Integer
        ' The inputs are turned into font, fill, border and number format ids, and the first cell
        ' format with all four ids is reused, otherwise a new one is added. The result is -1 when
        ' every input is at its default or when the stylesheet is missing.
        Dim W_FN_Return As Integer = -1
        Try
            If In_NumberFormat = -1 And In_Border = -1 And In_BackColor = Nothing And In_ForeColor = Nothing And In_FontName = "" And In_FontSize = 0 And In_IsBold = False Then Return W_FN_Return
            ' The font and fill lookups run first and may append to the font and fill lists before
            ' the cell format is searched.
            Dim W_FontId As UInteger = E_GetSetFont(In_FontName, In_FontSize, In_ForeColor, In_IsBold)
            Dim W_FillId As UInteger = E_GetSetFill(In_BackColor)
            ' A border or number format of -1 maps to index 0, the no-border entry and the general
            ' format.
            Dim W_BorderId As UInteger = If(In_Border = -1, 0, In_Border)
            Dim W_NumberFormatId As UInteger = If(In_NumberFormat = -1, 0, In_NumberFormat)
            Dim WsPart As WorkbookStylesPart = OBJEXCEL.WorkbookPart.WorkbookStylesPart
            Dim W_stylesheet = WsPart.Stylesheet
            For W_val As Integer = 0 To W_stylesheet.CellFormats.ChildElements.Count - 1
                Dim W_ElemXml As CellFormat = CType(W_stylesheet.CellFormats.ChildElements(W_val), CellFormat)
                ' A format missing any of the four attributes gives Nothing in the comparison and
                ' never matches. Example: a bold-only request on a new workbook gives font 1, fill
                ' 0, border 0 and format 0, which formats 0 and 1 do not match, so a new cell
                ' format 2 is added.
                If W_ElemXml.NumberFormatId?.Value = W_NumberFormatId And W_ElemXml.FontId?.Value = W_FontId And W_ElemXml.FillId?.Value = W_FillId And W_ElemXml.BorderId?.Value = W_BorderId Then Return W_val
            Next
            ' creazione nuovo formato cella
            Dim cellFormat1 As CellFormat = New CellFormat With {
                .NumberFormatId = W_NumberFormatId,
                .FontId = W_FontId,
                .FillId = W_FillId,
                .BorderId = W_BorderId,
                .FormatId = 0,
                .ApplyNumberFormat = W_NumberFormatId <> 0,
                .ApplyFont = W_FontId <> 0,
                .ApplyFill = W_FillId <> 0,
                .ApplyBorder = W_BorderId <> 0
            }
            ' The apply flags are True only for ids other than 0, so default parts are not marked
            ' as applied.
            W_stylesheet.CellFormats.Append(cellFormat1)
            W_stylesheet.CellFormats.Count = UInt32Value.FromUInt32(CType(W_stylesheet.CellFormats.ChildElements.Count, UInteger))
            W_stylesheet.Save()
            ' Index of the appended cell format, which the caller writes into StyleIndex.
            W_FN_Return = W_stylesheet.CellFormats.Count.Value - 1
        Catch ex As Exception

        End Try
        Return W_FN_Return
    End Function

    '' END ''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' recupero valora cella
    ''' </summary>
    ''' <param name="Row"></param>
    ''' <param name="Col"></param>
    ''' <param name="sheetName"></param>
    ''' <param name="TypeCol"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Excel_GetCellValue(ByVal Row As Integer, ByVal Col As Integer, Optional ByVal sheetName As String = "", Optional ByVal TypeCol As VariantType = VariantType.Empty) As String
        ' Reads one cell as text. The sheet fallback is the same as in Excel_SetCellValue, and any
        ' error, or no open workbook, returns an empty string.
        Dim ColAddresRow As String = ""
        Try
            Dim W_FN_ReturnString As String = ""
            If OBJEXCEL Is Nothing Then Return ""
            If ColAddresRow = "" Then
                ColAddresRow = E_ConvNColToAddress(Col)
                ColAddresRow = ColAddresRow & Row
            End If
            'recuperare informzioni sul fogli di lavoro
            Dim wbPart As WorkbookPart = OBJEXCEL.WorkbookPart
            Dim theSheet As Sheet = wbPart.Workbook.Descendants(Of Sheet)().Where(Function(s) s.Name = sheetName).FirstOrDefault()
            If theSheet Is Nothing Then
                theSheet = wbPart.Workbook.Descendants(Of Sheet)().FirstOrDefault()
                If theSheet Is Nothing Then Throw New ArgumentException("sheetName")
            End If

            Dim wsPart As WorksheetPart = CType(wbPart.GetPartById(theSheet.Id), WorksheetPart)
            'recupera la cella
            Dim theCell As Cell = wsPart.Worksheet.Descendants(Of Cell)().Where(Function(c) c.CellReference = ColAddresRow).FirstOrDefault()
            ' Boolean serves as the "no forced type" marker that E_GetCellValue checks for. A
            ' String TypeCol forces a shared-string lookup, Date forces date parsing, and any
            ' other type, Boolean included, reads by the cell's own type.
            Dim W_CVForce As CellValues = CellValues.Boolean
            Select Case TypeCol
                Case VariantType.String
                    W_CVForce = CellValues.SharedString
                Case VariantType.Date
                    W_CVForce = CellValues.Date
            End Select
            ' A missing cell reaches E_GetCellValue as Nothing and comes back as an empty string.
            W_FN_ReturnString = E_GetCellValue(theCell, W_CVForce)
            Return W_FN_ReturnString
        Catch ex As Exception
            Dim AppoInt As String = ""
            Return ""
        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Restituisce il valore della cella sottoforma di stringa.
    ''' 
    ''' Se la cella ha un valore numerico , viene convertito prima nel
    ''' relativo valore 
    ''' Se la cella e' una data, viene restituita 
    ''' Se la cella contiene lo shared string, viene restituita la stringa
    ''' 
    ''' altrimenti viene restituita la cella cosi come
    ''' </summary>
    ''' <param name="theCell"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function E_GetCellValue(ByVal theCell As Cell, Optional ByVal CVForce As CellValues = CellValues.Boolean) As String
        ' Needs an open workbook, because shared strings and styles are read from OBJEXCEL.
        Dim OBJWORKBOOK As WorkbookPart = OBJEXCEL.WorkbookPart
        Dim value As String = ""
        If theCell IsNot Nothing Then
            Try
                ' If the cell has no CellValue, the exception skips the next line and the value
                ' stays empty. An empty value text falls back to the cell's InnerText.
                value = ClsB_Base.Global.Conv(theCell.CellValue.Text, VariantType.String, "")
                If value = "" Then value = theCell.InnerText
            Catch ex As Exception
            End Try

            ' The type to read by is kept apart from the cell, so a read leaves the stored type
            ' of a workbook open for editing as it was.
            Dim W_DataType As EnumValue(Of CellValues) = theCell.DataType
            If CVForce <> CellValues.Boolean Then W_DataType = CVForce

            ' E_IsDateCell looks only at cells with no DataType, and a forced type is never
            ' replaced here.
            If W_DataType Is Nothing AndAlso E_IsDateCell(theCell) = True Then W_DataType = CellValues.Date

            ' Typed cells are decoded by their type. Number, String, InlineString and other types
            ' not listed return the raw text, so numbers written by Excel_SetCellValue come back
            ' with a dot. Untyped cells go to the Else branch.
            If W_DataType IsNot Nothing Then
                Select Case W_DataType.Value
                    ' Stringa
                    Case CellValues.SharedString
                        Dim stringTable As Object = OBJWORKBOOK.GetPartsOfType(Of SharedStringTablePart)().FirstOrDefault()

                        'Se stringTable contiene dei valori
                        If stringTable IsNot Nothing Then
                            Try
                                ' The value holds the string index: "3" returns the fourth item's
                                ' text. If the index is outside both lookups, the raw index text
                                ' is returned.
                                value = stringTable.SharedStringTable.ChildElements(Integer.Parse(value)).InnerText
                            Catch exx As Exception
                                Try
                                    value = stringTable.SharedStringTable.ElementAt(Integer.Parse(value)).InnerText
                                Catch ex As Exception
                                    Dim W_Appo As String = ""
                                End Try
                            End Try
                        End If

                    ' Booleano
                    Case CellValues.Boolean
                        ' Only "0" reads as FALSE. Any other stored text, empty text included,
                        ' reads as TRUE.
                        If value = "0" Then
                            value = "FALSE"
                        Else
                            value = "TRUE"
                        End If
                        ' Data
                    Case CellValues.Date
                        ' The serial number has a dot, as stored in the file, and is shown in the
                        ' current culture's short date form. A non-numeric value throws to the
                        ' caller.
                        value = Date.FromOADate(Double.Parse(value, System.Globalization.CultureInfo.InvariantCulture)).ToShortDateString
                End Select
            Else
                ' non imposto il formato della cella: valore interpretato in automatico
                value = value.Replace(".", ",") ' Literal value
            End If

        End If
        Return value
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Controlla se la cella in esame sia di tipo Data
    ''' </summary>
    ''' <param name="cell"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function E_IsDateCell(ByVal cell As CellType) As Boolean
        ' Only cells with no DataType and with a StyleIndex are checked. Built-in number formats
        ' 14 to 22 are the date and time formats. Custom format ids are not recognized, so cells
        ' using them read as plain numbers. An exception leaves the function returning False.
        Try
            If cell.DataType Is Nothing AndAlso cell.StyleIndex IsNot Nothing Then
                Dim styleSheet As WorkbookStylesPart = OBJEXCEL.WorkbookPart.WorkbookStylesPart
                Dim SSheet As Stylesheet = styleSheet.Stylesheet
                Dim cellFormat As CellFormat = CType(SSheet.CellFormats.ChildElements(CInt(cell.StyleIndex.Value)), CellFormat)
                ' The id is looked up through the cell's StyleIndex in the cell format list, so a
                ' StyleIndex beyond the list throws and gives False.
                Dim numberFormatId As Integer = ClsB_Base.Global.Conv(CStr(cellFormat.NumberFormatId), VariantType.Integer, "")
                If numberFormatId >= 14 And numberFormatId <= 22 Then
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Crea un nuovo file EXCEL
    ''' </summary>
    ''' <param name="FileNameOutput"></param>
    ''' <param name="AL"></param>
    ''' <param name="MaxCol"></param>
    ''' <remarks></remarks>
    Public Sub Excel_CreateFile(ByVal FileNameOutput As String, ByVal AL As ArrayList, Optional ByVal MaxCol As Integer = 10)
        ' Writes a new workbook with one row per string, starting at row 1, and MaxCol columns per
        ' row. It sets OBJEXCEL, adds no stylesheet and closes the package at the end.
        FileName = FileNameOutput
        OBJEXCEL = SpreadsheetDocument.Create(FileName, SpreadsheetDocumentType.Workbook)
        Dim OBJBOOK As WorkbookPart = OBJEXCEL.AddWorkbookPart()
        OBJBOOK.Workbook = New Workbook
        Try
            Dim W_indice As Integer = 1
            Dim worksheetPart As WorksheetPart = OBJBOOK.AddNewPart(Of WorksheetPart)()
            worksheetPart.Worksheet = New Worksheet(New SheetData())

            Dim sheets As Sheets = OBJEXCEL.WorkbookPart.Workbook.AppendChild(Of Sheets)(New Sheets())
            Dim sheet As New Sheet() With {
                .Id = OBJEXCEL.WorkbookPart.GetIdOfPart(worksheetPart),
                .SheetId = CType(W_indice, UInt32Value),
                .Name = "Foglio"
            }
            sheets.Append(sheet)

            Dim W_CellAddress As String = String.Empty
            Dim W_conta_row As UInt32 = 0
            Dim W_SharedIndexString As Integer = 0
            Dim W_NewCell As Cell = Nothing

            For Each OBJSTR As String In AL
                W_conta_row = W_conta_row + 1
                ' Every row gets MaxCol cells even when its string has fewer fields. The text for
                ' column W_col comes from CampoMemoRigaColonna with ";" as separator, and equal
                ' texts share one shared string entry.
                For W_col As Integer = 1 To MaxCol
                    W_CellAddress = E_ConvNColToAddress(W_col)
                    Dim shareStringPart As SharedStringTablePart
                    If OBJEXCEL.WorkbookPart.GetPartsOfType(Of SharedStringTablePart).Count > 0 Then
                        shareStringPart = OBJEXCEL.WorkbookPart.GetPartsOfType(Of SharedStringTablePart)().First
                    Else
                        shareStringPart = OBJEXCEL.WorkbookPart.AddNewPart(Of SharedStringTablePart)()
                    End If
                    Dim W_RigaColonna As String = ClsB_Base.Global.CampoMemoRigaColonna(OBJSTR, 1, W_col, ";")

                    W_SharedIndexString = E_InsertSharedStringItem(Convert.ToString(W_RigaColonna), shareStringPart)
                    W_NewCell = E_InsertCellInWorksheet(W_CellAddress, W_conta_row, worksheetPart)
                    W_NewCell.CellValue = New CellValue(W_SharedIndexString.ToString())
                    W_NewCell.DataType = New EnumValue(Of CellValues)(CellValues.SharedString)
                Next
            Next
            ' Rows and shared strings are saved as they are added. Closing below writes the
            ' package even after an error, keeping what was built until then.
            OBJBOOK.Workbook.Save()
        Catch ex As Exception
            Dim appo As String = ""
        End Try
        OBJEXCEL.Close()
    End Sub

    ''' <summary>
    ''' Writes each DataTable to its own sheet named by TableName, with headers in row 1 and data
    ''' from row 2. Nothing happens for a null DataSet, and no file is written when it has no
    ''' tables.
    ''' </summary>
    Public Sub Excel_CreateFile(ByVal FileNameOutput As String, ByVal ds As System.Data.DataSet)
        If ds Is Nothing Then Exit Sub
        Dim indice As UInt32 = 1
        Dim spDoc As SpreadsheetDocument = Nothing
        Dim workbookPart As WorkbookPart = Nothing
        Dim worksheetPart As WorksheetPart = Nothing
        Dim sheets As Sheets = Nothing
        Dim sheet As New Sheet()
        Dim bo_Initialize_WorkBook As Boolean = False
        For Each dt As DataTable In ds.Tables
            If bo_Initialize_WorkBook = False Then
                ' The first table creates the file. Any file already at that path is replaced.
                spDoc = SpreadsheetDocument.Create(FileNameOutput, SpreadsheetDocumentType.Workbook)
                workbookPart = spDoc.AddWorkbookPart
                workbookPart.Workbook = New Workbook
                worksheetPart = workbookPart.AddNewPart(Of WorksheetPart)()
                worksheetPart.Worksheet = New Worksheet(New SheetData())
                sheets = spDoc.WorkbookPart.Workbook.AppendChild(Of Sheets)(New Sheets())
                Dim sheet2 As New Sheet() With {
                        .Id = spDoc.WorkbookPart.GetIdOfPart(worksheetPart),
                        .SheetId = CType(indice, UInt32Value),
                        .Name = dt.TableName
                }
                sheet = sheet2
                sheets.Append(sheet)
                bo_Initialize_WorkBook = True
            Else
                ' The package is closed after each table, so later tables reopen it for editing
                ' and append a new worksheet part.
                spDoc = SpreadsheetDocument.Open(FileNameOutput, True)
                worksheetPart = spDoc.WorkbookPart.AddNewPart(Of WorksheetPart)()
                worksheetPart.Worksheet = New Worksheet(New SheetData())
                sheets = spDoc.WorkbookPart.Workbook.GetFirstChild(Of Sheets)()
                Dim relationshipId As String = spDoc.WorkbookPart.GetIdOfPart(worksheetPart)
                indice = 1
                If sheets.Elements(Of Sheet).Count > 0 Then
                    ' The new sheet id is one more than the highest existing id: ids 1 and 2 give
                    ' 3.
                    indice = sheets.Elements(Of Sheet).Select(Function(s) s.SheetId.Value).Max + 1
                End If
                sheet = New Sheet() With {
                    .Id = CType(relationshipId, StringValue),
                    .SheetId = CType(indice, UInt32Value),
                    .Name = CStr(dt.TableName)
                 }
                sheets.Append(sheet)
            End If
            '-----------------------------------------------------------------'
            Dim cellAddress As String = String.Empty
            ' Data starts at row 2. Headers go into row 1 while the first data row is written, so
            ' a table with no rows gets no header row either.
            Dim rowIndex As UInt32 = 2
            Dim indexSharedString As Integer = 0
            Dim cell As Cell = Nothing
            For Each dr As DataRow In dt.Rows
                'INSERIMENTO RIGA COL
                For cntcol As Integer = 0 To dt.Columns.Count - 1
                    cellAddress = E_ConvNColToAddress(cntcol + 1)
                    Dim shareStringPart As SharedStringTablePart
                    If spDoc.WorkbookPart.GetPartsOfType(Of SharedStringTablePart).Count > 0 Then
                        shareStringPart = spDoc.WorkbookPart.GetPartsOfType(Of SharedStringTablePart)().First
                    Else
                        shareStringPart = spDoc.WorkbookPart.AddNewPart(Of SharedStringTablePart)()
                    End If
                    If rowIndex = 2 Then
                        indexSharedString = E_InsertSharedStringItem(dt.Columns(cntcol).ColumnName, shareStringPart)
                        cell = E_InsertCellInWorksheet(cellAddress, rowIndex - 1, worksheetPart)
                        cell.CellValue = New CellValue(indexSharedString.ToString())
                        cell.DataType = New EnumValue(Of CellValues)(CellValues.SharedString)
                    End If
                    ' Convert.ToString turns DBNull into an empty string, so null fields are
                    ' stored as empty strings.
                    indexSharedString = E_InsertSharedStringItem(Convert.ToString(dr(cntcol)), shareStringPart)
                    cell = E_InsertCellInWorksheet(cellAddress, rowIndex, worksheetPart)
                    cell.CellValue = New CellValue(indexSharedString.ToString())
                    cell.DataType = New EnumValue(Of CellValues)(CellValues.SharedString)
                Next
                'INSERIMENTO ROW'
                rowIndex = rowIndex + 1
            Next

            ' Closing writes this table's sheet to disk before the next table reopens the file.
            spDoc.Close()
        Next
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Gets the Index of the Shared String
    ''' </summary>
    ''' <param name="text"></param>
    ''' <param name="shareStringPart"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function E_InsertSharedStringItem(ByVal text As String, ByVal shareStringPart As SharedStringTablePart) As Integer
        ' If the part does not contain a SharedStringTable, create one.
        If shareStringPart.SharedStringTable Is Nothing Then
            ' A new table part starts without a table, so one is created before the search.
            shareStringPart.SharedStringTable = New SharedStringTable()
        End If

        ' Returns the position of text in the table and appends the text when it is absent. With
        ' "a" and "b" present, "b" gives 1 and "c" is appended with 2.
        Dim index As Integer = 0

        ' A linear search, so each call takes longer as the table grows. Matching is on InnerText,
        ' which is case-sensitive.
        For Each item As SharedStringItem In shareStringPart.SharedStringTable.Elements(Of SharedStringItem)()
            If item.InnerText = text Then
                ' The text already exists in the part. Return the index to the item.
                Return index
            End If

            index += 1
        Next
        ' The text does not exist in the part. Create the SharedStringItem and return its index.
        shareStringPart.SharedStringTable.AppendChild(Of SharedStringItem)(New SharedStringItem(New Text(text)))
        ' Saved after every append, so the table on disk always holds every index already written
        ' to a cell.
        shareStringPart.SharedStringTable.Save()
        Return index
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Restituisce la cella richiesta
    ''' </summary>
    ''' <param name="columnName"></param>
    ''' <param name="rowIndex"></param>
    ''' <param name="worksheetPart"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function E_InsertCellInWorksheet(ByVal columnName As String, ByVal rowIndex As UInt32, ByVal worksheetPart As WorksheetPart) As Cell
        ' Returns the cell at columnName plus rowIndex, creating the row and the cell when needed,
        ' in sheet order. Only a newly created cell triggers a worksheet save.
        Dim worksheet As Worksheet = worksheetPart.Worksheet
        Dim sheetData As SheetData = worksheet.GetFirstChild(Of SheetData)()
        Dim cellReference As String = columnName + rowIndex.ToString()

        ' If the worksheet does not contain a row with the specified row index, insert one.
        Dim row As Row
        ' Rows must be in row order, so a missing row goes before the first existing row with a
        ' higher index, or at the end when there is none.
        If sheetData.Elements(Of Row)().Where(Function(r) r.RowIndex.Value = rowIndex).Count() <> 0 Then
            ' Returns the first row with this index. Matching reads RowIndex.Value, so a row
            ' without a RowIndex throws.
            row = sheetData.Elements(Of Row)().Where(Function(r) r.RowIndex.Value = rowIndex).First()
        Else
            row = New Row() With {
                .RowIndex = CType(rowIndex, UInt32Value)
            }
            sheetData.InsertBefore(row, sheetData.Elements(Of Row)().FirstOrDefault(Function(r) r.RowIndex.Value > rowIndex))
        End If

        ' If there is not a cell with the specified column name, insert one.  
        If row.Elements(Of Cell)().Where(Function(c) c.CellReference.Value = columnName + rowIndex.ToString()).Count > 0 Then
            ' An existing cell is returned as it is, with its value and style, for the caller to
            ' overwrite.
            Return row.Elements(Of Cell)().Where(Function(c) c.CellReference.Value = cellReference).First
        Else
            ' Cells must be in sequential order according to CellReference. Determine where to insert the new cell.
            Dim refCell As Cell = Nothing
            ' Columns are compared as numbers through E_ConvAddressToNCol, so "AA1" (27) goes
            ' after "Z1" (26), although it sorts before it as text.
            For Each cell As Cell In row.Elements(Of Cell)()
                If E_ConvAddressToNCol(cell.CellReference.Value) > E_ConvAddressToNCol(cellReference) Then
                    refCell = cell
                    Exit For
                End If
            Next
            Dim newCell As New Cell
            newCell.CellReference = cellReference
            ' A Nothing reference, when no cell lies further right, appends the new cell at the
            ' end of the row.
            row.InsertBefore(newCell, refCell)
            worksheet.Save()
            Return newCell
        End If
    End Function

    ''' <summary>
    ''' Turns an address such as "AB12" into its 1-based column number, the inverse of
    ''' E_ConvNColToAddress. Digits are skipped, and letters count right to left with weights 1, 26,
    ''' 676 and so on: "AB12" gives 2 plus 1 times 26, which is 28. A lower-case letter adds nothing
    ''' but still raises the weight.
    ''' </summary>
    Private Function E_ConvAddressToNCol(ByVal Address As String) As Integer
        Dim W_L_Lettere As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Dim W_BB As Integer = 0 'Numero 
        Dim W_Loop As Integer = 0
        Dim W_Lettera As Integer = 0 'Lettera
        Dim Ll As Integer = Address.Length
        Dim W_Mul As Integer = 1
        For W_Loop = Ll To 1 Step -1
            Select Case Mid(Address, W_Loop, 1)
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                Case Else
                    For W_Lettera = 1 To 26
                        If Mid(Address, W_Loop, 1) = Mid(W_L_Lettere, W_Lettera, 1) Then
                            W_BB = W_BB + (W_Lettera * W_Mul)
                            Exit For
                        End If
                    Next
                    W_Mul = W_Mul * 26
            End Select
        Next
        Return W_BB
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' CHIUDE EXCEL E WORD ED EVENTUALMENTE APRE IL FILE
    ''' </summary>
    ''' <param name="ShowFile"></param>
    ''' <remarks></remarks>
    Public Sub Close(Optional ByVal ShowFile As Boolean = False)
        ' Each handle is closed in its own Try, so a Nothing or failing Word handle does not stop
        ' the Excel handle from being closed.
        Try
            OBJWORD.Close()
            OBJWORD = Nothing
        Catch ex As Exception
        End Try
        Try
            OBJEXCEL.Close()
            OBJEXCEL = Nothing
        Catch ex As Exception
        End Try
        ' The file is launched only after both packages are closed, so it opens with all changes
        ' written. FileName is the last path any method set.
        If ShowFile = True Then ClsB_Base.Global.ExecuteWinCmd(FileName, "", False, True)
    End Sub

    ''' <summary>
    ''' Replace stringhe presenti nel testo e salva il documento
    ''' </summary>
    ''' <param name="CollReplaceText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Word_ReplaceTextAndSave(ByVal CollReplaceText As Collection) As Long
        ' Returns 0 on success and IO_OutputNotWrite when there is no document or any step fails.
        If OBJWORD Is Nothing Then Return ClsB_Base.ErrInt.IO_OutputNotWrite
        Try
            ' The Using block disposes the package held in OBJWORD, so the document is closed when
            ' this call ends and must be reopened before further use.
            Using DocWord As WordprocessingDocument = OBJWORD
                ' Changing the type to a plain document makes a file started from a template save
                ' as a regular document.
                DocWord.ChangeDocumentType(WordprocessingDocumentType.Document)
                Dim mainPart As MainDocumentPart = DocWord.MainDocumentPart
                Dim settingsPart As DocumentSettingsPart = mainPart.DocumentSettingsPart

                ' Reads the whole main part as XML text, so the replacements below act on markup
                ' as well as on visible text.
                Dim sReader As New System.IO.StreamReader(mainPart.GetStream())
                Dim docText As String = sReader.ReadToEnd()

                ' Every element must be an OFFICE_WORD_ReplaceText. Replacements run in collection
                ' order, so a later OldString can match text that an earlier item inserted.
                For Each item As ClsB_Base.OFFICE_WORD_ReplaceText In CollReplaceText
                    ' An item that throws, for example because its OldString is Nothing, is
                    ' skipped and the rest still run.
                    Try
                        Dim OldString As String = item.OldString
                        Dim Newstring As String = item.NewString
                        ' Replacement works on the raw XML of the main part, so a placeholder
                        ' split across runs or formatting is not found. NewString is escaped as
                        ' XML text, so a "<" or "&" in it is written as such.
                        docText = docText.Replace(OldString, System.Security.SecurityElement.Escape(Newstring))
                    Catch ex As Exception
                    End Try
                Next

                ' FileMode.Create truncates the part stream, so the new text fully replaces the
                ' old, even when it is shorter.
                Using sWriter As New System.IO.StreamWriter(mainPart.GetStream(System.IO.FileMode.Create))
                    sWriter.Write(docText)
                End Using

                Try
                    ' A failure to save the document returns the error code instead of 0.
                    mainPart.Document.Save()
                Catch ex As Exception
                    Return ClsB_Base.ErrInt.IO_OutputNotWrite
                End Try
            End Using
            Return 0
        Catch ex As Exception
            Return ClsB_Base.ErrInt.IO_OutputNotWrite
        End Try
    End Function

End Class
