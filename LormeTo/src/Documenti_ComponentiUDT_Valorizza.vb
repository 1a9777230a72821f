''' <summary>
''' Plain value structures that hold a document's valuation totals: one per VAT rate, per exemption
''' code and per counter-account, one per instalment, and one per three-level statistics row. Each
''' has a SetDefault that zeroes its amounts and empties its codes, so a reused instance starts
''' clean before new totals are added. In the VAT structure, the calculated and forced pairs are
''' kept apart from Impon and Impos, so the amount actually applied can be compared with both
''' sources.
''' </summary>
Public Structure Documenti_Valorizza_IVA
    Dim PercIVA As Single
    Dim PercInded As Single
    'VALORI CALCOLATI O SE FORZATO i PIù FORTI
    Dim Impon As Double
    Dim Impos As Double
    Dim Omaggi As Double
    'VALORE CALCOLATO
    Dim RaggrIVA As String
    Dim Impon_Calcolata As Double
    Dim Impos_Calcolata As Double
    'VALORI FORZATI (usati anche nel N/A per caricare il P.N. (solo per quei forzati non presente nell'Impon/Impos)
    Dim Impon_Forzata As Double
    Dim Impos_Forzata As Double

    Public Sub SetDefault()
        PercIVA = 0
        PercInded = 0
        Impon = 0
        Impos = 0
        Omaggi = 0
        ' Cleared to an empty string rather than left as Nothing, so it can be compared or
        ' concatenated without a null check.
        RaggrIVA = ""
        Impon_Calcolata = 0
        Impos_Calcolata = 0
        Impon_Forzata = 0
        Impos_Forzata = 0

    End Sub
End Structure

Public Structure Documenti_Valorizza_Esenz
    Dim Esenz As String
    Dim Esenz_Desc As String
    Dim Impon As Double
    Dim Omaggi As Double
    Dim Impos As Double

    Public Sub SetDefault()
        Esenz = ""
        Esenz_Desc = ""
        Impon = 0
        Omaggi = 0
        Impos = 0

    End Sub

End Structure

Public Structure Documenti_Valorizza_Controp
    Dim Controp As String
    Dim Impon As Double

    Public Sub SetDefault()
        Controp = ""
        Impon = 0
    End Sub
End Structure

Public Structure Documenti_Scadenza
    Dim ScadRata As Date
    Dim ImpRata As Double

    Public Sub SetDefault()
        ' A fixed date rather than Date's own zero value, so an unset instalment still carries a
        ' usable date.
        ScadRata = #1/1/2000#
        ImpRata = 0
    End Sub
End Structure

Public Structure Documenti_Statistiche_3Liv
    Dim Cod1 As String
    Dim Cod2 As String
    Dim Desc2 As String
    Dim Cod3 As String
    Dim Desc3 As String
    Dim ImpoAA As Double
    Dim QtaAA As Double
    Dim ImpoAP As Double
    Dim QtaAP As Double

    Public Sub SetDefault()
        Cod1 = ""
        Cod2 = ""
        Desc2 = ""
        Cod3 = ""
        Desc3 = ""
        ImpoAA = 0
        QtaAA = 0
        ImpoAP = 0
        QtaAP = 0
    End Sub
End Structure
