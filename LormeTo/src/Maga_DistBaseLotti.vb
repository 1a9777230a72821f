Imports ClsB_Base

'''<summary>Struttura dei dati di maga_movimenti per la distinta base 
''' con i lotti di produzione</summary>
Public Structure Maga_DistBaseLotti
    Public CodFiglio As String
    Public CodFiglio_Desc As String
    Public Qta As GEA_Quantita
    Public Forn As String           'Id_Fornitore
    Public Forn_Desc As String      'Per Forn non c'è il field sulla Base dati
    Public Doc_Forn As String       'Numero delDocumento del fornitore
    Public DataDoc_Forn As Date     'data del documento Eventualmente associato al Carico
    Public Lotto_Forn As String     'lotto di produzione del fornitore
    Public Note As String           'riga di note associata al prodotto

    Public Sub SetDefault()

        CodFiglio = ""
        CodFiglio_Desc = ""
        ' A new line starts with a quantity of one, not zero.
        Qta = GEAQTA_SetQta(Me.Qta, 1.0F, "1")
        Forn = ""
        Forn_Desc = ""
        Doc_Forn = ""
        ' Defaults to today's date, with the time part dropped.
        DataDoc_Forn = [Global].Conv(Now.Date, VariantType.Date)
        Lotto_Forn = ""
        Note = ""
    End Sub
End Structure

Public Structure LottiProduzione_Chiave

    Public CodArt As String
    Public Var As String
    Public Magaz As String
    Public Lotto As String

    ''' <summary>
    ''' Returns a new key with empty strings instead of Nothing. The instance it is called on is
    ''' left unchanged.
    ''' </summary>
    Function GetKeyDefaultValue() As LottiProduzione_Chiave
        Dim K As LottiProduzione_Chiave
        K.CodArt = ""
        K.Var = ""
        K.Magaz = ""
        K.Lotto = ""
        Return K
    End Function
End Structure
