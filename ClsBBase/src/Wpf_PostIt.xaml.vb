Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Media.Effects
Partial Public Class Wpf_PostIt
    '------------------------------------------------------------------
    '--------------ROUTINE PER STUDIO(CONSERVAZIONE AMMINISTRATIVA)
    Public Sub New(ByVal Msg As String, Optional ByVal Header As String = "", Optional ByVal Wnd_Width As Integer = 0, Optional ByVal Wnd_Height As Integer = 0, Optional ByVal Wnd_PosX As Integer = 0, Optional ByVal Wnd_PosY As Integer = 0, Optional ByVal wBackcolor As Brush = Nothing)


        InitializeComponent()
        SetWindow(Me, "", True, False)

        'TitleBar imposto
        Dim myColorBrushTitleBar As Brush = Brushes.LightGray
        PanelHeader.Background = myColorBrushTitleBar
        '-----

        If Header = "" Then Header = APPLICATION_NAME
        txtHeader.Text = Header

        txtMsg.Text = Msg

        'TextBox per il messaggio da inserire dall'utente
        txtInputMsg_NoShadow.Text = Msg
        txtInputMsg_NoShadow.Visibility = Windows.Visibility.Hidden
        txtInputMsg_NoShadow.BorderBrush = Brushes.Transparent
        txtInputMsg_NoShadow.Effect = Nothing
        txtNoteConsAmm.Visibility = Windows.Visibility.Hidden
        BtnPostItSave_NoShadow.Visibility = Windows.Visibility.Hidden


        'altri parametri
        If Wnd_PosX <> 0 And Wnd_PosY Then
            Me.WindowStartupLocation = Windows.WindowStartupLocation.Manual
            'POSIZIONE MANUALE
            Me.Left = Wnd_PosX
            Me.Top = Wnd_PosY
        End If
        ' A zero or negative size keeps the size set in the XAML.
        If Wnd_Width > 0 Then Me.Width = Wnd_Width
        If Wnd_Height > 0 Then Me.Height = Wnd_Height

        ' The brush goes to both the scroll viewer and the text, so the whole message area shares
        ' one colour.
        If wBackcolor IsNot Nothing Then
            SVMsg.Background = wBackcolor
            txtMsg.Background = wBackcolor
        End If

    End Sub

    '=== DRAG ===
    Private Sub Wpf_PostIt_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub

    Private Sub BtnClose_NoShadow_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnClose_NoShadow.Click
        Me.Close()
    End Sub
    Public Sub AllowModifyForUser()
        'STUDIO (LA TEXTBOX DELLA MESSAGE SE UN TEXTBOX MODIFICABILE)
        txtMsg.Visibility = Windows.Visibility.Hidden
        ' In editable mode, clearing txtMsg leaves the input box as the only place the text is
        ' shown.
        txtMsg.Text = ""
        txtInputMsg_NoShadow.Visibility = Windows.Visibility.Visible
        txtNoteConsAmm.Visibility = Windows.Visibility.Visible
        BtnPostItSave_NoShadow.Visibility = Windows.Visibility.Visible

        txtInputMsg_NoShadow.Text = ToDoList.ReadToDoList(True, "")
    End Sub
    '------------------------------------------------------------------
    '--------------FINE ROUTINE PER STUDIO (CONSERVAZIONE AMMINISTRATIVA)
    '------------------------------------------------------------------

    Private Sub BtnPostItSave_NoShadow_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnPostItSave_NoShadow.Click

        Dim t_Messaggio As String = Conv(txtInputMsg_NoShadow.Text, VariantType.String, "")


        Dim NomeFile As String = ToDoList.NomeFile_ToDoList(True, "")
        ' The window closes only after WriteToDoList returns. If it throws, the note stays open
        ' with the typed text intact.
        ToDoList.WriteToDoList(t_Messaggio, True, "", False)
        Me.Close()
    End Sub

End Class
