' Builds sorted text lists of addresses from text files, and cross-matches numbers between two
' files. The GetEmailFromTXT routines scan each line for an '@' and take the word found there. The
' Registry routine collects one semicolon column from every file in two folders. Each routine
' removes duplicates through a keyed VB Collection, whose keys compare without regard to case, so
' the first spelling seen is the one kept. Every routine hands its final list to IOWriteTextFile.
Imports ClsB_Base.Global
Imports ClsB_Base.IO

Public Module POPOLA_TXTEMAIL

    Sub POPOLA_TXTEMAIL_GetEmailFromTXT(ByVal NomeFile As String, ByVal File2Gen As String)
        Dim C As New Collection
        ClearCollection(C)
        Dim NomeAzienda As String = ""
        Dim Campo1 As String = ""
        Dim Riga As String = ""
        Dim RigaSplit() As String = IOReadTextFile(NomeFile, False)
        For Each Riga In RigaSplit
            ' InStr returns only the first '@', so a line holding two addresses contributes a
            ' single word.
            Dim pos As Integer = InStr(Riga, "@")
            If pos > 0 Then
                Campo1 = GetWord(Riga, pos)
                If (True = True) Then
                    ' The address is both item and key; the Contains check keeps Add from throwing
                    ' on a repeated key.
                    If Not C.Contains(Campo1) Then C.Add(Campo1, Campo1) 'key xObject
                End If
            End If
        Next
        ' Sorting happens before filtering, so the ArrayList below receives entries in whatever
        ' order Collection_SortXString leaves in C.
        Collection_SortXString(C)

        Dim sortedColl As New ArrayList
        sortedColl.Clear()
        For Each sK As String In C
            Dim localFiltro As Boolean = True
            If InStr(sK, "@") = 0 Then localFiltro = False
            If InStr(sK, " ") > 0 Then localFiltro = False
            If localFiltro Then
                sortedColl.Add(sK)
            End If
        Next
        ClsB_Base.IO.IOWriteTextFile(File2Gen, sortedColl, False, False)
    End Sub

    Sub POPOLA_TXTEMAIL_GetEmailFromTXT_ListInvalid(ByVal NomeFile As String, ByVal File2Gen As String)
        Dim C As New Collection
        ClearCollection(C)

        Dim NomeAzienda As String = ""
        Dim Campo1 As String = ""
        Dim Riga As String = ""
        Dim RigaSplit() As String = IOReadTextFile(NomeFile, False)
        For Each Riga In RigaSplit
            Dim pos As Integer = InStr(Riga, "@")
            If pos > 0 Then
                Campo1 = GetWord(Riga, pos)
                If (True = True) Then
                    If Not C.Contains(Campo1) Then
                        System.Diagnostics.Debug.Print(Campo1)
                        ' A word is listed only when its ControllaEmail_Exist result, converted to
                        ' text, is neither empty nor 'OK'.
                        Dim cc As String = Conv(ControllaEmail_Exist(Campo1, True), VariantType.String, "")
                        If cc = "" OrElse cc = "OK" Then
                        Else
                            ' The item is the address brought to width 80 by ConvSSFixedLength
                            ' followed by the check result, so results line up in a column. The
                            ' key stays the bare address, so Contains still removes duplicates by
                            ' address. This list is written in first-seen order, with no sort or
                            ' filter.
                            C.Add(ConvSSFixedLength(Campo1, 80, False) + cc, Campo1) 'key xObject
                        End If
                    End If
                End If
            End If
        Next

        Dim sortedColl As New ArrayList
        sortedColl.Clear()
        For Each sK As String In C
            Dim localFiltro As Boolean = True
            If (localFiltro) Then
                sortedColl.Add(sK)
            End If
        Next
        ClsB_Base.IO.IOWriteTextFile(File2Gen, sortedColl, False, False)
    End Sub

    Sub POPOLA_TXTEMAIL_Registry_GetEmail(ByVal NomeCart As String, ByVal NomeCart2 As String, ByVal File2Gen As String)
        Dim C As New Collection
        ClearCollection(C)
        Dim xFileList() As String = Nothing
        Dim NomeAzienda As String = ""
        Dim Campo1 As String = ""
        Try
            ' Files in NomeCart supply column 8 and files in NomeCart2 supply column 1, both into
            ' the same Collection, so an address found in both folders is kept once.
            xFileList = IOGetFileList(NomeCart, "")
            Dim localFileName As String = ""
            For Each localFileName In xFileList
                Dim localCampo1 As String = ""
                Dim localRiga As String = ""
                Dim localRigaSplit() As String = ClsB_Base.IO.IOReadTextFile(localFileName, False)
                For Each localRiga In localRigaSplit
                    localCampo1 = Conv(CampoMemoRigaColonna(localRiga, 1, 8, ";"), VariantType.String, "")
                    If Not C.Contains(localCampo1) Then C.Add(localCampo1, localCampo1) 'key xObject
                Next
            Next
        Catch ex As Exception
            ' The exception is rethrown unchanged, so a failing folder or file ends the routine
            ' before anything is written.
            Throw
        End Try

        Try
            xFileList = IOGetFileList(NomeCart2, "")
            Dim localFileName As String = ""
            For Each localFileName In xFileList
                Dim localCampo1 As String = ""
                Dim localRiga As String = ""
                Dim localRigaSplit() As String = ClsB_Base.IO.IOReadTextFile(localFileName, False)
                For Each localRiga In localRigaSplit
                    localCampo1 = Conv(CampoMemoRigaColonna(localRiga, 1, 1, ";"), VariantType.String, "")
                    If Not C.Contains(localCampo1) Then C.Add(localCampo1, localCampo1) 'key xObject
                Next
            Next
        Catch ex As Exception
            Throw
        End Try

        Dim sortedColl As New ArrayList
        For Each sK As String In C
            sortedColl.Add(sK)
        Next
        ' ArrayList.Sort uses the default string comparer, and the filter below preserves this
        ' order.
        sortedColl.Sort()

        Dim sortedColl2 As New ArrayList
        sortedColl2.Clear()
        For Each sK As String In sortedColl
            Dim localFiltro As Boolean = True
            If InStr(sK, "@") = 0 Then localFiltro = False
            If InStr(sK, " ") > 0 Then localFiltro = False
            If localFiltro Then sortedColl2.Add(sK)
        Next
        ClsB_Base.IO.IOWriteTextFile(File2Gen, sortedColl2, False, False)
    End Sub

    Public Sub GN_ConvDoppi(ByVal NomeFile1 As String, ByVal NomeFile2 As String, ByVal NomeFileOut As String, ByVal Sep1 As String, ByVal Sep2 As String)
        If Not IOExist(NomeFile1) Then Messaggio(NomeFile1 & " non esiste", "", True, False, False)
        If Not IOExist(NomeFile2) Then Messaggio(NomeFile2 & " non esiste", "", True, False, False)

        Dim sFile1 As String() = IOReadTextFile(NomeFile1, False)
        Dim sFile2 As String() = IOReadTextFile(NomeFile2, False)

        Dim C11 As New Collection
        Dim C12 As New Collection
        Dim C21 As New Collection
        Dim C22 As New Collection

        Dim Riga As String = Nothing
        Dim Pos As Integer = 0
        Dim isDoppi As Boolean = False

        'POPOLA COLLECTION 1 e 2
        For Each Riga In sFile1
            ' Columns are read left to right until CampoMemoRigaColonna returns an empty string,
            ' so an empty field in mid-line also ends that line.
            Pos = 0
            Do
                Pos += 1
                Dim localXX As String = CampoMemoRigaColonna(Riga, 1, Pos, Sep1)
                If localXX = "" Then
                    Exit Do
                Else
                    ' Text from the first '(' onward is cut off, so '12(x)' is tested as '12'.
                    If InStr(UCase(localXX), "(") > 0 Then localXX = Mid(localXX, 1, InStr(UCase(localXX), "(") - 1)
                    If IsNumeric(localXX) Then
                        If isDoppi Then
                            C12.Add(Conv(localXX, VariantType.Integer, ""))
                        Else
                            C11.Add(Conv(localXX, VariantType.Integer, ""))
                        End If
                    End If
                    ' The flag is set after the number test, so numbers after a DOPPI token go to
                    ' the second collection. Since isDoppi is not reset per line, it stays set for
                    ' all later lines of the same file.
                    If InStr(UCase(localXX), "DOPPI") > 0 Then isDoppi = True
                End If
            Loop
        Next
        ' The flag is reset only here, before the second file is read.
        isDoppi = False
        For Each Riga In sFile2
            Pos = 0
            Do
                Pos += 1
                Dim localXX As String = CampoMemoRigaColonna(Riga, 1, Pos, Sep2)
                If localXX = "" Then
                    Exit Do
                Else
                    If InStr(UCase(localXX), "(") > 0 Then localXX = Mid(localXX, 1, InStr(UCase(localXX), "(") - 1)
                    If IsNumeric(localXX) Then
                        If isDoppi Then
                            C22.Add(Conv(localXX, VariantType.Integer, ""))
                        Else
                            C21.Add(Conv(localXX, VariantType.Integer, ""))
                        End If
                    End If
                    If InStr(UCase(localXX), "DOPPI") > 0 Then isDoppi = True
                End If
            Loop
        Next

        Dim RigaOut(2) As String
        RigaOut(0) = ""
        RigaOut(1) = ""
        RigaOut(2) = ""


        ' Example: file 1 '5;7;DOPPI;9' gives C11={5,7} and C12={9}, while file 2 '9;DOPPI;5'
        ' gives C21={9} and C22={5}. This pass then yields RigaOut(1)='5,' and the next yields
        ' RigaOut(2)='9,'. Every matching pair appends, so repeated values repeat in the output.
        For i1 As Integer = 1 To C11.Count
            Dim localVal1 As Integer = C11(i1)
            For i2 As Integer = 1 To C22.Count
                If localVal1 = C22(i2) Then
                    RigaOut(1) = RigaOut(1) + CStr(localVal1) + ","
                End If
            Next
        Next
        For i1 As Integer = 1 To C21.Count
            Dim localVal1 As Integer = C21(i1)
            For i2 As Integer = 1 To C12.Count
                If localVal1 = C12(i2) Then
                    RigaOut(2) = RigaOut(2) + CStr(localVal1) + ","
                End If
            Next
        Next

        ' RigaOut(0) is never filled, so the first element written is always empty.
        IOWriteTextFile(NomeFileOut, RigaOut, False, False)
    End Sub


End Module
