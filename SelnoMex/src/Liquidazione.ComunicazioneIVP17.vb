' Builds the periodic VAT liquidation XML for a date range from the MC_LIQUIDAZIONE_TESTATA rows,
' writing one iv:Modulo per row. The header and frontispiece come first. Then the credit or debit
' of the last liquidation before the range is read and carried forward from module to module. Each
' module's totals are adjusted with exemption detail rows from MC_LIQUIDAZIONE and with
' suspended-VAT and split-payment figures from Contab_StampeElenchi. Consistency warnings gather
' in ArrayLOG, and every amount is formatted by ComunicazioneIVP17_Importi. The XML goes either to
' a file with a companion log or to the current HTTP response.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports ClsB_Base.IO
Imports LormeTo
Imports GarroNor
Imports System.Xml
Imports System.Xml.Schema

Partial Public Class Liquidazione
    Inherits ClsB_Base.DBClass


    ''' <summary>
    ''' Numeric codes for the three VAT register kinds: sales, purchases and receipts.
    ''' </summary>
    Enum TipoRegistroIVA
        Vendite = 1
        Acquisti = 2
        Corrispettivi = 3
    End Enum

    ''' <summary>
    ''' Writes the communication for the liquidations dated from DaDataLiq to ADataLiq and returns 0
    ''' on both the file path and the web path. NomePath decides the destination. Empty declarant
    ''' fields fall back to company data, and the last flag picks trimester 4 or 5 for the closing
    ''' quarter.
    ''' </summary>
    Public Function ComunicazioneIVP17(ByVal NomePath As String, ByVal DaDataLiq As Date, ByVal ADataLiq As Date, ByVal CFDichiarante As String, ByVal CaricaDichiarante As String, ByVal CFIntermediario As String, ByVal ProgressBar As Object, ByVal ContribuentiTrimestraliSenzaAccontoIVA As Boolean) As Long

        ' The name part is first the two dates joined by an underscore. For a quarter start it is
        ' replaced by the first four characters plus the quarter digit, e.g. a start in July gives
        ' "YYYY3". Other start months keep the full date pair.
        Dim DataNome As String = ConvD_AAAAMMGG(DaDataLiq, False) & "_" & ConvD_AAAAMMGG(ADataLiq, False)
        Select Case Month(DaDataLiq)
            Case 1
                DataNome = Mid(DataNome, 1, 4) & "1"
            Case 4
                DataNome = Mid(DataNome, 1, 4) & "2"
            Case 7
                DataNome = Mid(DataNome, 1, 4) & "3"
            Case 10
                DataNome = Mid(DataNome, 1, 4) & "4"
        End Select

        ' The file name joins the company VAT number, the literal "_LI_" and the period part
        ' computed above, with an .xml extension.
        Dim NomeFile As String = "IT" & ClsB_Base.Global.GetCOMPANY_PIVA & "_LI_" & DataNome & ".xml"
        Dim RowPath As String = NomePath & "\" & NomeFile

        Dim b_WEB As Boolean = False
        ' A path starting with "WEB" in any letter case switches output to an in-memory stream
        ' that is later sent as a download instead of written to disk.
        If UCase(Mid(RowPath, 1, 3)) = "WEB" Then
            b_WEB = True
        End If

        ProgressBar_SetValue(ProgressBar, 0, True)

        ' An empty declarant tax code becomes the company tax code, and an empty role becomes "1".
        ' Both values are then reused in the header and in the frontispiece.
        If Conv(CFDichiarante, vbString, "") = "" Then
            CFDichiarante = ClsB_Base.Global.GetCOMPANY_CFISC
        End If
        If Conv(CaricaDichiarante, vbString, "") = "" Then
            CaricaDichiarante = "1"
        End If


        Dim MS As System.IO.MemoryStream = New System.IO.MemoryStream
        Dim T As System.Xml.XmlTextWriter = Nothing
        If b_WEB Then
            T = New XmlTextWriter(MS, System.Text.Encoding.UTF8)
        Else
            ' The target folder is created first so the XmlTextWriter constructor can open the
            ' file.
            ClsB_Base.IO.IOPathCreate(IOFileProperty_Path(RowPath))

            T = New XmlTextWriter(RowPath, System.Text.Encoding.UTF8)
        End If

        T.Formatting = Formatting.Indented
        ' The namespace prefixes are written as literal xmlns attributes, so every element name
        ' below carries the "iv:" prefix as plain text.
        T.WriteStartDocument(False)
        T.WriteStartElement("iv:Fornitura")
        T.WriteAttributeString("xmlns:iv", "urn:www.agenziaentrate.gov.it:specificheTecniche:sco:ivp")
        T.WriteAttributeString("xmlns:ds", "http://www.w3.org/2000/09/xmldsig#")

        Dim ArrayLOG As New ArrayList

        '--------------------------------------------------
        'TESTATA
        '--------------------------------------------------
        T.WriteStartElement("iv:Intestazione")
        T.WriteElementString("iv:CodiceFornitura", "IVP18")
        T.WriteElementString("iv:CodiceFiscaleDichiarante", CFDichiarante)
        T.WriteElementString("iv:CodiceCarica", CaricaDichiarante)
        T.WriteEndElement()

        '--------------------------------------------------
        'COMUNICAZIONE
        '--------------------------------------------------
        T.WriteStartElement("iv:Comunicazione")
        ' The single communication always gets the fixed identifier "00001".
        T.WriteAttributeString("identificativo", "00001")

        '--------------------------------------------------
        'FRONTESPIZIO
        '--------------------------------------------------
        Dim Flag_InvioLiq As Boolean = True
        If Flag_InvioLiq Then
            T.WriteStartElement("iv:Frontespizio")
            Dim Flag_Trimestre As Boolean = True

            T.WriteElementString("iv:CodiceFiscale", ClsB_Base.Global.GetCOMPANY_CFISC)
            T.WriteElementString("iv:AnnoImposta", Year(ADataLiq))
            T.WriteElementString("iv:PartitaIVA", ClsB_Base.Global.GetCOMPANY_PIVA)
            T.WriteElementString("iv:CFDichiarante", CFDichiarante)
            T.WriteElementString("iv:CodiceCaricaDichiarante", CaricaDichiarante)
            T.WriteElementString("iv:FirmaDichiarazione", "1")
            ' The intermediary block is written only when a code is given, and the commitment date
            ' is today's date.
            If Not Conv(CFIntermediario, vbString, "") = "" Then
                T.WriteElementString("iv:CFIntermediario", Conv(CFIntermediario, vbString, ""))
                T.WriteElementString("iv:ImpegnoPresentazione", "1")
                T.WriteElementString("iv:DataImpegno", ClsB_Base.Global.ConvD_GGMMAAAA(Now.Date))
                T.WriteElementString("iv:FirmaIntermediario", "1")
            End If

            T.WriteEndElement()
        End If

        '--------------------------------------------------
        'LIQUIDAZIONI MENSILI/TRIMESTRALI
        '--------------------------------------------------
        Dim TrovatoMasterPrec As Boolean = False
        ' These hold the credit and debit of the previous period. They start from the last
        ' liquidation before the range and are overwritten after each module, so each module sees
        ' the balance of the one before it.
        Dim IVADebitoPeriodoPrec As Double = 0
        Dim IVACreditoPeriodoPrec As Double = 0
        Try
            ' Sorting in descending date order and reading a single row picks the latest
            ' liquidation strictly before DaDataLiq. Any error is swallowed, which leaves both
            ' amounts at zero and TrovatoMasterPrec False.
            Dim sSQL As String = "SELECT * FROM MC_LIQUIDAZIONE_TESTATA WHERE LT_DATALIQ < " & CSQL(DaDataLiq, ConvSQL.Data, False) & " ORDER BY LT_DATALIQ DESC"
            Dim DbRead As New ClsB_Base.DBReader(Nothing, Nothing, sSQL, False, Nothing, True)
            If DbRead.Read Then
                TrovatoMasterPrec = True
                IVACreditoPeriodoPrec = Conv(DbRead.FieldValue("LT_IVAACREDITO"), vbDouble, "")
                IVADebitoPeriodoPrec = Conv(DbRead.FieldValue("LT_IVAADEBITO"), vbDouble, "")
            End If
            DbRead.Close()
            DbRead = Nothing
        Catch ex As Exception
        End Try

        T.WriteStartElement("iv:DatiContabili")
        Try
            Dim Progressivo As Integer = 0
            Dim RichiestaLiqMensile As Boolean = False
            Dim RichiestaLiqTrimestrale As Boolean = False
            Dim TrimestreCorrente As Integer = 0
            Dim Cursore_Liq As ClsB_Base.DBReader = Nothing
            ' The loop runs over the liquidation headers in the range in ascending date order, and
            ' each row becomes one module.
            Dim sSQL As String = "SELECT * FROM MC_LIQUIDAZIONE_TESTATA WHERE LT_DATALIQ Between " & CSQL(DaDataLiq, ConvSQL.Data, False) & " And " & CSQL(ADataLiq, ConvSQL.Data, False) & " ORDER BY LT_DATALIQ"
            Cursore_Liq = New ClsB_Base.DBReader(Nothing, Nothing, sSQL, False, Nothing, True)
            Do While Cursore_Liq.Read()

                Progressivo = Progressivo + 1

                Dim DataLiqEff As DateTime = Conv(Cursore_Liq.FieldValue("LT_DATALIQ"), vbDate, "")
                ' A liquidation date that is not the last day of its month is only logged. The
                ' module is still written.
                If DataLiqEff <> UltimoDelMese(Month(DataLiqEff), Year(DataLiqEff)) Then
                    ArrayLOG.Add("Data Liquidazione Anomala : " + Conv(DataLiqEff, vbString, ""))
                End If

                T.WriteStartElement("iv:Modulo")
                ' Modules are numbered 1, 2, 3 and so on in date order.
                T.WriteElementString("iv:NumeroModulo", Progressivo)

                Try
                    Dim DaData As Date = Conv(Cursore_Liq.FieldValue("LT_DADATA"), vbDate, "")
                    Dim AData As Date = Conv(Cursore_Liq.FieldValue("LT_ADATA"), vbDate, "")

                    Dim NumTrimestre As Integer = 0

                    ' Only the month numbers are compared, so a row whose DaData and AData share a
                    ' month is treated as monthly and anything wider as quarterly.
                    If Month(DaData) = Month(AData) Then
                        RichiestaLiqMensile = True
                        T.WriteElementString("iv:Mese", Month(AData))
                    Else
                        RichiestaLiqTrimestrale = True

                        ' The quarter comes from the end month. For example, an AData in November
                        ' gives 4 when ContribuentiTrimestraliSenzaAccontoIVA is set and 5
                        ' otherwise. Once TrimestreCorrente becomes 5 it is not reset in the loop,
                        ' so later modules keep that value.
                        Select Case Month(AData)
                            Case 1, 2, 3
                                NumTrimestre = 1
                            Case 4, 5, 6
                                NumTrimestre = 2
                            Case 7, 8, 9
                                NumTrimestre = 3
                            Case 10, 11, 12
                                If ContribuentiTrimestraliSenzaAccontoIVA Then
                                    NumTrimestre = 4
                                Else
                                    NumTrimestre = 5
                                    TrimestreCorrente = NumTrimestre
                                End If
                        End Select

                        T.WriteElementString("iv:Trimestre", NumTrimestre)
                    End If

                    ' Both flags persist across rows, so after the first mix of monthly and
                    ' quarterly rows this warning repeats for every later module.
                    If RichiestaLiqMensile And RichiestaLiqTrimestrale Then
                        ArrayLOG.Add("Liquidazioni Anomale : Sono presenti sia liquidazioni mensili che trimestrali")
                    End If

                    '-----------------------------------------------------------------------------------------------------------------------------------------------------
                    'calcolo imponibili
                    '-----------------------------------------------------------------------------------------------------------------------------------------------------
                    Dim ImpVendite As Double = Conv(Cursore_Liq.FieldValue("LT_TOTIMPONVEN"), vbDouble, "") + Conv(Cursore_Liq.FieldValue("LT_IMPONCORR"), vbDouble, "")

                    'Escludo dall'imponibile gli acquisti intracee di beni (solo beni e non servizi)
                    ImpVendite = ImpVendite - Conv(Cursore_Liq.FieldValue("LT_IMPONACQ_REVERSE_CHARGE"), vbDouble, "")

                    'Escludo dall'imponibile gli acquisti intracee di BENI per BENI da Ricevere
                    ImpVendite = ImpVendite - Conv(Cursore_Liq.FieldValue("LT_IMPONACQINTRA"), vbDouble, "")

                    'Escludo dall'imponibile gli acquisti extracee di beni (solo beni e non servizi)
                    ImpVendite = ImpVendite - Conv(Cursore_Liq.FieldValue("LT_IMPONACQEXTRA"), vbDouble, "")

                    ' For example, sales 10000, receipts 2000, reverse charge 1000 and zero
                    ' intra/extra give 11000 before the exemption adjustments below.
                    Dim ImpAcquisti As Double = Conv(Cursore_Liq.FieldValue("LT_TOTIMPONACQ"), vbDouble, "")

                    '-----------------------------------------------------------------------------------------------------------------------------------------------------
                    'verifico le esenzioni escluse dalla liquidazione
                    '-----------------------------------------------------------------------------------------------------------------------------------------------------
                    Try
                        Dim CursoreDett As ClsB_Base.DBReader = Nothing
                        ' Detail rows with the same liquidation date are scanned. Each row whose
                        ' exemption has EscludiDaIVP set subtracts its sales, receipts and
                        ' purchase taxable amounts. If an error occurs partway, subtractions
                        ' already made stay in place.
                        Dim sSQL_Dett As String = "SELECT * FROM MC_LIQUIDAZIONE WHERE LI_DATALIQ = " & CSQL(DataLiqEff, ConvSQL.Data, False) & " ORDER BY LI_DATALIQ DESC"
                        CursoreDett = New ClsB_Base.DBReader(Nothing, Nothing, sSQL_Dett, False, Nothing, True)
                        Do While CursoreDett.Read()
                            Dim Esenz As String = Conv(CursoreDett.FieldValue("LI_ESENZ"), vbString, "")
                            If Conv(Esenz, vbString, "") <> "" Then
                                Dim MyEsenz As Esenzione = Gea.GetEsenz(Esenz)
                                If MyEsenz.EscludiDaIVP Then

                                    ImpVendite = ImpVendite - Conv(CursoreDett.FieldValue("LI_TOTIMPONVEN"), vbDouble, "")
                                    ImpVendite = ImpVendite - Conv(CursoreDett.FieldValue("LI_IMPONCORR"), vbDouble, "")

                                    ImpAcquisti = ImpAcquisti - Conv(CursoreDett.FieldValue("LI_TOTIMPONACQ"), vbDouble, "")
                                End If
                            End If
                        Loop
                        CursoreDett.Close()
                        CursoreDett = Nothing
                    Catch ex As Exception
                        ArrayLOG.Add("Si è verificato un errore sulla verifica delle esenzioni della liquidazione del " + Conv(DataLiqEff, vbString, "") + " : imponibili non ridotti")
                    End Try

                    '-----------------------------------------------------------------------------------------------------------------------------------------------------
                    Dim IvaVendite As Double = Conv(Cursore_Liq.FieldValue("LT_TOTIVAVEN"), vbDouble, "") + Conv(Cursore_Liq.FieldValue("LT_IVACORR"), vbDouble, "")
                    ' The VAT totals are taken as stored, before any suspended-VAT correction.
                    Dim IvaAcquisti As Double = Conv(Cursore_Liq.FieldValue("LT_TOTIVAACQ"), vbDouble, "")

                    '-----------------------------------------------------------------------------------------------------------------------------------------------------
                    'calcolo IVA SOSPESA
                    '-----------------------------------------------------------------------------------------------------------------------------------------------------
                    Dim CalcoloIvaSOSP As Double = Conv(Cursore_Liq.FieldValue("LT_IVADASOSP"), vbDouble, "")
                    ' Suspended VAT is reconciled only when the header stores a nonzero amount.
                    ' The same ContabStampe object serves both calls, so each pair of Calcolo
                    ' values must be read right after its own call, before the next call
                    ' overwrites them.
                    If CalcoloIvaSOSP <> 0 Then
                        Dim ContabStampe As New Contab_StampeElenchi
                        'Legge gli imponibili di attive
                        ContabStampe.StampaRegIva_DifferenzeLIQIVA_FattAttive(False, DaData, AData, True, False)
                        Dim ImporImponibileSOSP_Vendite As Double = Conv(ContabStampe.CalcoloIVASOSP_Impon, vbDouble, "")
                        Dim ImporImposteSOSP_Vendite As Double = Conv(ContabStampe.CalcoloIVASOSP_Imposta, vbDouble, "")
                        'Legge gli imponibili di passive
                        ContabStampe.StampaRegIva_DifferenzeLIQIVA_FattPassive(False, DaData, AData, True, False)
                        Dim ImporImponibileSOSP_Acquisti As Double = Conv(ContabStampe.CalcoloIVASOSP_Impon, vbDouble, "")
                        Dim ImporImposteSOSP_Acquisti As Double = Conv(ContabStampe.CalcoloIVASOSP_Imposta, vbDouble, "")
                        'Verifica che il totale della data documento sia uguale al totale della data movimento
                        Dim IvaSospDifferenze As Double = ImporImposteSOSP_Vendite - ImporImposteSOSP_Acquisti
                        ' The rounded sales-minus-purchases suspended tax is compared with
                        ' LT_IVADASOSP. On a mismatch the user is warned and only the stored
                        ' amount is added to IvaVendite. On a match, both taxable amounts and both
                        ' taxes are added to their sides.
                        If Arrotonda(IvaSospDifferenze, Gea.GBL_ARROTONDAMENTO_EURO, False) <> Arrotonda(CalcoloIvaSOSP, Gea.GBL_ARROTONDAMENTO_EURO, False) Then
                            Dim Str As String = "Data Liquidazione : " + Conv(AData, vbString, "") + vbCrLf
                            Str &= "Attenzione ! I totali delle differenze dovuti alla liquidazione IVA x cassa/data documento non corrispondono" & vbCrLf
                            Str &= "Verificare/Modificare i dati riepilogativi prima di inviare il flusso" & vbCrLf
                            Messaggio(Str, "", True, False, False)
                            'Aggiunge comunque l'importo delle differenze per far quadrare i totali
                            IvaVendite = IvaVendite + Conv(Cursore_Liq.FieldValue("LT_IVADASOSP"), vbDouble, "")
                        Else
                            ImpVendite = ImpVendite + ImporImponibileSOSP_Vendite
                            IvaVendite = IvaVendite + ImporImposteSOSP_Vendite
                            ImpAcquisti = ImpAcquisti + ImporImponibileSOSP_Acquisti
                            IvaAcquisti = IvaAcquisti + ImporImposteSOSP_Acquisti
                        End If
                    End If

                    '-----------------------------------------------------------------------------------------------------------------------------------------------------
                    'calcolo IVA SPLIT PAYMENT
                    '-----------------------------------------------------------------------------------------------------------------------------------------------------
                    Dim ContabStampeSPLIT As New Contab_StampeElenchi
                    ' The split-payment taxable amount is added only to the reported active total.
                    ' It changes neither the VAT figures nor ImpVendite.
                    ContabStampeSPLIT.RiepilogoFattSplitPayment_Stampa(DaData, AData, False, True)
                    Dim SplitImporImponibile_Vendite As Double = Conv(ContabStampeSPLIT.CalcoloIVASplitPayment_Impon, vbDouble, "")

                    Dim ImpVenditeDaVisualizzare As Double = ImpVendite + SplitImporImponibile_Vendite
                    '-----------------------------------------------------------------------------------------------------------------------------------------------------

                    T.WriteElementString("iv:TotaleOperazioniAttive", ComunicazioneIVP17_Importi(ImpVenditeDaVisualizzare))
                    T.WriteElementString("iv:TotaleOperazioniPassive", ComunicazioneIVP17_Importi(ImpAcquisti))
                    T.WriteElementString("iv:IvaEsigibile", ComunicazioneIVP17_Importi(IvaVendite))
                    T.WriteElementString("iv:IvaDetratta", ComunicazioneIVP17_Importi(IvaAcquisti))

                    ' Only one of the two is written. For example, 1000 due and 600 deducted give
                    ' IvaDovuta 400, and equal amounts give IvaCredito 0.
                    If IvaVendite > IvaAcquisti Then
                        T.WriteElementString("iv:IvaDovuta", ComunicazioneIVP17_Importi(IvaVendite - IvaAcquisti))
                    Else
                        T.WriteElementString("iv:IvaCredito", ComunicazioneIVP17_Importi(IvaAcquisti - IvaVendite))
                    End If

                    'interessi --------------------------------------------------
                    Dim Interessi As Double = Conv(Cursore_Liq.FieldValue("LT_IMPOSTATRIM"), vbDouble, "")
                    Dim Acconto As Double = Conv(Cursore_Liq.FieldValue("LT_ACCONTO"), vbDouble, "")

                    Dim IVAVersata As Double = Conv(Cursore_Liq.FieldValue("LT_IVAVERSATA"), vbDouble, "")

                    ' The opening balance is rebuilt only when no earlier liquidation was found,
                    ' the carried amounts are both zero, and the row starts in January. The
                    ' residual after the payments becomes the credit if it is above 0.05 and the
                    ' debit if it is below -0.05.
                    If Not TrovatoMasterPrec And IVACreditoPeriodoPrec = 0 And IVADebitoPeriodoPrec = 0 Then

                        If Month(DaData) = 1 Then 'sui trimestri in questo modo ma così perdo l'importo da versare reale gennaio
                            Dim IvaAcconto As Double = Conv(Cursore_Liq.FieldValue("LT_IVAACREDITO"), vbDouble, "")

                            ' Here the stored LT_IVAACREDITO is added on the amount-due side.
                            Dim DaVersare As Single = Arrotonda(IvaVendite + Interessi + IVADebitoPeriodoPrec + IvaAcconto, Gea.GBL_ARROTONDAMENTO_EURO, False)
                            Dim Disponibile As Single = Arrotonda(IvaAcquisti + Acconto + IVACreditoPeriodoPrec, Gea.GBL_ARROTONDAMENTO_EURO, False)
                            Dim Differenza As Single = Arrotonda(DaVersare - Disponibile, Gea.GBL_ARROTONDAMENTO_EURO, False)

                            Differenza = Arrotonda(Differenza - IVAVersata, Gea.GBL_ARROTONDAMENTO_EURO, False) 'tolgo i versamenti del periodo

                            If Differenza > 0.05 Then
                                IVACreditoPeriodoPrec = Arrotonda(Differenza, Gea.GBL_ARROTONDAMENTO_EURO, False)
                            End If
                            If Differenza < -0.05 Then
                                IVADebitoPeriodoPrec = Arrotonda(Differenza * (-1), Gea.GBL_ARROTONDAMENTO_EURO, False)
                            End If
                        End If
                    End If

                    Try
                        ' Consistency check: due amount minus available amount minus payments plus
                        ' this period's credit should be close to zero. For example, 1000 due, 600
                        ' deducted, 400 paid and no credit give 0, so nothing is logged. Any error
                        ' here is swallowed.
                        Dim DaVersare As Single = Arrotonda(IvaVendite + Interessi + IVADebitoPeriodoPrec, Gea.GBL_ARROTONDAMENTO_EURO, False)
                        Dim Disponibile As Single = Arrotonda(IvaAcquisti + Acconto + IVACreditoPeriodoPrec, Gea.GBL_ARROTONDAMENTO_EURO, False)
                        Dim Differenza As Single = Arrotonda(DaVersare - Disponibile, Gea.GBL_ARROTONDAMENTO_EURO, False)

                        Differenza = Arrotonda(Differenza - IVAVersata, Gea.GBL_ARROTONDAMENTO_EURO, False) 'tolgo i versamenti del periodo

                        Dim IVACreditoQuestoPeriodo As Double = Conv(Cursore_Liq.FieldValue("LT_IVAACREDITO"), vbDouble, "")
                        ' This mirrors the credit rule used for ImportoACredito below: a zero
                        ' credit with a negative payment uses the payment's absolute value.
                        If IVACreditoQuestoPeriodo = 0 And IVAVersata < 0 Then
                            IVACreditoQuestoPeriodo = IVAVersata * (-1)
                        End If
                        Differenza = Arrotonda(Differenza + IVACreditoQuestoPeriodo, Gea.GBL_ARROTONDAMENTO_EURO, False)

                        ' The residual is taken as an absolute value, so a gap of more than 0.05
                        ' in either direction is logged.
                        If Differenza < 0 Then Differenza = Differenza * (-1)

                        If Differenza > 0.05 Then
                            ArrayLOG.Add("Possibili Incongruenze sui valori del Mese " & Month(AData) & " : Calcolo Errato, differenza " + Conv(Differenza, vbString, "") + " E. Verificare Credito/Debito del mese precedente sulla tabella Liquidazioni IVA quindi ripetere la stampa dei registri IVA")
                        End If
                    Catch ex As Exception
                    End Try

                    If IVADebitoPeriodoPrec > 0 Then
                        T.WriteElementString("iv:DebitoPrecedente", ComunicazioneIVP17_Importi(IVADebitoPeriodoPrec))
                    End If

                    If IVACreditoPeriodoPrec > 0 Then
                        Dim TipoCredito As String = "iv:CreditoPeriodoPrecedente"
                        ' A credit carried into a module that starts in January is reported as a
                        ' credit of the previous year instead of the previous period.
                        If Month(DaData) = 1 Then TipoCredito = "iv:CreditoAnnoPrecedente"
                        T.WriteElementString(TipoCredito, ComunicazioneIVP17_Importi(IVACreditoPeriodoPrec))
                    End If

                    ' For trimester 5, both interest and the amount to pay or credit are omitted.
                    If TrimestreCorrente <> 5 Then
                        If Interessi > 0 Then
                            T.WriteElementString("iv:InteressiDovuti", ComunicazioneIVP17_Importi(Interessi))
                            'eventuali controlllino
                            If RichiestaLiqMensile Or RichiestaLiqTrimestrale And NumTrimestre >= 4 Then
                                ArrayLOG.Add("Liquidazioni Anomale : Non sono dovuti interessi per periodi mensili o per trimestrali 4 o 5")
                            End If
                        End If
                    End If
                    ' A positive advance writes the method code "1" followed by the amount.
                    If Acconto > 0 Then
                        T.WriteElementString("iv:Metodo", "1")
                        T.WriteElementString("iv:Acconto", ComunicazioneIVP17_Importi(Acconto))
                    End If
                    ' A positive payment is reported as an amount to pay. Otherwise the stored
                    ' credit is reported, and it may be zero.
                    If TrimestreCorrente <> 5 Then
                        If IVAVersata > 0 Then
                            T.WriteElementString("iv:ImportoDaVersare", ComunicazioneIVP17_Importi(IVAVersata))
                        Else
                            Dim IVAAcredito As Double = Conv(Cursore_Liq.FieldValue("LT_IVAACREDITO"), vbDouble, "")
                            'se il valore del credito è 0 e la IVA_versata è negativa allora è 
                            'obbligatorio inviare un credito maggiore di 0.
                            If IVAAcredito = 0 And IVAVersata < 0 Then
                                IVAAcredito = IVAVersata * (-1)
                            End If
                            T.WriteElementString("iv:ImportoACredito", ComunicazioneIVP17_Importi(IVAAcredito))
                        End If
                    End If

                    ' The stored credit and debit of this row become the previous balance for the
                    ' next module. This only happens when no exception was raised earlier in the
                    ' module.
                    IVACreditoPeriodoPrec = Conv(Cursore_Liq.FieldValue("LT_IVAACREDITO"), vbDouble, "")
                    IVADebitoPeriodoPrec = Conv(Cursore_Liq.FieldValue("LT_IVAADEBITO"), vbDouble, "")

                Catch ex As Exception
                    ArrayLOG.Add("Si è verificato un errore sulla liquidazione del " + Conv(DataLiqEff, vbString, ""))
                End Try
                ' The module element is closed even after an error, so the next module is not
                ' nested inside it.
                T.WriteEndElement() 'iv:Modulo
            Loop
            Cursore_Liq.Close()
            Cursore_Liq = Nothing
            T.WriteEndElement() 'iv:DatiContabili

            ' More than three liquidations in one communication is only logged. The file is still
            ' produced.
            If Progressivo > 3 Then
                ArrayLOG.Add("Numero anomalo di liquidazioni nel periodo : " + Conv(Progressivo, vbString, ""))
            End If

        Catch ex As Exception
            ArrayLOG.Add("Si è verificato un errore sulla lettura della tabella MC_LIQUIDAZIONE_TESTATA")
        End Try

        T.WriteEndElement() 'iv:Comunicazione
        T.WriteEndElement() 'Fornitura

        T.Flush()
        T.Close()

        If b_WEB Then
            ' Web mode: the buffered XML is sent as an attachment named like the file. The
            ' response is ended and the method returns before the log file is handled.
            Dim ByteBuffer As Byte() = ClsB_Base.Global.ConvMemoryStreamToByteArray(MS)

            System.Web.HttpContext.Current.Response.Clear()
            System.Web.HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=" & NomeFile)
            System.Web.HttpContext.Current.Response.AddHeader("Content-Length", ByteBuffer.Length.ToString)
            System.Web.HttpContext.Current.Response.ContentType = "application/octet-stream"
            System.Web.HttpContext.Current.Response.BinaryWrite(ByteBuffer)
            System.Web.HttpContext.Current.Response.End()

            Return 0
        End If


        ' The generated file is read back as lines and rewritten through the shared IO helpers, so
        ' its final form is whatever those helpers produce.
        Dim ArrayContenuto As ArrayList = ClsB_Base.IO.IOReadTextFile_ArrayList(RowPath, False)
        ClsB_Base.IO.IOWriteTextFile(RowPath, ArrayContenuto, False, False)

        'controlli
        Dim TextPath As String = RowPath + "_LOG.TXT"
        ' Any old log is deleted first. A new log is written and opened only when warnings exist,
        ' so a clean run leaves no log file.
        IOKill(TextPath, True, False)
        If ArrayLOG.Count > 0 Then
            IOWriteTextFile(TextPath, ArrayLOG, False, False)
            ExecuteWinCmd(TextPath, "", False, True)
        End If

        ProgressBar_SetValue(ProgressBar, 0, False)

        Return 0
    End Function

    ''' <summary>
    ''' Every amount in the XML passes through here and is formatted with two decimals by
    ''' ConvNSFormat.
    ''' </summary>
    Function ComunicazioneIVP17_Importi(ByVal Value As Double) As String
        Dim Str As String

        'TOLTI PUNTI
        Str = ClsB_Base.Global.ConvNSFormat(Value, 2, 0, False, True, False, False)

        Return Str
    End Function

End Class
