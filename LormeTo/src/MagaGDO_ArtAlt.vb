''' <summary>
''' Holds CodAltSost with its description; unset fields are Nothing.
''' </summary>
Public Structure MagaGDO_ArtAlt
    Public CodAltSost As String
    Public CodAltSost_Desc As String

End Structure
