' Provides the shared helpers of the [Global] module for turning interface text into another
' language, converting numbers between bases, and checking EAN codes, IBAN lengths and VAT
' numbers. Traduci resolves a text through an in-memory collection, which it loads once from
' TRANSLATE.TXT in the application folder, and appends each text it has not seen to that file.
' Traduci_TranslateTXT rewrites that same file into a new language by sending each row's text
' through Traduci_DaGoogleApis. ControllaPIVA_FromWebService queries the EU VIES service and
' leaves its results in shared ControllaPIVA_FromWebService_* globals that callers read after the
' call.
Imports System.Net
Imports System.Net.Sockets
Imports System.IO.Ports
Imports System.ServiceModel
Partial Public Module [Global]

#Region "Dember di Convezione"

#End Region

#Region "Variabili globali"

#End Region

#Region "Sezione Traduzione"

    ''' <summary>
    ''' Returns the translation of sTesto, or sTesto itself when the text is skipped or nothing is
    ''' found; Language and TrimString do not affect the result.
    ''' </summary>
    Public Function Traduci(ByVal sTesto As String, Optional ByVal Language As GlobalLanguage = GlobalLanguage.Unknown, Optional ByVal InsertNewRow As Boolean = True, Optional ByVal TrimString As Boolean = True, Optional ByVal ForceTranslate As Boolean = False) As String
        If APPLICATION_TRANSLATE = False Then
            Return sTesto
        End If
        If Conv(sTesto, VariantType.String, "") = "" Then
            Return sTesto
        End If
        If sTesto.Length = 1 Then
            Return sTesto
        End If
        ' Texts that start with a space, punctuation, a backslash, an asterisk, a hash or a
        ' bracket are returned as they are.
        Select Case Mid(sTesto, 1, 1)
            Case " ", ".", ":", "\", "*", "#", "["
                Return sTesto
        End Select
        If InStr(sTesto, " : ") > 0 Then
            Return sTesto
        End If
        ' Short texts containing a colon are left alone: "Codice: ABC" (11 characters) comes back
        ' unchanged, while "Codice cliente: x" (17 characters) goes on to the lookup.
        If InStr(sTesto, ":") > 0 Then
            If Len(sTesto) < 15 Then
                Return sTesto
            End If
        End If
        ' Multi-line text never reaches the lookup; only with ForceTranslate is each line
        ' translated on its own and rejoined with CrLf, and a single line comes back unchanged.
        If InStr(sTesto, vbCrLf) > 0 Then
            If ForceTranslate = True Then
                Dim n As Integer = NRigheCampoMemo(sTesto)
                If n > 1 Then
                    Dim sOut As String = ""
                    For i As Integer = 1 To n
                        ' The recursive call uses the default arguments, so ForceTranslate is
                        ' False and unknown lines are appended to the file as new rows.
                        sOut &= Traduci(CStr(Conv(RigaCampoMemo(sTesto, i), VariantType.String, "")))
                        If i < n Then
                            sOut &= vbCrLf
                        End If
                    Next i
                    sTesto = sOut
                End If
            End If
            Return sTesto
        End If
        Try
            ' The lookup key is built from at most the first 40 characters, so two texts that
            ' share their first 40 characters resolve to the same translation.
            Dim MyKeyNewField As String = ConvSSFixedLength(Mid(sTesto, 1, 40), 40, False)
            MyKeyNewField = MyKeyNewField.Replace(vbCrLf, "  ")
            Dim sFile As String = APPLICATION_PATH & "\TRANSLATE.TXT"
            ' The collection is filled on the first call only; the "_KEY_" entry added right away
            ' keeps Count above zero, so an empty or missing file is not read again on every call.
            If cAPPLICATION_TRANSLATE.Count = 0 Then
                cAPPLICATION_TRANSLATE.Add("", "_KEY_")
                Dim Alfa As ArrayList = IOReadTextFile_ArrayList(sFile, False)
                For Each MyLine As String In Alfa
                    Try
                        ' A row holds the key in columns 1-40 and the translation from column 42,
                        ' with column 41 as the separator, which matches the key-colon-text rows
                        ' appended below; any row whose Add throws is skipped and loading
                        ' continues.
                        Dim xKey As String = Mid(MyLine, 1, 40)
                        Dim xTrns As String = Mid(MyLine, 42)
                        cAPPLICATION_TRANSLATE.Add(xTrns, xKey)
                    Catch ex As Exception

                    End Try
                Next
            End If
            If cAPPLICATION_TRANSLATE.Contains(MyKeyNewField) = True Then
                sTesto = cAPPLICATION_TRANSLATE(MyKeyNewField)
            Else
                ' An unknown text is cached with itself as its translation and appended to the
                ' file, so it is written only once per run and can be translated in the file
                ' later.
                If InsertNewRow = True Then
                    sTesto = sTesto.Replace(vbCrLf, "  ")
                    cAPPLICATION_TRANSLATE.Add(sTesto, MyKeyNewField)
                    Dim MyRow As String = MyKeyNewField & ":" & sTesto
                    IOWriteTextFile_Append(sFile, MyRow)
                End If
            End If
        Catch ex As Exception
            ' Any failure in loading or lookup is ignored and the text is returned as it stands.
            Dim sDummy As String = ""
        End Try
        Return sTesto
    End Function

    ''' <summary>
    ''' Translates one text through the public translate.googleapis.com endpoint and returns the
    ''' translated text or, on any failure, the prepared input.
    ''' </summary>
    Public Function Traduci_DaGoogleApis(ByVal Text2Translate As String, ByVal SourceLang As String, ByVal TargetLang As String) As String
        Try

            ' Line breaks become ";;" so that multi-line text travels as a single query value and
            ' can be split again afterwards; double quotes become apostrophes because the reply is
            ' parsed by looking for double quotes.
            Text2Translate = SOSTSTRINGA(Text2Translate, vbCrLf, ";;", True)
            Text2Translate = SOSTSTRINGA(Text2Translate, Chr(34), "'", True)

            Dim sFileTmp As String = APPLICATION_PATH & "\TRANSLATE_GOOGLEAPIS.TMP"
            Dim MyUrl As String = "https://translate.googleapis.com/translate_a/single?client=gtx&sl="
            MyUrl &= SourceLang
            MyUrl &= "&tl=" & TargetLang
            MyUrl &= "&dt=t&q=" & Uri.EscapeDataString(Text2Translate)
            Dim WC As New WebClient
            WC.Headers.Add("user-agent", "Mozilla/5.0 (Windows NT 6.1) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/41.0.2228.0 Safari/537.36")
            ' The reply is saved to a fixed temporary file in the application folder, and only its
            ' first line is examined.
            WC.DownloadFile(MyUrl, sFileTmp)
            Dim sTesto As String = Text2Translate
            If IOExist(sFileTmp) = True Then
                Dim NewRow() As String = IOReadTextFile(sFileTmp, False)
                Dim MyRow As String = NewRow(0)
                Dim FieldX As String = ""
                Dim TestKey As String = """" & SourceLang & """"
                Dim iPos As Integer = InStr(MyRow, TestKey)
                ' The reply is used only when the quoted source-language code appears after its
                ' first character; otherwise sTesto stays as the prepared input.
                If iPos > 1 Then
                    ' The result is the text between the first two double quotes of the line, that
                    ' is, the first translated segment of the reply.
                    Dim iPrim As Integer = InStr(MyRow, """")
                    If iPrim > 0 Then
                        Dim iSec As Integer = InStr(Mid(MyRow, iPrim + 1), """")
                        If iSec > 0 Then
                            FieldX = Mid(MyRow, iPrim + 1, iSec - 1)
                        End If
                    End If
                    FieldX = FieldX.Trim
                    ' The ";;" markers return as CrLf together with any spaces the service puts
                    ' around them, longest pattern first: "Code;; Description" becomes "Code" CrLf
                    ' "Description".
                    FieldX = FieldX.Replace(" ;; ", vbCrLf)
                    FieldX = FieldX.Replace(" ;;", vbCrLf)
                    FieldX = FieldX.Replace(";; ", vbCrLf)
                    FieldX = FieldX.Replace(";;", vbCrLf)
                    ' Spaces added around a slash are removed unless the input itself contained "
                    ' / ".
                    If InStr(Text2Translate, " / ") = 0 Then
                        FieldX = FieldX.Replace(" / ", "/")
                    End If
                    sTesto = FieldX
                End If
                IOKill(sFileTmp, True, False)
            End If
            Return sTesto
        Catch ex As Exception
            ' On an exception the caller gets back the input with the ";;" and apostrophe
            ' substitutions already applied, not the text exactly as it was passed.
            Return Text2Translate
        End Try
    End Function

    ''' <summary>
    ''' Builds TRANSLATE_&lt;TargetLang&gt;_new.TXT from TRANSLATE.TXT by translating the text of
    ''' every row from Italian, keeping the original file and its keys untouched.
    ''' </summary>
    Public Sub Traduci_TranslateTXT(ByVal TargetLang As String)

        Dim sFileTranslate As String = APPLICATION_PATH & "\TRANSLATE.TXT"
        Dim TRN As ArrayList = IOReadTextFile_ArrayList(sFileTranslate, False)
        Dim NewTRN As New ArrayList()
        Dim iFor As Integer = TRN.Count
        Dim i As Integer = 0
        For i = 1 To iFor
            Dim MyTRN As String = CStr(TRN(i - 1))
            Try
                ' The first 41 characters hold the 40-character key plus the separator, so MyKey &
                ' newVal rebuilds a row in the same layout that Traduci reads.
                Dim MyKey As String = Mid(MyTRN, 1, 41)
                Dim MyVal As String = Mid(MyTRN, 42)
                ' A row whose text is "ITALIANO" is set directly to the target language code
                ' rather than sent for translation.
                If UCase(MyVal) = "ITALIANO" Then
                    MyVal = TargetLang
                End If
                ' The abbreviations are expanded before translation so that the service receives
                ' whole words.
                MyVal = MyVal.Replace("Num.", "Numero ")
                MyVal = MyVal.Replace("Ult.", "Ultima ")
                ' Longer abbreviations are handled before the shorter ones they begin with, such
                ' as "Cod.Mag." before "Cod.", "Rif.Int." before "Rif.", "Fatt.Cl." before "Fatt."
                ' and "Provv." before "Prov."; the other order would leave "Codice Mag.".
                MyVal = MyVal.Replace("Cod.Mag.", "Codice Magazzino ")
                MyVal = MyVal.Replace("Cod.", "Codice ")
                MyVal = MyVal.Replace("Descr.", "Descrizione ")
                MyVal = MyVal.Replace("Rif.Int.", "ID ")
                MyVal = MyVal.Replace("Rif.", "Riferimento ")
                MyVal = MyVal.Replace("Vs.", "Vostro ")
                MyVal = MyVal.Replace("Ns.", "Nostro ")
                MyVal = MyVal.Replace("Imp.", "Importo ")
                MyVal = MyVal.Replace("Impon.", "Imponibile ")
                MyVal = MyVal.Replace("Tot.", "Totale ")
                MyVal = MyVal.Replace("Reg.", "Registro ")
                MyVal = MyVal.Replace("Acq.", "Acquisto ")
                MyVal = MyVal.Replace("Vend.", "Vendita ")
                MyVal = MyVal.Replace("Ven.", "Vendita ")
                MyVal = MyVal.Replace("Corr.", "Corrispettivo ")
                MyVal = MyVal.Replace("Aliq.", "Aliquota ")
                MyVal = MyVal.Replace("QTA ", "Quantità ")
                MyVal = MyVal.Replace("Qta ", "Quantità ")
                MyVal = MyVal.Replace("Quant. ", "Quantità ")
                MyVal = MyVal.Replace("Rec.Contrib.", "Recupero Contributo ")
                MyVal = MyVal.Replace("Contrib.", "Recupero Contributo ")
                MyVal = MyVal.Replace("Contr.", "Contropartita ")
                MyVal = MyVal.Replace("Mov.Cont.", "Movimento Contabile ")
                MyVal = MyVal.Replace("Mov.Mag.", "Movimento Magazzino ")
                MyVal = MyVal.Replace("Cod.Mag.", "Codice Magazzino ")
                MyVal = MyVal.Replace("Prev.", "Offerta ")
                MyVal = MyVal.Replace("Ord.", "Ordine ")
                MyVal = MyVal.Replace("Fatt.Cl.", "Fattura Attiva ")
                MyVal = MyVal.Replace("Fatt.Forn.", "Fattura Passiva ")
                MyVal = MyVal.Replace("Fatt.", "Fattura ")
                MyVal = MyVal.Replace("Ric.Fisc.", "Ricevuta Fiscale ")
                MyVal = MyVal.Replace("Entr.", "Entrata ")
                MyVal = MyVal.Replace("Usc.", "Uscita ")
                MyVal = MyVal.Replace("Provv.", "Provvigioni ")
                MyVal = MyVal.Replace("Prov.", "Provincia ")
                MyVal = MyVal.Replace("Giac.", "Giacenza ")
                MyVal = MyVal.Replace("In Lav.", "In Lavorazione ")
                MyVal = MyVal.Replace("Ass.", "Assistenza ")
                ' Removes the space after any period that remains once the expansions are done.
                MyVal = MyVal.Replace(". ", ".")
                ' Traduci_DaGoogleApis handles its own errors, so a row is dropped from the output
                ' only when a step in this loop throws.
                Dim newVal As String = Traduci_DaGoogleApis(MyVal, "it", TargetLang)
                NewTRN.Add(MyKey & newVal)
            Catch ex As Exception
            End Try
        Next

        Dim sFileTranslateNewF As String = APPLICATION_PATH & "\TRANSLATE_" & TargetLang & "_new.TXT"
        IOWriteTextFile(sFileTranslateNewF, NewTRN, False, False)
    End Sub

#End Region

#Region "Da testare"

    ''' <summary>
    ''' Writes Numero in base nBase using the digits 0-9 and A-Z, adding each remainder to the front
    ''' of the result: 255 in base 16 gives remainder 15 ("F") with quotient 15, then the last digit
    ''' 15, so the result is "FF".
    ''' </summary>
    Public Function ConvNumBased(ByVal Numero As Long, ByVal nBase As Integer) As String
        Dim sReturn As String = ""
        Dim iRest As Integer = 0
        Dim iDev As Integer = 0
        ' The base is clamped to 2..36, the number of symbols in the digit string.
        If nBase < 2 Then nBase = 2
        If nBase > 36 Then nBase = 36
        Dim Dic As String = Microsoft.VisualBasic.Left("0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", nBase)
        iRest = CInt(Numero)
        iDev = CInt(Numero)
        ' Zero yields "0", while a negative number never enters the loop and yields an empty
        ' string.
        Do While iDev >= 0
            If iDev >= nBase Then
                iDev = CInt(Int(Numero / nBase))
                iRest = CInt(Numero - iDev * nBase)
                Numero = iDev
            Else
                iRest = iDev
                iDev = -1
            End If
            sReturn = Microsoft.VisualBasic.Mid$(Dic, CType(iRest + 1, Integer), 1) & sReturn
        Loop
        Return sReturn
    End Function

    ''' <summary>
    ''' Adds up the hexadecimal digits from right to left with weights 1, 16, 256 and so on: "1F"
    ''' gives 15*1 + 1*16 = 31.
    ''' </summary>
    Public Function ConvHexToDec(ByVal HexValue As String) As Long
        Dim lngNumDecimal As Long = 0
        Try
            Dim i As Integer = 0
            Dim lngPower As Long = 1
            Dim operazione As Long = 0
            For i = Len(HexValue) To 1 Step -1
                Select Case Microsoft.VisualBasic.Mid$(HexValue, i, 1)
                    Case "A" : operazione = lngPower * 10
                    Case "B" : operazione = lngPower * 11
                    Case "C" : operazione = lngPower * 12
                    Case "D" : operazione = lngPower * 13
                    Case "E" : operazione = lngPower * 14
                    Case "F" : operazione = lngPower * 15
                    Case Else
                        ' Characters other than uppercase A-F are converted through Conv as
                        ' decimal digits.
                        operazione = lngPower * Conv(Microsoft.VisualBasic.Mid$(HexValue, i, 1), VariantType.Integer, "")
                End Select
                lngNumDecimal = lngNumDecimal + operazione
                lngPower = lngPower * 16
            Next i
        Catch ex As Exception
        End Try
        ' If a step throws, the sum collected up to that point is returned.
        Return lngNumDecimal
    End Function

    ''' <summary>
    ''' Reverses ConvNumBased: each character's position in the digit string, minus one, is its
    ''' value, multiplied by nBase once for every character to its right; "FF" in base 16 gives 15 +
    ''' 15*16 = 255.
    ''' </summary>
    Public Function ConvBasedNum(ByVal NumStr As String, ByVal nBase As Integer) As Long
        Dim numDec As Long = 0
        Dim lungPar As Long = 0
        Dim CharNum As String = ""
        Dim Dic As String = Microsoft.VisualBasic.Left("0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", nBase)
        Dim i As Integer
        Dim j As Integer
        For i = Microsoft.VisualBasic.Len(NumStr) To 1 Step -1
            CharNum = Microsoft.VisualBasic.Mid$(NumStr, i, 1)
            lungPar = InStr(Dic, CharNum) - 1
            ' A character that is not in the digit string counts as 0.
            If lungPar < 0 Then lungPar = 0
            For j = 1 To Microsoft.VisualBasic.Len(NumStr) - i
                lungPar = lungPar * CType(nBase, Long)
            Next j
            numDec = numDec + lungPar
        Next i
        Return numDec
    End Function

    ''' <summary>
    ''' Appends an EAN check digit: from the rightmost character the digits take weights 3 and 1 in
    ''' turn, and the check digit brings the total up to a multiple of 10.
    ''' </summary>
    Public Function CalcolaEAN(ByVal ValIn As String) As String
        Dim ValOut As String = ValIn
        Dim bUno As Boolean = True
        Dim iTot1 As Integer = 0
        Dim iTot2 As Integer = 0
        Dim i As Integer
        Dim iTot3 As Integer
        Dim iTot4 As Integer
        For i = Microsoft.VisualBasic.Len(ValIn) To 1 Step -1
            If bUno = True Then
                iTot1 = CInt(iTot1 + Microsoft.VisualBasic.Val(Microsoft.VisualBasic.Mid$(ValIn, i, 1)))
                bUno = False
            Else
                iTot2 = CInt(iTot2 + Microsoft.VisualBasic.Val(Microsoft.VisualBasic.Mid$(ValIn, i, 1)))
                bUno = True
            End If
        Next i
        iTot1 = iTot1 * 3
        iTot3 = iTot1 + iTot2
        ' For "400638133393" the weight-3 digits add to 23, giving 69, and the weight-1 digits add
        ' to 20; the total of 89 leaves 9, so the check digit is 10 - 9 = 1 and the result is
        ' "4006381333931".
        iTot4 = CInt(iTot3 - (Microsoft.VisualBasic.Int(iTot3 / 10) * 10))
        If iTot4 > 0 Then
            iTot4 = 10 - iTot4
        End If
        ValOut = ValOut & CStr(iTot4)
        CalcolaEAN = ValOut
    End Function

#End Region

#Region "Da Verificare"

    ''' <summary>
    ''' Decides numeric by comparing the full type name of the value with the CONVSQL_* type-name
    ''' constants and "System.Currency".
    ''' </summary>
    Public Function IsNumericByType(ValueIn As Object) As Boolean
        Dim sType As String = ValueIn.GetType.ToString
        Select Case sType
            Case CONVSQL_LONG : Return True
            Case CONVSQL_INTEGER : Return True
            Case CONVSQL_INT16 : Return True
            Case CONVSQL_INT32 : Return True
            Case CONVSQL_INT64 : Return True
            Case CONVSQL_DOUBLE : Return True
            Case CONVSQL_SINGLE : Return True
            Case CONVSQL_DECIMAL : Return True
            Case "System.Currency" : Return True
        End Select
        Return False
    End Function

#End Region

#Region "Da non usare"

    ''' <summary>
    ''' Returns True for an empty string or when any character falls outside "0".."9" by string
    ''' comparison, and False only when every character is a digit: "123" gives False, "12A" gives
    ''' True.
    ''' </summary>
    Public Function IsAlfaNumerico(ByVal StrIN As String) As Boolean
        If StrIN = "" Then
            Return True
        End If
        Dim bRet As Boolean = False
        Dim i As Integer
        For i = 1 To Len(StrIN)
            If Mid(StrIN, i, 1) < "0" Or Mid(StrIN, i, 1) > "9" Then
                bRet = True
            End If
        Next
        Return bRet
    End Function
    ''' <summary>
    ''' Only IBANs that begin with "IT", in any case, are checked, and then only for a length of 27;
    ''' any other value, including empty, is accepted.
    ''' </summary>
    Public Function ControllaIBAN(ByVal wIBAN As String) As Boolean
        If wIBAN <> "" Then
            If UCase(Mid(wIBAN, 1, 2)) = "IT" Then
                If Len(wIBAN) <> 27 Then Return False
            End If
        End If
        Return True
    End Function

#End Region

#Region "Da cancellare"

    ''' <summary>
    ''' Recomputes the check digit over all but the last character and compares the result with the
    ''' whole code, so "4006381333931" passes.
    ''' </summary>
    Public Function ControllaEAN(ByVal CodEAN As String) As Boolean
        If CalcolaEAN(Mid(CodEAN, 1, Len(CodEAN) - 1)) = CodEAN Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True when VIES reports the VAT number valid and False when it does not, or when the
    ''' call fails, in which case ControllaPIVA_FromWebService_NoService tells the two cases apart.
    ''' </summary>
    Public Function ControllaPIVA_FromWebService(ByVal PIVA As String) As Boolean
        Try
            ' The shared result globals are reset first, so values from an earlier call are never
            ' mistaken for this one's.
            ControllaPIVA_FromWebService_NoService = False
            ControllaPIVA_FromWebService_Dati = ""
            ControllaPIVA_FromWebService_DatiAnag.SetDefault()
            Dim sCountry As String = "IT"
            ' A number that does not start with a digit has its spaces removed and its first two
            ' characters used as the country code; otherwise the country is "IT".
            If Mid(PIVA, 1, 1) < "0" Or Mid(PIVA, 1, 1) > "9" Then
                PIVA = PIVA.Replace(" ", "")
                sCountry = Mid(PIVA, 1, 2)
                PIVA = Mid(PIVA, 3)
            End If
            Dim WB As New WebClient
            Dim sXmlSend As String = "<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:urn=""urn:ec.europa.eu:taxud:vies:services:checkVat:types""><soapenv:Header/><soapenv:Body><urn:checkVat><urn:countryCode>COUNTRY</urn:countryCode><urn:vatNumber>VATNUMBER</urn:vatNumber><urn:memberStateCode>MEMBERSTATECODE</urn:memberStateCode><urn:number>NUMBER</urn:number></urn:checkVat></soapenv:Body></soapenv:Envelope>"
            ' Placeholders are filled by plain text replacement, and "VATNUMBER" must be replaced
            ' before "NUMBER" because it contains that word.
            sXmlSend = sXmlSend.Replace("COUNTRY", sCountry)
            sXmlSend = sXmlSend.Replace("VATNUMBER", PIVA)
            sXmlSend = sXmlSend.Replace("MEMBERSTATECODE", "")
            sXmlSend = sXmlSend.Replace("NUMBER", "")
            WB.Headers(HttpRequestHeader.ContentType) = "text/xml; charset=utf-8"
            Dim sXmlReceive As String = WB.UploadString("https://ec.europa.eu/taxation_customs/vies/services/checkVatService", sXmlSend)
            ' The reply is matched in lowercase, and no XML parser is used; the name and address
            ' below are cut out between their tags.
            If InStr(LCase(sXmlReceive), "<ns2:valid>true</ns2:valid>") > 0 Then
                Try
                    Dim ip1 As Integer = InStr(LCase(sXmlReceive), "<ns2:name>")
                    Dim ip2 As Integer = InStr(LCase(sXmlReceive), "</ns2:name>")
                    If ip1 > 0 Then
                        Dim xNome1 As String = ""
                        ' The offset 10 is the length of "<ns2:name>". The name is split into a
                        ' first part of 30 characters in RagSoc and the rest in RagSoc2.
                        xNome1 = Mid(sXmlReceive, ip1 + 10, ip2 - ip1 - 10)
                        ControllaPIVA_FromWebService_Dati += xNome1 & vbCrLf
                        ControllaPIVA_FromWebService_DatiAnag.RagSoc = Mid(xNome1, 1, 30)
                        ControllaPIVA_FromWebService_DatiAnag.RagSoc2 = Mid(xNome1, 31)
                    End If
                Catch ex As Exception
                End Try
                Try
                    Dim ip1 As Integer = InStr(LCase(sXmlReceive), "<ns2:address>")
                    Dim ip2 As Integer = InStr(LCase(sXmlReceive), "</ns2:address>")
                    If ip1 > 0 Then
                        Dim xAddr1 As String = Mid(sXmlReceive, ip1 + 13, ip2 - ip1 - 13)
                        ControllaPIVA_FromWebService_Dati += xAddr1 & vbCrLf
                        xAddr1 = xAddr1.Replace(vbLf, vbCrLf)
                        Dim sIN As String = RigaCampoMemo(xAddr1, 1)
                        Dim sZip_Com_Prov As String = RigaCampoMemo(xAddr1, 2)
                        ControllaPIVA_FromWebService_DatiAnag.Indi = Mid(sIN, 1, 30)
                        ControllaPIVA_FromWebService_DatiAnag.Indi2 = Mid(sIN, 31)
                        If Len(sZip_Com_Prov) > 9 Then
                            ControllaPIVA_FromWebService_DatiAnag.Zip = Mid(sZip_Com_Prov, 1, 5)
                            Try
                                ' For "00100 ROMA RM" (13 characters) the postcode is "00100", the
                                ' town is the 4 characters from position 7, "ROMA", and the
                                ' province is the last 2, "RM".
                                ControllaPIVA_FromWebService_DatiAnag.Com = Mid(sZip_Com_Prov, 7, Len(sZip_Com_Prov) - 9)
                            Catch ex As Exception
                                ControllaPIVA_FromWebService_DatiAnag.Com = Mid(sZip_Com_Prov, 7)
                            End Try
                            ControllaPIVA_FromWebService_DatiAnag.Prov = Microsoft.VisualBasic.Right(sZip_Com_Prov, 2)
                        End If
                    End If
                Catch ex As Exception
                End Try
                ' Errors while reading the name or address are ignored, so a valid number still
                ' returns True with those fields left partly filled.
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any exception, such as a network failure, shows a message, opens the VIES page in
            ' the browser and sets NoService before returning False.
            Messaggio("Il servizio Web non sembra essere accessibile" & vbCrLf & "Inserire i dati per la verifica sulla pagina che verrà aperta ora", "", True, False, False)
            ExecuteWinCmd("https://ec.europa.eu/taxation_customs/vies/#/vat-validation", "", False, True)
            ControllaPIVA_FromWebService_NoService = True
            Return False
        End Try
    End Function


#End Region

End Module
