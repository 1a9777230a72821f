Imports ThoughtWorks.QRCode.Codec

''' <summary>
''' Reached by ClsB_Base.Reflection (QrCode_CreaFile, QrCode_LeggiFile) once ThoughtWorks.QRCode.dll
''' is in the application folder.
''' </summary>
Public Class ClsQRCode

    Public Sub QrCode_CreaFile(ByVal Testo As String, Optional ByVal NomeFile As String = "")
        ' With no file name, the image goes to QRCODE.JPG in the temp folder and replaces the
        ' previous one.
        If NomeFile = "" Then NomeFile = GetPath_Temp("") & "\" & "QRCODE.JPG"
        Dim Encoder As New QRCodeEncoder
        ' Using disposes the bitmap once it has been saved as JPEG.
        Using Img As System.Drawing.Bitmap = Encoder.Encode(Testo)
            Img.Save(NomeFile, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
    End Sub

    Public Function QrCode_LeggiFile(ByVal NomeFile As String) As String
        ' The bitmap is loaded from the file and disposed after decoding; the decoded text is
        ' returned.
        Using Img As New System.Drawing.Bitmap(NomeFile)
            Return New QRCodeDecoder().decode(New Data.QRCodeBitmapImage(Img))
        End Using
    End Function

End Class
