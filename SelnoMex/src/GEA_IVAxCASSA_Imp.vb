''' <summary>
''' Plain value record holding two Double amounts, two Single rates and one String.
''' </summary>
Public Structure GEA_IVAxCASSA_Imp
    Dim Impon As Double
    Dim IVA As Double
    Dim PercIVA As Single
    Dim PercINDED As Single
    Dim Esenz As String
End Structure
