' Holds the process-wide settings, code tables, choice lists and working state of the Gea module
' as public mutable fields, each set by its initializer when the module's type is initialized.
' Three functions add behaviour: two getters pass a decimal-count field and its own name to GetGBL
' and convert the result with CInt, and ArrotondamentoPrezzi feeds the price getter into
' Arrotonda_GetValRound. Every other member is a field with one shared copy per process that any
' code can reassign, with no locking. Choice lists are single strings joined with vbCrLf, and the
' Collection fields start empty.
Imports System.Data.SqlClient.SqlException
Imports System.Windows.Controls
Imports ClsB_Base.Global

Partial Public Module Gea

    ''' <summary>
    ''' Starting decimal counts for quantities and prices. Reading one of these fields directly
    ''' gives only its current value, while the getters below also pass that value through GetGBL
    ''' along with the field's name, so a direct read skips whatever GetGBL does with it.
    ''' </summary>
    Public GBL_DECIMALI_QTA As Integer = 2
    Public GBL_DECIMALI_PREZZI As Integer = 2

    ''' <summary>
    ''' The result comes from GetGBL, called with the field's current value and the field's name as
    ''' a literal string, so renaming the field leaves the literal unchanged. CInt then converts the
    ''' result, rounding halves to even (2.5 gives 2, 3.5 gives 4), and throws InvalidCastException
    ''' or OverflowException if the value cannot be converted or falls outside the Integer range.
    ''' </summary>
    Public Function GetGBL_DECIMALI_QTA() As Integer

        Return CInt(GetGBL(GBL_DECIMALI_QTA, "GBL_DECIMALI_QTA"))

    End Function

    ''' <summary>
    ''' Follows the same path as the quantity getter, for the price decimal count;
    ''' ArrotondamentoPrezzi depends on it.
    ''' </summary>
    Public Function GetGBL_DECIMALI_PREZZI() As Integer

        Return CInt(GetGBL(GBL_DECIMALI_PREZZI, "GBL_DECIMALI_PREZZI"))

    End Function

    ''' <summary>
    ''' Price rounding is derived on each call, not stored. The decimal count comes from
    ''' GetGBL_DECIMALI_PREZZI every time, so a change to GBL_DECIMALI_PREZZI, or to what GetGBL
    ''' returns, takes effect on the next call. The declared Single return converts whatever
    ''' Arrotonda_GetValRound yields to Single, which keeps about seven significant digits.
    ''' </summary>
    Public Function ArrotondamentoPrezzi() As Single

        Return Arrotonda_GetValRound(GetGBL_DECIMALI_PREZZI())

    End Function

    ''' <summary>
    ''' On/off switches, one per field. Their initializers are only starting values: as public
    ''' module fields they can be reassigned at runtime, and because there is a single shared copy,
    ''' every later reader in the process sees the change.
    ''' </summary>
    Public GBL_CONTABILITA As Boolean = True
    Public GBL_PROVVIGIONI As Boolean = False
    Public GBL_PROVVIGIONI_1SCADENZAPERRIGA As Boolean = False
    Public GBL_PROVVIGIONI_SCAGLIONI As Boolean = False
    Public GBL_PROVVIGIONI_SCADENZEDASTORICO As Boolean = True
    Public GBL_PROVVIGIONI_DETRAI_IMPSEGNALATORE As Boolean = True
    Public GBL_NASCONDI_SCONTO_1 As Boolean = False
    Public GBL_NASCONDI_SCONTO_2 As Boolean = False
    Public GBL_NASCONDI_SCONTO_3 As Boolean = False
    Public GBL_PROMOZIONI As Boolean = False
    Public GBL_GED As Boolean = False
    Public GBL_GED_PREFPIVA_SUNOMEFILE As Boolean = True
    Public GBL_DISTINTABASE As Boolean = False
    Public GBL_VARIANTI As Boolean = False
    Public GBL_IMBALLI As Boolean = False
    Public GBL_LOTTI As Boolean = False
    Public GBL_LOTTI_SempreGBL_MAGAZ As Boolean = True ' Se = True non chiede gbl_magaz iniziale
    Public GBL_SOTTOSCORTA As Boolean = False
    Public GBL_LISTINI_PRZVENDDALISTCOMUNE As Boolean = False
    Public GBL_LISTINI_SCAGLIONI As Boolean = False
    Public GBL_LISTINI_PREZZOACQ_SUINTEVENTI As Boolean = False
    Public GBL_TAGLIECOLORI As Boolean = False
    Public GBL_TAGLIECOLORI_COD1044 As Boolean = True
    Public GBL_TAGLIECOLORI_BLOCCAINSERTQTA As Boolean = True
    Public GBL_ASSOCIA_CODICI_CLIFOR As Boolean = False
    Public GBL_GESTIONE_ANTICIPI As Boolean = True
    Public GBL_GESTIONE_IVAXAUTOTRASPORTATORI As Boolean = False
    Public GBL_GESTIONE_IVAXCASSA As Boolean = False
    Public GBL_LIQIVAxDATADOC As Boolean = False
    Public GBL_LIQIVAxDATADOC_DATAUTENTE As Boolean = False
    Public GBL_AGGIORNA_LISTINI As Boolean = True
    Public GBL_AGGIORNA_LISTINI_VENDITA_AUTOMATICO As Boolean = False
    Public GBL_AGGIORNA_LISTINI_ACQUISTO_AUTOMATICO As Boolean = False
    Public GBL_DB_RISCRIVISEMPRERIGHEDOC As Boolean = False
    Public GBL_GRANDE_DISTRIBUZIONE As Boolean = False
    Public GBL_AUTOFFICINE As Boolean = False

    Public GBL_NCHRDESCRBREVE As Single = 24

    Public GBL_CONFIGBASE As String = "" ' config che dovrebbe usare prima di essere cambiato dai parametri generali dell'installazione
    Public GBL_MAGAZ As String = "MAGAZ"
    Public GBL_MAGAZ_SPEDIZIONE As String = "MAGSP" ' magazzino per le spedizioni (cliente - non consegnati)
    Public GBL_LOTTI_PREFISSO As String = "AS" ' Prefisso automatico dei numeri lotto
    Public GBL_VARIANTE_GREZZO As String = "GRE"
    Public GBL_VARIANTE_CTRL_QUALITA As String = "CQ"
    '**************
    Public GBL_CDCBASE As String = "01"
    Public GBL_EURO As String = "EUR"
    Public GBL_LISTINIIVATI As String = "?"
    ''' <summary>
    ''' Because this is a Single, 0.01 is held as the nearest binary fraction. Widened to Double it
    ''' reads about 0.0099999998, so arithmetic that mixes it with Double amounts carries that
    ''' difference.
    ''' </summary>
    Public GBL_ARROTONDAMENTO_EURO As Single = 0.01
    ''' <summary>
    ''' Rates are whole percentages (22 means 22 percent, not 0.22). The two _SUFATTUREATTIVE rates
    ''' below start at 0.
    ''' </summary>
    Public GBL_IVAORD As Single = 22
    Public GBL_IVAAGEV As Single = 10
    Public GBL_PERCIVA_SUFATTUREATTIVE As Single = 0
    Public GBL_ESENZ_SUFATTUREATTIVE As String = ""
    Public GBL_IVAINDETR_SUFATTUREATTIVE As Single = 0
    Public GBL_IVAVEND_ARROTONDAMENTO_MATEMATICO As Boolean = False
    Public GBL_DDT_VERIFICA_DATISPED As Boolean = False
    Public GBL_FATTURE_CHIEDI_CONFERMA_MODIFICA As Boolean = False
    Public GBL_TABE00_GESTWND As Boolean = True
    Public GBL_ESENZ_GENERICO As String = "ES"
    Public GBL_ESENZ_ART8C As String = "8C"
    Public GBL_ESENZ_FORFETTARIO As String = "58"
    Public GBL_ESENZ_FUORICAMPO As String = "FC"
    Public GBL_ESENZ_ART15 As String = "15"
    Public GBL_IMPOFATT_X_BOLLI As Double = 77.47 ' Imponibile fattura necessario x il bollo
    Public GBL_COSTO_BOLLO As Double = 2           ' Costo del bollo
    '****************
    Public GBL_MAXGGMODFATT As Single = 0 ' Giorni in cui una fattura emessa è modificabile (se = 0 sempre modificabile)
    Public GBL_MAXGGMODFATTFORN As Single = 0 ' Giorni in cui una fattura ricevuta è modificabile (se = 0 sempre modificabile)
    Public GBL_MAXGG_VALIDITA_COSTOCORRENTE As Single = 30 ' Max giorni di validita del costo corrente
    ''' <summary>
    ''' Unlike the three day counts above it, which are Single, this one is an Integer, so it holds
    ''' only whole days.
    ''' </summary>
    Public GBL_MAXGG_DATASCAD As Integer = 60 ' Tempo minimo tra il nuovo articolo e la data di scadenza 

    Public GBL_TOTALI_NUMFAT As Integer = 0 ' Intero medio
    Public GBL_TOTALI_MEDIAFAT As Integer = 0 ' Intero medio 30% maggiore del minimo numfat
    Public GBL_TOTALI_PRIMAFAT As Date = #1/1/2000#
    Public GBL_TOTALI_ULTIMAFAT As Date = #1/1/2000#
    Public GBL_TOTALI_PRIMO_INSMOV As Date = #1/1/2000#
    Public GBL_TOTALI_DOCUMENTIxTRIAL As Integer = 0
    Public GBL_TOTALI_NUMORD_ULTIMOANNO As Integer = 0
    Public GBL_TOTALI_NUMDDT_ULTIMOANNO As Integer = 0
    Public GBL_TOTALI_NUMFAT_ULTIMOANNO As Integer = 0
    Public GBL_TOTALI_NUMFF_ULTIMOANNO As Integer = 0
    Public GBL_MINCAR_ANAG As Integer = 0 ' Minimo carat. per proporre il Max anagraf
    Public GBL_MINCAR_MAGA As Integer = 0 ' Minimo carat. per proporre il Max magazz
    ''' <summary>
    ''' Starts False, alongside GBL_TOTALI_ counters that all start at 0. A counter reading 0 looks
    ''' the same whether or not totals were computed, and this is the only Boolean in the group.
    ''' </summary>
    Public GBL_TOTALI_CALCOLATI As Boolean = False
    Public GBL_TOTALI_NUMANAG As Integer = 0
    Public GBL_TOTALI_NUMMAGA As Integer = 0
    Public GBL_TOTALI_NUMORD As Integer = 0
    Public GBL_TOTALI_NUMDDT As Integer = 0
    Public GBL_TOTALI_SCADENZE_PAGATE As Integer = 0
    Public GBL_TOTALI_NUMMOVCONT As Integer = 0
    Public GBL_TOTALI_FATTURE_PASSIVE As Integer = 0
    Public GBL_TOTALI_NUMMOVMAG As Integer = 0
    Public GBL_TOTALI_ASSISTENZE As Integer = 0
    Public GBL_TOTALI_MESILIQIVA As Integer = 0
    Public GBL_TOTALI_NUMPIANIPROD As Integer = 0
    Public GBL_TOTALI_NUMMAGA_DB As Integer = 0

    Public GBL_PROD_ASSIST As String = "ASSIST"

    '*************
    Public GBL_CONTENITORE1 As String = ""
    Public GBL_CONTENITORE2 As String = ""
    Public GBL_CONTENITORE3 As String = ""
    Public GBL_CONTENITORE4 As String = ""
    Public GBL_CONTENITORE5 As String = ""
    Public GBL_EAN_CIFRAESTENSIONE As String = "0"
    Public GBL_EAN_AZIENDA As String = "800000000"

    Public GBL_CODSIA As String = ""
    Public GBL_CUC_CBI As String = ""
    Public GBL_SEPA_IDMITTENTE As String = ""
    Public GBL_ABI_MAV As String = ""
    Public GBL_CCPOSTALE As String = ""
    Public GBL_RITACC_PERC As Single = 0
    Public GBL_ALTRERIT_PERC As Single = 0
    Public GBL_CASSAPROF_DESCRI As String = ""

    Public GBL_STATOORDINE_AUTOMATICO As Boolean = True
    Public GBL_STATOORDINE_INLAVORAZIONE As String = "IN LAVORAZIONE"
    Public GBL_STATOORDINE_PRONTO As String = "PRONTO"
    Public GBL_STATOORDINE_EVASO As String = "EVASO"
    Public GBL_STATOORDINE_SOSPESO As String = "SOSPESO"
    ''' <summary>
    ''' Items are separated by vbCrLf, so splitting on vbCrLf gives eight states in display order.
    ''' Four of them repeat the GBL_STATOORDINE_ values above as separate literals, so reassigning
    ''' one of those fields does not change this list.
    ''' </summary>
    Public GBL_LISTE_STATOORDINE As String = "ARRIVATO" & vbCrLf & "IN LAVORAZIONE" &
