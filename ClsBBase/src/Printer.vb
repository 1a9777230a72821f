' Builds a print job in one of two modes and draws it through a PrintDocument page event. In Text
' mode, AddRow fills body, header and footer string lists that are drawn as fixed-width lines with
' an auto-sized font, an optional title, a border box and a footer. In Graphic mode, AddText and
' the wrappers that call it queue positioned entries whose Text prefix selects a barcode, image
' file, in-memory image, line, background fill or plain text. PrintDoc picks preview or printer,
' asking for a printer through SetPrinter if none is set yet, and attaches _PDoc_Printpage. That
' handler draws entries from the shared cursor w_ContRows until the page is full, a break marker
' appears or the entries run out, so each call continues where the last stopped. XMLLoad rebuilds
' the graphic queue from an XML file and prints it.
Imports System.Drawing.Printing
Public Class Printer
    'Oggetto stampa
    Public Enum TypeOfRow
        ''' <summary>
        ''' Only three distinct values exist, and the other names are aliases. AddRow sends every
        ''' Header alias to the header list and every Footer alias to the footer list. Every Body
        ''' alias, Bold and GroupLine included, goes to the body, and Bold and GroupLine draw no
        ''' differently.
        ''' </summary>
        Header = 1
        Body = 0
        Footer = 2
        'nomi usati dai chiamanti
        HeadTable = Header
        TitleColumn = Header
        TestataTabella = Header
        Titolo = Header
        Intestazione1 = Header
        Detail = Body
        Database = Body
        Bold = Body
        BoldLine = Body
        GroupLine = Body
    End Enum
    ''' <summary>
    ''' PrintDoc attaches the page handler to whichever instance is held when it runs. Replacing it
    ''' through PDoc therefore takes effect at the next PrintDoc.
    ''' </summary>
    Private _PDoc As PrintDocument
    ''' <summary>
    ''' Holds a TypePrint value. AddRow stores lines only in Text mode and AddText queues entries
    ''' only in Graphic mode, so content added in the other mode is dropped without notice.
    ''' </summary>
    Protected TypeOfPrint As Integer '1=Carriage 2=Graph
    ''' <summary>
    ''' Only Text and Graphic are real values. Every other name maps to one of them, so PDF, Label
    ''' and Laser all select the graphic queue.
    ''' </summary>
    Public Enum TypePrint
        Text = 1
        Graphic = 2
        'nomi usati dai chiamanti
        BODYPrint = Text
        documento = Text
        Table = Text
        PrintReport = Text
        Protrait = Text
        PaginaIntera = Text
        Allineata = Text
        Printer = Text
        Report = Text
        A4_Landscape = Text
        ExcelDoc = Text
        PrinterTabloidDaDefinire = Text
        Etichette = Graphic
        Label = Graphic
        Laser = Graphic
        Office = Graphic
        PDF = Graphic
        Bottom = Graphic
        TPStampa = Graphic
        Normale = Graphic
        DefaultPrinter = Graphic
    End Enum
    ''' <summary>
    ''' Font for all Text-mode lines. The page handler rebuilds it from FontName and FontSize on
    ''' every page.
    ''' </summary>
    Private _Font As Font

    ''' <summary>
    ''' 1-based cursor into wc_Rows or wc_GraphRows that survives between PrintPage calls, so each
    ''' page resumes after the last entry consumed. PrintDoc sets it to 0, and so does the page
    ''' handler once the end is reached.
    ''' </summary>
    Protected w_ContRows As Integer = 0

    ''' <summary>
    ''' Body lines in Text mode, paged in order. The string "*AFTER PAGE*" inside it acts as a page
    ''' break.
    ''' </summary>
    Protected wc_Rows As Collection = New Collection         'rows to print
    Protected wc_GraphRows As Collection = New Collection    'graph rows to print
    ''' <summary>
    ''' Header rows are drawn at the top of every text page and footer rows after the body of every
    ''' text page, not just the first or last one.
    ''' </summary>
    Protected wc_Rows_Header As Collection = New Collection  'Header Graph rows to print  (only carriage)
    Protected wc_Rows_Footer As Collection = New Collection  'Footer Graph rows to print  (only carriage)

    ''' <summary>
    ''' Records the result of SetPrinter. PrintDoc calls SetPrinter only while this is False, so
    ''' after one success later prints go straight to the same printer.
    ''' </summary>
    Private w_bPrinterSetted As Boolean = False
    Private _FontDefs As Collection = New Collection

    'Properties
    Public PrinterName As String = ""
    ''' <summary>
    ''' Sizes in centimetres. Both must be non-zero for SetPrinter or ResizePage to set a custom
    ''' paper size, and a positive height also moves the sponsor line.
    ''' </summary>
    Public PaperSize_PaperName As String = "" 'Name of the paper
    Public PaperSize_Height As Single = 0 ' height in CM
    Public PaperSize_Width As Single = 0 ' width in CM
    Public FontName As String = "Courier New"
    ''' <summary>
    ''' In Text mode, 0 makes the page handler search for the largest fitting size and store it back
    ''' here, so later pages and later prints skip the search. In Graphic mode, 0 makes text entries
    ''' default to 10.
    ''' </summary>
    Public FontSize As Single = 0
    Public MaxRowsPerPage As Integer = 0
    ''' <summary>
    ''' Used only by the Text-mode font search, as the number of characters one line must hold.
    ''' </summary>
    Public ChrPerRow As Integer = 132
    Public MarginManager As Boolean = False ' False: Print on entire page, TRUE: print according to internal margins of printer (ex not printable part)
    ''' <summary>
    ''' When True, a text page whose body ends before the page is full gets its remaining lines
    ''' filled with a staircase of "**" marks. This includes pages ended by a break.
    ''' </summary>
    Public SbarraUltimoFoglio As Boolean = False
    ''' <summary>
    ''' Controls both the company and document title line above the top margin and the border box
    ''' with the rule under the header rows.
    ''' </summary>
    Public StampaIntestazione As Boolean = True
    ''' <summary>
    ''' These three settings build the single line drawn at bottomMargin on every text page. Each
    ''' one is simply left out when it is off or empty.
    ''' </summary>
    Public StampaDataPiePagina As Boolean = True
    Public StampaNPagPiePagina As Boolean = True
    Public StampaStrFissaPiePagina As String = ""
    'Legend for Print
    Protected PrefissoBarCode As String = "*CB*"
    Protected PrefissoImage As String = "*IM*"
    Protected PrefissoPDFSfondo As String = "*SF*"
    Protected PrefissoLine As String = "*LN*"
    Protected PrefissoBackColor As String = "*BC*"
    ''' <summary>
    ''' Shown in the text footer and used to index wPageLandScape. The page handler restarts it at 1
    ''' on the first page of each pass.
    ''' </summary>
    Public PageNumber As Integer = 0

    ''' <summary>
    ''' Maps a barcode value to the digit string given after "EANUCC_128" in its type. DisegnaCodBar
    ''' looks the widths up by value, so two such barcodes with the same value share whichever
    ''' digits were stored first.
    ''' </summary>
    Protected Coll_BarCodeEANUCC128 As Collection = New Collection
    ''' <summary>
    ''' Non-zero while labels are printed. Each graphic entry is then shifted into the current label
    ''' cell, and a break moves to the next label instead of ending the page.
    ''' </summary>
    Protected IsLabel As Integer = 0

    ''' <summary>
    ''' Label grid taken from global defaults. LabelFirst is the 1-based number of the label being
    ''' filled, counted across each row first; the page handler advances it and wraps it back to 1.
    ''' </summary>
    Public LabelHeight As Single = GBL_LABEL_HEIGHT         'Label Height
    Public LabelWidth As Single = GBL_LABEL_WIDTH           'Label width
    Public LabelPerColumn As Integer = GBL_LABEL_PERCOLUMN  'Label Per Column
    Public LabelPerRow As Integer = GBL_LABEL_PERROW        'Label Per Row
    Public LabelFirst As Integer = GBL_LABEL_FIRST          'Ordinal of First Label
    ''' <summary>
    ''' Offset of the current label cell, recomputed by CalcolaPosLabel before each entry is placed.
    ''' </summary>
    Private LabelPX As Single
    Private LabelPY As Single
    ''' <summary>
    ''' Landscape flag per page. The constructor can set index 1, and each AddAfterPage call appends
    ''' one more index.
    ''' </summary>
    Friend wPageLandScape(1) As Boolean
    ''' <summary>
    ''' Image bytes keyed by a caller-chosen name, read back by "*SF*" entries when the page is
    ''' drawn.
    ''' </summary>
    Protected Printer_CollImageByteArray As Collection = New Collection ' Collection(of ImageByty)
    ''' <summary>
    ''' Highest index written in wPageLandScape. It starts at 1 to match the slot the constructor
    ''' may set.
    ''' </summary>
    Private AfterPageCount As Integer = 1


    ''' <summary>
    ''' Clears every queue, records the mode and creates the document with an empty name. Landscape
    ''' sets both the document default and the first flag in wPageLandScape.
    ''' </summary>
    Sub New(ByVal PrintType As TypePrint, Optional ByVal iLandScape As Boolean = False)
        Call ClearCollection(Me.wc_GraphRows)
        Call ClearCollection(Me.wc_Rows)
        Call ClearCollection(Me.wc_Rows_Header)
        Call ClearCollection(Me.wc_Rows_Footer)

        'CREATE DEFAULT POINTER
        Me.TypeOfPrint = PrintType
        ' An empty document name also suppresses the Text-mode title line until a caller sets one.
        Me._PDoc = New PrintDocument
        Me._PDoc.DocumentName = ""
        ' Placeholder font at size 10; Text mode replaces it on every page.
        Me._Font = New Font(Me.FontName, 10)
        'HORIZONTAL
        If iLandScape Then
            Me._PDoc.DefaultPageSettings.Landscape = True
            wPageLandScape(1) = True
        End If
    End Sub
    ''' <summary>
    ''' Changing mode does not move entries that were already queued. Only later Add calls follow
    ''' the new mode, and the page handler reads the queue of the current mode.
    ''' </summary>
    Public Sub SetType(ByVal PrintType As TypePrint)
        Me.TypeOfPrint = PrintType
    End Sub
    Public Property PDoc() As PrintDocument
        Get
            Return Me._PDoc
        End Get
        Set(ByVal value As PrintDocument)
            Me._PDoc = value
        End Set
    End Property
    ''' <summary>
    ''' Returns True when a printer is ready. That is either a valid named printer (even if the
    ''' paper setup then fails, which only shows a message) or a printer the user confirms in the
    ''' dialog. An invalid name is cleared so the dialog opens, and cancelling returns False. The
    ''' result is kept in w_bPrinterSetted for PrintDoc.
    ''' </summary>
    Public Function SetPrinter() As Boolean
        Dim bRet As Boolean = False
        If PrinterName <> "" Then
            'Set Printer
            Me._PDoc.PrinterSettings.PrinterName = Me.PrinterName

            'Check if Valid, Otherwise ask for VBDialog
            If Me._PDoc.PrinterSettings.IsValid Then
                'Set Paper If Height or Width defined
                Try
                    ' A custom size is built only when both sides are set. Each centimetre value
                    ' is multiplied by 39 and rounded, so a height of 15 and a width of 10 give
                    ' Height 585 and Width 390.
                    If Me.PaperSize_Height <> 0 And Me.PaperSize_Width <> 0 Then
                        'Create a new PaperSize for a ZPL Printer
                        Dim M_PaperSize As System.Drawing.Printing.PaperSize
                        M_PaperSize = New PaperSize()
                        ' A name of "*" or "" leaves the new paper size unnamed.
                        If Me.PaperSize_PaperName <> "*" And Me.PaperSize_PaperName <> "" Then M_PaperSize.PaperName = Me.PaperSize_PaperName
                        Dim H As Integer = CInt(Me.PaperSize_Height * 39)
                        Dim W As Integer = CInt(Me.PaperSize_Width * 39)
                        M_PaperSize.Height = H
                        M_PaperSize.RawKind = 259
                        M_PaperSize.Width = W
                        ' Assign the Zebra PaperSize to the Document.
                        Me._PDoc.DefaultPageSettings.PaperSize = M_PaperSize
                    End If
                Catch ex As Exception
                    ' A failure while building or assigning the paper size is only reported. The
                    ' method still goes on to return True for the valid printer.
                    Dim M_Msg As String = Traduci("Il formato", GlobalLanguage.Unknown, True, True, False) & " " & Me.PaperSize_PaperName & " " & Traduci("non esiste o le dimensioni non sono disponibili", GlobalLanguage.Unknown, True, True, False)
                    M_Msg &= " (" & Me.PaperSize_Height & "x" & Me.PaperSize_Width & ")" & vbCrLf
                    M_Msg &= "oppure non è stato indicato l'oggetto System.Drawing.Printing.PaperSize"
                    Messaggio(M_Msg, "", True, False, False)
                    Dim M_Null As String = ""
                End Try
                'Ok
                bRet = True
            Else
                'Lancio la dialog perchè il nome inserito non era valido come stampante
                Me.PrinterName = ""
            End If
        End If
        'Se non è stato indicato stampante, occorre lanciare la dialog
        If Me.PrinterName = "" Then
            ' Reached both when no name was given and when the given name was invalid. The dialog
            ' works on this document's settings.
            Dim M_PrintDialog1 As PrintDialog = New PrintDialog()
            M_PrintDialog1.Document = Me._PDoc
            M_PrintDialog1.AllowSelection = True
            M_PrintDialog1.AllowSomePages = True
            M_PrintDialog1.ShowNetwork = True

            If M_PrintDialog1.ShowDialog() = DialogResult.OK Then
                ' Copying the dialog's settings back carries the chosen printer, page range and
                ' selection into the document.
                Me._PDoc.PrinterSettings = M_PrintDialog1.PrinterSettings
                bRet = True
            Else
                bRet = False
            End If
            M_PrintDialog1.Dispose()
        End If
        ' Stored even when False, so a cancelled choice is asked again by the next PrintDoc.
        Me.w_bPrinterSetted = bRet
        Return bRet
    End Function
    ''' <summary>
    ''' Builds a paper size the same way as SetPrinter, with no printer check, and any exception
    ''' from the assignment reaches the caller. With either side 0 the stored sizes still change but
    ''' the document's paper stays as it was.
    ''' </summary>
    Public Overridable Sub ResizePage(ByVal PageWidth As Single, ByVal PageHeight As Single)
        Me.PaperSize_Height = PageHeight
        Me.PaperSize_Width = PageWidth
        If Me.PaperSize_Height <> 0 And Me.PaperSize_Width <> 0 Then
            'Create a new PaperSize for a ZPL Printer
            Dim M_PaperSize As System.Drawing.Printing.PaperSize
            M_PaperSize = New PaperSize()
            If Me.PaperSize_PaperName <> "*" And Me.PaperSize_PaperName <> "" Then M_PaperSize.PaperName = Me.PaperSize_PaperName
            Dim H As Integer = CInt(Me.PaperSize_Height * 39)
            Dim W As Integer = CInt(Me.PaperSize_Width * 39)
            M_PaperSize.Height = H
            M_PaperSize.RawKind = 259
            M_PaperSize.Width = W
            ' Assign the Zebra PaperSize to the Document.
            Me._PDoc.DefaultPageSettings.PaperSize = M_PaperSize
        End If
    End Sub
    ''' <summary>
    ''' Clears only the Text-mode lists. Graphic entries, stored barcode digits and stored image
    ''' bytes are kept.
    ''' </summary>
    Public Sub ClearRows()
        Call ClearCollection(Me.wc_Rows)
        Call ClearCollection(Me.wc_Rows_Header)
        Call ClearCollection(Me.wc_Rows_Footer)
    End Sub
    ''' <summary>
    ''' Works in Text mode only. In Graphic mode the line is discarded without notice.
    ''' </summary>
    Public Sub AddRow(ByVal Line As String, Optional ByVal TypeRow As TypeOfRow = TypeOfRow.Body)
        If Me.TypeOfPrint = TypePrint.Text Then
            Select Case TypeRow
                Case TypeOfRow.Header
                    Me.wc_Rows_Header.Add(Line)
                Case TypeOfRow.Footer
                    Me.wc_Rows_Footer.Add(Line)
                Case Else
                    Me.wc_Rows.Add(Line)
            End Select
        Else
        End If
    End Sub
    ''' <summary>
    ''' Queues a barcode as one text entry. The bar height and band width travel in the entry's
    ''' X_End and Y_End, and DisegnaCodBar receives them as its size arguments.
    ''' </summary>
    Public Sub AddBarCode(ByVal BarCode As String, ByVal X As Single, ByVal Y As Single, Optional ByVal TypeBar As String = "", Optional ByVal AltezzaBarra As Single = 0, Optional ByVal LarghezzaBanda As Single = 0)
        ' A type such as "EANUCC_128" followed by digits stores those digits under the barcode
        ' value and reduces the type to its bare name. Adding the same value again raises on the
        ' duplicate key, which is swallowed, so the first digits stay.
        If Mid(TypeBar, 1, 10) = "EANUCC_128" Then
            Try
                Coll_BarCodeEANUCC128.Add(Mid(TypeBar, 11), BarCode)
            Catch ex As Exception
            End Try
            TypeBar = "EANUCC_128"
        End If
        ' The page handler reads the type as the 10 characters right after the prefix and the
        ' value from the 11th character on, so the type must take exactly 10 characters.
        Call AddText(Me.PrefissoBarCode & ConvSSFixedLength(TypeBar, 10, False) & BarCode, X, Y, AltezzaBarra, LarghezzaBanda)
    End Sub
    ''' <summary>
    ''' Crea file QRCODE in Image\ temporaneo, crea il file stesso e Printa il QRCODE generato in TextToEncode
    ''' </summary>
    ''' <param name="TextToEncode">Testo per generare il QRCODE</param>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>
    ''' <param name="X_End"></param>
    ''' <param name="Y_End"></param>
    ''' <param name="Percent"></param>
    ''' <remarks></remarks>
    Public Sub AddQRCode(ByVal TextToEncode As String, ByVal X As Single, ByVal Y As Single, Optional ByVal X_End As Single = 0, Optional ByVal Y_End As Single = 0, Optional ByVal Percent As Single = 100)
        ' Writes the code to a temporary JPG and queues it as an ordinary image entry.
        Dim FileName As String
        ' The file name depends only on the position, for example X 2 and Y 3 give QRCODE_2_3.JPG
        ' in the temp folder. The file must still exist when the page is drawn, because AddImage
        ' queues only its path.
        FileName = GetPath_Temp("") & "\" & "QRCODE" & "_" & X & "_" & Y & ".JPG"
        Call Reflection.QrCode_CreaFile(TextToEncode, FileName)
        Call AddImage(FileName, X, Y, X_End, Y_End, Percent)
    End Sub
    Public Sub AddImage(ByVal FileName As String, ByVal X As Single, ByVal Y As Single, Optional ByVal X_End As Single = 0, Optional ByVal Y_End As Single = 0, Optional ByVal Percent As Single = 100)
        ' The empty text entry queued first draws nothing; AddImageFromByteArray, AddLine and
        ' AddRect queue one too.
        Call AddText("", 0, 0)
        ' The name is passed through IO_GetFileName_AppPath and only the resulting path is queued.
        ' The file itself is opened when the page is drawn and is skipped if it is missing then.
        FileName = IO_GetFileName_AppPath(FileName)
        ' Percent travels in the font-size slot. The image branch of the page handler scales by it
        ' only when no end point is given.
        Call AddText(Me.PrefissoImage & FileName, X, Y, X_End, Y_End, , Percent)
    End Sub
    ''' <summary>
    ''' Queues an image held in memory under CollectionIndex instead of a file path.
    ''' </summary>
    Public Sub AddImageFromByteArray(ByVal Image() As Byte, ByVal CollectionIndex As String, ByVal X As Single, ByVal Y As Single, Optional ByVal X_End As Single = 0, Optional ByVal Y_End As Single = 0, Optional ByVal Percent As Single = 100)
        Call AddText("", 0, 0)
        ' An existing entry with the same key is replaced. Every "*SF*" entry with that key,
        ' including ones queued earlier, then draws the newest bytes.
        If Printer_CollImageByteArray.Contains(CollectionIndex) Then
            Printer_CollImageByteArray.Remove(CollectionIndex)
        End If
        Printer_CollImageByteArray.Add(Image, CollectionIndex)
        Call AddText(Me.PrefissoPDFSfondo & CollectionIndex, X, Y, X_End, Y_End, , Percent)
    End Sub
    ''' <summary>
    ''' Queued as the bare line prefix with both end points. Line entries keep font size 0, and the
    ''' page handler draws them with a black pen of width 0.2 unless ForeColor is given.
    ''' </summary>
    Public Sub AddLine(ByVal X As Single, ByVal Y As Single, ByVal X_End As Single, ByVal Y_End As Single, Optional ByVal ForeColor As Object = Nothing)
        Call AddText("", 0, 0)
        Call AddText(Me.PrefissoLine, X, Y, X_End, Y_End, , , , , ForeColor)
    End Sub
    ''' <summary>
    ''' Becomes an optional fill entry followed by four separate line entries. Entries draw in queue
    ''' order, so the border lands on top of the fill.
    ''' </summary>
    Public Sub AddRect(ByVal X As Single, ByVal Y As Single, ByVal X_End As Single, ByVal Y_End As Single, Optional ByVal ForeColor As Object = Nothing, Optional ByVal BackColor As Object = Nothing)
        Call AddText("", 0, 0)
        If BackColor IsNot Nothing Then
            Call AddText(Me.PrefissoBackColor, X, Y, X_End, Y_End, , , , , ForeColor, BackColor)
        End If
        ' The edges are queued as left, right, top and bottom, each reusing two of the four corner
        ' values.
        Call AddText(Me.PrefissoLine, X, Y, X, Y_End, , , , , ForeColor, BackColor)
        Call AddText(Me.PrefissoLine, X_End, Y, X_End, Y_End, , , , , ForeColor, BackColor)
        Call AddText(Me.PrefissoLine, X, Y, X_End, Y, , , , , ForeColor, BackColor)
        Call AddText(Me.PrefissoLine, X, Y_End, X_End, Y_End, , , , , ForeColor, BackColor)
    End Sub
    ''' <summary>
    ''' Every graphic Add method ends here, and the entry is queued only in Graphic mode. A
    ''' BackColor on ordinary text first queues a background entry, so the fill is drawn before the
    ''' text.
    ''' </summary>
    Public Sub AddText(ByVal Text As String, ByVal X As Single, ByVal Y As Single, Optional ByVal X_End As Single = 0, Optional ByVal Y_End As Single = 0, Optional ByVal FontNameP As String = "", Optional ByVal FontSizeP As Single = 0, Optional ByVal FontBoldP As Boolean = False, Optional ByVal FontItalicP As Boolean = False, Optional ByVal ForeColor As Object = Nothing, Optional ByVal BackColor As Object = Nothing)
        ' The prefix checks keep the recursive call below, and AddRect's own calls, from queuing a
        ' second background. With no end given the box is estimated at 0.25 per character and 0.4
        ' high, so "Total" at X 2, Y 1 gives X_End 3.25 and Y_End 1.4.
        If BackColor IsNot Nothing And Text <> Me.PrefissoBackColor And Text <> Me.PrefissoLine Then
            Dim M_C As Boolean = False
            If X_End = 0 Then
                X_End = X + Len(Conv(Text, VariantType.String, "")) * 0.25 'by size
                M_C = True
            End If
            If Y_End = 0 Then
                Y_End = Y + 0.4
                M_C = True
            End If
            Call AddText(Me.PrefissoBackColor, X, Y, X_End, Y_End, "TEXT", , M_C, , ForeColor, BackColor)
        End If
        ' In Text mode nothing below runs and the entry is dropped.
        If Me.TypeOfPrint = TypePrint.Graphic Then
            Dim GPr As GraphPrint
            GPr.Text = Text
            GPr.X = X
            GPr.Y = Y
            GPr.X_End = X_End
            GPr.Y_End = Y_End
            ' An empty font name falls back to the object's FontName.
            If FontNameP = "" Then
                GPr.FontName = Me.FontName
            Else
                GPr.FontName = FontNameP
            End If
            ' Line entries keep font size 0. For all others an explicit size wins, then the
            ' object's FontSize, then 10. Image and in-memory image entries get 0 when both are
            ' unset, which the image branch draws at natural size.
            Select Case Text
                Case Me.PrefissoLine
                Case Else
                    If FontSizeP = 0 Then
                        If Me.FontSize = 0 Then
                            GPr.FontSize = 10
                            If Left(Text, Len(Me.PrefissoImage)) = Me.PrefissoImage Then
                                GPr.FontSize = 0
                            End If
                            If Left(Text, Len(Me.PrefissoPDFSfondo)) = Me.PrefissoPDFSfondo Then
                                GPr.FontSize = 0
                            End If
                        Else
                            GPr.FontSize = FontSize
                        End If
                    Else
                        GPr.FontSize = FontSizeP
                    End If
            End Select
            GPr.FontBold = FontBoldP
            GPr.FontItalic = FontItalicP
            ' A colour given as a string may use the Color.ToString form, so "Color [Red]" becomes
            ' "Red" before Color.FromName. Other objects are stored unchanged. Any exception is
            ' swallowed, and the entry is still queued with whatever colour was set before it.
            Try
                GPr.ForeColor = Nothing
                GPr.BackColor = Nothing
                If ForeColor IsNot Nothing Then
                    If ForeColor.GetType.ToString = "System.String" Then
                        Dim M_Str As String = CStr(ForeColor)
                        M_Str = M_Str.Replace("Color [", "")
                        M_Str = M_Str.Replace("]", "")
                        GPr.ForeColor = Color.FromName(M_Str)
                    Else
                        GPr.ForeColor = ForeColor
                    End If
                End If
                If BackColor IsNot Nothing Then
                    If BackColor.GetType.ToString = "System.String" Then
                        Dim M_Str As String = CStr(BackColor)
                        M_Str = M_Str.Replace("Color [", "")
                        M_Str = M_Str.Replace("]", "")
                        GPr.BackColor = Color.FromName(M_Str)
                    Else
                        GPr.BackColor = BackColor
                    End If
                End If
            Catch ex As Exception
            End Try
            ' Queue order is drawing order on the page.
            Call Me.wc_GraphRows.Add(GPr)
        Else
        End If
    End Sub
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="NewPageIsLandScape">true if new page must be print in landscape</param>
    ''' <remarks></remarks>
    Public Sub AddAfterPage(Optional ByVal NewPageIsLandScape As Boolean = False)
        ' Queues a break marker in the current mode's body queue and records the flag at index
        ' AfterPageCount. The page handler reads wPageLandScape(PageNumber + 1), so the first
        ' call's flag is the one read while drawing page 1, the second call's for page 2, and so
        ' on.
        If Me.TypeOfPrint = TypePrint.Text Then
            Me.wc_Rows.Add("*AFTER PAGE*")
        Else
            Dim GPr As GraphPrint
            GPr.Text = "*AFTER PAGE*"
            Call Me.wc_GraphRows.Add(GPr)
        End If
        AfterPageCount += 1
        ' Preserve keeps the earlier flags while the array grows by one slot per call.
        ReDim Preserve wPageLandScape(AfterPageCount)
        wPageLandScape(AfterPageCount) = NewPageIsLandScape
    End Sub
    ''' <summary>
    ''' Label mode is on only for this call. PrintDoc returns once Print or the preview dialog has
    ''' finished drawing, so every page is laid out as labels.
    ''' </summary>
    Public Sub PrintLabel(Optional ByVal Pre_View As Object = Nothing)
        Me.IsLabel = True
        Call PrintDoc(Pre_View)
        Me.IsLabel = False
    End Sub
    ''' <summary>
    ''' Unlike PrintLabel, the flag stays set until it is changed, so later PrintDoc calls also lay
    ''' out labels.
    ''' </summary>
    Public Sub SetIsLabel(ByVal Value As Boolean)
        Me.IsLabel = Value
    End Sub


    ''' <summary>
    ''' Chooses preview or print, drops a trailing graphic break, hooks the page handler and runs
    ''' the document. It returns False when no printer is chosen or when previewing under a web
    ''' service. Errors from the run are reported through messages.
    ''' </summary>
    Public Function PrintDoc(Optional ByVal Pre_View As Object = Nothing) As Boolean
        ' Each stage appends a trace line to GBL_WORKING_MONITOR.
        GBL_WORKING_MONITOR = GBL_WORKING_MONITOR & "    Printer.PrintDoc Starting" & vbCrLf

        ' Pre_View set to Nothing keeps the application default. The string "ASK" asks the user,
        ' except in web projects, which keep the default. Any other value goes through CBool.
        Dim M_Preview As Boolean = APPLICATION_PRINTPREVIEW
        If Not Pre_View Is Nothing Then
            If TypeOf Pre_View Is String AndAlso CStr(Pre_View) = "ASK" Then
                If IsWebProject() = False Then
                    If Wpf_MessageBox(Traduci("Visualizzare l'anteprima ?", GlobalLanguage.Unknown, True, True, False), "Selezione Stampa", MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, CType(256, System.Windows.MessageBoxResult), False, False) = DialogResult.Yes Then
                        M_Preview = True
                    Else
                        M_Preview = False
                    End If
                End If
            Else
                M_Preview = CBool(Pre_View)
            End If
        End If


        GBL_WORKING_MONITOR = GBL_WORKING_MONITOR & "    Printer.PrintDoc Starting 2" & vbCrLf
        'Remove last page
        Try
            ' Removes a final break marker from the graphic queue only. On an empty queue the
            ' lookup raises and the Catch ignores it. The removal is permanent, so a later run no
            ' longer sees the marker.
            If Me.wc_GraphRows.Item(Me.wc_GraphRows.Count).Text = "*AFTER PAGE*" Then
                Me.wc_GraphRows.Remove(Me.wc_GraphRows.Count)
            End If
        Catch ex As Exception

        End Try

        GBL_WORKING_MONITOR = GBL_WORKING_MONITOR & "    Printer.PrintDoc Starting Print" & vbCrLf

        Dim PrintOk As Boolean = True
        Try
            ' Every run starts at the first entry. The Remove/Add pair keeps exactly one handler
            ' attached however many times PrintDoc is called.
            Me.w_ContRows = 0
            'ADD the handler procedure for print events.
            RemoveHandler Me._PDoc.PrintPage, AddressOf _PDoc_Printpage
            AddHandler Me._PDoc.PrintPage, AddressOf _PDoc_Printpage
            If M_Preview Then
                GBL_WORKING_MONITOR = GBL_WORKING_MONITOR & "    Printer.PrintDoc Print is a prewiew. Opening Dialog Box (If WebService you must Set the printer as PDF)" & vbCrLf
                If IsWebService() Then
                    ' Under a web service no dialog is shown and no page is drawn here, and the
                    ' method returns False.
                    Dim M_ppvd As PrintPreviewDialog = New PrintPreviewDialog()
                    M_ppvd.Document = Me._PDoc
                    M_ppvd.PrintPreviewControl.Zoom = 1.5
                    M_ppvd.WindowState = FormWindowState.Maximized
                    Dim l As Graphics
                    l = M_ppvd.CreateGraphics
                    l.Dispose()
                    M_ppvd.Dispose()
                    PrintOk = False
                Else
                    Dim M_ppvd As PrintPreviewDialog = New PrintPreviewDialog()
                    M_ppvd.Document = Me._PDoc
                    M_ppvd.PrintPreviewControl.Zoom = 1.5
                    M_ppvd.WindowState = FormWindowState.Maximized
                    ' ShowDialog blocks while the preview draws the pages through the handler.
                    M_ppvd.ShowDialog()
                    Dim l As Graphics
                    l = M_ppvd.CreateGraphics
                    l.Dispose()
                    M_ppvd.Dispose()
                End If
            Else
                GBL_WORKING_MONITOR = GBL_WORKING_MONITOR & "    Printer.PrintDoc Print is not a prewiew. Asking Printer (If WebService you must Set the printer as PDF)" & vbCrLf
                ' A printer is asked for only while none has been set, and a failed choice skips
                ' Print.
                If Me.w_bPrinterSetted = False Then
                    If Me.SetPrinter() = False Then
                        PrintOk = False
                    End If
                End If
                If PrintOk Then
                    Me._PDoc.Print()
                End If
            End If
        Catch ex As Exception
            ' Any failure in preview or print lands here. Missing library files in the application
            ' folder are reported first and their download pages are opened, then a general list
            ' of causes is shown. PrintOk keeps its value.
            If IOExist(APPLICATION_PATH & "\itextsharp.dll") = False Then
                Messaggio("itextsharp.dll mancante o non compatibile" & vbCrLf & "Questa libreria può essere liberamente scaricata da Internet e copiata nella cartella dell'applicazione", "", True, False, False)
                ExecuteWinCmd("http://sourceforge.net/projects/itextsharp/", "", False, True)
            End If
            If IOExist(APPLICATION_PATH & "\ICSharpCode.SharpZipLib.dll") = False Then
                Messaggio("ICSharpCode.SharpZipLib.dll mancante o non compatibile" & vbCrLf & "Questa libreria può essere liberamente scaricata da Internet e copiata nella cartella dell'applicazione", "", True, False, False)
                ExecuteWinCmd("http://www.icsharpcode.net/OpenSource/SharpZipLib/Download.aspx", "", False, True)
            End If

            ' The list names the usual causes: a target file already open, no working printer, an
            ' outdated library, an image format that cannot be read, or an image too large for the
            ' buffer.
            Dim M_Msg As String = "Non è stato possibile eseguire la stampa. Le possibili cause possono essere :" & vbCrLf
            M_Msg &= vbCrLf
            M_Msg &= "1) Se si è tentato di generare un PDF, un file con lo stesso nome potrebbe essere già presente e aperto in modo esclusivo (ristampa senza avere chiuso il file mostrato in precedenza)" & vbCrLf
            M_Msg &= "2) Nel Pannello di Controllo di Windows deve essere presente almeno una stampante attiva tra i dispositivi, questa deve essere correttamente collegata e il suo driver aggiornato" & vbCrLf
            M_Msg &= "3) itextsharp.dll potrebbe essere mancante o non aggiornata (installare ver. 4.0.6 del 4/12/2010 o successiva)" & vbCrLf
            M_Msg &= "4) Se si è tentato di stampare un documento contenente un immagine o un logo il cui formato non è royalty free, occorre convertire l'immagine aprendola con Microsoft Paint e risalvarla" & vbCrLf
            M_Msg &= Traduci("Se la stampa prevede un immagine o un logo troppo grande, il buffer potrebbe non essere in grado di caricarlo o causare un timeout. ", GlobalLanguage.Unknown, True, True, False) & vbCrLf
            M_Msg &= Traduci("Provare a disattivare GED qualora questa funzione sia attivata. ", GlobalLanguage.Unknown, True, True, False) & vbCrLf
            Messaggio(M_Msg, "", True, False, False)


        End Try
        Return PrintOk
    End Function

    ''' <summary>
    ''' Draws one page per call and sets HasMorePages; the document keeps calling it until that is
    ''' False. State shared between calls: w_ContRows for the next entry, PageNumber, FontSize once
    ''' fitted, and LabelFirst for labels.
    ''' </summary>
    Private Sub _PDoc_Printpage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        GBL_WORKING_MONITOR = GBL_WORKING_MONITOR & "    Printer._PDoc_Printpage Adding a page" & vbCrLf

        If Me.TypeOfPrint = TypePrint.Text Then
            ' Numbering restarts only when a pass begins, so a preview followed by a print
            ' both number from 1.
            If Me.w_ContRows = 0 Then
                PageNumber = 0
            End If
        ElseIf Me.w_ContRows = 0 Then
            PageNumber = 0
        End If
        ' Counts pages within the current pass, starting at 1.
        PageNumber += 1

        'Set Landscape of the page
        '**************************************+
        Me._PDoc.DefaultPageSettings.Landscape = False
        ' Every page starts in portrait and turns landscape only when the flag at PageNumber + 1
        ' is True. Past the last recorded flag the index is out of range and the Catch leaves the
        ' page in portrait.
        e.PageSettings.Landscape = False
        Try
            If wPageLandScape(PageNumber + 1) Then
                Me._PDoc.DefaultPageSettings.Landscape = True
                e.PageSettings.Landscape = True
            End If
        Catch ex As Exception
            Dim M_Null As String = ""
        End Try
        '*************************+++


        If Me.TypeOfPrint = TypePrint.Text Then
            ' GBL_FONT_BOLD_STAMPA makes every Text-mode line bold.
            Dim iFontStyle As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular
            If GBL_FONT_BOLD_STAMPA Then
                iFontStyle = System.Drawing.FontStyle.Bold
            End If
            ' Starting at 24 and stepping down by 0.1, the first size whose estimated width Size /
            ' 1.1 × ChrPerRow fits is kept. With 132 characters and a page width of 780 (730 after
            ' the 50 allowance) the search stops near 6.0, since 6.0 / 1.1 × 132 = 720. If nothing
            ' fits, it ends at the smallest size tried.
            If Me.FontSize = 0 Then
                Me.FontSize = 24
                'Calc maximum Font Size starting from Font Size until 0.2 decrementing 0.1
                Do
                    Me._Font = New System.Drawing.Font(Me.FontName, Me.FontSize, iFontStyle)
                    If Me.MarginManager Then
                        If (Me._Font.Size / 1.1 * Me.ChrPerRow) <= CInt(e.MarginBounds.Width) Then
                            Exit Do
                        End If
                    Else
                        If (Me._Font.Size / 1.1 * Me.ChrPerRow) <= CInt(e.PageBounds.Width - 50) Then
                            Exit Do
                        End If
                    End If
                    Me.FontSize += -0.1
                Loop Until Me.FontSize < 0.2

            Else
                Me._Font = New System.Drawing.Font(Me.FontName, Me.FontSize, iFontStyle)
            End If
        End If

        Dim yPos As Single = 0
        Dim yPosLine As Single = 0
        Dim lineCount As Integer = 0
        Dim leftMargin As Single = 0
        Dim TopMargin As Single = 0
        Dim rightMargin As Single = 0
        Dim bottomMargin As Single
        Dim l_Printer_line As String = Nothing
        ' yPos first becomes the number of lines that fit: the usable height divided by one line
        ' height, rounded.
        If Me.MarginManager Then
            leftMargin = e.MarginBounds.Left
            TopMargin = e.MarginBounds.Top
            bottomMargin = e.MarginBounds.Height + TopMargin
            rightMargin = e.MarginBounds.Width + leftMargin
            'Calcolo max rows
            yPos = CInt(e.MarginBounds.Height / Me._Font.GetHeight(e.Graphics))
        Else
            ' Without margin management, pages wider or taller than 500 get at least 25 on the
            ' left and 50 at the top, and the same amounts are taken off the other sides. For
            ' example, an 850 × 1100 page gives left 25, top 50, right 800 and bottom 1000.
            leftMargin = e.PageBounds.Left
            If leftMargin < 25 And e.PageBounds.Width > 500 Then
                leftMargin = 25
            End If
            TopMargin = e.PageBounds.Top
            If TopMargin < 50 And e.PageBounds.Height > 500 Then
                TopMargin = 50
            End If

            bottomMargin = e.PageBounds.Height - TopMargin * 2
            rightMargin = e.PageBounds.Width - leftMargin * 2
            'Calcolo max rows
            yPos = CInt(bottomMargin / Me._Font.GetHeight(e.Graphics))
        End If

        ' The body and the staircase fill stop five lines short of the computed capacity. Footer
        ' rows continue from wherever the body ended.
        If Me.TypeOfPrint = TypePrint.Text Then
            'START GRAPH
            yPos += -5

            'STAMPA INTESTAZIONE
            If Me.StampaIntestazione Then
                ' The title sits two line heights above TopMargin, outside the box, and appears
                ' only when the document has a name.
                If Me.PDoc.DocumentName <> "" Then
                    l_Printer_line = GetCOMPANY_NAME() & " - " & Me.PDoc.DocumentName
                    yPosLine = TopMargin - (Me._Font.GetHeight(e.Graphics) * 2)
                    e.Graphics.DrawString(l_Printer_line, Me._Font, System.Drawing.Brushes.Black, leftMargin, yPosLine, New StringFormat())
                End If
            End If

            'Print Header Graph Rows
            For i As Integer = 1 To Me.wc_Rows_Header.Count()
                ' Header rows start at TopMargin and raise lineCount, so the body starts below
                ' them on every page.
                l_Printer_line = CStr(Me.wc_Rows_Header(i))
                yPosLine = TopMargin + lineCount * _Font.GetHeight(e.Graphics)
                e.Graphics.DrawString(l_Printer_line, Me._Font, System.Drawing.Brushes.Black, leftMargin, yPosLine, New StringFormat())
                lineCount += 1
            Next

            ' The box covers the whole usable area, and the extra rule sits right under the last
            ' header row.
            If Me.StampaIntestazione Then
                Dim M_Pen As System.Drawing.Pen
                M_Pen = New Pen(System.Drawing.Color.Black, 0.4)
                'Stampo un box
                e.Graphics.DrawLine(M_Pen, leftMargin, TopMargin, rightMargin, TopMargin)
                e.Graphics.DrawLine(M_Pen, leftMargin, TopMargin, leftMargin, bottomMargin)
                e.Graphics.DrawLine(M_Pen, rightMargin, TopMargin, rightMargin, bottomMargin)
                e.Graphics.DrawLine(M_Pen, leftMargin, bottomMargin, rightMargin, bottomMargin)
                'Stamp Line
                yPosLine = TopMargin + (lineCount * _Font.GetHeight(e.Graphics))
                e.Graphics.DrawLine(M_Pen, leftMargin, yPosLine, rightMargin, yPosLine)
            End If
            'Print Body
            Do While lineCount < yPos
                'Ricavo riga da stampare
                'PRINT Body
                Me.w_ContRows += 1
                ' The counter is advanced before the check, so when rows run out it ends one past
                ' Count; the end-of-document test after drawing treats that, or Count itself, as
                ' the end.
                If Me.w_ContRows > Me.wc_Rows.Count Then
                    Exit Do
                End If

                l_Printer_line = CStr(Me.wc_Rows(Me.w_ContRows))


                'STAMPA BODY
                If l_Printer_line = "*AFTER PAGE*" Then
                    Exit Do
                End If

                yPosLine = TopMargin + (lineCount * _Font.GetHeight(e.Graphics))
                e.Graphics.DrawString(l_Printer_line, Me._Font, System.Drawing.Brushes.Black, leftMargin, yPosLine, New StringFormat())
                lineCount += 1
            Loop
        Else
            'GRAPH
            Do
                'Ricavo riga da stampare
                Me.w_ContRows += 1
                ' Here lineCount counts queued elements, not lines. A page ends only at a page
                ' break or when the entries run out, however many elements it holds.
                If Me.w_ContRows > Me.wc_GraphRows.Count Then
                    Exit Do
                End If
                'Exit Graphic session;break page
                Dim GPr As GraphPrint = Me.wc_GraphRows.Item(Me.w_ContRows)
                If Me.IsLabel <> 0 Then
                    CalcolaPosLabel()
                    GPr.X = LabelPX + (GPr.X + GBL_LABEL_MARGINLEFT)
                    GPr.Y = LabelPY + (GPr.Y + GBL_LABEL_MARGINTOP)
                    If GPr.X_End <> 0 Or GPr.Y_End <> 0 Then
                        GPr.X_End = LabelPX + (GPr.X_End + GBL_LABEL_MARGINLEFT)
                        GPr.Y_End = LabelPY + (GPr.Y_End + GBL_LABEL_MARGINTOP)
                    End If
                End If
                'PRINT
                If GPr.Text = "*AFTER PAGE*" Then
                    If Me.IsLabel Then
                        LabelFirst += 1
                        Dim Max As Integer = Me.LabelPerColumn * Me.LabelPerRow
                        If LabelFirst > Max Then
                            Me.LabelFirst = 1
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                End If
                Try
                    ' The first matching prefix decides the element: barcode, image file,
                    ' in-memory image, line, fill, otherwise plain text. Barcode coordinates are
                    ' scaled by 10 here, while the height and band width are passed on unscaled.
                    If Left(GPr.Text, Len(Me.PrefissoBarCode)) = Me.PrefissoBarCode Then
                        Dim M_TypeBar As String = Mid(GPr.Text, Len(Me.PrefissoBarCode) + 1, 10)
                        Dim M_Text As String = Mid(GPr.Text, Len(Me.PrefissoBarCode) + 11)
                        Call DisegnaCodBar(M_Text, GPr.X * 10, GPr.Y * 10, e, M_TypeBar, GPr.X_End, GPr.Y_End)
                    ElseIf Left(GPr.Text, Len(Me.PrefissoImage)) = Me.PrefissoImage Then
                        Dim M_File As String = Mid(GPr.Text, Len(Me.PrefissoImage) + 1)
                        ' A missing image file is skipped without a message. With no end point the
                        ' image keeps its own size scaled by the stored percent; otherwise it is
                        ' stretched to the box between the two corners.
                        If Not (IOExist(M_File) = False) Then
                            Dim l_Source As System.Drawing.Image
                            l_Source = System.Drawing.Image.FromFile(M_File)
                            If GPr.X_End = 0 And GPr.Y_End = 0 Then
                                If GPr.FontSize > 0 And GPr.FontSize <> 100 Then
                                    ' The scaled size is pixels / dpi × 25.4 × percent / 100. A
                                    ' 300-pixel-wide image at 150 dpi and 50 percent is 300 / 150
                                    ' × 25.4 × 0.5 = 25.4 wide. A percent of 0 or 100 draws the
                                    ' image at its own size.
                                    e.Graphics.DrawImage(l_Source, GPr.X * 10, GPr.Y * 10, CSng(l_Source.Width / l_Source.HorizontalResolution * 25.4 * GPr.FontSize / 100), CSng(l_Source.Height / l_Source.VerticalResolution * 25.4 * GPr.FontSize / 100))
                                Else
                                    e.Graphics.DrawImage(l_Source, GPr.X * 10, GPr.Y * 10)
                                End If
                            Else
                                e.Graphics.DrawImage(l_Source, GPr.X * 10, GPr.Y * 10, (GPr.X_End - GPr.X) * 10, (GPr.Y_End - GPr.Y) * 10)
                            End If
                            l_Source.Dispose()
                        End If
                    ElseIf Left(GPr.Text, Len(Me.PrefissoPDFSfondo)) = Me.PrefissoPDFSfondo Then
                        ' The bytes are found by the name after the prefix. A missing key or
                        ' unreadable data is swallowed, and the entry then draws nothing.
                        Try
                            Dim M_Name As String = Mid(GPr.Text, Len(Me.PrefissoPDFSfondo) + 1)
                            Dim ImgBytes As Byte() = CType(Me.Printer_CollImageByteArray(M_Name), Byte())
                            Dim tmpStream As New System.IO.MemoryStream(ImgBytes)
                            Dim l_Source As System.Drawing.Image
                            l_Source = System.Drawing.Image.FromStream(tmpStream)
                            If GPr.X_End = 0 And GPr.Y_End = 0 Then
                                e.Graphics.DrawImage(l_Source, GPr.X * 10, GPr.Y * 10)
                            Else
                                e.Graphics.DrawImage(l_Source, GPr.X * 10, GPr.Y * 10, (GPr.X_End - GPr.X) * 10, (GPr.Y_End - GPr.Y) * 10)
                            End If
                            l_Source.Dispose()
                            tmpStream.Dispose()
                        Catch ex As Exception
                        End Try
                    ElseIf Left(GPr.Text, Len(Me.PrefissoLine)) = Me.PrefissoLine Then
                        'PREP DOC IN PDF
                        Dim M_Pen As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Color.Black, 0.2)
                        ' The stored ForeColor must hold a Color for the cast. A failure falls to
                        ' the outer Catch, which reports it.
                        If GPr.ForeColor IsNot Nothing Then
                            M_Pen.Color = CType(GPr.ForeColor, System.Drawing.Color)
                        End If
                        e.Graphics.DrawLine(M_Pen, GPr.X * 10, GPr.Y * 10, GPr.X_End * 10, GPr.Y_End * 10)
                    ElseIf Left(GPr.Text, Len(Me.PrefissoBackColor)) = Me.PrefissoBackColor Then
                        ' The fill is a run of vertical lines every 0.01 from X to X_End, each
                        ' from Y to Y_End. A box 2 wide takes about 201 lines, and an X_End below
                        ' X draws none.
                        Dim I As Single = 0
                        For I = GPr.X To GPr.X_End Step 0.01
                            Dim M_Pen As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Color.Black, 0.1)
                            If GPr.BackColor IsNot Nothing Then
                                M_Pen.Color = CType(GPr.BackColor, System.Drawing.Color)
                            End If
                            e.Graphics.DrawLine(M_Pen, I * 10, GPr.Y * 10, I * 10, GPr.Y_End * 10)
                        Next
                    Else
                        ' Text entries with font size 0 are not drawn. When both bold and italic
                        ' are set, the style ends up italic only.
                        If GPr.FontSize > 0 Then
                            Dim iFontStyle As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular
                            If GPr.FontBold Then
                                iFontStyle = System.Drawing.FontStyle.Bold
                            End If
                            If GPr.FontItalic Then
                                iFontStyle = System.Drawing.FontStyle.Italic
                            End If
                            Dim l_Font As System.Drawing.Font = New System.Drawing.Font(GPr.FontName, GPr.FontSize, iFontStyle)
                            ' Switching to millimetres stays in effect for the entries drawn after
                            ' this one on the same page.
                            e.Graphics.PageUnit = System.Drawing.GraphicsUnit.Millimeter

                            Dim M_Brush As System.Drawing.Brush = System.Drawing.Brushes.Black
                            If Not (GPr.ForeColor Is Nothing) Then
                                M_Brush = ConvColorToBrush(GPr.ForeColor)
                            End If
                            e.Graphics.DrawString(GPr.Text, l_Font, M_Brush, GPr.X * 10, GPr.Y * 10, New StringFormat())
                        End If
                    End If
                Catch ex As Exception
                    ' A drawing error is reported with the entry's text, and the loop goes on with
                    ' the next entry.
                    Dim ErrObj As New Errore
                    Call ErrObj.UnExpectedError(ErrInt.Developer, "Errore durante la stampa. Testo : " & Conv(GPr.Text, VariantType.String, ""), Nothing, True, False)
                End Try

                lineCount += 1
            Loop
        End If
        'END GRAPH

        If Me.SbarraUltimoFoglio Then
            'ESEMPIO A * ...
            '          ** ...
            '          *** .....
            'Vado a capo e accodo
            If Me.TypeOfPrint = TypePrint.Text Then
                ' Each remaining line gets "**" indented one more space than the line before, so
                ' the first three lines start with one, two and three spaces.
                Dim Y As Integer = 0
                Do While lineCount < yPos
                    Y += 1
                    l_Printer_line = "".PadLeft(Y, " "c) & "**"
                    yPosLine = TopMargin + (lineCount * _Font.GetHeight(e.Graphics))
                    e.Graphics.DrawString(l_Printer_line, Me._Font, System.Drawing.Brushes.Black, leftMargin, yPosLine, New StringFormat())
                    lineCount += 1
                Loop
            End If
        End If


        If Me.TypeOfPrint = TypePrint.Text Then
            'STAMPA PIEDINO(TEXT)

            'Print Footer Rows
            For i As Integer = 1 To Me.wc_Rows_Footer.Count()
                ' Footer rows continue right after the body or the fill, with a rule above the
                ' first one.
                l_Printer_line = CStr(Me.wc_Rows_Footer(i))
                If i = 1 Then
                    Dim M_Pen As System.Drawing.Pen
                    M_Pen = New Pen(System.Drawing.Color.Black, 0.4)
                    'Stampo un box
                    yPosLine = TopMargin + (lineCount * _Font.GetHeight(e.Graphics))
                    e.Graphics.DrawLine(M_Pen, leftMargin, yPosLine, rightMargin, yPosLine)
                End If
                yPosLine = TopMargin + (lineCount * _Font.GetHeight(e.Graphics))
                e.Graphics.DrawString(l_Printer_line, Me._Font, System.Drawing.Brushes.Black, leftMargin, yPosLine, New StringFormat())
                lineCount += 1
            Next

            ' Date, page number and fixed string are joined on one line at bottomMargin. For
            ' example, the date, six spaces and "Pag. 3" come out first, with the fixed string
            ' appended directly after.
            l_Printer_line = ""

            If Me.StampaDataPiePagina Then l_Printer_line = l_Printer_line & Now & "      "
            If Me.StampaNPagPiePagina Then l_Printer_line = l_Printer_line & "Pag. " & PageNumber
            If Me.StampaStrFissaPiePagina <> "" Then l_Printer_line = l_Printer_line & Me.StampaStrFissaPiePagina
            yPosLine = bottomMargin
            e.Graphics.DrawString(l_Printer_line, Me._Font, System.Drawing.Brushes.Black, leftMargin, yPosLine, New StringFormat())
        Else

        End If


        ' Printing ends once the counter has reached the last entry; resetting it lets the
        ' same document be printed again, for instance from the preview.
        If Me.TypeOfPrint = TypePrint.Text And Me.w_ContRows >= Me.wc_Rows.Count Then
            e.HasMorePages = False
            Me.w_ContRows = 0
        ElseIf Me.TypeOfPrint = TypePrint.Graphic And Me.w_ContRows >= Me.wc_GraphRows.Count Then
            e.HasMorePages = False
            Me.w_ContRows = 0
        Else
            ' The next call resumes at the entry after w_ContRows.
            e.HasMorePages = True
        End If

        ' The sponsor line is drawn on every page after HasMorePages has been decided.
        PrintDoc_Sponsor(e)

        If IsWebService() Then
            '//////////////////////////////////////////////////////////////////////////////
            Dim GraphApro As Bitmap
            Dim X As Integer = 2 'Aumento di x volte la risoluzione
            GraphApro = New Bitmap(e.PageBounds.Width * X, e.PageBounds.Height * X, e.Graphics)
            GraphApro.SetResolution(X * 100, X * 100)
            GraphApro.Dispose()
            '///////////////////////////////////////////////////////////////////////////////////
        End If
    End Sub
    ''' <summary>
    ''' Skipped for labels and when COMPANY_ALTREINFO contains either opt-out marker. Otherwise the
    ''' page unit is switched to millimetres for this line and restored afterwards.
    ''' </summary>
    Private Sub PrintDoc_Sponsor(ByVal e As PrintPageEventArgs)
        If Me.IsLabel = 0 Then

            Dim ok As Boolean = True
            If InStr(COMPANY_ALTREINFO, "*NOSPONSOR*") > 0 Then ok = False
            If InStr(COMPANY_ALTREINFO, "*NOPRINTEDBY*") > 0 Then ok = False
            If ok Then
                Dim CurrentPageUnit As GraphicsUnit = e.Graphics.PageUnit
                e.Graphics.PageUnit = GraphicsUnit.Millimeter
                'MM
                Dim X, Y As Single
                'MARGINS
                X = 11 'Left
                ' Y is 270, or 275 in Text mode, unless a paper height is set; then it is 3 mm
                ' above that height, so 29.7 gives (29.7 − 0.3) × 10 = 294.
                Y = 270
                If Me.TypeOfPrint = TypePrint.Text Then
                    Y = 275
                End If
                If Me.PaperSize_Height > 0 Then
                    Y = (Me.PaperSize_Height - 0.3) * 10
                End If

                Dim M_Font As System.Drawing.Font
                M_Font = New System.Drawing.Font("Arial", 7, FontStyle.Bold)
                Dim txt As String = "Printed by  " & VENDOR_SITE
                txt = txt.Replace("http://www.", "")
                e.Graphics.DrawString(txt, M_Font, System.Drawing.Brushes.Black, X, Y, New StringFormat())
                e.Graphics.PageUnit = CurrentPageUnit
            End If
        End If
    End Sub
    ''' <summary>
    ''' Turns the 1-based LabelFirst into a row and a column across LabelPerRow columns. LabelFirst
    ''' 5 with 3 per row gives row 2, column 2, so the offset is one LabelHeight down and one
    ''' LabelWidth across.
    ''' </summary>
    Private Sub CalcolaPosLabel()
        Dim X As Single 'Riga
        Dim Y As Single 'Col
        X = Int((LabelFirst - 1) / LabelPerRow) + 1
        Y = LabelFirst - ((X - 1) * LabelPerRow)
        LabelPY = (X - 1) * LabelHeight
        LabelPX = (Y - 1) * LabelWidth
    End Sub
    Private Function PrintDocPDF(Optional ByVal FilePDF As String = "", Optional ByVal Page As Object = Nothing) As Integer
    End Function

    ''' <summary>
    ''' Draws a barcode in millimetres at PX and PY, which the caller has already multiplied by 10.
    ''' The type picks the layout, and a type with no drawing branch draws nothing.
    ''' </summary>
    Private Sub DisegnaCodBar(ByVal CODBAR As String, ByVal PX As Single, ByVal PY As Single, ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal TypeBar As String = "", Optional ByVal AltezzaBarraInCM As Single = 0, Optional ByVal LarghezzaBandaInCM As Single = 0)
        ' Zero sizes take the global defaults. The height is then capped at 5 and the band width
        ' kept within 0.01 to 0.06, before each branch multiplies them by 10.
        If AltezzaBarraInCM > 5 Then AltezzaBarraInCM = 5

        If LarghezzaBandaInCM = 0 Then LarghezzaBandaInCM = GBL_BARCODE_LARGHEZZABARRE '  0.03
        If AltezzaBarraInCM = 0 Then AltezzaBarraInCM = GBL_BARCODE_ALTEZZABARRE ' 0.85
        If LarghezzaBandaInCM < 0.01 Then LarghezzaBandaInCM = 0.01
        If LarghezzaBandaInCM > 0.06 Then LarghezzaBandaInCM = 0.06

        Dim PosDatiX As Single = PX
        Dim PosDatiY As Single = PY

        e.Graphics.PageUnit = System.Drawing.GraphicsUnit.Millimeter
        Dim M_PenBlack As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Color.Black, 0)
        Dim M_PenWhite As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Color.White, 0)
        Dim M_BrushBlack As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim M_BrushWhite As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.White)

        Dim m_Bar_En_Num As Boolean = False

        ' m_Bar_En_Num becomes True at the first character that is not a digit.
        Dim I As Integer
        For I = 1 To Len(CODBAR)
            If Mid(CODBAR, I, 1) < "0" Or Mid(CODBAR, I, 1) > "9" Then m_Bar_En_Num = True
        Next

        ' With no type given, an all-digit value of length 8 or 13 becomes EAN and anything else
        ' becomes upper-cased CODE39. An explicit type leaves the value's case unchanged.
        If Conv(TypeBar, VariantType.String, "") = "" Then
            If m_Bar_En_Num = False And Len(CODBAR) = 13 Then
                TypeBar = "EAN"
            ElseIf m_Bar_En_Num = False And Len(CODBAR) = 8 Then
                TypeBar = "EAN"
            ElseIf m_Bar_En_Num = False And Len(CODBAR) = 14 Then
                'sommare impronta
                CODBAR = UCase(CODBAR)
                TypeBar = "CODE39"
            Else
                CODBAR = UCase(CODBAR)
                TypeBar = "CODE39"
            End If
        End If
        Dim CodBarStr As String
        'Barcode
        CodBarStr = GeneraCodBar(CODBAR, TypeBar)

        Select Case Conv(TypeBar, VariantType.String, "")
            ' Each "1" becomes a black module at its own index and each "0" leaves a gap. A band
            ' of 0.03 and a height of 0.85 give modules 0.3 wide and 8.5 tall. An EAN value of any
            ' other length yields an empty pattern and draws nothing.
            Case "EAN"
                Dim Altezza_S As Single = 1
                Dim Spessore_Y As Single = 0.03
                If AltezzaBarraInCM <> 0 Then Altezza_S = AltezzaBarraInCM
                If LarghezzaBandaInCM <> 0 Then Spessore_Y = LarghezzaBandaInCM
                Altezza_S = Altezza_S * 10
                Spessore_Y = Spessore_Y * 10

                For I = 1 To Len(CodBarStr)
                    If Mid(CodBarStr, I, 1) Then
                        e.Graphics.FillRectangle(M_BrushBlack, PosDatiX + Spessore_Y * (I - 1), PosDatiY, Spessore_Y, Altezza_S)
                    End If
                Next

            ' Widths come from the digits stored by AddBarCode for this value. Each digit times
            ' the band width gives one bar, alternating black and white and starting with black,
            ' so "2113" with band 0.04 gives bars 0.8, 0.4, 0.4 and 1.2 wide.
            Case "EANUCC_128"
                Dim Altezza_S As Single = 3.2
                Dim Spessore_Y As Single = 0.04
                If AltezzaBarraInCM <> 0 Then Altezza_S = AltezzaBarraInCM
                If LarghezzaBandaInCM <> 0 Then Spessore_Y = LarghezzaBandaInCM
                Altezza_S = Altezza_S * 10
                Spessore_Y = Spessore_Y * 10

                ' A value with no stored digits raises here, and the page handler's Catch reports
                ' it.
                Dim M_Code As String = Me.Coll_BarCodeEANUCC128.Item(CODBAR)

                Dim F As Boolean = True
                Dim SpessoreT As Single = 0
                Dim CURRENTCOLOR As String = ""
                For I = 1 To Len(M_Code)
                    SpessoreT = Spessore_Y * (Conv(Mid(M_Code, I, 1), VariantType.Integer, ""))

                    Dim M_Pen As System.Drawing.Pen
                    Dim M_Brush As System.Drawing.SolidBrush

                    If F = True Then
                        M_Pen = M_PenBlack
                        M_Brush = M_BrushBlack
                        F = False
                    Else
                        M_Pen = M_PenWhite
                        M_Brush = M_BrushWhite
                        F = True
                    End If
                    e.Graphics.FillRectangle(M_Brush, PosDatiX, PosDatiY, SpessoreT, Altezza_S)
                    PosDatiX += SpessoreT
                Next

            ' Odd positions in each nine-character symbol are black and even ones white. "1" draws
            ' an element twice the narrow width and "0" a narrow one, with a narrow white gap
            ' after every symbol. With band 0.05 the narrow element is 0.5 and the wide one 1.0.
            Case "CODE39"
                Dim Altezza_S As Single = 1
                Dim Spessore_Y As Single = 0.05
                If AltezzaBarraInCM <> 0 Then Altezza_S = AltezzaBarraInCM
                If LarghezzaBandaInCM <> 0 Then Spessore_Y = LarghezzaBandaInCM
                Altezza_S = Altezza_S * 10
                Spessore_Y = Spessore_Y * 10

                Dim Spessore_Y2 As Single = Spessore_Y * 2

                ' Characters with no pattern add nothing to the string, so they produce no symbol.
                Dim NX As Integer = CInt(Len(CodBarStr) / 9)
                Dim W As Integer

                Dim spessore As Single

                Dim CURRENTCOLOR As String = ""
                Dim NEXTCOLOR As String = ""
                For W = 1 To NX
                    Dim M_Pen As System.Drawing.Pen
                    Dim M_Brush As System.Drawing.SolidBrush
                    For I = 1 To 9
                        Dim M_Char As String

                        M_Char = Mid(CodBarStr, ((W - 1) * 9) + I, 1)

                        Select Case I
                            Case 1, 3, 5, 7, 9
                                M_Pen = M_PenBlack
                                M_Brush = M_BrushBlack
                                NEXTCOLOR = "N"
                            Case Else
                                M_Pen = M_PenWhite
                                M_Brush = M_BrushWhite
                                NEXTCOLOR = "B"
                        End Select
                        If M_Char = "1" Then
                            spessore = Spessore_Y2
                            CURRENTCOLOR = CURRENTCOLOR & NEXTCOLOR & NEXTCOLOR
                        Else
                            spessore = Spessore_Y
                            CURRENTCOLOR = CURRENTCOLOR & NEXTCOLOR
                        End If
                        e.Graphics.FillRectangle(M_Brush, PosDatiX, PosDatiY, spessore, Altezza_S)
                        PosDatiX += spessore
                    Next
                    M_Pen = M_PenWhite
                    M_Brush = M_BrushWhite
                    spessore = Spessore_Y
                    e.Graphics.FillRectangle(M_Brush, PosDatiX, PosDatiY, spessore, Altezza_S)
                    PosDatiX += spessore
                Next

                NEXTCOLOR = CURRENTCOLOR

            Case Else
                Exit Sub

        End Select


    End Sub
    ''' <summary>
    ''' Builds the 0/1 pattern that DisegnaCodBar draws. Any type other than EAN or CODE39 returns
    ''' an empty string.
    ''' </summary>
    Private Function GeneraCodBar(ByVal CODBAR As String, ByVal TypeBar As String) As String
        Dim StringaBarra As String = ""

        Select Case Conv(TypeBar, VariantType.String, "")
            Case "EAN"
                'Partenza
                If Len(CODBAR) = 8 Then

                    ' The 8-digit form is the literal start string, four digits from group A, the
                    ' literal middle string, four digits from group C and the literal end string.
                    StringaBarra = StringaBarra & "101"
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 1, 1), "A")
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 2, 1), "A")
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 3, 1), "A")
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 4, 1), "A")
                    StringaBarra = StringaBarra & "01010"
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 5, 1), "C")
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 6, 1), "C")
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 7, 1), "C")
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 8, 1), "C")
                    StringaBarra = StringaBarra & "101"

                ElseIf Len(CODBAR) = 13 Then
                    ' In the 13-digit form the first digit is not drawn itself. It only picks the
                    ' group used for each of digits 2 to 7; a 4, for example, gives "ABAABB", so
                    ' digit 2 uses A and digit 3 uses B. Digits 8 to 13 always use group C.
                    Dim Tab1, TT As String
                    TT = Mid(CODBAR, 1, 1)
                    Tab1 = ""
                    Select Case TT
                        Case 0
                            Tab1 = "AAAAAA"
                        Case 1
                            Tab1 = "AABABB"
                        Case 2
                            Tab1 = "AABBAB"
                        Case 3
                            Tab1 = "AABBBA"
                        Case 4
                            Tab1 = "ABAABB"
                        Case 5
                            Tab1 = "ABBAAB"
                        Case 6
                            Tab1 = "ABBBAA"
                        Case 7
                            Tab1 = "ABABAB"
                        Case 8
                            Tab1 = "ABABBA"
                        Case 9
                            Tab1 = "ABBABA"
                    End Select

                    StringaBarra = StringaBarra & "101"

                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 2, 1), Mid(Tab1, 1, 1))
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 3, 1), Mid(Tab1, 2, 1))
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 4, 1), Mid(Tab1, 3, 1))
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 5, 1), Mid(Tab1, 4, 1))
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 6, 1), Mid(Tab1, 5, 1))
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 7, 1), Mid(Tab1, 6, 1))

                    StringaBarra = StringaBarra & "01010"
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 8, 1), "C")
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 9, 1), "C")
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 10, 1), "C")
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 11, 1), "C")
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 12, 1), "C")
                    StringaBarra = StringaBarra & GeneraCodBar_CarEAN(Mid(CODBAR, 13, 1), "C")
                    StringaBarra = StringaBarra & "101"
                End If


            ' The value is wrapped in "*" symbols at both ends, and each character adds nine
            ' pattern characters.
            Case "CODE39"

                StringaBarra = StringaBarra & GeneraCodBar_CarCOD39("*")

                Dim I As Integer
                For I = 1 To Len(CODBAR)
                    StringaBarra = StringaBarra & GeneraCodBar_CarCOD39(Mid(CODBAR, I, 1))
                Next

                StringaBarra = StringaBarra & GeneraCodBar_CarCOD39("*")

            Case Else

        End Select
        Return StringaBarra
    End Function

    ''' <summary>
    ''' Looks up one character. Anything other than digits, upper-case letters and the listed
    ''' symbols returns an empty string and adds no bars.
    ''' </summary>
    Private Function GeneraCodBar_CarCOD39(ByVal Car As String) As String
        Dim RetStr As String = ""
        Select Case Car
            Case "0"
                RetStr = "000110100"
            Case "1"
                RetStr = "100100001"
            Case "2"
                RetStr = "001100001"
            Case "3"
                RetStr = "101100000"
            Case "4"
                RetStr = "000110001"
            Case "5"
                RetStr = "100110000"
            Case "6"
                RetStr = "001110000"
            Case "7"
                RetStr = "000100101"
            Case "8"
                RetStr = "100100100"
            Case "9"
                RetStr = "001100100"

            Case "A"
                RetStr = "100001001"
            Case "B"
                RetStr = "001001001"
            Case "C"
                RetStr = "101001000"
            Case "D"
                RetStr = "000011001"
            Case "E"
                RetStr = "100011000"
            Case "F"
                RetStr = "001011000"
            Case "G"
                RetStr = "000001101"
            Case "H"
                RetStr = "100001100"
            Case "I"
                RetStr = "001001100"
            Case "J"
                RetStr = "000011100"
            Case "K"
                RetStr = "100000011"
            Case "L"
                RetStr = "001000011"
            Case "M"
                RetStr = "101000010"
            Case "N"
                RetStr = "000010011"
            Case "O"
                RetStr = "100010010"
            Case "P"
                RetStr = "001010010"
            Case "Q"
                RetStr = "000000111"
            Case "R"
                RetStr = "100000110"
            Case "S"
                RetStr = "001000110"
            Case "T"
                RetStr = "000010110"
            Case "U"
                RetStr = "110000001"
            Case "V"
                RetStr = "011000001"
            Case "W"
                RetStr = "111000000"
            Case "X"
                RetStr = "010010001"
            Case "Y"
                RetStr = "110010000"
            Case "Z"
                RetStr = "011010000"

            Case "-"
                RetStr = "010000101"
            Case "."
                RetStr = "110000100"
            Case " "
                RetStr = "011000100"
            Case "$"
                RetStr = "010101000"
            Case "/"
                RetStr = "010100010"
            Case "+"
                RetStr = "010001010"
            Case "%"
                RetStr = "000101010"

            Case "*"
                RetStr = "010010100"

        End Select
        Return RetStr

    End Function
    ''' <summary>
    ''' Each digit has a 7-character pattern for each of groups A, B and C. A non-digit or an
    ''' unknown group returns an empty string, which shortens the barcode.
    ''' </summary>
    Private Function GeneraCodBar_CarEAN(ByVal Car As String, ByVal Gruppo As String) As String
        Dim RetStr As String = ""
        Select Case Car
            Case "0"
                Select Case Gruppo
                    Case "A"
                        RetStr = "0001101"
                    Case "B"
                        RetStr = "0100111"
                    Case "C"
                        RetStr = "1110010"
                End Select
            Case "1"
                Select Case Gruppo
                    Case "A"
                        RetStr = "0011001"
                    Case "B"
                        RetStr = "0110011"
                    Case "C"
                        RetStr = "1100110"
                End Select
            Case "2"
                Select Case Gruppo
                    Case "A"
                        RetStr = "0010011"
                    Case "B"
                        RetStr = "0011011"
                    Case "C"
                        RetStr = "1101100"
                End Select
            Case "3"
                Select Case Gruppo
                    Case "A"
                        RetStr = "0111101"
                    Case "B"
                        RetStr = "0100001"
                    Case "C"
                        RetStr = "1000010"
                End Select
            Case "4"
                Select Case Gruppo
                    Case "A"
                        RetStr = "0100011"
                    Case "B"
                        RetStr = "0011101"
                    Case "C"
                        RetStr = "1011100"
                End Select
            Case "5"
                Select Case Gruppo
                    Case "A"
                        RetStr = "0110001"
                    Case "B"
                        RetStr = "0111001"
                    Case "C"
                        RetStr = "1001110"
                End Select
            Case "6"
                Select Case Gruppo
                    Case "A"
                        RetStr = "0101111"
                    Case "B"
                        RetStr = "0000101"
                    Case "C"
                        RetStr = "1010000"
                End Select
            Case "7"
                Select Case Gruppo
                    Case "A"
                        RetStr = "0111011"
                    Case "B"
                        RetStr = "0010001"
                    Case "C"
                        RetStr = "1000100"
                End Select
            Case "8"
                Select Case Gruppo
                    Case "A"
                        RetStr = "0110111"
                    Case "B"
                        RetStr = "0001001"
                    Case "C"
                        RetStr = "1001000"
                End Select
            Case "9"
                Select Case Gruppo
                    Case "A"
                        RetStr = "0001011"
                    Case "B"
                        RetStr = "0010111"
                    Case "C"
                        RetStr = "1110100"
                End Select
        End Select
        Return RetStr

    End Function

    ''' <summary>
    ''' Reads the XML file as a stream. DOCUMENTO resets the rows and the graphic queue, each RIGA
    ''' gathers its child values into a row record, and the closing DOCUMENTO replays those rows
    ''' through the Add methods by type and then calls XMLLoad_Stampa. Several DOCUMENTO elements in
    ''' one file each print on their own.
    ''' </summary>
    Public Sub XMLLoad(ByVal FileXML As String)
        Dim xmlR As System.Xml.XmlTextReader = Nothing

        'Printer Elements
        Dim DocStruct As XMLLoadStruct = New XMLLoadStruct
        Dim ElementLivello As Integer = 0
        Dim ElementName As String = ""

        'Vettore Grafiche
        Dim RiStruct As XMLLoadRigaStruct = New XMLLoadRigaStruct
        Dim ColRighe As New Collection

        Try
            'Load the reader with the data file and ignore all white
            'space nodes.
            xmlR = New System.Xml.XmlTextReader(FileXML)
            ' Without a resolver, the reader does not fetch external resources named in the file.
            xmlR.XmlResolver = Nothing

            xmlR.WhitespaceHandling = System.Xml.WhitespaceHandling.None


            'Parse the file and display each of the nodes.
            While xmlR.Read()
                Dim M_Valore As String = ""
                Select Case xmlR.NodeType
                    Case System.Xml.XmlNodeType.Element
                        'Memorizzo livello
                        ElementLivello += 1
                        ElementName = xmlR.Name
                        ' Only the graphic queue is cleared here, so text rows added earlier stay
                        ' in wc_Rows.
                        If UCase(ElementName) = "DOCUMENTO" Then
                            'start document
                            DocStruct.Clean()
                            Call ClearCollection(ColRighe)
                            Call ClearCollection(Me.wc_GraphRows)

                        End If
                        ' A new RIGA defaults to type "T" after Clean.
                        If UCase(ElementName) = "RIGA" Then RiStruct.Clean()
                    Case System.Xml.XmlNodeType.EndElement
                        ElementName = xmlR.Name
                        If UCase(ElementName) = "DOCUMENTO" Then
                            For Each RiStruct In ColRighe
                                'Semplifico i dati
                                Dim M_GPr As GraphPrint = RiStruct.Riga
                                Select Case UCase(RiStruct.Tipo)
                                    Case "T"
                                        Call AddText(M_GPr.Text, M_GPr.X, M_GPr.Y, M_GPr.X_End, M_GPr.Y_End, M_GPr.FontName, M_GPr.FontSize, M_GPr.FontBold, M_GPr.FontItalic)
                                    Case "I"
                                        If M_GPr.FontSize = 0 Then M_GPr.FontSize = 100
                                        Call AddImage(M_GPr.Text, M_GPr.X, M_GPr.Y, M_GPr.X_End, M_GPr.Y_End, M_GPr.FontSize)
                                    Case "L"
                                        Call AddLine(M_GPr.X, M_GPr.Y, M_GPr.X_End, M_GPr.Y_End)
                                    Case "R"
                                        Call AddRect(M_GPr.X, M_GPr.Y, M_GPr.X_End, M_GPr.Y_End)
                                    Case "CB"
                                        Call AddBarCode(M_GPr.Text, M_GPr.X, M_GPr.Y)
                                    Case "AP"
                                        Call AddAfterPage()
                                End Select
                            Next
                            'STAMPO
                            XMLLoad_Stampa(DocStruct)
                        End If
                        If UCase(ElementName) = "RIGA" Then
                            Call ColRighe.Add(RiStruct)
                        End If
                        ElementLivello -= 1
                    Case System.Xml.XmlNodeType.Text
                        M_Valore = xmlR.Value
                        ' A value is assigned to the field named by the last element seen, and
                        ' values of other elements are ignored. PERCENT and FONTSIZE fill the same
                        ' field, so whichever comes later wins.
                        Select Case UCase(ElementName)
                            Case "NOMEFILE"
                                DocStruct.NomeFile = Conv(M_Valore, VariantType.String, "")
                            Case "TIPOFILE"
                                DocStruct.TipoFile = Conv(M_Valore, VariantType.String, "")
                            Case "TIPO"
                                RiStruct.Tipo = Conv(M_Valore, VariantType.String, "")
                            Case "TEXT"
                                RiStruct.Riga.Text = Conv(M_Valore, VariantType.String, "")
                            Case "FONTNAME"
                                RiStruct.Riga.FontName = Conv(M_Valore, VariantType.String, "")
                            Case "FONTSIZE"
                                RiStruct.Riga.FontSize = Conv(M_Valore, VariantType.Single, "")
                            Case "FONTBOLD"
                                RiStruct.Riga.FontBold = Conv(M_Valore, VariantType.Boolean, "")
                            Case "FONTITALIC"
                                RiStruct.Riga.FontItalic = Conv(M_Valore, VariantType.Boolean, "")
                            Case "X"
                                RiStruct.Riga.X = Conv(M_Valore, VariantType.Single, "")
                            Case "Y"
                                RiStruct.Riga.Y = Conv(M_Valore, VariantType.Single, "")
                            Case "X_END"
                                RiStruct.Riga.X_End = Conv(M_Valore, VariantType.Single, "")
                            Case "Y_END"
                                RiStruct.Riga.Y_End = Conv(M_Valore, VariantType.Single, "")
                            Case "PERCENT"
                                RiStruct.Riga.FontSize = Conv(M_Valore, VariantType.Single, "")
                        End Select
                End Select
            End While
        Catch ex As Exception
            ' Any read or parse error stops loading, then shows a message and logs it. Rows
            ' gathered for a DOCUMENTO that had not closed yet are never printed.
            Messaggio("Non caricato file " & FileXML & vbCrLf & "Probabilmente non sono stati assegnati i diritti di scrittura e modifica per scrivere il file " & FileXML & ". Eseguire AssegnaDirittiLan.bat.", "", True, False, False)
            Dim ERR As New Errore
            Call ERR.UnExpectedError(ErrInt.Stream_NoRead, "Non caricato file " & FileXML, Nothing, True, False)
        Finally
            'Close the XmlTextReader object.
            If Not (xmlR Is Nothing) Then
                xmlR.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Hook run at every closing DOCUMENTO. The base version ignores DocStruct and prints with the
    ''' application's default preview setting.
    ''' </summary>
    Protected Overridable Sub XMLLoad_Stampa(ByVal DocStruct As XMLLoadStruct)
        'Stampa frontespizio
        Call PrintDoc()
    End Sub

    ''' <summary>
    ''' File name and type read from NOMEFILE and TIPOFILE and handed to XMLLoad_Stampa for
    ''' overrides.
    ''' </summary>
    Protected Structure XMLLoadStruct
        Dim NomeFile As String
        Dim TipoFile As String

        Public Sub Clean()
            NomeFile = ""
            TipoFile = ""
        End Sub
    End Structure
    ''' <summary>
    ''' One RIGA: its type code and the entry fields parsed so far.
    ''' </summary>
    Protected Structure XMLLoadRigaStruct
        Dim Tipo As String
        Dim Riga As GraphPrint
        Public Sub Clean()
            Tipo = "T" 'Default text
            Riga.Clean()
        End Sub
    End Structure


End Class
