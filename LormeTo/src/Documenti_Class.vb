' Computes the totals of an invoice or similar document from its product rows, its header charges
' and its customer or supplier record. Each row amount goes into one of three keyed Collections:
' VAT buckets (Valorizza_IVA), exemption-code buckets (Valorizza_Esenz) and ledger-account buckets
' (Valorizza_Controp). IsEsenzioneReale decides whether an amount goes to an exemption bucket or a
' VAT bucket. The three accumulators share one pattern: take out any entry under the key, add to
' it, and put it back. ValorizzaFattura then sums the buckets into TotFat, TotDaPagare and the
' text summary sELENCOIVA, and ends with ValorizzaScadenze. Valorizzazione_FatturaInCorso stays
' True for the whole run.
Partial Public Class Documenti
    Inherits ClsB_Base.DBClass

#Region "PROPRIETà TESTATA: CLIENTE/FORNITORE FATTURA E PAGAMENTO CONVENZIONALE - IVA - SPESE"

#End Region

    '-----------------------------------
    '-----------------------------------
    '--- VALORIZZA FATTURA/DOCUMENTO ---
    '-----------------------------------
    '-----------------------------------
    'elaborate le App_VALORIZZA_IVA e APP_VALORIZZA_ESENZ della COLLECTION_VALUE 

    'OUTPUT: 

