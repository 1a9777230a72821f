' Stand-in for the vendor's licence server (premium licence, registration and service files).
' That server cannot be reached here: this stand-in answers every request with a refusal
' (no licence, no key, no service data) and keeps nothing. It makes no key.
Public Class LicenceServer

    ''' <summary>Licence verification: the answer would list the premium functions granted; always none.</summary>
    Public Shared Function VerifyPremiumLicence(ByVal CodIdent As String, ByVal PremiumKey As String, ByVal Version As String) As String
        Return ""
    End Function

    ''' <summary>Service file of a customer code: none is held.</summary>
    Public Shared Function ReadServiceFile(ByVal CodCli As String) As String
        Return ""
    End Function

    ''' <summary>Writing a service file is refused.</summary>
    Public Shared Function WriteServiceFile(ByVal CodCli As String, ByVal Prefisso As String, ByVal Contenuto As String) As Boolean
        Return False
    End Function

End Class
