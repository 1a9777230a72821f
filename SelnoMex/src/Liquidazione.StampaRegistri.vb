' Checks a VAT settlement record against its detail rows and sets the operator and timestamp
' before saving. It finds the settlement period's dates from the table and keeps per-section
' last-page counters in a memo field. It also prints the sales, purchase and corrispettivi
' registers plus the settlement. Stampa_Registri copies each register's page counter, row counter
' and memo into the shared fields NUltPagReg, NUltRigaReg and NULTPAGINE_SEZ, then calls
' StampaRegistro, then copies the fields back to that register's own fields. The shared fields
' therefore hold one register's values only between those steps. Totals are recomputed and the
' record saved before the settlement is printed, and all collected output is sent to the printer
' in one job at the end.
Imports ClsB_Base
Imports ClsB_Base.MathFunctions
Imports ClsB_Base.Printer
Imports ClsB_Base.UC_Component
Imports LormeTo
Imports LormeTo.Gea
Imports System.Windows.Forms
Imports ClsB_BaseUC

Partial Public Class Liquidazione
  Inherits DBClass
#Region "Statico"

#End Region
#Region "Funzionale"
#End Region
#Region "Database"



#End Region

#Region "Controlli Formali"
  ''' <summary>
  ''' Adds up each row's six amounts as Double and compares each sum with the matching header field,
  ''' with both sides rounded by Arrotonda using GBL_ARROTONDAMENTO_EURO. Each mismatch calls
  ''' ErroreValidazione with a suffix naming the amount, so several mismatches can be reported in
  ''' one call.
  ''' </summary>
  Protected Overrides Function Salva_ValidaClasse() As Integer

    ' Cleared first so only the checks made in this call decide the result.
    ValidateOnError = False
    ValidateError = ""

    Dim wTOTIMPONACQ As Double = 0
    Dim wTOTIVAACQ As Double = 0
    Dim wTOTIMPONVEN As Double = 0
    Dim wTOTIVAVEN As Double = 0
    Dim wIMPONCORR As Double = 0
    Dim wIVACORR As Double = 0
    Dim wRiga As Liquidazione_Riga
    ' With no rows every sum stays 0, so any non-zero header total is reported as a mismatch.
    For Each wRiga In Liquidazione_Righe
      wTOTIMPONACQ += Conv(wRiga.TOTIMPONACQ, VariantType.Double, "")
      wTOTIVAACQ += Conv(wRiga.TOTIVAACQ, VariantType.Double, "")
      wTOTIMPONVEN += Conv(wRiga.TOTIMPONVEN, VariantType.Double, "")
      wTOTIVAVEN += Conv(wRiga.TOTIVAVEN, VariantType.Double, "")
      wIMPONCORR += Conv(wRiga.IMPONCORR, VariantType.Double, "")
      wIVACORR += Conv(wRiga.IVACORR, VariantType.Double, "")
    Next
    ' Both sides go through the same rounding, so differences smaller than the rounding step, such
    ' as those left by adding Doubles, are not reported.
    If Arrotonda(Conv(TOTIMPONACQ, VariantType.Double, ""), GBL_ARROTONDAMENTO_EURO, False) <> Arrotonda(Conv(wTOTIMPONACQ, VariantType.Double, ""), GBL_ARROTONDAMENTO_EURO, False) Then
      ErroreValidazione(Traduci("Dati di testata/dettagli non corrispondenti", GlobalLanguage.Italiano, True, True, False), "su Impon. Acquisti")
    End If
    If Arrotonda(Conv(TOTIVAACQ, VariantType.Double, ""), GBL_ARROTONDAMENTO_EURO, False) <> Arrotonda(Conv(wTOTIVAACQ, VariantType.Double, ""), GBL_ARROTONDAMENTO_EURO, False) Then
      ErroreValidazione(Traduci("Dati di testata/dettagli non corrispondenti", GlobalLanguage.Italiano, True, True, False), "su IVA Acquisti")
    End If
    If Arrotonda(Conv(TOTIMPONVEN, VariantType.Double, ""), GBL_ARROTONDAMENTO_EURO, False) <> Arrotonda(Conv(wTOTIMPONVEN, VariantType.Double, ""), GBL_ARROTONDAMENTO_EURO, False) Then
      ErroreValidazione(Traduci("Dati di testata/dettagli non corrispondenti", GlobalLanguage.Italiano, True, True, False), "su Impon. Vendite")
    End If
    If Arrotonda(Conv(TOTIVAVEN, VariantType.Double, ""), GBL_ARROTONDAMENTO_EURO, False) <> Arrotonda(Conv(wTOTIVAVEN, VariantType.Double, ""), GBL_ARROTONDAMENTO_EURO, False) Then
      ErroreValidazione(Traduci("Dati di testata/dettagli non corrispondenti", GlobalLanguage.Italiano, True, True, False), "su IVA Vendite")
    End If
    If Arrotonda(Conv(IMPONCORR, VariantType.Double, ""), GBL_ARROTONDAMENTO_EURO, False) <> Arrotonda(Conv(wIMPONCORR, VariantType.Double, ""), GBL_ARROTONDAMENTO_EURO, False) Then
      ErroreValidazione(Traduci("Dati di testata/dettagli non corrispondenti", GlobalLanguage.Italiano, True, True, False), "su Impon. Corrispettivi")
    End If
    If Arrotonda(Conv(IVACORR, VariantType.Double, ""), GBL_ARROTONDAMENTO_EURO, False) <> Arrotonda(Conv(wIVACORR, VariantType.Double, ""), GBL_ARROTONDAMENTO_EURO, False) Then
      ErroreValidazione(Traduci("Dati di testata/dettagli non corrispondenti", GlobalLanguage.Italiano, True, True, False), "su IVA Corrispettivi")
    End If

    ' Returns NoValidate (3) when ValidateOnError is True after the checks, otherwise NoErr (0).
    If ValidateOnError Then
      Return ErrInt.NoValidate
    Else
      Return ErrInt.NoErr
    End If

  End Function
