' Reads a plain-text registration file and turns it into one CRM contact record, and separately
' scans the CRM_COMMERCIALE table for e-mail addresses, mail domains and VAT or fiscal codes that
' appear on more than one row. The parser sets fields from labelled lines such as "Email : " and
' reads the two lines after the company-name line by position. Only after the whole file is read
' does it call ELAZI_InsertRec, once. The duplicate scan fills in-memory lists while reading and
' writes three text files at the end.
Imports System.Windows.Forms
Imports System.Deployment.Application
Imports DorroVo.Sistema
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports ClsB_Base
Imports ClsB_Base.IO
Imports System.Web
Imports System.Web.Mail
Imports System.Net.Mail

Imports ClsB_BaseUC
Imports System.Data.SqlClient

Imports CLX
Imports LormeTo.GEADB
Imports LormeTo.Gea
Imports ClsB_Base.Mail


Partial Public Module POPOLA_CRM_COMMERCIALE

    ''' <summary>
    ''' The values passed to ELAZI_InsertRec come from the last line seen for each label, because a
    ''' later line overwrites an earlier one. Origin is always "UGN", and the contact person is
    ''' always empty.
    ''' </summary>
    Public Sub POPOLA_CRM_COMMERCIALE_OLD_GetFromFileRegUtenteAlriNo(ByVal MyFile As String)
        Dim varRagSoc As String = ""
        Try


            Dim arrDB As New ArrayList
            arrDB.Clear()

            Dim varPresso As String = ""
            Dim varProv As String = ""
            Dim varInd As String = ""
            Dim varCap As String = ""
            Dim varCitta As String = ""
            Dim varPIva As String = ""
            Dim varCodFis As String = ""
            Dim varEmail As String = ""
            Dim varCellulare As String = ""
            Dim varNote As String = ""
            Dim varFax As String = ""
            Dim varTel As String = ""
            Dim varTipoContatto As String = ""
            Dim varOrigineContatto As String = "UGN"
            Dim varWeb As String = ""
            Dim varSettore As String = ""
            Dim varSetCodice As String = ""
            Dim varSetAltro As String = ""
            Dim varSetNote As String = ""

            ' If the file has no "Data : " line, the record keeps today's date.
            Dim myDate As Date = Now().Date

            ' varCnt1 is 0 until a company-name line is found. From then on it counts lines, with
            ' the name line as 1, so the lines right after the name can be read by their position.
            Dim varCnt1 As Integer = 0
            Dim varMyLine As Integer = 99

            Dim rowStr As String = ""

            For Each rowStr In IOReadTextFile(MyFile, False)
                Try
                    ' A counter still at 0 stays at 0, so the Select only acts after a
                    ' company-name line has been seen.
                    If Not (varCnt1 < 1) Then
                        varCnt1 = varCnt1 + 1
                    End If

                    If Mid(rowStr, 1, 18) = "Ragione sociale : " Then
                        varCnt1 = 1
                    End If

                    Select Case varCnt1  'Ragione sociale e altro
                        Case 1 'Ragione sociale
                            varRagSoc = Mid(rowStr, 19)
                        Case 2 'Ragione sociale porzione successiva
                            ' The trim here changes rowStr, so the label checks below see the
                            ' trimmed text of this line.
                            rowStr = Trim(rowStr)
                            varCitta = Mid(rowStr, 1)
                        Case 3 'Ragione sociale porzione successiva
                            rowStr = Trim(rowStr)
                            ' Example: "20100 Via Roma 1 (MI)" gives CAP "20100" and address "Via
                            ' Roma 1 (MI)". The "(" is at 12, so the province is "MI" and the
                            ' address becomes "Via Roma 1 " with its trailing space.
                            varCap = Mid(rowStr, 1, 5)
                            varInd = Mid(rowStr, 7, 30)
                            Dim varPosAp As Integer = InStr(varInd, "(")
                            If varPosAp > 0 Then
                                varProv = Mid(varInd, varPosAp + 1, 2)
                                varInd = Mid(varInd, 1, varPosAp - 1)
                            End If

                    End Select

                    If Mid(rowStr, 1, 17) = "Ragione sociale  " Then
                        varCnt1 = 1
                        varRagSoc = Mid(rowStr, 18)
                    End If


                    If Mid(rowStr, 1, 8) = "Email : " Then
                        varEmail = Mid(rowStr, 9)
                        ' Marks the next counted line as a possible extra address. That line is
                        ' appended after ";" only if it contains "@", has no " : " label and is
                        ' not the Web line. This works only while the counter is running, and only
                        ' one extra line is taken.
                        varMyLine = varCnt1 + 1
                    End If

                    If varCnt1 = varMyLine Then
                        If Mid(rowStr, 1, 6) <> "Web : " AndAlso InStr(rowStr, "@") > 0 AndAlso InStr(rowStr, " : ") = 0 Then
                            varEmail = varEmail & ";" & Trim(rowStr)
                        End If
                    End If

                    If Mid(rowStr, 1, 6) = "Web : " Then
                        varWeb = Mid(rowStr, 7)
                    End If

                    If Mid(rowStr, 1, 14) = "Partita IVA : " Then
                        varPIva = Mid(rowStr, 15)
                    End If

                    If Mid(rowStr, 1, 17) = "Codice Fiscale : " Then
                        varCodFis = Mid(rowStr, 18)
                    End If

                    If Mid(rowStr, 1, 11) = "Telefono : " Then
                        varTel = Mid(rowStr, 12)
                    End If

                    If Mid(rowStr, 1, 6) = "Fax : " Then
                        varFax = Mid(rowStr, 7)
                    End If

                    If Mid(rowStr, 1, 10) = "Settore : " Then
                        varSettore = Mid(rowStr, 11)
                        ' The sector code is the first three letters of the sector, upper-cased.
                        ' Texts starting with NEGOZIO or PRODUZI are mapped to the first three
                        ' characters of fixed Gea sector constants.
                        varSetCodice = UCase(Mid(varSettore, 1, 3))
                        varSetAltro = ""
                        varSetNote = ""

                        If Mid(UCase(varSettore), 1, 7) = "NEGOZIO" Then
                            varSetCodice = Mid(Gea.GEA_SETTORE_COMMERCIO, 1, 3)
                        ElseIf Mid(UCase(varSettore), 1, 7) = "PRODUZI" Then
                            varSetCodice = Mid(Gea.GEA_SETTORE_METALMECCANICA, 1, 3)
                        Else
                            ' The full sector text is checked. If it is not a known sector, the
                            ' code is cleared and the raw text is kept in varSetAltro.
                            If Not (Gea.VerificaCodSettore3chr(varSettore)) Then
                                'NON ESISTE
                                varSetCodice = ""
                                varSetAltro = varSettore


                            End If
                        End If

                    End If


                    If Mid(rowStr, 1, 7) = "Data : " Then
                        ' The ten characters after the label are taken, and "." and "-" are
                        ' changed to "/" before conversion, so "05.03.2021" and "05-03-2021" are
                        ' read the same way.
                        Dim varDataStr As String = Conv(Mid(rowStr, 8, 10), VariantType.String, "")
                        varDataStr = varDataStr.Replace(".", "/")
                        varDataStr = varDataStr.Replace("-", "/")
                        myDate = Conv(varDataStr, VariantType.Date, "")
                        ' Any result before 1 January 2000 is replaced with tomorrow's date.
                        If myDate < #1/1/2000# Then
                            myDate = Now().AddDays(1)
                        End If
                    End If

                    If Mid(rowStr, 1, 11) = "Software : " Then

                    End If

                    If Mid(rowStr, 1, 10) = "Version : " Then

                    End If


                Catch ex As Exception
                    ' An error on one line shows a message and moves on to the next line, so one
                    ' bad line does not stop the import.
                    Messaggio("Errore su" & varRagSoc, "", True, False, False)
                End Try

            Next


            Dim varNomeReferente As String = ""

            ELAZI_InsertRec(varRagSoc, varCitta, varCap, varInd, varProv, varPresso, varTel, varFax, varPIva, varCodFis, varEmail, varCellulare, varNote, varWeb, varTipoContatto, varSetCodice, varSetAltro, varSetNote, varNomeReferente, varOrigineContatto, myDate, "", "", False)

        Catch ex As Exception
            Messaggio("Errore su" & varRagSoc, "", True, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Finds duplicates only in rows whose EMAIL is not empty. It always returns an empty string,
    ''' and the results go only to the three files written at the end.
    ''' </summary>
    Function TELVALOR_GetEmailDoppie_ON_CRM_COMMERCIALE() As String
        Dim arrDB As New ArrayList
        arrDB.Clear()

        ' Each "Doppie" list holds a value once, however many times it repeats. arrDB,
        ' ArrDomainIns and ArrPivaIns hold every value seen so far.
        Dim ArrEmailDoppie As New ArrayList
        ArrEmailDoppie.Clear()

        Dim ArrDomainIns As New ArrayList
        ArrDomainIns.Clear()

        Dim ArrDomainDoppie As New ArrayList
        ArrDomainDoppie.Clear()

        Dim ArrPivaIns As New ArrayList
        ArrPivaIns.Clear()

        Dim ArrPivaDoppie As New ArrayList
        ArrPivaDoppie.Clear()

        Dim ConnBrinebex As Object = ApriConnection(ELAZI_CS)

        Try
            Dim objDBRead As New DBReader(Nothing, Nothing, "", False, Nothing, True)


            Dim sSQL As String = "SELECT EMAIL, PARTITAIVA, CODFIS FROM CRM_COMMERCIALE WHERE EMAIL > '' ORDER BY EMAIL"

            objDBRead.Open("", ConnBrinebex, sSQL, False, Nothing)

            Do While objDBRead.Read = True

                Dim varMyEmailDB As String = Conv(objDBRead.FieldValue("EMAIL"), VariantType.String, "")
                Dim varMyPivaDB As String = Conv(objDBRead.FieldValue("PARTITAIVA"), VariantType.String, "")
                Dim varMyCodFisDB As String = Conv(objDBRead.FieldValue("CODFIS"), VariantType.String, "")

                ' A fiscal code equal to the VAT number is blanked, so that a row is not counted
                ' as its own duplicate below.
                If varMyCodFisDB = varMyPivaDB Then
                    varMyCodFisDB = ""
                End If

                Dim varDominioSociale As String = ""
                Dim nCnt As Integer = 0
                Do
                    nCnt = nCnt + 1
                    ' Pieces of the EMAIL field are taken one by one, with nCnt going 1, 2, … and
                    ' ";" as the separator. The walk stops at the first empty piece or at the
                    ' first piece without "@".
                    Dim varMyEmailDBGet As String = Conv(CampoMemoRigaColonna(varMyEmailDB, 1, nCnt, ";"), VariantType.String, "")
                    If varMyEmailDBGet = "" Then
                        Exit Do
                    Else
                        If InStr(varMyEmailDBGet, "@") = 0 Then
                            Exit Do
                        End If

                        Try
                            If arrDB.Contains(varMyEmailDBGet) Then
                                If Not (ArrEmailDoppie.Contains(varMyEmailDBGet)) Then
                                    ArrEmailDoppie.Add(varMyEmailDBGet)
                                End If

                            Else
                                arrDB.Add(varMyEmailDBGet)
                            End If
                        Catch ex As Exception

                        End Try

                        ' A PEC address is still checked for duplicates, but it ends the walk
                        ' before its domain is considered, so addresses after it are skipped.
                        If ControllaEmail_IsPEC(varMyEmailDBGet) Then
                            Exit Do
                        End If

                        Dim varDomain As String = GetDomainFromEmail(varMyEmailDBGet)
                        ' Only private domains count. If a row has more than one, the last one is
                        ' kept, so each row adds at most one domain.
                        If IsPrivateDomain(varDomain) Then
                            varDominioSociale = varDomain
                        End If


                    End If

                Loop

                If varDominioSociale <> "" Then
                    If ArrDomainIns.Contains(varDominioSociale) Then
                        If Not (ArrDomainDoppie.Contains(varDominioSociale)) Then
                            ArrDomainDoppie.Add(varDominioSociale)
                        End If

                    Else
                        ArrDomainIns.Add(varDominioSociale)
                    End If
                End If


                ' Pass 1 checks the VAT number and pass 2 the fiscal code, and both use the same
                ' set. This means a fiscal code equal to another row's VAT number is also
                ' reported.
                For nCntP As Integer = 1 To 2
                    Dim varPIvaCodFisDB As String = varMyPivaDB
                    If nCntP = 2 Then
                        varPIvaCodFisDB = varMyCodFisDB
                    End If

                    If varPIvaCodFisDB <> "" Then
                        If ArrPivaIns.Contains(varPIvaCodFisDB) Then
                            If Not (ArrPivaDoppie.Contains(varPIvaCodFisDB)) Then
                                ArrPivaDoppie.Add(varPIvaCodFisDB)
                            End If

                        Else
                            ArrPivaIns.Add(varPIvaCodFisDB)
                        End If
                    End If

                Next

            Loop


            objDBRead.Close()
            objDBRead = Nothing

        Catch ex As Exception

        End Try


        ' Any error during reading is swallowed, and these files are still written with whatever
        ' was collected up to that point.
        IOWriteTextFile("C:\_DA FARE\Email_Doppie.TXT", ArrEmailDoppie, False, False)  'voci doppie cancellatele da SQL
        IOWriteTextFile("C:\_DA FARE\Domini_Doppie.TXT", ArrDomainDoppie, False, False)
        IOWriteTextFile("C:\_DA FARE\PIVA_Doppie.TXT", ArrPivaDoppie, False, False)

        Return ""
    End Function



End Module
