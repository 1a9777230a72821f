''' <summary>
''' Routes the sending of an electronic-invoice XML file, and the later outcome check, to a provider
''' chosen by the destination code that Auth stores, so Auth must run before either call. Only code
''' "H348Q01" reaches a web service, which builds a new EFatturaSDI.SdiService from the stored user
''' and password on every call. An empty code, "0000000" or any other code returns an Italian
''' message string instead.
''' </summary>
Public Class ClsEFattura
    Private CodDest As String = ""
    Private User As String = ""
    Private Pwd As String = ""
    Public Sub New()

    End Sub
    Public Sub Auth(ByVal iCodDest As String, ByVal iUser As String, ByVal iPWD As String)
        CodDest = iCodDest
        User = iUser
        Pwd = iPWD
    End Sub
    Public Function InviaFileXML(ByVal NomeFile As String) As String
        Try
            Select Case CodDest
                Case "H348Q01"
                    Return H348Q01_InviaFileXML(NomeFile)
                Case "", "0000000"
                    Return "Inserire nelle Impostazioni il Codice Destinazione del provider"
                Case Else
                    Return "Il provider non dispone di Web Service o questo non è gestito"
            End Select

        Catch ex As Exception

        End Try
        ' Reached only when the dispatch throws; the exception is swallowed and the caller
        ' receives an empty string.
        Return ""
    End Function

    Public Function VerificaEsito(ByVal NomeFile As String) As String
        Try
            Select Case CodDest
                Case "H348Q01"
                    Return H348Q01_VerificaEsito(NomeFile)
                Case "", "0000000"
                    Return "Inserire nelle Impostazioni il Codice Destinazione del provider"
                Case Else
                    Return "Il provider non dispone di Web Service o questo non è gestito"
            End Select

        Catch ex As Exception

        End Try
        ' As in InviaFileXML, an exception from the outcome check yields an empty string.
        Return ""
    End Function

    Private Function H348Q01_InviaFileXML(ByVal NomeFile As String) As String
        Return New EFatturaSDI.SdiService(User, Pwd).InviaFile(NomeFile)
    End Function

    Private Function H348Q01_VerificaEsito(ByVal NomeFile As String) As String
        Return New EFatturaSDI.SdiService(User, Pwd).VerificaEsito(NomeFile)
    End Function
End Class
