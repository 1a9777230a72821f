Imports ClsB_Base.Global
Imports LormeTo

''' <summary>
''' Sign-in of a user of the table AN_UTENTE (Permessi): True when name and password match.
''' </summary>
Public Class ChUser

    Sub New()
        InitializeComponent()
        txtUtente.Text = GBLUSER_NAME
        LabelUtente.Text = Traduci("Utente")
        LabelPassword.Text = Traduci("Password")
    End Sub

    Private Sub BTNCONFERMA_Click(sender As Object, e As RoutedEventArgs) Handles BTNCONFERMA.Click
        Dim PM As New Permessi(Conv(txtUtente.Text, VariantType.String, ""))
        If PM.Exist And PM.PasswordVerify(txtPassword.Password) Then
            GBLUSER_NAME = Conv(txtUtente.Text, VariantType.String, "")
            DialogResult = True
        Else
            Messaggio(Traduci("Utente o password non validi"))
        End If
    End Sub

End Class
