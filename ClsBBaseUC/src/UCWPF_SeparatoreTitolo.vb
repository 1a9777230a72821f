''' <summary>
''' A title that separates the groups of a window: its text (Label) over a line. Tipo names the group's
''' style; the plain separator draws them all alike.
''' </summary>
Public Class UCWPF_SeparatoreTitolo
    Inherits UserControl

    Private ReadOnly Testo As New TextBlock With {.FontWeight = FontWeights.Bold}

    Public Sub New()
        Dim Pannello As New StackPanel
        Pannello.Children.Add(Testo)
        Pannello.Children.Add(New Separator)
        Content = Pannello
    End Sub

    Public Property Label As String
        Get
            Return Testo.Text
        End Get
        Set(ByVal value As String)
            Testo.Text = value
        End Set
    End Property

    Public Property Tipo As String = ""
End Class
