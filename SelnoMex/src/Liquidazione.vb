' Holds one settlement header row of table MC_LIQUIDAZIONE_TESTATA, identified by its settlement
' date, with public totals for the ACQ, VEN and CORR groups, the balance fields, and private print
' and accumulator state. The constructor applies defaults, optionally configures the management
' window grid, sets the table, truncates the date and reads the row unless the date is the default
' sentinel. Detail rows from MC_LIQUIDAZIONE can then be loaded into Liquidazione_Righe on
' request. TrattaListaChiavi supplies the single key column bound to _DataLiq, so the date must be
' set before any read.
Imports ClsB_Base
Imports LormeTo

Partial Public Class Liquidazione
    Inherits ClsB_Base.DBClass

    ''' <summary>
    ''' Key value of the header row; the constructor stores it with the time of day removed.
    ''' </summary>
    Private _DataLiq As Date ' 1
    Public DaData As Date ' 2
    Public AData As Date ' 8

    Public ULTPAG_REGIVAACQ As Integer
    Public ULTRIGA_REGIVAACQ As Integer
    Public ULTPAGINE_SEZACQ As String
    Public TOTIMPONACQ As Double ' 21
    Public IMPONACQINTRA As Double
    Public IMPONACQEXTRA As Double

    Public TOTIVAACQ As Double ' 23
    Public IVAACQINTRA As Double
    Public PurchaseExtraVat As Double

    Public IMPONACQ_REVERSECHARGE As Double
    Public IVAACQ_REVERSECHARGE As Double


    Public ULTPAG_REGIVAVEN As Integer
    Public ULTRIGA_REGIVAVEN As Integer
    Public ULTPAGINE_SEZVEN As String
    Public TOTIMPONVEN As Double ' 24
    Public TOTIVAVEN As Double
    Public IMPONVENINTRA As Double ' 26
    Public IVAVENINTRA As Double ' 27
    Public IMPONCORR As Double '25
    Public IVACORR As Double

    Public ULTPAG_REGIVACORR As Integer
    Public ULTRIGA_REGIVACORR As Integer
    Public ULTPAGINE_SEZCORR As String
    Public ACCONTO As Double '12
    Public IMPOSTATRIM As Double '12

    Public IVADALIQ As Double
    Public IVAACREDITO As Double ' 28
    Public IVAADEBITO As Double
    Public PLAFOND_ART8C As Double ' 29
    Public ARROTIVA As Double '17
    Public IVAVERSATA As Double ' 30
    Public IVADASOSP As Double
    Public PERCASSA_IMPONVEN As Double = 0
    Public PERCASSA_IVAVEN As Double = 0
    Public PERCASSA_IMPONACQ As Double = 0
    Public PERCASSA_IVAACQ As Double = 0
    Public PERCASSA_IMPONDASOSP As Double = 0
    Public PERCASSA_IVADASOSP As Double = 0
    Public SPLITPAYMENT_IMPON As Double = 0
    Public SPLITPAYMENT_IVA As Double = 0

    Public PAGAM_CONTOCORRENTE As String 'contoce*
    Public PAGAM_DATALIQUIDAZIONE As Date
    Public PAGAM_IVALIQ As Double

    Public RifMovCont As Long = 0
    Public RifMovCont2 As Long = 0
    Public DataEffReg As Date

    Dim PrinterRegistri As Object

    Dim TipoRegistro As TipoRegistroIVA
    Dim TipoRegistro_InUltimaPaginaStampa As TipoRegistroIVA

    Dim NUltPagReg As Integer
    Dim NUltRigaReg As Integer
    Dim NULTPAGINE_SEZ As String
    Dim Sta_DaData As Date
    Dim Sta_AData As Date

    ''' <summary>
    ''' Starts at zero; MaxRigheDaStamparePerPagina defaults to 80 and is public, so callers can
    ''' change it before printing.
    ''' </summary>
    Dim RigheStampate As Integer = 0
    Public MaxRigheDaStamparePerPagina As Integer = 80
    Public StampaDiProva As Boolean = False
    Public SalvaDatiLiq As Boolean = True

    ''' <summary>
    ''' These arrays are not allocated here and stay Nothing until assigned elsewhere in the class.
    ''' </summary>
    Dim TABAUTOFATTURA_BI() As Long
    Dim TABAUTOFATTURA_SI() As Long
    Dim TABAUTOFATTURA_SE() As Long
    Dim TABAUTOFATTURA_RC() As Long
    Dim TABAUTOFATTURA_ALTRE() As Long
    Dim SEZIONALE As String = ""
    Dim OLDNUMPROT As Long = 0

    Dim TOTIMPON As Double = 0
    Dim TOTIMPOSTA As Double = 0
    Dim TOT_IMPON_AF_BI As Double = 0
    Dim TOT_IMPOSTA_AF_BI As Double = 0
    Dim TOT_IMPON_AF_SI As Double = 0
    Dim TOT_IMPOSTA_AF_SI As Double = 0
    Dim TOT_IMPON_AF_SE As Double = 0
    Dim TOT_IMPOSTA_AF_SE As Double = 0
    Dim TOT_IMPON_AF_RC As Double = 0
    Dim TOT_IMPOSTA_AF_RC As Double = 0
    Dim TOT_IMPON_AF_RC_SOLOEXTRAUE As Double = 0
    Dim TOT_IMPOSTA_AF_RC_SOLOEXTRAUE As Double = 0
    ''' <summary>
    ''' Unlike Liquidazione_Righe, which is created with the object, CollTotLiq starts as Nothing.
    ''' </summary>
    Dim CollTotLiq As Collection

    ''' <summary>
    ''' Detail table for the rows, separate from the header table that the constructor assigns to
    ''' Table.
    ''' </summary>
    Private Table_Details_Righe As String = "MC_LIQUIDAZIONE"
    Public Liquidazione_Righe As New Collection
    Public Liquidazione_Riga_Current As Liquidazione_Riga

    Private W_IMPON_SOLO_IVASOSP As Double = 0
    Private W_IVA_SOLO_IVASOSP As Double = 0
    Private W_IMPON_SOLO_IVASOSP_4 As Double = 0
    Private W_IVA_SOLO_IVASOSP_4 As Double = 0
    Private W_IMPON_SOLO_IVASOSP_10 As Double = 0
    Private W_IVA_SOLO_IVASOSP_10 As Double = 0
    Private TTLiq_SplitPayment_Impon As Double = 0
    Private TTLiq_SplitPayment_IVA As Double = 0

    ' IVA seconda liquidazione trimestre
    ' ------------------------------
    Public ComunicazioneIVP17_QUARTOTRIMESTRE As Integer = 5

    ''' <summary>
    ''' The default date 31/1/2000 acts as a sentinel: passing no date, or that date, builds an
    ''' empty object without reading the database.
    ''' </summary>
    Sub New(Optional ByVal DataInput As Date = #1/31/2000#,
            Optional ByVal LoadDetails As Boolean = False,
            Optional NOTUSED_1 As Object = Nothing,
            Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing)

        ' When a parent DBClass is given, its transaction object is set on this one before
        ' defaults or reads run.
        If ClsFather IsNot Nothing Then
            SetTransactionObject(ClsFather)
        End If

        ' Runs before Table and _DataLiq are assigned, so it acts on an object with no key yet.
        SetPropertiesDefault()

        If Gea.GBL_TABE00_GESTWND Then
            ' Riferimento Window Gestione
            WindowGestione_DLL = "SelnoMex.dll"
            WindowGestione_Nome = "TABE08LIQ_WPF"
            ' Elenco campi da mostrare
            WindowGestione_SoloCampiInGriglia = New String() {"LT_DATALIQ",
                                                              "LT_DADATA",
                                                              "LT_ADATA",
                                                              "LT_TOTIMPONACQ",
                                                              "LT_TOTIVAACQ",
                                                              "LT_TOTIMPONVEN",
                                                              "LT_TOTIVAVEN",
                                                              "LT_IMPONCORR",
                                                              "LT_IVACORR",
                                                              "LT_IVADALIQ",
                                                              "LT_IVAACREDITO",
                                                              "LT_IVAVERSATA"}

            ' Ordinamento
            WindowGestione_OrderByGriglia = "LT_DATALIQ"
        End If


        Table = "MC_LIQUIDAZIONE_TESTATA"


        _DataLiq = DataInput.Date
        ' Built from the truncated date, so the description shows the same value used as the key.
        DescrizioneOggettoDBClass = "Data Liquidazione " & _DataLiq
        ' The comparison uses the truncated date, so 31/1/2000 with any time of day is also
        ' treated as the sentinel and skips ReadTable.
        If _DataLiq <> #1/31/2000# Then
            ReadTable()
        End If

        ' Detail rows load only when requested, with a fixed date argument, and this happens even
        ' when no header row was read.
        If LoadDetails Then LoadLiquidazione_Righe(#1/1/2000#)

    End Sub

    Protected Overrides Sub TrattaListaChiavi(TIPO As TipoTrattaCampi)

        ' Registers LT_DATALIQ as the only key column, bound to _DataLiq and labelled for display.
        TrattaCampi(TIPO, ListPrimaryKeys, "LT_DATALIQ", _DataLiq, Nothing, 32000, "Data Liquidazione")

        ' Espressione Per posizionarmi nella Window di Gestione
        WindowGestione_PKey = Conv(_DataLiq, VariantType.String)

    End Sub

End Class
