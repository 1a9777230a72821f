''' <summary>
''' Holds one row of Single and Double amounts plus the ESENZ string as a value type. A total is
''' built by calling SetDefault on an accumulator and then Somma once per row. Because it is a
''' Structure, assignments copy it, and a method called on a copy changes only that copy.
''' </summary>
Public Structure Liquidazione_Riga
    Public PERCIVA As Single
    Public PERCINDED As Single
    Public ESENZ As String
    Public TOTIMPONACQ As Double
    Public IMPONACQINTRA As Double
    Public IMPONACQEXTRA As Double
    Public IMPONACQ_REVERSECHARGE As Double
    Public TOTIMPONVEN As Double
    Public IMPONVENINTRA As Double
    Public IMPONCORR As Double
    Public TOTIVAACQ As Double
    Public IVAACQINTRA As Double
    Public ExtraCommunityPurchaseVat As Double
    Public IVAACQ_REVERSECHARGE As Double
    Public TOTIVAVEN As Double
    Public IVAVENINTRA As Double
    Public IVACORR As Double
    Public ACCONTO As Double
    Public IMPOSTATRIM As Double
    Public IVADALIQ As Double
    Public IVAACREDITO As Double
    Public IVAADEBITO As Double
    Public ARROTIVA As Double
    Public IVADASOSP As Double
    Public IVAVERSATA As Double

    ''' <summary>
    ''' Resets every field. ESENZ becomes an empty string, whereas a newly declared row holds
    ''' Nothing there.
    ''' </summary>
    Public Sub SetDefault()
        PERCIVA = 0
        PERCINDED = 0
        ESENZ = ""
        TOTIMPONVEN = 0
        IMPONVENINTRA = 0
        TOTIVAVEN = 0
        IVAVENINTRA = 0
        TOTIMPONACQ = 0
        TOTIVAACQ = 0
        IMPONACQINTRA = 0
        IMPONACQEXTRA = 0
        IVAACQINTRA = 0
        ExtraCommunityPurchaseVat = 0
        IMPONACQ_REVERSECHARGE = 0
        IVAACQ_REVERSECHARGE = 0
        IMPONCORR = 0
        IVACORR = 0
        ACCONTO = 0
        IMPOSTATRIM = 0
        IVADALIQ = 0
        IVAACREDITO = 0
        IVAADEBITO = 0
        ARROTIVA = 0
        IVAVERSATA = 0
        IVADASOSP = 0
    End Sub

    ''' <summary>
    ''' Adds each Double field of LR into the matching field of this row. PERCIVA, PERCINDED and
    ''' ESENZ are not combined and keep this row's values. For example, TOTIVAACQ of 10.5 plus LR's
    ''' 4.5 gives 15.
    ''' </summary>
    Public Sub Somma(ByVal LR As Liquidazione_Riga)
        TOTIMPONACQ += LR.TOTIMPONACQ
        IMPONACQINTRA += LR.IMPONACQINTRA
        IMPONACQEXTRA += LR.IMPONACQEXTRA
        TOTIMPONVEN += LR.TOTIMPONVEN
        IMPONVENINTRA += LR.IMPONVENINTRA
        IMPONCORR += LR.IMPONCORR
        IMPONACQ_REVERSECHARGE += LR.IMPONACQ_REVERSECHARGE

        TOTIVAACQ += LR.TOTIVAACQ
        IVAACQINTRA += LR.IVAACQINTRA
        ExtraCommunityPurchaseVat += LR.ExtraCommunityPurchaseVat
        TOTIVAVEN += LR.TOTIVAVEN
        IVAVENINTRA += LR.IVAVENINTRA
        IVACORR += LR.IVACORR
        IVAACQ_REVERSECHARGE += LR.IVAACQ_REVERSECHARGE

        ' These fields are added like the ones above, with no sign handling, so a negative value
        ' in LR lowers the running total.
        ACCONTO += LR.ACCONTO
        IMPOSTATRIM += LR.IMPOSTATRIM
        IVADALIQ += LR.IVADALIQ
        IVAACREDITO += LR.IVAACREDITO
        IVAADEBITO += LR.IVAADEBITO
        ARROTIVA += LR.ARROTIVA
        IVAVERSATA += LR.IVAVERSATA
        IVADASOSP += LR.IVADASOSP
    End Sub

End Structure
