Partial Public Class PrinterDoc : Inherits Printer
    Public FileName_PDF As String = ""
    Public ViewFile As Boolean = True
    Public PrintDocument_Buffer() As Byte = Nothing
    Public Function GetPrintDocument_Buffer() As Byte()
        Return PrintDocument_Buffer
    End Function

    Public Sub New()
        MyBase.new(Printer.TypePrint.Graphic)
    End Sub
    Public Sub New(PrintType As Printer.TypePrint, Optional ByVal iLandScape As Boolean = False)
        MyBase.new(PrintType, iLandScape)
    End Sub
    Public Sub SetType_Doc(PrintType As Printer.TypePrint)
        Call SetType(PrintType)
    End Sub

    Public Function PrintDoc_Office(Optional ByVal FileName As String = "", _
                             Optional ByVal TipoDoc As DocRtfPdf.TypeDoc = DocRtfPdf.TypeDoc.Pdf, _
                             Optional ByVal Page As Object = Nothing, _
                             Optional ByVal NOT_USED As Boolean = False, _
                             Optional ByVal InsertPageNumber As Boolean = False, _
                             Optional ByVal IndirizzoEmailDestinatario As String = "", _
                             Optional ByVal EmailSubject As String = "", _
                             Optional ByVal EmailBody As String = "") As Integer
        ' ------------------------------------------------------------------------------------
        ' --- Scrive le stringhe in una rtf in modo da avere un risultato WYSIWYG
        ' ------------------------------------------------------------------------------------

        GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Starting .." & vbCrLf

        If FileName = "" Then FileName = FileName_PDF

        Dim Cls As GraphPrint

        Dim xRtfPdf As DocRtfPdf = Nothing
        Dim iRow As Integer = 0

        '--- Se ultimo rigo impostato AFTER_PAGE allora lo tolgo
        Try
            If wc_GraphRows.Item(wc_GraphRows.Count).Text = "*AFTER PAGE*" Then wc_GraphRows.Remove(wc_GraphRows.Count)
        Catch ex As Exception
        End Try

        '--- Apertura file stream PDF RTF o HTML
        GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Initializing Document" & vbCrLf
        If IndirizzoEmailDestinatario <> "" Then
            GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Initializing Document For Email" & vbCrLf
            Dim MaxLengthBuffer As Long = 20000
            xRtfPdf = New DocRtfPdf(TipoDoc, DocRtfPdf.StreamToCreate.Memory, "", MaxLengthBuffer)
        ElseIf IsWebProject() Then
            GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Initializing Document WebProject" & vbCrLf
            Dim MaxLengthBuffer As Long = 20000
            xRtfPdf = New DocRtfPdf(TipoDoc, DocRtfPdf.StreamToCreate.Memory, "", MaxLengthBuffer)
        ElseIf IsWebService() Then
            GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Initializing Document WebService" & vbCrLf
            If FileName = "STREAM" Then
                Dim MaxLengthBuffer As Long = 20000
                xRtfPdf = New DocRtfPdf(TipoDoc, DocRtfPdf.StreamToCreate.Memory, "", MaxLengthBuffer)
            Else
                Call IOCreateDirectory(IOFileProperty_Path(FileName))
                Dim MaxLengthBuffer As Long = 20000
                xRtfPdf = New DocRtfPdf(TipoDoc, DocRtfPdf.StreamToCreate.File, FileName, MaxLengthBuffer)
            End If
        Else
            GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Initializing Document Normal" & vbCrLf
            If FileName = "" Then
                Dim FN As String = "STAMPA.PDF"
                If Conv(GBLUSER_NAME, VariantType.String, "") <> "" Then FN = "STAMPA_" + Conv(GBLUSER_NAME, VariantType.String, "") + ".PDF"
                FileName = GetPath_Export("") & "\" & FN
            End If
            Call IOCreateDirectory(IOFileProperty_Path(FileName))
            Dim MaxLengthBuffer As Long = 20000
            xRtfPdf = New DocRtfPdf(TipoDoc, DocRtfPdf.StreamToCreate.File, FileName, MaxLengthBuffer)
        End If

        GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Setup" & vbCrLf
        Call xRtfPdf.SetFontsize_base(ChrPerRow, MaxRowsPerPage)

        '--- Ciclo individuando quali rows sono sulla stessa pagina
        iRow = 0
        Dim Bff As String = Nothing

        '--- Setting dell'Header
        GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Setting Header" & vbCrLf
        If PaperSize_Height <> 0 And PaperSize_Width <> 0 Then xRtfPdf.ResizePage(PaperSize_Width, PaperSize_Height)
        Call xRtfPdf.SetLandScape(Me.wPageLandScape(1))
        If TypeOfPrint = 1 Then
            If wc_Rows_Header.Count > 0 Then xRtfPdf.AddHeaderFooter(DocRtfPdf.HeaderOrFooter.Header, wc_Rows_Header, "", 12, False, False)
        End If

        '--- Setting del footer
        GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Setting Footer" & vbCrLf
        If TypeOfPrint = 1 Then
            If wc_Rows_Footer.Count > 0 Or InsertPageNumber = True Then
                xRtfPdf.AddHeaderFooter(DocRtfPdf.HeaderOrFooter.Footer, wc_Rows_Footer, "", 12, InsertPageNumber, False)
            End If
        End If

        GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Setting Body" & vbCrLf
        Dim RipPage As Integer = 1
        If TypeOfPrint = 1 Then

            For w_ContRows = 1 To wc_Rows.Count
                Bff = wc_Rows(w_ContRows)
                If Bff = "*AFTER PAGE*" Then
                    Call PrintDoc_Office_Sponsor(xRtfPdf)
                    RipPage += 1
                    Call xRtfPdf.SetLandScape(Me.wPageLandScape(RipPage))
                    iRow = 0
                    Call xRtfPdf.NewPage()
                End If
                If Bff <> "*AFTER PAGE*" Then
                    xRtfPdf.AddParagraph(Conv(Bff, VariantType.String, ""), "", 12, False)
                    iRow += 1
                    If MaxRowsPerPage > 0 Then
                        If iRow > (MaxRowsPerPage + 3) Then
                            Call PrintDoc_Office_Sponsor(xRtfPdf)
                            RipPage += 1
                            Call xRtfPdf.SetLandScape(Me.wPageLandScape(RipPage))
                            iRow = 0
                            Call xRtfPdf.NewPage()
                        End If
                    End If
                End If
            Next

        Else

            For w_ContRows = 1 To wc_GraphRows.Count

                Try
                    Cls = CType(wc_GraphRows(w_ContRows), GraphPrint)

                    If Cls.Text = "*AFTER PAGE*" Then
                        Call PrintDoc_Office_Sponsor(xRtfPdf)
                        RipPage += 1
                        Call xRtfPdf.SetLandScape(Me.wPageLandScape(RipPage))
                        xRtfPdf.NewPage()
                    Else
                        If Left(Cls.Text, Len(PrefissoBarCode)) = PrefissoBarCode Then
                            Dim TipoBarCode As String = Mid(Cls.Text, Len(PrefissoBarCode) + 1, 10)
                            Dim Barcode As String = Mid(Cls.Text, Len(PrefissoBarCode) + 11)
                            xRtfPdf.AddBarCode(Barcode, Cls.X, Cls.Y, TipoBarCode, Cls.X_End, Cls.Y_End)
                        ElseIf Left(Cls.Text, Len(PrefissoImage)) = PrefissoImage Then
                            Dim Percent As Single = 100
                            If Cls.FontSize > 0 Then Percent = Cls.FontSize
                            If Percent = 100 Then
                                Dim DimensionFile() As Byte = ConvFileToByteArray(Mid(Cls.Text, Len(PrefissoImage) + 1))
                                Percent = Me.PrintDoc_OfficeGetPercentFromFileDimension(DimensionFile, Cls.X_End - Cls.X, Cls.Y_End - Cls.Y)
                            End If
                            xRtfPdf.AddImage(Mid(Cls.Text, Len(PrefissoImage) + 1), Cls.X, Cls.Y, Cls.X_End, Cls.Y_End, Percent)

                        ElseIf Left(Cls.Text, Len(PrefissoPDFSfondo)) = PrefissoPDFSfondo Then

                            Try
                                Dim BufferFile As String = Mid(Cls.Text, Len(PrefissoPDFSfondo) + 1)
                                Dim BA As Byte() = Printer_CollImageByteArray(BufferFile)

                                Dim Percent As Single = 100
                                If Cls.FontSize > 0 Then Percent = Cls.FontSize
                                If Percent = 100 Then
                                    Percent = Me.PrintDoc_OfficeGetPercentFromFileDimension(BA, Cls.X_End - Cls.X, Cls.Y_End - Cls.Y)
                                End If

                                xRtfPdf.AddImageAsByteArray(BA, Cls.X, Cls.Y, Cls.X_End, Cls.Y_End, Percent)

                            Catch ex As Exception
                            End Try

                        ElseIf Left(Cls.Text, Len(PrefissoLine)) = PrefissoLine Then

                            Try
                                xRtfPdf.Line(Cls.X, Cls.Y, Cls.X_End, Cls.Y_End, Cls.ForeColor, Cls.BackColor)
                            Catch ex As Exception
                            End Try

                        ElseIf Left(Cls.Text, Len(PrefissoBackColor)) = PrefissoBackColor Then
                            If Cls.FontName = "TEXT" Then
                                Cls.X -= 0.05
                                Cls.Y -= 0.05
                                If Cls.FontBold Then
                                    Cls.X_End -= (Cls.X_End - Cls.X) / 6
                                    Cls.Y_End -= 0.15
                                End If
                            End If
                            xRtfPdf.DrawBackColor(Cls.X, Cls.Y, Cls.X_End, Cls.Y_End, Cls.ForeColor, Cls.BackColor)
                        Else
                            xRtfPdf.WriteString(Cls.Text, Cls.FontName, Cls.FontSize, Cls.X, Cls.Y, Cls.FontBold, Cls.FontItalic, Cls.ForeColor, Cls.BackColor)
                        End If
                    End If

                Catch ex As Exception
                End Try

            Next
        End If
        '--- Chiusa la stampa 

        '--- Stampo lo sponsor
        GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Closing document" & vbCrLf
        Call PrintDoc_Office_Sponsor(xRtfPdf)
        ' --- Chiusura file

        xRtfPdf.CloseDocument()

        '--- Chiusura file stream e stampa della rtf

        '--- Se web project va in Load della pagina
        If IsWebProject() Then
            GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office : IsWebProject" & vbCrLf

            '--- Se web Service non apre nessuna pagina ma legge un buffer e lo restituisce
        ElseIf IsWebService() Then
            GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office : IsWebService" & vbCrLf

        Else
            GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office : Desktop" & vbCrLf
        End If
        '--- Stampa del file
        Dim Trovato As Boolean = True
        Try
            '------------------------------------------------------------------------
            '--- Invio EMail
            '-------------------------------------------------------------------------

            If IndirizzoEmailDestinatario <> "" Then

                GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Print As Email" & vbCrLf

                Dim BufferDoc As Byte() = xRtfPdf.GetBuffer()
                Dim MemStream As System.IO.Stream = Nothing
                Try
                    MemStream = New System.IO.MemoryStream(BufferDoc)
                Catch ex As Exception
                    Dim vuoto As String = ""
                End Try

                Dim NomeFile As String = "Fattura.pdf"
                Call InvioEMail(GetCOMPANY_EMAIL(), IndirizzoEmailDestinatario, EmailSubject, EmailBody, "", "", "", "", False, False, False, False, "", False, Net.Mail.MailPriority.Normal, 0, False, False, MemStream, NomeFile)

                '------------------------------------------------------------------------
                '--- Web Project
                '-------------------------------------------------------------------------
            ElseIf IsWebProject() Then
                GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Print As WebProject" & vbCrLf

                If Page Is Nothing Then
                    Dim BA As Byte() = xRtfPdf.GetBuffer()
                    Dim MT As String = xRtfPdf.GetTypeDoc()
                    Call WebLoadPageFromByte(BA, MT, False)
                Else
                    Try
                        xRtfPdf.PostFile(Page)
                    Catch ex As Exception
                        Trovato = False
                    End Try
                End If
                PrintDocument_Buffer = xRtfPdf.GetBuffer()
                xRtfPdf.CloseDocument()

                '------------------------------------------------------------------------
                '--- Web Services
                '-------------------------------------------------------------------------
            ElseIf IsWebService() Then
                GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Print As WebServices" & vbCrLf
                Try
                    Dim ts As String = xRtfPdf.GetBuffer().Length
                    GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office BufferLength : " & ts & vbCrLf
                Catch ex As Exception
                End Try
                PrintDocument_Buffer = xRtfPdf.GetBuffer()
                xRtfPdf.CloseDocument()

                '------------------------------------------------------------------------
                '--- Desktop
                '-------------------------------------------------------------------------
            Else
                GBL_WORKING_MONITOR &= "    Printer.PrintDoc_Office Print As Desktop Project" & vbCrLf
                xRtfPdf.CloseDocument()

                '--- Se il documento è stampabile viene aperto per la stampa
                If ViewFile Then
                    If GBL_PRINTPDF_NOOPEN Then
                        Call Messaggio(xRtfPdf.FileName_Create + vbCrLf + vbCrLf + Traduci("è stato creato correttamante" & vbCrLf & "l'apertura del file è disattivata su richiesta dell'utente", GlobalLanguage.Unknown, True, True, False), "", True, False, False)
                        GBL_PRINTPDF_NOOPEN = False
                    Else
                        Call ExecuteWinCmd(xRtfPdf.FileName_Create, "", False, True)
                    End If
                End If
            End If

        Catch ex As Exception
            If Trovato Then
                Dim Spiegazione As String = "La stampa non è riuscita. "
                Spiegazione &= "Possibili cause : "
                Spiegazione &= "La stampa contiene un tipo di font che non è gestito in PDF"
                GBL_WORKING_MONITOR &= ex.Message & vbCrLf
            End If
        End Try
    End Function
    Function PrintDoc_OfficeGetPercentFromFileDimension(BA As Byte(), WidthArea As Single, HeightArea As Single) As Single
        ' Fa un resize dell' immagine se l'immagine è troppo grande
        Dim Percent As Single = 100
        Try
            If GetImageDimensionFromByteArray(BA, True) Then
                If Not BA Is Nothing And WidthArea > 0 And HeightArea > 0 Then

                    Dim PercentW As Single = 100
                    Dim PercentH As Single = 100

                    If GetImageDimensionFromByteArray_Width > WidthArea Then
                        PercentW = Arrotonda(WidthArea / GetImageDimensionFromByteArray_Width * 100, 1, False)
                    End If

                    If GetImageDimensionFromByteArray_Height > HeightArea Then
                        PercentH = Arrotonda(HeightArea / GetImageDimensionFromByteArray_Height * 100, 1, False)
                    End If
                    If PercentH > PercentW Then
                        Percent = PercentW
                    Else
                        Percent = PercentH
                    End If
                    ' da mm into centimetri e poi in pixel (72 DPI ma va rapportato a 96 DPI)
                    Percent = Arrotonda(Percent / 133.33 * 100, 1, False)
                End If
            End If
        Catch ex As Exception
        End Try
        Return Percent

    End Function
    Sub PrintDoc_Office_Sponsor(Doc As DocRtfPdf)
        If IsLabel = 0 Then

            Dim PrintSponsor As Boolean = True
            If InStr(COMPANY_ALTREINFO, "*NOSPONSOR*") > 0 Then PrintSponsor = False
            If InStr(COMPANY_ALTREINFO, "*NOPRINTEDBY*") > 0 Then PrintSponsor = False

            If PrintSponsor Then
                Dim Pos As Integer = 27
                If PaperSize_Height > 0 Then
                    Pos = PaperSize_Height - 0.3
                End If
                Dim Stm As String = "Printed by  " & VENDOR_SITE
                Stm = Stm.Replace("http://www.", "")

                Doc.WriteString(Stm, "", 7, 1.1, Pos, True, False, Nothing, Nothing)
            End If
        End If
    End Sub
    Public Overrides Sub ResizePage(PageWidth As Single, PageHeight As Single)
        PaperSize_Height = PageHeight
        PaperSize_Width = PageWidth
    End Sub

    Protected Overrides Sub XMLLoad_Stampa(ByVal DocStruct As XMLLoadStruct)

        '<ROW
        '   FileName = ""
        '   TipoAllegato='PDF || RTF || HTML'
        '   Descrizione=''
        '
        '   PageSize='A4'
        '   landscape='1'
        '   MarginTop = '2.9mm'
        '   MarginLeft = '2.8mm'
        '   MarginRight = '2.8mm'
        '   MarginBottom = '2.86mm'

        '   TitoloFinestra='Fattura N° 999 del 03/11/2011 - ClienteXX'
        '/>

        Select Case UCase(DocStruct.TipoFile)
            Case "PDF"
                '--- Personalizzazioni PAGE
                Call PrintDoc_Office(DocStruct.NomeFile, DocRtfPdf.TypeDoc.Pdf)
            Case "RTF"
                Call PrintDoc_Office(DocStruct.NomeFile, DocRtfPdf.TypeDoc.Rtf)
            Case Else
                Call PrintDoc(Nothing)
        End Select
    End Sub

End Class
