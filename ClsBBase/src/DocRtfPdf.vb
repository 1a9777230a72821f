' Builds a PDF or RTF document with iTextSharp and writes it either to a file or to an in-memory
' stream. The constructor creates the Document, opens the chosen stream and binds a writer to it.
' After that, the drawing and text methods place content by centimetre coordinates measured from
' the top-left corner, converting them through ConvertCmToPoints. Absolute text, lines,
' rectangles, images and barcodes are drawn only for PDF; RTF output mostly receives flowing
' paragraphs. CloseDocument must run before the memory bytes are read through PostFile or
' GetBuffer.
Imports System.Drawing
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports iTextSharp.text.rtf
Imports System.Web.UI

Public Class DocRtfPdf
#Region "  Enumerazione / Dichiarazioni "
    Public Enum TypeDoc
        Pdf = 1
        Rtf = 2
    End Enum
    Public Enum StreamToCreate
        File = 1
        Memory = 2
    End Enum
    Private Enum Asse
        x = 1
        y = 2
    End Enum
    Public Enum HeaderOrFooter
        Header = 1
        Footer = 2
    End Enum
    ''' <summary>
    ''' Set by the constructor and checked by every output method to choose between the PDF drawing
    ''' path and the RTF path.
    ''' </summary>
    Private TipoDoc As TypeDoc
    ''' <summary>
    ''' Decides which of MS or FS holds the output; only that one is ever created, so the other
    ''' stays Nothing.
    ''' </summary>
    Private TipoStream As StreamToCreate
    Private Documento As iTextSharp.text.Document
    Private MS As System.IO.MemoryStream
    Private FS As System.IO.FileStream

    ''' <summary>
    ''' Fallback font used when the requested font cannot be created. WriteString and CaricaFont
    ''' overwrite it with the styled variant of the latest call, so its value drifts between calls
    ''' (for example "Courier" becomes "Courier-Bold" after a bold write).
    ''' </summary>
    Public FontName_Base As String = "Courier"
    ''' <summary>
    ''' Size used with the fallback font and as header/footer leading; SetFontsize_base recomputes
    ''' it from the page geometry.
    ''' </summary>
    Public FontSize_Base As Single = 8

    Public FileName_Create As String = ""

    ''' <summary>
    ''' Held as Object, so members such as DirectContent are resolved late at run time against
    ''' whichever writer type was created.
    ''' </summary>
    Private writer As Object
    Private jpeg As iTextSharp.text.Image = Nothing
    ''' <summary>
    ''' Cache of loaded images keyed by file path, so AddImage reads the same file only once per
    ''' document.
    ''' </summary>
    Private Listajpeg As New Microsoft.VisualBasic.Collection
#End Region

    ''' <summary>
    ''' Order matters here: the Document must exist before a writer can be bound to it, so a failure
    ''' creating it logs to the global monitor and leaves the object without type, stream or writer.
    ''' </summary>
    Sub New(ByVal DocType As TypeDoc, ByVal StreamType As StreamToCreate, Optional ByVal FileName As String = "", Optional ByVal MemorySize As Long = 20000)
        GBL_WORKING_MONITOR &= "      DocRtfPdf.New Starting" & vbCrLf
        Try
            New_Document()

        Catch ex As Exception
            GBL_WORKING_MONITOR &= "      DocRtfPdf.New Error on New Document " & ex.Message & vbCrLf
            GBL_WORKING_MONITOR &= "        >>> Probabile errore di Security.Permissions. Aruba non consente l'uso di itextsharp " & vbCrLf
            GBL_WORKING_MONITOR &= "        >>> Deve essere usato itextsharp x Aruba di 3248128 Byte (data 8/11/2007 o 4/12/2010) " & vbCrLf
            Exit Sub
        End Try
        GBL_WORKING_MONITOR &= "      DocRtfPdf.New Assigning type" & vbCrLf
        TipoDoc = DocType
        TipoStream = StreamType

        ' Without a file name, a default "OFFICE." name with the matching extension is used, for
        ' example "OFFICE.pdf" for a PDF.
        If FileName = "" Then
            Dim Ext As String = ""
            Select Case DocType
                Case TypeDoc.Pdf : Ext = "pdf"
                Case TypeDoc.Rtf : Ext = "rtf"
            End Select
            FileName = "OFFICE." & Ext
        End If
        FileName_Create = FileName

        Try
            GBL_WORKING_MONITOR &= "      DocRtfPdf.New Opening Stream" & vbCrLf
            Dim OS As System.IO.Stream = Nothing
            ' Exactly one stream is created; FileMode.Create truncates an existing file, and a
            ' file locked by another process raises the error reported below.
            Select Case StreamType
                Case StreamToCreate.Memory
                    MS = New System.IO.MemoryStream(MemorySize)
                    OS = MS
                Case StreamToCreate.File
                    FS = New System.IO.FileStream(FileName, System.IO.FileMode.Create)
                    OS = FS
            End Select
            GBL_WORKING_MONITOR &= "      DocRtfPdf.New Getting Document Instance" & vbCrLf
            New_Set_writer(DocType, OS)
            GBL_WORKING_MONITOR &= "      DocRtfPdf.New Getting finish" & vbCrLf

        Catch ex As Exception
            ' Failures opening the stream or binding the writer are reported through the Errore
            ' helper rather than rethrown, so the caller receives a half-built object.
            Dim K As New Errore
            K.ManagedInternalError("", Me.GetType.ToString, ErrInt.Generic, "Apertura/Creazione del Documento non riuscita." & vbCrLf & _
                                                                "Il documento potrebbe già essere aperto in modo esclusivo.")
        End Try
    End Sub

    Public Sub New_Document()
        Try
            Documento = New iTextSharp.text.Document()

        Catch ex As Exception
            GBL_WORKING_MONITOR &= "      DocRtfPdf.New_Document Error " & ex.Message & vbCrLf
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The writer's GetInstance ties the Document to the output stream; every later Add or
    ''' direct-content drawing is written into OS.
    ''' </summary>
    Public Sub New_Set_writer(ByVal DocType As TypeDoc, ByVal OS As System.IO.Stream)
        Select Case DocType
            Case TypeDoc.Pdf
                writer = PdfWriter.GetInstance(Documento, OS)
            Case TypeDoc.Rtf
                writer = iTextSharp.text.rtf.RtfWriter2.GetInstance(Documento, OS)
        End Select

    End Sub

    ''' <summary>
    ''' Callers rarely need this directly, because WriteString, AddParagraph, AddImage and
    ''' AddBarCode open the document lazily on first use.
    ''' </summary>
    Public Sub OpenDocument()
        Documento.Open()
    End Sub
    ''' <summary>
    ''' Closing the Document flushes the remaining content into the stream before the stream itself
    ''' is closed. Errors in either step are swallowed, so a second call does no harm.
    ''' </summary>
    Public Sub CloseDocument()
        Try
            Documento.Close()
        Catch

        End Try
        Try
            Select Case TipoStream
                Case StreamToCreate.Memory
                    MS.Close()
                Case StreamToCreate.File
                    FS.Close()
            End Select

        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Does nothing unless both the tag-map file and the XML file exist; otherwise the XML content
    ''' is parsed straight into the open Document.
    ''' </summary>
    Public Sub ImportXML(ByVal FileTagXML As String, ByVal FileXML As String)
        If Not System.IO.File.Exists(FileTagXML) Then Exit Sub
        If Not System.IO.File.Exists(FileXML) Then Exit Sub

        iTextSharp.text.xml.XmlParser.Parse(Documento, FileXML, FileTagXML)
    End Sub

    ''' <summary>
    ''' Sends the in-memory document as the HTTP response. This only works for memory output in a
    ''' web project with a page object, whose Response is reached late-bound. Response.End stops the
    ''' rest of the request, so the call should come last and only after CloseDocument.
    ''' </summary>
    Public Sub PostFile(Optional ByVal Page As Object = Nothing)
        If TipoStream <> StreamToCreate.Memory Then Exit Sub

        If IsWebProject() Then
            If Page IsNot Nothing Then
                If TipoStream = StreamToCreate.Memory Then
                    Page.Response.ClearContent()
                    Select Case TipoDoc
                        Case TypeDoc.Pdf : Page.Response.ContentType = "application/pdf"
                        Case TypeDoc.Rtf : Page.Response.ContentType = "application/rtf"
                    End Select
                    Page.Response.BinaryWrite(MS.ToArray())
                    Page.Response.End()
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' GetBuffer returns the stream's whole internal array, which can be longer than the written
    ''' content; PostFile uses ToArray instead. File output yields Nothing.
    ''' </summary>
    Public Function GetBuffer() As Byte()

        If TipoStream <> StreamToCreate.Memory Then Return Nothing

        Return MS.GetBuffer()


    End Function
    Public Function GetTypeDoc() As String
        Select Case TipoDoc
            Case TypeDoc.Pdf : Return "PDF"
            Case TypeDoc.Rtf : Return "RTF"
        End Select
        Return ""
    End Function

    Public Sub NewPage()
        Documento.NewPage()
    End Sub
    ''' <summary>
    ''' Remembers the page size in force before the first switch to landscape, so the portrait size
    ''' can be restored later.
    ''' </summary>
    Private wStandardPageSize As iTextSharp.text.Rectangle = Nothing
    ''' <summary>
    ''' A portrait request only restores the size if a landscape switch happened first; iText
    ''' applies a new page size from the next page onward.
    ''' </summary>
    Public Sub SetLandScape(Optional ByVal iLandScape As Boolean = False)
        If iLandScape Then
            If wStandardPageSize Is Nothing Then wStandardPageSize = Documento.PageSize
            Documento.SetPageSize(iTextSharp.text.PageSize.A4.Rotate())
        Else
            If wStandardPageSize IsNot Nothing Then Documento.SetPageSize(wStandardPageSize)
        End If
    End Sub
    ''' <summary>
    ''' Positions are in centimetres from the top-left corner; -1 for both means flowing text. If
    ''' only one is -1, that coordinate converts to 1 point (left edge or top edge).
    ''' </summary>
    Public Function WriteString(ByVal Stringa As String, Optional ByVal FontName As String = "", Optional ByVal FontSize As Single = 12, Optional ByVal PosX As Single = -1, Optional ByVal PosY As Single = -1, Optional ByVal FontBold As Boolean = False, Optional ByVal FontItalic As Boolean = False, Optional ByVal ForeColor As Object = Nothing, Optional ByVal BackColor As Object = Nothing) As Boolean

        If Documento.IsOpen = False Then OpenDocument()

        ' For larger fonts the baseline is nudged down so the text sits inside the line box. For
        ' example, FontSize 16 with PosY 5 cm becomes 5.4 cm, while sizes of 10 or less are left
        ' untouched.
        If FontSize > 10 AndAlso PosY <> -1 Then
            Dim wInc As Single = 0
            If FontSize >= 28 Then
                wInc = wInc + 0.7
            ElseIf FontSize >= 22 Then
                wInc = wInc + 0.6
            ElseIf FontSize >= 19 Then
                wInc = wInc + 0.5
            ElseIf FontSize >= 16 Then
                wInc = wInc + 0.4
            ElseIf FontSize >= 14 Then
                wInc = wInc + 0.3
            ElseIf FontSize >= 12 Then
                wInc = wInc + 0.2
            Else
                wInc = wInc + 0.1
            End If
            PosY = PosY + wInc
        End If

        ' Maps family names such as "Arial" or "Times" to the standard PDF base font names, with
        ' bold and italic folded into the name.
        FontName = FiltraFontPDF(FontName, FontBold, FontItalic)
        FontName_Base = FiltraFontPDF(FontName_Base, FontBold, FontItalic)
        Try
            If PosX = -1 And PosY = -1 Then
                AddParagraph(Stringa, FontName, FontSize, FontBold)
            Else
                Dim wX As Single = ConvertCmToPoints(PosX, Asse.x)
                Dim wY As Single = ConvertCmToPoints(PosY, Asse.y)
                ' Six points are taken off the converted Y, so the baseline falls slightly below
                ' the requested top position.
                wY -= 6

                Select Case TipoDoc
                    Case TypeDoc.Pdf
                        Dim canvas As PdfContentByte = writer.DirectContent
                        Dim bf As BaseFont = Nothing
                        ' If the requested font cannot be created, the base font is tried. If that
                        ' also fails, bf stays Nothing, SetFontAndSize throws, and the outer Catch
                        ' returns False.
                        Try
                            bf = BaseFont.CreateFont(FontName, BaseFont.CP1252, BaseFont.NOT_EMBEDDED)
                        Catch ex As Exception
                            Try
                                bf = BaseFont.CreateFont(FontName_Base, BaseFont.CP1252, BaseFont.NOT_EMBEDDED)
                            Catch
                            End Try
                        End Try

                        canvas.BeginText()
                        canvas.SetFontAndSize(bf, FontSize)
                        canvas.SetTextMatrix(wX, wY)
                        ' ConvColorToRGB yields a six-digit hex string read in pairs as red, green
                        ' and blue; with no colour the text is filled black.
                        If ForeColor IsNot Nothing Then
                            Dim wColor As String = ConvColorToRGB(ForeColor)
                            Dim wR As Integer = ConvHexToDec(Mid(wColor, 1, 2))
                            Dim wV As Integer = ConvHexToDec(Mid(wColor, 3, 2))
                            Dim wG As Integer = ConvHexToDec(Mid(wColor, 5, 2))
                            canvas.SetRGBColorFill(wR, wV, wG)
                        Else
                            canvas.SetRGBColorFill(0, 0, 0)
                        End If

                        canvas.ShowText(Stringa)
                        canvas.EndText()


                    ' RTF has no absolute positioning here, so the text becomes an ordinary
                    ' paragraph and the coordinates and colours are ignored.
                    Case TypeDoc.Rtf
                        AddParagraph(Stringa, FontName, FontSize, FontBold)
                End Select

            End If
            WriteString = True

        Catch ex As Exception
            WriteString = False
        End Try
    End Function

    ''' <summary>
    ''' Positions arrive as strings and are converted implicitly to Single by ConvertCmToPoints.
    ''' Nothing is drawn unless BackColor is given.
    ''' </summary>
    Public Sub DrawBackColor(ByVal PosX1 As String, ByVal PosY1 As String, ByVal PosX2 As String, ByVal PosY2 As String, Optional ByVal ForeColor As Object = Nothing, Optional ByVal BackColor As Object = Nothing)
        Dim wX1 As Single = ConvertCmToPoints(PosX1, Asse.x)
        Dim wY1 As Single = ConvertCmToPoints(PosY1, Asse.y)
        Dim wX2 As Single = ConvertCmToPoints(PosX2, Asse.x)
        Dim wY2 As Single = ConvertCmToPoints(PosY2, Asse.y)

        If BackColor Is Nothing Then
        Else
            Dim canvas As PdfContentByte = writer.DirectContent
            Dim wColor As String = ConvColorToRGB(BackColor)
            Dim wR As Integer = ConvHexToDec(Mid(wColor, 1, 2))
            Dim wV As Integer = ConvHexToDec(Mid(wColor, 3, 2))
            Dim wG As Integer = ConvHexToDec(Mid(wColor, 5, 2))
            canvas.SetRGBColorStroke(wR, wV, wG)
            ' The float variant sets the same colour scaled to 0–1; being last, it is the stroke
            ' colour in effect.
            canvas.SetRGBColorStrokeF(wR / 255.0F, wV / 255.0F, wG / 255.0F)
            Dim wXX As Single = 0
            ' The area is painted as 1-point-wide vertical strokes, one per point from wX1 to wX2.
            ' If wX2 is smaller than wX1, the loop does not run and nothing is drawn.
            For wXX = wX1 To wX2
                canvas.SetLineWidth(1)
                canvas.MoveTo(wXX, wY1)
                canvas.LineTo(wXX, wY2)
            Next
            canvas.Stroke()
        End If

    End Sub

    ''' <summary>
    ''' Draws a 1-point line in PDF only, defaulting to black; the RTF branch draws nothing.
    ''' </summary>
    Public Sub Line(ByVal PosX1 As Single, ByVal PosY1 As Single, ByVal PosX2 As Single, ByVal PosY2 As Single, Optional ByVal ForeColor As Object = Nothing, Optional ByVal BackColor As Object = Nothing)

        Dim wX1 As Single = ConvertCmToPoints(PosX1, Asse.x)
        Dim wY1 As Single = ConvertCmToPoints(PosY1, Asse.y)
        Dim wX2 As Single = ConvertCmToPoints(PosX2, Asse.x)
        Dim wY2 As Single = ConvertCmToPoints(PosY2, Asse.y)

        Select Case TipoDoc
            Case TypeDoc.Pdf
                Dim canvas As PdfContentByte = writer.DirectContent
                canvas.SetLineWidth(1)
                canvas.MoveTo(wX1, wY1)
                canvas.LineTo(wX2, wY2)
                If ForeColor IsNot Nothing Then
                    Dim wColor As String = ConvColorToRGB(ForeColor)
                    Dim wR As Integer = ConvHexToDec(Mid(wColor, 1, 2))
                    Dim wV As Integer = ConvHexToDec(Mid(wColor, 3, 2))
                    Dim wG As Integer = ConvHexToDec(Mid(wColor, 5, 2))
                    canvas.SetRGBColorStroke(wR, wV, wG)
                Else
                    canvas.SetRGBColorStroke(0, 0, 0)
                End If
                canvas.Stroke()

            Case TypeDoc.Rtf
        End Select
    End Sub
    ''' <summary>
    ''' Because the Y axis is flipped, a lower PosY2 produces a negative height. For example, with
    ''' PosY1 2 and PosY2 4 on a page 842 points high, wY1 = 786 and wY2 = 729, so the box extends
    ''' 57 points downward from wY1.
    ''' </summary>
    Public Sub Rectangle(ByVal PosX1 As String, ByVal PosY1 As String, ByVal PosX2 As String, ByVal PosY2 As String, Optional ByVal ForeColor As Object = Nothing, Optional ByVal BackColor As Object = Nothing)
        Dim wX1 As Single = ConvertCmToPoints(PosX1, Asse.x)
        Dim wY1 As Single = ConvertCmToPoints(PosY1, Asse.y)
        Dim wX2 As Single = ConvertCmToPoints(PosX2, Asse.x)
        Dim wY2 As Single = ConvertCmToPoints(PosY2, Asse.y)

        Select Case TipoDoc
            Case TypeDoc.Pdf
                Dim canvas As PdfContentByte = writer.DirectContent
                canvas.SetLineWidth(0.5)
                canvas.MoveTo(wX1, wY1)
                canvas.Rectangle(wX1, wY1, wX2 - wX1, wY2 - wY1)
                ' Without ForeColor no colour is set, so the stroke uses whatever stroke colour is
                ' current on the canvas.
                If ForeColor IsNot Nothing Then
                    Dim wColor As String = ConvColorToRGB(ForeColor)
                    Dim wR As Integer = ConvHexToDec(Mid(wColor, 1, 2))
                    Dim wV As Integer = ConvHexToDec(Mid(wColor, 3, 2))
                    Dim wG As Integer = ConvHexToDec(Mid(wColor, 5, 2))
                    canvas.SetRGBColorStroke(wR, wV, wG)
                    canvas.SetRGBColorStrokeF(wR / 255.0F, wV / 255.0F, wG / 255.0F)
                End If
                canvas.Stroke()

            Case TypeDoc.Rtf
        End Select
    End Sub

    ''' <summary>
    ''' Converts centimetres to points at 28.3 per cm, truncating to whole points. Zero or negative
    ''' input (including -1) becomes 1. The Y axis is then flipped from the top-measured input to
    ''' PDF's bottom-left origin and clamped to the page. For example, 5 cm gives Int(141.5) = 141,
    ''' and on an 842-point page y becomes 701.
    ''' </summary>
    Private Function ConvertCmToPoints(ByVal CM As Single, ByVal Asse As Asse) As Single

        Dim Position As Single = Int(CM * 28.3)
        If Position <= 0 Then
            Position = 1
        End If
        If Asse = Asse.y Then
            Dim PageHeight As Single = Documento.PageSize.Height
            Position = PageHeight - Position
            If Position < 0 Then Position = 0
            If Position > PageHeight Then Position = PageHeight
        End If
        ConvertCmToPoints = Position
    End Function
    ''' <summary>
    ''' Picks a base font size so iChrPerRow characters fit across the printable width, then shrinks
    ''' it when more rows are requested than the estimated capacity. For example, with 523 points of
    ''' usable width and 80 characters, the glyph width is 6.54, so size 10 is chosen. With 770
    ''' points of height, a line is 16.35 points, giving 47 rows. A request for 60 rows exceeds 47 +
    ''' 10, so the size drops to 5.
    ''' </summary>
    Public Sub SetFontsize_base(ByVal iChrPerRow As Integer, ByVal iMaxRowsPerPage As Integer)

        Dim wPageWidth As Single = (Documento.PageSize.Width - (Documento.LeftMargin + Documento.RightMargin))
        Dim wPageHeight As Single = (Documento.PageSize.Height - (Documento.TopMargin + Documento.BottomMargin))
        Dim wFontW As Single = wPageWidth / iChrPerRow
        Dim wFontH As Single = wFontW * 2.5
        Dim wCalcMaxRowsPerPage As Integer = Int(wPageHeight / wFontH)

        FontSize_Base = 6
        If wFontW > 5 Then FontSize_Base = 8
        If wFontW > 6 Then FontSize_Base = 9
        If wFontW > 6.5 Then FontSize_Base = 10

        ' These thresholds override the width-based choice; the bigger the row excess, the smaller
        ' the font, down to 4.
        If iMaxRowsPerPage > wCalcMaxRowsPerPage + 25 Then
            FontSize_Base = 4
        ElseIf iMaxRowsPerPage > wCalcMaxRowsPerPage + 18 Then
            FontSize_Base = 4.5
        ElseIf iMaxRowsPerPage > wCalcMaxRowsPerPage + 10 Then
            FontSize_Base = 5
        ElseIf iMaxRowsPerPage > wCalcMaxRowsPerPage + 2 Then
            FontSize_Base = 5.5
        End If

    End Sub

    ''' <summary>
    ''' Each item of the 1-based collection becomes its own line, ending in a CRLF. The chosen
    ''' header or footer replaces any previous one on the Document.
    ''' </summary>
    Public Function AddHeaderFooter(ByVal THF As HeaderOrFooter, ByVal Righe As Microsoft.VisualBasic.Collection, Optional ByVal FontName As String = "", Optional ByVal FontSize As Single = 12, Optional ByVal InsertPageNumber As Boolean = False, Optional ByVal NoBorder As Boolean = False) As Boolean

        Dim Testata As New Phrase()
        Testata.Leading = FontSize_Base

        Dim i As Integer
        For i = 1 To Righe.Count
            Testata.Add(New Phrase(Righe(i) + vbCrLf, CaricaFont(FontName, FontSize)))
        Next

        Dim Hf As New iTextSharp.text.HeaderFooter(Testata, InsertPageNumber)

        ' Alignment is set to centre only when there are no lines, in which case the header or
        ' footer shows just the page number if one was requested.
        If Righe.Count = 0 Then Hf.SetAlignment("Center")
        If NoBorder = True Then Hf.Border = 0

        Select Case THF
            Case HeaderOrFooter.Header
                Documento.Header = Hf
            Case HeaderOrFooter.Footer
                Documento.Footer = Hf
        End Select
        AddHeaderFooter = True


    End Function
    Public Function AddParagraph(ByVal Stringa As String, Optional ByVal FontName As String = "", Optional ByVal FontSize As Single = 12, Optional ByVal FontBold As Boolean = False) As Boolean


        Try

            If Documento.IsOpen = False Then OpenDocument()

            ' An empty string is replaced by a space, so an empty line still adds vertical space
            ' instead of being dropped.
            If Stringa = "" Then Stringa = " "

            Dim wFont As iTextSharp.text.Font = CaricaFont(FontName, FontSize, FontBold)

            Documento.Add(New Paragraph(Stringa, wFont))
            AddParagraph = True
        Catch
            AddParagraph = False
        End Try
    End Function
    ''' <summary>
    ''' Names ending in TTF are treated as font files and embedded. Bold is applied only to non-TTF
    ''' fonts, through style flag 1. On failure, the filtered base font is used at FontSize_Base
    ''' rather than the requested size; if that fails too, iText's default font is used.
    ''' </summary>
    Private Function CaricaFont(ByVal FontName As String, ByVal FontSize As Single, Optional ByVal FontBold As Boolean = False, Optional ByVal FontItalic As Boolean = False) As iTextSharp.text.Font

        FontName = FiltraFontPDF(FontName, FontBold, FontItalic)
        FontName_Base = FiltraFontPDF(FontName_Base, FontBold, FontItalic)
        Dim bf As BaseFont
        Dim wFont As iTextSharp.text.Font
        Dim FontBoldPDF As Integer = 0 '//Font.Normal
        If FontBold = True Then FontBoldPDF = 1 '//Font.Bold

        Try

            If UCase(Right(FontName, 3)) = "TTF" Then
                bf = BaseFont.CreateFont(FontName, BaseFont.CP1252, BaseFont.EMBEDDED)
                wFont = New iTextSharp.text.Font(bf, FontSize)
            Else

                bf = BaseFont.CreateFont(FontName, BaseFont.CP1252, BaseFont.NOT_EMBEDDED)
                wFont = New iTextSharp.text.Font(bf, FontSize, FontBoldPDF)

            End If
        Catch ex As Exception
            Try
                bf = BaseFont.CreateFont(FontName_Base, BaseFont.CP1252, BaseFont.NOT_EMBEDDED)
                wFont = New iTextSharp.text.Font(bf, FontSize_Base, FontBoldPDF)
            Catch
                wFont = New iTextSharp.text.Font
            End Try
        End Try

        Return wFont
    End Function

    ''' <summary>
    ''' Only the first three letters are checked: COU, HEL/ARI and TIM map to the standard Courier,
    ''' Helvetica and Times faces with the style variant. Any other name, including an empty one, is
    ''' returned unchanged.
    ''' </summary>
    Private Function FiltraFontPDF(ByVal FNin As String, ByVal FontBold As Boolean, ByVal FontItalic As Boolean) As String
        Dim FNout As String = FNin
        Select Case UCase(Left(FNout, 3))
            Case "COU"
                FNout = "Courier"
                If FontBold = True And FontItalic = False Then
                    FNout = "Courier-Bold"
                ElseIf FontBold = False And FontItalic = True Then
                    FNout = "Courier-Oblique"
                ElseIf FontBold = True And FontItalic = True Then
                    FNout = "Courier-BoldOblique"
                End If
            Case "HEL", "ARI"
                FNout = "Helvetica"
                If FontBold = True And FontItalic = False Then
                    FNout = "Helvetica-Bold"
                ElseIf FontBold = False And FontItalic = True Then
                    FNout = "Helvetica-Oblique"
                ElseIf FontBold = True And FontItalic = True Then
                    FNout = "Helvetica-BoldOblique"
                End If
            Case "TIM"
                FNout = "Times-Roman"
                If FontBold = True And FontItalic = False Then
                    FNout = "Times-Bold"
                ElseIf FontBold = False And FontItalic = True Then
                    FNout = "Times-Italic"
                ElseIf FontBold = True And FontItalic = True Then
                    FNout = "Times-BoldItalic"
                End If
        End Select

        Return FNout
    End Function

    ''' <summary>
    ''' PosY is the top edge of the image; the scaled height is subtracted so the image hangs down
    ''' from that point. Exceptions leave the default result of False.
    ''' </summary>
    Public Function AddImage(ByVal FileImage As String, Optional ByVal PosX As Single = -1, Optional ByVal PosY As Single = -1, Optional ByVal PosX_End As Single = -1, Optional ByVal PosY_End As Single = -1, Optional ByVal Percent As Single = 100) As Boolean
        Try
            If Documento.IsOpen = False Then OpenDocument()

            Dim wX As Single = ConvertCmToPoints(PosX, Asse.x)
            Dim wY As Single = ConvertCmToPoints(PosY, Asse.y)
            Dim wX_End As Single = ConvertCmToPoints(PosX_End, Asse.x)
            Dim wY_End As Single = ConvertCmToPoints(PosY_End, Asse.y)

            Select Case TipoDoc
                Case TypeDoc.Pdf

                    ' URLs starting with "HTTP:" skip the file-existence check and are fetched by
                    ' iText itself.
                    If UCase(Mid(FileImage, 1, 5)) = "HTTP:" Then
                        'OK..
                    Else
                        If IO.IOExist(FileImage) = False Then
                            Return False
                        End If
                    End If

                    Dim jpeg As iTextSharp.text.Image
                    Try
                        ' Adding a key that already exists throws and is ignored, so a path loaded
                        ' earlier is served from the cache. Scaling and positioning then change
                        ' that shared cached instance.
                        Listajpeg.Add(iTextSharp.text.Image.GetInstance(FileImage), FileImage)
                    Catch ex As Exception
                    End Try
                    jpeg = Listajpeg(FileImage)
                    If jpeg Is Nothing Then jpeg = iTextSharp.text.Image.GetInstance(FileImage)

                    jpeg.ScalePercent(Percent)

                    wY = wY - jpeg.PlainHeight
                    jpeg.SetAbsolutePosition(wX, wY)
                    Documento.Add(jpeg)
                    AddImage = True
                Case TypeDoc.Rtf
                    AddImage = False
            End Select

        Catch ex As Exception
            Dim s As String = ""
        End Try
    End Function
    '-- Iniziamente non è possibile duplicare un input da Stream a Stream !!!
    Public Function AddImageAsByteArray(ByVal FileImage As Byte(), Optional ByVal PosX As Single = -1, Optional ByVal PosY As Single = -1, Optional ByVal PosX_End As Single = -1, Optional ByVal PosY_End As Single = -1, Optional ByVal Percent As Single = 100) As Boolean
        Try

            If Documento.IsOpen = False Then OpenDocument()

            Dim wX As Single = ConvertCmToPoints(PosX, Asse.x)
            Dim wY As Single = ConvertCmToPoints(PosY, Asse.y)
            Dim wX_End As Single = ConvertCmToPoints(PosX_End, Asse.x)
            Dim wY_End As Single = ConvertCmToPoints(PosY_End, Asse.y)

            Select Case TipoDoc
                Case TypeDoc.Pdf
                    Try
                        If FileImage IsNot Nothing Then
                            Dim jpeg As iTextSharp.text.Image

                            jpeg = iTextSharp.text.Image.GetInstance(FileImage)
                            jpeg.ScalePercent(Percent)

                            wY = wY - jpeg.PlainHeight
                            jpeg.SetAbsolutePosition(wX, wY)
                            Documento.Add(jpeg)
                            AddImageAsByteArray = True
                        Else
                            AddImageAsByteArray = False
                        End If
                    Catch ex As Exception
                        AddImageAsByteArray = False
                    End Try

                Case TypeDoc.Rtf
                    AddImageAsByteArray = False
            End Select

        Catch ex As Exception
            Dim s As String = ""
            AddImageAsByteArray = False
        End Try
    End Function

#Region "  PDF Code 128 "
    ''' <summary>
    ''' Positions are in centimetres like the other methods. GBL_BARCODE_ALTEZZABARRE sets the bar
    ''' height at 30 points per unit, and the same black is used for both bars and text.
    ''' </summary>
    Public Function AddBarCode(ByVal Code As String, _
                               Optional ByVal PosX As Single = -1, Optional ByVal PosY As Single = -1, _
                               Optional ByVal TypeBar As String = "", _
                               Optional ByVal AltezzaBarraInCM As Single = 0.0F, _
                               Optional ByVal LarghezzaBandaInCM As Single = 0.0F) As Boolean

        If Documento.IsOpen = False Then OpenDocument()

        'Se l'altezza delle barre è maggiore di 0.8
        If GBL_BARCODE_ALTEZZABARRE > 0.8 Then PosY = PosY + (GBL_BARCODE_ALTEZZABARRE - 0.8)

        Dim wX As Single = ConvertCmToPoints(PosX, Asse.x)
        Dim wY As Single = ConvertCmToPoints(PosY, Asse.y)

        Dim wColor As New iTextSharp.text.BaseColor(System.Drawing.Color.Black)
        Dim jpeg As iTextSharp.text.Image = Nothing


        Select Case TipoDoc
            Case TypeDoc.Pdf

                Dim canvas As PdfContentByte = writer.DirectContent

                ' The flag is set as soon as any character falls outside 0–9, so the automatic
                ' choice below applies only to all-digit codes.
                Dim IsNumeric As Boolean = False
                Dim i As Integer
                For i = 1 To Len(Code)
                    If Mid(Code, i, 1) < "0" Or Mid(Code, i, 1) > "9" Then
                        IsNumeric = True
                        Exit For
                    End If
                Next
                ' With no explicit type, all-digit codes of 13 or 8 characters become EAN (EAN-13
                ' or EAN-8), those of 14 become ITF, and everything else becomes CODE128. For
                ' example, "4006381333931" is drawn as EAN-13.
                If Conv(TypeBar) = "" Then
                    If Not IsNumeric And Len(Code) = 13 Then
                        TypeBar = "EAN"
                    ElseIf Not IsNumeric And Len(Code) = 8 Then
                        TypeBar = "EAN"
                    ElseIf Not IsNumeric And Len(Code) = 14 Then
                        TypeBar = "ITF"
                    Else
                        TypeBar = "CODE128"
                    End If
                End If

                Try
                    Select Case Conv(TypeBar)
                        Case "EAN"
                            Dim bar As New BarcodeEAN
                            bar.CodeType = BarcodeEAN.EAN13
                            If Len(Code) = 8 Then bar.CodeType = BarcodeEAN.EAN8
                            bar.Code = Code
                            bar.BarHeight = GBL_BARCODE_ALTEZZABARRE * 30.0F
                            jpeg = bar.CreateImageWithBarcode(canvas, wColor, wColor)

                        Case "CODE128", "EANUCC_128"
                            Dim bar As New Barcode128
                            bar.Code = Code
                            bar.BarHeight = GBL_BARCODE_ALTEZZABARRE * 30.0F
                            jpeg = bar.CreateImageWithBarcode(canvas, wColor, wColor)

                        Case "CODE39"
                            Dim bar As New Barcode39
                            bar.Code = Code
                            bar.StartStopText = False
                            bar.BarHeight = GBL_BARCODE_ALTEZZABARRE * 30.0F
                            jpeg = bar.CreateImageWithBarcode(canvas, wColor, wColor)

                        Case "ITF"
                            Dim bar As New BarcodeInter25
                            bar.Code = Code
                            bar.BarHeight = GBL_BARCODE_ALTEZZABARRE * 30.0F
                            jpeg = bar.CreateImageWithBarcode(canvas, wColor, wColor)

                        ' An unrecognised type name returns False without drawing. A library
                        ' error, such as invalid digits for EAN, leaves the image as Nothing and
                        ' also returns False below.
                        Case Else
                            Return False
                    End Select
                Catch exBar As Exception
                    Dim s As String = ""
                End Try

                If jpeg Is Nothing Then Return False

                ' The image is placed 33 points below the converted Y position.
                jpeg.SetAbsolutePosition(wX, wY - 33)

                Documento.Add(jpeg)
                AddBarCode = True
            Case TypeDoc.Rtf
                AddBarCode = False
        End Select

    End Function
#End Region

    Public Sub AddDocField(ByVal PF As PDFDocomentField)

        If PF.YFin < PF.YIn + 0.8 Then PF.YFin = PF.YIn + 0.8
        WriteString(Conv(PF.Descr), , 7, PF.XIn + 0.1, PF.YIn + 0.3)
        Dim nr As Integer = NRigheCampoMemo(PF.Valore)
        Dim i As Integer
        For i = 1 To nr
            WriteString(Conv(RigaCampoMemo(PF.Valore, i)), , 8, PF.XIn + 0.1, PF.YIn + (0.35 * (i + 1)))
        Next
        If PF.DrawRect Then
            Rectangle(PF.XIn, PF.YIn, PF.XFin, PF.YFin)

        End If
    End Sub

    ''' <summary>
    ''' Sizes are in centimetres, converted at 28.34 points per cm; for example, 21 × 29.7 becomes
    ''' 595.14 × 841.7. A zero dimension leaves the page unchanged, and errors are ignored.
    ''' </summary>
    Public Sub ResizePage(ByVal PageWidth As Single, ByVal PageHeight As Single)
        Try
            Dim NuovaPagina As iTextSharp.text.Rectangle
            If PageWidth = 0 Then Exit Sub
            If PageHeight = 0 Then Exit Sub
            NuovaPagina = New iTextSharp.text.Rectangle(PageWidth * 28.34, PageHeight * 28.34)
            Documento.SetPageSize(NuovaPagina)
        Catch ex As Exception
        End Try
    End Sub


End Class
