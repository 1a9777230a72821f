' Checks email addresses and domains against the CRM_COMMERCIALE table and batch-processes text
' files of addresses and customer bank data. IsPrivateDomain sorts addresses into listed provider
' domains and all others. ELAZI_FindEmailOnDB uses that result, and a PEC check, to decide whether
' IsIncludedInCRM_COMMERCIALE searches by full address or by domain. IsIncludedInCRM_COMMERCIALE
' passes the matched column back through the module-level IsIncludedInCRM_COMMERCIALE_Value, so
' that value must be read right after the call. The other two routines rewrite files: one fills in
' customer IBAN and bank data, the other moves rows for two providers to the end.
Imports System.Text.RegularExpressions
Imports ClsB_Base


Partial Public Module POPOLA_CRM_COMMERCIALE


    ''' <summary>
    ''' Returns False when the domain is one of the listed provider domains and True for anything
    ''' else, including an empty domain. The comparison is case-insensitive because the domain is
    ''' uppercased first.
    ''' </summary>
    Public Function IsPrivateDomain(ByVal IndEmail As String) As Boolean
        Dim sDominio As String = GetDomainFromEmail(IndEmail)
        Select Case UCase(sDominio)
            Case "@LIBERO.IT", "@GMAIL.COM", "@TIN.IT", "@TIM.IT", "@INWIND.IT", "@YAHOO.IT", "@YAHOO.COM", "@TISCALI.IT", "@TISCALINET.IT", "@VIRGILIO.IT", "@EMAIL.IT", "@OUTLOOK.IT", "@OUTLOOK.COM", "@LIVE.IT", "@LIVE.COM", "@HOTMAIL.IT", "@HOTMAIL.COM", "@ALICE.IT", "@ALICEPOSTA.IT", "@POSTE.IT", "@FASTWEBNET.IT", "@IOL.IT", "@YMAIL.COM", "@INTERFREE.IT", "@INFINITO.IT", "@VODAFONE.IT", "@TELETU.IT", "@MSN.COM", "@KATAMAIL.COM", "@CHEAPNET.IT", "@GMAIL.IT", "@DADA.IT", "@SIMAIL.IT", "@NGI.IT", "@UNO.IT", "@SYSNET.IT", "@MSW.IT", "@TIMENET.IT", "@MCLINK.IT", "@EUTELIA.COM", "@ME.COM", "@ICLOUD.COM", "@IT.EY.COM", "@ARUBA.IT", "@IT.PWC.COM"
                Return False
        End Select
        Return True
    End Function

    Public Function IsIncludedInCRM_COMMERCIALE(ByVal CN As Object, ByVal FieldName As String, ByVal Value As String) As Boolean
        Try
            Dim mRet As Boolean = False
            IsIncludedInCRM_COMMERCIALE_Value = ""
            ' The field name is concatenated into the SQL text, so only identifier-like names
            ' (letters, digits, underscore, dot, brackets) are accepted. Any other name returns
            ' False before a query runs.
            If Not Regex.IsMatch(FieldName, "^[A-Za-z_\[][A-Za-z0-9_\.\[\]]*$") Then Return False
            Dim DbC As DBReader = New DBReader(Nothing, Nothing, "", False, Nothing, True)
            ' The value goes through ConvertSQL and is compared with LIKE, so wildcard characters
            ' in it still act as wildcards. Only the first row returned is used.
            DbC.Open("", CN, "SELECT * FROM CRM_COMMERCIALE where " & FieldName & " Like " & ConvertSQL(Value, "System.String", True), False, Nothing)
            If DbC.Read = True Then
                ' Keeps the matched column's text in the shared module variable so the caller can
                ' show which record matched.
                IsIncludedInCRM_COMMERCIALE_Value = Conv(DbC.FieldValue(FieldName).ToString, VariantType.String, "")
                mRet = True
            End If
            Call DbC.Close()

            DbC = Nothing
            Return mRet
        Catch ex As Exception
            ' Any database error is reported as "not found", and the shared value stays empty
            ' because it was cleared at the start.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' TROVA GLI INDIRIZZI EMAIL SU DB
    ''' </summary>
    Public Sub ELAZI_FindEmailOnDB(ByVal MyFile As String, ByVal File2Gen As String)
        Dim CN As Object = DBFunct.ApriConnection(ELAZI_CS)
        '*** APRO LE LISTE
        Dim Righe As New ArrayList
        Righe.Clear()

        Dim Domini() As String = Nothing
        Try
            Dim Email As String = ""
            Dim Dominio As String = ""
            Dim RowHTML As String = ""
            ' Processes each input line as an address or an HTML fragment. Lines that stay empty
            ' are not written to the output.
            Dim MyRows() As String = IOReadTextFile(MyFile, False)
            For Each RowHTML In MyRows

                Email = RowHTML
                ' The domain is taken from the raw line before any "mailto:" prefix is removed.
                Dominio = GetDomainFromEmail(Email)

                'GET EMAIL FROM "mailto:"
                Dim pos As Integer = InStr(Email, "mailto:")
                If pos > 0 Then
                    ' Keeps everything from "mailto:" to the end of the line, then removes the
                    ' prefix. Text after the address remains.
                    Email = Conv(Mid(RowHTML, pos), VariantType.String, "")
                    Email = Email.Replace("mailto:", "")
                End If

                Dim TrovataIn_CRM_Commerciale As Boolean = False
                If ControllaEmail_IsPEC(Email) Then
                    TrovataIn_CRM_Commerciale = True
                End If

                If IsPrivateDomain(Dominio) = False Then
                    TrovataIn_CRM_Commerciale = True
                End If

                ' PEC addresses and addresses at the listed provider domains are looked up by full
                ' address and only flagged. All other addresses are looked up by domain, and the
                ' matching CRM value is appended.
                If TrovataIn_CRM_Commerciale = True Then
                    Try
                        '*** COMMERCIALI
                        If IsIncludedInCRM_COMMERCIALE(CN, "email", Email) Then Email = Email & " ---> TROVATA <--------------"
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        Dim IsAdded As Boolean = True
                        '*** COMMERCIALI
                        If IsIncludedInCRM_COMMERCIALE(CN, "email", Dominio) Then Email = Email & " ---> " & Conv(IsIncludedInCRM_COMMERCIALE_Value, VariantType.String, "")
                    Catch ex As Exception
                    End Try
                End If


                If Email <> "" Then
                    Righe.Add(Email)
                End If
            Next
            Call IOWriteTextFile(File2Gen, Righe, False, False)

            '*** CHIUDO LE LISTE
        Catch ex As Exception
        Finally
            ' Runs even when the loop throws, so the connection is released; errors are otherwise
            ' swallowed.
            Dim CNDisp As IDisposable = TryCast(CN, IDisposable)
            If CNDisp IsNot Nothing Then CNDisp.Dispose()
        End Try
    End Sub


    Public Sub ELEEMAIL_USAeGETTA_QuateTor_IBAN()

        Dim MyFile As String = "C:\_DA FARE\Elenco dati clienti.csv"
        If IOExist(MyFile) = False Then
            Exit Sub
        End If
        Dim MyFileOut As String = "C:\_DA FARE\ERR.txt"


        Dim Righe As New ArrayList
        Dim CodiceClienteDaCliente As New Anag("", False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        Dim pathAbi As String = APPLICATION_DBPATH & "\abicab.txt"
        Dim ABICAB As ArrayList = IOReadTextFile_ArrayList(pathAbi, False)

        Dim RigaEmail As String = ""
        Dim Row() As String = IOReadTextFile(MyFile, False)
        For Each RigaEmail In Row  'elenco da importare

            ' Tabs become semicolons so that tab-separated and semicolon-separated input are split
            ' the same way into name, VAT/tax code, IBAN and bank.
            RigaEmail = RigaEmail.Replace(vbTab, ";")

            Dim Ok As Boolean = True
            Dim Riga As String = RigaEmail
            Dim RagSoc As String = CampoMemoRigaColonna(Riga, 1, 1, ";")
            Dim PivaCf As String = CampoMemoRigaColonna(Riga, 1, 2, ";")
            Dim IBAN As String = CampoMemoRigaColonna(Riga, 1, 3, ";")
            Dim BANCA As String = CampoMemoRigaColonna(Riga, 1, 4, ";")

            If BANCA = "" Then
                ' In an Italian IBAN, the ABI starts at character 6. For "IT00A1234567890…",
                ' KeyAbi is "12345" padded to 10 characters, and KeyCab is "1234567890" (ABI plus
                ' CAB). Each is compared with the first 10 characters of an abicab.txt line.
                Dim KeyAbi As String = Mid(IBAN, 6, 5) & "     "
                Dim KeyCab As String = Mid(IBAN, 6, 10)

                If IOExist(pathAbi) Then
                    Dim TextAbi As String = ""
                    Dim TextCab As String = ""
                    For Each RAbi As String In ABICAB
                        ' Codice aBi
                        If Mid(RAbi, 1, 10) = KeyAbi Then
                            TextAbi = Conv(Mid(RAbi, 11), VariantType.String, "")
                        End If
                        If Mid(RAbi, 1, 10) = KeyCab Then
                            TextCab = Conv(Mid(RAbi, 11), VariantType.String, "")
                        End If
                    Next
                    ' The bank text is the ABI description, a space, and the CAB description. A
                    ' part that is not found stays blank.
                    BANCA = BANCA & Conv(TextAbi, VariantType.String, "") & " "
                    BANCA = BANCA & Conv(TextCab, VariantType.String, "")
                End If

            End If

            Dim Codice As String = CodiceClienteDaCliente.GetCodiceFromPIVA(PivaCf)
            ' Rows whose VAT/tax code matches no customer are written to the error file. Matched
            ' customers get the IBAN and bank saved directly.
            If Codice = "" Then
                Righe.Add(RagSoc & ";" & PivaCf & ";" & IBAN & ";" & BANCA)
                Continue For
            End If
            Dim C As Anag = New Anag(Codice, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
            C.BANCAAPP.IBAN = IBAN
            C.BANCAAPP.Banca = BANCA
            Call C.Salva(True, Nothing, Nothing, "", False)
        Next
        Call IOWriteTextFile(MyFileOut, Righe, False, False)


    End Sub
    Public Sub ELEEMAIL_SpostaInCodaProviderConBlocco(ByVal MyFile As String)
        If IOExist(MyFile) = False Then
            Exit Sub
        End If
        Dim FileOrigin As String = MyFile
        ' The replacement is case-sensitive, so only an uppercase ".TXT" gets the "_OLD" suffix.
        ' The rows are then read from the renamed file.
        MyFile = MyFile.Replace(".TXT", "_OLD.TXT")
        IOFileRename(FileOrigin, MyFile)

        Dim Righe As New ArrayList
        Righe.Clear()
        Dim RigheBlocked As New ArrayList
        RigheBlocked.Clear()


        Dim Style As String = ""
        Dim Riga As String = ""
        Dim MyRows() As String = IOReadTextFile(MyFile, False)

        For Each Riga In MyRows
            Dim RigaOrigin As String = Riga
            Dim sEmail As String = ConvUnicodeToAscii(CampoMemoRigaColonna(Riga, 1, 1, ";"))
            ' Rows whose first column contains either provider domain are held back and appended
            ' after all other rows. Both groups keep their original relative order, and the result
            ' overwrites the original path.
            If InStr(UCase(sEmail), "@LIBERO.IT") Or InStr(UCase(sEmail), "@VIRGILIO.IT") Then
                RigheBlocked.Add(RigaOrigin)
            Else
                Righe.Add(RigaOrigin)
            End If
        Next
        For Each Riga In RigheBlocked
            Righe.Add(Riga)
        Next
        Call IOWriteTextFile(FileOrigin, Righe, False, False)
    End Sub


End Module
