''' <summary>
''' One PDF field: label, value, box corners, and whether to draw its rectangle.
''' </summary>
Public Structure PDFDocomentField
    Dim Descr As String
    Dim Valore As String
    Dim XIn As Single
    Dim YIn As Single
    Dim XFin As Single
    Dim YFin As Single
    Dim DrawRect As Boolean
End Structure
