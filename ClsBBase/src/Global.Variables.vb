' Keeps process-wide settings as public module fields: user, database flags, application paths,
' company and vendor data, print, label and barcode layout, colors and serial defaults, each
' starting from its initializer. Most Get... accessors pass a field and a key to GetGBL. In a web
' project or web service, GetGBL returns the current HTTP session's value for that key, converted
' to the field's type. Elsewhere it returns the field unchanged. So a web session can override a
' shared default, while desktop and job runs read the fields themselves. The
' APPLICATION_ISWEBPROJECT and APPLICATION_ISWEBSERVICE flags decide which path is taken, so a web
' host has to set them before the accessors matter. A few helpers (URL probe, month difference,
' right alignment, label captions) sit alongside.
Imports System.Drawing
Imports System.Web

Partial Public Module [Global]

    '---------------------------------------------------------------------------------
    Public GBLPERS_CULTURE As String = System.Globalization.CultureInfo.CurrentCulture.ToString ' Culture in uso al PC
    '---------------------------------------------------------------------------------
    Public GBLUSER_NAME As String = ""
    Public GBLUSER_DESCRIPTION As String = ""
    Public GBLUSER_SIGLAOPERATORE As String = ""
    ''' <summary>
    ''' The web accessor GetGBLUSER_ADMIN reads the session key "USER_ADMIN", not the field name, so
    ''' code that stores a per-session override must use that key.
    ''' </summary>
    Public GBLUSER_ADMIN As Boolean = True
    ''' <summary>
    ''' GetGBLUSER_PROFILE likewise reads the session key "USER_PROFILE" rather than the field name.
    ''' </summary>
    Public GBLUSER_PROFILE As String = ""
    ''' <summary>
    ''' Starts as Nothing rather than an empty Collection, so readers must handle Nothing until
    ''' something assigns it.
    ''' </summary>
    Public GBLUSER_FORMPERMIT As Collection = Nothing
    Public GBLUSER_NEWSLETTER As Boolean = True
    '---------------------------------------------------------------------------------
    Public DB_USECMD_EXPERIM As Boolean = True ' QUERY parametriche
    ''' <summary>
    ''' The accessors GetDB_USECMD_EXPERIM and GetDB_USETRANSACTION use session keys identical to
    ''' these field names and cast the result with CType to Boolean.
    ''' </summary>
    Public DB_USETRANSACTION As Boolean = False ' QUERY parametriche
    '---------------------------------------------------------------------------------
    Public HAVE_INIZIALIZE_Start As Boolean = False
    Public HAVE_INIZIALIZE_Finish As Boolean = False
    '---------------------------------------------------------------------------------
    ' APPLICATION
    Public APPLICATION_DATE As String = CStr(Conv(Now.Date, VariantType.String, ""))
    ''' <summary>
    ''' Stay 0 until something assigns them; anything that divides by or scales to these values
    ''' needs them set first.
    ''' </summary>
    Public APPLICATION_SCREEN_HEIGHT As Integer = 0
    Public APPLICATION_SCREEN_WIDTH As Integer = 0
    Public APPLICATION_ISPDA As Boolean = False
    Public APPLICATION_ISEXTERNALUSER As Boolean = False
    ''' <summary>
    ''' The three external-user codes default to empty. Their accessors return the session value
    ''' when running as a web project or service, so each web user can carry different codes while
    ''' sharing one process.
    ''' </summary>
    Public APPLICATION_ISEXTERNALUSER_CUSTOMER_CODE As String = ""
    Public APPLICATION_ISEXTERNALUSER_SELLER_CODE As String = ""
    Public APPLICATION_ISEXTERNALUSER_EMPLOYEE_CODE As String = ""
    ' DOPO CREAZIONE MODIFICARE ANCHE IN : GNDBSERVICE FUNZIONE SUO GetDataPrjData
    Public APPLICATION_LOADING As Boolean = False
    ''' <summary>
    ''' GetAPPLICATION_PATH and GetAPPLICATION_DBPATH can replace these per web session; reading the
    ''' fields directly skips that override.
    ''' </summary>
    Public APPLICATION_PATH As String = ""
    Public APPLICATION_NAME As String = ""
    Public APPLICATION_NAME_VERSION As String = ""
    Public APPLICATION_VERSION As String = ""
    Public APPLICATION_VERSION_INT_REVISION As String = ""
    ''' <summary>
    ''' IsWebService returns this flag, and GetGBL checks it together with APPLICATION_ISWEBPROJECT
    ''' on every accessor call. With both False, every GetGBL-based accessor returns the module
    ''' field unchanged.
    ''' </summary>
    Public APPLICATION_ISWEBSERVICE As Boolean = False
    Public APPLICATION_ISWEBPROJECT As Boolean = False
    ''' <summary>
    ''' Only IsJobProject reads this here. GetGBL does not consult it, so a job run gets the module
    ''' fields, not session values.
    ''' </summary>
    Public APPLICATION_ISJOB As Boolean = False
    Public APPLICATION_CONFIG As String = ""
    Public APPLICATION_HELP As String = ""
    Public APPLICATION_ICONA As String = ""
    Public APPLICATION_IMMAGINE As String = ""
    Public APPLICATION_STARTPAGE As String = ""
    Public APPLICATION_USE_DATABASE As Boolean = True
    Public APPLICATION_DBNAME As String = ""
    Public APPLICATION_DBPATH As String = ""
    ''' <summary>
    ''' IsCloudConnection looks only at the first three characters of this string. A value starting
    ''' with "WS;" counts as a cloud connection; the empty default gives False.
    ''' </summary>
    Public APPLICATION_DBCONNSTRING As String = ""
    Public APPLICATION_DB_SECURKEY As String = ""
    Public APPLICATION_IMAGEPATH As String = ""

    Public APPLICATION_NULLONDB As Boolean = False
    Public APPLICATION_TRACEERROR_GNDBSERVICE As Boolean = False
    Public APPLICATION_GETTIMEMODE As String = ""
    '---------------------------------------------------------------------------------
    Public APPLICATION_TRANSLATE As Boolean = False
    Public APPLICATION_TRANSLATE_DORRALOR_FILE As String = ""
    ''' <summary>
    ''' Created at module load, so it is a usable Collection from the start rather than Nothing.
    ''' </summary>
    Public cAPPLICATION_TRANSLATE As New Collection ' Collection x Translate controls (Form & Class)
    '---------------------------------------------------------------------------------
    Public APPLICATION_LOAD_CONTROLS_COLOR As Boolean = True
    '---------------------------------------------------------------------------------
    Public APPLICATION_PRINTPREVIEW As Boolean = True
    ''' <summary>
    ''' Typed As Object, so members used on it are resolved late, at run time.
    ''' </summary>
    Public APPLICATION_PRINTEROFFICE As Object = Nothing
    Public APPLICATION_PRINTEROFFICE_FILENAME As String = ""
    ''' <summary>
    ''' GetAPPLICATION_FORMPERMIT_ENABLED lets a web session override this False default under the
    ''' same key name.
    ''' </summary>
    Public APPLICATION_FORMPERMIT_ENABLED As Boolean = False
    '---------------------------------------------------------------------------------
    ' MODULI OPZIONALI
    Public APPLICATION_OPTIONAL_MODULE As String = ""
    '---------------------------------------------------------------------------------
    ' per NON usare Optional Function è meglio gestirlo via Form-Permit in modo da poterli partizionare x UTENTE
    Public APPLICATION_OPTIONAL_FUNCTION As String = ""
    ' USATO NELLA IF_APP NexNet o via WebService NotificationProcessor Azure WebJob.
    '---------------------------------------------------------------------------------
    ' CONGIUNTO tra ANAGRAFICA e APPLICAZIONE
    Public APPLICATION_CODIDENT As String = ""
    '---------------------------------------------------------------------------------
    ' FUNZIONI PREMIUN
    Public APPLICATION_FUNZIONI_PREMIUM As String = ""
    '---------------------------------------------------------------------------------
    ' CONTEGGIO USO e TEMPO
    Public APPLICATION_COUNTER_USEDTIME As Long = 0
    '---------------------------------------------------------------------------------
    ' APPLICATION INTEGRATSERVIZI
    Public APPLICATION_FAX_PRODUCT As String = ""
    Public APPLICATION_FAX_FOLDER As String = ""
    Public APPLICATION_FAX_CERTIFICATO_SICUREZZA As String = ""

    Public APPLICATION_SMS_PRODUCT As String = "" ' SMSCOUN
    Public APPLICATION_SMS_URL As String = ""
    Public APPLICATION_SMS_USERID As String = ""
    Public APPLICATION_SMS_PASSWORD As String = ""
    Public APPLICATION_SMS_DEFAULT_QUALITY As String = "a"
    '----------------------------------------
    Public APPLICATION_EMAIL_NOTSEND As Boolean = False
    '------------------------------------------------------------------
    Public APPLICATION_LOG_ENABLED As Boolean = False
    '------------------------------------------------------------------
    Public APPLICATION_INSVELOCERIGHE_DISABLE As Boolean = False
    '----------------------------------------------------------------------------
    Public APPLICATION_CONFERMA_ESC As Boolean = False
    '----------------------------------------------------------------------------
    Public APPLICATION_LINKTABLE_BTNMANAGER_ENABLED As Boolean = True
    '----------------------------------------------------------------------------
    Public APPLICATION_COLLECTION_MANAGER_DISABLE As Boolean = False
    Public APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO As Boolean = True
    '---------------------------------------------------------------------------------
    ' COMPANY
    Public COMPANY_NAME_AVVIO As String = "" ' Per ora è meglio lasciarlo vuoto .. perchè il valore lo uso x cambiare (alzare) di quota la LAYOUT
    ''' <summary>
    ''' Defaults to three underscores instead of an empty string, so a check for "" alone will not
    ''' treat the company name as unset.
    ''' </summary>
    Public COMPANY_NAME As String = "___"
    Public COMPANY_ADDRESS As String = ""
    ''' <summary>
    ''' Held as a String with "0" as its default, not as a number.
    ''' </summary>
    Public COMPANY_CAP As String = "0"
    Public COMPANY_CITY As String = ""
    Public COMPANY_PROV As String = ""
    Public COMPANY_NAZ As String = ""
    Public COMPANY_EMAIL As String = "" ' anche MITTENTE 
    Public COMPANY_EMAIL_WEBMASTER As String = ""
    Public COMPANY_SMTP As String = "" ' anche SERVER POSTA USCITA
    Public COMPANY_POP3 As String = "" ' anche SERVER POSTA ENTRATA
    ''' <summary>
    ''' Integer ports. GetCOMPANY_SMTPPORT and GetCOMPANY_POP3PORT hand a session value to Conv with
    ''' the field's Integer VariantType, then apply CInt.
    ''' </summary>
    Public COMPANY_SMTPPORT As Integer = 25
    Public COMPANY_POP3PORT As Integer = 110
    Public COMPANY_EMAIL_SECURITY_PROTOCOL As String = "" ' 0-No, {25}, 1-TLS, {587}, 2-PEC-SSL Protocol, {465}, 3-Legacy SSL, {995}
    ''' <summary>
    ''' GetCOMPANY_EMAIL_USACONNSSL_PEC returns this True default unless a web session supplies a
    ''' value under the same key.
    ''' </summary>
    Public COMPANY_EMAIL_USACONNSSL_PEC As Boolean = True ' valorizzato True x retro compatibilità
    Public COMPANY_EMAIL_USA_SYSTEM_WEB_MAIL As Boolean = False  ' usa la config in web.config <system.net> 
    Public COMPANY_EMAIL_RICEVUTARITORNO As Boolean = False ' invio con richiesta di ricevuta
    Public COMPANY_EMAIL_USERNAME As String = ""
    Public COMPANY_EMAIL_PASSWORD As String = ""
    Public COMPANY_SITE As String = ""
    Public COMPANY_PIVA As String = ""
    Public COMPANY_CFISC As String = ""
    Public COMPANY_ALTRIDATIFISC As String = ""
    Public COMPANY_SETTORE As String = ""
    Public COMPANY_CODICEATECO2007 As String = ""
    Public COMPANY_CODICEJOLLY As String = ""
    ''' <summary>
    ''' Non-empty default, unlike most company fields. GetCOMPANY_FPA_REGIMEFISCALE returns it
    ''' unless a session value exists.
    ''' </summary>
    Public COMPANY_FPA_REGIMEFISCALE As String = "RF01"
    ' CAMPI PER TESTO IN FONDO FATTURA - REA 
    '<PROVINCIA UFFICIO> <RISPETTIVO NUMERO DI ISCRIZIONE> - CAPITALE SOCIALE DELLA DITTA <IMPORTO CAPITALE SOCIALE &euro;.> - Socio Unico: <NON VUOTO SE SDITTA SOCIO UNICO>
    ' SDITTA IN LIQUIDAZIONE
    ' COMPANY_REA_UFFICIO + "/" + COMPANY_REA_UFFICIO_PROV + " " + COMPANY_REA_NUMERO + " - " + "CAPITALE SOCIALE DELLA DITTA " + COMPANY_REA_CAPITALE_SOCIALE + "€" + " - Socio Unico:" + SOCIO UNICO
    Public COMPANY_REA_UFFICIO As String = ""
    Public COMPANY_REA_UFFICIO_PROV As String = ""
    Public COMPANY_REA_NUMERO As String = ""
    ''' <summary>
    ''' Kept as text, so it can be concatenated as-is into the invoice footer template described
    ''' above.
    ''' </summary>
    Public COMPANY_REA_CAPITALE_SOCIALE As String = ""
    ''' <summary>
    ''' The sole-member and liquidation flags both have Boolean accessors that go through GetGBL
    ''' with keys matching their names.
    ''' </summary>
    Public COMPANY_REA_SOCIO_UNICO As Boolean = False
    Public COMPANY_INLIQUIDAZIONE As Boolean = False
    Public COMPANY_ALTREINFO As String = ""
    Public COMPANY_TEL As String = ""
    Public COMPANY_FAX As String = ""
    Public COMPANY_SKYPE As String = ""
    Public COMPANY_LOGO As String = ""
    Public COMPANY_LICENZA_ID As String = ""
    Public COMPANY_DITTASERVIZI As Boolean = False ' LA DITTA E' UNA SOC. SERVIZIO ... x IVA ALTRIMENTI
    Public COMPANY_DITTAIND As Boolean = False ' LA DITTA E' UNA DITTA INDIVIDUALE
    ''' <summary>
    ''' GetCOMPANY_DITTAIND_COGNOME and GetCOMPANY_DITTAIND_NOME expose these. The sex, birth date
    ''' and birthplace fields below have no accessor here and are read directly.
    ''' </summary>
    Public COMPANY_DITTAIND_COGNOME As String = ""
    Public COMPANY_DITTAIND_NOME As String = ""
    Public COMPANY_DITTAIND_SESSO As String = "" ' non salvata su anagrafica
    Public COMPANY_DITTAIND_DATANASC As DateTime = #1/1/1980#
    Public COMPANY_DITTAIND_COMUNENASC As String = ""
    Public COMPANY_DITTAIND_PROVINCIANASC As String = ""
    '------------------------------------------------------------------
    ' VENDOR
    Public VENDOR_NAME As String = "MARIO ROSSI"
    Public VENDOR_ADDRESS As String = "VIA ESEMPIO 1"
    Public VENDOR_CITY As String = "00000 CITTA ESEMPIO"
    Public VENDOR_TEL As String = "000 0000000"
    Public VENDOR_EMAIL As String = "info@vendor.example"
    Public VENDOR_SITE As String = "http://www.vendor.example"
    Public VENDOR_SITE_HELP As String = "http://www.vendor.example/help"
    Public VENDOR_SITE_HELP_PAGETOVIEW As String = "base00"
    Public VENDOR_SITE_SERVICES As String = "http://shop.vendor.example/services.htm"
    Public VENDOR_SITE_PAYMENTS As String = "http://shop.vendor.example/payments.htm"
    Public VENDOR_SITE_FORUM As String = "http://forum.vendor.example/"
    Public VENDOR_SITE_BLOG As String = "http://blog.vendor.example/"
    Public VENDOR_SITE_Youtube As String = "https://www.youtube.com/channel/CHANNEL_ID_PLACEHOLDER"
    Public VENDOR_SITE_NEWSLETTER As String = "http://www.vendor.example/NLnewsletter.htm"
    Public VENDOR_DISTRIBUTORE As String = ""
    Public VENDOR_AUTHORS As String = "Mario Rossi, Luca Bianchi, Anna Verdi"
    Public VENDOR_GEANETCLONE As Boolean = False
    Public VENDOR_DATABASEDITEST As Boolean = False
    '------------------------------------------------------------------
    Public VENDOR_COLOR_BC As Color = Color.White
    ''' <summary>
    ''' Foreground and background colors are System.Drawing.Color values, fixed at module load.
    ''' </summary>
    Public VENDOR_COLOR_FC As Color = Color.Navy
    '------------------------------------------------------------------
    Public GBL_WPF_SHADOW_ENABLED As Boolean = True
    Public GBL_WPF_MAXIMIZED_WINDOWS As Boolean = True
    '------------------------------------------------------------------
    Public GBL_GGPATRONO As Date = #11/24/2000#
    ''' <summary>
    ''' Plain flag with no accessor here, so a web session cannot override it through GetGBL.
    ''' </summary>
    Public GBL_IsWpfApp As Boolean = False
    '------------------------------------------------------------------
    Public GBL_LISTVIEW_BTNCONFIG_HIDE As Boolean = False
    '------------------------------------------------------------------
    Public GBL_FORMAT_SINGLE As String = "0.00"
    ''' <summary>
    ''' Custom numeric formats with two fixed decimals, for example 3.14159 formatted with "0.00"
    ''' gives "3.14". No grouping separator is added.
    ''' </summary>
    Public GBL_FORMAT_DOUBLE As String = "0.00"
    '------------------------------------------------------------------
    Public GBL_FORMAT_SINGLE_S As String = "{0:n2}"
    ''' <summary>
    ''' Composite format strings for String.Format. The n2 specifier adds culture-specific group
    ''' separators and two decimals: 1234.5 gives "1,234.50" under en-US. The Single and Double
    ''' variants have accessors; GBL_FORMAT_LONG has none.
    ''' </summary>
    Public GBL_FORMAT_DOUBLE_S As String = "{0:n2}"
    Public GBL_FORMAT_LONG As String = "{0}"
    '------------------------------------------------------------------
    Public GBL_LABEL_HEIGHT As Single = 3.7
    Public GBL_LABEL_WIDTH As Single = 10.5
    ''' <summary>
    ''' Two labels per row by eight per column gives sixteen labels per sheet. In the same unit as
    ''' the sizes above, 8 × 3.7 = 29.6 in height and 2 × 10.5 = 21.0 in width.
    ''' </summary>
    Public GBL_LABEL_PERROW As Integer = 2
    Public GBL_LABEL_PERCOLUMN As Integer = 8
    ''' <summary>
    ''' Starts at 1, while the two margins start at 0.
    ''' </summary>
    Public GBL_LABEL_FIRST As Integer = 1
    Public GBL_LABEL_MARGINTOP As Single = 0
    Public GBL_LABEL_MARGINLEFT As Single = 0
    'y=297 --PERCOLUMN-*-LABEL_HEIGHT = 248+fondopagina (17)
    '------------------------------------------------------------------
    Public GBL_X_INCR_STAMPA_RF As Single = 0
    ''' <summary>
    ''' Stored as Single. GetGBL_X_INCR_STAMPA_RF and GetGBL_Y_INCR_STAMPA_RF return Double via CDbl
    ''' after any session override. Two vertical steps of 14.8 total 29.6, the same height as eight
    ''' labels above.
    ''' </summary>
    Public GBL_Y_INCR_STAMPA_RF As Single = 14.8
    '------------------------------------------------------------------
    Public GBL_BARCODE_LARGHEZZABARRE As Single = 0.01
    Public GBL_BARCODE_ALTEZZABARRE As Single = 1
    ''' <summary>
    ''' When non-empty, these names are appended to the captions built by
    ''' GetLabel_StampaEtichetteArticolo and GetLabel_StampaEtichettePacchi.
    ''' </summary>
    Public GBL_BARCODE_ETICMAGADEFAULT As String = ""
    Public GBL_BARCODE_ETICPACCHIDEFAULT As String = ""
    ''' <summary>
    ''' Read per web session through GetGBL_STAMPADOC_TOTALI_SOLO_SU_ULTIMA_PAGINA, which converts
    ''' with CBool.
    ''' </summary>
    Public GBL_STAMPADOC_TOTALI_SOLO_SU_ULTIMA_PAGINA As Boolean = False
    '------------------------------------------------------------------
    Public GBL_WINDOW_BACKGROUND_COLOR As String = ""
    Public GBL_WINDOW_FOREGROUND_COLOR As String = ""
    '------------------------------------------------------------------
    Public GBL_FONT_BOLD As Boolean = True
    Public GBL_FONT_BOLD_STAMPA As Boolean = True
    Public GBL_PRINTPDF_NOOPEN As Boolean = False
    '------------------------------------------------------------------
    Public GBL_COLOR_FORMB As Color = SystemColors.Control
    ''' <summary>
    ''' SystemColors values are taken when the module initializes, so they reflect the system theme
    ''' at that moment.
    ''' </summary>
    Public GBL_COLOR_PANELB As Color = SystemColors.ScrollBar
    Public GBL_FONTNAME_TEXT As String = "" ' X DEFAULT
    Public GBL_COLOR_TEXTB As Color = Color.White
    Public GBL_COLOR_TEXTF As Color = Color.Black
    Public GBL_FONTNAME_LABEL As String = "" ' X DEFAULT
    Public GBL_COLOR_LABELB As Color = Color.Transparent
    Public GBL_COLOR_LABELF As Color = Color.Black
    Public GBL_FONTNAME_HYPERLINK As String = "" ' X DEFAULT
    Public GBL_COLOR_HYPERLINKB As Color = Color.Transparent
    Public GBL_COLOR_HYPERLINKF As Color = Color.Blue
    Public GBL_FONTNAME_BUTTON As String = "" ' X DEFAULT
    Public GBL_COLOR_BUTTONB As Color = SystemColors.Control
    Public GBL_COLOR_BUTTONF As Color = Color.Black
    Public GBL_NOME_STAMPANTE_PRINCIPALE As String = ""
    ''' <summary>
    ''' Serial defaults: port COM1, 2400 baud, 8 data bits and one attempt. None of them has a
    ''' session accessor.
    ''' </summary>
    Public GBL_SERIAL_PORTNAME As String = "COM1"
    Public GBL_SERIAL_BAUDRATE As Integer = 2400
    Public GBL_SERIAL_DATABITS As Integer = 8
    Public GBL_SERIAL_TENTATIVI As Integer = 1
    '------------------------------------------------------------------
    Public GBL_W_PARAMETRI As String = ""
    Public GBL_W_CODICE_MODIFICATO As String = ""
    Public GBL_WORKING_MONITOR As String = ""

    Public GBL_WPF_MSGBOX_OLDSTYLE As Boolean = False
    Public GBL_WPF_LANCIAFORM_NOTAB As Boolean = False
    Public GBL_MSG_TOOLTIP_SHOW As Boolean = True
    ''' <summary>
    ''' Created at module load, like cAPPLICATION_TRANSLATE, so it can be filled without a Nothing
    ''' check. GetGBL_MSG_TOOLTIP_SHOW covers only the Boolean flag above, not this collection.
    ''' </summary>
    Public GBL_MSG_TOOLTIP_NOMECAMPO As Collection = New Collection
    '------------------------------------------------------------------
    Public ControllaPIVA_FromWebService_NoService As Boolean = False
    Public ControllaPIVA_FromWebService_Dati As String = ""
    ''' <summary>
    ''' Starts as Nothing until a result is stored.
    ''' </summary>
    Public ControllaPIVA_FromWebService_DatiAnag As Global_DatiAnag = Nothing
    ''' <summary>
    ''' Initialized to one day before module load, so any elapsed-time comparison against it starts
    ''' at least a day old.
    ''' </summary>
    Private IsWebAvailable_DateLastTry As DateTime = Now.AddDays(-1)
    ''' <summary>
    ''' Width and height stay 0 until a result is written. As module-wide fields, concurrent callers
    ''' overwrite each other's values.
    ''' </summary>
    Public GetImageDimensionFromByteArray_Width As Single = 0
    Public GetImageDimensionFromByteArray_Height As Single = 0
    ''' <summary>
    ''' DateTime.MinValue, a False flag and server 0 are the starting state before any result is
    ''' stored.
    ''' </summary>
    Public GVB_GetDateFromInternet As DateTime = DateTime.MinValue
    Public GVB_GetDateFromInternet_OK As Boolean = False
    Public GVB_GetDateFromInternet_ServerUsato As Integer = 0
    ''' <summary>
    ''' Each accessor passes the current field value as the fallback and a session key to GetGBL,
    ''' then casts the returned Object back to the field's type.
    ''' </summary>
    Public Function GetGBLUSER_ADMIN() As Boolean
        Return CType(GetGBL(GBLUSER_ADMIN, "USER_ADMIN"), Boolean)
    End Function
    Public Function GetGBLUSER_PROFILE() As String
        Return CStr(GetGBL(GBLUSER_PROFILE, "USER_PROFILE"))
    End Function
    Public Function GetDB_USECMD_EXPERIM() As Boolean
        Return CType(GetGBL(DB_USECMD_EXPERIM, "DB_USECMD_EXPERIM"), Boolean)
    End Function
    Public Function GetDB_USETRANSACTION() As Boolean
        Return CType(GetGBL(DB_USETRANSACTION, "DB_USETRANSACTION"), Boolean)
    End Function
    Public Function GetAPPLICATION_ISEXTERNALUSER_CUSTOMER_CODE() As String
        Return CStr(GetGBL(APPLICATION_ISEXTERNALUSER_CUSTOMER_CODE, "APPLICATION_ISEXTERNALUSER_CUSTOMER_CODE"))
    End Function
    Public Function GetAPPLICATION_ISEXTERNALUSER_SELLER_CODE() As String
        Return CStr(GetGBL(APPLICATION_ISEXTERNALUSER_SELLER_CODE, "APPLICATION_ISEXTERNALUSER_SELLER_CODE"))
    End Function
    Public Function GetAPPLICATION_ISEXTERNALUSER_EMPLOYEE_CODE() As String
        Return CStr(GetGBL(APPLICATION_ISEXTERNALUSER_EMPLOYEE_CODE, "APPLICATION_ISEXTERNALUSER_EMPLOYEE_CODE"))
    End Function
    Public Function GetAPPLICATION_PATH() As String
        Return CStr(GetGBL(APPLICATION_PATH, "APPLICATION_PATH"))
    End Function
    Public Function GetAPPLICATION_DBPATH() As String
        Return CStr(GetGBL(APPLICATION_DBPATH, "APPLICATION_DBPATH"))
    End Function
    Public Function GetAPPLICATION_FORMPERMIT_ENABLED() As Boolean
        Return CType(GetGBL(APPLICATION_FORMPERMIT_ENABLED, "APPLICATION_FORMPERMIT_ENABLED"), Boolean)
    End Function
    ''' <summary>
    ''' Returns VarIN unless running as a web project or web service and the current session holds a
    ''' non-Nothing value under FIELDNAME. In that case the session value is passed to Conv with the
    ''' VariantType of VarIN. Any exception, such as HttpContext.Current or its Session being
    ''' Nothing outside a request, is caught and the fallback VarIN is returned.
    ''' </summary>
    Public Function GetGBL(VarIN As Object, FIELDNAME As String) As Object
        Dim Obj As Object = VarIN
        Try
            ' Or evaluates both calls. Each is only a flag read, so this behaves the same as
            ' OrElse.
            If IsWebProject() Or IsWebService() Then
                Dim Val As Object
                Val = HttpContext.Current.Session(FIELDNAME)
                If Val IsNot Nothing Then
                    ' The target type comes from the module field, not from the session value. A
                    ' session string "587" read for COMPANY_SMTPPORT is therefore passed to Conv
                    ' with Integer.
                    Dim VarTypeIN As VariantType = VarType(VarIN)
                    Obj = Conv(Val, VarTypeIN, "")
                End If
            End If
        Catch vEx As Exception
        End Try
        Return Obj
    End Function
    ''' <summary>
    ''' Company accessors use session keys equal to the field names, so a web session overrides a
    ''' value by storing it under, for example, "COMPANY_NAME".
    ''' </summary>
    Public Function GetCOMPANY_NAME() As String
        Return CStr(GetGBL(COMPANY_NAME, "COMPANY_NAME"))
    End Function
    Public Function GetCOMPANY_ADDRESS() As String
        Return CStr(GetGBL(COMPANY_ADDRESS, "COMPANY_ADDRESS"))
    End Function
    Public Function GetCOMPANY_CAP() As String
        Return CStr(GetGBL(COMPANY_CAP, "COMPANY_CAP"))
    End Function
    Public Function GetCOMPANY_CITY() As String
        Return CStr(GetGBL(COMPANY_CITY, "COMPANY_CITY"))
    End Function
    Public Function GetCOMPANY_PROV() As String
        Return CStr(GetGBL(COMPANY_PROV, "COMPANY_PROV"))
    End Function
    Public Function GetCOMPANY_NAZ() As String
        Return CStr(GetGBL(COMPANY_NAZ, "COMPANY_NAZ"))
    End Function
    Public Function GetCOMPANY_EMAIL() As String 'anche MITTENTE 
        Return CStr(GetGBL(COMPANY_EMAIL, "COMPANY_EMAIL"))
    End Function
    Public Function GetCOMPANY_SMTP() As String 'anche SERVER POSTA USCITA
        Return CStr(GetGBL(COMPANY_SMTP, "COMPANY_SMTP"))
    End Function
    Public Function GetCOMPANY_POP3() As String 'anche SERVER POSTA ENTRATA
        Return CStr(GetGBL(COMPANY_POP3, "COMPANY_POP3"))
    End Function
    Public Function GetCOMPANY_SMTPPORT() As Integer
        Return CInt(GetGBL(COMPANY_SMTPPORT, "COMPANY_SMTPPORT"))
    End Function
    Public Function GetCOMPANY_POP3PORT() As Integer
        Return CInt(GetGBL(COMPANY_POP3PORT, "COMPANY_POP3PORT"))
    End Function
    Public Function GetCOMPANY_EMAIL_SECURITY_PROTOCOL() As String
        Return CStr(GetGBL(COMPANY_EMAIL_SECURITY_PROTOCOL, "COMPANY_EMAIL_SECURITY_PROTOCOL"))
    End Function
    Public Function GetCOMPANY_EMAIL_USACONNSSL_PEC() As Boolean
        Return CType(GetGBL(COMPANY_EMAIL_USACONNSSL_PEC, "COMPANY_EMAIL_USACONNSSL_PEC"), Boolean)
    End Function
    Public Function GetCOMPANY_EMAIL_USA_SYSTEM_WEB_MAIL() As Boolean
        Return CType(GetGBL(COMPANY_EMAIL_USA_SYSTEM_WEB_MAIL, "COMPANY_EMAIL_USA_SYSTEM_WEB_MAIL"), Boolean)
    End Function
    Public Function GetCOMPANY_EMAIL_USERNAME() As String
        Return CStr(GetGBL(COMPANY_EMAIL_USERNAME, "COMPANY_EMAIL_USERNAME"))
    End Function
    Public Function GetCOMPANY_EMAIL_PASSWORD() As String
        Return CStr(GetGBL(COMPANY_EMAIL_PASSWORD, "COMPANY_EMAIL_PASSWORD"))
    End Function
    Public Function GetCOMPANY_SITE() As String
        Return CStr(GetGBL(COMPANY_SITE, "COMPANY_SITE"))
    End Function
    Public Function GetCOMPANY_PIVA() As String
        Return CStr(GetGBL(COMPANY_PIVA, "COMPANY_PIVA"))
    End Function
    Public Function GetCOMPANY_CFISC() As String
        Return CStr(GetGBL(COMPANY_CFISC, "COMPANY_CFISC"))
    End Function
    Public Function GetCOMPANY_ALTRIDATIFISC() As String
        Return CStr(GetGBL(COMPANY_ALTRIDATIFISC, "COMPANY_ALTRIDATIFISC"))
    End Function
    Public Function GetCOMPANY_SETTORE() As String
        Return CStr(GetGBL(COMPANY_SETTORE, "COMPANY_SETTORE"))
    End Function
    Public Function GetCOMPANY_CODICEATECO2007() As String
        Return CStr(GetGBL(COMPANY_CODICEATECO2007, "COMPANY_CODICEATECO2007"))
    End Function
    Public Function GetCOMPANY_CODICEJOLLY() As String
        Return CStr(GetGBL(COMPANY_CODICEJOLLY, "COMPANY_CODICEJOLLY"))
    End Function
    Public Function GetCOMPANY_FPA_REGIMEFISCALE() As String
        Return CStr(GetGBL(COMPANY_FPA_REGIMEFISCALE, "COMPANY_FPA_REGIMEFISCALE"))
    End Function
    Public Function GetCOMPANY_REA_UFFICIO() As String
        Return CStr(GetGBL(COMPANY_REA_UFFICIO, "COMPANY_REA_UFFICIO"))
    End Function
    Public Function GetCOMPANY_REA_UFFICIO_PROV() As String
        Return CStr(GetGBL(COMPANY_REA_UFFICIO_PROV, "COMPANY_REA_UFFICIO_PROV"))
    End Function
    Public Function GetCOMPANY_REA_NUMERO() As String
        Return CStr(GetGBL(COMPANY_REA_NUMERO, "COMPANY_REA_NUMERO"))
    End Function
    Public Function GetCOMPANY_REA_CAPITALE_SOCIALE() As String
        Return CStr(GetGBL(COMPANY_REA_CAPITALE_SOCIALE, "COMPANY_REA_CAPITALE_SOCIALE"))
    End Function
    Public Function GetCOMPANY_REA_SOCIO_UNICO() As Boolean
        Return CType(GetGBL(COMPANY_REA_SOCIO_UNICO, "COMPANY_REA_SOCIO_UNICO"), Boolean)
    End Function
    Public Function GetCOMPANY_INLIQUIDAZIONE() As Boolean
        Return CType(GetGBL(COMPANY_INLIQUIDAZIONE, "COMPANY_INLIQUIDAZIONE"), Boolean)
    End Function
    Public Function GetCOMPANY_TEL() As String
        Return CStr(GetGBL(COMPANY_TEL, "COMPANY_TEL"))
    End Function
    Public Function GetCOMPANY_FAX() As String
        Return CStr(GetGBL(COMPANY_FAX, "COMPANY_FAX"))
    End Function
    Public Function GetCOMPANY_SKYPE() As String
        Return CStr(GetGBL(COMPANY_SKYPE, "COMPANY_SKYPE"))
    End Function
    Public Function GetCOMPANY_LOGO() As String
        Return CStr(GetGBL(COMPANY_LOGO, "COMPANY_LOGO"))
    End Function
    Public Function GetCOMPANY_DITTASERVIZI() As Boolean
        Return CType(GetGBL(COMPANY_DITTASERVIZI, "COMPANY_DITTASERVIZI"), Boolean)
    End Function
    Public Function GetCOMPANY_DITTAIND() As Boolean
        Return CType(GetGBL(COMPANY_DITTAIND, "COMPANY_DITTAIND"), Boolean)
    End Function
    Public Function GetCOMPANY_DITTAIND_COGNOME() As String
        Return CStr(GetGBL(COMPANY_DITTAIND_COGNOME, "COMPANY_DITTAIND_COGNOME"))
    End Function
    Public Function GetCOMPANY_DITTAIND_NOME() As String
        Return CStr(GetGBL(COMPANY_DITTAIND_NOME, "COMPANY_DITTAIND_NOME"))
    End Function
    Public Function GetGBL_FORMAT_DOUBLE() As String
        Return CStr(GetGBL(GBL_FORMAT_DOUBLE, "GBL_FORMAT_DOUBLE"))
    End Function
    Public Function GetGBL_FORMAT_SINGLE_S() As String
        Return CStr(GetGBL(GBL_FORMAT_SINGLE_S, "GBL_FORMAT_SINGLE_S"))
    End Function
    Public Function GetGBL_FORMAT_DOUBLE_S() As String
        Return CStr(GetGBL(GBL_FORMAT_DOUBLE_S, "GBL_FORMAT_DOUBLE_S"))
    End Function
    ''' <summary>
    ''' Widens the Single field (or its session override) to Double for callers.
    ''' </summary>
    Public Function GetGBL_X_INCR_STAMPA_RF() As Double
        Return CDbl(GetGBL(GBL_X_INCR_STAMPA_RF, "GBL_X_INCR_STAMPA_RF"))
    End Function
    Public Function GetGBL_Y_INCR_STAMPA_RF() As Double
        Return CDbl(GetGBL(GBL_Y_INCR_STAMPA_RF, "GBL_Y_INCR_STAMPA_RF"))
    End Function
    ''' <summary>
    ''' Reads GBL_BARCODE_ETICMAGADEFAULT directly instead of through GetGBL, so no session override
    ''' applies. With the field set to "X1" the result is "Stampa Etichette Articolo : X1"; with it
    ''' empty, only the base text is returned.
    ''' </summary>
    Public Function GetLabel_StampaEtichetteArticolo() As String
        Dim V As String = "Stampa Etichette Articolo"
        If GBL_BARCODE_ETICMAGADEFAULT <> "" Then
            V = V & " : " & GBL_BARCODE_ETICMAGADEFAULT
        End If
        Return V
    End Function
    ''' <summary>
    ''' Same as the article caption but built from GBL_BARCODE_ETICPACCHIDEFAULT; an empty default
    ''' leaves "Stampa Etichette Pacchi".
    ''' </summary>
    Public Function GetLabel_StampaEtichettePacchi() As String
        Dim V As String = "Stampa Etichette Pacchi"
        If GBL_BARCODE_ETICPACCHIDEFAULT <> "" Then
            V = V & " : " & GBL_BARCODE_ETICPACCHIDEFAULT
        End If
        Return V
    End Function
    ''' <summary>
    ''' Converts with CBool rather than CType; both give the same result for a Boolean field.
    ''' </summary>
    Public Function GetGBL_STAMPADOC_TOTALI_SOLO_SU_ULTIMA_PAGINA() As Boolean
        Return CBool(GetGBL(GBL_STAMPADOC_TOTALI_SOLO_SU_ULTIMA_PAGINA, "GBL_STAMPADOC_TOTALI_SOLO_SU_ULTIMA_PAGINA"))
    End Function
    Public Function GetGBL_MSG_TOOLTIP_SHOW() As Boolean
        Return CBool(GetGBL(GBL_MSG_TOOLTIP_SHOW, "GBL_MSG_TOOLTIP_SHOW"))
    End Function
    ''' <summary>
    ''' Entry point for a web host: hands the global.asax object to SetBase with False as the second
    ''' argument.
    ''' </summary>
    Public Sub StartWeb(GlobalAsax As Object)
        SetBase(GlobalAsax, False)
    End Sub
    Public Function IsJobProject() As Boolean
        Return APPLICATION_ISJOB
    End Function
    ''' <summary>
    ''' GetGBL calls this and IsWebProject on every accessor call, so these flags decide whether
    ''' session values are consulted at all.
    ''' </summary>
    Public Function IsWebService() As Boolean
        Return APPLICATION_ISWEBSERVICE
    End Function
    Public Function IsWebProject() As Boolean
        Return APPLICATION_ISWEBPROJECT
    End Function
    ''' <summary>
    ''' Mid is 1-based and returns fewer characters when the string is shorter. An empty or
    ''' two-character string therefore can never equal "WS;".
    ''' </summary>
    Public Function IsCloudConnection() As Boolean
        Return (Mid(APPLICATION_DBCONNSTRING, 1, 3) = "WS;")
    End Function
    ''' <summary>
    ''' Creates a request for the URL and calls GetResponse, which performs the request and can
    ''' block until it completes or times out. Any exception returns False: an invalid URI from New
    ''' Uri, a network failure, or an error status from an HTTP server. On success the response is
    ''' closed to release the connection before True is returned.
    ''' </summary>
    Public Function IsURLExist(ByVal URLName As String) As Boolean
        Try
            Dim request As System.Net.WebRequest = _
            DirectCast(System.Net.WebRequest.Create _
                (New System.Uri(URLName)), System.Net.WebRequest)
            Dim response As System.Net.WebResponse = _
            DirectCast(request.GetResponse(),  _
                System.Net.WebResponse)
            response.Close()
            request = Nothing
        Catch
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Delegates to ConvSSFixedLength with the length Car and True as the third argument; the
    ''' result depends entirely on that function.
    ''' </summary>
    Public Function StringAlignToDX(StrInp As String, Car As Integer) As String
        StringAlignToDX = ConvSSFixedLength(StrInp, Car, True)
    End Function
    ''' <summary>
    ''' Counts month boundaries and ignores days by turning each date into year × 12 + month. For
    ''' example, DataMin in month 11 of year Y and DataMax in month 2 of year Y+1 give (Y+1)×12+2 −
    ''' (Y×12+11) = 3. The last day of one month to the first day of the next gives 1. Two dates in
    ''' the same month give 0, and the result is negative when DataMax precedes DataMin.
    ''' </summary>
    Public Function Date_DiffMesi(DataMin As Date, DataMax As Date) As Long
        Dim AnnoMesiInizio, AnnoMesiFine As Long
        AnnoMesiInizio = DataMin.Year * 12 + DataMin.Month
        AnnoMesiFine = DataMax.Year * 12 + DataMax.Month
        Date_DiffMesi = AnnoMesiFine - AnnoMesiInizio
    End Function
End Module
