' Holds the shared state and fixed text for the whole application in one module. This includes a
' connection object and its connection string, a few numeric and string globals, user-profile
' codes, and strings holding full .NET type names. Most of it is a large set of Italian
' user-interface messages, tooltips and dialog prompts. Global is a reserved word in Visual Basic,
' so the module name is bracketed, and its members can be used unqualified anywhere in the
' project. The fields start at their default values (Nothing or 0) until code elsewhere assigns
' them. The constants are compile-time values that are shown to the user or compared directly.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports System.IO
Imports System.Math
Imports System.Reflection

Partial Public Module [Global]

    ''' <summary>
    ''' Declared As Object rather than as a specific connection class, so it can hold any provider's
    ''' connection object. It starts as Nothing and is one instance shared by every caller, so
    ''' readers must allow for Nothing until something assigns it.
    ''' </summary>
    Public CN_GlobalConnection As Object = Nothing
    ''' <summary>
    ''' Has no initializer, so it is Nothing until assigned. Nothing in this module keeps it in step
    ''' with CN_GlobalConnection.
    ''' </summary>
    Public CN_GlobalConnectionString As String
    ''' <summary>
    ''' Stays Nothing until assigned at run time. The multi-line constants below use vbCrLf instead,
    ''' because a Const initializer may only use constant expressions and a module field is not one.
    ''' </summary>
    Public CRLF As String
    ''' <summary>
    ''' A Double module field, so it reads 0 until code stores a value. Every caller in the project
    ''' sees the same single value.
    ''' </summary>
    Public GBL_WQTA As Double
    ''' <summary>
    ''' Starts as Nothing and, like the field above, is one value shared by the whole project.
    ''' </summary>
    Public GBL_WQTA_TC As String
    ''' <summary>
    ''' The profile codes are plain upper-case strings, so comparing against them is case-sensitive
    ''' under the default Option Compare Binary; for example, "guest" does not equal
    ''' GBL_USERPROFILE_GUEST.
    ''' </summary>
    Public Const GBL_USERPROFILE_GUEST As String = "GUEST"
    Public Const GBL_USERPROFILE_USER As String = "USER"
    Public Const GBL_USERPROFILE_ADMIN As String = "ADMIN"
    Public Const GBL_USERPROFILE_CUSTOMER As String = "CUSTOMER"
    Public Const GBL_USERPROFILE_SELLER As String = "SELLER"
    Public Const GBL_USERPROFILE_EMPLOYEE As String = "EMPLOYEE"
    ''' <summary>
    ''' Type names held as strings. For String, Boolean, DateTime, Decimal, Double, Single, Int16,
    ''' Int32 and Int64 they equal what Type.FullName reports. For example,
    ''' GetType(Decimal).FullName is "System.Decimal", so a plain string comparison against a
    ''' DataColumn's DataType.FullName matches CONVSQL_DECIMAL.
    ''' </summary>
    Public Const CONVSQL_CHAR As String = "System.String"
    Public Const CONVSQL_BOOL As String = "System.Boolean"
    Public Const CONVSQL_DATE As String = "System.DateTime"
    Public Const CONVSQL_DECIMAL As String = "System.Decimal"
    Public Const CONVSQL_DOUBLE As String = "System.Double"
    Public Const CONVSQL_SINGLE As String = "System.Single"
    Public Const CONVSQL_INTEGER As String = "System.Integer"
    Public Const CONVSQL_LONG As String = "System.Long"
    Public Const CONVSQL_INT16 As String = "System.Int16"
    Public Const CONVSQL_INT32 As String = "System.Int32"
    Public Const CONVSQL_INT64 As String = "System.Int64"

    ''' <summary>
    ''' Confirmation texts shown after a record is saved or deleted.
    ''' </summary>
    Public Const GBL_MSG_WRITEOK As String = "La registrazione è stata salvata"
    Public Const GBL_MSG_DELETEOK As String = "La registrazione è stata elimiata"
    ''' <summary>
    ''' Both marker strings are padded with asterisks and underscores, which makes them unlikely to
    ''' equal ordinary message or data text. That lets a returned string be compared against them to
    ''' tell an outcome marker apart from real content.
    ''' </summary>
    Public Const GBL_MSG_FAILED As String = "*_*_* FAILED *_*_*"
    Public Const GBL_MSG_DONTPRINT As String = "*_*_* DONTPRINT *_*_*"

    ''' <summary>
    ''' Email body fragments: a closing greeting, a standard "attached as per subject" line, and a
    ''' notice that the email was not sent.
    ''' </summary>
    Public Const GBL_MSG_CORDIALI_SALUTI As String = "Cordiali Saluti"
    Public Const GBL_MSG_EMAIL_INALLEGATO_QUANTO_INOGGETTO As String = "Inviamo in allegato quanto in oggetto"
    Public Const GBL_MSG_EMAIL_NOTSEND As String = "Email NON inviata"

    ''' <summary>
    ''' Prompts asking for a code, a name for the file to create, or a file selection.
    ''' </summary>
    Public Const GBL_MSG_INSERTCODE As String = "Inserire il codice"
    Public Const GBL_MSG_INSERTFILENAME As String = "Inserire il nome del file da creare"
    Public Const GBL_MSG_SELFILE As String = "Selezionare il file"
    ''' <summary>
    ''' States the import rules: a header row that is skipped, and ';' as the column separator. It
    ''' ends with "devono contenere" (must contain) and no list, so it only reads correctly when the
    ''' expected column names are appended after it.
    ''' </summary>
    Public Const GBL_MSG_IMPORT_CSV As String = "Il file CSV selezionato deve avere una riga di intestazione che sarà ignorata. Le colonne devono avere come separatore ';' e devono contenere"
    ''' <summary>
    ''' Export warnings. EXPORT1 says every displayed row will be exported. EXPORT2_PRE and EXPORT2
    ''' describe sending branch data to the central database and say export is refused for
    ''' cloud-connected remote databases. EXPORT3 suggests smaller batches when there are too many
    ''' rows.
    ''' </summary>
    Public Const GBL_MSG_EXPORT1 As String = "Stanno per essere esportate tutte le righe visualizzate."
    Public Const GBL_MSG_EXPORT2_PRE As String = "Questa funzione serve per inviare dati dalle sedi distaccate (periferia) verso il database centrale."
    Public Const GBL_MSG_EXPORT2 As String = "L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud)."
    Public Const GBL_MSG_EXPORT3 As String = "Se le righe sono troppe potrebbero verificarsi errori e potrebbe essere necessario esportare in blocchi più piccoli"
    ''' <summary>
    ''' The three MODIF strings form one warning about bulk updates. MODIF2 ends mid-sentence and
    ''' MODIF3 finishes it, so they must be shown joined and in this order.
    ''' </summary>
    Public Const GBL_MSG_MODIF1 As String = "Consente di fare operazioni massive di aggiornamento condizioni"
    Public Const GBL_MSG_MODIF2 As String = "Se non si conosce esattamente il funzionamento dei comandi prima di procedere su tutte le registrazioni"
    Public Const GBL_MSG_MODIF3 As String = "si consiglia di eseguire l'operazione solo su un piccolo numero di righe filtrandone la ricerca"
    Public Const GBL_MSG_CAMBIOPK_INSERTVALUE_DATE As String = "Inserire la nuova data"
    ''' <summary>
    ''' Shown when a primary-key change is refused, giving as the likely reason that a record with
    ''' the same values already exists.
    ''' </summary>
    Public Const GBL_MSG_CAMBIOPK_NOTALLOWED As String = "Modifica non consentita. Potrebbe essere già presente una registrazione con gli stessi valori"
    ''' <summary>
    ''' Date validation texts: a generic invalid date and an invalid document date.
    ''' </summary>
    Public Const GBL_MSG_DATENOTVALID As String = "Inserire una data valida"
    Public Const GBL_MSG_DATEDOCNOTVALID As String = "Data Documento non valida"
    ''' <summary>
    ''' Short labels for counts of exported or imported records and for a document that already
    ''' exists.
    ''' </summary>
    Public Const GBL_MSG_REC_EXPORTED As String = "Registrazioni esportate"
    Public Const GBL_MSG_REC_IMPORTED As String = "Registrazioni importate"
    Public Const GBL_MSG_DOC_GIAPRESENTE As String = "Documento già presente"
    ''' <summary>
    ''' Not-found and invalid-file messages for folders, files and record searches.
    ''' </summary>
    Public Const GBL_MSG_PATHNOTFOUND As String = "Cartella non trovata"
    Public Const GBL_MSG_FILENOTFOUND As String = "File non trovato"
    Public Const GBL_MSG_FILENOTVALID As String = "File non valido per questa operazione"
    Public Const GBL_MSG_RECORDNOTFOUND As String = "Nessuna registrazione trovata"
    Public Const GBL_MSG_SELTAB_MANAGE As String = "Selezionare la tabella da gestire"
    Public Const GBL_MSG_SELROW_MANAGE As String = "Selezionare la riga da gestire"
    ''' <summary>
    ''' Row-selection guidance. At least one row must be selected, and Click plus Shift-Click
    ''' selects a block. NOENABLED explains that the operation cannot run on just the displayed rows
    ''' and that clearing the selection lets it run on all rows.
    ''' </summary>
    Public Const GBL_MSG_SELROWS As String = "Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )"
    Public Const GBL_MSG_SELROWS_NOENABLED As String = "L'operazione non può essere eseguita solo sulle righe visualizzate. Togliendo la selezione delle righe sarà possibile eseguire l'operazione richiesta su tutte le righe."
    Public Const GBL_MSG_SELROWS_UNSELECTED As String = "Le righe selezionate saranno ricoperte"
    ''' <summary>
    ''' Management commands need every primary-key column visible, because those columns identify
    ''' each record.
    ''' </summary>
    Public Const GBL_MSG_SELCOLUMNS As String = "Le operazione di gestione sono possibili solo visualizzando tutte le colonne necessarie all'identificazione delle registrazioni (PK)"
    Public Const GBL_MSG_VERIFICARE_PRIMORECORD As String = "Verificare che la prima registrazione sia stata riconosciuta correttamente"
    Public Const GBL_MSG_VERIFICARE_PRIMARIGA As String = "Verificare che la prima riga sia stata riconosciuta correttamente"
    ''' <summary>
    ''' Generic operation outcomes: success, failure, a long-running notice, a request to contact
    ''' support, and several "not allowed" variants.
    ''' </summary>
    Public Const GBL_MSG_OPERATION_OK As String = "Operazione eseguita correttamente"
    Public Const GBL_MSG_OPERATION_FAILED As String = "Operazione fallita"
    Public Const GBL_MSG_OPERATION_LONGTIME As String = "Questa operazione potrebbe richiedere diversi secondi"
    Public Const GBL_MSG_OPERATION_NEEDHELP As String = "Contattare l'assistenza"
    Public Const GBL_MSG_DOWNLOAD_NOTALLOWED As String = "Non è stato possibile scaricare"
    Public Const GBL_MSG_OPERATION_NOTALLOWED As String = "Operazione non consentita"
    Public Const GBL_MSG_OPERATION_NOTENABLED As String = "Operazione non consentita in questo contesto"
    Public Const GBL_MSG_SEARCH_NOTENABLED As String = "Ricerca non disponibile"
    Public Const GBL_MSG_COMMAND_NOTENABLED As String = "Comando non trovato nella classe"
    ''' <summary>
    ''' These texts point the user to the 'Lista Valori da Visualizzare' column list.
    ''' SELEZIONARE_COLONNE ends with "tra cui" (among which), so it expects the required column
    ''' names appended after it.
    ''' </summary>
    Public Const GBL_MSG_SELEZIONARE_ID As String = "Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione "
    Public Const GBL_MSG_SELEZIONARE_CODICE As String = "Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione"
    Public Const GBL_MSG_SELEZIONARE_COLONNE As String = "Selezionare le colonne necessarie da 'Lista Valori da Visualizzare' per potere eseguire questa funzione tra cui"
    ''' <summary>
    ''' Points the user to 'Impostazioni' under the 'Configurazione' menu to enable a function. The
    ''' trailing space allows more text to follow.
    ''' </summary>
    Public Const GBL_MSG_GOTOCONFIG As String = "Per abilitare la funzione accedere alla voce 'Impostazioni' del menu 'Configurazione'. "
    Public Const GBL_MSG_NO_RIFDOC As String = "Riferimento a Documento mancante"
    Public Const GBL_MSG_NOWRITEPERMIT As String = "Non si posseggono i permessi in scrittura"
    Public Const GBL_MSG_NO_CAS_PERMIT As String = "Security Exception generata da Code Access Security. Assegnare i diritti con mscorcfg.msc o caspol.exe."
    Public Const GBL_MSG_NO_INTERNET As String = "Connessione Internet non disponibile"
    Public Const GBL_MSG_SEND_FAILED As String = "Invio non riuscito"
    Public Const GBL_MSG_NO_PRINT As String = "La stampa non è stata eseguita"
    ''' <summary>
    ''' Built at compile time by joining constant strings with vbCrLf. The doubled vbCrLf leaves a
    ''' blank line after the heading, and each of the four numbered causes starts on its own line.
    ''' </summary>
    Public Const GBL_MSG_NO_PRINTERDEVICE As String = _
"Non è stato possibile eseguire la stampa. Le possibili cause possono essere :" & vbCrLf & vbCrLf & _
"1) Se si è tentato di generare un PDF, un file con lo stesso nome potrebbe essere già presente e aperto in modo esclusivo (ristampa senza avere chiuso il file mostrato in precedenza)" & vbCrLf & _
"2) Nel Pannello di Controllo di Windows deve essere presente almeno una stampante attiva tra i dispositivi, questa deve essere correttamente collegata e il suo driver aggiornato" & vbCrLf & _
"3) itextsharp.dll potrebbe essere mancante o non aggiornata (installare ver. 4.0.6 del 4/12/2010 o successiva)" & vbCrLf & _
"4) Se si è tentato di stampare un documento contenente un immagine o un logo il cui formato non è royalty free, occorre convertire l'immagine aprendola con Microsoft Paint e risalvarla"

    ''' <summary>
    ''' Print-settings management is refused until at least one print has been made.
    ''' </summary>
    Public Const GBL_MSG_NO_PRINTCONFIG_WITHOUTPREVIOUSPRINT As String = "Gestione Impostazioni impossibile se prima non è stata fatta una stampa"
    Public Const GBL_MSG_NO_REFLECTION As String = "La comunicazione (Reflection) con la libreria è avvenuta in modo non corretto"
    ''' <summary>
    ''' Begins with a space and has no subject, so it only forms a sentence when appended to a
    ''' library file name. Its second line says the library can be downloaded and copied into the
    ''' application folder.
    ''' </summary>
    Public Const GBL_MSG_NO_DLL As String = " mancante o non compatibile" & vbCrLf & "Questa libreria può essere liberamente scaricata da Internet e copiata nella cartella dell'applicazione"
    Public Const GBL_MSG_NO_IXLETRO As String = "IxleTro.dll mancante o non compatibile."
    ''' <summary>
    ''' Web addresses held as plain strings, one per external library. Nothing in this module opens
    ''' or checks them.
    ''' </summary>
    Public Const GBL_MSG_NO_ITEXTSHARP_SITO As String = "http://sourceforge.net/projects/itextsharp/"
    Public Const GBL_MSG_NO_SHARPZIPLIB_SITO As String = "http://www.icsharpcode.net/OpenSource/SharpZipLib/Download.aspx"
    Public Const GBL_MSG_NO_ZEDGRAPH_SITO As String = "http://sourceforge.net/projects/zedgraph/"
    Public Const GBL_MSG_NO_QRCODE_SITO As String = "http://sourceforge.net/projects/qrcode/"
    Public Const GBL_MSG_NO_DOCKINGLIBARY_SITO As String = "http://sourceforge.net/projects/wpfdockinglib/"
    ''' <summary>
    ''' Explains that the fax function needs a fax server that picks up files dropped in a shared
    ''' folder, and that this folder must then be set under 'Configurazione'.
    ''' </summary>
    Public Const GBL_MSG_NO_FAXFOLDER As String = "Per utilizzare questa funzione è necessario avere installato un Fax server in grado di catturare e spedire un file depositato in una cartella condivisa quindi settare la cartella condivisa da 'Configurazione'."
    ''' <summary>
    ''' Prompts for entering an authorization code and for reporting that the code is invalid.
    ''' </summary>
    Public Const GBL_MSG_CODICE_AUTORIZZAZIONE_INSERIRE As String = "Inserire codice di autorizzazione"
    Public Const GBL_MSG_CODICE_AUTORIZZAZIONE_NON_VALIDO As String = "Codice autorizzazione non valido. Richiederlo al servizio di assistenza"
    ''' <summary>
    ''' Permission refusals: for operations limited to administrators, and for users not enabled for
    ''' the operation.
    ''' </summary>
    Public Const GBL_MSG_SOLOADMIN As String = "Operazione consentita solo agli amministratori"
    Public Const GBL_MSG_OPERATION_NOTALLOWED_FORTHISUSER As String = "Utente non abilitato a questa operazione"
    ''' <summary>
    ''' Warnings for bulk operations: back up the data first, a large amount of data will change,
    ''' stop other work including on connected PCs, no other operator may work meanwhile, and it may
    ''' take minutes.
    ''' </summary>
    Public Const GBL_MSG_FARECOPIADATI As String = "Procedere solo DOPO avere effettuato una COPIA DEI DATI"
    Public Const GBL_MSG_MODIFICA_MASSIVA As String = "Questa funzione modificherà una grossa quantità di dati"
    Public Const GBL_MSG_TERMINARE_ALTRE_OPERAZIONI As String = "Si consiglia di terminare ogni altra operazione, anche da eventuali PC collegati"
    Public Const GBL_MSG_NO_ALTRI_THREAD As String = "Nessun altro operatore deve lavorare durante questa operazione"
    Public Const GBL_MSG_OPERAZIONE_LUNGA As String = "L'operazione potrebbe durare alcuni minuti"
    ''' <summary>
    ''' Validation texts for missing document fields: customer or supplier, document number, amount,
    ''' amount paid and warehouse.
    ''' </summary>
    Public Const GBL_MSG_CLIFOR_MANCANTE As String = "Inserire il cliente/fornitore"
    Public Const GBL_MSG_NDOC_MANCANTE As String = "Inserire il numero documento"
    Public Const GBL_MSG_IMPORTO_MANCANTE As String = "Inserire l'importo"
    Public Const GBL_MSG_IMPORTOPAGATO_MANCANTE As String = "Inserire l'importo pagato"
    Public Const GBL_MSG_MAGAZ_MANCANTE As String = "Magazzino mancante"
    Public Const GBL_MSG_ANAG_NON_RICONOSCIUTA As String = "Anagrafica non riconosciuta"
    Public Const GBL_MSG_ANAG_CLI_MANCANTE As String = "Cliente mancante"
    Public Const GBL_MSG_ANAG_FORN_MANCANTE As String = "Fornitore mancante"
    ''' <summary>
    ''' Unlike the MANCANTE texts, these cover a party that exists but is not marked as a customer
    ''' or a supplier.
    ''' </summary>
    Public Const GBL_MSG_ANAG_NO_CLI As String = "Cliente non valido (l'anagrafica selezionata non risulta essere cliente)"
    Public Const GBL_MSG_ANAG_NO_FORN As String = "Fornitore non valido (l'anagrafica selezionata non risulta essere fornitore)"
    Public Const GBL_MSG_ANAG_NONATTIVO As String = "Anagrafica Cliente/Fornitore non Attiva"
    Public Const GBL_MSG_ANAG_RISCHIO As String = "Cliente a rischio insolvenza"
    ''' <summary>
    ''' Registry validation texts for VAT number, tax code, email and IBAN. The email and IBAN texts
    ''' tell the user the value must contain no spaces.
    ''' </summary>
    Public Const GBL_MSG_ANAG_PIVA_ERRATA As String = "Partita IVA non corretta"
    Public Const GBL_MSG_ANAG_CFIS_ERRATO As String = "Codice Fiscale non corretto"
    Public Const GBL_MSG_ANAG_EMAIL_ERRATA As String = "Indirizzo EMail non corretto (non deve contenere spazi)"
    Public Const GBL_MSG_ANAG_IBAN_ERRATO As String = "Cod.IBAN non corretto (non deve contenere spazi)"
    Public Const GBL_MSG_ANAG_INSOLVENTE As String = "Cliente insolvente"
    ''' <summary>
    ''' Item texts for a missing article code and an inactive article.
    ''' </summary>
    Public Const GBL_MSG_MAGA_ART_MANCANTE As String = "Codice Articolo mancante"
    Public Const GBL_MSG_MAGA_NONATTIVO As String = "Articolo non Attivo"
    ''' <summary>
    ''' Reported when header data and detail rows do not match.
    ''' </summary>
    Public Const GBL_MSG_INCONGRUENZA_MASTERDETAIL As String = "Dati di testata/dettagli non corrispondenti"
    ''' <summary>
    ''' Period-lock texts: locked by the administrator, a date before the last VAT-register print,
    ''' or a date before the last journal print. The CHIUSO variants cover closed fiscal and
    ''' warehouse periods.
    ''' </summary>
    Public Const GBL_MSG_PERIODOCONTABILEBLOCCATO As String = "Periodo fiscale bloccato dall'amministratore"
    Public Const GBL_MSG_PERIODOCONTABILEBLOCCATO_REGIVA As String = "Data precedente a ultima stampa sul Registro IVA"
    Public Const GBL_MSG_PERIODOCONTABILEBLOCCATO_GIORNALE As String = "Data precedente a ultima stampa sul Giornale"
    Public Const GBL_MSG_PERIODOCHIUSO_CONTAB As String = "Periodo fiscale già chiuso"
    Public Const GBL_MSG_PERIODOCHIUSO_MAGAZ As String = "Periodo di Magazzino già chiuso"
    ''' <summary>
    ''' Three lines joined with vbCrLf. They refuse processing of closed-period data, say to change
    ''' the closing date temporarily in the settings, and say to check that earlier movements were
    ''' not removed during closing.
    ''' </summary>
    Public Const GBL_MSG_PERIODONONVALIDO_MAGAZ As String = "Non possono essere elaborati dati relativi ad un periodo chiuso" & vbCrLf & _
 "Per fare questo occorre modificare temporaneamente la data di chiusura nelle impostazioni" & vbCrLf & _
 "verificando che i movimenti del periodo precedente non siano stati rimossi durante le operazioni di chiusura"
    ''' <summary>
    ''' Warns that the quantity grid may not have been loaded.
    ''' </summary>
    Public Const GBL_MSG_TC_NOGRIGLIAQTA As String = "La griglia Quantità potrebbe non essere stata caricata"

    ' *** CALLOUT
    Public Const GBL_MSG_TOOLTIP_MODIFICARE_PADRE As String = _
    "Le modifiche ai movimenti dovrebbero essere fatte sui documenti che le hanno generate piuttosto che da qui." & vbCrLf & _
    "Una eventuale modifica successiva del documento padre ricoprirebbe le modifiche apportate in questa sede."

    ''' <summary>
    ''' Tells the user that leaving the document number at '0' makes the progressive number be
    ''' assigned automatically when the document is printed, so 0 here means "not yet numbered".
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_NUMDOC_ZERO As String = _
    "Lasciando '0' il numero progressivo sarà assegnato in automatico al momento della stampa del documento (Consigliato)"

    ''' <summary>
    ''' Explains quick row insertion: fill the fields above the grid, then confirm with the
    ''' insert-new-row command on the right instead of opening the popup page.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_INSNUOVARIGA As String = _
    "Per inserire velocemente una nuova riga senza dover accedere alla pagina di popup occorre" & vbCrLf & _
    "inserire i dati in questi spazi e confermare con il comando di 'Inserimento Nuova Riga' posizionato a destra"

    ''' <summary>
    ''' Describes user-definable free fields. Their meaning is set in 'Impostazioni', and they can
    ''' appear on printed documents if defined in 'Impostazioni di Stampa'.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_CAMPILIBERI As String = _
    "Campo liberamente personalizzabile dall'utente il cui significato può essere definito nelle 'Impostazioni'" & vbCrLf & _
    "Il valore potrà essere riportato sulle stampe dei documenti se definito nelle 'Impostazioni di Stampa'"

    Public Const GBL_MSG_TOOLTIP_CAMPILIBERI_DEFINITI As String = "Campo definito dall'utente"

    Public Const GBL_MSG_TOOLTIP_CAMPILIBERI_UTIL02 As String = _
    "Campo liberamente personalizzabile dall'utente. Indicare qui l'etichetta di intestazione con cui deve essere riconosciuto all'interno dell'applicazione" & vbCrLf & _
    "Il valore di questa istanza può essere riportato sulle stampe dei documenti se definito nelle 'Impostazioni di Stampa'"

    ''' <summary>
    ''' Four lines warning that transactions hold pending changes in RAM until the operation ends,
    ''' so long operations may crash the system. It advises contacting support before enabling them.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_TRANSAZ As String = _
    "L'uso delle transazioni assicura che non saranno apportate modifiche al database fino al termine di una operazione" & vbCrLf & _
    "Le operazioni in corso depositano queste informazioni su aree di memoria RAM" & vbCrLf & _
    "ne consegue che operazioni piuttosto lunghe potrebbero causare un crash di sistema" & vbCrLf & _
    "Si consiglia di non utilizzare le Transazioni se prima non è stato consultato il servizio di Assistenza"

    Public Const GBL_MSG_TOOLTIP_FILTRO As String = _
    "Inserire il valore di filtro sulla selezione"

    ''' <summary>
    ''' The two SQL tooltips belong together: one says a custom SQL command can be typed directly,
    ''' the other says a generator button, when visible, makes composing it easier.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_FILTRO_COMANDOSQL1 As String = _
    "Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL"

    Public Const GBL_MSG_TOOLTIP_FILTRO_COMANDOSQL2 As String = _
    "Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice"

    ''' <summary>
    ''' Help tooltips naming the keyboard shortcuts 'Ctrl-N' for a new record and 'F9' to print the
    ''' document, with the toolbar icons as the alternative.
    ''' </summary>
    Public Const GBL_MSG_TOOLTIP_HELPNEWINSERT As String = _
   "Per inserire una nuova registrazione premi 'Ctrl-N'" & vbCrLf & _
   "oppure fai click sull'icona qui sopra"

    Public Const GBL_MSG_TOOLTIP_HELPPRINTDOC As String = _
           "Inserisci i dati e le righe del documento quindi premi 'F9'" & vbCrLf & _
           "oppure fai click sulle icona qui sopra per stamparlo"

    Public Const GBL_MSG_TOOLTIP_HELPINSERTDOC As String = _
        "Per rendere più veloce l'inserimento delle righe" & vbCrLf & _
        "puoi usare i controlli posti sopra la griglia"

    ''' <summary>
    ''' "* Service Error * "
    ''' </summary>
    Public Const SERVICE_PREFIX_ERROR As String = "* Service Error * "

    ''' <summary>
    ''' "* Service DataTooLong * "
    ''' </summary>
    Public Const SERVICE_PREFIX_DATATOOLONG As String = "* Service DataTooLong * "

    ''' <summary>
    ''' "* OK! * "
    ''' </summary>
    Public Const SERVICE_PREFIX_OK As String = "* OK! * "

    ''' <summary>
    ''' Warns that the displayed data may be out of date.
    ''' </summary>
    Public Const GBL_MSG_DATI_NON_AGGIORNATI As String = "I dati potrebbero non essere aggiornati"
    Public Const GBL_MSG_ATTENZIONE As String = "Attenzione !!"
    ''' <summary>
    ''' Each question ends with "?" and can be answered yes or no: print, leave without saving,
    ''' continue, duplicate the current document, overwrite.
    ''' </summary>
    Public Const GBL_MSG_STAMPA_DOMANDA As String = "Si vuole stampare ?"
    Public Const GBL_MSG_USCIRE_DOMANDA As String = "Si vuole uscire senza salvare ?"
    Public Const GBL_MSG_CONTINUARE_DOMANDA As String = "Si vuole procedere ?"
    Public Const GBL_MSG_DUPLICARE_DOMANDA As String = "Questo comando crea una copia del documento corrente. Procedere alla duplicazione ?"
    Public Const GBL_MSG_SOVRASCRIVERE_DOMANDA As String = "Si vuole sovrascrivere ?"
    Public Const GBL_MSG_NONPROCEDERE As String = "Si consiglia di non procedere"
    Public Const GBL_MSG_CONFERMA As String = "Conferma"
    ''' <summary>
    ''' The Word texts announce that a Word document will be generated, and that a template can be
    ''' set per document type. The SETTYPE text expects a file name appended after it.
    ''' </summary>
    Public Const GBL_MSG_CREATINGDOCWORD_SETTYPE As String = "E' anche possibile definire un modello per ogni tipo documento configurando il file"
    Public Const GBL_MSG_CREATINGDOCWORD As String = "Sta per essere generato un documento in formato Microsoft Word"

    ''' <summary>
    ''' Progress captions for printing and processing.
    ''' </summary>
    Public Const GBL_MSG_STAMPAINCORSO As String = "Stampa in corso"
    Public Const GBL_MSG_ELABINCORSO As String = "Elaborazione in corso"

    ''' <summary>
    ''' For each of print, save and delete, the GEST group gives a button caption (TESTO), a tooltip
    ''' and a confirmation question. SALVA_ESISTEGIA reports a duplicate code or key on save.
    ''' </summary>
    Public Const GBL_MSG_GEST_STAMPA_TESTO As String = "Stampa"
    Public Const GBL_MSG_GEST_STAMPA_TOOLTIP As String = "Salva la registrazione e Stampa"
    Public Const GBL_MSG_GEST_STAMPA_DOMANDA As String = "Si vuole stampare la registrazione ?"

    Public Const GBL_MSG_GEST_SALVA_TESTO As String = "Salva"
    Public Const GBL_MSG_GEST_SALVA_TOOLTIP As String = "Salva la registrazione ed Esce"
    Public Const GBL_MSG_GEST_SALVA_DOMANDA As String = "Si vuole salvare la registrazione ?"
    Public Const GBL_MSG_GEST_SALVA_ESISTEGIA As String = "Esiste già una registrazione con lo stesso codice o chiave"

    Public Const GBL_MSG_GEST_DELETE_TESTO As String = "Elimina"
    Public Const GBL_MSG_GEST_DELETE_TOOLTIP As String = "Elimina la registrazione"
    Public Const GBL_MSG_GEST_DELETE_DOMANDA As String = "Si vuole eliminare la registrazione ?"

    ''' <summary>
    ''' Caption for exporting to the Windows calendar.
    ''' </summary>
    Public Const GBL_MSG_ESPORTA_SU_CALENDAR As String = "Esporta su Calendario di Windows"

End Module
