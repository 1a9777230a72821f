''' <summary>
''' Pairs a field name with an object of any type.
''' </summary>
Public Structure Cls_ListFields
    Dim FieldObject As Object
    Dim FieldName As String
End Structure
