' Saves a customer invoice and then writes what depends on it: the header totals, the payment due
' dates, the accounting journal entry, an optional giro entry under a second movement number, and
' the warehouse unload movement. Salva first checks the license row limit and the document date,
' then calls Salva_Start and optionally saves the rows. After that, each later step runs only
' while DBCLASS_ULTERR is still zero, so the first failure skips the remaining writes. Errors are
' merged with SommaErrore and reported through ErroreValidazione. Once Salva_Start has run,
' Salva_Stop is called on both the early error exit and the normal end, and due-date totals are
' refreshed only when everything succeeded.
Imports ClsB_Base

Partial Public Class FatturaClienti
    Inherits Documenti

    ''' <summary>
    ''' Returns 0 on success and 213 when the license or date check blocks the save; otherwise it
    ''' returns the accumulated error code. NoVerify, DBM and LabelValidate go to Salva_Start. A
    ''' non-zero NumInp replaces the invoice number. SaveDetails decides whether rows are saved, and
    ''' RegCont becomes RegistraContabilita, which gates the accounting block.
    ''' </summary>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NumInp As Long = 0, Optional ByVal SaveDetails As Boolean = False, Optional ByVal SaveDetails_OnlyInsert_FromRigaFatt As Integer = 0, Optional ByVal RegCont As Boolean = True) As Integer

        ' Without the premium license only single-row invoices can be saved. A second row shows
        ' the message, runs the services command and returns 213 before anything is written.
        If Not GeaPRM.IsPremiumVersion(False, False, "FattureClienti_Salva") Then
            If FattureCliente_Righe.Count > 1 Then
                ' Validation state is reset so that the message raised next is the one reported.
                ValidateOnError = False
                ValidateError = ""
                ErroreValidazione("Funzioni Premium non Attive (max 1 riga)" & vbCrLf & vbCrLf & "Attiva Premium Pack (funzioni + servizio di assistenza) a partire da 75 Euro/Anno", "")
                ExecuteWinCmd(ClsB_Base.VENDOR_SITE_SERVICES & "#ASSANN", "", False, True)
                Return 213
            End If
        End If

        ' bCtrData decides whether the document date must pass GeaPRM.IsValidDateDoc. A single
        ' plain row with no warehouse movement, no FATTACC print module, no delivery-note
        ' reference and no order reference skips the date check.
        Dim bCtrData As Boolean = False
        Dim ValidDataDoc As Boolean = True

        If FattureCliente_Righe.Count > 1 Then bCtrData = True
        If bMovMag = True Then bCtrData = True
        If sModuloStampa = "FATTACC" Then bCtrData = True

        Dim FattCliRiga As New FattureCliente_Riga
        ' The loop variable replaces the instance created on the previous line, so that New object
        ' is never used.
        For Each FattCliRiga In FattureCliente_Righe
            ' A row linked to a delivery note (RifBol.Num > 0) or to an order (NumOrd > 0) also
            ' forces the date check.
            If FattCliRiga.RifBol.Num > 0 Then bCtrData = True
            If FattCliRiga.NumOrd > 0 Then bCtrData = True
        Next

        If bCtrData = True Then
            ValidDataDoc = GeaPRM.IsValidDateDoc(Num_Es.Data)
            ' The save stops with 213 before Salva_Start, so nothing has been written and
            ' Salva_Stop is not needed.
            If ValidDataDoc = False Then Return 213
        End If

        ' The accounting block below tests this property, not the RegCont parameter.
        RegistraContabilita = RegCont


        ' Accounting-only invoices are forced to printed status because Stampata gates the due
        ' dates, the journal entry and the warehouse movement below.
        If SoloContabilita = True Then
            Stampata = True
            StatoFattura = GEA_StatoFatturaClienti.Stampata
        End If

        ' The overridden number is used by the totals UPDATE below and by Set_TotaliScadenze at
        ' the end.
        If NumInp <> 0 Then W_Numero = NumInp

        ValidateOnError = False
        ValidateError = ""

        ' The new-invoice counter is raised only for records that do not exist yet, and it is
        ' raised before the save itself runs.
        If Exist = False Then GBL_TOTALI_NUMFAT += 1

        ' Salva_Start starts the save. From here on, its outcome and that of every later step is
        ' read through DBCLASS_ULTERR.
        Salva_Start(NoVerify, DBM, LabelValidate)

        If SaveDetails = True Then
            ' A positive starting row is passed on through SaveDetails_OnlyInsert_FromRow before
            ' the rows are saved. The result of SaveFattureCliente_Righe is merged into the
            ' running error code.
            If SaveDetails_OnlyInsert_FromRigaFatt > 0 Then SaveDetails_OnlyInsert_FromRow = SaveDetails_OnlyInsert_FromRigaFatt
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SaveFattureCliente_Righe(NumInp))
        End If

        '-----------------------------------------------------
        If DBCLASS_ULTERR > 0 Then
            ' On any error so far, Salva_Stop still receives the error code, and the method
            ' returns without writing totals, accounting or warehouse data.
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, Salva_Stop(DBCLASS_ULTERR))
            Return DBCLASS_ULTERR
        End If

        If DBCLASS_ULTERR = 0 Then

            ' Valorizza(False) runs before any total or any Valorizza_* collection is read in this
            ' method.
            Valorizza(False)


            ' AGGIORNAMENTO TOTALI NEL CASO MANCHINO (NOTA CREDITO ?)
            ' (PER RISPARMIARE SOVRASCRITTURA DATA/ORA)
            '---------------------------------------------------------------------
            Dim TotImponDiDoc As Double
            Dim TotImposDiDoc As Double

            ' The taxable base includes the exempt amounts. The *VAL columns keep
            ' document-currency values, and the *LIRE columns get the euro conversion.
            TotImponDiDoc = TotImpon + TotCodiciEsenzioni
            TotImposDiDoc = TotImpos

            Dim ImponEuroDoc As Double
            Dim ImposEuroDoc As Double

            ImponEuroDoc = ConvertiValutaEuro(TotImponDiDoc, Valuta)
            ImposEuroDoc = ConvertiValutaEuro(TotImposDiDoc, Valuta)

            Dim ImponDocVal As Double = TotImponDiDoc
            Dim ImposDocVal As Double = TotImposDiDoc
            Dim ImponDocEuro As Double = ImponEuroDoc
            Dim ImposDocEuro As Double = ImposEuroDoc


            Dim SQLcl As String
            ' Credit notes are stored with negative totals. For example, taxable 100.00 and tax
            ' 22.00 are written as -100.00 and -22.00 in both the currency and euro columns.
            If IsNotaDiCredito(TipoDocumento) = True Then
                ImponDocVal *= -1.0
                ImposDocVal *= -1.0
                ImponDocEuro *= -1.0
                ImposDocEuro *= -1.0
            End If

            ' The totals and TF_OMAGGI are written with a direct UPDATE keyed only by TF_NUMERO =
            ' W_Numero. CSQL formats each number for the SQL text.
            SQLcl = "UPDATE " & Table & " SET TF_IMPONVAL = " & CSQL(ImponDocVal, ConvSQL.Numero, False) & ", TF_IMPOSVAL = " & CSQL(ImposDocVal, ConvSQL.Numero, False) & ", "
            SQLcl = SQLcl & "TF_IMPONLIRE = " & CSQL(ImponDocEuro, ConvSQL.Numero, False) & ", TF_IMPOSLIRE = " & CSQL(ImposDocEuro, ConvSQL.Numero, False) & ", "
            SQLcl = SQLcl & "TF_OMAGGI = " & CSQL(Omaggi, ConvSQL.Numero, False)

            SQLcl = SQLcl & " WHERE TF_NUMERO = " & CSQL(W_Numero, ConvSQL.Intero, False)

            ' A failure here sets DBCLASS_ULTERR, so the due-date, journal and warehouse steps
            ' that require zero are skipped. Salva_Stop still runs at the end.
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ExecuteSQL(SQLcl, DBC_Command, "", DBC_CN, False, False, 0, -1, False, Nothing, "", True, False))

            If DBCLASS_ULTERR > 0 Then ErroreValidazione("Totali Fattura non salvati. Il database può essere danneggiato.", "")
            '---------------------------------------------------------------------
        End If

        ' REGISTRAZIONE CONTABILITA'.
        If RegistraContabilita = True Then
            ' Due dates are written only for printed invoices, when bNonScrivereScadenze is not
            ' set and no error has occurred.
            If Stampata = True And bNonScrivereScadenze = False And DBCLASS_ULTERR = 0 Then

                Dim bScrivScad As Boolean = True
                ' IMMEDIATA
                If TipoDocumento = GetGBL_TIPOFATTURA_RICEVUTAFISCALE_SEGUEFATTURA() Then CollScadenze.Clear()
                If Arrotonda(Conv(AnticipoPagato, VariantType.Double, "")) >= Arrotonda(Conv(TotFat, VariantType.Double, "")) Then CollScadenze.Clear()

                If bScrivScad = True Then
                    DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SalvaScadenze(Nothing))
                    If DBCLASS_ULTERR > 0 Then ErroreValidazione("Scadenze non salvate. Il database può essere danneggiato.", "")
                End If
            End If

            ' Both movement numbers must be non-zero even when no second movement is needed.
            ' Otherwise DbInsertFailed is added and no journal entry is written.
            If Stampata = True And bMovCont = True And DBCLASS_ULTERR = 0 Then
                If (RifMovCont = 0 Or RifMovCont2 = 0) Then
                    ErroreValidazione(Traduci("Non è stato possibile generare il movimento contabile", LINGUA, True, True, False) & " (Manca Progressivo di riferimento)", "")
                    DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ErrInt.DbInsertFailed)
                Else
                    ' Any exception while building or saving the journal entries is turned into
                    ' DbInsertFailed with a message, so execution still reaches Salva_Stop.
                    Try
                        ' Scrittura Movimento Contabilita'
                        Dim TotDare As Double = 0
                        Dim TotAvere As Double = 0

                        ' Dati Fattura
                        '-------------
                        Dim MovCont As New MovimentoContabilita(RifMovCont, False, Nothing, Me, Nothing, Nothing, Nothing)

                        Dim bScriveDescrizPC As Boolean = MovCont.Fa_AGGIUNGIINELENCO
                        Dim bScriveNumPartita As Boolean = MovCont.Fa_TOGLIDAELENCO

                        '20100218
                        MovCont.DataComp = DataComp
                        MovCont.DataReg = DataReg
                        MovCont.DataLiqIVA = DataLiqIVA
                        ' When the setting returns False, the VAT settlement date follows the
                        ' document date instead of DataLiqIVA.
                        If GetGBL_LIQIVAxDATADOC_DATAUTENTE() = False Then MovCont.DataLiqIVA = Num_Es.Data

                        MovCont.NumDoc = Num_Es
                        MovCont.NumProt = Num_Es
                        ' The customer record supplies ContoCliente and Sottomastro, which drive
                        ' the account codes of the rows below.
                        Dim Cli As Anag = GetAnag(CStr(Conv(CliForFat, VariantType.String, "")))
                        ' The cause is the invoice cause by default. Credit notes switch it to the
                        ' credit cause, and receipt or fiscal-invoice types switch it to
                        ' corrispettivi. The last matching test wins.
                        MovCont.Causale = GetGBL_CAUSCONT_NSFATT()
                        If IsNotaDiCredito(TipoDocumento) = True Then MovCont.Causale = GetGBL_CAUSCONT_NSACCREDITO()
                        If TipoDocumento = GetGBL_TIPOFATTURA_RICEVUTAFISCALE() Or TipoDocumento = GetGBL_TIPOFATTURA_FATTURAFISCALE() Then
                            MovCont.Causale = GetGBL_CAUSCONT_CORRISPETTIVI()
                        End If
                        MovCont.Fa_Clifor = CliForFat
                        MovCont.Fa_Valuta = Valuta
                        MovCont.Fa_ImpVal = TotFat
                        MovCont.Fa_AGGIUNGIINELENCO = bScriveDescrizPC
                        MovCont.Fa_TOGLIDAELENCO = bScriveNumPartita
                        MovCont.Fa_IVAxCassa = Conv(IVAxCassa, VariantType.Boolean, "")
                        MovCont.Fa_SplitPayment = Conv(SplitPayment, VariantType.Boolean, "")
                        ' Existing rows are cleared, so saving an invoice again replaces its
                        ' journal lines instead of appending to them.
                        ClearCollection(MovCont.MovimentiContabilita_Righe)

                        ' Righe PostIt
                        '-------------

                        Dim MovCont_Riga As New MovimentiContabilita_Riga

                        ' Cliente
                        Dim TotDocumento As Double
                        ' The customer debit is taxable + exempt + tax − withholding −
                        ' pension-fund withholding, converted to euro and negated for credit
                        ' notes. For example, 1000 + 0 + 220 − 200 − 0 gives 1020 in Dare. The 200
                        ' withholding is debited separately below, so Dare reaches 1220 against
                        ' Avere 1000 + 220.
                        TotDocumento = TotImpon + TotCodiciEsenzioni + TotImpos - RitAcc - RitCassaProf
                        With MovCont_Riga
                            .SetDefault()
                            .CodPC = Cli.ContoCliente

                            TotDocumento = ConvertiValutaEuro(TotDocumento, Valuta)
                            If IsNotaDiCredito(TipoDocumento) = True Then
                                TotDocumento *= -1
                            End If

                            .ImpDare = TotDocumento
                            ' SOMMA TOTALE DARE
                            TotDare += .ImpDare
                            .Num_Partita = Num_Partita
                            MovCont.MovimentiContabilita_Righe.Add(MovCont_Riga)
                        End With

                        ' Contropartite
                        For Each Controp As Documenti_Valorizza_Controp In Me.Valorizza_Controp
                            ' One Avere line is written for each revenue counterpart. When the
                            ' customer's Sottomastro is non-empty and not "01", characters 3–4 of
                            ' the code are replaced with it, so "40010005" with "03" becomes
                            ' "40030005". The original code is restored only when that account
                            ' does not exist. An exception from the lookup leaves the replaced
                            ' code in place.
                            MovCont_Riga.SetDefault()
                            Dim Contopartita As String = Controp.Controp
                            If Cli.Sottomastro <> "01" And Conv(Cli.Sottomastro, VariantType.String, "") <> "" Then
                                Try
                                    Contopartita = Mid(Contopartita, 1, 2) & Cli.Sottomastro & Mid(Contopartita, 5)
                                    Dim ContoVerifica As New Conti(Contopartita, Nothing, False, Nothing, Nothing)
                                    If ContoVerifica.Exist = False Then Contopartita = Controp.Controp
                                Catch ex As Exception
                                End Try
                            End If
                            With MovCont_Riga
                                .CodPC = Contopartita
                                .Controp = Cli.ContoCliente
                                ' The amount is converted and negated in place on the
                                ' Valorizza_Controp item, so the collection holds euro, signed
                                ' values after this step. The VAT and exemption loops below do the
                                ' same to their items.
                                Controp.Impon = ConvertiValutaEuro(Controp.Impon, Valuta)
                                If IsNotaDiCredito(TipoDocumento) = True Then
                                    Controp.Impon *= -1
                                End If
                                .ImpAvere = Controp.Impon
                                ' SOMMA TOTALE AVERE
                                TotAvere += .ImpAvere
                                .Num_Partita = Num_Partita
                                MovCont.MovimentiContabilita_Righe.Add(MovCont_Riga)
                            End With
                        Next

                        ' IVA 
                        For Each IVA As Documenti_Valorizza_IVA In Me.Valorizza_IVA
                            With MovCont_Riga
                                .SetDefault()
                                .CodPC = GetGBL_CONTOIVAVEND()
                                .Controp = Cli.ContoCliente
                                IVA.Impon = ConvertiValutaEuro(IVA.Impon, Valuta)
                                IVA.Impos = ConvertiValutaEuro(IVA.Impos, Valuta)
                                If IsNotaDiCredito(TipoDocumento) = True Then
                                    IVA.Impon *= -1
                                    IVA.Impos *= -1
                                End If
                                .ImpAvere = IVA.Impos
                                ' SOMMA TOTALE AVERE
                                TotAvere += .ImpAvere
                                .Fa_PercIVA = IVA.PercIVA
                                .Fa_PercInded = IVA.PercInded
                                .Fa_Impon = IVA.Impon
                                .Fa_IVA = IVA.Impos
                                .Fa_RaggrIVA = IVA.RaggrIVA

                                '20100205
                                Dim ImpInded As Double = 0.0
                                ' A non-deductible share is split off. For example, tax 22.00 at
                                ' PercInded 50 gives ImpInded 11.00: the VAT line keeps 11.00, and
                                ' an extra Avere line of 11.00 goes to a revenue account. TotAvere
                                ' was already raised by the full 22.00, which matches the two
                                ' lines together.
                                If IVA.PercInded > 0 Then
                                    ImpInded = Arrotonda((IVA.Impos * IVA.PercInded) / 100, GBL_ARROTONDAMENTO_EURO, False)
                                    .ImpAvere = Arrotonda(.ImpAvere - ImpInded, GBL_ARROTONDAMENTO_EURO, False)
                                End If

                                .Num_Partita = Num_Partita
                                MovCont.MovimentiContabilita_Righe.Add(MovCont_Riga)

                                If ImpInded <> 0 Then
                                    ' The account for the non-deductible line starts as
                                    ' GetGBL_CONTRVEN. It is then replaced by the first
                                    ' counterpart, and finally by the product counterpart of the
                                    ' last invoice row whose VAT has PercINDED > 0. An exception
                                    ' leaves whichever value was reached.
                                    Dim NewCont As String = GetGBL_CONTRVEN()

                                    Try
                                        NewCont = CStr(Valorizza_Controp(1).Controp)
                                        For Each FattRigaInded As FattureCliente_Riga In FattureCliente_Righe
                                            If FattRigaInded.Prodotto.Iva.PercINDED > 0 Then NewCont = FattRigaInded.Prodotto.Contropartita
                                        Next
                                    Catch ex As Exception
                                        Dim strError As String = ""
                                    End Try

                                    With MovCont_Riga
                                        .SetDefault()
                                        .CodPC = NewCont
                                        .Controp = Cli.ContoCliente
                                        .ImpAvere = ImpInded
                                        .Num_Partita = Num_Partita
                                        TotDare += .ImpDare
                                        MovCont.MovimentiContabilita_Righe.Add(MovCont_Riga)
                                    End With
                                End If
                            End With
                        Next

                        ' ESENZIONI
                        For Each Esenz As Documenti_Valorizza_Esenz In Me.Valorizza_Esenz
                            With MovCont_Riga
                                .SetDefault()
                                .CodPC = GetGBL_CONTOIVAVEND()
                                .Controp = Cli.ContoCliente
                                Esenz.Impon = ConvertiValutaEuro(Esenz.Impon, Valuta)
                                Esenz.Impos = ConvertiValutaEuro(Esenz.Impos, Valuta)
                                If IsNotaDiCredito(TipoDocumento) = True Then
                                    Esenz.Impon *= -1
                                    Esenz.Impos *= -1
                                End If
                                .ImpAvere = Esenz.Impos
                                ' SOMMA TOTALE AVERE
                                TotAvere += .ImpAvere
                                .Fa_Esenz = Esenz.Esenz
                                .Fa_Impon = Esenz.Impon
                                .Fa_IVA = Esenz.Impos
                                .Num_Partita = Num_Partita
                                MovCont.MovimentiContabilita_Righe.Add(MovCont_Riga)
                            End With
                        Next

                        ' Se c'e' ritenuta d'acconto.
                        If RitAcc > 0 Then
                            With MovCont_Riga
                                .SetDefault()
                                .CodPC = GetGBL_CONTORITACCVEND()
                                Dim RitAccDoc As Double = RitAcc
                                RitAccDoc = ConvertiValutaEuro(RitAccDoc, Valuta)
                                If IsNotaDiCredito(TipoDocumento) = True Then RitAccDoc *= -1
                                .ImpDare = RitAccDoc
                                ' SOMMA TOTALE DARE
                                TotDare += .ImpDare
                                .Num_Partita = Num_Partita
                                MovCont.MovimentiContabilita_Righe.Add(MovCont_Riga)
                            End With
                        End If

                        ' Se c'e' ritenuta accantonata Cassa Previdenza.
                        If RitCassaProf > 0 Then
                            With MovCont_Riga
                                .SetDefault()
                                .CodPC = GetGBL_CONTORITCASSAPROF_VEND()
                                Dim RitCP As Double = RitCassaProf
                                RitCP = ConvertiValutaEuro(RitCP, Valuta)
                                If IsNotaDiCredito(TipoDocumento) = True Then RitCP *= -1
                                .ImpDare = RitCP
                                ' SOMMA TOTALE DARE
                                TotDare += .ImpDare
                                .Num_Partita = Num_Partita
                                MovCont.MovimentiContabilita_Righe.Add(MovCont_Riga)
                            End With
                        End If

                        ' Se ci sono omaggi.

                        If TotOmaggi > 0 Then
                            Dim TotOmaggi_DiDoc As Double = TotOmaggi
                            TotOmaggi_DiDoc = ConvertiValutaEuro(TotOmaggi_DiDoc, Valuta)

                            If IsNotaDiCredito(TipoDocumento) = True Then TotOmaggi_DiDoc *= -1

                            With MovCont_Riga
                                .SetDefault()
                                .CodPC = GetGBL_CONTOOMAGGI()
                                .ImpDare = TotOmaggi_DiDoc
                                ' SOMMA TOTALE DARE
                                TotDare += .ImpDare
                                .Num_Partita = Num_Partita
                                MovCont.MovimentiContabilita_Righe.Add(MovCont_Riga)
                            End With
                        End If

                        ' Se totali dare e avere sono diversi aggiungi riga di differenza cambi.
                        If TotDare <> TotAvere Then
                            With MovCont_Riga
                                .SetDefault()
                                .CodPC = GetGBL_CONTODIFFCAMBI()
                                If TotDare > TotAvere Then
                                    .ImpAvere = (TotDare - TotAvere)
                                Else
                                    .ImpDare = (TotAvere - TotDare)
                                End If
                                .Num_Partita = Num_Partita
                                MovCont.MovimentiContabilita_Righe.Add(MovCont_Riga)
                            End With
                        End If

                        ' Salvataggio Movimento Contabilita'.
                        MovCont.Salva(True, Nothing, Nothing, 0, True)
                        Dim bMovCont2 As Boolean = False

                        '20100623
                        '--------------------------------------------------------------
                        ' Caso aziende con IVA PER CASSA soggette a SPLIT PAYMENT.
                        If SplitPayment And Num_Es.Data >= #1/1/2015# Then
                            Dim MovCont2 As New MovimentoContabilita(RifMovCont2, True, Nothing, Me, Nothing, Nothing, Nothing)

                            '20100218
                            MovCont2.DataComp = DataComp
                            MovCont2.DataReg = DataReg

                            MovCont2.NumDoc = Num_Es
                            MovCont2.NumProt = Num_Es
                            MovCont2.Causale = GetGBL_CAUSCONT_GIROCONTO()
                            ClearCollection(MovCont2.MovimentiContabilita_Righe)

                            ' Righe PostIt
                            Dim MovCont_Riga2 As New MovimentiContabilita_Riga

                            ' Valore dell'IVA

                            Dim ValIVA As Double = TotImpos

                            ValIVA = ConvertiValutaEuro(ValIVA, Valuta)
                            ValIVA = Arrotonda(ValIVA, GBL_ARROTONDAMENTO_EURO, False)

                            If IsNotaDiCredito(TipoDocumento) = True Then ValIVA *= -1

                            With MovCont_Riga2
                                .SetDefault()
                                .CodPC = Cli.ContoCliente
                                .Controp = GetGBL_CONTOIVAVEND()
                                .ImpAvere = ValIVA
                                .Num_Partita = Num_Partita
                                MovCont2.MovimentiContabilita_Righe.Add(MovCont_Riga2)
                            End With

                            With MovCont_Riga2
                                .SetDefault()
                                .CodPC = GetGBL_CONTOIVAVEND()
                                .Controp = Cli.ContoCliente
                                .ImpDare = ValIVA
                                .Num_Partita = Num_Partita
                                MovCont2.MovimentiContabilita_Righe.Add(MovCont_Riga2)
                            End With

                            MovCont2.Salva(True, Nothing, Nothing, 0, True)
                            bMovCont2 = True
                        End If

                        '-------------------------------------------------------
                        If GetGBL_OPZIONEEFFETTI() = 1 Then

                            Dim PagX As Pagamento = GetPagam(Pagam)
                            If PagX.Modalita = "RB" Then
                                ' This reuses RifMovCont2, the same reference as the split-payment
                                ' movement. When both apply, its entries are added to that movement.
                                Dim MovCont2 As New MovimentoContabilita(RifMovCont2, True, Nothing, Me, Nothing, Nothing, Nothing)

                                '20100218
                                MovCont2.DataComp = DataComp
                                MovCont2.DataReg = DataReg

                                MovCont2.NumDoc = Num_Es
                                MovCont2.NumProt = Num_Es
                                MovCont2.Causale = GetGBL_CAUSCONT_RIBA()
                                If bMovCont2 = False Then ClearCollection(MovCont2.MovimentiContabilita_Righe)

                                ' Righe PostIt
                                Dim MovCont_Riga2 As New MovimentiContabilita_Riga

                                ' Cliente

                                If CollScadenze Is Nothing = False Then
                                    For Each Scad As Scadenze In CollScadenze

                                        ' ABBIAMO DATO IN PAGAMENTO UN EFFETTO
                                        Dim ImpRata As Double = CDbl(Conv(Scad.ImpRata, VariantType.Double, ""))

                                        ImpRata = ConvertiValutaEuro(ImpRata, Valuta)
                                        If IsNotaDiCredito(TipoDocumento) = True Then ImpRata *= -1

                                        With MovCont_Riga2
                                            .SetDefault()
                                            .CodPC = GetGBL_CONTOEFFETTIDAPRES()   ' EFFETTI DA PAGARE
                                            .Controp = Cli.ContoCliente
                                            .ImpDare = CDbl(Conv(ImpRata, VariantType.Double, ""))
                                            .Num_Partita = Num_Partita
                                            MovCont2.MovimentiContabilita_Righe.Add(MovCont_Riga2)
                                        End With

                                        With MovCont_Riga2
                                            .SetDefault()
                                            .CodPC = Cli.ContoCliente
                                            .Controp = GetGBL_CONTOEFFETTIDAPRES() ' EFFETTI DA PAGARE
                                            .ImpAvere = CDbl(Conv(ImpRata, VariantType.Double, ""))
                                            .Num_Partita = Num_Partita
                                            MovCont2.MovimentiContabilita_Righe.Add(MovCont_Riga2)
                                        End With
                                    Next
                                Else
                                    ' TROVARE IMPORTO, TROVARE CLIENTE.

                                    Dim TotDocRiba As Double
                                    TotDocRiba = TotImpon + TotCodiciEsenzioni + TotImpos - RitAcc - RitCassaProf

                                    TotDocRiba = ConvertiValutaEuro(TotDocRiba, Valuta)
                                    If IsNotaDiCredito(TipoDocumento) = True Then TotDocRiba *= -1

                                    With MovCont_Riga2
                                        .SetDefault()
                                        .CodPC = GetGBL_CONTOEFFETTIDAPRES()
                                        .Controp = Cli.ContoCliente
                                        .ImpDare = TotDocRiba
                                        .Num_Partita = Num_Partita
                                        MovCont2.MovimentiContabilita_Righe.Add(MovCont_Riga2)
                                    End With

                                    With MovCont_Riga2
                                        .SetDefault()
                                        .CodPC = Cli.ContoCliente
                                        .Controp = GetGBL_CONTOEFFETTIDAPRES()
                                        .ImpAvere = TotDocRiba
                                        .Num_Partita = Num_Partita
                                        MovCont2.MovimentiContabilita_Righe.Add(MovCont_Riga2)
                                    End With
                                End If
                                ' bMovCont2 records that a second movement was saved, so the
                                ' cleanup below leaves it in place.
                                MovCont2.Salva(True, Nothing, Nothing, 0, True)
                                bMovCont2 = True
                            End If
                        End If

                        ' When neither the split-payment nor the RiBa movement was written, any
                        ' movement already stored under RifMovCont2 is deleted. An invoice saved
                        ' again without those conditions therefore loses its old giro.
                        If bMovCont2 = False Then
                            Dim CheckMovCont2 As New MovimentoContabilita(RifMovCont2, False, Nothing, Me, Nothing, Nothing, Nothing)
                            If CheckMovCont2.Exist = True Then CheckMovCont2.Elimina(RifMovCont2, False, True, Nothing, True)
                        End If

                    Catch ex As Exception
                        ErroreValidazione(Traduci("Non è stato possibile generare il movimento contabile", LINGUA, True, True, False), "")
                        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ErrInt.DbInsertFailed)
                    End Try
                End If
            End If


            '-------------------------------------------------------
            ' MOVIMENTI DI MAGAZZINO, IN SCARICO.
            '-------------------------------------------------------
            If Stampata = True And bMovMag = True And DBCLASS_ULTERR = 0 Then
                If RifMovMag = 0 Then
                    ErroreValidazione(Traduci("Non è stato possibile generare il movimento di magazzino", LINGUA, True, True, False) & " (Manca Progressivo di riferimento)", "")
                    DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ErrInt.DbInsertFailed)
                Else
                    Try
                        Dim bAlmenUnRigoDaSalvare As Boolean = False

                        ' Dati Fattura
                        '-------------
                        Dim MovMag As New MovimentoMagazzino(RifMovMag, True, Nothing, Me, Nothing, Nothing)
                        MovMag.DataMov = Num_Es.Data
                        MovMag.NumDoc = Num_Es
                        MovMag.Causale = GetGBL_CAUSALI_VENDITA()
                        MovMag.MagazProv = Magaz
                        MovMag.MagazDest = CliForFat
                        MovMag.Progetto = Progetto
                        ClearCollection(MovMag.MovimentiMagazzino_Righe)

                        ' Righe PostIt
                        Dim FattRiga As New FattureCliente_Riga
                        Dim MovMag_Riga As New MovimentiMagazzino_Riga
                        For Each FattRiga In FattureCliente_Righe
                            ' A row produces an unload line only when it has an article code, a
                            ' non-zero quantity and NoMovMag not set. Its quantity goes into
                            ' QtaScar with QtaCar set to zero, and lot, serials and notes are
                            ' copied.
                            If Conv(FattRiga.Prodotto.Art, VariantType.String, "") <> "" And FattRiga.Prodotto.Qta.Qta <> 0 And Conv(FattRiga.Prodotto.NoMovMag, VariantType.Boolean, "") = False Then
                                bAlmenUnRigoDaSalvare = True
                                MovMag_Riga.Art = FattRiga.Prodotto.Art
                                MovMag_Riga.Var = FattRiga.Prodotto.Var
                                MovMag_Riga.Magaz = Magaz
                                MovMag_Riga.MagazCon = CliForFat

                                MovMag_Riga.QtaCar = GEAQTA_SetQta(MovMag_Riga.QtaCar, 0, "")
                                MovMag_Riga.QtaScar = FattRiga.Prodotto.Qta

                                MovMag_Riga.NumPP = FattRiga.Prodotto.NumPP
                                MovMag_Riga.Lotto = FattRiga.Prodotto.Lotto
                                MovMag_Riga.Matricole = FattRiga.Prodotto.Matr
                                MovMag_Riga.Note = FattRiga.Prodotto.Note

                                MovMag.MovimentiMagazzino_Righe.Add(MovMag_Riga)
                            End If
                        Next

                        '---------------------------

                        If bAlmenUnRigoDaSalvare = True Then
                            MovMag.Salva(True, Nothing, Nothing, 0, True)
                        Else
                            MovMag.Elimina(RifMovMag, Nothing, True, Nothing)
                        End If

                    Catch ex As Exception
                        ' Any exception in the warehouse step becomes DbInsertFailed with a
                        ' message, so execution still reaches Salva_Stop.
                        ErroreValidazione(Traduci("Non è stato possibile generare il movimento di magazzino", LINGUA, True, True, False), "")
                        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, ErrInt.DbInsertFailed)
                    End Try
                End If
            End If
        End If

        ' Salva_Stop receives the accumulated error code, and its own result is merged into it.
        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, Salva_Stop(DBCLASS_ULTERR))

        '07/09/2009
        If DBCLASS_ULTERR = 0 Then Set_TotaliScadenze(True, W_Numero)

        ' The result is 0 only if every step above succeeded; otherwise it is the merged error
        ' code.
        Return DBCLASS_ULTERR

    End Function


End Class
