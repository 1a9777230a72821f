Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.CDateTime
Imports ClsB_Base.cFunzioni
Imports System.ServiceModel

Partial Public Module Gea

#Region "Variabili Globali"

#Region "SetProjectVarList_OnDB"
    ''' <summary>
    ''' Moves each named setting between the settings store and its global variable, in the
    ''' direction given by TIPO. Read and write share this one list, so a key and its variable are
    ''' paired only here. Add a setting once here and both directions pick it up. The quoted string
    ''' is the name the value is stored under. Changing it means a value already stored under the
    ''' old name is no longer matched.
    ''' </summary>
    Private Sub SetProjectVarList_OnDB_Elements(ByVal TIPO As GlobalIOMode)
        ' Every element from here down to the reset below is handled while this flag is True. The
        ' position of a line decides its group, so moving an entry across the reset moves it into
        ' the other group.
        cCONFIGDATA_SettingDefault_IsGlobal = True
        ' Keys are matched by exact text. Keep each string stable even where it does not mirror
        ' the variable name.
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_NAME", COMPANY_NAME)
        ' Every call below receives the same TIPO and none sits inside a condition, so a single
        ' run handles every entry in one direction, in the order written. The company entries from
        ' here down to the reset are all handled with the flag True.
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_ADDRESS", COMPANY_ADDRESS)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_CAP", COMPANY_CAP)
        ' Each entry is one independent call. The blank lines and the grouping by prefix only help
        ' reading and have no effect on how any entry is handled.
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_CITY", COMPANY_CITY)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_PROV", COMPANY_PROV)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_NAZ", COMPANY_NAZ)
        ' COMPANY_EMAIL and COMPANY_EMAIL_WEBMASTER share a prefix but are distinct keys, so a
        ' value stored under one is never returned for the other.
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_EMAIL", COMPANY_EMAIL)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_EMAIL_WEBMASTER", COMPANY_EMAIL_WEBMASTER)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_SMTP", COMPANY_SMTP)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_POP3", COMPANY_POP3)
        ' The SMTPPORT and POP3PORT entries are separate from the SMTP and POP3 entries above
        ' them. Nothing here ties each pair together beyond their place in the list.
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_SMTPPORT", COMPANY_SMTPPORT)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_POP3PORT", COMPANY_POP3PORT)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_EMAIL_SECURITY_PROTOCOL", COMPANY_EMAIL_SECURITY_PROTOCOL)
        ' Keys may join words from different conventions, as in USACONNSSL_PEC. The method passes
        ' the text unchanged, so a rename has to keep the exact spelling already stored.
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_EMAIL_USACONNSSL_PEC", COMPANY_EMAIL_USACONNSSL_PEC)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_EMAIL_USA_SYSTEM_WEB_MAIL", COMPANY_EMAIL_USA_SYSTEM_WEB_MAIL)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_EMAIL_RICEVUTARITORNO", COMPANY_EMAIL_RICEVUTARITORNO)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_EMAIL_USERNAME", COMPANY_EMAIL_USERNAME)
        ' Handled the same way as every other entry. This method applies no special step to any
        ' key based on its name.
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_EMAIL_PASSWORD", COMPANY_EMAIL_PASSWORD)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_SITE", COMPANY_SITE)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_PIVA", COMPANY_PIVA)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_CFISC", COMPANY_CFISC)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_SETTORE", COMPANY_SETTORE)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_ALTRIDATIFISC", COMPANY_ALTRIDATIFISC)
        ' The digits at the end of this key are plain text of the name, not an index or a count
        ' read by this method.
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_CODICEATECO2007", COMPANY_CODICEATECO2007)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_CODICEJOLLY", COMPANY_CODICEJOLLY)
        ' Closes a run of company entries. The empty lines after it do not end the first group,
        ' which lasts until the flag is reset.
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_FPA_REGIMEFISCALE", COMPANY_FPA_REGIMEFISCALE)


        ' Five entries sharing the COMPANY_REA_ prefix follow. The prefix is not interpreted here,
        ' and each line is still one self-contained call.
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_REA_UFFICIO", COMPANY_REA_UFFICIO)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_REA_UFFICIO_PROV", COMPANY_REA_UFFICIO_PROV)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_REA_NUMERO", COMPANY_REA_NUMERO)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_REA_CAPITALE_SOCIALE", COMPANY_REA_CAPITALE_SOCIALE)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_REA_SOCIO_UNICO", COMPANY_REA_SOCIO_UNICO)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_INLIQUIDAZIONE", COMPANY_INLIQUIDAZIONE)

        ' A single entry standing alone between blank lines. Moving it anywhere above the reset
        ' keeps it in the same group.
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_ALTREINFO", COMPANY_ALTREINFO)

        ' Another run of company entries, still above the reset and so still handled with the flag
        ' True.
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_TEL", COMPANY_TEL)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_FAX", COMPANY_FAX)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_SKYPE", COMPANY_SKYPE)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_LOGO", COMPANY_LOGO)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_LICENZA_ID", COMPANY_LICENZA_ID)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_DITTASERVIZI", COMPANY_DITTASERVIZI)
        ' COMPANY_DITTAIND is followed by six keys that extend its name with a suffix. Each is a
        ' separate key, so handling the base entry never touches the suffixed ones.
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_DITTAIND", COMPANY_DITTAIND)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_DITTAIND_COGNOME", COMPANY_DITTAIND_COGNOME)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_DITTAIND_NOME", COMPANY_DITTAIND_NOME)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_DITTAIND_SESSO", COMPANY_DITTAIND_SESSO)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_DITTAIND_DATANASC", COMPANY_DITTAIND_DATANASC)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_DITTAIND_COMUNENASC", COMPANY_DITTAIND_COMUNENASC)
        SetProjectVarList_OnDB_Element(TIPO, "COMPANY_DITTAIND_PROVINCIANASC", COMPANY_DITTAIND_PROVINCIANASC)

        ' A GBL_ prefix does not decide the group. This entry and the GBL_X_ and GBL_Y_ entries
        ' below sit above the reset, so they are handled with the flag True, like the COMPANY_
        ' keys.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MSG_TOOLTIP_SHOW", GBL_MSG_TOOLTIP_SHOW)
        ' The APPLICATION_ entries run here, still in the first group. Their position, not their
        ' prefix, keeps them there.
        SetProjectVarList_OnDB_Element(TIPO, "APPLICATION_CODIDENT", APPLICATION_CODIDENT)
        SetProjectVarList_OnDB_Element(TIPO, "APPLICATION_OPTIONAL_MODULE", APPLICATION_OPTIONAL_MODULE)
        SetProjectVarList_OnDB_Element(TIPO, "APPLICATION_OPTIONAL_FUNCTION", APPLICATION_OPTIONAL_FUNCTION)
        SetProjectVarList_OnDB_Element(TIPO, "APPLICATION_COUNTER_USEDTIME", APPLICATION_COUNTER_USEDTIME)
        ' Keys can be long compound names. The whole string, underscores included, is passed to
        ' the element method.
        SetProjectVarList_OnDB_Element(TIPO, "APPLICATION_TRACEERROR_GNDBSERVICE", APPLICATION_TRACEERROR_GNDBSERVICE)

        ' Set apart by blank lines but still in the first group, since it comes before the reset.
        SetProjectVarList_OnDB_Element(TIPO, "APPLICATION_GETTIMEMODE", APPLICATION_GETTIMEMODE)


        ' The X and Y keys differ in one letter only. They are two entries, and each is handled on
        ' its own.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_X_INCR_STAMPA_RF", GBL_X_INCR_STAMPA_RF)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_Y_INCR_STAMPA_RF", GBL_Y_INCR_STAMPA_RF)

        ' The two DB_ keys are the last entries of the first group. A key added between them and
        ' the reset would join that group.
        SetProjectVarList_OnDB_Element(TIPO, "DB_USECMD_EXPERIM", DB_USECMD_EXPERIM)
        SetProjectVarList_OnDB_Element(TIPO, "DB_USETRANSACTION", DB_USETRANSACTION)

        ' Every element after this point is handled with the flag False. The method also leaves
        ' the flag False on exit, whatever it was on entry, so callers that need it True must set
        ' it again.
        cCONFIGDATA_SettingDefault_IsGlobal = False
        ' First entry handled with the flag False. If this entry were moved above the reset it
        ' would be handled with the flag True instead, with no change to its key.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_DB_RISCRIVISEMPRERIGHEDOC", GBL_DB_RISCRIVISEMPRERIGHEDOC)

        ' GBL_LOTTI and the entry below it, with its longer key, are independent calls. Removing
        ' one line does not stop the other from being handled.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LOTTI", GBL_LOTTI)
        ' The stored key is spelled in capitals while the variable name mixes case. The key
        ' string, not the variable name, is what the store sees.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LOTTI_SEMPREGBL_MAGAZ", GBL_LOTTI_SempreGBL_MAGAZ)
        ' From here the list runs through many entries in the second group. Their order relative
        ' to one another matters to no other step in this method.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_DISTINTABASE", GBL_DISTINTABASE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_VARIANTI", GBL_VARIANTI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTABILITA", GBL_CONTABILITA)
        ' The PROVVIGIONI run has five keys built on one stem. A sixth would need its own line,
        ' since no loop or prefix scan builds keys here.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_PROVVIGIONI", GBL_PROVVIGIONI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_PROVVIGIONI_SCAGLIONI", GBL_PROVVIGIONI_SCAGLIONI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_PROVVIGIONI_DETRAI_IMPSEGNALATORE", GBL_PROVVIGIONI_DETRAI_IMPSEGNALATORE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_PROVVIGIONI_1SCADENZAPERRIGA", GBL_PROVVIGIONI_1SCADENZAPERRIGA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_PROVVIGIONI_SCADENZEDASTORICO", GBL_PROVVIGIONI_SCADENZEDASTORICO)

        ' The numbered keys 1 to 3 are each written out. There is no loop over the suffix, so a
        ' fourth would need its own line with its own variable.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_NASCONDI_SCONTO_1", GBL_NASCONDI_SCONTO_1)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_NASCONDI_SCONTO_2", GBL_NASCONDI_SCONTO_2)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_NASCONDI_SCONTO_3", GBL_NASCONDI_SCONTO_3)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_PROMOZIONI", GBL_PROMOZIONI)
        ' GBL_GED and the entry after it form a base key and a suffixed key, handled as two
        ' separate calls.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_GED", GBL_GED)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_GED_PREFPIVA_SUNOMEFILE", GBL_GED_PREFPIVA_SUNOMEFILE)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_TAGLIECOLORI", GBL_TAGLIECOLORI)

        ' The digits in this key are part of its text and carry no meaning inside this method.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TAGLIECOLORI_COD1044", GBL_TAGLIECOLORI_COD1044)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TAGLIECOLORI_BLOCCAINSERTQTA", GBL_TAGLIECOLORI_BLOCCAINSERTQTA)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_IMBALLI", GBL_IMBALLI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_SOTTOSCORTA", GBL_SOTTOSCORTA)
        ' These GBL_LISTINI_ entries sit apart from GBL_AGGIORNA_LISTINI further down. Keys
        ' sharing a word are not grouped by the method, only by where they are written.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTINI_PRZVENDDALISTCOMUNE", GBL_LISTINI_PRZVENDDALISTCOMUNE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTINI_SCAGLIONI", GBL_LISTINI_SCAGLIONI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTINI_PREZZOACQ_SUINTEVENTI", GBL_LISTINI_PREZZOACQ_SUINTEVENTI)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_ASSOCIA_CODICI_CLIFOR", GBL_ASSOCIA_CODICI_CLIFOR)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_GESTIONE_ANTICIPI", GBL_GESTIONE_ANTICIPI)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_GESTIONE_IVAXCASSA", GBL_GESTIONE_IVAXCASSA)

        ' The lowercase x inside this key is part of its exact text, and both entries here use it.
        ' A key written with an uppercase X would be a different key.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LIQIVAxDATADOC", GBL_LIQIVAxDATADOC)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LIQIVAxDATADOC_DATAUTENTE", GBL_LIQIVAxDATADOC_DATAUTENTE)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_GESTIONE_IVAXAUTOTRASPORTATORI", GBL_GESTIONE_IVAXAUTOTRASPORTATORI)

        ' GBL_AGGIORNA_LISTINI and its two suffixed entries are three keys, handled in the order
        ' written.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_AGGIORNA_LISTINI", GBL_AGGIORNA_LISTINI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_AGGIORNA_LISTINI_VENDITA_AUTOMATICO", GBL_AGGIORNA_LISTINI_VENDITA_AUTOMATICO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_AGGIORNA_LISTINI_ACQUISTO_AUTOMATICO", GBL_AGGIORNA_LISTINI_ACQUISTO_AUTOMATICO)

        ' A lone entry. Any position below the reset gives it the same group.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_NCHRDESCRBREVE", GBL_NCHRDESCRBREVE)

        ' The GEA_APPL_ entries here sit below the reset, so they are handled with the flag False,
        ' unlike the COMPANY_ and APPLICATION_ entries near the top.
        SetProjectVarList_OnDB_Element(TIPO, "GEA_APPL_GED_FOLDER", GEA_APPL_GED_FOLDER)
        SetProjectVarList_OnDB_Element(TIPO, "GEA_APPL_EFATT_FOLDER", GEA_APPL_EFATT_FOLDER)
        SetProjectVarList_OnDB_Element(TIPO, "GEA_APPL_COMMONFILES_FOLDER", GEA_APPL_COMMONFILES_FOLDER)
        SetProjectVarList_OnDB_Element(TIPO, "GEA_APPL_IMMAGINI_FOLDER", GEA_APPL_IMMAGINI_FOLDER)
        SetProjectVarList_OnDB_Element(TIPO, "GEA_APPL_SCHEDETECNICHE_FOLDER", GEA_APPL_SCHEDETECNICHE_FOLDER)

        ' Three GEA_APPL_FTP_ entries, each with its own key. The method does not check that they
        ' are handled together.
        SetProjectVarList_OnDB_Element(TIPO, "GEA_APPL_FTP_USERNAME", GEA_APPL_FTP_USERNAME)
        SetProjectVarList_OnDB_Element(TIPO, "GEA_APPL_FTP_PASSWORD", GEA_APPL_FTP_PASSWORD)
        SetProjectVarList_OnDB_Element(TIPO, "GEA_APPL_FTP_GED_REMOTEFOLDER", GEA_APPL_FTP_GED_REMOTEFOLDER)

        ' TIPORICERCAANAG and TIPORICERCAMAGA differ only in their ending. A third key extends the
        ' second with _AUTOPOSTBACK.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPORICERCAANAG", GBL_TIPORICERCAANAG)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPORICERCAMAGA", GBL_TIPORICERCAMAGA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPORICERCAMAGA_AUTOPOSTBACK", GBL_TIPORICERCAMAGA_AUTOPOSTBACK)

        ' A run of GBL_MASTRO and related entries. Nothing here checks the values against one
        ' another in either direction.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MASTROBANCHE", GBL_MASTROBANCHE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MASTROPORTAFOGLIOEFFETTI", GBL_MASTROPORTAFOGLIOEFFETTI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MASTROCLIENTE", GBL_MASTROCLIENTE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MASTROFORNITORE", GBL_MASTROFORNITORE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_PRIMOMASTROECO", GBL_PRIMOMASTROECO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MASTRO_CONTIORDINE", GBL_MASTRO_CONTIORDINE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_IVAORD", GBL_IVAORD)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_IVAAGEV", GBL_IVAAGEV)

        ' The three entries ending in _SUFATTUREATTIVE are separate keys. The shared ending has no
        ' effect on how they are handled.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_PERCIVA_SUFATTUREATTIVE", GBL_PERCIVA_SUFATTUREATTIVE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ESENZ_SUFATTUREATTIVE", GBL_ESENZ_SUFATTUREATTIVE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_IVAINDETR_SUFATTUREATTIVE", GBL_IVAINDETR_SUFATTUREATTIVE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_IVAVEND_ARROTONDAMENTO_MATEMATICO", GBL_IVAVEND_ARROTONDAMENTO_MATEMATICO)

        ' Single entries separated by blank lines. The blank lines have no effect.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_DDT_VERIFICA_DATISPED", GBL_DDT_VERIFICA_DATISPED)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_FATTURE_CHIEDI_CONFERMA_MODIFICA", GBL_FATTURE_CHIEDI_CONFERMA_MODIFICA)

        ' The GBL_MINCAR_ and GBL_MAXGG entries are separate keys. This method applies no range
        ' check to any value it moves.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MINCAR_ANAG", GBL_MINCAR_ANAG)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MINCAR_MAGA", GBL_MINCAR_MAGA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAXGGMODFATT", GBL_MAXGGMODFATT)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAXGGMODFATTFORN", GBL_MAXGGMODFATTFORN)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAXGG_VALIDITA_COSTOCORRENTE", GBL_MAXGG_VALIDITA_COSTOCORRENTE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAXGG_DATASCAD", GBL_MAXGG_DATASCAD)
        ' Several GBL_ESENZ_ entries are split by blank lines across this stretch, all in the
        ' second group.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ESENZ_ART15", GBL_ESENZ_ART15)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ESENZ_FORFETTARIO", GBL_ESENZ_FORFETTARIO)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_ESENZ_FUORICAMPO", GBL_ESENZ_FUORICAMPO)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_ESENZ_ART8C", GBL_ESENZ_ART8C)

        ' Two adjacent entries. Neither depends on the other inside this method.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_IMPOFATT_X_BOLLI", GBL_IMPOFATT_X_BOLLI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_COSTO_BOLLO", GBL_COSTO_BOLLO)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_PROD_ASSIST", GBL_PROD_ASSIST)
        ' Five numbered GBL_CONTENITORE keys are written out one by one. Each number is part of
        ' the key text.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTENITORE1", GBL_CONTENITORE1)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTENITORE2", GBL_CONTENITORE2)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTENITORE3", GBL_CONTENITORE3)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTENITORE4", GBL_CONTENITORE4)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTENITORE5", GBL_CONTENITORE5)
        ' Two GBL_EAN_ entries followed by GBL_CODSIA. All three are independent calls.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EAN_CIFRAESTENSIONE", GBL_EAN_CIFRAESTENSIONE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EAN_AZIENDA", GBL_EAN_AZIENDA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CODSIA", GBL_CODSIA)

        ' Four keys run here with no shared prefix beyond GBL_, and each is handled alone.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CUC_CBI", GBL_CUC_CBI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_SEPA_IDMITTENTE", GBL_SEPA_IDMITTENTE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ABI_MAV", GBL_ABI_MAV)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CCPOSTALE", GBL_CCPOSTALE)

        ' A long run of GBL_ keys starts here and continues through the account entries below, all
        ' below the reset.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_RITACC_PERC", GBL_RITACC_PERC)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ALTRERIT_PERC", GBL_ALTRERIT_PERC)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CASSAPROF_DESCRI", GBL_CASSAPROF_DESCRI)
        ' These four keys differ only in ATTIVI or PASSIVI and in RATEI or RISCONTI. Matching by
        ' whole key keeps each of the four distinct.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTORATEI_ATTIVI", GBL_CONTORATEI_ATTIVI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTORISCONTI_ATTIVI", GBL_CONTORISCONTI_ATTIVI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTORATEI_PASSIVI", GBL_CONTORATEI_PASSIVI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTORISCONTI_PASSIVI", GBL_CONTORISCONTI_PASSIVI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOABBUONI_ATTIVI", GBL_CONTOABBUONI_ATTIVI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOABBUONI_PASSIVI", GBL_CONTOABBUONI_PASSIVI)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_DEFAULTQTA", GBL_DEFAULTQTA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_NOTEFATTURE", GBL_NOTEFATTURE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_NOTEEMAIL", GBL_NOTEEMAIL)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EURO", GBL_EURO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTINIIVATI", GBL_LISTINIIVATI)

        ' The largest run of entries in the list begins here. Each GBL_CONTO key is a separate
        ' call, so reordering the run within this method changes only the order of the calls, as
        ' long as it stays below the reset.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTRACQ", GBL_CONTRACQ)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTRVEN", GBL_CONTRVEN)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOCASSA", GBL_CONTOCASSA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOSPESETRASP", GBL_CONTOSPESETRASP)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOSPESEMONTAGGIO", GBL_CONTOSPESEMONTAGGIO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOSPESEIMB", GBL_CONTOSPESEIMB)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOSPESEINCASSO", GBL_CONTOSPESEINCASSO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOSPESECOMMISSIONIBANCA", GBL_CONTOSPESECOMMISSIONIBANCA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOSPESERIST", GBL_CONTOSPESERIST)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOCONTRCONAI", GBL_CONTOCONTRCONAI)
        ' GBL_CONTOIVAERARIO, GBL_CONTOIVAVEND and GBL_CONTOIVAACQ differ only after the common
        ' stem, and each is its own key.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOIVAERARIO", GBL_CONTOIVAERARIO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOIVAVEND", GBL_CONTOIVAVEND)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOIVAACQ", GBL_CONTOIVAACQ)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOIVA_DIFFLIQ", GBL_CONTOIVA_DIFFLIQ)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOEFFETTIDAPRES", GBL_CONTOEFFETTIDAPRES)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTORITACCVEND", GBL_CONTORITACCVEND)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTORITACCACQ", GBL_CONTORITACCACQ)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTORITCASSAPROF_VEND", GBL_CONTORITCASSAPROF_VEND)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTORITCASSAPROF_ACQ", GBL_CONTORITCASSAPROF_ACQ)
        ' Entries here keep the usual pattern, with the key string equal to the variable name.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOCORRISPETTIVI", GBL_CONTOCORRISPETTIVI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOOMAGGI", GBL_CONTOOMAGGI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTODIFFCAMBI", GBL_CONTODIFFCAMBI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOINTERESSIPASSIVI", GBL_CONTOINTERESSIPASSIVI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOPROFPERD", GBL_CONTOPROFPERD)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOBILAPERT", GBL_CONTOBILAPERT)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOBILCHIUS", GBL_CONTOBILCHIUS)
        ' The _E and _EP endings make two pairs of keys. GBL_CONTOPERDITE_E and
        ' GBL_CONTOPERDITE_EP are distinct despite their shared start.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOPERDITE_E", GBL_CONTOPERDITE_E)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOUTILE_E", GBL_CONTOUTILE_E)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOPERDITE_EP", GBL_CONTOPERDITE_EP)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTOUTILE_EP", GBL_CONTOUTILE_EP)

        ' Five GBL_SERIEPROT keys. INTRA, EXTRA, BENI and SERVIZI combine into four of them, and
        ' the fifth has its own suffix.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_SERIEPROTACQINTRA_BENI", GBL_SERIEPROTACQINTRA_BENI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_SERIEPROTACQEXTRA_BENI", GBL_SERIEPROTACQEXTRA_BENI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_SERIEPROTACQINTRA_SERVIZI", GBL_SERIEPROTACQINTRA_SERVIZI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_SERIEPROTACQEXTRA_SERVIZI", GBL_SERIEPROTACQEXTRA_SERVIZI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_SERIEPROT_REVERSE_CHARGE", GBL_SERIEPROT_REVERSE_CHARGE)

        ' The second key adds _2 to the first. Both are handled, each with its own variable.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CESPITI_CLASSIFICAZIONE", GBL_CESPITI_CLASSIFICAZIONE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CESPITI_CLASSIFICAZIONE_2", GBL_CESPITI_CLASSIFICAZIONE_2)

        ' These entries pass through the same element method as every other entry. No step here
        ' converts or checks them.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_DATABLOCCO_CONTAB", GBL_DATABLOCCO_CONTAB)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_DATACH_CONTAB", GBL_DATACH_CONTAB)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_DATACH_MAGAZ", GBL_DATACH_MAGAZ)
        ' The last entry before the lone entry that has its own comment.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MODULE_POPDEF", GBL_MODULE_POPDEF)

        'VERSIONE BASE
        SetProjectVarList_OnDB_Element(TIPO, "GEA_MODULE_LOCK_TRIALVERSION", GEA_MODULE_LOCK_TRIALVERSION)

        ' Three entries. GBL_DATAULTACQ here is handled again near the end of the list, with the
        ' same key and variable.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_DATA_ULTACCESSO_WEB", GBL_DATA_ULTACCESSO_WEB)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_DATAULTACQ", GBL_DATAULTACQ)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_DATA_PROX_BACKUP", GBL_DATA_PROX_BACKUP)

        ' The GBL_EFATT_INVIOSDI_XML_ entries run here, five keys on one stem. More entries on the
        ' shorter GBL_EFATT_INVIOSDI_ stem follow after a blank line.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INVIOSDI_XML_WITHOUT_BOM", GBL_EFATT_INVIOSDI_XML_WITHOUT_BOM)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODFISC_CEDENTEPRESTATORE", GBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODFISC_CEDENTEPRESTATORE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODICE_ARTICOLO", GBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODICE_ARTICOLO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INVIOSDI_XML_SENZA_SCONTI", GBL_EFATT_INVIOSDI_XML_SENZA_SCONTI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INVIOSDI_XML_RAGGRUPPA_RIGHE_RIFDDT", GBL_EFATT_INVIOSDI_XML_RAGGRUPPA_RIGHE_RIFDDT)

        ' GBL_EFATT_INVIOSDI_PEC comes before six INTERMEDIARIO keys. Each is separate, and none
        ' is skipped when another is empty, since no entry in the list is conditional.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INVIOSDI_PEC", GBL_EFATT_INVIOSDI_PEC)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INVIOSDI_INTERMEDIARIO_INVIA_TRAMITE", GBL_EFATT_INVIOSDI_INTERMEDIARIO_INVIA_TRAMITE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INVIOSDI_INTERMEDIARIO_CODICE", GBL_EFATT_INVIOSDI_INTERMEDIARIO_CODICE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INVIOSDI_INTERMEDIARIO_RAGIONESOCIALE", GBL_EFATT_INVIOSDI_INTERMEDIARIO_RAGIONESOCIALE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INVIOSDI_INTERMEDIARIO_PARTITAIVA", GBL_EFATT_INVIOSDI_INTERMEDIARIO_PARTITAIVA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INVIOSDI_INTERMEDIARIO_TELEFONO", GBL_EFATT_INVIOSDI_INTERMEDIARIO_TELEFONO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INVIOSDI_INTERMEDIARIO_EMAIL", GBL_EFATT_INVIOSDI_INTERMEDIARIO_EMAIL)

        ' The user and password entries for this group are handled like any other pair of keys.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INVIOSDI_USER", GBL_EFATT_INVIOSDI_USER)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INVIOSDI_PWD", GBL_EFATT_INVIOSDI_PWD)

        ' Ten numbered GBL_ANJOLLY keys, from 1 to 10, are written out by hand. An eleventh would
        ' need its own line and variable, since no loop builds these names.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ANJOLLY1", GBL_ANJOLLY1)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ANJOLLY2", GBL_ANJOLLY2)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ANJOLLY3", GBL_ANJOLLY3)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ANJOLLY4", GBL_ANJOLLY4)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ANJOLLY5", GBL_ANJOLLY5)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ANJOLLY6", GBL_ANJOLLY6)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ANJOLLY7", GBL_ANJOLLY7)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ANJOLLY8", GBL_ANJOLLY8)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ANJOLLY9", GBL_ANJOLLY9)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ANJOLLY10", GBL_ANJOLLY10)

        ' The GBL_MAJOLLY run mirrors the one above with its own ten keys. The two runs share no
        ' key.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAJOLLY1", GBL_MAJOLLY1)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAJOLLY2", GBL_MAJOLLY2)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAJOLLY3", GBL_MAJOLLY3)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAJOLLY4", GBL_MAJOLLY4)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAJOLLY5", GBL_MAJOLLY5)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAJOLLY6", GBL_MAJOLLY6)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAJOLLY7", GBL_MAJOLLY7)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAJOLLY8", GBL_MAJOLLY8)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAJOLLY9", GBL_MAJOLLY9)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAJOLLY10", GBL_MAJOLLY10)

        ' Single entries separated by blank lines, all in the second group.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_RENTOBJ", GBL_RENTOBJ)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_LUOGO_CARICO_MERCE", GBL_LUOGO_CARICO_MERCE)

        ' GBL_CONFIGBASE opens a run of six entries. GBL_LOTTI_PREFISSO sits here, apart from the
        ' other GBL_LOTTI entries higher up, which has no effect on how it is handled.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONFIGBASE", GBL_CONFIGBASE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAGAZ", GBL_MAGAZ)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAGAZ_SPEDIZIONE", GBL_MAGAZ_SPEDIZIONE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LOTTI_PREFISSO", GBL_LOTTI_PREFISSO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_VARIANTE_GREZZO", GBL_VARIANTE_GREZZO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_VARIANTE_CTRL_QUALITA", GBL_VARIANTE_CTRL_QUALITA)

        ' The key is the shorter "GBL_TIPOFATTURA" although the variable carries the _FATTURA
        ' suffix. Renaming the key to match would stop finding values stored under the current
        ' name.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOFATTURA", GBL_TIPOFATTURA_FATTURA)
        ' After the entry whose key drops a suffix, this key matches its variable name again, so
        ' both spellings exist side by side in this stretch.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOFATTURA_FATTURAPROFORMA", GBL_TIPOFATTURA_FATTURAPROFORMA)
        ' The key is "GBL_TIPONOTACREDITO" while the variable sits in the GBL_TIPOFATTURA_ family.
        ' Keep the key as written so existing stored values still match.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPONOTACREDITO", GBL_TIPOFATTURA_NOTACREDITO)
        ' Key and variable names agree here again, unlike the GBL_TIPONOTACREDITO entry just
        ' above.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOFATTURA_RICEVUTAFISCALE", GBL_TIPOFATTURA_RICEVUTAFISCALE)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOFATTURA_RICEVUTAFISCALE_SEGUEFATTURA", GBL_TIPOFATTURA_RICEVUTAFISCALE_SEGUEFATTURA)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOFATTURA_FATTURAFISCALE", GBL_TIPOFATTURA_FATTURAFISCALE)
        ' GBL_PRIMACAUSCONTFATTCLI and GBL_ULTIMACAUSCONTFATTCLI are two keys moved separately.
        ' This method does not compare them.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_PRIMACAUSCONTFATTCLI", GBL_PRIMACAUSCONTFATTCLI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ULTIMACAUSCONTFATTCLI", GBL_ULTIMACAUSCONTFATTCLI)

        ' Three more GBL_TIPOFATTURA_ entries whose keys match their variable names.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOFATTURA_AUTOFATTURAESTERO", GBL_TIPOFATTURA_AUTOFATTURAESTERO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOFATTURA_PREFISSOAUTOFATTURA", GBL_TIPOFATTURA_PREFISSOAUTOFATTURA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOFATTURA_DDTFORN", GBL_TIPOFATTURA_DDTFORN)

        ' Two lone entries, each between blank lines.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_OPZIONEEFFETTI", GBL_OPZIONEEFFETTI)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_BLOCCO_MOVCONT_STAMPATI", GBL_BLOCCO_MOVCONT_STAMPATI)

        ' Two GBL_CONTAB_ULTDATA_ keys, each moved on its own, with no check between them.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTAB_ULTDATA_REGIVA", GBL_CONTAB_ULTDATA_REGIVA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CONTAB_ULTDATA_GIORNALE", GBL_CONTAB_ULTDATA_GIORNALE)

        ' Three GBL_CAUSCONT_ keys. More keys with the same prefix appear further down, all in the
        ' same group.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_NSFATT", GBL_CAUSCONT_NSFATT)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_NSACCREDITO", GBL_CAUSCONT_NSACCREDITO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_CORRISPETTIVI", GBL_CAUSCONT_CORRISPETTIVI)

        ' The FOR pair mirrors the CLI pair above: two keys moved separately and not compared
        ' here.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_PRIMACAUSCONTFATTFOR", GBL_PRIMACAUSCONTFATTFOR)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ULTIMACAUSCONTFATTFOR", GBL_ULTIMACAUSCONTFATTFOR)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_AMMORTAMENTO", GBL_CAUSCONT_AMMORTAMENTO)

        ' Seven GBL_TIPOORDINE_ keys. The entry ending in _PERRICERCA extends
        ' GBL_TIPOORDINE_ORDINE and is a separate key.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOORDINE_ORDINE", GBL_TIPOORDINE_ORDINE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOORDINE_ORDINE_PERRICERCA", GBL_TIPOORDINE_ORDINE_PERRICERCA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOORDINE_ORDFOR", GBL_TIPOORDINE_ORDFOR)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOORDINE_PREVENTIVOCLIENTI", GBL_TIPOORDINE_PREVENTIVOCLIENTI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOORDINE_PREVENTIVOFORNITORI", GBL_TIPOORDINE_PREVENTIVOFORNITORI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOORDINE_PROPOSTAORDINEVENDITA", GBL_TIPOORDINE_PROPOSTAORDINEVENDITA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPOORDINE_PROPOSTAORDINEACQUISTO", GBL_TIPOORDINE_PROPOSTAORDINEACQUISTO)

        ' Five GBL_STATOORDINE_ keys, each its own entry.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_STATOORDINE_AUTOMATICO", GBL_STATOORDINE_AUTOMATICO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_STATOORDINE_INLAVORAZIONE", GBL_STATOORDINE_INLAVORAZIONE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_STATOORDINE_PRONTO", GBL_STATOORDINE_PRONTO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_STATOORDINE_EVASO", GBL_STATOORDINE_EVASO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_STATOORDINE_SOSPESO", GBL_STATOORDINE_SOSPESO)

        ' The longest run of list keys starts here. GBL_LISTE_TIPOLOGIAANAG comes after two keys
        ' that extend it, and their order makes no difference inside this method.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_TIPOLOGIAANAG_AGENTE", GBL_LISTE_TIPOLOGIAANAG_AGENTE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_TIPOLOGIAANAG_VETTORE", GBL_LISTE_TIPOLOGIAANAG_VETTORE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_TIPOLOGIAANAG", GBL_LISTE_TIPOLOGIAANAG)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_ZONA", GBL_LISTE_ZONA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_TIPOLOGIACONTO", GBL_LISTE_TIPOLOGIACONTO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_TIPOARTICOLO", GBL_LISTE_TIPOARTICOLO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_FAMIGLIA", GBL_LISTE_FAMIGLIA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_CATEG", GBL_LISTE_CATEG)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_UNITAMISURA", GBL_LISTE_UNITAMISURA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_PORTO", GBL_LISTE_PORTO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_RESA", GBL_LISTE_RESA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_STATOORDINE", GBL_LISTE_STATOORDINE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_STATOTRASPORTOMERCE", GBL_LISTE_STATOTRASPORTOMERCE)
        ' Five GBL_LISTE_HRM_ keys follow on from the entries above without a gap.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_HRM_RUOLO", GBL_LISTE_HRM_RUOLO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_HRM_COMPETENZE", GBL_LISTE_HRM_COMPETENZE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_HRM_DIPLOMA", GBL_LISTE_HRM_DIPLOMA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_HRM_LAUREA", GBL_LISTE_HRM_LAUREA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_HRM_VALLING", GBL_LISTE_HRM_VALLING)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_MARCHEAUTO", GBL_LISTE_MARCHEAUTO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_INTERVENTIAUTOMEZZI", GBL_LISTE_INTERVENTIAUTOMEZZI)

        ' Two GBL_LISTE_CRM_ keys, then two GBL_LISTE_TC_ keys after a blank line.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_CRM_CANALECONTATTO", GBL_LISTE_CRM_CANALECONTATTO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_CRM_TIPORIPARAZIONE", GBL_LISTE_CRM_TIPORIPARAZIONE)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_TC_STAGIONE", GBL_LISTE_TC_STAGIONE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_LISTE_TC_LINEA", GBL_LISTE_TC_LINEA)

        ' The GBL_CAUSALI_ keys form three runs of three. Blank lines split them, but all stay in
        ' the second group.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSALI_VENDITA", GBL_CAUSALI_VENDITA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSALI_VISIONE", GBL_CAUSALI_VISIONE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSALI_LAVORAZIONE", GBL_CAUSALI_LAVORAZIONE)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSALI_ACQUISTO", GBL_CAUSALI_ACQUISTO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSALI_PRESTAZIONI", GBL_CAUSALI_PRESTAZIONI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSALI_RESOCLIENTE", GBL_CAUSALI_RESOCLIENTE)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSALI_APERTURA", GBL_CAUSALI_APERTURA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSALI_CHIUSURA", GBL_CAUSALI_CHIUSURA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSALI_DIFFERENZA_INVENTARIALE", GBL_CAUSALI_DIFFERENZA_INVENTARIALE)

        ' Six entries with no shared stem, handled one after another.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TIPODDT_PRESTAZIONI", GBL_TIPODDT_PRESTAZIONI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_IMPORTRIGHEORDINE_ACCORPA", GBL_IMPORTRIGHEORDINE_ACCORPA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ORDCLI_STAMPA_ALLEGATO_IMMAGINI", GBL_ORDCLI_STAMPA_ALLEGATO_IMMAGINI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ORDFOR_STAMPA_ALLEGATO_IMMAGINI", GBL_ORDFOR_STAMPA_ALLEGATO_IMMAGINI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_DDT_STAMPA_RIGARIFORDINE", GBL_DDT_STAMPA_RIGARIFORDINE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_DDT_STAMPA_SALDOORDINE", GBL_DDT_STAMPA_SALDOORDINE)

        ' Lone entries separated by blank lines.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_EFATT_INSERT_ALLEGATO_PDF", GBL_EFATT_INSERT_ALLEGATO_PDF)


        SetProjectVarList_OnDB_Element(TIPO, "GBL_FATT_INSERTBOLLO", GBL_FATT_INSERTBOLLO)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_FATTURE_STAMPA_RIGARIFDDT", GBL_FATTURE_STAMPA_RIGARIFDDT)

        ' Eight more GBL_CAUSCONT_ keys, distinct from those higher in the list.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_VSFATT", GBL_CAUSCONT_VSFATT)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_VSACCREDITO", GBL_CAUSCONT_VSACCREDITO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_BOLLADOGANALE", GBL_CAUSCONT_BOLLADOGANALE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_AUTOFATTURAFOR", GBL_CAUSCONT_AUTOFATTURAFOR)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_RATEI_ATTIVI", GBL_CAUSCONT_RATEI_ATTIVI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_RATEI_PASSIVI", GBL_CAUSCONT_RATEI_PASSIVI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_APERTURA", GBL_CAUSCONT_APERTURA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_CHIUSURA", GBL_CAUSCONT_CHIUSURA)

        ' Three GBL_STAMPA_CONDIZIONI_GENERALI_ keys differ only in their final word, which keeps
        ' them apart as keys.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_STAMPA_CONDIZIONI_GENERALI_ORDINI", GBL_STAMPA_CONDIZIONI_GENERALI_ORDINI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_STAMPA_CONDIZIONI_GENERALI_DDT", GBL_STAMPA_CONDIZIONI_GENERALI_DDT)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_STAMPA_CONDIZIONI_GENERALI_FATTURA", GBL_STAMPA_CONDIZIONI_GENERALI_FATTURA)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_STAMPA_NOTEESTRATTOCONTO", GBL_STAMPA_NOTEESTRATTOCONTO)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_RIBA", GBL_CAUSCONT_RIBA)
        ' The key is the abbreviated "GBL_CAUSCONT_INSOL" while the variable is
        ' GBL_CAUSCONT_INSOLUTO. The stored name must stay as written.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_INSOL", GBL_CAUSCONT_INSOLUTO)
        ' After the abbreviated INSOL key, these two keys match their variable names again.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_PAGAMENTO", GBL_CAUSCONT_PAGAMENTO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSCONT_INCASSO", GBL_CAUSCONT_INCASSO)


        ' Two GBL_TAGLIECOLORI_MAX keys sit here, far from the other GBL_TAGLIECOLORI entries. In
        ' this method only the reset and the decimal entries make position matter, so the distance
        ' changes nothing.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TAGLIECOLORI_MAXTAGLIE", GBL_TAGLIECOLORI_MAXTAGLIE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TAGLIECOLORI_MAXCOLORI", GBL_TAGLIECOLORI_MAXCOLORI)

        ' Three more GBL_TAGLIECOLORI_STAMPASU keys, the last entries before the quantity
        ' decimals.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TAGLIECOLORI_STAMPASUORDINI", GBL_TAGLIECOLORI_STAMPASUORDINI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TAGLIECOLORI_STAMPASUDDT", GBL_TAGLIECOLORI_STAMPASUDDT)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_TAGLIECOLORI_STAMPASUFATTURE", GBL_TAGLIECOLORI_STAMPASUFATTURE)

        ' This element has to come before the block below, which reads the quantity decimals back
        ' through the getter to build the quantity formats.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_DECIMALI_QTA", GBL_DECIMALI_QTA)

        ' The quantity formats are rebuilt only in TO_INI mode. In the other mode
        ' GBL_FORMAT_SINGLE and GBL_FORMAT_SINGLE_S keep whatever they held before this call.
        If TIPO = GlobalIOMode.TO_INI Then
            ' With zero decimals the pattern is the single digit "0", so quantities are shown as
            ' whole numbers with no decimal separator.
            If GetGBL_DECIMALI_QTA() = 0 Then
                ' In both branches the variable is assigned rather than appended to before any
                ' zeros are added, so no part of an earlier pattern survives into the new one.
                GBL_FORMAT_SINGLE = "0"
            Else
                ' A custom pattern with one "0" after the point per decimal. With 3 decimals the
                ' result is "0.000", so 2.5 is shown as 2.500 with the culture's decimal separator
                ' and no thousands grouping. A count below 1 runs the loop zero times and leaves
                ' "0." as the pattern.
                GBL_FORMAT_SINGLE = "0."
                ' VB reads the upper bound of a For loop once, when the loop starts, so the getter
                ' runs once here however many zeros are appended. It is read again for the grouped
                ' string below.
                For i As Integer = 1 To GetGBL_DECIMALI_QTA()
                    ' Each pass appends one zero. With 2 decimals the string goes from "0." to
                    ' "0.0" and then to "0.00".
                    GBL_FORMAT_SINGLE &= "0"
                Next
            End If
            ' A composite format string using the standard "n" specifier, which adds group
            ' separators that GBL_FORMAT_SINGLE lacks. With 3 decimals it is "{0:n3}", so 1234.5
            ' under an Italian culture is shown as 1.234,500 while GBL_FORMAT_SINGLE gives
            ' 1234,500. The two strings must be built from the same decimal count, so change both
            ' branches together.
            GBL_FORMAT_SINGLE_S = "{0:n" & GetGBL_DECIMALI_QTA() & "}"
        End If

        ' Must come before the price block below, which reads the price decimals back through the
        ' getter.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_DECIMALI_PREZZI", GBL_DECIMALI_PREZZI)

        ' Same rule as the quantity block: price formats are rebuilt only in TO_INI mode and
        ' otherwise keep their previous values.
        If TIPO = GlobalIOMode.TO_INI Then
            ' Zero price decimals gives the plain "0" pattern, so prices are rounded to whole
            ' units when this format is applied.
            If GetGBL_DECIMALI_PREZZI() = 0 Then
                ' Assigned outright, so any previous price pattern is replaced whatever it held.
                GBL_FORMAT_DOUBLE = "0"
            Else
                ' One "0" after the point per decimal. With 2 decimals GBL_FORMAT_DOUBLE is
                ' "0.00", so 10 is shown as 10.00 with the culture's separator. The quantity and
                ' price patterns are built independently, so their decimal counts may differ.
                GBL_FORMAT_DOUBLE = "0."
                ' With 4 price decimals the loop runs for i from 1 to 4 and leaves "0.0000" in
                ' GBL_FORMAT_DOUBLE.
                For i As Integer = 1 To GetGBL_DECIMALI_PREZZI()
                    ' One zero per pass, the same step as in the quantity loop.
                    GBL_FORMAT_DOUBLE &= "0"
                Next
            End If
            ' Grouped counterpart of GBL_FORMAT_DOUBLE. With 2 decimals it is "{0:n2}", so 1234.5
            ' under an Italian culture is shown as 1.234,50. Keep it built from the same count as
            ' the pattern above.
            GBL_FORMAT_DOUBLE_S = "{0:n" & GetGBL_DECIMALI_PREZZI() & "}"
        End If


        ' Everything from here on runs after both format blocks, and no later line in this method
        ' touches the format strings built above.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_PAGAM_RIMDIR", GBL_PAGAM_RIMDIR)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_PAGAM_COMECONVENUTO", GBL_PAGAM_COMECONVENUTO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_PAGAM_PAGATO", GBL_PAGAM_PAGATO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_PAGAM_ACOMPENSAZIONE", GBL_PAGAM_ACOMPENSAZIONE)

        ' Five keys run here with no shared stem beyond GBL_.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_GGLAV", GBL_GGLAV)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ORELAV", GBL_ORELAV)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MAXORESETT", GBL_MAXORESETT)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_MINTOLLENT", GBL_MINTOLLENT)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_GGFERIE", GBL_GGFERIE)

        ' Nine GBL_ASS_ keys. The digits in ASPETTATIVA100 and ASPETTATIVA30 are part of the key
        ' text and are not read as numbers here.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ASS_FERIE", GBL_ASS_FERIE)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ASS_PERMESSI", GBL_ASS_PERMESSI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ASS_SCIOPERI", GBL_ASS_SCIOPERI)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ASS_MALATTIA", GBL_ASS_MALATTIA)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ASS_MALATTIAPROF", GBL_ASS_MALATTIAPROF)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ASS_INFORTUNIO", GBL_ASS_INFORTUNIO)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ASS_ASPETTATIVA100", GBL_ASS_ASPETTATIVA100)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ASS_ASPETTATIVA30", GBL_ASS_ASPETTATIVA30)
        SetProjectVarList_OnDB_Element(TIPO, "GBL_ASS_RECUPFERIE_AP", GBL_ASS_RECUPFERIE_AP)

        SetProjectVarList_OnDB_Element(TIPO, "GBL_CAUSALEREPER", GBL_CAUSALEREPER)

        ' Same key and variable as the GBL_DATAULTACQ entry higher up. This later call runs after
        ' that one in each direction.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_DATAULTACQ", GBL_DATAULTACQ)

        ' The last three entries. The two GEA_APPL_WEB_ keys close the list with the flag still
        ' False.
        SetProjectVarList_OnDB_Element(TIPO, "GBL_IMPEXP_MAGAZ_VERTICALE", GBL_IMPEXP_MAGAZ_VERTICALE)
        SetProjectVarList_OnDB_Element(TIPO, "GEA_APPL_WEB_USERNAME", GEA_APPL_WEB_USERNAME)
        SetProjectVarList_OnDB_Element(TIPO, "GEA_APPL_WEB_DATABASE", GEA_APPL_WEB_DATABASE)

    End Sub
#End Region

#End Region

End Module
