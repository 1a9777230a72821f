Imports ClsB_Base.Global

''' <summary>
''' Choice of the company: each company is a settings file (*.XML) in DATI; the one chosen becomes
''' APPLICATION_CONFIG, which SetAzienda then loads.
''' </summary>
Public Class ChEnterprise

    Sub New()
        InitializeComponent()
        Dim ArrAz() As String = ClsB_Base.IO.IOGetFileList(APPLICATION_PATH & "\DATI", "XML")
        If ArrAz IsNot Nothing Then
            For Each Az As String In ArrAz
                ListAziende.Items.Add(Az)
                If UCase(Az) = UCase(APPLICATION_CONFIG) Then ListAziende.SelectedItem = Az
            Next
        End If
    End Sub

    Private Sub BTNCONFERMA_Click(sender As Object, e As RoutedEventArgs) Handles BTNCONFERMA.Click, ListAziende.MouseDoubleClick
        If ListAziende.SelectedItem Is Nothing Then Exit Sub
        APPLICATION_CONFIG = ListAziende.SelectedItem
        DialogResult = True
    End Sub

End Class
