' Declares every column of the anagraphic record as one TrattaCampi call that links a column name
' to a class member, a default value, a length and a help text. The TIPO mode passed in is handed
' unchanged to every call, so the same ordered list serves the Scrittura, SOLOLetturaDaBlob,
' Costruzione, SOLOLetturaCampiNonDB and MakeObject passes alike. Secondary values have no column
' of their own and travel inside the single AN_BLOB text column under fixed key names. When
' writing, the blob is built before AN_BLOB is handled; in SOLOLetturaDaBlob mode it is unpacked
' right after. Extra entries re-use AN_RAGSOC, TA_DESCRI or TA_BANCA with a table alias and a
' trailing True, each placed right after the code column it belongs to.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.SQLDB
Imports ClsB_Base.UserControls.ucDatiDocumenti

Partial Public Class Anag
    Inherits DBClass

    ''' <summary>
    ''' Each call below gets the same TIPO and ListFields, so which entries exist and in what order
    ''' never depends on the mode; only the two If blocks and the final Select vary the work per
    ''' mode. The usual argument order is column name, member, default, length, help text. The
    ''' default's literal follows the member's kind: "" for text, 0 for amounts and percentages,
    ''' True/False for flags, an enum member for enums, and a date or Now for dates.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

        '   ATTENZIONE:
        '       Questa procedura deve contenere LO STESSO elenco di campi
        '       inseriti in "CaricaRecordset". Inoltre dovranno essere PER TUTTI
        '       definiti gli elementi della struttura DatiAnag e DatiAnagSL se presenti

        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", DatiAnag.RagSoc, "", 30, "Ragione sociale" & vbCrLf &
                    "Indicare i dati anagrafici dell'azienda" & vbCrLf &
                    "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili")
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC2", DatiAnag.RagSoc2, "", 30, "Ragione sociale (2)")
        ' The address part of DatiAnag (Indi, Indi2, CAP, Zip, Com, Prov, Naz) is mirrored further
        ' down for DatiAnagSL under the same column names with an SL suffix, e.g. AN_INDI and
        ' AN_INDISL, so an address column added here has a natural twin there.
        TrattaCampi(TIPO, ListFields, "AN_INDI", DatiAnag.Indi, "", 30, "Indirizzo")
        TrattaCampi(TIPO, ListFields, "AN_INDI2", DatiAnag.Indi2, "", 30, "Indirizzo (2)")
        ' AN_CAP takes a numeric default of 0 and no help text, while the visible label "CAP" is
        ' attached to the 10-character text column AN_ZIP on the next line; AN_CAPSL and AN_ZIPSL
        ' repeat exactly this pairing for the sede legale.
        TrattaCampi(TIPO, ListFields, "AN_CAP", DatiAnag.CAP, 0, 5)
        TrattaCampi(TIPO, ListFields, "AN_ZIP", DatiAnag.Zip, "", 10, "CAP")
        TrattaCampi(TIPO, ListFields, "AN_COM", DatiAnag.Com, "", 30, "Comune")
        TrattaCampi(TIPO, ListFields, "AN_PROV", DatiAnag.Prov, "", 2, "Provincia")
        TrattaCampi(TIPO, ListFields, "AN_NAZ", DatiAnag.Naz, "", 30, "Nazione")
        TrattaCampi(TIPO, ListFields, "AN_TELEFONO", DatiAnag.Telefono, "", 30, "Telefono")
        TrattaCampi(TIPO, ListFields, "AN_FAX", DatiAnag.Fax, "", 15, "Fax")
        TrattaCampi(TIPO, ListFields, "AN_EMAIL", DatiAnag.EMail, "", 90, "EMail")
        TrattaCampi(TIPO, ListFields, "AN_WEB", DatiAnag.Web, "", 90, "Sito Web")
        ' From Referente on, the members are plain members of the class rather than parts of
        ' DatiAnag, but they follow the same argument pattern.
        TrattaCampi(TIPO, ListFields, "AN_REFERENTE", Referente, "", 30, "Referente" & vbCrLf &
                    "Persona di riferimento all'interno della struttura del cliente/fornitore")
        TrattaCampi(TIPO, ListFields, "AN_CELLULARE", Cellulare, "", 30, "Cellulare" & vbCrLf &
                    "Telefono cellulare utilizzato dal cliente/fornitore" & vbCrLf &
                    "Di solito quello del referente")
        TrattaCampi(TIPO, ListFields, "AN_SKYPE", Skype, "", 90, "Skype")
        TrattaCampi(TIPO, ListFields, "AN_PIVA", PartitaIva, "", 15, "Partita IVA")
        TrattaCampi(TIPO, ListFields, "AN_CFIS", CodFiscale, "", 16, "Codice Fiscale")
        Dim DescrMastro As String = "Sottomastro" & vbCrLf &
            "3' e 4' carattere del conto del cliente/fornitore" & vbCrLf &
            "Se non specificato è 01 per Italiani e 02 per Esteri"
        ' Sottomastro defaults to the text "01" and has a length of 32000. The same 32000 also
        ' appears for the Ites enum, the FornDiServizi_F flag, AN_BLOB, AN_NOTE and the other long
        ' text columns, so in this list 32000 is not tied to one data type.
        TrattaCampi(TIPO, ListFields, "AN_SOTTOMASTRO", Sottomastro, "01", 32000, DescrMastro)
        ' AN_CLIENTE and AN_FORNITORE both take True as default and AN_NONATTIVO takes False, so
        ' wherever the defaults are applied the record starts as customer, supplier and active at
        ' once.
        TrattaCampi(TIPO, ListFields, "AN_CLIENTE", Cliente, True, 10, "Cliente" & vbCrLf &
                    "Identifica l'anagrafica come soggetto a cui possono essere emesse fatture" & vbCrLf &
                    "Crea un conto di prima nota")
        TrattaCampi(TIPO, ListFields, "AN_FORNITORE", Fornitore, True, 10, "Fornitore" & vbCrLf &
                    "Identifica l'anagrafica come soggetto da cui possono essere ricevute fatture" & vbCrLf &
                    "Crea un conto di prima nota")
        TrattaCampi(TIPO, ListFields, "AN_NONATTIVO", NonAttivo, False, 10, "Non Attivo" & vbCrLf &
                    "Le registrazioni non attive non compaiono nelle ricerche" & vbCrLf &
                    "Rimangono per compatibilità con vecchi documenti e possono essere utilizzate")
        ' Enum members get an enum value as default: Ites starts as GEA_AnagraficaITES.Italiana,
        ' and RAGGRBOLLE, MEZZO and MEZZO_F further down use their own enums the same way.
        TrattaCampi(TIPO, ListFields, "AN_ITES", Ites, GEA_AnagraficaITES.Italiana, 32000, "Regione di Appartenenza" & vbCrLf &
                    "Serve a creare registrazioni contabili automatiche durante la registrazione delle fatture")
        ' Agent and sub-agent commission percentages both start at 0, as do the other percentage
        ' columns in this list (SCONTOBASE, PercConai, PercIva, PERCRITACC).
        TrattaCampi(TIPO, ListFields, "AN_AGENTI_PROVVAG", Agente_ProvvAg, 0, 10, "Provv.Agente (%)")
        TrattaCampi(TIPO, ListFields, "AN_AGENTI_PROVVSUB", Agente_ProvvSub, 0, 10, "Provv.SubAgente (%)")
        ' Bank data sits in the BANCAAPP structure. Banca, IBAN, Abi, Cab and NumCC each get a
        ' column. BANCAAPP.BIC has no column and is carried inside the blob under the key "BIC".
        TrattaCampi(TIPO, ListFields, "AN_BANCAAPP", BANCAAPP.Banca, "", 70, "Banca del Cliente/Fornitore" & vbCrLf &
                    "Inserire sempre e solo la descrizione della Banca del Cliente/Fornitore che si vuole fare comparire sui documenti." & vbCrLf &
                    "Se il cliente paga per Bonifico (o se il fornitore viene pagato per Ri.Ba.) durante la generazione della fattura" & vbCrLf &
                    "sarà sostituita con quella relativa al proprio Conto Corrente se questo è stato indicato sulla scheda.")
        ' DescrBanca is appended after the label of the IBAN, ABI, CAB and Num.Conto entries, so
        ' editing this one string changes all four help texts.
        Dim DescrBanca As String = "Coordinate della Banca del Cliente/Fornitore" & vbCrLf &
             "BIC obbigatorio per bonifici estero"
        TrattaCampi(TIPO, ListFields, "AN_IBAN", BANCAAPP.IBAN, "", 50, "Codice IBAN" & vbCrLf & DescrBanca)
        TrattaCampi(TIPO, ListFields, "AN_ABI", BANCAAPP.Abi, "", 5, "ABI" & vbCrLf & DescrBanca)
        TrattaCampi(TIPO, ListFields, "AN_CAB", BANCAAPP.Cab, "", 5, "CAB" & vbCrLf & DescrBanca)
        TrattaCampi(TIPO, ListFields, "AN_NUMCC", BANCAAPP.NumCC, "", 15, "Num.Conto" & vbCrLf & DescrBanca)
        Dim DescrDataNascita As String = "Data Nascita" & vbCrLf &
             "Se si tratta di persona fisica la data e il luogo di nascita devono essere riportati su diversi registri contabili"
        ' A VB Date is a value type and cannot be empty, so the birth date gets the fixed early
        ' date 1/1/1901 as its default instead of "".
        TrattaCampi(TIPO, ListFields, "AN_DATA_NASCITA", DataDiNascita, #1/1/1901#, 10, DescrDataNascita)
        Dim DescrSedeLegale As String = "Indicare la sede legale solo se diversa dalla sede amministrativa"
        ' DescrSedeLegale is shared by every sede legale entry except AN_CAPSL, which, like AN_CAP
        ' above, has no help text at all.
        TrattaCampi(TIPO, ListFields, "AN_INDISL", DatiAnagSL.Indi, "", 30, "Indirizzo Sede Legale" & vbCrLf & DescrSedeLegale)
        TrattaCampi(TIPO, ListFields, "AN_INDISL2", DatiAnagSL.Indi2, "", 30, "Indirizzo Sede Legale (2)" & vbCrLf & DescrSedeLegale)
        TrattaCampi(TIPO, ListFields, "AN_CAPSL", DatiAnagSL.CAP, 0, 5)
        TrattaCampi(TIPO, ListFields, "AN_ZIPSL", DatiAnagSL.Zip, "", 10, "CAP Sede Legale/Nascita" & vbCrLf & DescrSedeLegale)
        TrattaCampi(TIPO, ListFields, "AN_COMSL", DatiAnagSL.Com, "", 30, "Comune Sede Legale/Nascita" & vbCrLf & DescrSedeLegale)
        TrattaCampi(TIPO, ListFields, "AN_PROVSL", DatiAnagSL.Prov, "", 2, "Provincia Sede Legale/Nascita" & vbCrLf & DescrSedeLegale)
        TrattaCampi(TIPO, ListFields, "AN_NAZSL", DatiAnagSL.Naz, "", 30, "Nazione Sede Legale/Nascita" & vbCrLf & DescrSedeLegale)
        ' Settore and DimensioniAtt are stored in the columns AN_NOME_CONTENITORE1 and
        ' AN_NOME_CONTENITORE2, whose names do not follow the member names. DimensioniAtt is
        ' declared with length 1.
        TrattaCampi(TIPO, ListFields, "AN_NOME_CONTENITORE1", Settore, "", 20, "Settore" & vbCrLf &
                    "Settore in cui opera l'azienda")
        TrattaCampi(TIPO, ListFields, "AN_NOME_CONTENITORE2", DimensioniAtt, "", 1, "Dimensioni" & vbCrLf &
                    "Dimensioni dell'azienda" & vbCrLf &
                    "La definizione dimensionale dell’impresa è quella comunemente riconosciuta all’interno della UE" & vbCrLf &
                    "Micro fino a 10 occupati e 2 milioni di fatturato, Piccola fino a 50 occupati e 10 milioni di fatturato, " & vbCrLf &
                    "Media fino a 250 occupati e 50 milioni di fatturato, Grande oltre questi valori")
        TrattaCampi(TIPO, ListFields, "AN_ZONA", Zona, "", 10, "Zona" & vbCrLf &
                    "Le diverse zone possono essere definite dall'operatore in 'Gestione Tabelle'")
        TrattaCampi(TIPO, ListFields, "AN_TIPOLOGIA", Tipologia, "", 20, "Tipologia" & vbCrLf &
                    "Il tipo dell'anagrafica ne identifica l'appartenenza alle diverse categorie" & vbCrLf &
                    "Ad esempio indicando 'AGENTE' sarà incluso nella lista agenti nei documenti")
        Dim DescrCodMerc As String = "Cod.Univoco SDI" & vbCrLf &
            "Codice con cui il cliente è conosciuto dal Sistema Di Interscambio per l'emissione della Fattura Elettronica" & vbCrLf &
            "Il codice è di 6 caratteri per la PA (Indice PA) e di 7 per i privati (assegnato da SDI)" & vbCrLf &
            "Se il privato non ha codice SDI indicare '0000000' e inserire l'indirizzo 'PEC Invio Fatture' "
        ' CodDestinatarioFatturaPA is stored in AN_CODMERC with length 10. That is wider than the
        ' 6 or 7 characters its help text describes, and wide enough for either.
        TrattaCampi(TIPO, ListFields, "AN_CODMERC", CodDestinatarioFatturaPA, "", 10, DescrCodMerc)
        TrattaCampi(TIPO, ListFields, "AN_FIDO", Fido, 0, 10, "Fido" & vbCrLf &
                    "Fido concesso al cliente in relazione alle fatture emesse e ai pagamenti effettuati" & vbCrLf &
                    "Il calcolo del fido si basa sulla movimentazione del conto del cliente" & vbCrLf &
                    "pertanto nelle impostazioni deve essere attivata la Contabilità e la gestione degli Anticipi/Fidi")
        TrattaCampi(TIPO, ListFields, "AN_FILIALE", Filiale, "", 5, "Cod.Filiale" & vbCrLf &
                    "Ns.Filiale o sede secondaria da cui è gestito il cliente o a cui sono associate le forniture")
        ' Description entries have this shape: the foreign column AN_RAGSOC again, an alias (here
        ' AN_ANAG_FI), an empty string and True, with the value stored in a _Desc member. Each
        ' follows its code column (AN_FILIALE here). The same shape repeats for CapoArea
        ' (AN_ANAG_CA), Agente (AN_ANAG_AG), SubAgente (AN_ANAG_SUB) and Vettore (AN_ANAG_VE). The
        ' column name is identical each time; only the alias and the member tell them apart.
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", Filiale_Desc, "", 30, "Filiale", "AN_ANAG_FI", "", True)
        TrattaCampi(TIPO, ListFields, "AN_CAPOAREA", CapoArea, "", 5, "Cod.CapoArea" & vbCrLf &
                    "Agente Capo area che non percepisce direttamente le provvigioni")
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", CapoArea_Desc, "", 30, "CapoArea", "AN_ANAG_CA", "", True)
        TrattaCampi(TIPO, ListFields, "AN_AGENTE", Agente, "", 5, "Cod.Agente" & vbCrLf &
                    "Agente commerciale che ha diritto ad una provvigione sulle vendite" & vbCrLf &
                    "Indicare il subagente solo se la provvigione deve essere riconosciuta direttamente")
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", Agente_Desc, "", 30, "Agente", "AN_ANAG_AG", "", True)
        TrattaCampi(TIPO, ListFields, "AN_SUBAGENTE", SubAgente, "", 5, "Cod.SubAgente" & vbCrLf &
                    "Agente commerciale che ha diritto ad una provvigione sulle vendite" & vbCrLf &
                    "Indicare il subagente solo se la provvigione deve essere riconosciuta direttamente")
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", SubAgente_Desc, "", 30, "SubAgente", "AN_ANAG_SUB", "", True)
        ' Lingua defaults to GlobalLanguage.Italiano. LISTINO is the one numeric column that
        ' starts at 1 rather than 0, with length 3.
        TrattaCampi(TIPO, ListFields, "AN_LINGUA", Lingua, GlobalLanguage.Italiano, 10, "Lingua" & vbCrLf &
                    "Lingua utilizzata sui documenti emessi")
        TrattaCampi(TIPO, ListFields, "AN_LISTINO", LISTINO, 1, 3, "Listino" & vbCrLf &
                    "Numero di listino comune utilizzato" & vbCrLf &
                    "Se prevista la gestione di un listino personalizzato per il cliente" & vbCrLf &
                    "ed in questo è definito un prezzo differente, il listino comune non sarà utilizzato")
        ' SCONTOBASE starts at 0. The help text gives the rule for documents built from several
        ' DDT/orders: only the first document's value is used.
        TrattaCampi(TIPO, ListFields, "AN_SCONTOBASE", SCONTOBASE, 0, 5, "Sconto" & vbCrLf &
                    "Sconto aggiuntivo sul totale fattura" & vbCrLf &
                    "Negli altri documenti (offerte,ordini,DDT) questo valore non viene considerato ai fini del calcolo del documento" & vbCrLf &
                    "ma è presente nelle diverse schede affinchè, se valorizzato, possa essere riportato in fattura." & vbCrLf &
                    "Qualora la fattura fosse generata da diversi DDT/Ordini verrà considerato solo il valore presente nel primo DDT/Ordine")
        ' RAGGRBOLLE defaults to UnaFatturaPerTuttiDDT, the grouping the help text marks as
        ' recommended.
        TrattaCampi(TIPO, ListFields, "AN_RAGGRBOLLE", RAGGRBOLLE, GEA_TipoRaggruppamentoDDT.UnaFatturaPerTuttiDDT, 10, "Tipo Raggr.DDT" & vbCrLf &
                    "Indica come eseguire il raggruppamento dei Documenti di Trasporto sulle fatture a fine mese" & vbCrLf &
                    "Le modalità di raggruppamento di tutti i DDT su un'unica fattura (consigliata) genera una sola fattura per cliente" & vbCrLf &
                    "In alternativa possono essere create tante fatture quanti sono i documenti emessi" & vbCrLf &
                    "oppure un documento per ogni sede di spedizione merce (in questo caso deve essere prevsto un codice specifico, non è sufficiente modificare l'indirizzo)" & vbCrLf &
                    "o ancora una fattura per ogni progetto indicato sui DDT" & vbCrLf &
                    "Oppure può essere definita una azienda Capofila del Gruppo avente codice XXXX0 che riceverà tutte le fatture che sarebbero destinate ai codici XXXXX")
        Dim DescrAgo As String = "Lo spostamento delle Ri.Ba. con scadenza al 10 Gennaio o al 10 Settembre " & vbCrLf &
            "che normalmente si usa fare quando la rata cade a fine Agosto/Dicembre" & vbCrLf &
            "saranno spostate alla data indicata (GG/MM)" & vbCrLf &
            "Se non si vuole spostare la scadenza indicare i valori '31/08' e '31/12'"
        ' The two Ri.Ba. shift dates are kept as GG/MM text, not as dates. "10/09" and "10/01" are
        ' exactly 5 characters, which matches the length given. DescrAgo is shared by both
        ' entries.
        TrattaCampi(TIPO, ListFields, "AN_SPSCADAGO", SPSCADAGO, "10/09", 5, "Data Scad.RB Agosto" & vbCrLf & DescrAgo)
        TrattaCampi(TIPO, ListFields, "AN_SPSCADDIC", SPSCADDIC, "10/01", 5, "Data Scad.RB Dicembre" & vbCrLf & DescrAgo)
        Dim DescrRischio As String = "Identifica un grado di incertezza sulla riscossione dei crediti" & vbCrLf &
            "Evidenzia la criticità nel momento in cui si sta per emettere un documento"
        ' RISCHIO and INSOLVENTE are two separate flags, both defaulting to False, and they share
        ' the DescrRischio help text.
        TrattaCampi(TIPO, ListFields, "AN_RISCHIO", RISCHIO, False, 10, "A Rischio" & vbCrLf & DescrRischio)
        TrattaCampi(TIPO, ListFields, "AN_INSOLVENTE", INSOLVENTE, False, 10, "Insolvente" & vbCrLf & DescrRischio)
        ' SplitPayment is stored in the column AN_IVASOSP; the column name and the member name
        ' differ.
        TrattaCampi(TIPO, ListFields, "AN_IVASOSP", SplitPayment, False, 10, "Split Payment" & vbCrLf &
                    "Propone Split Payment per i documenti emessi")
        TrattaCampi(TIPO, ListFields, "AN_FATTFM", FATTFM, False, 10, "Fattura a Fine Mese" & vbCrLf &
                    "Utilizzato solo con finalità di archivio o in funzioni personalizzate")
        TrattaCampi(TIPO, ListFields, "AN_FATTMANUALE", FATTMANUALE, False, 10, "Fatturazione Manuale" & vbCrLf &
                    "La fatturazione non può essere generata a partire dai documenti emessi")
        ' The length argument is left empty here, so the optional parameter's own default is used
        ' for AN_PRBOLLA.
        TrattaCampi(TIPO, ListFields, "AN_PRBOLLA", PRBOLLA, False, , "Prezzo su DDT" & vbCrLf &
                    "Riporta il prezzo degli articoli sui Documenti di Trasporto come richiesto dal cliente ")
        TrattaCampi(TIPO, ListFields, "AN_MAIRIGHEACORPO", MAIRIGHEACORPO, False, 10, "Mai Righe a Corpo su Documenti" & vbCrLf &
                    "I DDT e le fatture emesse devono riportare la descrizione dell'attività svolta e non l'elenco del materiale" & vbCrLf &
                    "Questo anche al momento dell'importazione di ordini di lavorazione")
        ' Two separate flags cover the active and passive documents. The _F suffix marks the
        ' passive (supplier) side, as in the other _F members of this list.
        TrattaCampi(TIPO, ListFields, "AN_ESCLUDIDASPESOMETRO", EscludiDaSpesometro, False, 10, "Escludi Doc.Attivi da Comunicazioni IVA all'AE" & vbCrLf &
                    "I documenti devono essere esclusi dall'Esterometro" & vbCrLf &
                    "Si tratta di una tipologia di anagrafica per cui non è previsto debbano essere indicati")
        TrattaCampi(TIPO, ListFields, "AN_ESCLUDIDASPESOMETRO_F", EscludiDaSpesometro_F, False, 10, "Escludi Doc.Passivi da Comunicazioni IVA all'AE" & vbCrLf &
                    "I documenti devono essere esclusi dall'Esterometro" & vbCrLf &
                    "Si tratta di una tipologia di anagrafica per cui non è previsto debbano essere indicati")
        ' Only column, member and default are given for AN_IVAARROTMAT_F. Length, help text and
        ' the remaining arguments all fall back to the optional defaults.
        TrattaCampi(TIPO, ListFields, "AN_IVAARROTMAT_F", IVAARROTMAT_F, False)
        Dim DescrFornServ As String = "Fornitore di Servizi" & vbCrLf &
            "Indicare se si tratta di fornitore abituale di servizi" & vbCrLf &
            "In caso contrario si intederà fornitori di beni" & vbCrLf &
            "Utilizzato su registri contabili come registri IVA o Esterometro"
        TrattaCampi(TIPO, ListFields, "AN_FORN_DI_SERVIZI", FornDiServizi_F, False, 32000, DescrFornServ)
        ' Now is evaluated each time this statement runs, so the default for ContattareIl is the
        ' moment of the call, not a fixed date. DATAULTMOD below uses the same default.
        TrattaCampi(TIPO, ListFields, "AN_CONTATTAREIL", ContattareIl, Now, 10, "Contattare il" & vbCrLf &
                    "Data e Ora in cui deve essere ricontattato lo stakeholder" & vbCrLf &
                    "Informazione che può essere esportata su Calendario di Windows" & vbCrLf &
                    "Non inserire l'orario se l'evento copre l'intera giornata")
        TrattaCampi(TIPO, ListFields, "AN_NOTE", Note, "", 32000, "Note" & vbCrLf &
                    "Note interne con cui segnalare le caratteristiche del cliente" & vbCrLf &
                    "Non compaiono su documenti o altri report che possono essere diffusi all'esterno")
        ' NOTEFATTURAESTERO is a long text column (length 32000) with the short label "Note Auto".
        TrattaCampi(TIPO, ListFields, "AN_NOTEFATTURAESTERO", NOTEFATTURAESTERO, "", 32000, "Note Auto")
        TrattaCampi(TIPO, ListFields, "AN_PERCCONAI", PercConai, 0, 5, "% Rec.Contr.CONAI" & vbCrLf &
                    "Percentuale di recupero del Contributo CONAI che viene applicata nei confronti del cliente")
        TrattaCampi(TIPO, ListFields, "AN_CODASSORTIMENTO", Assortimento, "", 3, "Cod.Assortimento" & vbCrLf &
                    "Utilizzato solo con finalità di archivio o in funzioni personalizzate")
        ' Gea.GetGBL_PAGAM_RIMDIR is read each time this statement runs. CONTRVEN, CONTRACQ,
        ' VALUTA, Pagam_F and VALUTA_F take their defaults from other Gea.GetGBL_ calls in the
        ' same way.
        TrattaCampi(TIPO, ListFields, "AN_PAGAM", Pagam, Gea.GetGBL_PAGAM_RIMDIR, 3, "Cod.Pagamento" & vbCrLf &
                    "Codice del pagamento utilizzato per impostazione predefinita" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        ' Table-based descriptions use TA_DESCRI with the table alias as the extra argument:
        ' TA_PAGAM here, TA_ESENZ for the exemption, TA_PAGAM_F for the passive payment.
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Pagam_Desc, "", 30, "Pagamento", "TA_PAGAM", "", True)
        TrattaCampi(TIPO, ListFields, "AN_PERCIVA", PercIva, 0, 5, "% IVA" & vbCrLf &
                    "Aliquota IVA che viene applicata in automatico (ma modificabile) durante la generazione dei documenti e delle scritture contabili" & vbCrLf &
                    "Deve essere indicata solo se diversa dal regime di IVA ordinario")
        ' Esenz and Esenz_F are 3-character codes with "" default. The help text requires the code
        ' to exist in its own table, which the following TA_ESENZ entry reads from.
        TrattaCampi(TIPO, ListFields, "AN_ESENZ", Esenz, "", 3, "Cod.Esenzione" & vbCrLf &
                    "Causale di esenzione, sarà usato in automatico (ma modificabile) al momento della registrazione dei documenti e delle scritture contabili" & vbCrLf &
                    "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella")
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Esenz_Desc, "", 30, "Esenzione", "TA_ESENZ", "", True)
        TrattaCampi(TIPO, ListFields, "AN_PERCRITACC", PERCRITACC, 0, 5, "% Rit.Acc." & vbCrLf &
                    "Percentuale ritenuta d'acconto che deve essere applicata sui documenti emessi nei confronti del cliente")
        ' The default sales and purchase accounts are 9 characters long and come from globals,
        ' CONTRVEN from GetGBL_CONTRVEN and CONTRACQ from GetGBL_CONTRACQ.
        TrattaCampi(TIPO, ListFields, "AN_CONTRVEN", CONTRVEN, Gea.GetGBL_CONTRVEN, 9, "Contr.Vendite" & vbCrLf &
                    "Conto di Prima Nota solitamente da utilizzare" & vbCrLf &
                    "Viene ricavato dalla scheda dell'articolo e se non presente dalla scheda cliente/fornitore" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        TrattaCampi(TIPO, ListFields, "AN_CONTRACQ", CONTRACQ, Gea.GetGBL_CONTRACQ, 9, "Contr.Acquisti" & vbCrLf &
                    "Conto di Prima Nota solitamente da utilizzare" & vbCrLf &
                    "Viene ricavato dalla scheda dell'articolo e se non presente dalla scheda cliente/fornitore" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        TrattaCampi(TIPO, ListFields, "AN_VALUTA", VALUTA, Gea.GetGBL_EURO, 4, "Divisa" & vbCrLf &
                    "Codice della divisa usata per impostazione predefinita (EUR)" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        TrattaCampi(TIPO, ListFields, "AN_CONTOCORRENTE", ContoCorrente, "", 5, "Cod.Conto Corrente" & vbCrLf &
                    "Conto Corrente usato per impostazione predefinita" & vbCrLf &
                    "Il conto su cui viene proposto l'accredito/addebito può essere variato nella scadenza")
        ' Unlike the other table descriptions, this one reads the column TA_BANCA, not TA_DESCRI,
        ' through the alias TA_CONTOCORRENTE, and stores it in ContoCorrente_Desc.
        TrattaCampi(TIPO, ListFields, "TA_BANCA", ContoCorrente_Desc, "", 30, "Conto Corrente Accredito", "TA_CONTOCORRENTE", "", True)
        TrattaCampi(TIPO, ListFields, "AN_VETTORE", Vettore, "", 5, "Cod.Vettore" & vbCrLf &
                    "Informazione sulle modalità del trasporto merce che può essere stampata sul documento" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", Vettore_Desc, "", 30, "Vettore", "AN_ANAG_VE", "", True)
        ' PORTO, RESA and SPED are 20-character text fields defaulting to "", while MEZZO below is
        ' an enum defaulting to GEA_TrasportoACuraDel.Mittente.
        TrattaCampi(TIPO, ListFields, "AN_PORTO", PORTO, "", 20, "Porto" & vbCrLf &
                        "Informazione sulle modalità del trasporto merce che può essere stampata sul documento" & vbCrLf &
                        "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        TrattaCampi(TIPO, ListFields, "AN_RESA", RESA, "", 20, "Resa" & vbCrLf &
                        "Informazione sulle modalità del trasporto merce che può essere stampata sul documento" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        TrattaCampi(TIPO, ListFields, "AN_SPED", SPED, "", 20, "Mezzo di Spedizione" & vbCrLf &
                        "Informazione sulle modalità del trasporto merce che può essere stampata sul documento" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        TrattaCampi(TIPO, ListFields, "AN_MEZZO", MEZZO, GEA_TrasportoACuraDel.Mittente, 10, "Trasporto a Cura" & vbCrLf &
                        "Informazione sulle modalità del trasporto merce che può essere stampata sul documento" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        Dim DescrListinoPers As String = "Listino Personalizzato" & vbCrLf &
            "Se attivato i prezzi saranno catturati e salvati da un listino personalizzato specifico per il cliente" & vbCrLf &
            "Se durante la creazione di un documento non viene trovato il prezzo su listino preferenziale, verrà acquisito dal listino base"
        ' LISTPREF is a flag defaulting to False. The long help text for it is built once in
        ' DescrListinoPers.
        TrattaCampi(TIPO, ListFields, "AN_LISTPREF", LISTPREF, False, 10, DescrListinoPers)
        ' From here the passive-document counterparts follow with the _F suffix. Their lengths and
        ' defaults mirror the active columns above: payment 3, currency 4, bank and carrier 5,
        ' porto/resa/sped 20, MEZZO_F an enum.
        TrattaCampi(TIPO, ListFields, "AN_PAGAM_F", Pagam_F, Gea.GetGBL_PAGAM_RIMDIR, 3, "Cod.Pagamento Doc.Passivi" & vbCrLf &
                    "Codice del pagamento utilizzato per impostazione predefinita" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Pagam_Desc, "", 30, "Pagamento Doc.Passivi", "TA_PAGAM_F", "", True)
        TrattaCampi(TIPO, ListFields, "AN_ESENZ_F", Esenz_F, "", 3, "Cod.Esenz.IVA Doc.Passivi" & vbCrLf &
                    "Causale di esenzione, sarà usato in automatico (ma modificabile) al momento della registrazione dei documenti e delle scritture contabili" & vbCrLf &
                    "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella")
        TrattaCampi(TIPO, ListFields, "AN_VALUTA_F", VALUTA_F, Gea.GetGBL_EURO, 4, "Divisa Doc.Passivi" & vbCrLf &
                    "Codice della divisa usata per impostazione predefinita (EUR)" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        TrattaCampi(TIPO, ListFields, "AN_ContoCorrente_F", ContoCorrente_F, "", 5, "CC Addebito" & vbCrLf &
                    "Conto Corrente usato per impostazione predefinita" & vbCrLf &
                    "Il conto su cui viene proposto l'accredito/addebito può essere variato nella scadenza")
        TrattaCampi(TIPO, ListFields, "AN_VETTORE_F", Vettore_F, "", 5, "Cod.Vettore Doc.Passivi" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        TrattaCampi(TIPO, ListFields, "AN_PORTO_F", PORTO_F, "", 20, "Porto Doc.Passivi" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        TrattaCampi(TIPO, ListFields, "AN_RESA_F", RESA_F, "", 20, "Resa Doc.Passivi" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        TrattaCampi(TIPO, ListFields, "AN_SPED_F", SPED_F, "", 20, "Mezzo Doc.Passivi" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")
        TrattaCampi(TIPO, ListFields, "AN_MEZZO_F", MEZZO_F, GEA_TrasportoACuraDel.Mittente, 10, "Trasporto a Cura Doc.Passivi" & vbCrLf &
                    "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbCrLf &
                    "Potrà essere modificato durante la registrazione del documento stesso")

        ' In Scrittura mode Blob is emptied and rebuilt before the AN_BLOB entry below is
        ' processed. Emptying first means no key left in Blob from an earlier pass is carried into
        ' the new text. Building it beforehand is what lets that entry see the current values.
        If (TIPO = TipoTrattaCampi.Scrittura) Then
            'Preparo le variabili da leggere e scrivere all'interno del Blob
            'Se modifico qui devo poi modificare nella AGGIORNA()
            Blob = ""
            ' Each key string written here has a read under the same string in the
            ' SOLOLetturaDaBlob block below; 26 keys in each. Renaming a key on one side only
            ' breaks that round trip for the value.
            CopiaInBlob("RifAmmEFatt", RifAmmEFatt)
            CopiaInBlob("BIC", BANCAAPP.BIC)
            CopiaInBlob("DescrAtt", DescrAtt)
            CopiaInBlob("PlafondArt8C", PlafondArt8C)
            CopiaInBlob("ArticoloSempreInFattura", ArticoloSempreInFattura)
            CopiaInBlob("EmailFattCli", EmailFattCli)
            CopiaInBlob("EmailOrdCli", EmailOrdCli)
            CopiaInBlob("EmailOrdFor", EmailOrdFor)
            CopiaInBlob("EmailFattFor", EmailFattFor)
            CopiaInBlob("ValutazioneFornitore", ValutazioneFornitore)
            CopiaInBlob("BolloInFattura", BolloInFattura)
            CopiaInBlob("IVAXCASSA_NO", IVAXCASSA_NO)
            CopiaInBlob("IgnoraCtrlPIVA", IgnoraCtrlPIVA)
            CopiaInBlob("PromemoriaOrdini", PromemoriaOrdini)
            CopiaInBlob("PromemoriaDDT", PromemoriaDDT)
            CopiaInBlob("PromemoriaFatture", PromemoriaFatture)
            CopiaInBlob("NsCodPressoCliente", NsCodPressoCliente)
            CopiaInBlob("SEPA_IdMandato", SEPA_IdMandato)
            CopiaInBlob("SEPA_DataMandato", SEPA_DataMandato)
            CopiaInBlob("INTENTO_Protocollo", INTENTO_Protocollo)
            CopiaInBlob("INTENTO_DataRicevuta", INTENTO_DataRicevuta)
            CopiaInBlob("CodDeposito", CodDeposito)
            ' The four privacy flags are stored under the short keys Prv_T, Prv_C, Prv_M and Prv_A
            ' rather than their member names. Those keys must stay in step with the reads below.
            CopiaInBlob("Prv_T", Privacy_Trattamento)
            CopiaInBlob("Prv_C", Privacy_ComunicazioneTerzi)
            CopiaInBlob("Prv_M", Privacy_Marketing)
            CopiaInBlob("Prv_A", Privacy_Altro)
        End If
        ' This entry sits between the block that fills Blob for writing and the block that unpacks
        ' it for SOLOLetturaDaBlob. In that mode the reads that follow see whatever Blob holds
        ' once this call returns.
        TrattaCampi(TIPO, ListFields, "AN_BLOB", Blob, "", 32000, "Varie")
        If (TIPO = TipoTrattaCampi.SOLOLetturaDaBlob) Then
            ' Each read passes the stored value through Conv with the VariantType of its member
            ' (String, Double, Boolean or Date) and "" as third argument. The result is then
            ' assigned back to the same member that was written under that key.
            RifAmmEFatt = Conv(CopiaDaBlob("RifAmmEFatt"), VariantType.String, "")
            BANCAAPP.BIC = Conv(CopiaDaBlob("BIC"), VariantType.String, "")
            DescrAtt = Conv(CopiaDaBlob("DescrAtt"), VariantType.String, "")
            ' PlafondArt8C is the only Double read from the blob. SEPA_DataMandato and
            ' INTENTO_DataRicevuta further down are the Date reads.
            PlafondArt8C = Conv(CopiaDaBlob("PlafondArt8C"), VariantType.Double, "")
            ArticoloSempreInFattura = Conv(CopiaDaBlob("ArticoloSempreInFattura"), VariantType.String, "")
            EmailOrdCli = Conv(CopiaDaBlob("EmailOrdCli"), VariantType.String, "")
            EmailOrdFor = Conv(CopiaDaBlob("EmailOrdFor"), VariantType.String, "")
            EmailFattCli = Conv(CopiaDaBlob("EmailFattCli"), VariantType.String, "")
            EmailFattFor = Conv(CopiaDaBlob("EmailFattFor"), VariantType.String, "")
            ValutazioneFornitore = Conv(CopiaDaBlob("ValutazioneFornitore"), VariantType.String, "")
            BolloInFattura = Conv(CopiaDaBlob("BolloInFattura"), VariantType.Boolean, "")
            IVAXCASSA_NO = Conv(CopiaDaBlob("IVAXCASSA_NO"), VariantType.Boolean, "")
            IgnoraCtrlPIVA = Conv(CopiaDaBlob("IgnoraCtrlPIVA"), VariantType.Boolean, "")
            PromemoriaOrdini = Conv(CopiaDaBlob("PromemoriaOrdini"), VariantType.String, "")
            PromemoriaDDT = Conv(CopiaDaBlob("PromemoriaDDT"), VariantType.String, "")
            PromemoriaFatture = Conv(CopiaDaBlob("PromemoriaFatture"), VariantType.String, "")
            NsCodPressoCliente = Conv(CopiaDaBlob("NsCodPressoCliente"), VariantType.String, "")
            SEPA_IdMandato = Conv(CopiaDaBlob("SEPA_IdMandato"), VariantType.String, "")
            SEPA_DataMandato = Conv(CopiaDaBlob("SEPA_DataMandato"), VariantType.Date, "")
            INTENTO_Protocollo = Conv(CopiaDaBlob("INTENTO_Protocollo"), VariantType.String, "")
            INTENTO_DataRicevuta = Conv(CopiaDaBlob("INTENTO_DataRicevuta"), VariantType.Date, "")
            CodDeposito = Conv(CopiaDaBlob("CodDeposito"), VariantType.String, "")
            Privacy_Trattamento = Conv(CopiaDaBlob("Prv_T"), VariantType.Boolean, "")
            Privacy_ComunicazioneTerzi = Conv(CopiaDaBlob("Prv_C"), VariantType.Boolean, "")
            Privacy_Marketing = Conv(CopiaDaBlob("Prv_M"), VariantType.Boolean, "")
            Privacy_Altro = Conv(CopiaDaBlob("Prv_A"), VariantType.Boolean, "")

        End If

        ' The ten spare columns AN_JOLLY1 to AN_JOLLY10 map to Jolly.J1 to J10, each 50 long.
        ' Their help text comes from Gea.GetGBL_ANJOLLY with the matching index, so the index, the
        ' column suffix and the member suffix have to stay aligned.
        TrattaCampi(TIPO, ListFields, "AN_JOLLY1", Jolly.J1, "", 50, Gea.GetGBL_ANJOLLY(1, True))
        TrattaCampi(TIPO, ListFields, "AN_JOLLY2", Jolly.J2, "", 50, Gea.GetGBL_ANJOLLY(2, True))
        TrattaCampi(TIPO, ListFields, "AN_JOLLY3", Jolly.J3, "", 50, Gea.GetGBL_ANJOLLY(3, True))
        TrattaCampi(TIPO, ListFields, "AN_JOLLY4", Jolly.J4, "", 50, Gea.GetGBL_ANJOLLY(4, True))
        TrattaCampi(TIPO, ListFields, "AN_JOLLY5", Jolly.J5, "", 50, Gea.GetGBL_ANJOLLY(5, True))
        TrattaCampi(TIPO, ListFields, "AN_JOLLY6", Jolly.J6, "", 50, Gea.GetGBL_ANJOLLY(6, True))
        TrattaCampi(TIPO, ListFields, "AN_JOLLY7", Jolly.J7, "", 50, Gea.GetGBL_ANJOLLY(7, True))
        TrattaCampi(TIPO, ListFields, "AN_JOLLY8", Jolly.J8, "", 50, Gea.GetGBL_ANJOLLY(8, True))
        TrattaCampi(TIPO, ListFields, "AN_JOLLY9", Jolly.J9, "", 50, Gea.GetGBL_ANJOLLY(9, True))
        TrattaCampi(TIPO, ListFields, "AN_JOLLY10", Jolly.J10, "", 50, Gea.GetGBL_ANJOLLY(10, True))

        ' ElencoIndAlt gets a 32000 length, like the other long text columns.
        TrattaCampi(TIPO, ListFields, "AN_ELENCO_INDALT", ElencoIndAlt, "", 32000, "Sedi Operative")

        ' DataUltMod defaults to Now and is the last regular entry of the list.
        TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")

        ' Only Costruzione, SOLOLetturaCampiNonDB and MakeObject reach the extra entry below;
        ' Scrittura and SOLOLetturaDaBlob leave the method here with nothing more done.
        Select Case TIPO
            Case TipoTrattaCampi.Costruzione, TipoTrattaCampi.SOLOLetturaCampiNonDB, TipoTrattaCampi.MakeObject
                ' IgnoreLinkTableMaster is saved, forced to False around the extra entry, then
                ' restored. A caller that had set it to True therefore finds it True again when
                ' this method returns.
                Dim IgnoreBack As Boolean = IgnoreLinkTableMaster
                IgnoreLinkTableMaster = False
                ' If DatiAnag.RagSoc already holds any text, the aliased AN_ANAG entry is not
                ' added. It is declared only while the company name is still "".
                If (DatiAnag.RagSoc = "") Then '(Questa tabella può anche essere chiamata con IgnoraTabMaster solo per leggere il campo Ragione Sociale)
                    TrattaCampi(TIPO, ListFields, "AN_RAGSOC", DatiAnag.RagSoc, "", 30, "Ragione sociale", "AN_ANAG", "", True)
                End If
                IgnoreLinkTableMaster = IgnoreBack
        End Select


    End Sub

End Class
