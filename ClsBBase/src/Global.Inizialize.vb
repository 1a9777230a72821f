' Shared helpers for the application: a day difference between dates, decimal rounding to a step
' or to a number of decimals, Italian month and weekday name lookups, choosing a line break, a
' guest-profile check, opening help, and startup configuration. InizializeBase guards
' InizializeConfigGlobal with a start flag and a finish flag, so configuration runs once and later
' callers wait for it to finish. InizializeConfigGlobal sets CRLF through TrovaCRLF, reads the
' screen size for desktop runs, and finds the help, config and database paths by trying folders in
' a fixed order. It then loads the XML configuration and the global variables and logs the paths
' it settled on. Arrotonda_FromNDecimali turns a number of decimals into a step through
' Arrotonda_GetValRound and then rounds with Arrotonda.
Imports System.IO

Imports ClsB_Base.Mem
Imports ClsB_Base.IO
Imports ClsB_Base.Form
Imports ClsB_Base.Log

Partial Public Module [Global]

    '------------------------------------------------------------------------------

    '------------------------------------------------------------------------------
    '------------------------------------------------------------------------------
    '------------------------------------------------------------------------------

    '<summary>
    ' Calcola la differenza in giorni fra 2 date
    '</summary>
    Public Function Date_DiffGiorni(ByVal DataMin As Date, ByVal DataMax As Date) As Long

        ' Any exception here makes the result 0, so a return of 0 can mean either the same day or
        ' a failure.
        Try
            Dim DiffGiorni As Long
            ' The result is negative when DataMax comes before DataMin.
            DiffGiorni = DateDiff(DateInterval.Day, DataMin, DataMax)

            Dim d As TimeSpan
            ' Building a TimeSpan of whole days and reading Days back returns the same count, so
            ' 10 in gives 10 out.
            d = New TimeSpan(DiffGiorni, 0, 0, 0)

            Dim dd As Long
            dd = d.Days

            Date_DiffGiorni = dd
        Catch ex As Exception
            Date_DiffGiorni = 0
        End Try

    End Function


    ''' <summary>
    ''' Rounds Val to the nearest multiple of ValRound, or floors it to that multiple when bTRONCA
    ''' is True. Example with step 0.01: 2.346 becomes 2.351 after the half step, 235.1 after
    ''' dividing, 235 after Int, so 2.35. With bTRONCA it goes 234.6, then 234, so 2.34.
    ''' </summary>
    Public Function Arrotonda(ByVal Val As Double, _
                              ByVal ValRound As Single, _
                              Optional ByVal bTRONCA As Boolean = False) As Double
        Dim dTmp As Decimal
        Dim Val1 As Decimal
        Dim Val2 As Decimal

        ' A zero step would divide by zero in the Int line, so it falls back to two decimals.
        If ValRound = 0 Then ValRound = 0.01

        ' The division and multiplication below are done in Decimal rather than Double.
        dTmp = CDec(Val)
        Val2 = CDec(ValRound)
        If bTRONCA = False Then
            ' Adding half a step before flooring turns the floor into a round-half-up.
            dTmp = dTmp + CDec(ValRound / 2)
        End If
        ' Int floors toward negative infinity, so negative values move away from zero. For
        ' example, -2.346 with step 0.01 gives -2.35 whether or not bTRONCA is set.
        Val1 = Int(dTmp / Val2) * Val2
        Arrotonda = CDbl(Val1)

    End Function

    ''' <summary>
    ''' Same rounding as Arrotonda, but the step comes from a number of decimals. For example, NDec
    ''' 3 gives step 0.001, so 1.23456 rounds to 1.235.
    ''' </summary>
    Public Function Arrotonda_FromNDecimali(ByVal Val As Double, _
                                            ByVal NDec As Integer, _
                                            Optional ByVal bTRONCA As Boolean = False) As Double
        Dim VR As Single

        VR = Arrotonda_GetValRound(NDec)
        Arrotonda_FromNDecimali = Arrotonda(Val, VR, bTRONCA)

    End Function

    ''' <summary>
    ''' Maps NDec 0 to 9 onto a step of 10 to the power of -NDec. Any other value, including
    ''' negatives and values above 9, gives 0.0000000001. The step is held as a Single.
    ''' </summary>
    Function Arrotonda_GetValRound(ByVal NDec As Integer) As Single

        Arrotonda_GetValRound = 1
        Select Case NDec
            Case 1
                Arrotonda_GetValRound = 0.1
            Case 2
                Arrotonda_GetValRound = 0.01
            Case 3
                Arrotonda_GetValRound = 0.001
            Case 4
                Arrotonda_GetValRound = 0.0001
            Case 5
                Arrotonda_GetValRound = 0.00001
            Case 6
                Arrotonda_GetValRound = 0.000001
            Case 7
                Arrotonda_GetValRound = 0.0000001
            Case 8
                Arrotonda_GetValRound = 0.00000001
            Case 9
                Arrotonda_GetValRound = 0.000000001
            Case 0
                Arrotonda_GetValRound = 1
            Case Else
                Arrotonda_GetValRound = 0.0000000001
        End Select

    End Function

    Public Function IsGuestOperator(ByVal UserProfile As String) As Boolean

        ' Or evaluates all three tests, and the VB string = treats Nothing as "", so a Nothing
        ' profile counts as guest without error.
        If UserProfile = GBL_USERPROFILE_GUEST Or _
           UserProfile Is Nothing Or UserProfile = "" Then
            IsGuestOperator = True
        Else
            IsGuestOperator = False
        End If

    End Function

    '<summary>
    ' Restituisce il numero del mese...
    '</summary>    
    Public Function GetNumeroMese(ByVal Mese As String) As Integer

        ' Expects the Italian month name as written here. Any other string, including English
        ' names or an empty string, returns 0.
        Select Case Mese
            Case "Gennaio" : GetNumeroMese = 1
            Case "Febbraio" : GetNumeroMese = 2
            Case "Marzo" : GetNumeroMese = 3
            Case "Aprile" : GetNumeroMese = 4
            Case "Maggio" : GetNumeroMese = 5
            Case "Giugno" : GetNumeroMese = 6
            Case "Luglio" : GetNumeroMese = 7
            Case "Agosto" : GetNumeroMese = 8
            Case "Settembre" : GetNumeroMese = 9
            Case "Ottobre" : GetNumeroMese = 10
            Case "Novembre" : GetNumeroMese = 11
            Case "Dicembre" : GetNumeroMese = 12
            Case Else
                GetNumeroMese = 0
        End Select

    End Function

    ''' <summary>
    ''' Inverse of GetNumeroMese: 1 to 12 give the Italian name, and anything else gives an empty
    ''' string.
    ''' </summary>
    Public Function GetDescrizioneMese(ByVal MM As Integer) As String
        Select Case MM
            Case 1 : GetDescrizioneMese = "Gennaio"
            Case 2 : GetDescrizioneMese = "Febbraio"
            Case 3 : GetDescrizioneMese = "Marzo"
            Case 4 : GetDescrizioneMese = "Aprile"
            Case 5 : GetDescrizioneMese = "Maggio"
            Case 6 : GetDescrizioneMese = "Giugno"
            Case 7 : GetDescrizioneMese = "Luglio"
            Case 8 : GetDescrizioneMese = "Agosto"
            Case 9 : GetDescrizioneMese = "Settembre"
            Case 10 : GetDescrizioneMese = "Ottobre"
            Case 11 : GetDescrizioneMese = "Novembre"
            Case 12 : GetDescrizioneMese = "Dicembre"
            Case Else
                GetDescrizioneMese = ""
        End Select
    End Function

    Public Function GetDescrizioneGiorno(ByVal MM As Integer) As String
        ' The numbering runs from 0 for Sunday to 6 for Saturday, the same order as .NET
        ' DayOfWeek. The names are written without accents.
        Select Case MM
            Case 0 : GetDescrizioneGiorno = "Domenica"
            Case 1 : GetDescrizioneGiorno = "Lunedi"
            Case 2 : GetDescrizioneGiorno = "Martedi"
            Case 3 : GetDescrizioneGiorno = "Mercoledi"
            Case 4 : GetDescrizioneGiorno = "Giovedi"
            Case 5 : GetDescrizioneGiorno = "Venerdi"
            Case 6 : GetDescrizioneGiorno = "Sabato"
            Case Else
                GetDescrizioneGiorno = ""
        End Select
    End Function

    Public Function TrovaCRLF(Optional ByVal TypeCRLF As WEB_CRLF = WEB_CRLF.Unknown) As String

        ' Unknown is resolved from the project type: web projects get an HTML break, and other
        ' projects get a Windows line break.
        If TypeCRLF = WEB_CRLF.Unknown Then
            If IsWebProject() Then
                TypeCRLF = WEB_CRLF.HTML_BR
            Else
                TypeCRLF = WEB_CRLF.WIN_CRLF
            End If
        End If

        Select Case TypeCRLF
            Case WEB_CRLF.WIN_CRLF
                TrovaCRLF = Chr(13) + Chr(10)
            Case WEB_CRLF.HTML_BR
                TrovaCRLF = "<BR>"
            Case WEB_CRLF.HTML_Encode
                ' Percent-encoded carriage return and line feed, for use inside URLs.
                TrovaCRLF = "%0d%0a"

            Case Else
                TrovaCRLF = ""
        End Select
    End Function

    Public Sub InizializeBase(Optional ByVal IsWPFProject As Boolean = False)
        Dim I As Integer

        ' Start is set before the work and Finish after it, so a caller that arrives while
        ' configuration is running skips the call and goes to the wait below.
        If HAVE_INIZIALIZE_Start = False Then
            HAVE_INIZIALIZE_Start = True
            InizializeConfigGlobal(IsWPFProject)
            HAVE_INIZIALIZE_Finish = True
        End If
        '...attendo max 10 secondi per il completamento...
        If HAVE_INIZIALIZE_Finish = False Then
            I = 0
            ' The loop does not exit early. It waits one second per pass only while Finish is
            ' False, so it returns after at most about ten waits, finished or not.
            For I = 1 To 10
                If HAVE_INIZIALIZE_Finish Then
                Else
                    Wait(1)
                End If
            Next
        End If

    End Sub

    Public Sub HelpFromWebProject(Optional ByVal NamePage As String = "")
        Dim W_Site As String

        If VENDOR_SITE_HELP <> "" Then
            ' For example, NamePage "ORDI11" becomes VENDOR_SITE_HELP/ORDI11.htm. An empty
            ' NamePage gives a URL ending in "/.htm", which normally fails the existence check and
            ' leads to the fallback page.
            W_Site = VENDOR_SITE_HELP & "/" & NamePage
            If InStr(NamePage, ".") = 0 Then W_Site = W_Site + ".htm"
            If IsURLExist(W_Site) Then
                WebJS_OpenWindowPopup(W_Site)
            Else
                ' If the requested page is not reachable, the generic Base00.htm page opens
                ' instead.
                W_Site = VENDOR_SITE_HELP & "/Base00.htm"
                WebJS_OpenWindowPopup(W_Site)
            End If
        Else
            Messaggio("Help non disponibile", "", True, False, False)
        End If

    End Sub

    Public Sub Help()
        Dim PathFile As String
        Dim MsgInfo As String
        Dim Msg As String
        Dim Risp As System.Windows.Forms.DialogResult

        ' A local help file takes priority. Only when it is missing are the online page or the
        ' download prompt used.
        If IOExist(APPLICATION_HELP) Then
            ExecuteWinCmd(APPLICATION_HELP, "", False, True)
        Else
            ' Se non esiste l'help allora viaualizzo la pagina con le informazioni in linea (Online)....
            Select Case VENDOR_SITE_HELP_PAGETOVIEW
                ' Only these three page codes show the online-help information page first.
                ' Execution then continues to the site handling below.
                Case "ORDI11", "DDT11", "FATT11"
                    ShowInfoHTML("WDOC01_I.HTM", "", False, 0, Nothing) ' Informazioni su Help on line...
                Case Else
            End Select

            If VENDOR_SITE_HELP <> "" Then
                ' Identifico la cartella (PathFile) dell'applicazione...
                PathFile = VENDOR_SITE_HELP
                If VENDOR_SITE_HELP_PAGETOVIEW <> "" Then
                    ' Here the page is joined with a backslash, while HelpFromWebProject uses a
                    ' slash. A name without a dot gets ".htm" added.
                    PathFile = PathFile & "\" & VENDOR_SITE_HELP_PAGETOVIEW
                    If InStr(VENDOR_SITE_HELP_PAGETOVIEW, ".") = 0 Then PathFile = PathFile + ".htm"
                End If
                ExecuteWinCmd(PathFile, "", False, True)
            Else
                MsgInfo = "La guida in linea " & APPLICATION_HELP & " non è stata installata. Si vuole scaricarla ora ?"
                Msg = MsgInfo
                ' The default button is Button2, so pressing Enter answers No and nothing is
                ' opened.
                Risp = Wpf_MessageBox(Msg, "Download Help in linea", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False)
                If Risp = System.Windows.Forms.DialogResult.Yes Then
                    ExecuteWinCmd(VENDOR_SITE, "", False, True)
                End If
            End If

        End If

    End Sub

    '<summary>
    ' Configurazione di base dell'applicazione...
    ' Questa function viene chiamata all'inizio della classe core (MODULECore_Start)
    '</summary>
    Public Sub InizializeConfigGlobal(Optional ByVal IsWPFProject As Boolean = False)
        Dim DBCfg As Boolean ' db_configurazione
        Dim Buffer As String
        Dim wLog As Log
        Dim ss As String
        Dim ConfSet As XMLConfSet()

        ' CRLF is set first so everything that runs later in startup sees the right line break.
        CRLF = TrovaCRLF()

        ' Screen size and executable date are read only when the code is neither a web project nor
        ' a web service.
        If IsWebProject() Then
        Else
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' Procedure particolari delle applicazioni Web          +
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++
            If IsWebService() Then
            Else
                ' Any failure here is swallowed, and the screen and date values keep whatever they
                ' held before.
                Try
                    APPLICATION_SCREEN_WIDTH = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
                    APPLICATION_SCREEN_HEIGHT = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
                    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    ' Applicazione DEMO o Browser
                    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    If APPLICATION_SCREEN_WIDTH < 100 Or _
                       APPLICATION_SCREEN_HEIGHT < 100 Then
                        ' If either dimension is under 100, the size falls back to 1024x768.
                        ' Because this runs before the PDA test, the fallback never marks the
                        ' application as a PDA.
                        APPLICATION_SCREEN_WIDTH = 1024
                        APPLICATION_SCREEN_HEIGHT = 768
                    End If
                    If APPLICATION_SCREEN_WIDTH < 500 Then
                        APPLICATION_ISPDA = True
                    End If
                    '----------------------------------------------------------------------------------------------------------------------------------
                    'Versione Ultima modifica...
                    '----------------------------------------------------------------------------------------------------------------------------------
                    APPLICATION_DATE = Conv(IOFileProperty_DateLastWrite(System.Windows.Forms.Application.ExecutablePath).Date, VariantType.String, "")

                Catch ex As Exception
                    ' Blocco l'errore...
                End Try
            End If
        End If

        '----------------------------------------------------------------------------------------------------------------------------------
        ' Configurazione dell'applicazione......
        '----------------------------------------------------------------------------------------------------------------------------------
        If IsWPFProject = False Then
            '...cartella delle installazione...
            APPLICATION_PATH = APPLICATION_PATH.Replace("\Debug", "")
            ' Replace removes every occurrence of \Debug and \Release anywhere in the path. WPF
            ' projects skip this step.
            APPLICATION_PATH = APPLICATION_PATH.Replace("\Release", "")
        End If

        If IOExist(APPLICATION_HELP) = False Then
            ' An existing help path is kept. Otherwise the default becomes <path>\<name>.PDF,
            ' whether or not that file exists.
            APPLICATION_HELP = APPLICATION_PATH & "\" & APPLICATION_NAME & ".PDF"
        End If
        APPLICATION_ICONA = APPLICATION_PATH & "\MAIN.ICO"
        APPLICATION_IMMAGINE = APPLICATION_PATH & "\MAIN.JPG"

        If IOExist(APPLICATION_CONFIG) = False Then
            ' Search order: the current value, then mdb-database, then public, then DATI. If none
            ' exists, the DATI path stays set anyway.
            APPLICATION_CONFIG = APPLICATION_PATH & "\mdb-database\CONFIG.XML"
        End If
        If IOExist(APPLICATION_CONFIG) = False Then
            APPLICATION_CONFIG = APPLICATION_PATH & "\public\CONFIG.XML"
        End If
        If IOExist(APPLICATION_CONFIG) = False Then
            APPLICATION_CONFIG = APPLICATION_PATH & "\DATI\CONFIG.XML"
        End If
        If IOExist(APPLICATION_CONFIG) Then
            ' The data folder starts as the config file's folder. It is replaced below when a
            ' database file is found.
            APPLICATION_DBPATH = IO.IOFileProperty_Path(APPLICATION_CONFIG)
        End If

        '...aggiorno sulla base dei dati...informazioni sull'azienda - ad esempio Il nome...
        ConfSet = Nothing
        ' The XML configuration is deserialized into ConfSet.
        DBCfg = IO.XMLDeserialize(APPLICATION_CONFIG, ConfSet)

        ' Carico le variabili globali...
        ' Setto il nome della pagina di primo avvio...
        SetGlobalVarList(GlobalIOMode.Input)
        ' After the global variables are loaded, an empty start page defaults to MAIN.HTM.
        If APPLICATION_STARTPAGE = "" Then APPLICATION_STARTPAGE = "MAIN.HTM"

        '----------------------------------------------------------------------------------------
        ' Identifico il Data Base dell'applicazione....
        '----------------------------------------------------------------------------------------
        If IOExist(APPLICATION_DBNAME) = False Then
            ' The database name is APPLICATION_NAME with its dots removed, so "My.App" leads to
            ' MyApp.MDB. That file is looked for in mdb-database, then public, then DATI, and
            ' finally DATI\AZIENDA.MDB is used.
            Buffer = APPLICATION_NAME
            Buffer = Buffer.Replace(".", "")
            APPLICATION_DBNAME = APPLICATION_PATH & "\mdb-database\" & Buffer & ".MDB"
            If IOExist(APPLICATION_DBNAME) = False Then
                APPLICATION_DBNAME = APPLICATION_PATH & "\public\" & Buffer & ".MDB"
            End If
            If IOExist(APPLICATION_DBNAME) = False Then
                APPLICATION_DBNAME = APPLICATION_PATH & "\DATI\" & Buffer & ".MDB"
            End If
            ' Se non trovo il DB specifico, della classe cerco il DB_AZIENDA.....
            If IOExist(APPLICATION_DBNAME) = False Then
                '...dal nome della classe identifico quello abituale...
                APPLICATION_DBNAME = APPLICATION_PATH & "\DATI\AZIENDA.MDB"
            End If
        End If

        '...data base trovato...
        If IOExist(APPLICATION_DBNAME) Then
            ' When a database is found, its folder takes precedence over the config folder as the
            ' data path.
            APPLICATION_DBPATH = IOFileProperty_Path(APPLICATION_DBNAME) ' Path..
        End If

        '...setto il DBPATH come DATI....
        If Conv(APPLICATION_DBPATH, VariantType.Empty, "") = "" Then
            ' Used only when no data path was found: web projects get the public folder, and
            ' others get the application folder itself.
            If IsWebProject() Then
                APPLICATION_DBPATH = APPLICATION_PATH & "\public"
            Else
                APPLICATION_DBPATH = APPLICATION_PATH & ""
            End If
        End If
        If Conv(APPLICATION_IMAGEPATH, VariantType.Empty, "") = "" Then
            ' The image path follows the same fallback as the data path.
            If IsWebProject() Then
                APPLICATION_IMAGEPATH = APPLICATION_PATH & "\public"
            Else
                APPLICATION_IMAGEPATH = APPLICATION_PATH & ""
            End If
        End If

        ' Builds an information log entry with the resolved config, database, data path and start
        ' page, which helps when checking which folder each search step chose.
        ss = "Global.InizializeConfigGlobal : "
        ss = ss + "Read APPLICATION_CONFIG=" & APPLICATION_CONFIG & "; "
        ss = ss + "Setting APPLICATION_DBNAME=" & APPLICATION_DBNAME & "; "
        ss = ss + "Setting APPLICATION_DBPATH=" & APPLICATION_DBPATH & "; "
        ss = ss + "Setting APPLICATION_STARTPAGE=" & APPLICATION_STARTPAGE & "; "
        wLog = New Log(ss, Log.LogType.LTInfo, "", #1/1/1900#, "")
        Buffer = ""

    End Sub

End Module