#Region "FATTURA: VALORIZZAZIONE"

    ''' <summary>
    ''' Builds every total in stages, each in its own Try: reset, read header defaults, loop over
    ''' Righe_Prodotto filling the buckets, compute withholding, add header charges, offset gifts,
    ''' then sum the buckets. No Catch rethrows; each hands the failure to ClsB_Base.Errore with a
    ''' numbered message, so later stages still run on whatever the earlier ones left. IsAttiva
    ''' gates only the withholding step; charges and totals are built either way.
    ''' </summary>
    Protected Sub ValorizzaFattura(IsAttiva As Boolean)

        ' Stays True from here to the last statement, while the totals below are only partly
        ' rebuilt.
        Me.Valorizzazione_FatturaInCorso = True

        '----------------------------------
        '--- INIT.
        '----------------------------------

        Me.TotFat = 0
        Me.TotMerce = 0
        Me.TotMerceImpon = 0
        Me.TotMerceXCalcoloRitenute = 0
        Me.TotOmaggi = 0
        Me.TotImpon = 0
        Me.TotImpos = 0
        Me.TotEsente = 0
        Me.TotCodiciEsenzioni = 0
        Me.TotCodiciEsenzioni_xBolloVirtuale = 0
        Me.TotDaPagare = 0
        Me.TotProvvAg = 0
        Me.TotProvvSub = 0

        '-------------------------------
        '--- LEGGO DATI CLIENTE/FORNIT.
        '-------------------------------
        Dim wAnag As Anag
        ' The record is kept in wAnag for the whole method: its withholding percentage, its VAT
        ' rounding option and its intra-community status are all read further down.
        wAnag = Gea.GetAnag(Me.CliForFat)
        Me.Valorizza_LeggiDatiAnag(wAnag)

        '---------------------------------------------
        '--- LEGGO LE APP_TASSO_CAMBIO_x_FATEL_CONTA...
        '---------------------------------------------
        Me.Valorizza_LeggiDatiValuta()


        Dim w_IVA_ESENZ As String = ""
        Dim w_IVA_ESENZ_DESC As String = ""
        ' The starting rate is the ordinary VAT rate from global settings. The document header may
        ' replace it below, and each row may in turn replace the header value.
        Dim w_IVA_PERC As Single = Gea.GetGBL_IVAORD
        Dim w_INDED_PERC As Single = 0


        Dim wRiga As Documenti_Riga

        '-----------------------------
        '--- LETTURA CONTROPARTITE ---
        '-----------------------------
        Dim wCONTROP As String = ""

        Try
            '------------------------------
            '--- VALORIZ. COLLECTION IVA
            '------------------------------

            ClsB_Base.Global.ClearCollection(Me.Valorizza_IVA)
            ClsB_Base.Global.ClearCollection(Me.Valorizza_Esenz)
            ClsB_Base.Global.ClearCollection(Me.Valorizza_Controp)

            '---------------------------------
            '--- LEGGO CONTROPART. CLIENTE/FORNIT.
            '---------------------------------
            If Me.W_Tipo = GEA_TipoDocumento.FatturaFornitori Then
                ' Supplier invoices default to the purchase ledger account, and every other
                ' document type to the sales one. A row's own Contropartita overrides this
                ' default.
                wCONTROP = Gea.GetGBL_CONTRACQ()
            Else
                wCONTROP = Gea.GetGBL_CONTRVEN()
            End If

            ' An empty header exemption leaves the code empty, so rows without their own code go
            ' to the VAT buckets. A zero header rate or zero non-deductible share likewise keeps
            ' the default found so far.
            If ClsB_Base.Global.Conv(Me.Iva.Esenz, VariantType.String) <> "" Then

                w_IVA_ESENZ = Me.Iva.Esenz
                w_IVA_ESENZ_DESC = Me.Iva.Esenz_Desc

            End If

            If Me.Iva.PercIVA <> 0 Then
                w_IVA_PERC = Me.Iva.PercIVA
            End If

            If Me.Iva.PercINDED <> 0 Then
                w_INDED_PERC = Me.Iva.PercINDED
            End If

        Catch ex As Exception

            Dim myError As New ClsB_Base.Errore

            myError.ManagedInternalError("", Me.GetType().ToString(), 99, "Valorizzazione Fattura fallita (1)")

        End Try

        ' Snapshot of the header-level defaults. Each row starts again from these, so an override
        ' on one row never carries into the next, and the charges booked after the loop also start
        ' from them.
        Dim wIVA_ESENZ_CT As String = w_IVA_ESENZ
        Dim wIVA_ESENZ_DESC_CT As String = w_IVA_ESENZ_DESC
        Dim w_IVA_PERC_CT As Single = w_IVA_PERC
        Dim w_IND_PERC_CT As Single = w_INDED_PERC
        Dim wCONTROP_CT As String = wCONTROP

        ' wKey records progress for the error messages. It is 1 and 10 before the loop and rises
        ' by five per row, so the first row runs from 11 to 15 and the second from 16 to 20. It is
        ' 970 to 999 after the loop. A logged number therefore points to the row and step that
        ' failed.
        Dim wKey As Integer = 0

        Try

            wKey = 1

            Me.TotOmaggi = 0
            Me.TotMerce = 0
            Me.TotMerceImpon = 0
            Me.TotMerceXCalcoloRitenute = 0
            Me.TotProvvAg = 0
            Me.TotProvvSub = 0

            wKey = 10

            For Each wRiga In Me.Righe_Prodotto

                wKey = wKey + 1

                w_IVA_ESENZ = wIVA_ESENZ_CT
                w_IVA_ESENZ_DESC = wIVA_ESENZ_DESC_CT
                w_IVA_PERC = w_IVA_PERC_CT
                w_INDED_PERC = w_IND_PERC_CT
                wCONTROP = wCONTROP_CT

                '---------------------------
                '--- VALORIZZA RIGA FATTURA
                '---------------------------

                If ClsB_Base.Global.Conv(wRiga.Iva.Esenz, VariantType.String) <> "" Then

                    w_IVA_ESENZ = wRiga.Iva.Esenz
                    w_IVA_ESENZ_DESC = wRiga.Iva.Esenz_Desc

                End If

                ' A zero rate on the row means no override, so a row cannot force 0% through
                ' PercIVA. That needs an exemption code instead.
                If wRiga.Iva.PercIVA <> 0 Then
                    w_IVA_PERC = wRiga.Iva.PercIVA
                End If

                If wRiga.Iva.PercINDED <> 0 Then
                    w_INDED_PERC = wRiga.Iva.PercINDED
                End If


                wKey = wKey + 1

                '------------------------
                '--- LEGGO CONTROPARTITA
                '------------------------
                If ClsB_Base.Global.Conv(wRiga.Contropartita, VariantType.String) <> "" Then
                    wCONTROP = wRiga.Contropartita
                End If

                Dim wRigaImp As Double
                wKey = wKey + 1
                ' The row amount is price by quantity as Gea.CalcolaImporto returns it, rounded
                ' with the currency setting. The flat extra discount ScontoAgg is then taken off:
                ' 200.00 with ScontoAgg 10 becomes 180.00. Every later total starts from this
                ' figure.
                wRigaImp = ClsB_Base.Global.Arrotonda(Gea.CalcolaImporto(wRiga.Pre, wRiga.Qta.Qta), Me.sValuta_Arrotondamento)

                '--------------------------------------
                '--- SCONTO AGG. a FORFAIT SU IMPORTO
                '--------------------------------------
                If Me.ScontoAgg > 0 Then wRigaImp = ClsB_Base.Global.Arrotonda(wRigaImp - wRigaImp * Me.ScontoAgg / 100, Me.sValuta_Arrotondamento)

                ' A non-zero TotaleIVA_Forzata replaces the computed tax for this row.
                ' Documenti_Valorizza_Iva then keeps such rows' imponibile apart from the computed
                ' ones in the same bucket.
                Dim _wRigaIva As Double = 0

                '--------------------------
                '--- FORZATURA IVA
                '--------------------------
                If wRiga.TotaleIVA_Forzata <> 0 Then
                    _wRigaIva = ClsB_Base.Global.Conv(wRiga.TotaleIVA_Forzata, VariantType.Double)
                End If

                Dim wRigaOmag As Double = 0

                ' Gift rows still count in full in TotMerce and in their VAT or exemption bucket.
                ' Their value is also gathered in TotOmaggi, which is booked after the charges as
                ' a negative ART15 exemption.
                If wRiga.Iva.Omaggio Then
                    '----------------------------------------------------------------------
                    '--- VALORIZZ. LE GBL_TOTOMAGGI PER CONG. ALLE AMMINISTRAZIONI DEL FISCO
                    '----------------------------------------------------------------------
                    wRigaOmag = wRigaImp
                    Me.TotOmaggi = Me.TotOmaggi + wRigaOmag
                End If

                If ClsB_Base.Global.Conv(w_IVA_ESENZ, VariantType.String) <> "" = True Then
                    _wRigaIva = 0
                    If wRiga.TotaleIVA_Forzata <> 0 Then
                        _wRigaIva = ClsB_Base.Global.Conv(wRiga.TotaleIVA_Forzata, VariantType.Double)
                    End If
                End If

                ' TotMerce takes every row, whether exempt, gift or withholding row.
                Me.TotMerce = Me.TotMerce + wRigaImp

                '------------------------------------------------
                '--- AGG: 27-11-2019
                '------------------------------------------------
                Select Case Mid(UCase(wRiga.Matr), 1, 5)
                    Case "RITCP", "CONCP"
                        'Riga di Ritenuta o Conguaglio Ct
                    Case Else
                        ' Rows whose Matr begins with RITCP or CONCP, in any letter case, are kept
                        ' out of the withholding base. All other rows feed
                        ' TotMerceXCalcoloRitenute.
                        Me.TotMerceXCalcoloRitenute += wRigaImp
                End Select

                '------------------------------------
                '--- VALORIZZO LE PROV. AG-SUB ECC... 
                '------------------------------------
                Me.TotProvvAg = Me.TotProvvAg + wRiga.Pre.ImpProvvAg
                ' Commission is a fixed amount from the price plus a percentage of the discounted
                ' row amount. ImpProvvAg 5 and ProvvAg 10 on a 180.00 row add 23.00. The sub-agent
                ' total follows the same rule.
                Me.TotProvvAg = Me.TotProvvAg + (wRigaImp * (wRiga.Pre.ProvvAg / 100))

                Me.TotProvvSub = Me.TotProvvSub + wRiga.Pre.ImpProvvSub
                Me.TotProvvSub = Me.TotProvvSub + (wRigaImp * (wRiga.Pre.ProvvSub / 100))

                wKey = wKey + 1

                '---------------------------------------------------------
                '--- Vedo se x questo codice di esenzione non sia già
                '--- nella COLLECTION. Se c'è già devo fare l'accumulo, 
                '--- quindi: 
                '--- 1) Cerco la entry da accumulare nella COLLECTION; 
                '--- 2) La levo; 
                '--- 3) Ci sommo l'importo attuale; 
                '--- 4) Lo risbatto in COLLECTION (SUB ...._Esenz)
                '---------------------------------------------------------
                If Me.IsEsenzioneReale(w_IVA_ESENZ) = True Then

                    Try
                        ' Exempt rows add only imponibile, with no tax computed, and TotMerceImpon
                        ' is not increased for them.
                        Me.Documenti_Valorizza_Esenz(w_IVA_ESENZ, w_IVA_ESENZ_DESC, wRigaImp, wRigaOmag)
                    Catch exAct As Exception
                        Dim myError As New ClsB_Base.Errore

                        myError.ManagedInternalError("", Me.GetType().ToString, 99, "Valorizzazione Esenzione fallita (2) - " + ClsB_Base.Global.Conv(wKey, VariantType.String))
                    End Try

                Else

                    '----------------------------------------
                    '--- CICLO SU RIGA = ESENZ. GENERICA o  
                    '--- % FISSA 
                    '----------------------------------------
                    '--- Vedo se x questa % di IVA non sia 
                    '--- già nella COLLECTION. Se c'è già 
                    '--- devo fare l'accumulo, quindi: 
                    '--- 1) Cerco la entry da accumulare nella 
                    '---    COLLECTION; 
                    '--- 2) La levo; 
                    '--- 3) Ci sommo l'importo attuale; 
                    '--- 4) Lo risbatto in COLLECTION 
                    '----------------------------------------

                    Try
                        ' Non-exempt rows go to the bucket keyed by rate, non-deductible share and
                        ' w_IVA_ESENZ. A code that is set but is not a real exemption therefore
                        ' still separates its rows into a bucket of their own. TotMerceImpon grows
                        ' only when the call returns without an exception.
                        Me.Documenti_Valorizza_Iva(w_IVA_PERC, w_INDED_PERC, wRigaImp, wRigaOmag, _wRigaIva, w_IVA_ESENZ, wAnag, wRiga.TotaleIVA_Add1Cent)
                        Me.TotMerceImpon += wRigaImp
                    Catch exAct As Exception
                        Dim myError As New ClsB_Base.Errore

                        myError.ManagedInternalError("", Me.GetType().ToString, 99, "Valorizzazione IVA fallita (2) - " + ClsB_Base.Global.Conv(wKey, VariantType.String))
                    End Try

                End If

                wKey = wKey + 1

                '------------------------------------------
                '--- VALORIZZA CONTROPARTITE
                '------------------------------------------
                '--- Vedo se x questa Contropart. non sia 
                '--- già nella COLLECTION. Se c'è già 
                '--- devo fare l'accumulo, quindi: 
                '--- 1) Cerco la entry da accumulare nella 
                '---    COLLECTION; 
                '--- 2) La levo; 
                '--- 3) Ci sommo l'importo attuale; 
                '--- 4) Lo risbatto in COLLECTION (SUB ..._Controp)
                '------------------------------------------

                Try
                    ' Every row, exempt or taxed, adds its amount to the ledger account in
                    ' wCONTROP, which is either the row's own account or the document default.
                    Me.Documenti_Valorizza_Controp(wCONTROP, wRigaImp)
                Catch exAct As Exception
                    Dim myError As New ClsB_Base.Errore

                    myError.ManagedInternalError("", Me.GetType().ToString, 99, "Valorizzazione Contropartita fallita (2) - " + ClsB_Base.Global.Conv(wKey, VariantType.String))
                End Try

            Next wRiga

            wKey = 970

            ' Only the sums are rounded here; the per-row commission percentages were added
            ' unrounded.
            Me.TotMerce = ClsB_Base.Global.Arrotonda(Me.TotMerce, Me.sValuta_Arrotondamento)

            wKey = 980

            Me.TotProvvAg = ClsB_Base.Global.Arrotonda(Me.TotProvvAg, Me.sValuta_Arrotondamento)

            wKey = 990

            Me.TotProvvSub = ClsB_Base.Global.Arrotonda(Me.TotProvvSub, Me.sValuta_Arrotondamento)

            wKey = 999

        Catch ex As Exception

            Dim myError As New ClsB_Base.Errore

            myError.ManagedInternalError("", Me.GetType().ToString(), 99, "Valorizzazione Fattura fallita (2) - " + ClsB_Base.Global.Conv(wKey, VariantType.String))

        End Try

        ' Withholding is computed only for IsAttiva documents flagged FattServizi, and only when
        ' the global percentage is non-zero. Otherwise RitAcc keeps whatever value it already had.
        If IsAttiva = True Then

            '------------------------------------------------
            '--- AL PRIMO CICLO...
            '------------------------------------------------
            '--- Inserisco "Spese TraspB-E-I-O" cumulate
            '--- alle o le singole Imposte IVA secondo
            '--- l'esenzione...
            '------------------------------------------------

            If Me.FattServizi Then

                Dim wImponib As Double = Me.GetTotXCalcoloRitenute

                If Gea.GetGBL_RITACC_PERC <> 0 Then

                    Dim wRITACC_PERC As Single = Gea.GetGBL_RITACC_PERC

                    ' A negative global percentage clears RitAcc. A non-zero percentage on the
                    ' customer or supplier record, read on the next line, still takes over.
                    If wRITACC_PERC < 0 Then
                        wRITACC_PERC = 0
                        Me.RitAcc = 0
                    End If

                    If wAnag.PERCRITACC <> 0 Then wRITACC_PERC = wAnag.PERCRITACC

                    If ClsB_Base.Global.Conv(wRITACC_PERC, VariantType.Single) <> 0 Then
                        ' Example: a base of 1000.00 at 20% gives RitAcc 200.00.
                        Me.RitAcc = ClsB_Base.Global.Arrotonda((wImponib * ClsB_Base.Global.Conv(wRITACC_PERC, VariantType.Single)) / 100, Me.sValuta_Arrotondamento)
                    End If

                End If


            End If

        End If

        Try
            ' At this point the w_ variables still hold the last row's values, so they are reset
            ' to the header defaults before the charges are classified.
            w_IVA_ESENZ = wIVA_ESENZ_CT
            w_IVA_ESENZ_DESC = wIVA_ESENZ_DESC_CT
            w_IVA_PERC = w_IVA_PERC_CT
            w_INDED_PERC = w_IND_PERC_CT

            ' L'IVA ESENZ viene suddivisa: Cod. Esenz. x Bollo Virtuale - Cod. Esenz. NO x Bollo Virtuale 
            ' Quindi la voce Spese Bolli appare già come CODICE ESENZIONE:
            If Me.SpTrasp > 0 Then
                ' Transport, packaging, assembly and collection charges and the CONAI contribution
                ' all follow one pattern. If the header code is a real exemption the amount goes
                ' to that exemption bucket; otherwise it goes to the VAT bucket with no gift
                ' amount, no forced tax and no extra cent. The amount is then added to the ledger
                ' account set in global settings for that charge. Only positive amounts are
                ' booked.
                Dim wSpTrasp As Double
                wSpTrasp = Me.SpTrasp
                If Me.IsEsenzioneReale(w_IVA_ESENZ) = True Then
                    Me.Documenti_Valorizza_Esenz(w_IVA_ESENZ, w_IVA_ESENZ_DESC, wSpTrasp, 0)

                Else
                    Me.Documenti_Valorizza_Iva(w_IVA_PERC, w_INDED_PERC, wSpTrasp, 0, 0, w_IVA_ESENZ, wAnag, False)

                End If

                '----------------------------------------
                '--- VALORIZZA CONTROPARTITE
                '----------------------------------------
                '--- Vedo se x questa Contropart. non sia
                '--- già nella COLLECTION. Se c'è già
                '--- devo fare l'accumulo, quindi:
                '--- 1) Cerco la entry da accumulare nella
                '---    COLLECTION;
                '--- 2) La levo;
                '--- 3) Ci sommo l'importo attuale;
                '--- 4) Lo risbatto in COLLECTION
                '----------------------------------------
                Me.Documenti_Valorizza_Controp(Gea.GetGBL_CONTOSPESETRASP, wSpTrasp)

            End If

            '----------------------------------
            '--- INSERISCO "Spese ImbalB-E-I-O"
            '----------------------------------
            If Me.SpImb > 0 Then
                Dim wSpImb As Double
                wSpImb = Me.SpImb

                If Me.IsEsenzioneReale(w_IVA_ESENZ) = True Then
                    Me.Documenti_Valorizza_Esenz(w_IVA_ESENZ, w_IVA_ESENZ_DESC, wSpImb, 0)

                Else
                    Me.Documenti_Valorizza_Iva(w_IVA_PERC, w_INDED_PERC, wSpImb, 0, 0, w_IVA_ESENZ, wAnag, False)

                End If

                Me.Documenti_Valorizza_Controp(Gea.GetGBL_CONTOSPESEIMB, wSpImb)
            End If

            '----------------------------------
            '--- INSERISCO "Spese MontaggioB-E-I-O"
            '----------------------------------
            If Me.SpMontaggio > 0 Then
                Dim wSpMontaggio As Double
                wSpMontaggio = Me.SpMontaggio

                If Me.IsEsenzioneReale(w_IVA_ESENZ) = True Then
                    Me.Documenti_Valorizza_Esenz(w_IVA_ESENZ, w_IVA_ESENZ_DESC, wSpMontaggio, 0)

                Else
                    Me.Documenti_Valorizza_Iva(w_IVA_PERC, w_INDED_PERC, wSpMontaggio, 0, 0, w_IVA_ESENZ, wAnag, False)

                End If

                Me.Documenti_Valorizza_Controp(Gea.GetGBL_CONTOSPESEMONTAGGIO, wSpMontaggio)

            End If

            '----------------------------------
            '--- INSERISCO "Spese IncassoB-E-I-O"
            '----------------------------------
            If Me.SpIncasso > 0 Then
                Dim wSpIncasso As Double
                wSpIncasso = Me.SpIncasso

                If Me.IsEsenzioneReale(w_IVA_ESENZ) = True Then
                    Me.Documenti_Valorizza_Esenz(w_IVA_ESENZ, w_IVA_ESENZ_DESC, wSpIncasso, 0)

                Else
                    Me.Documenti_Valorizza_Iva(w_IVA_PERC, w_INDED_PERC, wSpIncasso, 0, 0, w_IVA_ESENZ, wAnag, False)

                End If

                Me.Documenti_Valorizza_Controp(Gea.GetGBL_CONTOSPESEINCASSO, wSpIncasso)
            End If

            '------------------------------------------------
            '--- AL SECONDO CICLO...
            '------------------------------------------------
            '--- Inserisco la "Spese BolliB-E-I-O" ESENTE
            '--- ma SCORPORATA DAL TOTALE, x poterlo 
            '--- segnalare a col. separata sulla FAT. FORN.
            '------------------------------------------------
            If Me.SpBolli > 0 Then

                ' Stamp duty always goes to the ART15 exemption code, whatever the header
                ' exemption, and unlike the other charges it adds nothing to the ledger-account
                ' buckets.
                Dim wEsenz As Esenzione = Gea.GetEsenz(Gea.GetGBL_ESENZ_ART15)
                Dim w_BOLLI_ESENZ_DESC As String = wEsenz.Descrizione
                Dim wSpBolli As Double = Me.SpBolli
                Me.Documenti_Valorizza_Esenz(Gea.GetGBL_ESENZ_ART15, w_BOLLI_ESENZ_DESC, wSpBolli, 0)

            End If

            '------------------------------------------------
            '--- INSERISCO IL "CONTRIBUTO C/ACQ. CONAI" 
            '--- SE PRESENTE
            '------------------------------------------------
            If Me.ImpConai > 0 Then

                Dim wImpConai As Double
                wImpConai = Me.ImpConai

                If Me.IsEsenzioneReale(w_IVA_ESENZ) = True Then
                    Me.Documenti_Valorizza_Esenz(w_IVA_ESENZ, w_IVA_ESENZ_DESC, wImpConai, 0)
                Else
                    Me.Documenti_Valorizza_Iva(w_IVA_PERC, w_INDED_PERC, wImpConai, 0, 0, w_IVA_ESENZ, wAnag, False)
                End If

                Me.Documenti_Valorizza_Controp(Gea.GetGBL_CONTOCONTRCONAI, wImpConai)

            End If

        Catch ex As Exception

            Dim myError As New ClsB_Base.Errore

            myError.ManagedInternalError("", Me.GetType().ToString, 99, "Valorizzazione Fattura fallita (3)")

        End Try

        '---------------------------------------------------
        '--- Metto a ESENTE l'Imp.Omaggi x non farlo concor-
        '--- rere al totaleMerce. 
        '--- Se trovo Omaggi TotOmaggi <> 0 devo prevedere
        '--- una Contropart.CLI/Forn. x lo storno della
        '--- Merce... 
        '---------------------------------------------------
        '*** 1/5
        '------------------------------------------------------
        '--- ERRORE DATOIMMESSO N°0039: ???/06.12.2006
        '--- problema riconosc. Omaggio x il calcolo dell'
        '--- iva
        '------------------------------------------------------
        Try
            ' The gift value is entered as a negative amount under ART15, which cancels its
            ' imponibile from TotFat while its VAT stays. Example for a taxed gift row: 50.00 at
            ' 22% adds 50.00 to TotImpon and 11.00 to TotImpos, this step adds -50.00 to
            ' TotCodiciEsenzioni, and the invoice total rises by 11.00 only.
            If Me.TotOmaggi > 0 Then

                Dim wEsenz As Esenzione = Gea.GetEsenz(Gea.GetGBL_ESENZ_ART15)
                Dim w_OMAGGIO_ESENZ_DESC As String = wEsenz.Descrizione
                Dim _TotOmaggi As Double = Me.TotOmaggi * (-1)
                Me.Documenti_Valorizza_Esenz(Gea.GetGBL_ESENZ_ART15, w_OMAGGIO_ESENZ_DESC, _TotOmaggi, 0)
            End If

        Catch ex As Exception

            Dim myError As New ClsB_Base.Errore

            myError.ManagedInternalError("", Me.GetType().ToString(), 99, "Valorizzazione Fattura fallita (4)")

        End Try

        '----------------------------------------------------------------------
        '--------- SOMMO LE COLLECTION ----------------------------------------
        '----------------------------------------------------------------------
        '   1) Quella di val. delle Esenzioni con le %/Gen di IVA
        '      riportate sulla Riga Fattura
        '   2) Quella relativa al calcolo dell' IVA
        '----------------------------------------------------------------------
        '*** 2/5
        '----------------------------------------------------------------------
        Me.sELENCOIVA = ""

        ' sELENCOIVA is a fixed-width text summary with one line per bucket, plus extra lines
        ' where needed. Buckets are written in their Collection order. Each update removes an
        ' entry and adds it again, so a bucket appears in the position of its last update.
        Try

            Me.TotFat = 0
            Me.TotImpon = 0
            Me.TotImpos = 0
            Me.TotEsente = 0
            Me.TotCodiciEsenzioni = 0
            Me.TotCodiciEsenzioni_xBolloVirtuale = 0
            Me.TotNonImpon = 0
            Dim wEsenz As Documenti_Valorizza_IVA
            wEsenz = New Documenti_Valorizza_IVA

            For Each wEsenz In Me.Valorizza_IVA

                ' TotImpon and TotImpos sum every VAT bucket, including forced tax and any added
                ' cents.
                TotImpon = TotImpon + wEsenz.Impon
                TotImpos = TotImpos + wEsenz.Impos

                ' A rate above the ordinary rate is printed on two lines: the ordinary tax on the
                ' whole imponibile, then the remainder under R.E. with the excess percentage. With
                ' an ordinary rate of 22, a 24% bucket of 100.00 with tax 24.00 prints 22.00 on
                ' the first line and R.E.2% with 2.00 on the second.
                If wEsenz.PercIVA > Gea.GetGBL_IVAORD Then

                    Dim wImpos_Tot As Double = ClsB_Base.Global.Arrotonda((wEsenz.Impon * Gea.GetGBL_IVAORD) / 100, Me.sValuta_Arrotondamento)
                    Dim wImpos_RE As Double = ClsB_Base.Global.Arrotonda(wEsenz.Impos - wImpos_Tot, Me.sValuta_Arrotondamento)

                    Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvNSFormat(wEsenz.Impon, 2, 13) + " "
                    Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvNSFormat(Gea.GetGBL_IVAORD, 2, 5) ' PerCentuale ordinaria
                    Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvNSFormat(wImpos_Tot, 2, 13) + vbCrLf ' Imposta "Tot"

                    Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvSSFixedLength("", 13) + " "
                    Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Traduci("R.E.") & ClsB_Base.Global.Arrotonda(wEsenz.PercIVA - Gea.GetGBL_IVAORD) & "%", 10)
                    Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvNSFormat(wImpos_RE, 2, 8) + vbCrLf ' Imposta "RE"

                Else

                    Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvNSFormat(wEsenz.Impon, 2, 13) + " "
                    Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvNSFormat(wEsenz.PercIVA, 2, 5)
                    Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvNSFormat(wEsenz.Impos, 2, 13) + vbCrLf

                    ' A bucket whose grouping code is set gets a second line with that code and
                    ' the description Gea.GetEsenz returns for it.
                    If ClsB_Base.Global.Conv(wEsenz.RaggrIVA, VariantType.String) <> "" Then
                        Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvSSFixedLength("", 13) + " "

                        Dim wEsenzA As Esenzione = Gea.GetEsenz(ClsB_Base.Global.Conv(wEsenz.RaggrIVA, VariantType.String))
                        Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Conv(wEsenz.RaggrIVA, VariantType.String), 3) ' Raggr.IVA
                        Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvSSFixedLength(wEsenzA.Descrizione, 15) + vbCrLf
                    End If

                End If

            Next wEsenz


            '---------------------------------------
            '--- E QUELLA DELLE ESENZIONI ECCETERA...
            '---------------------------------------
            Dim wEsenz3 As Documenti_Valorizza_Esenz
            wEsenz3 = New Documenti_Valorizza_Esenz

            For Each wEsenz3 In Me.Valorizza_Esenz

                ' Each exemption bucket goes to TotNonImpon or to TotEsente according to the
                ' NonImpon flag of its code. It is always added to TotCodiciEsenzioni as well.
                Dim wEsenzione As Esenzione = Gea.GetEsenz(wEsenz3.Esenz)

                '---------------------------
                '--- IMP.NON IMPONIBILE
                '----------------------------
                If wEsenzione.NonImpon = True Then
                    Me.TotNonImpon = Me.TotNonImpon + wEsenz3.Impon

                    '----------------------------
                    '--- IMP.ESENTE
                    '----------------------------
                Else
                    Me.TotEsente = Me.TotEsente + wEsenz3.Impon

                End If

                '------------------------------------------------------
                '--- ERRORE DATOIMMESSO N°0426: ???/23.10.2007
                '--- gestione nuova riga dettagliata bolli
                '--- valorizziamo il tot codici esenzioni
                '------------------------------------------------------
                Me.TotCodiciEsenzioni = Me.TotCodiciEsenzioni + wEsenz3.Impon

                '-------------------------------------------------------
                '-------------------------------------------------------
                '--- VALORIZZAZIONE DEL TOTALE dei CODICI ESENZIONE senza
                '--- bollo virtuale (mi serve x calcolare il bollo
                '--- virtuale) 
                '-------------------------------------------------------
                '-------------------------------------------------------
                If wEsenzione.EsenteDaBollo = False Then
                    ' TotCodiciEsenzioni_xBolloVirtuale leaves out codes flagged EsenteDaBollo.
                    Me.TotCodiciEsenzioni_xBolloVirtuale = Me.TotCodiciEsenzioni_xBolloVirtuale + wEsenz3.Impon
                End If

                Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvNSFormat(wEsenz3.Impon, 2, 13) + " "
                Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvSSFixedLength(wEsenz3.Esenz, 3)
                Me.sELENCOIVA = Me.sELENCOIVA + ClsB_Base.Global.ConvSSFixedLength(wEsenz3.Esenz_Desc, 15) + vbCrLf
            Next wEsenz3

            '-------------------------------------------------
            '--- Mettiamo assieme para/forfait e sped. + IVA 
            '-------------------------------------------------
            Me.TotFat = Me.TotFat + Me.TotImpon + Me.TotImpos + Me.TotCodiciEsenzioni

            ' TotFat was just built from zero as imponibile plus tax plus every exemption bucket.
            ' The gift offset and the stamp duty reach it through the exemption part.
            Me.TotFat = ClsB_Base.Global.Arrotonda(Me.TotFat, Me.sValuta_Arrotondamento)

            '------------------------------------------------
            '--- Togliamo le ritenute escludendo quella del 
            '--- 4% (cpp) e spese varie + docum. saldato
            '------------------------------------------------
            Me.TotDaPagare = Me.TotFat - Me.RitAcc - Me.RitCassaProf - Me.AnticipoPagato

            '------------------------------------------------------------------------------------------------------------------------------------
            '--- 01/07/2015
            '--- Solo se impostata la variante 'Split Payment', non devo incassare l'Iva in fattura al Cliente, ma lo Stato me la pagherà
            '--- fuori fattura.
            '--- Dichiaro quindi l'imposta (Iva) NON INCASSABILE.
            '--- La Merce rimane invece scontata e incassabile!
            '------------------------------------------------------------------------------------------------------------------------------------
            If Me.SplitPayment And Me.Num_Es.Data >= New DateTime(2015, 1, 1) Then Me.TotDaPagare = Me.TotDaPagare - Me.TotImpos

            '--- GESTIONE DOCUMENTI: W_Tipo = GEA_TipoDocumento.FatturaFornitori
            If Me.W_Tipo = GEA_TipoDocumento.FatturaFornitori Then

                '--- Se la Fattura é reverse Charge l'imposta non va pagata al fornitore
                If Me.FattReverseCharge Then
                    ' Reverse charge and intra-community suppliers are checked only for supplier
                    ' invoices. In both cases the tax stays in TotFat but is removed from the
                    ' amount to pay; a reverse-charge invoice never reaches the intra-community
                    ' test.
                    Me.TotDaPagare = Me.TotDaPagare - Me.TotImpos
                Else
                    '--- *** FORNITORI INTRACOMUNITARI ***
                    If wAnag.Ites = GEA_AnagraficaITES.IntraCom Then Me.TotDaPagare = Me.TotDaPagare - Me.TotImpos
                End If
            End If

            ' Example: TotFat 1220.00 with TotImpos 220.00 and RitAcc 200.00 gives 1020.00 due. It
            ' gives 820.00 if split payment or reverse charge also removes the tax.
            Me.TotDaPagare = ClsB_Base.Global.Arrotonda(Me.TotDaPagare, Me.sValuta_Arrotondamento)

            ' Order matters here. ValorizzaScadenze reads TotDaPagare, so it runs after the last
            ' adjustment. ValorizzaCollectionValue still sees the ledger buckets before the zero
            ' ones are dropped below.
            Me.ValorizzaScadenze()
            Me.ValorizzaCollectionValue()

            '---------------------------------------------------------
            '--- SE IL TOTALE DELLA SINGOLA CONTROP. E' 0 MI TOLGO
            '--- LA RIGA X FATE ARRIVARE LE MOVIMENTAZIONI DI PRIMA 
            '--- NOTA SOLO SE VALORIZZATE (!=0)
            '---------------------------------------------------------
            Dim wValorizza_Controp As New Collection
            ClsB_Base.Global.ClearCollection(wValorizza_Controp)

            Dim wEsControp As Documenti_Valorizza_Controp

            For Each wEsControp In Me.Valorizza_Controp
                If wEsControp.Impon <> 0 Then
                    wValorizza_Controp.Add(wEsControp)
                End If
            Next wEsControp

            ' Ledger buckets that summed to exactly zero, such as an account whose rows cancel
            ' out, are dropped so only non-zero postings remain. The Collection object is
            ' replaced, not emptied.
            Me.Valorizza_Controp = wValorizza_Controp
            '---------------------------------------------------------


        Catch ex As Exception

            Dim myError As New ClsB_Base.Errore

            myError.ManagedInternalError("", Me.GetType().ToString, 99, "Valorizzazione Fattura fallita (4)")

        End Try

        ' Also reached after a logged failure, since no Catch above rethrows.
        Me.Valorizzazione_FatturaInCorso = False

    End Sub

    ''' <summary>
    ''' Vedo se Esenz è un codice di ESENZ. REALE
    ''' </summary>
    ''' <param name="Esenz"></param>
    ''' <remarks></remarks>
    Public Function IsEsenzioneReale(Esenz As String) As Boolean

        ' An empty code is never an exemption, so rows with no code at all fall to the VAT
        ' buckets.
        If ClsB_Base.Global.Conv(Esenz, VariantType.String) = "" Then Return False

        Dim w_Es As Boolean = False

        '--------------------------
        '--- CODICE ESENZ. GENERICO
        '--------------------------
        If Esenz = Gea.GBL_ESENZ_GENERICO Then w_Es = True


        '--------------------------------------------
        '--- CODICE A TASSO 0% (QUINDI NON GENERICO)
        '--------------------------------------------
        Try

            ' Besides the generic code, any code whose record has a description and a 0 rate
            ' counts as a real exemption. A code with a non-zero rate returns False, so its rows
            ' are taxed at the rate in force. A failing lookup is swallowed and leaves the
            ' generic-code result as it was.
            Dim Esen As Esenzione = Gea.GetEsenz(Esenz)

            Dim wDESCR As String = Esen.Descrizione
            Dim wPERC As Single = Esen.PercIVA

            If ClsB_Base.Global.Conv(wDESCR, VariantType.String) <> "" Then
                If ClsB_Base.Global.Conv(wPERC, VariantType.Single) = 0 Then w_Es = True

            End If
        Catch ex As Exception

        End Try

        Return w_Es

    End Function

    'Diventerà una routine di accumulo LOCALIZZATIVA

    Private Sub Documenti_Valorizza_Iva(PercIVA As Single,
                                        PercInded As Single,
                                        ImpRiga As Double,
                                        ImpOmaggi As Double,
                                        ImposRiga_Forzata As Double,
                                        RaggrIVA As String,
                                        ClsAnag As Anag,
                                        wImposRiga_Add1Cent As Boolean)

        ' Buckets are keyed on rate, non-deductible share and grouping code. An existing entry is
        ' taken out and added back at the end, because Add throws on a key that is already
        ' present.
        Dim W As Documenti_Valorizza_IVA = New Documenti_Valorizza_IVA()

        W.SetDefault()

        ' Example: rate 22, non-deductible share 0 and an empty grouping code give the key I22D0R.
        Dim wKey As String = "I" & PercIVA & "D" & PercInded & "R" & RaggrIVA

        Try
            If Me.Valorizza_IVA.Contains(wKey) Then
                W = CType(Me.Valorizza_IVA(wKey), Documenti_Valorizza_IVA)
                Me.Valorizza_IVA.Remove(wKey)
            End If

        Catch ex As Exception

        End Try


        ' Cents added by earlier flagged calls are measured before the amounts change, as stored
        ' tax minus its computed and forced parts, so they survive the rebuild below.
        Dim wCentPrec As Double = W.Impos - (W.Impos_Calcolata + W.Impos_Forzata)

        W.PercIVA = PercIVA
        W.PercInded = PercInded

        '---------------------------------
        '--- ACCUMULO PER I SINGOLI IMPORTI 
        '---------------------------------

        If ImposRiga_Forzata = 0 Then

            '--- importo calcolato
            W.Impon_Calcolata = W.Impon_Calcolata + ClsB_Base.Global.Conv(ImpRiga, VariantType.Double)

            W.Impos_Calcolata = ClsB_Base.Global.Arrotonda(W.Impon_Calcolata, Me.sValuta_Arrotondamento)

        Else

            '--- importi da forzatura
            W.Impon_Forzata = W.Impon_Forzata + ClsB_Base.Global.Conv(ImpRiga, VariantType.Double)
            ' Forced tax is summed as given and is not recomputed from the rate.
            W.Impos_Forzata = W.Impos_Forzata + ClsB_Base.Global.Conv(ImposRiga_Forzata, VariantType.Double)

        End If

        '-----------------------------------------------
        '--- CALCOLO DELL'ARROTONDAMENTO DA UTILIZZARE 
        '-----------------------------------------------
        Dim _Correr As Single = 0.0049

        ' _Correr nudges the tax upward before rounding. For example, 10.01 at 22% is 2.2022;
        ' adding 0.0049 gives 2.2071, which rounds to 2.21 at two decimals. _Correr drops to 0,
        ' giving plain rounding, when the supplier record asks for it on supplier invoices, or
        ' when the global sales option does on all other documents.
        If W_Tipo = GEA_TipoDocumento.FatturaFornitori Then
            If ClsAnag.IVAARROTMAT_F = True Then
                _Correr = 0
            End If

        Else
            If Gea.GBL_IVAVEND_ARROTONDAMENTO_MATEMATICO = True Then
                _Correr = 0
            End If

        End If

        '--------------------------
        '--- IMPOSTE
        '--------------------------
        W.Impos_Calcolata = ClsB_Base.Global.Arrotonda(((W.Impon_Calcolata * W.PercIVA) / 100) + _Correr, Me.sValuta_Arrotondamento)

        ' The tax just computed covers the bucket's whole calculated imponibile each time, so
        ' rounding happens once per bucket, not once per row.
        W.Omaggi = W.Omaggi + ImpOmaggi

        W.RaggrIVA = RaggrIVA

        W.Impon = W.Impon_Calcolata + W.Impon_Forzata
        W.Impos = W.Impos_Calcolata + W.Impos_Forzata + wCentPrec

        ' The extra cent goes onto the Impos rebuilt just above. Each flagged call into this
        ' bucket adds its cent, and a cent added by an earlier call is kept.
        If wImposRiga_Add1Cent = True Then
            W.Impos = W.Impos + 0.01
        End If

        ' Re-adding puts the bucket at the end of Valorizza_IVA.
        Me.Valorizza_IVA.Add(W, wKey)

    End Sub

    'Diventerà una routine di accumulo LOCALIZZATIVA
    Private Sub Documenti_Valorizza_Esenz(Esenz As String,
                                          Esenz_Desc As String,
                                          ImpRiga As Double,
                                          ImpOmaggi As Double)

        ' Exemption buckets are keyed on the code alone and carry no computed tax. If the lookup
        ' or the removal fails, the amounts restart from zero.
        Dim W As New Documenti_Valorizza_Esenz
        Try

            If Me.Valorizza_Esenz.Contains(Esenz) Then
                W = CType(Me.Valorizza_Esenz(Esenz), Documenti_Valorizza_Esenz)
                Me.Valorizza_Esenz.Remove(Esenz)

            End If

        Catch ex As Exception
            W.Impon = 0
            W.Impos = 0

        End Try

        W.Esenz = Esenz
        ' The latest non-empty description wins; an empty one is filled in from
        ' Gea.GetDescrizioneIVA.
        If Esenz_Desc = "" Then
            Esenz_Desc = Gea.GetDescrizioneIVA(Esenz, 0)
        End If
        W.Esenz_Desc = Esenz_Desc

        ' ImpRiga may be negative, as with the gift offset, so a bucket can end below zero.
        W.Impon = W.Impon + ImpRiga
        W.Omaggi = W.Omaggi + ImpOmaggi

        Me.Valorizza_Esenz.Add(W, Esenz)

    End Sub

    'Diventerà una routine di accumulo LOCALIZZATIVA
    Private Sub Documenti_Valorizza_Controp(Controp As String,
                                            ImpRiga As Double)

        ' Ledger buckets are keyed on the account code and hold only an amount. Buckets that total
        ' zero are removed at the end of ValorizzaFattura.
        Dim W As New Documenti_Valorizza_Controp
        Try

            If Me.Valorizza_Controp.Contains(Controp) Then
                W = CType(Me.Valorizza_Controp(Controp), Documenti_Valorizza_Controp)
                Me.Valorizza_Controp.Remove(Controp)

            End If

        Catch ex As Exception
            W.Impon = 0

        End Try

        W.Controp = Controp
        W.Impon = W.Impon + ImpRiga

        Me.Valorizza_Controp.Add(W, Controp)

    End Sub

    ''' <summary>
    ''' Expects TotDaPagare to be final. The payment text is copied from PagamConv, and both
    ''' payment-mode fields get fixed codes whatever PagamConv holds. The amount due is then passed
    ''' to CaricaCollScadenze.
    ''' </summary>
    Sub ValorizzaScadenze()

        '--------------------------------------------------------------------
        '--- CI DEVE SEMPRE ESSERE UNA SCADENZA X DOCUMENTO CONTABILE (FATT): 
        '--- NON VA MESSO IN CONTABILITà MA E' FORNITA AL CRM COME TRACCIATO 
        '--- STRUTTURATO X POTER MANDARE MAIL DI SOLLECITO DEI PAGAMENTI.
        '--------------------------------------------------------------------

        Me.sELENCOSCADENZE = Me.PagamConv

        Dim wTotDAPagare As Double = Me.TotDaPagare
        Me.ModalitaPagamento = "RD"
        Me.ModalitaPagamento_SDI = "MP05"
        Call CaricaCollScadenze(wTotDAPagare)


    End Sub

#End Region

End Class
