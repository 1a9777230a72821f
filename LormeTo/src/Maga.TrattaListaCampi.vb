' Binds the article record's columns to the properties of Maga through one long list of
' TrattaCampi calls. Each call gets the same TIPO and ListFields, so that list serves every mode.
' Only two modes get extra work. CaricaForm first copies the MA_COD key from DBR_Salva into
' _Codice, then, after the MA_BLOB call, unpacks six properties from Blob. RiempiLista packs those
' same six properties into Blob before that call. Help texts shared by several fields are built
' once as local strings and appended to each caption.
Imports ClsB_Base

Partial Public Class Maga
Inherits ClsB_Base.DBClass
  ''' <summary>
  ''' TIPO is compared only twice: against CaricaForm, for the key and the blob read-back, and
  ''' against RiempiLista, for blob packing. Every other TrattaCampi call runs unconditionally
  ''' whatever TIPO holds. Supporting a new column therefore usually means adding one TrattaCampi
  ''' call here. Mode-specific handling is needed only when a value has no column of its own, as
  ''' with the blob-packed properties.
  ''' </summary>
  Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
    ' Shared help text, appended after the label of MA_UNMIS1, MA_UNMIS2 and MA_COEFFCONV. Editing
    ' it changes the caption of all three fields at once.
    Dim strCausaleInv As String = "Sono previste due unità di misura" & vbNewLine & _
                                  "La prima, quella principale, esprime tutte le giacenze e i movimenti di magazzino" & vbNewLine & _
                                  "La seconda, assieme al coefficiente di conversione, serve solo per registrare la ricezione merce secondo di essa" & vbNewLine & _
                                  "Ad esempio, articoli gestiti a pezzi sul DDT del fornitore possono essere espressi in kg." & vbNewLine & _
                                  "Durante la registrazione del documento potremo inserire i kg. e automaticamente ritrovare il movimento di carico espresso in pezzi"
    ' Appended at the end of the captions of MA_TIPO, MA_FAMIGLIA and MA_CATEG, after each field's
    ' own explanation line.
    Dim strINDPERFILTRARE As String = "Tuttavia l'utente è libero di gestirlo a piacimento attraverso la relativa tabella" & vbNewLine & _
                                        "Questo valore può essere usato come filtro di ricerca"    'ind per filtrare
    ' Shared by the three MA_MULTIMEDIA captions. Each caption differs only in its label line
    ' ("Nome File 1" to "Nome File 3").
    Dim strINDPERMULTIMEDIA As String = "Nome del file Immagine, Scheda tecnica o altro contenuto utile alla produzione"  'indicazione per i files legati al multimedia
    ' Appended to the three MA_PPROD_ production-plan fields: reparto, terzista and the explode
    ' flag.
    Dim strPROPRODUZIONE As String = "Parametro che serve per pianificarne la produzione e automatizzare il 'Piano Produzione'"
    ' Three-line text shared by MA_DERIV_COD, MA_DERIV_VAR and MA_DERIV_QTA, which together
    ' describe one derivation source: code, variant and quantity.
    Dim strINDDERIVAZIONE As String = "Il codice di derivazione è una materia prima o un prodotto grezzo da cui ha origine la produzione dell'articolo" & vbNewLine & _
                                      "Di solito questa opzione è alternativa alla distinta base che prevede di assemblare più componenti per crearne un prodotto finito" & vbNewLine & _
                                      "Il concetto può essere visto anche come alternativo alla distinta base di un solo componente"
    ' Used by the MA_TC_TAGLIE and MA_TC_COLORI captions only. The other MA_TC_ fields carry their
    ' own archive-only text.
    Dim strTCTABELLEOLOR As String = "Le cartelle con i colori e le taglie disponibili devono essere inserite in 'Gestione Tabelle'"

    ' Assigned and read only inside the CaricaForm branch below. In every other mode it stays
    ' unset and unused.
    Dim strCODARTICOLO As String  ' indice
    '
    If (TIPO = ClsB_Base.DBClass.TipoTrattaCampi.CaricaForm) Then
      ' MA_COD does not appear in any TrattaCampi call in this method. The key therefore reaches
      ' _Codice only through this branch, and only when TIPO is CaricaForm.
      strCODARTICOLO = Conv(DBR_Salva.FieldValue("MA_COD"), vbString, "")   'non scrivo mai prima di aver verificato la chiave
      ' This runs before any field is handled, so _Codice already matches the loaded record while
      ' the rest of the calls execute. The assignment is skipped when the key is already equal.
      If (_Codice <> strCODARTICOLO) Then
        _Codice = strCODARTICOLO
      End If
    End If
    '
    TrattaCampi(TIPO, ListFields, "MA_DESCRI", Descri, _
                "", 50, "Descrizione" & vbNewLine & _
                "La descrizione indicata può comparire sulla stampa dei documenti")
    ' Like the MA_DESCRI call above, most calls follow one shape: mode, field list, column name,
    ' bound member, a literal of the member's type, a number, and a caption. The literal is "" for
    ' text, 0 for numbers, True/False for flags, or Now/Year(Now) for dates. The caption's first
    ' line is a short label and its later lines are help text.
    TrattaCampi(TIPO, ListFields, "MA_DESAGG", DesAgg, _
                "", 32000, "Descrizione Aggiuntiva" & vbNewLine & _
                "La aggiuntiva compare nella stampa dei documenti" & vbNewLine & _
                "Può anche essere utilizzati come valori per la ricerca del contenuto")
    '--------------------NOTE VARIE ----------------------------
    TrattaCampi(TIPO, ListFields, "MA_CODBAR", CodBar, _
                "", 18, "Codice Barre" & vbNewLine & _
                "Codice a barre presente sulla confezione del prodotto" & vbNewLine & _
                "Se nelle 'Impostazioni' è stata attivata la gestione dei codici a barre" & vbNewLine & _
                "potrà essere inserito il codice a barre anzichè il codice articolo")
    ' This column and MA_LISTA_COD_ALT each keep several codes in one text column, one per line.
    ' That format is stated only in the caption; nothing in this method checks it.
    TrattaCampi(TIPO, ListFields, "MA_LISTA_EAN_ALT", LISTA_EANAlt, _
                "", 32000, "Cod.EAN Alternativi" & vbNewLine & _
                "Lista dei codici a barre riguardante lo stesso prodotto" & vbNewLine & _
                "presenti su confezioni speciali (natalizie o offerte)" & vbNewLine & _
                "Indicare un solo codice EAN per riga senza altri parametri")
    TrattaCampi(TIPO, ListFields, "MA_LISTA_COD_ALT", LISTA_CodiciSostituzione, _
                "", 32000, "Codici per Sostituzione" & vbNewLine & _
                "Lista dei codici che possono essere proposti in sostituzione dell'articolo" & vbNewLine & _
                "in caso di indisponibilità o scelta alternativa" & vbNewLine & _
                "Indicare un solo codice per ogni riga senza altri parametri")
    '
    TrattaCampi(TIPO, ListFields, "MA_NOTE", NOTE, _
                "", 32000, "Note" & vbNewLine & _
                "Note interne con cui segnalare le caratteristiche del prodotto" & vbNewLine & _
                "Non compaiono su documenti o altri report che possono essere diffusi all'esterno")
    ' The size comes from GBL_NCHRDESCRBREVE instead of a literal. Changing that value affects
    ' this field without touching this method.
    TrattaCampi(TIPO, ListFields, "MA_DESCRBREVE", DescrBreve, _
                "", GBL_NCHRDESCRBREVE, "Descrizione Breve" & vbNewLine & _
                "Descrizione riportata sulla stampa delle etichette")
    TrattaCampi(TIPO, ListFields, "MA_NOTEETICH", NOTEETICH, _
                "", 32000, "Note da stampare sulle etichette" & vbNewLine & _
                "Note che devono essere riportate sulla stampa delle etichette")
    '--------------------UNITA' DI MISURA---------------------------
    TrattaCampi(TIPO, ListFields, "MA_UNMIS1", UnMis1, _
                "N", 3, "U.M" & vbNewLine & strCausaleInv)
    ' UnMis1 is given "N" while every other plain text field here is given "". UnMis2 has no such
    ' value, matching the caption's statement that only the first unit is mandatory for stock.
    TrattaCampi(TIPO, ListFields, "MA_UNMIS2", UnMis2, _
                "", 3, "U.M.2" & vbNewLine & strCausaleInv)
    ' A zero coefficient is what a fresh record starts with. Any conversion from UnMis2 to UnMis1
    ' elsewhere has to cope with 0.
    TrattaCampi(TIPO, ListFields, "MA_COEFFCONV", CoeffConv, _
                0, 5, "Coefficiente Conversione" & vbNewLine & strCausaleInv)
    '------------------- CLASSIFICAZIONI SUDDIVISIONI --------------------
    TrattaCampi(TIPO, ListFields, "MA_TIPO", TipoArt, _
                "", 15, "Tipo Articolo" & vbNewLine & _
                "Indica un tipo di prodotto che solitamente tende a differenziare i prodotti finiti dai componenti" & vbNewLine & _
                strINDPERFILTRARE)
    '
    TrattaCampi(TIPO, ListFields, "MA_FAMIGLIA", Famiglia, _
                "", 18, "Famiglia" & vbNewLine & _
                "Identifica la famiglia del prodotto che normalmente corrisponde ad un settore merceologico" & vbNewLine & _
                strINDPERFILTRARE)
    ' Famiglia and Categ both have size 18, while Tipo above has 15. Each one ends with the shared
    ' filter hint.
    TrattaCampi(TIPO, ListFields, "MA_CATEG", Categ, _
                "", 18, "Categoria" & vbNewLine & _
                "Solitamente la categoria viene usata come 'sottofamiglia'" & vbNewLine & _
                strINDPERFILTRARE)
    TrattaCampi(TIPO, ListFields, "MA_CODRFID", CodRFID, _
                "", 20, "Cod.RFID" & vbNewLine & _
                "Il codice RFID può essere applicato al prodotto per riconoscerne il codice in prossimità" & vbNewLine & _
                "Usato per automazioni di magazzino")
    ' The caption is built from two literals joined with & on the same line, so the text reads as
    ' one line after the label.
    TrattaCampi(TIPO, ListFields, "MA_UBICAZIONE", Ubicazione, _
                "", 50, "Ubicazione" & vbNewLine & _
                "Può assumere significati diversi" & " anche se la sua natura originale tende ad identificare l'ubicazione sugli scaffali")
    TrattaCampi(TIPO, ListFields, "MA_CODREPARTO", Reparto, _
                "", 3, "Cod.Reparto" & vbNewLine & _
                "Reparto di appartenenza del prodotto")
    ' This is a description column from another table (TA_REPARTO), not an MA_ column. It passes a
    ' table name and True after an omitted argument. The same column name TA_DESCRI is used again
    ' for Esenzione and Gruppo Merceologico; only the table argument distinguishes the three.
    TrattaCampi(TIPO, ListFields, "TA_DESCRI", Reparto_Desc, _
                "", 30, "Reparto", "TA_REPARTO", , True)
    '----------------- GIORNI ------------------------
    TrattaCampi(TIPO, ListFields, "MA_GG_SCAD", GG_SCAD, _
                0, 11, "GG. Scadenza" & vbNewLine & _
                "Periodo di scadenza proposto dal sistema durante il carico di magazzino e modificabile durante l'inserimento" & vbNewLine & _
                "Questo dato è importante per la rintracciabilità alimentare e per i settori in cui i prodotti sono deperibili" & vbNewLine & _
                "Per i settori in cui non vi è scadenza dei materiali o lo scarto avviene 'a vista' si consiglia di impostare un periodo molto lungo (es. 1000 gg)")
    ' The day counts use 0 as their start value. Both this field and MA_GG_SCAD pass 11 as the
    ' number after it, as the other integer-like quantities do.
    TrattaCampi(TIPO, ListFields, "MA_GG_PRODUZIONE", GG_PRODUZIONE, _
                0, 11, "GG. Necessari x Produzione" & vbNewLine & _
                "I giorni necessari per la produzione sono importanti per definire un corretto piano di produzione" & vbNewLine & _
                "Rappresenta i giorni mediamente necessari per produrre un pezzo dal momento in cui sono presenti tutti i suoi componenti" & vbNewLine & _
                "Deve prevedere nel limite del possibile anche situazioni anomale come" & vbNewLine & _
                "ritardi di lavorazione, sovraccarichi di lavoro, guasti, scioperi, ecc.")
    '----------------- DATI PER IMBALLO --------------------------
    Dim strPackaging As String = "Valori usati per il packaging possono essere utilizzati da funzioni di automazione"
    ' strPackaging is declared just above, in the middle of the method, and is used only by these
    ' three packaging calls.
    TrattaCampi(TIPO, ListFields, "MA_PEZZIXCARTONE", PezziXCartone, _
                0, 11, "Pezzi X Cartone" & vbNewLine & strPackaging)
    TrattaCampi(TIPO, ListFields, "MA_CARTONIXSTRATO", CartoniXStrato, _
                0, 11, "Cartoni X Strato" & vbNewLine & strPackaging)
    TrattaCampi(TIPO, ListFields, "MA_STRATOXPALLET", StratiXPallet, _
                0, 11, "Strati X Pallet" & vbNewLine & strPackaging)
    '----------------- DATI PER VOLUME E PESO ----------------------------------
    Dim strPesoEVol As String = "Valori per determinare volume e peso sono utilizzati per diverse funzioni di automazione"
    ' The volume and weight block shares strPesoEVol. MA_PESOSPECIFICO and MA_TARA add their own
    ' lines before it.
    TrattaCampi(TIPO, ListFields, "MA_PESOUNIT", PESOUNIT, _
                0, 11, "Peso Unitario" & vbNewLine & strPesoEVol)
    TrattaCampi(TIPO, ListFields, "MA_LARGHEZZA", Larghezza, _
                0, 11, "Larghezza" & vbNewLine & strPesoEVol)
    TrattaCampi(TIPO, ListFields, "MA_LUNGHEZZA", Lunghezza, _
                0, 11, "Lunghezza" & vbNewLine & strPesoEVol)
    TrattaCampi(TIPO, ListFields, "MA_ALTEZZA", Altezza, _
                0, 11, "Altezza" & vbNewLine & strPesoEVol)
    TrattaCampi(TIPO, ListFields, "MA_DIAMETRO", Diametro, _
                0, 11, "Diametro" & vbNewLine & strPesoEVol)
    TrattaCampi(TIPO, ListFields, "MA_PESOSPECIFICO", PesoSpecifico, _
                0, 11, "Peso Specifico" & vbNewLine & _
                "Il valore può essere espresso in gr o in ml e può essere utilizzato per determinare il peso unitario" & vbNewLine & _
                strPesoEVol)
    TrattaCampi(TIPO, ListFields, "MA_TARA", Tara, _
                0, 11, "Tara" & vbNewLine & _
                "Ai fini dal calcolo del Contributo Conai, qualora esso non sia determinato da un costo unitario predefinito," & vbNewLine & _
                "la tara (unitaria) verrà moltiplicata per il Costo X Tonnellata definita nella tabella dell'imballo." & strPesoEVol)
    ' The percentage fields (this one and MA_IVA) pass 5 instead of the 11 used by the other
    ' numeric fields.
    TrattaCampi(TIPO, ListFields, "MA_PERCCALOPESO", PercCaloPeso, _
                0, 5, "% Calo Peso" & vbNewLine & strPesoEVol)
    '----------------- CONTABILITA' --------------------------------------------------
    TrattaCampi(TIPO, ListFields, "MA_IVA", IVA, _
                0, 5, "% Iva" & vbNewLine & _
                "Aliquota IVA che viene applicata in automatico (ma modificabile) durante la generazione dei documenti e delle scritture contabili" & vbNewLine & _
                "Deve essere indicata solo se diversa dal regime di IVA ordinario")
    ' The exemption code is paired with the TA_DESCRI/TA_ESENZ call that follows, which brings in
    ' its description.
    TrattaCampi(TIPO, ListFields, "MA_ESENZ", Esenz, _
                "", 3, "Cod.Esenzione" & vbNewLine & _
                "Causale di esenzione, sarà usato in automatico (ma modificabile) al momento della registrazione dei documenti e delle scritture contabili" & vbNewLine & _
                "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella")
    ' Second use of column TA_DESCRI, told apart from the Reparto one only by the TA_ESENZ table
    ' argument.
    TrattaCampi(TIPO, ListFields, "TA_DESCRI", Esenz_Desc, _
                "", 30, "Esenzione", "TA_ESENZ", , True)
    '-------------------------- DATI PER ACQUISTI ------------------------------------
    TrattaCampi(TIPO, ListFields, "MA_COSTO", Costo, _
                0, 11, "Costo" & vbNewLine & _
                "Prezzo di acquisto o valore della produzione", , , , , GetGBL_FORMAT_DOUBLE_S())
    ' Costo is the only field that passes a value from GetGBL_FORMAT_DOUBLE_S() through a later
    ' optional argument, with four omitted arguments in between.
    TrattaCampi(TIPO, ListFields, "MA_FORN", Forn, _
                "", 5, "Cod.Forn" & vbNewLine & _
                "Rappresenta il fornitore abituale del prodotto " & vbNewLine & _
                "che non deve essere necessariamente quello che applica le condizioni migliori" & vbNewLine & _
                "Il valore del prodotto corrisponde al prezzo da lui applicato")
    ' The supplier's name comes from AN_RAGSOC in AN_ANAG and is paired with MA_FORN just above,
    ' the same way the TA_DESCRI lookups pair with their codes.
    TrattaCampi(TIPO, ListFields, "AN_RAGSOC", Forn_Desc, _
                "", 30, "Fornitore Abituale", "AN_ANAG", , True)
    '------------------------ CONTABILITA' -----------------------------------------
    TrattaCampi(TIPO, ListFields, "MA_CONTRVEN", ContrVen, _
                 Gea.GetGBL_CONTRVEN, 9, "Contr.Vendite" & vbNewLine & _
                 "Conto di Prima Nota solitamente da utilizzare" & vbNewLine & _
                 "Viene ricavato dalla scheda dell'articolo e se non presente dalla scheda cliente/fornitore" & vbNewLine & _
                 "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbNewLine & _
                 "Potrà essere modificato durante la registrazione del documento stesso")
    ' The start value comes from a Gea getter evaluated on every call, not from a literal. It
    ' follows whatever that global returns at the moment TrattaCampi runs.
    TrattaCampi(TIPO, ListFields, "MA_CONTRACQ", ContrAcq, _
                 Gea.GetGBL_CONTRACQ, 9, "Contr.Acquisti" & vbNewLine & _
                 "Conto di Prima Nota solitamente da utilizzare" & vbNewLine & _
                 "Viene ricavato dalla scheda dell'articolo e se non presente dalla scheda cliente/fornitore" & vbNewLine & _
                 "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbNewLine & _
                 "Potrà essere modificato durante la registrazione del documento stesso")
    TrattaCampi(TIPO, ListFields, "MA_CONTRLAV", ContrLav, _
                 Gea.GetGBL_CONTRVEN, 9, "Contr.Lavorazioni" & vbNewLine & _
                 "Conto di Prima Nota solitamente da utilizzare" & vbNewLine & _
                 "Viene ricavato dalla scheda dell'articolo e se non presente dalla scheda cliente/fornitore" & vbNewLine & _
                 "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbNewLine & _
                 "Potrà essere modificato durante la registrazione del documento stesso")
    '--------------- FLAGS ----------------------------------------------
    TrattaCampi(TIPO, ListFields, "MA_DESAGGINDOC", DESAGGINDOC, _
                True, 32000, "Descr.Aggiuntiva su documenti" & vbNewLine & _
                "Inserisce la descrizione aggiuntiva nella stampa dei documenti")
    ' The flags use False as their start value, except MA_DESAGGINDOC and MA_PPROD_ESPLODERE,
    ' which start as True.
    TrattaCampi(TIPO, ListFields, "MA_NONATTIVO", NonAttivo, _
                False, 10, "Non Attivo" & vbNewLine & _
                "Le registrazioni non attive non compaiono nelle ricerche" & vbNewLine & _
                "Rimangono per compatibilità con vecchi documenti e possono essere utilizzate")
    TrattaCampi(TIPO, ListFields, "MA_NOMOVMAG", NoMovMag, _
                False, 10, "Non Movimenta Magazzino" & vbNewLine & _
                "Anche se presente su Documento Di Trasporto non deve essere movimentato il magazzino" & vbNewLine & _
                "Può identificare articoli virtuali o la cui movimentazione avviene con altri sistemi o personalizzazioni")
    ' RIGHEACORPO is a flag, yet it passes 32000 as its number, like MA_DESAGGINDOC. The other
    ' flags pass 10.
    TrattaCampi(TIPO, ListFields, "MA_RIGHEACORPO", RIGHEACORPO, _
                False, 32000, "Totale a Corpo su DDT" & vbNewLine & _
                "Indica che l'articolo non deve essere riportato sul documento da inviare al cliente" & vbNewLine & _
                "ma deve essere raggruppato con l'articolo padre" & vbNewLine & _
                "Questo anche al momento dell'importazione di ordini di lavorazione")
    '----------------- GIACENZE ----------------------------
    TrattaCampi(TIPO, ListFields, "MA_LOTTOMIN", QTAMIN_ACQUISTO, _
                0, 11, "Lotto Minimo di riordino" & vbNewLine & _
                "Quantità minima acquistabile (pezzi in confezione o minuteria)")
    TrattaCampi(TIPO, ListFields, "MA_QTAMIN_FATTURABILE", QTAMIN_FATTURABILE, _
                0, 11, "Lotto minimo di Vendita" & vbNewLine & _
                "Quantità minima che può essere venduta in una singola fattura (pezzi in confezione o minuteria)")
    ' The quantity is bound to a member of the GIACMIN object rather than to a plain property of
    ' this class.
    TrattaCampi(TIPO, ListFields, "MA_GIACMIN", GIACMIN.Qta, _
                0, 11, "Giacenza minima" & vbNewLine & _
                "Giacenza Minima che deve essere sempre presente a magazzino")
    ' Only the column and the member are passed; no start value, number or caption is given.
    ' MA_GIACMIN_TC relies entirely on TrattaCampi's optional-argument defaults.
    TrattaCampi(TIPO, ListFields, "MA_GIACMIN_TC", GIACMIN.Qta_TC)
    '
    TrattaCampi(TIPO, ListFields, "MA_IMPCOBAT", ImportoConaiCobat, _
                0, 11, "Importo Contributo CONAI" & vbNewLine & _
                "Costo unitario del contributo CONAI" & vbNewLine & _
                "L'importo è riferito al singolo pezzo o valorizzato in base all'Unità di Misura" & vbNewLine & _
                "Pertanto se l'imballo oggetto di contributo è un contenitore di diverse quantità di prodotto, il valore unitario ne è il quoziente" & vbNewLine & _
                "Qualora non presente viene calcolato in base al Costo x Tonnellata associato al tipo di imballo")
    ' Together with MA_IMPCOBAT above and MA_TARA, this supplies the inputs named in the CONAI
    ' help texts: a unit amount, or failing that the tare and the packaging type.
    TrattaCampi(TIPO, ListFields, "MA_TIPOIMBALLO", TipoImballo, _
                "", 20, "Tipo Imballo" & vbNewLine & _
                "Imballo con cui è confezionato il prodotto e che serve a determinare il costo del cotributo CONAI")
    '
    TrattaCampi(TIPO, ListFields, "MA_CALCOLAVALORE_DAQUOTAZIONE", CALCOLAVALORE_DAQUOTAZIONE, _
                 False, 10, "Calcola Valore Da Quotazione" & vbNewLine & _
                 "Calcola il Prezzo Vendita in base alle quotazioni delle materie prime")
    ' The pricing flags (this one, the one above and the two below) all start as False.
    TrattaCampi(TIPO, ListFields, "MA_CALCOLAPREZZOV_DAVALORE", CALCOLAPREZZOV_DAVALORE, _
                 False, 10, "Calcola Prezzo Vendita da Valore" & vbNewLine & _
                 "Calcola il Prezzo Vendita in base al prezzo di acquisto o al valore della produzione")
    ' This and the next flag choose between a percentage markup and a fixed-amount markup. This
    ' method does not enforce that they exclude each other.
    TrattaCampi(TIPO, ListFields, "MA_CALCOLAPREZZOV_DAVAL_RICARICO_PERC", CALCOLAPREZZOV_DAVAL_RICARICO_PERC, _
                 False, 10, "Pr.Ven.: % Ricarico su val." & vbNewLine & _
                 "Calcola il Prezzo Vendita come ricarico in percentuale sul prezzo di acquisto o sul valore della produzione")
    TrattaCampi(TIPO, ListFields, "MA_CALCOLAPREZZOV_DAVAL_RICARICO_IMPORTO", CALCOLAPREZZOV_DAVAL_RICARICO_IMPORTO, _
                 False, 10, "Pr.Ven.: Imp.Ricarico su val. " & vbNewLine & _
                 "Calcola il Prezzo Vendita come ricarico l'importo sul prezzo di acquisto o sul valore della produzione")
    '---------------- BLOCCO MULTIMEDIA ------------------------------
    TrattaCampi(TIPO, ListFields, "MA_MULTIMEDIA1", MULTIMEDIA1, _
                "", 90, "Nome File 1" & vbNewLine & _
                strINDPERMULTIMEDIA)
    ' The three file-name fields are identical apart from the column, the member and the label
    ' number.
    TrattaCampi(TIPO, ListFields, "MA_MULTIMEDIA2", MULTIMEDIA2, _
                "", 90, "Nome File 2" & vbNewLine & _
                strINDPERMULTIMEDIA)
    TrattaCampi(TIPO, ListFields, "MA_MULTIMEDIA3", MULTIMEDIA3, _
                "", 90, "Nome File 3" & vbNewLine & _
                strINDPERMULTIMEDIA)
    ' lingua 1
    TrattaCampi(TIPO, ListFields, "MA_DESCRIGB", DescriGB, "", 50)
    ' The language fields pass no caption at all, only a start value and a number. The 50/32000
    ' sizes repeat those of MA_DESCRI/MA_DESAGG.
    TrattaCampi(TIPO, ListFields, "MA_DESAGGGB", DesAggGB, "", 32000)
    ' lingua 2
    TrattaCampi(TIPO, ListFields, "MA_DESCRID", DescriD, "", 50)
    ' Second language pair; the same shape as the first.
    TrattaCampi(TIPO, ListFields, "MA_DESAGGD", DesAggD, "", 32000)
    ' lingua 3
    TrattaCampi(TIPO, ListFields, "MA_DESCRIF", DescriF, "", 50)
    ' Third language pair.
    TrattaCampi(TIPO, ListFields, "MA_DESAGGF", DesAggF, "", 32000)
    ' lingua 4
    TrattaCampi(TIPO, ListFields, "MA_DESCRIE", DescriE, "", 50)
    ' Fourth language pair.
    TrattaCampi(TIPO, ListFields, "MA_DESAGGE", DesAggE, "", 32000)
    '----------------- DATI PER IL PIANO PRODUZIONE ------------------------------------------------
    '----------- TAG STRUTTURA PER IL PIANO PRODUZIONE ------------------------------------------------
    TrattaCampi(TIPO, ListFields, "MA_PPROD_DALRIVIK", PPROD_DALRIVIK, _
                "", 5, "Reparto Assemblaggio" & vbNewLine & _
                "E' il reparto dove solitamente avviene la produzione" & vbNewLine & _
                strPROPRODUZIONE)
    ' Same shape as MA_PPROD_DALRIVIK: a five-character code followed by the shared
    ' production-plan text.
    TrattaCampi(TIPO, ListFields, "MA_PPROD_TERZISTA", PPROD_Terzista, _
                "", 5, "Terzista Assemblaggio" & vbNewLine & _
                "E' il fornitore terzo presso il quale solitamente avviene la produzione" & vbNewLine & _
                strPROPRODUZIONE)
    ' This flag starts as True, so new articles are included in automatic production planning
    ' unless it is switched off.
    TrattaCampi(TIPO, ListFields, "MA_PPROD_ESPLODERE", PPROD_ESPLODERE, _
                 True, 32000, "Esplodere su Piano Produzione" & vbNewLine & _
                 "Se attivato ne pianifica la produzione o il riordino dell'articolo in automatico nel momento in cui necessario" & vbNewLine & _
                 "al netto di una giacenza o di un ordine di fornitura già in evasione" & vbNewLine & _
                 "Se disattivato l'operatore ne deve gestire l'approvvigionamento in autonomia" & vbNewLine & _
                 strPROPRODUZIONE)
    '
    '----------- TAG DERIVAZIONE PER IL PIANO PRODUZIONE ------------------------------------------------
    TrattaCampi(TIPO, ListFields, "MA_DERIV_COD", Cicli_Deriv_Cod, _
                 "", 18, "Articolo di Derivazione" & vbNewLine & strINDDERIVAZIONE)
    ' The variant is kept in its own four-character column next to the derivation code. Both are
    ' needed to identify the source article.
    TrattaCampi(TIPO, ListFields, "MA_DERIV_VAR", Cicli_Deriv_Var, _
                "", 4, "Variante Articolo di Derivazione" & vbNewLine & strINDDERIVAZIONE)
    ' Quantity of the derivation article, numeric with start value 0.
    TrattaCampi(TIPO, ListFields, "MA_DERIV_QTA", Cicli_Deriv_Qta, _
                0, 11, "Quantità Articolo di Derivazione" & vbNewLine & strINDDERIVAZIONE)
    '------------------- DATI PER TAGLIE & COLORI -------------------------------------------
    TrattaCampi(TIPO, ListFields, "MA_TC_ANNO", TC_Anno, _
                Year(Now), 4, "Anno" & vbNewLine & _
                "Utilizzato solo con finalità di archivio o in funzioni personalizzate")
    ' Year(Now) is evaluated on every call and gives the current four-digit year, which fits the 4
    ' passed after it.
    TrattaCampi(TIPO, ListFields, "MA_TC_STAGIONE", TC_Stagione, _
                "", 20, "Stagione" & vbNewLine & _
                "Utilizzato solo con finalità di archivio o in funzioni personalizzate")
    TrattaCampi(TIPO, ListFields, "MA_TC_LINEA", TC_Linea, _
                "", 20, "Linea" & vbNewLine & _
                "Utilizzato solo con finalità di archivio o in funzioni personalizzate")
    ' Taglie and Colori store a table reference of at most 20 characters. The caption points the
    ' user to where the values must be defined.
    TrattaCampi(TIPO, ListFields, "MA_TC_TAGLIE", TC_Taglie, _
                "", 20, "Taglie" & vbNewLine & _
                strTCTABELLEOLOR)
    TrattaCampi(TIPO, ListFields, "MA_TC_COLORI", TC_Colori, _
                "", 20, "Colori" & vbNewLine & _
                strTCTABELLEOLOR)
    ' Composizione and Materiale are 32000-sized free text, as their archive-only captions
    ' describe.
    TrattaCampi(TIPO, ListFields, "MA_TC_COMPOSIZ", TC_Composiz, _
                "", 32000, "Composizione" & vbNewLine & _
                "Utilizzato solo con finalità di archivio o in funzioni personalizzate")
    TrattaCampi(TIPO, ListFields, "MA_TC_MATERIALE", TC_Materiale, _
                "", 32000, "Materiale" & vbNewLine & _
                "Utilizzato solo con finalità di archivio o in funzioni personalizzate")
    '---------------- DATI GRANDI DISTRIBUZIONI -----------------------
    TrattaCampi(TIPO, ListFields, "MA_GD_LISTINOVENDITA_NONMODIF", ListinoNonModif, _
                False, 10, "Listino Vendita non modificabile" & vbNewLine & _
                "Inibisce la modifica nei listini di Vendita")
    ' Paired with the following TA_DESCRI call on TA_GD_GRMERCEOLOGICO, the third lookup that
    ' reuses that column name.
    TrattaCampi(TIPO, ListFields, "MA_GD_CODGRMERCEOLOGICO", GRMERCEOLOGICO, _
                "", 5, "Cod.Gr.Merceologico" & vbNewLine & _
                "Gruppo Merceologico a cui appartiene l'articolo")
    TrattaCampi(TIPO, ListFields, "TA_DESCRI", GRMERCEOLOGICO_Desc, _
                "", 30, "Gruppo Merceologico", "TA_GD_GRMERCEOLOGICO", , True)
    '
    TrattaCampi(TIPO, ListFields, "MA_GD_CODBILANCIA", BILANCIA, _
                "", 3, "Bilancia" & vbNewLine & _
                "Codice della bilancia a cui è associato l'articolo")
    ' Bilancia and Tasto Bilancia are both three-character codes.
    TrattaCampi(TIPO, ListFields, "MA_GD_CODTASTO_BILANCIA", TASTO_BILANCIA, _
                "", 3, "Tasto Bilancia" & vbNewLine & _
                "Codice del tasto della bilancia a cui è associato l'articolo")
    '---------------- DIPARTIMENTI --------------------------------------------
    TrattaCampi(TIPO, ListFields, "MA_GD_CODDIPARTIMENTO", GD_CODDIPARTIMENTO, _
                "", 5, "Cod.Dipartimento")
    ' The department codes carry only a label, with no help lines.
    TrattaCampi(TIPO, ListFields, "MA_GD_CODSUBDIPARTIMENTO", GD_CODSUBDIPARTIMENTO, _
                "", 5, "Cod.SubDipartimento")
    ' Another multi-line list field of size 32000, like the MA_LISTA_ columns.
    TrattaCampi(TIPO, ListFields, "MA_GD_LISTA_ASSORTIMENTI", GD_LISTA_ASSORTIMENTI, _
                "", 32000, "Lista Assortimenti")
    '
    If (TIPO = ClsB_Base.DBClass.TipoTrattaCampi.RiempiLista) Then
      ' Blob is emptied first, so its packed content comes only from the six CopiaInBlob calls
      ' that follow. This happens before the MA_BLOB call, so that call sees the freshly packed
      ' text.
      Blob = ""
      ' These key strings must match the ones passed to CopiaDaBlob below exactly, for example
      ' "GG_Approvvigionamento". A renamed key on one side alone leaves the property unread on
      ' load.
      CopiaInBlob("GG_Approvvigionamento", GG_APPROVVIGIONAMENTO)
      CopiaInBlob("GG_Evasione", GG_EVASIONE)
      CopiaInBlob("FPA_CodiceTipo", FPA_CodiceTipo)
      CopiaInBlob("FPA_CodiceValore", FPA_CodiceValore)
      CopiaInBlob("PercRifatturazione", PercRifatturazione)
      CopiaInBlob("QtaUMXConfez", QtaUMXConfez)
    End If
    ' This sits between packing (RiempiLista) and unpacking (CaricaForm). Moving it would make the
    ' first branch pack too late, or the second unpack before Blob is loaded. No start value or
    ' number is passed.
    TrattaCampi(TIPO, ListFields, "MA_BLOB", Blob, , , "Varie")
    '
    If (TIPO = ClsB_Base.DBClass.TipoTrattaCampi.CaricaForm) Then
      ' Runs only after MA_BLOB has been handled in CaricaForm, so Blob holds the record's text
      ' here. The Conv target type for each key (vbInteger, vbString, vbSingle) must agree with
      ' the property it assigns.
      GG_APPROVVIGIONAMENTO = Conv(CopiaDaBlob("GG_Approvvigionamento"), vbInteger)
      GG_EVASIONE = Conv(CopiaDaBlob("GG_Evasione"), vbInteger)
      FPA_CodiceTipo = Conv(CopiaDaBlob("FPA_CodiceTipo"), vbString)
      FPA_CodiceValore = Conv(CopiaDaBlob("FPA_CodiceValore"), vbString)
      PercRifatturazione = Conv(CopiaDaBlob("PercRifatturazione"), vbSingle)
      ' QtaUMXConfez and PercRifatturazione are the two Single values in the blob.
      ' GG_APPROVVIGIONAMENTO and GG_EVASIONE are read as Integer.
      QtaUMXConfez = Conv(CopiaDaBlob("QtaUMXConfez"), vbSingle)
    End If
    '--------------- BLOCCO JOLLY --------------------------
    TrattaCampi(TIPO, ListFields, "MA_JOLLY1", Jolly.J1, "", 50, GetGBL_MAJOLLY(1, True))
    ' The ten jolly columns map in order to Jolly.J1 to J10. Each one's caption comes from
    ' GetGBL_MAJOLLY with the same index, so index n must match both the column suffix and the
    ' member.
    TrattaCampi(TIPO, ListFields, "MA_JOLLY2", Jolly.J2, "", 50, GetGBL_MAJOLLY(2, True))
    TrattaCampi(TIPO, ListFields, "MA_JOLLY3", Jolly.J3, "", 50, GetGBL_MAJOLLY(3, True))
    TrattaCampi(TIPO, ListFields, "MA_JOLLY4", Jolly.J4, "", 50, GetGBL_MAJOLLY(4, True))
    TrattaCampi(TIPO, ListFields, "MA_JOLLY5", Jolly.J5, "", 50, GetGBL_MAJOLLY(5, True))
    TrattaCampi(TIPO, ListFields, "MA_JOLLY6", Jolly.J6, "", 50, GetGBL_MAJOLLY(6, True))
    TrattaCampi(TIPO, ListFields, "MA_JOLLY7", Jolly.J7, "", 50, GetGBL_MAJOLLY(7, True))
    TrattaCampi(TIPO, ListFields, "MA_JOLLY8", Jolly.J8, "", 50, GetGBL_MAJOLLY(8, True))
    TrattaCampi(TIPO, ListFields, "MA_JOLLY9", Jolly.J9, "", 50, GetGBL_MAJOLLY(9, True))
    ' Last jolly field. The DATAULTMOD call that follows uses Now as its start value and, unlike
    ' most calls, has a caption with only a label.
    TrattaCampi(TIPO, ListFields, "MA_JOLLY10", Jolly.J10, "", 50, GetGBL_MAJOLLY(10, True))
    '
    TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")
  End Sub

End Class
