' Builds the fixed-width text rows of the liquidation printout's summary sections and hands each
' one to PrinterRegistri.AddRow, so rows appear in the order these methods emit them.
' Stampa_RiepilogoLiq_VociAgg writes a single extra summary line for a non-zero amount.
' StampaLiquidazione_TabelleIVA takes a collection of Liquidazione_Riga items and puts them in key
' order. It then prints the same rows twice, first as taxable amounts and then as tax amounts,
' each table ending with its own totals line. StampaLiquidazione_SoloStampa_TabelleAutofatture
' prints a self-invoice and split payment table straight from class fields, so those fields must
' hold their final values before it is called, and both table methods swallow every exception,
' leaving any rows already added in the printout.
Imports LormeTo.Gea

Partial Public Class Liquidazione
    Inherits ClsB_Base.DBClass




    'GESTIONE STAMPE Liquidazione

    Sub Stampa_RiepilogoLiq_VociAgg(ByVal Voce As String, ByVal ImpoVoce As Double)
        ' A zero amount adds no row at all, so callers can pass every voice without checking its
        ' amount first.
        If ImpoVoce = 0 Then Exit Sub

        Dim Riga As String = ""

        ' The field widths passed on this row, 99 + 16 + 11 + 6, add up to 132, the same as the
        ' dashed separator lines of the tables, so the description and amount sit in the
        ' right-hand part of the line.
        Riga &= ClsB_Base.Global.ConvSSFixedLength("", 99, False)   'num nouzat agg(total 99 caratteri)
        Riga &= ClsB_Base.Global.ConvSSFixedLength(Voce, 16, False)      'descrizione voce
        Riga &= ClsB_Base.Global.ConvNSFormat(ImpoVoce, 2, 11, True, True, False, False)

        Riga &= ClsB_Base.Global.ConvSSFixedLength("", 6, False)   'bollo
        PrinterRegistri.AddRow(Riga)
    End Sub

    'TABELLA RIASSUNTIVA
    Private Sub StampaLiquidazione_TabelleIVA(ByVal cLiq As Collection)
        Try
            ' With no collection nothing is printed, not even the table headings.
            If cLiq Is Nothing Then Exit Sub

            Dim Riga As String
            Dim RAttuale As Liquidazione_Riga
            Dim vArr As New ArrayList

            Dim IVAAttuale1 As String
            Dim IVAAttuale2 As String

            '21.04.2008 Quelli che avevano una Cod. Iva Esenzione valida per il
            '                     calcolo della tabella di riepilogo Iva
            Dim err As Boolean = False
            ' First pass builds one sort key per row from PERCIVA, PERCINDED and ESENZ; a row
            ' whose key cannot be built sets err, which later keeps the collection in its incoming
            ' order instead of the sorted one.
            For Each RAttuale In cLiq
                Try
                    Riga = ClsB_Base.Global.ConvNSConZero(RAttuale.PERCIVA, 3) + ClsB_Base.Global.ConvNSConZero(RAttuale.PERCINDED, 3) + ClsB_Base.Global.Conv(RAttuale.ESENZ, VariantType.String, "")
                    vArr.Add(Riga)
                Catch exErr As Exception
                    err = True
                End Try
            Next

            ' The sort runs even when err is set, but the sorted keys are then left unused.
            vArr.Sort()
            ' Rebuilds the collection by walking the sorted keys and, for each key, scanning cLiq
            ' for rows whose key matches exactly, so the key here must be built the same way as in
            ' the first pass. Because cLiq is passed ByVal, replacing it only changes the local
            ' reference and the caller's collection keeps its order.
            If Not err Then
                'Riordino la collection
                Dim cInteLetto As New Collection
                Dim SValAttuale As String = ""
                For Each S As String In vArr
                    SValAttuale = S
                    For Each RAttuale In cLiq
                        IVAAttuale1 = ClsB_Base.Global.ConvNSConZero(RAttuale.PERCIVA, 3) + ClsB_Base.Global.ConvNSConZero(RAttuale.PERCINDED, 3) + ClsB_Base.Global.Conv(RAttuale.ESENZ, VariantType.String, "")
                        If IVAAttuale1 = SValAttuale Then
                            cInteLetto.Add(RAttuale)
                        End If
                    Next
                Next
                'Setto la collection
                cLiq = cInteLetto
            End If

            Dim Riga2 As String

            ' Separator of 132 dashes, printed above and below the heading and around the totals
            ' row.
            Dim HR As String = "".PadLeft(132, "-"c)
            Dim Temp As String = ""

            Dim NCol As Integer

            ' Pass 1 prints the taxable-amount table and pass 2 the tax table, reading the same
            ' rows in the same order; only the source fields and the suffix on partly deductible
            ' rows differ between passes.
            For NCol = 1 To 2

                ' Each table adds up its own rows. Only indexes 1 to 7 are used; index 0 stays zero.
                Dim TOTALI(0 To 7) As Double

                If NCol = 1 Then
                    PrinterRegistri.AddRow("TABELLA RIASSUNTIVA IMPONIBILI")
                Else
                    PrinterRegistri.AddRow("TABELLA RIASSUNTIVA IMPOSTE DEDUCIBILI")
                End If

                IVAAttuale1 = ""
                IVAAttuale2 = ""
                PrinterRegistri.AddRow(HR)

                ' Heading widths are 20 for the description, 4 for the rate and 15 for each of the
                ' seven amount columns, matching the data and totals rows printed below.
                Riga2 = ""
                Riga2 &= ClsB_Base.Global.ConvSSFixedLength("Esenzione IVA", 20, False)   'descrizione esenzione iva
                Riga2 &= ClsB_Base.Global.ConvSSFixedLength("%IVA", 4, False)   '%iva
                Riga2 &= ClsB_Base.Global.ConvSSFixedLength("  Tot. Acquisti", 15, False)   'totali imponibili iva acuisti e vendite
                Riga2 &= ClsB_Base.Global.ConvSSFixedLength("   Tot. Vendite", 15, False)   'totali imponibili iva acuisti e vendite
                Riga2 &= ClsB_Base.Global.ConvSSFixedLength(" Acquisti Intra", 15, False)
                Riga2 &= ClsB_Base.Global.ConvSSFixedLength(" Acquisti Extra", 15, False)
                Riga2 &= ClsB_Base.Global.ConvSSFixedLength("     Rev.Charge", 15, False)
                Riga2 &= ClsB_Base.Global.ConvSSFixedLength("  Corrispettivi", 15, False)
                Riga2 &= ClsB_Base.Global.ConvSSFixedLength("  Vendite Intra", 15, False)

                Temp = Riga2
                PrinterRegistri.AddRow(Temp)

                PrinterRegistri.AddRow(HR)

                Dim RigaAttuale As Liquidazione_Riga

                For Each RigaAttuale In cLiq
                    'Scarto tutte quelle Iva esenzione che sono note come
                    'ZZ non valide in quanto non hanno % analoghe
                    Dim VValoriRiga(0 To 7) As Double

                    ' Rows with exemption ZZ and both percentages at 99 leave VValoriRiga all
                    ' zero, so the all-zero test below drops them from both tables and from the
                    ' totals.
                    If RigaAttuale.ESENZ = "ZZ" And _
                        RigaAttuale.PERCINDED = 99 And RigaAttuale.PERCIVA = 99 Then
                        'Non faccio nulla
                    Else
                        If NCol = 1 Then
                            VValoriRiga(1) = RigaAttuale.TOTIMPONACQ
                            VValoriRiga(2) = RigaAttuale.TOTIMPONVEN
                            VValoriRiga(3) = RigaAttuale.IMPONACQINTRA
                            VValoriRiga(4) = RigaAttuale.IMPONACQEXTRA
                            VValoriRiga(5) = RigaAttuale.IMPONACQ_REVERSECHARGE
                            VValoriRiga(6) = RigaAttuale.IMPONCORR
                            VValoriRiga(7) = RigaAttuale.IMPONVENINTRA

                        Else
                            VValoriRiga(1) = RigaAttuale.TOTIVAACQ
                            VValoriRiga(2) = RigaAttuale.TOTIVAVEN
                            VValoriRiga(3) = RigaAttuale.IVAACQINTRA
                            VValoriRiga(4) = RigaAttuale.ExtraCommunityPurchaseVat
                            VValoriRiga(5) = RigaAttuale.IVAACQ_REVERSECHARGE
                            VValoriRiga(6) = RigaAttuale.IVACORR
                            VValoriRiga(7) = RigaAttuale.IVAVENINTRA
                        End If
                    End If

                    ' A row is skipped when all seven of its values are zero.
                    If VValoriRiga(1) = 0 And VValoriRiga(2) = 0 And VValoriRiga(3) = 0 And VValoriRiga(4) = 0 And VValoriRiga(5) = 0 And VValoriRiga(6) = 0 And VValoriRiga(7) = 0 Then
                    Else
                        'Ci sono importi da stampare stampo
                        IVAAttuale1 = GetDescrizioneIVA(ClsB_Base.Global.Conv(RigaAttuale.ESENZ, VariantType.String, ""), RigaAttuale.PERCINDED)
                        ' Only in the tax table does a partly deductible row get its deductible
                        ' amount appended to the description in parentheses. If reading or
                        ' computing it throws, ApportoDeducibile stays 0 and that zero is what
                        ' gets printed.
                        If RigaAttuale.PERCINDED <> 0 Then
                            'Parziale - ammontare iva non deducibile             
                            If NCol = 2 Then
                                Dim ApportoAttuale As Double = 0
                                Dim ApportoDeducibile As Double = 0
                                Try
                                    'Apporto esigibilità iva
                                    ApportoAttuale = RigaAttuale.TOTIMPONACQ

                                    ' A non-zero ACCONTO on the row is shown as is. Otherwise the
                                    ' amount is computed from the row's own TOTIMPONACQ. For
                                    ' example, TOTIMPONACQ 1000, PERCIVA
                                    ' 22 and PERCINDED 60 give 1000 × 22/100 × 60/100 = 132.00.
                                    If RigaAttuale.ACCONTO <> 0 Then
                                        ApportoDeducibile = RigaAttuale.ACCONTO
                                    Else
                                        ApportoDeducibile = ApportoAttuale * RigaAttuale.PERCIVA / 100 * RigaAttuale.PERCINDED / 100

                                    End If
                                Catch ex As Exception

                                End Try

                                IVAAttuale1 = IVAAttuale1 & "(" & ClsB_Base.Global.ConvNSFormat(ApportoDeducibile, 2, 0, True, True, False, False) & ")"
                            End If
                        End If

                        Riga2 = ""
                        ' Data row in the same column layout as the heading: description, PERCIVA
                        ' converted to text in a 4-character field, then the seven amounts for the
                        ' current pass.
                        Riga2 &= ClsB_Base.Global.ConvSSFixedLength(IVAAttuale1, 20, False)
                        Riga2 &= ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Conv(RigaAttuale.PERCIVA, VariantType.String, ""), 4, False)

                        Riga2 &= ClsB_Base.Global.ConvNSFormat(VValoriRiga(1), 2, 15, True, True, False, False)
                        Riga2 &= ClsB_Base.Global.ConvNSFormat(VValoriRiga(2), 2, 15, True, True, False, False)
                        Riga2 &= ClsB_Base.Global.ConvNSFormat(VValoriRiga(3), 2, 15, True, True, False, False)
                        Riga2 &= ClsB_Base.Global.ConvNSFormat(VValoriRiga(4), 2, 15, True, True, False, False)
                        Riga2 &= ClsB_Base.Global.ConvNSFormat(VValoriRiga(5), 2, 15, True, True, False, False)
                        Riga2 &= ClsB_Base.Global.ConvNSFormat(VValoriRiga(6), 2, 15, True, True, False, False)
                        Riga2 &= ClsB_Base.Global.ConvNSFormat(VValoriRiga(7), 2, 15, True, True, False, False)

                        PrinterRegistri.AddRow(Riga2)

                        ' Totals add only the rows that were printed, so excluded ZZ rows and
                        ' all-zero rows never reach them.
                        TOTALI(1) = TOTALI(1) + VValoriRiga(1)
                        TOTALI(2) = TOTALI(2) + VValoriRiga(2)
                        TOTALI(3) = TOTALI(3) + VValoriRiga(3)
                        TOTALI(4) = TOTALI(4) + VValoriRiga(4)
                        TOTALI(5) = TOTALI(5) + VValoriRiga(5)
                        TOTALI(6) = TOTALI(6) + VValoriRiga(6)
                        TOTALI(7) = TOTALI(7) + VValoriRiga(7)

                    End If

                Next

                PrinterRegistri.AddRow(HR)

                Riga2 = ""
                ' Totals row keeps the data layout with a blank rate column, so each total lines
                ' up under its own amount column.
                Riga2 &= ClsB_Base.Global.ConvSSFixedLength("TOTALI", 20, False)   'descrizione esenzione iva
                Riga2 &= ClsB_Base.Global.ConvSSFixedLength("", 4, False)
                '(21.04.2008 Tolta la scritta per scala)

                Riga2 &= ClsB_Base.Global.ConvNSFormat(TOTALI(1), 2, 15, True, True, False, False)
                Riga2 &= ClsB_Base.Global.ConvNSFormat(TOTALI(2), 2, 15, True, True, False, False)
                Riga2 &= ClsB_Base.Global.ConvNSFormat(TOTALI(3), 2, 15, True, True, False, False)
                Riga2 &= ClsB_Base.Global.ConvNSFormat(TOTALI(4), 2, 15, True, True, False, False)
                Riga2 &= ClsB_Base.Global.ConvNSFormat(TOTALI(5), 2, 15, True, True, False, False)

                Riga2 &= ClsB_Base.Global.ConvNSFormat(TOTALI(6), 2, 15, True, True, False, False)
                Riga2 &= ClsB_Base.Global.ConvNSFormat(TOTALI(7), 2, 15, True, True, False, False)

                PrinterRegistri.AddRow(Riga2)

                ' Closing separator and a blank line keep this table apart from the next pass or
                ' the section that follows.
                PrinterRegistri.AddRow(HR)
                PrinterRegistri.AddRow("")

            Next
        Catch ex As Exception

        End Try

    End Sub


    Private Sub StampaLiquidazione_SoloStampa_TabelleAutofatture()
        Try
            ' Unlike the IVA tables, this table prints each of its fixed lines even when the
            ' amounts are zero; only the ExtraUE sub-line is conditional.
            Dim Hr As String = "".PadLeft(132, "-"c)
            Dim Temp As String = ""
            PrinterRegistri.AddRow("TABELLA RIASSUNTIVA AUTOFATTURE E SPLIT PAYMENT")

            Dim Temp1 As String = ""
            Dim Temp2 As String = ""
            Dim Riga As String = ""

            ' Heading labels go through Traduci with the same label group as the row descriptions;
            ' the description column is 40 wide and each amount column 15, as in the value rows
            ' below.
            Riga &= ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Descrizione", ClsB_Base.Global.GlobalLanguage.LBL_company_info_form, True, True, False), 40, False)
            Riga &= ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Tot.Imponibile", ClsB_Base.Global.GlobalLanguage.LBL_company_info_form, True, True, False), 15, True)
            Riga &= ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Tot.Imposte", ClsB_Base.Global.GlobalLanguage.LBL_company_info_form, True, True, False), 15, True)
            Temp = Riga

            PrinterRegistri.AddRow(Hr)
            PrinterRegistri.AddRow(Temp)
            PrinterRegistri.AddRow(Hr)

            '******Acquisti Beni Intracomunitari
            Riga = ""
            Riga &= ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Acquisti Beni Intracomunitari", ClsB_Base.Global.GlobalLanguage.LBL_company_info_form, True, True, False), 40, False)
            ' Each category row prints the taxable amount then the tax, both read from class
            ' fields as they stand at call time.
            Riga &= ClsB_Base.Global.ConvNSFormat(TOT_IMPON_AF_BI, 2, 15, True, True, False, False)
            Riga &= ClsB_Base.Global.ConvNSFormat(TOT_IMPOSTA_AF_BI, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(Riga)

            '******Acquisti Servizi Intracomunitari
            Riga = ""
            Riga &= ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Acquisti Servizi Intracomunitari", ClsB_Base.Global.GlobalLanguage.LBL_company_info_form, True, True, False), 40, False)
            Riga &= ClsB_Base.Global.ConvNSFormat(TOT_IMPON_AF_SI, 2, 15, True, True, False, False)
            Riga &= ClsB_Base.Global.ConvNSFormat(TOT_IMPOSTA_AF_SI, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(Riga)

            '******Acquisti Servizi ExtraComunitari
            Riga = ""
            Riga &= ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Acquisti Servizi Extracomunitari", ClsB_Base.Global.GlobalLanguage.LBL_company_info_form, True, True, False), 40, False)
            Riga &= ClsB_Base.Global.ConvNSFormat(TOT_IMPON_AF_SE, 2, 15, True, True, False, False)
            Riga &= ClsB_Base.Global.ConvNSFormat(TOT_IMPOSTA_AF_SE, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(Riga)

            '******Acquisti Reverse Charge
            Riga = ""
            Riga &= ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Acquisti Reverse Charge", ClsB_Base.Global.GlobalLanguage.LBL_company_info_form, True, True, False), 40, False)
            Riga &= ClsB_Base.Global.ConvNSFormat(TOT_IMPON_AF_RC, 2, 15, True, True, False, False)
            Riga &= ClsB_Base.Global.ConvNSFormat(TOT_IMPOSTA_AF_RC, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(Riga)


            '******SOLO I FORNITORI EXT UE
            If TOT_IMPON_AF_RC_SOLOEXTRAUE <> 0 Or TOT_IMPOSTA_AF_RC_SOLOEXTRAUE <> 0 Then
                ' This sub-line under the reverse charge row appears only when either of its two
                ' amounts is non-zero, and it is printed alongside the reverse charge figures
                ' above rather than subtracted from them.
                Riga = ""
                Riga &= ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("      di cui da Fornitori ExtraUE", ClsB_Base.Global.GlobalLanguage.LBL_company_info_form, True, True, False), 40, False)
                Riga &= ClsB_Base.Global.ConvNSFormat(TOT_IMPON_AF_RC_SOLOEXTRAUE, 2, 15, True, True, False, False)
                Riga &= ClsB_Base.Global.ConvNSFormat(TOT_IMPOSTA_AF_RC_SOLOEXTRAUE, 2, 15, True, True, False, False)
                PrinterRegistri.AddRow(Riga)
            End If


            '******Vendite con Split Payment
            Riga = ""
            Riga &= ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("Vendite con Split Payment", ClsB_Base.Global.GlobalLanguage.LBL_company_info_form, True, True, False), 40, False)
            ' Split payment figures come from the TTLiq_ fields, not from the TOT_..._AF_ group
            ' used by the rows above.
            Riga &= ClsB_Base.Global.ConvNSFormat(TTLiq_SplitPayment_Impon, 2, 15, True, True, False, False)
            Riga &= ClsB_Base.Global.ConvNSFormat(TTLiq_SplitPayment_IVA, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(Riga)

            PrinterRegistri.AddRow(Hr)
            PrinterRegistri.AddRow("")

        Catch ex As Exception

        End Try

    End Sub

End Class
