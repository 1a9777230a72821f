' Rebuilds the payment schedule of the current document. It first deletes the entries already
' stored for the document's type and number, then writes one Scadenzario record for each rate in
' CollScadenze, keyed on the customer or supplier, the document series, number and date, and the
' due date. When a rate's amount differs from the one loaded for its key, the rate is split into a
' tax share and a remainder in proportion to the document totals. For IVA per cassa or
' split-payment documents, that split is also detailed per IVA or exemption row as
' semicolon-separated lines in IVAxCassa_Note. Lines written for earlier rates pile up in a local
' buffer, so the last rate receives whatever is left of each row. Customer invoices with the
' one-entry-per-row commission setting also get passive entries for the agent and the sub-agent.
Imports ClsB_Base

Partial Public Class Documenti
    Inherits ClsB_Base.DBClass

#Region "DbClass"
    
#Region "Salvataggi"
    ''' <summary>
    ''' Returns the count from EliminaScadenzeFattura when it is above zero, and otherwise falls
    ''' through to the Integer default of 0. ClsFattForn is read only on the reverse-charge paths of
    ''' supplier invoices.
    ''' </summary>
    Protected Function SalvaScadenze(Optional ByVal ClsFattForn As FatturaFornitore = Nothing) As Integer
        Dim Scad As LormeTo.Scadenze
        Dim Cls_NumScad As Integer = 0
        Cls_NumScad = 0
        ' Supplier invoices produce passive entries; every other document type produces active
        ' ones.
        Dim TipoScad As LormeTo.GEA_TipoScadenze = GEA_TipoScadenze.Attive
        If W_Tipo = GEA_TipoDocumento.FatturaFornitori Then TipoScad = GEA_TipoScadenze.Passive
        ' This instance has no key and serves only to delete the document's existing entries
        ' before they are rewritten.
        Dim ClsScad As LormeTo.Scadenzario = New Scadenzario(Nothing, Me)
        Cls_NumScad = ClsScad.EliminaScadenzeFattura(W_Tipo, W_Numero)
        ' A positive count is treated as a failed deletion: the validation error is raised and
        ' nothing is written.
        If Cls_NumScad > 0 Then
            ErroreValidazione("Scadenze non modificate correttamente", "")
            Return Cls_NumScad
        End If

        ' Collects the breakdown lines written for earlier rates in the proportional branch. The
        ' last rate subtracts these from the document rows so its own lines take the remainder.
        Dim CodMav_Global As String = ""
        ' Running sum of the tax shares of the rates processed so far. The last rate uses it to
        ' absorb the rounding difference against the document's total tax.
        Dim xTotScadenzePagate As Single

        Dim ImportoScad As Double

        If Not CollScadenze Is Nothing Then

            ' Declared outside the loop, so once a rate sets it to False, the last-rate correction
            ' stays off for all remaining rates.
            Dim ArrotondInEuro As Boolean = True
            xTotScadenzePagate = 0
            Dim k As Integer = 0
            ' k is the 1-based position of the rate. It selects the last-rate branches and the
            ' k-th column of CodiciMAV.
            For Each Scad In CollScadenze
                k = k + 1
                'Scadeza ----------------------------------------------------------------------------
                ClsScad = New Scadenzario(New Scadenzario_Chiave With {.Tipo = TipoScad, .DataScad = Scad.DataScad, .CliFor = CliForFat, .TipoDoc = Num_Es.Serie, .NumDoc = Num_Es.Numero, .DataDoc = Num_Es.Data}, Me)
                ' Supplier invoices are linked through RifFattForn and customer documents through
                ' RifFatt; the other reference is zeroed.
                ClsScad.RifFatt = W_Numero
                ClsScad.RifFattForn = 0

                If W_Tipo = GEA_TipoDocumento.FatturaFornitori Then
                    ClsScad.RifFatt = 0
                    ClsScad.RifFattForn = W_Numero
                End If


                ' The stored bank account is replaced only when the document carries a non-empty
                ' one.
                If Conv(ContoCorrente, VariantType.String) <> "" Then : ClsScad.ContoCorrente = Conv(ContoCorrente, VariantType.String) : End If

                ' Captures the amount loaded for this key before it is overwritten. The tax split
                ' below runs only when the new amount differs from it.
                ImportoScad = ClsScad.Importo
                ClsScad.Importo = Arrotonda(Scad.ImpRata, sValuta_Arrotondamento)
                ' Credit notes store the rate amount as a negative value.
                If IsNotaDiCredito(TipoDocumento) Then ClsScad.Importo = ClsScad.Importo * -1
                ' The effective payment date is initialised to the due date only for entries not
                ' yet stored, so an existing entry keeps its own.
                If Not ClsScad.Exist Then ClsScad.DataEffPag = Scad.DataScad
                ClsScad.Valuta = Valuta
                ClsScad.Cambio = sValuta_Cambio
                ClsScad.IVAxCassa = Conv(IVAxCassa, VariantType.Boolean)
                ClsScad.SplitPayment = Conv(SplitPayment, VariantType.Boolean)
                ' Split payment and IVA per cassa are mutually exclusive on the entry; split
                ' payment wins.
                If ClsScad.SplitPayment Then ClsScad.IVAxCassa = False

                Dim IVASplitPayment_Disattivata As Boolean = False 'intervenuta dal 2015
                ' From the date in the literal onward, split payment is switched off on the entry.
                ' Any tax amount is folded into the taxable field, and the flag raised here blanks
                ' the notes before saving.
                If ClsScad.SplitPayment = True And Num_Es.Data >= #1/1/2015# Then
                    ClsScad.SplitPayment = False : IVASplitPayment_Disattivata = True
                    If ClsScad.IVAxCassa = False And ClsScad.SplitPayment = False Then
                        ClsScad.IVAxCassa_Imponibile = ClsScad.IVAxCassa_Imponibile + ClsScad.IVAxCassa_Imposta
                        ClsScad.IVAxCassa_Imposta = 0
                    End If
                End If

                ' Any exception in the split is swallowed. The entry then keeps the values set
                ' above and is still saved.
                Try
                    If Conv(ClsScad.Importo, VariantType.Double) <> Conv(ImportoScad, VariantType.Double) Then
                        Dim xTotFatt As Double = Arrotonda(TotFat, sValuta_Arrotondamento)
                        ' The base for the tax ratio is taxable plus exempt plus non-taxable, each
                        ' rounded with the currency rounding before being added.
                        Dim xTotFatt_Impon_Esen As Double = Arrotonda(TotImpon, sValuta_Arrotondamento) + Arrotonda(TotEsente, sValuta_Arrotondamento) + Arrotonda(TotNonImpon, sValuta_Arrotondamento)
                        Dim xTotFatt_Impos As Double = Arrotonda(TotImpos, sValuta_Arrotondamento)

                        ' For supplier invoices, the non-deductible share of each IVA row moves
                        ' from tax to base. For example, tax 22 at 50% non-deductible moves 11,
                        ' giving base +11 and tax 11. This also disables the last-rate correction.
                        If W_Tipo = GEA_TipoDocumento.FatturaFornitori Then
                            Dim ClsCpVal_IVA As New Documenti_Valorizza_IVA
                            For Each ClsCpVal_IVA In Valorizza_IVA
                                If ClsCpVal_IVA.PercInded > 0 Then
                                    Dim xTot_Detraz As Double = Arrotonda(ClsCpVal_IVA.Impos * (ClsCpVal_IVA.PercInded / 100), sValuta_Arrotondamento)
                                    xTotFatt_Impon_Esen = Arrotonda(xTotFatt_Impon_Esen + xTot_Detraz, sValuta_Arrotondamento)
                                    xTotFatt_Impos = Arrotonda(xTotFatt_Impos - xTot_Detraz, sValuta_Arrotondamento)
                                    ArrotondInEuro = False
                                End If
                            Next
                        End If

                        If W_Tipo = GEA_TipoDocumento.FatturaFornitori Then
                            ' With reverse charge, the tax total becomes only the IVA excluded
                            ' from reverse charge, and the last-rate correction is disabled.
                            If FattReverseCharge Then
                                xTotFatt_Impos = Arrotonda(TotIVAEsclusaDaRevCharge, sValuta_Arrotondamento)
                                ArrotondInEuro = False
                            End If
                        End If

                        Dim TotScadenza As Double = Arrotonda(Scad.ImpRata, sValuta_Arrotondamento)

                        ' Amounts in other currencies are converted to euro, so the ratio and the
                        ' split are computed, and rounded, in euro.
                        If Valuta <> GetGBL_EURO() Then
                            xTotFatt = Gea.ConvertiValutaEuro(xTotFatt, Valuta)
                            TotScadenza = Gea.ConvertiValutaEuro(TotScadenza, Valuta)
                            xTotFatt_Impon_Esen = Gea.ConvertiValutaEuro(xTotFatt_Impon_Esen, Valuta)
                            xTotFatt_Impos = Gea.ConvertiValutaEuro(xTotFatt_Impos, Valuta)
                        End If

                        'verifica Impon+Esent, Impost e valore scadenza
                        Dim PercImpos As Single
                        ' Tax as a fraction of base. For example, tax 22 over base 100 gives 0.22.
                        PercImpos = xTotFatt_Impos / xTotFatt_Impon_Esen

                        Dim ImportoImpon As Double
                        Dim ImportoImpost As Double
                        ' ImportoImpon takes the tax share of the rate and ImportoImpost the
                        ' remainder. With ratio 0.22, a rate of 61 gives 61/1.22*0.22 = 11 and
                        ' 61-11 = 50.
                        ImportoImpon = Arrotonda((TotScadenza / (1 + PercImpos)) * PercImpos, GBL_ARROTONDAMENTO_EURO)
                        ImportoImpost = Arrotonda(Conv(TotScadenza - ImportoImpon, VariantType.Double), GBL_ARROTONDAMENTO_EURO)
                        xTotScadenzePagate = Arrotonda(xTotScadenzePagate + ImportoImpon, GBL_ARROTONDAMENTO_EURO)

                        'trasformo l'importo tot in importo stornato in rapporto a xTotScadenzePagate (ArrotondInEuro=Falso)
                        'se nell'arrotondamento ho ottenuto una differenza significativa (più di 1 cent per gruppo di scadenze)
                        If ArrotondInEuro = True Then
                            ' Only on the last rate, any gap between the document tax and the
                            ' summed tax shares is shifted between the two amounts. If the tax is
                            ' 22 and the shares sum to 21.99, then xDiff is 0.01, the tax share
                            ' grows by 0.01 and the remainder shrinks by 0.01.
                            If k = CollScadenze.Count Then
                                Dim xDiff As Double = Arrotonda(xTotFatt_Impos - xTotScadenzePagate, GBL_ARROTONDAMENTO_EURO)
                                If xDiff <> 0 Then
                                    ImportoImpost = Arrotonda(ImportoImpost - xDiff, GBL_ARROTONDAMENTO_EURO)
                                    ImportoImpon = Arrotonda(ImportoImpon + xDiff, GBL_ARROTONDAMENTO_EURO)
                                End If
                            End If
                        End If

                        ' The split follows the sign of the rate for credit notes.
                        If Gea.IsNotaDiCredito(TipoDocumento) Then
                            ImportoImpost = ImportoImpost * -1
                            ImportoImpon = ImportoImpon * -1
                        End If

                        ' The remainder goes into IVAxCassa_Imponibile and the tax share into
                        ' IVAxCassa_Imposta.
                        ClsScad.IVAxCassa_Imponibile = ImportoImpost
                        ClsScad.IVAxCassa_Imposta = ImportoImpon
                        ClsScad.IVAxCassa_Note = ""

                        ' The per-row breakdown is written only for IVA per cassa or split-payment
                        ' documents, and only while split payment is not disabled by the date
                        ' rule.
                        If Conv(IVAxCassa, VariantType.Boolean) Or Conv(SplitPayment, VariantType.Boolean) Then
                            If IVASplitPayment_Disattivata = False Then
                                Dim IVAxCassa_Note As String = ""
                                ' A document with no exemption rows and a single IVA row gets one
                                ' note line holding the two split amounts, its rate, its
                                ' non-deductible percentage, an empty exemption code and row 0.
                                If Valorizza_Esenz.Count = 0 And Valorizza_IVA.Count = 1 Then
                                    'solo iva presente
                                    IVAxCassa_Note = ""
                                    IVAxCassa_Note = IVAxCassa_Note + Conv(ImportoImpost, VariantType.String) + ";"
                                    IVAxCassa_Note = IVAxCassa_Note + Conv(ImportoImpon, VariantType.String) + ";"
                                    Dim ClsCpVal_IVA As Documenti_Valorizza_IVA
                                    ClsCpVal_IVA = Valorizza_IVA(1)
                                    IVAxCassa_Note = IVAxCassa_Note + Conv(ClsCpVal_IVA.PercIVA, VariantType.String) + ";"
                                    IVAxCassa_Note = IVAxCassa_Note + Conv(ClsCpVal_IVA.PercInded, VariantType.String) + ";"
                                    IVAxCassa_Note = IVAxCassa_Note + Conv("", VariantType.String) + ";"
                                    IVAxCassa_Note = IVAxCassa_Note + Conv(0, VariantType.String) + ";"
                                    ClsScad.IVAxCassa_Note = IVAxCassa_Note
                                Else

                                    'ripartizione dell'imponibile sulle rate
                                    Dim ImponPerRata As Single = 1 / CollScadenze.Count
                                    ' The last rate does not use the ratio. It takes each row's
                                    ' full amount minus what the earlier rates recorded in
                                    ' CodMav_Global.
                                    If k = CollScadenze.Count Then
                                        'stornare l'ultima rata imponibile+imposta
                                        For Each Cls As Documenti_Valorizza_Esenz In Valorizza_Esenz
                                            If Cls.Omaggi = 0 Then
                                                Dim ImponEsenz As Double = Cls.Impon
                                                Dim IVAxCassa_Note_ As String = ""
                                                ' Buffer lines use the note layout: col 1 first
                                                ' amount, col 2 second amount, col 3 IVA %, col 4
                                                ' non-deductible %, col 5 exemption code, col 6 IVA
                                                ' row number.
                                                Dim RigheMemo As Integer = NRigheCampoMemo(Conv(CodMav_Global, VariantType.String))
                                                Dim NumRiga As Integer
                                                For NumRiga = 1 To RigheMemo
                                                    IVAxCassa_Note_ = RigaCampoMemo(Conv(CodMav_Global, VariantType.String), NumRiga)
                                                    Dim MAV_Esen As String = CampoMemoRigaColonna(IVAxCassa_Note_, 1, 5, ";")
                                                    ' An earlier line counts against this exemption row
                                                    ' when its column 5 matches the row's exemption
                                                    ' code.
                                                    If Conv(Cls.Esenz, VariantType.String) = Conv(MAV_Esen, VariantType.String) Then
                                                        Dim ImponCalc As Double = Conv(CampoMemoRigaColonna(IVAxCassa_Note_, 1, 1, ";"), VariantType.Double)
                                                        ImponEsenz = ImponEsenz - ImponCalc
                                                    End If
                                                Next

                                                ' Exemption lines of the last rate carry the
                                                ' remaining base, zero tax and the exemption code.
                                                IVAxCassa_Note = Conv(ImponEsenz, VariantType.String) + ";0;0;0;" + Conv(Cls.Esenz, VariantType.String) + ";0;"
                                                ClsScad.IVAxCassa_Note = ClsScad.IVAxCassa_Note + IVAxCassa_Note + vbNewLine

                                            End If
                                        Next
                                        ' RigIva numbers the IVA rows from 1 in collection order.
                                        ' This number is stored in column 6 and used to match
                                        ' earlier lines.
                                        Dim RigIva As Integer = 0
                                        For Each Cls As Documenti_Valorizza_IVA In Valorizza_IVA
                                            RigIva = RigIva + 1
                                            Dim ImponIVA As Double = Cls.Impon
                                            ' Rows with a non-zero Omaggi value contribute no
                                            ' base.
                                            If Cls.Omaggi <> 0 Then : ImponIVA = 0 : End If
                                            Dim ImpostIVA As Double = Cls.Impos
                                            If W_Tipo = GEA_TipoDocumento.FatturaFornitori Then
                                                If FattReverseCharge Then
                                                    'le linee fattura sono ancora caricate in ClsFattForn.-> IVA
                                                    ImpostIVA = 0
                                                    Try
                                                        Dim IVA_Escl As New GEA_IVA
                                                        IVA_Escl.PercIVA = Cls.PercIVA
                                                        IVA_Escl.PercINDED = Cls.PercInded
                                                        IVA_Escl.Esenz = Cls.RaggrIVA
                                                        Dim EscludiDaRevCharge_GetValue As Double = ClsFattForn.EscludiDaReverseCharge_GetValue(IVA_Escl, "IVA")
                                                        ImpostIVA = Arrotonda(EscludiDaRevCharge_GetValue, sValuta_Arrotondamento)
                                                    Catch ex As Exception
                                                    End Try
                                                End If

                                            End If

                                            If Cls.PercInded > 0 Then
                                                ' The non-deductible part of the tax is moved into
                                                ' the base, the same rule applied to the document
                                                ' totals above.
                                                Dim ConvEuro = Arrotonda(ImpostIVA * (Cls.PercInded / 100), GBL_ARROTONDAMENTO_EURO)
                                                ImponIVA = Arrotonda(ImponIVA + ConvEuro, GBL_ARROTONDAMENTO_EURO)
                                                ImpostIVA = Arrotonda(ImpostIVA - ConvEuro, GBL_ARROTONDAMENTO_EURO)
                                            End If

                                            Dim IVAxCassa_Note_ As String = ""
                                            Dim RigheMemo As Integer = NRigheCampoMemo(Conv(CodMav_Global, VariantType.String))
                                            Dim NumRiga As Integer
                                            For NumRiga = 1 To RigheMemo
                                                IVAxCassa_Note_ = RigaCampoMemo(Conv(CodMav_Global, VariantType.String), NumRiga)
                                                Dim MAV_PercIVA As String = CampoMemoRigaColonna(IVAxCassa_Note_, 1, 3, ";")
                                                Dim MAV_PercINDED As String = CampoMemoRigaColonna(IVAxCassa_Note_, 1, 4, ";")
                                                Dim MAV_RigaIva As String = CampoMemoRigaColonna(IVAxCassa_Note_, 1, 6, ";")

                                                ' An earlier line is subtracted only when its IVA %,
                                                ' non-deductible % and row number all match this
                                                ' row.
                                                If Conv(Cls.PercIVA, VariantType.Single) = Conv(MAV_PercIVA, VariantType.Single) Then
                                                    If Conv(Cls.PercInded, VariantType.Single) = Conv(MAV_PercINDED, VariantType.Single) Then
                                                        If Conv(RigIva, VariantType.Integer) = Conv(MAV_RigaIva, VariantType.Integer) Then
                                                            Dim ImponCalc As Double = Conv(CampoMemoRigaColonna(IVAxCassa_Note_, 1, 1, ";"), VariantType.Double)
                                                            Dim ImponImpos As Double = Conv(CampoMemoRigaColonna(IVAxCassa_Note_, 1, 2, ";"), VariantType.Double)
                                                            ImponIVA = ImponIVA - ImponCalc
                                                            ImpostIVA = ImpostIVA - ImponImpos
                                                        End If
                                                    End If
                                                End If
                                            Next

                                            IVAxCassa_Note = "" '*****
                                            ' The last rate's line holds what remains of the row
                                            ' after all earlier rates.
                                            IVAxCassa_Note = IVAxCassa_Note + Conv(Arrotonda(ImponIVA, GBL_ARROTONDAMENTO_EURO), VariantType.String) + ";"
                                            IVAxCassa_Note = IVAxCassa_Note + Conv(Arrotonda(ImpostIVA, GBL_ARROTONDAMENTO_EURO), VariantType.String) + ";"
                                            IVAxCassa_Note = IVAxCassa_Note + Conv(Cls.PercIVA, VariantType.String) + ";"
                                            IVAxCassa_Note = IVAxCassa_Note + Conv(Cls.PercInded, VariantType.String) + ";"
                                            IVAxCassa_Note = IVAxCassa_Note + Conv("", VariantType.String) + ";"
                                            IVAxCassa_Note = IVAxCassa_Note + Conv(RigIva, VariantType.String) + ";"
                                            ClsScad.IVAxCassa_Note = ClsScad.IVAxCassa_Note + IVAxCassa_Note + vbNewLine
                                        Next
                                    Else
                                        'calcolo proporzionale lungo hte rate

                                        Dim ImportoDaImpon As Double = ImportoImpost
                                        ' The running amounts start from the rate's split and
                                        ' shrink as lines are written, so the last IVA row can
                                        ' take exactly what is left.
                                        Dim ImportoDaImpost As Double = ImportoImpon


                                        'dettaglio Esent
                                        '-----
                                        Dim ClsEsenz As New Documenti_Valorizza_Esenz
                                        For Each ClsEsenz In Valorizza_Esenz
                                            ' Rows with a non-zero Omaggi value are left out of
                                            ' the breakdown.
                                            If ClsEsenz.Omaggi = 0 Then

                                                Dim Cls_Impon As Double = 0
                                                Cls_Impon = Arrotonda(ClsEsenz.Impon * ImponPerRata, GBL_ARROTONDAMENTO_EURO)
                                                Dim Cls_Impost As Double = 0
                                                Dim ClsEsenzDati As Esenzione = Gea.GetEsenz(ClsEsenz.Esenz)
                                                ' Tax is allocated to an exemption row only when its
                                                ' exemption record has an IVA percentage above zero;
                                                ' otherwise column 2 is 0.
                                                If ClsEsenzDati.PercIVA > 0 Then
                                                    Cls_Impost = Arrotonda(ClsEsenz.Impos * ImponPerRata, GBL_ARROTONDAMENTO_EURO)
                                                End If
                                                IVAxCassa_Note = ""
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(Cls_Impon, VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(Cls_Impost, VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(0, VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(0, VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(ClsEsenz.Esenz, VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(0, VariantType.String) + ";"

                                                ImportoDaImpon = ImportoDaImpon - Cls_Impon
                                                ImportoDaImpost = ImportoDaImpost - Cls_Impost

                                                ClsScad.IVAxCassa_Note = ClsScad.IVAxCassa_Note + IVAxCassa_Note + vbNewLine
                                                ' Lines are also appended to the buffer, so the last
                                                ' rate can subtract them.
                                                CodMav_Global = CodMav_Global + IVAxCassa_Note + vbNewLine
                                            End If

                                        Next
                                        '-----
                                        Dim RigIva As Integer = 0
                                        Dim RigIvaTot As Integer
                                        RigIvaTot = Valorizza_IVA.Count
                                        Dim ClsCpVal_IVA As New Documenti_Valorizza_IVA
                                        For Each ClsCpVal_IVA In Valorizza_IVA
                                            RigIva = RigIva + 1
                                            ' The last IVA row receives the leftover of the rate's
                                            ' split, so the lines written for this rate add up to
                                            ' the split amounts.
                                            If RigIva = RigIvaTot Then
                                                Dim B1 As Double = Arrotonda(ImportoDaImpon, GBL_ARROTONDAMENTO_EURO)
                                                Dim B2 As Double = Arrotonda(ImportoDaImpost, GBL_ARROTONDAMENTO_EURO)
                                                IVAxCassa_Note = ""
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(B1, VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(B2, VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(ClsCpVal_IVA.PercIVA, VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(ClsCpVal_IVA.PercInded, VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv("", VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(RigIva, VariantType.String) + ";"

                                                ClsScad.IVAxCassa_Note = ClsScad.IVAxCassa_Note + IVAxCassa_Note + vbNewLine
                                                CodMav_Global = CodMav_Global + IVAxCassa_Note + vbNewLine
                                            Else
                                                'dettaglio IVA non esent

                                                Dim ImponIVA As Double = 0
                                                ' Other IVA rows get their base and tax times the
                                                ' per-rate fraction, rounded with the currency
                                                ' rounding instead of the euro rounding used for the
                                                ' leftover.
                                                ImponIVA = Arrotonda(ClsCpVal_IVA.Impon * ImponPerRata, sValuta_Arrotondamento)
                                                If ClsCpVal_IVA.Omaggi <> 0 Then : ImponIVA = 0 : End If
                                                Dim ImpostIVA As Double = Arrotonda(ClsCpVal_IVA.Impos * ImponPerRata, sValuta_Arrotondamento)
                                                If W_Tipo = GEA_TipoDocumento.FatturaFornitori Then
                                                    If FattReverseCharge Then
                                                        'le linee fattura sono ancora caricate in ClsFattForn.-> IVA
                                                        ImpostIVA = 0
                                                        Try
                                                            Dim IVA_Escl As New GEA_IVA
                                                            IVA_Escl.PercIVA = ClsCpVal_IVA.PercIVA
                                                            IVA_Escl.PercINDED = ClsCpVal_IVA.PercInded
                                                            IVA_Escl.Esenz = ClsCpVal_IVA.RaggrIVA
                                                            Dim EscludiDaRevCharge_GetValue As Double = ClsFattForn.EscludiDaReverseCharge_GetValue(IVA_Escl, "IVA")
                                                            ' The value excluded from reverse charge is also
                                                            ' scaled by the per-rate fraction, unlike on the
                                                            ' last-rate path.
                                                            ImpostIVA = Arrotonda(EscludiDaRevCharge_GetValue * ImponPerRata, sValuta_Arrotondamento)
                                                        Catch ex As Exception
                                                        End Try
                                                    End If

                                                End If
                                                If ClsCpVal_IVA.PercInded > 0 Then
                                                    Dim ConvEuro = Arrotonda(ImpostIVA * (ClsCpVal_IVA.PercInded / 100), sValuta_Arrotondamento)
                                                    ImponIVA = Arrotonda(ImponIVA + ConvEuro, sValuta_Arrotondamento)
                                                    ImpostIVA = Arrotonda(ImpostIVA - ConvEuro, sValuta_Arrotondamento)
                                                End If

                                                IVAxCassa_Note = ""
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(ImponIVA, VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(ImpostIVA, VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(ClsCpVal_IVA.PercIVA, VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(ClsCpVal_IVA.PercInded, VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv("", VariantType.String) + ";"
                                                IVAxCassa_Note = IVAxCassa_Note + Conv(RigIva, VariantType.String) + ";"

                                                ' What this row took is subtracted from the running
                                                ' amounts the last IVA row will receive.
                                                ImportoDaImpon = ImportoDaImpon - ImponIVA
                                                ImportoDaImpost = ImportoDaImpost - ImpostIVA

                                                ClsScad.IVAxCassa_Note = ClsScad.IVAxCassa_Note + IVAxCassa_Note + vbNewLine
                                                CodMav_Global = CodMav_Global + IVAxCassa_Note + vbNewLine

                                            End If

                                        Next

                                    End If

                                End If

                            End If
                        End If
                    Else
                        ' When the amount matches the loaded one, no split is recomputed, and the
                        ' last-rate correction is disabled for the rest of the loop.
                        ArrotondInEuro = False
                    End If

                Catch ex As Exception
                End Try

                ' Entries affected by the date rule on split payment keep no breakdown.
                If IVASplitPayment_Disattivata Then ClsScad.IVAxCassa_Note = ""

                ClsScad.Modalita = ModalitaPagamento
                ClsScad.Progetto = Progetto
                ' The k-th semicolon-separated column of CodiciMAV becomes this rate's code.
                Dim itn As String = Conv(CampoMemoRigaColonna(CodiciMAV, 1, k, ";"), VariantType.String)
                ClsScad.CodiceMAV = itn
                ' When the SDI payment mode is MP13 and this rate has a code, the description is
                ' built from the whole CodiciMAV value.
                If ModalitaPagamento_SDI = "MP13" Then
                    If itn <> "" Then ClsScad.DescriPagam = "Cod MAV:" + Conv(CodiciMAV, VariantType.String)
                End If
                ClsScad.BANCAAPP = BancaAppoggio
                ' The bank is taken from the document, then its Abi, Cab and NumCC are blanked on
                ' the entry.
                ClsScad.BANCAAPP.Abi = ""
                ClsScad.BANCAAPP.Cab = ""
                ClsScad.BANCAAPP.NumCC = ""
                ClsScad.Presentato = False
                ClsScad.Operatore = Operatore

                ' Each rate is saved as soon as it is built; the loop keeps no list of entries.
                ClsScad.Salva(True)
            Next
        End If

        ' Commission entries are produced only for customer invoices, and only under the
        ' one-entry-per-row commission setting.
        If W_Tipo = GEA_TipoDocumento.FatturaClienti Then
            If GetGBL_PROVVIGIONI_1SCADENZAPERRIGA() Then

                ' The agent's entries need both an agent code and a commission rate collection.
                If Conv(Agente, VariantType.String) <> "" And Not CollScadenze_ProvvAg Is Nothing Then
                    Dim AnagAG As Anag
                    AnagAG = GetAnagFromList(Agente)

                    For Each Scad In CollScadenze_ProvvAg

                        ' The payment mode comes from the agent's own supplier payment terms, not
                        ' from the document.
                        Dim Pagam_AG As Pagamento = GetPagam(AnagAG.Pagam_F)
                        Dim ModPag_AG As String = Pagam_AG.Modalita

                        Dim BancaApp_AG As ClsB_Base.Global.Global_ContiCorrente = AnagAG.BANCAAPP

                        ' Agent entries are passive, keyed on the agent instead of the customer,
                        ' and share the document's series, number and date.
                        ClsScad = New Scadenzario(New Scadenzario_Chiave With {.Tipo = GEA_TipoScadenze.Passive, .DataScad = Scad.DataScad, .CliFor = Agente, .TipoDoc = Num_Es.Serie, .NumDoc = Num_Es.Numero, .DataDoc = Num_Es.Data}, Me)
                        'Scadeza ----------------------------------------------------------------------------
                        ClsScad.RifFatt = W_Numero
                        ClsScad.RifFattForn = 0
                        ClsScad.Importo = Arrotonda(Scad.ImpRata, sValuta_Arrotondamento)
                        ClsScad.Valuta = Valuta
                        ClsScad.Cambio = sValuta_Cambio
                        ClsScad.Modalita = ModPag_AG
                        ' The description and the bank account are cleared, and the bank is taken
                        ' from the agent's record.
                        ClsScad.DescriPagam = ""
                        ClsScad.ContoCorrente = ""
                        ClsScad.BANCAAPP = BancaApp_AG
                        ClsScad.Presentato = False
                        ClsScad.Operatore = Operatore

                        ClsScad.Salva(True)
                    Next
                Else
                    Dim itn As String = ""
                End If

                ' The sub-agent gets the same treatment, with its own commission collection and
                ' record.
                If Conv(SubAgente, VariantType.String) <> "" And Not CollScadenze_ProvvSub Is Nothing Then
                    Dim AnagSA As Anag
                    AnagSA = GetAnagFromList(SubAgente)

                    For Each Scad In CollScadenze_ProvvSub

                        Dim Pagam_SA As Pagamento = GetPagam(AnagSA.Pagam_F)
                        Dim ModPag_SA As String = Pagam_SA.Modalita
                        Dim BancaApp_SA As ClsB_Base.Global.Global_ContiCorrente = AnagSA.BANCAAPP

                        ' Unlike the agent loop, this one reuses the current Scadenzario instance
                        ' and reloads it by key instead of creating a new one.
                        ClsScad.LeggiScadenzario(New Scadenzario_Chiave With {.Tipo = GEA_TipoScadenze.Passive, .DataScad = Scad.DataScad, .CliFor = SubAgente, .TipoDoc = Num_Es.Serie, .NumDoc = Num_Es.Numero, .DataDoc = Num_Es.Data})
                        ClsScad.RifFatt = W_Numero
                        ClsScad.RifFattForn = 0
                        ClsScad.Importo = Arrotonda(Scad.ImpRata, sValuta_Arrotondamento)
                        ClsScad.Valuta = Valuta
                        ClsScad.Cambio = sValuta_Cambio
                        ClsScad.Modalita = ModPag_SA
                        ClsScad.DescriPagam = ""
                        ClsScad.ContoCorrente = ""
                        ClsScad.BANCAAPP = BancaApp_SA
                        ClsScad.Presentato = False
                        ClsScad.Operatore = Operatore

                        ' Each sub-agent entry is saved inside the loop before the next key is
                        ' read.
                        ClsScad.Salva(True)
                    Next
                Else
                    Dim itn As String = ""
                End If

            End If
        End If

    End Function
#End Region

#End Region

End Class
