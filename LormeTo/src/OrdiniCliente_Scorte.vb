''' <summary>
''' Value type pairing one Documenti_Riga with CliFor and two Long fields; Dim makes each field
''' public.
''' </summary>
Public Structure OrdiniCliente_Scorte
    Dim NumInt As Long
    Dim CliFor As String
    Dim Prodotto As Documenti_Riga
    Dim NumIntCli As Long
End Structure
