' Window that captures a handwritten signature on paintSurface and returns it as bytes through
' GetSign. Mouse drags and TouchMove both go through Canvas_Move, which draws a line from
' currentPoint to the new position and then advances currentPoint. A static Touch.FrameReported
' handler is added in the constructor and removed on Closed; it clears the canvas on each new
' contact and draws thinner lines between the primary finger and any other finger. btnSI and btnNo
' end the dialog with True or False.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Public Class Wpf_Signature

    ''' <summary>
    ''' Start of the next segment; it is set on mouse press or touch-down and moved forward by every
    ''' Canvas_Move.
    ''' </summary>
    Dim currentPoint As Point = New Point()

    'Variabili per la gestione tocco
    Dim MaxDimension As Long
    ''' <summary>
    ''' pt1 follows the primary finger and pt2 the most recent other finger in Touch_FrameReported;
    ''' both start at (0,0).
    ''' </summary>
    Dim pt1 As Point
    Dim pt2 As Point

    ''' <summary>
    ''' iMaxDimensionImage is stored in MaxDimension and later passed to ConvControlToByteArray by
    ''' GetSign.
    ''' </summary>
    Public Sub New(Optional ByVal Header As String = "", Optional ByVal iMaxDimensionImage As Long = 20000)
        ' This call is required by the designer.
        InitializeComponent()
        AddHandler System.Windows.Input.Touch.FrameReported, New TouchFrameEventHandler(AddressOf Touch_FrameReported)
        SetWindow(Me, "", True, False)
        Me.Background = Brushes.White
        If Header <> "" Then
            Me.Title = Header
        End If

        MaxDimension = iMaxDimensionImage


    End Sub

    Public Sub TestInput()
    End Sub

    Private Sub Wpf_Signature_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Touch.FrameReported is static, so without this removal it would keep a reference to the
        ' closed window and keep calling its handler.
        RemoveHandler System.Windows.Input.Touch.FrameReported, New TouchFrameEventHandler(AddressOf Touch_FrameReported)
    End Sub

    Private Sub btnSI_Click(sender As Object, e As RoutedEventArgs)
        DoEvents()
        btnSI.Visibility = Windows.Visibility.Hidden
        btnNo.Visibility = Windows.Visibility.Hidden

        Me.DialogResult = True

    End Sub

    Private Sub btnNo_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
    End Sub


    ''' <summary>
    ''' Converts paintSurface, with every line shape added so far, into bytes through
    ''' ConvControlToByteArray, passing MaxDimension converted to Long.
    ''' </summary>
    Public Function GetSign() As Byte()
        Dim bpImg As Byte()
        bpImg = ConvControlToByteArray(Me.paintSurface, Conv(MaxDimension, VariantType.Long, ""))

        Return bpImg
    End Function

    Private Sub paintSurface_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles paintSurface.MouseDown
        If (e.ButtonState = MouseButtonState.Pressed) Then
            currentPoint = e.GetPosition(Me)
        End If
    End Sub

    Private Sub paintSurface_MouseMove(sender As Object, e As MouseEventArgs) Handles paintSurface.MouseMove
        If e.LeftButton = MouseButtonState.Pressed Then
            Canvas_Move(e.GetPosition(Me).X, e.GetPosition(Me).Y)
        End If
    End Sub

    ''' <summary>
    ''' Example: with currentPoint at (10,20), a move to (15,22) adds a 5-wide black line from
    ''' (10,20) to (15,22), and (15,22) becomes the next start, so successive moves join into one
    ''' stroke.
    ''' </summary>
    Private Sub Canvas_Move(ByVal px As Double, ByVal py As Double)
        Dim line As New Line()
        line.Stroke = Brushes.Black
        line.X1 = currentPoint.X
        line.Y1 = currentPoint.Y
        line.X2 = px
        line.Y2 = py

        currentPoint.X = px
        currentPoint.Y = py

        line.StrokeThickness = 5
        paintSurface.Children.Add(line)
    End Sub

    Private Sub paintSurface_TouchDown(sender As Object, e As TouchEventArgs) Handles paintSurface.TouchDown
        Me.currentPoint.X = e.GetTouchPoint(Me).Position.X
        Me.currentPoint.Y = e.GetTouchPoint(Me).Position.Y
    End Sub

    Private Sub paintSurface_TouchMove(sender As Object, e As TouchEventArgs) Handles paintSurface.TouchMove
        Canvas_Move(e.GetTouchPoint(Me).Position.X, e.GetTouchPoint(Me).Position.Y)
    End Sub

    Private Sub Touch_FrameReported(sender As Object, e As TouchFrameEventArgs)
        If Me.paintSurface IsNot Nothing Then
            For Each touchPoint As TouchPoint In e.GetTouchPoints(Me.paintSurface)
                Select Case touchPoint.Action
                    Case TouchAction.Down
                        ' Each new contact wipes every stroke drawn so far, then captures the
                        ' device so that its later moves and its release are reported to
                        ' paintSurface.
                        Me.paintSurface.Children.Clear()
                        touchPoint.TouchDevice.Capture(Me.paintSurface)

                    Case TouchAction.Move
                        ' The primary finger only updates pt1. Each move of another finger draws a
                        ' 2-wide gradient line from pt1 to that finger; for example, primary at
                        ' (10,10) and second finger at (50,40) give a line from (10,10) to
                        ' (50,40).
                        If (touchPoint.TouchDevice.Id = e.GetPrimaryTouchPoint(Me.paintSurface).TouchDevice.Id) Then

                            Me.pt1.X = touchPoint.Position.X
                            Me.pt1.Y = touchPoint.Position.Y
                        ElseIf (Not (touchPoint.TouchDevice.Id = e.GetPrimaryTouchPoint(Me.paintSurface).TouchDevice.Id)) Then
                            Me.pt2.X = touchPoint.Position.X
                            Me.pt2.Y = touchPoint.Position.Y

                            'Trace una linea sul canvas
                            Dim lineRectangle As New Shapes.Line()
                            lineRectangle.Stroke = New RadialGradientBrush(Colors.White, Colors.Black)
                            lineRectangle.X1 = Me.pt1.X
                            lineRectangle.X2 = Me.pt2.X
                            lineRectangle.Y1 = Me.pt1.Y
                            lineRectangle.Y2 = Me.pt2.Y
                            lineRectangle.StrokeThickness = 2
                            Me.paintSurface.Children.Add(lineRectangle)

                        End If
                    Case TouchAction.Up
                        ' Capture is released only while paintSurface still holds it.
                        If touchPoint.TouchDevice.Captured Is Me.paintSurface Then
                            Me.paintSurface.ReleaseTouchCapture(touchPoint.TouchDevice)
                        End If
                End Select
            Next touchPoint
        End If
    End Sub
End Class
