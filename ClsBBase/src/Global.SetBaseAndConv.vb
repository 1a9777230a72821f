' Sets up the application's database connection and user context, and converts loosely typed
' values to requested types with fixed fallbacks. SetBase picks a connection string from the
' configured string, an existing database file or the application name. It then opens the shared
' global connection on desktop, or stores the string and culture in the web session when a
' GlobalAsax object is passed. Conv is the central converter: null and DBNull give an empty
' string, zero or 1 January 1900. Arrotonda calls Conv and snaps decimals that show a run of 9s or
' 0s.
Imports System
Imports System.Configuration
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpRequest
Imports System.Security.Principal
Imports System.Globalization
Imports System.Runtime.InteropServices


Partial Public Module [Global]

#Region "Variabili principali per la connessione al database"
#End Region

#Region "Variabili opzionali"
#End Region


    '***************************************************
    ' Dato in ingresso il codice colore del VB, restituisce il corrispondente colore brush
    '***************************************************
    Public Function ConvColorToBrush(ByVal Colore As System.Drawing.Color) As System.Drawing.Brush
        ' Matching works on the text Color.ToString produces, "Color [Name]", so only these named
        ' colors map; a color built from ARGB values prints its components instead and falls
        ' through to Black.
        Select Case Colore.ToString
            Case "Color [Transparent]"
                Return System.Drawing.Brushes.Transparent
            Case "Color [White]"
                Return System.Drawing.Brushes.White
            Case "Color [Blue]"
                Return System.Drawing.Brushes.Blue
            Case "Color [Green]"
                Return System.Drawing.Brushes.Green
            Case "Color [Red]"
                Return System.Drawing.Brushes.Red
            Case "Color [Yellow]"
                Return System.Drawing.Brushes.Yellow
            Case Else
                Return System.Drawing.Brushes.Black
        End Select
    End Function

    '***************************************************
    ' Setta determinate variabili di ambiente utilizzando solo il nome fisico e il path del database .mdb
    '***************************************************
    Public Sub SetBaseDB(ByVal CONNSTR As String)
        ' The config path is set before the connection string so it is available even when the
        ' caller passes its own string.
        APPLICATION_CONFIG = APPLICATION_PATH & "\CONFIG.XML"
        If CONNSTR = "" Then
            ' An empty argument means a Jet .mdb named after the application in the application
            ' folder, e.g. name "Gea" gives APPLICATION_PATH\Gea.mdb.
            CONNSTR = "Provider=Microsoft.Jet.OleDb.4.0;Data Source=" & APPLICATION_PATH & "\" & APPLICATION_NAME & ".mdb;"
        End If
        APPLICATION_DBCONNSTRING = CONNSTR
        ' The global string and the opened global connection are kept in step; both come from the
        ' same value.
        CN_GlobalConnectionString = APPLICATION_DBCONNSTRING
        CN_GlobalConnection = DBFunct.ApriConnection(APPLICATION_DBCONNSTRING)
        ' Culture is captured from the current thread here and later decides date parsing in Conv.
        GBLPERS_CULTURE = System.Globalization.CultureInfo.CurrentCulture.ToString

    End Sub

    '***************************************************
    ' Setta determinate variabili di ambiente utilizzando solo il nome fisico e il path del database .mdb
    '***************************************************
    Public Sub SetBase(Optional ByVal GlobalAsax As Object = Nothing, Optional ByVal IsWPFProject As Boolean = False)
        ' Web service references are cleared before InizializeBase runs, so nothing from an
        ' earlier setup carries over.
        DBFunct.WS_ServizioDatabase = Nothing
        DBFunct.WS_LoginDataService = Nothing

        ' InizializeBase runs first because everything below reads the APPLICATION_* values it
        ' fills in.
        InizializeBase(IsWPFProject)

        Dim Descr As String = "Global.SetBase : "

        ' Passwords are masked through NascondiPassword before anything reaches the log.
        Descr = Descr & "Read APPLICATION_DBCONNSTRING=" & NascondiPassword(APPLICATION_DBCONNSTRING) & "; "
        Descr = Descr & "Read APPLICATION_DBNAME=" & APPLICATION_DBNAME & "; "

        Dim Lg As New Log(Descr, Log.LogType.LTInfo, "", #1/1/1900#, "")

        Dim CONNSTR As String
        ' Priority of sources: a configured connection string wins; otherwise an existing database
        ' file; otherwise a SQL Server catalog named after the application.
        If APPLICATION_DBCONNSTRING = "" Then
            Dim DbName As String = APPLICATION_DBNAME
            ' For this application the given database name is ignored and the company database
            ' under DATI in the application folder is used.
            If APPLICATION_NAME = "AlriNo" Then
                'le stringhe di alrino sono memorizzate nella stesso path di config
                DbName = APPLICATION_PATH & "\DATI\AZIENDA.MDB"
            End If
            ' The file extension picks the provider: ".mdf" (any case) attaches the file via
            ' LocalDB, anything else is opened with Jet.
            If IO.IOExist(DbName) Then
                'SE ESISTE IL DB PASSATO
                If UCase(Microsoft.VisualBasic.Right(DbName, 3)) = "MDF" Then
                    CONNSTR = "Provider=SQLOleDb.1;Server=(LocalDB)\v11.0; Integrated Security=true;AttachDBFilename=" & DbName & ";Current Language=English;"
                Else
                    CONNSTR = ""
                    CONNSTR = CONNSTR & "Provider=Microsoft.Jet.OleDb.4.0;"
                    CONNSTR = CONNSTR & "Data Source=" & DbName & ";"
                End If

                Dim Lg2 As New Log("Global.SetBase : Setting STRCONN From DBNAME (" & NascondiPassword(CONNSTR) & ")", Log.LogType.LTInfo, "", #1/1/1900#, "")
            Else
                'SE NON E' STATO PASSATO IL PATH DATABASE, LO RICAVO DAL NOME APPLICAZIONE
                Dim ApplName As String = APPLICATION_NAME
                ' Dots are removed before the comparison, so "AlriNo" becomes "AlriNo", then
                ' matches ALRINO and uses catalog GEA.
                ApplName = ApplName.Replace(".", "")
                ' The server name is fixed here, so it alone chooses which of the two connection
                ' strings below is built.
                Dim UseSQLServerName As String = "SQLSERVER"
                ' Dots are stripped and the comparison ignores case, e.g. "Gea.Web" becomes
                ' "GeaWeb", matches GEAWEB and uses catalog GEA.
                If UCase(ApplName) = "GEAWEB" Or UCase(ApplName) = "ALRINO" Then
                    ApplName = "GEA"
                End If

                CONNSTR = ""
                If UseSQLServerName = "MSDE" Then
                    CONNSTR = CONNSTR & "Provider=SQLOleDb.1;Persist Security Info=True;User ID=sa;Password=YOUR_SA_PASSWORD;"
                    CONNSTR = CONNSTR & "Initial Catalog=" & ApplName & ";Data Source=""" & Conv(Environment.MachineName, VariantType.String) & "\msde"";"
                Else
                    CONNSTR = CONNSTR & "Provider=SQLOleDb.1;Persist Security Info=True;User ID=sa;Password=;"
                    CONNSTR = CONNSTR & "Initial Catalog=" & ApplName & ";Data Source=localhost;"
                End If

                Dim Lg2 As New Log("Global.SetBase : Setting STRCONN From application name (" & NascondiPassword(CONNSTR) & ")", Log.LogType.LTInfo, "", #1/1/1900#, "")
            End If
        Else
            'USA STRINGA PASSATA NEL FILE DI CONFIGURAZIONE
            CONNSTR = APPLICATION_DBCONNSTRING
            Dim Lg2 As New Log("Global.SetBase : Setting STRCONN From DBCONNSTRING (" & NascondiPassword(CONNSTR) & ")", Log.LogType.LTInfo, "", #1/1/1900#, "")
        End If

        ' No GlobalAsax means a desktop run: the shared connection is opened once here. A web run
        ' stores the string per session instead.
        If GlobalAsax Is Nothing Then
            Try
                ' When the application is set to use no database, no connection is opened and the
                ' culture is not captured.
                If APPLICATION_USE_DATABASE Then
                    CN_GlobalConnectionString = CONNSTR
                    CN_GlobalConnection = DBFunct.ApriConnection(CONNSTR)
                    GBLPERS_CULTURE = System.Globalization.CultureInfo.CurrentCulture.ToString
                End If
            Catch
                ' A failed open does not stop setup; the user sees a message naming the string
                ' that failed.
                Messaggio("Database non trovato (" & CONNSTR & ")", "", True, False, False)
            End Try
        Else
            HttpContext.Current.Session("DbConnectionString") = CONNSTR
            ' The browser's first preferred language becomes the session culture; without one the
            ' server culture is used.
            If HttpContext.Current.Request.UserLanguages IsNot Nothing AndAlso HttpContext.Current.Request.UserLanguages.Length > 0 Then
                HttpContext.Current.Session("GBLPERS_CULTURE") = HttpContext.Current.Request.UserLanguages(0)
            Else
                HttpContext.Current.Session("GBLPERS_CULTURE") = System.Globalization.CultureInfo.CurrentCulture.ToString
            End If
        End If


        ' The user block is wrapped so an identity failure never aborts setup.
        Try
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' PARTE DEDICATA ALLA GESTIONE DELL'UTENTE DI WINDOWS 
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            GBLUSER_NAME = GetMyIdentity_UserName()

            Dim Myuid As System.Security.Principal.WindowsIdentity
            Myuid = System.Security.Principal.WindowsIdentity.GetCurrent()
            ' In a web project the request's user replaces the process identity.
            If IsWebProject() Then
                Myuid = HttpContext.Current.User.Identity
            End If

            ' Only a guest identity changes GBLUSER_ADMIN, forcing it to False; otherwise it keeps
            ' its prior value.
            If Myuid.IsGuest Then
                GBLUSER_ADMIN = False
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Catch ex As Exception

        End Try


    End Sub

    Private Function NascondiPassword(ByVal ConnStr As String) As String
        If String.IsNullOrEmpty(ConnStr) Then Return ConnStr
        ' Replaces the value after Password= or Pwd=, up to the next semicolon, ignoring case. For
        ' example "User ID=sa;Password=x;" becomes "User ID=sa;Password=****;". The key keeps its
        ' casing through $1.
        Return System.Text.RegularExpressions.Regex.Replace(ConnStr, "(Password|Pwd)\s*=[^;]*", "$1=****", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Function

    Public Function GetMyIdentity_UserName() As String

        ' "GN" is the result when reading the identity throws before a name is assigned.
        GetMyIdentity_UserName = "GN"
        Try
            Dim Myuid As System.Security.Principal.WindowsIdentity
            Myuid = System.Security.Principal.WindowsIdentity.GetCurrent()
            If IsWebProject() Then
                Myuid = HttpContext.Current.User.Identity
            End If


            GetMyIdentity_UserName = Myuid.Name
            Do
                Dim Posizione As Integer = InStr(GetMyIdentity_UserName, "\")
                If Posizione = 0 Then Exit Do
                GetMyIdentity_UserName = Mid(GetMyIdentity_UserName, Posizione + 1)
            Loop
        Catch ex As Exception

        End Try


    End Function

    Public Function ConnectionStringWizard() As String
        ConnectionStringWizard = ""
    End Function


    '*******************************************************************************************
    ' FUNZIONE DI CONVERSIONE DEL TIPO DATO
    '*******************************************************************************************
    Public Function Conv(ByVal Value As Object, Optional ByVal TypeOut As VariantType = VariantType.Empty, Optional ByVal ExtType As String = "") As Object
        ' Null and DBNull share the "NOTHING" tag so each branch gives them one default.
        Dim ValueType As String
        If Value Is Nothing Then
            ValueType = "NOTHING"
        Else
            If IsDBNull(Value) = True Then
                ValueType = "NOTHING"
            Else
                ValueType = Value.GetType.ToString
            End If
        End If
        ' With no target type, the input's own VarType is used, so the value mostly passes
        ' through; null and DBNull reach the Else branch and return "".
        If TypeOut = VariantType.Empty Then
            TypeOut = VarType(Value)
        End If
        Select Case TypeOut
            Case VariantType.String
                Try
                    If ValueType = "NOTHING" Then
                        Return ""
                    End If
                    ' When the runtime type name equals CONVSQL_CHAR, trailing spaces are removed
                    ' and "UCASE" upper-cases the text first.
                    If ValueType = CONVSQL_CHAR Then
                        Select Case ExtType
                            Case "UCASE"
                                Value = UCase(Value)
                        End Select
                        Return Value.TrimEnd
                    End If
                    Return CStr(Value)
                Catch
                    Return ""
                End Try
            Case VariantType.Date
                Try
                    Select Case ExtType
                        ' Time mode: the input is normalized to "HH.MM" before conversion, and a
                        ' missing value becomes the time 00.00.
                        Case "M"
                            ' MILITARE INDICA DI NON CONTEGGIARE IL SECONDO PUNTO O :
                            If ValueType = "NOTHING" Then
                                Dim DTA As Date
                                DTA = Conv("00.00", VariantType.Date, "")
                                ' The four 1900 dates are the markers the general date path
                                ' returns on default or failure; hitting one means the dot form
                                ' was rejected, so the colon form is tried.
                                If DTA = #1/1/1900# Or DTA = #1/2/1900# Or DTA = #1/3/1900# Or DTA = #1/4/1900# Then
                                    DTA = Conv("00:00", VariantType.Date, "")
                                End If
                                Return DTA
                            End If
                            Dim ValueCheck As String = CStr(Value)
                            Dim Pos As Integer = 0
                            If Pos = 0 Then Pos = InStr(CStr(Value), ".")
                            If Pos = 0 Then Pos = InStr(CStr(Value), ":")
                            ' Without a separator the digits are read as HHMM: "930" pads to
                            ' "0930" and becomes "09.30".
                            If Pos = 0 Then
                                ValueCheck = ValueCheck.PadLeft(4, "0")
                                ValueCheck = Mid(ValueCheck, 1, 2) & "." & Mid(ValueCheck, 3, 2)
                            Else
                                Dim AddLen As Integer = Pos
                                ' The hour part is capped at two characters before the separator:
                                ' "9:5" gives "09.05" and "123.45" gives "12.45".
                                If AddLen > 3 Then AddLen = 3
                                '***zerofil
                                ValueCheck = Mid(ValueCheck, 1, AddLen - 1).PadLeft(2, "0") & "." & Mid(ValueCheck, Pos + 1, 2).PadLeft(2, "0")
                                '****************
                            End If

                            Dim DTA2 As DateTime = Conv(ValueCheck, VariantType.Date)
                            ' Same retry as above: a marker date means the dotted time failed, so
                            ' dots become colons and conversion is repeated.
                            If DTA2 = #1/1/1900# Or DTA2 = #1/2/1900# Or DTA2 = #1/3/1900# Or DTA2 = #1/4/1900# Then
                                ValueCheck = ValueCheck.Replace(".", ":")
                                DTA2 = Conv(ValueCheck, VariantType.Date)
                            End If
                            Return DTA2
                    End Select
                    Try
                        If ValueType = "NOTHING" Then
                            ' Null and DBNull dates become 1 January 1900, the base marker the
                            ' callers test for.
                            Return CDate("01/01/1900")
                        End If
                        Dim DtaReturn As Date = CDate("01/01/1900")
                        Try
                            ' Text input has dots turned into colons so "10.30" is read as a time;
                            ' an empty string becomes 1 January 1900.
                            If ValueType = CONVSQL_CHAR Then
                                '***la modifica comporta che l'orario sia in forma TimeString e non DateTimeString
                                'SE VIENE PASSATO .89 LO CONVERTE IN ORA.
                                Dim TempDate As String = Conv(Value, VariantType.String)
                                If InStr(TempDate, ".") > 0 Then
                                    TempDate = TempDate.Replace(".", ":")
                                    Value = TempDate
                                End If
                                'GESTYord,GESTYhre,GESTYmin sono campi dataora inizializzati con '01.00' e convertiti in '01/01/1900 00:01' e devono essere castati a caratteri
                                If Value = "" Then
                                    Value = "01/01/1900"
                                End If
                            End If
                            DtaReturn = Value
                        Catch ex As Exception
                            ' Each stage that fails leaves its own marker: 2 January here, 3
                            ' January for the English pass, 4 January for the SQL pass.
                            DtaReturn = #1/2/1900#
                        End Try
                        '*******************************************************************************************
                        '02 02 04 SE IL SEPARATORE PER LA FORMATTAZIONE DELLA DATA E' IL PUNTO , E' STATO IMPOSTATO IL SEPARATORE 
                        ' : NELLA MASCHERA DI INPUT GESTISCO IN MODO SPECIFICO DTA e DAT_FINE IN HOTEL SUITE
                        '*******************************************************************************************
                        Try
                            ' For English cultures, text input is split at the first two slashes
                            ' and its day, month and year parts are put back together and
                            ' converted again.
                            If Mid(GBLPERS_CULTURE, 1, 2) = "en" Then
                                If ValueType = CONVSQL_CHAR Then
                                    Dim Pos As Integer = InStr(1, Value, "/")
                                    Dim PosMese As Integer
                                    Dim NewDateString As String
                                    If Pos > 0 Then
                                        PosMese = InStr(Pos + 1, Value, "/")
                                        If PosMese > 0 Then
                                            NewDateString = Mid(Value, 1, Pos - 1) & "/" & Mid(Value, Pos + 1, PosMese - Pos - 1) & "/" & Mid(Value, PosMese + 1)
                                            DtaReturn = NewDateString
                                        End If
                                    End If
                                    ' A dot is turned into a colon and the value is converted once
                                    ' more; this runs after the slash step, so it wins when both
                                    ' are present.
                                    Pos = InStr(1, Value, ".")
                                    If Pos > 0 Then
                                        NewDateString = Mid(Value, 1, Pos - 1) & ":" & Mid(Value, Pos + 1)
                                        DtaReturn = NewDateString
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            DtaReturn = #1/3/1900#
                        End Try
                        '**********************************************************************
                        'CONVERSIONE DELI VALORI PROVENIENTI DAL MOTORE SQL
                        '**********************************************************************
                        Try
                            ' Only a result still in 1900, default or marker, is retried. Text
                            ' longer than 15 characters, the length of a full SQL date string,
                            ' goes to ConvDataSetDateToDate.
                            If DtaReturn.Year = 1900 Then
                                If ValueType = CONVSQL_CHAR Then
                                    Dim ConvDataSet As String
                                    ConvDataSet = Conv(Value, VariantType.String)
                                    'SE E' LA STRINGA RITORNATA CON SQLSERVER
                                    'quindi ha fatto il test con la lunghezza
                                    If ConvDataSet.Length > 15 Then
                                        DtaReturn = ConvDataSetDateToDate(ConvDataSet)
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            DtaReturn = #1/4/1900#
                        End Try
                        Return DtaReturn
                    Catch
                        Return CDate("01/01/1900")
                    End Try
                Catch
                    Return CDate("01/01/1900")
                End Try
            Case VariantType.Integer
                Try
                    If ValueType = "NOTHING" Then
                        Return 0
                    End If
                    ' Text for every numeric target is first passed through ConvSN, then cast; any
                    ' failure returns 0.
                    If ValueType = CONVSQL_CHAR Then
                        Return CInt(ConvSN(Value))
                    End If
                    Return CInt(Value)
                Catch
                    Return 0
                End Try
            Case VariantType.Long
                Try
                    If ValueType = "NOTHING" Then
                        Return 0
                    End If
                    If ValueType = CONVSQL_CHAR Then
                        Return CLng(ConvSN(Value))
                    End If
                    Return CLng(Value)
                Catch
                    Return 0
                End Try
            Case VariantType.Single
                Try
                    If ValueType = "NOTHING" Then
                        Return 0
                    End If
                    If ValueType = CONVSQL_CHAR Then
                        Return CSng(ConvSN(Value))
                    End If
                    ' Non-text floating values go through Arrotonda before the cast, so runs like
                    ' 0.29999 are snapped first.
                    Return CSng(Arrotonda(Value))
                Catch
                    Return 0
                End Try
            Case VariantType.Double
                Try
                    If ValueType = "NOTHING" Then
                        Return 0
                    End If
                    If ValueType = CONVSQL_CHAR Then
                        Return CDbl(ConvSN(Value))
                    End If
                    Return CDbl(Arrotonda(Value))
                Catch
                    Return 0
                End Try
            Case VariantType.Currency, VariantType.Decimal
                Try
                    If ValueType = "NOTHING" Then
                        Return 0
                    End If
                    If ValueType = CONVSQL_CHAR Then
                        ' Text is returned straight from ConvSN without a CDec cast, unlike the
                        ' other numeric branches.
                        Return ConvSN(Value)
                    End If
                    Return CDec(Value)
                Catch
                    Return 0
                End Try
            Case VariantType.Boolean
                Try
                    If ValueType = "NOTHING" Then
                        ' Null gives the Integer 0, not False, so callers receive a number in the
                        ' Object.
                        Return 0
                    Else
                        Return CBool(Value)
                    End If
                Catch
                    Return 0
                End Try
            Case Else
                Try
                    If ValueType = "NOTHING" Then
                        Return ""
                    Else
                        ' Unlisted target types return the value itself unchanged; only null and
                        ' DBNull become "".
                        Return Value
                    End If
                Catch
                    Return ""
                End Try
        End Select
    End Function

    Public Function Arrotonda(ByVal ValueIN As Object) As Decimal
        ' Conv turns null, DBNull and failed casts into 0, so the rounding below always starts
        ' from a Decimal.
        Dim Value As Decimal = CDec(Conv(ValueIN, VariantType.Decimal))
        Try
            'Converto in una stringa
            Dim StringaNum As String = Conv(Value, VariantType.String)
            'Cerco la virgola decimale
            Dim Pos As Integer = InStr(StringaNum, CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            If Pos > 0 Then
                'Cerco il primo range di 4 9 consecutivi o 4 0 consecutivi
                Dim Pos2 As Integer = InStr(Pos, StringaNum, "9999")
                If Pos2 = 0 Then
                    Pos2 = InStr(Pos, StringaNum, "0000")
                End If
                'C'è un range di 4 numeri uguali?
                If Pos2 > 0 Then
                    'Ottengo lo step di arrotondamento
                    Dim Step1 As Single = 1
                    ' The loop count is the number of decimals before the run, and it sets the
                    ' step. For "1.23999" with "." as separator, Pos is 2 and Pos2 is 5, so the
                    ' loop runs twice and the step is 0.01.
                    For i As Integer = 1 To (Pos2 - (Pos + 1))
                        Select Case i
                            Case 1
                                Step1 = 0.1
                            Case 2
                                Step1 = 0.01
                            Case 3
                                Step1 = 0.001
                            Case 4
                                Step1 = 0.0001
                            Case 5
                                Step1 = 0.00001
                            Case Else
                                ' Past five decimals each further position divides the step by
                                ' ten.
                                Step1 = Step1 / 10
                        End Select
                    Next
                    'Arrotondo
                    Value = Arrotonda(CDbl(Value), Step1)
                End If
            End If
        Catch ex As Exception
        End Try
        ' Any failure while snapping keeps the Decimal from Conv unchanged.
        Return CDec(Value)
    End Function

End Module
