' Builds the FROM clause used to read customer invoices, checks an invoice's header and each of
' its rows before saving, and imports customer order lines into the invoice. Salva_ValidaClasse
' and Salva_ValidaClasseDettagli clear ValidateOnError, run their checks through
' ErroreValidazione, and return ErrInt.NoValidate when the flag ends up set. ImportaOrdini opens
' one DBClass transaction and uses it for the orders it loads and for the invoice's own save. For
' each selected order line it adds to the order's delivered quantity and adds an invoice row,
' either one row per line or merged by article and price. It then commits or rolls back according
' to DBCLASS_ULTERR.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports DorroVo

Partial Public Class FatturaClienti
    Inherits Documenti


    ''' <summary>
    ''' Starts from the invoice table and hands the clause built so far to
    ''' ComponiFromJoin_TestLinkTable_Master for each linked table, so the order of these calls is
    ''' the order in which the joins appear after "FROM".
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim ls As String

        ls = Table
        ls = ComponiFromJoin_TestLinkTable_Master(ls, "AN_ANAG", Table & ".TF_CLIFAT = AN_ANAG.AN_COD")
        ls = ComponiFromJoin_TestLinkTable_Master(ls, "TA_PROGETTI", Table & ".TF_PROGETTO = TA_PROGETTI.TA_COD")
        ls = ComponiFromJoin_TestLinkTable_Master(ls, "TA_ESENZ", Table & ".TF_ESENZ = TA_ESENZ.TA_COD")
        ls = ComponiFromJoin_TestLinkTable_Master(ls, "TA_PAGAM", Table & ".TF_PAGAM = TA_PAGAM.TA_COD")
        ls = ComponiFromJoin_TestLinkTable_Master(ls, "FA_TOTSCAD", Table & ".TF_NUMERO = FA_TOTSCAD.TF_NUMERO")
        ' The vehicle table is linked only when the car-workshop setting is on, matching the
        ' invoice's plate field to the vehicle plate.
        If Gea.GetGBL_AUTOFFICINE Then ls = ComponiFromJoin_TestLinkTable_Master(ls, "MA_AUTOMOBILI", Table & ".TF_CLERK_TARGA = MA_AUTOMOBILI.MA_TARGA")

        ComponiFromJoin = "FROM " & ls
    End Function


    ''' <summary>
    ''' Returns ErrInt.NoValidate when any check fails and 3 when IsUpdatable(False) is false;
    ''' otherwise no value is assigned, so the Integer default 0 is returned.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        Dim ww As String


        ' Both flags are cleared first so an error left by an earlier save cannot block this one;
        ' the checks below do not exit after each error, so all of them run before the flag is
        ' tested.
        ValidateOnError = False
        ValidateError = ""

        ValidaDocumenti()

        If Num_Es.Data < Conv("01/01/2001", VariantType.Date) Then Call ErroreValidazione("Data Documento non valida", "")

        ' A positive setting limits how old an invoice may be and still change: with 30 days, an
        ' invoice dated 1 March can no longer be saved once Now passes 31 March. Zero or a
        ' negative value turns the check off.
        If Gea.GetGBL_MAXGGMODFATT > 0 Then
            If Num_Es.Data.AddDays(Gea.GetGBL_MAXGGMODFATT) < Now Then Call ErroreValidazione("Non è possibile modificare i documenti con data inferiore a " & Gea.GetGBL_MAXGGMODFATT & " giorni.", "")
        End If

        ' Uses the state the invoice had when loaded, and compares with >=, so every state ordered
        ' at or after InviataSDI blocks the save.
        If OldStatoFattura >= GEA_StatoFatturaClienti.InviataSDI Then Call ErroreValidazione("Documento già inviato a SDI", "")

        If (Conv(RitAcc, VariantType.Double)) <> 0 And (Conv(RitCassaProf, VariantType.Double)) <> 0 Then
            ' In fattura commerciale è nettamente meglio proesenbtarsi al cliente con una nota di credito
            Call ErroreValidazione("Attenzione !!" & vbCrLf & "ERRORE sull'esposizione dei dati in fattura elettronica" & vbCrLf & vbCrLf & "Sono state inserite sia le Ritenute d'Acconto che le Ritenute Cassa Professinisti" & vbCrLf & "L'attuale versione della fatturazione elettronica non prevede la possibilità di due blocchi <DatiRitenuta>" & vbCrLf & "I due valori verranno inviati unificati per fare quadrare i totali ma questo è un errore" & vbCrLf & "La soluzione corretta sarebbe valorizzare la Ritenute Cassa sull'ultima riga del corpo fattura con un importo negativo ed esenzione 'FUORI CAMPO IVA'", "")
        End If

        If CliForFat = "" Then
            Call ErroreValidazione("Cliente mancante", "")
        Else
            ' The customer-record checks are skipped for self-invoices, as detected by
            ' IsAutoFattura.
            If Not IsAutoFattura() Then
                With Gea.GetAnag(CliForFat)
                    If Not .Cliente Then Call ErroreValidazione("Cliente non valido (l'anagrafica selezionata non risulta essere cliente)", "")
                    If (.NonAttivo) Then Call ErroreValidazione("Anagrafica Cliente/Fornitore non Attiva", "")
                    If (.RISCHIO) Then Call ErroreValidazione("Cliente a rischio insolvenza", "")
                    If (.INSOLVENTE) Then Call ErroreValidazione("Cliente insolvente", "")

                    ' Incomplete customer data counts as an error only when
                    ' TogliSempreDaSpesometro is false.
                    If Not .IsValidate Then
                        If Not TogliSempreDaSpesometro Then Call ErroreValidazione("Dati cliente incompleti. Occorre accedere alla sua scheda anagrafica e completarne l'inserimento." & vbCrLf & "Qualora non fossero completi si potrebbe incorrere nello scarto dei flussi", "")
                    End If
                End With
            End If
        End If

        ' A document that has already been printed must carry a number.
        If DocumentoStampato And Num_Es.Numero = 0 Then Call ErroreValidazione("Numero documento mancante (documento già stampato)", "")


        ' Shipping data is required only when the setting is on and the document moves stock; a
        ' carrier name is also required only when transport is by carrier.
        If Gea.GetGBL_DDT_VERIFICA_DATISPED Then
            If bMovMag Then
                If Conv(Magaz, VariantType.String) = "" Then Call ErroreValidazione("Magazzino mancante", "")
                If Conv(Porto, VariantType.String) = "" Then Call ErroreValidazione("Porto Mancante", "")
                If NColli = 0 Then Call ErroreValidazione("Numero Colli Mancante", "")
                If Peso = 0 Then Call ErroreValidazione("Peso Mancante", "")

                If Mezzo = GEA_TrasportoACuraDel.Vettore Then
                    If Conv(Vettore, VariantType.String) = "" Then Call ErroreValidazione("Vettore Mancante", "")
                End If
            End If
        End If

        If Not [Global].ControllaIBAN(BancaAppoggio.IBAN) Then Call ErroreValidazione("Cod.IBAN non corretto (non deve contenere spazi)", "")


        ' A payment code recognised as "as agreed" requires at least one manually entered due
        ' date.
        If Gea.IsPagamentoComeConvenuto(UCase(Pagam)) Then
            If Documenti_Scadenze.Count < 1 Then Call ErroreValidazione("Inserire Scadenze concordate (Date Scadenza e Importi)", "")
        End If

        ' The advance check is skipped for the paid and offset payment codes. Otherwise an advance
        ' that covers the whole total is an error unless the document type is a receipts type:
        ' total 100 with advance 100 fails, while advance 0 never does.
        If Pagam = Gea.GetGBL_PAGAM_PAGATO() Or Pagam = Gea.GetGBL_PAGAM_ACOMPENSAZIONE() Then
            ' Nop
        Else
            If AnticipoPagato >= TotFat And AnticipoPagato > 0 Then
                Dim TT As TipoFatture = Gea.GetTipoFat(TipoDocumento)
                If Not TT.CORRISPETTIVI Then Call ErroreValidazione("Pagamento non conforme (usare causale 'PAGATO' oppure togliere 'Anticipo pagato')", "")
            End If
        End If


        ' With no purchase order number, any of item, agreement, CUP or CIG being filled counts as
        ' an error; when the order number is present these fields are not checked.
        If Conv(FPA_OrdAcq_Num, VariantType.String) = "" Then
            Dim ok As Boolean = False
            If Conv(FPA_NumItem, VariantType.String) <> "" Then ok = True
            If Conv(FPA_CodiceCommessaConvenzione, VariantType.String) <> "" Then ok = True
            If Conv(FPA_CodiceCUP, VariantType.String) <> "" Then ok = True
            If Conv(FPA_CodiceCIG, VariantType.String) <> "" Then ok = True
            If ok Then Call ErroreValidazione("Il riferimento all'Ordine di Acquisto è obbligatorio se si riporta Item, Commessa/Convenzione, CIG o Cup", "")
        End If

        ' Payment mode MP13 requires the MAV codes field to be filled.
        If ModalitaPagamento_SDI = "MP13" Then
            If Conv(CodiciMAV, VariantType.String) = "" Then Call ErroreValidazione("Manca il codice MAV", "")
        End If

        ' Split payment is accepted only for document types whose MOVCONT flag is set.
        If SplitPayment Then
            Dim TT As TipoFatture = Gea.GetTipoFat(TipoDocumento)
            If Not TT.MOVCONT Then Call ErroreValidazione("Non può essere attivato 'Split Payment' per questo tipo di documento", "")
        End If


        ' First exit: field errors end validation here, before the updatability check and the
        ' database lookup for duplicate numbers.
        If ValidateOnError Then
            Salva_ValidaClasse = ErrInt.NoValidate
            Exit Function
        End If


        If Not IsUpdatable(False) Then
            Salva_ValidaClasse = 3
            Exit Function
        End If



        'VERIFICA SE ESISTE gia' LA COPPIA NUMERO+ESTENSIONE
        Try
            Dim bOK As Boolean = True

            ' The numbering lookup runs only when a number is assigned. It reads documents of the
            ' same year, series and extension with a number no greater than this one, leaves out
            ' this record through W_Numero, and sorts by number descending, so the first row read
            ' is the closest number at or below ours.
            If Num_Es.Numero <> 0 Then
                Dim wsf As String = "SELECT TF_NUMERO_ES,TF_DATAFAT_ES FROM " & Table
                Dim wsf_W As String = ""
                wsf_W &= " WHERE TF_ANNO_ES = " & DBFunct.CSQL(Num_Es.Data.Year, ConvSQL.Intero, False)
                wsf_W &= " AND TF_TIPO_ES = " & DBFunct.CSQL(Num_Es.Serie, ConvSQL.Stringa, False)
                wsf_W &= " AND TF_NUMERO_ES <= " & DBFunct.CSQL(Num_Es.Numero, ConvSQL.Lungo, False)
                wsf_W &= " AND TF_TIPOEXT_ES = " & DBFunct.CSQL(Num_Es.Ext, ConvSQL.Stringa, False)
                wsf_W &= " AND TF_NUMERO <> " & DBFunct.CSQL(W_Numero, ConvSQL.Lungo, False)

                wsf_W &= " ORDER BY TF_NUMERO_ES DESC "

                Dim wwf As String = wsf & " " & wsf_W
                Dim DBRWF As New DBReader(Nothing, Nothing, wwf, False, Nothing, True)
                If DBRWF.Read Then
                    Dim xProgrFatt As Long = CLng(Conv(DBRWF.FieldValue("TF_NUMERO_ES"), VariantType.Long))
                    ' An equal number means a duplicate. A lower number is the previous document:
                    ' if number 15 is dated 10 March and number 14 is dated 12 March, the date
                    ' error is raised. Self-invoices skip the date comparison.
                    If Conv(Num_Es.Numero, VariantType.Long) = Conv(xProgrFatt, VariantType.Long) Then

                        ww = "Documento già presente"
                        If IsAutoFattura() Then
                            ww &= vbCrLf
                            ww &= vbCrLf
                            ww &= "Se non si tratta di un doppio inserimento ma si è scelto di inviare più autofatture con lo stesso numero si ricorda che SDI potrebbe eseguire un controllo di doppia numerazione e scartare il flusso" & vbCrLf
                            ww &= "Si consiglia di associare un numero diverso o valorizzare la cella 'Estensione'" & vbCrLf
                        End If
                        Call ErroreValidazione(ww, "")
                    Else
                        'CONTROLLO SULLA DATA
                        If Not IsAutoFattura() Then
                            Dim xDataFat As Date = CDate(Conv(DBRWF.FieldValue("TF_DATAFAT_ES"), VariantType.Date))
                            If Conv(Num_Es.Data, VariantType.Date) < Conv(xDataFat, VariantType.Date) Then
                                Call ErroreValidazione("Data documento minore rispetto a quella del documento precedente", "")
                            End If
                        End If
                    End If
                End If

                DBRWF.Close()
                DBRWF = Nothing
            End If
        Catch ex As Exception

        End Try
        ' Second exit: reports errors from the numbering lookup. Any exception raised in that
        ' block is caught and discarded, so in that case only the earlier flag state counts.
        If ValidateOnError Then
            Salva_ValidaClasse = ErrInt.NoValidate
            Exit Function
        End If
    End Function


    ''' <summary>
    ''' True when the document type equals the foreign self-invoice type, or when its first
    ''' character matches the self-invoice prefix setting, ignoring case: with prefix "x", type
    ''' "X01" qualifies.
    ''' </summary>
    Public Function IsAutoFattura() As Boolean
        If TipoDocumento = Gea.GetGBL_TIPOFATTURA_AUTOFATTURAESTERO() Then Return True
        If UCase(Mid$(TipoDocumento, 1, 1)) = UCase(Gea.GetGBL_TIPOFATTURA_PREFISSOAUTOFATTURA()) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Checks a single detail record. Only rows of Table_Details_Righe are examined; any other
    ''' table name returns the default 0 with the flags cleared.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer
        Dim ww As String
        Dim xDec1 As Double
        Dim xStr1, xStr2 As String


        ValidateOnError = False
        ValidateError = ""

        'qui devi valorizzare la variabile CurrentTableDatails con la tabella corrente del record da validare
        CurrentTableDatails = Tabella

        Select Case CurrentTableDatails
            Case Table_Details_Righe

                ' The record to check is normally passed in CurrentObject; when that is Nothing
                ' and Riga is positive, it is taken from FattureCliente_Righe at that index.
                Dim W_FattCliRiga As FattureCliente_Riga = CType(CurrentObject, FattureCliente_Riga)
                If CurrentObject Is Nothing And Riga > 0 Then
                    W_FattCliRiga = CType(FattureCliente_Righe(Riga), FattureCliente_Riga)
                End If

                ' An article whose note contains the inactive marker cannot be invoiced.
                If InStr(W_FattCliRiga.Prodotto.Note, Gea.CONST_NONATTIVO) > 0 Then Call ErroreValidazione("Articolo non Attivo", "")


                ww = "Numero di decimali superiore a quello previsto nelle impostazioni" & vbCrLf
                ww &= "SDI potrebbe rifiutare l'import del file xml di questa fattura"
                ww &= vbCrLf
                ww &= "Se questa segnalazione fosse un falso positivo è possibile continuare selezionando 'Salta Controlli di Validazione'" & vbCrLf

                ' Detects excess decimals by rounding the quantity to the configured number of
                ' decimals and formatting both the rounded and the original value with one decimal
                ' more. With two configured decimals, 1.234 rounds to 1.23, the two strings differ
                ' at the third decimal and the warning is raised; 1.2 gives matching strings.
                xDec1 = [Global].Arrotonda(Conv(W_FattCliRiga.Prodotto.Qta.Qta, VariantType.Double), [Global].Arrotonda_GetValRound(Gea.GetGBL_DECIMALI_QTA()), False)
                xStr1 = [Global].ConvNSFormat(xDec1, Gea.GetGBL_DECIMALI_QTA + 1, 0, True, True, False, False)
                xStr2 = [Global].ConvNSFormat(W_FattCliRiga.Prodotto.Qta.Qta, Gea.GetGBL_DECIMALI_QTA + 1, 0, True, True, False, False)
                If xStr1 <> xStr2 Then
                    Call ErroreValidazione("Quantità : " & ww, "")
                End If


                ' Same decimal check for the unit price, using the price decimals setting.
                xDec1 = [Global].Arrotonda(Conv(W_FattCliRiga.Prodotto.Pre.Prezzo, VariantType.Double), [Global].Arrotonda_GetValRound(Gea.GetGBL_DECIMALI_PREZZI()), False)
                xStr1 = [Global].ConvNSFormat(xDec1, Gea.GetGBL_DECIMALI_PREZZI + 1, 0, True, True, False, False)
                xStr2 = [Global].ConvNSFormat(W_FattCliRiga.Prodotto.Pre.Prezzo, Gea.GetGBL_DECIMALI_PREZZI + 1, 0, True, True, False, False)
                If xStr1 <> xStr2 Then
                    Call ErroreValidazione("Prezzo : " & ww, "")
                End If

                ' For an exemption code that carries its own VAT rate, the row rate must match it,
                ' and a row rate of 0 is read as the ordinary rate. If the exemption has 10, the
                ' row 0 and the ordinary rate 22, then 22 ≠ 10 and the error is raised.
                If Conv(W_FattCliRiga.Prodotto.Iva.Esenz, VariantType.String) <> "" Then
                    Dim xEs As Esenzione = Gea.GetEsenz(W_FattCliRiga.Prodotto.Iva.Esenz)
                    If xEs.PercIVA <> 0 Then
                        Dim xPerc As Single = W_FattCliRiga.Prodotto.Iva.PercIVA
                        If xPerc = 0 Then xPerc = Gea.GetGBL_IVAORD()
                        If xEs.PercIVA <> xPerc Then
                            Call ErroreValidazione("Percentuale IVA incongruente con codice di esenzione/raggruppamento", "")
                        End If
                    End If
                End If

                ' The Art.8c exemption on a row with a different header exemption is rejected only
                ' when the customer has a plafond amount above zero and CalcolaPlafond, called
                ' with Date.MinValue for both dates, returns a positive value.
                If Conv(W_FattCliRiga.Prodotto.Iva.Esenz, VariantType.String) = Gea.GetGBL_ESENZ_ART8C() Then
                    If Iva.Esenz <> Gea.GetGBL_ESENZ_ART8C() Then
                        Dim xAg As Anag = Gea.GetAnag(CliForFat)
                        If xAg.PlafondArt8C > 0 Then
                            If xAg.CalcolaPlafond(Date.MinValue, Date.MinValue) > 0 Then
                                Call ErroreValidazione("Per poter gestire correttamente il plafond Art.8c, l'esenzione non deve essere messa sulla riga ma nella testata del documento", "")
                            End If
                        End If
                    End If
                End If


                ' The same message covers both the agent and the sub-agent: percentage and amount
                ' may not both be above zero on one row.
                ww = "Percentuale e importo Provvigione non possono essere inseriti entrambi"
                If (Conv(W_FattCliRiga.Prodotto.Pre.ProvvAg, VariantType.Double) > 0 And Conv(W_FattCliRiga.Prodotto.Pre.ImpProvvAg, VariantType.Single) > 0) Then
                    Call ErroreValidazione(ww, "")
                End If
                If (Conv(W_FattCliRiga.Prodotto.Pre.ProvvSub, VariantType.Double) > 0 And Conv(W_FattCliRiga.Prodotto.Pre.ImpProvvSub, VariantType.Single) > 0) Then
                    Call ErroreValidazione(ww, "")
                End If

                ' With sizes and colours enabled, a positive quantity whose size/colour field
                ' holds the same text as the plain quantity is flagged if the article has a
                ' size/colour grid, as the message says the grid may not have been loaded.
                If Gea.GetGBL_TAGLIECOLORI Then
                    Dim xQta As Double = Conv(W_FattCliRiga.Prodotto.Qta.Qta, VariantType.Double)
                    If Conv(xQta, VariantType.Double) > 0 Then
                        If Conv(W_FattCliRiga.Prodotto.Qta.Qta_TC, VariantType.String) = CStr(xQta) Then
                            Dim ArtCod As String = Conv(W_FattCliRiga.Prodotto.Art, VariantType.String)
                            Dim xMaga As New Maga(ArtCod, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                            If xMaga.HasTaglieColori Then
                                Call ErroreValidazione("La griglia Quantità potrebbe non essere stata caricata", "")
                            End If
                        End If
                    End If
                End If
        End Select

        ' Returns ErrInt.NoValidate on any row error; otherwise the default 0.
        If ValidateOnError Then
            Salva_ValidaClasseDettagli = ErrInt.NoValidate
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Reads and advances the "FA" counter in the progressives table, stores it in W_Numero and
    ''' returns it as text.
    ''' </summary>
    Private Function AssegnaProgr() As String
        W_Numero = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "FA", True, 0, 0)
        AssegnaProgr = CType(W_Numero, String)
    End Function


    '//////////////////////////////////////////////
    'IMPORTA RIGHE ORDIN.CLIENTI NELLA FATTURA
    '//////////////////////////////////////////////
    Public Function ImportaOrdini(ByVal ListaArticoli As Collection) As Long
        ' Each item in ListaArticoli names an order number, the 1-based position of a line in that
        ' order, article, variant and quantity. An order is saved whenever the number changes, so
        ' items are expected to arrive grouped by order. Returns DBCLASS_ULTERR: 0 on success,
        ' ErrInt.SaveDB after an exception.
        Dim ListaArticoli_ToAccorpa As Collection
        Dim Check As GEA_ListaArticoli_DaDocumenti
        Dim CurrFatt As OrdineClienti
        Dim CurrNumDocFat As Long = 0
        Dim CurrQta As GEA_Quantita
        Dim key As String
        Dim CurrFattRiga As FattureCliente_Riga
        Dim RigaRifOrdine As FattureCliente_Riga
        Dim xRighePrecedenti As Collection
        Dim OrdiniCliente_Riga As OrdiniCliente_Riga

        'COSTRUISCO LA CLASSE ASSOCIATA ALL'ENTITA
        DBCLASS_ULTERR = 0
        ' Collects one line per order whose payment code differs from the invoice's.
        ImportazioneOrdini_Warning = ""

        ' Holds the merged invoice rows, keyed by article and price, when merging is enabled.
        ListaArticoli_ToAccorpa = New Collection
        [Global].ClearCollection(ListaArticoli_ToAccorpa)

        ' The same transaction object goes to SetTransactionObject for this invoice and to each
        ' order loaded below, so all saves commit or roll back together.
        Dim DBC As New DBClass
        DBC.BeginTrans()
        SetTransactionObject(DBC)

        Try
            ' Placeholder order with number 0 so CurrFatt is never Nothing; it is not saved
            ' because CurrNumDocFat is still 0.
            CurrFatt = New OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing)

            For Each Check In ListaArticoli
                Dim NumDoc As Long = Check.NumDoc
                Dim ProgrDoc As Long = Check.ProgrDoc
                Dim CodArt As String = Check.CodArt
                Dim Var As String = Check.Var

                CurrQta = New GEA_Quantita
                CurrQta = Check.QTA


                'NUMDOC HA CAMBIATO MI SERVE UN NUOVO DOC
                If CurrNumDocFat <> NumDoc Then
                    'NON E' LA PRIMA PASSATA...
                    If CurrNumDocFat <> 0 Then CurrFatt.Salva(True, Nothing, Nothing, 0, True)

                    ' Loads the next order inside the shared transaction after saving the previous
                    ' one.
                    CurrFatt = New OrdineClienti(NumDoc, True, Nothing, DBC, Nothing, Nothing)

                    If Conv(CurrFatt.Pagam, VariantType.String) <> Conv(Pagam, VariantType.String) Then
                        ImportazioneOrdini_Warning = ImportazioneOrdini_Warning + "Ord.n." + Conv(CurrFatt.Num_Es.Numero, VariantType.String) + " : Pagamento diverso" + vbCrLf
                    End If

                    ' Plate and mileage are copied from an order only while the invoice's own
                    ' values are empty, so the first order that has them wins.
                    If Gea.GetGBL_AUTOFFICINE Then
                        If Conv(CLERK_TARGA, VariantType.String) = "" Then CLERK_TARGA = CurrFatt.CLERK_TARGA
                        If Conv(CLERK_KM, VariantType.Long) = 0 Then CLERK_KM = CurrFatt.CLERK_KM
                    End If

                    ' When enabled, a description-only row referencing the order is added before
                    ' that order's lines, with its unit of measure blanked.
                    If Gea.GetGBL_DDT_STAMPA_RIGARIFORDINE Then
                        RigaRifOrdine = New FattureCliente_Riga
                        RigaRifOrdine.SetDefault()
                        RigaRifOrdine.Prodotto.DescrArt = getDescrizioneRifOrdine(CurrFatt)
                        RigaRifOrdine.Prodotto.Qta.UnMis = ""
                        FattureCliente_Righe.Add(RigaRifOrdine)
                    End If

                    CurrNumDocFat = NumDoc
                End If

                'DEVO FARE LA RICERCA X VERIFICARE SE COMMESSA-ARTICOLO ESISTE GIA' SUL DOCUMENTO


                xRighePrecedenti = New Collection
                ' ProgrDoc is matched against a 1-based count of the order's rows, and the row is
                ' updated only if article and variant also match; ProgrDoc 3 picks the third row.
                Dim xNr As Integer = 0
                For Each OrdiniCliente_Riga In CurrFatt.OrdiniCliente_Righe

                    xNr = xNr + 1
                    If xNr = ProgrDoc Then
                        ''check 1
                        If Conv(OrdiniCliente_Riga.Prodotto.Art, VariantType.String) = Conv(Check.CodArt, VariantType.String) Then
                            ''check 2
                            If Conv(OrdiniCliente_Riga.Prodotto.Var, VariantType.String) = Conv(Check.Var, VariantType.String) Then
                                ' Adds the imported quantity to the order row's delivered
                                ' quantity, which is saved with the order.
                                OrdiniCliente_Riga.QtaCons = Gea.GEAQTA_Somma(OrdiniCliente_Riga.QtaCons, CurrQta)

                                ' With merging on, lines sharing article and price across all
                                ' orders become one invoice row: two orders each importing 5 of
                                ' the same article at the same price give a single row of 10.
                                If Gea.GetGBL_IMPORTRIGHEORDINE_ACCORPA Then

                                    'QUI RICERCO SE X TALE ARTICOLO-PREZZO ESISTA GIA' UNA RIGA AD HOC (DA ACCORPARE)
                                    key = Conv(Conv(OrdiniCliente_Riga.Prodotto.Art, VariantType.String), VariantType.Empty) + ";" + Conv(Conv(OrdiniCliente_Riga.Prodotto.Pre.Prezzo, VariantType.String), VariantType.Empty)

                                    If ListaArticoli_ToAccorpa.Contains(key) Then
                                        CurrFattRiga = CType(ListaArticoli_ToAccorpa.Item(key), FattureCliente_Riga)

                                        'SE ESISTE ACCORPO
                                        CurrFattRiga.Prodotto.Qta = Gea.GEAQTA_Somma(CurrFattRiga.Prodotto.Qta, CurrQta)
                                        'SOSTITUISCO RIGA ESISTENTE
                                        ListaArticoli_ToAccorpa.Remove(key)
                                        ListaArticoli_ToAccorpa.Add(CurrFattRiga, key)
                                    Else
                                        'SE NON ESISTE CREO NUOVA RIGA
                                        CurrFattRiga = New FattureCliente_Riga
                                        CurrFattRiga.SetDefault()
                                        CurrFattRiga.Prodotto = OrdiniCliente_Riga.Prodotto
                                        CurrFattRiga.Prodotto.Qta = CurrQta

                                        ListaArticoli_ToAccorpa.Add(CurrFattRiga, key)
                                    End If
                                Else

                                    ' Without merging, each order line becomes its own invoice row
                                    ' through AggiungiRigaDaRigaOrdine.
                                    AggiungiRigaDaRigaOrdine(CurrFatt, OrdiniCliente_Riga, CurrQta)

                                End If

                            End If
                        End If

                    End If
                    ' Every row, matched or not, is put into a new collection in the same order,
                    ' which then replaces the order's row collection.
                    xRighePrecedenti.Add(OrdiniCliente_Riga)
                Next

                CurrFatt.OrdiniCliente_Righe = xRighePrecedenti

            Next



            ' Merged rows are appended only after all orders are processed, after CalcolaConai
            ' runs on each, so they follow every reference row; exceptions in this loop are
            ' ignored. The last order is saved after this block.
            If Gea.GetGBL_IMPORTRIGHEORDINE_ACCORPA Then

                Try
                    For Each xCurrFattRiga As FattureCliente_Riga In ListaArticoli_ToAccorpa
                        CalcolaConai(xCurrFattRiga.Prodotto)
                        FattureCliente_Righe.Add(xCurrFattRiga)
                    Next
                Catch ex As Exception

                End Try


            End If


            '++++++++++++++++++++++++++++++++++++++++++++++
            'OUT NORMALE...
            '++++++++++++++++++++++++++++++++++++++++++++++
            If CurrNumDocFat <> 0 Then CurrFatt.Salva(True, Nothing, Nothing, 0, True)

        Catch ex As Exception
            'GESTIONE ERRORE
            DBCLASS_ULTERR = ErrInt.SaveDB
            ' Any other exception marks the import as failed and reports it.
            Dim xErr As New Errore
            xErr.UnExpectedError(ErrInt.Errore, "Importazione Ordini fallita", Nothing, True, False)
        End Try

        ' The invoice is saved even after a failure, inside the same transaction, which is then
        ' committed or rolled back.
        SetRiferimentoOrdineAcquisto()
        Salva(True, Nothing, Nothing, 0, True, 0, True)

        ' The flag is read after the invoice's own save, so rollback covers the orders and the
        ' invoice together.
        If DBCLASS_ULTERR > 0 Then
            DBC.Rollback()
        Else
            DBC.Commit()
        End If
        DBC.Close()

        Return DBCLASS_ULTERR
    End Function


End Class
