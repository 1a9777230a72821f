''' <summary>
''' Checks that DorroVo.Security.ExtractXmlFromP7M writes the XML held in a signed envelope to the
''' given path, and writes nothing for a file that is not signed. Each run works in a new folder
''' under the temp path, named with a fresh GUID so repeated or parallel runs never collide. The
''' Finally block deletes that folder even when an assertion fails. The envelope comes from the
''' base64 constant and is saved as f.xml.p7m, next to a plain-text g.p7m.
''' </summary>
Public Class SecurityTests

    ' A signed invoice envelope (DER) holding <FatturaElettronica versione="FPR12"/>, signed with a throwaway key.
    Private Const FirmatoP7M As String = "MIIB2gYJKoZIhvcNAQcCoIIByzCCAccCAQExDTALBglghkgBZQMEAgEwNQYJKoZIhvcNAQcBoCgEJjxGYXR0dXJhRWxldHRyb25pY2EgdmVyc2lvbmU9IkZQUjEyIi8+MYIBejCCAXYCAQEwKDAQMQ4wDAYDVQQDDAVGaXJtYQIUAO9+RAzib4aymCBI3oNGj/OWhSEwCwYJYIZIAWUDBAIBoIHkMBgGCSqGSIb3DQEJAzELBgkqhkiG9w0BBwEwHAYJKoZIhvcNAQkFMQ8XDTI2MTIxNDE5NDI0OFowLwYJKoZIhvcNAQkEMSIEIK+MlUKgtBUOh4PD+Z2maNyuQbFWWeQ5e6QTWh2r8VtiMHkGCSqGSIb3DQEJDzFsMGowCwYJYIZIAWUDBAEqMAsGCWCGSAFlAwQBFjALBglghkgBZQMEAQIwCgYIKoZIhvcNAwcwDgYIKoZIhvcNAwICAgCAMA0GCCqGSIb3DQMCAgFAMAcGBSsOAwIHMA0GCCqGSIb3DQMCAgEoMAoGCCqGSM49BAMCBEcwRQIhALG3eWRy3fH9hAnzSbFdCJt7VtXa9ixdFChJIRyxnKVSAiBhlytVkWDFjrh0PksMBjrMry8iX9yALdPdpIEaKLhzMg=="

    <Fact>
    Public Sub ExtractXmlFromP7M_WritesTheSignedXml_AndNothingForAnotherFile()
        Dim Cartella = Path.Combine(Path.GetTempPath(), "dorrovo_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Cartella)
        Try
            File.WriteAllBytes(Path.Combine(Cartella, "f.xml.p7m"), Convert.FromBase64String(FirmatoP7M))
            File.WriteAllText(Path.Combine(Cartella, "g.p7m"), "non firmato")

            DorroVo.Security.ExtractXmlFromP7M(Path.Combine(Cartella, "f.xml.p7m"), Path.Combine(Cartella, "f.xml"))
            DorroVo.Security.ExtractXmlFromP7M(Path.Combine(Cartella, "g.p7m"), Path.Combine(Cartella, "g.xml"))

            Assert.Equal("<FatturaElettronica versione=""FPR12""/>", File.ReadAllText(Path.Combine(Cartella, "f.xml")))
            Assert.False(File.Exists(Path.Combine(Cartella, "g.xml")))
        Finally
            Directory.Delete(Cartella, True)
        End Try
    End Sub

End Class
