''' <summary>
''' Holds two percentage-and-value pairs, with single-precision percentages and double-precision
''' values.
''' </summary>
Public Structure Cespite_CalcolaAmmortamento
    Dim PercAO As Single
    Dim ValAO As Double
    Dim PercAA As Single
    Dim ValAA As Double
End Structure
