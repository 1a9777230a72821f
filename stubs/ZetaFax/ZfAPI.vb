' Stand-in for the ZetaFax fax server's API (COM ProgId "zfapi32.ZfAPI"), which MIVALIN.ZetaFax
' creates with CreateObject. It is not a fax server: Send writes the message (recipients, subject,
' text, attachments) as a text file into the user's out folder under the temp folder, where a
' test or a person can see what would have been faxed. Only the members ZetaFax calls are here.
Imports System.Runtime.InteropServices

Namespace zfapi32

    <ProgId("zfapi32.ZfAPI")>
    Public Class ZfAPI
        ''' <summary>Folder holding one out folder per user.</summary>
        Public Shared Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "zfapi32")

        Public Function Logon(ByVal User As String, ByVal Exclusive As Boolean) As ZfSession
            If String.IsNullOrWhiteSpace(User) Then Throw New ArgumentException("Unknown user")
            Return New ZfSession(IO.Path.Combine(Root, User.Trim.ToUpper, "OUT"))
        End Function
    End Class

    Public Class ZfSession
        Private ReadOnly OutDir As String

        Friend Sub New(ByVal OutDir As String)
            Me.OutDir = OutDir
        End Sub

        Public Function CreateNewMsg() As ZfMessage
            Return New ZfMessage(OutDir)
        End Function
    End Class

    Public Class ZfMessage
        Private ReadOnly OutDir As String
        Public ReadOnly Recipients As New ZfRecipients
        Public ReadOnly Files As New List(Of String)
        Public Subject As String = ""
        Public Text As String = ""
        Public Priority As Integer
        Public CoverSheet As String = ""
        Public Preview As Boolean
        Public Format As Integer

        Friend Sub New(ByVal OutDir As String)
            Me.OutDir = OutDir
        End Sub

        Public Sub Send()
            If Recipients.List.Count = 0 Then Throw New InvalidOperationException("No recipients")
            For Each F As String In Files
                If Not IO.File.Exists(F) Then Throw New IO.FileNotFoundException("Could not open file", F)
            Next
            IO.Directory.CreateDirectory(OutDir)
            Dim Lines As New List(Of String)
            For Each R As String In Recipients.List
                Lines.Add("To: " & R)
            Next
            Lines.Add("Subject: " & Subject)
            Lines.Add("CoverSheet: " & CoverSheet)
            For Each F As String In Files
                Lines.Add("File: " & F)
            Next
            Lines.Add("")
            Lines.Add(Text)
            IO.File.WriteAllLines(IO.Path.Combine(OutDir, Guid.NewGuid.ToString("N") & ".txt"), Lines)
        End Sub
    End Class

    Public Class ZfRecipients
        Friend ReadOnly List As New List(Of String)

        Public Sub AddFaxRecipient(ByVal Name As String, ByVal Organisation As String, ByVal FaxNumber As String)
            List.Add(Name & vbTab & Organisation & vbTab & FaxNumber)
        End Sub
    End Class

End Namespace
