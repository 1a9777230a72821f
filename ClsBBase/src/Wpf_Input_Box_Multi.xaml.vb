' Shows a dialog of up to five labelled text boxes, each row filled from entries 1 to 5 of the
' caller's InputBoxMulti array. The constructor copies each entry's Description and Value into
' aIBM and the controls, and hides rows with an empty description. OK and Cancel set DialogResult.
' After the dialog closes, GetTxtInsert writes the edited texts back into aIBM and returns it.
' Index 0 of either array is never used.
Imports System.Windows

Public Class Wpf_Input_Box_Multi
    ''' <summary>
    ''' Working copies of the rows; only indices 1 to 5 are used, matching the caller's array.
    ''' </summary>
    Private aIBM(5) As InputBoxMulti
    Sub New(ByVal Header As String, iIBM() As InputBoxMulti, Optional ByVal AddMainBorder_Width As Integer = 0, Optional ByVal AddMainBorder_Height As Integer = 0)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        If Header = "" Then Header = APPLICATION_NAME
        ' Example: a header "Edit_wpf" gives "_WPF" after UCase, so the application name is shown
        ' instead.
        If UCase(Right$(Header, 4)) = "_WPF" Then Header = APPLICATION_NAME


        txtHeader.Text = Header


        For x As Integer = 1 To 5
            Dim msg As String = ""
            Dim ins As String = ""
            ' Any exception, such as a caller array shorter than six elements, is swallowed; if it
            ' occurs before the description is converted, msg stays empty and the row is hidden
            ' below.
            Try
                aIBM(x).Setdefault()
                aIBM(x).Description = iIBM(x).Description
                aIBM(x).Value = iIBM(x).Value

                msg = Conv(aIBM(x).Description, VariantType.String, "")
                ins = Conv(aIBM(x).Value, VariantType.String, "")
            Catch ex As Exception

            End Try

            Select Case x
                Case 1
                    txtMsg.Text = msg
                    TextInsert.Text = ins
                    ' A hidden row's text box still holds ins and is still read back by
                    ' GetTxtInsert.
                    If msg = "" Then
                        txtMsg.Visibility = Windows.Visibility.Hidden
                        TextInsert.Visibility = Windows.Visibility.Hidden
                    End If
                Case 2
                    txtMsg2.Text = msg
                    TextInsert2.Text = ins
                    If msg = "" Then
                        txtMsg2.Visibility = Windows.Visibility.Hidden
                        TextInsert2.Visibility = Windows.Visibility.Hidden
                    End If
                Case 3
                    txtMsg3.Text = msg
                    TextInsert3.Text = ins
                    If msg = "" Then
                        txtMsg3.Visibility = Windows.Visibility.Hidden
                        TextInsert3.Visibility = Windows.Visibility.Hidden
                    End If
                Case 4
                    txtMsg4.Text = msg
                    TextInsert4.Text = ins
                    If msg = "" Then
                        txtMsg4.Visibility = Windows.Visibility.Hidden
                        TextInsert4.Visibility = Windows.Visibility.Hidden
                    End If
                Case 5
                    txtMsg5.Text = msg
                    TextInsert5.Text = ins
                    If msg = "" Then
                        txtMsg5.Visibility = Windows.Visibility.Hidden
                        TextInsert5.Visibility = Windows.Visibility.Hidden
                    End If
            End Select
        Next

        ' Only positive extra sizes are applied. The header widens with the border so both keep
        ' the same width.
        If AddMainBorder_Width > 0 Then
            MainBorder.Width += AddMainBorder_Width
            txtHeader.Width += AddMainBorder_Width
        End If
        If AddMainBorder_Height > 0 Then MainBorder.Height += AddMainBorder_Height

        SetWindow(Me, "", True, False)


        txtHeader.Foreground = System.Windows.Media.Brushes.LightGray
        TextInsert.Focus()

        My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Hand)
    End Sub
    Private Sub Wpf_Input_Box_Multi_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Pending UI messages are processed before DialogResult is set, which closes a window
        ' shown with ShowDialog.
        DoEvents()

        Me.DialogResult = True
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.DialogResult = False
    End Sub
    Public Function GetTxtMsg() As Controls.TextBlock
        Return txtMsg
    End Function
    ''' <summary>
    ''' Copies all five box texts into aIBM's Value fields, hidden rows included, and returns the
    ''' array with the descriptions set in the constructor.
    ''' </summary>
    Public Function GetTxtInsert() As InputBoxMulti()
        aIBM(1).Value = Conv(TextInsert.Text, VariantType.String, "")
        aIBM(2).Value = Conv(TextInsert2.Text, VariantType.String, "")
        aIBM(3).Value = Conv(TextInsert3.Text, VariantType.String, "")
        aIBM(4).Value = Conv(TextInsert4.Text, VariantType.String, "")
        aIBM(5).Value = Conv(TextInsert5.Text, VariantType.String, "")

        Return aIBM
    End Function
    Private Sub Wpf_Input_Box_Multi_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp

    End Sub
End Class