#End Region

#Region "Controlli Comportamentali"
  ''' <summary>
  ''' For an instance whose _DataLiq is 1/31/2000, which is the date GetDateLiquidazione uses for
  ''' its query-only object, returns 210 and sets nothing. Otherwise stamps the current operator
  ''' code and the current time.
  ''' </summary>
  Protected Overrides Function Salva_SettaProprietaClasse() As Integer

    '***** Definire Operatore su Sigla Operatore corrente

    If _DataLiq = #1/31/2000# Then
      Return (210)
    End If

    Operatore = GetSiglaOperatore()
    DataEffReg = Now

    Return 0

  End Function
#End Region

#Region "Custom"
  ''' <summary>
  ''' DataLiq is ByRef: when it comes in as 1/1/2000 it is replaced by the latest stored settlement
  ''' date before the end of the month containing the day ten days ago. For example, on 5 March that
  ''' is the last one before the end of February. The outputs receive the previous settlement date
  ''' and the start of the period.
  ''' </summary>
  Public Sub GetDateLiquidazione(ByRef DataLiq As Date, ByRef DaData_Output As Date, ByRef DataLiqPrec_Output As Date)
    ' Built only to run GetUltimaLiquidazione_Interna against the table; it is never saved.
    Dim wLiq As New Liquidazione(#1/31/2000#, False, Nothing, Nothing)

    If DataLiq = #1/1/2000# Then
      'Bisogna impostare la prima data di default
      DataLiq = wLiq.GetUltimaLiquidazione_Interna(UltimoDelMese(Now.AddDays(-10).Month, Now.AddDays(-10).Year))
    End If

    DataLiqPrec_Output = wLiq.GetUltimaLiquidazione_Interna(DataLiq)
    ' An equal result means no earlier settlement exists, so the previous date falls back to 31
    ' December of the year before. For example, with DataLiq 31 March and no earlier record, the
    ' previous date becomes 31 December and DaData_Output becomes 1 January.
    If DataLiq = DataLiqPrec_Output Then
      DataLiqPrec_Output = UltimoDelMese(12, DataLiqPrec_Output.Year - 1)
    End If

    wLiq = New Liquidazione(DataLiq, False, Nothing, Nothing)
    ' A stored settlement keeps its own start date; otherwise the period starts on the day after
    ' the previous settlement.
    If wLiq.Exist Then
      DaData_Output = wLiq.DaData.Date
    Else
      DaData_Output = DataLiqPrec_Output.Date.AddDays(1)
    End If
  End Sub

  ''' <summary>
  ''' Returns the latest LT_DATALIQ strictly earlier than the date part of DataMax, or DataMax
  ''' unchanged when no row qualifies. Callers detect the no-earlier case by comparing the result
  ''' with the value they passed.
  ''' </summary>
  Private Function GetUltimaLiquidazione_Interna(ByVal DataMax As Date) As Date
    Dim wSQL As String
    Dim wDBR As DBReader

    wSQL = "SELECT LT_DATALIQ FROM " & Table & _
           " WHERE LT_DATALIQ < " & CSQL(DataMax.Date, ConvSQL.Data, False) & _
           " ORDER BY LT_DATALIQ DESC"

    wDBR = New DBReader(Nothing, Nothing, wSQL, False, Nothing, True)
    If wDBR.Read Then
      DataMax = CDate(Conv(wDBR.FieldValue("LT_DATALIQ"), VariantType.Date, ""))
    End If
    wDBR.Close()
    wDBR = Nothing

    Return DataMax
  End Function

