' Prints the VAT settlement summary for the period to the register printer. It writes a header
' with company data and the next page number, then calls the per-table and self-invoice printing
' routines. It then rounds the class-level totals (TOTIVAACQ, TOTIVAVEN, IVACORR) and the passed
' amounts, and works out the net VAT to pay or carry as credit, the interest and the remaining
' Art. 8/C plafond. Finally it prints one labelled row per relevant amount, the totals and any
' notes. Sta_DaData, Sta_AData and NUltPagReg must be set before the call. Results are left in
' class fields such as IVADALIQ, IVAACREDITO, IVAVERSATA, PLAFOND_ART8C and the PERCASSA_* and
' SPLITPAYMENT_* values.
Imports ClsB_Base.Global


Partial Public Class Liquidazione
    Inherits ClsB_Base.DBClass


    '-------------------------------------------------------------------'
    '---          SOLO PER LA STAMPA DEI REGISTRI         ---------------'
    '-------------------------------------------------------------------'
    '-------------------------------------------------------------------'



    '----------------------------------------------------------------------
    '    STAMPA DEL PROSPETTO DELLA LIQUIDAZIONE IVA DEL PERIODO
    '----------------------------------------------------------------------
    Private Sub StampaLiquidazione(Optional ByVal PerPrec_IVAADeb As Double = 0, Optional ByVal PerPrec_IVAACred As Double = 0, Optional ByVal PerPrec_Acconto As Double = 0, Optional ByVal AliqImpostaTrim As Single = 0, Optional ByVal DaSosp_Impon As Double = 0, Optional ByVal DaSosp_IVA As Double = 0, Optional ByVal LiqPlafond As Double = 0, Optional ByVal LiqNote As String = "", Optional ByVal ProgressBar As Object = Nothing, Optional ByVal PerCassa_Impon As Double = 0, Optional ByVal PerCassa_IVA As Double = 0, Optional ByVal PerCassa_VsFattImpon As Double = 0, Optional ByVal PerCassa_VsFattIVA As Double = 0)
        Dim StrRiga As String
        Dim StrPag As String
        Dim StrPrinted As String
        Dim StrDate As String

        '------------------------------------ 90% di AVANZAMENTO con STAMPA sul PROGRESSBAR
        ProgressBar_SetValue(ProgressBar, 90, True)
        '------------------------------------

        StrRiga = "".PadLeft(132, "-")

        ' Builds the header text from the period start and end dates held in the class.
        StrDate = "REGISTRO DELLE VENDITE DAL " & Conv(Sta_DaData, VariantType.String, "") & " AL " & Conv(Sta_AData, VariantType.String, "")

        StrPrinted = StrDate + " - LIQUIDAZIONE IVA DEL " + Conv(Sta_AData, VariantType.String, "")

        ' The page counter is advanced before use, so numbering carries on from the register's
        ' last page. If NUltPagReg is 12, the header shows "Pag. 13/" followed by the year of
        ' Sta_DaData.
        NUltPagReg = NUltPagReg + 1
        StrPag = StrPrinted + " - Pag. " + Conv(NUltPagReg, VariantType.String, "") + "/" + Conv(Year(Sta_DaData), VariantType.String, "")

        ' Company name, VAT number and address form the first two header rows, followed by the
        ' page row and a blank row.
        Dim RagSoc As String = GetCOMPANY_NAME() & " - P.IVA " & GetCOMPANY_PIVA()
        Dim RagIndirizzo As String = GetCOMPANY_ADDRESS() & " - " & GetCOMPANY_CAP() & " " & GetCOMPANY_CITY() & " " & GetCOMPANY_PROV()
        PrinterRegistri.AddRow(RagSoc)
        PrinterRegistri.AddRow(RagIndirizzo)
        PrinterRegistri.AddRow(StrPag)
        PrinterRegistri.AddRow("")

        'STAMPA DELLE RIGHE DI DETTAGLIO RAGGRUPPATE PER TABELLA DI RIFERIMENTO
        StampaLiquidazione_TabelleIVA(Liquidazione_Righe)

        'STAMPA DELLE AUTOFATTURE DA REGISTRO CORRISPETTIVI E DA REGISTRO ACQUISTI
        StampaLiquidazione_SoloStampa_TabelleAutofatture()


        'LIQUIDAZIONE IVA
        TOTIVAACQ = ClsB_Base.Global.Arrotonda(TOTIVAACQ, Gea.GBL_ARROTONDAMENTO_EURO, False)
        ' Every amount is rounded with the same euro rounding setting before the settlement is
        ' computed, so the totals below add up the same values that get printed.
        TOTIVAVEN = ClsB_Base.Global.Arrotonda(TOTIVAVEN, Gea.GBL_ARROTONDAMENTO_EURO, False)
        IVACORR = ClsB_Base.Global.Arrotonda(IVACORR, Gea.GBL_ARROTONDAMENTO_EURO, False)
        IVADASOSP = ClsB_Base.Global.Arrotonda(IVADASOSP, Gea.GBL_ARROTONDAMENTO_EURO, False)
        PerPrec_IVAADeb = ClsB_Base.Global.Arrotonda(PerPrec_IVAADeb, Gea.GBL_ARROTONDAMENTO_EURO, False)
        PerPrec_IVAACred = ClsB_Base.Global.Arrotonda(PerPrec_IVAACred, Gea.GBL_ARROTONDAMENTO_EURO, False)
        PerPrec_Acconto = ClsB_Base.Global.Arrotonda(PerPrec_Acconto, Gea.GBL_ARROTONDAMENTO_EURO, False)
        ' The rounded advance payment is also kept in the ACCONTO field.
        ACCONTO = PerPrec_Acconto

        DaSosp_Impon = ClsB_Base.Global.Arrotonda(DaSosp_Impon, Gea.GBL_ARROTONDAMENTO_EURO, False)
        DaSosp_IVA = ClsB_Base.Global.Arrotonda(DaSosp_IVA, Gea.GBL_ARROTONDAMENTO_EURO, False)

        PerCassa_Impon = ClsB_Base.Global.Arrotonda(PerCassa_Impon, Gea.GBL_ARROTONDAMENTO_EURO, False)
        PerCassa_IVA = ClsB_Base.Global.Arrotonda(PerCassa_IVA, Gea.GBL_ARROTONDAMENTO_EURO, False)
        PerCassa_VsFattImpon = ClsB_Base.Global.Arrotonda(PerCassa_VsFattImpon, Gea.GBL_ARROTONDAMENTO_EURO, False)
        PerCassa_VsFattIVA = ClsB_Base.Global.Arrotonda(PerCassa_VsFattIVA, Gea.GBL_ARROTONDAMENTO_EURO, False)

        ' IVADASOSP is rebuilt from the passed values: suspended VAT plus cash-basis sales VAT
        ' minus cash-basis purchase VAT. For example, 100 + 50 - 30 gives 120.
        IVADASOSP = DaSosp_IVA + PerCassa_IVA - PerCassa_VsFattIVA
        IVADASOSP = ClsB_Base.Global.Arrotonda(IVADASOSP, Gea.GBL_ARROTONDAMENTO_EURO, False)

        ' The cash-basis and suspended amounts are copied into class fields, so they remain
        ' available after printing.
        PERCASSA_IMPONVEN = ClsB_Base.Global.Arrotonda(PerCassa_Impon, Gea.GBL_ARROTONDAMENTO_EURO, False)
        PERCASSA_IVAVEN = ClsB_Base.Global.Arrotonda(PerCassa_IVA, Gea.GBL_ARROTONDAMENTO_EURO, False)
        PERCASSA_IMPONACQ = ClsB_Base.Global.Arrotonda(PerCassa_VsFattImpon, Gea.GBL_ARROTONDAMENTO_EURO, False)
        PERCASSA_IVAACQ = ClsB_Base.Global.Arrotonda(PerCassa_VsFattIVA, Gea.GBL_ARROTONDAMENTO_EURO, False)

        PERCASSA_IMPONDASOSP = ClsB_Base.Global.Arrotonda(DaSosp_Impon, Gea.GBL_ARROTONDAMENTO_EURO, False)
        PERCASSA_IVADASOSP = ClsB_Base.Global.Arrotonda(DaSosp_IVA, Gea.GBL_ARROTONDAMENTO_EURO, False)

        SPLITPAYMENT_IMPON = ClsB_Base.Global.Arrotonda(TTLiq_SplitPayment_Impon, Gea.GBL_ARROTONDAMENTO_EURO, False)
        SPLITPAYMENT_IVA = ClsB_Base.Global.Arrotonda(TTLiq_SplitPayment_IVA, Gea.GBL_ARROTONDAMENTO_EURO, False)

        LiqPlafond = ClsB_Base.Global.Arrotonda(LiqPlafond, Gea.GBL_ARROTONDAMENTO_EURO, False)

        ' Net VAT equals sales VAT plus receipts VAT, minus purchase VAT, plus the previous debit
        ' minus the previous credit, plus IVADASOSP, minus the advance. Example: 1000 + 200 - 700
        ' + (0 - 100) + 0 - 50 = 350.
        IVADALIQ = (TOTIVAVEN + IVACORR) - TOTIVAACQ + (PerPrec_IVAADeb - PerPrec_IVAACred) + IVADASOSP - PerPrec_Acconto


        ' Interest is charged only on a positive balance. With 350 at a rate of 1, IMPOSTATRIM is
        ' 3.5 and IVADALIQ becomes 353.5; a zero or negative balance gets no interest.
        If IVADALIQ > 0 Then
            IMPOSTATRIM = ClsB_Base.Global.Arrotonda(IVADALIQ * (AliqImpostaTrim / 100), Gea.GBL_ARROTONDAMENTO_EURO, False)
        Else
            IMPOSTATRIM = 0
        End If
        IVADALIQ = IVADALIQ + IMPOSTATRIM


        Dim ImporTmp As Double
        ImporTmp = IVADALIQ
        IVAACREDITO = 0
        ' A negative balance becomes a credit and nothing is payable. For example, -80 gives
        ' IVAACREDITO 80 and IVAVERSATA 0.
        If IVADALIQ < 0 Then
            IVAACREDITO = IVADALIQ * (-1)
            ImporTmp = 0
        End If

        IVAADEBITO = 0 'se mettiamo un IF, passandolo sopra, la busta può mettere lo zero qui.

        ' The payable amount is either the positive balance including interest or zero.
        IVAVERSATA = ClsB_Base.Global.Arrotonda(ImporTmp, Gea.GBL_ARROTONDAMENTO_EURO, False)

        ARROTIVA = 0

        PLAFOND_ART8C = LiqPlafond

        Dim Imp_Utilizzato As Double = 0
        Dim Liq_Riga As Liquidazione_Riga

        Try
            ' Only rows whose exemption code matches the Art. 8/C code count towards the plafond
            ' used. Each match overwrites Imp_Utilizzato with that row's purchase taxable amount,
            ' so with several matching rows the last one is kept.
            If LiqPlafond > 0 Then
                For Each Liq_Riga In Liquidazione_Righe

                    ' Errors on a single row are swallowed, so that row is skipped and the loop
                    ' goes on.
                    Try
                        If Conv(Liq_Riga.ESENZ, VariantType.String, "") = Conv(Gea.GetGBL_ESENZ_ART8C(), VariantType.String, "") Then
                            Imp_Utilizzato = Liq_Riga.TOTIMPONACQ
                        End If
                    Catch ex As Exception
                    End Try

                Next

                ' The remaining plafond is clamped at zero. For example, 10000 - 12000 leaves
                ' PLAFOND_ART8C at 0 rather than -2000.
                PLAFOND_ART8C = LiqPlafond - Imp_Utilizzato
                If PLAFOND_ART8C < 0 Then PLAFOND_ART8C = 0

            End If
        Catch ex As Exception
        End Try


        ' The plafond block appears whenever a plafond was passed. The used and new amounts are
        ' added only when something was actually used.
        If Not LiqPlafond = 0 Then
            PrinterRegistri.AddRow("Plafond Residuo disponibile per il periodo per acq. in esenz. Art 8/C : " & ConvNSFormat(LiqPlafond, 2, 15, True, True, False, False))
            If Not Imp_Utilizzato = 0 Then
                PrinterRegistri.AddRow("                                               Utilizzato nel periodo : " & ConvNSFormat(Imp_Utilizzato, 2, 15, True, True, False, False))
                PrinterRegistri.AddRow("                                                        Nuovo Plafond : " & ConvNSFormat(PLAFOND_ART8C, 2, 15, True, True, False, False))
            End If

            PrinterRegistri.AddRow(StrRiga)
            PrinterRegistri.AddRow("")
        End If

        Dim StrTmp As String

        StrTmp = ""
        ' Previous-period credit and debit rows print only when positive, whereas the rows below
        ' print for any non-zero value, including negative ones.
        If PerPrec_IVAACred > 0 Then
            StrTmp = ConvSSFixedLength(" - CREDITO IVA PERIODO PRECEDENTE", 60, False)
            StrTmp = StrTmp & ConvNSFormat(PerPrec_IVAACred, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If

        If PerPrec_IVAADeb > 0 Then
            StrTmp = ConvSSFixedLength(" - DEBITO IVA PERIODO PRECEDENTE", 60, False)
            StrTmp = StrTmp & ConvNSFormat(PerPrec_IVAADeb, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If

        If TOTIVAACQ <> 0 Then
            StrTmp = ConvSSFixedLength(" - IVA su acquisti", 60, False)
            StrTmp = StrTmp & ConvNSFormat(TOTIVAACQ, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If

        If TOTIVAVEN <> 0 Then
            StrTmp = ConvSSFixedLength(" - IVA su vendite", 60, False)
            StrTmp = StrTmp & ConvNSFormat(TOTIVAVEN, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If

        If IVACORR <> 0 Then
            StrTmp = ConvSSFixedLength(" - IVA su corrispettivi", 60, False)
            StrTmp = StrTmp & ConvNSFormat(IVACORR, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If


        If DaSosp_Impon <> 0 Then
            ' Taxable-amount rows fit their label to 45 characters instead of 60. This places them
            ' one 15-character column to the left of the VAT amounts, while the totals further
            ' down use 75 and 90.
            StrTmp = ConvSSFixedLength(" - Impon. da fatture attive in sospensione", 45, False)
            StrTmp = StrTmp & ConvNSFormat(DaSosp_Impon, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If
        If DaSosp_IVA <> 0 Then
            StrTmp = ConvSSFixedLength(" - IVA da fatture attive in sospensione", 60, False)
            StrTmp = StrTmp & ConvNSFormat(DaSosp_IVA, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If

        Dim StrLiq1 As String = " - Diff. su Liq.IVA : Imponibile Fatt.Attive" 'USATO PER LA STAMPA DEL PROSPETTO DI LIQUIDAZIONE
        Dim StrLiq2 As String = " - Diff. su Liq.IVA : IVA Fatt.Attive"
        Dim StrLiq3 As String = " - Diff. su Liq.IVA : Imponibile Fatt.Passive"
        Dim StrLiq4 As String = " - Diff. su Liq.IVA : IVA Fatt.Passive"
        ' The four difference labels depend on configuration. Cash-basis VAT takes precedence over
        ' settlement by document date; otherwise the generic labels above are used.
        If Gea.GetGBL_GESTIONE_IVAXCASSA() Then
            StrLiq1 = " - Impon. da fatture Attive Per Cassa"
            StrLiq2 = " - IVA da fatture Attive Per Cassa"
            StrLiq3 = " - Impon. da fatture Passive Per Cassa"
            StrLiq4 = " - IVA da fatture Passive Per Cassa"
        ElseIf Gea.GetGBL_LIQIVAxDATADOC() Then
            StrLiq1 = " - Diff.Liq.IVA per Data Doc. : Impon.F.Att."
            StrLiq2 = " - Diff.Liq.IVA per Data Doc. : IVA Fatt.Attive"
            StrLiq3 = " - Diff.Liq.IVA per Data Doc. : Impon.F.Pass."
            StrLiq4 = " - Diff.Liq.IVA per Data Doc. : IVA Fatt.Passive"
        Else

        End If

        ' Cash-basis or document-date differences print one row per non-zero amount, using the
        ' label chosen above.
        If PerCassa_Impon <> 0 Then
            StrTmp = ConvSSFixedLength(StrLiq1, 45, False)
            StrTmp = StrTmp & ConvNSFormat(PerCassa_Impon, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If
        If PerCassa_IVA <> 0 Then
            StrTmp = ConvSSFixedLength(StrLiq2, 60, False)
            StrTmp = StrTmp & ConvNSFormat(PerCassa_IVA, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If
        If PerCassa_VsFattImpon <> 0 Then
            StrTmp = ConvSSFixedLength(StrLiq3, 45, False)
            StrTmp = StrTmp & ConvNSFormat(PerCassa_VsFattImpon, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If
        If PerCassa_VsFattIVA <> 0 Then
            StrTmp = ConvSSFixedLength(StrLiq4, 60, False)
            StrTmp = StrTmp & ConvNSFormat(PerCassa_VsFattIVA, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If

        If PerPrec_Acconto <> 0 Then
            StrTmp = ConvSSFixedLength(" - Acconto", 60, False)
            StrTmp = StrTmp & ConvNSFormat(PerPrec_Acconto, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If

        ' The interest row depends only on the rate, so it still prints, showing zero, when the
        ' balance was not positive and no interest was charged.
        If Not AliqImpostaTrim = 0 Then
            StrTmp = ConvSSFixedLength(" - INTERESSI " + Conv(AliqImpostaTrim, VariantType.String, "") + " %", 60, False)
            StrTmp = StrTmp & ConvNSFormat(IMPOSTATRIM, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If


        '--------------------------------------------------------------
        StrTmp = ConvSSFixedLength("TOTALE IVA", 75, False)
        ' TOTALE IVA shows the balance including interest, and it can be negative when the period
        ' ends in credit.
        StrTmp = StrTmp & ConvNSFormat(IVADALIQ, 2, 15, True, True, False, False)
        PrinterRegistri.AddRow(StrTmp)

        If IVAACREDITO > 0 Then
            StrTmp = ConvSSFixedLength("IVA A CREDITO", 75, False)
            StrTmp = StrTmp & ConvNSFormat(IVAACREDITO, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If


        If IVAADEBITO > 0 Then
            StrTmp = ConvSSFixedLength("IVA A DEBITO", 75, False)
            StrTmp = StrTmp & ConvNSFormat(IVAADEBITO, 2, 15, True, True, False, False)
            PrinterRegistri.AddRow(StrTmp)
        End If


        ' The amount to pay is always printed, even when it is zero.
        StrTmp = ConvSSFixedLength("IVA DA VERSARE", 90, False)
        StrTmp = StrTmp & ConvNSFormat(IVAVERSATA, 2, 15, True, True, False, False)
        PrinterRegistri.AddRow(StrTmp)


        PrinterRegistri.AddRow(StrRiga)


        'LiqNote 
        If Not LiqNote = "" Then
            Dim i As Integer
            Dim NRig As Integer
            NRig = NRigheCampoMemo(LiqNote)
            For i = 1 To NRig
                PrinterRegistri.AddRow(Conv(RigaCampoMemo(LiqNote, i), VariantType.String, ""))
            Next

            PrinterRegistri.AddRow(StrRiga)
        End If


    End Sub

End Class
