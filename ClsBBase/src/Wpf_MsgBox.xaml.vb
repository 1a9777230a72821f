' Builds a message dialog whose width, height, buttons and sound are chosen from the message text
' and a WinForms MessageBoxButtons value. The constructor fills the header and message, widens the
' window until a line-count test settles, adjusts the height by line count, then picks which
' buttons stay visible. The click handlers and the S/N key handler report the choice through
' DialogResult. Callers must open it with ShowDialog, since setting DialogResult on a window not
' shown as a dialog raises an exception.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class Wpf_MsgBox

    Public Sub New(ByVal Msg As String, Optional ByVal Header As String = "", Optional ByVal TipoForm As System.Windows.Forms.MessageBoxButtons = System.Windows.Forms.MessageBoxButtons.OK, Optional ByVal HideButton As Boolean = False, Optional ByVal AddMainBorder_Width As Integer = 0, Optional ByVal AddMainBorder_Height As Integer = 0, Optional ByVal InTextBox As Boolean = False, Optional ByVal ChrCourier As Boolean = False)

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        If Header = "" Then Header = APPLICATION_NAME
        ' A header ending in _WPF, in any letter case, is also replaced by APPLICATION_NAME, so
        ' such a value never shows as the title.
        If UCase(Microsoft.VisualBasic.Right(Header, 4)) = "_WPF" Then Header = APPLICATION_NAME
        Me.txtHeader.Text = Header

        ' Both controls get the text, but only one is made visible below, depending on InTextBox.
        Me.txtMsg.Text = Msg
        Me.txtMsg_Box.Text = Msg
        'SE CHIEDE MESSAGGIO IN TEXT BOX
        If ChrCourier Then
            txtMsg.FontFamily = New FontFamily("Courier New")
            txtMsg_Box.FontFamily = New FontFamily("Courier New")
        End If
        If InTextBox = False Then
            txtMsg.Visibility = Visibility.Visible
            txtMsg_Box.Visibility = Visibility.Hidden
        Else
            txtMsg.Visibility = Visibility.Hidden
            txtMsg_Box.Visibility = Visibility.Visible
            txtMsg_Box.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
            txtMsg_Box.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
        End If

        '----------------------------------------------------------------------------
        'DIMENSIONE LARGHEZZA FINESTRA
        Dim Nriga1 As Integer = NRigheCampoMemo(Msg)

        For I = 55 To 125 Step 10
            Dim MsgTRonca As String = CampoMemoTronca(Msg, I)
            Dim Nriga2 As Integer = NRigheCampoMemo(MsgTRonca)
            If Nriga2 = Nriga1 Then Exit For

            Me.Width += 55
            MainBorder.Width += 55
            txtHeader.Width += 55
        Next I

        'DIMENSIONE ALTEZZA FINESTRA
        Dim Nriga As Integer = NRigheCampoMemo(Msg)

        ' Fewer than 5 lines shrinks the window by 90. More than 9 lines adds 15 per extra line,
        ' so 20 lines adds (20 - 9) * 15 = 165. Between 5 and 9 lines the size stays as it is.
        If Nriga < 5 Then
            Me.Height -= 90
            MainBorder.Height -= 90
        End If
        If Nriga > 9 Then
            Me.Height += (Nriga - 9) * 15
            MainBorder.Height += (Nriga - 9) * 15

            ' The cap sets the border to 760 as well, whatever height it had reached.
            If Me.Height > 760 Then
                Me.Height = 760
                MainBorder.Height = 760
            End If
        End If
        '----------------------------------------------------------------------------
        'AGGIUNTA DI PIXEL PER ALLARGARE O SVILUPPARE LA MESSAGE
        If AddMainBorder_Width > 0 Then
            ' Caller-supplied extra width goes only to the border and header, not to the window.
            ' Extra height goes only to the border.
            MainBorder.Width += AddMainBorder_Width
            txtHeader.Width += AddMainBorder_Width
        End If
        If AddMainBorder_Height > 0 Then MainBorder.Height += AddMainBorder_Height
        '----------------------------------------------------------------------------
        SetWindow(Me, "", True, False)
        Me.txtHeader.Foreground = Brushes.LightGray

        '----------------------------------------------------------------------------
        Select Case TipoForm
            ' YesNo keeps Si/No and hides the single confirm button. OKCancel does the same but
            ' relabels the two buttons. OK and every other value keep only BTNCONFERMA, with a
            ' different system sound.
            Case System.Windows.Forms.MessageBoxButtons.YesNo
                Me.BTNCONFERMA.Visibility = Visibility.Hidden
                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Hand)
            Case System.Windows.Forms.MessageBoxButtons.OKCancel
                Me.BTNCONFERMA.Visibility = Visibility.Hidden
                Me.btnSI.Content = "OK"
                Me.btnNo.Content = Traduci("Annulla", GlobalLanguage.Unknown, True, True, False)
                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Hand)

            Case Else
                Me.btnSI.Visibility = Visibility.Hidden
                Me.btnNo.Visibility = Visibility.Hidden
                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Exclamation)

        End Select

        '----------------------------------------------------------------------------
        'NASCONDI I PULSANTI
        If HideButton Then
            ' This runs after the Select, so it hides every button whatever TipoForm chose.
            Me.BTNCONFERMA.Visibility = Visibility.Hidden
            Me.btnSI.Visibility = Visibility.Hidden
            Me.btnNo.Visibility = Visibility.Hidden
        End If
    End Sub

    Private Sub Wpf_MsgBox_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' DragMove needs the left button to be held down, which is true inside this handler.
        Me.DragMove()
    End Sub

    Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs)
        ' Setting DialogResult on a window opened with ShowDialog also closes it.
        Me.DialogResult = True
    End Sub
    Private Sub btnSI_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.DialogResult = True
    End Sub
    Private Sub btnNo_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.DialogResult = False

    End Sub
    ''' <summary>
    ''' These return the message controls so callers can restyle them after construction.
    ''' </summary>
    Public Function GetTxtMsg() As TextBlock
        Return txtMsg
    End Function
    Public Function GetTxtMsg_Box() As TextBox
        Return txtMsg_Box
    End Function

    Private Sub Wpf_MsgBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        ' The S and N keys call the handlers directly, so they still answer even when those
        ' buttons are hidden.
        Select Case e.Key
            Case Key.S
                btnSI_Click(Me, Nothing)
            Case Key.N
                btnNo_Click(Me, Nothing)
        End Select
    End Sub

End Class
