''' <summary>
''' Two value types hold EAN-code records; the second adds pieces per carton, a date range and
''' promotion fields.
''' </summary>
Public Structure MagaGDO_EanAlt
    Public CodEan As String
    Public Pezzi As Single
    Public PrezzoVenditaCassa As Double
    Public InvioACassa As Boolean
End Structure
Public Structure MagaGDO_EanAlt_EsportaCassa
    Public CodEan As String
    Public PrezzoVenditaCassa As Double
    Public PezziPerCartone As Integer
    ''' <summary>
    ''' Unset dates default to Date.MinValue.
    ''' </summary>
    Public DaData As Date
    Public AData As Date
    Public Prom_Codice As String
    Public Prom_Sconto As Single
    Public Prom_NxM As String
End Structure
