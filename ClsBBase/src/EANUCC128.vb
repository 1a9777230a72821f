' Encodes a code as UCC/EAN-128 bar widths with iTextSharp, returned as a string.
Imports iTextSharp.text.pdf
Public Class EANUCC128
    Public Function GetEANUCC128(ByVal Code As String) As String
        Dim b128 = New Barcode128
        ' Passing True selects UCC/EAN-128 encoding rather than plain Code 128.
        Dim str As String = Barcode128.GetRawText(Code, True)
        Dim b() As Byte = Barcode128.GetBarsCode128Raw(str)
        Return ConvByteArraySChr(b)
    End Function
End Class
