#If VBC_VER = Nothing Then
Imports System.Data.Odbc
#End If

Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct


Partial Public Class Scadenzario
    Inherits ClsB_Base.DBClass









    '---------------------------------------------------------------------------------------------------
    '-- PUNTO DI INGRESSO SALVA
    '-- LA Chiave è il numero progressivo all'interno dell'anno
    '--
    '--  ECCO SET E GET PER GESTIRE LA CHIAVE (COLLEGAMENTI ALLE TABELLE..)
    '---------------------------------------------------------------------------------------------------
    '--- end VALIDAZIONE

    Protected Overrides Function Salva_SettaProprietaClasse() As Integer

        ' The " #D#" marker sets RifMovCont to -1. That value stops entry generation here and
        ' makes Elimina_Esegui skip the delete.
        If InStr(Me.DescriPagam, " #D#") > 0 Then
            '--- DOCUMENTO DESCRITTIVO - INSERIRE SEMPRE NON LEGARE AI MOVIMENTI 
            Me.RifMovCont = -1
        End If

        '-- se l'importo è zero (per i clienti in omaggio)
        '-- quando non c'è altro importo a Credito allora è Chiusa
        '-- sempre il caso dei clienti in omaggio
        If Me.Importo > 0 Then
            '-- esposiz
            If Me.ImportoPagato >= Me.Importo Then
                ' For positive amounts the instalment closes once the paid amount reaches the
                ' amount due. IsChiusa is never reset to False here.
                Me.IsChiusa = True
            End If
        Else
            '-- negativo
            If Me.ImportoPagato <= Me.Importo Then
                ' Zero and negative amounts close when the paid amount is at or below the amount
                ' due, so a zero instalment with nothing paid closes at once.
                Me.IsChiusa = True
            End If
        End If


        '--- se è IVA per Cassa deve avere i 5 parametri 
        '--- In prima registrazione li deve settare in automatico
        If (Me.IVAxCassa Or SplitPayment) Then
            ' An existing note is kept. Only an empty one gets a single line
            ' "taxable;tax;GBL_IVAORD;0;;", and Salva_ValidaClasse sums its first two columns.
            If Conv(Me.IVAxCassa_Note, VariantType.String, "") = "" Then
                Dim GBL_IVAORD As String
                GBL_IVAORD = Gea.GetGBL_IVAORD()

                Dim s As String = ""
                s = s + Conv(Me.IVAxCassa_Imponibile, VariantType.String, "") + ";"
                s = s + Conv(Me.IVAxCassa_Imposta, VariantType.String, "") + ";"
                s = s + Conv(GBL_IVAORD, VariantType.String, "") + ";"
                s = s + Conv(0, VariantType.String, "") + ";"
                s = s + Conv("", VariantType.String, "") + ";"
                Me.IVAxCassa_Note = s
            End If
        End If

        '-- NOTA SE ANCORA VUOTO PRENDE IL CONTO CORRENTE DEFAULT
        If BANCAAPP.IBAN = "" Then
            ' An empty IBAN is filled through GetIban_FromAbiCabCC.
            BANCAAPP.GetIban_FromAbiCabCC()
        End If

        ' The operator and timestamp are refreshed on every save.
        Operatore = GetSiglaOperatore()
        DataUltMod = Now

        '-----------------------------------------------------------------
        '-- Genera il movimento contabile se non è pagato 
        '-- se ancora manca l'RifMovCont lo inserisce
        Dim GeneraMov As Boolean = True
        Dim Cancella As Boolean = False

        '-- il numero di partita è interno alla scadenza
        Dim KEYDOC As GEA_Numero_Esterno = New GEA_Numero_Esterno
        KEYDOC.Serie = Me._Chiave.TipoDoc
        KEYDOC.Numero = Me._Chiave.NumDoc
        KEYDOC.Data = Me._Chiave.DataDoc

        '-- non c'è importo di pagamento -- non genera mov
        If ImportoPagato = 0 Then
            ' With nothing paid and no linked entry, there is nothing to post.
            If Me.RifMovCont = 0 Then
                GeneraMov = False
            End If
        End If

        '-- documento descrittivo non genera il movimento
        If Me.RifMovCont = -1 Then
            GeneraMov = False
        End If

        If Me._Chiave.Tipo = GEA_TipoScadenze.Attive Then
            ' With the effects option set to 1, Attive instalments in modes RB, TR or RI get no
            ' entry.
            If Gea.GetGBL_OPZIONEEFFETTI = 1 Then
                '-- se attive non crea il movimento senza accredito
                If Me.Modalita = "RB" Or Me.Modalita = "TR" Or Me.Modalita = "RI" Then
                    GeneraMov = False
                End If
            End If
        End If


        If GeneraMov Then
            '--- Generazione SCRITTURA CONTABILE x il pagamento 
            '-- se non c'è riferimento lo crea
            If Me.RifMovCont = 0 Then
                ' A new entry number is reserved from TA_PRGEST "MC" only when none is linked yet.
                ' Later saves reuse it.
                Me.RifMovCont = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MC")
            End If

            If Me.RifMovCont = 0 Then
                ' A zero result is recorded as error 212 on DBCLASS_ULTERR through SommaErrore.
                Me.ErroreValidazione(Traduci("Non è stato possibile generare il movimento contabile") & " (Manca Progressivo di riferimento)")
                Me.DBCLASS_ULTERR = SommaErrore(Me.DBCLASS_ULTERR, ErrInt.DbInsertFailed)
            End If

            Try
                ' A Double used as a condition is True for any nonzero value. With ImportoPagato
                ' at 0, an entry that is already linked is deleted and the link is cleared.
                If Me.ImportoPagato Then
                    Dim Key As GEA_Numero_Esterno

                    '-- chiave del documento se Presente già avvaleorizzata
                    '-- se non è legabile è interna con relativo Tipo Doc
                    '-- se il pagamento è stato generato rispetto all'interno di un documento non legato al conto terzi
                    '-- genera un posortata con sottoconto generico in base al tipo
                    Key = New GEA_Numero_Esterno
                    Key.Serie = ""
                    Key.Numero = 0
                    Key.Ext = ""
                    Key.Data = Now.Date

                    If Me.HasClsFather Then

                        '-- preso il numero partita dal padre
                        Try
                            ' If the father cannot supply a partita number, the error is dropped
                            ' and Key keeps the blank default with today's date.
                            Dim Temp As GEA_Numero_Esterno = MyClsFather.Num_Partita()
                            Key = Temp
                        Catch ex As Exception
                            Dim s As String = ""
                            System.Diagnostics.Debug.Print(s)
                        End Try

                    Else
                        '-- Scadenza non collegata 
                        '---- prende il numero documento dal documento generatore
                        '-- altrimenti crea dalla chiave della scadenza
                        '-- al momento non lo prevede
                        If Me.RifFattForn > 0 Then
                            Dim Fat As New FatturaFornitore(Me.RifFattForn)
                            Key = Fat.Num_Partita
                        End If
                        If Me.RifFatt > 0 Then
                            Dim Fat As New FatturaClienti(Me.RifFatt)
                            Key = Fat.Num_Partita
                        End If

                    End If


                    '-- se manca il cliente sul pagamento prende quello della fattura
                    Dim Mov As MovimentoContabilita = New MovimentoContabilita(Me.RifMovCont, True, Nothing, Me)
                    Mov.DataComp = Me.DataEffPag
                    Mov.DataReg = Me.DataEffPag
                    Mov.Descri = Me.DescriPagam
                    Mov.NumDoc.Serie = Me._Chiave.TipoDoc
                    Mov.NumDoc.Numero = Me._Chiave.NumDoc
                    Mov.NumDoc.Data = Me._Chiave.DataDoc
                    Mov.NumProt.Serie = ""
                    Mov.NumProt.Numero = 0
                    Mov.NumProt.Data = Me.DataEffPag

                    '-- informazioni clifor
                    Dim Ana As LormeTo.Anag = Gea.GetAnag(Me._Chiave.CliFor)

                    '-- controllo se Presente Accredito checamera
                    Mov.Causale = Gea.GetGBL_CAUSCONT_INCASSO
                    ' Passive instalments use the payment reason instead of the collection one.
                    If Me._Chiave.Tipo = GEA_TipoScadenze.Passive Then
                        Mov.Causale = Gea.GetGBL_CAUSCONT_PAGAMENTO
                    End If


                    '-- dati del documento per IVA per Cassa
                    Mov.Fa_IVAxCassa = IVAxCassa
                    Mov.Fa_SplitPayment = SplitPayment

                        ' Rows are cleared so that saving a paid instalment again replaces the
                        ' entry's rows instead of appending to them.
                        ClearCollection(Mov.MovimentiContabilita_Righe)

                        '-- NUOVA CONTAB E RIGHE INDIVIDUALI
                        Dim Riga As MovimentiContabilita_Riga
                        Riga = New MovimentiContabilita_Riga

                        Dim CodContoCassa As String = ""
                        '-- FA PARTE la CASSA GENERICA
                        CodContoCassa = Gea.GetGBL_CONTOCASSA

                        '-- Se c'è contoc corrente
                        If Me.ContoCorrente <> "" Then
                            ' When a bank account is given, the cash account is replaced by the
                            ' bank ledger prefix joined to ContoCorrente.
                            CodContoCassa = Gea.GetGBL_MASTROBANCHE() & Me.ContoCorrente
                        End If

                        '-- STEP 4) leggi le aliquote raggruppate
                        Dim CodContoCliente As String
                        Dim CodContoCliFor As String

                        Dim CodContoAnag As String

                        CodContoCliente = ""
                        CodContoCliFor = ""
                        CodContoAnag = ""
                        '-------------------------------------------------------------------------------
                        '--- PARTITA DOPPIA -- Dare / Avere

                        If Me._Chiave.Tipo = GEA_TipoScadenze.Attive Then
                            '-- CONTO VERSO IL CLIENTE
                            CodContoCliente = Ana.ContoCliente
                            ' For Attive the first line debits cash or bank against the customer.
                            ' For Passive it debits the supplier against cash or bank, so
                            ' CodContoCliFor and CodContoAnag swap roles.
                            CodContoCliFor = CodContoCassa
                            CodContoAnag = CodContoCliente
                        Else
                            '-- CONTO VERSO IL FORNITORE
                            CodContoCliente = Ana.ContoFornitore
                            CodContoCliFor = CodContoCliente
                            CodContoAnag = CodContoCassa
                        End If

                        Riga.SetDefault()
                        Riga.CodPC = CodContoCliFor
                        Riga.Controp = CodContoAnag

                        ' Attive example: paid 100, fees 2 and discount 5 give cash Dare 98, fees
                        ' Dare 2, discount Dare 5 and customer Avere 105. Both sides total 105.
                        Dim ImpDare As Double = Me.ImportoPagato
                        If Me._Chiave.Tipo = GEA_TipoScadenze.Passive Then
                            '-- se passive con abbuoni giocano sul conto
                            If Me.Abbuono <> 0 Then
                                ImpDare += Me.Abbuono
                            End If
                        End If
                        Riga.ImpDare = ImpDare

                        If Me._Chiave.Tipo = GEA_TipoScadenze.Attive Then
                            ' Only positive fees are posted. A zero or negative Commissioni leaves
                            ' the first line at the full amount and adds no fee line.
                            If Me.Commissioni > 0 Then
                                '-- se attive esclude le commissioni bancarie
                                Riga.ImpDare = ImpDare - Me.Commissioni
                            End If
                        End If

                        Riga.Descri = Me.DescriPagam
                        Riga.Num_Partita = Key
                        '-- fine step 5
                        Mov.MovimentiContabilita_Righe.Add(Riga)

                        If Me.Commissioni > 0 Then
                            Riga.SetDefault()
                            '-- commissioni (conto supposto 445)
                            Riga.CodPC = Gea.GetGBL_CONTOSPESECOMMISSIONIBANCA
                            Riga.Controp = CodContoAnag
                            Riga.ImpDare = Me.Commissioni
                            Riga.Descri = Me.DescriPagam
                            Riga.Num_Partita = Key
                            Mov.MovimentiContabilita_Righe.Add(Riga)
                        End If


                        Riga.SetDefault()
                        Riga.CodPC = CodContoAnag
                        Riga.Controp = CodContoCliFor

                        ' Passive example: paid 100, fees 2 and discount 5 give supplier Dare 105,
                        ' fees Dare 2, cash Avere 102 and discount Avere 5. Both sides total 107.
                        Dim ImpAvere As Double = Me.ImportoPagato
                        If Me._Chiave.Tipo = GEA_TipoScadenze.Attive Then
                            '-- se attive con abbuoni non fanno parte nel pagamento
                            If Me.Abbuono <> 0 Then
                                ImpAvere += Me.Abbuono
                            End If
                        End If
                        Riga.ImpAvere = ImpAvere

                        If Me._Chiave.Tipo = GEA_TipoScadenze.Passive Then
                            If Me.Commissioni > 0 Then
                                '-- se passive aggiunge le commissioni bancarie
                                Riga.ImpAvere = ImpAvere + Me.Commissioni
                            End If
                        End If

                        Riga.Descri = Me.DescriPagam
                        Riga.Num_Partita = Key
                        Mov.MovimentiContabilita_Righe.Add(Riga)


                    '-- Commissioni su pagamenti (vedi pagina COMMISSIONI IN SCADENZE CONTAB - ESTERNAL)
                    If Me.Abbuono <> 0 Then
                        ' Any nonzero Abbuono, of either sign, adds a discount line that balances
                        ' the amount already added to the customer or supplier line.
                        If Me._Chiave.Tipo = GEA_TipoScadenze.Attive Then
                            Riga.SetDefault()
                            '-- commissioni (conto supposto 445)
                            Riga.CodPC = Gea.GBL_CONTOABBUONI_ATTIVI
                            Riga.Controp = CodContoAnag
                            Riga.ImpDare = Me.Abbuono
                            Riga.Descri = Me.DescriPagam
                            Riga.Num_Partita = Key
                            Mov.MovimentiContabilita_Righe.Add(Riga)
                        Else
                            Riga.SetDefault()
                            '-- commissioni (conto supposto 700)
                            Riga.CodPC = Gea.GBL_CONTOABBUONI_PASSIVI
                            Riga.Controp = CodContoCliFor
                            Riga.ImpAvere = Me.Abbuono
                            Riga.Descri = Me.DescriPagam
                            Riga.Num_Partita = Key
                            Mov.MovimentiContabilita_Righe.Add(Riga)
                        End If

                    End If

                    Mov.Salva(True, Nothing, Nothing, 0, True)


                Else
                    '-- pagamento azzerato: elimina il movimento legato al pagamento
                    Dim MovDel As MovimentoContabilita = New MovimentoContabilita(Me.RifMovCont, True, Nothing, Me)
                    MovDel.Elimina(Me.RifMovCont, False, True, Nothing, True)
                    Me.RifMovCont = 0
                End If

            Catch ex As Exception

                ' Any failure while building or saving the entry is reported as the same error
                ' 212.
                Me.ErroreValidazione(Traduci("Non è stato possibile generare il movimento contabile"))
                Me.DBCLASS_ULTERR = SommaErrore(Me.DBCLASS_ULTERR, ErrInt.DbInsertFailed)
            End Try
        End If

        ' This always returns 0. Errors travel through ErroreValidazione and DBCLASS_ULTERR.
        Return 0
    End Function


    ''' <summary>
    ''' Recalculates the invoice totals for whichever invoice references are set.
    ''' </summary>
    Public Sub SalvaTabellaTotaliScadenze()
        ' Totals are not updated when the save or delete has recorded an error.
        If DBCLASS_ULTERR > 0 Then Exit Sub

        If Me.RifFatt > 0 Then
            Gea.Set_TotaliScadenze(True, Me.RifFatt)
        End If

        If Me.RifFattForn > 0 Then
            Gea.Set_TotaliScadenze(False, Me.RifFattForn)
        End If

    End Sub

    '---------------------------------------------------------------------------------------------------
    '-- PUNTO DI INGRESSO
    '-- LA Chiave è il numero progressivo all'interno dell'anno
    '--
    '--  ECCO SET E GET PER GESTIRE LA CHIAVE (COLLEGAMENTI ALLE TABELLE..)
    '---------------------------------------------------------------------------------------------------
    '--- end VALIDAZIONE

    Public Function Salva(Optional NoVerify As Boolean = True, Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "", Optional SaveDetails As Boolean = False) As Integer
        GBL_WORKING_MONITOR = ""

        Salva_Start(NoVerify, DBM, LabelValidate)
        DBCLASS_ULTERR = Salva_Stop(DBCLASS_ULTERR)
        ' Totals are recalculated only for an instalment without a father. One with a father skips
        ' this step here.
        If Not Me.HasClsFather Then
            '--- Aggiorna e torna il numero da visualizzare nella maschera
            SalvaTabellaTotaliScadenze()
        End If
        Return DBCLASS_ULTERR

    End Function

    ''' <summary>
    ''' Removes the journal entry linked through RifMovCont, if there is one.
    ''' </summary>
    Protected Overrides Function Elimina_Esegui(ByVal ErrIn As Integer) As Integer
        '----- USA QUESTA PER ESEGUIRE NEL MODO PIù PERSONALIZZATO DELLA BASE

        ' ---- Esegui Istruzioni ELIMINA --------

        If Me.RifMovCont = -1 Then
            '--- documento descrittivo -- non era collegato ad un movimento contabile
        Else
            ' Zero means no entry was ever created. Only a positive reference loads and deletes
            ' the linked entry.
            If Me.RifMovCont = 0 Then
                '--- non è Presente il movimento 
            Else
                '-- Elimina il Movimento legato al pagamento (se PRESENTE)
                Dim ScadenzeCASS As MovimentoContabilita = New MovimentoContabilita(Me.RifMovCont, True, Nothing, Me)
                ScadenzeCASS.Elimina(Me.RifMovCont, False, True, Nothing, True)
            End If

        End If

        ' This always returns 0.
        Return 0
    End Function

    Public Function Elimina(Optional ByVal LabelValidate As Object = Nothing) As Integer

        Elimina_Start(LabelValidate)
        DBCLASS_ULTERR = Elimina_Stop(DBCLASS_ULTERR)
        If Not Me.HasClsFather Then
            '--- Aggiorna e torna il numero da visualizzare nella maschera
            SalvaTabellaTotaliScadenze()
        End If
        Return DBCLASS_ULTERR

    End Function

    Protected Overrides Function Salva_ValidaClasse() As Integer
        Me.ValidateOnError = False
        Me.ValidateError = ""

        '-----------------------------------------------------------------
        '---INIZIO VALIDAZIONE
        '------------------------------------------------------------------------------------------------
        '-- validazione
        '-----------------------------------------------------------------
        '19 b) CheckNotNull on ClientCode
        If Me._Chiave.CliFor = "" Then
            '--- Il campo è obbligatorio
            Me.ErroreValidazione(Me.DescrizioneHeaderCodCliFor & " mancante")
        End If
        '-----------------------------------------------------------------

        '-----------------------------------------------------------------
        '-- se c'è la contabilità
        If Gea.GetGBL_CONTABILITA() Then
            ' The comparison is >=, so a payment dated on the lock date or closing date itself is
            ' rejected too.
            If Conv(Gea.GetGBL_DATABLOCCO_CONTAB(), VariantType.Date, "") >= Conv(Me.DataEffPag, VariantType.Date, "") Then
                '-- controllo blocco da amm
                Me.ErroreValidazione("Periodo fiscale bloccato dall'amministratore")
            End If
            If Conv(Gea.GetGBL_DATACH_CONTAB(), VariantType.Date, "") >= Conv(Me.DataEffPag, VariantType.Date, "") Then
                '-- controllo data chiusura
                Me.ErroreValidazione(Traduci("Periodo fiscale già chiuso"))
            End If
        End If
        '-----------------------------------------------------------------

        If ControllaIBAN(Me.BANCAAPP.IBAN) = False Then
            Me.ErroreValidazione("Cod.IBAN non corretto (non deve contenere spazi)")
        End If

        If Me.Modalita = "MV" Then
            If Conv(Me.CodiceMAV, VariantType.String, "") = "" Then
                Me.ErroreValidazione("Manca il codice MAV")
            Else
                Dim DC As DistintaCBI = New DistintaCBI("MV")
                ' The MAV code is checked against Importo, so changing the amount requires a new
                ' code.
                If DC.VerificaCodiceMav(Me.CodiceMAV, Me.Importo) = False Then
                    Me.ErroreValidazione("Il codice MAV potrebbe essere errato. Se è stato cambiato l'importo il codice MAV deve essere riassegnato")
                End If
            End If
        End If

        '-- Se IVA x Cassa valida gli importi (alcuni possono essere già stati registrati  con rarrotondamenti parziali)
        If (Me.IVAxCassa Or SplitPayment) Then
            Dim ImponibileTemp As Double = 0
            Dim ImpostaTemp As Double = 0

            Dim S As String = ""
            Dim NRighe As Integer = NRigheCampoMemo(Conv(Me.IVAxCassa_Note, VariantType.String, ""))
            For i As Integer = 1 To NRighe
                S = RigaCampoMemo(Conv(Me.IVAxCassa_Note, VariantType.String, ""), i)
                Dim Qta As Double = Conv(CampoMemoRigaColonna(S, 1, 1, ";"), VariantType.Double, "")
                Dim Prezzo As Double = Conv(CampoMemoRigaColonna(S, 1, 2, ";"), VariantType.Double, "")
                '-------------------------------------------
                ImponibileTemp += Qta
                ImpostaTemp += Prezzo
            Next

            Dim df As Single

            ' The per-rate sums may differ from the stored totals by rounding. A gap of up to 0.05
            ' is accepted and the stored value is used; for example, lines summing to 81.97
            ' against 82.00 give a gap of 0.03, and 82.00 is kept. A gap that rounds to zero
            ' converts to False and skips the check.
            df = Arrotonda(ImponibileTemp, Gea.GBL_ARROTONDAMENTO_EURO) - Arrotonda(Me.IVAxCassa_Imponibile, Gea.GBL_ARROTONDAMENTO_EURO)
            If df < 0 Then df *= -1
            If Arrotonda(df, Gea.GBL_ARROTONDAMENTO_EURO) Then
                If df <= 0.05 Then
                    '-----------------------------
                    '-- ok valore accettabile
                    ImponibileTemp = Arrotonda(Me.IVAxCassa_Imponibile, Gea.GBL_ARROTONDAMENTO_EURO)
                Else
                    Me.ErroreValidazione("IVA per cassa, I valori di Imponibile per aliquota non sono allineati")
                End If
            End If

            df = Arrotonda(ImpostaTemp, Gea.GBL_ARROTONDAMENTO_EURO) - Arrotonda(Me.IVAxCassa_Imposta, Gea.GBL_ARROTONDAMENTO_EURO)
            If df < 0 Then df *= -1
            If Arrotonda(df, Gea.GBL_ARROTONDAMENTO_EURO) Then
                If df <= 0.05 Then
                    '-----------------------------
                    '-- ok valore accettabile
                    ImpostaTemp = Arrotonda(Me.IVAxCassa_Imposta, Gea.GBL_ARROTONDAMENTO_EURO)
                Else
                    Me.ErroreValidazione("IVA per cassa, I valori di Imposta per aliquota non sono allineati")
                End If
            End If

            ' Taxable plus tax must equal Importo after rounding. For example, 82.00 + 18.04 must
            ' match an Importo of 100.04.
            If Arrotonda(ImponibileTemp + ImpostaTemp, Gea.GBL_ARROTONDAMENTO_EURO) <> Arrotonda(Me.Importo, Gea.GBL_ARROTONDAMENTO_EURO) Then
                Me.ErroreValidazione("L'importo della scadenza non è allineato agli importi per aliquota dell'IVA per cassa." & vbNewLine & "Se la fattura è stata registrata con una vecchia versione di AlriNo provare ad aprire e risalvare la fattura.")
            End If

        End If
        '-----------------------------------------------------------------

        If Me.ValidateOnError Then
            ' Returning 3 signals a validation failure. The messages are collected through
            ' ErroreValidazione.
            Return ErrInt.NoValidate
        Else
        End If

        Return 0
    End Function

    ''' <summary>
    ''' elimina scadenze non modificabili se la fattura è eliminata
    ''' </summary>
    ''' <param name="TIPOFAT"></param>
    ''' <param name="RifNumFatt"></param>
    ''' <returns></returns>
    Public Function EliminaScadenzeFattura(ByVal TIPOFAT As GEA_TipoDocumento, ByVal RifNumFatt As Long) As Integer

        Try

            ' Without an invoice reference nothing is deleted and 3 is returned, the same value
            ' returned for any exception.
            If RifNumFatt = 0 Then Return 3
            Dim Condizione As String
            If TIPOFAT = GEA_TipoDocumento.FatturaFornitori Then
                ' Only unpaid instalments of the matching type are removed: SC_TIPO 1 for supplier
                ' invoices, 0 otherwise. Paid instalments stay.
                Condizione = "WHERE SC_RIFFATTFORN = " & CSQL(RifNumFatt, ConvSQL.Intero) & " AND SC_IMPPAGATO = 0 AND SC_TIPO = 1"
            Else
                Condizione = "WHERE SC_RIFFATT = " & CSQL(RifNumFatt, ConvSQL.Intero) & " AND SC_IMPPAGATO = 0 AND SC_TIPO = 0"
            End If
            Dim IsOPEN As Boolean = True

            Dim SQLDelete As String = ""
            ' The direct DELETE does not go through Elimina_Esegui or SalvaTabellaTotaliScadenze,
            ' so no linked entry is deleted and no totals are recalculated here.
            SQLDelete = "DELETE FROM " & Me.Table & " " & Condizione
            ClsB_Base.DBFunct.ExecuteSQL(SQLDelete, Me.DBC_Command, , Me.DBC_CN)

        Catch ex As Exception
            Return 3
        End Try
        Return 0

    End Function

End Class
