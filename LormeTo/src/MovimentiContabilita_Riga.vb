''' <summary>
''' Holds one accounting movement line with its document header, account, debit and credit amounts,
''' counterpart, document and partita numbers and VAT data. SetDefault resets it for reuse but
''' leaves DatiTestata and Fa_Esenz_Desc unchanged.
''' </summary>
Public Structure MovimentiContabilita_Riga
    Public DatiTestata As Documenti_Riga_Testata

    Public Descri As String
    Public CodPC As String
    Public CodPC_Desc As String
    Public ImpDare As Double
    Public ImpAvere As Double
    Public Controp As String
    Public NumDoc As GEA_Numero_Esterno
    Public Num_Partita As GEA_Numero_Esterno
    '
    Public Fa_Esenz As String
    Public Fa_Esenz_Desc As String
    Public Fa_PercInded As Single
    Public Fa_PercIVA As Single
    Public Fa_RaggrIVA As String
    Public Fa_Impon As Double
    Public Fa_IVA As Double
    Public DALRIVIK_IMPO As String


    Public Sub SetDefault()

        Me.Descri = ""
        Me.CodPC = ""
        Me.CodPC_Desc = ""
        Me.ImpDare = 0
        Me.ImpAvere = 0
        Me.Controp = Gea.CONST_DIVERSI '"Diversi"

        Me.NumDoc.Serie = ""
        Me.NumDoc.Numero = 0
        Me.NumDoc.Ext = ""

        Me.NumDoc.Data = #1/1/2000#
        ' Anno is taken from the date set on the line above, so it becomes 2000.
        Me.NumDoc.Anno = NumDoc.Data.Year

        Me.Num_Partita.Serie = ""
        Me.Num_Partita.Numero = 0
        Me.Num_Partita.Ext = ""
        ' The partita gets the current date and time, unlike the fixed document date, and its Anno
        ' is not set here.
        Me.Num_Partita.Data = Now

        Me.Fa_Esenz = ""
        Me.Fa_PercInded = 0
        Me.Fa_PercIVA = 0
        Me.Fa_RaggrIVA = ""
        Me.Fa_Impon = 0
        Me.Fa_IVA = 0
        Me.DALRIVIK_IMPO = ""

    End Sub


End Structure
