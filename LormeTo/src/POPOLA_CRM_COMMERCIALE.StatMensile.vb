' Builds a yearly per-customer statistic from semicolon-separated log files: each line of each
' file in a folder is parsed, its identifying key normalised, and counts are accumulated per key
' by month and by up to seven distinct values of one user field. Parsing and aggregation share a
' keyed Collection of AAA_PrmStat records plus an ArrayList that remembers each key once, in order
' of first sighting. After all files are read the keys are sorted, and for each one a CSV line is
' collected and a row is inserted into CRM_STATMENSILE over a single connection. The CSV lines are
' then written to one file, and the connection is disposed in a Finally block.
Imports ClsB_Base

Partial Public Module POPOLA_CRM_COMMERCIALE


    ''' <summary>
    ''' NomeCart is the folder to scan and Anno the year whose lines are counted; lines of other
    ''' years still create a record for their key and refresh its latest-line data, so such keys are
    ''' written out with every month at zero.
    ''' </summary>
    Public Sub POPOLA_CRM_STATMENSILE_GetStats(NomeCart As String, Anno As Integer)
        Dim cursore As New ArrayList
        Dim Ris2 As New Collection
        ClearCollection(Ris2)
        ' The connection is opened before any file is read and released only by the Finally at the
        ' end, so the early Exit Sub further down still disposes it.
        Dim cn As Object = DBFunct.ApriConnection(ELAZI_CS())
        Try

        Dim ListaFil() As String
        Dim NomeFile As String
        Dim Riga As String
        Dim R() As String
        Dim NomeAz As String
        Dim Replay As String
        Dim DataCall As Date
        Dim Az_DB As String
        Dim U As String
        Dim U_LetteraConsulenza As String
        Dim Posiz As Integer
        Try


            ' Listing and reading run inside this inner Try: a failure here is caught below and
            ' ends the run, while failures on a single line are caught per line.
            ListaFil = IO.IOGetFileList(NomeCart, "")
            NomeFile = ""
            For Each NomeFile In ListaFil
                Riga = ""
                ' Each file is read whole into an array of lines before they are parsed one by
                ' one.
                R = IO.IOReadTextFile(NomeFile, False)
                For Each Riga In R
                    Try
                        ' The replaced text contains a semicolon that would split one value into
                        ' two fields; joining it keeps every later field at its expected column
                        ' number.
                        Riga = Riga.Replace("-CSWS;SERVICE", "-CSWS SERVICE")
                        ' Default layout: field 1 is the name, field 12 the call date, field 5 the
                        ' database info, field 15 the user and field 4 the key; fields are
                        ' numbered from 1 and underscores are dropped from the name.
                        NomeAz = Conv(CampoMemoRigaColonna(Riga, 1, 1, ";"), VariantType.String, "")
                        NomeAz = NomeAz.Replace("_", "")
                        DataCall = Conv(CampoMemoRigaColonna(Riga, 1, 12, ";"), VariantType.Date, "")
                        Az_DB = Conv(CampoMemoRigaColonna(Riga, 1, 5, ";"), VariantType.String, "")
                        U = Conv(CampoMemoRigaColonna(Riga, 1, 15, ";"), VariantType.String, "")
                        U_LetteraConsulenza = UCase(Conv(CampoMemoRigaColonna(Riga, 1, 4, ";"), VariantType.String, ""))

                        ' Lines whose first field, after underscore removal, starts with 24 to 30
                        ' use a different layout, so every value read above is taken again from
                        ' other columns.
                        Select Case Mid(NomeAz, 1, 2)
                            Case "24", "25", "26", "27", "28", "29", "30"
                                ' Alternate layout: name from field 2, date from the first six
                                ' characters of field 1, database info from field 4, user from
                                ' field 27, and key from field 10, or from field 11 when field 10
                                ' is empty.
                                NomeAz = Conv(CampoMemoRigaColonna(Riga, 1, 2, ";"), VariantType.String, "")
                                NomeAz = NomeAz.Replace("_", "")

                                Replay = Conv(CampoMemoRigaColonna(Riga, 1, 1, ";"), VariantType.String, "")
                                DataCall = ConvAAMMGG_D(Mid(Replay, 1, 6))
                                Az_DB = Conv(CampoMemoRigaColonna(Riga, 1, 4, ";"), VariantType.String, "")
                                U = Conv(CampoMemoRigaColonna(Riga, 1, 27, ";"), VariantType.String, "")
                                U_LetteraConsulenza = Conv(CampoMemoRigaColonna(Riga, 1, 10, ";"), VariantType.String, "")
                                If U_LetteraConsulenza = "" Then
                                    U_LetteraConsulenza = Conv(CampoMemoRigaColonna(Riga, 1, 11, ";"), VariantType.String, "")
                                End If

                        End Select

                        'SE C'è IL NOME  TRONCO ALLA PRIMA VIRGOLA
                        Posiz = InStr(U_LetteraConsulenza, ",")
                        ' Both branches keep the text after the first comma, e.g.
                        ' "ABC,IT01234567890" becomes "IT01234567890".
                        If Posiz = 1 Then
                            U_LetteraConsulenza = Mid(U_LetteraConsulenza, 2)
                        ElseIf Posiz > 0 Then
                            U_LetteraConsulenza = Mid(U_LetteraConsulenza, Posiz + 1)
                        End If

                        ' Uppercasing here covers the alternate layout, whose key was not
                        ' uppercased when read, so one key from both layouts lands on the same
                        ' record.
                        U_LetteraConsulenza = UCase(U_LetteraConsulenza)

                        ' Continuing the example, a leading "IT" is removed and then one leading
                        ' space, leaving "01234567890".
                        If Mid(U_LetteraConsulenza, 1, 2) = "IT" Then
                            U_LetteraConsulenza = Mid(U_LetteraConsulenza, 3)
                        End If
                        If Mid(U_LetteraConsulenza, 1, 1) = " " Then
                            U_LetteraConsulenza = Mid(U_LetteraConsulenza, 2)
                        End If
                        ' Long keys are cut: exactly 22 characters keep the first 11, any other
                        ' length above 16 keeps the first 16 (an 18-character key becomes 16
                        ' characters); keys of 16 or fewer are left as they are.
                        If U_LetteraConsulenza.Length > 16 Then
                            If U_LetteraConsulenza.Length = 22 Then
                                U_LetteraConsulenza = Mid(U_LetteraConsulenza, 1, 11)
                            Else
                                U_LetteraConsulenza = Mid(U_LetteraConsulenza, 1, 16)
                            End If

                        End If
                        ' A fresh default record serves a new key; for a known key it is replaced
                        ' by the stored one, which is taken out of the collection and added back
                        ' once updated, at the end of this block.
                        Dim R2 As New AAA_PrmStat
                        R2.SetDefault()
                        ' Collection key lookups ignore case; the key is already uppercased, so
                        ' this only matters for keys that differ otherwise.
                        If Ris2.Contains(U_LetteraConsulenza) Then
                            R2 = Ris2(U_LetteraConsulenza)
                            Ris2.Remove(U_LetteraConsulenza)
                        Else
                            ' The key list gets each distinct key once, on first sighting, and
                            ' after sorting it drives the output order.
                            cursore.Add(U_LetteraConsulenza)
                        End If
                        ' Only a strictly later date replaces the stored name, raw line and
                        ' database info, so these describe the latest-dated line of the key across
                        ' all years; on a tie the line read first is kept.
                        If DataCall > R2.DataUltColl Then
                            R2.NomeAz = NomeAz
                            R2.Riga = Riga
                            R2.DataUltColl = DataCall
                            R2.InfoDB = Az_DB
                        End If


                        ' Only lines of the requested year are counted; the month, 1 to 12,
                        ' indexes NColl directly.
                        If DataCall.Year = Anno Then


                            R2.NColl(DataCall.Month) += 1

                            ' Each user value is matched against seven slots in order: a slot is
                            ' first compared for an equal name and, if it differs and is empty,
                            ' taken with count 1. E.g. users A, B, A give U1 = A(2) and U2 = B(1).
                            ' An empty user value equals an empty slot name, so it is counted
                            ' there without filling the name.
                            Dim StatoU As Boolean = False
                            If Not StatoU Then
                                If Conv(U, VariantType.String, "") = Conv(R2.U1_Nome, VariantType.String, "") Then
                                    R2.U1_NAcc += 1
                                    StatoU = True
                                Else
                                    If Conv(R2.U1_Nome, VariantType.String, "") = "" Then
                                        R2.U1_Nome = Conv(U, VariantType.String, "")
                                        R2.U1_NAcc = 1
                                        StatoU = True
                                    End If
                                End If
                            End If

                            If Not StatoU Then
                                If Conv(U, VariantType.String, "") = Conv(R2.U2_Nome, VariantType.String, "") Then
                                    R2.U2_NAcc += 1
                                    StatoU = True
                                Else
                                    If Conv(R2.U2_Nome, VariantType.String, "") = "" Then
                                        R2.U2_Nome = Conv(U, VariantType.String, "")
                                        R2.U2_NAcc = 1
                                        StatoU = True

                                    End If
                                End If
                            End If

                            If Not StatoU Then
                                If Conv(U, VariantType.String, "") = Conv(R2.U3_Nome, VariantType.String, "") Then
                                    R2.U3_NAcc += 1
                                    StatoU = True
                                Else
                                    If Conv(R2.U3_Nome, VariantType.String, "") = "" Then
                                        R2.U3_Nome = Conv(U, VariantType.String, "")
                                        R2.U3_NAcc = 1
                                        StatoU = True

                                    End If
                                End If
                            End If

                            If Not StatoU Then
                                If Conv(U, VariantType.String, "") = Conv(R2.U4_Nome, VariantType.String, "") Then
                                    R2.U4_NAcc += 1
                                    StatoU = True
                                Else
                                    If Conv(R2.U4_Nome, VariantType.String, "") = "" Then
                                        R2.U4_Nome = Conv(U, VariantType.String, "")
                                        R2.U4_NAcc = 1
                                        StatoU = True

                                    End If
                                End If
                            End If

                            If Not StatoU Then
                                If Conv(U, VariantType.String, "") = Conv(R2.U5_Nome, VariantType.String, "") Then
                                    R2.U5_NAcc += 1
                                    StatoU = True
                                Else
                                    If Conv(R2.U5_Nome, VariantType.String, "") = "" Then
                                        R2.U5_Nome = Conv(U, VariantType.String, "")
                                        R2.U5_NAcc = 1
                                        StatoU = True

                                    End If
                                End If
                            End If

                            If Not StatoU Then
                                If Conv(U, VariantType.String, "") = Conv(R2.U6_Nome, VariantType.String, "") Then
                                    R2.U6_NAcc += 1
                                    StatoU = True
                                Else
                                    If Conv(R2.U6_Nome, VariantType.String, "") = "" Then
                                        R2.U6_Nome = Conv(U, VariantType.String, "")
                                        R2.U6_NAcc = 1
                                        StatoU = True

                                    End If
                                End If
                            End If

                            If Not StatoU Then
                                If Conv(U, VariantType.String, "") = Conv(R2.U7_Nome, VariantType.String, "") Then
                                    R2.U7_NAcc += 1
                                    StatoU = True
                                Else
                                    If Conv(R2.U7_Nome, VariantType.String, "") = "" Then
                                        R2.U7_Nome = Conv(U, VariantType.String, "")
                                        R2.U7_NAcc = 1
                                        StatoU = True

                                    End If
                                End If
                            End If

                            ' Once all seven slots hold other names, the line is counted only
                            ' under the Altri total.
                            If Not StatoU Then
                                R2.UAltri_NAcc += 1
                            End If
                        End If

                        ' Adding back after the Remove above avoids a duplicate-key error; the
                        ' record is stored under the normalised key.
                        Ris2.Add(R2, U_LetteraConsulenza)
                    Catch ex As Exception
                        ' Any exception on a single line is swallowed and the loop moves on to the
                        ' next line.
                        Dim s As String = ""
                    End Try
                Next
            Next

        Catch ex As Exception
            ' A failure while listing or reading files stops the run: nothing is inserted or
            ' written, so no partial year is stored as if complete.
            Messaggio("Errore su " + NomeCart + ": " + ex.Message, "", True, False, False)
            ' Exit Sub still runs the outer Finally, so the connection is disposed on this path
            ' too.
            Exit Sub
        End Try
        ' Sorting the key strings fixes the order of both the CSV lines and the inserts.
        cursore.Sort()


        Dim CSV As New ArrayList
        Dim CodAz As String
        Dim strSQL As String

        CSV.Clear()

        For Each CodAz In cursore

            Dim DoRecord As Boolean = True

            ' The record is fetched by the same normalised key used while aggregating.
            Dim R2 As AAA_PrmStat = Ris2(CodAz)

            ' The note lists each slot with a count as name(count), then Altri(n), e.g.
            ' "A(3),B(1),Altri(2)"; the trailing comma is trimmed below and a key with no counts
            ' gets an empty note.
            Dim strNOTESTAT As String = ""
            If R2.U1_NAcc > 0 Then
                strNOTESTAT += Conv(R2.U1_Nome, VariantType.String, "") + "(" + Conv(R2.U1_NAcc, VariantType.String, "") + "),"
            End If
            If R2.U2_NAcc > 0 Then
                strNOTESTAT += Conv(R2.U2_Nome, VariantType.String, "") + "(" + Conv(R2.U2_NAcc, VariantType.String, "") + "),"
            End If
            If R2.U3_NAcc > 0 Then
                strNOTESTAT += Conv(R2.U3_Nome, VariantType.String, "") + "(" + Conv(R2.U3_NAcc, VariantType.String, "") + "),"
            End If
            If R2.U4_NAcc > 0 Then
                strNOTESTAT += Conv(R2.U4_Nome, VariantType.String, "") + "(" + Conv(R2.U4_NAcc, VariantType.String, "") + "),"
            End If
            If R2.U5_NAcc > 0 Then
                strNOTESTAT += Conv(R2.U5_Nome, VariantType.String, "") + "(" + Conv(R2.U5_NAcc, VariantType.String, "") + "),"
            End If
            If R2.U6_NAcc > 0 Then
                strNOTESTAT += Conv(R2.U6_Nome, VariantType.String, "") + "(" + Conv(R2.U6_NAcc, VariantType.String, "") + "),"
            End If
            If R2.U7_NAcc > 0 Then
                strNOTESTAT += Conv(R2.U7_Nome, VariantType.String, "") + "(" + Conv(R2.U7_NAcc, VariantType.String, "") + "),"
            End If
            If R2.UAltri_NAcc > 0 Then
                strNOTESTAT += "Altri(" + Conv(R2.UAltri_NAcc, VariantType.String, "") + "),"
            End If

            If strNOTESTAT.Length > 0 Then
                strNOTESTAT = Mid(strNOTESTAT, 1, strNOTESTAT.Length - 1)
            End If

            ' The CSV line holds key, name, database info, the twelve monthly counts and the note,
            ' each followed by a semicolon, then the raw latest line, which brings its own
            ' semicolons.
            Dim strNotRec As String = ""
            strNotRec += Conv(CodAz, VariantType.String, "") + ";"
            strNotRec += Conv(R2.NomeAz, VariantType.String, "") + ";"
            strNotRec += Conv(R2.InfoDB, VariantType.String, "") + ";"
            strNotRec += Conv(R2.NColl(1), VariantType.String, "") + ";"
            strNotRec += Conv(R2.NColl(2), VariantType.String, "") + ";"
            strNotRec += Conv(R2.NColl(3), VariantType.String, "") + ";"
            strNotRec += Conv(R2.NColl(4), VariantType.String, "") + ";"
            strNotRec += Conv(R2.NColl(5), VariantType.String, "") + ";"
            strNotRec += Conv(R2.NColl(6), VariantType.String, "") + ";"
            strNotRec += Conv(R2.NColl(7), VariantType.String, "") + ";"
            strNotRec += Conv(R2.NColl(8), VariantType.String, "") + ";"
            strNotRec += Conv(R2.NColl(9), VariantType.String, "") + ";"
            strNotRec += Conv(R2.NColl(10), VariantType.String, "") + ";"
            strNotRec += Conv(R2.NColl(11), VariantType.String, "") + ";"
            strNotRec += Conv(R2.NColl(12), VariantType.String, "") + ";"

            strNotRec += strNOTESTAT + ";"
            strNotRec += R2.Riga + ";"
            CSV.Add(strNotRec)
            ' Values line up with columns as: key to CodFis, name to Ragsoc, the note to Utenti,
            ' the database info to NoteStat, an empty string to Blob and today's date without time
            ' to DataIns.
            strSQL = "INSERT INTO CRM_STATMENSILE (CodFis,Anno,Ragsoc,N1,N2,N3,N4,N5,N6,N7,N8,N9,N10,N11,N12,Utenti,NoteStat,Blob,DataIns) VALUES ("
            strSQL += DBFunct.ConvertSQL(CodAz, "System.String", False) + ", "
            strSQL += DBFunct.ConvertSQL(Anno, "System.Integer", False) + ", "
            strSQL += DBFunct.ConvertSQL(R2.NomeAz, "System.String", False) + ", "
            strSQL += DBFunct.ConvertSQL(R2.NColl(1), "System.Integer", False) + ", "
            strSQL += DBFunct.ConvertSQL(R2.NColl(2), "System.Integer", False) + ", "
            strSQL += DBFunct.ConvertSQL(R2.NColl(3), "System.Integer", False) + ", "
            strSQL += DBFunct.ConvertSQL(R2.NColl(4), "System.Integer", False) + ", "
            strSQL += DBFunct.ConvertSQL(R2.NColl(5), "System.Integer", False) + ", "
            strSQL += DBFunct.ConvertSQL(R2.NColl(6), "System.Integer", False) + ", "
            strSQL += DBFunct.ConvertSQL(R2.NColl(7), "System.Integer", False) + ", "
            strSQL += DBFunct.ConvertSQL(R2.NColl(8), "System.Integer", False) + ", "
            strSQL += DBFunct.ConvertSQL(R2.NColl(9), "System.Integer", False) + ", "
            strSQL += DBFunct.ConvertSQL(R2.NColl(10), "System.Integer", False) + ", "
            strSQL += DBFunct.ConvertSQL(R2.NColl(11), "System.Integer", False) + ", "
            strSQL += DBFunct.ConvertSQL(R2.NColl(12), "System.Integer", False) + ", "
            strSQL += DBFunct.ConvertSQL(strNOTESTAT, "System.String", False) + ", "
            strSQL += DBFunct.ConvertSQL(R2.InfoDB, "System.String", False) + ", "
            strSQL += DBFunct.ConvertSQL("", "System.String", False) + ", "
            strSQL += DBFunct.ConvertSQL(Now.Date, "System.DateTime", False) + ") "


            ' This code does not look for rows already stored for the same year, so loading a year
            ' twice inserts its keys again.
            Dim Ris As Long = DBFunct.ExecuteSQL(strSQL, Nothing, "", cn, False, False, 0, -1, False, Nothing, "", True, False)
            ' A nonzero result is taken as a failed insert: a message names the record and asks to
            ' delete the year's rows before reloading, and the loop carries on with the next key.
            If Ris Then
                Messaggio(Traduci("Inserimento Non riuscito", GlobalLanguage.Corrente, True, True, False) + " : " + R2.NomeAz + ". PRIMA DI RICARICARE ELIMINARE TUTTI I RECORD DELL'ANNO " & Anno, "", True, False, False)
            End If
        Next

        ' The name is the folder path plus "_", the year and ".csv", so the file lands beside the
        ' folder rather than inside it; it holds every key, including those whose insert failed.
        Dim NomeNuovoFile As String = NomeCart & "_" & Anno & ".csv"
        IO.IOWriteTextFile(NomeNuovoFile, CSV, False, False)
        Finally
            ' cn is typed Object, so it is disposed only when the returned connection implements
            ' IDisposable.
            If TypeOf cn Is IDisposable Then DirectCast(cn, IDisposable).Dispose()
        End Try

    End Sub

End Module
