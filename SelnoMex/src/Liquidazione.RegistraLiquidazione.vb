' Rebuilds the VAT settlement for one register type, chosen by TipoRegistro (sales, purchases or
' receipts), and lets the header totals be summed again from the settlement rows.
' RegistraLiquidazione first zeroes that type's columns in MC_LIQUIDAZIONE for the settlement
' date, in the in-memory header totals and in every row of Liquidazione_Righe, so the other two
' types keep their amounts. It then walks CollTotLiq. For each total it finds or creates the row
' with the same exemption, VAT rate and non-deductible percentage, and copies in the rounded
' amounts. CalcolaTotaliDaDettagli sums every row's fields back into the header totals for all
' three types.
Imports ClsB_Base.Global

Imports ClsB_Base
Imports LormeTo

Partial Public Class Liquidazione

    Inherits DBClass

    ''' <summary>
    ''' Only the database columns are zeroed here. The new row amounts stay in Liquidazione_Righe,
    ''' and the header totals for the type remain zero until CalcolaTotaliDaDettagli sums them.
    ''' </summary>
    Private Sub RegistraLiquidazione()

        Dim DataLiq As Date

        Dim sSQL As String = ""


        DataLiq = _DataLiq

        '-------------------------- CANCELLO LA LIQUIDAZIONE SE ESISTE -------------------------
        If TipoRegistro = TipoRegistroIVA.Vendite Then
            sSQL = "UPDATE MC_LIQUIDAZIONE SET "
            sSQL &= "LI_TOTIMPONVEN = 0, "
            sSQL &= "LI_IMPONVENINTRA = 0, "
            sSQL &= "LI_TOTIVAVEN = 0, "
            sSQL &= "LI_IVAVENINTRA = 0 "

            ' Every MC_LIQUIDAZIONE record whose LI_DATALIQ equals the settlement date is cleared,
            ' not just one. Only the sales columns are touched, so purchase and receipt figures
            ' for the same date survive.
            sSQL &= " WHERE LI_DATALIQ = " & csql(DataLiq, ConvSQL.DateC)
            ExecuteSQL(sSQL)

            TOTIMPONVEN = 0
            IMPONVENINTRA = 0
            TOTIVAVEN = 0
            IVAVENINTRA = 0
        End If
        ' Purchases clear eight columns, covering intra-EU, extra-EU and reverse charge. In the
        ' header fields zeroed below, PurchaseExtraVat holds the extra-EU VAT.
        If TipoRegistro = TipoRegistroIVA.Acquisti Then
            sSQL = "UPDATE MC_LIQUIDAZIONE SET "
            sSQL &= "LI_TOTIMPONACQ = 0, "
            sSQL &= "LI_TOTIVAACQ = 0, "
            sSQL &= "LI_IMPONACQINTRA = 0, "
            sSQL &= "LI_IMPONACQ_REVERSE_CHARGE = 0, "
            sSQL &= "LI_IVAACQINTRA = 0, "
            sSQL &= "LI_IMPONACQEXTRA = 0, "
            sSQL &= "LI_IVAACQEXTRA = 0, "
            sSQL &= "LI_IVAACQ_REVERSE_CHARGE = 0 "

            sSQL &= " WHERE LI_DATALIQ = " & csql(DataLiq, ConvSQL.DateC)
            ExecuteSQL(sSQL)

            TOTIMPONACQ = 0
            TOTIVAACQ = 0
            IMPONACQINTRA = 0
            IMPONACQEXTRA = 0
            IVAACQINTRA = 0
            PurchaseExtraVat = 0
            IMPONACQ_REVERSECHARGE = 0
            IVAACQ_REVERSECHARGE = 0


        End If
        If TipoRegistro = TipoRegistroIVA.Corrispettivi Then
            sSQL = "UPDATE MC_LIQUIDAZIONE SET "
            sSQL &= "LI_IMPONCORR = 0, "
            sSQL &= "LI_IVACORR = 0 "
            sSQL &= " WHERE LI_DATALIQ = " & csql(DataLiq, ConvSQL.DateC)
            ExecuteSQL(sSQL)
            IMPONCORR = 0
            IVACORR = 0
        End If


        ' Rows are zeroed in place and re-added to a fresh collection, so each keeps its key
        ' fields and any amounts of the other register types. A row that later matches a total is
        ' reused with this type's fields starting from zero.
        Dim deleteRighe As Boolean = True
        If deleteRighe Then
            Dim newColl As New Collection

            For Each r As Liquidazione_Riga In Liquidazione_Righe

                If TipoRegistro = TipoRegistroIVA.Vendite Then
                    r.TOTIMPONVEN = 0
                    r.IMPONVENINTRA = 0
                    r.TOTIVAVEN = 0
                    r.IVAVENINTRA = 0
                End If
                If TipoRegistro = TipoRegistroIVA.Acquisti Then
                    r.TOTIMPONACQ = 0
                    r.IMPONACQINTRA = 0
                    r.IMPONACQEXTRA = 0
                    r.IMPONACQ_REVERSECHARGE = 0
                    r.TOTIVAACQ = 0
                    r.IVAACQINTRA = 0
                    r.ExtraCommunityPurchaseVat = 0
                    r.IVAACQ_REVERSECHARGE = 0
                End If

                If TipoRegistro = TipoRegistroIVA.Corrispettivi Then
                    r.IMPONCORR = 0
                    r.IVACORR = 0
                End If

                newColl.Add(r)

            Next

            Liquidazione_Righe = newColl

        End If

        Dim lRiga As Liquidazione_Riga


        Dim ImponibileSosp, ImpostaSosp As Double

        ImponibileSosp = 0
        ImpostaSosp = 0

        Dim totLiq As Liquidazione_Totali


        ' Each pass rebuilds Liquidazione_Righe as the kept non-matching rows plus the filled row
        ' for this total, appended last, so the next total searches the updated list.
        For Each totLiq In CollTotLiq

            Dim newColl As New Collection

            ' This new row, keyed on the total's exemption, rate and non-deductible percentage, is
            ' used only when no existing row matches.
            lRiga = New Liquidazione_Riga
            lRiga.SetDefault()
            lRiga.ESENZ = totLiq.TABESENZ
            lRiga.PERCIVA = totLiq.TABPERCIVA
            lRiga.PERCINDED = totLiq.TABPERCINDED

            For Each lRic As Liquidazione_Riga In Liquidazione_Righe
                Dim IsEqualRec As Boolean = True
                ' Exemption codes match ignoring case, and both percentages are compared as
                ' Single; all three must agree. If several rows match, lRiga ends on the last one,
                ' and the earlier matches are left out of the new collection.
                If UCase(Conv(lRic.ESENZ, VariantType.String, "")) <> UCase(Conv(totLiq.TABESENZ, VariantType.String, "")) Then IsEqualRec = False
                If Conv(lRic.PERCIVA, VariantType.Single, "") <> Conv(totLiq.TABPERCIVA, VariantType.Single, "") Then IsEqualRec = False
                If Conv(lRic.PERCINDED, VariantType.Single, "") <> Conv(totLiq.TABPERCINDED, VariantType.Single, "") Then IsEqualRec = False
                If IsEqualRec Then
                    lRiga = lRic
                Else

                    'Codice integrato il 26.03.2009 per togliere le spese di potatura che apparivano come esenti del 10%
                    If lRic.ESENZ = "*S" And lRic.PERCIVA = 0 And lRic.PERCINDED = 0 Then
                        'cosi non gestisce nulla
                    Else
                        ' Together with the empty branch above, a non-matching row with exemption
                        ' *S or *C and zero rate and non-deductible percentage is dropped from the
                        ' collection instead of being carried over.
                        If lRic.ESENZ = "*C" And lRic.PERCIVA = 0 And lRic.PERCINDED = 0 Then
                            'passa direttamente alla prossima riga
                            'tanto non ho niente da gestire
                            Continue For
                        Else
                            newColl.Add(lRic)
                        End If
                    End If
                End If

            Next

            ImponibileSosp = totLiq.TABTOTIMPONIVASOSP
            ImpostaSosp = totLiq.TABTOTIMPOSTAIVASOSP

            If TipoRegistro = TipoRegistroIVA.Vendite Then
                lRiga.TOTIMPONVEN = totLiq.TABTOTIMPON
                lRiga.IMPONVENINTRA = totLiq.TABIMPONINTRA

                'super integrazione per togliere la liquidazione dei registri iva relativi a esenzioni senza aliquota
                Dim esen As Esenzione
                Dim togliEsenz As Boolean = False
                ' An exemption code that Gea.GetEsenz finds with a zero VAT rate sets togliEsenz.
                ' This keeps the VAT amounts off the row while the taxable amounts are still
                ' recorded.
                If Conv(lRiga.ESENZ, VariantType.String, "") <> "" Then
                    esen = Gea.GetEsenz(Conv(lRiga.ESENZ, VariantType.String, ""))
                    If esen.Exist Then
                        If Conv(esen.PercIVA, VariantType.Single, "") = 0 Then
                            togliEsenz = True
                        End If
                    End If
                End If


                'Integrazione codice per togliere le esenzioni senza indetraibilitˆ (*) e aliquota associata
                If Conv(lRiga.PERCINDED, VariantType.Single, "") < 100 And Not togliEsenz Then
                    ' VAT is copied only when the non-deductible percentage is below 100 and
                    ' togliEsenz is false. For example, PERCINDED 40 copies TABTOTIMPOSTA in full,
                    ' while PERCINDED 100 leaves both VAT fields as the reset or SetDefault left
                    ' them.
                    lRiga.TOTIVAVEN = totLiq.TABTOTIMPOSTA
                    lRiga.IVAVENINTRA = totLiq.TABIMPOSTAINTRA
                End If

                ' Each amount is rounded with Arrotonda to the global euro rounding setting before
                ' it stays on the row.
                lRiga.TOTIMPONVEN = Arrotonda(lRiga.TOTIMPONVEN, Gea.GBL_ARROTONDAMENTO_EURO)
                lRiga.IMPONVENINTRA = Arrotonda(lRiga.IMPONVENINTRA, Gea.GBL_ARROTONDAMENTO_EURO)
                lRiga.TOTIVAVEN = Arrotonda(lRiga.TOTIVAVEN, Gea.GBL_ARROTONDAMENTO_EURO)
                lRiga.IVAVENINTRA = Arrotonda(lRiga.IVAVENINTRA, Gea.GBL_ARROTONDAMENTO_EURO)

            End If

            If TipoRegistro = TipoRegistroIVA.Acquisti Then
                lRiga.TOTIMPONACQ = totLiq.TABTOTIMPON
                lRiga.IMPONACQINTRA = totLiq.TABIMPONINTRA
                lRiga.IMPONACQEXTRA = totLiq.TABIMPONEXTRA
                Dim togliEsenz As Boolean = False
                Dim esen As Esenzione
                If Conv(lRiga.ESENZ, VariantType.String, "") <> "" Then
                    esen = Gea.GetEsenz(Conv(lRiga.ESENZ, VariantType.String, ""))
                    If esen.Exist Then
                        If Conv(esen.PercIVA, VariantType.Single, "") = 0 Then
                            togliEsenz = True
                        End If
                    End If
                End If
                ' The same exemption and non-deductible test as for sales decides whether the
                ' three purchase VAT amounts, domestic, intra-EU and extra-EU, are copied.
                If Conv(lRiga.PERCINDED, VariantType.Single, "") < 100 And Not togliEsenz Then
                    lRiga.TOTIVAACQ = totLiq.TABTOTIMPOSTA
                    lRiga.IVAACQINTRA = totLiq.TABIMPOSTAINTRA
                    lRiga.ExtraCommunityPurchaseVat = totLiq.TABIMPOSTAEXTRA
                End If

                ' Reverse-charge amounts are copied whatever the exemption or non-deductible
                ' percentage.
                lRiga.IMPONACQ_REVERSECHARGE = totLiq.TABIMPON_REVCHARGE
                lRiga.IVAACQ_REVERSECHARGE = totLiq.TABIMPOSTA_REVCHARGE

                ' ACCONTO takes the non-deductible VAT for any positive percentage. With PERCINDED
                ' 100 the row gets ACCONTO but no VAT amounts, with 40 it gets both, and with 0
                ' only the VAT.
                If Conv(lRiga.PERCINDED, VariantType.Single, "") > 0 Then
                    lRiga.ACCONTO = totLiq.TABIMPOINDED
                End If

                lRiga.TOTIMPONACQ = Arrotonda(lRiga.TOTIMPONACQ, Gea.GBL_ARROTONDAMENTO_EURO)
                lRiga.IMPONACQINTRA = Arrotonda(lRiga.IMPONACQINTRA, Gea.GBL_ARROTONDAMENTO_EURO)
                lRiga.IMPONACQEXTRA = Arrotonda(lRiga.IMPONACQEXTRA, Gea.GBL_ARROTONDAMENTO_EURO)
                lRiga.IMPONACQ_REVERSECHARGE = Arrotonda(lRiga.IMPONACQ_REVERSECHARGE, Gea.GBL_ARROTONDAMENTO_EURO)
                lRiga.TOTIVAACQ = Arrotonda(lRiga.TOTIVAACQ, Gea.GBL_ARROTONDAMENTO_EURO)
                lRiga.IVAACQINTRA = Arrotonda(lRiga.IVAACQINTRA, Gea.GBL_ARROTONDAMENTO_EURO)
                lRiga.ExtraCommunityPurchaseVat = Arrotonda(lRiga.ExtraCommunityPurchaseVat, Gea.GBL_ARROTONDAMENTO_EURO)
                lRiga.IVAACQ_REVERSECHARGE = Arrotonda(lRiga.IVAACQ_REVERSECHARGE, Gea.GBL_ARROTONDAMENTO_EURO)
                lRiga.ACCONTO = Arrotonda(lRiga.ACCONTO, Gea.GBL_ARROTONDAMENTO_EURO)

            End If



            If TipoRegistro = TipoRegistroIVA.Corrispettivi Then
                lRiga.IMPONCORR = totLiq.TABTOTIMPON
                ' Receipts skip the exemption lookup. VAT is taken only for rows with no exemption
                ' code and a non-deductible percentage below 100, so any exempt row keeps only its
                ' taxable amount.
                If Conv(lRiga.PERCINDED, VariantType.Single, "") < 100 And Conv(lRiga.ESENZ, VariantType.String, "") = "" Then
                    'cosi se ho una spesa che io faccio in nome e per conto del cliente questa non va in conto al mio conto di com e corr
                    'in ogni caso mi vado a mettere il totale delle spese se le ho
                    lRiga.IVACORR = totLiq.TABTOTIMPOSTA
                End If


                lRiga.IMPONCORR = Arrotonda(lRiga.IMPONCORR, Gea.GBL_ARROTONDAMENTO_EURO)
                lRiga.IVACORR = Arrotonda(lRiga.IVACORR, Gea.GBL_ARROTONDAMENTO_EURO)

            End If
            ' The filled row is appended whether it was reused or new, so every total in
            ' CollTotLiq ends with exactly one row for its key.
            newColl.Add(lRiga)

            Liquidazione_Righe = newColl

        Next

    End Sub


    ''' <summary>
    ''' Zeroes all fourteen header totals and re-sums them from every row for all three register
    ''' types, so the result also includes amounts left on the rows by earlier runs for other types.
    ''' The sums are not rounded again; they add the row values as stored.
    ''' </summary>
    Private Sub CalcolaTotaliDaDettagli()

        TOTIMPONVEN = 0
        IMPONVENINTRA = 0
        TOTIMPONACQ = 0
        IMPONACQINTRA = 0
        IMPONACQEXTRA = 0
        IMPONCORR = 0
        IMPONACQ_REVERSECHARGE = 0
        TOTIVAVEN = 0
        IVAVENINTRA = 0
        TOTIVAACQ = 0
        IVAACQINTRA = 0
        PurchaseExtraVat = 0
        IVACORR = 0
        IVAACQ_REVERSECHARGE = 0

        Dim lRic As Liquidazione_Riga

        ' A row keyed ZZ with both percentages at 99 adds nothing to the totals but stays in
        ' Liquidazione_Righe. Every other row contributes all its fields.
        For Each lRic In Liquidazione_Righe

            'IO IN QUELLA RIGA NON HO NULLA, QUINDI LA ELIMINO !!!!!!!!!!!! :-)
            If lRic.ESENZ = "ZZ" And lRic.PERCINDED = 99 And lRic.PERCIVA = 99 Then
            Else

                'Modifiche totali da pagina inserite il 18.11.2009
                TOTIMPONVEN = TOTIMPONVEN + lRic.TOTIMPONVEN
                IMPONVENINTRA = IMPONVENINTRA + lRic.IMPONVENINTRA
                TOTIMPONACQ = TOTIMPONACQ + lRic.TOTIMPONACQ
                IMPONACQINTRA = IMPONACQINTRA + lRic.IMPONACQINTRA
                IMPONACQEXTRA = IMPONACQEXTRA + lRic.IMPONACQEXTRA
                IMPONCORR = IMPONCORR + lRic.IMPONCORR
                IMPONACQ_REVERSECHARGE = IMPONACQ_REVERSECHARGE + lRic.IMPONACQ_REVERSECHARGE

                TOTIVAVEN = TOTIVAVEN + lRic.TOTIVAVEN
                IVAVENINTRA = IVAVENINTRA + lRic.IVAVENINTRA
                TOTIVAACQ = TOTIVAACQ + lRic.TOTIVAACQ
                IVAACQINTRA = IVAACQINTRA + lRic.IVAACQINTRA
                ' The row field ExtraCommunityPurchaseVat feeds the header total PurchaseExtraVat,
                ' matching the pair zeroed together in RegistraLiquidazione.
                PurchaseExtraVat = PurchaseExtraVat + lRic.ExtraCommunityPurchaseVat
                IVACORR = IVACORR + lRic.IVACORR
                IVAACQ_REVERSECHARGE = IVAACQ_REVERSECHARGE + lRic.IVAACQ_REVERSECHARGE

            End If
        Next

    End Sub


End Class
