''' <summary>
''' Pairs a base code and its description with an alternative code.
''' </summary>
Public Structure Anag_CodAlt
    Public CodBase As String
    Public CodBase_Desc As String
    Public CodAlt As String
End Structure
