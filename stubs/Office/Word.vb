' Stand-in for Microsoft Word, a host program that IxleTro.MSOffice drives through COM
' (CreateObject("Word.Application")). It is not Word: a document is read and written as plain
' text, printing does nothing, and only the members that MSOffice calls are here.
Imports System.Runtime.InteropServices

Namespace Word

    <ProgId("Word.Application")>
    Public Class Application
        Public Visible As Boolean
        Public ReadOnly Documents As New Documents

        Public Sub Quit()
        End Sub
    End Class

    Public Class Documents
        Public Function Open(FileName As String, Optional [ReadOnly] As Boolean = False) As Document
            Return New Document(FileName, IO.File.ReadAllText(FileName))
        End Function
    End Class

    Public Class Document
        Private FileName As String
        Public ReadOnly Content As Range

        Friend Sub New(FileName As String, Text As String)
            Me.FileName = FileName
            Content = New Range With {.Text = Text}
        End Sub

        Public Sub Save()
            IO.File.WriteAllText(FileName, Content.Text)
        End Sub

        ''' <summary>The file format code is taken and the text is written as it is.</summary>
        Public Sub SaveAs(FileName As String, Optional FileFormat As Integer = 0)
            Me.FileName = FileName
            Save()
        End Sub

        Public Sub Close(Optional SaveChanges As Boolean = False)
            If SaveChanges Then Save()
        End Sub

        Public Sub PrintOut(Optional Background As Boolean = True)
        End Sub
    End Class

    Public Class Range
        Public Text As String
        Public ReadOnly Find As New Find(Me)
    End Class

    Public Class Find
        Private ReadOnly Owner As Range

        Friend Sub New(Owner As Range)
            Me.Owner = Owner
        End Sub

        ''' <summary>Replace 2 replaces every match, 1 the first; whole words are not part of a longer word.</summary>
        Public Function Execute(FindText As String, Optional MatchWholeWord As Boolean = False, Optional ReplaceWith As String = "", Optional Replace As Integer = 0) As Boolean
            Dim Pattern As String = Text.RegularExpressions.Regex.Escape(FindText)
            If MatchWholeWord Then Pattern = "(?<!\w)" & Pattern & "(?!\w)"
            Dim R As New Text.RegularExpressions.Regex(Pattern)
            Dim Found As Boolean = R.IsMatch(Owner.Text)
            If Found And Replace > 0 Then Owner.Text = R.Replace(Owner.Text, ReplaceWith.Replace("$", "$$"), If(Replace = 2, -1, 1))
            Return Found
        End Function
    End Class

End Namespace
