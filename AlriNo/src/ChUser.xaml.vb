Imports ClsB_Base.Global
Imports LormeTo

''' <summary>
''' Sign-in of a user of the table AN_UTENTE: True when name and password match.
''' </summary>
Public Class ChUser

    Sub New()
        InitializeComponent()
        txtUtente.Text = GBLUSER_NAME
        LabelUtente.Text = Traduci("Utente")
        LabelPassword.Text = Traduci("Password")
    End Sub

    Private Sub BTNCONFERMA_Click(sender As Object, e As RoutedEventArgs) Handles BTNCONFERMA.Click
        ' The program's own sign-in: it checks the password, loads the user's profile and tells the outcome.
        If Gea.CaricaUtenteWindows(txtUtente.Text, txtPassword.Password) Then DialogResult = True
    End Sub

End Class
