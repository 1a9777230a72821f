' Declares every header column of a customer order in one override, handing each to the shared
' routine TrattaCampi. Each call passes the current mode TIPO, the shared ListFields collection, a
' column name or SQL expression, the class member bound to it, a default, a width and a text whose
' first line is a short title followed by help lines. Settings read from Gea change defaults,
' titles and even which columns appear, chiefly through the workshop flag and the price-visibility
' settings. Ten extra values travel in the single TO_BLOB column. In SIMULAZIONE mode they are
' packed into Blob before that column is handled, and in RECORDSET mode they are unpacked right
' after it, so those three steps must keep their order.
Imports System.Data.SqlClient
Imports ClsB_Base.Funzioni
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Global
Imports ClsB_Base

Partial Public Class OrdineClienti
	Inherits Documenti
    ''' <summary>
    ''' TIPO is forwarded unchanged to every TrattaCampi call, so the same column list serves each
    ''' mode. The method itself branches only on SIMULAZIONE and RECORDSET, and only around the Blob
    ''' handling; apart from that, only the workshop flag changes which columns are listed.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        REM Qui ogni classe deve descrivere i propri campi togliendo quelli che non ci sono
        REM Alcune cose per alcuni tipi possono essergli non necessarie... le togliamo per alleggerire...
        TrattaCampi(TIPO, ListFields, "TO_TIPO_ES", Num_Es.Serie, "", 1, "Serie" & vbCrLf & "Serie di numerazione associata al tipo di documento emesso" & vbCrLf & "Per le fatture indica anche il sezionale del registro IVA in cui queste devono apparire" & vbCrLf & "Per gli Ordini se la serie non è inserita la numerazione è comune ai diversi tipo di documento" & vbCrLf & "e continuativa negli anni, se presente ogni numerazione si azzera all'inizio dell'anno")
        ' Serie, number, extension and date are all members of Num_Es, keeping the numbering key
        ' of the document in one structure; Numero defaults to 0, while serie and extension
        ' default to empty strings.
        TrattaCampi(TIPO, ListFields, "TO_NUMERO_ES", Num_Es.Numero, 0, 10, "Numero Documento" & vbCrLf & "Numero ed estensione del documento" & vbCrLf & "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        TrattaCampi(TIPO, ListFields, "TO_TIPOEXT_ES", Num_Es.Ext, "", 50, "Estensione" & vbCrLf & "Numero ed estensione del documento" & vbCrLf & "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        ' Now.Date drops the time part, so an order created at 15:40 gets midnight of that day as
        ' its default; the delivery dates further down use Now and keep the time.
        TrattaCampi(TIPO, ListFields, "TO_DATAORD", Num_Es.Data, Now.Date, 10, "Data Ordine" & vbCrLf & "Data in cui è stato emesso il documento")
        ' The default order type comes from configuration. In workshop mode it is replaced by the
        ' customer-quote type, so with GetGBL_AUTOFFICINE true a new document defaults to a quote
        ' type instead of the order type.
        Dim GBL_TIPOORDINE_VENDITE As String = Gea.GetGBL_TIPOORDINE_ORDINE
        Dim GBL_AUTOFFICINE As Boolean = Gea.GetGBL_AUTOFFICINE
        If GBL_AUTOFFICINE Then GBL_TIPOORDINE_VENDITE = Gea.GetGBL_TIPOORDINE_PREVENTIVOCLIENTI
        TrattaCampi(TIPO, ListFields, "TO_STATO", Stato, "", 20, "Stato" & vbCrLf & "Stato di avanzamento dell'Ordine che può essere gestito in modo semiautomatico se configurato in 'Impostazioni'")
        ' TipoDocumento is two characters wide and defaults to the type chosen just above.
        TrattaCampi(TIPO, ListFields, "TO_TIPO", TipoDocumento, GBL_TIPOORDINE_VENDITE, 2, "Tipo" & vbCrLf & "AlriNo riconosce e opera diversamente con le varie tipologie di documenti" & vbCrLf & "La creazione e la gestione automatica saranno fatte con il codice del Tipo indicato qui" & vbCrLf & "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella" & vbCrLf & "che deve contenere anche i parametri per operare correttamente secondo la tipologia del documento stesso")
        ' TA_DESCRI recurs five times in this method. The calls are told apart by the table name
        ' after the text (TA_TIPOORDINE here, then TA_CAUSALE, TA_PROGETTI, TA_PAGAM and TA_ESENZ)
        ' and by the member each one fills.
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", TipoDocumento_Desc, "", 30, "Tipo Documento", "TA_TIPOORDINE", , True)
        ' sModuloStampa reads TA_MODULO from the same document-type table and has no text; it is
        ' distinct from ModuloStampaAlternativa, which the order keeps in its own TO_MODULO_STAMPA
        ' column.
        TrattaCampi(TIPO, ListFields, "TA_MODULO", sModuloStampa, "", 30, , "TA_TIPOORDINE", , True)
        TrattaCampi(TIPO, ListFields, "TO_CLIFAT", CliForFat, "", 5, "Cod.Dest./Mittente Fattura" & vbCrLf & "Cliente destinatario (o fornitore mittente) del documento")
        ' The invoice party's name comes from AN_ANAG; here the ninth argument is an explicit
        ' empty string, where the other lookups leave it out.
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", CliForFat_Desc, "", 30, "Destinatario/Mittente Fattura", "AN_ANAG", "", True)

        TrattaCampi(TIPO, ListFields, "TO_CLISPED", CliForDest, "", 5, "Cod.Dest./Mittente Merce" & vbCrLf & "Sede di destinazione del materiale" & vbCrLf & "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & "- Inserire un secondo codice anagrafica cliente" & vbCrLf & "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & "- Inserire la destinazione direttamente sul documento")

        ' In workshop mode only the title line changes to 'Ragione Sociale'; the help lines
        ' appended after DestTitle on TO_RAGSOC stay the same.
        Dim DestTitle As String = "Destinazione/Mittente Merce"
        GBL_AUTOFFICINE = Gea.GetGBL_AUTOFFICINE
        If GBL_AUTOFFICINE Then DestTitle = "Ragione Sociale"

        ' All the shipping-address fields are members of DatiAnagSped and share the same help
        ' lines; only the leading title differs from one to the next.
        TrattaCampi(TIPO, ListFields, "TO_RAGSOC", DatiAnagSped.RagSoc, "", 30, DestTitle & vbCrLf & "Sede di destinazione del materiale" & vbCrLf & "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & "- Inserire un secondo codice anagrafica cliente" & vbCrLf & "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & "- Inserire la destinazione direttamente sul documento")
        ' The text starts with vbCrLf, so its title line is empty and only the shared help
        ' follows; TO_INDI2 below uses the same pattern.
        TrattaCampi(TIPO, ListFields, "TO_RAGSOC2", DatiAnagSped.RagSoc2, "", 30, vbCrLf & "Sede di destinazione del materiale" & vbCrLf & "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & "- Inserire un secondo codice anagrafica cliente" & vbCrLf & "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & "- Inserire la destinazione direttamente sul documento")
        TrattaCampi(TIPO, ListFields, "TO_INDI", DatiAnagSped.Indi, "", 30, "Indirizzo" & vbCrLf & "Sede di destinazione del materiale" & vbCrLf & "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & "- Inserire un secondo codice anagrafica cliente" & vbCrLf & "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & "- Inserire la destinazione direttamente sul documento")
        TrattaCampi(TIPO, ListFields, "TO_INDI2", DatiAnagSped.Indi2, "", 30, vbCrLf & "Sede di destinazione del materiale" & vbCrLf & "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & "- Inserire un secondo codice anagrafica cliente" & vbCrLf & "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & "- Inserire la destinazione direttamente sul documento")
        ' CAP is the only address field with a numeric default (0) rather than an empty string,
        ' with width 5; a foreign postal code goes in TO_ZIP, width 10.
        TrattaCampi(TIPO, ListFields, "TO_CAP", DatiAnagSped.CAP, 0, 5, "CAP" & vbCrLf & "Sede di destinazione del materiale" & vbCrLf & "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & "- Inserire un secondo codice anagrafica cliente" & vbCrLf & "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & "- Inserire la destinazione direttamente sul documento")
        TrattaCampi(TIPO, ListFields, "TO_ZIP", DatiAnagSped.Zip, "", 10, "Zip Code" & vbCrLf & "Sede di destinazione del materiale" & vbCrLf & "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & "- Inserire un secondo codice anagrafica cliente" & vbCrLf & "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & "- Inserire la destinazione direttamente sul documento")
        TrattaCampi(TIPO, ListFields, "TO_COM", DatiAnagSped.Com, "", 30, "Comune" & vbCrLf & "Sede di destinazione del materiale" & vbCrLf & "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & "- Inserire un secondo codice anagrafica cliente" & vbCrLf & "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & "- Inserire la destinazione direttamente sul documento")
        TrattaCampi(TIPO, ListFields, "TO_PROV", DatiAnagSped.Prov, "", 2, "Provincia" & vbCrLf & "Sede di destinazione del materiale" & vbCrLf & "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & "- Inserire un secondo codice anagrafica cliente" & vbCrLf & "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & "- Inserire la destinazione direttamente sul documento")
        TrattaCampi(TIPO, ListFields, "TO_NAZ", DatiAnagSped.Naz, "", 20, "Nazione" & vbCrLf & "Sede di destinazione del materiale" & vbCrLf & "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & "- Inserire un secondo codice anagrafica cliente" & vbCrLf & "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & "- Inserire la destinazione direttamente sul documento")
        ' CodSedeOp is three characters wide and, per its help text, identifies the alternative
        ' site whose address fills the DatiAnagSped fields above.
        TrattaCampi(TIPO, ListFields, "TO_CODSEDEOP", CodSedeOp, "", 3, "Cod.Sede Operativa" & vbCrLf & "Identificativo della sede dell'indirizzo alternativoSede di destinazione del materiale" & vbCrLf & "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbCrLf & "- Inserire un secondo codice anagrafica cliente" & vbCrLf & "- Inserire la lista delle sedi alternative nella scheda cliente" & vbCrLf & "- Inserire la destinazione direttamente sul documento")
        ' The Vs.Rif. help is built over several lines. Its layout line shows the form expected
        ' for public-administration orders, e.g. '123 #C1# CIG:X CUP:Y' with the commessa wrapped
        ' in '#'; all parts must fit within the 50-character width of TO_VSRIF.
        Dim StrVsRif As String = "Codice Identificativo con cui il cliente/fornitore riconosce il documento" & vbCrLf & "Informazione solitamente facoltativa che ha lo scopo di aiutare la controparte nella ricerca del documento"
        StrVsRif = StrVsRif & vbCrLf & "Per ordini verso PA diventa obbligatoria al fine di riportare i dati su fattura elettronica ma la cella deve essere correttamente formattata come di seguito:"
        StrVsRif = StrVsRif & vbCrLf & "     [NumeroOrdine] #[Commessa/Convenzione]# CIG:[Codice CIG] CUP:[Codice CUP]"
        StrVsRif = StrVsRif & vbCrLf & "Se utilizzata come Endpoint ID NSO, la stringa 'Commessa/Convenzione' (facoltativa) deve contenere il simbolo '#' in testa e in coda"
        StrVsRif = StrVsRif & vbCrLf & "In alternativa possono essere usate le celle Commessa/Convenzione, CIG e CUP o la voce Progetto "
        TrattaCampi(TIPO, ListFields, "TO_VSRIF", VsRif, "", 50, "Vs.Rif." & vbCrLf & StrVsRif)
        ' The causal code defaults to the configured sales causal, and its description is then
        ' read from TA_CAUSALE; project and payment below follow the same code-then-description
        ' pairing.
        TrattaCampi(TIPO, ListFields, "TO_CAUSALE", Causale, Gea.GetGBL_CAUSALI_VENDITA, 2, "Cod.Causale" & vbCrLf & "Causale di Movimentazione di Magazzino (o di Contabilità)" & vbCrLf & "In base alla causale è possibile definire se deve essere movimenta il carico e/o lo scarico" & vbCrLf & "Per maggiori dettagli sull'operatività si veda come sono definite le causali in 'Gestione Tabelle'")
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Causale_Desc, "", 30, "Causale", "TA_CAUSALE", , True)
        TrattaCampi(TIPO, ListFields, "TO_PROGETTO", Progetto, "", 10, "Cod.Progetto" & vbCrLf & "Il progetto serve per collegare tra loro diversi documenti" & vbCrLf & "Per un'impresa edile il progetto può essere un cantiere, per una società informatica un software, ecc." & vbCrLf & "Serve anche per il raggruppamento di entrate e uscite al fine di determinare un budget" & vbCrLf & "Può essere usato in modo differente in base alla metodologia adottata in azienda" & vbCrLf & "E' liberamente gestibile dall'azienda utente secondo proprie regole commerciali")
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Progetto_Desc, "", 30, "Progetto", "TA_PROGETTI", , True)
        ' Free-text notes use width 32000, the largest in this list. The same width is also passed
        ' for Mezzo, Lingua and RAGGRBOLLE, whose defaults are enumeration members rather than
        ' text.
        TrattaCampi(TIPO, ListFields, "TO_NOTE", Note, "", 32000, "Note" & vbCrLf & "Note libere da stampare sul documento, solitamente al fondo")
        TrattaCampi(TIPO, ListFields, "TO_NOTEDOC", NoteDoc, "", 32000, "Note Voci Documento" & vbCrLf & "'Note su Corpo Documento' possono essere stampate nello spazio dedicato alle righe del documento (prima e/o dopo l'elenco degli articoli)" & vbCrLf & "Le note presenti sulle righe articoli, di norma stampate sotto l'articolo di riferimento, possono non essere stampate")
        ' Transport responsibility defaults to GEA_TrasportoACuraDel.Mittente; carrier, porto,
        ' resa and via share the same transport help line.
        TrattaCampi(TIPO, ListFields, "TO_MEZZO", Mezzo, GEA_TrasportoACuraDel.Mittente, 32000, "Trasporto a cura del" & vbCrLf & "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        TrattaCampi(TIPO, ListFields, "TO_VETTORE", Vettore, "", 5, "Cod.Vettore" & vbCrLf & "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        TrattaCampi(TIPO, ListFields, "TO_PORTO", Porto, "", 20, "Porto" & vbCrLf & "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        TrattaCampi(TIPO, ListFields, "TO_RESA", Resa, "", 20, "Resa" & vbCrLf & "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        TrattaCampi(TIPO, ListFields, "TO_VIA", Via, "", 30, "Mezzo di Spedizione" & vbCrLf & "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        ' Pagam holds a three-character code. When the chosen term has no fixed schedule,
        ' PagamConv, up to 250 characters, holds the agreed terms as free text.
        TrattaCampi(TIPO, ListFields, "TO_PAGAM", Pagam, "", 3, "Cod.Pagamento" & vbCrLf & "Se nella lista non è prevista la scadenza è possibile usare la voce 'Come Convenuto'" & vbCrLf & "In questo modo sarà possibile definire liberamente scadenze ed importi")
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Pagam_Desc, "", 30, "Pagamento", "TA_PAGAM", , True)
        TrattaCampi(TIPO, ListFields, "TO_PAGAMCONV", PagamConv, "", 250, "Pagamento Convenuto" & vbCrLf & "Se nella lista non è prevista la scadenza è possibile usare la voce 'Come Convenuto'" & vbCrLf & "In questo modo sarà possibile definire liberamente scadenze ed importi")
        Dim StrB_Appoggio As String = "Banca d'Appoggio" & vbCrLf & "Indicare la banca e le coordinate su cui si desidera ricevere l'accredito oppure la banca del cliente se il pagamento avviene per Ri.Ba. "
        ' Only the Banca member of BancaAppoggio is bound here, to a 70-character column.
        TrattaCampi(TIPO, ListFields, "TO_BANCAAPP", BancaAppoggio.Banca, "", 70, StrB_Appoggio)
        TrattaCampi(TIPO, ListFields, "TO_LINGUA", Lingua, GlobalLanguage.TuttiIComuni, 32000, "Lingua" & vbCrLf & "Lingua utilizzata sui documenti emessi")
        ' The grouping mode defaults to one invoice covering all DDTs.
        TrattaCampi(TIPO, ListFields, "TO_RAGGRBOLLE", RAGGRBOLLE, (GEA_TipoRaggruppamentoDDT.UnaFatturaPerTuttiDDT), 32000, "Raggr.DDT" & vbCrLf & "Indica come eseguire il raggruppamento dei Documenti di Trasporto sulle fatture a fine mese" & vbCrLf & "Le modalità di raggruppamento di tutti i DDT su un'unica fattura (consigliata) genera una sola fattura per cliente" & vbCrLf & "In alternativa possono essere create tante fatture quanti sono i documenti emessi" & vbCrLf & "oppure un documento per ogni sede di spedizione merce (in questo caso deve essere prevsto un codice specifico, non è sufficiente modificare l'indirizzo)" & vbCrLf & "o ancora una fattura per ogni progetto indicato sui DDT" & vbCrLf & "Oppure può essere definita una azienda Capofila del Gruppo avente codice XXXX0 che riceverà tutte le fatture che sarebbero destinate ai codici XXXXX")
        ' Exemption code, its description and the VAT rate are all members of Iva; PercIVA
        ' defaults to 0, and its help says it is set only when it differs from the ordinary
        ' regime.
        TrattaCampi(TIPO, ListFields, "TO_ESENZ", Iva.Esenz, "", 3, "Cod.Esenzione" & vbCrLf & "Causale di esenzione, sarà usato in automatico (ma modificabile) al momento della registrazione dei documenti e delle scritture contabili" & vbCrLf & "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella")
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Iva.Esenz_Desc, "", 30, "Esenzione", "TA_ESENZ", , True)
        TrattaCampi(TIPO, ListFields, "TO_PERCIVA", Iva.PercIVA, 0, 5, "%IVA" & vbCrLf & "Aliquota IVA che viene applicata in automatico (ma modificabile) durante la generazione dei documenti e delle scritture contabili" & vbCrLf & "Deve essere indicata solo se diversa dal regime di IVA ordinario")
        TrattaCampi(TIPO, ListFields, "TO_VALUTA", Valuta, Gea.GetGBL_EURO, 4, "Divisa" & vbCrLf & "Codice della divisa usata per impostazione predefinita (EUR)")
        ' Agent, sub-agent and segnalatore are each five-character codes sharing one help text.
        TrattaCampi(TIPO, ListFields, "TO_AGENTE", Agente, "", 5, "Cod.Agente" & vbCrLf & "Agente commerciale che ha diritto ad una provvigione sulle vendite" & vbCrLf & "Indicare il subagente solo se la provvigione deve essere riconosciuta direttamente")
        TrattaCampi(TIPO, ListFields, "TO_SUBAGENTE", SubAgente, "", 5, "Cod.SubAgente" & vbCrLf & "Agente commerciale che ha diritto ad una provvigione sulle vendite" & vbCrLf & "Indicare il subagente solo se la provvigione deve essere riconosciuta direttamente")
        TrattaCampi(TIPO, ListFields, "TO_SEGNALATORE", SEGNALATORE, "", 5, "Cod.Segnalatore" & vbCrLf & "Agente commerciale che ha diritto ad una provvigione sulle vendite" & vbCrLf & "Indicare il subagente solo se la provvigione deve essere riconosciuta direttamente")
        ' StrSpese starts with vbCrLf so it can be appended directly to each short title below.
        ' The four expense columns, the discount and the advance all use width 11, default 0 and
        ' format {0:n2}, which shows two decimals with group separators, e.g. 1234.5 as 1,234.50
        ' under an English culture.
        Dim StrSpese As String = vbCrLf & "Spese addebitate al cliente, di natura diversa e liberamente utilizzabili" & vbCrLf & "Se inserite negli ordini o nei DDT vengono riportate in cascata secondo logiche diverse" & vbCrLf & "Dagli ordini vengono riportate solo attraverso l'importazione completa del documento" & vbCrLf & "Dai DDT alle fatture sono sommate tutte le spese presenti nei vari documenti" & vbCrLf & "ad eccezione delle spese bancarie che sono uniche e legate al tipo pagamento" & vbCrLf & "Se si vuole ottenere un comportamento differente inserire la voce di spesa nelle righe"
        TrattaCampi(TIPO, ListFields, "TO_SPTRASP", SpTrasp, 0, 11, "S.Trasporto" & StrSpese, , , , , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TO_SPIMB", SpImb, 0, 11, "Sp.Imballo" & StrSpese, , , , , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TO_SPMONTAGGIO", SpMontaggio, 0, 11, "S.Montaggio" & StrSpese, , , , , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TO_SPINCASSO", SpIncasso, 0, 11, "Sp.Incasso" & StrSpese, , , , , "{0:n2}")
        ' ScontoAgg is kept on the order so it can be carried to an invoice; per its help, when an
        ' invoice is built from several orders only the first one's value counts.
        TrattaCampi(TIPO, ListFields, "TO_SCONTOAGG", ScontoAgg, 0, 11, "Sconto Aggiuntivo" & vbCrLf & "Sconto aggiuntivo sul totale fattura" & vbCrLf & "Negli altri documenti (offerte,ordini,DDT) questo valore non viene considerato ai fini del calcolo del documento" & vbCrLf & "ma è presente nelle diverse schede affinchè, se valorizzato, possa essere riportato in fattura." & vbCrLf & "Qualora la fattura fosse generata da diversi DDT/Ordini verrà considerato solo il valore presente nel primo DDT/Ordine", , , , , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TO_PAGATO", AnticipoPagato, 0, 11, "Anticipo/Compensazione" & vbCrLf & "Importi da non riportatare sullo scadenziario" & vbCrLf & "Può contenere Anticipi già incassati/pagati o importi da compensare con altri debiti/crediti " & vbCrLf & "Qualora non sia già stata eseguita precedentemente, dovrà essere creata a mano una scrittura di prima nota per registrare il suddetto anticipo", , , , , "{0:n2}")

        ' Both delivery dates default to Now with the time included, unlike the order date, while
        ' the evasion date defaults to the fixed date 1/1/1901.
        TrattaCampi(TIPO, ListFields, "TO_DATACONS", DataCons, Now, 10, "Data Consegna" & vbCrLf & "Data Prevista per la consegna della merce")
        TrattaCampi(TIPO, ListFields, "TO_DATARCONS", DataRCons, Now, 10, "Data Richiesta Consegna" & vbCrLf & "Data Richiesta dal cliente per la consegna della merce")
        TrattaCampi(TIPO, ListFields, "TO_DATA_EVASIONE", DataEvasione, #1/1/1901#, 10, "Data Evasione Ordine" & vbCrLf & "Data di Evasione Totale dell'ordine" & vbCrLf & "Se l'ordine non è completamente evaso questa data è ininfluente")

        TrattaCampi(TIPO, ListFields, "TO_NOMEFILE_CLIFOR", NomeFileCliFor, "", 90, "Nome File" & vbCrLf & "Documento fornito dalla controparte in Formato PDF o altro che possa essere letto ed archiviato")

        ' Evaso defaults to False; DataEvasione above is the date that goes with it.
        TrattaCampi(TIPO, ListFields, "TO_EVASO", Evaso, False, 10, "Evaso" & vbCrLf & "Identifica l'ordine come completamente evaso")

        ' The unloading warehouse defaults to the configured warehouse returned by
        ' Gea.GetGBL_MAGAZ.
        TrattaCampi(TIPO, ListFields, "TO_MAGAZ", Magaz, Gea.GetGBL_MAGAZ, 5, "Cod.Mag.Scarico" & vbCrLf & "Magazzino di Provenienza della merce da consegnare" & vbCrLf & "Solitamente corrisponde al magazzino principale" & vbCrLf & "Utilizzato per gestire Impegnato/Ordinato anche su Magazzino diverso da Principale")

        ' The two grand totals are not stored columns. The column argument is an SQL expression
        ' with its own alias, summing taxable amount and tax, once for the VAL pair and once for
        ' the LIRE pair used for the euro figures.
        Dim GblStrFatturaTotale As String = "(TO_IMPONVAL + TO_IMPOSVAL) As SALDOTOTFAT"
        Dim GblStrFatturaTotaleEuro As String = "(TO_IMPONLIRE + TO_IMPOSLIRE) As SALDOTOTFAT_EURO"

        ' On Access-like or SQL Server-like backends the sum is rounded to two decimals, e.g.
        ' 81.967 + 18.032 = 99.999 gives 100.00; on any other backend the plain sum is kept.
        If DBFunct.GetTipo_IsAccessLike() Or DBFunct.GetTipo_IsSQLServerLike() Then

            GblStrFatturaTotale = "(Round(TO_IMPONVAL + TO_IMPOSVAL, 2)) As SALDOTOTFAT"
            GblStrFatturaTotaleEuro = "(Round(TO_IMPONLIRE + TO_IMPOSLIRE, 2)) As SALDOTOTFAT_EURO"

        End If


        ' Titles for the six total columns stay empty unless the user may see prices for this side
        ' of the document.
        Dim Est1 As String = ""
        Dim Est2 As String = ""
        Dim Est3 As String = ""
        Dim Est1Euro As String = ""
        Dim Est2Euro As String = ""
        Dim Est3Euro As String = ""

        ' Customer documents need VisualizzaPrezziVendita and supplier documents need
        ' VisualizzaPrezziAcquisto. For example, a customer order with only purchase prices
        ' visible leaves all six titles empty. The columns are still passed to TrattaCampi either
        ' way.
        If (IsCliente() And Gea.VisualizzaPrezziVendita) Or (Not IsCliente() And Gea.VisualizzaPrezziAcquisto) Then
            Est1 = "Tot.Impon."
            Est2 = "Tot.IVA"
            Est3 = "Tot.Documento"
            Est1Euro = "Tot.Impon.(Euro)"
            Est2Euro = "Tot.IVA(Euro)"
            Est3Euro = "Tot.Doc.(Euro)"

        End If

        ' All six totals carry True in the tenth argument, the same position used by the lookup
        ' descriptions; the two computed expressions bind to SaldoTotDoc and TotDocEuro.
        TrattaCampi(TIPO, ListFields, "TO_IMPONVAL", TotImpon, 0, 11, Est1, , , True, , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TO_IMPOSVAL", TotImpos, 0, 11, Est2, , , True, , "{0:n2}")
        TrattaCampi(TIPO, ListFields, GblStrFatturaTotale, SaldoTotDoc, 0, 11, Est3, , , True, , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TO_IMPONLIRE", TotImponEuro, 0, 11, Est1Euro, , , True, , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TO_IMPOSLIRE", TotImposEuro, 0, 11, Est2Euro, , , True, , "{0:n2}")
        TrattaCampi(TIPO, ListFields, GblStrFatturaTotaleEuro, TotDocEuro, 0, 11, Est3Euro, , , True, , "{0:n2}")


        ' In SIMULAZIONE mode the ten extra values are packed into Blob before the TO_BLOB call
        ' below, so that call sees the current member values; Blob is reset first, so packing
        ' starts from an empty value.
        If TIPO = DBClass.TipoTrattaCampi.SIMULAZIONE Then

            Blob = ""
            ' The keys written here must match those read back in the RECORDSET branch exactly,
            ' otherwise a value would not be found under its key when unpacked.
            CopiaInBlob("FPA_OrdAcq_Num", FPA_OrdAcq_Num)
            CopiaInBlob("FPA_OrdAcq_Data", FPA_OrdAcq_Data)
            CopiaInBlob("FPA_NumItem", FPA_NumItem)
            CopiaInBlob("FPA_CodiceCommessaConvenzione", FPA_CodiceCommessaConvenzione)
            CopiaInBlob("FPA_CodiceCUP", FPA_CodiceCUP)
            CopiaInBlob("FPA_CodiceCIG", FPA_CodiceCIG)
            CopiaInBlob("FPA_CodiceContratto", FPA_CodiceContratto)
            CopiaInBlob("StNoteTesta", StNoteTesta)
            CopiaInBlob("StNoteCoda", StNoteCoda)
            CopiaInBlob("NonStampareNoteRighe", NonStampareNoteRighe)
        End If

        ' TO_BLOB is the single column carrying all ten packed values; it has no title and a width
        ' of 32000.
        TrattaCampi(TIPO, ListFields, "TO_BLOB", Blob, "", 32000, "", , , , , )

        ' In RECORDSET mode the unpacking follows the TO_BLOB call, because it reads whatever Blob
        ' holds once that call has handled it.
        If TIPO = DBClass.TipoTrattaCampi.RECORDSET Then

            ' Each value is converted to its member's type: the purchase-order date goes through
            ' VariantType.Date, the three note flags through VariantType.Boolean, the other six as
            ' strings; every call passes an empty string as the last argument.
            FPA_OrdAcq_Num = Conv(CopiaDaBlob("FPA_OrdAcq_Num"), VariantType.String, "")
            FPA_OrdAcq_Data = Conv(CopiaDaBlob("FPA_OrdAcq_Data"), VariantType.Date, "")
            FPA_NumItem = Conv(CopiaDaBlob("FPA_NumItem"), VariantType.String, "")
            FPA_CodiceCommessaConvenzione = Conv(CopiaDaBlob("FPA_CodiceCommessaConvenzione"), VariantType.String, "")
            FPA_CodiceCUP = Conv(CopiaDaBlob("FPA_CodiceCUP"), VariantType.String, "")
            FPA_CodiceCIG = Conv(CopiaDaBlob("FPA_CodiceCIG"), VariantType.String, "")
            FPA_CodiceContratto = Conv(CopiaDaBlob("FPA_CodiceContratto"), VariantType.String, "")
            StNoteTesta = Conv(CopiaDaBlob("StNoteTesta"), VariantType.Boolean, "")
            StNoteCoda = Conv(CopiaDaBlob("StNoteCoda"), VariantType.Boolean, "")
            NonStampareNoteRighe = Conv(CopiaDaBlob("NonStampareNoteRighe"), VariantType.Boolean, "")
        End If
        ' The ten spare columns share width 50 and empty defaults. Each title comes from
        ' GetGBL_ANJOLLY with its slot number, 1 to 10, so every slot's title is set by
        ' configuration.
        TrattaCampi(TIPO, ListFields, "TO_AN_JOLLY1", Jolly.J1, "", 50, Gea.GetGBL_ANJOLLY(1, True), , , , , )
        TrattaCampi(TIPO, ListFields, "TO_AN_JOLLY2", Jolly.J2, "", 50, Gea.GetGBL_ANJOLLY(2, True), , , , , )
        TrattaCampi(TIPO, ListFields, "TO_AN_JOLLY3", Jolly.J3, "", 50, Gea.GetGBL_ANJOLLY(3, True), , , , , )
        TrattaCampi(TIPO, ListFields, "TO_AN_JOLLY4", Jolly.J4, "", 50, Gea.GetGBL_ANJOLLY(4, True), , , , , )
        TrattaCampi(TIPO, ListFields, "TO_AN_JOLLY5", Jolly.J5, "", 50, Gea.GetGBL_ANJOLLY(5, True), , , , , )
        TrattaCampi(TIPO, ListFields, "TO_AN_JOLLY6", Jolly.J6, "", 50, Gea.GetGBL_ANJOLLY(6, True), , , , , )
        TrattaCampi(TIPO, ListFields, "TO_AN_JOLLY7", Jolly.J7, "", 50, Gea.GetGBL_ANJOLLY(7, True), , , , , )
        TrattaCampi(TIPO, ListFields, "TO_AN_JOLLY8", Jolly.J8, "", 50, Gea.GetGBL_ANJOLLY(8, True), , , , , )
        TrattaCampi(TIPO, ListFields, "TO_AN_JOLLY9", Jolly.J9, "", 50, Gea.GetGBL_ANJOLLY(9, True), , , , , )
        TrattaCampi(TIPO, ListFields, "TO_AN_JOLLY10", Jolly.J10, "", 50, Gea.GetGBL_ANJOLLY(10, True), , , , , )

        TrattaCampi(TIPO, ListFields, "TO_MODULO_STAMPA", ModuloStampaAlternativa, "", 20, "Modulo Alternativo di Stampa" & vbCrLf & "Modulo da utilizzare per la stampa dei documenti")


        ' The plate and mileage columns are always passed but get a title only in workshop mode;
        ' CLERK_KM defaults to 0 and the plate to an empty string.
        Dim Targa As String = ""
        Dim KM As String = ""
        GBL_AUTOFFICINE = Gea.GetGBL_AUTOFFICINE
        If GBL_AUTOFFICINE Then
            Targa = "Targa"
            KM = "Km"
        End If

        TrattaCampi(TIPO, ListFields, "TO_CLERK_TARGA", CLERK_TARGA, "", 15, Targa, , , , , )
        TrattaCampi(TIPO, ListFields, "TO_CLERK_KM", CLERK_KM, 0, 15, KM, , , , , )

        ' Make, model and frame lookups from MA_AUTOMOBILI are added only in workshop mode, so in
        ' that mode the column list itself changes, not just the titles.
        If Gea.GetGBL_AUTOFFICINE Then

            TrattaCampi(TIPO, ListFields, "MA_MARCA", Clerk_Marca, "", 30, "Marca", "MA_AUTOMOBILI", , True)
            TrattaCampi(TIPO, ListFields, "MA_MODELLO", Clerk_Modello, "", 30, "Modello", "MA_AUTOMOBILI", , True)
            TrattaCampi(TIPO, ListFields, "MA_TELAIO", Clerk_Telaio, "", 30, "Telaio", "MA_AUTOMOBILI", , True)
        End If
        ' Operatore is passed with no title at all, and DataUltMod defaults to Now, like the two
        ' delivery dates.
        TrattaCampi(TIPO, ListFields, "TO_OPERATORE", Operatore, "", 2, , , , )
        TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.", , , )

    End Sub

End Class
