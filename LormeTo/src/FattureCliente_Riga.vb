''' <summary>
''' Holds one invoice row: the header data, the product row, the employee code, a flag to suppress
''' the price, a DDT reference and an order number. SetDefault clears these, except the header data,
''' and sets the DDT reference date to today.
''' </summary>
Public Structure FattureCliente_Riga
    Public DatiTestata As Documenti_Riga_Testata
    Public Prodotto As Documenti_Riga
    Public Dipendente As String             ' Dipen.Codice
    Public NonStampaPrezzo As Boolean
    Public RifBol As GEA_RiferimentoDDT
    Public RifRicFisc As Single
    Public NumOrd As Long

    Public Sub SetDefault()
        Prodotto.SetDefault()
        Me.Dipendente = ""
        NonStampaPrezzo = False
        NumOrd = 0
        RifBol.Data = Now.Date
        RifBol.Tipo = ""
        RifBol.TipoBolExt = ""
        RifBol.Num = 0
        RifRicFisc = 0
    End Sub
End Structure
