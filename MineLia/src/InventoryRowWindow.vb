''' <summary>
''' Row of a physical inventory (article, variant, quantity, serial numbers, note), opened as a
''' dialog by InventoryManagementWindow: Riga in, Riga out when confirmed.
''' </summary>
Public Class InventoryRowWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' The caller must set Riga before the window loads, because the Loaded handler reads its
    ''' fields straight away and a Nothing row would throw there.
    ''' </summary>
    Public Riga As Inventario_Riga
    Private TxtCodArt, TxtVar, TxtQta, TxtMatricole, TxtNote As System.Windows.Controls.TextBox

    Public Sub New()
        Dim P As New System.Windows.Controls.StackPanel With {.Margin = New System.Windows.Thickness(10)}
        TxtCodArt = AddField(P, "Articolo")
        TxtVar = AddField(P, "Variante")
        TxtQta = AddField(P, "Quantità")
        TxtMatricole = AddField(P, "Matricole")
        TxtNote = AddField(P, "Note")
        ' IsDefault lets Enter confirm, and IsCancel on Annulla lets Escape close the dialog with
        ' a false result, leaving Riga untouched.
        Dim BtnOk As New System.Windows.Controls.Button With {.Content = Traduci("Conferma"), .IsDefault = True, .Margin = New System.Windows.Thickness(0, 10, 0, 0)}
        AddHandler BtnOk.Click, AddressOf BtnOk_Click
        P.Children.Add(BtnOk)
        Dim BtnAnnulla As New System.Windows.Controls.Button With {.Content = Traduci("Annulla"), .IsCancel = True}
        P.Children.Add(BtnAnnulla)
        Content = P
        ' The width is fixed and the height grows to fit the stacked fields.
        Width = 400 : SizeToContent = System.Windows.SizeToContent.Height
        Title = Traduci("Riga Inventario")
        AddHandler Loaded, AddressOf InventoryRowWindow_Loaded
    End Sub

    ''' <summary>
    ''' Each call appends a translated label and then its text box, so the order of calls in the
    ''' constructor sets the order on screen.
    ''' </summary>
    Private Function AddField(ByVal P As System.Windows.Controls.StackPanel, ByVal Caption As String) As System.Windows.Controls.TextBox
        P.Children.Add(New System.Windows.Controls.Label With {.Content = Traduci(Caption)})
        Dim T As New System.Windows.Controls.TextBox
        P.Children.Add(T)
        Return T
    End Function

    Private Sub InventoryRowWindow_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
        TxtCodArt.Text = Riga.CodArt
        TxtVar.Text = Riga.Var
        TxtQta.Text = Conv(Riga.Qta.Qta, VariantType.String, "")
        TxtMatricole.Text = Riga.Matricole
        TxtNote.Text = Riga.Note
    End Sub

    ''' <summary>
    ''' Edits reach Riga only here, and setting DialogResult closes the dialog and returns True to
    ''' the caller.
    ''' </summary>
    Private Sub BtnOk_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Riga.CodArt = TxtCodArt.Text
        Riga.Var = TxtVar.Text
        Riga.Qta.Qta = Conv(TxtQta.Text, VariantType.Single, 0)
        Riga.Matricole = TxtMatricole.Text
        Riga.Note = TxtNote.Text
        DialogResult = True
    End Sub
End Class
