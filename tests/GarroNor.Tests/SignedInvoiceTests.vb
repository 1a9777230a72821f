Imports GarroNor

''' <summary>A signed e-invoice (.p7m) unwrapped to its XML by the library's job below the windows.</summary>
Public Class SignedInvoiceTests

    ''' <summary>DER element: tag, short length, value.</summary>
    Private Function Der(ByVal Tag As Byte, ByVal Value As Byte()) As Byte()
        Dim R As New List(Of Byte) From {Tag, CByte(Value.Length)}
        R.AddRange(Value)
        Return R.ToArray
    End Function

    <Fact>
    Public Sub SignedInvoice_WithUpperCaseExtension_IsUnwrappedToItsXml()
        Dim Xml As String = "<FatturaElettronica versione=""FPR12""/>"
        ' a signed-data envelope carrying the invoice (signature part left empty)
        Dim OidData As Byte() = {&H6, 9, &H2A, &H86, &H48, &H86, &HF7, &HD, 1, 7, 1}
        Dim OidSigned As Byte() = {&H6, 9, &H2A, &H86, &H48, &H86, &HF7, &HD, 1, 7, 2}
        Dim Encap As Byte() = Der(&H30, OidData.Concat(Der(&HA0, Der(&H4, System.Text.Encoding.UTF8.GetBytes(Xml)))).ToArray)
        Dim Signed As Byte() = Der(&H30, (New Byte() {2, 1, 1}).Concat(Der(&H31, {})).Concat(Encap).Concat(Der(&H31, {})).ToArray)
        Dim Dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "SignedInvoiceTests")
        System.IO.Directory.CreateDirectory(Dir)
        Dim P7M As String = System.IO.Path.Combine(Dir, "IT01234567890_00001.xml.P7M")
        System.IO.File.WriteAllBytes(P7M, Der(&H30, OidSigned.Concat(Der(&HA0, Signed)).ToArray))

        Dim Out As String = ALRINO.VerificaSeP7M_EstraiXML(P7M)

        ' the invoice is read from the extracted XML, not from the signed envelope
        Assert.NotEqual(P7M, Out)
        Assert.Equal(Xml, System.IO.File.ReadAllText(Out))
    End Sub

End Class
