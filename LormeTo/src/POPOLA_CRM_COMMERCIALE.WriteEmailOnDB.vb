' Cleans lists of email addresses held in text files and loads the missing companies into the
' CRM_COMMERCIALE table. One path matches each address inside the lines of a ';'-separated file,
' writes a fixed 26-field record for each hit and keeps a separate list of misses. Another path
' scans every file of a folder and reports keys that repeat. The database path can first rewrite
' its input file in place, merging addresses by domain, and then read that same file back. For
' each eligible domain it looks up company data, checks the table and inserts what is not there,
' logging every line's outcome.
Imports ClsB_Base
Imports ClsB_Base.IO
Imports ClsB_Base.[Global]

Partial Public Module POPOLA_CRM_COMMERCIALE


    ''' <summary>
    ''' Matches each line of MyFile against the lines of MyFileCSV, all held in memory, so the cost
    ''' grows with the product of both line counts. Each input line uses only the first CSV line
    ''' that contains it. Hits are collected in objArry2 and written to File2Gen once at the end,
    ''' while misses are appended to File2Gen_NonTrovati as they are found.
    ''' </summary>
    Public Sub POPOLA_CRM_CREACSV_DAMATCHFILE(MyFile As String, MyFileCSV As String, File2Gen As String, File2Gen_NonTrovati As String)
        Dim objArry As New System.Collections.ArrayList
        Dim objArry2 As New System.Collections.ArrayList
        ' NRec counts input lines from 1, unmatched ones included, and feeds the placeholder key
        ' built further down.
        Dim NRec As Integer

        objArry.Clear()
        objArry2.Clear()

        Dim MyRiga As String = ""
        Dim MyStrToFind As String
        Dim wAzCSV As String
        Dim wCell As String
        Dim wFax As String
        Dim wCom As String
        Dim wProv As String
        Dim wCFPIVA As String
        Dim wContatto As String
        Dim wEmail As String = ""
        Dim wDominio As String
        Dim wEmailAltre As String
        Dim wCellDominio As String
        Dim wCellKey As String
        Dim iPos As Integer

        Dim wRecNew As String

        Dim MyRighe() As String = IOReadTextFile(MyFileCSV, False)
        For Each MyRiga In MyRighe
            objArry.Add(MyRiga)
        Next

        NRec = 0
        MyRighe = IOReadTextFile(MyFile, False)
        For Each MyRiga In MyRighe
            NRec += 1
            Dim TROVATO As Boolean = False
            Dim wStr As String
            For Each wStr In objArry
                ' Case-insensitive substring test, where '> 1' ignores a match that starts at the
                ' first character of the CSV line. An empty input line never counts as found.
                If InStr(UCase(wStr), UCase(MyRiga)) > 1 Then
                    MyStrToFind = MyRiga
                    '
                    wAzCSV = Conv(CampoMemoRigaColonna(wStr, 1, 1, ";"), VariantType.String, "")
                    ' Values come from the matched CSV line through CampoMemoRigaColonna with ';'
                    ' as separator. Index 3 goes to wCom and index 4 to wFax, so the reads are not
                    ' in index order.
                    wCell = Conv(CampoMemoRigaColonna(wStr, 1, 2, ";"), VariantType.String, "")
                    wFax = Conv(CampoMemoRigaColonna(wStr, 1, 4, ";"), VariantType.String, "")
                    wCom = Conv(CampoMemoRigaColonna(wStr, 1, 3, ";"), VariantType.String, "")
                    wProv = Conv(CampoMemoRigaColonna(wStr, 1, 5, ";"), VariantType.String, "")
                    wCFPIVA = Conv(CampoMemoRigaColonna(wStr, 1, 6, ";"), VariantType.String, "")
                    wDominio = ""
                    ' Fields 8 and 15 are joined by one space, so when both are empty the value is
                    ' a single space rather than empty.
                    wContatto = Conv(CampoMemoRigaColonna(wStr, 1, 8, ";"), VariantType.String, "") + " " + Conv(CampoMemoRigaColonna(wStr, 1, 15, ";"), VariantType.String, "")

                    wEmail = ""

                    iPos = InStr(MyStrToFind, "@")
                    If iPos > 0 Then
                        wEmail = Conv(Mid(MyStrToFind, iPos), VariantType.String, "")
                    End If
                    Select Case UCase(wEmail)
                        Case "@LIBERO.IT"
                            wEmail = ""
                            Exit Select
                        Case "@GMAIL.COM"
                            wEmail = ""
                            Exit Select
                        Case "@TIN.IT"
                            wEmail = ""
                            Exit Select
                        Case "@INWIND.IT"
                            wEmail = ""
                            Exit Select
                        Case "@YAHOO.IT"
                            wEmail = ""
                            Exit Select
                        Case "@YAHOO.COM"
                            wEmail = ""
                            Exit Select
                        Case "@TISCALI.IT"
                            wEmail = ""
                            Exit Select
                        Case "@TISCALINET.IT"
                            wEmail = ""
                            Exit Select
                        Case "@VIRGILIO.IT"
                            wEmail = ""
                            Exit Select
                        Case "@EMAIL.IT"
                            wEmail = ""
                            Exit Select
                        Case "@OUTLOOK.IT"
                            wEmail = ""
                            Exit Select
                        Case "@LIVE.IT"
                            wEmail = ""
                            Exit Select
                        Case "@HOTMAIL.IT"
                            wEmail = ""
                            Exit Select
                        Case "@HOTMAIL.COM"
                            wEmail = ""
                            Exit Select
                        Case "@ALICE.IT"
                            wEmail = ""
                            Exit Select
                        Case "@ALICEPOSTA.IT"
                            wEmail = ""
                            Exit Select
                        Case "@POSTE.IT"
                            wEmail = ""
                            Exit Select
                        Case "@FASTWEBNET.IT"
                            wEmail = ""
                            Exit Select
                        Case "@IOL.IT"
                            wEmail = ""
                            Exit Select
                        Case "@YMAIL.COM"
                            wEmail = ""
                            Exit Select
                        Case "@INTERFREE.IT"
                            wEmail = ""
                            Exit Select
                        Case "@INFINITO.IT"
                            wEmail = ""
                            Exit Select
                        Case "@VODAFONE.IT"
                            wEmail = ""
                            Exit Select
                        Case "@TELETU.IT"
                            wEmail = ""
                            Exit Select
                        Case "@MSN.COM"
                            wEmail = ""
                            Exit Select
                        Case Else
                            wEmail = "www." & Mid(wEmail, 2)
                            wDominio = wEmail
                            Exit Select
                    End Select

                    wEmailAltre = Conv(CampoMemoRigaColonna(wStr, 1, 7, ";"), VariantType.String, "")
                    wEmailAltre = wEmailAltre.Replace(MyStrToFind, "")
                    wEmailAltre = wEmailAltre.Replace(" ", "")
                    If wEmailAltre <> "" Then MyStrToFind = MyStrToFind & "," & wEmailAltre

                    wCellDominio = ""
                    If wEmail <> "" Then
                        wEmail = wEmail.Replace("www.", "")
                        wCellDominio = GetDatiAnagFromDomain(wEmail, False).Cell
                    End If
                    If wCellDominio = "" Then
                        wCellDominio = "?*" & Mid(wAzCSV, 1, 6) & NRec & "_" & wProv
                    End If
                    ' wCellKey always keeps a value, real or placeholder, while the Cell column is
                    ' blanked for placeholders, which are recognised by their leading '?'.
                    wCellKey = wCellDominio
                    If Mid(wCellDominio, 1, 1) = "?" Then wCellDominio = ""

                    'QUI SCRIVO RIGA CSV
                    wRecNew = ""
                    ' Fixed layout of 26 fields, each closed by ';'. It holds wAzCSV in field 2,
                    ' wCell 4, wFax 6, wCom 7, wProv 8, wCFPIVA 10, addresses 12, domain 13, Cell
                    ' 17, key 18 and contact 26, and leaves the rest empty. Adding or removing a
                    ' field shifts every column after it for whatever reads File2Gen.
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & wAzCSV & ";"
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & wCell & ";"
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & wFax & ";"
                    wRecNew = wRecNew & wCom & ";"
                    wRecNew = wRecNew & wProv & ";"
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & wCFPIVA & ";"
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & MyStrToFind & ";"
                    wRecNew = wRecNew & wDominio & ";"
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & wCellDominio & ";"
                    wRecNew = wRecNew & wCellKey & ";"
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & ";"
                    wRecNew = wRecNew & wContatto & ";"

                    objArry2.Add(wRecNew)

                    TROVATO = True
                    ' Stops at the first CSV line that matches, so later matching lines are
                    ' ignored for this address.
                    Exit For
                End If
            Next
            If TROVATO = False Then
                ' Misses are written one call per line during the scan, before File2Gen is
                ' produced.
                IOWriteTextFile_Append(File2Gen_NonTrovati, MyRiga)
            End If
        Next

        IOWriteTextFile(File2Gen, objArry2, False, False)

    End Sub

    ''' <summary>
    ''' Reports keys that occur more than once across the files IOGetFileListC returns for MyDir,
    ''' repeats within one file included. The first file that shows a key owns it in objFileEMAIL.
    ''' Each later occurrence adds 'key -&gt; first file' under the header of the file being read,
    ''' and the report goes to LISTA_EMAIL_DOPPIE.TXT in the same folder.
    ''' </summary>
    Public Sub ELAZI_GetEmailDoppie_SuPiuFileTXT(MyDir As String)

        Dim File2Gen = MyDir & "\LISTA_EMAIL_DOPPIE.TXT"

        Dim objArryFile As New System.Collections.ArrayList
        objArryFile.Clear()

        Dim objFileEMAIL As New Collection
        objFileEMAIL.Clear()

        Dim wNomeFile As String = ""
        Dim KeyEmail As String
        Dim Email As String
        Dim wDominio As String
        Dim wRiga As String

        Dim RR = IOGetFileListC(MyDir, "")
        For Each wNomeFile In RR

            Try


                ' Each file opens a block with a dashed line and its path, so a duplicate is
                ' listed under the file where it reappears.
                objArryFile.Add("-----------------------------------------------------")
                objArryFile.Add(wNomeFile)

                KeyEmail = ""
                Email = ""
                wRiga = ""

                Dim RigheXX = IOReadTextFile(wNomeFile, False)
                For Each wRiga In RigheXX
                    ' The key is the text before the first ';', or the whole line when there is
                    ' none; the domain keeps its '@'.
                    KeyEmail = wRiga
                    Dim iPos As Integer = InStr(KeyEmail, ";")
                    If iPos > 0 Then
                        KeyEmail = Mid(KeyEmail, 1, iPos - 1)
                    End If
                    wDominio = ""
                    iPos = InStr(KeyEmail, "@")
                    If iPos > 0 Then
                        wDominio = Conv(Mid(KeyEmail, iPos), VariantType.String, "")
                    End If
                    '
                    Dim AccorpamentoPerDominio As Boolean = False

                    ' The key is the full address when ControllaEmail_IsPEC flags it or
                    ' IsPrivateDomain returns False. Otherwise the key is the domain alone, so all
                    ' addresses of such a domain collapse into one key. Lines with an empty key
                    ' are skipped.
                    If ControllaEmail_IsPEC(KeyEmail) = True Then
                        AccorpamentoPerDominio = True
                    End If
                    If IsPrivateDomain(wDominio) = False Then
                        AccorpamentoPerDominio = True
                    End If

                    Email = ""

                    If AccorpamentoPerDominio = True Then
                        If KeyEmail <> "" Then
                            Email = KeyEmail
                        End If
                    Else
                        If KeyEmail <> "" Then
                            Email = wDominio '@ prima
                        End If
                    End If

                    ' An error on one line is ignored and the scan moves on. A file that cannot
                    ' be read is noted in the report by the outer Try.
                    Try
                        If Email <> "" Then


                            If objFileEMAIL.Contains(Email) Then
                                ' objFileEMAIL(Email) returns the file stored at first sight, not
                                ' the current one.
                                objArryFile.Add(Email + " -> " + objFileEMAIL(Email))
                            Else
                                ' The file path is stored as the value, with the address or domain
                                ' as the key.
                                objFileEMAIL.Add(wNomeFile, Email)
                            End If

                        End If
                    Catch ex As Exception
                    End Try
                Next

            Catch ex As Exception
                objArryFile.Add("ERRORE LETTURA: " & ex.Message)
            End Try
        Next


        IOWriteTextFile(File2Gen, objArryFile, False, False)

    End Sub

    ''' <summary>
    ''' Rewrites MyFile in place after saving a copy at MyFile.ORIGINALE, and reads from that copy.
    ''' Only the part of each line before ';' survives. Addresses whose grouping flag is False are
    ''' merged into one ';'-joined line per domain, and the others are set aside one per line.
    ''' </summary>
    Public Sub ELAZI_WriteEmailOnDB_FromDomain_AccorpaPerDomain(MyFile As String)

        Dim NomeFileORIG = MyFile
        MyFile = MyFile & ".ORIGINALE"

        ' The copy is the one read, because the original path is overwritten at the end.
        IOFileCopy(NomeFileORIG, MyFile, True)

        Dim objEmail As New Collection
        objEmail.Clear()
        Dim objArryFile As New System.Collections.ArrayList
        objArryFile.Clear()
        Dim objArryFile_nopec As New System.Collections.ArrayList
        objArryFile_nopec.Clear()

        Dim MyRighe() As String = Nothing

        Try
            Dim KeyEmail As String = ""
            Dim wDominio As String = ""

            '
            Dim wRiga As String = ""
            Dim RigheXX() As String = IOReadTextFile(MyFile, False)
            For Each wRiga In RigheXX
                KeyEmail = wRiga
                Dim iPos As Integer = InStr(KeyEmail, ";")
                If iPos > 0 Then
                    KeyEmail = Mid(KeyEmail, 1, iPos - 1)
                End If
                'check if mail is PEC or PRIVATE (non possiamo avere 2 cell uguali a meno di aziende che hanno lo stesso dominio)
                wDominio = ""
                iPos = InStr(KeyEmail, "@")
                If iPos > 0 Then
                    wDominio = Conv(Mid(KeyEmail, iPos), VariantType.String, "")
                End If
                '
                Dim AccorpamentoPerDominio As Boolean = False

                ' Same rule as in the duplicate scan: PEC addresses and those whose domain
                ' IsPrivateDomain rejects stay one per line.
                If ControllaEmail_IsPEC(KeyEmail) = True Then
                    AccorpamentoPerDominio = True
                End If
                If IsPrivateDomain(wDominio) = False Then
                    AccorpamentoPerDominio = True
                End If
                '
                If AccorpamentoPerDominio = True Then
                    'metto pec almeno su file nopec simulo log
                    If KeyEmail <> "" Then objArryFile_nopec.Add(KeyEmail)
                Else
                    Try

                        If KeyEmail <> "" Then
                            If objEmail.Contains(wDominio) Then
                                KeyEmail = objEmail(wDominio) + ";" + KeyEmail
                                objEmail.Remove(wDominio)
                            End If
                            ' Any error here is swallowed, so a line that fails to be added is
                            ' missing from the output.
                            objEmail.Add(KeyEmail, wDominio)
                        End If

                    Catch ex As Exception
                    End Try
                End If
            Next

            ' Iterating a Collection yields the stored values, which are the merged lines, not the
            ' domain keys.
            For Each KeyEmail In objEmail
                objArryFile.Add(KeyEmail)
            Next

            ' The merged lines are written first, and the second call to the same path, with its
            ' third argument True, carries the set-aside addresses.
            IOWriteTextFile(NomeFileORIG, objArryFile, False, False)
            IOWriteTextFile(NomeFileORIG, objArryFile_nopec, True, False)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reads MyFile line by line and looks up the domain of each eligible line. It checks
    ''' CRM_COMMERCIALE for the returned Cell value and inserts a record when none is found. Every
    ''' non-empty line is copied to File2Gen with its outcome appended. With bAccorpaDomain the file
    ''' is first merged in place, so a line may hold several ';'-joined addresses of one domain.
    ''' </summary>
    Public Sub ELAZI_WriteEmailOnDB_FromDomain(MyFile As String, File2Gen As String, Optional bAccorpaDomain As Boolean = False)

        If bAccorpaDomain = True Then
            'CHIAMO ROUT CHE AGGIUNGE MARCATORI SU EMAIL PER PRIVATO
            ELAZI_WriteEmailOnDB_FromDomain_AccorpaPerDomain(MyFile)
        End If

        Dim cn As Object
        ' The connection opens before the Try, and the Finally closes it whether the loop ends or
        ' throws. If the merge step above throws, no connection has been opened yet.
        cn = DBFunct.ApriConnection(ELAZI_CS)

        Dim objArryFile As New System.Collections.ArrayList
        objArryFile.Clear()

        Dim MyRighe() As String = Nothing

        Try
            Dim wDominio As String = ""
            Dim TXT As String = ""
            Dim wRiga As String = ""

            Dim RigheXX() As String = IOReadTextFile(MyFile, False)
            For Each wRiga In RigheXX
                TXT = wRiga
                'check if mail is PEC or PRIVATE (non possiamo avere 2 cell uguali a meno di aziende che hanno lo stesso dominio)
                wDominio = ""
                Dim iPos As Integer = InStr(TXT, "@")
                If iPos > 0 Then
                    wDominio = Conv(Mid(TXT, iPos), VariantType.String, "")

                    Dim iPosXX As Integer = InStr(wDominio, ";")
                    If iPosXX > 0 Then
                        wDominio = Mid(wDominio, 1, iPosXX - 1)
                    End If
                End If
                '
                Dim AccorpamentoPerDominio As Boolean = False
                ' The PEC test gets the whole line, not only its first address. Lines whose flag
                ' is True reach the output unchanged.
                If ControllaEmail_IsPEC(TXT) = True Then
                    AccorpamentoPerDominio = True
                End If
                If IsPrivateDomain(wDominio) = False Then
                    AccorpamentoPerDominio = True
                End If
                '
                If AccorpamentoPerDominio = True Then
                Else
                    Try
                        ' The domain is passed with its '@'. An empty Cell skips the database and
                        ' leaves the line unchanged.
                        Dim DatAz As Global_DatiAnag = GetDatiAnagFromDomain(wDominio, False)
                        Dim MyCell = DatAz.Cell
                        If MyCell <> "" Then
                            Dim bLOAD As Boolean = True
                            Dim objReader As New DBReader(Nothing, Nothing, "", False, Nothing, True)
                            Try
                                ' The Cell value from the domain lookup is compared with the
                                ' PartitaIVA column, and any returned row marks the line as
                                ' present and prevents the insert. The reader is closed in Finally
                                ' even if Read throws.
                                objReader.Open("", cn, "SELECT * FROM CRM_COMMERCIALE where PartitaIVA Like " & DBFunct.ConvertSQL(MyCell, "System.String", True), False, Nothing)
                                If objReader.Read = True Then
                                    TXT = TXT & " ---> " & "MATCHED "
                                    bLOAD = False
                                End If
                            Finally
                                objReader.Close()
                            End Try
                            objReader = Nothing
                            '
                            If bLOAD = True Then
                                'nel caso faccio ricerca per Partita iva
                                If Conv(DatAz.RagSoc, VariantType.String, "") = "" And Conv(DatAz.Cell, VariantType.String, "") <> "" Then

                                    'riempio azienda con ricerca per PIVA 
                                    GetDatiAnagFromPIVA(DatAz.Cell, DatAz)
                                    If DatAz.RagSoc = "" Then

                                        ' This builds a fallback name from the domain. Replace
                                        ' strips every '.IT', '.COM' and '.EU', not just the
                                        ' ending, so '@rossi.com.it' becomes 'ROSSI'.
                                        DatAz.RagSoc = UCase(wDominio)
                                        DatAz.RagSoc = DatAz.RagSoc.Replace("@", "")
                                        DatAz.RagSoc = DatAz.RagSoc.Replace(".IT", "")
                                        DatAz.RagSoc = DatAz.RagSoc.Replace(".COM", "")
                                        DatAz.RagSoc = DatAz.RagSoc.Replace(".EU", "")
                                    End If
                                End If

                                Dim GZ_ValoreCommessa = ""
                                Dim GZ_DatRicontatto = ""
                                Dim GZ_UserAssegn = ""

                                ' Cell is passed twice, and the line text is passed as a note. The
                                ' record is tagged 'GZ' and dated today with no time part. If this
                                ' throws, the Catch below swallows it and the line is logged
                                ' without its Cell suffix.
                                ELAZI_InsertRec(DatAz.RagSoc, DatAz.Indi, DatAz.Zip, DatAz.Com, DatAz.Prov, "", DatAz.Telefono, DatAz.Fax, MyCell, MyCell, TXT, "", "", DatAz.Web, "", GZ_ValoreCommessa, GZ_DatRicontatto, GZ_UserAssegn, "", "GZ", Now.Date, DatAz.EMail, "", False)
                            End If
                            '
                            TXT = TXT & " ---> " + Conv(MyCell, VariantType.String, "")
                        End If
                    Catch ex As Exception

                    End Try

                End If
                ' Only empty input lines are left out of File2Gen.
                If TXT <> "" Then objArryFile.Add(TXT)
            Next

            IOWriteTextFile(File2Gen, objArryFile, False, False)
        Catch ex As Exception
            Throw
        Finally
            DBFunct.ChiudiConnection(cn)
        End Try

    End Sub


    ''' <summary>
    ''' Groups a text line, a date, two strings, a 13-slot counter array, seven name/count pairs and
    ''' one extra count.
    ''' </summary>
    Private Structure AAA_PrmStat

        Public Riga As String
        Public DataUltColl As DateTime
        Public NomeAz As String
        Public InfoDB As String

        ''' <summary>
        ''' A new structure holds Nothing here, so SetDefault must run before NColl is indexed.
        ''' </summary>
        Public NColl() As Integer

        Public U1_Nome As String
        Public U1_NAcc As Integer

        Public U2_Nome As String
        Public U2_NAcc As Integer

        Public U3_Nome As String
        Public U3_NAcc As Integer

        Public U4_Nome As String
        Public U4_NAcc As Integer

        Public U5_Nome As String
        Public U5_NAcc As Integer

        Public U6_Nome As String
        Public U6_NAcc As Integer

        Public U7_Nome As String
        Public U7_NAcc As Integer

        Public UAltri_NAcc As Integer

        Public Sub SetDefault()
            Riga = ""
            ' DataUltColl starts at the fixed literal shown, not at the default DateTime value.
            DataUltColl = #1/1/2000#
            NomeAz = ""
            InfoDB = ""
            ' ReDim NColl(12) creates 13 elements, indexes 0 to 12, and the loop sets each one to
            ' zero.
            ReDim NColl(12)
            For I = 0 To 12
                NColl(I) = 0
            Next


            U1_Nome = ""
            U1_NAcc = 0

            U2_Nome = ""
            U2_NAcc = 0

            U3_Nome = ""
            U3_NAcc = 0

            U4_Nome = ""
            U4_NAcc = 0

            U5_Nome = ""
            U5_NAcc = 0

            U6_Nome = ""
            U6_NAcc = 0

            U7_Nome = ""
            U7_NAcc = 0

            UAltri_NAcc = 0
        End Sub
    End Structure
End Module
