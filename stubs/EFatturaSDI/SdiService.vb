' Stand-in for the web service of an e-invoice exchange provider (the intermediary that forwards
' invoice XML files to the national exchange system), an outside server. It is not that service:
' a sent file is copied into the user's folder under the temp folder, and the outcome of a file
' is "OK" once it has been received there. Replies are the provider's: "OK" or an error text.
Public Class SdiService
    ''' <summary>Folder holding one folder of received files per user.</summary>
    Public Shared Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "EFatturaSDI")
    Private ReadOnly User As String
    Private ReadOnly Pwd As String

    Public Sub New(ByVal User As String, ByVal Pwd As String)
        Me.User = User
        Me.Pwd = Pwd
    End Sub

    Private Function Received(ByVal NomeFile As String) As String
        Return IO.Path.Combine(Root, User, IO.Path.GetFileName(NomeFile))
    End Function

    Public Function InviaFile(ByVal NomeFile As String) As String
        If User = "" Or Pwd = "" Then Return "Authentication failed"
        If Not IO.File.Exists(NomeFile) Then Return "File not found"
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Received(NomeFile)))
        IO.File.Copy(NomeFile, Received(NomeFile), True)
        Return "OK"
    End Function

    Public Function VerificaEsito(ByVal NomeFile As String) As String
        If User = "" Or Pwd = "" Then Return "Authentication failed"
        If Not IO.File.Exists(Received(NomeFile)) Then Return "File not received"
        Return "OK"
    End Function
End Class
