''' <summary>
''' One field of a fixed-position input line: NCar characters from DaPos on line Linea.
''' </summary>
Public Structure GBL_ConfAcq
    Dim NOMECAMPO As String
    Dim Linea As Integer
    Dim DaPos As Integer        'Inizio della struttura
    Dim NCar As Integer         'Numero di Caratteri
    Dim ValoreFisso As Object   'Valore fisso assegnato
    Dim FunzSpeciali As String  'Funzioni Speciali : GBL_SostituzioniConfAcq che lo descrive
    Dim VALORE As Object        'Valore assegnato
End Structure
