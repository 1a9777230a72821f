''' <summary>
''' Groups two Double fields, two Single fields and a String into one value-type record.
''' </summary>
Public Structure GEA_INAxCASSA_Imp
    Public Impon As Double
    Public IVA As Double
    Public PercIVA As Single
    Public PercINDED As Single
    Public Esenz As String

End Structure
