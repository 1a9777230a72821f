' Converts between string, date, number, color and collection forms, and extracts substrings,
' words or tag contents from text. Most conversions go through the shared Conv helper, and
' ConvNSConSpazi reuses ConvNSFormat for its number layout. Many routines catch any exception and
' return a fixed fallback instead of propagating it: a sentinel date, False, "NO", or an empty or
' partial result. State lives in two places chosen by IsWebProject: the ASP.NET session on the web
' and module globals otherwise, and GetCulture, SetCulture and GetSiglaOperatore read or write
' through that switch. IsFestivo and UltimoDelMese answer calendar questions from fixed month/day
' tables and the Bisestile test.
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.Web
Imports System.Security.Cryptography
Imports System.Web.HttpContext
Imports System.Text.RegularExpressions

Partial Public Module [Global]

    ''' <summary>
    ''' Conversione della data in formato Documentale/accodata (AAMMGG) in data di default(.NET) 
    ''' </summary>
    ''' <param name="DateS">Stringa in formato AAMMGG</param>
    ''' <returns>Variabile Date</returns>
    ''' <remarks></remarks>
    Public Function ConvAAMMGG_D(ByVal DateS As String) As Date
        ' Reorders the six characters into day/month/year by taking characters 5-6, 3-4 and 1-2,
        ' so input "yymmdd" reaches Conv as "dd/mm/yy". Any exception raised while building or
        ' converting lands in the Catch and yields the sentinel date literal.
        Try
            ConvAAMMGG_D = Conv(Mid(DateS, 5, 2) & "/" & Mid(DateS, 3, 2) & "/" & Mid(DateS, 1, 2), VariantType.Date, "")
        Catch ex As Exception
            ConvAAMMGG_D = #1/1/1900#
        End Try
    End Function

    ''' <summary>
    ''' Conversione della data in formato Documentale/accodata (GGMMAAAA) in data di default(.NET) 
    ''' </summary>
    ''' <param name="DateS">Stringa in formato GGMMAAAA</param>
    ''' <returns>Variabile Date</returns>
    ''' <remarks></remarks>
    Public Function ConvGGMMAAAA_D(ByVal DateS As String) As Date
        ' Same reordering approach, but the input is already day-month-year: characters 1-2, 3-4
        ' and 5-8 become "dd/mm/yyyy" before Conv, and exceptions return the sentinel date.
        Try
            ConvGGMMAAAA_D = Conv(Mid(DateS, 1, 2) & "/" & Mid(DateS, 3, 2) & "/" & Mid(DateS, 5, 4), VariantType.Date, "")
        Catch ex As Exception
            ConvGGMMAAAA_D = #1/1/1900#
        End Try
    End Function

    ''' <summary>
    ''' Conversione della data in formato Documentale/accodata (GGMMAA) in data di default(.NET) 
    ''' </summary>
    ''' <param name="DateS">Stringa in formato GGMMAA</param>
    ''' <returns>Variabile Date</returns>
    ''' <remarks></remarks>
    Public Function ConvGGMMAA_D(ByVal DateS As String) As Date
        ' Two-digit-year variant: characters 1-2, 3-4 and 5-6 become "dd/mm/yy", so how the short
        ' year is expanded is left to Conv; exceptions return the sentinel date.
        Try
            ConvGGMMAA_D = Conv(Mid(DateS, 1, 2) & "/" & Mid(DateS, 3, 2) & "/" & Mid(DateS, 5, 2), VariantType.Date, "")
        Catch ex As Exception
            ConvGGMMAA_D = #1/1/1900#
        End Try
    End Function

    ''' <summary>
    ''' Funzionalita' per convertire una data ed una ora stringa in un valore di tipp Date
    ''' </summary>
    ''' <param name="wData"></param>
    ''' <param name="wOra"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvDataOra_D(ByVal wData As Date, ByVal wOra As String) As Date
        Try
            ' Only a five-character time such as "14.30" is used. Characters 1-2 are the hour and
            ' 4-5 the minutes, and position 3 is never checked, so "14:30" works the same. Any
            ' other length is replaced with "00.00", giving midnight of wData.
            If Not wOra.Length = 5 Then
                wOra = "00.00"
            End If

            ' Keeps only the calendar part of wData and sets seconds to 0. An hour above 23 or
            ' minutes above 59 make the DateTime constructor throw, and a Nothing wOra fails on
            ' .Length; both end in the Catch and return the sentinel date.
            Dim wWk As New DateTime(wData.Year, wData.Month, wData.Day,
                                    Conv(Mid(wOra, 1, 2), VariantType.Integer, ""),
                                    Conv(Mid(wOra, 4, 2), VariantType.Integer, ""), 0)
            Return wWk
        Catch ex As Exception
            ConvDataOra_D = #1/1/1900#
        End Try
    End Function

    ''' <summary>
    ''' Conversione della stringa in formato Boolean per pagine o chiamate esterne al nostro ambiente
    ''' </summary>
    ''' <param name="bIN">Una stringa "SI" o "NO"</param>
    ''' <returns>Variabile Boolean</returns>
    ''' <remarks></remarks>
    Public Function ConvSINOBoolean(ByVal bIN As String) As Boolean
        Try
            ' The comparison is case-insensitive, so "si", "Si" and "SI" give True; "NO", any
            ' other text and Nothing give False.
            If UCase(bIN) = "SI" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Conversione della stringa in formato Boolean per pagine o chiamate esterne al nostro ambiente
    ''' </summary>
    ''' <param name="bIN">Una variabile Boolean</param>
    ''' <returns>String "SI" o "NO"</returns>
    ''' <remarks></remarks>
    Public Function ConvBooleanSINO(ByVal bIN As Boolean) As String
        Try
            ' Inverse of ConvSINOBoolean: True maps to "SI" and False to "NO", so the two
            ' functions round-trip.
            If bIN = True Then
                Return "SI"
            Else
                Return "NO"
            End If
        Catch ex As Exception
            Return "NO"
        End Try
    End Function

    ''' <summary>
    ''' Conversione della data in formato Documentale/accodata (GG/MM/AAAA) 
    ''' </summary>
    ''' <param name="DateIN"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvDS(ByVal DateIN As Date) As String
        Dim wStr As String = ""

        ' In .NET custom date formats the slash is the culture's date-separator placeholder, so
        ' the separator in the result follows the current culture rather than always being "/".
        wStr &= Format(DateIN, "dd/MM/yyyy")
        Return wStr
    End Function

    ''' <summary>
    ''' Conversione della data in formato Documentale/accodata (SENZA LE ORE) 
    ''' </summary>
    ''' <param name="DateIN"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvDD_SoloData(ByVal DateIN As Date) As Date
        Dim wStr As String = ""

        ' The date-only text is converted back to Date by the Date return type, so the returned
        ' value carries no time of day.
        wStr &= Format(DateIN, "yyyy/MM/dd")
        Return (wStr)
    End Function

    ''' <summary>
    ''' Registra gli accessi sul sito web
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RegistraIngresso()
        ' Every value below comes from HttpContext.Current, so this works only inside an ASP.NET
        ' request that has a session.
        Dim request As System.Web.HttpRequest = System.Web.HttpContext.Current.Request
        Dim response As System.Web.HttpResponse = System.Web.HttpContext.Current.Response
        Dim server As System.Web.HttpServerUtility = System.Web.HttpContext.Current.Server
        Dim session As System.Web.SessionState.HttpSessionState = System.Web.HttpContext.Current.Session

        Dim wDescr As String = ""

        wDescr = ""
        wDescr &= "*-----------------*" & vbCrLf
        wDescr &= "Login New User" & vbCrLf
        wDescr &= "Utente .... : " & Conv(session.Item("USER_NAME"), VariantType.String, "") & vbCrLf
        wDescr &= "Nome Utente : " & Conv(session.Item("USER_DESCRIPTION"), VariantType.String, "") & vbCrLf
        wDescr &= "Profilo ... : " & Conv(session.Item("USER_PROFILE"), VariantType.String, "") & vbCrLf
        ' Puts the remote address, remote host, remote user and server port from the server
        ' variables on one log line.
        wDescr &= "IP/Port ... : " & Conv(request.ServerVariables("REMOTE_ADDR") & " - " & request.ServerVariables("REMOTE_HOST") & " - " & request.ServerVariables("REMOTE_USER") & " - Port " & request.ServerVariables("SERVER_PORT"), VariantType.String, "") & vbCrLf
        Dim wAllHttp As String = Conv(request.ServerVariables("ALL_HTTP"), VariantType.String, "")
        ' ALL_HTTP lists one request header per line. The multiline, case-insensitive pattern
        ' blanks every HTTP_COOKIE and HTTP_AUTHORIZATION line, so cookie and credential values
        ' are not copied into the log text.
        wAllHttp = Regex.Replace(wAllHttp, "^HTTP_(COOKIE|AUTHORIZATION):.*$", "", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        wDescr &= "ALL_HTTP .. : " & wAllHttp & vbCrLf
        wDescr &= "*-----------------*" & vbCrLf
        ' Hands the assembled block to a new Log instance as an informational entry. The instance
        ' is not kept, so any effect comes from the Log constructor.
        Dim LogOK As New Log(wDescr, Log.LogType.LTInfo, "", #1/1/1900#, "")
    End Sub

    ''' <summary>
    ''' Builds a format of Lung zero digits, so Numero 42 with Lung 5 gives "00042". The zeros are a
    ''' minimum, so a number with more digits than Lung is returned in full, not cut.
    ''' </summary>
    Public Function ConvNSConZero(ByVal Numero As Long, ByVal Lung As Integer) As String
        Dim StrPer As String = ""
        Dim x As Integer

        For x = 1 To Lung
            StrPer &= "0"
        Next
        Return Format(Numero, StrPer)
    End Function

    ''' <summary>
    ''' Calls ConvNSFormat with 0 decimals, width Lung, no thousands separator and zero shown, so 42
    ''' with Lung 5 becomes "   42". Wider numbers are not truncated.
    ''' </summary>
    Public Function ConvNSConSpazi(ByVal Numero As Long, ByVal Lung As Integer) As String
        Return ConvNSFormat(Numero, 0, Lung, False, True, False, False)
    End Function

    ''' <summary>
    ''' Finzione che converte la variabile Brush passta in stringa Hex senza codifica dell'opacita'
    ''' </summary>
    ''' <param name="Brush"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvBrushToRGB(ByVal Brush As System.Windows.Media.SolidColorBrush) As String
        ' WPF Color.ToString yields "#AARRGGBB"; starting at character 4 drops the "#" and the two
        ' alpha digits, leaving "RRGGBB".
        Return Mid(Brush.Color.ToString, 4)
    End Function

    ''' <summary>
    ''' Finzione che converte la variabile Color passta in stringa Hex senza codifica dell'opacita'
    ''' </summary>
    ''' <param name="Colore"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvColorToRGB(ByVal Colore As System.Drawing.Color) As String
        ' Hex of ToArgb gives alpha, red, green and blue digits. For an opaque color with ARGB
        ' FF1E90FF, Mid from 3 skips the alpha pair and returns "1E90FF".
        Return Mid(Hex(Colore.ToArgb).ToString, 3)
    End Function

    ''' <summary>
    ''' Finzione che converte la variabile Brush passta in Color (con trasparenza disattivata)
    ''' </summary>
    ''' <param name="Brush"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvBrushToColor(ByVal Brush As System.Windows.Media.SolidColorBrush) As System.Drawing.Color
        ' Goes through ConvBrushToRGB and parses each two-digit pair with Val("&h..") as red,
        ' green and blue, so "1E90FF" gives 30, 144 and 255. FromArgb with three arguments sets
        ' alpha to 255, discarding any brush opacity.
        Dim wColor As String = ConvBrushToRGB(Brush)
        Return System.Drawing.Color.FromArgb(CInt(Val("&h" & Mid(wColor, 1, 2))),
                                CInt(Val("&h" & Mid(wColor, 3, 2))),
                                CInt(Val("&h" & Mid(wColor, 5, 2))))
    End Function

    ''' <summary>
    ''' Finzione che converte la variabile Colore passta nel nome del colore
    ''' </summary>
    ''' <param name="Colore"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvColorToName(ByVal Colore As System.Drawing.Color) As String
        ' System.Drawing.Color.ToString returns "Color [Name]" for named colors, so stripping the
        ' wrapper leaves "Red" for Color.Red. For a color built from ARGB values, the remaining
        ' text is the component list, such as "A=255, R=30, G=144, B=255".
        Dim wStr As String = Conv(Colore.ToString, VariantType.String, "")
        wStr = Replace(wStr, "Color [", "")
        wStr = Replace(wStr, "]", "")
        Return wStr
    End Function

    ''' <summary>
    ''' Finzione che converte la variabile Color passta in stringa Hex senza codifica dell'opacita'
    ''' </summary>
    ''' <param name="Colore"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvColorToRGBInverted(ByVal Colore As System.Drawing.Color) As String
        ' Takes the same six digits as ConvColorToRGB, then swaps the first and third pairs into
        ' blue-green-red order, so "1E90FF" becomes "FF901E".
        Dim wStr As String = Mid(Hex(Colore.ToArgb).ToString, 3)
        wStr = Mid(wStr, 5, 2) & Mid(wStr, 3, 2) & Mid(wStr, 1, 2)
        Return wStr
    End Function

    ''' <summary>
    ''' Multiplies by pi/180, so 180 gives pi and 90 gives pi/2.
    ''' </summary>
    Public Function ConvDegree2Radius(ByVal deg As Double) As Double
        Return deg * Math.PI / 180
    End Function

    ''' <summary>
    ''' Inverse of ConvDegree2Radius: pi gives 180.
    ''' </summary>
    Public Function ConvRadius2Degree(ByVal rad As Double) As Double
        Return rad / Math.PI * 180
    End Function

    ''' <summary>
    ''' Converte un ARRAYLIST in una stringa (un elemento per riga)
    ''' </summary>
    ''' <param name="ArrList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvArrayList2String(ByVal ArrList As ArrayList) As String
        Dim wOUT As String = ""
        Dim c As Integer
        Dim d As Integer = ArrList.Count
        Dim s As String
        ' Every element, including the last, is followed by CRLF, and an empty list gives "". An
        ' exception while iterating, such as an element that cannot be converted to String, is
        ' swallowed and the text built so far is returned.
        Try
            c = -1
            For Each s In ArrList
                c += 1
                wOUT &= s & vbCrLf
            Next s
        Catch ex As Exception
        End Try
        Return wOUT
    End Function

    ''' <summary>
    ''' Converte un ARRAYLIST in un ARRAY
    ''' </summary>
    ''' <param name="ArrList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvArrayList2Array(ByVal ArrList As ArrayList) As String()
        ' The result is sized from Count before the loop, so an empty list yields a zero-length
        ' array. Elements are copied in order by the running index c, and an exception leaves the
        ' remaining slots as Nothing.
        Dim d As Integer = ArrList.Count
        Dim wOut(d - 1) As String
        Dim c As Integer
        Dim s As String
        Try
            c = -1
            For Each s In ArrList
                c += 1
                wOut(c) = s
            Next s
        Catch ex As Exception
        End Try
        Return wOut
    End Function

    ''' <summary>
    ''' Converte un variabile ARRAY in variabile ARRAYLIST
    ''' </summary>
    ''' <param name="Array"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvArray2ArrayList(ByVal [Array] As String()) As ArrayList
        Dim o As New ArrayList

        Try
            ' Copies elements in index order up to UBound; an exception stops the copy and the
            ' partly filled list is still returned.
            For x As Integer = 0 To UBound([Array])
                o.Add([Array](x))
            Next
        Catch ex As Exception
        End Try

        Return o
    End Function

    ''' <summary>
    ''' Modulo per la formattazione del Numeri
    ''' </summary>
    ''' <param name="Numero">Valore numerico</param>
    ''' <returns>Stringa numerica formattata.</returns>
    ''' <remarks></remarks>
    Public Function ConvNSFormat(ByVal Numero As Double, Optional ByVal DecimaliVisualizzati As Integer = 2, Optional ByVal LunghStringa As Integer = 0, Optional ByVal SeparatoreMigliaia As Boolean = True, Optional ByVal VisZero As Boolean = True, Optional ByVal PadZeroInTesta As Boolean = False, Optional ByVal FormatoAmericano As Boolean = False) As String
        Dim x As Integer
        Dim y As Double = 1
        Dim StrPer As String
        Dim StrRit As String
        Dim k As Integer = DecimaliVisualizzati
        ' y becomes the rounding step 10^-DecimaliVisualizzati (2 decimals gives 0.01), and
        ' Arrotonda applies it to Numero before any formatting.
        For x = 1 To k
            y /= 10
        Next
        Numero = Arrotonda(Numero, y, False)
        StrPer = ""
        ' The integer pattern always keeps at least one digit through its final "0", with or
        ' without grouping commas.
        If SeparatoreMigliaia Then
            StrPer = "###,###,###,##0"
        Else
            StrPer = "###########0"
        End If

        StrRit = ""
        k = DecimaliVisualizzati
        ' The decimal pattern has one mandatory "0" per requested decimal, followed by five
        ' optional "#" digits. With 2 decimals and grouping, the full pattern is
        ' "###,###,###,##0.00#####".
        For x = 1 To k
            StrRit &= "0"
        Next
        StrRit &= "#####"

        ' A zero value with VisZero False returns "" or, when a width is given, that many spaces.
        ' This skips every later step, including FormatoAmericano.
        If Numero = 0 And Not VisZero Then
            If LunghStringa = 0 Then
                Return ""
            Else
                StrRit = ""
                For x = 1 To LunghStringa
                    StrRit = " " & StrRit
                Next
                Return StrRit
            End If
        End If
        ' In .NET custom numeric formats, "," and "." are the group and decimal placeholders and
        ' are replaced by the current culture's symbols. So 1234.5 with 2 decimals becomes
        ' "1,234.50" under an English culture and "1.234,50" under an Italian one, and the later
        ' steps work on those characters.
        StrRit = Format(Numero, StrPer & "." & StrRit)
        If Len(StrRit) > 0 Then
            ' A leading "." is removed and a leading "," gets a "0" in front. The last character
            ' is then checked so that a separator left at the end, as can happen with no decimals
            ' requested, is stripped.
            Select Case Mid(StrRit, 1, 1)
                Case "."
                    StrRit = Right(StrRit, Len(StrRit) - 1)
                Case ","
                    StrRit = "0" & StrRit
            End Select
            Select Case Mid(StrRit, Len(StrRit), 1)
                Case ","
                    StrRit = Left(StrRit, Len(StrRit) - 1)
                Case "."
                    StrRit = Left(StrRit, Len(StrRit) - 1)
            End Select
        End If
        ' Pads on the left up to LunghStringa. When the text is already that long or longer, the
        ' loop runs zero times and nothing is cut. An empty result first becomes "0", so the
        ' padded field is never blank.
        If LunghStringa > 0 Then
            If StrRit = "" Then
                StrRit = "0"
            End If
            k = LunghStringa - Len(StrRit)
            For x = 1 To k
                StrRit = " " & StrRit
            Next
            ' At this point only the padding contains spaces, so replacing them gives leading
            ' zeros: 42 with width 5 becomes "00042".
            If PadZeroInTesta Then
                StrRit = StrRit.Replace(" ", "0")
            End If
        End If
        ' Swaps commas and periods through a temporary "_" so that the second replacement does not
        ' undo the first: "1.234,50" becomes "1,234.50".
        If FormatoAmericano Then
            StrRit = StrRit.Replace(",", "_")
            StrRit = StrRit.Replace(".", ",")
            StrRit = StrRit.Replace("_", ".")
        End If
        ' Without grouping, only the decimal mark remains, and it is forced to "." for the
        ' American format and "," otherwise, whatever the culture produced. So 1234.5 gives
        ' "1234,50" by default and "1234.50" with FormatoAmericano.
        If Not SeparatoreMigliaia Then
            If FormatoAmericano Then
                StrRit = StrRit.Replace(",", ".")
            Else
                StrRit = StrRit.Replace(".", ",")
            End If
        End If
        Return StrRit
    End Function

    ''' <summary>
    ''' Funzione per convertire i numeri in numeri romanie
    ''' </summary>
    ''' <param name="Numero"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvNRomani(ByVal Numero As Integer) As String
        Dim M As Long
        Dim C As Long
        Dim X As Long
        Dim I As Long
        Dim NRM As String
        Dim DX As Integer
        ' Splits the number into thousands, hundreds, tens and units with Int division, each
        ' remainder feeding the next step; 1994 gives M=1, C=9, X=9, I=4.
        M = Int(Numero / 1000)
        Numero = Numero - M * 1000
        C = Int(Numero / 100)
        Numero = Numero - C * 100
        X = Int(Numero / 10)
        Numero = Numero - X * 10
        I = Numero
        NRM = ""
        ' Thousands are written as repeated "M" with no upper limit, so 4000 yields "MMMM", and
        ' zero yields an empty string.
        If M = 0 Then
        Else
            For DX = 1 To M
                NRM = NRM & "M"
            Next
        End If
        ' Each digit maps to a fixed pattern, including the subtractive forms for 4 and 9. For
        ' 1994 the pieces are "M", "CM", "XC" and "IV", giving "MCMXCIV".
        Select Case C
            Case 0
            Case 1
                NRM = NRM & "C"
            Case 2
                NRM = NRM & "CC"
            Case 3
                NRM = NRM & "CCC"
            Case 4
                NRM = NRM & "CD"
            Case 5
                NRM = NRM & "D"
            Case 6
                NRM = NRM & "DC"
            Case 7
                NRM = NRM & "DCC"
            Case 8
                NRM = NRM & "DCCC"
            Case 9
                NRM = NRM & "CM"
        End Select
        Select Case X
            Case 0

            Case 1
                NRM = NRM & "X"
            Case 2
                NRM = NRM & "XX"
            Case 3
                NRM = NRM & "XXX"
            Case 4
                NRM = NRM & "XL"
            Case 5
                NRM = NRM & "L"
            Case 6
                NRM = NRM & "LX"
            Case 7
                NRM = NRM & "LXX"
            Case 8
                NRM = NRM & "LXXX"
            Case 9
                NRM = NRM & "XC"
        End Select
        Select Case I
            Case 0
            Case 1
                NRM = NRM & "I"
            Case 2
                NRM = NRM & "II"
            Case 3
                NRM = NRM & "III"
            Case 4
                NRM = NRM & "IV"
            Case 5
                NRM = NRM & "V"
            Case 6
                NRM = NRM & "VI"
            Case 7
                NRM = NRM & "VII"
            Case 8
                NRM = NRM & "VIII"
            Case 9
                NRM = NRM & "IX"
        End Select
        Return NRM
    End Function

    ''' <summary>
    ''' Funzione per recuperare tutto il testo all'interno di una stringa compreso fra 2 stringhe passate come parametro.
    ''' </summary>
    ''' <param name="OriginalString">Stringa originale</param>
    ''' <param name="StrBetweenInit">Stringa che premette la stringa da pendere</param>
    ''' <param name="StrBetweenEnd">Stringa che finisce la stringa da pendere</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <example>Dim OUT as String = GetStringBetween("Cliente X <info@cliente-x.example>", "<", ">") restituisce info@cliente-x.example</example>
    Public Function GetStringBetween(ByVal OriginalString As String,
                                     ByVal StrBetweenInit As String,
                                     ByVal StrBetweenEnd As String,
                                     Optional ByVal DirectionFromEnd As Boolean = False,
                                     Optional ByVal DefaultValue As String = ""
                                     ) As String
        Dim wOUT As String = ""
        Dim i As Integer = 0
        Dim PosInit As Integer = 0
        Dim PosFin As Integer = 0

        ' Forward mode: the first case-insensitive match of StrBetweenInit sets PosInit to the
        ' character just after it. The first StrBetweenEnd found at or after PosInit then sets
        ' PosFin to the character before it. For "ab[cd]ef" with "[" and "]", PosInit is 4 and
        ' PosFin is 5, giving "cd".
        If Not DirectionFromEnd Then
            For i = 1 To Len(OriginalString)
                If PosInit = 0 Then
                    If UCase(Mid(OriginalString, i, Len(StrBetweenInit))) = UCase(StrBetweenInit) Then
                        PosInit = i + Len(StrBetweenInit)
                    End If
                End If

                ' The i >= PosInit test keeps the end marker from matching inside or before the
                ' start marker, which matters when both markers are the same text.
                If PosInit > 0 And i >= PosInit Then
                    If PosFin = 0 Then
                        If UCase(Mid(OriginalString, i, Len(StrBetweenEnd))) = UCase(StrBetweenEnd) Then
                            PosFin = i - 1
                        End If
                    End If
                End If
            Next
        Else
            ' Reverse mode scans from the end. The last occurrence of StrBetweenEnd fixes PosFin,
            ' then the nearest StrBetweenInit that ends before PosFin+1 fixes PosInit. For
            ' "[a][b]" this returns "b", while forward mode returns "a".
            For i = Len(OriginalString) To 1 Step -1
                If PosFin = 0 Then
                    If UCase(Mid(OriginalString, i, Len(StrBetweenEnd))) = UCase(StrBetweenEnd) Then
                        PosFin = i - 1
                    End If
                End If

                If PosFin > 0 And i + Len(StrBetweenInit) <= PosFin + 1 Then
                    If PosInit = 0 Then
                        If UCase(Mid(OriginalString, i, Len(StrBetweenInit))) = UCase(StrBetweenInit) Then
                            PosInit = i + Len(StrBetweenInit)
                        End If
                    End If
                End If
            Next
        End If

        ' A PosFin of 0 means not found, so a missing marker leaves the output empty. Markers with
        ' nothing between them give PosInit = PosFin + 1, which is also empty.
        If PosInit > 0 And PosFin > 0 Then
            If PosInit <= PosFin Then
                wOUT = Mid(OriginalString, PosInit, PosFin - PosInit + 1)
            End If
        End If

        ' DefaultValue replaces any empty result, whether the markers were missing or simply
        ' adjacent.
        If wOUT = "" And DefaultValue <> "" Then
            wOUT = DefaultValue
        End If

        Return wOUT
    End Function

    ''' <summary>
    ''' Funzione per recuperare tutto il testo all'interno di uni stringa compreso fra 2 tag passati (es. un html).
    ''' </summary>
    ''' <param name="Riga">Stringa di input</param>
    ''' <param name="Tag">Tag da ricercare (es. td)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTextFromTag(ByVal Riga As String, ByVal Tag As String) As String
        Dim wOut As String = ""
        Try
            ' Both the line and the tag are uppercased, so matching is case-insensitive. Only the
            ' exact forms "<tag>" and "</tag>" are found, so a tag with attributes is not matched.
            ' The first opening and first closing tag are used.
            Dim Pos1 As Integer = InStr(UCase(Riga), "<" & UCase(Tag) & ">", vbBinaryCompare)
            Dim Pos2 As Integer = InStr(UCase(Riga), "</" & UCase(Tag) & ">", vbBinaryCompare)
            If Pos1 > 0 And Pos2 > 0 Then
                ' Start is just past "<tag>" and the length runs to "</tag>". For "<td>x</td>"
                ' with "td", Pos1 is 1 and Pos2 is 6, so Mid starts at 5 for 1 character and
                ' returns "x". If the closing tag comes first, the length is negative, Mid throws,
                ' and the Catch returns "".
                wOut = Mid(Riga, Pos1 + 2 + Len(Tag), Pos2 - Pos1 - Len(Tag) - 2)
            End If
        Catch ex As Exception

        End Try
        Return wOut
    End Function

    ''' <summary>
    ''' Funzione per restituire la parola alla posizione indicata.
    ''' </summary>
    ''' <param name="Riga">Stringa completa</param>
    ''' <param name="Pos">Posizione di un carattere della parola da restituire</param>
    ''' <returns></returns>
    ''' <remarks>Funziona con parola esclusivamente separate da spazi, non e' stata prevista la separazione con "|".. ";".. "-"..</remarks>
    Public Function GetWord(ByVal Riga As String, ByVal Pos As Integer) As String
        Dim wOut As String = ""

        Try
            Dim c1 As Integer = 0
            Dim c2 As Integer = 0
            Dim c3 As Integer = 0
            Dim c4 As Integer = 0
            Dim x As Integer

            ' c2 ends as the last space before Pos and c3 as the first space at or after Pos, and
            ' the word lies between them. For "alfa beta gamma" with Pos 7, c2 is 5 and c3 is 10,
            ' so c4 is 4 and the result is "beta".
            For x = 1 To Len(Riga)
                If Mid(Riga, x, 1) = " " Then
                    If x < Pos Then
                        c2 = x
                    Else
                        c3 = x
                        Exit For
                    End If
                End If
            Next
            If c3 > 0 Then
                c4 = c3 - c2 - 1
            End If
            ' When no space follows Pos, c4 stays 0 and everything after c2 is returned, so the
            ' last word runs to the end of the line.
            If c4 = 0 Then
                wOut = Mid(Riga, c2 + 1)
            Else
                wOut = Mid(Riga, c2 + 1, c4)
            End If
        Catch ex As Exception

        End Try
        Return wOut
    End Function

    ''' <summary>
    ''' The culture comes from the module global GBLPERS_CULTURE in desktop use, or from the session
    ''' key of the same name on the web. These are the stores SetCulture writes, so a session where
    ''' it was never called returns whatever the session holds, which is Nothing if the key is
    ''' absent.
    ''' </summary>
    Public Function GetCulture() As String
        Dim Ris As String = System.Globalization.CultureInfo.CurrentCulture.ToString
        If Not IsWebProject() Then
            Ris = GBLPERS_CULTURE
        Else
            Ris = System.Web.HttpContext.Current.Session.Item("GBLPERS_CULTURE")
        End If
        Return Ris
    End Function

    ''' <summary>
    ''' Looks only at the current thread culture's currency decimal separator, not at the value
    ''' stored by SetCulture, and returns True when it is ".".
    ''' </summary>
    Public Function GetCulture_IsEnglishFormatNumber() As Boolean
        Dim nfo As System.Globalization.NumberFormatInfo = System.Globalization.CultureInfo.CurrentCulture.NumberFormat
        If nfo.CurrencyDecimalSeparator = "." Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes the same store that GetCulture reads; it does not change the thread's CurrentCulture.
    ''' </summary>
    Public Sub SetCulture(ByVal Culture As String)
        If Not IsWebProject() Then
            GBLPERS_CULTURE = Culture
        Else
            HttpContext.Current.Session.Item("GBLPERS_CULTURE") = Culture
        End If
    End Sub

    ''' <summary>
    ''' Tronca la stringa ricevuta con la logica del tronca frasi
    ''' </summary>
    ''' <param name="Descr">Stringa da tronacare</param>
    ''' <param name="nMaxLunghRiga">Numero massimo di caratteri per riga</param>
    ''' <param name="bDescrint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvSMultilineMaxChr(ByVal Descr As String, ByVal nMaxLunghRiga As Integer, Optional ByVal bDescrint As Boolean = True) As String
        Dim xstringa As String
        ' With bDescrint False, the text is simply cut to nMaxLunghRiga characters; otherwise
        ' CampoMemoTronca does the wrapping. One trailing CRLF, if present, is removed from either
        ' result.
        If Not bDescrint Then
            xstringa = Conv(Left(Descr, nMaxLunghRiga), VariantType.String, "")
        Else
            xstringa = CampoMemoTronca(Descr, nMaxLunghRiga)
        End If
        If Right(xstringa, 2) = vbCrLf Then
            xstringa = Left(xstringa, Len(xstringa) - 2)
        End If
        Return xstringa
    End Function

    ''' <summary>
    ''' Sundays always count; Saturdays get no special case and fall through to the date checks.
    ''' </summary>
    Public Function IsFestivo(ByVal DataCtrl As Date) As Boolean
        If DataCtrl.DayOfWeek = DayOfWeek.Sunday Then
            Return True
        End If

        Dim GG As Integer
        Dim MM As Integer
        Dim YY As Integer

        GG = DataCtrl.Day
        MM = DataCtrl.Month
        YY = DataCtrl.Year
        ' These month/day pairs apply in every year.
        If MM = 1 And GG = 1 Then
            Return True
        End If
        If MM = 1 And GG = 6 Then
            Return True
        End If
        If MM = 4 And GG = 25 Then
            Return True
        End If
        If MM = 5 And GG = 1 Then
            Return True
        End If
        If MM = 6 And GG = 2 Then
            Return True
        End If
        If MM = 8 And GG = 15 Then
            Return True
        End If
        If MM = 11 And GG = 1 Then
            Return True
        End If
        If MM = 12 And GG = 8 Then
            Return True
        End If
        If MM = 12 And GG = 25 Then
            Return True
        End If
        If MM = 12 And GG = 26 Then
            Return True
        End If
        ' This month/day pair counts only from the year in the condition onward.
        If MM = 10 And GG = 4 Then
            If YY >= 2026 Then
                Return True
            End If
        End If
        ' Only the month and day of GBL_GGPATRONO are compared, so the global's year is ignored
        ' and the match repeats every year.
        If MM = GBL_GGPATRONO.Month And GG = GBL_GGPATRONO.Day Then
            Return True
        End If

        ' Each year in this table adds one more month/day; years outside it fall into Case Else,
        ' which checks a single fixed month/day.
        Select Case YY
            Case 2004
                If MM = 4 And GG = 12 Then
                    Return True
                End If
            Case 2005
                If MM = 3 And GG = 28 Then
                    Return True
                End If
            Case 2006
                If MM = 4 And GG = 17 Then
                    Return True
                End If
            Case 2007
                If MM = 4 And GG = 9 Then
                    Return True
                End If
            Case 2008
                If MM = 3 And GG = 24 Then
                    Return True
                End If
            Case 2009
                If MM = 4 And GG = 13 Then
                    Return True
                End If
            Case 2010
                If MM = 4 And GG = 5 Then
                    Return True
                End If
            Case 2011
                If MM = 4 And GG = 25 Then
                    Return True
                End If
            Case 2012
                If MM = 4 And GG = 9 Then
                    Return True
                End If
            Case 2013
                If MM = 4 And GG = 1 Then
                    Return True
                End If
            Case 2014
                If MM = 4 And GG = 21 Then
                    Return True
                End If
            Case 2015
                If MM = 4 And GG = 6 Then
                    Return True
                End If
            Case 2016
                If MM = 3 And GG = 28 Then
                    Return True
                End If
            Case 2017
                If MM = 4 And GG = 17 Then
                    Return True
                End If
            Case 2018
                If MM = 4 And GG = 2 Then
                    Return True
                End If
            Case 2019
                If MM = 4 And GG = 22 Then
                    Return True
                End If
            Case 2020
                If MM = 4 And GG = 13 Then
                    Return True
                End If
            Case 2021
                If MM = 4 And GG = 5 Then
                    Return True
                End If
            Case 2022
                If MM = 4 And GG = 18 Then
                    Return True
                End If
            Case 2023
                If MM = 4 And GG = 10 Then
                    Return True
                End If
            Case 2024
                If MM = 4 And GG = 1 Then
                    Return True
                End If
            Case 2025
                If MM = 4 And GG = 21 Then
                    Return True
                End If
            Case 2026
                If MM = 4 And GG = 6 Then
                    Return True
                End If
            Case 2027
                If MM = 3 And GG = 29 Then
                    Return True
                End If
            Case 2028
                If MM = 4 And GG = 17 Then
                    Return True
                End If
            Case 2029
                If MM = 4 And GG = 2 Then
                    Return True
                End If
            Case 2030
                If MM = 4 And GG = 22 Then
                    Return True
                End If
            Case 2031
                If MM = 4 And GG = 14 Then
                    Return True
                End If
            Case 2032
                If MM = 3 And GG = 29 Then
                    Return True
                End If
            Case 2033
                If MM = 4 And GG = 18 Then
                    Return True
                End If
            Case 2034
                If MM = 4 And GG = 10 Then
                    Return True
                End If
            Case 2035
                If MM = 3 And GG = 26 Then
                    Return True
                End If
            Case 2036
                If MM = 4 And GG = 14 Then
                    Return True
                End If
            Case 2037
                If MM = 4 And GG = 6 Then
                    Return True
                End If
            Case 2038
                If MM = 4 And GG = 26 Then
                    Return True
                End If
            Case 2039
                If MM = 4 And GG = 11 Then
                    Return True
                End If
            Case 2040
                If MM = 4 And GG = 2 Then
                    Return True
                End If
            Case Else
                If MM = 4 And GG = 1 Then
                    Return True
                End If
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Returns -1 or 0 rather than a Boolean, so it can be used directly in If, where -1 counts as
    ''' True. Int(ANNO/4)*4 equals ANNO only for multiples of 4: ANNO 10 gives 8, so the result is
    ''' 0.
    ''' </summary>
    Public Function Bisestile(ByVal ANNO As Integer) As Integer
        Dim V As Integer
        V = Int(ANNO / 4)
        V = V * 4
        If ANNO = V Then
            Bisestile = -1
        Else
            Bisestile = 0
        End If
    End Function

    Public Function UltimoDelMese(ByVal MESE As Integer, ByVal ANNO As Integer) As Date
        Dim n As Integer
        ' A month outside 1-12 matches no Case, so n stays 0. The Date constructor then throws
        ' ArgumentOutOfRangeException to the caller, since there is no Try here.
        Select Case MESE
            Case 1, 3, 5, 7, 8, 10, 12
                n = 31
            Case 4, 6, 9, 11
                n = 30
            Case 2
                If Bisestile(ANNO) Then
                    n = 29
                Else
                    n = 28
                End If
        End Select
        ' The result is the last day of the month at midnight.
        Dim wWk As New Date(ANNO, MESE, n)
        Return wWk
    End Function

    ''' <summary>
    ''' Uses the same web/desktop switch as GetCulture: the session key USER_SIGLAOPERATORE on the
    ''' web, the global GBLUSER_SIGLAOPERATORE otherwise.
    ''' </summary>
    Public Function GetSiglaOperatore() As String
        If IsWebProject() Then
            Return Conv(System.Web.HttpContext.Current.Session.Item("USER_SIGLAOPERATORE"), VariantType.String, "")
        Else
            Return GBLUSER_SIGLAOPERATORE
        End If
    End Function

End Module
