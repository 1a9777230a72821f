' Stand-in for the ThoughtWorks QR code library (ThoughtWorks.QRCode.dll), which the registry does
' not serve. Only the members MIVALIN.ClsQRCode calls are here; the encoding and decoding are done
' by ZXing.Net.
Imports System.Drawing
Imports ZXing

Namespace Codec

    Public Class QRCodeEncoder
        ''' <summary>Pixels per module.</summary>
        Public QRCodeScale As Integer = 4

        Public Function Encode(ByVal content As String) As Bitmap
            Dim W As New BarcodeWriter With {.Format = BarcodeFormat.QR_CODE}
            W.Options = New ZXing.QrCode.QrCodeEncodingOptions With {.CharacterSet = "UTF-8", .Margin = 4, .Width = 1, .Height = 1}
            Dim Size As Integer = W.Encode(content).Width * QRCodeScale
            W.Options.Width = Size
            W.Options.Height = Size
            Return W.Write(content)
        End Function
    End Class

    Public Class QRCodeDecoder
        ''' <summary>Throws when the image holds no readable QR code.</summary>
        Public Function decode(ByVal qrCodeImage As Data.QRCodeBitmapImage) As String
            Dim R As New BarcodeReader
            R.Options.PossibleFormats = New List(Of BarcodeFormat) From {BarcodeFormat.QR_CODE}
            R.Options.TryHarder = True
            Dim Ris As Result = R.Decode(qrCodeImage.Image)
            If Ris Is Nothing Then Throw New InvalidOperationException("No QR code found in the image")
            Return Ris.Text
        End Function
    End Class

End Namespace

Namespace Codec.Data

    Public Class QRCodeBitmapImage
        Friend ReadOnly Image As Bitmap

        Public Sub New(ByVal image As Bitmap)
            Me.Image = image
        End Sub
    End Class

End Namespace
