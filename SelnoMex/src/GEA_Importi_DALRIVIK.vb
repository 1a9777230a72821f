''' <summary>
''' An amount tied to a competence date and a DALRIVIK code.
''' </summary>
Public Structure GEA_Importi_DALRIVIK
    Dim DataComp As Date
    Dim DALRIVIK As String
    Dim Impo As Double
End Structure
