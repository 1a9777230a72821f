' Validates check letters with a weighted sum modulo 26: once for sixteen-character fiscal codes
' and once for codes of any length. It also sorts, empties and copies VB Collections, builds
' mailto links, escapes text for URLs, HTML and JavaScript, runs external commands and reads a
' POP3 mailbox. ControllaCFis and ControllaMyCod_GetCIN share the same two lookup tables and
' odd/even weighting, and ControllaMyCod calls ControllaMyCod_GetCIN on all but the last
' character. Both mail-form routines go through InvioEMail_Form_Componi after encoding only the
' body with HTML_MyEncode. InvioNetSend and RegistraDLLCOM run through ExecuteWinCmd, whose
' behaviour depends on IsWebProject and IsWebService, and ReadMailS flattens the array ReadMail
' returns.
Imports System.Security.Cryptography
Imports System.Web.HttpContext

Partial Module [Global]



    ''' <summary>
    ''' Uppercases the input, requires 16 characters after trimming on the right, sums weighted
    ''' values of the first 15 characters and compares the 16th with the letter chosen by the sum
    ''' modulo 26. Any other length gives False. Odd positions (1, 3, ...) use the Valori table.
    ''' Even positions use the plain value: a digit counts as itself and a letter as its alphabet
    ''' index from 0 (A=0, Z=25). Characters that are neither digits nor A-Z add nothing.
    ''' </summary>
    Public Function ControllaCFis(ByVal Fis As String) As Boolean
        'Entro una stringa contintente un Codice fiscale e 
        'torno TRUE o FALSE se è realmente un codice fiscale
        '(Ancora alcune imprecisioni dovute ai codici omocodici)
        Dim Tabelle As String(), Valori As String(), Cifre As String
        Dim Somma As Integer
        Dim Dispari, I, ControlCA, Check As Integer
        ' Holds -1 for a match and 0 otherwise; converting to the Boolean result turns -1 into
        ' True and 0 into False.
        Dim CheckPoint As Integer
        Dim Fiscale As String

        Fiscale = UCase(Fis)
        CheckPoint = 0
        ' Only trailing spaces are trimmed for the length test, so a leading space changes the
        ' count and the code is rejected; trailing spaces after position 16 are ignored.
        If Len(RTrim(Fiscale)) = 16 Then
            ' Both tables are 1-based with slot 0 unused: Tabelle(k) is the k-th letter, and
            ' Valori(k) is the odd-position weight of that letter and also of digit k-1.
            ReDim Tabelle(26)
            ReDim Valori(26)
            Tabelle(1) = "A" : Tabelle(2) = "B" : Tabelle(3) = "C"
            Tabelle(4) = "D" : Tabelle(5) = "E" : Tabelle(6) = "F"
            Tabelle(7) = "G" : Tabelle(8) = "H" : Tabelle(9) = "I"
            Tabelle(10) = "J" : Tabelle(11) = "K" : Tabelle(12) = "L"
            Tabelle(13) = "M" : Tabelle(14) = "N" : Tabelle(15) = "O"
            Tabelle(16) = "P" : Tabelle(17) = "Q" : Tabelle(18) = "R"
            Tabelle(19) = "S" : Tabelle(20) = "T" : Tabelle(21) = "U"
            Tabelle(22) = "V" : Tabelle(23) = "W" : Tabelle(24) = "X"
            Tabelle(25) = "Y" : Tabelle(26) = "Z"

            Valori(1) = "1" : Valori(2) = "0" : Valori(3) = "5"
            Valori(4) = "7" : Valori(5) = "9" : Valori(6) = "13"
            Valori(7) = "15" : Valori(8) = "17" : Valori(9) = "19"
            Valori(10) = "21" : Valori(11) = "2" : Valori(12) = "4"
            Valori(13) = "18" : Valori(14) = "20" : Valori(15) = "11"
            Valori(16) = "3" : Valori(17) = "6" : Valori(18) = "8"
            Valori(19) = "12" : Valori(20) = "14" : Valori(21) = "16"
            Valori(22) = "10" : Valori(23) = "22" : Valori(24) = "25"
            Valori(25) = "24" : Valori(26) = "23"

            ' Only the first 15 characters feed the sum; the 16th is the check letter.
            Cifre = Mid(Fiscale, 1, 15)
            ' Dispari starts at -1 (True), so position 1 counts as odd; the flag flips on each
            ' pass.
            Somma = 0 : Dispari = -1 : I = 1
            Do
                If Dispari Then
                    Dispari = 0
                    ' ASCII 48-57 are the digits 0-9. An odd-position digit d takes the weight
                    ' stored for letter d+1, so '0' weighs as 'A' (1) and '5' as 'F' (13).
                    If Asc(Mid(Cifre, I, 1)) > 47 And Asc(Mid(Cifre, I, 1)) < 58 Then
                        Somma = Somma + Val(Valori(Val(Mid(Cifre, I, 1)) + 1))
                    Else
                        For ControlCA = 1 To 26
                            If Mid(Cifre, I, 1) = Tabelle(ControlCA) Then
                                Somma = Somma + Val(Valori(ControlCA))
                                ' Setting the counter to 26 makes Next step it past the limit,
                                ' ending the scan after the first match.
                                ControlCA = 26
                            End If
                        Next
                    End If
                Else
                    Dispari = -1
                    If Asc(Mid(Cifre, I, 1)) > 47 And Asc(Mid(Cifre, I, 1)) < 58 Then
                        Somma = Somma + Val(Mid(Cifre, I, 1))
                    Else
                        For ControlCA = 1 To 26
                            If Mid(Cifre, I, 1) = Tabelle(ControlCA) Then
                                ' ControlCA - 1 turns the 1-based table index into A=0 ... Z=25
                                ' for even-position letters.
                                Somma = Somma + (ControlCA - 1)
                                ControlCA = 26
                            End If
                        Next
                    End If
                End If
                I = I + 1
            Loop Until I > 15
            ' Remainder of Somma divided by 26, from 0 to 25 for a non-negative sum; for example
            ' Somma 57 gives 57 - 2*26 = 5, so the expected letter is Tabelle(6) = 'F'.
            Check = Somma - Int(Somma / 26) * 26
            ' Check + 1 because the table is 1-based; a remainder of 0 gives 'A'.
            Cifre = Tabelle(Check + 1)
            If Mid(Fiscale, 16, 1) = Cifre Then
                CheckPoint = -1
            Else
                CheckPoint = 0
            End If
        End If
        ControllaCFis = CheckPoint

    End Function

    ''' <summary>
    ''' Treats the last character as the check letter for the rest of the string. Empty input gives
    ''' False. A single character is judged against the letter for an empty prefix, which is 'A'
    ''' since the sum is 0, so 'A' alone passes.
    ''' </summary>
    Public Function ControllaMyCod(ByVal Cod As String) As Boolean
        'Entro una stringa contenente un codice e 
        'torno TRUE o FALSE se l'ultimo carattere è il CIN corretto

        If Len(Cod) = 0 Then
            Return False
        End If
        ' Example: 'A1C' splits into 'A1' and 'C'; ControllaMyCod_GetCIN('A1') gives 'C', so the
        ' result is True.
        If ControllaMyCod_GetCIN(Mid(Cod, 1, Len(Cod) - 1)) = Right(Cod, 1) Then
            ControllaMyCod = True
        Else
            ControllaMyCod = False
        End If

    End Function


    ''' <summary>
    ''' Same weighting and modulo-26 step as ControllaCFis, but over every character of Cod instead
    ''' of a fixed 15, returning one letter A-Z. Example 'A1': 'A' at odd position 1 adds
    ''' Valori(1)=1 and '1' at even position 2 adds 1, so Somma=2, Check=2 and the result is
    ''' Tabelle(3)='C'. An empty Cod skips the loop and gives 'A'.
    ''' </summary>
    Public Function ControllaMyCod_GetCIN(ByVal Cod As String) As String
        'Controllo Discreto
        Dim Tabelle As String(), Valori As String(), Cifre As String
        Dim Somma As Integer
        Dim Dispari, I, ControlCA, Check As Integer
        Dim Fiscale As String

        Fiscale = UCase(Cod)
        Dim Output As String = " "
        ReDim Tabelle(26)
        ReDim Valori(26)
        Tabelle(1) = "A" : Tabelle(2) = "B" : Tabelle(3) = "C"
        Tabelle(4) = "D" : Tabelle(5) = "E" : Tabelle(6) = "F"
        Tabelle(7) = "G" : Tabelle(8) = "H" : Tabelle(9) = "I"
        Tabelle(10) = "J" : Tabelle(11) = "K" : Tabelle(12) = "L"
        Tabelle(13) = "M" : Tabelle(14) = "N" : Tabelle(15) = "O"
        Tabelle(16) = "P" : Tabelle(17) = "Q" : Tabelle(18) = "R"
        Tabelle(19) = "S" : Tabelle(20) = "T" : Tabelle(21) = "U"
        Tabelle(22) = "V" : Tabelle(23) = "W" : Tabelle(24) = "X"
        Tabelle(25) = "Y" : Tabelle(26) = "Z"

        Valori(1) = "1" : Valori(2) = "0" : Valori(3) = "5"
        Valori(4) = "7" : Valori(5) = "9" : Valori(6) = "13"
        Valori(7) = "15" : Valori(8) = "17" : Valori(9) = "19"
        Valori(10) = "21" : Valori(11) = "2" : Valori(12) = "4"
        Valori(13) = "18" : Valori(14) = "20" : Valori(15) = "11"
        Valori(16) = "3" : Valori(17) = "6" : Valori(18) = "8"
        Valori(19) = "12" : Valori(20) = "14" : Valori(21) = "16"
        Valori(22) = "10" : Valori(23) = "22" : Valori(24) = "25"
        Valori(25) = "24" : Valori(26) = "23"

        Cifre = Cod
        Somma = 0 : Dispari = -1
        For I = 1 To Len(Cod)
            If Dispari Then
                Dispari = 0
                If Asc(Mid(Cifre, I, 1)) > 47 And Asc(Mid(Cifre, I, 1)) < 58 Then
                    Somma = Somma + Val(Valori(Val(Mid(Cifre, I, 1)) + 1))
                Else
                    For ControlCA = 1 To 26
                        If Mid(Cifre, I, 1) = Tabelle(ControlCA) Then
                            Somma = Somma + Val(Valori(ControlCA))
                            ControlCA = 26
                        End If
                    Next
                End If
            Else
                Dispari = -1
                If Asc(Mid(Cifre, I, 1)) > 47 And Asc(Mid(Cifre, I, 1)) < 58 Then
                    Somma = Somma + Val(Mid(Cifre, I, 1))
                Else
                    For ControlCA = 1 To 26
                        If Mid(Cifre, I, 1) = Tabelle(ControlCA) Then
                            Somma = Somma + (ControlCA - 1)
                            ControlCA = 26
                        End If
                    Next
                End If
            End If
        Next
        Check = Somma - Int(Somma / 26) * 26
        Output = Tabelle(Check + 1)
        ControllaMyCod_GetCIN = Output

    End Function

    ''' <summary>
    ''' Replaces C with a new Collection whose items are the string forms of the old items, in
    ''' SortedList's default key order. Because C is ByRef, only the caller's variable is rebound;
    ''' other references to the old Collection still see it unsorted. Any failure leaves C
    ''' unchanged, since the assignment is the last step.
    ''' </summary>
    Public Sub Collection_SortXString(ByRef C As Collection)
        'Ordina la C usando il metodo dei Sortedlist

        Try
            Dim Lista As New SortedList
            Dim NC1 As Integer
            Dim XC As Collection

            For NC1 = 0 To C.Count - 1
                Try
                    ' A duplicate string makes Add throw, and the retry appends the zero-based
                    ' index to the key: a second 'B' at index 2 becomes key 'B2' and sorts after
                    ' 'B'. If that suffixed key also exists, as with items 'B2','B','B', the retry
                    ' throws as well and the outer handler abandons the sort.
                    Lista.Add(C(NC1 + 1).ToString, C(NC1 + 1).ToString)
                Catch ex As Exception
                    Lista.Add(C(NC1 + 1).ToString & NC1, C(NC1 + 1).ToString)
                End Try

            Next

            'Carico i campi della collection x crearmi la coda di ordinamento
            XC = New Collection
            XC.Clear()
            For NC1 = 0 To Lista.Count - 1
                Try
                    ' The item is the sorted key and the Collection key is the string value. A
                    ' duplicate value hits an existing Collection key, so the fallback adds the
                    ' value without a key and the item shows the original string, not the suffixed
                    ' sort key. Strings that differ only in case also collide here, since
                    ' Collection keys ignore case.
                    XC.Add(Lista.GetKey(NC1), Lista.GetByIndex(NC1))
                Catch ex As Exception
                    XC.Add(Lista.GetByIndex(NC1))
                End Try
            Next

            C = XC
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns the assembly loaded from the given path, or Nothing when loading fails for any
    ''' reason, so callers must test for Nothing.
    ''' </summary>
    Public Function LoadAssembly(ByVal AssemblyFileName As String) As System.Reflection.Assembly

        Try
            LoadAssembly = System.Reflection.Assembly.UnsafeLoadFrom(AssemblyFileName)
        Catch ex As Exception
            LoadAssembly = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Removes items from the last index down to 1, as Collection indexes are 1-based. The
    ''' Collection is a reference, so the caller's object is emptied even though it is passed ByVal.
    ''' Nothing is ignored.
    ''' </summary>
    Public Sub ClearCollection(ByVal C As Collection)
        'Svuota un collection preesistente
        If C Is Nothing Then
            Exit Sub
        End If
        Dim MaxC As Integer
        MaxC = C.Count
        For f As Integer = MaxC To 1 Step (-1)
            C.Remove(f)
        Next
    End Sub


    ''' <summary>
    ''' ToCollection is emptied first, so passing the same Collection for both leaves it empty.
    ''' Items are added without keys, so keys in FromCollection are not carried over. A Nothing
    ''' FromCollection fails in the loop after ToCollection has already been cleared.
    ''' </summary>
    Public Sub CopyCollection(ByVal FromCollection As Collection, ByVal ToCollection As Collection)
        'Copia il contenuto di From in To
        ClearCollection(ToCollection) 'Prima lo svuoto
        Dim KK As Object
        For Each KK In FromCollection
            ToCollection.Add(KK)
        Next
    End Sub

    Public Sub InvioEMail_Form_WithHyperLink(ByVal CT As System.Web.UI.WebControls.HyperLink, Optional ByVal Address As String = "", Optional ByVal Subject As String = "", Optional ByVal Body As String = "", Optional ByVal CC As String = "", Optional ByVal CCN As String = "")
        ' Only the body is percent-encoded; the address, subject, CC and BCC go into the URL as
        ' given.
        Dim MyUrll As String = InvioEMail_Form_Componi(Address, Subject, HTML_MyEncode(Body), CC, CCN)
        CT.NavigateUrl = MyUrll
    End Sub

    Public Sub InvioEMail_Form(Optional ByVal Address As String = "", Optional ByVal Subject As String = "", Optional ByVal Body As String = "", Optional ByVal CC As String = "", Optional ByVal CCN As String = "")
        Dim Stringa As String = InvioEMail_Form_Componi(Address, Subject, HTML_MyEncode(Body), CC, CCN)
        ' Process.Start with a mailto URL hands it to the shell, which opens the mail client
        ' registered on the machine running this code.
        Process.Start(Stringa)
    End Sub

    ''' <summary>
    ''' Starts from 'mailto:' plus the address and appends each non-empty field as name=value
    ''' followed by '&amp;', writing CCN as bcc. Example: subject 'Hi' and CC 'X' give 'mailto:' +
    ''' address + '?subject=Hi&amp;cc=X'.
    ''' </summary>
    Private Function InvioEMail_Form_Componi(Optional ByVal Address As String = "", Optional ByVal Subject As String = "", Optional ByVal Body As String = "", Optional ByVal CC As String = "", Optional ByVal CCN As String = "") As String
        Dim Link As String = "mailto:" & Address
        Dim Params As String = ""
        If Subject <> "" Then
            Params = Params & "subject=" & Subject & "&"
        End If
        If Body <> "" Then
            Params = Params & "body=" & Body & "&"
        End If
        If CC <> "" Then
            Params = Params & "cc=" & CC & "&"
        End If
        If CCN <> "" Then
            Params = Params & "bcc=" & CCN & "&"
        End If
        If Params <> "" Then
            Dim N As Integer = 1
            ' Drops the trailing '&' of the last field and prefixes '?'; with no fields the link
            ' is only 'mailto:' and the address.
            Params = "?" & Left(Params, Len(Params) - N)
        End If
        Return Link & Params
    End Function


    ''' <summary>
    ''' Spaces are replaced before the other steps, so each '%' they introduce is single and the
    ''' '%%' step leaves it alone. Only CRLF pairs become %0d%0a; a lone LF or CR is kept. Example:
    ''' 'a b&amp;c=d' becomes 'a%20b%26c%3Dd'.
    ''' </summary>
    Public Function HTML_MyEncode(ByVal Msg As String) As String
        '"Salta a capo" corrisponde a %0d
        '"Rientro riga"	corrisponde a %0a
        '"Terminatore di riga" corrisponde a %0d%0a
        '" " corrisponde a %20
        '"%" corrisponde a %25
        '"&" corrisponde a %26
        '"=" corrisponde a %3D

        Dim RetMsg As String = Msg
        RetMsg = RetMsg.Replace(" ", "%20")
        RetMsg = RetMsg.Replace(vbCrLf, "%0d%0a")
        ' Spaces, CRLF pairs, "%%", "&" and "=" are rewritten. A lone "%" passes through
        ' unchanged, so a body encoded once by the caller comes out the same when encoded again.
        RetMsg = RetMsg.Replace("%%", "%25")
        RetMsg = RetMsg.Replace("&", "%26")
        RetMsg = RetMsg.Replace("=", "%3D")
        Return RetMsg

    End Function

    ''' <summary>
    ''' Turns each CRLF pair into &lt;br&gt; for HTML output; a lone LF or CR stays, and no other
    ''' characters are changed.
    ''' </summary>
    Public Function HTML_MyEncode_CRLF(ByVal Msg As String) As String
        '<br> -- Serve a mandare a basso riga su un campo HTML

        Dim RetMsg As String = Msg
        RetMsg = RetMsg.Replace(vbCrLf, "<br>")
        Return RetMsg

    End Function

    Public Function HTML_MyEncode_ForJavaScript(ByVal Msg As String) As String
        '<br> -- Serve a mandare a basso riga su un campo HTML

        Dim RetMsg As String = Msg
        ' Only line breaks and single quotes are changed, so the result suits a single-quoted
        ' literal. Backslashes pass through, as callers put in escapes such as \n.
        RetMsg = RetMsg.Replace(vbCrLf, "\n")
        ' Runs after the CRLF replacement; in the reverse order a CRLF would leave a stray CR
        ' before the \n.
        RetMsg = RetMsg.Replace(vbLf, "\n")
        RetMsg = RetMsg.Replace("'", "\'") 'DEVI METTERE \ perchè ' è un caratteretto di inizio e fine stringa
        Return RetMsg

    End Function


    ''' <summary>
    ''' Builds a quoted net send argument from APPLICATION_NAME and the message, then runs it
    ''' through ExecuteWinCmd as modal and visible. An empty message sends nothing, and any error is
    ''' swallowed.
    ''' </summary>
    Public Sub InvioNetSend(ByVal Destinatario As String, ByVal Messaggio As String)
        'Invia un messaggio via Netsend ai vari destinatatari
        'Messaggio :        Messaggio da inviare
        'Destinatari :      Indicare il nome della macchina secondo UNC ad esempio \\PIPPO
        '                   Se viene impostate * viene inviato in BROADCAST

        '  net send * Prova
        '  net send \\PIPPO Prova

        Try
            If Messaggio = "" Then
                Exit Sub
            End If
            If Destinatario = "" Then
                Destinatario = "*"
            End If
            ' Double quotes in the text become single quotes so the message stays one quoted
            ' argument; spaces are stripped from the destination for the same reason.
            Dim MSGA As String = """" & Replace(APPLICATION_NAME & " - " & Messaggio, """", "'") & """"
            ExecuteWinCmd("net", "send " & Replace(Destinatario, " ", "") & " " & MSGA, True, True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Follows one of three paths. In a web project it runs the command and copies its output into
    ''' the current HTTP response. In a web service it only records the command in
    ''' GBL_WORKING_MONITOR. Otherwise it starts the command through the shell. Exceptions are
    ''' reported through Errore.ManagedInternalError with code 101 rather than thrown.
    ''' </summary>
    Public Sub ExecuteWinCmd(ByVal Command As String, Optional ByVal Argument As String = "", Optional ByVal Modale As Boolean = False, Optional ByVal Visibile As Boolean = True)
        Try
            If IsWebProject() Then
                'Attuo la gestione WEB PROJECT eseguendo un processo
                Dim WebProcess As New Process()
                WebProcess.StartInfo.RedirectStandardOutput = True
                ' UseShellExecute must be False for RedirectStandardOutput to work.
                WebProcess.StartInfo.UseShellExecute = False
                WebProcess.StartInfo.FileName = Command
                WebProcess.StartInfo.Arguments = Argument
                WebProcess.Start()
                Dim OBJ As System.Web.HttpResponse
                ' Current is HttpContext.Current through the Imports at the top.
                OBJ = Current.Response
                ' Output is read to the end before WaitForExit; waiting first could block once the
                ' child fills the pipe buffer.
                OBJ.Write(WebProcess.StandardOutput.ReadToEnd())
                WebProcess.WaitForExit()
            Else
                'su WEB SERVICE non importano le due columne relative ai processi ma solo i tipi...
                'Dovrei solo loggare l'errore su VAR_GLOBAL e restituirlo sui ritorni webservice
                If IsWebService() Then
                    ' The command is not executed on this path; it only appears as a line in this
                    ' accumulated log.
                    GBL_WORKING_MONITOR = GBL_WORKING_MONITOR + "EXECUTEWINCMD : " + Conv(Command, VariantType.String, "") + " " + Conv(Argument, VariantType.String, "") + vbNewLine
                Else
                    ' The empty-command check applies only to this desktop path.
                    If Conv(Command, VariantType.String, "") = "" Then
                        Exit Sub
                    End If
                    'Attuo l'esecuzione tramite classe processi
                    If Mid(Command, 1, 1) = "." Then
                        Command = IO.IOFileRel2Abs(Command, APPLICATION_PATH)
                    End If
                    Dim objProcess As New Process()
                    objProcess.StartInfo.UseShellExecute = True
                    objProcess.StartInfo.FileName = Command
                    objProcess.StartInfo.Arguments = Argument
                    ' The window is hidden only when Modale and Visibile are both False.
                    If Modale Or Visibile Then
                        objProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    Else
                        'Per non far comparire alcun tipo di AP.
                        'anomalia MS: Come risultato di questo ho le DLL (ad es. scrittura o lettura XLS per excel) che riescono a compariere sul task
                        objProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    End If
                    objProcess.Start()
                    ' Modal calls poll HasExited, pausing with Wait(0.2) between checks, and
                    ' return only after the process ends; non-modal calls return right after
                    ' Start.
                    If Modale Then
                        Do While True
                            Wait(0.2)
                            If (objProcess.HasExited) Then
                                Exit Do
                            End If
                        Loop
                    End If

                End If
            End If
        Catch ex As Exception
            Dim Errore As New Errore()
            Errore.ManagedInternalError("", "ExecuteWinCmd", 101, "Operazione fallita : " & Command, Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' /s makes regsvr32 run silently; the call is non-modal, so the sub returns before
    ''' registration finishes.
    ''' </summary>
    Public Sub RegistraDLLCOM(ByVal NomeOCX As String)
        'Registra un control ad uso GRID
        ExecuteWinCmd("REGSVR32", "/s " & NomeOCX, False, True)
    End Sub


    ''' <summary>
    ''' Concatenates ReadMail's result: slot 0, the session log, comes first, and each later slot
    ''' gets a dashed header with its number. DeleteMsg is passed as False, so messages stay on the
    ''' server. Errors are swallowed and the text built so far is returned.
    ''' </summary>
    Public Function ReadMailS(ByVal user As String, ByVal Pass As String, Optional ByVal hostPOP3 As String = "") As String
        Dim Risultato As String
        Risultato = ""
        Try
            Dim Messaggi() As String
            Dim NC1 As Integer
            Messaggi = ReadMail(user, Pass, hostPOP3, False)
            For NC1 = 0 To UBound(Messaggi)
                If NC1 > 0 Then
                    Risultato = Risultato & vbCrLf
                    Risultato = Risultato & "-------------------" & vbCrLf
                    Risultato = Risultato & "Messaggio " & NC1 & vbCrLf
                    Risultato = Risultato & "-------------------" & vbCrLf
                    Risultato = Risultato + Conv(Messaggi(NC1), VariantType.String, "") & vbCrLf
                Else
                    Risultato = Risultato + Conv(Messaggi(NC1), VariantType.String, "") & vbCrLf
                End If
            Next
        Catch ex As Exception


        End Try
        Return Risultato
    End Function

    ''' <summary>
    ''' Empty user, password or host are filled from the GetGBL settings when those are non-empty.
    ''' Returns an array whose slot 0 is a log of the session and whose slots 1..N hold the RETR
    ''' replies; on a failed login only slot 0 is set.
    ''' </summary>
    Public Function ReadMail(ByVal user As String, ByVal Pass As String, Optional ByVal hostPOP3 As String = "", Optional ByVal DeleteMsg As Boolean = False) As String()
        If user = "" And GetGBL(COMPANY_EMAIL_USERNAME, "COMPANY_EMAIL_USERNAME") <> "" Then
            user = GetGBL(COMPANY_EMAIL_USERNAME, "COMPANY_EMAIL_USERNAME")
        End If
        If Pass = "" And GetGBL(COMPANY_EMAIL_PASSWORD, "COMPANY_EMAIL_PASSWORD") <> "" Then
            Pass = GetGBL(COMPANY_EMAIL_PASSWORD, "COMPANY_EMAIL_PASSWORD")
        End If
        If hostPOP3 = "" And GetGBL(COMPANY_POP3, "COMPANY_POP3") <> "" Then
            hostPOP3 = GetGBL(COMPANY_POP3, "COMPANY_POP3")
        End If
        Dim Ritorno As String = ""
        Dim Messaggiorit(0) As String

        Dim client As New System.Net.Sockets.TcpClient
        Try
            Dim NS As System.IO.Stream = Nothing
            Dim Risposta As String
            Dim c As String()
            Dim Numero As String
            Dim i As Integer
            Dim Porta As Integer = GetCOMPANY_POP3PORT()
            If Porta = 0 Then Porta = 110

            Try
                ' POP3 on the port of the settings, 110 when none is set. A connection failure is
                ' logged and the method carries on.
                client.Connect(hostPOP3, Porta)
            Catch ex As Exception
                Ritorno = Ritorno & "Errore nella connessione all'host: " & hostPOP3 & " (porta " & Porta & ")" & vbCrLf & "L'errore riportato è: " & ex.Message & vbCrLf & "Controlla e riprova" & vbCrLf
            End Try

            Try
                NS = client.GetStream() ' il metodo GetStream permette di inviare e ricevere i dati
                ' 995 is POP3 over TLS: the session, user and password included, runs inside it.
                If Porta = 995 Then
                    NS = New System.Net.Security.SslStream(NS)
                    CType(NS, System.Net.Security.SslStream).AuthenticateAsClient(hostPOP3)
                End If
                ' Reads the greeting a POP3 server sends on connect, before any command goes out.
                Risposta = ReadMail_GetResponse(client, NS)
            Catch ex As Exception
                Ritorno = Ritorno & "Si è verificato un errore!" & vbCrLf
            End Try


            Risposta = ReadMail_SendCommand(client, NS, "user " & user & vbCrLf)
            Risposta = ReadMail_SendCommand(client, NS, "pass " & Pass & vbCrLf)
            ' Only the PASS reply is checked; an -ERR there ends the session with QUIT and returns
            ' the log alone in slot 0.
            If Left(Risposta, 4) = "-ERR" Then
                Ritorno = Ritorno & "Errore  nel collegamento dell'utente; controlla i dati e riprova" & vbCrLf
                Ritorno = Ritorno & Risposta & vbCrLf
                Risposta = ReadMail_SendCommand(client, NS, "QUIT" & vbCrLf)
                client.Close()
                Messaggiorit(0) = Conv(Ritorno, VariantType.String, "")
                Return Messaggiorit
            Else
                Ritorno = Ritorno & "Utente correttamente collegato" & vbCrLf & vbCrLf
            End If

            Risposta = ReadMail_SendCommand(client, NS, "stat" & vbCrLf)
            ' A STAT reply such as '+OK 2 320' splits into c(1)='2' messages and c(2)='320'
            ' octets; the CRLF left on the last field is removed.
            c = Split(Risposta, " ")
            Numero = c(1)
            If CInt(Numero) > 0 Then
                Ritorno = Ritorno & "Ci sono " & Numero & " messaggi per un totale di " & Replace(c(2), vbCrLf, "") & "bytes" & vbCrLf
                ' Preserve keeps slot 0, so with 2 messages the array grows to indexes 0 to 2.
                ' With 0 messages it stays a single slot and the loops below do not run.
                ReDim Preserve Messaggiorit(CInt(Numero))
            End If

            'scrivo le informazioni sui messaggi con comando LIST
            For i = 1 To CInt(Numero)
                Risposta = ReadMail_SendCommand(client, NS, "list " & i & vbCrLf)
                ' A LIST reply such as '+OK 1 120' carries the message size in c(2).
                c = Split(Risposta, " ")
                Risposta = "Il messaggio Numero: " & i & " occupa " & Replace(c(2), vbCrLf, "") & " bytes"
                Ritorno = Ritorno & Risposta & vbCrLf
            Next
            'scarico i messaggi con comando RETR
            For i = 1 To CInt(Numero)
                Risposta = ReadMail_SendCommand(client, NS, "retr " & i & vbCrLf)
                Risposta = ReadMail_SendCommand(client, NS, "retr " & i & vbCrLf)
                Messaggiorit(i) = Conv(Risposta, VariantType.String, "")
            Next
            ' DELE only marks messages; a POP3 server removes them when the session ends with
            ' QUIT.
            If DeleteMsg Then
                For i = 1 To CInt(Numero)
                    Risposta = ReadMail_SendCommand(client, NS, "DELE " & i & vbCrLf)
                    Risposta = ReadMail_SendCommand(client, NS, "DELE " & i & vbCrLf)
                    Risposta = "Il messaggio Numero: " & i & " e' stato cancellato"
                    Ritorno = Ritorno & Risposta & vbCrLf
                Next
            End If

            Risposta = ReadMail_SendCommand(client, NS, "QUIT" & vbCrLf)
            client.Close()

        Catch ex As Exception
            Ritorno = Ritorno & "Si è verificato un errore!" & vbCrLf & ex.Message & vbCrLf
        Finally
            ' Runs on every path, including the failed-login return, so the connection is closed
            ' even after an exception.
            client.Close()
        End Try
        ' Slot 0 is filled last, after all messages are stored, so the log includes every step
        ' above.
        Messaggiorit(0) = Conv(Ritorno, VariantType.String, "")
        Return Messaggiorit
    End Function


End Module
