Imports LormeTo

''' <summary>
''' One row of a processing job (table MM_DLAV): machine minutes, program, dimensions and weight
''' of the raw material worked, and the product obtained with its quantity.
''' </summary>
Public Structure Lavorazioni_Riga
    Public MinLav As Long
    Public Programma As String
    Public Lungh As Single
    Public Largh As Single
    Public Alt As Single
    Public Peso As Single
    Public Note As String
    Public CodProd As String
    Public DescrProd As String
    Public VarProd As String
    Public Qta As GEA_Quantita
    Public FamigliaMP As String
    Public CategMP As String
End Structure
