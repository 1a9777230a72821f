''' <summary>
''' Content kinds for a list-view column, and a header text with its length.
''' </summary>
Public Enum ListView_Module_Struct_Type
    Text = 0
    Image = 1
    Barcode = 2
End Enum
Public Structure ListView_Module_Struct
    Dim Header As String
    Dim Length As Integer
End Structure
