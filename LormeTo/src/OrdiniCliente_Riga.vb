' Holds one customer order line, made of header data, the product row, several quantities, planned
' and actual dates and a time value. SetDefault resets the line in place.
Imports ClsB_Base.B_GlbVar
Imports ClsB_BaseUC
#Region "Strutture FTL riga Ordini"


Public Structure OrdiniCliente_Riga
    Public DatiTestata As Documenti_Riga_Testata
    Public Prodotto As Documenti_Riga
    Public QtaCons As GEA_Quantita
    Public QtaRim As GEA_Quantita
    Public QtaLan As GEA_Quantita
    Public QtaPro As GEA_Quantita
    Public QtaImp As GEA_Quantita
    Public Qta_UnMis1 As GEA_Quantita
    Public QtaCons_UnMis1 As GEA_Quantita
    Public DataPCons As Date
    Public DataRCons As Date
    Public DataLanProd As Date
    Public DataPProd As Date
    Public DataEvasione As Date
    Public TempoInst As Single

    ''' <summary>
    ''' DatiTestata is not touched here, so header data survives a reset and must be set separately.
    ''' </summary>
    Public Sub SetDefault()

        Prodotto.SetDefault()
        ' Each quantity is passed to Gea.GEAQTA_SetQta with value 0 and an empty string, and the
        ' returned value is stored back in the field.
        QtaCons = Gea.GEAQTA_SetQta(QtaCons, 0, "")
        QtaRim = Gea.GEAQTA_SetQta(QtaRim, 0, "")
        QtaLan = Gea.GEAQTA_SetQta(QtaLan, 0, "")
        QtaImp = Gea.GEAQTA_SetQta(QtaImp, 0, "")
        QtaPro = Gea.GEAQTA_SetQta(QtaPro, 0, "")
        Qta_UnMis1 = Gea.GEAQTA_SetQta(Qta_UnMis1, 0, "")
        QtaCons_UnMis1 = Gea.GEAQTA_SetQta(QtaCons_UnMis1, 0, "")
        ' Now().Date drops the time of day, so every date field starts at today's midnight.
        DataPCons = Now().Date
        DataRCons = Now().Date
        DataLanProd = Now().Date
        DataPProd = Now().Date
        DataEvasione = Now().Date
        TempoInst = 0
    End Sub

End Structure

#End Region
