' Turns internal error codes into Italian descriptions and reports errors. UnExpectedError and
' ScriviLogCatturandoUltimoErrore collect the exception message, source, stack traces and inner
' exception, taken from a passed exception, the VB Err object or the web server's last error. They
' format this through OutMsgErr and write it to the log. ManagedInternalError builds a translated
' user message for expected failures, and how any message is shown depends on the host: web page,
' desktop, web service or job. LoadDescError supplies the description text in every message, and
' most of the reporting code sits in Try blocks whose failures are swallowed.
Imports System.Web

Public Class Errore

    ''' <summary>
    ''' Maps an ErrInt code to its fixed Italian description with independent If tests, so every
    ''' test runs even after a match. A code with no matching line returns the initial empty string.
    ''' For example, ErrInt.NoPrinter yields "Stampante non trovata". Called by OutMsgErr,
    ''' UnExpectedError and ManagedInternalError.
    ''' </summary>
    Public Function LoadDescError(ErrIn As ErrInt) As String
        Dim ErrB As String = ""

        If ErrIn = ErrInt.NoErr Then ErrB = "Nessun Errore"
        If ErrIn = ErrInt.Generic Then ErrB = "Errore Generico"
        If ErrIn = ErrInt.NoVerify Then ErrB = "Verifica non superata"
        If ErrIn = ErrInt.NoValidate Then ErrB = "Validazione non superata"
        If ErrIn = ErrInt.NoConfSetting Then ErrB = "Si è verificato un errore durate il settaggio della configurazione base"
        If ErrIn = ErrInt.NoWebPageSetting Then ErrB = "La Pagina deve essere indicata per le applicazioni Web"
        If ErrIn = ErrInt.NoPrinter Then ErrB = "Stampante non trovata"
        If ErrIn = ErrInt.NoPrinterPDF Then ErrB = "Non è stato generato il file PDF ( font inesistente, .. )"
        If ErrIn = ErrInt.NoOpenForm Then ErrB = "Errore durante l'apertura di una form"
        If ErrIn = ErrInt.NoTranslate Then ErrB = "Traduzione non eseguita"
        If ErrIn = ErrInt.NoCast Then ErrB = "Conversione non eseguita"
        If ErrIn = ErrInt.NoPermission Then ErrB = "Requisiti insufficienti per eseguire l'operazione"

        If ErrIn = ErrInt.Developer Then ErrB = "Errore imprevisto"

        If ErrIn = ErrInt.IO_InputNotFound Then ErrB = "Stream Input non trovato"
        If ErrIn = ErrInt.IO_OutputNotWrite Then ErrB = "Stream Output non scritto"
        If ErrIn = ErrInt.IO_InputNotRead Then ErrB = "Stream Input non letto"

        If ErrIn = ErrInt.DbConnectionFailed Then ErrB = "Connesione fallita"
        If ErrIn = ErrInt.DbConnectionNotOpen Then ErrB = "Connesione non aperta"
        If ErrIn = ErrInt.DbConnectionNotClose Then ErrB = "Connesione non chiusa"
        If ErrIn = ErrInt.DbTableNotOpen Then ErrB = "Tabella non aperta"
        If ErrIn = ErrInt.DbFieldNotFind Then ErrB = "Campo non trovato"

        If ErrIn = ErrInt.DbCommandFailed Then ErrB = "Fallito Comando"
        If ErrIn = ErrInt.DbSelectFailed Then ErrB = "Fallita Select"
        If ErrIn = ErrInt.DbInsertFailed Then ErrB = "Fallita Insert"
        If ErrIn = ErrInt.DbUpdateFailed Then ErrB = "Fallita Update"
        If ErrIn = ErrInt.DbDeleteFailed Then ErrB = "Fallita Delete"
        If ErrIn = ErrInt.DbSelectDetailsFailed Then ErrB = "Fallita Select Su Dettagli"
        If ErrIn = ErrInt.DbInsertDetailsFailed Then ErrB = "Fallita Insert Su Dettagli"
        If ErrIn = ErrInt.DbUpdateDetailsFailed Then ErrB = "Fallita Update Su Dettagli"
        If ErrIn = ErrInt.DbDeleteDetailsFailed Then ErrB = "Fallita Delete Su Dettagli"
        If ErrIn = ErrInt.DbUpdatePropertyDetailsFailed Then ErrB = "Fallita aggiornamento/calcolo delle proprietà Dettagli"
        If ErrIn = ErrInt.ModifyDBNotAllowed Then ErrB = "Modifica al DB non consentita"

        If ErrIn = ErrInt.DbTransactionNotAllowed Then ErrB = "Transazione non aperta"
        If ErrIn = ErrInt.DbTransactionInsertFailed Then ErrB = "Transazione di inserimento righe fallita"


        If ErrIn = ErrInt.Stream_Generico Then ErrB = "Errore su Stream (file ASCII)"
        If ErrIn = ErrInt.Stream_NoRead Then ErrB = "Lettura impossibile dello Stream"
        If ErrIn = ErrInt.Stream_Nowrite Then ErrB = "Scrittura impossibile dello Stream"

        If ErrIn = ErrInt.ZipFile_NotFound Then ErrB = "File Compresso (Zip) non trovato"
        If ErrIn = ErrInt.ZipFile_NotCreate Then ErrB = "File Compresso (Zip) non creato"
        If ErrIn = ErrInt.ZipFile_AlreadyExist Then ErrB = "File Compresso (Zip) già esitente"
        If ErrIn = ErrInt.Directory_NotFound Then ErrB = "Cartella non trovata"
        If ErrIn = ErrInt.Directory_NotCreate Then ErrB = "Cartella non creata"

        If ErrIn = ErrInt.DataGrid_Generico Then ErrB = "Errore sul DataGrid"
        If ErrIn = ErrInt.DataGrid_NoWriteMaster Then ErrB = "Fallita Update Del dataGrid"
        If ErrIn = ErrInt.DataGrid_NoMasterTable Then ErrB = "Non è stata indicata la Tabella gestita"
        If ErrIn = ErrInt.DataGrid_NoMasterWhere Then ErrB = "Non è stata indicata o non è valida causale di selezione"
        If ErrIn = ErrInt.DataGrid_NoOrderBy Then ErrB = "La colonna non è ordinabile"

        If ErrIn = ErrInt.Comm_Generic Then ErrB = "Comnicazione fallita"
        If ErrIn = ErrInt.Comm_MailNotSend Then ErrB = "Invio Mail Fallita"


        Return ErrB
    End Function

    ' The WPF window stands apart, so that errors are reported where WPF is missing.
    Private Function UnExpectedError_MasterWindowName() As String
        ' Stays empty when no master window is set, so the application part of the report is then
        ' only the exception source appended later.
        Dim ApplicationStr As String = ""
        If Not IsNothing(GlobalF35.WPF_MASTER_WINDOW) Then
            ApplicationStr = GlobalF35.WPF_MASTER_WINDOW.Name
        End If
        Return ApplicationStr
    End Function

    ''' <summary>
    ''' Reports an unexpected error: it gathers details, builds the report text with OutMsgErr, and
    ''' optionally shows it. It always writes the report to the log, and returns ErrorInt unchanged
    ''' even when reporting itself fails, so the call can be used directly as a return value.
    ''' </summary>
    Public Function UnExpectedError(ErrorInt As ErrInt, Optional MsgPlus As String = "", Optional ImportEx As System.Exception = Nothing, Optional ShowStackTrace As Boolean = True, Optional ShowError As Boolean = False) As ErrInt
        Try

            Dim NumErr As Int32 = 0
            Dim DescErr As String = ""
            Dim ApplicationStr As String = ""

            ' A failure while reading the master window name must not stop the report, so it is
            ' swallowed and ApplicationStr stays empty.
            Try
                ApplicationStr = UnExpectedError_MasterWindowName()
            Catch ex As Exception
            End Try


            Dim StrExStackTrace As String = ""
            Dim StrExInnerException As String = ""
            ' A passed exception takes precedence over the VB Err object. Its message, source,
            ' stack trace and inner exception fill the report, while the number still comes from
            ' Err.Number.
            If Not ImportEx Is Nothing Then
                NumErr = Err.Number
                DescErr = ImportEx.Message
                'catturo i dati di Source e sorgente dell'errore Inatteso
                ApplicationStr += " " & ImportEx.Source
                StrExStackTrace = ImportEx.StackTrace
                If Not ImportEx.InnerException Is Nothing Then
                    StrExInnerException = ImportEx.InnerException.ToString
                End If
            Else
                ' Without a passed exception, details come from Err only when its number is
                ' positive; otherwise the report carries just the internal code and MsgPlus.
                If Err.Number > 0 Then
                    NumErr = Err.Number
                    DescErr = Err.Description
                    Dim ErroreEx As System.Exception = Err.GetException
                    ApplicationStr += " " & ErroreEx.Source
                    StrExStackTrace = ErroreEx.StackTrace
                    If Not ErroreEx.InnerException Is Nothing Then
                        StrExInnerException = ErroreEx.InnerException.ToString
                    End If
                End If
            End If


            Dim StrStackTrace As String = ""
            ' Environment.StackTrace is where the report is being produced, not where the
            ' exception was thrown. ShowStackTrace only blanks this one, and the exception's own
            ' stack trace is still kept.
            StrStackTrace = Environment.StackTrace
            If Not ShowStackTrace Then StrStackTrace = ""

            ' The formatted text is built once and used for the web redirect, the log entry and
            ' nothing else. The desktop message box assembles its own shorter text below.
            Dim OutMsgErrStr As String = OutMsgErr(ErrorInt, MsgPlus, NumErr, DescErr, ApplicationStr, StrStackTrace, StrExStackTrace, StrExInnerException)


            If ShowError Then
                ' On the web, the report goes to Inform.aspx as query values: the message is
                ' URL-encoded, then the whole URL is path-encoded. Redirect with False plus
                ' CompleteRequest ends the request without the thread abort that an ending
                ' redirect raises. Any failure here is ignored.
                If IsWebProject() Then
                    Try
                        Dim httpWithVars As String = "Inform.aspx?ApplName=" & APPLICATION_NAME
                        httpWithVars = httpWithVars & "&err=" & ErrorInt.ToString
                        httpWithVars = httpWithVars & "&msg=" & HttpContext.Current.Server.UrlEncode(OutMsgErrStr)
                        httpWithVars = HttpContext.Current.Server.UrlPathEncode(httpWithVars)
                        HttpContext.Current.Response.Redirect(httpWithVars, False)
                        HttpContext.Current.ApplicationInstance.CompleteRequest()
                    Catch
                    End Try
                Else
                    ' The desktop message box shows the exception description and number, the
                    ' internal code with its numeric hash and description, MsgPlus, and the
                    ' current stack trace (empty when ShowStackTrace is False).
                    Dim MsgBoxStr As String = ""
                    MsgBoxStr = MsgBoxStr & Traduci("Attenzione !!") & vbCrLf
                    MsgBoxStr = MsgBoxStr & "Errore inaspettato : " & DescErr & " (" & NumErr & ")" & vbCrLf
                    MsgBoxStr = MsgBoxStr & "Errore Interno : " & ErrorInt.ToString & " (" & ErrorInt.GetHashCode & ") - " & LoadDescError(ErrorInt) & vbCrLf
                    If MsgPlus <> "" Then
                        MsgBoxStr += MsgPlus + vbCrLf
                    End If
                    MsgBoxStr += vbCrLf
                    MsgBoxStr += StrStackTrace + vbCrLf + vbCrLf
                    MsgBoxStr += "Maggiori Informazioni sono disponibili sul LogFile."
                    MsgBox(MsgBoxStr, MsgBoxStyle.Critical, "Notifica UnExpectedError")

                End If


            End If

            'scrive log
            Dim OLogApp As New Log(OutMsgErrStr, Log.LogType.LTUnexpectedError)

            ' The log entry above is written whatever ShowError is. The extra write through
            ' DBFunct happens only for web projects with ShowError set and the GNDBSERVICE trace
            ' flag on.
            If ShowError Then
                If IsWebProject() Then
                    Try
                        If APPLICATION_TRACEERROR_GNDBSERVICE Then
                            Dim ToWriteStr As String = ""
                            ' The text sent is MsgPlus passed through SOSTSTRINGA with vbCrLf and
                            ' an empty string. It falls back to DescErr treated the same way when
                            ' that result converts to an empty string.
                            ToWriteStr = SOSTSTRINGA(MsgPlus, vbCrLf, "")
                            If Conv(ToWriteStr, VariantType.String, "") = "" Then
                                ToWriteStr = SOSTSTRINGA(DescErr, vbCrLf, "")
                            End If
                            DBFunct.GNWebService_WriteError(ApplicationStr, ErrorInt & "-" & LoadDescError(ErrorInt), ToWriteStr)
                        End If
                    Catch ex As Exception

                    End Try
                End If
            End If

            UnExpectedError = ErrorInt
        Catch
            UnExpectedError = ErrorInt
        End Try
    End Function

    ''' <summary>
    ''' Builds the multi-line report text. The Exception section, with source, inner exception and
    ''' exception stack trace, appears only when sDescErr is not empty; the current stack trace line
    ''' is always added. With NoPrinter and no other data, the output is the "Errore Interno" line,
    ''' a blank line and "StackTrace : ". On failure it returns an empty string.
    ''' </summary>
    Private Function OutMsgErr(ErrorInt As ErrInt, Optional MsgPlus As String = "", Optional iNumErr As Int32 = 0, Optional sDescErr As String = "", Optional sSource As String = "", Optional sStackTrace As String = "",
                               Optional sExStackTrace As String = "", Optional sInnerException As String = "") As String
        Try
            Dim ErrTxt As String = ""
            ErrTxt += "Errore Interno : " & ErrorInt.ToString & " (" & ErrorInt.GetHashCode & ") - " & LoadDescError(ErrorInt) + vbCrLf
            If MsgPlus <> "" Then
                ErrTxt += "  Descrizione Interna : " & MsgPlus + vbCrLf
            End If
            ErrTxt += vbCrLf
            If sDescErr <> "" Then
                ErrTxt += "Eccezione : " & sDescErr + " (" & iNumErr & ")" + vbCrLf
                If sSource <> "" Then
                    ErrTxt += "  Sorgente : " & sSource + vbCrLf
                End If
                If sInnerException <> "" Then
                    ErrTxt += "InnerException : " & sInnerException + vbCrLf
                End If
                If sExStackTrace <> "" Then
                    ErrTxt += "ExStackTrace : " & sExStackTrace + vbCrLf
                End If
                ErrTxt += vbCrLf
            End If
            ErrTxt += "StackTrace : " & sStackTrace + vbCrLf
            ErrTxt += vbCrLf
            OutMsgErr = ErrTxt
        Catch
            OutMsgErr = ""
        End Try
    End Function
    ''' <summary>
    ''' Shows a translated message for an expected error and optionally logs it. ErroreInt is an
    ''' Integer but is passed to LoadDescError and compared with ErrInt members, relying on implicit
    ''' conversion. TraceLog is forced False on web, web service and job hosts, so only desktop runs
    ''' can log.
    ''' </summary>
    Public Sub ManagedInternalError(Optional PageName As String = "", Optional Funzione As String = "", Optional ErroreInt As Integer = 0, Optional MsgErr As String = "", Optional LabelValidate As Object = Nothing, Optional TraceLog As Boolean = False)
        Dim msgErrStr As String = ""
        msgErrStr += Traduci("Attenzione !!") & vbCrLf
        msgErrStr = msgErrStr & Traduci("Si è verificato l'errore n.") & ErroreInt & " - " & LoadDescError(ErroreInt) & vbCrLf
        If Funzione <> "" Then msgErrStr = msgErrStr & Traduci("nella funzione") & " " & Funzione & vbCrLf
        If PageName <> "" Then msgErrStr = msgErrStr & Traduci("della pagina") & " " & PageName & vbCrLf

        msgErrStr = msgErrStr & vbCrLf
        ' DbConnectionNotOpen and DbSelectFailed get extra advice lines. The connection case also
        ' repeats the code, description, function and page on one line.
        If ErroreInt = ErrInt.DbConnectionNotOpen Then
            msgErrStr = msgErrStr & Traduci("Potrebbe essere in corso un aggiornamento di tabelle.") & vbCrLf
            msgErrStr = msgErrStr & Traduci("Si prega di attendere qualche secondo prima di continuare.") & vbCrLf
            msgErrStr = msgErrStr & vbCrLf
            msgErrStr = msgErrStr & ErroreInt & " - " & LoadDescError(ErroreInt) & " " & Traduci("nella funzione") & " " & Funzione & " " & PageName & vbCrLf
            msgErrStr = msgErrStr & vbCrLf
        End If
        If ErroreInt = ErrInt.DbSelectFailed Then
            msgErrStr = msgErrStr & Traduci("Potrebbe essere necessario disattivare dalle impostazioni la gestione delle TRANSAZIONI e la creazione di QUERY COMPLESSE.") & vbCrLf

            msgErrStr = msgErrStr & vbCrLf
        End If
        ' For code 3 the header built so far is discarded. Web output starts empty, and desktop
        ' output starts with the translated "Verifica non superata" line before MsgErr.
        If ErroreInt = 3 Then
            If IsWebProject() Then
                msgErrStr = ""      'non mostro messaggio in web
            Else
                msgErrStr = ""
                msgErrStr = msgErrStr & Traduci("Verifica non superata") & " :" & vbCrLf
            End If
        End If
        msgErrStr = msgErrStr & Traduci(MsgErr) & vbCrLf
        Try
            If IsWebProject() Then
                ' Without a label, a web request shows the message via Messaggio, except for
                ' DbConnectionNotOpen. That case returns at once, skipping both the message and
                ' the logging below.
                If IsNothing(LabelValidate) Then
                    Dim ErrorePresenteSuScript As Boolean = True
                    If ErroreInt = ErrInt.DbConnectionNotOpen Then Return
                    Messaggio(msgErrStr)
                Else
                    ' The label receives the raw MsgErr through late binding, not the translated
                    ' full message, so the header and advice lines are not shown there.
                    LabelValidate.text = MsgErr
                End If
                TraceLog = False
            Else
                If IsWebService() Then
                    TraceLog = False
                ElseIf IsJobProject() Then
                    TraceLog = False
                Else
                    ' Desktop messages are suppressed while APPLICATION_LOADING is set. MsgErr is
                    ' compared case-insensitively on its first 12 characters, which is the length
                    ' of "QUERY FAILED", to choose the Messaggio call with its fifth argument
                    ' True.
                    If Not APPLICATION_LOADING Then
                        If Left(UCase(MsgErr), 12) = "QUERY FAILED" Then
                            Messaggio(msgErrStr,, , , True)
                        Else
                            Messaggio(msgErrStr)
                        End If
                    End If
                End If
            End If
            ' Logging writes the full message and, when the GNDBSERVICE trace flag is on, sends
            ' Funzione, the code with its description, and MsgErr passed through SOSTSTRINGA.
            If TraceLog Then
                Dim OLogApp As New Log(msgErrStr, Log.LogType.LTManagedInternalError)
                If APPLICATION_TRACEERROR_GNDBSERVICE Then
                    MsgErr = SOSTSTRINGA(MsgErr, vbCrLf, "")
                    DBFunct.GNWebService_WriteError(Funzione, ErroreInt & "-" & LoadDescError(ErroreInt), MsgErr)
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Public entry point that only delegates to the private routine which logs the last error.
    ''' </summary>
    Public Sub ScriviLogDaGlobalAsax()
        ScriviLogCatturandoUltimoErrore()
    End Sub

    ''' <summary>
    ''' Logs the most recent error with fixed code 1. The number and description come from Err. The
    ''' exception comes from Server.GetLastError on the web, or from Err.GetException elsewhere.
    ''' </summary>
    Private Sub ScriviLogCatturandoUltimoErrore()
        Try
            Dim ErrType As Integer = 1
            Dim msgErrStr As String
            Dim NumErr As Int32 = 0
            Dim DescErr As String = ""
            Dim SourceStr As String = ""

            Dim StrStackTrace As String = ""
            Dim StrExStackTrace As String = ""
            Dim StrExInnerException As String = ""
            Dim StrAdditionalInfo As String = ""

            NumErr = Err.Number
            DescErr = Err.Description
            Dim ErroreEx As System.Exception
            If IsWebProject() Then
                Dim MyWebReqObj As HttpRequest = HttpContext.Current.Request
                Dim MyWebRespObj As HttpResponse = HttpContext.Current.Response
                Dim MyWebServerObj As HttpServerUtility = HttpContext.Current.Server
                Dim MyWebSessionObj As SessionState.HttpSessionState = HttpContext.Current.Session
                ' Request details (URL, referrer when present, user agent, client address) go into
                ' the MsgPlus slot of OutMsgErr, so they appear under "Descrizione Interna".
                StrAdditionalInfo += "URL: " & MyWebReqObj.Url.ToString() + vbCrLf
                If MyWebReqObj.UrlReferrer IsNot Nothing Then
                    StrAdditionalInfo += "Referer: " & MyWebReqObj.UrlReferrer.ToString + vbCrLf
                End If
                StrAdditionalInfo += "Browser: " & MyWebReqObj.UserAgent & vbCrLf
                StrAdditionalInfo += "IP: " & MyWebReqObj.UserHostAddress.ToString + vbCrLf

                ErroreEx = MyWebServerObj.GetLastError()
            Else
                ErroreEx = Err.GetException
            End If


            ' Source, stack trace and inner exception reach the log only if DescErr is not empty,
            ' because OutMsgErr prints that whole section only when sDescErr has text.
            If Not ErroreEx Is Nothing Then
                SourceStr = ErroreEx.Source
                StrExStackTrace = ErroreEx.StackTrace
                If Not ErroreEx.InnerException Is Nothing Then
                    StrExInnerException = ErroreEx.InnerException.ToString
                End If
            End If


            StrStackTrace = Environment.StackTrace

            msgErrStr = OutMsgErr(ErrType, StrAdditionalInfo, NumErr, DescErr, SourceStr, StrStackTrace, StrExStackTrace, StrExInnerException)



            ' Written as an error log entry, unlike UnExpectedError's entries. Any failure in this
            ' routine is swallowed.
            Dim OLogApp As New Log(msgErrStr, Log.LogType.LTError)

        Catch
            Dim strT As String = ""
        End Try

    End Sub

End Class
