''' <summary>The mail servers of an address (settings window, "Ricerca SMTP").</summary>
Public Class Global_ServerSMTP
    Public SMTP_Server As String = ""
    Public SMTP_Port As String = ""
    Public POP3_Server As String = ""
    Public POP3_Port As String = ""
    Public SecurityProtocol As String = ""
End Class

Public Module ServerSMTP
    ''' <summary>
    ''' Looks for the mail servers of the address's domain: the first of smtp./mail./domain that
    ''' answers on 587, 465 or 25 and of pop./pop3./mail. on 995 or 110. Nothing found leaves the fields empty.
    ''' </summary>
    Public Function RicercaServerSMTP(ByVal Email As String) As Global_ServerSMTP
        Dim R As New Global_ServerSMTP
        Dim Dominio As String = Trim(Mid(Email, InStr(Email, "@") + 1))
        If InStr(Email, "@") = 0 Or Dominio = "" Then Return R
        For Each H As String In {"smtp.", "mail.", ""}
            For Each P As String In {"587", "465", "25"}
                If R.SMTP_Server = "" AndAlso ServerRisponde(H & Dominio, P) Then
                    R.SMTP_Server = H & Dominio
                    R.SMTP_Port = P
                    R.SecurityProtocol = If(P = "25", "", If(P = "465", "SSL", "TLS 1.2"))
                End If
            Next
        Next
        For Each H As String In {"pop.", "pop3.", "mail."}
            For Each P As String In {"995", "110"}
                If R.POP3_Server = "" AndAlso ServerRisponde(H & Dominio, P) Then
                    R.POP3_Server = H & Dominio
                    R.POP3_Port = P
                End If
            Next
        Next
        Return R
    End Function

    Private Function ServerRisponde(ByVal Host As String, ByVal Porta As String) As Boolean
        Try
            Using C As New System.Net.Sockets.TcpClient
                Return C.ConnectAsync(Host, CInt(Porta)).Wait(3000) AndAlso C.Connected
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module
