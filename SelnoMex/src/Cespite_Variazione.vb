''' <summary>
''' Records one dated change amount together with a free-text description.
''' </summary>
Public Structure Cespite_Variazione
    Dim Data As Date
    Dim Variazione As Double
    Dim Descri As String
End Structure
