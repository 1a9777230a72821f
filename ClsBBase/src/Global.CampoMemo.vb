' Helpers for a shared module: they convert strings into typed values, read and reshape multi-line
' "memo" text, convert between minutes and times, show messages in the right way for the host,
' print, report errors and pause. The memo helpers treat CR+LF as the line break and the tab as
' the default column separator. Some of them first rewrite lone LF or lone CR into CR+LF;
' CampoMemoRigaColonna and CampoMemoTronca do not. Messaggio picks an output by host type and uses
' the shared APPLICATION_NAME and GBL_WORKING_MONITOR values, and the web output goes through
' MessaggioWeb.
Imports System.Web.TraceContext
Imports System.Web.HttpResponse
Imports System.Web.UI.Page
Imports System.Drawing.Printing
Imports System.Web

Imports System.Windows.Media

Partial Public Module [Global]

    ''' <summary>
    ''' Turns a text value into an object whose type is chosen by one of the CONVSQL_* codes. An
    ''' empty string becomes False, the 01/01/1901 date or 0, depending on the code.
    ''' </summary>
    Public Function ConvertStringToObject(ByVal Value As String, ByVal FieldType As String) As Object
        Select Case FieldType

            Case CONVSQL_CHAR
                Return Value

            Case CONVSQL_BOOL
                ' An empty value counts as false. Otherwise the value is true when CBool accepts
                ' it as true, or when it is the text "-1".
                If Value = "" Then Value = "0"
                If CBool(Value) = True Or Value = "-1" Then
                    Return True
                Else
                    Return False
                End If

            Case CONVSQL_DATE
                ' A missing date becomes the fixed default 01/01/1901 before it goes through Conv.
                If Value = "" Then Value = "01/01/1901"
                Return Conv(Value, VariantType.Date, "")

            Case CONVSQL_DOUBLE, CONVSQL_SINGLE, CONVSQL_INTEGER, CONVSQL_LONG, CONVSQL_INT16, CONVSQL_INT32, CONVSQL_INT64
                Dim Valuen As String = 0
                Valuen = Value
                ' The text goes through Conv twice, first as Currency and then back to String, so
                ' every numeric code parses the same normalised text.
                Value = Conv(Conv(Value, VariantType.Currency, ""), VariantType.String, "")
                If Value = "" Then Value = "0"
                ' When a cast fails, the first character is dropped and the cast is tried again.
                ' For example, if the normalised text were "A5", the next try would use "5". Once
                ' the text is empty, the result is the Integer 0. INT16 and INT32 both return
                ' Integer, and INT64 and LONG both return Long.
                Do
                    If Value = "" Then Return 0
                    Try
                        Select Case FieldType
                            Case CONVSQL_DOUBLE
                                Return CDbl(Value)
                            Case CONVSQL_SINGLE
                                Return CSng(Value)
                            Case CONVSQL_INTEGER
                                Return CInt(Value)
                            Case CONVSQL_INT16
                                Return CInt(Value)
                            Case CONVSQL_INT32
                                Return CInt(Value)
                            Case CONVSQL_INT64
                                Return CLng(Value)
                            Case CONVSQL_LONG
                                Return CLng(Value)
                        End Select
                    Catch ex As Exception
                        Value = Mid(Value, 2)
                    End Try
                Loop

        End Select
        ' Any FieldType that no case matches returns the input string unchanged.
        Return Value
    End Function
    ''' <summary>
    ''' Pads the text with spaces to exactly Lung characters. It aligns the text right when AllDx is
    ''' set and left otherwise. LSet and RSet keep only the leftmost Lung characters of longer
    ''' input.
    ''' </summary>
    Public Function ConvSSFixedLength(ByVal StringaInput As String, ByVal Lung As Integer, Optional ByVal AllDx As Boolean = False) As String
        '
        'Converte una stringa a lunghezza fissa e la lascia a lunghezza massima....
        '
        If AllDx Then
            ConvSSFixedLength = RSet(Conv(StringaInput, VariantType.String, ""), Lung)
        Else
            ConvSSFixedLength = LSet(Conv(StringaInput, VariantType.String, ""), Lung)
        End If
    End Function
    ''' <summary>
    ''' Joins the decimal text of each byte with no separator. For example, {65, 7} gives "657".
    ''' StrConv with VbStrConv.None leaves each piece as it is.
    ''' </summary>
    Public Function ConvByteArraySChr(ByVal b() As Byte) As String
        '
        'Converte un array
        '
        Dim x As Integer
        Dim Temp As String

        Temp = ""
        For x = 0 To UBound(b)
            Temp = Temp & StrConv(CStr(b(x)), VbStrConv.None)
        Next
        ConvByteArraySChr = Temp

    End Function
    ''' <summary>
    ''' Rebuilds a string by turning each byte into its character with Chr. Zero bytes are left out,
    ''' so {72, 0, 105} gives "Hi".
    ''' </summary>
    Public Function ConvByteArrayStr(ByVal b() As Byte) As String
        '
        'Converte un array
        '
        Dim x As Integer
        Dim Temp As String
        Dim ValN As Integer

        Temp = ""
        For x = 0 To UBound(b)
            ValN = CInt(StrConv(CStr(b(x)), VbStrConv.None))
            If ValN > 0 Then
                Temp = Temp & Chr(ValN)
            End If
        Next
        ConvByteArrayStr = Temp

    End Function
    ''' <summary>
    ''' Reverses ConvByteArrayStr in part: each character becomes its Asc code, so the array has one
    ''' byte per character.
    ''' </summary>
    Public Function ConvSByteArray(ByVal s As String) As Byte()
        '
        'Converte un array
        '
        Dim i As Long
        Dim myByte() As Byte


        ' An empty string gives ReDim myByte(-1), so the result is an empty array and the loop
        ' does not run.
        ReDim myByte(Len(s) - 1)
        For i = 0 To UBound(myByte)
            myByte(i) = Asc(Mid(s, i + 1))
        Next
        ConvSByteArray = myByte

    End Function
    ''' <summary>
    ''' Returns line NRIGA, counting from 1, of a memo. A number past the last line, or one below 1,
    ''' gives "".
    ''' </summary>
    Public Function RigaCampoMemo(ByVal StrInput As String, ByVal NRIGA As Integer) As String
        '
        '*** TAKE RIGHT RIGA DA CAMPO MEMO
        '

        '*** PATCH caso di solo <LF>
        Dim xx As Integer
        ' Line breaks are made uniform only when the text has no CR+LF at all. Lone LF is tried
        ' first, then lone CR. Text that already has one CR+LF keeps any lone LF or CR inside its
        ' lines.
        xx = InStr(StrInput, vbNewLine)
        If xx = 0 Then

            '*** sostituisce solo <LF> con <CR><LF>
            StrInput = StrInput.Replace(vbLf, vbNewLine)
            xx = InStr(StrInput, vbNewLine)
        End If
        If xx = 0 Then

            '*** sostituisce solo <CR> con <CR><LF>
            StrInput = StrInput.Replace(vbCr, vbNewLine)
            xx = InStr(StrInput, vbNewLine)

        End If

        Dim QUAL As String = ""
        Dim PART As String = ""
        Dim I As Integer = 0
        Dim P As Integer = 0

        QUAL = ""
        ' Each pass takes the next line and cuts it off the front. For example, with
        ' "ab"+CRLF+"cd" and NRIGA=2, the first pass gives "ab" and leaves "cd", and the second
        ' pass finds no break and returns "cd".
        For I = 1 To NRIGA
            P = InStr(StrInput, vbNewLine)
            If P = 0 Then
                PART = StrInput
                StrInput = ""
            Else
                If P = 1 Then
                    PART = ""
                Else
                    PART = Left(StrInput, P - 1)
                End If
                ' Dropping P+1 characters removes the line text (P-1 characters) plus the two
                ' characters of CR+LF.
                StrInput = Right(StrInput, Len(StrInput) - (P + 1))
            End If
        Next

        RigaCampoMemo = PART

    End Function
    ''' <summary>
    ''' Splits a memo into an ArrayList with one string per line. An empty input gives an empty
    ''' list.
    ''' </summary>
    Public Function ConvMemoToArrayList(ByVal StrInput As String) As ArrayList
        '
        '*** TAKE RIGHT RIGA DA CAMPO MEMO
        '
        Dim vList As New ArrayList
        vList.Clear()
        If StrInput = "" Then Return vList

        Dim QUAL As String = StrInput
        Dim I As Integer = 0

        I = InStr(QUAL, vbNewLine)

        '*** PATCH caso di solo <LF>
        If I = 0 Then

            '*** sostituisce solo <LF> con <CR><LF>
            Try
                I = InStr(QUAL, vbLf)
                If I > 0 Then QUAL = QUAL.Replace(vbLf, vbNewLine)
            Catch ex As Exception
            End Try

        End If

        If I = 0 Then
            '*** sostituisce solo <CR> con <CR><LF>
            Try
                I = InStr(QUAL, vbCr)
                If I > 0 Then QUAL = QUAL.Replace(vbCr, vbNewLine)
            Catch ex As Exception
            End Try
        End If


        Try
            ' The text after the last break is always added, even when it is empty. So
            ' "a"+CRLF+"b"+CRLF gives "a", "b", "".
            Do
                Dim POS As Integer = 0
                Dim PART As String = ""

                POS = InStr(QUAL, vbNewLine)
                If POS = 0 Then
                    PART = Mid(QUAL, 1)
                    vList.Add(PART)
                    Exit Do
                End If
                PART = Mid(QUAL, 1, POS - 1)
                vList.Add(PART)
                QUAL = Right(QUAL, Len(QUAL) - (POS + 1))
            Loop
        Catch ex As Exception
        End Try

        Return vList

    End Function
    ''' <summary>
    ''' Returns column NCOL, counting from 1, from one line split by Separatore. The separator may
    ''' be several characters long. If the column does not exist, the result is "".
    ''' </summary>
    Public Function GetValueFromColumn(ByVal StrInput As String, ByVal NCOL As Integer, Optional ByVal Separatore As String = vbTab) As String
        '
        '*** TAKE RIGHT COLONNA
        '
        Dim QUAL As String = ""
        Dim PART As String = ""
        Dim I As Integer
        Dim P As Integer
        Dim Pfound As Integer
        Dim LenSep As Integer = Separatore.Length

        I = 1
        P = 1
        Do
            ' With NCOL below 1, the first pass returns "" at once.
            If I > NCOL Then Return QUAL

            ' Tracing "a", tab, "bb", tab, "c" with NCOL=2: the first tab is at 2, so P becomes 3.
            ' The next tab is at 5, so Mid(3, 2) gives "bb".
            Pfound = InStr(P, StrInput, Separatore)

            If I = NCOL Then '**** SE TROVO LA RIGA
                If Pfound = 0 Then
                    ' The last column has no separator after it, so it runs from P to the end of
                    ' the text.
                    QUAL = Right(StrInput, Len(StrInput) + 1 - P)
                Else
                    QUAL = Mid(StrInput, P, Pfound - P)
                End If
                Return QUAL
            Else
                If Pfound = 0 Then '**** SE NON TROVO LA RIGA
                    Return QUAL
                Else
                    P = Pfound + LenSep
                End If
            End If
            I = I + 1
        Loop
    End Function
    ''' <summary>
    ''' Counts the lines in a memo. A final CR+LF does not add an empty line, so "a"+CRLF+"b" and
    ''' "a"+CRLF+"b"+CRLF both give 2, and "" gives 0.
    ''' </summary>
    Public Function NRigheCampoMemo(ByVal StrInput As String) As Integer
        '
        '*** RESTITUISCE IL NUMERO DI RIGHE NEL CAMPO MEMO
        '
        Dim P As Integer = 0
        Dim NR As Integer = 0
        Dim PART As String = ""
        Dim QUAL As String = StrInput

        PART = ""
        Do
            P = InStr(QUAL, vbNewLine)

            '**** SE NON TROVO RIGA PROVO CON JOLLY
            Try
                ' Lone LF or CR is rewritten each time the rest of the text has no CR+LF. This
                ' happens mid-way through too, so mixed endings can count more lines here than
                ' RigaCampoMemo or ConvMemoToArrayList return. A Nothing input makes Replace
                ' throw; the error is caught and the count is 0.
                If P = 0 Then
                    '*** sostituisce solo <LF> con <CR><LF>
                    QUAL = QUAL.Replace(vbLf, vbNewLine)
                    P = InStr(QUAL, vbNewLine)
                End If

                If P = 0 Then
                    '*** sostituisce solo <CR> con <CR><LF>
                    QUAL = QUAL.Replace(vbCr, vbNewLine)
                    P = InStr(QUAL, vbNewLine)
                End If

            Catch ex As Exception
            End Try


            If P = 0 Then
                ' Text left after the last break counts as a line only when it is not empty.
                If QUAL = "" Then
                    'NON SONO ASOLUTAMENTE D'ACCORDO CON QUESTO BUCO
                    'PROVO A METTERCI UNA PEZZA
                Else
                    NR = NR + 1
                End If
                Exit Do
            End If

            QUAL = Right(QUAL, Len(QUAL) - (P + 1))

            NR = NR + 1
        Loop

        NRigheCampoMemo = NR

    End Function
    ''' <summary>
    ''' Returns the cell at row NRIG and column NCOL of a memo laid out as a table, counting both
    ''' from 1. Anything out of range gives "".
    ''' </summary>
    Public Function CampoMemoRigaColonna( _
                    ByVal StrInput As String, _
                    ByVal NRIG As Integer, _
                    ByVal NCOL As Integer, _
                    Optional ByVal Separatore As String = vbTab) As String
        '
        '*** TAKE RIGHT COLONNA
        '
        Dim PartRig As String
        Dim PartCol As String
        Dim R As Integer
        Dim PR As Integer
        Dim Rfound As Integer
        Dim C As Integer
        Dim PC As Integer
        Dim Cfound As Integer
        Dim LenSep As Integer = Separatore.Length

        CampoMemoRigaColonna = ""
        R = 1
        PR = 1
        Do
            If R > NRIG Then Exit Do
            ' Only CR+LF splits rows here, and line breaks are not rewritten first, so text that
            ' uses only LF is read as a single row.
            Rfound = InStr(PR, StrInput, vbNewLine)
            If R = NRIG Then
                If Rfound = 0 Then
                    PartRig = Right(StrInput, Len(StrInput) + 1 - PR)
                Else
                    PartRig = Mid(StrInput, PR, Rfound - PR)
                End If
                C = 1
                PC = 1
                Do
                    If C > NCOL Then Exit Do
                    Cfound = InStr(PC, PartRig, Separatore)
                    If C = NCOL Then
                        If Cfound = 0 Then
                            ' For "a", tab, "b", CRLF, "c", tab, "d" with row 2 and column 2: the
                            ' row starts at 6 and is "c", tab, "d". The tab is at 2, so PC becomes
                            ' 3, and Right(…, 1) gives "d".
                            CampoMemoRigaColonna = Right(PartRig, Len(PartRig) + 1 - PC)
                        Else
                            CampoMemoRigaColonna = Mid(PartRig, PC, Cfound - PC)
                        End If
                        Exit Do
                    Else
                        If Cfound = 0 Then
                            Exit Do
                        Else
                            PC = Cfound + LenSep
                        End If
                    End If
                    C = C + 1
                Loop
                Exit Do
            Else
                If Rfound = 0 Then
                    Exit Do
                Else
                    'Attenzione vedi a capo devono essere in numero pari 
                    'Tipo Apple CR Windows <CR><LF> bisogna contare i caratteri
                    PR = Rfound + 2
                End If
            End If
            R = R + 1
        Loop

    End Function
    ''' <summary>
    ''' Wraps every line of a memo to at most NCOL characters, breaking after the last space that
    ''' fits. Original line breaks are kept as they are.
    ''' </summary>
    Public Function CampoMemoTronca( _
                    ByVal StrInput As String, _
                    ByVal NCOL As Integer) As String
        '
        '*** TRONCA UN CAMPO MEMO ALLA LUNGHEZZA NCOL
        '*** CONSIDERANDOLO FORMATTATO A LINEE (VedaCapo)
        '

        Dim QUAL As String = ""
        Dim PartRig As String = ""
        Dim PartRIG_final As String = ""
        Dim R As Integer = 1
        Dim C As Integer = 0
        Dim POS As Integer = 0

        QUAL = ""
        Do
            'PREND RIGA POST TERMINATOR
            '---------------------------------------------------------------------------------
            POS = InStr(R, StrInput, vbNewLine)

            'PER RIGA FINALE NON TERMINATA
            '-------------------------
            If POS = 0 Then
                PartRig = Right(StrInput, Len(StrInput) + 1 - R)
            Else
                PartRig = Mid(StrInput, R, POS - R)
            End If

            '---------------------------------------------------------------------------------


            '*** tance sono le sottoriga
            PartRIG_final = ""
            ' NCOL must be at least 1. With 0, Left takes no characters and PartRig never gets
            ' shorter.
            Do
                '*** se c'è da troncare
                If Len(PartRig) > NCOL Then

                    '*** cerca uno SPAZIO per il FULL DI PAROLA
                    '======================================================================================
                    For C = NCOL To 1 Step -1
                        ' The space stays at the end of the piece it ends. If no space is found in
                        ' the first NCOL characters, the piece is cut hard at NCOL. For example,
                        ' with NCOL=5, "ab cdefgh" becomes "ab ", then "cdefg", then "h", each
                        ' piece followed by CR+LF except the last.
                        If Mid(PartRig, C, 1) = " " Then Exit For
                    Next

                    '*** se non trova spazi
                    '----------------------
                    If C = 0 Then C = NCOL
                    '-------------------------------------------------------------------------------------

                    PartRIG_final = PartRIG_final & Left(PartRig, C) & vbNewLine
                    PartRig = Right(PartRig, Len(PartRig) - C)

                Else
                    PartRIG_final = PartRIG_final & PartRig
                    Exit Do
                End If
            Loop

            '*** se è una riga piena aggiunge
            '----------------------------------------------
            If POS <> 0 Then
                ' A break is added only where the source line had one, so an unterminated last
                ' line stays unterminated.
                PartRIG_final = PartRIG_final & vbNewLine
            End If
            QUAL = QUAL & PartRIG_final
            '-------------------------------------------------------------


            'Attenzione vedi a capo devono essere in numero pari 
            'Tipo Apple CR Windows <CR><LF> bisogna contare i caratteri
            If POS = 0 Then Exit Do
            ' Adding 2 skips the two characters of CR+LF.
            R = POS + 2
        Loop


        CampoMemoTronca = QUAL

    End Function
    ''' <summary>
    ''' Splits a count of minutes into hours and minutes and parses "H.M" as a time through ConvSO.
    ''' The minutes are not zero-padded, so 125 becomes "2.5".
    ''' </summary>
    Public Function ConvMinutiO(ByVal Minuti As Integer) As Date
        Dim ValStr As String
        Dim Ore As Integer
        Dim Min As Integer

        Ore = Int(Minuti / 60)
        Min = Minuti - (Ore * 60)

        ValStr = Ore & "." & Min
        ConvMinutiO = ConvSO(ValStr)

    End Function
    ''' <summary>
    ''' Formats minutes as hours, padded with spaces to 4 characters, then a dot and two-digit
    ''' minutes. For example, -125 gives "  -2.05". The sign goes on the hours only, so -30 gives "
    ''' 0.30".
    ''' </summary>
    Public Function ConvMinutiS(ByVal Minuti As Integer) As String
        Dim Ore As Integer = 0
        Dim Min As Integer = 0
        Dim NEG As Boolean = False

        If Minuti < 0 Then
            Minuti = Minuti * -1
            NEG = True
        End If

        Ore = Int(Minuti / 60)
        Min = Minuti - (Ore * 60)

        If NEG Then Ore = Ore * -1

        ConvMinutiS = CStr(Ore).PadLeft(4) & "." & CStr(Min).PadLeft(2, "0"c)

    End Function
    ''' <summary>
    ''' Counts minutes since midnight from the time of day, ignoring the date and the seconds. For
    ''' example, 14:35 gives 875.
    ''' </summary>
    Public Function ConvOMinuti(ByVal Ora As Date) As Integer
        Dim Ore As Integer
        Dim Min As Integer
        Dim TotMin As Integer

        Ore = DateAndTime.Hour(Ora)
        Min = DateAndTime.Minute(Ora)
        TotMin = Ore * 60 + Min

        ConvOMinuti = TotMin

    End Function
    Public Function ConvSO(ByVal ValStr As String) As Date
        '
        '*** SOSTITUTO DI STRINTOORA
        '
        If ValStr = "" Then
            ' Nothing as a Date is Date.MinValue, which is midnight on 1/1/0001.
            Return Nothing
        Else
            Return Conv(ValStr, VariantType.Date, "M")
        End If
    End Function
    ''' <summary>
    ''' Formats a time as zero-padded "HH.MM", so 9:05 gives "09.05".
    ''' </summary>
    Public Function ConvOS(ByVal Ora As Date) As String
        '
        '*** SOSTITUTO DI ORATOSTIN
        '
        Dim CONV_HH As String = Conv(Ora.Hour, VariantType.String, "")
        CONV_HH = CONV_HH.PadLeft(2, "0"c)

        Dim CONV_MM As String = Conv(Ora.Minute, VariantType.String, "")
        CONV_MM = CONV_MM.PadLeft(2, "0"c)

        Return CONV_HH & "." & CONV_MM
    End Function
    ''' <summary>
    ''' Tries to parse two spellings of "not a number" in turn, and keeps whichever CDbl accepts
    ''' under the current culture. If neither parses, the result stays 0.
    ''' </summary>
    Function ConvUndefinedToDouble() As Double
        '
        '*** FUNZIONE PER AVERE UN VALORE REALE INDEFINITO -> "NOT A NUMBER"
        '
        Dim XN As Double = 0
        Try
            XN = CDbl("NaN")
        Catch ex As Exception
        End Try
        Try
            XN = CDbl("Non un numero reale")
        Catch ex As Exception
        End Try
        Return XN
    End Function
    ''' <summary>
    ''' Keeps only the digits, dot, comma and minus from the text, in order. So "EUR -1.234" becomes
    ''' "-1.234", and "12a3" becomes "123". Text with none of these characters gives 0.
    ''' </summary>
    Public Function ConvSN(ByVal ValStr As String) As Decimal
        '
        '*** SOSTITUTO DI STRINTONUM
        '
        Dim QUAL As String = ""
        Dim PART As String
        Dim I As Integer

        For I = 1 To Len(ValStr)
            PART = Mid(ValStr, I, 1)
            Select Case PART
                Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "0", ".", ",", "-"
                    QUAL = QUAL & PART
            End Select
        Next
        If QUAL = "" Then QUAL = "0"

        ' CDec reads the filtered text under the current culture, so which of dot and comma is
        ' taken as the decimal point depends on the culture. Text such as "1-2" cannot be
        ' converted.
        ConvSN = CDec(QUAL)
    End Function
    ''' <summary>
    ''' Shows a message in a way that fits the host. The web path uses a JavaScript alert, a web
    ''' service appends the message to GBL_WORKING_MONITOR, and jobs and desktop use the WPF box.
    ''' The job branch always uses APPLICATION_NAME as the title and ignores the header, text-box
    ''' and Courier options.
    ''' </summary>
    Public Sub Messaggio(ByVal Msg As String, Optional ByVal HeaderOrPageName As String = "", Optional ByVal Traduzione As Boolean = True, Optional ByVal ChrCourier As Boolean = False, Optional ByVal inTextBox As Boolean = False)
        '
        '*** INVIO MESSAGGIO GENERICO DAL SISTEMA (Web/Wpf/Job)
        '
        If IsWebProject() Then

            '*** Inseisco \n per andare a capeccciuu
            Msg = Msg.Replace(vbNewLine, "\n")

            ' CR+LF becomes the two characters \n so that the alert shows line breaks. The text is
            ' then encoded for JavaScript, because MessaggioWeb puts it inside a quoted string
            ' literal.
            MessaggioWeb(HTML_MyEncode_ForJavaScript(Msg))

        ElseIf IsWebService() Then
            ' No UI exists here, so the message is only appended to the shared monitor text, one
            ' line each.
            GBL_WORKING_MONITOR = GBL_WORKING_MONITOR & "MESSAGGIO : " & Msg & vbNewLine
        ElseIf IsJobProject() Then
            '*** NB: Va inserita la riga .AddReference("System.Windows.Forms") nei Project/ConfigManage/Reference
            '***     Vedi GeneraProcedureXmswJob
            '***     VB.Net ne richiede l'uso......... bastard!
            Messaggio_Wpf(Msg, APPLICATION_NAME, False, False)
        Else
            ' An empty header falls back to APPLICATION_NAME.
            Try
                If HeaderOrPageName = "" Then
                    HeaderOrPageName = APPLICATION_NAME
                End If
                Messaggio_Wpf(Msg, HeaderOrPageName, inTextBox, ChrCourier)
            Catch ex As Exception
                ' If the WPF box fails, the classic MsgBox shows the same text.
                MsgBox(Msg, , APPLICATION_NAME)
            End Try
        End If

    End Sub
    ' The WPF box stands apart, so that Messaggio runs where WPF is missing (web services, tests).
    Private Sub Messaggio_Wpf(ByVal Msg As String, ByVal Header As String, ByVal inTextBox As Boolean, ByVal ChrCourier As Boolean)
        Wpf_MessageBox(Msg, Header, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.MessageBoxImage.None, System.Windows.MessageBoxResult.None, inTextBox, ChrCourier)
    End Sub

    ''' <summary>
    ''' Writes an inline script into the current HTTP response that calls alert with Msg in double
    ''' quotes. Msg must already be escaped for JavaScript. Any failure, such as having no current
    ''' HttpContext, is swallowed.
    ''' </summary>
    Public Sub MessaggioWeb(ByVal Msg As String)
        Try
            HttpContext.Current.Response.Write("<SCRIPT language='javascript'>alert (" & Chr(34) & Msg & Chr(34) & ");</SCRIPT>")
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Opens a Wpf_PostIt note with the given size, position and background, and keeps it above
    ''' other windows.
    ''' </summary>
    Public Sub Messaggio_PostIt(ByVal Msg As String,
                                    Optional ByVal Header As String = "",
                                        Optional ByVal Width As Integer = 0,
                                            Optional ByVal Height As Integer = 0,
                                                Optional ByVal PosX As Integer = 0,
                                                    Optional ByVal PosY As Integer = 0,
                                                        Optional ByVal wBackcolor As Brush = Nothing)

        ' QUI is typed Object, so Topmost and Show are resolved by late binding at run time.
        Dim QUI As Object = Nothing
        QUI = New Wpf_PostIt(Msg, Header, Width, Height, PosX, PosY, wBackcolor)
        QUI.Topmost = True
        QUI.Show()

    End Sub
    ''' <summary>
    ''' Adds a script to the current response that opens the browser's print dialog. Unlike
    ''' MessaggioWeb, this needs a live HttpContext, because nothing catches errors here.
    ''' </summary>
    Public Sub StampaPaginaWeb()
        HttpContext.Current.Response.Write("<SCRIPT language='javascript'>window.print()</SCRIPT>")
    End Sub
    ''' <summary>
    ''' Prints a file through the shell "Print" verb of the application linked to its type, which
    ''' sends it to the default printer. A file that IO.IOExist does not find gives False.
    ''' </summary>
    Public Function StampaDocumenti_SuStampantePredefinita(ByVal strNomeFile As String) As Boolean

        If IO.IOExist(strNomeFile) = False Then Return False

        Dim ApplicazioneDaEseguire As New Process
        ApplicazioneDaEseguire.StartInfo.FileName = strNomeFile
        ApplicazioneDaEseguire.StartInfo.Verb = "Print"
        ApplicazioneDaEseguire.StartInfo.UseShellExecute = True

        ApplicazioneDaEseguire.Start()
        ' After the started application goes idle, it is asked to close its main window. If it has
        ' stopped responding, it is killed instead.
        ApplicazioneDaEseguire.WaitForInputIdle()

        If ApplicazioneDaEseguire.Responding = True Then
            ApplicazioneDaEseguire.CloseMainWindow()
        Else
            ApplicazioneDaEseguire.Kill()
        End If

        ApplicazioneDaEseguire.Dispose()
        ' True only means the print command was started. It does not confirm that printing
        ' finished.
        Return True
    End Function
    '
    '*** GESTIONE ERRORE GESTITO DA TABELLA
    '
    Public Sub ErroreGestito(ByVal NomePagina As String, ByVal Funzione As String, Optional ByVal Errore As Integer = 0, Optional ByVal MsgErr As String = "", Optional ByVal LabelValidate As Object = Nothing)
        ' Each call creates its own Errore, so nothing is shared between calls through this
        ' wrapper.
        Dim ERR As New Errore
        ERR.ManagedInternalError(NomePagina, Funzione, Errore, MsgErr, LabelValidate, False)
    End Sub
    '
    '*** GESTIONE ERRORE IMPREVISTO 
    '
    Public Function ErroreImprevisto(ByVal ErrorInt As ErrInt, Optional ByVal MsgPlus As String = "", Optional ByVal ImportEx As Exception = Nothing, Optional ByVal ShowStackTrace As Boolean = True, Optional ByVal ShowError As Boolean = False) As ErrInt
        Dim ERR As New Errore
        ' Hands the exception details to a new Errore and returns whatever ErrInt UnExpectedError
        ' produces.
        Return ERR.UnExpectedError(ErrorInt, MsgPlus, ImportEx, ShowStackTrace, ShowError)
    End Function
    '
    ' ATTENDE 
    '
    Public Sub Wait(ByVal Second As Single)
        ' Splits the wait into 10 sleeps of Second×100 ms, so the total is about Second seconds.
        ' For example, 1.5 gives 10 × 150 ms. DoEvents between the sleeps keeps pending window
        ' messages flowing.
        Dim I As Integer
        Dim TOT_LOOP As Integer = 10
        For I = 1 To TOT_LOOP
            System.Threading.Thread.Sleep(Second * 100) 'i passi del loop
            System.Windows.Forms.Application.DoEvents()  'Permette il background dell'applicativo
        Next I
    End Sub

End Module
