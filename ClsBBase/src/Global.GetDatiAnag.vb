' Collects contact data for Italian businesses and checks VAT numbers and email addresses.
' GetDatiAnagFromDomain downloads a site's home page and scans each line for keyword labels. It
' fills a Global_DatiAnag with phone, fax, certified mail and an 11-character VAT number. When
' asked, it then passes that number to GetDatiAnagFromPIVA, which splits the web service's
' multi-line reply into name, address, ZIP, town and province. ControllaPIVA checks the VAT check
' digit offline, ControllaEmail and ControllaEmail_IsPEC test address shape and certified-mail
' domains, and ControllaEmail_Exist asks the recipient's mail server over SMTP whether it accepts
' the address.
Imports System.Web
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Security.Cryptography
Imports System.Object

Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Module [Global]


    
    ''' <summary>
    ''' The result starts from SetDefault values, and each field found later overwrites the previous
    ''' one, so when a label appears several times in the page the last match wins. Any exception
    ''' during download or parsing is swallowed, which keeps the fields gathered up to that point.
    ''' </summary>
    Public Function GetDatiAnagFromDomain(ByVal Domain As String, Optional ByVal bRagSocFromVIES As Boolean = True) As Global_DatiAnag
        Dim r As New Global_DatiAnag
        r.SetDefault()
        r.Web = "www." & Domain
        r.Web = r.Web.Replace("@", "")
        Try

            Debug.Print(Domain)
            Domain = Domain.Replace("@", "")
            Dim PathFile As String = GetPath_Archivio("") & "\" & "www." & Domain & ".htm"
            WebDownloadFile("http://www." & Domain, PathFile, "")

            Dim DirX As String = "C:\_DA FARE"
            If IOPathExist(DirX) Then
                Dim PathFile2 As String = DirX & "\" & "www." & Domain & ".htm"
                FileCopy(PathFile, PathFile2)
            End If

            ' Every uppercased line is searched for each label. The VAT and codice fiscale labels
            ' feed the final branch of the scan, which stores into r.Cell. TEL, TELEFONO,
            ' TELEPHONE, PHONE and MOBILE feed Telefono, FAX feeds Fax and PEC feeds EMail.
            Dim a As New ArrayList

            a.Add("P.I. ")
            a.Add("P. I. ")
            a.Add("P.IVA ")
            a.Add("P.I.V.A. ")
            a.Add("P. IVA ")
            a.Add("P.IVA. ")
            a.Add("PART.IVA ")
            a.Add("PARTITA IVA ")

            a.Add("CODICE FISCALE ")
            a.Add("COD.FISC.")
            a.Add("C.F. ")

            a.Add("TEL. ")
            a.Add("TELEFONO ")
            a.Add("TELEPHONE ")
            a.Add("PHONE ")
            a.Add("MOBILE ")
            a.Add("FAX ")

            a.Add("PEC ")

            Dim q As ArrayList = IOReadTextFile_ArrayList(PathFile, False)
            IOKill(PathFile, True, False)

            For Each x As String In q

                ' Uppercasing makes keyword matching case-insensitive. Colons and "&nbsp;" become
                ' spaces, so "P.IVA:" matches "P.IVA ".
                x = UCase(x)
                x = x.Replace(":", " ")
                x = x.Replace("&NBSP;", " ")

                For Each y As String In a

                    ' InStr finds only the first occurrence of each label on a line. i is moved to
                    ' the label's last character, so the first increment in the loop lands just
                    ' after it; "P.IVA: 12345678903" becomes "P.IVA  12345678903", the label is
                    ' found at 1 and i becomes 6.
                    Dim i As Integer = InStr(x, y)
                    If i > 0 Then
                        i += Len(y) - 1
                        Dim S_PartitaIVA As String = ""
                        Dim S_TelMobile As String = ""
                        Dim S_Fax As String = ""
                        Dim S_Pec As String = ""
                        Dim StopAlReturn As Boolean = True

                        Do
                            i += 1
                            ' The cap bounds the scan. Past the end of the line Mid returns an
                            ' empty string, and an empty character and "<" are the stop characters
                            ' used by every branch below.
                            If i > 5000000 Then Exit Do
                            Dim SCar As String = Mid(x, i, 1)

                            Dim StopReturnByCar As Boolean = False

                            If Conv(SCar, VariantType.String, "") = "" Then StopReturnByCar = True
                            If SCar = "<" Then StopReturnByCar = True

                            ' Phone branch: digits, spaces, "+", "-" and "/" are collected, and
                            ' any other character ends the number. A stop character after some
                            ' digits also ends it, except once when it is a space and the buffer
                            ' holds 1 to 8 characters.
                            If Mid(y, 1, 3) = "TEL" Or Mid(y, 1, 6) = "MOBILE" Or Mid(y, 1, 5) = "PHONE" Then

                                If StopReturnByCar And S_TelMobile <> "" Then
                                    If SCar = " " And StopAlReturn And Len(S_TelMobile) > 0 And Len(S_TelMobile) < 9 Then
                                        StopAlReturn = False
                                    Else
                                        Exit Do
                                    End If
                                End If

                                Select Case SCar
                                    Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", " ", "+", "-", "/"
                                        S_TelMobile &= SCar
                                        ' Clearing the buffer when it reads "+39" drops the
                                        ' country prefix. "+39 06 1234567" collects "+39", is
                                        ' emptied, then gathers " 06 1234567", which becomes
                                        ' "061234567" once spaces are removed.
                                        If Trim(S_TelMobile) = "+39" Then S_TelMobile = ""
                                    Case Else
                                        Exit Do
                                End Select

                            ElseIf Mid(y, 1, 3) = "FAX" Then

                                ' Fax follows the same rules as the phone branch, including the
                                ' prefix removal, and fills only Fax.
                                If StopReturnByCar And S_Fax <> "" Then
                                    If SCar = " " And StopAlReturn And Len(S_Fax) > 0 And Len(S_Fax) < 9 Then
                                        StopAlReturn = False
                                    Else
                                        Exit Do
                                    End If
                                End If

                                Select Case SCar
                                    Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", " ", "+", "-", "/"
                                        S_Fax &= SCar
                                        If Trim(S_Fax) = "+39" Then S_Fax = ""
                                    Case Else
                                        Exit Do
                                End Select

                            ElseIf Mid(y, 1, 3) = "PEC" Then

                                ' Every non-space character up to the first stop character is
                                ' kept, so the address ends at a tag or at the end of the line.
                                ' Afterwards it is accepted only if it contains "@".
                                If StopReturnByCar And S_Pec <> "" Then
                                    Exit Do
                                End If
                                If SCar <> " " Then
                                    S_Pec &= SCar
                                End If

                            Else
                                ' VAT and fiscal-code labels: spaces, "I", "T" and "." are
                                ' dropped, so "IT12345678903" yields "12345678903". Only a result
                                ' of exactly 11 characters is stored.
                                If StopReturnByCar And S_PartitaIVA <> "" Then
                                    Exit Do
                                End If
                                If SCar <> " " And SCar <> "I" And SCar <> "T" And SCar <> "." Then S_PartitaIVA &= SCar
                            End If

                        Loop
                        If Mid(y, 1, 3) = "TEL" Or Mid(y, 1, 6) = "MOBILE" Or Mid(y, 1, 5) = "PHONE" Then
                            ' Spaces are stripped, and an empty result leaves any earlier phone
                            ' value in place.
                            S_TelMobile = S_TelMobile.Replace(" ", "")
                            If S_TelMobile <> "" Then
                                r.Telefono = S_TelMobile
                            End If
                        ElseIf Mid(y, 1, 3) = "FAX" Then
                            S_Fax = S_Fax.Replace(" ", "")
                            If S_Fax <> "" Then
                                r.Fax = S_Fax
                            End If
                        ElseIf Mid(y, 1, 3) = "PEC" Then
                            If InStr(S_Pec, "@") = 0 Then
                                S_Pec = ""
                            End If
                            If S_Pec <> "" Then
                                r.EMail = S_Pec
                            End If
                        Else
                            If Len(S_PartitaIVA) = 11 Then
                                r.Cell = S_PartitaIVA
                            End If
                        End If
                    End If
                Next
            Next

        Catch ex As Exception

        End Try

        ' The service lookup runs only when a VAT number was found and bRagSocFromVIES is True. If
        ' the lookup supplies no company name, the domain without "@" is used as RagSoc.
        If bRagSocFromVIES And Conv(r.Cell, VariantType.String, "") <> "" Then
            GetDatiAnagFromPIVA(r.Cell, r)
            If r.RagSoc = "" Then r.RagSoc = Domain
        End If


        Return r
    End Function

    
    ''' <summary>
    ''' Dato un numero di p.iva, restituisce i dati anagaragfici disponibili recuperando tramite un webservice 
    ''' </summary>
    Public Sub GetDatiAnagFromPIVA(ByVal PIVA As String, ByRef DAOut As Global_DatiAnag)
        ' The reply text is taken from ControllaPIVA_FromWebService_Dati only after the call
        ' returns True. On False, or on an empty reply or one starting with "---", DAOut keeps its
        ' incoming values.
        If ControllaPIVA_FromWebService(PIVA) Then
            Dim Str As String = ControllaPIVA_FromWebService_Dati

            If ControllaPIVA_FromWebService_Dati = "" Or Mid(ControllaPIVA_FromWebService_Dati, 1, 3) = "---" Then
                'PIVA non censita
            Else

                Str = Str.Replace(vbLf, vbCrLf)

                DAOut.RagSoc = RigaCampoMemo(Str, 1)
                DAOut.Indi = RigaCampoMemo(Str, 2)
                DAOut.Com = RigaCampoMemo(Str, 3)
                ' The town line is split only when it has the expected shape. For "00100 ROMA RM",
                ' the space at position 6 gives Zip "00100" and Com "ROMA RM"; then the space
                ' before the last two characters gives Prov "RM" and Com "ROMA". A line without
                ' those spaces stays whole in Com.
                If Mid(DAOut.Com, 6, 1) = " " Then
                    DAOut.Zip = Mid(DAOut.Com, 1, 5)
                    DAOut.Com = Mid(DAOut.Com, 7)
                End If

                If Mid(Right(DAOut.Com, 3), 1, 1) = " " Then
                    DAOut.Prov = Right(DAOut.Com, 2)
                    DAOut.Com = Mid(DAOut.Com, 1, Len(DAOut.Com) - 3)
                End If

            End If
        Else
            'PIVA non reale
        End If
    End Sub

    ''' <summary>
    ''' Checks the check digit of an 11-digit VAT number. Digits at odd positions 1 to 9 are added
    ''' as they are; digits at even positions 2 to 10 are doubled, with both digits of a two-digit
    ''' product summed; then the digit at position 11 is added. The number passes when the total is
    ''' a multiple of 10. For "12345678903": 1+3+5+7+9 = 25, doubled evens 4+8+3+7+0 = 22, plus 3
    ''' gives 50, so it passes.
    ''' </summary>
    Public Function ControllaPIVA(ByVal PIVA As String) As Boolean
        Dim sum, x As Integer
        Dim temp_i As Integer = 0
        Dim temp_x As String = ""

        ' Non-numeric input, or any length other than 11, fails before the sum is built.
        If IsNumeric(PIVA) = False Then Return False

        If Len(PIVA) <> 11 Then Return False

        sum = 0

        sum = sum + Val(Mid(PIVA, 1, 1))
        sum = sum + Val(Mid(PIVA, 3, 1))
        sum = sum + Val(Mid(PIVA, 5, 1))
        sum = sum + Val(Mid(PIVA, 7, 1))
        sum = sum + Val(Mid(PIVA, 9, 1))

        x = 1
        Do
            temp_i = Val(Mid(PIVA, x * 2, 1)) * 2

            If temp_i < 10 Then
                sum = sum + temp_i
            Else
                temp_x = CStr(temp_i)
                temp_i = Val(Mid(temp_x, 1, 1)) + Val(Mid(temp_x, 2, 1))
                sum = sum + temp_i
            End If

            x = x + 1
        Loop Until x > 5

        sum = sum + Val(Mid(PIVA, 11, 1))

        If sum / 10 <> Int(sum / 10) Then Return False

        Return (True)
    End Function

    ''' <summary>
    ''' An empty address counts as valid. A non-empty one needs an "@" and a "." anywhere and no
    ''' space, so "a@b" fails while "a.b@c" passes.
    ''' </summary>
    Public Function ControllaEmail(ByVal Email As String) As Boolean

        If Email <> "" Then
            If InStr(Email, "@") = 0 Or InStr(Email, ".") = 0 Then Return False
            If InStr(Conv(Email, VariantType.String, ""), " ") > 0 Then Return False
        End If

        Return (True)

    End Function

    ''' <summary>
    ''' The address is lowercased and must first pass ControllaEmail, so an empty string returns
    ''' False. It is flagged as certified mail when any of the domain fragments below occurs in it,
    ''' and the order of the checks does not matter.
    ''' </summary>
    Public Function ControllaEmail_IsPEC(ByVal IndEmail As String) As Boolean
        Dim bRit As Boolean = False
        IndEmail = LCase(IndEmail)
        If ControllaEmail(IndEmail) Then
            If InStr(IndEmail, "@pec.") > 0 Then bRit = True
            If InStr(IndEmail, "@pec-") > 0 Then bRit = True
            If InStr(IndEmail, "@cert.") > 0 Then bRit = True
            If InStr(IndEmail, "@pcert.") > 0 Then bRit = True


            If InStr(IndEmail, "@legal") > 0 Then bRit = True
            If InStr(IndEmail, "legalmail.it") > 0 Then bRit = True
            If InStr(IndEmail, "@legpec") > 0 Then bRit = True
            If InStr(IndEmail, "@lamiapec.it") > 0 Then bRit = True
            If InStr(IndEmail, "gigapec.it") > 0 Then bRit = True
            If InStr(IndEmail, "messaggipec.it") > 0 Then bRit = True
            If InStr(IndEmail, "-pec.it") > 0 Then bRit = True
            If InStr(IndEmail, "@postecert") > 0 Then bRit = True
            If InStr(IndEmail, "@pcert.postecert") > 0 Then bRit = True
            If InStr(IndEmail, "@postemailcert") > 0 Then bRit = True
            If InStr(IndEmail, "@postacert") > 0 Then bRit = True

            If InStr(IndEmail, "@certpec.com") > 0 Then bRit = True
            If InStr(IndEmail, "@obiettivopec.com") > 0 Then bRit = True
            If InStr(IndEmail, "@certificata.info") > 0 Then bRit = True
            If InStr(IndEmail, "@sicurezzapostale") > 0 Then bRit = True
            If InStr(IndEmail, "@arubapec") > 0 Then bRit = True
            If InStr(IndEmail, "@registerpec") > 0 Then bRit = True
            If InStr(IndEmail, "@pecsicura") > 0 Then bRit = True
            If InStr(IndEmail, "@pecprofessionisti") > 0 Then bRit = True
            If InStr(IndEmail, "@peceasy") > 0 Then bRit = True
            If InStr(IndEmail, "@mypec") > 0 Then bRit = True
            If InStr(IndEmail, "@okpec") > 0 Then bRit = True
            If InStr(IndEmail, "@blackpec") > 0 Then bRit = True
            If InStr(IndEmail, "@keypec") > 0 Then bRit = True
        End If

        Return bRit
    End Function

    ''' <summary>
    ''' Returns "OK", the server's raw reply line to RCPT TO, or an empty string. The empty string
    ''' comes back when the input is refused, when SoloCerti rejects a guessed host, or when the
    ''' connection fails.
    ''' </summary>
    Public Function ControllaEmail_Exist(ByVal Email As String, Optional ByVal SoloCerti As Boolean = False) As String

        Dim Ris As String = ""
        Dim x As Integer
        Dim strSender As String = COMPANY_EMAIL
        Dim strReceipient As String = Email


        'Check Input
        x = InStr(Email, "@")
        If x = 0 Then
            Return Ris
        End If
        ' A line break in the address would split the RCPT TO command into extra protocol lines,
        ' so such input is refused.
        If InStr(Email, vbCr) > 0 Or InStr(Email, vbLf) > 0 Then
            Return Ris
        End If


        ' The domain is everything after the first "@", lowercased.
        Dim ADomain As String = LCase(Mid(Email, x + 1))

        Dim strHost As String = ""

        ' The first table gives fixed hosts for a few domains and guesses "mx." plus the domain
        ' for the rest. With SoloCerti set, a guessed host ends the check, so only the domains
        ' listed here are probed.
        Select Case ADomain
            Case "gmail.com"
                strHost = "gmail-smtp-in.l.google.com"
            Case "fastwebnet.it"
                strHost = "mx1.fastwebnet.it"
            Case "pec.it"
                strHost = "mx.pec.aruba.it"
            Case Else
                strHost = "mx." & ADomain
        End Select

        If SoloCerti Then
            If strHost = "mx." & ADomain Then Return Ris
        End If


        ' This second table only changes domains that fell to the guess above, so it takes effect
        ' only when SoloCerti is False.
        Select Case ADomain
            Case "libero.it"
                strHost = "mx.libero.it"
            Case "tiscali.it"
                strHost = "etb-3.mail.tiscali.it"
            Case "alice.it"
                strHost = "smtp.aliceposta.it"
            Case "tin.it"
                strHost = "smtp.tin.it"
            Case "virgilio.it"
                strHost = "smtp.virgilio.it"
            Case "vodafone.it"
                strHost = "mx.vodafone.arubamail.it"
            Case "interfree.it"
                strHost = "vdomainha-If-mx.interfree.it"
        End Select

        Dim ServerPort As Integer = 25

        Try

            ' Using disposes the client even when a read or write throws; such exceptions land in
            ' the Catch and leave Ris empty.
            Using objTcpClient As New System.Net.Sockets.TcpClient(strHost, ServerPort)

            Dim strNewLine As String = vbCrLf
            Dim strResponse As String
            Dim bytSend() As Byte

            Dim objTcpStream As System.Net.Sockets.NetworkStream
            objTcpStream = objTcpClient.GetStream()

            'Wrap the stream for easy reading
            Dim objReader As New System.IO.StreamReader(objTcpStream)

            'Read in the greeting.
            strResponse = objReader.ReadLine()

            ' Each command is followed by reading exactly one reply line. Only the reply to RCPT
            ' TO is examined, because each earlier one is overwritten.
            bytSend = ConvSByteArray("helo verify-email.org" & vbCrLf)
            objTcpStream.Write(bytSend, 0, bytSend.Length)
            'Read in the response
            strResponse = objReader.ReadLine()

            'Tell the mail server our email address.
            bytSend = ConvSByteArray("MAIL FROM:<" & strSender & ">" & vbCrLf)
            objTcpStream.Write(bytSend, 0, bytSend.Length)

            'Read in the response
            strResponse = objReader.ReadLine()

            'Tell the mail server about the person we are trying to send a message to.
            bytSend = ConvSByteArray("RCPT TO:<" & strReceipient & "> " & vbCrLf)
            objTcpStream.Write(bytSend, 0, bytSend.Length)

            'Read in the response.
            strResponse = objReader.ReadLine()

            ' The reply is matched on " OK" anywhere after uppercasing, so a reply carrying only a
            ' numeric code without that text is returned as it is.
            If InStr(UCase(strResponse), " OK") > 0 Then
                Ris = "OK"
            Else
                Ris = strResponse
            End If

            'Close the connection
            bytSend = ConvSByteArray("QUIT" & strNewLine)
            ' QUIT is sent without reading its reply before the client is closed.
            objTcpStream.Write(bytSend, 0, bytSend.Length)
            objTcpClient.Close()
            End Using

        Catch ex As Exception
            Dim a As String = ""
        End Try

        Return Ris

    End Function

End Module
