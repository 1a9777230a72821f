' Prints two pieces of the VAT settlement register through PrinterRegistri: the self-invoice
' register for one protocol series, and a general summary of the settlement totals.
' StampaRegistro_AutoFattura picks one of five 1-based arrays of self-invoice documents by series.
' It prints header, details and totals through other routines of the class, then copies the
' running TOTIMPON/TOTIMPOSTA into per-series fields. StampaRegistro_Riepilogo walks CollTotLiq
' and prints one fixed-width 100-character row per group, plus cash-VAT and split-payment rows and
' closing totals. Both read shared class state such as TipoRegistro, the period dates
' Sta_DaData/Sta_AData and the page counter NUltPagReg.
Imports ClsB_Base.ModPrinter
Imports ClsB_Base
Imports LormeTo

Partial Public Class Liquidazione
    Inherits DBClass      ' classe padre
    '------------------------------------------------------------------------------
    '   CLASSE LIQUIDAZIONE IVA
    '------------------------------------------------------------------------------

    'Memorizzo qui la classe di stampa dei registri così come viene passata 
    ' all'inizio della stampa e la utilizzo in tutte le altre routines

    'Memorizzo qui il tipo di registro IVA che sto stampando
    'così come viene passato all'inizio della stampa e lo utilizzo in tutte le altre routines

    'Memorizzo qui il tipo di registro IVA che ha subito una stampa nell'ultima pagina di stampa

    'Numero pagine di ogni Registro

    'Tabelle per la memorizzazione dei documenti delle autofatture
    'comprese elementi da 1 a X (X = numero totale autofatture)


    'Memorizza su variabile il sezionale di stampa

    'Accumulatori di Pagina
    'Utilizzare per non perdere il valore totale dell'imponibile o imposta di ogni singolo Registro

    'TOTALI IMPONIBIILE E IMPOSTA PER SEPARAZIONE AUTOFATTURE SPESOMETRO


    'COLLEZIONE CHE MEMORIZZA I TOTALI DA STAMPARE NEL CORPO DELLA PAGINA

    '********************** CALCOLO SPLIT PAYMENT ***********************


    '++++++++++++++++++++++++++++++++++++++++++++++++
    '+       STAMPA REGISTRO IVA          +
    '++++++++++++++++++++++++++++++++++++++++++++++
    '******************** StampaRegistro_AutoFattura ***********************************
    'Stampa Registro AutoFattura
    '---------------------------------------------------------------------------
    Private Sub StampaRegistro_AutoFattura(ByVal SerieProt As String)
        ' Gestione Autofatture Potenziata : Escamotage per separazione acquisti in tipologie spesometro
        Dim cnt As Integer
        ' Converted once to a string with an empty default so that it can be compared with the
        ' series constants below.
        Dim ConfrontoSerieProt As String = Conv(SerieProt, VariantType.String, "")
        Select Case ConfrontoSerieProt
            Case Gea.GBL_SERIEPROTACQINTRA_BENI
                ' Each array is filled from index 1 and element 0 is not used, so UBound = 0 means
                ' the series has no documents. In that case nothing is printed, and the per-series
                ' totals keep whatever values they already held.
                If UBound(TABAUTOFATTURA_BI) = 0 Then Exit Sub
            Case Gea.GBL_SERIEPROTACQINTRA_SERVIZI
                If UBound(TABAUTOFATTURA_SI) = 0 Then Exit Sub
            Case Gea.GBL_SERIEPROTACQEXTRA_SERVIZI
                If UBound(TABAUTOFATTURA_SE) = 0 Then Exit Sub
            Case Gea.GBL_SERIEPROT_REVERSE_CHARGE
                If UBound(TABAUTOFATTURA_RC) = 0 Then Exit Sub
            Case Else
                If UBound(TABAUTOFATTURA_ALTRE) = 0 Then Exit Sub
        End Select

        'stampo testata
        SEZIONALE = "AF" & SerieProt
        ' The running totals are reset before the header and detail calls, so the values copied
        ' into the per-series fields below cover only this series.
        TOTIMPON = 0
        TOTIMPOSTA = 0
        ' SEZIONALE already holds "AF" followed by the series (for example "AF" & "X" gives "AFX")
        ' when the header routine runs.
        StampaRegistro_Testata()

        'Stampo dettaglio scalando l'array degli autofatture
        Select Case CStr(Conv(SerieProt, VariantType.String, ""))
            Case Gea.GBL_SERIEPROTACQINTRA_BENI
                For cnt = 1 To UBound(TABAUTOFATTURA_BI)
                    ' The extra parentheses turn the element into an expression. A ByRef parameter
                    ' therefore receives a temporary copy, and the array element itself cannot be
                    ' modified by the call.
                    StampaDettaglio((TABAUTOFATTURA_BI(cnt)))
                Next
                ' Totals are read only after every detail has been printed, so each pair holds
                ' what TOTIMPON/TOTIMPOSTA contain after this series' header and detail calls.
                ' These pairs keep the series apart in the totals used for the spesometro.
                TOT_IMPON_AF_BI = TOTIMPON
                TOT_IMPOSTA_AF_BI = TOTIMPOSTA
            Case Gea.GBL_SERIEPROTACQINTRA_SERVIZI
                For cnt = 1 To UBound(TABAUTOFATTURA_SI)
                    StampaDettaglio((TABAUTOFATTURA_SI(cnt)))
                Next
                TOT_IMPON_AF_SI = TOTIMPON
                TOT_IMPOSTA_AF_SI = TOTIMPOSTA
            Case Gea.GBL_SERIEPROTACQEXTRA_SERVIZI
                For cnt = 1 To UBound(TABAUTOFATTURA_SE)
                    StampaDettaglio((TABAUTOFATTURA_SE(cnt)))
                Next
                TOT_IMPON_AF_SE = TOTIMPON
                TOT_IMPOSTA_AF_SE = TOTIMPOSTA
            Case Gea.GBL_SERIEPROT_REVERSE_CHARGE
                For cnt = 1 To UBound(TABAUTOFATTURA_RC)
                    StampaDettaglio((TABAUTOFATTURA_RC(cnt)))
                Next
                TOT_IMPON_AF_RC = TOTIMPON
                TOT_IMPOSTA_AF_RC = TOTIMPOSTA
            ' Any series that matches none of the four constants lands here; this branch stores no
            ' per-series total.
            Case Else
                For cnt = 1 To UBound(TABAUTOFATTURA_ALTRE)
                    StampaDettaglio((TABAUTOFATTURA_ALTRE(cnt)))
                Next
        End Select
        'stampo totali
        StampaRegistro_Totali

        '--------------------------------------
    End Sub
    '******************** StampaRegistro_Riepilogo ***********************************
    'Stampa Riepilogo di tutti i registri IVA scelti per la liquidazione
    'NB: E' eseguita dopo la Stampa del Totale dell'ultimo Registro Scelto
    '---------------------------------------------------------------------------
    Private Sub StampaRegistro_Riepilogo()
        ' TIPO stays empty when TipoRegistro is none of sales, purchases or receipts, and the
        ' title then reads "REGISTRO  DAL ...".
        Dim TIPO As String              'Tipologia Registro
        Dim TESTATA As String           'Testata
        Dim TESTATA1 As String          'Titolo del registro


        Dim RIGA As String              'Dettaglio del registro
        Dim LININI As String

        'TESTATE
        TESTATA = ""

        'Riga intestazione colonne: Imponibile, Esenzione, %IVA, Imposta, Note
        TESTATA += ConvSSFixedLength("", 10, False)
        ' Column widths are 10+15+26+4+15+30 = 100, the same length as the LININI separator, so
        ' headings line up with the data rows.
        TESTATA += ConvSSFixedLength("    Imponibile ", 15, False)
        TESTATA += ConvSSFixedLength("Esenzione/Indeducibilita'", 26, False)
        TESTATA += ConvSSFixedLength("%IVA", 4, False)
        TESTATA += ConvSSFixedLength("       Imposta ", 15, False)
        TESTATA += ConvSSFixedLength("Note", 30, False)

        ' A 100-dash separator is reused before every totals block and at the end of the summary.
        LININI = "".PadLeft(100, "-"c)

        'Stampo riepilogo generale

        'riga3 : Tipo Registro + Periodo + RIEPILOGO GENERALE
        TESTATA1 = ""
        TIPO = ""
        If TipoRegistro = TipoRegistroIVA.Vendite Then
            TIPO = "DELLE VENDITE"
        End If
        If TipoRegistro = TipoRegistroIVA.Acquisti Then
            TIPO = "DEGLI ACQUISTI"
        End If
        If TipoRegistro = TipoRegistroIVA.Corrispettivi Then
            TIPO = "DEI CORRISPETTIVI"
        End If
        ' Example title: "REGISTRO DEGLI ACQUISTI DAL <start> AL <end> - RIEPILOGO GENERALE - Pag.
        ' 5/<year>", with the dates converted to strings by Conv.
        TESTATA1 = "REGISTRO " & TIPO & " DAL " & Conv(Sta_DaData, VariantType.String, "") & " AL " & Conv(Sta_AData, VariantType.String, "")
        TESTATA1 = TESTATA1 + " - RIEPILOGO GENERALE"

        'numero pagina
        Me.NUltPagReg += 1
        ' The shared page counter is incremented before use, so the summary page continues the
        ' register's numbering. The year shown after the slash comes from the period start date.
        TESTATA1 = TESTATA1 + " - Pag. " + Conv(Me.NUltPagReg, VariantType.String, "") + "/" + Conv(Year(Sta_DaData), VariantType.String, "")

        'Stampo testata
        Dim TESTATA_INFO1 As String
        ' The two company lines repeat the register header: name and VAT number, then address,
        ' postcode, city and province.
        TESTATA_INFO1 = GetCOMPANY_NAME() + " - P.IVA " + GetCOMPANY_PIVA()
        Dim TESTATA_INFO2 As String
        TESTATA_INFO2 = GetCOMPANY_ADDRESS() + " - " + GetCOMPANY_CAP() + " " + GetCOMPANY_CITY() + " " + GetCOMPANY_PROV()

        PrinterRegistri.AddRow(TESTATA_INFO1)
        PrinterRegistri.AddRow(TESTATA_INFO2)
        PrinterRegistri.AddRow(TESTATA1)
        PrinterRegistri.AddRow("")
        PrinterRegistri.AddRow(TESTATA)
        PrinterRegistri.AddRow(LININI)

        'Stampo Dettagli
        '*****************************************
        Dim RIGA_IMP1 As String = ""
        Dim RIGA_IMP2 As String = ""
        Dim RIGA_IMP3 As String = ""
        Dim RIGA_IMP4 As String = ""
        Dim RIGA_IMP5 As String = ""

        ' The grand totals add up only the TABTOTIMPON/TABTOTIMPOSTA of each group; the cash and
        ' split-payment amounts are summed separately below.
        Dim TOTAIMPON As Double = 0
        Dim TOTAIMPOST As Double = 0

        Dim TOTAIMPON_IVASOSP_TOTALIZZATO As Double = 0
        Dim TOTAIMPOST_IVASOSP_TOTALIZZATO As Double = 0

        Dim TOTAIMPON_SOLO_SPLITPAYMENT_TOTALIZZATO As Double = 0
        Dim TOTAIMPOST_SOLO_SPLITPAYMENT_TOTALIZZATO As Double = 0

        Dim Obj_Liquidazione As New Liquidazione_Totali
        ' Rows are printed in the order of CollTotLiq, one per group of totals, and every group
        ' adds to the grand totals whether or not its row is printed.
        For Each Obj_Liquidazione In CollTotLiq
            '1) variabili di appoggio RIGA
            RIGA_IMP1 = ""                      'variabile 1: Indetraibilita'
            RIGA_IMP2 = ""                      'variabile 2: Imponibile
            RIGA_IMP3 = ""                      'variabile 3: Percentuale IVA
            RIGA_IMP4 = ""                      'variabile 4: Imposta
            RIGA_IMP5 = ""                      'variabile 5: Note

            '2) popolazione variabili di appoggio
            If Obj_Liquidazione.TABPERCINDED <> 0 Then
                ' Example: TABPERCINDED = 40 gives "Indetr.40%". The note column gets the
                ' formatted non-deductible amount only when that amount is non-zero.
                RIGA_IMP1 = "Indetr." & Conv(Obj_Liquidazione.TABPERCINDED, VariantType.String, "") & "%"
                If Obj_Liquidazione.TABIMPOINDED <> 0 Then RIGA_IMP5 = "Imp.Indetr." + ConvNSFormat(Obj_Liquidazione.TABIMPOINDED, 2, 0, True, True, False, False)
                ' On the sales register the same values are labelled as deductions. The Replace
                ' calls change both the column text and the note.
                If TipoRegistro = TipoRegistroIVA.Vendite Then      ' REBUS non bello... ma va
                    RIGA_IMP1 = RIGA_IMP1.Replace("Indetr.", "Detraz.")
                    RIGA_IMP5 = RIGA_IMP5.Replace("Indetr.", "Detraz.")
                End If
            End If

            ' An exemption code overrides the percentage label in the column, but any note already
            ' built stays. The description comes from TA_ESENZ by TA_COD, and "Esente" is shown
            ' when the lookup returns nothing.
            If Obj_Liquidazione.TABESENZ <> "" Then
                RIGA_IMP1 = DBFunct.ReadRecordDescription("TA_ESENZ", "TA_DESCRI", "TA_COD", Conv(Obj_Liquidazione.TABESENZ, VariantType.String, ""), Nothing, Nothing)
                If Conv(RIGA_IMP1, VariantType.String, "") = "" Then RIGA_IMP1 = "Esente"
            End If

            RIGA_IMP2 = ConvNSFormat(Obj_Liquidazione.TABTOTIMPON, 2, 14, True, True, False, False)
            ' A rate of zero or below leaves the %IVA column blank instead of printing 0.
            If Conv(Obj_Liquidazione.TABPERCIVA, VariantType.Single, "") > 0 Then
                RIGA_IMP3 = Conv(Obj_Liquidazione.TABPERCIVA, VariantType.String, "")
            Else
                RIGA_IMP3 = ""
            End If
            RIGA_IMP4 = ConvNSFormat(Obj_Liquidazione.TABTOTIMPOSTA, 2, 14, True, True, False, False)

            'INSERISCO DETTAGLI IN STAMPA
            If Obj_Liquidazione.TABTOTIMPON <> 0 Or Obj_Liquidazione.TABTOTIMPOSTA <> 0 Then
                RIGA = ""

                RIGA += ConvSSFixedLength("", 10, False)
                ' Data rows use 10 + (14+1) + 26 + 4 + (14+1) + 30 = 100 characters, matching the
                ' heading layout.
                RIGA += ConvSSFixedLength(RIGA_IMP2, 14, False) & " "
                RIGA += ConvSSFixedLength(RIGA_IMP1, 26, False)
                RIGA += ConvSSFixedLength(RIGA_IMP3, 4, False)
                RIGA += ConvSSFixedLength(RIGA_IMP4, 14, False) & " "
                RIGA += ConvSSFixedLength(RIGA_IMP5, 30, False)

                PrinterRegistri.AddRow(RIGA)


            End If

            '*******************************************************************************************
            'RIGA IVA IN SOSPENSIONE
            '*******************************************************************************************
            If Obj_Liquidazione.TABTOTIMPONIVASOSP <> 0 Then

                ' These start from the group's whole suspended amounts; any split-payment share
                ' for its rate is subtracted next.
                Dim W_IMPON As Double = Obj_Liquidazione.TABTOTIMPONIVASOSP
                Dim W_IVA As Double = Obj_Liquidazione.TABTOTIMPOSTAIVASOSP

                Dim w_Impon_Soggette_SplitPayment As Double = 0
                Dim w_Imposta_Soggette_SplitPayment As Double = 0

                ' Example at the ordinary rate: suspended totals 1000/220 and split-only totals
                ' 400/88 give a cash row of 600/132 and a split-payment row of 400/88. The test is
                ' on the split-only tax, not on its taxable amount.
                If (Conv(Obj_Liquidazione.TABPERCIVA, VariantType.Single, "") = Gea.GetGBL_IVAORD()) And (W_IVA_SOLO_IVASOSP <> 0) Then
                    W_IMPON = Arrotonda(W_IMPON - W_IMPON_SOLO_IVASOSP)
                    W_IVA = Arrotonda(W_IVA - W_IVA_SOLO_IVASOSP)

                    w_Impon_Soggette_SplitPayment = Arrotonda(W_IMPON_SOLO_IVASOSP)
                    w_Imposta_Soggette_SplitPayment = Arrotonda(W_IVA_SOLO_IVASOSP)
                End If

                ' The 4% and 10% rates use their own split-only fields in the same way. A rate
                ' matching none of the three tests keeps its whole suspended amount as cash VAT.
                If (Conv(Obj_Liquidazione.TABPERCIVA, VariantType.Single, "") = 4) And (W_IVA_SOLO_IVASOSP_4 <> 0) Then
                    W_IMPON = Arrotonda(W_IMPON - W_IMPON_SOLO_IVASOSP_4)
                    W_IVA = Arrotonda(W_IVA - W_IVA_SOLO_IVASOSP_4)

                    w_Impon_Soggette_SplitPayment = Arrotonda(W_IMPON_SOLO_IVASOSP_4)
                    w_Imposta_Soggette_SplitPayment = Arrotonda(W_IVA_SOLO_IVASOSP_4)
                End If

                If (Conv(Obj_Liquidazione.TABPERCIVA, VariantType.Single, "") = 10) And (W_IVA_SOLO_IVASOSP_10 <> 0) Then
                    W_IMPON = Arrotonda(W_IMPON - W_IMPON_SOLO_IVASOSP_10)
                    W_IVA = Arrotonda(W_IVA - W_IVA_SOLO_IVASOSP_10)

                    w_Impon_Soggette_SplitPayment = Arrotonda(W_IMPON_SOLO_IVASOSP_10)
                    w_Imposta_Soggette_SplitPayment = Arrotonda(W_IVA_SOLO_IVASOSP_10)
                End If

                ' The cash row is printed only when some tax remains; a remaining taxable amount
                ' with zero tax prints nothing.
                If W_IVA <> 0 Then
                    RIGA_IMP1 = "IVA Per Cassa"

                    RIGA_IMP2 = ConvNSFormat(W_IMPON, 2, 14, True, True, False, False)
                    If Conv(Obj_Liquidazione.TABPERCIVA, VariantType.Single, "") > 0 Then
                        RIGA_IMP3 = Conv(Obj_Liquidazione.TABPERCIVA, VariantType.String, "")
                    Else
                        RIGA_IMP3 = ""
                    End If

                    RIGA_IMP4 = ConvNSFormat(W_IVA, 2, 14, True, True, False, False)

                    RIGA_IMP5 = ""


                    RIGA = ""

                    RIGA += ConvSSFixedLength("", 10, False)
                    RIGA += ConvSSFixedLength(RIGA_IMP2, 14, False) & " "
                    RIGA += ConvSSFixedLength(RIGA_IMP1, 26, False)
                    RIGA += ConvSSFixedLength(RIGA_IMP3, 4, False)
                    RIGA += ConvSSFixedLength(RIGA_IMP4, 14, False) & " "
                    RIGA += ConvSSFixedLength(RIGA_IMP5, 30, False)

                    PrinterRegistri.AddRow(RIGA)



                End If

                If w_Imposta_Soggette_SplitPayment <> 0 Then
                    RIGA_IMP1 = "Split Payment"
                    ' For periods ending before 1 January 2015 the same amounts are labelled as
                    ' suspended VAT instead of split payment.
                    If Sta_AData < #1/1/2015# Then RIGA_IMP1 = "IVA in Sospensione"

                    RIGA_IMP2 = ConvNSFormat(w_Impon_Soggette_SplitPayment, 2, 14, True, True, False, False)
                    If Conv(Obj_Liquidazione.TABPERCIVA, VariantType.Single, "") > 0 Then
                        RIGA_IMP3 = Conv(Obj_Liquidazione.TABPERCIVA, VariantType.String, "")
                    Else
                        RIGA_IMP3 = ""
                    End If

                    RIGA_IMP4 = ConvNSFormat(w_Imposta_Soggette_SplitPayment, 2, 14, True, True, False, False)

                    RIGA_IMP5 = ""


                    RIGA = ""

                    RIGA += ConvSSFixedLength("", 10, False)
                    RIGA += ConvSSFixedLength(RIGA_IMP2, 14, False) & " "
                    RIGA += ConvSSFixedLength(RIGA_IMP1, 26, False)
                    RIGA += ConvSSFixedLength(RIGA_IMP3, 4, False)
                    RIGA += ConvSSFixedLength(RIGA_IMP4, 14, False) & " "
                    RIGA += ConvSSFixedLength(RIGA_IMP5, 30, False)

                    PrinterRegistri.AddRow(RIGA)

                End If

                ' Both sub-totals grow even when their rows were skipped because the tax was zero.
                TOTAIMPON_IVASOSP_TOTALIZZATO += W_IMPON
                TOTAIMPOST_IVASOSP_TOTALIZZATO += W_IVA

                TOTAIMPON_SOLO_SPLITPAYMENT_TOTALIZZATO += w_Impon_Soggette_SplitPayment
                TOTAIMPOST_SOLO_SPLITPAYMENT_TOTALIZZATO += w_Imposta_Soggette_SplitPayment

            End If

            ' Added after the suspended-VAT block so every group counts, including those whose
            ' main row was not printed.
            TOTAIMPON += Obj_Liquidazione.TABTOTIMPON
            TOTAIMPOST += Obj_Liquidazione.TABTOTIMPOSTA
        Next

        '**************** TOTALE IVA IN SOSPENSIONE *********************************
        If (TOTAIMPON_IVASOSP_TOTALIZZATO <> 0) Or (TOTAIMPOST_IVASOSP_TOTALIZZATO <> 0) Then
            ' The cash-VAT total block is printed only when at least one of its two sums is
            ' non-zero, and it is set off by a separator line.
            RIGA_IMP2 = ConvNSFormat(TOTAIMPON_IVASOSP_TOTALIZZATO, 2, 14, True, True, False, False)

            RIGA_IMP4 = ConvNSFormat(TOTAIMPOST_IVASOSP_TOTALIZZATO, 2, 14, True, True, False, False)

            RIGA_IMP3 = ""
            RIGA_IMP1 = ""
            RIGA_IMP5 = ""

            PrinterRegistri.AddRow(LININI)

            RIGA = ""

            ' The label takes the first 10-character column, which is blank in the data rows.
            RIGA += ConvSSFixedLength("IVAxCassa", 10, False)
            RIGA += ConvSSFixedLength(RIGA_IMP2, 14, False) & " "
            RIGA += ConvSSFixedLength("", 26, False)
            RIGA += ConvSSFixedLength("", 4, False)
            RIGA += ConvSSFixedLength(RIGA_IMP4, 14, False) & " "
            RIGA += ConvSSFixedLength("", 30, False)

            PrinterRegistri.AddRow(RIGA)

        End If

        'RIGA SPLIT PAYMENT
        If (TOTAIMPON_SOLO_SPLITPAYMENT_TOTALIZZATO <> 0) Or (TOTAIMPOST_SOLO_SPLITPAYMENT_TOTALIZZATO <> 0) Then
            ' The split-payment total follows the same pattern as the cash-VAT total, in its own
            ' block.
            RIGA_IMP2 = ConvNSFormat(TOTAIMPON_SOLO_SPLITPAYMENT_TOTALIZZATO, 2, 14, True, True, False, False)

            RIGA_IMP4 = ConvNSFormat(TOTAIMPOST_SOLO_SPLITPAYMENT_TOTALIZZATO, 2, 14, True, True, False, False)

            RIGA_IMP3 = ""
            RIGA_IMP1 = ""
            RIGA_IMP5 = ""

            PrinterRegistri.AddRow(LININI)

            RIGA = ""

            RIGA += ConvSSFixedLength("SplitPaym.", 10, False)
            RIGA += ConvSSFixedLength(RIGA_IMP2, 14, False) & " "
            RIGA += ConvSSFixedLength("", 26, False)
            RIGA += ConvSSFixedLength("", 4, False)
            RIGA += ConvSSFixedLength(RIGA_IMP4, 14, False) & " "
            RIGA += ConvSSFixedLength("", 30, False)

            PrinterRegistri.AddRow(RIGA)

        End If


        'Memorizzo il totale solo per la stampa del Totale Generale
        If TipoRegistro = TipoRegistroIVA.Vendite Then
            ' Only the sales register stores these values. For other register types the fields
            ' keep whatever they held before.
            Me.TTLiq_SplitPayment_Impon = TOTAIMPON_SOLO_SPLITPAYMENT_TOTALIZZATO
            Me.TTLiq_SplitPayment_IVA = TOTAIMPOST_SOLO_SPLITPAYMENT_TOTALIZZATO
        End If

        'imposto variabili di appoggio
        'Stampo riepilogo generale
        RIGA_IMP2 = ConvNSFormat(TOTAIMPON, 2, 14, True, True, False, False)    'variabile 2: Imponibile
        RIGA_IMP4 = ConvNSFormat(TOTAIMPOST, 2, 14, True, True, False, False)    'variabile 4: Imposta

        'creo riga dei totali
        RIGA_IMP3 = ""
        RIGA_IMP1 = ""
        RIGA_IMP5 = ""

        PrinterRegistri.AddRow(LININI)
        RIGA = ""
        ' "TOTALI IVA" fills the 10-character label column exactly.
        RIGA += ConvSSFixedLength("TOTALI IVA", 10, False)
        RIGA += ConvSSFixedLength(RIGA_IMP2, 14, False) & " "
        RIGA += ConvSSFixedLength("", 26, False)
        RIGA += ConvSSFixedLength("", 4, False)
        RIGA += ConvSSFixedLength(RIGA_IMP4, 14, False) & " "
        RIGA += ConvSSFixedLength("", 30, False)

        PrinterRegistri.AddRow(RIGA)

        PrinterRegistri.AddRow(LININI)
        ' A page break is added only when the register type last printed on a page differs from
        ' the current one; otherwise the following output continues on the same page.
        If TipoRegistro_InUltimaPaginaStampa <> TipoRegistro Then
            'SE CAMBIO TIPO REGISTRO
            PrinterRegistri.AddAfterPage()
        End If
    End Sub

End Class
