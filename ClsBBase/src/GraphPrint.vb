''' <summary>
''' Holds one text item to draw: its string, font, start and end coordinates and colors. Clean
''' resets every field to empty, zero, False or Nothing so one value can be reused for the next
''' item.
''' </summary>
Public Structure GraphPrint
    Public Text As String
    Public FontName As String
    Public FontSize As Single
    Public X As Single
    Public Y As Single
    Public X_End As Single
    Public Y_End As Single
    Public FontBold As Boolean
    Public FontItalic As Boolean
    Public ForeColor As Object
    Public BackColor As Object

    Public Sub Clean()
        Text = ""
        FontName = ""
        FontSize = 0
        X = 0
        Y = 0
        X_End = 0
        Y_End = 0
        FontBold = False
        FontItalic = False
        BackColor = Nothing
        ForeColor = Nothing
    End Sub
End Structure
