''' <summary>
''' Print of the article cards (MAGA21): the codes typed, separated by ";", are printed through
''' Maga.StampaSchedeLavorazione, which asks which kind of card.
''' </summary>
Public Class PrintCardsWindow
    Inherits System.Windows.Window

    Private TxtCodici As New System.Windows.Controls.TextBox

    Public Sub New()
        Dim P As New System.Windows.Controls.StackPanel With {.Margin = New System.Windows.Thickness(10)}
        P.Children.Add(New System.Windows.Controls.Label With {.Content = Traduci("Codici articolo (separati da ;)")})
        P.Children.Add(TxtCodici)
        ' IsDefault lets Enter in the text box start the print without clicking the button.
        Dim BtnStampa As New System.Windows.Controls.Button With {.Content = Traduci("Stampa"), .IsDefault = True, .Margin = New System.Windows.Thickness(0, 10, 0, 0)}
        AddHandler BtnStampa.Click, AddressOf BtnStampa_Click
        P.Children.Add(BtnStampa)
        Content = P
        ' Width is fixed while the height follows the content, so the window grows only
        ' vertically.
        Width = 400 : SizeToContent = System.Windows.SizeToContent.Height
        Title = Traduci("Stampa Schede")
    End Sub

    Private Sub BtnStampa_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim Lista As New Collection
        For Each C As String In Split(TxtCodici.Text, ";")
            ' Each code is trimmed and blank pieces are dropped, then ";" is put back on each one.
            ' For example, "A1; ;B2" gives "A1;" and "B2;".
            If Trim(C) <> "" Then Lista.Add(Trim(C) & ";")
        Next
        Dim MA As New Maga
        ' An empty list is still passed on.
        MA.StampaSchedeLavorazione("", Lista)
    End Sub
End Class
