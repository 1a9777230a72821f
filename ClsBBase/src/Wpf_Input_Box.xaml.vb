' Shows a modal WPF prompt that asks the user for a text response. The constructor fills the
' header, message and default answer, then sizes the window to fit the message. The caller shows
' the dialog with ShowDialog, checks the DialogResult set by the OK or Cancel handler, and then
' reads the typed text through GetTxtInsert. Pressing the left mouse button anywhere on the window
' lets the user drag it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class Wpf_Input_Box

    Sub New(ByVal Msg As String, Optional ByVal Header As String = "", Optional ByVal DefaultResponse As String = "", Optional ByVal Multiline As Boolean = False)

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()


        ' An empty header, or one ending in "_WPF" in any letter case, is replaced by
        ' APPLICATION_NAME.
        If Header = "" Then
            Header = APPLICATION_NAME
        End If

        ' vedo se devo togliere _WPF :
        If UCase(Right(Header, 4)) = "_WPF" Then
            Header = APPLICATION_NAME
        End If

        txtHeader.Text = Header
        TextInsert.Text = DefaultResponse
        txtMsg.Text = Msg

        Dim LI As Integer
        Dim XX As Integer
        Dim YY As Integer
        Dim AddX As Integer = 0
        Dim AddY As Integer = 0
        Dim newMsg As String

        LI = NRigheCampoMemo(Msg)

        If Multiline = True Then
            ' With OK no longer the default button, Enter adds a new line instead of closing the
            ' box.
            btnOk.IsDefault = False
            TextInsert.TextWrapping = System.Windows.TextWrapping.Wrap
            TextInsert.AcceptsReturn = True
            TextInsert.VerticalScrollBarVisibility = ScrollBarVisibility.Auto

            TextInsert.VerticalAlignment = System.Windows.VerticalAlignment.Stretch

            'gestione numero righe (posso inserire 2 righe di default):
            If LI > 1 Then
                ' Each count above 1 pushes the text box down by 15, so a value of 4 adds 45 to
                ' its top margin.
                Dim t As Thickness = New Thickness
                t = TextInsert.Margin
                For XX = 2 To LI
                    t.Top = t.Top + 15
                Next
                TextInsert.Margin = t
            End If

            AddX = 100
            AddY = 50
        End If


        'ADATTO la X  e la Y del box al testo:
        'me la cavo mettendo dimensioni fisse:
        For XX = 55 To 125 Step 10
            ' Tries truncation widths 55, 65 … 125 and stops at the first whose count matches LI.
            ' Each width that does not match widens the window, the border and the header by 55.
            ' For example, a match at 75 adds 110.
            newMsg = CampoMemoTronca(Msg, XX)
            YY = NRigheCampoMemo(newMsg)
            If YY = LI Then
                Exit For
            End If
            Me.Width = Me.Width + 55
            MainBorder.Width = MainBorder.Width + 55
            txtHeader.Width = txtHeader.Width + 55
        Next

        'se il testo è + corto del normale, altezza ridotta :
        LI = NRigheCampoMemo(Msg)
        ' A message under 3 lines shrinks the height by 30.
        If LI < 3 Then
            Me.Height = Me.Height - 30
            MainBorder.Height = MainBorder.Height - 30
        End If

        'Sono arrivato a 6 righe di default:
        If LI > 6 Then
            ' Each line above 6 adds 15, so 10 lines add 60; the height is capped at 760.
            Me.Height = Me.Height + ((LI - 6) * 15)
            MainBorder.Height = MainBorder.Height + ((LI - 6) * 15)
            If Me.Height > 760 Then
                Me.Height = 760
                MainBorder.Height = 760
            End If
        End If

        'aggiungo spazio se input box multiline:
        If AddX > 0 Then
            Me.Width = Me.Width + AddX
            MainBorder.Width = MainBorder.Width + AddX
            txtHeader.Width = txtHeader.Width + AddX
        End If

        If AddY > 0 Then
            ' AddY enlarges only the border and not the window.
            MainBorder.Height = MainBorder.Height + AddY
        End If

        SetWindow(Me, String.Empty, True, False)
        txtHeader.Foreground = System.Windows.Media.Brushes.LightGray

        TextInsert.Focus()

        My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Hand)

    End Sub

    Private Sub Wpf_Input_Box_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub

    Private Sub btnOk_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Form.DoEvents()
        ' Setting DialogResult closes a dialog opened with ShowDialog, and ShowDialog returns this
        ' value.
        Me.DialogResult = True
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' Returns the message TextBlock so that callers can change it after construction.
    ''' </summary>
    Function GetTxtMsg() As System.Windows.Controls.TextBlock
        Return txtMsg
    End Function


    Function GetTxtInsert() As String
        Return Conv(TextInsert.Text, VariantType.String, "")
    End Function


    Private Sub Wpf_Input_Box_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp

    End Sub


End Class
