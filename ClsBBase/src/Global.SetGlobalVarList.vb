' Walks the application's global settings, calling IO.XMLConfSet_Element once per setting with the
' GlobalIOMode value TIPO, a key string and the variable paired with that key. Each call returns
' an integer that is added to one running counter, so the counter ends as the sum of what every
' call reported. No call is skipped because an earlier one reported a problem: the whole list
' always runs top to bottom. Only after the last setting is the total checked, and a non-zero
' total is reported once through ErroreGestito as a single configuration error carrying the count,
' rather than one error per key.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.FileIO
Imports System.Web

''' <summary>
''' The brackets are required because Global is a reserved keyword in Visual Basic, so the module
''' name must be escaped to be used as an identifier.
''' </summary>
Public Module [Global]
    ''' <summary>
    ''' Carica le variabili globali da config/file
    ''' </summary>
    Public Sub SetGlobalVarList(ByVal TIPO As GlobalIOMode)
        ' Visual Basic initialises an Integer local to zero, so ReadErr starts at 0 and becomes
        ' the sum of every call's return value; for example, three calls returning 1 and all
        ' others returning 0 leave it at 3.
        Dim ReadErr As Integer
        'db
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "DBNAME", APPLICATION_DBNAME)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "DBCONNSTRING", APPLICATION_DBCONNSTRING)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "DBSECURKEY", APPLICATION_DB_SECURKEY)

        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "DB_USECMD_EXPERIM", DB_USECMD_EXPERIM)

        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "DB_USETRANSACTION", DB_USETRANSACTION)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBLUSER_NEWSLETTER", GBLUSER_NEWSLETTER)

        'application section
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_STARTPAGE", APPLICATION_STARTPAGE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_TRANSLATE", APPLICATION_TRANSLATE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_LOAD_CONTROLS_COLOR", APPLICATION_LOAD_CONTROLS_COLOR)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_PRINTPREVIEW", APPLICATION_PRINTPREVIEW)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_FORMPERMIT_ENABLED", APPLICATION_FORMPERMIT_ENABLED)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_CODIDENT", APPLICATION_CODIDENT)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_OPTIONAL_MODULE", APPLICATION_OPTIONAL_MODULE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_OPTIONAL_FUNCTION", APPLICATION_OPTIONAL_FUNCTION)

        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_COUNTER_USEDTIME", APPLICATION_COUNTER_USEDTIME)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_TRACEERROR_GNDBSERVICE", APPLICATION_TRACEERROR_GNDBSERVICE)


        ' The fax and SMS lines are grouped by prefix only for readability; because the results
        ' are simply added, moving a line elsewhere does not change the final count.
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_FAX_FOLDER", APPLICATION_FAX_FOLDER)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_FAX_PRODUCT", APPLICATION_FAX_PRODUCT)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_FAX_CERTIFICATO_SICUREZZA", APPLICATION_FAX_CERTIFICATO_SICUREZZA)

        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_SMS_PRODUCT", APPLICATION_SMS_PRODUCT)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_SMS_URL", APPLICATION_SMS_URL)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_SMS_USERID", APPLICATION_SMS_USERID)
        ' Credential settings such as this one and COMPANY_EMAIL_PASSWORD go through exactly the
        ' same call as every other setting; nothing in this routine handles them differently.
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_SMS_PASSWORD", APPLICATION_SMS_PASSWORD)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_SMS_DEFAULT_QUALITY", APPLICATION_SMS_DEFAULT_QUALITY)
        '************************************************************************************
        'ABILITA LOG CONNESISONI E EVENTI
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_LOG_ENABLED", APPLICATION_LOG_ENABLED)
        '************************************************************************************
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_LINKTABLE_BTNMANAGER_ENABLED", APPLICATION_LINKTABLE_BTNMANAGER_ENABLED)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_CONFERMA_ESC", APPLICATION_CONFERMA_ESC)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_INSVELOCERIGHE_DISABLE", APPLICATION_INSVELOCERIGHE_DISABLE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_COLLECTION_MANAGER_DISABLE", APPLICATION_COLLECTION_MANAGER_DISABLE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO", APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO)
        'COMPANY
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_NAME", COMPANY_NAME)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_ADDRESS", COMPANY_ADDRESS)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_CAP", COMPANY_CAP)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_CITY", COMPANY_CITY)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_PROV", COMPANY_PROV)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_NAZ", COMPANY_NAZ)

        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_EMAIL", COMPANY_EMAIL)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_EMAIL_WEBMASTER", COMPANY_EMAIL_WEBMASTER)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_SMTP", COMPANY_SMTP)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_POP3", COMPANY_POP3)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_SMTPPORT", COMPANY_SMTPPORT)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_POP3PORT", COMPANY_POP3PORT)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_EMAIL_SECURITY_PROTOCOL", COMPANY_EMAIL_SECURITY_PROTOCOL)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_EMAIL_USACONNSSL_PEC", COMPANY_EMAIL_USACONNSSL_PEC)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_EMAIL_USA_SYSTEM_WEB_MAIL", COMPANY_EMAIL_USA_SYSTEM_WEB_MAIL)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_EMAIL_RICEVUTARITORNO", COMPANY_EMAIL_RICEVUTARITORNO)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_EMAIL_USERNAME", COMPANY_EMAIL_USERNAME)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_EMAIL_PASSWORD", COMPANY_EMAIL_PASSWORD)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_SITE", COMPANY_SITE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_PIVA", COMPANY_PIVA)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_CFISC", COMPANY_CFISC)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_ALTRIDATIFISC", COMPANY_ALTRIDATIFISC)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_SETTORE", COMPANY_SETTORE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_CODICEATECO2007", COMPANY_CODICEATECO2007)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_CODICEJOLLY", COMPANY_CODICEJOLLY)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_FPA_REGIMEFISCALE", COMPANY_FPA_REGIMEFISCALE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_REA_UFFICIO", COMPANY_REA_UFFICIO)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_REA_UFFICIO_PROV", COMPANY_REA_UFFICIO_PROV)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_REA_NUMERO", COMPANY_REA_NUMERO)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_REA_CAPITALE_SOCIALE", COMPANY_REA_CAPITALE_SOCIALE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_REA_SOCIO_UNICO", COMPANY_REA_SOCIO_UNICO)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_INLIQUIDAZIONE", COMPANY_INLIQUIDAZIONE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_ALTREINFO", COMPANY_ALTREINFO)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_TEL", COMPANY_TEL)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_FAX", COMPANY_FAX)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_SKYPE", COMPANY_SKYPE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_LOGO", COMPANY_LOGO)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_LICENZA_ID", COMPANY_LICENZA_ID)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_DITTASERVIZI", COMPANY_DITTASERVIZI)

        ' These settings share the COMPANY_DITTAIND prefix and are handled one line each, like the
        ' rest; nothing links them to COMPANY_DITTAIND above except the naming.
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_DITTAIND", COMPANY_DITTAIND)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_DITTAIND_COGNOME", COMPANY_DITTAIND_COGNOME)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_DITTAIND_NOME", COMPANY_DITTAIND_NOME)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_DITTAIND_SESSO", COMPANY_DITTAIND_SESSO)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_DITTAIND_DATANASC", COMPANY_DITTAIND_DATANASC)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_DITTAIND_COMUNENASC", COMPANY_DITTAIND_COMUNENASC)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "COMPANY_DITTAIND_PROVINCIANASC", COMPANY_DITTAIND_PROVINCIANASC)


        ' Label layout settings (size, items per row and column, first position, margins) follow;
        ' their numeric meaning is interpreted by whatever code reads these variables, not here.
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_MSG_TOOLTIP_SHOW", GBL_MSG_TOOLTIP_SHOW)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_LABEL_HEIGHT", GBL_LABEL_HEIGHT)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_LABEL_WIDTH", GBL_LABEL_WIDTH)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_LABEL_PERROW", GBL_LABEL_PERROW)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_LABEL_PERCOLUMN", GBL_LABEL_PERCOLUMN)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_LABEL_FIRST", GBL_LABEL_FIRST)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_LABEL_MARGINTOP", GBL_LABEL_MARGINTOP)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_LABEL_MARGINLEFT", GBL_LABEL_MARGINLEFT)

        'BARCODE
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_BARCODE_LARGHEZZABARRE", GBL_BARCODE_LARGHEZZABARRE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_BARCODE_ALTEZZABARRE", GBL_BARCODE_ALTEZZABARRE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_BARCODE_ETICMAGADEFAULT", GBL_BARCODE_ETICMAGADEFAULT)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_BARCODE_ETICPACCHIDEFAULT", GBL_BARCODE_ETICPACCHIDEFAULT)


        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_STAMPADOC_TOTALI_SOLO_SU_ULTIMA_PAGINA", GBL_STAMPADOC_TOTALI_SOLO_SU_ULTIMA_PAGINA)

        'global printing/xcrstampa/global format printing
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_X_INCR_STAMPA_RF", GBL_X_INCR_STAMPA_RF)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_Y_INCR_STAMPA_RF", GBL_Y_INCR_STAMPA_RF)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_FORMAT_SINGLE", GBL_FORMAT_SINGLE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_FORMAT_DOUBLE", GBL_FORMAT_DOUBLE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_LISTVIEW_BTNCONFIG_HIDE", GBL_LISTVIEW_BTNCONFIG_HIDE)
        '******************************************************************************************
        'WPF GENERAL PARAMETER
        '******************************************************************************************
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_WPF_SHADOW_ENABLED", GBL_WPF_SHADOW_ENABLED)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_WPF_MAXIMIZED_WINDOWS", GBL_WPF_MAXIMIZED_WINDOWS)

        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_GGPATRONO", GBL_GGPATRONO)

        '###########################################
        'GESTIONE STAMPANTI
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_NOME_STAMPANTE_PRINCIPALE", GBL_NOME_STAMPANTE_PRINCIPALE)

        ' The serial port settings are handled as four independent calls, so a failure on one does
        ' not stop the others from being processed.
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_SERIAL_PORTNAME", GBL_SERIAL_PORTNAME)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_SERIAL_BAUDRATE", GBL_SERIAL_BAUDRATE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_SERIAL_DATABITS", GBL_SERIAL_DATABITS)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_SERIAL_TENTATIVI", GBL_SERIAL_TENTATIVI)


        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_WPF_MSGBOX_OLDSTYLE", GBL_WPF_MSGBOX_OLDSTYLE)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_WPF_LANCIAFORM_NOTAB", GBL_WPF_LANCIAFORM_NOTAB)

        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_WINDOW_BACKGROUND_COLOR", GBL_WINDOW_BACKGROUND_COLOR)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_WINDOW_FOREGROUND_COLOR", GBL_WINDOW_FOREGROUND_COLOR)

        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_FONT_BOLD", GBL_FONT_BOLD)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_FONT_BOLD_STAMPA", GBL_FONT_BOLD_STAMPA)


        'forma/pannello/testi/controlli (default)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_COLOR_FORMB", GBL_COLOR_FORMB)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_COLOR_PANELB", GBL_COLOR_PANELB)

        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_FONTNAME_TEXT", GBL_FONTNAME_TEXT)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_COLOR_TEXTB", GBL_COLOR_TEXTB)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_COLOR_TEXTF", GBL_COLOR_TEXTF)

        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_FONTNAME_LABEL", GBL_FONTNAME_LABEL)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_COLOR_LABELB", GBL_COLOR_LABELB)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_COLOR_LABELF", GBL_COLOR_LABELF)

        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_FONTNAME_HYPERLINK", GBL_FONTNAME_HYPERLINK)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_COLOR_HYPERLINKB", GBL_COLOR_HYPERLINKB)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_COLOR_HYPERLINKF", GBL_COLOR_HYPERLINKF)

        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_FONTNAME_BUTTON", GBL_FONTNAME_BUTTON)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_COLOR_BUTTONB", GBL_COLOR_BUTTONB)
        ReadErr = ReadErr + IO.XMLConfSet_Element(TIPO, "GBL_COLOR_BUTTONF", GBL_COLOR_BUTTONF)


        ' The total is checked only after every call has run. Zero means nothing is reported. Any
        ' positive sum triggers exactly one report. Because the values are added, a call returning
        ' a negative number would cancel out part of another call's positive result.
        If ReadErr > 0 Then
            ' The count is placed in the message text, so three failing calls give "Non sono state
            ' caricate 3 variabili.". ErrInt.NoConfSetting tags the report as a configuration
            ' problem. The routine neither stops nor undoes anything: it makes this single report
            ' and then returns normally.
            ErroreGestito(Nothing, "Configuration Setting", ErrInt.NoConfSetting, "Non sono state caricate " & ReadErr & " variabili.", Nothing)

        End If
    End Sub

End Module
