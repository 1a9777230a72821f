Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Text
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Mail
Imports System.Net
Imports System.Net.Sockets
Imports System.Data.OleDb
Imports System.Timers

Partial Public Module [Global]


    ''' <summary>
    ''' Returns a one-item array whose item 0 is a status text built while talking POP3 to a
    ''' mailbox: it logs in, reads STAT, deletes messages 1 to MsgToDelete, then sends QUIT.
    ''' Connection and greeting failures are added to the text and the run goes on; any later
    ''' exception ends the run silently, and the text gathered so far is still returned.
    ''' </summary>
    Public Function DeleteMail(ByVal user As String, _
                                 ByVal Pass As String, _
                                 Optional ByVal hostPOP3 As String = "", _
                                 Optional ByVal MsgToDelete As Integer = 0) As String()
        ' Ritorna a seconda dei parametri lo stato dei messaggi di posta elettronica nella casella specificata

        'see also
        'ReadMail_GetResponse
        'ReadMail_SendCommand

        Dim msg As String
        ' Only index 0 is ever filled, with the status text.
        Dim retValue(0) As String
        '-----------------------------------------
        'perform checks
        If user = "" And GetGBL(COMPANY_EMAIL_USERNAME, "COMPANY_EMAIL_USERNAME") <> "" Then user = GetGBL(COMPANY_EMAIL_USERNAME, "COMPANY_EMAIL_USERNAME")
        ' A setting replaces an argument only when the argument is empty and the setting is not,
        ' so a non-empty argument always wins.
        If Pass = "" And GetGBL(COMPANY_EMAIL_PASSWORD, "COMPANY_EMAIL_PASSWORD") <> "" Then Pass = GetGBL(COMPANY_EMAIL_PASSWORD, "COMPANY_EMAIL_PASSWORD")
        ' The host is filled the same way. With an empty argument and an empty setting, Connect
        ' below fails and the failure is written into msg.
        If hostPOP3 = "" And GetGBL(COMPANY_POP3, "COMPANY_POP3") <> "" Then hostPOP3 = GetGBL(COMPANY_POP3, "COMPANY_POP3")

        'carrico la lista delle MSG da eliminare
        '-----------------------------------------

        msg = ""
        ' Exceptions raised after this point, including those from commands sent after a failed
        ' connect or login, end here. The session is then left without QUIT.
        Try

            Dim nStream As System.IO.Stream = Nothing
            Dim sResponse As String
            Dim tclient As New TcpClient
            Dim sSplit() As String
            Dim lc As Integer
            Dim sState As String
            ' A port of 0 means no setting, and 110 is used instead.
            Dim Porta As Integer = GetCOMPANY_POP3PORT()
            If Porta = 0 Then Porta = 110

            'connect via TCP to the POP3 server, on the port of the settings (110 when none is set)
            '===================================
            Try
                ' A failure here is only recorded in msg. The calls that follow still run and
                ' raise on the unconnected client, which leads to the outer Catch.
                tclient.Connect(hostPOP3, Porta)
            Catch ex As Exception
                msg = msg & "Errore nella connessione all'host: " & hostPOP3 & " (porta " & Porta & ")" & vbCrLf _
                    & "L'errore riportato è: " & ex.Message & vbCrLf _
                    & "Controlla e riprova" & vbCrLf
            End Try

            'Ottengo la prima risposta dal server POP3:
            '============================================
            Try
                ' GetStream raises when the client is not connected; that case is caught just
                ' below.
                nStream = tclient.GetStream
                ' 995 is POP3 over TLS: the session, user and password included, runs inside it.
                If Porta = 995 Then
                    ' AuthenticateAsClient checks the server certificate against hostPOP3. A
                    ' mismatch raises, is caught below, and later commands then run on the wrapped
                    ' stream.
                    nStream = New System.Net.Security.SslStream(nStream)
                    CType(nStream, System.Net.Security.SslStream).AuthenticateAsClient(hostPOP3)
                End If
                ' The greeting is read and dropped. It must be consumed before USER is sent, so
                ' that each later read returns the reply to its own command.
                sResponse = ReadMail_GetResponse(tclient, nStream)
            Catch ex As Exception
                msg = msg & "Si è verificato un errore!" & vbCrLf
            End Try

            'ora mi collego al server utilizzando il nome utente e la password:
            '==================================================================
            sResponse = ReadMail_SendCommand(tclient, nStream, "user " & user & vbCrLf)
            ' The reply to USER is overwritten here; only the reply to PASS is tested below.
            sResponse = ReadMail_SendCommand(tclient, nStream, "pass " & Pass & vbCrLf)


            'Adesso mi dovrei collegare (se tutto va bene):
            '==============================================
            If Left(sResponse, 4) = "-ERR" Then
                ' After this branch closes the client, the STAT command below raises and control
                ' reaches the outer Catch. The login error text already in msg is still returned.
                msg = msg & "Errore  nel collegamento dell'utente; controlla i dati e riprova" & vbCrLf
                msg = msg & sResponse & vbCrLf
                sResponse = ReadMail_SendCommand(tclient, nStream, "QUIT" & vbCrLf)
                tclient.Close()
            Else
                ' A blank line follows, separating the login line from the counts.
                msg = msg & "Utente correttamente collegato" & vbCrLf & vbCrLf
            End If


            'Ora recuperiamo la dimensione della posta, quanti messaggi ci sono e la loro dimensione:
            '========================================================================================
            sResponse = ReadMail_SendCommand(tclient, nStream, "stat" & vbCrLf)
            ' A STAT reply has the form "+OK count size". For example, "+OK 3 5120" followed by
            ' CRLF gives sSplit(1) = "3" and sSplit(2) = "5120" plus CRLF, and the CRLF is
            ' stripped below.
            sSplit = Split(sResponse, " ")
            ' A reply with no second field, or one that is not numeric, makes this line or CInt
            ' raise, which ends the run in the outer Catch.
            sState = sSplit(1)
            ' An empty mailbox adds no count line to the text.
            If CInt(sState) > 0 Then
                msg = msg & "Ci sono " & sState & " messaggi per un totale di " _
                    & Replace(sSplit(2), vbCrLf, "") & "bytes" & vbCrLf
            End If

            'Cancello i messaggi richiesti ...
            '=================================
            For lc = 1 To MsgToDelete Step 1
                ' Messages are addressed by their POP3 number, starting at 1. With the default
                ' MsgToDelete of 0 the loop does not run.
                sResponse = ReadMail_SendCommand(tclient, nStream, "DELE " & lc & vbCrLf)
                sResponse = ReadMail_SendCommand(tclient, nStream, "DELE " & lc & vbCrLf)
                ' This line is written without looking at the server's reply.
                sResponse = "Il messaggio Numero: " & lc & " e' stato cancellato"
                msg = msg & sResponse & vbCrLf
            Next

            'last: non forgettare to disconnect from server:
            '================================================
            sResponse = ReadMail_SendCommand(tclient, nStream, "QUIT" & vbCrLf)
            ' Under POP3, messages marked by DELE are removed only when the session ends with
            ' QUIT, so this command is what makes the deletions final.
            tclient.Close()
        Catch ex As Exception

        End Try

        'return string array with mail status
        '=====================================
        retValue(0) = Conv(msg, VariantType.String, "")
        ' Conv turns the collected text into a String, with "" as the fallback value.
        Return retValue
        '-----------------------------------------
        'retValue(0) sarà il messaggio di stato
    End Function
    ''' <summary>
    ''' Makes one Read on the stream and converts the result with ConvByteArrayStr. A reply that
    ''' arrives in more than one piece is returned only as far as the first Read delivered.
    ''' NetStream is passed ByRef but is not reassigned here.
    ''' </summary>
    Private Function ReadMail_GetResponse(ByVal TcpC As TcpClient, ByRef NetStream As System.IO.Stream) As String
        Dim sRes As String
        ' A VB array declared with upper bound n has n+1 elements, so the buffer is one byte
        ' longer than ReceiveBufferSize.
        Dim bStr(TcpC.ReceiveBufferSize) As Byte

        ' The number of bytes read is not kept, so the whole buffer, including bytes the Read did
        ' not fill, goes to the conversion.
        NetStream.Read(bStr, 0, CInt(bStr.Length))
        sRes = ConvByteArrayStr(bStr)
        Return sRes
    End Function
    ''' <summary>
    ''' Every command is written and then followed by exactly one response read. This pairing keeps
    ''' each caller's reply matched to the command it sent.
    ''' </summary>
    Private Function ReadMail_SendCommand(ByVal TcpC As TcpClient, ByRef NetStream As System.IO.Stream, ByVal sToSend As String) As String

        Dim bToSend As Byte()

        ' The command text, with its CRLF already added by the caller, is turned into bytes by
        ' ConvSByteArray.
        bToSend = ConvSByteArray(sToSend)
        NetStream.Write(bToSend, 0, CInt(bToSend.Length))

        Return ReadMail_GetResponse(TcpC, NetStream)
        '---------------
    End Function


    ''' <summary>
    ''' Wraps one optional attachment path into the array form and delegates all work to the array
    ''' overload. The argument passed in place of NOT_USED_bConnSSL_PEC is always False.
    ''' </summary>
    Public Function InvioEMail(ByVal SendFrom As String, _
                       ByVal SendTo As String, _
                       ByVal Subject As String, _
                       ByVal Body As String, _
                       Optional ByVal SMTP As String = "", _
                       Optional ByVal UserName As String = "", _
                       Optional ByVal Password As String = "", _
                       Optional ByVal AttachedFileName As String = "", _
                       Optional ByVal AutoReceiveInBCC As Boolean = False, _
                       Optional ByVal ReqMsgConf As Boolean = False, _
                       Optional ByVal ReqFormPrimaInvio As Boolean = False, _
                       Optional ByVal BodyFormatHTML As Boolean = False, _
                       Optional ByVal FileBody As String = "", _
                       Optional ByVal EncodingUTF8 As Boolean = False, _
                       Optional ByVal Priority As Net.Mail.MailPriority = Net.Mail.MailPriority.Normal, _
                       Optional ByVal ServerPortNumber As Integer = 0, _
                       Optional ByVal NOT_USED_bConnSSL_PEC As Boolean = False, _
                       Optional ByVal bRicevutaDiRitorno As Boolean = False, _
                       Optional ByVal iStream As System.IO.Stream = Nothing, _
                       Optional ByVal iStreamFileName As String = "") As Long

        Dim AttachedFileNames() As String
        ' An empty name gives an array with only index 0. The attachment loops, which start at
        ' index 1, then run zero times.
        If AttachedFileName = "" Then
            ReDim AttachedFileNames(0)
        Else
            ' The path goes at index 1, and index 0 stays empty, matching the 1-based loops of the
            ' array overload.
            ReDim AttachedFileNames(1)
            AttachedFileNames(1) = AttachedFileName
        End If

        ' The array in the fifth position is what selects the array overload. The result is that
        ' overload's ErrInt code.
        InvioEMail = InvioEMail(SendFrom, SendTo, Subject, Body, AttachedFileNames, SMTP, UserName, Password,
                                                            AutoReceiveInBCC, ReqMsgConf, ReqFormPrimaInvio, BodyFormatHTML,
                                                            FileBody, EncodingUTF8, Priority, ServerPortNumber, False, bRicevutaDiRitorno,
                                                            iStream, iStreamFileName)
    End Function

    ''' <summary>
    ''' Sends one plain message through SmtpClient with SSL turned on and explicit credentials.
    ''' There is no fallback and no catching, so any send error reaches the caller.
    ''' </summary>
    Public Sub InvioEMail_TestConNetMail(ByVal SendFrom As String,
                                         ByVal SendTo As String,
                                         ByVal Subject As String,
                                         ByVal Body As String,
                                         ByVal AttachedFileName As String,
                                         Optional ByVal SMTP As String = "",
                                         Optional ByVal ServerPortNumber As Integer = 465, _
                                         Optional ByVal UserName As String = "",
                                         Optional ByVal Password As String = "")

        Dim message = New MailMessage
        message.From = New MailAddress(SendFrom)
        message.To.Add(New MailAddress(SendTo))
        message.Subject = Subject
        message.Body = Body
        '--------------------------
        Dim oSmtp = New SmtpClient(SMTP, ServerPortNumber)
        ' EnableSsl is set on every call, whatever port is passed.
        oSmtp.EnableSsl = True
        oSmtp.Port = ServerPortNumber
        Dim credential = New NetworkCredential(UserName, Password)
        ' UseDefaultCredentials is set to False before Credentials is assigned. Setting it
        ' afterwards would clear the credentials just assigned.
        oSmtp.UseDefaultCredentials = False
        oSmtp.Credentials = credential
        '--------------------------
        oSmtp.Send(message)
    End Sub

    Public Sub TestInvioEmailConServicePointManager()
        ' ServicePointManager.SecurityProtocol is process-wide, so this choice applies to every
        ' later connection in the process that relies on it.
        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls
    End Sub
    ''' <summary>
    ''' Maps a setting name onto the process-wide ServicePointManager protocol. Each case replaces
    ''' the value rather than adding a flag. An empty or unknown name, for example "SSL", leaves the
    ''' current value as it is.
    ''' </summary>
    Public Sub SetSecurityProtocol(ByVal wSecurityProtocol_Name As String)
        'http://stackoverflow.com/questions/28286086/servicepointmanager-securityprotocol-tls-1-2-is-not-supported
        'Use (System.Net.SecurityProtocolType.Tls12)
        'System.Security.Authentication.SslProtocols.Tls12

        'SecurityProtocolType.Ssl3 orig
        '                    .Tls	
        '                    .Tls11	
        '                    .Tls12
        Select Case wSecurityProtocol_Name
            Case "SSL 3.0" : System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3
            Case "TLS 1.0" : System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls
            Case "TLS 1.1" : System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls11
            ' Both spellings, with and without the space, select TLS 1.2.
            Case "TLS 1.2", "TLS1.2" : System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        End Select
    End Sub
    ''' <summary>
    ''' Resolves the security settings, then fills any missing server, port and credentials from the
    ''' company settings. It either delegates to the System.Web.Mail path or builds a
    ''' System.Net.Mail message and sends it. On failure it falls back by context: job and
    ''' web-service runs log and return Comm_MailNotSend; web projects try InvioEMail_Form; other
    ''' runs list the attachments in the body, show a diagnostic and open the form. The return value
    ''' is an ErrInt code.
    ''' </summary>
    Public Function InvioEMail(ByVal SendFrom As String, _
                       ByVal SendTo As String, _
                       ByVal Subject As String, _
                       ByVal Body As String, _
                       ByVal AttachedFileName() As String, _
                       Optional ByVal SMTP As String = "", _
                       Optional ByVal UserName As String = "", _
                       Optional ByVal Password As String = "", _
                       Optional ByVal AutoReceiveInBCC As Boolean = False, _
                       Optional ByVal ReqMsgConf As Boolean = False, _
                       Optional ByVal ReqFormPrimaInvio As Boolean = False, _
                       Optional ByVal BodyFormatHTML As Boolean = False, _
                       Optional ByVal FileBody As String = "", _
                       Optional ByVal EncodingUTF8 As Boolean = False, _
                       Optional ByVal Priority As Net.Mail.MailPriority = Net.Mail.MailPriority.Normal, _
                       Optional ByVal ServerPortNumber As Integer = 0, _
                       Optional ByVal NOT_USED_bConnSSL_PEC As Boolean = False, _
                       Optional ByVal bRicevutaDiRitorno As Boolean = False, _
                       Optional ByVal iStream As System.IO.Stream = Nothing, _
                       Optional ByVal iStreamFileName As String = "") As Long
        'NB : il File Body non e' utilizzato per DEL ASP
        '     Lo leggo e lo inserisco nel BODY

        '======================================================================================
        'http://www.pcreview.co.uk/forums/mail-server-protocol-out-31-a-t1027831.html
        'ports:( 587 outgoing ) or (465 outgoing) or (993 Mail Protocol)
        '======================================================================================

        Dim Att As Net.Mail.Attachment
        Dim CurrentMailMessage As System.Net.Mail.MailMessage
        Dim i As Integer

        ' Used only when the send is delegated to InvioEMail_ConSystemWebMail, and only when that
        ' happens.
        Dim bConnSSL_PEC As Boolean = False
        ' This flag decides EnableSsl below. It stays True except for the setting named in the
        ' second Case label.
        Dim bIsTLS1_2 As Boolean = True

        ' The company SSL flag can only turn this on; nothing in this function turns it off again.
        If GetCOMPANY_EMAIL_USACONNSSL_PEC() Then bConnSSL_PEC = True
        Dim sSecurityProtocol As String = GetCOMPANY_EMAIL_SECURITY_PROTOCOL()
        Select Case sSecurityProtocol
            Case "SSL" : bConnSSL_PEC = True
            ' Example: that setting becomes "TLS 1.2" for SetSecurityProtocol, but EnableSsl stays
            ' False. The "SSL" case turns on the flag used by the System.Web.Mail path, and its
            ' name matches no case in SetSecurityProtocol.
            Case "Aruba TLS 1.2" : sSecurityProtocol = "TLS 1.2" : bIsTLS1_2 = False
        End Select
        ' This is applied before either send path, so it also affects the System.Web.Mail path.
        SetSecurityProtocol(sSecurityProtocol)

        Try
            '-----------------------------
            If UserName = "" And GetCOMPANY_EMAIL_USERNAME() <> "" Then UserName = GetCOMPANY_EMAIL_USERNAME()
            If Password = "" And GetCOMPANY_EMAIL_PASSWORD() <> "" Then Password = GetCOMPANY_EMAIL_PASSWORD()
            If SMTP = "" And GetCOMPANY_SMTP() <> "" Then SMTP = GetCOMPANY_SMTP()
            If ServerPortNumber = 0 And GetCOMPANY_SMTPPORT() <> 0 Then ServerPortNumber = GetCOMPANY_SMTPPORT()
            If InStr(UserName, "@") > 0 Then SendFrom = UserName

            ' The System.Web.Mail setting, or port 465, sends through InvioEMail_ConSystemWebMail
            ' and returns its code unchanged. iStream and iStreamFileName are not passed on, so a
            ' stream attachment is not included on that path.
            If GetCOMPANY_EMAIL_USA_SYSTEM_WEB_MAIL() Or ServerPortNumber = 465 Then
                InvioEMail = InvioEMail_ConSystemWebMail(SendFrom, SendTo, Subject, Body, AttachedFileName,
                                                         SMTP, UserName, Password,
                                                         AutoReceiveInBCC, ReqMsgConf, ReqFormPrimaInvio, BodyFormatHTML,
                                                         FileBody, EncodingUTF8, Priority, ServerPortNumber, bConnSSL_PEC, bRicevutaDiRitorno)
                Exit Function
            End If

            CurrentMailMessage = New System.Net.Mail.MailMessage

            CurrentMailMessage.From = New System.Net.Mail.MailAddress(SendFrom)
            CurrentMailMessage.To.Add(New System.Net.Mail.MailAddress(SendTo))
            ' The sender receives a blind copy of the mail.
            If AutoReceiveInBCC Then CurrentMailMessage.Bcc.Add(New System.Net.Mail.MailAddress(SendFrom))
            CurrentMailMessage.Subject = Subject
            CurrentMailMessage.Body = Body
            CurrentMailMessage.Priority = Priority

            ' Replies are directed back to the sender.
            CurrentMailMessage.ReplyToList.Add(SendFrom)

            Dim bIsOk As Boolean = False
            ' Either the argument or the company setting turns on the receipt requests.
            If bRicevutaDiRitorno Or GetGBL(COMPANY_EMAIL_RICEVUTARITORNO, "COMPANY_EMAIL_RICEVUTARITORNO") Then
                ' These headers ask the receiving side for read and delivery receipts, all
                ' addressed to the sender.
                CurrentMailMessage.Headers.Add("Disposition-Notification-To", SendFrom)

                CurrentMailMessage.Headers.Add("Delivery-Notification-To", SendFrom)
                CurrentMailMessage.Headers.Add("Return-Receipt-To", SendFrom)
                ' This also asks the SMTP server for a delivery status notification when delivery
                ' succeeds.
                CurrentMailMessage.DeliveryNotificationOptions = Net.Mail.DeliveryNotificationOptions.OnSuccess
            End If

            CurrentMailMessage.IsBodyHtml = False
            If BodyFormatHTML Then
                CurrentMailMessage.IsBodyHtml = True
            End If

            ' When the FileBody path exists, each line of that file is appended to Body, followed
            ' by CRLF. A missing or empty path leaves Body as passed.
            If IO.IOExist(FileBody) Then
                Dim FileBodyContent() As String
                Dim lnx As Integer
                FileBodyContent = IO.IOReadTextFile(FileBody, False)
                lnx = 0
                For lnx = 0 To UBound(FileBodyContent)
                    CurrentMailMessage.Body = CurrentMailMessage.Body & FileBodyContent(lnx) & vbCrLf
                Next
            End If

            '--------------------------
            '   DEL.NET (Non in DEL ASP)
            '--------------------------
            If EncodingUTF8 Then CurrentMailMessage.BodyEncoding = System.Text.Encoding.UTF8

            ' Attachment paths start at index 1; index 0 is never read. A path that does not exist
            ' raises here and sends the call to the fallback.
            For i = 1 To UBound(AttachedFileName)
                Att = New Net.Mail.Attachment(AttachedFileName(i))
                CurrentMailMessage.Attachments.Add(Att)
            Next

            ' The stream is read when the message is sent, so it must stay open and positioned at
            ' its data until Send returns.
            If Not iStream Is Nothing Then
                Att = New Net.Mail.Attachment(iStream, iStreamFileName)
                CurrentMailMessage.Attachments.Add(Att)
            End If

            ' The host and port given here are set again on the next two lines.
            Dim oSmtp = New SmtpClient(SMTP, ServerPortNumber)
            oSmtp.Host = SMTP
            oSmtp.Port = ServerPortNumber
            ' SSL is on by default and off only for the setting that clears bIsTLS1_2.
            If bIsTLS1_2 Then oSmtp.EnableSsl = True

            Dim credential = New NetworkCredential(UserName, Password)
            ' The same order as in InvioEMail_TestConNetMail applies here, so that the credentials
            ' set next are kept.
            oSmtp.UseDefaultCredentials = False
            oSmtp.Credentials = credential


            '--------------------------
            If SMTP = "FORM" Then ReqFormPrimaInvio = True
            ' Raising error 6 skips direct sending and moves straight to the Catch path. That
            ' happens for a server named "FORM" or when ReqFormPrimaInvio is set.
            If ReqFormPrimaInvio Then
                Err.Raise(6)
            End If

            ' The result is NoErr only if this line returns without raising.
            oSmtp.Send(CurrentMailMessage)

        Catch ex As Exception
            Try
                ' Job and web-service runs have no user to show a form to, so the failure is
                ' appended to the monitor text and reported as Comm_MailNotSend.
                If IsJobProject() Or IsWebService() Then
                    GBL_WORKING_MONITOR &= "Function InvioEmail. " & ex.Message & vbCrLf
                    InvioEMail = ErrInt.Comm_MailNotSend
                    Exit Function
                End If
                If IsWebProject() Then
                    Try
                        ' Only recipient, subject and body reach the form, without sender or
                        ' attachments. If the form succeeds, the result is NoErr even though the
                        ' direct send failed.
                        InvioEMail_Form(SendTo, Subject, Body, "", "")
                        InvioEMail = ErrInt.NoErr
                        Exit Function
                    Catch ex_in_Form_not_OK As Exception
                        ' The text logged is the original send error, not the error raised by the
                        ' form.
                        GBL_WORKING_MONITOR &= "Function InvioEmail. " & ex.Message & vbCrLf
                        InvioEMail = ErrInt.Comm_MailNotSend
                        Exit Function
                    End Try
                End If

                ' The form receives no files, so each attachment path is listed in the body. For
                ' example, two paths add one "Attach file :" heading and then each path followed
                ' by two CRLFs.
                Dim iAtt As Integer = 0
                'x Outlook il nome dell'attach non basta, apre con Word 
                For iAtt = 1 To UBound(AttachedFileName)
                    If iAtt = 1 Then Body &= vbCrLf & vbCrLf & "Attach file : " & vbCrLf
                    Body &= AttachedFileName(iAtt) & vbCrLf & vbCrLf
                Next


                'Invio il messaggio via E-Mail (per get)
                Dim varRet As Boolean = True
                ' When the form was requested on purpose, including through server "FORM", the
                ' diagnostic is skipped and the form opens directly.
                If Not ReqFormPrimaInvio Then
                    Dim s As String = ""
                    s &= "Non è stato possibile inviare direttamente la email a " & Conv(SendTo, VariantType.String, "") & " Tra i possibili errori :" & vbCrLf
                    s &= "- Le informazioni salvate nel 'Profilo' (Username/Password/Nome Server SMTP) potrebbero essere mancanti o incomplete" & vbCrLf
                    s &= "- L'invio automatico potrebbe essere bloccato dal provider, dall'antivirus o dal firewall" & vbCrLf
                    s &= "- L'indirizzo email del mittente o del destinatario potrebbero non essere validi" & vbCrLf
                    s &= "- Se non è consentito l'invio automatico, questo messaggio può essere nascosto dal 'Profilo' valorizzando Nome Server = 'FORM'" & vbCrLf
                    s &= "Maggiori dettagli alla pagina : http://www.mailhelp.example/help/Base08.htm#EMAIL" & vbCrLf & vbCrLf
                    If SMTP = "" Then s &= "- Manca il nome del server SMTP" & vbCrLf Else s &= "- Server : " & SMTP & vbCrLf
                    ' The user name is shown only when both user name and password are present.
                    If UserName = "" Or Password = "" Then s &= "- Manca Username/Password con i quali si è riconosciuti dal provider." & vbCrLf Else s &= "- UserName : " & UserName & vbCrLf
                    s &= Conv(ex.Message, VariantType.String, "") & vbCrLf
                    Messaggio(s, "", True, False, False)
                    ' This sets a process-wide flag that marks a failed direct send.
                    APPLICATION_EMAIL_NOTSEND = True
                End If

                'Invio il MSG tramite Form di Outlook
                InvioEMail_Form(SendTo, Subject, Body, "", "")

            Catch ex2 As Exception
                ' This branch runs only when the fallback itself raises. It reports the failure
                ' and returns the code given by UnExpectedError.
                Dim s As String = Traduci(GBL_MSG_EMAIL_NOTSEND, GlobalLanguage.Unknown, True, True, False) & " a " & SendTo
                Messaggio(s, "", True, False, False)
                Dim myError As New Errore
                InvioEMail = myError.UnExpectedError(ErrInt.Comm_MailNotSend, s, Nothing, True, False)
                Exit Function
            End Try

        Finally

        End Try

        ' This line is reached after a direct send or after a desktop form fallback that did not
        ' raise. Both cases return NoErr.
        If ReqMsgConf Then Messaggio("Mail inviata Correttamente", "", True, False, False)
        InvioEMail = ErrInt.NoErr
    End Function

    ''' <summary>
    ''' Sends through System.Web.Mail, which hands the message to CDO through its configuration
    ''' fields. It has the same default filling and the same failure fallback as InvioEMail, and it
    ''' returns an ErrInt code.
    ''' </summary>
    Public Function InvioEMail_ConSystemWebMail(ByVal From As String, _
                   ByVal SendTo As String, _
                   ByVal Subject As String, _
                   ByVal Body As String, _
                   ByVal AttachedFileName() As String, _
                   Optional ByVal SMTP As String = "", _
                   Optional ByVal UserName As String = "", _
                   Optional ByVal Password As String = "", _
                   Optional ByVal AutoReceiveInBCC As Boolean = False, _
                   Optional ByVal ReqMsgConf As Boolean = False, _
                   Optional ByVal ReqFormPrimaInvio As Boolean = False, _
                   Optional ByVal BodyFormatHTML As Boolean = False, _
                   Optional ByVal FileBody As String = "", _
                   Optional ByVal EncodingUTF8 As Boolean = False, _
                   Optional ByVal Priority As Net.Mail.MailPriority = Net.Mail.MailPriority.Normal, _
                   Optional ByVal ServerPortNumber As Integer = 0, _
                   Optional ByVal bConnSSL_PEC As Boolean = False,
                   Optional ByVal bRicevutaDiRitorno As Boolean = False) As Long

        'NB : il File Body non e' utilizzato per DEL ASP
        '     Lo leggo e lo inserisco nel BODY

        '======================================================================================
        'http://www.pcreview.co.uk/forums/mail-server-protocol-out-31-a-t1027831.html
        'ports:( 587 outgoing ) or (465 outgoing) or (993 Mail Protocol)

        Try
            ' Any non-empty security-protocol setting turns on the SSL block below, whatever its
            ' value.
            If Not bConnSSL_PEC And GetCOMPANY_EMAIL_SECURITY_PROTOCOL() <> "" Then bConnSSL_PEC = True
            '-----------------------------
            If UserName = "" And GetCOMPANY_EMAIL_USERNAME() <> "" Then UserName = GetCOMPANY_EMAIL_USERNAME()
            If Password = "" And GetCOMPANY_EMAIL_PASSWORD() <> "" Then Password = GetCOMPANY_EMAIL_PASSWORD()
            If SMTP = "" And GetCOMPANY_SMTP() <> "" Then SMTP = GetCOMPANY_SMTP()
            ' These defaults are filled again here because the function can also be called
            ' directly, not only from InvioEMail.
            If ServerPortNumber = 0 And GetCOMPANY_SMTPPORT() <> 0 Then ServerPortNumber = GetCOMPANY_SMTPPORT()

            Dim CurrentMailMessage As System.Web.Mail.MailMessage

            CurrentMailMessage = New System.Web.Mail.MailMessage

            ' System.Web.Mail takes addresses as plain strings, so nothing is checked here before
            ' sending.
            CurrentMailMessage.From = From
            CurrentMailMessage.To = SendTo
            If AutoReceiveInBCC Then CurrentMailMessage.Bcc = From
            CurrentMailMessage.Subject = Subject
            CurrentMailMessage.Body = Body
            CurrentMailMessage.Priority = Priority

            If bRicevutaDiRitorno Or GetGBL(COMPANY_EMAIL_RICEVUTARITORNO, "COMPANY_EMAIL_RICEVUTARITORNO") Then
                CurrentMailMessage.Headers("Disposition-Notification-To") = From
                CurrentMailMessage.Headers("Delivery-Notification-To") = From
                CurrentMailMessage.Headers("Return-Receipt-To") = From
            End If

            ' Without this flag, BodyFormat keeps the library's default.
            If BodyFormatHTML Then CurrentMailMessage.BodyFormat = System.Web.Mail.MailFormat.Html
            If IO.IOExist(FileBody) Then
                Dim FileBodyContent() As String
                Dim lnx As Integer
                FileBodyContent = IO.IOReadTextFile(FileBody, False)
                lnx = 0
                For lnx = 0 To UBound(FileBodyContent)
                    CurrentMailMessage.Body = CurrentMailMessage.Body & FileBodyContent(lnx) & vbCrLf
                Next
            End If
            'DEL.NET
            If EncodingUTF8 Then CurrentMailMessage.BodyEncoding = System.Text.Encoding.UTF8

            Dim i As Integer
            ' As in InvioEMail, index 0 is skipped and attachments are read from 1.
            For i = 1 To UBound(AttachedFileName)
                Dim Att As System.Web.Mail.MailAttachment
                Att = New System.Web.Mail.MailAttachment(AttachedFileName(i))
                CurrentMailMessage.Attachments.Add(Att)
            Next
            ' The value 1 selects basic authentication. The fields are set only when a user name
            ' is known.
            If UserName <> "" Then
                CurrentMailMessage.Fields("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate") = 1 'cdobasic
                CurrentMailMessage.Fields("http://schemas.microsoft.com/cdo/configuration/sendusername") = UserName
                CurrentMailMessage.Fields("http://schemas.microsoft.com/cdo/configuration/sendpassword") = Password
            End If

            '--------------------------
            If SMTP = "FORM" Then ReqFormPrimaInvio = True
            ' As in InvioEMail, this skips sending and enters the fallback.
            If ReqFormPrimaInvio Then Err.Raise(6)
            '--------------------------

            If bConnSSL_PEC Then
                '------------------------------------------
                CurrentMailMessage.Fields("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate") = 1 'cdobasic
                ' The credentials are set again here, so they apply even when UserName is empty
                ' and the earlier block was skipped.
                CurrentMailMessage.Fields("http://schemas.microsoft.com/cdo/configuration/sendusername") = UserName
                CurrentMailMessage.Fields("http://schemas.microsoft.com/cdo/configuration/sendpassword") = Password

                ' Server and port are written into the message fields only inside this block.
                ' Outside it, ServerPortNumber is not used at all.
                CurrentMailMessage.Fields("http://schemas.microsoft.com/cdo/configuration/smtpserver") = SMTP

                CurrentMailMessage.Fields("http://schemas.microsoft.com/cdo/configuration/smtpserverport") = ServerPortNumber
                ' With smtpusessl, CDO opens the connection with SSL from the start. This is the
                ' mode that port 465 uses, and InvioEMail sends port 465 here.
                CurrentMailMessage.Fields("http://schemas.microsoft.com/cdo/configuration/smtpusessl") = True
                '------------------------------------------
            End If
            '--------------------------

            System.Web.Mail.SmtpMail.SmtpServer = SMTP 'not need
            ' The server set on SmtpMail just above is also used by this Send.
            System.Web.Mail.SmtpMail.Send(CurrentMailMessage)

        Catch ex As Exception
            Try
                ' The fallback from here on matches the one in InvioEMail, step for step.
                If IsJobProject() Or IsWebService() Then
                    GBL_WORKING_MONITOR &= "Function InvioEmail. " & ex.Message & vbCrLf
                    InvioEMail_ConSystemWebMail = ErrInt.Comm_MailNotSend
                    Exit Function
                End If
                If IsWebProject() Then
                    Try
                        InvioEMail_Form(SendTo, Subject, Body, "", "")
                        InvioEMail_ConSystemWebMail = ErrInt.NoErr
                        Exit Function
                    Catch ex_in_Form_not_OK As Exception
                        GBL_WORKING_MONITOR &= "Function InvioEmail. " & ex.Message & vbCrLf
                        InvioEMail_ConSystemWebMail = ErrInt.Comm_MailNotSend
                        Exit Function
                    End Try
                End If

                Dim i As Integer = 0
                'x Outlook il nome dell'attach non basta, apre con Word 
                For i = 1 To UBound(AttachedFileName)
                    ' The heading is added once, before the first attachment path.
                    If i = 1 Then Body &= vbCrLf & vbCrLf & "Attach file : " & vbCrLf
                    Body &= AttachedFileName(i) & vbCrLf & vbCrLf
                Next


                'Invio il messaggio via E-Mail (per get)
                Dim varRet As Boolean = True
                ' The diagnostic is shown only when the form was not requested on purpose.
                If Not ReqFormPrimaInvio Then
                    Dim s As String = ""
                    s &= "Non è stato possibile inviare direttamente la email a " & Conv(SendTo, VariantType.String, "") & vbCrLf
                    s &= "- Le informazioni salvate nel 'Profilo' (Username/Password/Nome Server SMTP) potrebbero essere mancanti o incomplete" & vbCrLf
                    s &= "- L'invio automatico potrebbe essere bloccato dal provider, dall'antivirus o dal firewall" & vbCrLf
                    s &= "- L'indirizzo email del mittente o del destinatario potrebbero non essere validi" & vbCrLf
                    s &= "- Se non è consentito l'invio automatico, questo messaggio può essere nascosto dal 'Profilo' valorizzando Nome Server = 'FORM'" & vbCrLf
                    s &= "Maggiori dettagli alla pagina : http://www.mailhelp.example/help/Base08.htm#EMAIL" & vbCrLf & vbCrLf
                    If SMTP = "" Then s &= "- Manca l'indirizzo SMTP del server." & vbCrLf Else s &= "- Server : " & SMTP & vbCrLf
                    If UserName = "" Or Password = "" Then s &= "- Manca Username/Password con i quali si è riconosciuti dal provider." & vbCrLf Else s &= "- UserName : " & UserName & vbCrLf
                    s &= Conv(ex.Message, VariantType.String, "") & vbCrLf
                    Messaggio(s, "", True, False, False)
                    APPLICATION_EMAIL_NOTSEND = True
                End If

                'Invio il MSG tramite Form di Outlook
                InvioEMail_Form(SendTo, Subject, Body, "", "")

            Catch ex2 As Exception
                Dim s As String = Traduci(GBL_MSG_EMAIL_NOTSEND, GlobalLanguage.Unknown, True, True, False) & " a " & SendTo
                Messaggio(s, "", True, False, False)
                Dim myError As New Errore
                InvioEMail_ConSystemWebMail = myError.UnExpectedError(ErrInt.Comm_MailNotSend, s, Nothing, True, False)
                Exit Function
            End Try

        Finally

        End Try

        ' As in InvioEMail, this line is reached after a direct send or a desktop form fallback.
        If ReqMsgConf Then Messaggio("Mail inviata Correttamente", "", True, False, False)
        InvioEMail_ConSystemWebMail = ErrInt.NoErr
    End Function


End Module
