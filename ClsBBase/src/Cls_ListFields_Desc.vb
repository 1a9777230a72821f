''' <summary>
''' Describes one table field: table, name, description, maximum length and value type.
''' </summary>
Public Structure Cls_ListFields_Desc
    Dim TabName As String
    Dim FieldName As String
    Dim Description As String
    Dim MaxLength As Integer
    Dim VarType As VariantType
End Structure