#Region "Gestione dei progressivi"
  ''' <summary>
  ''' Riporta il numero di pagine stampate
  ''' </summary>
  ''' <param name="wSEZ">Sezionale</param>
  Public Function NumeroPagineSezionali_Leggi(ByVal wSEZ As String) As Integer
    ' Memo lines have the form "c:n". The line whose first character equals the second character
    ' of wSEZ gives n read from the third character on, and the last matching line wins. For
    ' example, with wSEZ "V2" the line "2:12" gives 12. Returns 0 when nothing matches or any
    ' exception occurs.
    Dim wR As Integer
    Dim wDati As String

    NumeroPagineSezionali_Leggi = 0
    Try
      'Carica tutti i sezionali in memoria 
      For wR = 1 To NRigheCampoMemo(NULTPAGINE_SEZ)
        wDati = Conv(RigaCampoMemo(NULTPAGINE_SEZ, wR), VariantType.String, "")
        If Mid(wDati, 1, 1) = Mid(wSEZ, 2, 1) Then
          NumeroPagineSezionali_Leggi = Conv(Mid(wDati, 3), VariantType.Integer, "")
        End If
      Next wR
    Catch ex As Exception
    End Try

  End Function
  ''' <summary>
  ''' Rebuilds the memo: every line for another section is kept in order, any line for this section
  ''' is dropped, and one new "c:n" line is appended. For example, with wSEZ "V2", wNewProgr 15 and
  ''' the memo "1:4" plus "2:9", the result is "1:4" then "2:15".
  ''' </summary>
  Public Sub NumeroPagineSezionali_Scrivi(ByVal wSEZ As String, ByVal wNewProgr As Integer)
    Dim wR As Integer
    Dim wMemo As String
    Dim wChar As String
    Dim wDati As String

    Try
      wMemo = ""
      For wR = 1 To NRigheCampoMemo(NULTPAGINE_SEZ)
        wDati = Conv(RigaCampoMemo(NULTPAGINE_SEZ, wR), VariantType.String, "")
        wChar = Mid(wDati, 1, 1)
        If wChar = Mid(wSEZ, 2, 1) Then
          Continue For
        End If
        wMemo &= wDati & vbNewLine
      Next wR
      wMemo &= Mid(wSEZ, 2, 1) & ":" & Conv(wNewProgr, VariantType.String, "") & vbNewLine
      ' Assigned only after the loop, so an exception leaves the memo as it was.
      NULTPAGINE_SEZ = wMemo
    Catch ex As Exception
    End Try
  End Sub

#End Region

#Region "Stampa"
  '*************************************

  Public Function Stampa_Registri(ByVal DaDataLiq As Date, ByVal StaRegVen As Boolean, ByVal StaRegAcq As Boolean, ByVal StaRegCorr As Boolean, ByVal StaLiquidazione As Boolean, ByVal ControlloProgressivoProtocollo As Boolean, ByVal UltPagVen As Integer, ByVal UltPagAcq As Integer, ByVal UltPagCorr As Integer, ByVal UltRigaVen As Integer, ByVal UltRigaAcq As Integer, ByVal UltRigaCorr As Integer, Optional ByVal PerPrec_IVAADeb As Double = 0, Optional ByVal PerPrec_IVAACred As Double = 0, Optional ByVal PerPrec_Acconto As Double = 0, Optional ByVal AliqImpostaTrim As Single = 0, Optional ByVal DaSosp_Impon As Double = 0, Optional ByVal DaSosp_IVA As Double = 0, Optional ByVal LiqPlafond As Double = 0, Optional ByVal LiqNote As String = "", Optional ByVal ProgressBar As Object = Nothing, Optional ByVal PerCassa_Impon As Double = 0, Optional ByVal PerCassa_IVA As Double = 0, Optional ByVal PerCassa_VsFattImpon As Double = 0, Optional ByVal PerCassa_VsFattIVA As Double = 0, Optional ByVal VentIVA_TotCorrispettivi As Double = 0, Optional ByVal VentIVA_EleAliqIVA As String = "", Optional ByVal wMEMO_ULTPAGINE_SEZVEN As String = "", Optional ByVal wMEMO_ULTPAGINE_SEZACQ As String = "", Optional ByVal wMEMO_ULTPAGINE_SEZCORR As String = "") As Integer
    ' Returns 99 for the 1/31/2000 query-only instance. Every other path returns 0, including a
    ' cancelled printer choice.
    If _DataLiq = #1/31/2000# Then
      Return 99
    End If

    DaData = DaDataLiq
    AData = _DataLiq

    Dim wSoloLiquidazione As Boolean
    Dim wMsg As String

    ' On a real run whose period starts on 1 January, TA_PRCONT rows with TA_COD from "WA" to "XZ"
    ' are deleted before printing, and the result code is not checked.
    If Not StampaDiProva Then
      If DaData.Day = 1 And DaData.Month = 1 Then
        Dim wSQL As String = "DELETE FROM TA_PRCONT "
        wSQL = wSQL & " WHERE TA_COD BETWEEN " & CSQL("WA", ConvSQL.Stringa, False)
        wSQL = wSQL & " AND " & CSQL("XZ", ConvSQL.Stringa, False)
        Dim wRet As Integer
        wRet = ExecuteSQL(wSQL, Nothing, "", Nothing, False, False, 0, -1, False, Nothing, "", True, False)
      End If
    End If

    wSoloLiquidazione = False
    ' A settlement-only request still runs all three registers so the totals are computed and
    ' saved. The register rows are then cleared later so only the settlement is printed.
    If StaLiquidazione And Not StaRegVen And Not StaRegAcq And Not StaRegCorr Then
      wSoloLiquidazione = True
      StaRegVen = True
      StaRegAcq = True
      StaRegCorr = True
    End If

    wMsg = "Questa operazione esegue il calcolo dell'IVA e la stampa dei registri IVA" & vbCrLf
    PrinterRegistri = Stampa_DbClassSetPrinter(TypePrint.Text, False, "", True, "ASK", wMsg, False)
    If PrinterRegistri Is Nothing Then
      Return 0
    End If

    PrinterRegistri.PDoc.DocumentName = "Stampa Registri IVA"
    PrinterRegistri.MaxRowsPerPage = MaxRigheDaStamparePerPagina
    PrinterRegistri.SbarraUltimoFoglio = True
    PrinterRegistri.StampaDataPiePagina = False
    PrinterRegistri.StampaNPagPiePagina = False

    ProgressBar_SetValue(ProgressBar, 0, True)

    ' Set to the last register in print order, so Corrispettivi wins over Acquisti and Acquisti
    ' over Vendite. When the settlement is printed, the field is left as it was.
    If Not StaLiquidazione Then
      If StaRegCorr Then
        TipoRegistro_InUltimaPaginaStampa = TipoRegistroIVA.Corrispettivi
      ElseIf StaRegAcq Then
        TipoRegistro_InUltimaPaginaStampa = TipoRegistroIVA.Acquisti
      ElseIf StaRegVen Then
        TipoRegistro_InUltimaPaginaStampa = TipoRegistroIVA.Vendite
      End If
    End If

    Sta_DaData = DaData
    Sta_AData = _DataLiq

    If StaRegVen Then
      TipoRegistro = TipoRegistroIVA.Vendite
      NUltPagReg = UltPagVen
      NUltRigaReg = UltRigaVen
      NULTPAGINE_SEZ = wMEMO_ULTPAGINE_SEZVEN
      StampaRegistro(ControlloProgressivoProtocollo, ProgressBar, 0)
      ULTPAG_REGIVAVEN = NUltPagReg
      ULTRIGA_REGIVAVEN = NUltRigaReg
      ULTPAGINE_SEZVEN = NULTPAGINE_SEZ
    End If

    If StaRegAcq Then
      TipoRegistro = TipoRegistroIVA.Acquisti
      NUltPagReg = UltPagAcq
      NUltRigaReg = UltRigaAcq
      NULTPAGINE_SEZ = wMEMO_ULTPAGINE_SEZACQ
      ' Only the purchase register receives PerPrec_IVAACred as its third argument; the other
      ' registers pass 0.
      StampaRegistro(ControlloProgressivoProtocollo, ProgressBar, PerPrec_IVAACred)
      ULTPAG_REGIVAACQ = NUltPagReg
      ULTRIGA_REGIVAACQ = NUltRigaReg
      ULTPAGINE_SEZACQ = NULTPAGINE_SEZ
    End If

    If StaRegCorr Then
      TipoRegistro = TipoRegistroIVA.Corrispettivi
      ' With both ventilation values present, Stampa_Registro_VentilazioneIVA replaces the normal
      ' register, and the corrispettivi page, row and memo counters are neither loaded nor written
      ' back.
      If VentIVA_TotCorrispettivi <> 0 And VentIVA_EleAliqIVA <> "" Then
        Stampa_Registro_VentilazioneIVA(VentIVA_TotCorrispettivi, VentIVA_EleAliqIVA)
      Else
        NUltPagReg = UltPagCorr
        NUltRigaReg = UltRigaCorr
        NULTPAGINE_SEZ = wMEMO_ULTPAGINE_SEZCORR
        StampaRegistro(ControlloProgressivoProtocollo, ProgressBar, 0)
        ULTPAG_REGIVACORR = NUltPagReg
        ULTRIGA_REGIVACORR = NUltRigaReg
        ULTPAGINE_SEZCORR = NULTPAGINE_SEZ
      End If
    End If

    If StaRegVen Or StaRegAcq Or StaRegCorr Then
      CalcolaTotaliDaDettagli()
      ' A trial print saves only when SalvaDatiLiq is set.
      If Not StampaDiProva Or SalvaDatiLiq Then
        Salva(True, Nothing, Nothing, #1/1/2000#, True)
      End If
    End If

    If wSoloLiquidazione Then
      PrinterRegistri.ClearRows()
    End If

    If StaLiquidazione Then
      ' The settlement continues the sales register's page numbering: it starts from
      ' ULTPAG_REGIVAVEN, and the updated page number is written back and saved again.
      NUltPagReg = ULTPAG_REGIVAVEN
      StampaLiquidazione(PerPrec_IVAADeb, PerPrec_IVAACred, PerPrec_Acconto, AliqImpostaTrim, DaSosp_Impon, DaSosp_IVA, LiqPlafond, LiqNote, Nothing, PerCassa_Impon, PerCassa_IVA, PerCassa_VsFattImpon, PerCassa_VsFattIVA)
      ULTPAG_REGIVAVEN = NUltPagReg
      If Not StampaDiProva Or SalvaDatiLiq Then
        Salva(True, Nothing, Nothing, #1/1/2000#, True)
      End If
    End If

    If Not StampaDiProva Then
      ' The global last register date only moves forward, and is never changed on a trial print.
      If Conv(_DataLiq, VariantType.Date, "") > GetGBL_CONTAB_ULTDATA_REGIVA() Then
        GBL_CONTAB_ULTDATA_REGIVA = CDate(Conv(_DataLiq, VariantType.Date, ""))
        SalvaDataUltimoRegIVA()
      End If
    End If

    ' Everything queued in PrinterRegistri by the registers and the settlement is printed here as
    ' one job.
    Stampa_DbClassEseguiStampa(PrinterRegistri, False, True, False, True)
    ProgressBar_SetValue(ProgressBar, 0, False)
    Return 0
  End Function
#End Region

#End Region

End Class