vbCrLf & "PRONTO" & vbCrLf & "IN CONSEGNA" & vbCrLf & "PARZIALMENTE EVASO" & vbCrLf &
    "EVASO" & vbCrLf & "SOSPESO" & vbCrLf & "ANNULLATO"

    Public GBL_LISTE_STATOTRASPORTOMERCE As String = "IN PARTENZA" & vbCrLf & "IN VIAGGIO" & vbCrLf & "IN DOGANA" & vbCrLf & "IN CONSEGNA" & vbCrLf & "CONSEGNATO"

    Public GBL_LISTE_TIPOLOGIAANAG_AGENTE As String = "AGENTE"
    Public GBL_LISTE_TIPOLOGIAANAG_VETTORE As String = "VETTORE"
    ''' <summary>
    ''' Holds only two entries. AGENTE and VETTORE are kept in the separate
    ''' GBL_LISTE_TIPOLOGIAANAG_AGENTE and _VETTORE fields, which are single values and not items of
    ''' this list.
    ''' </summary>
    Public GBL_LISTE_TIPOLOGIAANAG As String = "BANCA" & vbCrLf &
        "CONTATTO"
    Public GBL_LISTE_ZONA As String = ""
    Public GBL_LISTE_MARCHEAUTO As String = ""
    Public GBL_LISTE_INTERVENTIAUTOMEZZI As String = ""
    Public GBL_LISTE_CRM_CANALECONTATTO As String = "EMAIL" & vbCrLf & "TELEF" & vbCrLf & "SEDE" & vbCrLf & "ALTRO"
    Public GBL_LISTE_CRM_TIPORIPARAZIONE As String = "STD" & vbCrLf & "GARANZIA" & vbCrLf & "SCONTATA"

    'Tessile e Confezioni
    Public GBL_LISTE_TC_STAGIONE As String = "A/I" & vbCrLf & "P/E"
    Public GBL_LISTE_TC_LINEA As String = ""

    Public GBL_LISTE_TIPOLOGIACONTO As String = "ACQUISTO" & vbCrLf & "BANCA" & vbCrLf & "CHIUSURE" & vbCrLf & "CLIENTI" & vbCrLf &
     "FORNITORI" & vbCrLf & "VENDITE"

    Public GBL_LISTE_HRM_RUOLO As String = "IMPIEGATO" & vbCrLf & "OPERAIO" & vbCrLf & "QUADRO" & vbCrLf & "ESTERNO" & vbCrLf & "ALTRO"
    Public GBL_LISTE_HRM_COMPETENZE As String = ""
    Public GBL_LISTE_HRM_DIPLOMA As String = "PROFESSIONALE" & vbCrLf & "TECNICO" & vbCrLf & "LICEO"
    Public GBL_LISTE_HRM_LAUREA As String = "BREVE" & vbCrLf & "STANDARD" & vbCrLf & "SPECIALISTICA" & vbCrLf & "MASTER"
    Public GBL_LISTE_HRM_VALLING As String = "SCOLASTICA" & vbCrLf & "PROFESSIONALE" & vbCrLf & "FLUENTE" & vbCrLf & "MADRELINGUA"

    'Tipologia Articolo
    Public GBL_LISTE_TIPOARTICOLO As String = "MATERIA PRIMA" & vbCrLf & "PRODOTTO FINITO" & vbCrLf & "RICAMBIO"
    Public GBL_LISTE_FAMIGLIA As String = ""
    Public GBL_LISTE_CATEG As String = ""

    Public GBL_LISTE_UNITAMISURA As String = "G" & vbCrLf & "KG" & vbCrLf & "M" & vbCrLf & "MC" & vbCrLf & "MQ" & vbCrLf & "N"
    Public GBL_LISTE_PORTO As String = "Porto Franco" & vbCrLf & "Porto Assegnato"
    ''' <summary>
    ''' Every entry begins with a three-letter Incoterms code and a hyphen, in alphabetical order
    ''' from CIF to FOB. The code is therefore the first three characters of an item, and the rest
    ''' is a short description.
    ''' </summary>
    Public GBL_LISTE_RESA As String = "CIF-CostoAssic.eNolo" & vbCrLf &
    "CIP-Tr.Ass.Pag.FinoA" & vbCrLf &
    "CPT-Tr.Pagato Fino a" & vbCrLf &
    "DAP-Reso a LuogoDest" & vbCrLf &
    "DAT-Reso al Terminal" & vbCrLf &
    "DDP-Reso Sdoganato" & vbCrLf &
    "EXW-Franco Fabbrica" & vbCrLf &
    "FAS-FrancoLungoBordo" & vbCrLf &
    "FCA-Franco Vettore" & vbCrLf &
    "FOB-Franco A Bordo"

    '*************
    Public GBL_PAGAM_RIMDIR As String = "10"
    Public GBL_PAGAM_COMECONVENUTO As String = "CC"
    Public GBL_PAGAM_PAGATO As String = "04"
    Public GBL_PAGAM_ACOMPENSAZIONE As String = "03"

    Public GBL_TIPOORDINE_PREVENTIVOCLIENTI As String = "PV"
    Public GBL_TIPOORDINE_PREVENTIVOFORNITORI As String = "RO"
    Public GBL_TIPOORDINE_PROPOSTAORDINEVENDITA As String = "P1"
    Public GBL_TIPOORDINE_PROPOSTAORDINEACQUISTO As String = "P2"
    ''' <summary>
    ''' Type codes are two-character strings. GBL_TIPOORDINE_ORDINE_PERRICERCA and
    ''' GBL_TIPOORDINE_ORDINE both start as "OR" but are separate fields, so reassigning one does
    ''' not change the other.
    ''' </summary>
    Public GBL_TIPOORDINE_ORDINE_PERRICERCA As String = "OR"
    Public GBL_TIPOORDINE_ORDINE As String = "OR"
    Public GBL_TIPOORDINE_ORDFOR As String = "OF"
    ''' <summary>
    ''' Invoice type codes are two characters, except the one-character
    ''' GBL_TIPOFATTURA_PREFISSOAUTOFATTURA "A". GBL_TIPOFATTURA_AUTOFATTURAESTERO "AE" begins with
    ''' that prefix, so a test for codes starting with the prefix would also match it.
    ''' </summary>
    Public GBL_TIPOFATTURA_FATTURA As String = "FA"
    Public GBL_TIPOFATTURA_FATTURAPROFORMA As String = "FP"
    Public GBL_TIPOFATTURA_NOTACREDITO As String = "NC"
    Public GBL_ELENCO_TIPI_NOTECREDITO As String = "" ' Sono i tipi fattura Nota Credito che gestiscono un movimento di magazzino (Resi)
    Public GBL_TIPOFATTURA_RICEVUTAFISCALE As String = "RF"
    Public GBL_TIPOFATTURA_RICEVUTAFISCALE_SEGUEFATTURA As String = "RS"
    Public GBL_TIPOFATTURA_FATTURAFISCALE As String = "FF"
    Public GBL_TIPOFATTURA_SCONTRINO As String = "SC"
    Public GBL_TIPOFATTURA_DDTFORN As String = "DD"
    Public GBL_TIPOFATTURA_AUTOFATTURAESTERO As String = "AE"
    Public GBL_TIPOFATTURA_PREFISSOAUTOFATTURA As String = "A"

    Public GBL_CAUSALI_VENDITA As String = "VE"
    Public GBL_CAUSALI_VISIONE As String = "VI"
    Public GBL_CAUSALI_LAVORAZIONE As String = "CL" ' Per aggiungere dei rif DDT da lavoraz. alla framework
    Public GBL_CAUSALI_ACQUISTO As String = "AC"
    Public GBL_CAUSALI_PRESTAZIONI As String = "PZ" ' Descrizione presente nel gruppo come enum (non e' un codice)
    Public GBL_CAUSALI_RESOCLIENTE As String = "RC" ' Nella condizione restituiva di una framework è movimento di reso 
    ''' <summary>
    ''' The value "AS" also appears in GBL_LOTTI_PREFISSO and GBL_ASS_ASPETTATIVA100. These are
    ''' independent fields that only share a literal, so changing one leaves the others as they are.
    ''' </summary>
    Public GBL_CAUSALI_APERTURA As String = "AS"
    Public GBL_CAUSALI_CHIUSURA As String = "CH"
    Public GBL_CAUSALI_DIFFERENZA_INVENTARIALE As String = "DI"

    Public GBL_TIPODDT_PRESTAZIONI As String = "I"

    '***************
    Public GBL_IMPORTRIGHEORDINE_ACCORPA As Boolean = False
    Public GBL_ORDCLI_STAMPA_ALLEGATO_IMMAGINI As Boolean = False
    Public GBL_ORDFOR_STAMPA_ALLEGATO_IMMAGINI As Boolean = False
    Public GBL_DDT_STAMPA_RIGARIFORDINE As Boolean = True
    Public GBL_DDT_STAMPA_SALDOORDINE As Boolean = False
    Public GBL_EFATT_INSERT_ALLEGATO_PDF As Boolean = False
    Public GBL_FATT_INSERTBOLLO As Boolean = False
    Public GBL_FATTURE_STAMPA_RIGARIFDDT As Boolean = True
    Public GBL_OPZIONEEFFETTI As Integer = 1

    Public GBL_BLOCCO_MOVCONT_STAMPATI As Boolean = False
    Public GBL_CONTAB_ULTDATA_REGIVA As Date = #12/31/1999#
    Public GBL_CONTAB_ULTDATA_GIORNALE As Date = #12/31/1999#
    ''' <summary>
    ''' Accounting causal codes are two-character strings that mix digits and letters, such as "1Z"
    ''' and "3A", so they cannot be parsed as numbers.
    ''' </summary>
    Public GBL_CAUSCONT_GIROCONTO As String = "82"
    Public GBL_CAUSCONT_NSFATT As String = "10"
    Public GBL_CAUSCONT_NSACCREDITO As String = "11"
    Public GBL_CAUSCONT_CORRISPETTIVI As String = "1Z"
    ''' <summary>
    ''' Lower and upper bounds of a causal code range. In ordinal string order "10" &lt; "11" &lt;
    ''' "1Z", because digits sort before letters. GBL_CAUSCONT_NSFATT, GBL_CAUSCONT_NSACCREDITO and
    ''' GBL_CAUSCONT_CORRISPETTIVI therefore all fall within the range, with NSFATT and
    ''' CORRISPETTIVI on its edges.
    ''' </summary>
    Public GBL_PRIMACAUSCONTFATTCLI As String = "10"
    Public GBL_ULTIMACAUSCONTFATTCLI As String = "1Z"
    Public GBL_CAUSCONT_AMMORTAMENTO As String = "85"
    ' vedere da cliente se usano o meno queste caus cont
    Public GBL_CAUSCONT_VSFATT As String = "20"
    Public GBL_CAUSCONT_VSACCREDITO As String = "21"
    Public GBL_CAUSCONT_BOLLADOGANALE As String = "26"
    Public GBL_CAUSCONT_AUTOFATTURAFOR As String = "2A"
    ''' <summary>
    ''' Bounds of the matching range for the 2x codes. In ordinal order "20" &lt; "21" &lt; "26"
    ''' &lt; "2A" &lt; "2Z", so GBL_CAUSCONT_VSFATT, VSACCREDITO, BOLLADOGANALE and AUTOFATTURAFOR
    ''' all lie between "20" and "2Z". This range does not overlap the "10" to "1Z" range above.
    ''' </summary>
    Public GBL_PRIMACAUSCONTFATTFOR As String = "20"
    Public GBL_ULTIMACAUSCONTFATTFOR As String = "2Z"

    ' Cause Effetti
    Public GBL_CAUSCONT_RIBA As String = "32"
    Public GBL_CAUSCONT_INSOLUTO As String = "3A"
    Public GBL_CAUSCONT_PAGAMENTO As String = "6H"
    Public GBL_CAUSCONT_INCASSO As String = "38"
    Public GBL_CAUSCONT_RATEI_ATTIVI As String = "91"
    Public GBL_CAUSCONT_RATEI_PASSIVI As String = "92"
    Public GBL_CAUSCONT_APERTURA As String = "98"
    Public GBL_CAUSCONT_CHIUSURA As String = "99"


    Public GBL_STAMPA_CONDIZIONI_GENERALI_ORDINI As String = "" ' note fisse stampate sugli ordini
    Public GBL_STAMPA_CONDIZIONI_GENERALI_DDT As String = "" ' note fisse stampate sui ddt
    Public GBL_STAMPA_CONDIZIONI_GENERALI_FATTURA As String = "" ' note fisse stampate sulle fatture
    Public GBL_STAMPA_NOTEESTRATTOCONTO As String = "" ' note fisse stampate sugli estratti conto
    Public GBL_DEFAULTQTA As Integer = 1 ' Quantita che compare di default su tutti i documenti
    Public GBL_NOTEFATTURE As String = "Contributo CONAI assolto ove dovuto"

    Public GBL_NOTEEMAIL As String = ""

    ''' <summary>
    ''' Account codes are seven-character strings whose first four characters match a mastro-style
    ''' code. For example, GBL_CONTOEFFETTIDAPRES "1101999" sits under GBL_MASTROPORTAFOGLIOEFFETTI
    ''' "1101". The account literals are written out in full, so reassigning a mastro field does not
    ''' update the accounts built on it.
    ''' </summary>
    Public GBL_CONTORATEI_ATTIVI As String = "1302001"
    Public GBL_CONTORATEI_PASSIVI As String = "1301001"
    Public GBL_CONTORISCONTI_ATTIVI As String = "1302002"
    Public GBL_CONTORISCONTI_PASSIVI As String = "1301002"
    Public GBL_CONTOABBUONI_ATTIVI As String = "5901008" ' era "4902"
    Public GBL_CONTOABBUONI_PASSIVI As String = "5901009" ' era "4902"
    Public GBL_MASTROPORTAFOGLIOEFFETTI As String = "1101"
    Public GBL_MASTROBANCHE As String = "1501"
    Public GBL_MASTROCLIENTE As String = "2001"
    Public GBL_MASTROFORNITORE As String = "4001"
    ''' <summary>
    ''' This code is two characters, shorter than the four-character mastro codes. Every economic
    ''' account shown, such as 5101001, 5201001 and 5501001, begins with "5" and sorts at or above
    ''' "50" in string order.
    ''' </summary>
    Public GBL_PRIMOMASTROECO As String = "50"
    Public GBL_MASTRO_CONTIORDINE As String = "99"
    Public GBL_CONTOCASSA As String = "1001001"
    Public GBL_CONTRACQ As String = "5201001"
    Public GBL_CONTRVEN As String = "5101001"

    Public GBL_CONTOSPESETRASP As String = "5501002"
    Public GBL_CONTOSPESEIMB As String = "5501001"
    Public GBL_CONTOSPESEMONTAGGIO As String = "5501003"
    Public GBL_CONTOSPESEINCASSO As String = "5801006"
    Public GBL_CONTOSPESECOMMISSIONIBANCA As String = "5801012"
    Public GBL_CONTOSPESERIST As String = "5501014"
    Public GBL_CONTOCONTRCONAI As String = "5501015"

    Public GBL_CONTOIVAERARIO As String = "3001001"
    Public GBL_CONTOIVAVEND As String = "3001002"
    Public GBL_CONTOIVAACQ As String = "3001003"
    Public GBL_CONTOIVA_DIFFLIQ As String = "3001004"
    Public GBL_CONTOEFFETTIDAPRES As String = "1101999"
    Public GBL_CONTORITACCVEND As String = "4401005" ' era "5902001" erroneamente
    Public GBL_CONTORITACCACQ As String = "4401003"
    Public GBL_CONTORITCASSAPROF_VEND As String = "4401015" ' era "5902003" erroneamente
    Public GBL_CONTORITCASSAPROF_ACQ As String = "4401013" ' era "5902002" erroneamente
    Public GBL_CONTOCORRISPETTIVI As String = "5101008" ' era "4901"
    Public GBL_CONTOOMAGGI As String = "5101009"
    Public GBL_CONTODIFFCAMBI As String = "5901005"
    Public GBL_CONTOINTERESSIPASSIVI As String = "5901011"

    Public GBL_CONTOPROFPERD As String = "9902002"
    Public GBL_CONTOBILAPERT As String = "9901002"
    Public GBL_CONTOBILCHIUS As String = "9902001"
    Public GBL_CONTOPERDITE_E As String = "4701004" ' E
    Public GBL_CONTOUTILE_E As String = "4701003" ' E 
    Public GBL_CONTOPERDITE_EP As String = "4701006" ' E patrimoniale
    Public GBL_CONTOUTILE_EP As String = "4701005" ' E Patrimoniale

    Public GBL_PCCEE_MASTRO_CE As String = "E"
    Public GBL_PCCEE_MASTRO_ATTIVO As String = "A"
    Public GBL_PCCEE_MASTRO_PASSIVO As String = "P"

    Public GBL_SERIEPROTACQINTRA_BENI As String = "I"
    Public GBL_SERIEPROTACQEXTRA_BENI As String = "J"
    Public GBL_SERIEPROTACQINTRA_SERVIZI As String = "S"
    Public GBL_SERIEPROTACQEXTRA_SERVIZI As String = "T"
    Public GBL_SERIEPROT_REVERSE_CHARGE As String = "U" ' era "4"

    Public GBL_CESPITI_CLASSIFICAZIONE As String = ""
    Public GBL_CESPITI_CLASSIFICAZIONE_2 As String = ""
    ''' <summary>
    ''' These cutoff dates all start on the same date as the two GBL_CONTAB_ULTDATA_ fields. Date
    ''' values compare by full date and time, so a value on that same day but after midnight
    ''' compares as later than the cutoff.
    ''' </summary>
    Public GBL_DATABLOCCO_CONTAB As Date = #12/31/1999#
    Public GBL_DATACH_CONTAB As Date = #12/31/1999#
    Public GBL_DATACH_MAGAZ As Date = #12/31/1999#
    Public GBL_DATA_ULTACCESSO_WEB As Date = #12/31/1999#

    Public GBL_EFATT_INVIOSDI_XML_WITHOUT_BOM As Boolean = True
    Public GBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODFISC_CEDENTEPRESTATORE As Boolean = False
    Public GBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODICE_ARTICOLO As Boolean = False
    Public GBL_EFATT_INVIOSDI_XML_SENZA_SCONTI As Boolean = True ' Sono integrati nella riga
    Public GBL_EFATT_INVIOSDI_XML_RAGGRUPPA_RIGHE_RIFDDT As Boolean = False
    Public GBL_EFATT_INVIOSDI_PEC As String = ""
    Public GBL_EFATT_INVIOSDI_INTERMEDIARIO_INVIA_TRAMITE As Boolean = False ' Se è True, l'invio al sdi va fatto tramite un intermediario
    Public GBL_EFATT_INVIOSDI_INTERMEDIARIO_CODICE As String = "0000000"
    Public GBL_EFATT_INVIOSDI_INTERMEDIARIO_RAGIONESOCIALE As String = ""
    Public GBL_EFATT_INVIOSDI_INTERMEDIARIO_PARTITAIVA As String = ""
    Public GBL_EFATT_INVIOSDI_INTERMEDIARIO_TELEFONO As String = ""
    Public GBL_EFATT_INVIOSDI_INTERMEDIARIO_EMAIL As String = ""

    Public GBL_EFATT_INVIOSDI_USER As String = ""
    Public GBL_EFATT_INVIOSDI_PWD As String = ""

    ''' <summary>
    ''' Computed once, when the module's type is initialized, as ten days after that day's date at
    ''' midnight. It does not move on later reads, so a process that keeps running past that point
    ''' keeps the same value until code reassigns it.
    ''' </summary>
    Public GBL_DATA_PROX_BACKUP As Date = Now.Date.AddDays(10) ' Data in cui effettuerà il backup ogni tot giorni

    Public GEA_APPL_WEB As String = "http://www.webapp.example/default.aspx"
    Public GEA_APPL_WEB_DATABASE As String = ""
    Public GEA_APPL_WEB_USERNAME As String = ""
    ' Forma cliente dell'url: default.aspx?u=&p=

    Public GBL_MODULE_POPDEF As String = "" '   POP/DEF
    Public GEA_APPL_FTP_USERNAME As String = ""
    Public GEA_APPL_FTP_PASSWORD As String = ""
    Public GEA_APPL_FTP_GED_REMOTEFOLDER As String = "" ' Dove inserisco i file GED sul server, se vuoto li metto nella stessa cartella dove sul server web c'è default.aspx

    Public GEA_APPL_GED_FOLDER As String = ""
    Public GEA_APPL_EFATT_FOLDER As String = ""
    Public GEA_APPL_IMMAGINI_FOLDER As String = ""
    Public GEA_APPL_SCHEDETECNICHE_FOLDER As String = "" ' ArticoloSchedeTecniche0.pdf
    Public GEA_APPL_COMMONFILES_FOLDER As String = "" ' ArticoloImmaginiPiccole0.jpg

    Public GBL_ANJOLLY1 As String = ""
    Public GBL_ANJOLLY2 As String = ""
    Public GBL_ANJOLLY3 As String = ""
    Public GBL_ANJOLLY4 As String = ""
    Public GBL_ANJOLLY5 As String = ""
    Public GBL_ANJOLLY6 As String = ""
    Public GBL_ANJOLLY7 As String = ""
    Public GBL_ANJOLLY8 As String = ""
    Public GBL_ANJOLLY9 As String = ""
    Public GBL_ANJOLLY10 As String = ""
    Public GBL_MAJOLLY1 As String = ""
    Public GBL_MAJOLLY2 As String = ""
    Public GBL_MAJOLLY3 As String = ""
    Public GBL_MAJOLLY4 As String = ""
    Public GBL_MAJOLLY5 As String = ""
    Public GBL_MAJOLLY6 As String = ""
    Public GBL_MAJOLLY7 As String = ""
    Public GBL_MAJOLLY8 As String = ""
    Public GBL_MAJOLLY9 As String = ""
    Public GBL_MAJOLLY10 As String = ""
    '***************
    'PRODUZIONE
    Public GBL_RENTOBJ As String = "OGGETTO"
    'LOGISTICA
    Public GBL_LUOGO_CARICO_MERCE As String = ""
    Public GBL_TAGLIECOLORI_MAXTAGLIE As Integer = 20
    Public GBL_TAGLIECOLORI_MAXCOLORI As Integer = 200
    Public GBL_TAGLIECOLORI_STAMPASUORDINI As Boolean = True
    Public GBL_TAGLIECOLORI_STAMPASUDDT As Boolean = True
    Public GBL_TAGLIECOLORI_STAMPASUFATTURE As Boolean = True

    '*************
    Public GBL_GGLAV As Integer = 5 ' DA Tabella Servizi
    Public GBL_ORELAV As Single = 8 ' DA Tabella Servizi
    Public GBL_MAXORESETT As Single = 0 ' DA Tabella Servizi - Max 10 ore settimanali erogabili
    Public GBL_MINTOLLENT As Integer = 0 ' DA Tabella Servizi - Tollerabilità entrata
    ''' <summary>
    ''' Has no initializer, so it starts at 0 like GBL_MINTOLLENT. It is a separate field and is not
    ''' linked to GBL_MINTOLLENT.
    ''' </summary>
    Public W_GBL_MINTOLLENT As Integer
    ''' <summary>
    ''' ConvSO runs inside the module's type initializer. If it throws, type initialization fails,
    ''' and every later access to any Gea member raises TypeInitializationException, not only access
    ''' to these two fields.
    ''' </summary>
    Public GBL_ORAINIZTD As Date = ConvSO("06.00") ' DA Tabella Servizi - Ora Iniziale da Proporre per gli interventi
    Public GBL_ORAFINETD As Date = ConvSO("22.00") ' DA Tabella Servizi - Ora Finale da Proporre per gli interventi

    ''' <summary>
    ''' Mostly two-letter codes, but GBL_ASS_ASPETTATIVA30 is the four-character "AS30" and starts
    ''' with the "AS" of GBL_ASS_ASPETTATIVA100. A prefix test on "AS" therefore matches both.
    ''' </summary>
    Public GBL_ASS_FERIE As String = "FE"
    Public GBL_ASS_PERMESSI As String = "PE"
    Public GBL_ASS_SCIOPERI As String = "SC"
    Public GBL_ASS_MALATTIA As String = "MA"
    Public GBL_ASS_MALATTIAPROF As String = "MP"
    Public GBL_ASS_INFORTUNIO As String = "IN"
    Public GBL_ASS_ASPETTATIVA100 As String = "AS"
    Public GBL_ASS_ASPETTATIVA30 As String = "AS30"
    Public GBL_ASS_RECUPFERIE_AP As String = "RF"

    Public GBL_GGFERIE As Single = 28
    Public GBL_CAUSALEREPER As String = "REPE"
    Public GBL_DATAULTACQ As Date = #1/1/2000#
    Public GBL_DIRTRANSAZ As String = "A:\"
    Public GBL_DATAULTSTACART09 As Date = #1/1/2000#

    Public GBL_OPZIONESTPROSPIND As Integer = 1 ' 1 Globale, riferita al db aperto il prog va a leggere nella tabella sistema  <GEAcm00 Da Importare anche nella 31>
    Public GBL_GESTRES_AP As Boolean = True
    Public GBL_GESTRESFERIE_AP As Boolean = False
    Public GBL_TEMPISPECIALI As Integer = 0 ' 0=normali, 1=espr, =2 urgenti, =3 un giorno
    Public GBL_IMPEXP_MAGAZ_VERTICALE As String = ""
    ''' <summary>
    ''' Despite the CONST_ prefix, these are ordinary fields. They can be reassigned, and they
    ''' cannot be used where a constant expression is required, such as in another Const or an
    ''' attribute argument.
    ''' </summary>
    Public CONST_DIVERSI As String = "*DIVERSI*"
    Public CONST_NONATTIVO As String = "*Non Attivo*"

    ''' <summary>
    ''' These values are Italian display labels, not codes, and a few differ from their field names:
    ''' GEA_SETTORE_AGRICOLTURA holds "Agroalimentare" and GEA_SETTORE_FARMACI holds "Farmaceutico".
    ''' Matching therefore has to use the value, not the name.
    ''' </summary>
    Public GEA_SETTORE_ABBIGLIAMENTO As String = "Abbigliamento"
    Public GEA_SETTORE_AGENZIE As String = "Agenzie"
    Public GEA_SETTORE_AGRICOLTURA As String = "Agroalimentare"
    Public GEA_SETTORE_ALBERGHIERO As String = "Alberghiero"
    Public GEA_SETTORE_ALIMENTARE As String = "Alimentare"
    Public GEA_SETTORE_ARREDO As String = "Arredo e Design"
    Public GEA_SETTORE_AUTOMOTIVE As String = "Automotive"
    Public GEA_SETTORE_AUTORIPARAZIONI As String = "Autoriparazione"
    Public GEA_SETTORE_CERAMICO As String = "Ceramico"
    Public GEA_SETTORE_CHIMICA As String = "Chimica"
    Public GEA_SETTORE_COMMERCIO As String = "Commercio"
    Public GEA_SETTORE_EDITORIA As String = "Editoria"
    Public GEA_SETTORE_EDILIZIA As String = "Edilizia"
    Public GEA_SETTORE_ELETTRONICA As String = "Elettronica"
    Public GEA_SETTORE_FINANZIARIO As String = "Finanziario"
    Public GEA_SETTORE_FORMAZIONE As String = "Formazione"
    Public GEA_SETTORE_FARMACI As String = "Farmaceutico"
    Public GEA_SETTORE_GRANDEDISTRIBUZIONE As String = "Grande Distribuzione"
    Public GEA_SETTORE_IMPIANTISTICA As String = "Impiantistica"
    Public GEA_SETTORE_INFORMATICA As String = "Informatica"
    Public GEA_SETTORE_LOGISTICA As String = "Logistica"
    Public GEA_SETTORE_METALMECCANICA As String = "Metalmeccanica"
    Public GEA_SETTORE_MECCATRONICA As String = "Meccatronica"
    Public GEA_SETTORE_NAUTICO As String = "Nautico"
    Public GEA_SETTORE_NEGOZIO As String = "Negozio"
    Public GEA_SETTORE_NOLEGGIO As String = "Noleggio"
    Public GEA_SETTORE_PA As String = "PA e Utility"
    Public GEA_SETTORE_RISTORANTI As String = "Ristorazione"
    Public GEA_SETTORE_SANITARIO As String = "Sanitario"
    Public GEA_SETTORE_SERRAMENTISTICO As String = "Serramentistico"
    Public GEA_SETTORE_SERVIZI As String = "Servizi"
    Public GEA_SETTORE_STUDI_COMMERCIALISTI As String = "Studio Commercialista"
    Public GEA_SETTORE_STUDI_LEGALI As String = "Studio Legale"
    Public GEA_SETTORE_STUDI_NOTARILI As String = "Studio Notarile"
    Public GEA_SETTORE_STUDI As String = "Studi Professionali"
    Public GEA_SETTORE_STUDI_TECNICI As String = "Studio Tecnico"
    Public GEA_SETTORE_TELECOMUNICAZIONI As String = "Telecomunicazioni"
    Public GEA_SETTORE_TERMOIDRAULICA As String = "Termoidraulica"
    Public GEA_SETTORE_TESSILE As String = "Tessile"
    Public GEA_SETTORE_TURISMO As String = "Turismo"
    Public GEA_SETTORE_TRASPORTI As String = "Trasporti"
    Public GEA_SETTORE_ZOOTECNIA As String = "Zootecnia"
    Public GEA_SETTORE_ALTRO As String = "Altro"

    ''' <summary>
    ''' Both fields take the date and time of module type initialization, including the time of day,
    ''' and keep it until code reassigns them.
    ''' </summary>
    Public FORN01WPF_SalvaDataDoc As Date = Now
    Public FORN01WPF_SalvaDataReg As Date = Now


    ''' <summary>
    ''' These are Microsoft.VisualBasic.Collection objects: indexes start at 1, string keys compare
    ''' case-insensitively, and adding an item under a key that is already present throws
    ''' ArgumentException.
    ''' </summary>
    Public cCONFIGDATA As New Collection ' AZI11
    ' 1. key (ConfigSigla)
    ' 2. Variante (D/U per =)
    ' 3. RowID (se <> da 0 trovato)
    ' 4. Tipo configurazione (U, etc)
    ' 5 - 12 Chiave
    ' 13 - 20 Value
    Public cCONFIGDATA_DEFAULTVALUE As New Collection
    ' 1. ColName
    ' 2. Id (se <> da 0 trovato)
    ' 3. Table name
    ' 4. Readonly
    ' 5. CodeID (1 = Visibile, 2 = Active per Editabile)
    ' 6. Config code (Default, Globale, Ditta, Carrello)
    ' 7. Type (bool, int, lookup)
    ' 8. Value
    ' 9. Description
    ' 10. AllowDBNull
    ' 11. Local default value
    Public cCONFIGDATA_DEFAULTVALUE_ListKey As New Collection
    ''' <summary>
    ''' Both flags start False. They are plain Booleans shared across the process, so a True left
    ''' set by one caller is still set for the next.
    ''' </summary>
    Public cCONFIGDATA_SettingDefault As Boolean = False
    Public cCONFIGDATA_SettingDefault_IsGlobal As Boolean = False

    'GetTagliaColori
    Public GetTagliaColori_List As New Collection
    Public SetComboBox_Settore_IsTranslate As Boolean = False 'Questo serve in GEAGeneralFunctions Per tradurre i settori
    ''' <summary>
    ''' ArrayList stores its items as Object and does no locking of its own. An item read back has
    ''' to be cast to its actual type.
    ''' </summary>
    Public SetSettoreFromRagSoc_eP As New ArrayList() ' Usata per lo start thread
    Public SetSettoreEDescrAttFromRagSoc_Sett As String = ""
    Public SetSettoreEDescrAttFromRagSoc_DescrAtt As String = ""
    Public Produzione_CreaAssemblaggio_LottoGen As String = ""
    Public GEA_DB_VERSION As String = ""

    Public GetCodDipeFromUtenteWindows_CodiceOperatore As String = ""
    Public GetCodDipeFromUtenteWindows_NomeOperatore As String = ""
    '
    Public W_CODAnag As String = ""
    Public W_CODAnagRead As String = ""
    Public GetAnagRead_List As New Collection
    Public GetAnag_List As New Collection
    '
    Public W_CODMagaRead As String = ""
    Public W_CODMagaPiuDettagli As String = ""
    Public GetMaga_CoeffConv_List As New Collection
    Public GetMaga_CoeffConv_UnMis1_Out As String = ""
    ''' <summary>
    ''' Created once, when the module's type is initialized, and shared by every user of the field,
    ''' so values set on it persist between uses. The same holds for the GetPromozione_Old fields
    ''' below.
    ''' </summary>
    Public W_PKList As New Listino_Chiave
    Public W_GetListino_DataListino As Date = #1/1/2000# ' Se modificato in GEAPrezz01 va aggiornato anche qui
    ' Solo per fasi
    Public GetPromozione_OldSelect As String = ""
    Public GetPromozione_OldPreIn As New GEA_Prezzi
    Public GetPromozione_OldPromozioni_Righe As New Promozioni_Righe
    Public GetPromozione_NoteOut As String = ""
    '
    Public GetPagam_List As New Collection
    Public GetImballoTab_List As New Collection
    Public GetTipoFat_List As New Collection
    Public GetTipoOrd_List As New Collection
    Public GetCausaleMagazzino_List As New Collection
    Public GetCausaleCBI_List As New Collection
    Public GetContoCorrente_List As New Collection
    Public GetEsenz_List As New Collection
    Public GetDALRIVIK_List As New Collection
    Public GetValuta_List As New Collection
    Public GetTurno_List As New Collection
    Public GetAssenze_List As New Collection
    Public GetTipoVeicolo_List As New Collection

    Public W_CausaliAcquisto_SQL As String = ""
    ' Parametri Restituiti di VendeteStoricoAcquisti
    Public Statistiche_VendAcq_Descri As String = ""
    ''' <summary>
    ''' The total quantity is a Single, about seven significant digits, while the amounts and prices
    ''' next to it are Double. A quantity total therefore loses precision sooner than the amount
    ''' totals do.
    ''' </summary>
    Public Statistiche_VendAcq_TotQta As Single = 0
    Public Statistiche_VendAcq_TotImpo As Double = 0
    Public Statistiche_VendAcq_StatPrzMedio As Double = 0
    Public Statistiche_VendAcq_StatPrzMin As Double = 0
    Public Statistiche_VendAcq_StatPrzMax As Double = 0
    '
End Module
