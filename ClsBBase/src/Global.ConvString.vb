Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms

Partial Module [Global]

    '** id oggetti di SQL

    '===================================================================================
    '''   <summary>
    ''' Ritorna un array di linee da una stringa separata dai caratteri passati
    ''' </summary>
    ''' <param name="sIn">Stringa input</param>
    ''' <param name="DefaultObj">Oggetto vuoto di definizione del tipo. Deve essere tupizzato con un tipo definito dall'utente</param>
    ''' <param name="SepCol">Separatore di colonne</param>
    ''' <remarks></remarks>
    Public Function ConvStringToCollection(ByVal sIn As String, ByVal DefaultObj As Object, Optional ByVal SepCol As String = "</b>") As Collection
        Dim retColl As New Collection

        ClearCollection(retColl)

        Try
            '** converto nella vecchia gestione dal HTML del server
            sIn = sIn.Replace(SepCol, vbTab)
            sIn = sIn.Replace("<br>", vbCrLf)

            '** scorro tutte le righe
            Dim Hkey(0) As String

            ' Row 1 holds the field names and each later row becomes one object. Any failure, such
            ' as a header naming no public field of DefaultObj, ends the loop. The rows added
            ' before it are still returned.
            For nRow As Integer = 1 To NRigheCampoMemo(sIn)
                Dim nCol As Integer = 0
                If nRow = 1 Then
                    '** Prima riga = intestazioni HASH
                    Do
                        nCol += 1
                        Dim strNomeCol As String = Conv(CampoMemoRigaColonna(sIn, nRow, nCol, vbTab), VariantType.String, "")
                        If strNomeCol = "" Then Exit Do
                        ' Hkey(0) stays unused and names start at index 1, matching the 1-based
                        ' column index. The header ends at the first empty column name.
                        ReDim Preserve Hkey(nCol)
                        Hkey(nCol) = strNomeCol
                    Loop
                Else
                    '** contenuto del Default Obj 
                    Dim oDefault As ValueType = DefaultObj
                    ' SetValue on a boxed struct changes that box, so the fields are written
                    ' through this ValueType reference. An unboxed local copy of the struct would
                    ' not be modified.
                    Dim oCorrente As Object
                    For nCol = 1 To UBound(Hkey)
                        Dim finfo As FieldInfo = oDefault.GetType.GetField(Hkey(nCol))
                        Dim strDatoColonna As String = Conv(CampoMemoRigaColonna(sIn, nRow, nCol, vbTab), VariantType.String, "")
                        Dim TargetType As VariantType = ConvTypeToVarType(finfo.FieldType)
                        finfo.SetValue(oDefault, Conv(strDatoColonna, TargetType, ""))
                    Next
                    oCorrente = oDefault

                    retColl.Add(oCorrente)
                End If
            Next

        Catch ex As Exception
            '** null
        End Try
        Return retColl

    End Function

    '===================================================================================
    '''   <summary>
    ''' Ritorna un array di linee da una stringa separata da VBcrlf
    ''' </summary>
    ''' <param name="StrInput">Stringa input</param>
    ''' <remarks></remarks>
    Public Function ConvStringWithCrlfToArrayList(ByVal StrInput As String) As ArrayList
        Dim ris As New ArrayList
        '** scorro tutte le righe
        For nRow As Integer = 1 To NRigheCampoMemo(StrInput)
            ris.Add(Conv(RigaCampoMemo(StrInput, nRow), VariantType.String, ""))
        Next nRow
        Return ris

    End Function

    '===================================================================================
    '''   <summary>
    ''' Ritorna un array di linee da una stringa separata da VBcrlf
    ''' nb. Può essere sostituita col semplce Split
    ''' </summary>
    ''' <param name="StrInput">Stringa input</param>
    ''' <remarks></remarks>
    Public Function ConvStringToArrayList(ByVal StrInput As String) As ArrayList
        Dim ris As New ArrayList
        Try
            ' Lone LF or lone CR is turned into CRLF only when the text has no CRLF at all, so
            ' mixed line ends are left as they are.
            Dim SeparatoreA As Integer = InStr(StrInput, vbCrLf)
            If SeparatoreA = 0 Then
                StrInput = StrInput.Replace(vbLf, vbCrLf)
                SeparatoreA = InStr(StrInput, vbCrLf)
            End If
            If SeparatoreA = 0 Then
                StrInput = StrInput.Replace(vbCr, vbCrLf)
                SeparatoreA = InStr(StrInput, vbCrLf)
            End If
            ' The split is on LF only, so items taken from CRLF text keep the CR at their end.
            ' Null input throws at Replace, and the Catch returns an empty list.
            Dim ris2 As String() = Split(StrInput, vbLf)
            ris.AddRange(ris2)

        Catch ex As Exception
            '** null
        End Try
        Return ris

    End Function

    '===================================================================================
    ''' <summary>
    ''' Ritorna una stringa con gli tags HTML riportati a crlf e tab
    ''' </summary>
    ''' <remarks></remarks>
    Function ConvSWebToString(ByVal StringaInput As String) As String
        Dim ris As String = StringaInput
        ' This is the inverse of ConvStringToSWeb. Only CRLF pairs round-trip, because a lone LF
        ' is never turned into "<br>".
        ris = ris.Replace("<br>", vbCrLf)
        ris = ris.Replace("<vbtab>", vbTab)
        Return ris
    End Function
    '===================================================================================
    '===================================================================================
    ''' <summary>
    ''' Ritorna una stringa con crlf e tab riportati a tags HTML 
    ''' </summary>
    ''' <remarks></remarks>
    Function ConvStringToSWeb(ByVal StringaInput As String) As String
        Dim ris As String = StringaInput
        ris = ris.Replace(vbCrLf, "<br>")
        ris = ris.Replace(vbTab, "<vbtab>")
        Return ris
    End Function
    '===================================================================================
    ''' <summary>
    ''' Ritorna il tipo di dato VariantType dal Datatype Stringa di SQL
    ''' </summary>
    ''' <param name="sDT">Stringa SQL</param>
    ''' <remarks></remarks>
    Function ConvDataTypeSQLToVarType(ByVal sDT As String) As VariantType
        Dim Tmp As VariantType = VariantType.String
        ' Unknown names fall back to String. Int16, Int32 and Int64 all map to Long.
        Select Case sDT
            Case CONVSQL_CHAR
                Tmp = VariantType.String
            Case CONVSQL_BOOL
                Tmp = VariantType.Boolean
            Case CONVSQL_DATE
                Tmp = VariantType.Date
            Case CONVSQL_DECIMAL
                Tmp = VariantType.Decimal
            Case CONVSQL_DOUBLE
                Tmp = VariantType.Double
            Case CONVSQL_SINGLE
                Tmp = VariantType.Single
            Case CONVSQL_INTEGER
                Tmp = VariantType.Integer
            Case CONVSQL_LONG
                Tmp = VariantType.Long
            Case CONVSQL_INT16
                Tmp = VariantType.Long
            Case CONVSQL_INT32
                Tmp = VariantType.Long
            Case CONVSQL_INT64
                Tmp = VariantType.Long
        End Select
        Return Tmp
    End Function

    '===================================================================================
    '''   <summary>
    ''' Ritorna il tipo di dato VariantType dal tipo .NET
    ''' </summary>
    ''' <param name="T">Tipo</param>
    ''' <remarks></remarks>
    Function ConvTypeToVarType(ByVal T As Type) As VariantType
        Dim Tmp As VariantType = VariantType.String
        ' Comparison is by Type identity, and any type without a matching case maps to String.
        Select Case T

            Case Type.GetType(CONVSQL_BOOL)
                Tmp = VariantType.Boolean
            Case Type.GetType("System.Date")
                Tmp = VariantType.Date
            Case Type.GetType(CONVSQL_INTEGER)
                Tmp = VariantType.Integer
            Case Type.GetType(CONVSQL_LONG)
                Tmp = VariantType.Long
            Case Type.GetType(CONVSQL_SINGLE)
                Tmp = VariantType.Single
            Case Type.GetType(CONVSQL_DOUBLE)
                Tmp = VariantType.Double
            Case Type.GetType(CONVSQL_DECIMAL)
                Tmp = VariantType.Decimal
            Case Type.GetType(CONVSQL_DATE)
                Tmp = VariantType.Date
        End Select
        Return Tmp
    End Function

    '=======================================================
    ' Conversioni utili per i programmi originali, legati all'ANSI
    ' .NET gira su uni-code che non è compatibile con l'ascii, tutti i file di testo vengono caricati come array di stringhe
    ' e restituiti in Unicode-UCS2 (TWO-BYTE encoding di unicode) di conseguenza TUTTE le stringhe sono per default impostate dietro CodePage UniCode
    '=======================================================
    ''' <summary>
    ''' Converte una stringa in formato Ascii
    ''' </summary>
    ''' <param name="value">Stringa da convertire</param>
    ''' <remarks></remarks>
    Function ConvSToASCII(ByVal value As String) As String
        ' Create a new StringBuilder
        Dim returnValue As New StringBuilder(value.Length * 6)
        Dim c As Char

        ' Loop throug the unicode string replacing
        ' non printable characters with the equivalent

        For Each c In value
            ' Every character, printable or not, becomes a numeric reference, e.g. "Ab" becomes
            ' "&#65;&#98;". The capacity is only a starting size and grows for longer codes.
            returnValue.Append("&#")
            returnValue.Append(Convert.ToInt32(c))
            returnValue.Append(";")
        Next

        Return returnValue.ToString()
    End Function
    '=================================================
    ''' <summary>
    ''' Converte una stringa Unicode in una stringa Ascii compatibile Windows
    ''' </summary>
    ''' <param name="unicodeString_Input">Input string in Unicode</param>
    ''' <remarks></remarks>
    Function ConvUnicodeToAscii(ByVal unicodeString_Input As String) As String
        ' Convert the string into a byte array.

        Dim unicodeBytes As Byte() = Nothing

        Dim unicodeString As String = unicodeString_Input

        '=======================
        unicodeString = unicodeString.Replace(Chr(128), "E")
        unicodeString = unicodeString.Replace(Chr(145), "'")
        unicodeString = unicodeString.Replace(Chr(146), "'")
        unicodeString = unicodeString.Replace(Chr(147), """")
        unicodeString = unicodeString.Replace(Chr(148), """")
        unicodeString = unicodeString.Replace(Chr(150), "-")
        unicodeString = unicodeString.Replace(Chr(151), "-")
        unicodeString = unicodeString.Replace(Chr(169), "C")
        unicodeString = unicodeString.Replace(Chr(174), "R")
        unicodeString = unicodeString.Replace(Chr(176), ".")
        unicodeString = unicodeString.Replace(Chr(216), "D")
        unicodeString = unicodeString.Replace(Chr(248), "D")
        '========================

        ' ATTENZIONE PROBLEMA IMPORTANTE
        ' Con la stringa inglese non c'è problema, alcune stringhe particolari italiane possono dare problemi

        Dim encAscii As Encoding = Encoding.ASCII
        Dim encUnicode As Encoding = Encoding.Unicode

        ' Convert the string into a byte array.
        ' Encoding è una classe statica che gestisce le conversioni da e verso unicode
        unicodeBytes = encUnicode.GetBytes(unicodeString)


        ' ASCII encoding turns every character above 127 that was not replaced above into "?",
        ' e.g. "è" becomes "?".
        Dim asciiBytes As Byte() = System.Text.Encoding.Convert(encUnicode, encAscii, unicodeBytes)


        ' Convert the new byte[] into a char[] and then into a string.
        Dim asciiChars(encAscii.GetCharCount(asciiBytes, 0, asciiBytes.Length) - 1) As Char
        encAscii.GetChars(asciiBytes, 0, asciiBytes.Length, asciiChars, 0)
        Dim asciiString As New String(asciiChars)

        Return asciiString

    End Function

#Region "generaPassword"
    ''' <summary>
    ''' Crea una password casuale senza segni strani.
    ''' </summary>
    ''' <param name="Lunghezza">Lunghezza Psw</param>
    ''' <remarks></remarks>
    Function GeneraPswCasuale(ByVal Lunghezza As Integer) As String

        'questo oggetto è una libreria di .net
        Dim obj As RandomNumberGenerator = RandomNumberGenerator.Create
        'questo è una variabile di appoggio
        Dim tipo(0) As Byte
        'Questa variabile è un oggetto che mi consente di convertire
        'array di Bytes in stringhe di una codifica particolare
        Dim enc As New ASCIIEncoding

        'qui memorizzo la password generata
        Dim p As String = ""

        'Il ciclo genera dei caratteri finchè la
        'password generata non raggiunge
        'la lunghezza richiesta; si tengono solo lettere e numeri.

        Dim carattere As String
        ' Each round draws one random byte and keeps it only if it decodes to an ASCII letter or
        ' digit. Bytes above 127 decode to "?" and are dropped, so about 62 of 256 values count. A
        ' length of zero or less returns "".
        While p.Length < Lunghezza
            obj.GetBytes(tipo)
            carattere = enc.GetString(tipo)

            If Char.IsLetterOrDigit(carattere(0)) Then p &= carattere(0)
        End While
        Return p
    End Function
#End Region


    ''' <summary>
    ''' Chiama direttamente l'utenza tel. Skype
    ''' </summary>
    ''' <param name="NomeUtente">Utenza Skype</param>
    ''' <remarks></remarks>
    Sub ChiamaUtenteSkype(ByVal NomeUtente As String)
        Dim CallSkypeFile As String = APPLICATION_PATH & "\SKYPE.HTML"
        Dim CallSkypelogo As String = APPLICATION_PATH & "\AssTelef.png"

        Dim Arr As New ArrayList
        Dim Tmp As String = "<a href=""skype:" & NomeUtente & "?Call""><img src=""" & CallSkypelogo & """ style=""border: none;"" width=""32"" height=""32"" alt=""Chiama"" />" & NomeUtente & "</a>"
        Arr.Add(Tmp)
        Call IO.IOWriteTextFile(CallSkypeFile, Arr, False, False)
        Call ExecuteWinCmd(CallSkypeFile, "", False, True)
    End Sub
#Region "Compress / decompress StringToByteArray"
    '---------------
    '---------------
    Function Compress_String_ToByteArray(ByVal StrInput As String) As Byte()
        Try
            Dim outMemoryStream As New MemoryStream
            Dim outZStream As New System.IO.Compression.GZipStream(outMemoryStream, System.IO.Compression.CompressionMode.Compress)
            Dim outStreamWriter As New StreamWriter(outZStream)
            outStreamWriter.Write(StrInput)
            ' Closing the writer flushes it and closes the GZip stream, which writes the gzip
            ' trailer. ToArray must come after this, or the data is incomplete.
            ' MemoryStream.ToArray still works after the stream is closed.
            outStreamWriter.Close()
            Return outMemoryStream.ToArray
        Catch ex As Exception
            ' Returns Nothing on failure, while the decompress counterpart returns "" on failure.
            Return Nothing
        End Try
    End Function
    '---------------
    '---------------
    Function DeCompress_String_FromByteArray(ByVal ss2 As Byte()) As String
        Dim ris As String = ""
        Try
            Dim outMemoryStream As New MemoryStream(ss2)
            Dim outZStream As New System.IO.Compression.GZipStream(outMemoryStream, System.IO.Compression.CompressionMode.Decompress)
            Dim outStreamWriter As New StreamReader(outZStream)
            ris = outStreamWriter.ReadToEnd
            outStreamWriter.Close()
        Catch ex As Exception
        End Try
        Return ris
    End Function
    '--------------------------------------------------------------------------------
#End Region

#Region "Compress / decompress CodeBase64"
    ''' <summary>
    ''' Comprime una stringa agendo sulla codifica, restituisce una stringa Compressa codificata codebase64
    ''' </summary>
    ''' <param name="TIPO">ASCII o UNICODE o UTF8</param>
    ''' <remarks></remarks>
    Public Function Compress_String(ByVal StrInput As String, Optional ByVal TIPO As String = "UTF8") As String
        Try
            Dim outMemoryStream As New MemoryStream
            Dim outZStream As New System.IO.Compression.GZipStream(outMemoryStream, System.IO.Compression.CompressionMode.Compress)
            Dim outStreamWriter As New StreamWriter(outZStream)
            outStreamWriter.Write(StrInput)
            outStreamWriter.Close()
            ' Only TIPO = "UTF8" selects the UTF-8 helper, and any other value uses the plain one.
            ' DeCompress_String must be given the same TIPO.
            Dim Ris As String = ConvByteArrayToString_Encoding(outMemoryStream.ToArray)
            If TIPO = "UTF8" Then
                Ris = ConvByteArrayToString_UTF8Encoding(outMemoryStream.ToArray)
            End If
            Return Ris
        Catch ex As Exception
            ' On failure the input comes back unchanged, and DeCompress_String also returns its
            ' input when it cannot decompress.
            Return StrInput
        End Try
    End Function
    ''' <summary>
    ''' DeComprime una stringa che sia stata compresa (DeCodificata da base64)
    ''' attraverso Compress_String
    ''' </summary>
    ''' <remarks></remarks>
    Public Function DeCompress_String(ByVal StrCompressa As String, Optional ByVal TIPO As String = "UTF8") As String
        Dim Ris As String = StrCompressa
        Try
            Dim bb As Byte() = ConvStringToByteArray_Encoding(StrCompressa)
            If TIPO = "UTF8" Then
                bb = ConvStringToByteArray_UTF8Encoding(StrCompressa)
            End If
            Dim outMemoryStream As New MemoryStream(bb)
            Dim outZStream As New System.IO.Compression.GZipStream(outMemoryStream, System.IO.Compression.CompressionMode.Decompress)
            Dim outStreamWriter As New StreamReader(outZStream)
            Ris = outStreamWriter.ReadToEnd
            outStreamWriter.Close()
        Catch ex As Exception
        End Try
        Return Ris
    End Function
#End Region

#Region "ARINDATA- Prende informazioni sui tipi connessi ad un indirizzo IP"
    Function GetWhoisInformation_FromARINData(ByVal IPAddress As String,
                                              Optional ByVal TipoOut As String = "FILE") As String
        Dim Url As String = "https://rdap.arin.net/registry/ip/" & IPAddress
        Dim ris As String = ""
        Try
            Dim wRequest As WebRequest = WebRequest.Create(Url)
            Dim wResponse As WebResponse
            wResponse = wRequest.GetResponse()
            Using s As New StreamReader(wResponse.GetResponseStream())
                ris = s.ReadToEnd
                ' RDAP returns LF line ends, and they become CRLF so the memo-line helpers can
                ' split the reply.
                ris = ris.Replace(vbLf, vbCrLf)
                s.Close()
            End Using
            If ris <> "" Then
                ' "FILE" writes ARINData.txt and still returns the raw reply. "DATIANAG" returns
                ' the parsed fields instead. Any other value only returns the raw reply.
                If TipoOut = "FILE" Then
                    Dim ArrRisposta As New ArrayList
                    ArrRisposta.Add(ris)
                    Call IO.IOWriteTextFile(GetPath_Export("") & "\ARINData.txt", ArrRisposta, False, False)
                End If
                If TipoOut = "DATIANAG" Then
                    Return GetWhoisInformation_GetDataAnagFromArinNet(ris)
                End If
            End If
        Catch ex As Exception
        End Try
        Return ris

    End Function

#End Region

#Region "WHOIS- Prende informazioni sui tipi connessi ad un indirizzo IP"
    Function GetWhoisInformation(ByVal IPAddress As String,
                                 Optional ByVal TipoOut As String = "FILE",
                                 Optional ByVal whoisServer As String = "whois.ripe.net") As String
        Try
            Dim whoisData As New StringBuilder()
            ' Whois uses TCP port 43: one query line is sent, then lines are read until the server
            ' closes the connection.
            Using tcpClinet As New TcpClient(whoisServer, 43)
            Dim netStream As NetworkStream = tcpClinet.GetStream()
            Dim bufStream As New BufferedStream(netStream)
            Dim sWriter As New StreamWriter(bufStream)
            sWriter.WriteLine(IPAddress)
            sWriter.Flush()
            Dim sReader As New StreamReader(bufStream)
            While Not sReader.EndOfStream
                whoisData.AppendLine(sReader.ReadLine())
            End While
            Dim Risp As String = whoisData.ToString
            If Risp <> "" Then
                If TipoOut = "FILE" Then
                    Dim ArrRisposta As New ArrayList
                    ArrRisposta.Add(Risp)
                    Call IO.IOWriteTextFile(GetPath_Export("") & "\Whois.txt", ArrRisposta, False, False)
                End If
                If Mid(TipoOut, 1, 8) = "DATIANAG" Then
                    ' TipoOut is expected as "DATIANAG" plus one separator plus a tag, e.g.
                    ' "DATIANAG:descr" gives tag "descr", because Mid from 10 skips 9 characters.
                    Return GetWhoisInformation_GetDataAnagFromRipeNet(Risp, Mid(TipoOut, 10))
                End If
            End If
            Return whoisData.ToString
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Function GetWhoisInformation_GetDataAnagFromRipeNet(ByVal JSONResponse As String, ByVal Tag As String) As String
        Dim Risp As String = ""
        Dim Inserito As Boolean = False
        For ii As Integer = 1 To NRigheCampoMemo(JSONResponse)
            Dim Riga As String = Conv(RigaCampoMemo(JSONResponse, ii), VariantType.String, "")
            Dim x As Integer = InStr(Riga, Tag & ":")
            If x > 0 Then
                ' The value is always taken from character 17, whatever the tag length, so it
                ' relies on the key field being padded to 16 columns. The tag can match anywhere
                ' in the line, and repeated matches are joined with ", ".
                Dim Valore As String = Mid(Riga, 17)
                If Inserito Then
                    Risp = Risp & ", "
                End If
                Risp = Risp & Valore
                Inserito = True
            End If
        Next
        Return Risp
    End Function

    Private Function GetWhoisInformation_GetDataAnagFromArinNet(ByVal JSONResponse As String) As String
        Dim Risp As String = ""
        Dim InseritoName As Boolean = False
        Dim InseritoLabel As Boolean = False
        For ii As Integer = 1 To NRigheCampoMemo(JSONResponse)
            Dim Riga As String = Conv(RigaCampoMemo(JSONResponse, ii), VariantType.String, "")
            ' Removing the quotes turns a JSON line like "name" : "X", into name : X, so the
            ' offsets below skip "name : " (7 characters) and "label : " (8 characters).
            Riga = Riga.Replace("""", "")
            Dim x As Integer = InStr(Riga, "name : ")
            ' Only the first name and the first label are kept. Every line containing "@" adds one
            ' word, so several e-mail entries can appear. Each item ends with ";".
            If x > 0 And Not InseritoName Then
                Dim Valore As String = Mid(Riga, x + 7)
                Valore = Valore.Replace(",", "")
                Risp = Risp & Valore & ";"
                InseritoName = True
            End If
            Dim y As Integer = InStr(Riga, "label : ")
            If y > 0 And Not InseritoLabel Then
                Dim Valore As String = Mid(Riga, y + 8)
                Valore = Valore.Replace(",", "")
                ' This replaces the two-character JSON escape \n, not a real line break.
                Valore = Valore.Replace("\n", " - ")
                Risp = Risp & Valore & ";"
                InseritoLabel = True
            End If
            Dim z As Integer = InStr(Riga, "@")
            If z > 0 Then
                Dim Valore As String = GetWord(Riga, z)
                Risp = Risp & Valore & ";"
            End If
        Next
        Return Risp
    End Function

#End Region
#Region "Immagini: dimensioni ed elaborazioni"
    Function GetImageDimensionFromByteArray(ByVal ImmagineProdotto As Byte(), Optional ByVal OutCm As Boolean = True) As Boolean
        ' The results go into these module fields instead of a return value. They are reset first,
        ' so a failed read leaves 0 and 0.
        GetImageDimensionFromByteArray_Width = 0
        GetImageDimensionFromByteArray_Height = 0
        Try
            '* Tento il cambio AUTOMATICO DEL FORMATO delle immagini
            '* Importante per le immagini RohACADTD0001_1.jpg.gif (una specie di contenitore?)
            Dim ImmS As Image = Nothing
            Using memStream As New MemoryStream(ImmagineProdotto)
            ImmS = Image.FromStream(memStream)
            Using ImmS
            If OutCm Then
                ' Dividing by 37.8 gives centimetres, e.g. 378 px becomes 10.0.
                GetImageDimensionFromByteArray_Width = Arrotonda(((ImmS.Width / 37.8)), 0.1F, False)
                GetImageDimensionFromByteArray_Height = Arrotonda(((ImmS.Height / 37.8)), 0.1F, False)
            Else
                GetImageDimensionFromByteArray_Width = Arrotonda(CDbl(ImmS.Width), 1.0F, False)
                GetImageDimensionFromByteArray_Height = Arrotonda(CDbl(ImmS.Height), 1.0F, False)
            End If
            Return True
            End Using
            End Using
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Usato nei Docs compositi. Resituisce Base e Altezza MAX del NomeFileLogo con altezza non superiore a HMAX
    ''' Ridimensiona l'immagine restituendo le dimensioni della base e dell'altezza
    ''' </summary>
    ''' <param name="NomeFileLogo"></param>
    ''' <param name="HMAX"></param>
    ''' <remarks></remarks>
    Function GetMaxDimImage(ByVal NomeFileLogo As String, ByVal HMAX As Single) As String
        Dim wFDPLogo_newW As Single = 5
        Dim wFDPLogo_newH As Single = 5
        Try
            Dim ImmagineProdotto As Byte() = ConvFileToByteArray(NomeFileLogo)
            If GetImageDimensionFromByteArray(ImmagineProdotto, True) Then
                Dim AltezzaLogoMAX As Single = GetImageDimensionFromByteArray_Height
                Dim BaseLogoMAX As Single = GetImageDimensionFromByteArray_Width
                While True
                    ' Width and height are both halved until the height is at most HMAX, which
                    ' keeps the aspect ratio. For example, 12 cm with HMAX 5 gives 6 and then 3,
                    ' with the width also divided by 4.
                    If AltezzaLogoMAX > HMAX Then
                        AltezzaLogoMAX = AltezzaLogoMAX / 2
                        BaseLogoMAX = BaseLogoMAX / 2
                    Else
                        Exit While
                    End If
                End While
                wFDPLogo_newH = AltezzaLogoMAX
                wFDPLogo_newW = BaseLogoMAX
            End If
        Catch ex As Exception
        End Try
        ' Returns "width;height", or "5;5" when the file cannot be read as an image.
        Return Conv(wFDPLogo_newW, VariantType.String, "") + ";" + Conv(wFDPLogo_newH, VariantType.String, "")
    End Function

#End Region

    '''   <summary>
    ''' Ritorna la data attuale dal Time-Server (Sincronizzata con l'ora atomica )
    ''' SE NON E' DISPONIBILE INTERNET VIENE PRESA L'ORA LOCALE (La Data mi viene comunque ritornata)
    ''' </summary>
    ''' <remarks></remarks>
    Function GetDateTimeFromInternet() As Date
        GVB_GetDateFromInternet_OK = False
        Dim DataRitorno As Date = Now
        ' Without internet this returns the date last read from a time server, if there is one,
        ' not the local clock. The cached value is not advanced by the elapsed time.
        If GVB_GetDateFromInternet <> Nothing Then
            DataRitorno = GVB_GetDateFromInternet
        End If

        Dim bInternet As Boolean = IsWebAvailable()
        If bInternet = False Then Return DataRitorno

        Dim nServer As Integer = 0
        For nServer = 1 To 3
            Try
                Dim time_server As String = "Time.ien.it"
                Select Case nServer
                    Case 2
                        time_server = "time-c.nist.gov"
                    Case 3
                        time_server = "time.nist.gov"
                End Select

                Using tcpClientTime As New TcpClient
                tcpClientTime.SendTimeout = 2 * 1000
                tcpClientTime.ReceiveTimeout = 2 * 1000

                ' Port 13 is the daytime protocol. If the connection has not completed in two seconds,
                ' a timeout is raised, and the Catch moves on to the next server.
                Dim _asyncResult As IAsyncResult = tcpClientTime.BeginConnect(time_server, 13, Nothing, Nothing)
                Dim success As Boolean = _asyncResult.AsyncWaitHandle.WaitOne(2 * 1000)
                If Not success Then Throw New TimeoutException()
                tcpClientTime.EndConnect(_asyncResult)

                Dim reader As New StreamReader(tcpClientTime.GetStream())
                If reader.EndOfStream = False Then
                    Dim response As String = Conv(reader.ReadToEnd(), VariantType.String, "")
                    If response = "" Then
                        Wait(0.1F)
                    Else
                        'asd  9 Aug 13 01:30:39 UTC 2007 UTC(NIST) *
                        'obsd 53673 07-08-09 23:31:07 50 0 0 123.4 UTC(NIST) * 

                        Dim sDt As String = ""
                        Dim oDateRic As New Date(2000, 1, 1)

                        Select Case nServer
                            Case 1
                                ' The first 20 characters are parsed as "dd MMM yyyy HH:mm:ss"
                                ' with no time zone style, so the result Kind stays unspecified.
                                sDt = response.Substring(0, 20)
                                oDateRic = DateTime.ParseExact(sDt, "dd MMM yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
                            Case 2, 3
                                ' Servers 2 and 3 use 17 characters from offset 7, parsed as UTC
                                ' with AssumeUniversal.
                                sDt = response.Substring(7, 17)
                                oDateRic = DateTime.ParseExact(sDt, "yy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AssumeUniversal)
                        End Select

                        ' Only years 2019-2049 are accepted, which rejects misparsed replies. The
                        ' first accepted server ends the loop and is recorded as 1, 2 or 3.
                        If oDateRic.Year > 2018 And oDateRic.Year < 2050 Then
                            DataRitorno = oDateRic
                            GVB_GetDateFromInternet = oDateRic

                            GVB_GetDateFromInternet_OK = True
                            GVB_GetDateFromInternet_ServerUsato = nServer
                            Exit For
                        End If

                    End If
                End If
                End Using
            Catch ex As Exception
                Dim Commento As String = ""
                '* time server non available? Prova con un'altro
            End Try
        Next

        Return DataRitorno

    End Function

#Region "Gestione Pagina HMTL che termina con spegnimento"

    ''' <summary>
    ''' Visualizza una win dialog con al suo interno un WebControl
    ''' </summary>
    ''' <param name="wNomeFile">File HTML</param>
    ''' <remarks></remarks>
    Sub ShowInfoHTML(Optional ByVal wNomeFile As String = "",
                     Optional ByVal wMSG As String = "Informazione non disponibile",
                     Optional bViewCheckNonMostrare As Boolean = False,
                     Optional ToolTipSecondWait As Single = 0.0,
                     Optional ToolTipControlloRiferimento As System.Windows.UIElement = Nothing)
        Dim wNomeF As String = wNomeFile
        If wNomeFile = "" Then wNomeF = APPLICATION_PATH & "\MAIN.HTM"
        ' A bare file name is resolved against APPLICATION_PATH.
        If InStr(wNomeF, "\") = 0 Then
            wNomeF = APPLICATION_PATH & "\" & wNomeFile
        End If
        If IO.IOExist(wNomeF) Then
            '** se ho scelto di non visualizzare questa  
            If Conv(Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "HideInfoHTML_" & IO.IOFileProperty_Name(wNomeFile), False), VariantType.Boolean, "") = True Then
                Exit Sub
            End If

            Dim frmInfo As New InfoHTML(wNomeF)

            ' The pause and DoEvents let pending UI work finish before the modal dialog blocks.
            Wait(0.5F)
            Application.DoEvents()

            frmInfo.ShowDialog()
        Else
            If wMSG <> "" Then
                ' A zero wait time shows a message box, and any other value shows a tooltip for
                ' that many seconds.
                If ToolTipSecondWait = Nothing Then
                    Messaggio(wMSG, "", True, False, False)
                Else
                    GlobalF35.MessaggioToolTop(wMSG, CInt(ToolTipSecondWait), ToolTipControlloRiferimento, 0, 0, Nothing)
                End If
                If GBLUSER_NAME = "ralvetia" Then
                    Messaggio("File non trovato: " & wNomeF & vbCrLf & "Copiare *.HTM da \alrino\bin dell'ambiente di sviluppo", "", True, False, False)
                End If
            Else
                Messaggio("File non trovato: " & wNomeF, "", True, False, False)
            End If
        End If
    End Sub

#End Region


End Module
