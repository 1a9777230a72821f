' Saves a supplier invoice and everything derived from it: the document and its rows, the stored
' totals, the accounting entry, the payment schedule, the stock movement, the purchase lots and an
' attached file. Each step adds its result code to DBCLASS_ULTERR through SommaErrore, and the
' accounting and stock steps run only while that total is still zero. Salva_Start opens the save
' and Salva_Stop closes it with the accumulated code. Valorizza fills the totals and the
' Valorizza_* collections that the accounting entry is built from. The accounting step also sets
' TotIVAEsclusaDaRevCharge, which the schedule step reads afterwards.
Option Strict Off
Option Explicit On
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.Global


Partial Public Class FatturaFornitore
    Inherits Documenti

#Region ""
    ''' <summary>
    ''' Returns 0 on success, 213 when the row limit or the date check blocks the save, or otherwise
    ''' the error code accumulated by every step. A nonzero NumInp replaces W_Numero before saving.
    ''' SaveDetails controls whether the rows are written here.
    ''' </summary>
    Public Overloads Function Salva(Optional NoVerify As Boolean = True, Optional DBM As DBMaster = Nothing, Optional LabelValidate As Object = Nothing, Optional NumInp As Int64 = 0, Optional SaveDetails As Boolean = False) As Integer

        ' Without the extended licence only one row is accepted. The save stops here, before
        ' anything is written, and the page named by the global constant is opened.
        If Not IsPremiumVersion(False, False, "FattureFornitore_Salva") Then
            If FattureFornitore_Righe.Count > 1 Then
                ValidateOnError = False
                ValidateError = ""
                Me.ErroreValidazione("Funzioni Premium non Attive (max 1 riga)" + vbCrLf + vbCrLf + "Attiva Premium Pack (funzioni + servizio di assistenza) a partire da 75 Euro/Anno", "")
                ExecuteWinCmd(ClsB_Base.Global.VENDOR_SITE_SERVICES + "#ASSANN", "", False, True)
                Return 213
            End If
        End If

        REM Numero Documento = 0 Quando lo inserisco
        Dim OkMultiRiga As Boolean = False
        ''Controllo se Multiriga
        '1) Se ho piú di una riga
        If FattureFornitore_Righe.Count > 1 Then OkMultiRiga = True
        ''''''''''''ControlloMultiRiga''''''''''''''

        ''1) Se ho una riga che ha un ordine oppure un ddt
        Dim fatt_riga As FattureFornitore_Riga = New FattureFornitore_Riga()
        ' A document counts as multi-row when it has more than one row or when any row points to a
        ' delivery note (RifBol.Num) or an order (NumOrd). Only then is the document date checked
        ' against its references.
        For Each fatt_riga In FattureFornitore_Righe
            If fatt_riga.RifBol.Num > 0 Then OkMultiRiga = True '2)
            If fatt_riga.NumOrd > 0 Then OkMultiRiga = True '1)
        Next
        ''Se è MultiRiga la data del documento non può essere inferiore a quelle del rif.
        If OkMultiRiga Then If Not IsValidDateDoc(Me.Num_Es.Data) Then Return 213

        ' The number has to be set before Salva_Start and the UPDATE below, because both work on
        ' W_Numero.
        If NumInp <> 0 Then Me.W_Numero = NumInp

        ' The payment text is replaced only by a real due date later than the document date. Dates
        ' up to 1/1/2000 are treated as not set.
        If Me.DataScadenza > Me.Num_Es.Data And Me.DataScadenza > #1/1/2000# Then
            PagamConv = "Scadenza " + Conv(DataScadenza)
        End If

        ' The validation state is cleared so that messages from an earlier attempt do not carry
        ' over into this save.
        ValidateOnError = False
        ValidateError = ""
        MyBase.Salva_Start(NoVerify, DBM, LabelValidate)
        ''Salva Righe
        If SaveDetails Then
            ' SaveFattureFornitore_Righe receives the same NumInp, so the rows are written under
            ' the number just chosen.
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SaveFattureFornitore_Righe(NumInp))
        End If
        'Valorizza Totali
        Valorizza(False)

        ' Taxable amount plus exempt amounts and the VAT are kept both in the document currency
        ' and converted to euro. For a credit note every value changes sign, so an amount of 100
        ' is stored as -100.
        Dim TotValuta As Double = TotImpon + TotCodiciEsenzioni
        Dim ImponValuta As Double = TotImpos
        Dim TotEuro As Double = Gea.ConvertiValutaEuro(TotValuta, Valuta)
        Dim ImposEuro As Double = Gea.ConvertiValutaEuro(ImponValuta, Valuta)
        If Gea.IsNotaDiCredito(TipoDocumento) Then
            TotValuta = TotValuta * -1
            ImponValuta = ImponValuta * -1
            TotEuro = TotEuro * -1
            ImposEuro = ImposEuro * -1
        End If
        Dim Ss As String = ""
        ' These totals are written with their own UPDATE, after Valorizza, because they can only
        ' be known once the totals have been recomputed. The row is matched on W_Numero.
        Ss = "UPDATE " + Table + " SET TF_IMPONVAL = " + CSQL(TotValuta, ConvSQL.EURO) + ", TF_IMPOSVAL = " + CSQL(ImponValuta, ConvSQL.EURO) + ", "
        Ss = Ss + "TF_IMPONLIRE = " + CSQL(TotEuro, ConvSQL.EURO) + ", TF_IMPOSLIRE = " + CSQL(ImposEuro, ConvSQL.EURO) + ", "
        Ss = Ss + " TF_OMAGGI = " + CSQL(Omaggi, ConvSQL.EURO)
        Ss = Ss + " WHERE TF_NUMERO = " + CSQL(W_Numero, ConvSQL.SHORT)
        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ExecuteSQL(Ss, DBC_Command, , DBC_CN))
        ''''''''''
        Dim Rif_Prot As String = ""

        REM INIZIO MOVIMENTO CONTABILE
        If bMovCont And DBCLASS_ULTERR = 0 Then
            ' The entry is rebuilt into the existing record RifMovCont, so without a reference
            ' number the entry is not created and the save is marked as failed.
            If RifMovCont = 0 Then
                Me.ErroreValidazione(Traduci("Non è stato possibile generare il movimento contabile") + " (Manca Progressivo di riferimento)")
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ErrInt.DbInsertFailed)
            Else
                Try
                    ' These are running totals of the debit and credit lines. At the end they are
                    ' compared to balance the entry.
                    Dim MultiCausaliDare As String = 0
                    Dim MultiCausaliAvere As String = 0
                    Dim An As Anag = Gea.GetAnag(Me.CliForFat)
                    Dim MovCon As New MovimentoContabilita(RifMovCont, , , Me)
                    Dim NumRepr As GEA_Numero_Esterno = MovCon.NumProt
                    ' A protocol number is assigned only when the existing entry has none. When
                    ' the invoice is saved again it keeps the number it already has.
                    If NumRepr.Numero = 0 Then
                        NumRepr.Serie = ""
                        Dim TipoDoc As String = "FF"
                        Dim Fat As TipoFatture = Gea.GetTipoFat(Me.TipoDocumento)
                        ' The series is chosen in order, and each applicable rule overrides the
                        ' one before it. The default is type "FF" with no series. Next comes the
                        ' invoice type's series, then the intra- or extra-community series for
                        ' services or goods, and finally the reverse-charge series. For example,
                        ' with both an intra-community goods series and a reverse-charge series
                        ' configured, the reverse-charge one is used. A series S gives the
                        ' progressive key "H"+S.
                        If Conv(Fat.Serie) <> "" Then
                            NumRepr.Serie = Fat.Serie
                            TipoDoc = "H" + Fat.Serie
                        End If
                        '''''''Prendo numerazione del negozio in base al tipo di fattura Servizi o Beni
                        If FattServizi Then
                            If An.Ites = GEA_AnagraficaITES.IntraCom Then
                                If Conv(Gea.GBL_SERIEPROTACQINTRA_SERVIZI) <> "" Then
                                    NumRepr.Serie = Gea.GBL_SERIEPROTACQINTRA_SERVIZI
                                    TipoDoc = "H" + Gea.GBL_SERIEPROTACQINTRA_SERVIZI
                                End If
                            ElseIf An.Ites = GEA_AnagraficaITES.ExtraCom Then
                                If Conv(Gea.GBL_SERIEPROTACQEXTRA_SERVIZI) <> "" Then
                                    NumRepr.Serie = Gea.GBL_SERIEPROTACQEXTRA_SERVIZI
                                    TipoDoc = "H" + Gea.GBL_SERIEPROTACQEXTRA_SERVIZI
                                End If
                            End If
                        Else
                            If An.Ites = GEA_AnagraficaITES.IntraCom Then
                                If Conv(Gea.GBL_SERIEPROTACQINTRA_BENI) <> "" Then
                                    NumRepr.Serie = Gea.GBL_SERIEPROTACQINTRA_BENI
                                    TipoDoc = "H" + Gea.GBL_SERIEPROTACQINTRA_BENI
                                End If
                            ElseIf An.Ites = GEA_AnagraficaITES.ExtraCom Then
                                If Conv(Gea.GBL_SERIEPROTACQEXTRA_BENI) <> "" Then
                                    NumRepr.Serie = Gea.GBL_SERIEPROTACQEXTRA_BENI
                                    TipoDoc = "H" + Gea.GBL_SERIEPROTACQEXTRA_BENI
                                End If
                            End If
                        End If
                        ''''''''''''''
                        REM PRENDO IL REVERSE CHARGE Se Attivo
                        If FattReverseCharge Then
                            If Conv(Gea.GBL_SERIEPROT_REVERSE_CHARGE) <> "" Then
                                NumRepr.Serie = Gea.GBL_SERIEPROT_REVERSE_CHARGE
                                TipoDoc = "H" + Gea.GBL_SERIEPROT_REVERSE_CHARGE
                            End If
                        End If

                        ' The next number is read from and written to the progressive table
                        ' TA_PRGEST. It is keyed on TipoDoc and on the registration year, so each
                        ' series restarts its count every year.
                        NumRepr.Numero = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", TipoDoc, True, Me.DataReg.Year)
                        NumRepr.Ext = ""
                        NumRepr.Data = DataReg
                        NumRepr.Anno = DataReg.Year
                    End If
                    Me.Num_Prot = NumRepr
                    ' The two list flags are read before the old entry is deleted and then copied
                    ' onto the new one. Without this step the rebuild would reset them.
                    Dim flag_elenco_AGGIUNGI As Boolean = MovCon.Fa_AGGIUNGIINELENCO
                    Dim flag_elenco_TOGLI As Boolean = MovCon.Fa_TOGLIDAELENCO
                    MovCon.Elimina(RifMovCont, , True)
                    MovCon = New MovimentoContabilita(RifMovCont, , , Me)
                    MovCon.DataComp = Me.DataComp
                    MovCon.DataReg = Me.DataReg
                    MovCon.DataLiqIVA = Me.DataLiqIVA
                    ' When the global setting returns False, the VAT settlement date follows the
                    ' document date instead of the date the user entered.
                    If Not Gea.GetGBL_LIQIVAxDATADOC_DATAUTENTE() Then MovCon.DataLiqIVA = Me.Num_Es.Data
                    MovCon.NumDoc = Me.Num_Es
                    MovCon.NumProt = NumRepr
                    Rif_Prot = Conv(MovCon.NumProt.Numero)
                    MovCon.Descri = Me.Note.Replace(vbCrLf, " ")
                    ' The causale is chosen as follows. Invoices use VSFATT and credit notes use
                    ' VSACCREDITO. Intra-community suppliers use the self-invoice causale.
                    ' Extra-community suppliers use the self-invoice causale for services and the
                    ' customs causale for goods. Reverse charge always ends on the self-invoice
                    ' causale.
                    If Gea.IsNotaDiCredito(Me.TipoDocumento) Then
                        MovCon.Causale = Gea.GetGBL_CAUSCONT_VSACCREDITO
                        If An.Ites = GEA_AnagraficaITES.IntraCom Then MovCon.Causale = Gea.GetGBL_CAUSCONT_AUTOFATTURAFOR
                        If An.Ites = GEA_AnagraficaITES.ExtraCom Then If Me.FattServizi Then MovCon.Causale = Gea.GetGBL_CAUSCONT_AUTOFATTURAFOR Else MovCon.Causale = Gea.GetGBL_CAUSCONT_BOLLADOGANALE

                        REM PRENDO IL REVERSE CHARGE Se Attivo
                        If FattReverseCharge Then
                            MovCon.Causale = GetGBL_CAUSCONT_AUTOFATTURAFOR()
                        End If
                    Else
                        MovCon.Causale = Gea.GetGBL_CAUSCONT_VSFATT
                        If An.Ites = GEA_AnagraficaITES.IntraCom Then MovCon.Causale = Gea.GetGBL_CAUSCONT_AUTOFATTURAFOR
                        If An.Ites = GEA_AnagraficaITES.ExtraCom Then If Me.FattServizi Then MovCon.Causale = Gea.GetGBL_CAUSCONT_AUTOFATTURAFOR Else MovCon.Causale = Gea.GetGBL_CAUSCONT_BOLLADOGANALE

                        REM PRENDO IL REVERSE CHARGE Se Attivo
                        If FattReverseCharge Then
                            MovCon.Causale = GetGBL_CAUSCONT_AUTOFATTURAFOR()
                        End If
                    End If
                    MovCon.Fa_Clifor = Me.CliForFat
                    MovCon.Fa_Valuta = Me.Valuta
                    MovCon.Fa_ImpVal = Me.TotFat
                    MovCon.Fa_AGGIUNGIINELENCO = flag_elenco_AGGIUNGI
                    MovCon.Fa_TOGLIDAELENCO = flag_elenco_TOGLI
                    MovCon.Fa_IVAxCassa = Conv(Me.IVAxCassa, VariantType.Boolean)
                    MovCon.Fa_SplitPayment = Conv(Me.SplitPayment, VariantType.Boolean)

                    ' The existing lines are cleared so the entry is rebuilt from scratch on every
                    ' save.
                    ClearCollection(MovCon.MovimentiContabilita_Righe)
                    Dim RMov As New MovimentiContabilita_Riga
                    'Clifor
                    Dim Totale_Fatt As Double = Me.TotImpon + Me.TotCodiciEsenzioni + Me.TotImpos - RitAcc - RitCassaProf
                    If MovCon.Causale = Gea.GetGBL_CAUSCONT_AUTOFATTURAFOR Then
                        Totale_Fatt = Me.TotImpon + Me.TotCodiciEsenzioni - RitAcc - RitCassaProf
                    End If


                    RMov.SetDefault()
                    RMov.CodPC = An.ContoFornitore 'Conto di Default del Fornitore 23 03xxxx
                    Totale_Fatt = Gea.ConvertiValutaEuro(Totale_Fatt, Me.Valuta)
                    If Gea.IsNotaDiCredito(Me.TipoDocumento) Then Totale_Fatt = Totale_Fatt * -1
                    RMov.ImpAvere = Totale_Fatt
                    ' Each line added from here on also updates MultiCausaliDare or
                    ' MultiCausaliAvere, which the balancing step below depends on.
                    MultiCausaliAvere += RMov.ImpAvere
                    RMov.Num_Partita = Num_Partita
                    MovCon.MovimentiContabilita_Righe.Add(RMov)

                    'Controp
                    For Each Q As Documenti_Valorizza_Controp In Valorizza_Controp
                        RMov.SetDefault()
                        Dim Contro As String = Q.Controp
                        'Cambio solo tutta la contropartita del fornitore
                        If An.Sottomastro <> "01" And Conv(An.Sottomastro) <> "" Then
                            Try
                                Contro = Mid(Contro, 1, 2) + An.Sottomastro + Mid(Contro, 5)
                                Dim cConto As New Conti(Contro)
                                If Not cConto.Exist Then
                                    Contro = Q.Controp
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                        RMov.CodPC = Contro
                        RMov.Controp = An.ContoFornitore 'Conto di Default del Fornitore 23 03xxxx
                        ' The collection entries themselves are overwritten with the euro value
                        ' and the credit-note sign, not copies of them.
                        Q.Impon = Gea.ConvertiValutaEuro(Q.Impon, Me.Valuta)
                        If Gea.IsNotaDiCredito(Me.TipoDocumento) Then Q.Impon = Q.Impon * -1
                        RMov.ImpDare = Q.Impon
                        MultiCausaliDare += RMov.ImpDare
                        RMov.Num_Partita = Num_Partita
                        MovCon.MovimentiContabilita_Righe.Add(RMov)
                    Next
                    'REM IVA NON RAGGR
                    For Each Q As Documenti_Valorizza_IVA In Valorizza_IVA
                        RMov.SetDefault()
                        RMov.CodPC = Gea.GetGBL_CONTOIVAACQ() 'Iva Su Acquisti
                        RMov.Controp = An.ContoFornitore 'Conto di Default del Fornitore 23 03xxxx
                        Q.Impon = Gea.ConvertiValutaEuro(Q.Impon, Me.Valuta)
                        Q.Impos = Gea.ConvertiValutaEuro(Q.Impos, Me.Valuta)
                        If Gea.IsNotaDiCredito(Me.TipoDocumento) Then
                            Q.Impon = Q.Impon * -1
                            Q.Impos = Q.Impos * -1
                        End If
                        ' Each VAT rate becomes a debit on the purchase VAT account. The taxable
                        ' amount, VAT, rate and grouping are recorded on the line for the VAT
                        ' registers.
                        RMov.ImpDare = Q.Impos
                        RMov.Fa_PercIVA = Q.PercIVA
                        RMov.Fa_PercInded = Q.PercInded
                        RMov.Fa_Impon = Q.Impon
                        RMov.Fa_IVA = Q.Impos
                        RMov.Fa_RaggrIVA = Q.RaggrIVA

                        Dim I_Inded As Double = 0
                        ' The non-deductible share is removed from the VAT debit and posted
                        ' separately below. For example, VAT 22 at 40% non-deductible gives
                        ' I_Inded 8.8 and a VAT debit of 13.2, when rounding keeps cents.
                        If Q.PercInded > 0 Then 'Indeducibile
                            I_Inded = Arrotonda((Q.Impos * Q.PercInded) / 100, Gea.GBL_ARROTONDAMENTO_EURO)
                            RMov.ImpDare = Arrotonda(RMov.ImpDare - I_Inded, Gea.GBL_ARROTONDAMENTO_EURO)
                        End If

                        RMov.Num_Partita = Num_Partita
                        MultiCausaliDare += RMov.ImpDare
                        MovCon.MovimentiContabilita_Righe.Add(RMov)

                        Dim I_RevC As Double = 0
                        ' Under the self-invoice causale the whole VAT of this rate is also
                        ' credited. Part of it goes back to the supplier and the rest goes to
                        ' sales VAT.
                        If MovCon.Causale = Gea.GetGBL_CAUSCONT_AUTOFATTURAFOR Then 'Reverse Charge
                            I_RevC = Arrotonda(Q.Impos, Gea.GBL_ARROTONDAMENTO_EURO) 'Non Perfettamente Corretto
                        End If
                        Dim Contro_A As String = Gea.GetGBL_CONTRACQ() 'Acquisto di Beni o Servizi in ambito IVA 18 Iva Non Ammessa =4410#######
                        ' The non-deductible amount is posted to the first cost account in
                        ' Valorizza_Controp, or else to the cost account of the last row whose
                        ' product has a non-deductible VAT share. Any error while searching leaves
                        ' the earlier choice in place.
                        If I_Inded <> 0 Then
                            Try
                                Contro_A = Me.Valorizza_Controp.Item(1).Controp 'Acquisto di Beni o Servizi in ambito IVA 18
                                'Acquisti di Beni o Servizi in ambito IVA 18 Indeducibile (PerceIVA Detraibile) =4410#######
                                For Each F_R As FattureFornitore_Riga In Me.FattureFornitore_Righe
                                    If F_R.Prodotto.Iva.PercINDED > 0 Then Contro_A = F_R.Prodotto.Contropartita
                                Next
                            Catch
                                Dim WC As String = ""
                            End Try
                        End If
                        If I_Inded <> 0 Then
                            RMov.SetDefault()
                            RMov.CodPC = Contro_A
                            RMov.Controp = An.ContoFornitore 'Conto di Default del Fornitore 23 03xxxx
                            RMov.ImpDare = I_Inded
                            RMov.Num_Partita = Num_Partita
                            MultiCausaliDare += RMov.ImpDare
                            MovCon.MovimentiContabilita_Righe.Add(RMov)
                        End If
                        If I_RevC <> 0 Then
                            Dim CIVA As GEA_IVA = New GEA_IVA()
                            CIVA.PercIVA = Q.PercIVA
                            CIVA.PercINDED = Q.PercInded
                            CIVA.Esenz = Q.RaggrIVA
                            ' The part of the VAT excluded from reverse charge is credited to the
                            ' supplier and added to TotIVAEsclusaDaRevCharge, and only the rest
                            ' goes to sales VAT. For example, VAT 22 with 5 excluded gives 5 to
                            ' the supplier and 17 to sales VAT.
                            Dim CIVA_Esenz As Double = EscludiDaReverseCharge_GetValue(CIVA, "IVA")
                            If CIVA_Esenz > 0 Then
                                RMov.SetDefault()
                                RMov.CodPC = An.ContoFornitore 'Conto di Default del Fornitore 23 03xxxx
                                RMov.Controp = Gea.GetGBL_CONTOIVAACQ() 'Iva Su Acquisti
                                RMov.ImpAvere = CIVA_Esenz
                                RMov.Num_Partita = Num_Partita
                                MultiCausaliAvere += RMov.ImpAvere
                                MovCon.MovimentiContabilita_Righe.Add(RMov)

                                I_RevC = I_RevC - CIVA_Esenz
                                TotIVAEsclusaDaRevCharge += CIVA_Esenz
                            End If
                            ' The sales VAT line carries the rate fields but sets taxable and VAT
                            ' to zero, so the amount is not counted a second time in the
                            ' registers.
                            If I_RevC <> 0 Then
                                RMov.SetDefault()
                                RMov.CodPC = Gea.GetGBL_CONTOIVAVEND() 'Iva Su Vendite 
                                RMov.Controp = Gea.GetGBL_CONTOIVAACQ() 'Iva Su Acquisto
                                RMov.ImpAvere = I_RevC
                                RMov.Num_Partita = Num_Partita
                                RMov.Fa_PercIVA = Q.PercIVA
                                RMov.Fa_PercInded = Q.PercInded
                                RMov.Fa_RaggrIVA = Q.RaggrIVA
                                RMov.Fa_IVA = 0
                                RMov.Fa_Impon = 0
                                MultiCausaliAvere += RMov.ImpAvere
                                MovCon.MovimentiContabilita_Righe.Add(RMov)
                            End If
                        End If
                    Next
                    'ESENZ
                    For Each Q As Documenti_Valorizza_Esenz In Valorizza_Esenz
                        ' Exempt groupings get a debit line that records the exemption code with
                        ' its taxable amount and VAT, on the purchase VAT account.
                        RMov.SetDefault()
                        RMov.CodPC = Gea.GetGBL_CONTOIVAACQ() 'Iva Su Acquisti
                        RMov.Controp = An.ContoFornitore 'Conto di Default del Fornitore 23 03xxxx
                        Q.Impon = Gea.ConvertiValutaEuro(Q.Impon, Me.Valuta)
                        Q.Impos = Gea.ConvertiValutaEuro(Q.Impos, Me.Valuta)
                        If Gea.IsNotaDiCredito(Me.TipoDocumento) Then
                            Q.Impon = Q.Impon * -1
                            Q.Impos = Q.Impos * -1
                        End If
                        RMov.ImpDare = Q.Impos
                        MultiCausaliDare += RMov.ImpDare
                        RMov.Fa_Esenz = Q.Esenz
                        RMov.Fa_Impon = Q.Impon
                        RMov.Fa_IVA = Q.Impos
                        RMov.Num_Partita = Num_Partita
                        MovCon.MovimentiContabilita_Righe.Add(RMov)

                        ' For an intra-community supplier the same amount is credited to sales VAT
                        ' as well, so the exempt line nets to zero on VAT.
                        If An.Ites = GEA_AnagraficaITES.IntraCom Then
                            'Se è Intracom giro l'Iva su Vendite
                            RMov.SetDefault()
                            RMov.CodPC = Gea.GetGBL_CONTOIVAVEND() 'Iva Su Vendite
                            RMov.Controp = An.ContoFornitore  'Conto di Default del Fornitore 23 03xxxx
                            RMov.ImpAvere = Q.Impos
                            RMov.Num_Partita = Num_Partita
                            MultiCausaliAvere += RMov.ImpAvere
                            MovCon.MovimentiContabilita_Righe.Add(RMov)

                        End If
                    Next
                    'Se c'é Rit_Acconto
                    If RitAcc > 0 Then
                        RMov.SetDefault()
                        RMov.CodPC = Gea.GetGBL_CONTORITACCACQ() 'GBL_CONTRACQ IIR 35 04xxxx
                        Dim I_RitAcc As Double = RitAcc
                        'DA LIRE A EURO DEL CONTO MOVIMENTO
                        I_RitAcc = Gea.ConvertiValutaEuro(I_RitAcc, Me.Valuta)
                        If Gea.IsNotaDiCredito(Me.TipoDocumento) Then I_RitAcc = I_RitAcc * -1
                        RMov.ImpAvere = I_RitAcc
                        RMov.Num_Partita = Num_Partita
                        MultiCausaliAvere += RMov.ImpAvere
                        MovCon.MovimentiContabilita_Righe.Add(RMov)
                    End If
                    If RitCassaProf > 0 Then
                        RMov.SetDefault()
                        RMov.CodPC = Gea.GetGBL_CONTORITCASSAPROF_ACQ() 'GBL_CONTRACQ IIR 35 04xxxx
                        Dim I_RitCassaProf As Double = RitCassaProf
                        'DA LIRE A EURO DEL CONTO MOVIMENTO
                        I_RitCassaProf = Gea.ConvertiValutaEuro(I_RitCassaProf, Me.Valuta)
                        If Gea.IsNotaDiCredito(Me.TipoDocumento) Then I_RitCassaProf = I_RitCassaProf * -1
                        RMov.ImpAvere = I_RitCassaProf
                        RMov.Num_Partita = Num_Partita
                        MultiCausaliAvere += RMov.ImpAvere
                        MovCon.MovimentiContabilita_Righe.Add(RMov)
                    End If
                    'Se ci sono omaggi
                    If TotOmaggi > 0 Then
                        Dim I_Omaggi As Double = TotOmaggi
                        I_Omaggi = Gea.ConvertiValutaEuro(I_Omaggi, Me.Valuta)
                        If Gea.IsNotaDiCredito(Me.TipoDocumento) Then I_Omaggi = I_Omaggi * -1
                        RMov.SetDefault()
                        RMov.CodPC = Gea.GetGBL_CONTOOMAGGI() 'Sconti Ricevuti e Abbuoni Passivi 
                        RMov.ImpAvere = I_Omaggi
                        MultiCausaliAvere += RMov.ImpAvere
                        RMov.Num_Partita = Num_Partita
                        MovCon.MovimentiContabilita_Righe.Add(RMov)
                    End If

                    'ATTENZIONE scarti di arrotondamento
                    MultiCausaliDare = Arrotonda(MultiCausaliDare, Gea.GBL_ARROTONDAMENTO_EURO)
                    ' Both sides are rounded before they are compared. Any gap from conversion or
                    ' rounding goes to the exchange differences account on the short side. For
                    ' example, debit 122.00 against credit 121.99 adds a credit of 0.01.
                    MultiCausaliAvere = Arrotonda(MultiCausaliAvere, Gea.GBL_ARROTONDAMENTO_EURO)
                    If MultiCausaliDare <> MultiCausaliAvere Then
                        RMov.SetDefault()
                        RMov.CodPC = Gea.GetGBL_CONTODIFFCAMBI() 'Differenze cambi attive 
                        If CDbl(MultiCausaliDare) > CDbl(MultiCausaliAvere) Then
                            RMov.ImpAvere = MultiCausaliDare - MultiCausaliAvere
                        Else
                            RMov.ImpDare = MultiCausaliAvere - MultiCausaliDare
                        End If
                        RMov.Num_Partita = Num_Partita
                        MovCon.MovimentiContabilita_Righe.Add(RMov)
                    End If

                    ' Any exception while building or saving the entry is caught below. The save
                    ' is marked as failed but carries on with the other steps.
                    MovCon.Salva(True, , , , True)

                Catch ex As Exception
                    Me.ErroreValidazione(Traduci("Non è stato possibile generare il movimento contabile"))
                    DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ErrInt.DbInsertFailed)
                End Try
            End If
        End If
        'FINE SCRITTURA CONTABILE

        If bNonScrivereScadenze = False Then
            ' Without an accounting entry the schedule collection is emptied before it is saved.
            If bMovCont = False Then CollScadenze.Clear()
            ' VAT excluded from reverse charge is owed to the supplier, so it is added to the
            ' amount to pay and the due dates are computed again before saving them.
            If TotIVAEsclusaDaRevCharge > 0 Then
                Me.TotDaPagare = Me.TotDaPagare + TotIVAEsclusaDaRevCharge
                ValorizzaScadenze()
            End If
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SalvaScadenze(Me))
        End If


        ' The stock movement, and inside the same block the purchase lots, are written only when a
        ' movement is required and no step so far has failed.
        If bMovMag And DBCLASS_ULTERR = 0 Then  'INIZIO MOVIMENTO DI MAGAZZINO
            If RifMovMag = 0 Then
                Me.ErroreValidazione(Traduci("Non è stato possibile generare il movimento di magazzino") + " (Manca Progressivo di riferimento)")
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ErrInt.DbInsertFailed)
            Else
                Try
                    REM Vediamo se è carico e scarico
                    Dim cmag As CausaleMagazzino = Gea.GetCausaleMagazzino(Me.Causale)
                    Dim flag_scrivere_mov_magaz As Boolean = False

                    ' The movement reuses the record RifMovMag. Stock goes from the supplier, as
                    ' the source store, into the invoice's warehouse.
                    Dim MovM As New MovimentoMagazzino(RifMovMag, , , Me)
                    MovM.DataMov = Me.Num_Es.Data
                    MovM.NumDoc = Me.Num_Es
                    MovM.Causale = Me.Causale
                    'Interscambio i magazzini
                    MovM.MagazProv = Me.CliForFat                       'MAG Provenienza 23 03000002 
                    MovM.MagazDest = Me.Magaz                       'MAG Destinazione 14
                    MovM.Progetto = Me.Progetto

                    ClearCollection(MovM.MovimentiMagazzino_Righe)

                    Dim RMov As New MovimentiMagazzino_Riga
                    For Each FVR As FattureFornitore_Riga In Me.FattureFornitore_Righe
                        ' Only rows with an article code, a nonzero quantity and no NoMovMag flag
                        ' move stock. The nonzero quantity also keeps the unit cost division below
                        ' from dividing by zero.
                        If Conv(FVR.Prodotto.Art) <> "" And FVR.Prodotto.Qta.Qta <> 0 And Conv(FVR.Prodotto.NoMovMag, VariantType.Boolean) = False Then
                            flag_scrivere_mov_magaz = True
                            RMov.Art = FVR.Prodotto.Art         'ARTICOLO 10
                            RMov.Var = FVR.Prodotto.Var         'Variante articolo
                            RMov.Magaz = Me.Magaz               'MAG Arrivo 14
                            RMov.MagazCon = Me.CliForFat        'MAG destinazione 23 03000002
                            RMov.QtaScar = GEAQTA_SetQta(RMov.QtaCar, 0, "")
                            RMov.QtaCar = FVR.Prodotto.Qta      'QTAMOV 5
                            ' The unit cost is the row amount divided by its quantity, converted
                            ' to euro and rounded. For example, 50 for 4 units gives 12.5.
                            Dim CostoUnitarioValuta As Double = FVR.Prodotto.Importo / RMov.QtaCar.Qta
                            'DA LIRE A EURO DEL CONTO MOVIMENTO
                            CostoUnitarioValuta = Gea.ConvertiValutaEuro(CostoUnitarioValuta, Me.Valuta)
                            RMov.CostoUnitario = Arrotonda(CostoUnitarioValuta, Gea.GBL_ARROTONDAMENTO_EURO) 'CostoUnitario 
                            RMov.NumPP = FVR.Prodotto.NumPP     'NUMPP 6 0
                            RMov.Lotto = FVR.Prodotto.Lotto     'Lotto 
                            RMov.Matricole = FVR.Prodotto.Matr
                            RMov.Note = FVR.NoteNonConf
                            ' When the article has a conversion factor other than 1, the quantity
                            ' is converted by RapA into the unit from GetMaga_CoeffConv_UnMis1_Out
                            ' and the unit cost is divided by RapA. For example, a factor of 10
                            ' turns a cost of 12.5 into 1.25.
                            Dim RapA As Single = Gea.GetMaga_CoeffConv(Conv(RMov.Art), Conv(RMov.QtaCar.UnMis))
                            If RapA <> 1 Then
                                RMov.QtaCar = GEAQTA_Moltiplica(FVR.Prodotto.Qta, RapA)
                                RMov.CostoUnitario = Arrotonda(CostoUnitarioValuta / RapA, Gea.GBL_ARROTONDAMENTO_EURO)
                                RMov.QtaCar.UnMis = Conv(Gea.GetMaga_CoeffConv_UnMis1_Out)
                            End If
                            MovM.MovimentiMagazzino_Righe.Add(RMov)
                            ' For a causale that both loads and unloads, a matching unload row is
                            ' added with the warehouses reversed and zero cost, so the supplier
                            ' side is discharged as well.
                            If cmag.Carico And cmag.Scarico Then        'SE è causale di carico scarico lo faccio sul movimento corrispondente
                                RMov.Art = FVR.Prodotto.Art             'ARTICOLO 10
                                RMov.Var = FVR.Prodotto.Var             'Variante articolo
                                RMov.Magaz = Me.CliForFat               'MAG Arrivo 23 03000002 
                                RMov.MagazCon = Me.Magaz                'MAG destinazione  14
                                RMov.QtaScar = FVR.Prodotto.Qta         'QTAMOV 5
                                RMov.QtaCar = GEAQTA_SetQta(RMov.QtaCar, 0, "")
                                RMov.CostoUnitario = 0                  'CostoUnitario 
                                RMov.Lotto = FVR.Prodotto.Lotto         'Lotto 
                                RMov.Matricole = FVR.Prodotto.Matr
                                RMov.Note = FVR.NoteNonConf
                                If RapA <> 1 Then
                                    RMov.QtaScar = GEAQTA_Moltiplica(FVR.Prodotto.Qta, RapA)
                                    RMov.QtaScar.UnMis = Conv(Gea.GetMaga_CoeffConv_UnMis1_Out)
                                End If
                                MovM.MovimentiMagazzino_Righe.Add(RMov)
                            End If
                        End If
                    Next

                    ' When no row qualified, the earlier movement for this reference is deleted
                    ' instead of being saved empty.
                    If flag_scrivere_mov_magaz Then
                        MovM.Salva(True, , , , True)
                    Else
                        MovM.Elimina(RifMovMag, , True)
                    End If

                Catch ex As Exception
                    Me.ErroreValidazione(Traduci("Non è stato possibile generare il movimento di magazzino"))
                    DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ErrInt.DbInsertFailed)
                End Try
            End If
            'FINE SCRITTURA MAGAZZINO
            '''''''''''''' SCRIVERE LOTTO (XMLFLAG_LEG-CLIFORFAT-ITEMS-ART-LL-LL-VARIANTE) '''''''''''''''''
            Try
                ' Lots are written only when lot handling is enabled, and never for a causale that
                ' both loads and unloads.
                If GetGBL_LOTTI() Then
                    Dim flag_scrivere_lotto As Boolean = True
                    Dim cmag As CausaleMagazzino = Gea.GetCausaleMagazzino(Me.Causale)
                    If cmag.Carico And cmag.Scarico Then flag_scrivere_lotto = False
                    If flag_scrivere_lotto Then
                        For Each FVR As FattureFornitore_Riga In Me.FattureFornitore_Righe
                            ' A lot is identified by article, variant, supplier and lot code. The
                            ' end date is set only when the lot is new.
                            If Conv(FVR.Prodotto.Lotto) <> "" And Conv(FVR.Prodotto.Art) <> "" Then
                                Dim LottoKey As New LottiAcquisto_Chiave
                                LottoKey = LottoKey.GetKeyDefaultValue
                                LottoKey.CodArt = Conv(FVR.Prodotto.Art)
                                LottoKey.Var = Conv(FVR.Prodotto.Var)
                                LottoKey.CliFor = Conv(Me.CliForFat)
                                LottoKey.Lotto = Conv(FVR.Prodotto.Lotto)
                                Dim Lotto As New LottiAcquisto(LottoKey)
                                If Not Lotto.Exist Then Lotto.DataFine = FVR.DataScadenza
                                Try 'DATA DI COMPILAZIONE DEL DOCUMENTO
                                    Lotto.DataInizio = Conv(Me.DataReg, VariantType.Date)
                                Catch ex As Exception
                                End Try
                                Lotto.DataScadenza = FVR.DataScadenza
                                Lotto.Qta = FVR.Prodotto.Qta
                                Lotto.Magaz = Me.Magaz
                                If Conv(FVR.NoteNonConf) <> "" Then Lotto.Note = FVR.NoteNonConf
                                Dim Update As Boolean = True
                                ' A lot already linked to a document with a different date is not
                                ' updated. A warning is shown instead, and the user edits the lot
                                ' by hand.
                                If Lotto.RifDoc <> "" Then
                                    If Lotto.DataDoc <> Conv(Me.Num_Es.Data, VariantType.Date) Then
                                        Dim MsgLotto As String = "Il lotto " + Conv(FVR.Prodotto.Lotto) + " dell'articolo " + Conv(FVR.Prodotto.Art) + " sembra già essere presente." + vbCrLf
                                        MsgLotto += "Non è possibile gestire in automatico la stessa combinazione lotto/articolo caricandola con date e documenti diversi." + vbCrLf
                                        MsgLotto += "La scheda lotto non verrà aggiornata ma le quantità possono essere modificate manualmente direttamente sulla scheda." + vbCrLf
                                        Update = False
                                        Messaggio(MsgLotto)
                                    End If
                                End If
                                Lotto.RifDoc = Conv(Me.Num_Es.Serie) + Conv(Me.Num_Es.Numero) + Conv(Me.Num_Es.Ext)
                                Lotto.DataDoc = Conv(Me.Num_Es.Data, VariantType.Date)
                                If Update Then Lotto.Salva(True)
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                ' A lot error is reported as internal error 212 and does not change
                ' DBCLASS_ULTERR.
                Dim Msg As String = "Lotto acquisto non salvato"
                Dim Err As New Errore
                Err.ManagedInternalError(Me.NomePagina, Me.GetType().ToString, 212, Msg, Me.Error_LabelValidate)
            End Try
        End If
        'FINE SCRITTURA LOTTO
        If Conv(Rif_Prot) <> "" Then
            Ss = ""
            Ss = "UPDATE SC_SCADENZIARIO SET SC_NOTE = " + CSQL("Rif.Prot." + Conv(Rif_Prot)) 'SC_NOTEscadenziario 
            Ss = Ss + " WHERE SC_RIFFATTFORN = " + CSQL(Me.W_Numero, ConvSQL.SHORT)
            ExecuteSQL(Ss, DBC_Command, , DBC_CN)
        End If
        Try
            ' When document archiving is enabled and the supplier file exists, the file is copied
            ' into the archive under a key built from its name. It is linked to the document
            ' number and supplier and saved as not active. Errors are reported as internal error
            ' 212.
            If GetGBL_GED() Then
                If IOExist(Me.NomeFileCliFor) Then
                    Dim GED_D As New GED_Documenti(Me.GetGEDKey(IOFileProperty_Name(Me.NomeFileCliFor)), Me)
                    IOFileCopy(Me.NomeFileCliFor, GED_D.GetFileName(""), True)
                    GED_D.NumDoc = Me.Num_Es
                    GED_D.CliFor = Me.CliForFat
                    GED_D.Attivo = False
                    GED_D.Note = ""
                    GED_D.Salva(True)
                End If
            End If
        Catch ex As Exception
            Dim Msg As String = "File Cliente/Fornitore non salvato in GED"
            Dim Err As New Errore
            Err.ManagedInternalError(Me.NomePagina, Me.GetType().ToString, 212, Msg, Me.Error_LabelValidate)
        End Try
        ' Salva_Stop receives the code accumulated so far and its own result is added to it.
        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, MyBase.Salva_Stop(DBCLASS_ULTERR))
        If DBCLASS_ULTERR = 0 Then
            ' The schedule totals are refreshed only after a fully successful save.
            Set_TotaliScadenze(False, W_Numero)
        End If
        Return DBCLASS_ULTERR
    End Function
#End Region

End Class
