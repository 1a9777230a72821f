''' <summary>
''' Carries the data of one movement line, with its header data, article, both warehouse codes, load
''' and unload quantities, unit cost, lot and serial text; SetDefault puts it in a usable starting
''' state.
''' </summary>
Public Structure MovimentiMagazzino_Riga

    Public DatiTestata As Documenti_Riga_Testata

    'RIGA MAG
    Public Art As String
    Public DescrArt As String
    Public Var As String
    Public Magaz As String
    Public Magaz_Desc As String
    Public MagazCon As String
    Public MagazCon_Desc As String

    'GEA_QTA_DM
    Public QtaCar As GEA_Quantita
    Public QtaScar As GEA_Quantita

    Public CostoUnitario As Double

    'RIGA LOTTO
    '"NUMPP,LOTTO,COSTO
    Public NumPP As Long
    Public Lotto As String


    'RIGA MATRICOLA
    '"NUMPP,MATR,AUT,COD_MATR,DES_MATR,YEAR
    Public Matricole As String

    Public Note As String

    ''' <summary>
    ''' NOP is ignored and nothing is set here, so string fields stay Nothing until SetDefault runs.
    ''' </summary>
    Public Sub New(ByVal NOP As Integer)
    End Sub

    ''' <summary>
    ''' Leaves DatiTestata, Magaz_Desc and MagazCon_Desc untouched, and sets both warehouse codes to
    ''' the same Gea.GetGBL_MAGAZ() value.
    ''' </summary>
    Public Sub SetDefault()
        Art = ""
        DescrArt = ""
        Var = ""
        Magaz = Gea.GetGBL_MAGAZ()
        MagazCon = Gea.GetGBL_MAGAZ()
        Me.QtaCar.Qta = 0
        Me.QtaCar.Qta_TC = ""
        Me.QtaCar.UnMis = ""
        Me.QtaScar.Qta = 0
        Me.QtaScar.Qta_TC = ""
        Me.QtaScar.UnMis = ""
        Me.CostoUnitario = 0
        Me.NumPP = 0
        Me.Lotto = ""
        Me.Matricole = ""
        Note = ""
    End Sub
End Structure
