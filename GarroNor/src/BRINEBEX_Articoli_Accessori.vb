''' <summary>
''' Pairs an article code with a single-precision quantity.
''' </summary>
Public Structure BRINEBEX_Articoli_Accessori
    Dim ArticleCode As String
    Dim Quantity As Single
End Structure
