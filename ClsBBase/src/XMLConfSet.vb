''' <summary>
''' Pairs a configuration field name with a value of any type.
''' </summary>
Public Structure XMLConfSet
    Dim FieldName As String
    Dim Fieldvalue As Object
End Structure
