''' <summary>
''' Holds one commission row: a document line plus currency, invoice, delivery-note and order
''' references, and notes.
''' </summary>
Public Structure Provvigioni_Riga
    Public Prodotto As Documenti_Riga
    Public Valuta As String
    Public RifFatt As Long
    Public RifBol As GEA_RiferimentoDDT
    Public RifOrd As Long
    Public Note As String
    Public NoteRiferimento As String
    ''' <summary>
    ''' Resets every member. The delivery-note date is set to today and the currency to the global
    ''' euro code.
    ''' </summary>
    Public Sub SetDefault()
        Prodotto.SetDefault()
        RifBol.Data = Now.Date
        RifBol.Tipo = ""
        RifBol.TipoBolExt = ""
        RifBol.Num = 0
        RifFatt = 0
        RifOrd = 0
        NoteRiferimento = ""
        Note = ""
        Me.Valuta = GEA.GetGBL_EURO
    End Sub
    Public Sub New(ByVal NOP As Integer)
    End Sub
End Structure
