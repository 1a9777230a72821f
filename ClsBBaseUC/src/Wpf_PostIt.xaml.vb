' Shows a movable message window whose read-only message text can be swapped for an editable to-do
' list that is saved on demand. The constructor fills both text boxes with the message, hides the
' editing controls and applies any requested position and size. AllowModifyForUser switches to
' edit mode by reloading the editor from the stored to-do list. The save button writes the
' editor's text back to that list and closes the window.
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media


Imports ClsB_Base.ClsB_Base_Wpf
Imports ClsB_Base


Public Class Wpf_PostIt
    Private Sub Wpf_PostIt_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' Runs on every left-button press, so the user can drag the window by grabbing any part of
        ' it.
        Me.DragMove()
    End Sub

    Private Sub BtnClose_NoShadow_Click(sender As Object, e As RoutedEventArgs) Handles BtnClose_NoShadow.Click
        Me.Close()
    End Sub

    Public Sub AllowModifyForUser()
        Me.txtMsg.Visibility = Visibility.Hidden
        Me.txtMsg.Text = ""

        Me.txtInputMsg_NoShadow.Visibility = Visibility.Visible
        Me.txtNoteConsAmm.Visibility = Visibility.Visible
        Me.BtnPostItSave_NoShadow.Visibility = Visibility.Visible
        ' Replaces the message the constructor copied into the editor, so the user edits the
        ' stored list instead.
        Me.txtInputMsg_NoShadow.Text = ClsB_Base.ToDoList.ReadToDoList(True, "")

    End Sub

#Region "ToDoList"
    Sub New(ByVal Msg As String, Optional ByVal Header As String = "", Optional ByVal Wnd_Width As Integer = 0, Optional ByVal Wnd_Height As Integer = 0, Optional ByVal Wnd_PosX As Integer = 0, Optional ByVal Wnd_PosY As Integer = 0)

        ' This call is required by the designer.
        InitializeComponent()

        GlobalF35.SetWindow(Me, "", True)

        Me.PanelHeader.Background = Brushes.LightGray


        If Header = "" Then Header = ClsB_Base.Global.APPLICATION_NAME
        Me.txtHeader.Text = Header

        Me.txtMsg.Text = Msg

        Me.txtInputMsg_NoShadow.Text = Msg
        Me.txtInputMsg_NoShadow.Visibility = Visibility.Hidden
        Me.txtInputMsg_NoShadow.BorderBrush = Brushes.Transparent
        Me.txtInputMsg_NoShadow.Effect = Nothing

        Me.txtNoteConsAmm.Visibility = Visibility.Hidden
        Me.BtnPostItSave_NoShadow.Visibility = Visibility.Hidden

        ' A position is applied only when both coordinates are nonzero; for example (0, 200) keeps
        ' the default startup location.
        If Wnd_PosX <> 0 And Wnd_PosY <> 0 Then
            Me.WindowStartupLocation = WindowStartupLocation.Manual
            Me.Left = Wnd_PosX
            Me.Top = Wnd_PosY
        End If
        ' A zero or negative width or height keeps the size set in the designer.
        If Wnd_Width > 0 Then Me.Width = Wnd_Width
        If Wnd_Height > 0 Then Me.Height = Wnd_Height

    End Sub

    Private Sub BtnPostItSave_NoShadow_Click(sender As Object, e As RoutedEventArgs) Handles BtnPostItSave_NoShadow.Click
        Dim Txt As String

        ' Converts the editor text to a string, falling back to an empty string.
        Txt = CType(ClsB_Base.Global.Conv(txtInputMsg_NoShadow.Text, VariantType.String, ""), String)
        Dim XmlFileName As String = ClsB_Base.ToDoList.NomeFile_ToDoList(True, "")

        ClsB_Base.ToDoList.WriteToDoList(Txt, True, "", False)

        Me.Close()
    End Sub

#End Region

End Class
