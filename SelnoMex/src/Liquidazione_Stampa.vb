' Prints the detail rows of one accounting movement into the VAT register and, in the same pass,
' accumulates the amounts later used for the VAT settlement. StampaDettaglio loads the movement
' and keeps only rows with a nonzero taxable amount or rows posted to the VAT sales or purchase
' account. For each such row it derives the taxable (Dare) and tax (Avere) from the register type
' and the causale, and adds them to the class totals and to the per-rate entries of CollTotLiq. It
' then lays the row out as a fixed-width string and hands it to PrinterRegistri. RigheStampate,
' NUltRigaReg, CollTotLiq and the TOT and W_ totals are class state that each call updates and
' never resets, so the method is called once per movement in register order and the totals are
' read after the last call.
Imports LormeTo.Gea
Imports ClsB_Base.Global

Partial Public Class Liquidazione
    Inherits ClsB_Base.DBClass

    ''' <summary>
    ''' Only the first printed row of the movement carries registration, document and party data;
    ''' later rows leave those columns blank.
    ''' </summary>
    Private Sub StampaDettaglio(ByVal NumMovimento As Long)

        Dim MovCont As LormeTo.MovimentoContabilita
        Dim MovRighe_RigaLetta As LormeTo.MovimentiContabilita_Riga
        Dim PrimaRigaStampata As Boolean
        ' SbilImpon and SbilIVA carry the amounts of a reverse-charge purchase row to a later
        ' zero-amount row on the VAT sales account of the same movement; they start at zero on
        ' every call.
        Dim SbilImpon As Double
        Dim SbilIVA As Double

        ' The page break is checked only here, before the movement's rows, so all rows of one
        ' movement go to the same page even if they take the count past
        ' MaxRigheDaStamparePerPagina; StampaRegistro_Testata then prints the header on the new
        ' page.
        If RigheStampate > MaxRigheDaStamparePerPagina Then
            With Me.PrinterRegistri
                .AddAfterPage()
                StampaRegistro_Testata()
            End With
        End If

        '---------------------
        MovCont = New LormeTo.MovimentoContabilita(NumMovimento, True)
        '---------------------

        PrimaRigaStampata = True
        ' ImpStamIVADetr is the bias added before the second rounding of the recomputed tax below;
        ' it is zero when mathematical rounding is configured.
        Dim ImpStamIVADetr As Single
        SbilImpon = 0
        SbilIVA = 0
        ' Once an intra-community party is found the flag stays True for the remaining rows of
        ' this movement; it is False at the start of each call.
        Dim ClienteCestaStanziale As Boolean = False
        ' Rows are handled in the order MovCont returns them, and that order matters: the first
        ' printed row gets the header data, and reverse-charge amounts flow from an earlier row to
        ' a later one.
        For Each MovRighe_RigaLetta In MovCont.MovimentiContabilita_Righe

            '--------------------
            If Not IsWebProject() Then ClsB_Base.Form.DoEvents()
            '--------------------

            Dim Stampo_Riga As Boolean = False

            ' A row is printed when it has a taxable amount, or when its account is the VAT sales
            ' or VAT purchase account even with zero taxable, so tax-only rows appear next to the
            ' taxable ones.
            If MovRighe_RigaLetta.Fa_Impon <> 0 Then
                Stampo_Riga = True
            Else
                Select Case MovRighe_RigaLetta.CodPC
                    Case GetGBL_CONTOIVAVEND, GetGBL_CONTOIVAACQ
                        Stampo_Riga = True
                End Select
            End If

            If Stampo_Riga Then
                Dim CodFornitore As String = ""
                Dim NumRegistrazione As String = ""
                Dim DataRegistrazione As String = ""
                Dim NumDocumento As String = ""
                Dim DataDocumento As String = ""
                Dim NumProt As String = ""
                Dim RagSocFornitore As String = ""
                Dim CodITES As String = ""
                Dim CodIntraCEE As String = ""
                Dim ImpDare As String = ""
                Dim PerIVA As String = ""
                Dim ImpAvere As String = ""
                Dim DescriprimeNote As String = ""

                ' PrimaRigaStampata is cleared on the first row that passes the filter, so this
                ' block runs at most once per movement; the flag also tells the currency line
                ' after the loop whether anything was printed.
                If PrimaRigaStampata Then
                    PrimaRigaStampata = False
                    Dim PrimaCon As String = ""
                    PrimaCon = Conv(SEZIONALE, VariantType.String)
                    ' With a sezionale set, the progressive is reset to zero for every movement;
                    ' without one, NUltRigaReg keeps counting across calls, so the first printed
                    ' movement gets 1, the next 2, and so on.
                    If PrimaCon <> "" Then
                        NUltRigaReg = 0
                    Else
                        NUltRigaReg = NUltRigaReg + 1
                    End If

                    NumRegistrazione = ConvNSFormat(NUltRigaReg, 0, 6)
                    DataRegistrazione = Conv(MovCont.DataReg, VariantType.String)
                    NumDocumento = ConvNSFormat(MovCont.NumProt.Numero, 0, 6, _
                                                    False, True, False, False)
                    ' When the formatted protocol number exceeds six characters and its first two
                    ' characters match the last two of the registration date string, only its last
                    ' six characters are kept; otherwise the longer value stays and the
                    ' fixed-width layout decides what is shown.
                    If Len(NumDocumento) > 6 Then
                        'Se lunga prova a togliere i primi 2 (anno)
                        If Mid(NumDocumento, 1, 2) = Right(DataRegistrazione, 2) Then
                            NumDocumento = Right(NumDocumento, 6)
                        End If
                    End If

                    ' With a series the number becomes a leading space, the series and a
                    ' four-digit number; above 9999 the space is dropped and five digits are used,
                    ' so with a one-character series both forms have the same length (1+1+4 and
                    ' 1+5).
                    If Conv(MovCont.NumProt.Serie, VariantType.String) <> "" Then
                        NumDocumento = " " & Conv(MovCont.NumProt.Serie, VariantType.String) & _
                                       ConvNSFormat(MovCont.NumProt.Numero, 0, 4)

                        If Conv(MovCont.NumProt.Numero, VariantType.Long) > 9999 Then
                            NumDocumento = Conv(MovCont.NumProt.Serie, VariantType.String) & _
                                           ConvNSFormat(MovCont.NumProt.Numero, 0, 5)
                        End If
                    End If

                    ' NumProt is filled here from the document number and date in MovCont.NumDoc,
                    ' while NumDocumento above holds the protocol number; the layout below prints
                    ' them under these names.
                    DataDocumento = Conv(MovCont.NumDoc.Data, VariantType.String)
                    NumProt = ConvNSFormat(MovCont.NumDoc.Numero, 0, 6, _
                                                False, True, False, False)
                    If Len(NumProt) > 6 Then
                        'Se lunga prova a togliere i primi 2 (anno)
                        If Mid(NumProt, 1, 2) = Right(DataDocumento, 2) Then
                            NumProt = Right(NumProt, 6)
                        End If
                    End If

                    ' The party code drives the name lookup and the ITES and intra markers; with
                    ' an empty code all three stay blank.
                    CodFornitore = Conv(MovCont.Fa_Clifor, VariantType.String)

                    RagSocFornitore = ""
                    CodITES = ""
                    CodIntraCEE = ""
                    If CodFornitore <> "" Then
                        Dim F As LormeTo.Anag
                        F = GetAnag(CodFornitore)
                        RagSocFornitore = Conv(F.DatiAnag.RagSoc, VariantType.Empty)

                        ' A code whose record yields no company name prints a placeholder with the
                        ' code, so the row still shows which party was not found.
                        If Conv(RagSocFornitore, VariantType.String) = "" Then RagSocFornitore = "Cod. " & CodFornitore & ": " & "ANAGR. NON TROVATA"

                        ' Extra-community parties get "**" in the ITES column, intra-community
                        ' ones in the intra column; IntraCom also sets ClienteCestaStanziale,
                        ' which later adds reverse-charge purchase amounts to
                        ' TOT_IMPON_AF_RC_SOLOEXTRAUE and TOT_IMPOSTA_AF_RC_SOLOEXTRAUE.
                        If F.Ites = LormeTo.GEA_AnagraficaITES.ExtraCom Then
                            CodITES = "**"
                        End If

                        If F.Ites = LormeTo.GEA_AnagraficaITES.IntraCom Then
                            CodIntraCEE = "**"
                            ClienteCestaStanziale = True
                        End If
                    End If

                    ' The Corrispettivi register prints the movement description in the name
                    ' column instead of the party name.
                    If TipoRegistro = TipoRegistroIVA.Corrispettivi Then
                        RagSocFornitore = Conv(MovCont.Descri, VariantType.String)
                    End If

                Else
                    ' Blank header fields mark a continuation row; the empty NumRegistrazione is
                    ' what lets the check near the end drop continuation rows with no amounts.
                    NumRegistrazione = ""
                    DataRegistrazione = ""
                    NumProt = ""
                    NumDocumento = ""
                    DataDocumento = ""
                    RagSocFornitore = ""
                    CodITES = ""
                    CodIntraCEE = ""
                End If


                '*************************************************************************
                Dim Dare As Double = 0
                Dim Avere As Double = 0
                Dim Descri As String = ""
                If Stampo_Riga Then

                    '######################################
                    '     AVERE, DARE, DESCRI, IVA%, etc
                    '######################################
                    Dare = Conv(MovRighe_RigaLetta.Fa_Impon, VariantType.Double)
                    ' By default the tax is the row's credit minus its debit, so a sales tax row
                    ' with ImpAvere 22 and ImpDare 0 gives Avere 22; the purchase register flips
                    ' the subtraction, so a purchase row with ImpDare 22 also gives 22.
                    Avere = Conv(MovRighe_RigaLetta.ImpAvere, VariantType.Double) - _
                        Conv(MovRighe_RigaLetta.ImpDare, VariantType.Double)

                    If TipoRegistro = TipoRegistroIVA.Acquisti Then
                        Avere = Conv(MovRighe_RigaLetta.ImpDare, VariantType.Double) - _
                        Conv(MovRighe_RigaLetta.ImpAvere, VariantType.Double)
                    End If
                    ' For the supplier self-invoice causale the tax is the debit alone, overriding
                    ' both calculations above.
                    If MovCont.Causale = GetGBL_CAUSCONT_AUTOFATTURAFOR() Then
                        Avere = Conv(MovRighe_RigaLetta.ImpDare, VariantType.Double)
                    End If

                    ' An exemption code forces the tax to zero, and in the purchase register a
                    ' 100% non-deductible row is also printed with zero tax; all later steps see
                    ' these zeros.
                    If Conv(MovRighe_RigaLetta.Fa_Esenz, VariantType.String) <> "" Then
                        Avere = 0
                    End If

                    If TipoRegistro = TipoRegistroIVA.Acquisti Then
                        If Conv(MovRighe_RigaLetta.Fa_PercInded, VariantType.Single) = 100 Then
                            Avere = 0
                        End If
                    End If

                    ' DetrIVA marks rows with a positive rate; for the self-invoice causale in the
                    ' sales register, a row whose description lacks "#DRV#" loses DetrIVA and gets
                    ' DetrIVA_VEND_AUTOCHOC instead, which also keeps its percentage out of the
                    ' description and the totals key below.
                    Dim DetrIVA_VEND_AUTOCHOC As Boolean = False
                    Dim DetrIVA As Boolean = False
                    If Conv(MovRighe_RigaLetta.Fa_PercIVA, VariantType.Single) > 0 Then
                        DetrIVA = True
                        If MovCont.Causale = GetGBL_CAUSCONT_AUTOFATTURAFOR() Then
                            If TipoRegistro = TipoRegistroIVA.Vendite Then
                                If InStr(MovRighe_RigaLetta.Descri, "#DRV#") > 0 Then
                                Else
                                    DetrIVA = False
                                    DetrIVA_VEND_AUTOCHOC = True
                                End If
                            End If
                        End If
                    End If
                    ' For those flagged rows with a non-deductible percentage, the tax is
                    ' recomputed from the taxable: Dare 100 at rate 22 gives 22, then the bias is
                    ' added and the sum rounded again with GBL_ARROTONDAMENTO_EURO.
                    If DetrIVA_VEND_AUTOCHOC Then
                        If Conv(MovRighe_RigaLetta.Fa_PercInded, VariantType.Single) > 0 Then
                            Avere = Arrotonda(Dare * Conv(MovRighe_RigaLetta.Fa_PercIVA, VariantType.Single) / 100, GBL_ARROTONDAMENTO_EURO)
                            ImpStamIVADetr = 0.0049F
                            If GetGBL_IVAVEND_ARROTONDAMENTO_MATEMATICO() Then ImpStamIVADetr = 0
                            Avere = Arrotonda(Avere + ImpStamIVADetr, GBL_ARROTONDAMENTO_EURO)
                        End If
                    End If

                    ' And binds tighter than Or, so the test is true only when the two amounts
                    ' have opposite signs; Dare is then negated to follow the sign of Avere, e.g.
                    ' Dare 100 with Avere -22 becomes -100.
                    If Avere > 0 And Dare < 0 Or Avere < 0 And Dare > 0 Then
                        Dare = Dare * -1
                    End If

                    ' Any exception inside this block is caught below; the row keeps the amounts
                    ' it had when the exception was raised and printing goes on.
                    Try
                        '#####################################################
                        'GESTIONE SCORPORO FATTURA + NOTA DI CREDITO REC_ 
                        '#####################################################
                        If MovCont.Causale = GetGBL_CAUSCONT_AUTOFATTURAFOR() Then
                            ' Only self-invoices in the reverse-charge self-invoice sezionale of
                            ' the sales register, with some amount left, are reduced by the
                            ' portion that the linked supplier invoice excludes from reverse
                            ' charge.
                            If SEZIONALE = "AF" & GBL_SERIEPROT_REVERSE_CHARGE Then
                                If TipoRegistro = TipoRegistroIVA.Vendite Then
                                    If Dare <> 0 Or Avere <> 0 Then
                                        Dim NumMovContFT_NC As Long = 0
                                        NumMovContFT_NC = Conv(MovCont.Numero, VariantType.Long)

                                        Dim NumeroFatturaSQL As String = ""
                                        ' The supplier invoice is found through its reference to
                                        ' this accounting movement; the movement number is passed
                                        ' through CSQL as a Long.
                                        NumeroFatturaSQL = "SELECT TF_NUMERO FROM FF_TFAT " & _
                                                           "WHERE TF_RIFMOVCONT = " & ClsB_Base.DBFunct.CSQL(NumMovContFT_NC, ClsB_Base.ConvSQL.LONG_CV)

                                        Dim CFrFatt As ClsB_Base.DBReader
                                        CFrFatt = New ClsB_Base.DBReader(Nothing, Nothing, NumeroFatturaSQL)
                                        Try
                                        ' If no invoice references the movement, Dare and Avere
                                        ' stay unchanged.
                                        If CFrFatt.Read Then
                                            Dim NumeroFatt As Long = 0
                                            NumeroFatt = Conv(CFrFatt.FieldValue("TF_NUMERO"), VariantType.Long)

                                            Dim FattForn As LormeTo.FatturaFornitore

                                            FattForn = New LormeTo.FatturaFornitore(NumeroFatt, True)
                                            Dim ImponExcludeFromReverseCharge As Double = 0
                                            Dim IVAExcludeFromReverseCharge As Double = 0

                                            ' The row's rate, non-deductible percentage and
                                            ' grouping code select which excluded portion of the
                                            ' invoice applies, read once for the taxable ("IMPON")
                                            ' and once for the tax ("IVA").
                                            Dim RifIVA As New LormeTo.GEA_IVA
                                            RifIVA.PercIVA = MovRighe_RigaLetta.Fa_PercIVA
                                            RifIVA.PercINDED = MovRighe_RigaLetta.Fa_PercInded
                                            RifIVA.Esenz = MovRighe_RigaLetta.Fa_RaggrIVA
                                            ImponExcludeFromReverseCharge = FattForn.EscludiDaReverseCharge_GetValue(RifIVA, "IMPON")
                                            IVAExcludeFromReverseCharge = FattForn.EscludiDaReverseCharge_GetValue(RifIVA, "IVA")

                                            ' For example Dare 1000 with 200 of taxable excluded
                                            ' leaves 800 on this row.
                                            Dare = Dare - ImponExcludeFromReverseCharge
                                            Avere = Avere - IVAExcludeFromReverseCharge
                                        End If
                                        Finally
                                        ' The reader is closed in Finally whether or not a row was
                                        ' read or the invoice load failed.
                                        CFrFatt.Close()
                                        CFrFatt = Nothing
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    '#####################################################
                    '#####################################################
                    '#####################################################

                    Dim RiferimentoDetraibilita As Single = 0
                    Dim RiferimentoDetraibilitaCalc As Double = 0

                    ' The deductible or non-deductible part is computed only for rows with DetrIVA
                    ' and a nonzero percentage; otherwise RiferimentoDetraibilita stays 0 and both
                    ' the description and the key carry 0.
                    If DetrIVA Then
                        RiferimentoDetraibilita = Conv(MovRighe_RigaLetta.Fa_PercInded, VariantType.Single)
                        If RiferimentoDetraibilita <> 0 Then
                            If MovRighe_RigaLetta.Fa_IVA <> 0 Then
                                ' When the row has its own tax amount, the part is what remains
                                ' after the printed tax, e.g. Fa_IVA 220 and Avere 132 give 88.
                                RiferimentoDetraibilitaCalc = Arrotonda(MovRighe_RigaLetta.Fa_IVA - Avere, GBL_ARROTONDAMENTO_EURO)
                            Else
                                ' Without a stored tax it is taxable times rate times percentage:
                                ' 1000 at 22% and 40% gives 88.
                                RiferimentoDetraibilitaCalc = Arrotonda(MovRighe_RigaLetta.Fa_Impon * MovRighe_RigaLetta.Fa_PercIVA / 100 * RiferimentoDetraibilita / 100, GBL_ARROTONDAMENTO_EURO)
                            End If
                            Dim Prefisso As String = "Ind."
                            If TipoRegistro = TipoRegistroIVA.Vendite Then Prefisso = "Detr."
                            ' The description starts with the prefix and the percentage, for
                            ' example "Ind.40%", followed by the amount when it is nonzero and a
                            ' separating space.
                            Descri = Prefisso & Conv(RiferimentoDetraibilita, VariantType.String) & "%"
                            If RiferimentoDetraibilitaCalc <> 0 Then Descri = Descri & " " & ConvNSFormat(RiferimentoDetraibilitaCalc, 2, 0, True, True)
                            Descri = Descri & " "        'separatore
                        End If
                    End If

                    ' The movement description follows; the grouping description is appended
                    ' further down before the text goes into the last column.
                    Descri = Descri & Conv(MovCont.Descri, VariantType.String) & " "
                    '#######################################################
                    '########## CALCOLO TOTALI X LIQUID PER ALIQ IVA #######
                    '#######################################################
                    Dim IVA_KEY As String = ""
                    ' The rate and the percentage are followed by a "|" separator, so rate 2 with
                    ' percentage 20 and rate 22 with percentage 0 get separate totals. The
                    ' exemption and the grouping code are joined as before: a row with only one
                    ' of the two shares the total of a row with only the other, as both are
                    ' stored under that one code.
                    IVA_KEY = IVA_KEY & Conv(MovRighe_RigaLetta.Fa_PercIVA, VariantType.String) & "|"
                    IVA_KEY = IVA_KEY & Conv(RiferimentoDetraibilita, VariantType.String) & "|"
                    IVA_KEY = IVA_KEY & Conv(MovRighe_RigaLetta.Fa_Esenz, VariantType.String)
                    ' The key is rebuilt from each row's own values on every call, so rows of
                    ' different movements with the same rate, percentage and codes all add into
                    ' one Liquidazione_Totali entry of CollTotLiq.
                    IVA_KEY = IVA_KEY & Conv(MovRighe_RigaLetta.Fa_RaggrIVA, VariantType.String)

                    '###################################################################################################################
                    '###################################################################################################################
                    If Dare <> 0 Or Avere <> 0 Then
                        '###############################################################################################################
                        '###### sommo TOTALE FATTURA IMPONIBILE GENERICA
                        '###############################################################################################################
                        TOTIMPON = TOTIMPON + Dare
                        '###############################################################################################################
                        '###### sommo TOTALE FATTURA IMPOSTA GENERICA
                        '###############################################################################################################
                        TOTIMPOSTA = TOTIMPOSTA + Avere
                        '
                        Try
                            ' A missing key makes the CollTotLiq lookup raise; the exception is
                            ' caught and NUOVORECORD stays True, which is how a new rate entry is
                            ' detected.
                            Dim DatiLiqTot As New Liquidazione_Totali
                            Dim NUOVORECORD As Boolean = True
                            Try
                                DatiLiqTot = CollTotLiq(IVA_KEY)
                                NUOVORECORD = False     ' True x nuovo False x esistente
                            Catch ex As Exception
                                Dim IDX As String = "22" ' per capire dove va in errore
                            End Try
                            If NUOVORECORD Then         '###### NUOVO 
                                ' A new entry takes its rate and percentage from this row and its
                                ' code from the exemption, or from the grouping code when there is
                                ' no exemption, in upper case.
                                DatiLiqTot.SetDefault()
                                DatiLiqTot.TABPERCIVA = Conv(MovRighe_RigaLetta.Fa_PercIVA, VariantType.Single)
                                DatiLiqTot.TABPERCINDED = Conv(RiferimentoDetraibilita, VariantType.Single)
                                DatiLiqTot.TABESENZ = UCase(Conv(MovRighe_RigaLetta.Fa_Esenz, VariantType.String))
                                If Conv(DatiLiqTot.TABESENZ, VariantType.String) = "" Then DatiLiqTot.TABESENZ = UCase(Conv(MovRighe_RigaLetta.Fa_RaggrIVA, VariantType.String))
                            Else                   '###### ESISTENTE MODIFICO
                                ' An existing entry is removed here and added back under the same
                                ' key once its totals are updated, so the collection holds the
                                ' changed values; Remove and that Add must stay paired.
                                DatiLiqTot = CollTotLiq(IVA_KEY)
                                CollTotLiq.Remove(IVA_KEY)
                            End If

                            '###### PER VENDITE
                            DatiLiqTot.TABIMPOINDED = DatiLiqTot.TABIMPOINDED + RiferimentoDetraibilitaCalc
                            ' TABIMPOINDED collects the deductible or non-deductible part,
                            ' TABTOTIMPON and TABTOTIMPOSTA the row's taxable and tax.
                            DatiLiqTot.TABTOTIMPON = DatiLiqTot.TABTOTIMPON + Dare
                            DatiLiqTot.TABTOTIMPOSTA = DatiLiqTot.TABTOTIMPOSTA + Avere

                            If Me.TipoRegistro = TipoRegistroIVA.Vendite Then
                                '###### IVA NON ESISTENTE IN TA_ESEMZ ma IVA ESIGIBILITA X CASSA
                                '###### oppure spliPayment
                                '###### vado ad azzerare il totale che leggera da IVA DEL PIENL COME prima 
                                If Conv(DatiLiqTot.TABESENZ, VariantType.String) = "" Then
                                    ' For a non-exempt entry of a cash-VAT or split-payment
                                    ' movement, the amounts just added are moved to the suspended
                                    ' totals: Dare 100 and Avere 22 leave the ordinary totals
                                    ' unchanged and add 100 and 22 to TABTOTIMPONIVASOSP and
                                    ' TABTOTIMPOSTAIVASOSP; the test reads the entry's TABESENZ,
                                    ' which also holds a grouping code.
                                    If MovCont.Fa_IVAxCassa Or MovCont.Fa_SplitPayment Then
                                        DatiLiqTot.TABTOTIMPON = DatiLiqTot.TABTOTIMPON - Dare
                                        DatiLiqTot.TABTOTIMPOSTA = DatiLiqTot.TABTOTIMPOSTA - Avere
                                        DatiLiqTot.TABTOTIMPONIVASOSP = DatiLiqTot.TABTOTIMPONIVASOSP + Dare
                                        DatiLiqTot.TABTOTIMPOSTAIVASOSP = DatiLiqTot.TABTOTIMPOSTAIVASOSP + Avere
                                    End If
                                End If
                            End If

                            If Me.TipoRegistro = TipoRegistroIVA.Acquisti Then
                                '###### IVA NON ESISTENTE IN TA_ESEMZ ma IVA ESIGIBILITA X CASSA
                                '###### oppure spliPayment
                                '###### vado ad azzerare il totale che leggera da IVA DEL PIENL COME prima 
                                If Conv(DatiLiqTot.TABESENZ, VariantType.String) = "" Then
                                    ' The purchase register applies the same move to the suspended
                                    ' totals.
                                    If MovCont.Fa_IVAxCassa Or MovCont.Fa_SplitPayment Then
                                        DatiLiqTot.TABTOTIMPON = DatiLiqTot.TABTOTIMPON - Dare
                                        DatiLiqTot.TABTOTIMPOSTA = DatiLiqTot.TABTOTIMPOSTA - Avere
                                        DatiLiqTot.TABTOTIMPONIVASOSP = DatiLiqTot.TABTOTIMPONIVASOSP + Dare
                                        DatiLiqTot.TABTOTIMPOSTAIVASOSP = DatiLiqTot.TABTOTIMPOSTAIVASOSP + Avere
                                    End If
                                End If
                            End If

                            If Me.TipoRegistro = TipoRegistroIVA.Acquisti Then
                                Dim TIPI As String = ""
                                ' The protocol series classifies purchases as intra-community
                                ' goods or services, extra-community services or reverse charge,
                                ' each with its own pair of totals.
                                TIPI = Conv(MovCont.NumProt.Serie, VariantType.String)
                                Select Case TIPI
                                    Case GBL_SERIEPROTACQINTRA_BENI, GBL_SERIEPROTACQINTRA_SERVIZI
                                        DatiLiqTot.TABIMPONINTRA = DatiLiqTot.TABIMPONINTRA + Dare
                                        DatiLiqTot.TABIMPOSTAINTRA = DatiLiqTot.TABIMPOSTAINTRA + Avere
                                    Case GBL_SERIEPROTACQEXTRA_SERVIZI
                                        DatiLiqTot.TABIMPONEXTRA = DatiLiqTot.TABIMPONEXTRA + Dare
                                        DatiLiqTot.TABIMPOSTAEXTRA = DatiLiqTot.TABIMPOSTAEXTRA + Avere
                                    Case GBL_SERIEPROT_REVERSE_CHARGE
                                        ' A reverse-charge row adds to no reverse-charge total
                                        ' here; its amounts are held in SbilImpon and SbilIVA for
                                        ' the zero-amount VAT sales account row of the same
                                        ' movement, and each later such row overwrites them.
                                        SbilImpon = Dare
                                        SbilIVA = Avere
                                        If ClienteCestaStanziale Then
                                            TOT_IMPON_AF_RC_SOLOEXTRAUE = TOT_IMPON_AF_RC_SOLOEXTRAUE + Dare
                                            TOT_IMPOSTA_AF_RC_SOLOEXTRAUE = TOT_IMPOSTA_AF_RC_SOLOEXTRAUE + Avere
                                        End If
                                End Select
                            End If

                            '###### PER VENDITE MODIFICA FINE
                            CollTotLiq.Add(DatiLiqTot, IVA_KEY)

                        Catch ex As Exception
                            ' A failure is reported through ErroreGestito and the row is still
                            ' printed with the amounts computed so far.
                            ErroreGestito("Liquidazione", "Stampa Dettaglio", 1, "Calcolo Totali non riuscito")
                        End Try
                    Else
                        '######################################################
                        '### Compatibilita' Reverse Charge
                        '######################################################
                        If Me.TipoRegistro = TipoRegistroIVA.Acquisti Then
                            ' Rows with no amounts reach here; in a reverse-charge purchase on the
                            ' VAT sales account they add the held SbilImpon and SbilIVA to the
                            ' reverse-charge totals of the entry under this row's key.
                            Dim TIPI As String
                            TIPI = Conv(MovCont.NumProt.Serie, VariantType.String)
                            Select Case TIPI
                                Case GBL_SERIEPROT_REVERSE_CHARGE
                                    If Conv(MovRighe_RigaLetta.CodPC, VariantType.String) = GBL_CONTOIVAVEND Then
                                        Try
                                            Dim DatiLiqTot200 As New Liquidazione_Totali
                                            ' The entry must already exist under this row's key,
                                            ' so a taxable row with matching rate, percentage and
                                            ' codes has to be handled first; otherwise the lookup
                                            ' raises and the error is reported.
                                            DatiLiqTot200 = CollTotLiq(IVA_KEY)
                                            DatiLiqTot200.TABIMPON_REVCHARGE = DatiLiqTot200.TABIMPON_REVCHARGE + SbilImpon
                                            DatiLiqTot200.TABIMPOSTA_REVCHARGE = DatiLiqTot200.TABIMPOSTA_REVCHARGE + SbilIVA
                                            CollTotLiq.Remove(IVA_KEY)
                                            CollTotLiq.Add(DatiLiqTot200, IVA_KEY)
                                        Catch ex As Exception
                                            ErroreGestito("Liquidazione", "Stampa Dettaglio", 1, "Calcolo Totali Reverse charge non riuscito")
                                        End Try
                                    End If
                            End Select
                        End If
                    End If
                End If

                '' RIGA 
                ImpDare = ConvNSFormat(Dare, 2, 14)

                ' The rate column is blank for a zero rate, but cash VAT adds "*C" after the rate
                ' even then, and split payment in the sales register replaces that with "*S".
                If Conv(MovRighe_RigaLetta.Fa_PercIVA, VariantType.Single) > 0 Then
                    PerIVA = Conv(MovRighe_RigaLetta.Fa_PercIVA, VariantType.String)
                Else
                    PerIVA = ""
                End If

                If Conv(MovRighe_RigaLetta.Fa_Esenz, VariantType.String) = "" Then
                    If MovCont.Fa_IVAxCassa Then
                        PerIVA = Conv(MovRighe_RigaLetta.Fa_PercIVA, VariantType.String) & "*C"
                    End If
                    If MovCont.Fa_SplitPayment Then
                        If TipoRegistro = TipoRegistroIVA.Vendite Then
                            'AggiungerePosizione fissa XX*C, XX*S, XXXX
                            PerIVA = Conv(MovRighe_RigaLetta.Fa_PercIVA, VariantType.String) & "*S"

                            ' Split-payment sales rows at the ordinary rate, at 4 and at 10 also
                            ' add to the W_ totals kept by the class for these three rates; other
                            ' rates are not collected here.
                            If Conv(MovRighe_RigaLetta.Fa_PercIVA, VariantType.Single) = GetGBL_IVAORD() Then
                                W_IMPON_SOLO_IVASOSP = W_IMPON_SOLO_IVASOSP + Dare
                                W_IVA_SOLO_IVASOSP = W_IVA_SOLO_IVASOSP + Avere
                            End If

                            If Conv(MovRighe_RigaLetta.Fa_PercIVA, VariantType.Single) = 4 Then
                                W_IMPON_SOLO_IVASOSP_4 = W_IMPON_SOLO_IVASOSP_4 + Dare
                                W_IVA_SOLO_IVASOSP_4 = W_IVA_SOLO_IVASOSP_4 + Avere
                            End If

                            If Conv(MovRighe_RigaLetta.Fa_PercIVA, VariantType.Single) = 10 Then
                                W_IMPON_SOLO_IVASOSP_10 = W_IMPON_SOLO_IVASOSP_10 + Dare
                                W_IVA_SOLO_IVASOSP_10 = W_IVA_SOLO_IVASOSP_10 + Avere
                            End If
                        End If
                    End If
                End If


                ' ImpAvere is built from Avere after all adjustments; for exempt rows it shows the
                ' exemption description instead of a zero, or the amount followed by the
                ' description.
                ImpAvere = ConvNSFormat(Avere, 2, 14)

                Dim TabEsenz As String = ""
                If Conv(MovRighe_RigaLetta.Fa_Esenz, VariantType.String) <> "" Then
                    TabEsenz = ClsB_Base.DBFunct.ReadRecordDescription("TA_ESENZ", "TA_DESCRI", "TA_COD", Conv(MovRighe_RigaLetta.Fa_Esenz, VariantType.String), Nothing, Nothing)
                    ' When the exemption code has no description in TA_ESENZ the text "Esente" is
                    ' used.
                    If Conv(TabEsenz, VariantType.String) = "" Then TabEsenz = "Esente"

                    If Avere = 0 Then
                        ImpAvere = TabEsenz
                    Else
                        ImpAvere = Conv(Avere, VariantType.String) & " " & TabEsenz
                    End If
                End If

                '#########################
                '### DESCRI + RAGGR_IVA
                '#########################
                If Conv(MovRighe_RigaLetta.Fa_RaggrIVA, VariantType.String) <> "" Then
                    ' The grouping code's description from TA_ESENZ is appended to Descri;
                    ' DescriprimeNote stays empty when Descri ends up empty.
                    Descri = Descri & ClsB_Base.DBFunct.ReadRecordDescription("TA_ESENZ", "TA_DESCRI", "TA_COD", Conv(MovRighe_RigaLetta.Fa_RaggrIVA, VariantType.String), Nothing, Nothing)
                End If
                If Conv(Descri, VariantType.String) <> "" Then
                    DescriprimeNote = Descri
                End If

                ' The line is built from fixed-width fields whose widths add up to 132 in both
                ' layouts: 10+7+10+1+32+15+4+15+14+24 for Corrispettivi and
                ' 10+7+10+7+26+15+4+15+3+3+32 for the others.
                Dim STR_RIGA As String = ""
                STR_RIGA = STR_RIGA & ConvSSFixedLength(DataRegistrazione, 10)
                STR_RIGA = STR_RIGA & ConvSSFixedLength(NumDocumento, 7)
                STR_RIGA = STR_RIGA & ConvSSFixedLength(DataDocumento, 10)
                If TipoRegistro = TipoRegistroIVA.Corrispettivi Then
                    ' In Corrispettivi the document-number column is only one character wide, with
                    ' a space placed before NumProt, and the name column gets 32 characters.
                    STR_RIGA = STR_RIGA & ConvSSFixedLength(" " & NumProt, 1)
                    STR_RIGA = STR_RIGA & ConvSSFixedLength(RagSocFornitore, 32)
                Else
                    '###################################################
                    '###### Accorcio numdocumento da AAAADDDDDD a DDDDDD
                    '###################################################
                    If Len(NumProt) > 7 Then
                        ' Mid from Len-6 returns the last seven characters, e.g. a nine-character
                        ' number keeps characters 3 to 9.
                        STR_RIGA = STR_RIGA & ConvSSFixedLength(Mid(NumProt, Len(NumProt) - 6), 7)
                    Else
                        STR_RIGA = STR_RIGA & ConvSSFixedLength(NumProt, 7)
                    End If
                    STR_RIGA = STR_RIGA & ConvSSFixedLength(RagSocFornitore, 26)
                End If
                STR_RIGA = STR_RIGA & ConvSSFixedLength(ImpDare, 14) & " "
                STR_RIGA = STR_RIGA & ConvSSFixedLength(PerIVA, 4)
                STR_RIGA = STR_RIGA & ConvSSFixedLength(ImpAvere, 14) & " "
                If TipoRegistro = TipoRegistroIVA.Corrispettivi Then
                    Dim TotalePeStamp As Double = 0
                    ' The Corrispettivi total is the sum of the two formatted amounts read back as
                    ' numbers, e.g. 100 and 22 give 122 in a 13-character column.
                    TotalePeStamp = TotalePeStamp + Conv(ImpDare, VariantType.Double)
                    TotalePeStamp = TotalePeStamp + Conv(ImpAvere, VariantType.Double)
                    Dim TotalePeStamp_Str As String = ""
                    TotalePeStamp_Str = ConvNSFormat(TotalePeStamp, 2, 13)

                    STR_RIGA = STR_RIGA & ConvSSFixedLength(TotalePeStamp_Str, 13) & " "

                    STR_RIGA = STR_RIGA & ConvSSFixedLength(DescriprimeNote, 24)
                Else
                    STR_RIGA = STR_RIGA & ConvSSFixedLength(CodITES, 3)
                    STR_RIGA = STR_RIGA & ConvSSFixedLength(CodIntraCEE, 3)

                    STR_RIGA = STR_RIGA & ConvSSFixedLength(DescriprimeNote, 32)
                End If


                '###### AGGIUNGO ************
                '###########################
                Dim ok_dati_liq_print As Boolean = True
                ' Continuation rows with neither taxable nor tax are not printed; the first row of
                ' a movement is always printed so the registration data appear.
                If NumRegistrazione = "" Then
                    '###### RIGA VUOTA 
                    If Dare = 0 And Avere = 0 Then
                        ok_dati_liq_print = False
                    End If
                End If
                If ok_dati_liq_print Then
                    With Me.PrinterRegistri
                        .AddRow(STR_RIGA)
                    End With
                    ' Only printed rows count toward the page break tested at the start of the
                    ' next call.
                    RigheStampate = RigheStampate + 1
                End If

            End If

        Next MovRighe_RigaLetta

        ' After the rows, a movement in a currency other than the euro that printed at least one
        ' row gets an extra line, indented 15 spaces, with the currency description from
        ' TA_VALUTA, its code and the amount in that currency.
        If MovCont.Fa_Valuta <> GetGBL_EURO() And Not PrimaRigaStampata Then
            Dim RigaOpValuta As String
            RigaOpValuta = "".PadLeft(15, " "c) & "Dati Op.: Valuta "
            RigaOpValuta = RigaOpValuta & ClsB_Base.DBFunct.ReadRecordDescription("TA_VALUTA", "TA_DESCRI", "TA_COD", Conv(MovCont.Fa_Valuta, VariantType.String), Nothing, Nothing)
            RigaOpValuta = RigaOpValuta & " (" & Conv(MovCont.Fa_Valuta, VariantType.String) & ") - Importo "
            RigaOpValuta = RigaOpValuta & ConvNSFormat(MovCont.Fa_ImpVal, 2, 0)
            With Me.PrinterRegistri
                .AddRow(RigaOpValuta)
            End With
            RigheStampate = RigheStampate + 1
        End If

    End Sub

End Class
