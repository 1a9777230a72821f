''' <summary>
''' Value type: assignment copies all fields; an unset DalrivikCode is Nothing.
''' </summary>
Public Structure GEA_Importi_DALRIVIK
    Public DataComp As Date
    Public DalrivikCode As String
    Public Impo As Double
End Structure
