' Time entry made of an hour box and a minute box, read and written together through
' DateTimeValue. TextChanged handlers clear out-of-range values as they are typed. The focus and
' mouse-capture handlers select the whole box so typing replaces it. LostFocus rewrites each box
' through ConvNSConZero with 2 as the width.
Imports System.Math
Imports System.Windows.Threading
Imports ClsB_Base
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base.Global

Public Class UCWPF_Time

    Sub New()

        InitializeComponent()

    End Sub

#Region "Proprietà"
    Public Property DateTimeValue() As Date
        Get
            ' Builds a string such as "09:05" from the two boxes and hands it to ConvSO; the date
            ' part of the result comes from ConvSO, not from the boxes.
            DateTimeValue = ConvSO(Conv(Txt_Ora.Text, VariantType.String, "") + ":" + Conv(Txt_Minuto.Text, VariantType.String, ""))
        End Get
        Set(ByVal value As Date)
            ' Only hour and minute are kept; the date and the seconds of the value are dropped.
            Txt_Ora.Text = ConvNSConZero(value.Hour, 2)
            Txt_Minuto.Text = ConvNSConZero(value.Minute, 2)
        End Set
    End Property
#End Region

    Private Sub Txt_Ora_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Txt_Ora.TextChanged

        Dim ora As Integer = Conv(Txt_Ora.Text, VariantType.Integer, "")
        ' Hours above 23 or below 0 clear the box, e.g. 24 gives "". Assigning Text here fires
        ' this handler again on the new text.
        If ora < 0 Or ora > 23 Then
            Txt_Ora.Text = ""
        ElseIf Txt_Ora.Text <> ConvNSConZero(ora, 2) Then
            Txt_Ora.Text = Conv(ora, VariantType.String, "")
        End If


    End Sub

    Private Sub Txt_Minuto_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Txt_Minuto.TextChanged
        Dim Minuto As Integer = Conv(Txt_Minuto.Text, VariantType.Integer, "")
        ' Same rule for minutes with the limit 59, so 60 clears the box.
        If Minuto < 0 Or Minuto > 59 Then
            Txt_Minuto.Text = ""
        ElseIf Txt_Minuto.Text <> ConvNSConZero(Minuto, 2) Then
            Txt_Minuto.Text = Conv(Minuto, VariantType.String, "")
        End If


    End Sub


    ''' <summary>
    ''' GotFocus, GotKeyboardFocus and GotMouseCapture all select the whole text, so tabbing or
    ''' clicking into the box selects it alike.
    ''' </summary>
    Private Sub Txt_Ora_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txt_Ora.GotFocus
        GlobalF35.TextBox_SelectAll(Me.Txt_Ora)
    End Sub

    Private Sub Txt_Ora_GotKeyboardFocus(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyboardFocusChangedEventArgs) Handles Txt_Ora.GotKeyboardFocus
        GlobalF35.TextBox_SelectAll(Me.Txt_Ora)
    End Sub


    Private Sub Txt_Ora_GotMouseCapture(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Txt_Ora.GotMouseCapture
        GlobalF35.TextBox_SelectAll(Me.Txt_Ora)
    End Sub


    Private Sub Txt_Minuto_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txt_Minuto.GotFocus
        GlobalF35.TextBox_SelectAll(Me.Txt_Minuto)
    End Sub

    Private Sub Txt_Minuto_GotKeyboardFocus(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyboardFocusChangedEventArgs) Handles Txt_Minuto.GotKeyboardFocus
        GlobalF35.TextBox_SelectAll(Me.Txt_Minuto)
    End Sub


    Private Sub Txt_Minuto_GotMouseCapture(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Txt_Minuto.GotMouseCapture
        GlobalF35.TextBox_SelectAll(Me.Txt_Minuto)
    End Sub

    Private Sub Txt_Ora_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txt_Ora.LostFocus
        ' Runs after the range check, so an accepted hour leaves the box in the form ConvNSConZero
        ' gives with a width of 2.
        Txt_Ora.Text = ConvNSConZero(Conv(Txt_Ora.Text, VariantType.Integer, ""), 2)
    End Sub

    Private Sub Txt_Minuto_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txt_Minuto.LostFocus
        Txt_Minuto.Text = ConvNSConZero(Conv(Txt_Minuto.Text, VariantType.Integer, ""), 2)
    End Sub
End Class
