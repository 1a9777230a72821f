' Sends PEC e-mail, SMS and fax messages, writes an iCalendar file of events and mails it, and
' supplies text and date conversion helpers. SMS and fax sending pick a provider from the
' application settings APPLICATION_SMS_PRODUCT and APPLICATION_FAX_PRODUCT. The SMS gateway reply
' and the fax COM result are turned into a Boolean outcome, and failures are reported through
' Messaggio or the Errore class. E-mail, SMS and fax sends go through InvioEMail, Conv and the
' other shared helpers of the [Global] module, while the conversion functions stand alone. Option
' Strict Off is needed because the fax object is called late-bound.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Partial Public Module [Global]

    'Dati Azienda (usati sull'Intestazione Record)

    '****************************************************************************
    ' ROUTINE...........: InvioEMail_PEC					                        *
    ' DESCRIZIONE.......: Invio di un messaggio su PEC (ver 2.0)                *
    '****************************************************************************
    Public Function InvioEMail_PEC(ByVal SendFrom As String, ByVal SendTo As String, ByVal Subject As String, ByVal Body As String, ByVal AttachedFileName As String, Optional ByVal SMTP As String = "", Optional ByVal ServerPortNumber As Integer = 465, Optional ByVal UserName As String = "", Optional ByVal Password As String = "", Optional ByVal AutoReceiveInBCC As Boolean = False, Optional ByVal ReqMsgConf As Boolean = False, Optional ByVal ReqFormPrimaInvio As Boolean = False) As Long
        ' Forwards to InvioEMail the sender, recipient, subject, body, server, credentials,
        ' attachment and port, with fixed values for every other argument, and returns
        ' InvioEMail's result as is.
        Return InvioEMail(SendFrom, SendTo, Subject, Body, SMTP, UserName, Password, AttachedFileName, False, False, False, False, "", False, System.Net.Mail.MailPriority.Normal, ServerPortNumber, True, False, Nothing, "")
    End Function
    '****************************************************************************
    ' ROUTINE...........: InvioSMS											    *
    '****************************************************************************
    Public Function InvioSMS(ByVal SMSNumber As String, Optional ByVal Body As String = "", Optional ByVal Operation As String = "", Optional ByVal Quality As String = "") As Boolean
        Dim RispostaSMS As String
        Dim MsgOK As String
        ' The translated failure text is the prefix of every error message below and is also
        ' passed to the unexpected-error handler.
        MsgOK = Traduci("SMS NON inviato")
        Try
            ' An empty number fails at once with a message, before any setting is read.
            If SMSNumber = "" Then
                Messaggio(MsgOK + " : Numero Mancante")
                InvioSMS = False
                Exit Function
            End If
            ' An empty operation defaults to TEXT, and an empty quality defaults to the configured
            ' application value.
            If Operation = "" Then Operation = "TEXT"
            If Quality = "" Then Quality = APPLICATION_SMS_DEFAULT_QUALITY
            ' Spaces, slashes and dashes are removed, so "333 123-45/67" becomes "3331234567" and
            ' then "+393331234567" on the next step.
            SMSNumber = SMSNumber.Replace(" ", "")
            SMSNumber = SMSNumber.Replace("/", "")
            SMSNumber = SMSNumber.Replace("-", "")
            ' Any number without a leading plus is taken as an Italian number and gets the +39
            ' country code.
            If Left(SMSNumber, 1) <> "+" Then SMSNumber = "+39" + SMSNumber
            ' Only one provider label is handled, and any other configured product fails with a
            ' message.
            Select Case APPLICATION_SMS_PRODUCT
                Case "MOBYT"
                    RispostaSMS = InvioSMSconMobyt(Conv(SMSNumber), Conv(Body), Conv(Operation), Conv(Quality))
                    ' A reply whose first two characters are KO, in any case, is a failure. Mid
                    ' from position 4 skips the "KO " prefix, so only the gateway's reason is
                    ' translated and shown.
                    If Left(UCase(RispostaSMS), 2) = "KO" Then
                        Messaggio(MsgOK + " : Error " + Traduci(Mid(RispostaSMS, 4)))
                        Return False
                    End If
                Case Else
                    Messaggio(MsgOK + " : Provider SMS non gestito")
                    Return False
            End Select
        Catch ex As Exception
            ' Any exception is logged as Comm_SMSNotSend with the same failure text, and the
            ' function returns False.
            Dim RicavaErrore As New Errore
            RicavaErrore.UnExpectedError(ErrInt.Comm_SMSNotSend, MsgOK, , True)
            Return False
        End Try
        ' Any gateway reply that does not start with KO counts as sent.
        Return True
    End Function
    '
    Public Function InvioSMSconMobyt(ByVal SMSNumber As String, Optional ByVal Body As String = "", Optional ByVal Operation As String = "", Optional ByVal Quality As String = "") As String
        Dim SMSService As Sms_Mobyt
        Dim URL_Service As String
        Dim Err As String

        Try
            ' An empty configured URL falls back to the built-in gateway address.
            URL_Service = APPLICATION_SMS_URL
            If URL_Service = "" Then URL_Service = "http://smsweb.mobyt.it/sms-gw/sendsmart"
            ' Credentials come from application settings and the sender name is COMPANY_NAME. Test
            ' mode is switched off, so every call is a real send.
            SMSService = New Sms_Mobyt

            SMSService.userid = APPLICATION_SMS_USERID
            SMSService.password = APPLICATION_SMS_PASSWORD
            SMSService.mittente = COMPANY_NAME
            SMSService.destinatario = SMSNumber
            SMSService.testoSMS = Body
            SMSService.URLgw = URL_Service
            SMSService.operation = Operation
            SMSService.quality = Quality
            SMSService.isTest = False
            SMSService.URLtest = ""

            ' The gateway's reply string is returned unchanged. An exception becomes "KO " plus
            ' its message, so InvioSMS treats it with the same KO check and shows the message.
            Err = SMSService.Send
            InvioSMSconMobyt = Err
        Catch ex As Exception
            InvioSMSconMobyt = "KO " & ex.Message
        End Try
    End Function
    '****************************************************************************
    ' ROUTINE...........: InvioFax											    *
    '****************************************************************************
    Public Function InvioFax(ByVal FaxNumber As String, Optional ByVal Destination As String = "", Optional ByVal Subject As String = "", Optional ByVal Body As String = "", Optional ByVal CliFor As String = "", Optional ByVal AttachFile As String = "") As Boolean

        Dim Esito As Boolean

        Try
            ' The fax folder setting is required for every provider, even though only the branches
            ' below decide how it is used.
            If APPLICATION_FAX_FOLDER = "" Then
                Messaggio(GBL_MSG_NO_FAXFOLDER)
                Return False
            End If
            If FaxNumber = "" Then
                Messaggio("Numero Mancante. Fax non inviato")
                Return False
            End If
            ' Separators are stripped as for SMS, but no country prefix is added to fax numbers.
            FaxNumber = FaxNumber.Replace(" ", "")
            FaxNumber = FaxNumber.Replace("/", "")
            FaxNumber = FaxNumber.Replace("-", "")
            Select Case APPLICATION_FAX_PRODUCT
                Case "ZETAFAX"
                Case "FAXATOR"
                Case "ALTRI"
                Case Else
            End Select

            Select Case APPLICATION_FAX_PRODUCT
                Case "ZETAFAX"
                    Esito = True
                    ' The result of the COM-based send decides the outcome, and False returns at
                    ' once.
                    Esito = InvioFaxConZetaFax(Conv(Destination), "", Conv(FaxNumber), Conv(Subject), Conv(Body), AttachFile)
                    If Not Esito Then Return False
                Case "FAXATOR"
                    ' Index 0 stays empty, index 1 holds the configured certificate and index 2
                    ' holds the document. The fax number travels as the e-mail subject.
                    Dim Allegati(2) As String
                    Allegati(1) = APPLICATION_FAX_CERTIFICATO_SICUREZZA
                    Allegati(2) = AttachFile
                    ' The fax counts as sent only when InvioEMail returns ErrInt.NoErr.
                    If InvioEMail(COMPANY_EMAIL, "faxgratis@faxator.com", Conv(FaxNumber), "", Allegati) <> ErrInt.NoErr Then Return False
                Case "ALTRI"
                    ' Nine lines are written to a file named after the attachment plus ".INFO": an
                    ' [INFO] section of key=value pairs, then a [BODY] section with the text. This
                    ' branch returns True once the file is written.
                    Dim RecInfo(8) As String
                    RecInfo(0) = "[INFO]"
                    RecInfo(1) = "ComputerName=" + Conv(Environment.MachineName)
                    RecInfo(2) = "User=" + Conv(GBLUSER_NAME)
                    RecInfo(3) = "FaxNumber=" + Conv(FaxNumber)
                    RecInfo(4) = "DestinationCode=" + Conv(CliFor)
                    RecInfo(5) = "Destination=" + Conv(Destination)
                    RecInfo(6) = "Subject=" + Conv(Subject)
                    RecInfo(7) = "[BODY]"
                    RecInfo(8) = Conv(Body)
                    IO.IOWriteTextFile(AttachFile + ".INFO", RecInfo)
                ' An unrecognised product returns False without showing a message.
                Case Else
                    Return False
            End Select
        Catch ex As Exception
            ' Any exception in the branches above is logged with the Comm_MailNotSend code and
            ' ends with False.
            Dim RicavaErrore As New Errore
            RicavaErrore.UnExpectedError(ErrInt.Comm_MailNotSend, Traduci("Errore sulla funzione di invio fax"), , True)
            Return False
        End Try

        Return True
    End Function
    '
    Private Function InvioFaxConZetaFax(ByVal Destination As String, ByVal Organization As String, ByVal FaxNumber As String, ByVal Subject As String, ByVal Text As String, ByVal NomeFilePDF As String) As Boolean
        Dim objZetafax As Object

        ' Without a document name the function returns False before any COM object is created.
        If NomeFilePDF = "" Then Return False
        Dim MyErr As Boolean

        ' Subjects are cut to their first 50 characters.
        If Len(Subject) > 50 Then Subject = Mid(Subject, 1, 50)

        objZetafax = Nothing
        Try
            ' The fax object is created by reflection from a DLL. If it cannot be loaded, the user
            ' is told and False is returned.
            objZetafax = Reflection.Reflection_CreateIstance("MIVALIN.DLL", "ZetaFax")
        Catch
            Messaggio(Traduci(GBL_MSG_NO_REFLECTION) + vbNewLine + "InvioFaxConZetaFax")
            Return False
        End Try

        MyErr = False
        Try
            ' An empty string from SendFax means success. "Could not open file" is retried once
            ' after Wait(2), and any other reply leaves the result False.
            Select Case CStr(objZetafax.SendFax(Destination, Organization, FaxNumber, Subject, Text, NomeFilePDF))
                Case ""
                    MyErr = True
                Case "Could not open file"
                    'Errore 90035: Non riesco ad accedere al file .PDF  www.zetafax.it
                    Wait(2)
                    Select Case CStr(objZetafax.SendFax(Destination, Organization, FaxNumber, Subject, Text, NomeFilePDF))
                        Case ""
                            MyErr = True
                        Case Else
                            Dim A As String = ""
                    End Select
            End Select
        Catch
            ' An exception from the late-bound calls shows the print error message and leaves the
            ' result False.
            Messaggio(GBL_MSG_NO_PRINT)
        End Try
        ' MyErr is True only on a successful send, so the function returns True when the fax went
        ' out.
        InvioFaxConZetaFax = MyErr
    End Function
    '
    Public Sub Calendar_WriteFileICS(ByVal Eventi() As Calendar_WriteEvent, Optional ByVal IndirizzoEmailDestinatario As String = "")
        Dim ic2 As String
        Dim Body As String
        Dim NomeFileOutput As String
        Dim FileOutput As String
        Dim EventoInMemoria As Calendar_WriteEvent
        Dim hData As String
        '
        Dim RecOut() As String
        ' ic2 becomes the e-mail subject and Body the e-mail text, and both are built event by
        ' event in the loop.
        ic2 = ""
        Body = "Inserisci in Agenda il seguente appuntamento: " & vbNewLine
        '
        ' Controllo 
        '
        If Not (IsWebProject()) Then
            IndirizzoEmailDestinatario = GlobalF35.Wpf_InputBox("Gli eventi pianificati verranno inviati al seguente indirizzo email", "", IndirizzoEmailDestinatario)
            If IndirizzoEmailDestinatario = "" Then Exit Sub
            If Not (ControllaEmail(IndirizzoEmailDestinatario)) Then
                Messaggio(GBL_MSG_ANAG_EMAIL_ERRATA)
                Exit Sub
            End If
        End If
        ' The iCalendar header is written once, and each event then adds its own VEVENT block.
        Dim ic As New Text.StringBuilder
        '
        ic.Append("BEGIN:VCALENDAR" & vbNewLine)
        ic.Append("PRODID:-//Google Inc//Google Calendar 70.9054//EN" & vbNewLine)
        ic.Append("VERSION:2.0" & vbNewLine)
        ic.Append("METHOD:PUBLISH" & vbNewLine)
        '
        For Each EventoInMemoria In Eventi
            ic.Append("BEGIN:VEVENT" & vbNewLine)
            '
            If EventoInMemoria.GiornataIntera Then
                ic.AppendLine("DTSTART;VALUE=DATE:" & EventoInMemoria.DateStart.ToString("yyyyMMdd"))
                ic.AppendLine("DTEND;VALUE=DATE:" & EventoInMemoria.DateEnd.ToString("yyyyMMdd"))
            Else
                ic.AppendLine("DTSTART;TZID=Europe/Rome:" & EventoInMemoria.DateStart.ToString("yyyyMMddTHHmm00"))
                ic.AppendLine("DTEND;TZID=Europe/Rome:" & EventoInMemoria.DateEnd.ToString("yyyyMMddTHHmm00"))
            End If
            '
            ic.Append("SEQUENCE:0" & vbNewLine)
            ic.Append("STATUS:CONFIRMED" & vbNewLine)
            ' Text is escaped as iCalendar requires. Backslash goes first so the added backslashes
            ' are not doubled, and CRLF goes before CR and LF so a line-break pair becomes a
            ' single \n. A null field becomes an empty value.
            ic.Append("SUMMARY:" & If(EventoInMemoria.TitoloEvento, "").Replace("\", "\\").Replace(";", "\;").Replace(",", "\,").Replace(vbCrLf, "\n").Replace(vbCr, "\n").Replace(vbLf, "\n") & vbNewLine)
            ic.Append("DESCRIPTION:" & If(EventoInMemoria.DescrizioneEvento, "").Replace("\", "\\").Replace(";", "\;").Replace(",", "\,").Replace(vbCrLf, "\n").Replace(vbCr, "\n").Replace(vbLf, "\n") & vbNewLine)
            ic.Append("LOCATION:" & If(EventoInMemoria.LuogoEvento, "").Replace("\", "\\").Replace(";", "\;").Replace(",", "\,").Replace(vbCrLf, "\n").Replace(vbCr, "\n").Replace(vbLf, "\n") & vbNewLine)
            ' A new GUID is made for each event on each call, so sending the same events twice
            ' creates separate calendar entries.
            ic.Append("UID:" & Guid.NewGuid.ToString & vbNewLine)
            ic.Append("CLASS:PUBLIC" & vbNewLine)
            ic.Append("TRANSP:OPAQUE" & vbNewLine)
            ic.Append("END:VEVENT" & vbNewLine)

            ' The mail line shows the title and start date, plus the start time and duration when
            ' minutes are set. Events longer than one day replace this with a date range ending at
            ' DateEnd minus one day, which matches the exclusive DTEND of all-day events.
            hData = EventoInMemoria.TitoloEvento + ": " + ConvDS(EventoInMemoria.DateStart)
            If (EventoInMemoria.DurataEventoInMinuti > 0) Then
                hData = hData & " - " + (ConvOS(EventoInMemoria.DateStart)) + " " + Traduci("Durata") + ":" + CStr(EventoInMemoria.DurataEventoInMinuti) + " min."
            End If
            If (EventoInMemoria.DurataEventoInGiorni > 1) Then
                hData = EventoInMemoria.TitoloEvento + " " + ConvDS(EventoInMemoria.DateStart) + " - " + ConvDS(EventoInMemoria.DateEnd.AddDays(-1))
            End If
            ' Event lines are joined without a separator to form the subject. With more than one
            ' event the subject becomes "Eventi Vari", and with no events it stays empty.
            ic2 &= hData
            Body = Body & hData & vbNewLine
            If Conv(EventoInMemoria.DescrizioneEvento) <> "" Then
                Body = Body + vbTab + "Descrizione: " + Conv(EventoInMemoria.DescrizioneEvento) + vbNewLine
            End If
            '
        Next
        If Eventi.Count > 1 Then ic2 = "Eventi Vari"
        ic.Append("END:VCALENDAR" & vbNewLine)
        '
        ReDim RecOut(0)
        RecOut(0) = ic.ToString
        NomeFileOutput = APPLICATION_DBPATH & "\Export"
        FileOutput = NomeFileOutput & "\EVENTI_CLASSNET.ICS"
        IO.IOWriteTextFile(FileOutput, RecOut)
        ' The file is attached to a mail sent from the company address, and the send result is not
        ' checked.
        InvioEMail(GetCOMPANY_EMAIL, IndirizzoEmailDestinatario, ic2, Body, , , , FileOutput)
    End Sub
    Public Function SommaErrore(ByVal Err1 As Integer, ByVal Err2 As Integer) As Integer
        ' Returns the larger of the two codes, for example 0 and 3 give 3.
        If Err2 > Err1 Then SommaErrore = Err2 Else SommaErrore = Err1
    End Function
    '****************************************************************************
    ' ROUTINE...........: ConvSSFixedLength										*
    ' DATA..............: 11/09/08                                             *
    '****************************************************************************
    Public Function ConvSSFixedLength_TroncaDescrizione(ByVal STRIN As String, ByVal NCHR As Integer) As String
        Try
            ' A width of 0 empties the text, so the result is only the padding that
            ' ConvSSFixedLength produces.
            If NCHR = 0 Then STRIN = ""
            ' Common Italian words are abbreviated only when the text is longer than the width.
            If STRIN.Length > NCHR Then
                STRIN = STRIN.Replace("Numero ", "N.")
                STRIN = STRIN.Replace("Num.", "N.")
                STRIN = STRIN.Replace("Data ", "Dt.")
                STRIN = STRIN.Replace("Codice ", "Cod.")
                STRIN = STRIN.Replace("Quantita", "Qta")
                STRIN = STRIN.Replace("Listino ", "Ls.")
                STRIN = STRIN.Replace("Fattura ", "Ft.")
                STRIN = STRIN.Replace("Trasporto ", "Tr.")
            End If
            ' Text still too long is cut to NCHR characters. If the second-to-last kept character
            ' is not a space or dot, the last character is replaced by a dot. For example,
            ' "Descrizione" with NCHR 6 becomes "Descr.".
            If STRIN.Length > NCHR Then
                STRIN = Mid(STRIN, 1, NCHR)
                Select Case Mid(STRIN, NCHR - 1, 1)
                    Case " ", "."
                    Case Else
                        STRIN = Mid(STRIN, 1, NCHR - 1) & "."
                End Select
            End If
            STRIN = ConvSSFixedLength(STRIN, NCHR)
            ConvSSFixedLength_TroncaDescrizione = STRIN
        Catch ex As Exception
            ' If an error occurs, such as Mid starting at position 0 when NCHR is 1, the text as
            ' it stands at that point is padded and returned.
            STRIN = ConvSSFixedLength(STRIN, NCHR)
            ConvSSFixedLength_TroncaDescrizione = STRIN
        End Try

    End Function
    '****************************************************************************
    ' ROUTINE...........: SOSTSTRINGA											*
    ' DESCRIZIONE.......: Sostituisce le occorrenze della StrOld con la StrNew	*
    ' PARAMETRI.........: Stringa Totale, Vecchia, Nuova						*
    ' RITORNO...........: StringaTotale con le modifiche							*
    ' DATA..............: 09/12/98											    *
    '****************************************************************************
    Public Function SOSTSTRINGA(ByVal STRTOT As String, ByVal STROLD As String, ByVal STRNEW As String, Optional ByVal TUTTI As Boolean = True) As String

        ' Esempio nella poesia Il declino delle api di Trilussa
        '
        ' @(SOSTSTRINGA (LEGGIRIS (G-TXT10)) "punge" "fa un puntino" | "apri" | "v" "3")
        '
        Dim Ntim As Integer
        Dim POS As Integer
        Dim ONLYOne As Boolean

        ' An empty search string returns the input unchanged, which also stops an endless loop of
        ' zero-length matches.
        If STROLD = "" Then
            SOSTSTRINGA = STRTOT
            Exit Function
        End If
        Ntim = 1
        ONLYOne = False
        ' When the new text contains the old one, searching resumes after each inserted text.
        ' Without this, the same match would be found again forever.
        If InStr(STRNEW, STROLD) > 0 Then ONLYOne = True

        SOSTSTRINGA = STRTOT
        Do
            ' Otherwise the search restarts at position 1 on every pass, so a match formed by a
            ' replacement is replaced too. For example, "aaa" with "aa"→"a" gives "aa" and then
            ' "a".
            POS = InStr(Ntim, STRTOT, STROLD, CompareMethod.Binary)
            If POS > 0 Then
                STRTOT = Left(STRTOT, POS - 1) + STRNEW + Mid(STRTOT, POS + Len(STROLD))
                SOSTSTRINGA = STRTOT
                If ONLYOne Then Ntim = POS + Len(STRNEW)
            End If
            ' With TUTTI False only the first occurrence is replaced.
            If Not (TUTTI) Or (POS = 0) Then Exit Do
        Loop
    End Function


    '
    ' * Conversione importo in stringa alfabetica
    ' * Input: Valore, Decimali in Numeri (informazione utilizzata dal chiamante di default tale informazione viene posta a True)
    ' * Data: 14/01/97
    ' * Data Aggiornamento: 21/11/97
    ' 
    Public Function ConvertiImportoInLettere(ByVal importo As Decimal, Optional ByVal DecimaleInNumeri As Boolean = True) As String
        ' Unità
        Dim unita() As String = {"zero", "uno", "due", "tre", "quattro", "cinque", "sei", "sette", "otto", "nove"}
        ' Decine
        Dim decine() As String = {"dieci", "undici", "dodici", "tredici", "quattordici", "quindici", "sedici", "diciassette", "diciotto", "diciannove"}
        ' Ventine, trentine, ecc.
        Dim ventine() As String = {"venti", "trenta", "quaranta", "cinquanta", "sessanta", "settanta", "ottanta", "novanta"}
        ' Separatore delle migliaia, milioni, miliardi
        Dim separatori() As String = {"", "mila", "milioni", "miliardi"}
        'Qualora l'importo fosse zero
        If importo = 0 Then Return unita(0)
        ' The sign is dropped, so negative amounts read the same as positive ones.
        importo = Math.Abs(importo)
        ' Otteniamo gli importi con due cifre decimali
        Dim importoStringa As String = importo.ToString("F2")
        ' Sostituiamo la virgola con il punto per sicurezza
        importoStringa = importoStringa.Replace(",", ".")
        ' Parte intera e parte decimale vengono separate
        Dim parteIntera As String = importoStringa.Split(".")(0)
        Dim parteDecimale As String = importoStringa.Split(".")(1)
        ' Lettura della parte intera
        Dim lParteIntera As Long = Long.Parse(parteIntera)
        Dim iParteDecimale As Integer = Integer.Parse(parteDecimale)
        Dim risultato As String = ""
        ' Caso speciale con zero
        If lParteIntera = 0 Then
            risultato &= "zero"
        End If
        ' Altrimenti facciamo la conversione della parte intera
        If (lParteIntera > 0) Then
            ' Gruppo corrente
            Dim Gruppo As Integer = 0
            ' Fintanto che ci sono cifre da considerare
            While (lParteIntera > 0)
                ' Prendiamo in esame al massimo tre cifre alla volta
                Dim numero As Integer = lParteIntera Mod 1000
                lParteIntera \= 1000
                If (numero > 0) Then
                    ' Trasformiamo il numero nel gruppo di tre cifre corrispondente
                    Dim parziale As String = ""
                    Dim centinaia As Integer = numero \ 100
                    Dim decineUnita As Integer = numero Mod 100
                    ' Per centinaia = 1 non scriviamo "uno" prima di "cento"
                    If centinaia > 0 Then
                        If centinaia = 1 Then
                            parziale &= "cento"
                        Else
                            parziale &= unita(centinaia) & "cento"
                        End If
                    End If
                    If decineUnita > 0 Then
                        If decineUnita < 10 Then
                            ' Da 1 a 9 sono unità
                            parziale &= unita(decineUnita)
                        Else
                            If decineUnita < 20 Then
                                ' Da 10 a 19 sono decine
                                parziale &= decine(decineUnita Mod 10)
                            Else
                                ' Il resto del gruppo di tre cifre è composto da ventine più eventuali unità
                                Dim parzialeDecine As Integer = decineUnita \ 10
                                Dim parzialeUnita As Integer = decineUnita Mod 10
                                ' Scriviamo quindi la decina
                                If parzialeUnita = 1 Or parzialeUnita = 8 Then
                                    parziale &= Left(ventine(parzialeDecine - 2), Len(ventine(parzialeDecine - 2)) - 1)
                                Else
                                    parziale &= ventine(parzialeDecine - 2)
                                End If
                                ' Controlliamo ora se vi sia anche una unità residua 
                                If parzialeUnita > 0 Then
                                    parziale &= unita(parzialeUnita)
                                End If
                            End If
                        End If
                    End If
                    ' Caso speciale 1 e separatore non vuoto 
                    If Gruppo > 0 Then
                        If numero = 1 Then
                            If Gruppo = 2 Then
                                parziale = "unmilione"
                            ElseIf Gruppo = 3 Then
                                parziale = "unmiliardo"
                            Else
                                parziale = "mille"
                            End If
                        Else
                            parziale &= separatori(Gruppo)
                        End If
                    End If
                    ' Aggiungiamo alla stringa precedente
                    risultato = parziale & risultato
                End If
                Gruppo += 1
            End While
        End If
        ' Leggiamo la parte decimale (centesimi), se non nulla
        If iParteDecimale > 0 Then
            ' Cents are written as "/" plus the two-digit value from ConvNSConZero, for example
            ' 1281.50 gives "milleduecentottantuno/50". Otherwise they are spelled out with " e "
            ' and "centesimi", and a zero integer part gives "zero e cinquanta centesimi".
            If DecimaleInNumeri Then
                risultato = risultato & "/" & ConvNSConZero(iParteDecimale, 2)
            Else
                If risultato <> "" Then risultato &= " e "
                If iParteDecimale < 10 Then
                    risultato &= unita(iParteDecimale)
                Else
                    If iParteDecimale < 20 Then
                        risultato &= decine(iParteDecimale Mod 10)
                    Else
                        Dim parzialeDecine As Integer = iParteDecimale \ 10
                        Dim parzialeUnita As Integer = iParteDecimale Mod 10
                        If parzialeUnita = 1 Or parzialeUnita = 8 Then
                            risultato &= Left(ventine(parzialeDecine - 2), Len(ventine(parzialeDecine - 2)) - 1)
                        Else
                            risultato &= ventine(parzialeDecine - 2)
                        End If
                        If parzialeUnita > 0 Then
                            risultato &= unita(parzialeUnita)
                        End If
                    End If
                End If
                risultato &= " centesimi"
            End If
        End If
        Return risultato
    End Function

    Public Function Julian(ByVal vData As Date) As Integer
        ' Same result as ConvD_Julian.
        Julian = ConvD_Julian(vData)
    End Function
    Public Function ConvD_Julian(ByVal vData As Date) As Integer
        Dim bb As Date
        Dim stradata As String
        Dim AA As Integer, PROG As Integer
        AA = Year(vData)
        stradata = Right(Trim(Str(AA)), 2)
        ' January 1st is rebuilt from a two-digit year through CDate, so the year it represents
        ' depends on CDate's parsing of that text.
        bb = CDate("01/01/" & stradata)
        ' Days from January 1st are scanned until month and day match, and the offset plus one is
        ' returned. For example, February 1st is found at offset 31 and gives 32. If nothing
        ' matches, the result is 0.
        For PROG = 0 To 365
            If vData.Month = bb.AddDays(PROG).Month And vData.Day = bb.AddDays(PROG).Day Then
                ConvD_Julian = PROG + 1
                Exit Function
            End If
        Next
        ConvD_Julian = 0
    End Function
    '
    ' * Returns the week number of the year for the input date
    ' 
    Public Function ConvD_SettimanaDellAnno(ByVal vData As Date) As Integer
        ' The week is counted from the Monday of the date's week, with Sunday as 7. For day 10 on
        ' a Wednesday, 10 - 4 = 6, Int(6/7) + 2 = 2. For day 1 on a Monday, 1 - 2 = -1, and Int
        ' floors -1/7 to -1, giving week 1.
        Dim GiornoAnno As Integer
        Dim GiornoSettimana As Integer

        'Ritorna il numero della settimana dall'1 al 52
        'La 1 settimana 2000 è la settimana del 01/01/00
        GiornoAnno = ConvD_Julian(vData)
        '
        GiornoSettimana = vData.DayOfWeek 'Domenica Indietro:0 
        '                               'Lunedi Indietro:1 
        '                               'Martedi Indietro:2
        '                               'Mercoledi Indietro:3 
        '                               '(ecc...)
        If vData.DayOfWeek = DayOfWeek.Sunday Then GiornoSettimana = 7

        'Data del Lunedi della Settimana
        GiornoAnno = GiornoAnno - (GiornoSettimana + 1)
        '
        ConvD_SettimanaDellAnno = Int(GiornoAnno / 7) + 2 '1 Settimana
        '( se il lunedi è all'anno precedente allora è la prima settimana dell'anno successivo)
        '
    End Function

    Public Function ConvD_GGMMAA(ByVal DateIN As DateTime) As String

        Dim Str As String

        Str = ""

        ' Returns day, month and two-digit year run together, with no separators.
        Str = Str & Format(DateIN, "ddMMyy")

        ConvD_GGMMAA = Str

    End Function

    Public Function ConvD_GGMMAAAA(ByVal DateIN As DateTime) As String

        Dim Str As String

        Str = ""

        Str = Str & Format(DateIN, "ddMMyyyy")

        ConvD_GGMMAAAA = Str
    End Function


    '
    ' * Date the input date and returns a string in format AAMMGG
    ' 
    Public Function ConvD_AAMMGG(ByVal DateIN As Date) As String

        Dim Str As String

        Str = ""
        Try
            ' A formatting exception is swallowed and leaves an empty string, as in the time
            ' version below.
            Str = Str & Format(DateIN, "yyMMdd")
        Catch ex As Exception
        End Try

        ConvD_AAMMGG = Str

    End Function
    '
    ' * Date the input date and returns a string in format OOMMSS
    ' 
    Public Function ConvD_OOMMSS(ByVal DateIN As Date) As String

        Dim Str As String

        Str = ""
        Try
            Str = Str & Format(DateIN, "HHmmss")
        Catch ex As Exception
        End Try

        ConvD_OOMMSS = Str

    End Function
    '
    ' * Date the input date and returns a string in format MM/GG/AAAA
    ' 
    Public Function ConvD_MM_GG_AAAA(ByVal DateIN As DateTime) As String

        Dim Str As String

        Str = ""

        ' In .NET date patterns "/" is replaced by the current culture's date separator, so the
        ' output follows that culture.
        Str = Str & Format(DateIN, "MM/dd/yyyy")

        ConvD_MM_GG_AAAA = Str

    End Function
    '
    ' * Date the input date and returns a string in format GG/MM/AAAA
    ' 
    Public Function ConvD_GG_MM_AAAA(ByVal DateIN As DateTime) As String

        Dim Str As String

        Str = ""

        Str = Str & Format(DateIN, "dd/MM/yyyy")

        ConvD_GG_MM_AAAA = Str
    End Function

    '
    ' * Date the input date and returns a string in format GG/MM/AA
    ' 
    Public Function ConvD_GG_MM_AA(ByVal DateIN As DateTime) As String

        Dim Str As String

        Str = ""

        Str = Str & Format(DateIN, "dd/MM/yy")

        ConvD_GG_MM_AA = Str

    End Function


    '
    ' * Date the input date and returns a string in format AAAA/MM/GG
    ' 
    Public Function ConvD_AAAA_MM_GG(ByVal DateIN As Date, Optional ByVal Separator As String = "") As String

        Dim Str As String

        Str = ""
        Str = Str & Format(DateIN, "yyyy/MM/dd")
        ' A non-empty separator replaces each "/" found after formatting.
        If Separator <> "" Then Str = Str.Replace("/", Separator)
        ConvD_AAAA_MM_GG = Str

    End Function
    '
    ' * Date the input date and returns a string in format AAAAMMGG
    ' 
    Public Function ConvD_AAAAMMGG(ByVal DateIN As Date, Optional ByVal AncheOra As Boolean = False) As String

        Dim Str As String

        Str = ""

        Str = Str & Format(DateIN, "yyyyMMdd")
        ' With AncheOra the time is added after an underscore as HHmmss.
        If AncheOra Then Str = Str & "_" & Format(DateIN, "HHmmss")
        ConvD_AAAAMMGG = Str

    End Function

    Public Function ConvAAAAMMGG_D(ByVal DateS As String) As Date
        Try
            ' Characters 7–8, 5–6 and 1–4 of a yyyyMMdd string are rearranged into day/month/year
            ' and converted by Conv. Any failure returns 1/1/1900.
            ConvAAAAMMGG_D = Conv(Mid(DateS, 7, 2) & "/" & Mid(DateS, 5, 2) & "/" & Mid(DateS, 1, 4), VariantType.Date)
        Catch
            ConvAAAAMMGG_D = #1/1/1900#
        End Try
    End Function
End Module
