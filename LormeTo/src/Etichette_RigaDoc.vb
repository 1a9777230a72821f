''' <summary>
''' Groups a document row's product with its lot, order number and expiry date; SetDefault resets
''' the product, empties the lot, zeroes the order number and sets expiry to today at midnight.
''' </summary>
Public Structure Etichette_RigaDoc
       Public Prodotto As Documenti_Riga
       Public Lotto As String
       Public NumOrd As Long
       Public DataScad As Date
       Public Sub SetDefault()
           Prodotto.SetDefault()
           Lotto = ""
           NumOrd = 0
           DataScad = Now.Date
       End Sub
   End Structure
