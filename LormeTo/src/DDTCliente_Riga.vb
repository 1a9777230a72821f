''' <summary>
''' Bundles one document line with header data, an expiry date and an order number; SetDefault
''' resets all but the header.
''' </summary>
Public Structure DDTCliente_Riga
    Public DatiTestata As Documenti_Riga_Testata
    Public Prodotto As Documenti_Riga
    Public DataScadenza As Date
    Public NumOrd As Long
    Public Sub SetDefault()
        Call Prodotto.SetDefault()
        ' Expiry defaults to today's date, without the time, plus the day count returned by
        ' Gea.GetGBL_MAXGG_DATASCAD.
        DataScadenza = Now.Date.AddDays(Gea.GetGBL_MAXGG_DATASCAD())
        NumOrd = 0
    End Sub

End Structure 'DDTCliente_Riga
