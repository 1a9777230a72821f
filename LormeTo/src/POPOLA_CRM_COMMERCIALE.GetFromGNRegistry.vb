' Imports semicolon-separated text files of company records into a database through
' ELAZI_InsertRec, either one file or every file listed from a folder. The folder routine only
' loops, handing each path to the single-file routine. That routine walks the lines from last to
' first, skips excluded and repeated codes, and splits the ten columns into the fields passed to
' the insert. Column 10 yields an origin value, and rows whose origin is "UGN" take different
' branches for the sector, PEC and tag columns. An error on one line is reported through Messaggio
' and the loop moves on to the next line.
Imports ClsB_Base.Global
Imports ClsB_Base.IO
Imports System.Data.OleDb
Imports System.Web
Imports System.Windows.Forms

Partial Public Module POPOLA_CRM_COMMERCIALE

#Region "***import da DB GEA"
 
#End Region

#Region ",_DA FARE\GEA_REGISTRY.REG import da DB GEA"
    ''' <summary>
    ''' Each path returned by IOGetFileList is imported in turn through
    ''' POPOLA_CRM_COMMERCIALE_GetFromGNRegistry, so the database copy at the start of that routine
    ''' is repeated once per file.
    ''' </summary>
    Public Sub POPOLA_CRM_COMMERCIALE_GetFromPathWithGNRegistry(ByVal NomeCart As String)
        Dim ElencoFiles As String() = Nothing
        ElencoFiles = IOGetFileList(NomeCart, "")
        Dim FileCorrente As String = ""
        For Each FileCorrente In ElencoFiles
            POPOLA_CRM_COMMERCIALE_GetFromGNRegistry(FileCorrente)
        Next
    End Sub
    ''' <summary>
    ''' Columns read from each line by CampoMemoRigaColonna with ';' as separator: 1 code, 2
    ''' bank/company text, 3 place text, 4 surname and name, 5 city-sector, 6 email, 7 PEC, 8
    ''' reference, 9 web or tag string, 10 origin source.
    ''' </summary>
    Public Sub POPOLA_CRM_COMMERCIALE_GetFromGNRegistry(ByVal MyFile As String)

        ' The copy sits outside the Try, so if it throws, the error leaves this method and no line
        ' of MyFile is read.
        IOFileCopy(ELAZI_DB, "C:\_DA FARE\ELENCO_IMPRESE.mdb", True)
        Try
            Dim ArrayDaInserire As New ArrayList
            ArrayDaInserire.Clear()
            Dim LineaCorrente As String = ""
            Dim ElencoLinee As String() = IOReadTextFile(MyFile, False)
            ' For a zero-length array UBound gives -1 and the loop body never runs.
            Dim MaxI As Integer = UBound(ElencoLinee)
            Dim I As Integer = 0
            For I = MaxI To 0 Step -1
                LineaCorrente = ElencoLinee(I)

                Dim CodiceSaldo As String = ""
                Try

                    CodiceSaldo = Conv(CampoMemoRigaColonna(LineaCorrente, 1, 1, ";"), VariantType.String, "")
                    Dim BancaDitta As String = Conv(CampoMemoRigaColonna(LineaCorrente, 1, 2, ";"), VariantType.String, "")
                    Dim DaInserireInCRM As Boolean = True
                    If InStr(BancaDitta, "<SIX>") > 0 Then
                        DaInserireInCRM = False
                    End If
                    If CodiceSaldo = "___" Then
                        DaInserireInCRM = False
                    End If

                    ' The code is recorded even when the row was already excluded by '<SIX>' or
                    ' '___', so an earlier line with that code is skipped as well.
                    If ArrayDaInserire.Contains(CodiceSaldo) Then
                        DaInserireInCRM = False
                    Else
                        ArrayDaInserire.Add(CodiceSaldo)
                    End If
                    If DaInserireInCRM Then

                        Dim UserOrigine As String = "?"

                        Dim SaldoST As String = Conv(CampoMemoRigaColonna(LineaCorrente, 1, 10, ";"), VariantType.String, "")
                        ' Underscores are removed before the 'GEA.' prefix is tested and dots only
                        ' after it. 'GEA.x' or anything starting with 'GN ' gives 'UGN'; an empty
                        ' value becomes 'GZ'; 'ab_cd.ef' becomes 'abcdef' and gives 'ABCDE'.
                        SaldoST = SOSTSTRINGA(SaldoST, "_", "", True)
                        Dim PrefissoGEA As Boolean = (UCase(Mid(SaldoST, 1, 4)) = "GEA.")
                        SaldoST = SOSTSTRINGA(SaldoST, ".", "", True)
                        If Conv(SaldoST, VariantType.String, "") = "" Then SaldoST = "GZ"
                        If UCase(Mid(SaldoST, 1, 3)) = "GN " Or PrefissoGEA Then
                            UserOrigine = "UGN"
                        Else
                            UserOrigine = UCase(Mid(SaldoST, 1, 5))
                        End If

                        Dim RagioneSociale As String = ""
                        Dim Indirizzo As String = ""
                        Dim Comune As String = ""
                        Dim Provincia As String = ""

                        Dim Comune_Provincia As String = Conv(CampoMemoRigaColonna(LineaCorrente, 1, 3, ";"), VariantType.String, "")


                        ' A province is taken only when ']' is the last character: '00100 Roma
                        ' [Italia]' gives Provincia 'Italia', and only the text before '[' is kept
                        ' for the next steps.
                        Dim PosaP As String = InStr(Comune_Provincia, "[")
                        Dim PosCP As String = InStr(Comune_Provincia, "]")
                        If PosaP > 0 And PosCP > 0 And PosCP = Comune_Provincia.Length Then
                            Provincia = Mid(Comune_Provincia, PosaP)
                            Provincia = Mid(Provincia, 2, Provincia.Length - 2)
                            Comune_Provincia = Conv(Mid(Comune_Provincia, 1, PosaP - 1), VariantType.String, "")
                        End If

                        ' A two-letter code in parentheses at the very end goes to Indirizzo. In
                        ' '00100 Roma (RM)', '(' is at 12 = 15 - 3 and ')' at 15, so Indirizzo
                        ' becomes 'RM' and the parentheses are replaced by a space before it.
                        Dim PosaI As String = InStr(Comune_Provincia, "(")
                        Dim PosCI As String = InStr(Comune_Provincia, ")")
                        If PosaI = (Comune_Provincia.Length - 3) And PosCI = Comune_Provincia.Length Then
                            Indirizzo = Mid(Comune_Provincia, PosaI + 1, 2)
                            Comune_Provincia = Conv(Mid(Comune_Provincia, 1, PosaI - 1), VariantType.String, "") + " " + Indirizzo
                        End If

                        ' With no province or one starting with 'ITA', the first five characters
                        ' go to RagioneSociale and the text from the seventh onward to Comune. A
                        ' trailing ' XX' is split off, so '00100 Roma RM' gives Comune 'Roma' and
                        ' Indirizzo 'RM'.
                        If Conv(Provincia, VariantType.String, "") = "" Or Mid(UCase(Provincia), 1, 3) = "ITA" Then
                            Try
                                RagioneSociale = Conv(Mid(Comune_Provincia, 1, 5), VariantType.String, "")
                                Comune = Conv(Mid(Comune_Provincia, 7), VariantType.String, "")
                                If Mid(Comune, Len(Comune) - 2, 1) = " " Then
                                    Comune = Conv(Mid(Comune, 1, Len(Comune) - 3), VariantType.String, "")
                                    Indirizzo = Conv(Mid(Comune_Provincia, Len(Comune_Provincia) - 1), VariantType.String, "")
                                End If
                            Catch ex As Exception
                                ' Mid raises an error when its start falls below 1, which happens
                                ' when Comune has fewer than three characters. The whole place
                                ' text then becomes Comune.
                                Comune = Comune_Provincia
                            End Try
                        Else

                            ' Otherwise a prefix is split off only when the first space is at
                            ' position 4 to 6, as in '1010 Wien' with its space at 5. In every
                            ' other case the whole text is Comune.
                            Dim posiz As Integer = InStr(Comune_Provincia, " ")
                            If posiz > 3 And posiz < 7 Then
                                RagioneSociale = Conv(Mid(Comune_Provincia, 1, posiz - 1), VariantType.String, "")
                                Comune = Conv(Mid(Comune_Provincia, posiz + 1), VariantType.String, "")
                            Else
                                Comune = Comune_Provincia
                            End If
                        End If
                
                        Dim DittaCognome As String = Conv(CampoMemoRigaColonna(LineaCorrente, 1, 4, ";"), VariantType.String, "")
                        Dim DittaNome As String = ""
                        ' 'Rossi,Mario' gives surname 'Rossi' and name 'Mario'. A leading comma,
                        ' as in ',Acme', puts 'Acme' in both fields. With no comma the name stays
                        ' empty.
                        Dim PosizioneVirgola As Integer = InStr(DittaCognome, ",")
                        If PosizioneVirgola = 1 Then
                            DittaCognome = Mid(DittaCognome, 2)
                            DittaNome = DittaCognome
                        ElseIf PosizioneVirgola > 0 Then
                            DittaNome = Mid(DittaCognome, PosizioneVirgola + 1)
                            DittaCognome = Mid(DittaCognome, 1, PosizioneVirgola - 1)


                        End If
                        Dim CitySector As String = Conv(CampoMemoRigaColonna(LineaCorrente, 1, 5, ";"), VariantType.String, "")
                        Dim DittaCitta As String = UCase(Mid(CitySector, 1, 3))
                        Dim DittaSettore As String = ""
                        Dim DittaSettoreDescri As String = ""


                        ' For origins other than 'UGN', column 5 is read by position:
                        ' 'MIL3Meccanica' gives city 'MIL', sector '3' and description
                        ' 'Meccanica'.
                        If UserOrigine <> "UGN" Then
                            DittaCitta = UCase(Mid(CitySector, 1, 3))
                            DittaSettore = UCase(Mid(CitySector, 4, 1))
                            DittaSettoreDescri = Conv(Mid(CitySector, 5), VariantType.String, "")
                        Else
                            ' For 'UGN' rows DittaSettore stays empty. The 'NEGOZIO' and 'PRODUZI'
                            ' prefixes map to the first three characters of the two sector
                            ' constants, and any other text is checked by VerificaCodSettore3chr.
                            If UCase(Mid(CitySector, 1, 7)) = "NEGOZIO" Then
                                'settore uguale al mio 
                                DittaCitta = Mid(GEA_SETTORE_COMMERCIO, 1, 3)
                            ElseIf UCase(Mid(CitySector, 1, 7)) = "PRODUZI" Then
                                'settore uguale al mio 
                                DittaCitta = Mid(GEA_SETTORE_METALMECCANICA, 1, 3)
                            Else
                                If VerificaCodSettore3chr(CitySector) Then
                                    'e' ok lascio il cittaSett cosi com'?
                                Else
                                    DittaCitta = ""
                                    DittaSettoreDescri = CitySector
                                    ' The description is cut before '-A' or, failing that, before
                                    ' '- Anag', so 'Edilizia - Anagrafica' gives 'Edilizia '.
                                    Dim PosCatt As Integer = InStr(CitySector, "-A")
                                    If PosCatt = 0 Then PosCatt = InStr(CitySector, "- Anag")
                                    If PosCatt > 0 Then
                                        DittaSettoreDescri = Mid(CitySector, 1, PosCatt - 1)
                                    End If
                                End If
                            End If
                        End If

                        Dim Email As String = Conv(CampoMemoRigaColonna(LineaCorrente, 1, 6, ";"), VariantType.String, "")
                        Dim EmailPEC As String = Conv(CampoMemoRigaColonna(LineaCorrente, 1, 7, ";"), VariantType.String, "")
                        Dim tmpPEC As String = ""
                        ' For non-'UGN' rows the column 7 value is passed as tmpPEC, and EmailPEC
                        ' is refilled from the 'Fax' tag of column 9 below.
                        If UserOrigine <> "UGN" Then
                            tmpPEC = EmailPEC
                            EmailPEC = ""
                        End If
                        Dim Riferimento As String = Conv(CampoMemoRigaColonna(LineaCorrente, 1, 8, ";"), VariantType.String, "")
                        ' Separating ', ' sequences become ';', so 'Mario, Anna' becomes
                        ' 'Mario;Anna'.
                        Riferimento = Riferimento.Replace(", ", ";")
                        Dim Web As String = Conv(CampoMemoRigaColonna(LineaCorrente, 1, 9, ";"), VariantType.String, "")

                        Dim TagStaz As String = ""
                        Dim Sky As String = ""
                        Dim Iban As String = ""
                        Dim efPEC As String = ""
                        Dim EFCodId As String = ""
                        ' Non-'UGN' rows treat column 9 as a tag string and pull Fax, Web, Sky,
                        ' SL, EFPEC and EFCodId from it. TagStaz is then cleared so the raw string
                        ' is not passed on. 'UGN' rows keep column 9 as Web and leave Sky and Iban
                        ' empty.
                        If UserOrigine <> "UGN" Then
                            TagStaz = Conv(CampoMemoRigaColonna(LineaCorrente, 1, 9, ";"), VariantType.String, "")
                            EmailPEC = GetTextFromTag(TagStaz, "Fax")
                            Web = GetTextFromTag(TagStaz, "Web")
                            Sky = GetTextFromTag(TagStaz, "Sky")
                            Iban = GetTextFromTag(TagStaz, "SL")
                            efPEC = GetTextFromTag(TagStaz, "EFPEC")
                            EFCodId = GetTextFromTag(TagStaz, "EFCodId")
                            TagStaz = ""
                        Else
                            Dim NoteCRM As String = Conv(CampoMemoRigaColonna(LineaCorrente, 1, 3, ";"), VariantType.String, "")
                            efPEC = GetTextFromTag(TagStaz, "EFPEC")
                            EFCodId = GetTextFromTag(TagStaz, "EFCodId")
                        End If

                        ' Each inserted row carries today's date with no time part.
                        Dim DataAtt As Date = Now.Date
                        ELAZI_InsertRec(CodiceSaldo, BancaDitta, RagioneSociale, Comune, Indirizzo, Provincia, _
                                        Email, EmailPEC, DittaCognome, DittaNome, Riferimento, tmpPEC, Sky, Web, Iban, _
                                        DittaCitta, DittaSettoreDescri, DittaSettore, TagStaz, UserOrigine, DataAtt, efPEC, EFCodId, False)
                    End If

                Catch ex As Exception
                    ' A failure on one line is shown with its code, and the loop goes on with the
                    ' next line.
                    Messaggio("Errore su" & CodiceSaldo, "", True, False, False)
                End Try
            Next
        Catch ex As Exception
            ' Errors from reading the file end up here, before any line is processed. Errors
            ' inside a line are caught by the inner handler.
            Messaggio("Errore su" & MyFile, "", True, False, False)
        End Try
    End Sub
#End Region

End Module
