''' <summary>
''' Holds a field name, its value as SQL text, and an associated object.
''' </summary>
Public Structure Cls_FieldSQLCommand
    Dim FieldName As String
    Dim FieldSQLValue As String
    Dim OriginalObject As Object
End Structure
