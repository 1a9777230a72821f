''' <summary>
''' Holds one supplier invoice row: header data, the product line, delivery-note, order and
''' fiscal-receipt references, a reverse-charge exclusion flag and quality-control results.
''' SetDefault resets every field except DatiTestata, and sets RifBol only through Tipo, Num,
''' TipoBolExt and Data.
''' </summary>
Public Structure FattureFornitore_Riga

    Public DatiTestata As Documenti_Riga_Testata
    Public Prodotto As Documenti_Riga

    Public Dipendente As String
    Public NonStampaPrezzo As Boolean
    Public DataScadenza As Date
    Public NoteNonConf As String
    Public RifBol As GEA_RiferimentoDDT
    Public RifRicFisc As Single
    Public NumDDT As Long
    Public ProgrDDT As Integer
    Public NumOrd As Long
    Public EscludiDaReverseCharge As Boolean         'utilizzato per gestione bilanciata reverse charge

    Public CQ_DATAVERIFICA As Date
    Public CQ_QtaOK As GEA_Quantita
    Public CQ_QtaScartata As GEA_Quantita
    Public CQ_Descri As String
    Public CQ_Note As String
    Public CQ_Controllore As String

    Public CQ_TipoNC As String

    Public Sub SetDefault()

        Me.Prodotto.SetDefault()

        Me.Dipendente = ""
        Me.NonStampaPrezzo = False
        ' The default due date is today, with the time dropped, plus GetGBL_MAXGG_DATASCAD days.
        Me.DataScadenza = Now.Date.AddDays(Gea.GetGBL_MAXGG_DATASCAD)
        Me.NoteNonConf = ""
        Me.RifRicFisc = 0

        Me.NumOrd = 0
        Me.NumDDT = 0
        Me.ProgrDDT = 0

        Me.RifBol.Tipo = ""
        Me.RifBol.Num = 0
        Me.RifBol.TipoBolExt = ""
        ' RifBol.Data keeps the current time, unlike DataScadenza.
        Me.RifBol.Data = Now

        Me.EscludiDaReverseCharge = False

        Me.CQ_DATAVERIFICA = #1/1/2000#
        ' Both quality-control quantities reset to zero, with text "0" and an empty unit.
        Me.CQ_QtaOK.Qta = 0
        Me.CQ_QtaOK.Qta_TC = "0"
        Me.CQ_QtaOK.UnMis = ""
        Me.CQ_QtaScartata.Qta = 0
        Me.CQ_QtaScartata.Qta_TC = "0"
        Me.CQ_QtaScartata.UnMis = ""
        Me.CQ_Descri = ""
        Me.CQ_Note = ""
        Me.CQ_Controllore = ""

        Me.CQ_TipoNC = ""

    End Sub

End Structure
