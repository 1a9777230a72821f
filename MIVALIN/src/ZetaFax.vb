Imports ClsB_Base
Imports ClsB_Base.[Global]

Public Class ZetaFax

    Private Shadows oZfAPI                          ' As Object

    Sub New()
        ' Initialize ZDesktopMail's API.
        ' If you are accessing ZDesktopMail across
        ' a network ie. not on the local system, you
        ' should use the following statement for
        ' instantiation:
        '
        Try
            ' If creation fails, oZfAPI stays Nothing. Every later call then throws, and
            ' SendFax returns that error text.
            oZfAPI = CreateObject("zfapi32.ZfAPI")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the last name whose logon succeeded: first the application name, then the user
    ''' name cut to 8 characters. If both logons fail it keeps ADMINIST.
    ''' </summary>
    Private Function GetUtente() As String
        GetUtente = "ADMINIST"
        Try
            Dim Applicazione As String = [Global].APPLICATION_NAME
            Dim Sessione As Object = oZfAPI.Logon(Applicazione, False)
            GetUtente = Applicazione
        Catch ex As Exception

        End Try
        Try
            Dim Applicazione As String = Mid([Global].GBLUSER_NAME, 1, 8)
            Dim Sessione As Object = oZfAPI.Logon(Applicazione, False)
            GetUtente = Applicazione
        Catch ex As Exception

        End Try
    End Function

    Public Function SendFax(ByVal Destination As String, ByVal Organization As String, ByVal FaxNumber As String, ByVal Subject As String, ByVal Text As String, ByVal AttachFile As String) As String
        ' Create an empty message ...
        Try
            ' Log on as the ZDesktopMail user.
            Dim User = GetUtente()
            Dim Sessione As Object = oZfAPI.Logon(User, False)

            ' Now we'll create a new message.
            Dim oZfMsg As Object = Sessione.CreateNewMsg

            ' A blank recipient name takes the fax number, so the check below fails only when
            ' the number itself is missing.
            If Destination = "" Then Destination = FaxNumber

            ' Validation errors are returned as text rather than thrown. An empty return means
            ' the fax was sent.
            If [Global].Conv(FaxNumber) = "" Or [Global].Conv(Destination) = "" Then
                Dim Ris As String = [Global].Traduci("Numero Fax Obbligatorio")
                [Global].Messaggio(Ris)
                Return Ris
            End If

            ' Recipients is a collection and has several methods for adding
            ' one or more recipients to the message.  We'll add the fax recipient.
            oZfMsg.Recipients.AddFaxRecipient(Destination, Organization, FaxNumber)


            ' Set the properties of the message object.  In this example we'll
            ' specify only a few properties.  Please refer to the help file
            ' for a full explanation of all the properties.
            oZfMsg.Subject = Subject
            oZfMsg.Text = Text
            oZfMsg.Priority = 2
            ' The cover sheet is set only when the first 10 characters of the company name
            ' match exactly.
            If Mid([Global].COMPANY_NAME, 1, 10) = "DORRALOR" Then oZfMsg.CoverSheet = "COV"
            oZfMsg.Preview = True
            oZfMsg.Format = 1

            ' Add the file to the message's Files collection
            ' if it exists.
            If ClsB_Base.IO.IOExist(AttachFile) Then
                ' Format moves from 1 to 2 only when the attachment file exists. A missing
                ' path is skipped without notice, and the fax goes out with its text alone.
                oZfMsg.Format = 2
                oZfMsg.Files.Add(AttachFile)
            End If
            oZfMsg.Send()

            Return ""
        Catch ex As Exception
            ' The error is shown only outside web projects, but it is returned in both cases.
            If IsWebProject() = False Then
                Messaggio(ex.Message)
            End If
            Return ex.Message
        End Try
    End Function

End Class
