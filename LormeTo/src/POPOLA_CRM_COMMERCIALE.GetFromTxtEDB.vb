' Fills the CRM company table through ELAZI_InsertRec from two sources. The first procedure builds
' a lookup from BO_ASSISTENZA, indexed by a number up to 1000. It then reads a semicolon-separated
' text file from the last line to the first and inserts one record per distinct customer code. For
' "UGN" rows it assembles packed Jolly strings in MyNew, writes them back to Anag records, appends
' activity lines to one file per number, and reports extra codes. The order matters: the lookup
' must be filled before the file pass, and MyNew must be complete before the write-back loop. The
' second procedure walks every AN_ANAG code and inserts the contact data of each Anag.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports DorroVo

Imports System.Windows


Partial Public Module POPOLA_CRM_COMMERCIALE


    Public Sub POPOLA_CRM_COMMERCIALE_GetFromGN5_TXT(MyFile As String)
        ' Come quella del POP_SC
        ' Popola i dati di contatto delle aziende nella Tabelle Owner del CRM
        ' Per azienda, telefono1, telefono2, fax, email


        ' Uso solo dati della GN Start su file GN5
        If UCase(Mid(GetCOMPANY_NAME(), 1, 15)) <> "BIANCHI STEFANO" Then
            Messaggio("Operazione fallita" & vbCrLf & "Usare azienda BIANCHI STEFANO")
            Exit Sub
        End If

        ' Eseguo le attività

        Dim i As Integer
        ' Both arrays have indices 0 to 1000 and are indexed by the same number. MySc holds the
        ' AS_MATR value from the database and later any extra codes. MyNew holds a 400-character
        ' packed record built from the file.
        Dim MySc(1000) As String
        Dim MyNew(1000) As String

        For i = 0 To 1000
            MySc(i) = ""
            MyNew(i) = ""
        Next i

        ' Leggo i dati di contatto della GN Start da GN5
        Dim MyReader As New DBReader


        ' Only rows with AS_IMPPROVVAG greater than zero feed the MySc lookup.
        MyReader.Open("", Nothing, "SELECT * FROM BO_ASSISTENZA where AS_IMPPROVVAG > 0")


        While MyReader.Read()
            ' AS_CLIFOR becomes the array index. Values above 1000 are reported and skipped. If
            ' two rows share a number, the later row overwrites AS_MATR.
            i = Conv(MyReader.FieldValue("AS_CLIFOR").ToString(), VariantType.Integer)
            If i > 1000 Then
                Messaggio(MyReader.FieldValue("AS_CLIFOR").ToString() & " non può essere gestito in POPOLA_CRM_COMMERCIALE_GetFromGN5_TXT")
            Else
                MySc(i) = MyReader.FieldValue("AS_MATR").ToString()
            End If
        End While
        ' chiudo il reader
        MyReader.Close()
        MyReader = Nothing


        ' Prendo tutti i dati dall'export di GN5 NO PRIVACY (comprensivo di dati da MOR o PRO)
        Try
            ' Uso un ArrayList per salvare i contatti non recuperati e vedere se sono da aggiungere al database CRM
            Dim myCrm As New ArrayList

            Dim TestoRiga As String
            Dim myArr1() As String = ClsB_Base.IO.IOReadTextFile(MyFile)
            Dim UB As Integer = UBound(myArr1)

            ' Prima i dati di GN5 che hanno orine del file più vecchio e poi quelli pi+ recenti con ordine invertito

            myCrm.Clear()

            Dim LastCod As String = ""
            Dim NumRiga As Integer

            ' Lines are walked from the end of the file backwards. When a code repeats, only the
            ' line nearest the end is inserted, and earlier copies are skipped through myCrm.
            For NumRiga = UB To 0 Step -1
                TestoRiga = myArr1(NumRiga)


                Dim CODICE_CLIENTE As String = "" ' NOT NULL (contiene quasi sempre GN5-XXXXX o GN5-ITINERE..

                Try

                    ' Column 2 is the customer code that the whole duplicate check and the linking
                    ' below rely on. Column 5 is the description.
                    CODICE_CLIENTE = Conv(CampoMemoRigaColonna(TestoRiga, 1, 2, ";"), VariantType.String)
                    Dim DescriCliente As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 5, ";"), VariantType.String)


                    Dim IsNuovo As Boolean = True
                    ' A code of "___" is never inserted, but it is still added to myCrm.
                    If CODICE_CLIENTE = "___" Then IsNuovo = False


                    If myCrm.Contains(CODICE_CLIENTE) Then
                        IsNuovo = False
                    Else
                        myCrm.Add(CODICE_CLIENTE)
                    End If

                    If IsNuovo Then


                        Dim CodCliefor_GN3 As String = "?"
                        Dim CliFor_GN5 As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 3, ";"), VariantType.String)
                        ' Underscores and dots are removed. An empty result becomes "GZ". For
                        ' example, "GN PRO 1.2" becomes "GN PRO 12".
                        CliFor_GN5 = SOSTSTRINGA(CliFor_GN5, "_", "")
                        CliFor_GN5 = SOSTSTRINGA(CliFor_GN5, ".", "")
                        If Conv(CliFor_GN5, VariantType.String) = "" Then CliFor_GN5 = "GZ"


                        ' Values starting with "GN " or "BRINEBEX" map to "UGN", and only those
                        ' rows go through the linking logic below. Any other value is reduced to
                        ' its first five characters uppercased, so "abcdefg" gives "ABCDE".
                        If UCase(Mid(CliFor_GN5, 1, 3)) = "GN " Or UCase(Mid(CliFor_GN5, 1, 8)) = "BRINEBEX" Then
                            CodCliefor_GN3 = "UGN"
                        Else
                            CodCliefor_GN3 = UCase(Mid(CliFor_GN5, 1, 5))
                        End If



                        Dim COD_ATTIVIT As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 1, ";"), VariantType.String)
                        Dim Indi As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 6, ";"), VariantType.String) ' NOT NULL
                        Dim ZIP As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 7, ";"), VariantType.String)
                        Dim CITTA As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 8, ";"), VariantType.String)
                        Dim PROV As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 9, ";"), VariantType.String)
                        Dim Tele1 As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 10, ";"), VariantType.String)
                        Dim Tele2 As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 11, ";"), VariantType.String)
                        ' Handles two numbers packed into both phone columns. For
                        ' "01234567890,09876543210" (23 characters, comma at position 12), Tele1
                        ' becomes "01234567890" and Tele2 becomes "09876543210".
                        If Tele1 = Tele2 And Tele1.Length > 18 And Mid(Tele1, 12, 1) = "," Then
                            Tele1 = Mid(Tele1, 1, 11)
                            Tele2 = Mid(Tele2, 13)
                        End If

                        Dim TTFAX As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 12, ";"), VariantType.String)
                        Dim CodiceFiscale As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 13, ";"), VariantType.String)
                        Dim P_I As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 14, ";"), VariantType.String)

                        Dim EMAIL As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 15, ";"), VariantType.String)
                        Dim EMAIL_FATT_CLI As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 16, ";"), VariantType.String)
                        Dim EMAIL_FATT_FOR As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 17, ";"), VariantType.String)
                        Dim EMAIL_ORD_CLI As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 18, ";"), VariantType.String)
                        Dim EMAIL_ORD_FOR As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 19, ";"), VariantType.String)

                        Dim CONTATTO1 As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 20, ";"), VariantType.String)
                        Dim POSIZIONE1 As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 21, ";"), VariantType.String)
                        Dim SKYPE As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 22, ";"), VariantType.String)

                        Dim WEBSITE As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 4, ";"), VariantType.String)

                        ' The PEC and the recipient code are extracted by tag from column 4, the
                        ' same column used below as CLIFOR.
                        Dim SITOWEB As String = GetTextFromTag(WEBSITE, "EFPEC") ' PEC
                        Dim DESTINATARIO As String = GetTextFromTag(WEBSITE, "EFCodId") ' COD_DEST_FAT-PA


                        Dim DATA_AGG As Date = Now.Date


                        ELAZI_InsertRec(CODICE_CLIENTE, DescriCliente, Indi, ZIP, CITTA, PROV, TTFAX, CodiceFiscale, Tele1, Tele2, P_I, EMAIL, EMAIL_ORD_FOR, CONTATTO1, POSIZIONE1, EMAIL_FATT_CLI, EMAIL_FATT_FOR, EMAIL_ORD_CLI, SKYPE, CodCliefor_GN3, DATA_AGG, SITOWEB, DESTINATARIO, False)


                        ' Inserisco anche il campo AC_NOTE in CTATTACT_COD - filtro commerce su Prefisso

                        If CodCliefor_GN3 = "UGN" Then

                            Dim CLIFOR As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 4, ";"), VariantType.String)
                            Dim NOTE As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 25, ";"), VariantType.String)
                            Dim CampiPers As String = Conv(CampoMemoRigaColonna(TestoRiga, 1, 26, ";"), VariantType.String)

                            ' The link number comes from characters 5 to 9 of the notes column, so
                            ' characters "00042" give 42. If that yields 0 or 1000 or more,
                            ' characters 5 to 9 of the custom-fields column are used instead, but
                            ' only when that column starts with "GN".
                            i = Conv(Mid(NOTE, 5, 5), VariantType.Integer)

                            If i = 0 Or i >= 1000 Then
                                If UCase(Mid(CampiPers, 1, 2)) = "GN" Then
                                    i = Conv(Mid(CampiPers, 5, 5), VariantType.Integer)
                                End If
                            End If

                            ' Only numbers below 1000 are linked. Index 1000 is therefore never
                            ' filled in MyNew.
                            If i < 1000 Then
                                ' MyNew(i) is written once, so the first qualifying line in
                                ' reverse file order wins. When the database gave a value for this
                                ' number, only the line whose code matches the first line of
                                ' MySc(i), ignoring case, qualifies. Otherwise the current code
                                ' always matches itself.
                                If MyNew(i) = "" Then
                                    Dim MyScFinal As String = CODICE_CLIENTE
                                    If MySc(i) <> "" Then
                                        MyScFinal = RigaCampoMemo(MySc(i), 1)
                                    End If

                                    If UCase(CODICE_CLIENTE) = UCase(MyScFinal) Then
                                        Dim nnn As Integer = 0

                                        ' Finds the position of the first "-" within the first 50
                                        ' characters of CLIFOR. If no dash is found, nnn ends at
                                        ' 51 and is reset to 1, so no prefix is added to Jolly7.
                                        For nnn = 1 To 50
                                            If Mid(CLIFOR, nnn, 1) = "-" Then Exit For
                                        Next nnn

                                        If nnn > 40 Then nnn = 1


                                        ' For CLIFOR "ABC-Rest", nnn is 4. Jolly7 becomes the
                                        ' 6-character activity code plus "-ABC", and Jolly9 takes
                                        ' "Rest" after the dash.
                                        Dim Jolly7 As String = ConvSSFixedLength(COD_ATTIVIT, 6)
                                        If nnn > 1 Then Jolly7 = Jolly7 & "-" & Mid(CLIFOR, 1, nnn - 1)

                                        Dim Jolly8 As String = CliFor_GN5
                                        Jolly8 = Jolly8.Replace("GN PRO ", "")
                                        Jolly8 = Jolly8.Replace("GN START ", "")
                                        ' After the prefixes are removed, a value like "1200XYZ",
                                        ' with "00" at positions 3 and 4, becomes "1.2XYZ". The
                                        ' customer code is then appended after a dash.
                                        If Mid(Jolly8, 3, 2) = "00" Then
                                            Jolly8 = Mid(Jolly8, 1, 1) & "." & Mid(Jolly8, 2, 1) & Mid(Jolly8, 5)
                                        End If
                                        Jolly8 = Jolly8 & "-" & CODICE_CLIENTE

                                        ' Three characters of the activity code, the colon and 46
                                        ' characters make exactly 50. The comparison from
                                        ' character 5 in the write-back loop relies on this
                                        ' layout.
                                        Dim Jolly9 As String = Mid(COD_ATTIVIT, 4, 3) & ":" & ConvSSFixedLength(Mid(CLIFOR, nnn + 1), 46)
                                        Dim RigaActivity As String = ConvSSFixedLength(COD_ATTIVIT, 6) & "-" & Mid(Jolly8, 1, 8) & "-" & CLIFOR

                                        ' The widths 50, 50, 50 and 250 must match the Mid offsets
                                        ' 1, 51, 101 and 151 used when the record is unpacked in
                                        ' the final loop.
                                        MyNew(i) = ConvSSFixedLength(Jolly7, 50) & ConvSSFixedLength(Jolly8, 50) & ConvSSFixedLength(Jolly9, 50) & ConvSSFixedLength(RigaActivity, 250)
                                    End If
                                End If


                                ' This step runs independently of MyNew. Every other code met for
                                ' a number that already has a database value is appended on its
                                ' own line, marked "*NEW*", and each code is appended at most
                                ' once.
                                If MySc(i) <> "" Then
                                    If InStr(MySc(i), CODICE_CLIENTE) > 0 Then
                                        ' Già inserito
                                    Else


                                        MySc(i) = MySc(i) & vbCrLf & "*NEW* " & CODICE_CLIENTE


                                    End If
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' A failing line is reported with its code, and processing continues with the
                    ' previous line of the file.
                    Messaggio("Errore su" & CODICE_CLIENTE)
                End Try
            Next NumRiga
        Catch ex As Exception
            ' An error outside a single line, such as failing to read the file, ends the file
            ' pass. The final loop still runs on whatever was collected.
            Messaggio(ex.Message)
        End Try

        ' Verificare *NEW* 
        Dim ArrMy As New ArrayList
        ' Index 0 is never written back or reported.
        For i = 1 To 1000
            If MyNew(i) <> "" Then
                ' The number becomes a zero-padded 5-character code, for example 42 gives "00042".
                ' That code identifies both the Anag record and the activity file name.
                Dim codi As String = ConvNSConZero(i, 5)
                Dim myAnag As Anag = New Anag(codi)
                If myAnag.Exist Then

                    myAnag.Jolly.J7 = Mid(MyNew(i), 1, 50)
                    myAnag.Jolly.J8 = Mid(MyNew(i), 51, 50)

                    ' The previous J9 moves to J10 before the new value is stored. This keeps one
                    ' step of history.
                    myAnag.Jolly.J10 = myAnag.Jolly.J9
                    myAnag.Jolly.J9 = Mid(MyNew(i), 101, 50)

                    ' If the parts after the "xxx:" prefix are equal, the value has not changed,
                    ' and the first character of J10 is replaced with "*" to mark this.
                    If Mid(myAnag.Jolly.J9, 5) = Mid(myAnag.Jolly.J10, 5) Then
                        myAnag.Jolly.J10 = "*" & Mid(myAnag.Jolly.J10, 2)
                    End If
                    myAnag.Salva(True)
                End If


                ' The activity line is appended even when no Anag exists for that code, so
                ' repeated runs add repeated lines.
                Dim MyRec As String = GetPath_Archivio("GNUSER") & "\ACTIVITY_" & ConvNSConZero(i, 5) & ".TXT"

                ClsB_Base.IO.IOWriteTextFile_Append(MyRec, Mid(MyNew(i), 151, 250))
            End If
            If InStr(MySc(i), "*NEW*") > 0 Then
                ArrMy.Add(CStr(i) & " - " & MySc(i) & vbCrLf & vbCrLf)
            End If
        Next i


        ' The report file is written only when at least one number gained a "*NEW*" code.
        If ArrMy.Count > 0 Then
            ClsB_Base.IO.IOWriteTextFile("C:\_DA FARE\NEW_AZIE.TXT", ArrMy)
            Messaggio("Nuove Aziende Multi in " & "C:\_DA FARE\NEW_AZIE.TXT")
        End If
    End Sub

    Public Sub POPOLA_CRM_COMMERCIALE_GetFromDB()
        ' The ELAZI_DB file is copied to a fixed path before the loop runs.
        ClsB_Base.IO.IOFileCopy(POPOLA_CRM_COMMERCIALE.ELAZI_DB, "C:\_DA FARE\ELENCO_IMPRESE.mdb")
        ' Eseguo le attività
        Try

            ' Prendo tutti i dati dal Database ELENCO_IMPRESE.mdb (da accessw)
            Dim MySql As String = "SELECT AN_COD FROM AN_ANAG"
            Dim MyReader As New DBReader
            MyReader.Open("", Nothing, MySql)
            While MyReader.Read()
                Dim CODICE_CLIENTE As String = MyReader.FieldValue("AN_COD").ToString() ' NOT NULL
                ' Each code read from AN_ANAG loads its Anag, and all the inserted values come
                ' from that object.
                Dim MyAnag As New Anag(CODICE_CLIENTE)
                ' DescriCliente is declared outside the Try so the error message can show it. If
                ' the failure happens before it is set, the message shows it empty.
                Dim DescriCliente As String = ""

                Try
                    DescriCliente = Conv(Conv(MyAnag.DatiAnag.RagSoc, VariantType.String) + " " + Conv(MyAnag.DatiAnag.RagSoc2, VariantType.String), VariantType.String) ' NOT NULL

                    Dim Indi As String = Conv(Conv(MyAnag.DatiAnag.Indi, VariantType.String) + " " + Conv(MyAnag.DatiAnag.Indi2, VariantType.String), VariantType.String) ' NOT NULL
                    Dim ZIP As String = Conv(MyAnag.DatiAnag.Zip, VariantType.String)
                    Dim CITTA As String = Conv(MyAnag.DatiAnag.Com, VariantType.String)
                    Dim PROV As String = Conv(MyAnag.DatiAnag.Prov, VariantType.String)
                    Dim Naz As String = Conv(MyAnag.DatiAnag.Naz, VariantType.String)
                    Dim Tele1 As String = Conv(MyAnag.DatiAnag.Telefono, VariantType.String)
                    Dim Tele2 As String = Conv(MyAnag.DatiAnag.Fax, VariantType.String)
                    Dim P_I As String = Conv(MyAnag.PartitaIva, VariantType.String)
                    Dim CodiceFiscale As String = Conv(MyAnag.CodFiscale, VariantType.String)

                    Dim EMAIL As String = Conv(MyAnag.DatiAnag.EMail, VariantType.String)
                    ' The main address is kept only if ControllaEmail accepts it.
                    If ControllaEmail(EMAIL) = False Then EMAIL = ""
                    Dim EMail_X As String = ""

                    Dim VetEmail(3) As String

                    VetEmail(0) = Conv(MyAnag.EmailFattCli, VariantType.String)
                    VetEmail(1) = Conv(MyAnag.EmailFattFor, VariantType.String)
                    VetEmail(2) = Conv(MyAnag.EmailOrdCli, VariantType.String)
                    VetEmail(3) = Conv(MyAnag.EmailOrdFor, VariantType.String)

                    ' Each valid extra address is appended after a ";". For example, main "a@x"
                    ' plus a valid billing address "b@y" gives "a@x;b@y". If the main address was
                    ' rejected, the result starts with ";".
                    For Each EMail_X In VetEmail
                        If ControllaEmail(EMail_X) = False Then EMail_X = ""
                        If EMail_X <> "" Then
                            EMAIL = EMAIL & ";" & EMail_X
                        End If
                    Next

                    Dim CONTATTO1 As String = Conv(MyAnag.Referente, VariantType.String)
                    Dim SKYPE As String = Conv(MyAnag.Skype, VariantType.String) ' Converti in NS
                    Dim SITOWEB As String = Conv(MyAnag.DatiAnag.Web, VariantType.String) ' Converti in NS

                    Dim AZ_INDIPROV As String = ""
                    ' The secondary address is built only when its first address line is not
                    ' empty. The format is "Indi Indi2, Zip Com Prov Naz".
                    If Conv(MyAnag.DatiAnagSL.Indi, VariantType.String) <> "" Then

                        AZ_INDIPROV = AZ_INDIPROV + Conv(MyAnag.DatiAnagSL.Indi, VariantType.String) _
                            + " " + Conv(MyAnag.DatiAnagSL.Indi2, VariantType.String) + ", "
                        AZ_INDIPROV = AZ_INDIPROV + Conv(MyAnag.DatiAnagSL.Zip, VariantType.String) _
                            + " " + Conv(MyAnag.DatiAnagSL.Com, VariantType.String) _
                            + " " + Conv(MyAnag.DatiAnagSL.Prov, VariantType.String) _
                            + " " + Conv(MyAnag.DatiAnagSL.Naz, VariantType.String)
                        AZ_INDIPROV = Conv(AZ_INDIPROV, VariantType.String)
                    End If
                    Dim AZ_SETTORE As String = Conv(MyAnag.Settore, VariantType.String) ' Converti in NS
                    Dim ATTIVITA As String = Conv(MyAnag.DescrAtt, VariantType.String) ' Converti in NS
                    Dim DIMENSAZIENDA As String = Conv(MyAnag.DimensioniAtt, VariantType.String) ' Converti in NS


                    ' The owner value is "G" followed by the current company name.
                    Dim AZ_TITOLARE As String = "G" & COMPANY_NAME

                    Dim DATA_AGG As Date = Now.Date

                    Dim EMAIL_FATT_CLI As String = Conv(MyAnag.EmailFattCli, VariantType.String)
                    Dim DESTINATARIO As String = Conv(MyAnag.CodDestinatarioFatturaPA, VariantType.String)


                    ELAZI_InsertRec(DescriCliente, Indi, ZIP, CITTA, PROV, Naz, Tele1, Tele2, P_I, CodiceFiscale, EMAIL, CONTATTO1, SKYPE, SITOWEB, AZ_INDIPROV, AZ_SETTORE, ATTIVITA, DIMENSAZIENDA, "", AZ_TITOLARE, DATA_AGG, EMAIL_FATT_CLI, DESTINATARIO, False)

                Catch ex As Exception
                    ' A failing record is reported by description, and the loop moves on to the
                    ' next code.
                    Messaggio("Errore su" & DescriCliente)
                End Try
            End While
            MyReader.Close() : MyReader = Nothing
        Catch ex As Exception
            Messaggio(ex.Message)
        End Try
    End Sub

End Module
