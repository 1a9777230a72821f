''' <summary>
''' Holds one dated entry with two value-and-percentage pairs plus a movement reference.
''' </summary>
Public Structure Cespite_Ammortamento
    Dim Data As Date
    Dim Valore_AO As Double
    Dim PERC_AO As Single
    Dim Valore_AA As Double
    Dim PERC_AA As Single
    Dim RIFMOVCONT As Long
End Structure
