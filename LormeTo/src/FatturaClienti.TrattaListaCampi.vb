' Maps the customer-invoice header columns (TF_ prefix) to members of FatturaClienti through one
' override, TrattaListaCampi. The override runs the same ordered list of TrattaCampi calls in
' every mode. Each call pairs a column name or an SQL expression with a member, a value, a size
' and optional caption and help text. Values without a column of their own go into the single
' TF_BLOB text column. In save mode they are packed into Blob just before TF_BLOB is processed,
' and in load mode they are unpacked just after it. Some registrations and captions depend on
' global settings read during the call.
Option Strict Off
Option Explicit On

Imports ClsB_Base
Imports ClsB_Base.DBClass
Imports System.Xml.Serialization


Partial Public Class FatturaClienti
    Inherits Documenti



#Region " Gestione TrattaCampi della classe "


    ''' <summary>
    ''' TRATTACAMPI (DBClass)
    '''Permette di impostare la struttura della tabella e trattare i campi
    '''ai fini di lettura/scrittura dal DB (ambientato su SQL)
    '''</summary>
    ''' <param name="TIPO">
    '''I diversi comportamenti sono determinati tramite il parametro TIPO che può assumere i seguenti valori:
    '''0       = Istruzioni da eseguire prima di richiamare l'AddNew
    '''2       = Caricamento oggetto da DB
    '''3       = Scrittura oggetto su DB
    '''</param>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        ' Registrations run in a fixed order for every TIPO, and later steps rely on it. The load
        ' branch near the end reads Num_Es.Data and Pagam, which hold their stored values only
        ' because their own calls above run first. Num_Es groups the document numbering (year,
        ' series, number, extension, date) across the TF_*_ES columns. The year is paired with
        ' Now.Year, while the other parts are paired with empty or zero values.
        TrattaCampi(TIPO, ListFields, "TF_ANNO_ES", Num_Es.Anno, Now.Year, 32000)
        ' The series is registered with size 1, while the extension further down uses 50. Per its
        ' help text, the series also selects the VAT register section for invoices, so changing
        ' its size affects more than this column.
        TrattaCampi(TIPO, ListFields, "TF_TIPO_ES", Num_Es.Serie, "", 1, "Serie Documento" & vbNewLine & "Serie di numerazione associata al tipo di documento emesso" & vbNewLine & "Per le fatture indica anche il sezionale del registro IVA in cui queste devono apparire" & vbNewLine &
                      "Per gli Ordini se la serie non è inserita la numerazione è comune ai diversi tipo di documento" & vbNewLine &
                      "e continuativa negli anni, se presente ogni numerazione si azzera all'inizio dell'anno")
        ' Number and extension are kept in separate columns. Two documents numbered 15 and 15/BIS
        ' therefore share TF_NUMERO_ES = 15 and differ only in TF_TIPOEXT_ES.
        TrattaCampi(TIPO, ListFields, "TF_NUMERO_ES", Num_Es.Numero, 0, 10, "Numero Documento" & vbNewLine & "Numero ed estensione del documento" & vbNewLine &
                        "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        TrattaCampi(TIPO, ListFields, "TF_TIPOEXT_ES", Num_Es.Ext, "", 50, "Estensione Documento" & vbNewLine & "Numero ed estensione del documento" & vbNewLine &
                        "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        ' The document date is paired with today's date without time. The load branch later uses
        ' this same member as the fallback for DataComp and DataLiqIVA.
        TrattaCampi(TIPO, ListFields, "TF_DATAFAT_ES", Num_Es.Data, Now.Date, 10, "Data Documento" & vbNewLine & "Data in cui è stato emesso il documento")
        ' Num_Partita repeats the Num_Es layout in its own TF_*_PARTITA columns. Unlike the
        ' document date, the partita date below is paired with the fixed date 2000-01-01 rather
        ' than today.
        TrattaCampi(TIPO, ListFields, "TF_TIPO_PARTITA", Num_Partita.Serie, "", 1, "Serie Part." & vbNewLine & "Serie di numerazione associata al tipo di documento emesso" & vbNewLine & "Per le fatture indica anche il sezionale del registro IVA in cui queste devono apparire" & vbNewLine &
                      "Per gli Ordini se la serie non è inserita la numerazione è comune ai diversi tipo di documento" & vbNewLine &
                      "e continuativa negli anni, se presente ogni numerazione si azzera all'inizio dell'anno")
        TrattaCampi(TIPO, ListFields, "TF_NUMERO_PARTITA", Num_Partita.Numero, 0, 10, "Num.Partita" & vbNewLine & "Numero ed estensione del documento" & vbNewLine &
                        "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        TrattaCampi(TIPO, ListFields, "TF_TIPOEXT_PARTITA", Num_Partita.Ext, "", 50, "Estensione Partita" & vbNewLine & "Numero ed estensione del documento" & vbNewLine &
                        "Per estensione si intende una sigla che tende a differenziare eventuali duplicati (es. '/BIS')")
        TrattaCampi(TIPO, ListFields, "TF_DATAFAT_PARTITA", Num_Partita.Data, New Date(2000, 1, 1), 10, "Data Partita" & vbNewLine & "Data in cui è stato emesso il documento")
        ' The registration date DataReg lives in TF_DATAFAT, a different column from the document
        ' date in TF_DATAFAT_ES. Both are paired with today's date.
        TrattaCampi(TIPO, ListFields, "TF_DATAFAT", DataReg, Now.Date, 10, "Data Registrazione" & vbNewLine & "Data in cui è avvenuta l'inserimento della fattura passiva e la conseguente registrazione della scrittura")
        ' The document type's paired value comes from the global setting returned by
        ' GetGBL_TIPOFATTURA_FATTURA() rather than from a literal, so it follows configuration.
        TrattaCampi(TIPO, ListFields, "TF_TIPO", TipoDocumento, GetGBL_TIPOFATTURA_FATTURA(), 2,
                    "Tipo Documento" & vbNewLine & "AlriNo riconosce e opera diversamente con le varie tipologie di documenti" & vbNewLine &
                    "La creazione e la gestione automatica saranno fatte con il codice del Tipo indicato qui" & vbNewLine &
                    "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella" & vbNewLine &
                    "che deve contenere anche i parametri per operare correttamente secondo la tipologia del documento stesso")
        ' StatoFattura is an enum member stored in TF_TIPOFAT and paired with
        ' GEA_StatoFatturaClienti.Nessuno. The column's size is 10.
        TrattaCampi(TIPO, ListFields, "TF_TIPOFAT", StatoFattura, GEA_StatoFatturaClienti.Nessuno, 10, "Stato Documento" & vbNewLine & "Indica lo stato di avanzamento in cui si trova il documento" & vbNewLine &
                    "Se il processo di inoltro a SDI è manuale gli stati di invio/scarto/accettazione non possono essere gestiti in automatico")
        ' CliForFat is the invoice-recipient code. The following call reads the matching company
        ' name from AN_ANAG into CliForFat_Desc.
        TrattaCampi(TIPO, ListFields, "TF_CLIFAT", CliForFat, "", 5, "Cod.Dest.Fattura" & vbNewLine & "Cliente destinatario (o fornitore mittente) del documento")
        ' Description columns from other tables pass the table name after the caption, an empty
        ' value and True. TA_DESCRI appears three times in this method (projects, payments,
        ' exemptions), and the table argument is the only thing that tells those calls apart.
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", CliForFat_Desc, "", 18, "Cliente Dest.Fattura", "AN_ANAG", "", True)
        ' The goods-destination code CliForDest is stored separately from CliForFat. DatiAnagSped
        ' below holds a free destination address in its own TF_ columns, which matches the help
        ' text's third option.
        TrattaCampi(TIPO, ListFields, "TF_CLISPED", CliForDest, "", 5,
                    "Cod.Dest. Merce" & vbNewLine & "Sede di destinazione del materiale" & vbNewLine &
                    "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbNewLine &
                    "- Inserire un secondo codice anagrafica cliente" & vbNewLine &
                    "- Inserire la lista delle sedi alternative nella scheda cliente" & vbNewLine &
                    "- Inserire la destinazione direttamente sul documento")
        ' Every DatiAnagSped call repeats the same help text after a different first-line caption,
        ' so wording changes must be copied to all of them.
        TrattaCampi(TIPO, ListFields, "TF_RAGSOC", DatiAnagSped.RagSoc, "", 30,
                    "Destinazione Merce" & vbNewLine & "Sede di destinazione del materiale" & vbNewLine &
                    "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbNewLine &
                    "- Inserire un secondo codice anagrafica cliente" & vbNewLine &
                    "- Inserire la lista delle sedi alternative nella scheda cliente" & vbNewLine &
                    "- Inserire la destinazione direttamente sul documento")
        ' This help text starts with vbNewLine, so its first line (the caption position) is empty.
        ' The same holds for TF_INDI2.
        TrattaCampi(TIPO, ListFields, "TF_RAGSOC2", DatiAnagSped.RagSoc2, "", 30,
                    vbNewLine & "Sede di destinazione del materiale" & vbNewLine &
                    "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbNewLine &
                    "- Inserire un secondo codice anagrafica cliente" & vbNewLine &
                    "- Inserire la lista delle sedi alternative nella scheda cliente" & vbNewLine &
                    "- Inserire la destinazione direttamente sul documento")
        TrattaCampi(TIPO, ListFields, "TF_INDI", DatiAnagSped.Indi, "", 30,
                    "Indirizzo" & vbNewLine & "Sede di destinazione del materiale" & vbNewLine &
                    "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbNewLine &
                    "- Inserire un secondo codice anagrafica cliente" & vbNewLine &
                    "- Inserire la lista delle sedi alternative nella scheda cliente" & vbNewLine &
                    "- Inserire la destinazione direttamente sul documento")
        TrattaCampi(TIPO, ListFields, "TF_INDI2", DatiAnagSped.Indi2, "", 30,
                    vbNewLine & "Sede di destinazione del materiale" & vbNewLine &
                    "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbNewLine &
                    "- Inserire un secondo codice anagrafica cliente" & vbNewLine &
                    "- Inserire la lista delle sedi alternative nella scheda cliente" & vbNewLine &
                    "- Inserire la destinazione direttamente sul documento")
        ' CAP is paired with the number 0, while Zip on the next call is paired with an empty
        ' string and given size 10. Both columns are registered side by side.
        TrattaCampi(TIPO, ListFields, "TF_CAP", DatiAnagSped.CAP, 0, 5,
                    "CAP" & vbNewLine & "Sede di destinazione del materiale" & vbNewLine &
                    "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbNewLine &
                    "- Inserire un secondo codice anagrafica cliente" & vbNewLine &
                    "- Inserire la lista delle sedi alternative nella scheda cliente" & vbNewLine &
                    "- Inserire la destinazione direttamente sul documento")
        TrattaCampi(TIPO, ListFields, "TF_ZIP", DatiAnagSped.Zip, "", 10,
                    "Zip Code" & vbNewLine & "Sede di destinazione del materiale" & vbNewLine &
                    "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbNewLine &
                    "- Inserire un secondo codice anagrafica cliente" & vbNewLine &
                    "- Inserire la lista delle sedi alternative nella scheda cliente" & vbNewLine &
                    "- Inserire la destinazione direttamente sul documento")
        TrattaCampi(TIPO, ListFields, "TF_COM", DatiAnagSped.Com, "", 30,
                    "Comune" & vbNewLine & "Sede di destinazione del materiale" & vbNewLine &
                    "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbNewLine &
                    "- Inserire un secondo codice anagrafica cliente" & vbNewLine &
                    "- Inserire la lista delle sedi alternative nella scheda cliente" & vbNewLine &
                    "- Inserire la destinazione direttamente sul documento")
        TrattaCampi(TIPO, ListFields, "TF_PROV", DatiAnagSped.Prov, "", 2,
                    "Provincia" & vbNewLine & "Sede di destinazione del materiale" & vbNewLine &
                    "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbNewLine &
                    "- Inserire un secondo codice anagrafica cliente" & vbNewLine &
                    "- Inserire la lista delle sedi alternative nella scheda cliente" & vbNewLine &
                    "- Inserire la destinazione direttamente sul documento")
        TrattaCampi(TIPO, ListFields, "TF_NAZ", DatiAnagSped.Naz, "", 20,
                    "Nazione" & vbNewLine & "Sede di destinazione del materiale" & vbNewLine &
                    "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbNewLine &
                    "- Inserire un secondo codice anagrafica cliente" & vbNewLine &
                    "- Inserire la lista delle sedi alternative nella scheda cliente" & vbNewLine &
                    "- Inserire la destinazione direttamente sul documento")
        ' The operating-site code is registered with size 3. Its help text reuses the
        ' destination-address explanation.
        TrattaCampi(TIPO, ListFields, "TF_CODSEDEOP", CodSedeOp, "", 3,
                    "Cod.Sede Operativa" & vbNewLine & "Identificativo della sede dell'indirizzo alternativoSede di destinazione del materiale" & vbNewLine &
                    "Se non corrisponde alla sede amministrativa (o sede di destinazione fattura) è possibile :" & vbNewLine &
                    "- Inserire un secondo codice anagrafica cliente" & vbNewLine &
                    "- Inserire la lista delle sedi alternative nella scheda cliente" & vbNewLine &
                    "- Inserire la destinazione direttamente sul documento")
        TrattaCampi(TIPO, ListFields, "TF_VSRIF", VsRif, "", 50,
                    "Vs.Riferimento" & vbNewLine & "Codice Identificativo con cui il cliente/fornitore riconosce il documento" & vbNewLine &
                    "Informazione solitamente facoltativa che ha lo scopo di aiutare la controparte nella ricerca del documento")
        ' GetGBL_CAUSALI_VENDITA is written without parentheses. Visual Basic calls a
        ' parameterless function this way, so the paired value is the function's result;
        ' GetGBL_MAGAZ and GetGBL_GESTIONE_IVAXCASSA below follow the same form.
        TrattaCampi(TIPO, ListFields, "TF_CAUSALE", Causale, GetGBL_CAUSALI_VENDITA, 2,
                    "Causale" & vbNewLine & "Le causali determinano come deve essere movimentato il magazzino" & vbNewLine &
                    "Caratterizzano ogni movimento e sono anche associate ai tipi di documento emessi o ricevuti" & vbNewLine &
                    "E' fondamentale che esso sia presente e che nella apposita tabella ne sia stato definito correttamente il comportamento")
        TrattaCampi(TIPO, ListFields, "TF_PROGETTO", Progetto, "", 10,
                    "Cod.Progetto" & vbNewLine & "Il progetto serve per collegare tra loro diversi documenti" & vbNewLine &
                    "Per un'impresa edile il progetto può essere un cantiere, per una società informatica un software, ecc." & vbNewLine &
                    "Serve anche per il raggruppamento di entrate e uscite al fine di determinare un budget" & vbNewLine &
                    "Può essere usato in modo differente in base alla metodologia adottata in azienda" & vbNewLine &
                    "E' liberamente gestibile dall'azienda utente secondo proprie regole commerciali")
        ' This is the project description from TA_PROGETTI. The payment and exemption descriptions
        ' reuse the TA_DESCRI column name with TA_PAGAM and TA_ESENZ.
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Progetto_Desc, "", 30, "Progetto", "TA_PROGETTI", "", True)
        ' The operator code has no caption or help text. Neither do TF_RIFMOVMAG, TF_RIFMOVCONT,
        ' TF_RIFMOVCONT2 and the two rate dates near the end.
        TrattaCampi(TIPO, ListFields, "TF_OPERATORE", Operatore, "", 2)
        ' Size 32000 is used here for free notes. It also appears on numeric, boolean, enum and
        ' date members (TF_LINGUA, TF_DATACONS, TF_STAMPATA's neighbours), so it does not only
        ' mark long text.
        TrattaCampi(TIPO, ListFields, "TF_NOTE", Note, "", 32000, "Note" & vbNewLine & "Note libere da stampare sul documento, solitamente al fondo")
        TrattaCampi(TIPO, ListFields, "TF_NOTEDOC", NoteDoc, "", 32000, "Causale o Note Voci Documento" & vbNewLine &
                    "Causale (Fattura Elettronica) o 'Note su Corpo Documento' possono essere stampate nello spazio dedicato alle righe del documento (prima e/o dopo l'elenco degli articoli)" & vbNewLine &
                    "Le note presenti sulle righe articoli, di norma stampate sotto l'articolo di riferimento, possono non essere stampate")
        ' Pagam is loaded here in load mode. The load branch further down passes it, upper-cased,
        ' to IsPagamentoComeConvenuto, so this call must stay before that branch.
        TrattaCampi(TIPO, ListFields, "TF_PAGAM", Pagam, "", 3,
                    "Cod.Pagamento" & vbNewLine & "Se nella lista non è prevista la scadenza è possibile usare la voce 'Come Convenuto'" & vbNewLine &
                    "In questo modo sarà possibile definire liberamente scadenze ed importi")
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Pagam_Desc, "", 30, "Pagamento", "TA_PAGAM", "", True)
        ' The agreed-payment text gets size 250. Its help text is shared with the payment code
        ' above.
        TrattaCampi(TIPO, ListFields, "TF_PAGAMCONV", PagamConv, "", 250,
                    "Pagamento Convenuto" & vbNewLine & "Se nella lista non è prevista la scadenza è possibile usare la voce 'Come Convenuto'" & vbNewLine &
                    "In questo modo sarà possibile definire liberamente scadenze ed importi")
        TrattaCampi(TIPO, ListFields, "TF_CONTOCORRENTE", ContoCorrente, "", 5,
                    "Cod.Conto" & vbNewLine & "Conto Corrente usato per impostazione predefinita" & vbNewLine &
                    "Il conto su cui viene proposto l'accredito/addebito può essere variato nella scadenza")
        ' Bank name and IBAN of BancaAppoggio have their own columns. BancaAppoggio.BIC has none
        ' and travels in the blob under the key "BIC".
        TrattaCampi(TIPO, ListFields, "TF_BANCAAPP", BancaAppoggio.Banca, "", 70,
                    "Banca d'Appoggio" & vbNewLine & "Indicare la banca e le coordinate su cui si desidera ricevere l'accredito oppure la banca del cliente se il pagamento avviene per Ri.Ba. ")
        TrattaCampi(TIPO, ListFields, "TF_IBAN", BancaAppoggio.IBAN, "", 50,
                    "Codice IBAN" & vbNewLine &
                    "Indicare la banca e le coordinate su cui si desidera ricevere l'accredito oppure la banca del cliente se il pagamento avviene per Ri.Ba. ")
        ' Lingua is paired with the number 0 and size 32000, so language is held as a number
        ' rather than a code string.
        TrattaCampi(TIPO, ListFields, "TF_LINGUA", Lingua, 0, 32000,
                    "Lingua" & vbNewLine & "Lingua utilizzata sui documenti emessi")
        ' The exemption code and its TA_ESENZ description both belong to the Iva group. PercIVA is
        ' stored alongside them in TF_PERCIVA.
        TrattaCampi(TIPO, ListFields, "TF_ESENZ", Iva.Esenz, "", 3,
                    "Cod.Esenzione" & vbNewLine & "Causale di esenzione, sarà usato in automatico (ma modificabile) al momento della registrazione dei documenti e delle scritture contabili" & vbNewLine &
                    "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella")
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Iva.Esenz_Desc, "", 30, "Esenzione", "TA_ESENZ", "", True)
        ' The empty positional arguments leave the intervening optional parameters at their
        ' defaults so that "{0:n2}" reaches the format position. "{0:n2}" is the .NET number
        ' format with two decimals, so 22 displays as 22.00 with culture-dependent separators.
        TrattaCampi(TIPO, ListFields, "TF_PERCIVA", Iva.PercIVA, 0, 5,
                    "%IVA" & vbNewLine & "Aliquota IVA che viene applicata in automatico (ma modificabile) durante la generazione dei documenti e delle scritture contabili" & vbNewLine &
                    "Deve essere indicata solo se diversa dal regime di IVA ordinario", , , , , "{0:n2}")

        ' The currency is paired with the result of GetGBL_EURO(). Size 4 is used.
        TrattaCampi(TIPO, ListFields, "TF_VALUTA", Valuta, GetGBL_EURO(), 4, "Divisa" & vbNewLine & "Codice della divisa usata per impostazione predefinita (EUR)")
        TrattaCampi(TIPO, ListFields, "TF_AGENTE", Agente, "", 5, "Cod.Agente" & vbNewLine & "Agente commerciale che ha diritto ad una provvigione sulle vendite" & vbNewLine & "Indicare il subagente solo se la provvigione deve essere riconosciuta direttamente")
        TrattaCampi(TIPO, ListFields, "TF_SUBAGENTE", SubAgente, "", 5, "Cod.SubAgente" & vbNewLine & "Agente commerciale che ha diritto ad una provvigione sulle vendite" & vbNewLine & "Indicare il subagente solo se la provvigione deve essere riconosciuta direttamente")
        TrattaCampi(TIPO, ListFields, "TF_SEGNALATORE", SEGNALATORE, "", 5, "Cod.Segnalatore" & vbNewLine & "Il segnalatore è inteso come colui che si è adoperato affinchè si concretizzasse la compravendita" & vbNewLine & "Potrebbe percepire un'importo come gratifica per l'impegno profuso")
        ' The extra discount is a percentage field of size 5 with no format string. That differs
        ' from the expense amounts below, which use size 11 and "{0:n2}".
        TrattaCampi(TIPO, ListFields, "TF_SCONTOAGG", ScontoAgg, 0, 5,
                    "Sconto Aggiuntivo" & vbNewLine & "Sconto aggiuntivo sul totale fattura" & vbNewLine &
                    "Negli altri documenti (offerte,ordini,DDT) questo valore non viene considerato ai fini del calcolo del documento" & vbNewLine &
                    "ma è presente nelle diverse schede affinchè, se valorizzato, possa essere riportato in fattura." & vbNewLine &
                    "Qualora la fattura fosse generata da diversi DDT/Ordini verrà considerato solo il valore presente nel primo DDT/Ordine")

        ' The four charge fields (transport, packing, assembly, collection) share size 11,
        ' "{0:n2}" and identical help text. The stamp charge SpBolli has no column here and is
        ' kept in the blob instead.
        TrattaCampi(TIPO, ListFields, "TF_SPTRASP", SpTrasp, 0, 11,
                    "S.Trasporto" & vbNewLine & "Spese addebitate al cliente, di natura diversa e liberamente utilizzabili" & vbNewLine &
                    "Se inserite negli ordini o nei DDT vengono riportate in cascata secondo logiche diverse" & vbNewLine &
                    "Dagli ordini vengono riportate solo attraverso l'importazione completa del documento" & vbNewLine &
                    "Dai DDT alle fatture sono sommate tutte le spese presenti nei vari documenti" & vbNewLine &
                    "ad eccezione delle spese bancarie che sono uniche e legate al tipo pagamento" & vbNewLine &
                    "Se si vuole ottenere un comportamento differente inserire la voce di spesa nelle righe", , , , , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TF_SPIMB", SpImb, 0, 11,
                    "Sp.Imballo" & vbNewLine & "Spese addebitate al cliente, di natura diversa e liberamente utilizzabili" & vbNewLine &
                    "Se inserite negli ordini o nei DDT vengono riportate in cascata secondo logiche diverse" & vbNewLine &
                    "Dagli ordini vengono riportate solo attraverso l'importazione completa del documento" & vbNewLine &
                    "Dai DDT alle fatture sono sommate tutte le spese presenti nei vari documenti" & vbNewLine &
                    "ad eccezione delle spese bancarie che sono uniche e legate al tipo pagamento" & vbNewLine &
                    "Se si vuole ottenere un comportamento differente inserire la voce di spesa nelle righe", , , , , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TF_SPMONTAGGIO", SpMontaggio, 0, 11,
                    "S.Montaggio" & vbNewLine & "Spese addebitate al cliente, di natura diversa e liberamente utilizzabili" & vbNewLine &
                    "Se inserite negli ordini o nei DDT vengono riportate in cascata secondo logiche diverse" & vbNewLine &
                    "Dagli ordini vengono riportate solo attraverso l'importazione completa del documento" & vbNewLine &
                    "Dai DDT alle fatture sono sommate tutte le spese presenti nei vari documenti" & vbNewLine &
                    "ad eccezione delle spese bancarie che sono uniche e legate al tipo pagamento" & vbNewLine &
                    "Se si vuole ottenere un comportamento differente inserire la voce di spesa nelle righe", , , , , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TF_SPINCASSO", SpIncasso, 0, 11,
                    "Sp.Incasso" & vbNewLine & "Spese addebitate al cliente, di natura diversa e liberamente utilizzabili" & vbNewLine &
                    "Se inserite negli ordini o nei DDT vengono riportate in cascata secondo logiche diverse" & vbNewLine &
                    "Dagli ordini vengono riportate solo attraverso l'importazione completa del documento" & vbNewLine &
                    "Dai DDT alle fatture sono sommate tutte le spese presenti nei vari documenti" & vbNewLine &
                    "ad eccezione delle spese bancarie che sono uniche e legate al tipo pagamento" & vbNewLine &
                    "Se si vuole ottenere un comportamento differente inserire la voce di spesa nelle righe", , , , , "{0:n2}")
        ' The CONAI percentage is stored here. The two CONAI amounts, the charged share ImpConai
        ' and the full cost TotContrConai, are registered after the withholding fields.
        TrattaCampi(TIPO, ListFields, "TF_PERCCONAI", PercConai, 0, 5,
                    "% CONAI" & vbNewLine & "Il costo del contributo CONAI viene calcolato in relazione all'imballo associato al prodotto" & vbNewLine &
                    "Al cliente è possibile addebitare una percentuale del costo totale del contributo" & vbNewLine &
                    "Sulla riga del documento vengono calcolati, ma sono modificabili, il contributo totale e quanto addebitato al cliente")

        ' This text is appended to the help of both withholding fields below. It stays empty
        ' unless a withholding percentage is configured.
        Dim MsgErrore As String = ""
        ' With GetGBL_RITACC_PERC() returning 4, both help texts gain the two extra lines. With 0
        ' they end right after their description.
        If GetGBL_RITACC_PERC() <> 0 Then MsgErrore = vbNewLine & "Il calcolo è eseguito automaticamente in base alla % indicata nelle Impostazioni" & _
                                                      vbNewLine & "Per non applicare ritenute o inserire un importo libero specificare che non si tratta di fattura di servizi"
        ' RitAcc and RitCassaProf (stored in TF_RITENASARCO) share the suffix built above. Both
        ' use size 11 with two decimals.
        TrattaCampi(TIPO, ListFields, "TF_RITACC", RitAcc, 0, 11, "Rit.Acconto" & vbNewLine & "Indicare l'importo della Ritenuta d'Acconto" & MsgErrore, , , , , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TF_RITENASARCO", RitCassaProf, 0, 11, "Altre Ritenute (Mod.770S)" & vbNewLine & "Indicare l'importo della Ritenuta Cassa Professionisti o altre Ritenute (come da Mod.770S)" & MsgErrore, , , , , "{0:n2}")
        ' ImpConai is the amount charged to the customer and TotContrConai the total contribution
        ' cost. Both are formatted with two decimals.
        TrattaCampi(TIPO, ListFields, "TF_IMPCONAI", ImpConai, 0, 11,
                    "Imp.Conai" & vbNewLine & "Il costo del contributo CONAI viene calcolato in relazione all'imballo associato al prodotto" & vbNewLine &
                    "Al cliente è possibile addebitare una percentuale del costo totale del contributo" & vbNewLine &
                    "Sulla riga del documento vengono calcolati, ma sono modificabili, il contributo totale e quanto addebitato al cliente", , , , , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TF_TOTCONTRCONAI", TotContrConai, 0, 11,
                    "Costo Conai Totale" & vbNewLine & "Il costo del contributo CONAI viene calcolato in relazione all'imballo associato al prodotto" & vbNewLine &
                    "Al cliente è possibile addebitare una percentuale del costo totale del contributo" & vbNewLine &
                    "Sulla riga del documento vengono calcolati, ma sono modificabili, il contributo totale e quanto addebitato al cliente", , , , , "{0:n2}")
        ' Mezzo is an enum member paired with GEA_TrasportoACuraDel.Mittente. Vettore, Porto, Resa
        ' and Via below are text columns sharing one help text.
        TrattaCampi(TIPO, ListFields, "TF_MEZZO", Mezzo, GEA_TrasportoACuraDel.Mittente, 32000,
                    "Trasporto a cura del" & vbNewLine & "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        TrattaCampi(TIPO, ListFields, "TF_VETTORE", Vettore, "", 5,
                    "Cod.Vettore" & vbNewLine & "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        TrattaCampi(TIPO, ListFields, "TF_PORTO", Porto, "", 20,
                    "Porto" & vbNewLine & "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        TrattaCampi(TIPO, ListFields, "TF_RESA", Resa, "", 20,
                    "Resa" & vbNewLine & "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        TrattaCampi(TIPO, ListFields, "TF_VIA", Via, "", 30,
                    "Mezzo di Spedizione" & vbNewLine & "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        ' The delivery date is paired with today's date without time. The transport start below
        ' uses Now, which includes the time, as its help text says.
        TrattaCampi(TIPO, ListFields, "TF_DATACONS", DataCons, Now.Date, 32000,
                    "Data Consegna" & vbNewLine & "Data di consegna della merce qualora il viaggio abbia durata di diversi giorni")
        TrattaCampi(TIPO, ListFields, "TF_ASPETTO", AspettoBeni, "", 50,
                    "Aspetto Esteriore dei Beni" & vbNewLine & "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        ' Package count and weight are both numeric and paired with 0, size 7. Neither has a
        ' format string.
        TrattaCampi(TIPO, ListFields, "TF_NCOLLI", NColli, 0, 7,
                    "Colli" & vbNewLine & "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        TrattaCampi(TIPO, ListFields, "TF_PESO", Peso, 0, 7,
                    "Peso Kg" & vbNewLine & "Informazione sulle modalità del trasporto merce che può essere stampata sul documento")
        ' The unloading warehouse is paired with the configured value from GetGBL_MAGAZ.
        TrattaCampi(TIPO, ListFields, "TF_MAGAZ", Magaz, GetGBL_MAGAZ, 5,
                    "Cod.Mag.Scarico" & vbNewLine & "Magazzino di Provenienza della merce da consegnare" & vbNewLine & "Solitamente corrisponde al magazzino principale")
        TrattaCampi(TIPO, ListFields, "TF_INIZIOTRASP", InizioTrasp, Now, 10, "Inizio Trasporto" & vbNewLine & "Data e Ora di Inizio Trasporto/Intervento")
        ' Omaggi passes a caption, skips two optional arguments, sets True, skips one more and
        ' supplies the two-decimal format. The totals below use the same argument layout.
        TrattaCampi(TIPO, ListFields, "TF_OMAGGI", Omaggi, 0, 11, "Importo Omaggi", , , True, , "{0:n2}")

        'SOMMA Importi + IVA
        Dim NomeObjText As String = "(TF_IMPONVAL + TF_IMPOSVAL) AS SALDOTOTFAT"
        ' The invoice totals are registered under SQL expressions with an alias instead of plain
        ' column names. The plain sum is used unless the condition below switches to the rounded
        ' form.
        Dim NomeObjTextEuro As String = "(TF_IMPONLIRE + TF_IMPOSLIRE) AS SALDOTOTFAT_EURO"
        ' On Access-like or SQL Server-like backends the sum is wrapped in Round(...,2). For
        ' example, 100.004 + 22.001 yields 122.01 rather than 122.005.
        If GetTipo_IsAccessLike() Or GetTipo_IsSQLServerLike() Then
            NomeObjText = "(Round(TF_IMPONVAL + TF_IMPOSVAL, 2)) AS SALDOTOTFAT"
            NomeObjTextEuro = "(Round(TF_IMPONLIRE + TF_IMPOSLIRE, 2)) AS SALDOTOTFAT_EURO"
        End If

        ' These captions stay empty strings unless VisualizzaPrezziVendita() is true. The total
        ' and due-date amount fields below then get no caption text.
        Dim Tot_Impon As String = ""
        Dim Tot_IVA As String = ""
        Dim Tot_Fattura As String = ""
        Dim Tot_Impon_Euro As String = ""
        Dim Tot_IVA_Euro As String = ""
        Dim Tot_Fatt_Euro As String = ""
        Dim Scad_Totale As String = ""
        Dim Scad_DaPagare As String = ""
        Dim Scad_Pagate As String = ""
        If VisualizzaPrezziVendita() Then
            Tot_Impon = "Tot.Impon."
            Tot_IVA = "Tot.IVA"
            Tot_Fattura = "Tot.Fattura"
            Tot_Impon_Euro = "Tot.Impon.(Euro)"
            Tot_IVA_Euro = "Tot.IVA(Euro)"
            Tot_Fatt_Euro = "Tot.Fatt.(Euro)"
            Scad_Totale = "Scad.Totali"
            Scad_Pagate = "Scad.Pagate"
            Scad_DaPagare = "Sc.Da Pagare"
        End If

        ' The taxable and VAT totals come from TF_IMPONVAL and TF_IMPOSVAL. Each is flagged True
        ' with an empty table name.
        TrattaCampi(TIPO, ListFields, "TF_IMPONVAL", TotImpon, 0, 11,
                    Tot_Impon, "", "", True, , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TF_IMPOSVAL", TotImpos, 0, 11,
                    Tot_IVA, "", "", True, , "{0:n2}")
        ' SaldoTotDoc is fed by the SALDOTOTFAT expression built above. With TF_IMPONVAL 1000.00
        ' and TF_IMPOSVAL 220.00 it reads 1220.00.
        TrattaCampi(TIPO, ListFields, NomeObjText, SaldoTotDoc, 0, 11,
                    Tot_Fattura, "", "", True, , "{0:n2}")

        ' The TF_*LIRE columns feed the members named ...Euro. The SALDOTOTFAT_EURO expression
        ' adds the two together, just as SALDOTOTFAT does for the TF_*VAL pair.
        TrattaCampi(TIPO, ListFields, "TF_IMPONLIRE", TotImponEuro, 0, 11,
                    Tot_Impon_Euro, "", "", True, , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TF_IMPOSLIRE", TotImposEuro, 0, 11,
                    Tot_IVA_Euro, "", "", True, , "{0:n2}")
        TrattaCampi(TIPO, ListFields, NomeObjTextEuro, TotDocEuro, 0, 11,
                    Tot_Fatt_Euro, "", "", True, , "{0:n2}")


        ' The due-date summary fields come from the FA_TOTSCAD table. This flag keeps its literal
        ' caption "Sc.Pagate" even when the price captions above are blanked.
        TrattaCampi(TIPO, ListFields, "TF_SCAD_PAGATE", Scadenze_IsPagata, 0, 5, "Sc.Pagate", "FA_TOTSCAD", "", True)
        TrattaCampi(TIPO, ListFields, "TF_SCAD_TOTIMPORTO", ScadenzeTotale, 0, 11, Scad_Totale, "FA_TOTSCAD", "", True, , "{0:n2}")
        TrattaCampi(TIPO, ListFields, "TF_SCAD_TOTIMPPAGATO", ScadenzePagate, 0, 11, Scad_Pagate, "FA_TOTSCAD", "", True, , "{0:n2}")
        ' NomeObjText is reused here. Its earlier expression has already been consumed by the
        ' SaldoTotDoc call, so overwriting it is harmless for that field.
        NomeObjText = "(TF_SCAD_TOTIMPORTO - TF_SCAD_TOTIMPPAGATO) AS DAPAGARE"
        ' Rounding follows the same backend test used for the invoice totals.
        If GetTipo_IsAccessLike() Or GetTipo_IsSQLServerLike() Then
            NomeObjText = "(Round(TF_SCAD_TOTIMPORTO - TF_SCAD_TOTIMPPAGATO, 2)) AS DAPAGARE"
        End If

        ' ScadenzeDaPagare is total due minus total paid. For example, 1000.00 − 400.50 = 599.50.
        TrattaCampi(TIPO, ListFields, NomeObjText, ScadenzeDaPagare, 0, 11, Scad_DaPagare, "", "", True, , "{0:n2}")
        ' The next due date is paired with the fixed date 2000-01-01, not today.
        TrattaCampi(TIPO, ListFields, "TF_SCAD_DATAPROXSCAD", Scadenze_DataProxScad, New Date(2000, 1, 1), 10, "Data Prossima Scadenza", "FA_TOTSCAD", "", True)

        ' AnticipoPagato is stored in TF_PAGATO. Per its help text, it covers amounts kept off the
        ' due-date schedule.
        TrattaCampi(TIPO, ListFields, "TF_PAGATO", AnticipoPagato, 0, 11, "Anticipo/Compensazione" & vbNewLine &
            "Importi da non riportatare sullo scadenziario" & vbNewLine &
            "Può contenere Anticipi già incassati/pagati o importi da compensare con altri debiti/crediti " & vbNewLine &
            "Qualora non sia già stata eseguita precedentemente, dovrà essere creata a mano una scrittura di prima nota per registrare il suddetto anticipo",
            , , , , "{0:n2}")

        ' Stampata, like Da Fatturare and Fatturata below, is a boolean paired with False and size
        ' 10.
        TrattaCampi(TIPO, ListFields, "TF_STAMPATA", Stampata, False, 10, "Stampata")
        ' The cash-basis VAT flag takes its paired value from GetGBL_GESTIONE_IVAXCASSA. The
        ' services flag further down uses GetCOMPANY_DITTASERVIZI().
        TrattaCampi(TIPO, ListFields, "TF_IVAXCASSA", IVAxCassa, GetGBL_GESTIONE_IVAXCASSA, 32000,
                    "IVA x Cassa" & vbNewLine & "Documento con IVA x Cassa o in Sospensione")
        ' SplitPayment is stored in the column named TF_IVAINSOSPENSIONE. Per the help text, the
        ' column's meaning depends on the document date.
        TrattaCampi(TIPO, ListFields, "TF_IVAINSOSPENSIONE", SplitPayment, False, 32000,
                    "Split Payment (IVA Sosp.)" & vbNewLine & "Identifica una fattura con Split Payment" & vbNewLine &
                    "Per tutte le fatture precedenti al 31/12/2014 significa che si tratta di documento con IVA in sospensione")
        ' The services flag's help text ties to the withholding help above, which tells the user
        ' to untick it to avoid automatic withholding.
        TrattaCampi(TIPO, ListFields, "TF_FATT_DI_SERVIZI", FattServizi, GetCOMPANY_DITTASERVIZI(), 32000,
                    "Fattura di Servizi" & vbNewLine & "Documento relativo ad una fornitura di servizi" & vbNewLine &
                    "Se non spuntato si intende che il documento è relativo ad una fornitura di beni")
        TrattaCampi(TIPO, ListFields, "TF_FATT_DI_NOLEGGIO", FatturaDiNoleggio, False, 32000,
                    "Fattura di Noleggio" & vbNewLine & "Documento relativo ad un noleggio")
        TrattaCampi(TIPO, ListFields, "TF_FATT_DI_TURISMO", FatturaDiTurismo, False, 32000,
                    "Turismo" & vbNewLine & "Documento relativo ad una fornitura di servizi legati al turismo")

        ' The two flags force a document into or out of the Esterometro, taking priority over the
        ' general rules. Both are paired with False.
        TrattaCampi(TIPO, ListFields, "TF_SPESOMETRO_INCLUDI_SEMPRE", IncludiSempreInSpesometro, False, 32000, "Includi in Esterometro" & vbNewLine & "Determina se includere o escludere il documento nell'Esterometro" & vbNewLine & "Con priorità rispetto alle regole generali indicate")
        TrattaCampi(TIPO, ListFields, "TF_SPESOMETRO_TOGLI_SEMPRE", TogliSempreDaSpesometro, False, 32000, "Togli Da Esterometro" & vbNewLine & "Determina se includere o escludere il documento nell'Esterometro" & vbNewLine & "Con priorità rispetto alle regole generali indicate")

        TrattaCampi(TIPO, ListFields, "TF_DAFATTURARE", DaFatturare, False, 10, "Da Fatturare")
        TrattaCampi(TIPO, ListFields, "TF_FATTURATA", Fatturata, False, 10, "Ric.Fisc. Fatturata")
        ' RAGGRBOLLE is an enum member paired with
        ' GEA_TipoRaggruppamentoDDT.UnaFatturaPerTuttiDDT.
        TrattaCampi(TIPO, ListFields, "TF_RAGGRBOLLE", RAGGRBOLLE, GEA_TipoRaggruppamentoDDT.UnaFatturaPerTuttiDDT, 32000, "Raggr.Ric.Fisc.segue Fatt.")
        TrattaCampi(TIPO, ListFields, "TF_RIFMOVMAG", RifMovMag, 0, 32000)
        TrattaCampi(TIPO, ListFields, "TF_RIFMOVCONT", RifMovCont, 0, 32000)
        TrattaCampi(TIPO, ListFields, "TF_RIFMOVCONT2", RifMovCont2, 0, 32000)

        ' The plate and km fields are always registered, but their captions stay empty unless
        ' GetGBL_AUTOFFICINE() is true.
        Dim Sconta_Targa As String = ""
        Dim Sconta_Km As String = ""
        If GetGBL_AUTOFFICINE() Then
            Sconta_Targa = "Targa"
            Sconta_Km = "Km"
        End If
        TrattaCampi(TIPO, ListFields, "TF_CLERK_TARGA", CLERK_TARGA, "", 15, Sconta_Targa)
        TrattaCampi(TIPO, ListFields, "TF_CLERK_KM", CLERK_KM, 0, 15, Sconta_Km)
        ' The three MA_AUTOMOBILI columns are registered only when the setting is true, so the
        ' field list differs between configurations. The fourth argument is omitted here, while
        ' other lookup calls pass an empty string.
        If GetGBL_AUTOFFICINE() Then
            TrattaCampi(TIPO, ListFields, "MA_MARCA", Clerk_Marca, "", 30, "Marca", "MA_AUTOMOBILI", , True)
            TrattaCampi(TIPO, ListFields, "MA_MODELLO", Clerk_Modello, "", 30, "Modello", "MA_AUTOMOBILI", , True)
            TrattaCampi(TIPO, ListFields, "MA_TELAIO", Clerk_Telaio, "", 30, "Telaio", "MA_AUTOMOBILI", , True)
        End If

        ' The public-administration references have their own TF_PA_ columns. FPA_CodiceContratto
        ' has none and goes into the blob.
        TrattaCampi(TIPO, ListFields, "TF_PA_ORDACQ_NUM", FPA_OrdAcq_Num, "", 20,
                    "Rif.Ord.Acquisto" & vbNewLine &
                    "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbNewLine &
                    "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        TrattaCampi(TIPO, ListFields, "TF_PA_ORDACQ_DATA", FPA_OrdAcq_Data, New Date(2000, 1, 1), 10,
                    "Data Ord.Acquisto" & vbNewLine &
                    "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbNewLine &
                    "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        TrattaCampi(TIPO, ListFields, "TF_PA_ORDACQ_RIGA", FPA_NumItem, "", 20,
                    "Num.Item" & vbNewLine &
                    "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbNewLine &
                    "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        TrattaCampi(TIPO, ListFields, "TF_PA_CODICE_COMMESSA", FPA_CodiceCommessaConvenzione, "", 100,
                    "Cod.Commessa/Convenzione" & vbNewLine &
                    "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbNewLine &
                    "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        TrattaCampi(TIPO, ListFields, "TF_PA_CUP", FPA_CodiceCUP, "", 15,
                    "CUP" & vbNewLine &
                    "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbNewLine &
                    "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        TrattaCampi(TIPO, ListFields, "TF_PA_CIG", FPA_CodiceCIG, "", 15,
                    "CIG" & vbNewLine &
                    "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbNewLine &
                    "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")

        ' In AddNew mode, DataComp and DataLiqIVA are set to today. These two have no column and
        ' are saved only through the blob.
        If TIPO = DBClass.TipoTrattaCampi.AddNew Then
            DataComp = Now.Date
            DataLiqIVA = Now.Date

        ElseIf TIPO = DBClass.TipoTrattaCampi.Salva Then
            ' Blob is emptied before the CopiaInBlob calls, which build the text the TF_BLOB call
            ' below then stores.
            Blob = ""


            ' Each key written here has a matching read in the load branch, e.g. "BIC" goes from
            ' BancaAppoggio.BIC and back into it. A renamed key on one side only would leave the
            ' value unread.
            CopiaInBlob("SpBolli", SpBolli)
            CopiaInBlob("FattureCollegate_Numero", FattureCollegate_Numero)
            CopiaInBlob("FattureCollegate_Data", FattureCollegate_Data)
            CopiaInBlob("BIC", BancaAppoggio.BIC)
            CopiaInBlob("FPA_CodiceContratto", FPA_CodiceContratto)
            CopiaInBlob("NomeFileAllegato1_XmlEFatt", NomeFileAllegato1_XmlEFatt)
            CopiaInBlob("DataComp", DataComp)
            CopiaInBlob("DataLiqIVA", DataLiqIVA)
            ' The three collections are turned into text with ";" as separator. The load branch
            ' parses them back with the same separator.
            CopiaInBlob("ValorizzaIva", ConvCollectionToString(Valorizza_IVA, ";"))
            CopiaInBlob("ValorizzaEsenz", ConvCollectionToString(Valorizza_Esenz, ";"))
            CopiaInBlob("ValorizzaControp", ConvCollectionToString(Valorizza_Controp, ";"))
            ' Scadenze_CopiaDa_RigheSuTesto runs before Documenti_Scadenze is serialized. The load
            ' branch calls Scadenze_CopiaIn_RigheSuTesto after parsing, which mirrors this step.
            Scadenze_CopiaDa_RigheSuTesto()
            CopiaInBlob("Documenti_Scadenze", ConvCollectionToString(Documenti_Scadenze, ";"))
            CopiaInBlob("CodiciMAV", CodiciMAV)
            CopiaInBlob("CodSSCC", CodSSCC)
            CopiaInBlob("StNoteTesta", StNoteTesta)
            CopiaInBlob("StNoteCoda", StNoteCoda)
            CopiaInBlob("NonStampareNoteRighe", NonStampareNoteRighe)
        End If
        ' One TF_BLOB call serves all modes. On save it follows the packing above, on load it
        ' precedes the unpacking below, and in AddNew neither branch runs.
        TrattaCampi(TIPO, ListFields, "TF_BLOB", Blob, "", 32000)


        'Nella Lettura
        If TIPO = DBClass.TipoTrattaCampi.Legge Then
            ' Each blob value is read by key and converted to the member's type with Conv and a
            ' VariantType. Booleans, dates, doubles and strings each use their own VariantType.
            SpBolli = Conv(CopiaDaBlob("SpBolli"), VariantType.Double, "")
            FattureCollegate_Numero = Conv(CopiaDaBlob("FattureCollegate_Numero"), VariantType.String, "")
            FattureCollegate_Data = Conv(CopiaDaBlob("FattureCollegate_Data"), VariantType.Date, "")
            BancaAppoggio.BIC = Conv(CopiaDaBlob("BIC"), VariantType.String, "")
            FPA_CodiceContratto = Conv(CopiaDaBlob("FPA_CodiceContratto"), VariantType.String, "")
            NomeFileAllegato1_XmlEFatt = Conv(CopiaDaBlob("NomeFileAllegato1_XmlEFatt"), VariantType.String, "")
            ' DataComp is read from the blob.
            DataComp = Conv(CopiaDaBlob("DataComp"), VariantType.Date, "")
            ' Any competence date with a year below 2000, e.g. 1999-12-31, is replaced by the
            ' document date Num_Es.Data. That value was already loaded by the TF_DATAFAT_ES call
            ' at the top.
            If DataComp.Year < 2000 Then
                DataComp = Num_Es.Data
            End If
            ' The VAT settlement date follows the same year-below-2000 fallback to Num_Es.Data.
            DataLiqIVA = Conv(CopiaDaBlob("DataLiqIVA"), VariantType.Date, "")
            If DataLiqIVA.Year < 2000 Then
                DataLiqIVA = Num_Es.Data
            End If
            ' A fresh element with SetDefault applied is passed to ConvStringToCollection along
            ' with the text. Each collection below is built with its own element type.
            Dim Valore_IVA As New Documenti_Valorizza_IVA
            Valore_IVA.SetDefault()
            ' The ";" separator matches the one used by ConvCollectionToString in the save branch.
            Valorizza_IVA = ConvStringToCollection(Conv(CopiaDaBlob("ValorizzaIva"), VariantType.String, ""), Valore_IVA, ";")
            Dim Valore_Esenz As New Documenti_Valorizza_Esenz
            Valore_Esenz.SetDefault()
            Valorizza_Esenz = ConvStringToCollection(Conv(CopiaDaBlob("ValorizzaEsenz"), VariantType.String, ""), Valore_Esenz, ";")
            Dim Valore_Controp As New Documenti_Valorizza_Controp
            Valore_Controp.SetDefault()
            Valorizza_Controp = ConvStringToCollection(Conv(CopiaDaBlob("ValorizzaControp"), VariantType.String, ""), Valore_Controp, ";")
            Dim Valore_Scadenze As New Documenti_Scadenza
            Valore_Scadenze.SetDefault()
            Documenti_Scadenze = ConvStringToCollection(Conv(CopiaDaBlob("Documenti_Scadenze"), VariantType.String, ""), Valore_Scadenze, ";")
            ' Pagam was loaded earlier by the TF_PAGAM call. Only for the agreed-payment case does
            ' an empty due-date list trigger a read through Scadenze_LeggiDaFA_SCAD.
            If IsPagamentoComeConvenuto(UCase(Pagam)) Then
                ' The read runs only when the blob held no due dates (Count below 1), so due dates
                ' stored in the blob take precedence.
                If Documenti_Scadenze.Count < 1 Then Me.Scadenze_LeggiDaFA_SCAD()
            End If
            ' This runs for every load, whichever source filled Documenti_Scadenze.
            Scadenze_CopiaIn_RigheSuTesto()

            ' The MAV and SSCC codes are restored as strings. The three print flags that follow
            ' are restored as booleans.
            CodiciMAV = Conv(CopiaDaBlob("CodiciMAV"), VariantType.String, "")
            CodSSCC = Conv(CopiaDaBlob("CodSSCC"), VariantType.String, "")
            StNoteTesta = Conv(CopiaDaBlob("StNoteTesta"), VariantType.Boolean, "")
            StNoteCoda = Conv(CopiaDaBlob("StNoteCoda"), VariantType.Boolean, "")
            NonStampareNoteRighe = Conv(CopiaDaBlob("NonStampareNoteRighe"), VariantType.Boolean, "")
        End If


        ' The ten generic fields take their captions from GetGBL_ANJOLLY(n, True) for n = 1 to 10.
        ' Each is stored in TF_AN_JOLLYn with size 50.
        TrattaCampi(TIPO, ListFields, "TF_AN_JOLLY1", Jolly.J1, "", 50, GetGBL_ANJOLLY(1, True))
        TrattaCampi(TIPO, ListFields, "TF_AN_JOLLY2", Jolly.J2, "", 50, GetGBL_ANJOLLY(2, True))
        TrattaCampi(TIPO, ListFields, "TF_AN_JOLLY3", Jolly.J3, "", 50, GetGBL_ANJOLLY(3, True))
        TrattaCampi(TIPO, ListFields, "TF_AN_JOLLY4", Jolly.J4, "", 50, GetGBL_ANJOLLY(4, True))
        TrattaCampi(TIPO, ListFields, "TF_AN_JOLLY5", Jolly.J5, "", 50, GetGBL_ANJOLLY(5, True))
        TrattaCampi(TIPO, ListFields, "TF_AN_JOLLY6", Jolly.J6, "", 50, GetGBL_ANJOLLY(6, True))
        TrattaCampi(TIPO, ListFields, "TF_AN_JOLLY7", Jolly.J7, "", 50, GetGBL_ANJOLLY(7, True))
        TrattaCampi(TIPO, ListFields, "TF_AN_JOLLY8", Jolly.J8, "", 50, GetGBL_ANJOLLY(8, True))
        TrattaCampi(TIPO, ListFields, "TF_AN_JOLLY9", Jolly.J9, "", 50, GetGBL_ANJOLLY(9, True))
        TrattaCampi(TIPO, ListFields, "TF_AN_JOLLY10", Jolly.J10, "", 50, GetGBL_ANJOLLY(10, True))
        ' The alternative print layout name is stored with size 20.
        TrattaCampi(TIPO, ListFields, "TF_MODULO_STAMPA", ModuloStampaAlternativa, "", 20, "Modulo Alternativo di Stampa" & vbNewLine & "Modulo da utilizzare per la stampa dei documenti")
        ' First and last rate dates are paired with today's date and registered without captions.
        TrattaCampi(TIPO, ListFields, "TF_DATA_PRIMARATA", DataPrimaRata, Now.Date, 32000)
        TrattaCampi(TIPO, ListFields, "TF_DATA_ULTIMARATA", DataUltimaRata, Now.Date, 32000)
        ' The commission settlement date is paired with today's date. Per its help text, it is
        ' usually the date of the last due date.
        TrattaCampi(TIPO, ListFields, "TF_DATA_LIQPROVV", DataLiqProvv, Now.Date, 32000, "Data Liquidazione Provvigioni" & vbNewLine & "Data in cui si corrispondono le provvigioni all'agente" & vbNewLine & "Di solito è la data in cui matura l'ultima scadenza")

        ' DATAULTMOD is the only column here without the TF_ prefix. It is paired with Now, so it
        ' keeps the time as well as the date.
        TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")
    End Sub

#End Region


End Class
