' Holds the program's global state and fixed wording in one module, so every member is shared and
' can be reached from anywhere in the project without an instance. Two kinds of member sit side by
' side. The first is mutable public fields: assistance status, the last table and field recorded,
' search modes, the current user, and shared registry, warehouse and price-list objects. The
' second is a long set of Italian String constants shown as tooltips and dialog messages. There
' are no methods, so no call order is imposed, and each field keeps its language default (Nothing,
' False, 0 or the minimum Date) until other code assigns it. Multi-line texts are joined with
' vbNewLine at compile time, and each constant's value is copied into the code that uses it.
Imports System.IO
Imports System.Web.Mail
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices


Imports ClsB_Base
Imports ClsB_Base.Strings
Imports ClsB_Base.[Global]
Imports ClsB_Base.Mail
Imports LormeTo.FileIniBase


Partial Public Module Gea

    ' =======================================================
    '                    V A R I A B I L I   PUBBLICHE
    ' =======================================================

    ' -----------------------------------------
    '      V a r i a b i l i   G l o b a l i 
    ' -----------------------------------------

    ' Campo memo presente sotto "Gestione Tabelle - Utilita
    '-----------------------------------------------------------
    Public GBL_VDB As Integer
    ''' <summary>
    ''' Table name paired with the field name on the next line. As a String field it is Nothing
    ''' until assigned, so reading a member such as Length on it before then throws a
    ''' NullReferenceException.
    ''' </summary>
    Public GBL_VDB_ULTIMOCAMPODATABASE_TABLENAME As String
    ''' <summary>
    ''' Field name that goes with the table name above. Nothing in this module keeps the two in
    ''' step, so code that records one must record the other too, or a reader would pair a table
    ''' with a stale field.
    ''' </summary>
    Public GBL_VDB_ULTIMOCAMPODATABASE_FIELDNAME As String
    ''' <summary>
    ''' The GBL_ASSIST_ fields from here to the last IVA flag are plain shared variables with no
    ''' initializer. The String starts as Nothing, the Date as the minimum date, and each Boolean as
    ''' False, so a read before they are loaded sees exactly those values.
    ''' </summary>
    Public GBL_ASSIST_TIPOSERVIZIO As String
    ''' <summary>
    ''' A Date is a structure and can never be Nothing. Unassigned, it equals Date.MinValue, so
    ''' comparing it with today's date places it in the past rather than raising an error.
    ''' </summary>
    Public GBL_ASSIST_SCADENZA As Date
    ''' <summary>
    ''' Independent of the date above: setting this flag leaves the stored date unchanged, so any
    ''' rule that combines the two has to read both.
    ''' </summary>
    Public GBL_ASSIST_SCADENZA_SOSPESA As Boolean
    ''' <summary>
    ''' Starts False. Like the other flags in this group, it is only as current as the last code
    ''' that wrote it, since the module never refreshes anything itself.
    ''' </summary>
    Public GBL_ASSIST_TICKET_ESAURITI As Boolean
    ''' <summary>
    ''' The two flags that follow share this one's name as a prefix but are separate Booleans.
    ''' Setting or clearing this one does not touch them.
    ''' </summary>
    Public GBL_ASSIST_CONTAB_IVA_NON_ATTIVA As Boolean
    Public GBL_ASSIST_CONTAB_IVA_NON_ATTIVA_VERIFICARE_CONT As Boolean
    ''' <summary>
    ''' Third member of the group. All three start False and can hold any combination, including a
    ''' VERIFICARE flag being True while the base flag is False.
    ''' </summary>
    Public GBL_ASSIST_CONTAB_IVA_NON_ATTIVA_VERIFICARE_PROD As Boolean

    ' Licenza
    '---------------------------------
    Public Const GBL_LICENZA_FREE As String = "GN50"
    Public Const GBL_LICENZA_CRYPT_SKEY As String = "GPL"

    ''' <summary>
    ''' Starts at 0 until assigned. Being a Long, it widens without loss when compared with Integer
    ''' values or with Date.Year.
    ''' </summary>
    Public GBL_MODULE_ANNOSCAD_CONTAB As Long
    ''' <summary>
    ''' Starts False until assigned. Unlike the licence constants just above, it is a field, so its
    ''' value can change at run time.
    ''' </summary>
    Public GEA_MODULE_LOCK_TRIALVERSION As Boolean

    '   Messaggi standard su tooltip dialog
    '   ------------------------------------
    '   Campi invisibili su letture  (Ho inserito semplicemente _ in testa)
    '   Questi campi non sono utili al normale funzionamento del programma ma solo
    '   per eventuali ricerche su altre procedure di rimpatrio dati o simili
    Public Const GBL_MSG_TOOLTIP_GEA_SOLOARCHIVIO As String = "Utilizzato solo con finalità di archivio o in funzioni personalizzate"
    ''' <summary>
    ''' Like every GBL_MSG_ constant, this text is fixed at compile time and inlined where it is
    ''' used. Editing the wording therefore needs a rebuild of every assembly that references it.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_OPERATORE As String = "Iniziali o sigla dell'operatore che ha modificato la registrazione"
    ''' <summary>
    ''' Tells the user the field stores the date of the record's last change. It pairs with the
    ''' operator tooltip above, which names who made that change.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_DATAULTMOD As String = "Data in cui è avvenuta l'ultima modifica della registrazione"

    '   Campi classe Anag
    Public Const GBL_MSG_TOOLTIP_GEA_AN_NOME As String = "Nome e cognome o descrizione identificativa"
    ''' <summary>
    ''' One-word tooltip for the address field in the Anag group. Having no vbNewLine, it shows on a
    ''' single line.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_AN_INDIRIZZO As String = "Indirizzo"

    '   Campi classe Tabe
    Public Const GBL_MSG_TOOLTIP_GEA_TA_CODICE As String = "Il codice identifica in modo univoco una registrazione" & vbNewLine &
                                    "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"
    ''' <summary>
    ''' Warns the user that the description may appear on printed documents, so its wording can
    ''' reach customers.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_TA_DESCRI As String = "La descrizione indicata può comparire sulla stampa dei documenti"
    ''' <summary>
    ''' Four lines joined with vbNewLine. They say that for invoices the series also selects the VAT
    ''' register section. For orders, an empty series means one numbering shared across document
    ''' types and years, while a set series restarts every year.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_TA_SERIE As String =
        "Serie di numerazione associata al tipo di documento emesso" & vbNewLine &
        "Per le fatture indica anche il sezionale del registro IVA in cui queste devono apparire" & vbNewLine &
        "Per gli Ordini se la serie non è inserita la numerazione è comune ai diversi tipo di documento" & vbNewLine &
        "e continuativa negli anni, se presente ogni numerazione si azzera all'inizio dell'anno"

    '   Campi classe Tdoc
    Public Const GBL_MSG_TOOLTIP_GEA_NUMDOC_EXT As String = "Numero ed estensione del documento" & vbNewLine &
                            "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')"
    ''' <summary>
    ''' Short tooltip for the issue date of the document, shown on one line.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_DATADOC As String = "Data in cui è stato emesso il documento"
    ''' <summary>
    ''' Covers both directions in one text: the customer who receives the document or, on purchases,
    ''' the supplier who sends it.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_CLIFAT As String = "Cliente destinatario (o fornitore mittente) del documento"
    ''' <summary>
    ''' After the first two lines it lists three alternatives, one per line, for goods going to a
    ''' site other than the administrative seat. These are a second customer code, the list of
    ''' alternative sites on the customer card, or a destination typed on the document itself.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_CLISPED As String = "Sede di destinazione del materiale" & vbNewLine &
                            "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbNewLine &
                            "- Inserire un secondo codice anagrafica cliente" & vbNewLine &
                            "- Inserire la lista delle sedi alternative nella scheda cliente" & vbNewLine &
                            "- Inserire la destinazione direttamente sul documento"
    ''' <summary>
    ''' One flag text covers both cash-basis VAT and suspended VAT.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_DOCIVAxCASSA As String = "Documento con IVA x Cassa o in Sospensione"
    ''' <summary>
    ''' States that with reverse charge on a purchase no self-invoice is created, and the sales VAT
    ''' register entry is made automatically.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_DOCREVCHARGE As String = "Documento acquisto con Reverse Charge" & vbNewLine &
                                            "L'autofattura non deve essere creata e la registrazione sul registro IVA vendite è automatica"
    ''' <summary>
    ''' Also explains the unchecked state: not ticked means a supply of goods, so the flag has only
    ''' these two readings.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_FATTSERVIZI As String = "Documento relativo ad una fornitura di servizi" & vbNewLine &
                            "Se non spuntato si intende che il documento è relativo ad una fornitura di beni"
    ''' <summary>
    ''' Says the per-document choice takes priority over the general inclusion rules, so where both
    ''' apply this setting wins.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_INCL_SPESOMETRO As String = "Determina se includere o escludere il documento nell'Esterometro" & vbNewLine &
                            "Con priorità rispetto alle regole generali indicate"
    ''' <summary>
    ''' Explains that for movements other than purchases and sales, the stock held at the other
    ''' sites is updated as well.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_MAGAZ As String = "Magazzino di provenienza/destinazione della merce" & vbNewLine &
                            "Può essere il magazzino principale o la sede di Clienti, Fornitori, Fiere o altre destinazioni" & vbNewLine &
                            "Nel caso di movimenti diversi da acquisti o vendite, viene aggiornata la giacenza nelle sedi diverse"
    ''' <summary>
    ''' Five lines describing the project as a free link between documents and as a way to group
    ''' income and costs into a budget. The examples given are a building site or a software
    ''' product.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_PROGETTO As String = "Il progetto serve per collegare tra loro diversi documenti" & vbNewLine &
                            "Per un'impresa edile il progetto può essere un cantiere, per una società informatica un software, ecc." & vbNewLine &
                            "Serve anche per il raggruppamento di entrate e uscite al fine di determinare un budget" & vbNewLine &
                            "Può essere usato in modo differente in base alla metodologia adottata in azienda" & vbNewLine &
                            "E' liberamente gestibile dall'azienda utente secondo proprie regole commerciali"
    ''' <summary>
    ''' Describes an optional reference by which the counterparty finds the document in its own
    ''' records.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_VSRIF As String = "Codice Identificativo con cui il cliente/fornitore riconosce il documento" & vbNewLine &
                            "Informazione solitamente facoltativa che ha lo scopo di aiutare la controparte nella ricerca del documento"
    ''' <summary>
    ''' Six lines on how charges cascade. From orders they pass only through a full import of the
    ''' document. From transport documents into invoices all charges are summed, except bank
    ''' charges, which stay single because they follow the payment type. The last line suggests
    ''' entering the charge as a row for any other behaviour.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_SPESE As String = "Spese addebitate al cliente, di natura diversa e liberamente utilizzabili" & vbNewLine &
                            "Se inserite negli ordini o nei DDT vengono riportate in cascata secondo logiche diverse" & vbNewLine &
                            "Dagli ordini vengono riportate solo attraverso l'importazione completa del documento" & vbNewLine &
                            "Dai DDT alle fatture sono sommate tutte le spese presenti nei vari documenti" & vbNewLine &
                            "ad eccezione delle spese bancarie che sono uniche e legate al tipo pagamento" & vbNewLine &
                            "Se si vuole ottenere un comportamento differente inserire la voce di spesa nelle righe"
    ''' <summary>
    ''' Single-line tooltip for the language used on issued documents.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_LINGUA As String = "Lingua utilizzata sui documenti emessi"
    ''' <summary>
    ''' States that the extra discount is computed only on invoices; offers, orders and transport
    ''' documents carry it without using it. When one invoice comes from several of them, only the
    ''' first one's value counts. For example, transport documents carrying 5 and 3 give an invoice
    ''' discount of 5.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_SCONTOAGG As String = "Sconto aggiuntivo sul totale fattura" & vbNewLine &
                            "Negli altri documenti (offerte,ordini,DDT) questo valore non viene considerato ai fini del calcolo del documento" & vbNewLine &
                            "ma è presente nelle diverse schede affinchè, se valorizzato, possa essere riportato in fattura." & vbNewLine &
                            "Qualora la fattura fosse generata da diversi DDT/Ordini verrà considerato solo il valore presente nel primo DDT/Ordine"
    ''' <summary>
    ''' Two lines; the second says the source warehouse is usually the main one.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_MAGAZ_PROV As String = "Magazzino di Provenienza della merce da consegnare" & vbNewLine &
                            "Solitamente corrisponde al magazzino principale"
    ''' <summary>
    ''' Notes printed on the document, usually at its foot, as opposed to the body notes in the next
    ''' constant.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_NOTE As String = "Note libere da stampare sul documento, solitamente al fondo"
    ''' <summary>
    ''' The first two pieces are joined with a plain space, not vbNewLine, so the quoted label and
    ''' the parenthesis share one line. Only the later join breaks the line.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_NOTE_DOC As String = "'Note su Corpo Documento' possono essere stampate nello spazio dedicato alle righe del documento " &
                                                          "(prima e/o dopo l'elenco degli articoli)" & vbNewLine &
                                                          "Le note presenti sulle righe articoli, di norma stampate sotto l'articolo di riferimento, possono non essere stampate"
    ''' <summary>
    ''' Six lines listing the ways to group transport documents into monthly invoices. The options
    ''' are one invoice per customer (recommended), one per document, one per shipping site (which
    ''' needs its own code), or one per project. Last is a group leader whose code follows the XXXX0
    ''' pattern and receives the invoices meant for the XXXXX codes.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RAGGRBOLLE As String = "Indica come eseguire il raggruppamento dei Documenti di Trasporto sulle fatture a fine mese" & vbNewLine &
                    "Le modalità di raggruppamento di tutti i DDT su un'unica fattura (consigliata) genera una sola fattura per cliente" & vbNewLine &
                    "In alternativa possono essere create tante fatture quanti sono i documenti emessi" & vbNewLine &
                    "oppure un documento per ogni sede di spedizione merce (in questo caso deve essere prevsto un codice specifico, non è sufficiente modificare l'indirizzo)" & vbNewLine &
                    "o ancora una fattura per ogni progetto indicato sui DDT" & vbNewLine &
                    "Oppure può essere definita una azienda Capofila del Gruppo avente codice XXXX0 che riceverà tutte le fatture che sarebbero destinate ai codici XXXXX"
    ''' <summary>
    ''' Explains that these amounts are kept out of the payment schedule and that a journal entry
    ''' for the advance must be made by hand if not already done. Its last two pieces are joined
    ''' without a line break.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_ANTICIPO_PAGATO As String = "Importi da non riportatare sullo scadenziario" & vbNewLine &
                                                        "Può contenere Anticipi già incassati/pagati o importi da compensare con altri debiti/crediti " & vbNewLine &
                                                        "Qualora non sia già stata eseguita precedentemente, dovrà essere creata a mano una scrittura di prima nota " &
                                                        "per registrare il suddetto anticipo"

    ' Righe Documenti
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_CODART As String = "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbNewLine &
                                                    "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbNewLine &
                                                    "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi"
    ''' <summary>
    ''' Says an empty phase or variant means the finished product.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_VARIANTE As String = "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" & vbNewLine &
                                                    "Se non presente si intende il prodotto finito"
    ''' <summary>
    ''' One-line tooltip for the unit in which the quantity is expressed.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_UNMIS As String = "Unità di misura in cui è espressa la quantità"
    ''' <summary>
    ''' Asks for both the number and, where required, the unit of measure.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_QTA As String = "Quantità della compravendita e/o del carico/scarico" & vbNewLine &
                                                        "Indicare sia il valore che l'Unità di Misura (ove richiesta)"
    ''' <summary>
    ''' One-line tooltip covering price and discounts together.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_PREZZO As String = "Prezzo e sconti applicati"
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_PROVVIGIONI As String = "Percentuale/Importo di provvigione sulla vendita dell'articolo"
    ''' <summary>
    ''' Same wording as the constant above without the amount option, so it mentions the percentage
    ''' only.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_PROVVIGIONI_SOLOPERC As String = "Percentuale di provvigione sulla vendita dell'articolo"
    ''' <summary>
    ''' Requires one serial number per line and nothing else on it. When serials are given, the
    ''' number of lines must equal the quantity: a quantity of 3 needs exactly three lines.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_MATRICOLE As String = "Elenco delle matricole o dei numeri di serie dei prodotti" & vbNewLine &
                    "Riportare una matricola per ogni riga del campo e non inserire qui altre informazioni diverse dalla matricola stessa" & vbNewLine &
                    "Se indicate le matricole, il numero di righe di questo campo deve corrispondere alla quantità"
    ''' <summary>
    ''' Allows up to two production lots and says that lot codes let purchase lots be linked to
    ''' production lots for tracing.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_LOTTI As String = "E' possibile indicare fino a due lotti di produzione" & vbNewLine &
                    "Se presente il codice lotto sarà possibile tracciare la produzione" & vbNewLine &
                    "creando relazioni tra i lotti di acquisto e di produzione"
    ''' <summary>
    ''' Contrasts two behaviours. On sales and purchases, accessories do not move stock, so a
    ''' separate row is needed for that. In production they are deducted like bill-of-materials
    ''' components.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_ARTICOLI_ACCESSORI As String = "Elenco degli articoli accessori al prodotto venduto o prodotto" & vbNewLine &
                    "Sulle vendite/acquisti gli accessori non vengono caricati/scaricati dal magazzino," & vbNewLine &
                    "se si desidera movimentare il magazzino inserire gli accessori su un'altra riga, come se si trattasse di articolo autonomo." & vbNewLine &
                    "In produzione invece gli accessori vengono scalati dal magazzino come fossero componenti facente parte la distinta base"
    ''' <summary>
    ''' Says the revenue or expense account comes from the item card but can be changed by the
    ''' operator.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_CONTO As String = "Conto di ricavo/spesa da movimentare nella scrittura di Prima Nota" & vbNewLine &
                                                "Viene derivato da quello indicato sulla scheda articolo ma può essere modificato dall'operatore"
    ''' <summary>
    ''' Describes the packaging contribution, computed from the item's packaging, with a share
    ''' charged to the customer. For example, a total contribution of 10 with 60 percent charged
    ''' puts 6 on the customer; both figures stay editable on the row.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_CONAI As String = "Il costo del contributo CONAI viene calcolato in relazione all'imballo associato al prodotto" & vbNewLine &
                    "Al cliente è possibile addebitare una percentuale del costo totale del contributo" & vbNewLine &
                    "Sulla riga del documento vengono calcolati, ma sono modificabili, il contributo totale e quanto addebitato al cliente"
    ''' <summary>
    ''' Row notes printed after the item description; they may hold an extended description or other
    ''' information.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_NOTE As String = "Note libere da stampare di seguito alla descrizione della voce di spesa" & vbNewLine &
                                                "Possono contenere la descrizione aggiuntiva dell'articolo o altre informazioni"
    ''' <summary>
    ''' Names the internal person who handled the sale, intervention or delivery.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_DIPENDENTE As String = "Persona interna che ha gestito la vendita, l'intervento o la consegna"
    ''' <summary>
    ''' Says the order reference is printed only when the print settings ask for it.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_RIFORD As String = "Ordine di riferimento i cui estremi possono essere riportati in stampa se specificato nelle impostazioni"
    ''' <summary>
    ''' For items given as free gifts, the text says only the VAT is charged.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_OMAGGIO As String = "Sulla cessione di articoli in omaggio viene addebitata solamente l'IVA"
    ''' <summary>
    ''' The row stays on the document, but its item is left out of the stock movement that is
    ''' generated.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIGA_NOMOVMAG As String = "Non riporta l'articolo nel movimento di magazzino generato"

    ' Campi classe Tabe
    Public Const GBL_MSG_TOOLTIP_GEA_TA_MODULO As String = "Modulo da utilizzare per la stampa dei documenti"
    ''' <summary>
    ''' Five lines on alternative print modules. Each module gets its own base print settings, the
    ''' operator picks one per document, and the last line asks for one module name per line with no
    ''' other parameters.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_TA_MODULIALTERNATIVI As String = "Elenco dei Moduli (Alternativi al modulo Base) per la stampa dei documenti" & vbNewLine &
                                        "La stampa dei moduli alternativi permette di creare una serie di impostazioni di stampa diverse per lo stesso tipo di doumento" & vbNewLine &
                                        "Ogni modulo avrà l'impostazione base modificabile nelle 'impostazioni di stampa'" & vbNewLine &
                                        "Nel documento l'operatore potrà indicare se e quale modulo alternativo usare per la stampa" & vbNewLine &
                                        "Indicare un solo nome di modulo alternativo per ogni riga senza altri parametri"
    ''' <summary>
    ''' Says the cause decides whether loading and/or unloading are recorded, and points to the
    ''' table management screen for how causes are defined.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_TA_CAUSALE As String = "Causale di Movimentazione di Magazzino (o di Contabilità)" & vbNewLine &
                                               "In base alla causale è possibile definire se deve essere movimenta il carico e/o lo scarico" & vbNewLine &
                                               "Per maggiori dettagli sull'operatività si veda come sono definite le causali in 'Gestione Tabelle'"
    ''' <summary>
    ''' Yes/no text for whether the record type belongs to the passive (purchase) cycle.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_TA_PASSIVI As String = "Indica se il tipo di registrazione è parte del ciclo passivo"

    ' Fattura Elettronica
    Public Const GBL_MSG_TOOLTIP_GEA_FATTURA_ELETTRONICA As String = "I valori dei codici sono definiti dal Sistema Di Interscambio" & vbNewLine &
                                        "Per maggiori informazioni si consulti" & vbNewLine &
                                        "http://fatturapa.gov.it/export/fatturazione/it/index.htm"
    ''' <summary>
    ''' The second line says that, when used as an NSO endpoint ID, the order or agreement cell must
    ''' begin and end with '#', as in '#ABC#'.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_VENDITA_PA As String = "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbNewLine &
                                        "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda"

    ' Campi classe Tpag
    Public Const GBL_MSG_TOOLTIP_GEA_AGENTE As String = "Agente commerciale che ha diritto ad una provvigione sulle vendite" & vbNewLine &
                                              "Indicare il subagente solo se la provvigione deve essere riconosciuta direttamente"
    ''' <summary>
    ''' The agent's default commission, which applies unless the price lists state otherwise.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_PROVV_AGENTE As String = "Provvigione spettante all'agente/subagente se non diversamente indicato nei listini"
    ''' <summary>
    ''' Two pieces are joined without a break before the vbNewLine. The text says the rate is filled
    ''' in automatically but can be changed, and should be given only when it differs from the
    ''' ordinary VAT regime.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_PERCIVA As String = "Aliquota IVA che viene applicata in automatico (ma modificabile) durante la generazione dei documenti e " &
                        "delle scritture contabili" & vbNewLine &
                        "Deve essere indicata solo se diversa dal regime di IVA ordinario"
    ''' <summary>
    ''' Marks a registry type whose documents are excluded from the foreign-transactions report.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_ESCLUDI3000 As String = "I documenti devono essere esclusi dall'Esterometro" & vbNewLine &
                                              "Si tratta di una tipologia di anagrafica per cui non è previsto debbano essere indicati"

    ' Campi classe Tipa
    Public Const GBL_MSG_TOOLTIP_GEA_DATITRASPORTO_SUDOC As String = "Informazione sulle modalità del trasporto merce che può essere stampata sul documento"
    ''' <summary>
    ''' One-line tooltip for the start date and time of transport or intervention.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_DATITRASPORTO_ORACONS As String = "Data e Ora di Inizio Trasporto/Intervento"
    ''' <summary>
    ''' Explains that the value is proposed by default and can still be changed on each document.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_VALOREDEFAULT_SUDOC As String = "Questo valore sarà proposto sui documenti per impostazione predefinita" & vbNewLine &
                                                     "Potrà essere modificato durante la registrazione del documento stesso"
    ''' <summary>
    ''' Default payment code for new documents.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_PAGAMDEFAULT As String = "Codice del pagamento utilizzato per impostazione predefinita"
    ''' <summary>
    ''' Default currency code; the text itself names EUR.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_EURO As String = "Codice della divisa usata per impostazione predefinita (EUR)"
    ''' <summary>
    ''' Describes a fallback order for the account: the item card first, then the customer or
    ''' supplier card when the item has none.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_CONTROPDEFAULT As String = "Conto di Prima Nota solitamente da utilizzare" & vbNewLine &
                                                    "Viene ricavato dalla scheda dell'articolo e se non presente dalla scheda cliente/fornitore"
    ''' <summary>
    ''' Says the proposed bank account can still be changed on the individual due date.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_CONTOCORRENTEDEFAULT As String = "Conto Corrente usato per impostazione predefinita" & vbNewLine &
                                                          "Il conto su cui viene proposto l'accredito/addebito può essere variato nella scadenza"
    ''' <summary>
    ''' Three lines on the default expiry period. For goods that do not expire it suggests a very
    ''' long period such as 1000 days, so stock loaded today would expire about two years and nine
    ''' months later.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_GGSCAD As String = "Periodo di scadenza proposto dal sistema durante il carico di magazzino e modificabile durante l'inserimento" & vbNewLine &
                                   "Questo dato è importante per la rintracciabilità alimentare e per i settori in cui i prodotti sono deperibili" & vbNewLine &
                                   "Per i settori in cui non vi è scadenza dei materiali o lo scarto avviene 'a vista' si consiglia di impostare un periodo molto lungo (es. 1000 gg)"
    ''' <summary>
    ''' Withholding-tax amount; the next constant covers professional-fund and other withholdings.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RITACC As String = "Indicare l'importo della Ritenuta d'Acconto"
    ''' <summary>
    ''' Other withholdings, with the text pointing to form 770S.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RITALTRE As String = "Indicare l'importo della Ritenuta Cassa Professionisti o altre Ritenute (come da Mod.770S)"
    ''' <summary>
    ''' With no table, the amount is split equally over all of the company's cost centres: 900
    ''' over 3 DALRIVIK gives 300 each. With a table, each cost centre gets the percentage stated for
    ''' it.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_RIPART_DALRIVIK As String = "La ripartizione per Centro di Costo permette di estrarre un bilancio personalizzato per DALRIVIK" & vbNewLine &
                        "Tutte le voci saranno ripartite per i DALRIVIK indicati in tabella secondo la percentuale indicata" & vbNewLine &
                        "Se la tabella non viene inserita, la ripartizione avviene in egual misura per tutti i DALRIVIK dell'azienda"
    ''' <summary>
    ''' Offers 'Come Convenuto' so that due dates and amounts can be set freely when the list has no
    ''' suitable schedule.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_PAGAMENTO As String = "Se nella lista non è prevista la scadenza è possibile usare la voce 'Come Convenuto'" & vbNewLine &
                                     "In questo modo sarà possibile definire liberamente scadenze ed importi"

    ' Campi classe Tbca
    Public Const GBL_MSG_TOOLTIP_GEA_COORDBANCA As String = "Indicare le coordinate della banca"

    '   Campi classe Anag
    Public Const GBL_MSG_TOOLTIP_GEA_BANCAAPPOGGIO As String = "Indicare la banca e le coordinate su cui si desidera ricevere l'accredito oppure la banca del cliente se il pagamento avviene per Ri.Ba. "
    ''' <summary>
    ''' Supplier counterpart of the constant above: the bank for debits, or the supplier's bank when
    ''' payment is by transfer.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_BANCAAPPOGGIO_F As String = "Indicare la banca e le coordinate su cui si desidera ricevere l'addebito oppure la banca del fornitore se il pagamento avviene per Bonifico "
    ''' <summary>
    ''' Says birth date and place must appear on several accounting registers when the party is a
    ''' natural person.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_DATANASCITA As String = "Se si tratta di persona fisica la data e il luogo di nascita devono essere riportati su diversi registri contabili"
    ''' <summary>
    ''' Inactive records disappear from searches but remain for, and can be used with, older
    ''' documents.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_NONATTIVO As String = "Le registrazioni non attive non compaiono nelle ricerche" & vbNewLine &
                                       "Rimangono per compatibilità con vecchi documenti e possono essere utilizzate"

    '   Campi classe VarGen.UTIL02
    Public Const GBL_MSG_TOOLTIP_GEA_ARROT_MATEM_IVA As String = "L'arrotondamento matematico dell'IVA comporta che se il terzo decimale è : " & vbNewLine &
                        "  compreso tra 0 e 4 l'importo sarà arrotondato al centesimo inferiore " & vbNewLine &
                        "  compreso tra 5 e 9 l'importo sarà arrotondato al centesimo superiore" & vbNewLine &
                        "Se non attivato, tutti gli importi dell'IVA si intendono allineati al centesimo superiore"
    ''' <summary>
    ''' Unchecked means a supplier of goods. The text names VAT registers and the
    ''' foreign-transactions report as places where the flag is used.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_FORNSERVIZI As String = "Indicare se si tratta di fornitore abituale di servizi" & vbNewLine &
                        "In caso contrario si intederà fornitori di beni" & vbNewLine &
                        "Utilizzato su registri contabili come registri IVA o Esterometro"

    '   Campi Maschera Stampe Registri
    Public Const GBL_MSG_TOOLTIP_GEA_STAMPAREG_PROGR As String = "Progressivi derivati dalla stampa dei Registri del periodo precedente" & vbNewLine &
                        "I dati sono stati salvati durante la stampa precedente ma possono essere modificati dall'operatore" & vbNewLine &
                        "La prima stampa dell'anno non riporta i progressivi ma riparte da zero"
    ''' <summary>
    ''' A final (non-test) print marks journal entries as definitive. Later edits need the 'skip
    ''' validation checks' option, and a final print can be run again after such edits.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_STAMPAREG_PROVA As String = "La stampa non in prova segna come definitivi i movimenti di prima nota riportati sul registro" & vbNewLine &
                        "Ogni modifica successiva a questi movimenti è possibile solo con l'opzione 'Salta controli di Validazione'" & vbNewLine &
                        "Una stampa non in prova poò essere rieseguita anche in caso di modifiche successive"

    '   Campi Maschera VARIABILI GENERALI-Pannello UTILITA 02
    '   ------------------------------------------------
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_DATISUREG As String = "Questi dati saranno riportati sull'intestazione dei documenti e sui registri contabili"
    ''' <summary>
    ''' Shares its closing sentence with the two constants that follow; in each, that sentence is
    ''' split across two pieces joined without a line break.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_DATIANAG As String = "Indicare i dati anagrafici dell'azienda" & vbNewLine &
                                                        "Questi dati saranno riportati sull'intestazione dei documenti e " &
                                                        "sui registri contabili"
    ''' <summary>
    ''' Asks for the owner's personal data as well when the company is a sole proprietorship.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_DATIANAG_DITTAINDIVIDUALE As String = "Se si tratta di una ditta individuale è importante indicare anche i dati del titolare " & vbNewLine &
                                                        "Questi dati saranno riportati sull'intestazione dei documenti e " &
                                                        "sui registri contabili"
    ''' <summary>
    ''' Company register details, printed in the same places as the other company data.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_DATIANAG_REA As String = "Indicare i dati di iscrizione al registro delle imprese" & vbNewLine &
                                                            "Questi dati saranno riportati sull'intestazione dei documenti e " &
                                                            "sui registri contabili"
    ''' <summary>
    ''' The last line says that setting the SMTP server cell to 'FORM' stops mail from being sent
    ''' automatically.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_EMAIL As String = "Parametri per l'invio automatico della posta elettronica" & vbNewLine &
                    "Deve essere stato precedentemente attivato e configurato" & vbNewLine &
                    "il provider che si fa carico dell'invio delle email" & vbNewLine &
                    "Per non inviare le mail automaticamente valorizzare la cella Server SMTP='FORM'"
    ''' <summary>
    ''' Requires the phase code to exist and be defined correctly in its table, since production
    ''' progress uses it automatically.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_VARIANTI As String = "Codice della fase di lavorazione, sarà usato in automatico per lo stato d'avanzamento della produzione" & vbNewLine &
                    "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella"
    ''' <summary>
    ''' Same requirement as the constant above, applied to the default exemption cause used on
    ''' documents and journal entries.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_ESENZ As String = "Causale di esenzione, sarà usato in automatico (ma modificabile) al momento della registrazione dei documenti e delle scritture contabili" & vbNewLine &
                    "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella"
    ''' <summary>
    ''' The last day of the last closed period, normally 31/12 of the previous year: during year N
    ''' it would be 31/12 of year N-1.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_DATACHIUSURA As String = "Ultimo giorno dell'ultimo periodo chiuso" & vbNewLine &
                    "Di solito corrisponde al 31/12 dell'anno precedente"
    ''' <summary>
    ''' Three lines saying causes drive stock movements, are linked to document types, and must be
    ''' defined in their table.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_CAUSMAG As String = "Le causali determinano come deve essere movimentato il magazzino" & vbNewLine &
                    "Caratterizzano ogni movimento e sono anche associate ai tipi di documento emessi o ricevuti" & vbNewLine &
                    "E' fondamentale che esso sia presente e che nella apposita tabella ne sia stato definito correttamente il comportamento"
    ''' <summary>
    ''' Allows at most 5 container types on a transport document, each with a quantity that can be
    ''' printed next to the product quantity.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_CONTENITORI As String = "AlriNo prevede che al momento dell'emissione di un documento di trasporto" & vbNewLine &
                    "siano previsti fino ad un massimo di 5 tipi di contenitori di cui è possibile indicare la quantità" & vbNewLine &
                    "Questa informazione potrà essere stampata sul documento assieme alla quantità del prodotto"
    ''' <summary>
    ''' With automatic state changes the order follows the documents issued or received and the
    ''' production rules; otherwise the operator changes the state by hand.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_STATOORDINE As String = "Il cambio di stato automatico dell'ordine prevede che questo sia gestito" & vbNewLine &
                    "in base ai documenti emessi/ricevuti e alle regole stabilite dalla produzione" & vbNewLine &
                    "Se disabilitato il cambio di stato deve essere gestito a mano dall'operatore"
    ''' <summary>
    ''' Four lines requiring the configured document type code to exist and to carry the parameters
    ''' its kind of document needs.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_TIPODOC As String = "AlriNo riconosce e opera diversamente con le varie tipologie di documenti" & vbNewLine &
                    "La creazione e la gestione automatica saranno fatte con il codice del Tipo indicato qui" & vbNewLine &
                    "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella" & vbNewLine &
                    "che deve contenere anche i parametri per operare correttamente secondo la tipologia del documento stesso"
    ''' <summary>
    ''' The default is one A4 sheet torn horizontally in the middle, giving the two numbered copies.
    ''' The two parameters allow a vertical tear or a different sheet size.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_INCR_STAMPA_RICFISC As String = "La stampa delle ricevute fiscali deve essere emessa in duplice copia, entrambe prenumerate dalla tipografia" & vbNewLine &
                    "Per impostazione predefinita AlriNo prevede che il documento sia stato emesso su foglio A4 unico con strappo orizzontale al centro" & vbNewLine &
                    "Agendo su questi due parametri è possibile definire lo strappo verticale o una dimensione diversa del foglio"
    ''' <summary>
    ''' Once the stated period has passed, a document can be changed only by forcing the write with
    ''' 'Salta controlli di validazione'.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_MAXGGFATT As String = "Dopo il periodo indicato non è più possibile modificare un documento senza forzarne la scrittura con 'Salta controlli di validazione'" & vbNewLine &
                    "Questo per preservare una modifica accidentale dei documenti dopo aver eseguito verifica contabile"
    ''' <summary>
    ''' If these notes do not print, the text directs the user to enable them in the print settings.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_NOTECONDIZIONI_SUDOCUMENTI As String = "Note che vengono riportate in automatico sui documenti emessi" & vbNewLine &
                                "Se non vengono stampate verificare siano state abilitate nelle 'Impostazioni di Stampa'"
    ''' <summary>
    ''' Fields are separated by semicolons, with a trailing one. In the first example, 4 is the
    ''' rate, TC22 the e-invoice code and CON marks a contribution. The second example ends in RIT
    ''' for a withholding and carries one more field than the first.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_CASSEPROF As String = "Contributo o Ritenute Cassa Professionisti su fatture emesse (INPS, Enasarco o altre casse), sono possibili più righe" & vbNewLine &
                                "Nella descrizione della cassa previdenziale deve essere inclusa l'aliquota, il codice da utilizzare per la fattura elettronica e specificare se Ritenuta o Contributo" & vbNewLine &
                                "Esempio :'INPS;4;TC22;CON;' oppure 'ENASARCO;9;R;TC07;RIT;'"
    ''' <summary>
    ''' One-line tooltip for the withholding percentage on invoices issued by professionals.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_RITACCPROF As String = "% Ritenuta Acconto su fatture emesse da Professionisti o altra Ritenuta"
    ''' <summary>
    ''' Two numbered modes for customers paying by Ri.Ba.: 1 closes the customer account and opens
    ''' 'Effetti da Presentare', while 2 leaves the customer account open. Whichever account remains
    ''' open is closed when the payment is recorded.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_EFFETTIDAPRES As String = "Definisce il comportamento per la gestione dei conti dei clienti che pagano per Ri.Ba" & vbNewLine &
                    "  1 : Chiude il conto del cliente ed apre il conto 'Effetti da Presentare'" & vbNewLine &
                    "  2 : Lascia aperto il conto del cliente" & vbNewLine &
                    "Quando sarà registrato il pagamento verrà chiuso il conto lasciato aperto (Effetti o Cliente che sia)"
    ''' <summary>
    ''' Updated automatically while registers are printed. Entries dated before it cannot be changed
    ''' unless they are unlocked.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_ULTDATAREGCONT As String = "Indica l'ultimo giorno dei movimenti di prima nota riportati sui registri contabili" & vbNewLine &
                    "La data viene aggiornata in automatico durante la stampa dei registri stessi" & vbNewLine &
                    "Se non opportunamente sbloccato, non è possibile apportare modifiche a movimenti con data inferiore"
    ''' <summary>
    ''' Warns that special self-invoice sections must not reuse a letter of a normal numbering
    ''' series. If invoices use series A and B, a special section needs another letter.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_SEZIONALI As String = "I sezionali del registro IVA sono identificati da una lettera che solitamente corrisponde alla " &
                    "serie di numerazione delle fatture" & vbNewLine &
                    "Oltre a questi sezionali sono previsti alcuni sezionali speciali per gestire le autofatture" & vbNewLine &
                    "I sezionali delle autofatture sono popolati a partire dalle fatture passive, non occorre registrare l'autofattura tra i documenti del ciclo attivo" & vbNewLine &
                    "Per evitare sovrapposizioni è importante che i sezionali speciali non usino una lettera utilizzata anche da una serie di numerazione dei normali documenti emessi"
    ''' <summary>
    ''' Causes select which journal entries an operation considers, for example only invoice causes
    ''' on the VAT register, and automatic entries use the code given here.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_CAUSCONT As String = "Le causali determinano quali scritture di prima nota devono essere considerate per una determinata operazione" & vbNewLine &
                    "Ad esenpio sul registro IVA saranno riportate solo le scritture con una delle causali previste per la registrazione delle fatture" & vbNewLine &
                    "Le scritture contabili automatiche saranno fatte con il codice indicato qui" & vbNewLine &
                    "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente"
    ''' <summary>
    ''' The account or ledger code must exist in the chart of accounts, because automatic entries
    ''' are posted to it.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_CONTI As String = "Il codice del conto (o del mastro) deve essere previsto sul Piano dei Conti" & vbNewLine &
                    "Le scritture contabili automatiche saranno fatte con il codice indicato qui" & vbNewLine &
                    "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente"
    ''' <summary>
    ''' An ordinary printer with sheets of 3 columns by 8 rows of labels is entered as such, while a
    ''' dedicated label printer must be set to 1 by 1.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_LABEL As String = "Da indicare solo se si utilizza una stampante tradizionale e fogli su cui sono presenti più etichette" & vbNewLine &
                    "Se si utilizza una stampante specifica per etichette, il numero di etichette per righe e per colonne deve essere = 1"
    ''' <summary>
    ''' Accepts only 5 or 6. With 5, Saturdays and public holidays count as rest days; with 6, only
    ''' holidays do.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_GGLAV As String = "Giorni lavorativi settimanali" & vbNewLine &
                    "Può assumere i valori 5 o 6 (anche se il turno ruota su 7 giorni)" & vbNewLine &
                    "Se uguale a 5 considera di riposo sia i giorni festivi che i sabati" & vbNewLine &
                    "Se uguale a 6 considera di riposo solo i giorni festivi"
    ''' <summary>
    ''' Five lines. They say the XML can be sent straight to the revenue agency through its PEC
    ''' address or to one's own provider, and that messages from an inactive PEC sender are ignored.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_UTIL02_PEC_EFATTURE As String = "Il file XML di fattura elettronica generato può essere inviato direttamente all'Agenzia delle Entrate oppure al proprio provider che lo tratterà per l'inoltro" & vbNewLine &
                    "Usare questa funzione solo in alternativa all'importazione del file su 'Fatture e Corrispettivi' o altre piattaforme dedicate" & vbNewLine &
                    "Per inviarlo direttamente all'Agenzia delle Entrate occorre inserire l'indirizzo PEC fornito oppure 'sdi01@pec.fatturapa.it' valido solo per il primo invio" & vbNewLine &
                    "L'AdE accetta messaggi solo se il mittente usa un indirizzo PEC attivo, in caso contrario il messaggio viene ignorato" & vbNewLine &
                    "Per inviarlo al proprio provider si deve richiedere a questo le modalità e l'indirizzo email a cui devono essere inviati i files"
    ''' <summary>
    ''' Requires remote web space to be set up first; documents plus XML or TXT index files can be
    ''' gathered there for long-term archiving software.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_SPAZIOWEB_REMOTO As String = "Deve essere stato precedentemente configurato uno spazio web remoto" & vbNewLine &
                    "Su questo spazio è possibile fare confluire i documenti GED ma anche" & vbNewLine &
                    "file in formato XML o TXT per indicizzare le informazioni" & vbNewLine &
                    "al fine siano interpretabili da software per la conservazione sostitutiva dei documenti"
    ''' <summary>
    ''' Fax sending works only once the fax service has been activated and configured.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_PROVIDER_FAX As String = "Parametri per l'invio automatico dei Fax" & vbNewLine &
                    "Deve essere stato precedentemente attivato e configurato" & vbNewLine &
                    "il servizio che si fa carico dell'invio dei fax"
    ''' <summary>
    ''' Same pattern as the fax text, applied to the SMS provider.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_PROVIDER_SMS As String = "Parametri per l'invio automatico degli SMS" & vbNewLine &
                    "Deve essere stato precedentemente attivato e configurato" & vbNewLine &
                    "il provider che si fa carico dell'invio degli SMS"
    ''' <summary>
    ''' Parameters for import and export with the earlier web edition or other software whose data
    ''' must be realigned.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_GEA_GNW2_IMPEXP As String = "Parametri per l'Import/Export da AlriNo Web 2.0 o precedenti" & vbNewLine &
                    "o altro software con cui occorre riallineare i dati"

    '   Campi Maschera Imposta IVA
    '   ------------------------------------------
    Public Const GBL_MSG_TOOLTIP_GEA_PERIODO_COMPETENZA As String = "Periodo di competenza della stampa"

    '   Campi Maschera DOC11 - STAMPA ELENCO DOCUMENTI
    '   ----------------------------------------------
    Public Const GBL_MSG_DOC11_SELECT_TIPOESTR As String = "Questa funzione è disponibile solo selezionando 'Documenti' su Tipo Estrazione"
    ''' <summary>
    ''' Confirmation text before printing the selected documents.
    ''' </summary>
    Public Const GBL_MSG_DOC11_STAMPA_TUTTI As String = "Questa funzione stamperà i documenti selezionati"
    ''' <summary>
    ''' Ends with 'nella cartella', so it reads as the lead-in to a folder name shown after it.
    ''' </summary>
    Public Const GBL_MSG_DOC11_ARCHOTT As String = "Verranno creati i PDF dei documenti selezionati nella cartella"
    ''' <summary>
    ''' Same ending as the constant above; this one also covers sending the documents by email.
    ''' </summary>
    Public Const GBL_MSG_DOC11_SEND_EMAIL As String = "Verranno inviati i documenti via email e creati i PDF nella cartella"
    ''' <summary>
    ''' Email-only variant that acts on the selected rows without mentioning PDFs.
    ''' </summary>
    Public Const GBL_MSG_DOC11_SEND_EMAIL2 As String = "Verranno inviati i documenti via email alle righe selezionate"
    ''' <summary>
    ''' The movement is created, when one is due, only after saving or printing.
    ''' </summary>
    Public Const GBL_MSG_DOC11_VISUAMOVCOLL As String = "Il movimento sarà creato, se dovuto, solo dopo il salvataggio/la stampa"
    ''' <summary>
    ''' Failure text for stock movement generation; the next constants cover the journal-entry case.
    ''' </summary>
    Public Const GBL_MSG_MOVMAG_NOTCREATE As String = "Non è stato possibile generare il movimento di magazzino"
    ''' <summary>
    ''' First of two steps: check whether the provider offers a web service or API, then obtain
    ''' credentials.
    ''' </summary>
    Public Const GBL_MSG_DOC11_INVIAEFATTSDI As String = "Verificare se il proprio provider dispone di integrazione tramite Web Service o API e nel caso richiedere le proprie credenziali"
    ''' <summary>
    ''' Second step after the constant above: ask assistance to enable direct web service
    ''' communication.
    ''' </summary>
    Public Const GBL_MSG_DOC11_INVIAEFATTSDI2 As String = "Quindi richiedere al servizio di Assistenza di AlriNo di attivare la comunicazione diretta tramite Web Service"
    ''' <summary>
    ''' Failure text for journal-entry generation.
    ''' </summary>
    Public Const GBL_MSG_MOVCONT_NOTCREATE As String = "Non è stato possibile generare il movimento contabile"
    ''' <summary>
    ''' Requires the document to be printed before continuing.
    ''' </summary>
    Public Const GBL_MSG_STAMPARE_DOCUMENTO As String = "Prima di procedere occorre stampare il documento"

    '   Messaggi Varianti Off Line split
    '   --------------------------------
    Public Const GBL_MSG_FUNZIONE_NON_DISPONIBILE As String = "Funzione non disponibile"
    ''' <summary>
    ''' Narrower form of the constant above, limited to the current document type.
    ''' </summary>
    Public Const GBL_MSG_DOCUMENTO_NON_ABILITATO As String = "Funzione non disponibile per questo tipo di documento"
    ''' <summary>
    ''' Shown when an item lookup finds nothing.
    ''' </summary>
    Public Const GBL_MSG_ARTICOLO_NON_TROVATO As String = "Articolo non trovato"
    ''' <summary>
    ''' Shown when a document search returns no results.
    ''' </summary>
    Public Const GBL_MSG_DOCUMENTO_NON_TROVATO As String = "Nessun documento trovato"

    '   Messaggi Varianti Off Line collect
    '   ----------------------------------
    Public Const GBL_MSG_CREA_ANTICIPO As String = "Sarà creato un movimento contabile di anticipo"

    '   Messaggi Varianti Off Line doc01
    '   --------------------------------
    Public Const GBL_MSG_DOC01_STAMPA_SCHEDA_TECNICA As String = "Sarà stampata la scheda tecnica contenente un articolo presente a magazzino (su stampante predefinita) "

    '   Messaggi Varianti
    '   ---------------------------------------------------------------
    Public Const GBL_MSG_ESPLODI_DISTINTA_LIVELLO1 As String = "Questo comando sostituisce gli articoli delle righe selezionate con i componenti " &
                                                               "di livello 1 della sua distinta base (se presente). " &
                                                               "Saranno sostituiti anche articoli non selezionati con lo stesso codice di altre righe selezionate"
    ''' <summary>
    ''' A question, so it suits a yes/no prompt before the price list is changed.
    ''' </summary>
    Public Const GBL_MSG_AGGIORNARELISTINO_DOMANDA As String = "Aggiornare il prezzo sul listino ?"
    ''' <summary>
    ''' Result text when the price list was not updated.
    ''' </summary>
    Public Const GBL_MSG_AGGIORNARELISTINO_ERRORE As String = "Listino non Aggiornato"

    '   Messaggi varianti Listini
    '   --------------------------------
    Public Const GBL_MSG_LIST11_AGGPREZZI As String = "Stanno per essere modificati i prezzi su tutte le righe selezionate"
    ''' <summary>
    ''' Ends with 'del', so it reads as the lead-in to a markup value shown after it.
    ''' </summary>
    Public Const GBL_MSG_LIST11_AGGPREZZI2 As String = "Ad esse sarà applicato un ricarico del"
    ''' <summary>
    ''' Says the new price will be the list price net of discounts.
    ''' </summary>
    Public Const GBL_MSG_LIST11_AGGPREZZI3 As String = "Il nuovo prezzo sarà il prezzo di listino al netto negli sconti"
    ''' <summary>
    ''' Unlike the price text above, which speaks of selected rows, this one and the next speak of
    ''' all visible rows.
    ''' </summary>
    Public Const GBL_MSG_LIST11_AGGPROVV As String = "Stanno per essere modificate le provvigioni su tutte le righe visualizzate"
    ''' <summary>
    ''' Discount counterpart of the commission text above.
    ''' </summary>
    Public Const GBL_MSG_LIST11_AGGSCONTI As String = "Stanno per essere modificati gli sconti su tutte le righe visualizzate"

    '   Messaggi varianti Anag/Anagbanc
    '   --------------------------------------
    Public Const GBL_MSG_ALERT_ABICAB1 As String = "I valori ABI, CAB e Conto Corrente non sono più usati ma mantenuti solo come storico"
    ''' <summary>
    ''' Says ABI, CAB and account number are kept only as history.
    ''' </summary>
    Public Const GBL_MSG_ALERT_ABICAB2 As String = "Questi valori sono contenuti nel codice IBAN che è l'unico che deve essere valorizzato per la gestione dei flussi CBI e SEPA"
    ''' <summary>
    ''' Warns that a changed amount requires the MAV code to be assigned again.
    ''' </summary>
    Public Const GBL_MSG_ALERT_CODMAV_ERRATO As String = "Il codice MAV potrebbe essere errato. Se è stato cambiato l'importo il codice MAV deve essere riassegnato"

    '   Messaggi Varianti condivisione informazioni
    '   -------------------------------------------
    Public Const GBL_MSG_SONDAGGIO1 As String = "Ti chiediamo di partecipare ad un breve sondaggio per migliorare il nostro servizio"
    ''' <summary>
    ''' Follows the first survey text and tells the user a web page is about to open, which they may
    ''' close to decline.
    ''' </summary>
    Public Const GBL_MSG_SONDAGGIO2 As String = "La tua identità rimarrà segreta ma se non vuoi partecipare chiudi pure la pagina web che sarà aperta ora"

    '   Messaggi Varianti Invio Email Massivo (comu11)
    '   ----------------------------------------------
    Public Const GBL_MSG_COMU11_INVIOMASSIVO1 As String = "Sta per essere preparata una lista con gli indirizzi email delle anagrafiche selezionate"
    ''' <summary>
    ''' Second step of the mass email flow: once the list is ready, the content selection window is
    ''' shown again.
    ''' </summary>
    Public Const GBL_MSG_COMU11_INVIOMASSIVO2 As String = "Al termine verrà riproposta la finestra per selezionare il contenuto della email per la spedizione"
    ''' <summary>
    ''' Advises that having the email address in the grid makes the operation faster.
    ''' </summary>
    Public Const GBL_MSG_COMU11_INVIOMASSIVO3 As String = "Per rendere più veloce questa operazione l'indirizzo email dovrebbe essere presente nella griglia"
    ''' <summary>
    ''' Starts in lower case and names two columns, so it reads as a fragment placed inside a larger
    ''' message.
    ''' </summary>
    Public Const GBL_MSG_COMU11_INVIOMASSIVO_COLONNEMANCANTI As String = "l'indirizzo email oppure il codice"
    ''' <summary>
    ''' Shown when none of the selected rows has an email address.
    ''' </summary>
    Public Const GBL_MSG_COMU11_INVIOMASSIVO_NOEMAIL As String = "Nessun indirizzo email presente nelle righe selezionate"

    '   Messaggi Varianti Documenti Trasporto
    '   --------------------------------
    Public Const GBL_MSG_DDT08_SSCC_PREFISSOAZIENDANONVALORIZZATO As String = "Perfisso Azienda x Cod. GS1 SSCC non valorizzato"
    ''' <summary>
    ''' Shown when an SSCC code already exists, to go with the missing-prefix text above.
    ''' </summary>
    Public Const GBL_MSG_DDT08_SSCC_GIAGENERATO As String = "Cod. GS1 SSCC già generato"
    ''' <summary>
    ''' Shown when export is not allowed for the chosen grouping.
    ''' </summary>
    Public Const GBL_MSG_STAT_RAGGR_NONVALIDO As String = "Esportazione non consentita per questo tipo di Raggruppamento"

    '   Varianti CONT 32
    '   ----------------------------
    Public Const GBL_MSG_CONT32_STAMPAALLEGATIREGIVA As String = "Pur non trattandosi di stampa fiscale si consiglia di conservarla unitamente alla stampa dei Registri IVA"

    '   Messaggi funzioni disponibili solo per utenti Premium
    '   -----------------------------------------------------
    Public Const GBL_MSG_FUNZIONEPREMIUM As String = "Funzione disponibile solo per utenti PREMIUM registrati" & vbNewLine &
                                          "Attiva Premium Pack (funzioni + servizio di assistenza) a partire da 75 Euro/Anno"
    ''' <summary>
    ''' Short title form; the longer offer text is in the constants around it.
    ''' </summary>
    Public Const GBL_MSG_ATTIVA_PREMIUM_NONATTIVE As String = "Funzioni Premium non Attive"
    ''' <summary>
    ''' Identical to the second line of GBL_MSG_FUNZIONEPREMIUM, but the two are separate copies, so
    ''' changing the price in one does not change the other.
    ''' </summary>
    Public Const GBL_MSG_ATTIVA_PREMIUM_ORA As String = "Attiva Premium Pack (funzioni + servizio di assistenza) a partire da 75 Euro/Anno"
    ''' <summary>
    ''' Offers activation, or an upgrade paying only the difference.
    ''' </summary>
    Public Const GBL_MSG_UPGRADEPREMIUM As String = "Attiva ora PREMIUM PACK o aggiornalo pagando solo la differenza"

    '   Varianti Ricerca Anagrafiche e Magazzino
    '   ----------------------------------------
    ' --- TIPO RICERCA IN ANAGRAFICA ---
    Public GBL_TIPORICERCAANAG As ClsB_Base.[Global].GlobalTipologiaRicercaCodeDesc

    ' --- TIPO RICERCA IN MAGAZZINO ---
    Public GBL_TIPORICERCAMAGA As ClsB_Base.[Global].GlobalTipologiaRicercaCodeDesc
    ''' <summary>
    ''' Starts False until assigned. It sits beside the warehouse search mode above but is a
    ''' separate field, so changing one leaves the other as it was.
    ''' </summary>
    Public GBL_TIPORICERCAMAGA_AUTOPOSTBACK As Boolean

    ' ---------------------------------------------------------------------------------
    '  Varianti da Gestire in Tabella "Variabili Generali" a gestire nelle Varianti WEB
    ' ---------------------------------------------------------------------------------

    ' Provvigioni

    ' Sconti

    ' Promozioni

    ' GED

    ' Distinta Base

    ' Varianti

    ' Imballi

    ' Lotti

    ' Sottoscorta

    ' Listini
    ' essere definito in Tabella LISTINI, altrimenti
    ' viene definito in Tabella Prezzo vendita	base	            INT(BVarGen.Lvg03,7,33) -SALGIVAT
    ' Se = .T. segnala che il prezzo di vendita deve
    ' essere definito in Tabella LISTINI, altrimenti
    ' viene definito in Tabella Prezzo vendita	base	            INT(BVarGen.Lvg03,7,33) -SALGIVAT

    ' Abbigliamento
    ' solo con tagli e colori deve iniziare dal 
    ' codice 1044 per lasciare i precedenti a quelle
    ' impostate durante la gestione VED30 (assegna automat. varianti)
    ' devono essere inserite automaticamente le taglie

    ' Anagrafiche

    ' Gestione Anticipi

    ' Gestione IVA per Autotrasportatori

    ' Aggiornare Listini Automaticamente

    ' Databases Command JOLLY

    '   GESTIONE DEGLI ORDINI
    '   --------------------------------------------------------

    '   DEFAULT
    '   --------

    '=== Prezzi e Arrotondamenti ===

    '=== IVA ===
    ' all'ORDINE
    ' alle AGEVOLAZIONI (tipo Sanzioni)

    '=== Esenzioni ===

    '=== Spese ===

    '=== Articoli e Listini ===
    ' tra la data acquisto e la data di scadenza

    '   Dati Statistici Operativita'
    '   ----------------------------
    '   Indicatori per evitare che sfora il limite consentito dei clienti


    '  Varianti da Gestire in Tabella "Variabili Generali 2" a gestire nelle Varianti WEB

    '   Stato del Ciclo di Vita di un Ordine
    '   ------------------------------------
    ' combinazione di stati/operazione eseguita

    ' anche se non completamente spedito/fatturato

    '   LISTE USATE COME FILE mdb DISGIUNTI IN UN PROGETTO MULTIDITTA
    '   -----------------------------------------------------------

    'Zone di Agenzia e di Consegna Merci
    '   Elenco delle marche e modelli di automezzi e semirimorchi
    '   Elenco degli interventi minuti eseguiti susi automezzi e semirimorchi

    '   LISTE MODIFICABILI DALL'UTENTE
    '   -----------------------------

    'Competenze HRM - Da Tabella Attivita (Gestione generale [D8] -> Configurazioni)

    ' Variabili x Tipi Documenti (uno per ciclo Attivo ed uno per Ciclo Passivo)


    ' Tipo Documento da usare per le Prestazioni

    ' OPZIONI PERSONALIZZATE PER LE STAMPE DA ALLEGARE AI DOCUMENTI EMESSI
    '---------------------------------------------------------------------

    ' o vengono accreditati gli Effetti da Presentare 

    ' Ultima data di stampa Registri IVA

    ' Ultima data di stampa Giornale Contabile

    ' Aggiunte per versione JOLLY
    '-------------------------------------------
    ' con stesso lotto

    '   Cliente/Fornitore
    '------------------------------------------------------------------------------------
    ' GBL_CONTOCLI  - Conto Crediti su vendite
    ' GBL_CONTOFOR  - Conto Debiti su acquisti

    'Aggiornare la descrizione sul piano dei conti
    '---------------------------------------------
    '0108

    '   Mastro dei Clienti
    '   -------------------

    '   Mastro dei Fornitori
    '   --------------------


    '   Ex Variabili dai Conti Economici
    '   --------------------------------
    '-----------------------------------
    '0301, 0302, 0303, 0304, 0305, 0306, GBL_MASTRO01ECO,0308 
    '------------------------------------------------------------------------

    '   Conti di Costo
    '   Sostituire VBMF0-1 = 31 con Variabile Generale
    '------------------

    '(Inps Gestioni Separate 27% /Enasarco)

    ' Variabili da inserire con Procedure di AGGIORNAMENTO PROGRESSIVO --------------------------
    '---------------------------------------

    '---------------------------------------
    '   Conto Perdite/Profitti nella Proc.Chiusura
    '   ------------------------------------


    '   Conti in Conabilita' prima Nota da usare al cambio di Codifica Fiscale
    '   -------------------------------------------------------------------

    '   Classificazione dei costi su Cespiti
    '------------------------------------

    'Data di BLocco su contab

    ' Opzioni di invio FATTURA ELETTRONICA
    ' ------------------------------------

    ' Parametri specifici per invio FATTURA ELETTRONICA PEC
    ' -----------------------------------------------------

    ' Parametri specifici per invio FATTURA ELETTRONICA TRAMITE WEB SERVICE
    ' ----------------------------------------------------------------------------


    'Data di esecuzione prox backup

    ' Annotazioni di JOLLY1 a JOLLY10
    '---------------------------------
    ' ANJOLLY1   'VBT1 Colonna            14 46 Note 1
    ' ANJOLLY11  'VBA3 Colonna       14 46  Note 1

    ' MODALITA' DI UTILIZZO DI CAMPI JOLLY
    '--------------------------------

    '  CONDIVISIONE DI DATI TRA DIVERSE DITTE
    '  ---------------------------------------

    '   Varianti Taglie e Colori
    '   -----------------------

    '   Varianti tenuta Agenda
    '   ----------------------



    Public GEA_FORM_TABE As Object
    ''' <summary>
    ''' Starts as Nothing. As a module field it is a single shared value in the application domain,
    ''' not one per request or session.
    ''' </summary>
    Public GEA_CURRENTUSER As Permessi

    ' Prefisso Descrizione Settore Attività Commerciale


    '---------------------------------------------------------------------------------
    '  gestire in Tabella "Variabili Generali" a gestire nelle Varianti WinForm (OLD)
    '---------------------------------------------------------------------------------

    ' ------------------------------------------------------------------------
    '                      I S T A N Z E    P R I V A T E
    ' ------------------------------------------------------------------------

    Public Const CONST_OPZ_ASS As String = "Assemblaggio (1' Livello)"
    ''' <summary>
    ''' Variant of the option text above for material returned from a subcontractor; both refer to
    ''' first-level assembly.
    ''' </summary>
    Public Const CONST_OPZ_ASS_TERZISTA As String = "Rientro materiale da Terzista (Assemblaggio 1'Livello)"

    ''' <summary>
    ''' Shared Anag instance, Nothing until created. Any code that assigns it replaces the object
    ''' that every other user of the module sees.
    ''' </summary>
    Public W_ClsAnag As Anag
    ''' <summary>
    ''' Separate AnagRead instance next to the Anag above; the two are distinct fields and are not
    ''' linked by this module.
    ''' </summary>
    Public W_ClsAnagRead As AnagRead

    ''' <summary>
    ''' Shared MagaRead instance, Nothing until assigned.
    ''' </summary>
    Public W_ClsMagaRead As MagaRead
    ''' <summary>
    ''' A Maga instance kept apart from the MagaRead field above, so assigning one leaves the other
    ''' as it was.
    ''' </summary>
    Public W_ClsMagaPiuDettagli As Maga

    ''' <summary>
    ''' Shared Listino instance, Nothing until assigned, and visible to every caller of the module.
    ''' </summary>
    Public W_ClsList As Listino

End Module
