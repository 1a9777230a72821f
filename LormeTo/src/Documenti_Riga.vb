''' <summary>
''' Holds one document line: item, quantity, price, amounts, VAT data, free jolly fields, lot,
''' counter-account and packaging counts. SetDefault resets the nested structures field by field, or
''' through their own SetDefault, so one instance can be reused line after line.
''' </summary>
Public Structure Documenti_Riga
    Dim Art As String
    Dim Var As String
    Dim DescrArt As String
    Dim Qta As GEA_Quantita
    Dim Pre As GEA_Prezzi
    Dim Importo As Double
    Dim Importo_InEuro As Double
    Dim ImpProvv_Segnalatore As Double
    Dim Iva As GEA_IVA
    Dim TotaleIVA_Add1Cent As Boolean
    Dim TotaleIVA_Forzata As Double 'Totale IVA Forzata per riga
    Dim TotContrConai As Double 'NdR
    Dim ImpConai As Double
    Dim Jolly As GEA_Jolly
    Dim Lotto As String
    Dim NumPP As Long
    Dim Matr As String
    Dim Contropartita As String
    Dim Contropartita_Desc As String
    Dim Articoli_Accessori As String
    Dim Note As String
    Dim RiferimentoAmministrazione As String
    Dim QtaContenitore1 As Integer
    Dim QtaContenitore2 As Integer
    Dim QtaContenitore3 As Integer
    Dim QtaContenitore4 As Integer
    Dim QtaContenitore5 As Integer
    Dim NoMovMag As Boolean

    '#1179 OTTIMIZZAZIONI SALVATAGGIO DE DOC
    Public Sub SetDefault()
        Art = ""
        Var = ""
        DescrArt = ""
        Qta.Qta = 0
        Qta.Qta_TC = ""
        ' An empty quantity still gets "N" as its unit, not an empty string.
        Qta.UnMis = "N"
        ' Price fields are reset through their own SetDefault.
        Pre.SetDefault()
        Importo = 0
        Importo_InEuro = 0
        ImpProvv_Segnalatore = 0
        Iva.Esenz = ""
        Iva.PercIVA = 0
        Iva.PercINDED = 0
        Iva.Omaggio = False
        TotaleIVA_Add1Cent = False
        TotaleIVA_Forzata = 0
        TotContrConai = 0
        ImpConai = 0
        Jolly.J1 = ""
        Jolly.J2 = ""
        Jolly.J3 = ""
        Jolly.J4 = ""
        Jolly.J5 = "" '#1391
        Jolly.J6 = ""
        Jolly.J7 = ""
        Jolly.J8 = ""
        Jolly.J9 = ""
        Jolly.J10 = "" '#0000131 06/12/2018
        Articoli_Accessori = ""
        Lotto = ""
        Matr = ""
        ' The only default that is not a constant: it is read from Gea.GetGBL_CONTRVEN() on every
        ' reset, so a new line takes the current global sales counter-account.
        Contropartita = Gea.GetGBL_CONTRVEN()
        Note = ""
        RiferimentoAmministrazione = ""
        QtaContenitore1 = 0
        QtaContenitore2 = 0
        QtaContenitore3 = 0
        QtaContenitore4 = 0
        QtaContenitore5 = 0
        NoMovMag = False

    End Sub
End Structure
