' Prints a cash-basis VAT summary in two passes: first customer invoices (SC_TIPO 0, active
' cycle), then supplier invoices (SC_TIPO 1, passive cycle). For each due-date row flagged IVA per
' cassa and not suspended, it looks up the linked invoice and prints one detail row per line of
' the SC_IVAXCASSA_NOTE memo. While doing so it collects the distinct rate keys in AliqueAttive
' and sums amounts per cycle, state and key in CollTotali and CollTotaliPag. A closing summary
' page reads those collections back for each cycle and sorted key. StaFattIvaSosp_RIGA and the
' StaFattIvaSosp_ period dates are class fields, not locals.
Imports ClsB_Base
Imports LormeTo

Partial Public Class Contab_StampeElenchi
    Inherits DBClass

    ''' <summary>
    ''' Builds, prints or exports the whole report for the DaData–AData period; PDF is passed
    ''' through to printer setup and to the final print call.
    ''' </summary>
    Public Sub RiepilogoFattIVAxCassa_Stampa(DaData As Date, AData As Date, _
                                             Optional NOTUSED_Preview As Boolean = True, _
                                             Optional PDF As Boolean = False)

        ' The period is kept in class fields before any header is printed, so it stays available
        ' outside this method's locals.
        StaFattIvaSosp_DaData = DaData
        StaFattIvaSosp_AData = AData

        Dim Title As String = "Stampa Riepilogo Fatture con Iva Per Cassa"
        Dim Subject As String = ""
        Subject += Traduci(Title, GlobalLanguage.Italiano) + vbCrLf

        '
        ' Nuova Stampa
        '
        Dim q As Object = Me.Stampa_DbClassSetPrinter(Printer.TypePrint.Text, PDF, , True, , Subject)
        ' When no printer object is returned, the method ends before any query; nothing is printed
        ' and no log entry is created.
        If q Is Nothing Then Exit Sub
        q.PDoc.DocumentName = Title

        '
        ' Prima Passata per Memorizzare le Aliquote
        '
        Dim AliqueAttive As New Collection
        Call ClearCollection(AliqueAttive)
        ' CollTotali holds the summed first memo column and CollTotaliPag the summed second
        ' column, both under the same composite key, so the two must always be updated together.
        Dim CollTotali As New Collection
        Dim CollTotaliPag As New Collection
        Call ClearCollection(CollTotali)
        Call ClearCollection(CollTotaliPag)
        Dim Key As String = ""
        Dim fatt As Integer
        Dim NomeFile As String = ""
        fatt = 0

        '
        ' Stampa per Ciclo Attivo / Passivo
        '
        For fatt = 0 To 1

            '
            ' Stampa Testata
            '
            Call RiepilogoFattIVAxCassa_Stampa_Testata(q, fatt)

            '
            ' Select Presenze nel periodo
            '
            Dim TABLE As String = "SC_SCADENZIARIO"
            TABLE = DBCreaJoin(TABLE, "AN_ANAG", "SC_SCADENZIARIO.SC_CLIFOR = AN_ANAG.AN_COD")
            TABLE = "FROM " & TABLE
            NomeFile = "SELECT SC_SCADENZIARIO.*, AN_ANAG.AN_RAGSOC " & TABLE

            NomeFile += " WHERE  "
            NomeFile += " ( "
            ' A row qualifies if it has a nonzero payment whose effective date falls in the
            ' period, or if its document date falls in the period, so both in-period invoices and
            ' older invoices paid now are read.
            NomeFile += " ( (SC_DATAEFFPAG Between " & CSQL(DaData, ConvSQL.Default) & " And  " & CSQL(AData, ConvSQL.Default) & ") AND (SC_IMPPAGATO <> 0) ) "
            NomeFile += " OR "
            NomeFile += " (SC_DATADOC Between " & CSQL(DaData, ConvSQL.Default) & " And  " & CSQL(AData, ConvSQL.Default) & ") "
            NomeFile += " )  "
            ' SC_TIPO is matched to the loop counter, so pass 0 reads customer rows and pass 1
            ' supplier rows.
            NomeFile += " AND SC_TIPO = " & CSQL(fatt, ConvSQL.Defaultgbl)
            NomeFile += " AND SC_IVAXCASSA = " & CSQL(True, ConvSQL.Bool)
            NomeFile += " AND SC_IVAINSOSPENSIONE = " & CSQL(False, ConvSQL.Bool)
            NomeFile += " ORDER BY SC_DATADOC "

            Dim TOTOKIMP As Double = 0
            Dim TOTOKIVA As Double = 0

            Dim r1 As New DBReader
            r1.Open("", Nothing, NomeFile)
            While r1.Read
                ' After more than 90 counted rows a new header is printed mid-list; the counter
                ' only grows by one per memo line printed below.
                If StaFattIvaSosp_RIGA > 90 Then
                    Call RiepilogoFattIVAxCassa_Stampa_Testata(q, fatt)
                End If
                Dim Ragsoc As String = Conv(r1.FieldValue("AN_RAGSOC"), VariantType.String)
                ' DataDocumento actually holds the effective payment date (SC_DATAEFFPAG), which
                ' later decides whether the payment falls inside the period.
                Dim DataDocumento As Date = Conv(r1.FieldValue("SC_DATAEFFPAG"), VariantType.Date)
                Dim Valuta As String = Conv(r1.FieldValue("SC_VALUTA"), VariantType.String)
                Dim Importo As Double = Conv(r1.FieldValue("SC_IMPORTO"), VariantType.Double)
                Dim ImportoPagato As Double = Conv(r1.FieldValue("SC_IMPPAGATO"), VariantType.Double)
                Dim IMPONIBILE As Double = Conv(r1.FieldValue("SC_IVAXCASSA_IMPONIBILE"), VariantType.Double)
                Dim IMPOSTA As Double = Conv(r1.FieldValue("SC_IVAXCASSA_IMPOSTA"), VariantType.Double)
                ' The rate starts as the ordinary rate and is replaced by the rate derived from
                ' tax/taxable only when that rate exceeds the ordinary rate minus 2. Example:
                ' ordinary 22, 21 on 100 gives 21 > 20, so 21 is used; 10 on 100 gives 10, so 22
                ' is kept.
                Dim PercIVA As Single = Gea.GetGBL_IVAORD()
                If IMPONIBILE > 0 And IMPOSTA > 0 Then
                    Dim IVACAL As Single = Arrotonda(IMPOSTA / IMPONIBILE * 100, 0.5)
                    '
                    ' Verifica se la Differenza rientra in
                    If IVACAL > PercIVA - 2 Then
                        PercIVA = IVACAL
                    End If
                End If
                Dim RifID As String = "*NO RifID*"
                ' This date stays as the sentinel when no invoice is found, and since it is
                ' earlier than any realistic DaData the row then lands in state 1.
                Dim RifData As Date = #1899-12-30#
                Dim Link As String = ""
                Dim Collg As String = ""
                If fatt = 0 Then
                    '  la Fattura è al Cliente
                    Dim RifFatt As Long = Conv(r1.FieldValue("SC_RIFFATT"), VariantType.Double)
                    Dim FattCli As FatturaClienti
                    FattCli = New FatturaClienti(0, False)
                    ' Link holds code (5), company name (13) and currency (3) as fixed-width text;
                    ' Collg holds the invoice's taxable, tax and total amounts, each 13 wide.
                    FattCli = New FatturaClienti(RifFatt, False)
                    If FattCli.Exist Then
                        RifID = Conv(CType(FattCli, Documenti).Num_Es.Serie, VariantType.String) + Conv(CType(FattCli, Documenti).Num_Es.Numero, VariantType.String) + Conv(CType(FattCli, Documenti).Num_Es.Ext, VariantType.String)
                        RifData = Conv(CType(FattCli, Documenti).Num_Es.Data, VariantType.Date)
                        Link = ""
                        Link += ConvSSFixedLength(Conv(CType(FattCli, Documenti).CliForFat, VariantType.String), 5) + " "
                        Link += ConvSSFixedLength(Conv(Ragsoc, VariantType.String), 13) + " "
                        Link += ConvSSFixedLength(Conv(CType(FattCli, Documenti).Valuta, VariantType.String), 3) + " "
                        Collg = ""
                        Collg += ConvNSFormat(CType(FattCli, Documenti).GetTotImpon(), 2, 13) + " "
                        Collg += ConvNSFormat(CType(FattCli, Documenti).GetTotImpos(), 2, 13) + " "
                        Collg += ConvNSFormat(CType(FattCli, Documenti).GetTotFat(), 2, 13) + " "
                        ' When the row has no stored taxable amount but its amount equals the
                        ' invoice total, the invoice's own totals and rate are used, with a zero
                        ' invoice rate falling back to the ordinary rate.
                        If IMPONIBILE = 0 And Conv(Importo, VariantType.Double) = Conv(CType(FattCli, Documenti).GetTotFat(), VariantType.Double) Then
                            IMPONIBILE = Conv(CType(FattCli, Documenti).GetTotImpon(), VariantType.Double)
                            IMPOSTA = Conv(CType(FattCli, Documenti).GetTotImpos(), VariantType.Double)
                            PercIVA = Gea.GetGBL_IVAORD()
                            If Conv(CType(FattCli, Documenti).Iva.PercIVA, VariantType.Single) <> 0 Then
                                PercIVA = Conv(CType(FattCli, Documenti).Iva.PercIVA, VariantType.Single)
                            End If
                        End If
                    Else
                        ' A missing invoice still prints: the Link column shows the reference
                        ' number and company name, and RifID stays "*NO RifID*".
                        Link = "# Manca ID " & CStr(RifFatt) & " di " & Ragsoc
                    End If
                Else
                    '  la Fattura è del Fornitore
                    Dim RifFatt As Long = Conv(r1.FieldValue("SC_RIFFATTFORN"), VariantType.Double)
                    Dim FattCli As FatturaFornitore
                    FattCli = New FatturaFornitore(0, False)
                    FattCli = New FatturaFornitore(RifFatt, False)
                    If FattCli.Exist Then
                        RifID = Conv(CType(FattCli, Documenti).Num_Es.Serie, VariantType.String) + Conv(CType(FattCli, Documenti).Num_Es.Numero, VariantType.String) + Conv(CType(FattCli, Documenti).Num_Es.Ext, VariantType.String)
                        RifData = Conv(CType(FattCli, Documenti).Num_Es.Data, VariantType.Date)
                        Link = ""
                        Link += ConvSSFixedLength(Conv(CType(FattCli, Documenti).CliForFat, VariantType.String), 5) + " "
                        Link += ConvSSFixedLength(Conv(Ragsoc, VariantType.String), 13) + " "
                        Link += ConvSSFixedLength(Conv(CType(FattCli, Documenti).Valuta, VariantType.String), 3)
                        Collg = ""
                        Collg += ConvNSFormat(CType(FattCli, Documenti).GetTotImpon(), 2, 13) + " "
                        Collg += ConvNSFormat(CType(FattCli, Documenti).GetTotImpos(), 2, 13) + " "
                        Collg += ConvNSFormat(CType(FattCli, Documenti).GetTotFat(), 2, 13) + " "
                        If IMPONIBILE = 0 And Conv(Importo, VariantType.Double) = Conv(CType(FattCli, Documenti).GetTotFat(), VariantType.Double) Then
                            IMPONIBILE = Conv(CType(FattCli, Documenti).GetTotImpon(), VariantType.Double)
                            IMPOSTA = Conv(CType(FattCli, Documenti).GetTotImpos(), VariantType.Double)
                            PercIVA = Gea.GetGBL_IVAORD()
                            If Conv(CType(FattCli, Documenti).Iva.PercIVA, VariantType.Single) <> 0 Then
                                PercIVA = Conv(CType(FattCli, Documenti).Iva.PercIVA, VariantType.Single)
                            End If
                        End If
                    Else
                        Link = "# Manca ID " & CStr(RifFatt) & " di " & Ragsoc
                    End If
                End If
                Dim NOTE As String = Conv(r1.FieldValue("SC_IVAXCASSA_NOTE"), VariantType.String)
                Dim NUMRIGHE As Integer = NRigheCampoMemo(NOTE)
                ' An empty memo, or a single line starting "0;", is replaced by one synthesized
                ' line. Example: taxable 100, tax 22, rate 22 gives "100;22;22;0;;", read below as
                ' IND 100, IMPON 22, ALIQ 22, IMPOS 0, no exemption.
                If NOTE = "" Or NUMRIGHE = 1 And Mid(NOTE, 1, 2) = "0;" Then
                    Dim strNOTE As String = ""
                    strNOTE += Conv(IMPONIBILE, VariantType.String)
                    strNOTE += ";"
                    strNOTE += Conv(IMPOSTA, VariantType.String)
                    strNOTE += ";"
                    strNOTE += Conv(PercIVA, VariantType.String)
                    strNOTE += ";0;;"
                    NOTE = strNOTE
                End If
                Dim NrRighe As Integer = NRigheCampoMemo(NOTE)
                Dim r As Integer = 0
                For r = 1 To NrRighe
                    ' Each memo line is handled on its own; an exception abandons the rest of that
                    ' line, including any steps not yet done, and the loop goes on to the next
                    ' line.
                    Try
                        Dim IND As Double = Conv(CampoMemoRigaColonna(NOTE, r, 1, ";"), VariantType.Double)
                        Dim IMPON As Double = Conv(CampoMemoRigaColonna(NOTE, r, 2, ";"), VariantType.Double)
                        Dim ALIQ As Single = Conv(CampoMemoRigaColonna(NOTE, r, 3, ";"), VariantType.Single)
                        Dim IMPOS As Single = Conv(CampoMemoRigaColonna(NOTE, r, 4, ";"), VariantType.Single)
                        Dim ESENZ As String = Conv(CampoMemoRigaColonna(NOTE, r, 5, ";"), VariantType.String)
                        ' The key groups lines by rate, adding the fourth column when positive and
                        ' being replaced entirely by an exemption code. Example: "22%", "22%I40",
                        ' or "E" plus the code when column 5 is filled.
                        Key = CStr(ALIQ) & "%"
                        If IMPOS > 0 Then
                            Key += "I" + CStr(IMPOS)
                        End If
                        If ESENZ <> "" Then
                            Key = "E" + ESENZ
                        End If
                        ' The key doubles as the Collection key, so each distinct rate key is
                        ' stored once.
                        If Not AliqueAttive.Contains(Key) Then
                            AliqueAttive.Add(Key, Key)
                        End If

                        Dim STATO As String = ""
                        ' States map to the three summary column groups: 1 = invoice dated before
                        ' the period, 2 = in-period invoice with a payment dated in the period, 3
                        ' = in-period invoice not paid or paid outside the period.
                        If RifData < DaData Then
                            STATO = "1"
                        Else
                            If ImportoPagato = 0 Or DataDocumento < DaData Or DataDocumento > AData Then
                                STATO = "3"
                            Else
                                STATO = "2"
                            End If
                        End If
                        ' The composite key is cycle + state + rate key. Example: a customer
                        ' invoice paid in period at 22% gives "0222%".
                        Dim KEY2 As String = ""
                        KEY2 += CStr(fatt)
                        KEY2 += STATO
                        KEY2 += Key
                        Dim TotImpon As Double = 0
                        Dim TotImpos As Double = 0
                        ' A Collection item cannot be reassigned, so the running sum is read, both
                        ' entries are removed, and the updated sums are added back under the same
                        ' key.
                        If CollTotali.Contains(KEY2) Then
                            TotImpon = CollTotali.Item(KEY2)
                            TotImpos = CollTotaliPag.Item(KEY2)
                            CollTotali.Remove(KEY2)
                            CollTotaliPag.Remove(KEY2)
                        End If
                        TotImpon += IND
                        TotImpos += IMPON
                        CollTotali.Add(TotImpon, KEY2)
                        CollTotaliPag.Add(TotImpos, KEY2)


                        Dim Rows As String = ""
                        ' Only the first memo line carries the document columns:
                        ' 10+1+10+1+23+42+10+1 = 98 characters, the width of the blank padding
                        ' used for later lines so the amounts stay aligned.
                        If r = 1 Then
                            Rows += ConvSSFixedLength(Conv(RifData, VariantType.String), 10) + " "
                            Rows += ConvSSFixedLength(Conv(RifID, VariantType.String), 10, True) + " "
                            Rows += ConvSSFixedLength(Conv(Link, VariantType.String), 23)
                            Rows += ConvSSFixedLength(Conv(Collg, VariantType.String), 42)
                            If ImportoPagato > 0 Then
                                Rows += ConvSSFixedLength(Conv(DataDocumento, VariantType.String), 10) + " "
                            Else
                                Rows += ConvSSFixedLength("", 10) + " "
                            End If
                        Else
                            Rows += ConvSSFixedLength("", 98)
                        End If
                        ' The first two memo columns are printed and added to the pass totals; the
                        ' key is cut to 6 characters here.
                        Rows += ConvNSFormat(IND, 2, 13) + " "
                        Rows += ConvNSFormat(IMPON, 2, 13) + " "
                        Rows += ConvSSFixedLength(Conv(Key, VariantType.String), 6) + " "
                        q.AddRow(Rows)

                        StaFattIvaSosp_RIGA += 1
                        TOTOKIMP += IND
                        TOTOKIVA += IMPON
                    Catch ex As Exception
                        Dim strErrore As String = ""
                    End Try
                Next

            End While

            r1.Close()
            r1 = Nothing

            Dim strRow As String = ""
            ' 88 + 10 blank characters put the dashes and totals under the two amount columns,
            ' which start at column 98 in the detail rows.
            strRow = ConvSSFixedLength("", 88)
            strRow += ConvSSFixedLength("", 10)
            strRow += "------------- "
            strRow += "------------- "
            q.AddRow(strRow)
            strRow = ConvSSFixedLength("", 88)
            strRow += "Totali    "
            strRow += ConvNSFormat(TOTOKIMP, 2, 13) + " "
            strRow += ConvNSFormat(TOTOKIVA, 2, 13) + " "
            q.AddRow(strRow)

        Next

        ' Sorting by string fixes the order of the summary rows, which is the same in both cycles
        ' because the one key set is shared.
        Call ClsB_Base.Global.Collection_SortXString(AliqueAttive)

        ' Header type 9 opens the summary page, separate from the per-cycle headers 0 and 1.
        Call RiepilogoFattIVAxCassa_Stampa_Testata(q, 9)

        Dim LineSep As String = "".PadLeft(132, "-"c)

        fatt = 0
        For fatt = 0 To 1
            Dim s1 As String = "Fatture Ciclo Attivo"
            If fatt = 1 Then
                s1 = "Fatture Ciclo Passivo"
            End If
            q.AddRow(s1)
            Dim s2 As String = ""
            s2 += ConvSSFixedLength("", 20) + " "
            s2 += ConvSSFixedLength("     Fatture Periodo Precedente", 31) + " "
            s2 += ConvSSFixedLength("     Fatture del Periodo", 31) + " "
            s2 += ConvSSFixedLength("     Fatture del Periodo", 31) + " "
            q.AddRow(s2)
            Dim s3 As String = ""
            s3 += ConvSSFixedLength("", 20) + " "
            s3 += ConvSSFixedLength("     pagate(*) nel Periodo", 31) + " "
            s3 += ConvSSFixedLength("     pagate nel Periodo", 31) + " "
            s3 += ConvSSFixedLength("     pagate nel Per.Successivo", 31) + " "
            q.AddRow(s3)
            Dim st As String = ""
            st += ConvSSFixedLength("Aliquota IVA", 20) + " "
            st += ConvSSFixedLength("     Imponibile", 15) + " "
            st += ConvSSFixedLength("            IVA", 15) + " "
            st += ConvSSFixedLength("     Imponibile", 15) + " "
            st += ConvSSFixedLength("            IVA", 15) + " "
            st += ConvSSFixedLength("     Imponibile", 15) + " "
            st += ConvSSFixedLength("            IVA", 15) + " "

            q.AddRow(st)
            q.AddRow(LineSep)
            For Each Key In AliqueAttive
                Dim Rows As String = ""
                Dim lineKey As String = Key
                ' A key whose fourth character is "I" is relabelled. Example: "22%I40" becomes
                ' "22% ind.40%". Only keys with a two-character rate have "I" in that position.
                If Mid(Key, 4, 1) = "I" Then
                    lineKey = Mid(Key, 1, 3) & " ind." & Mid(Key, 5) & "%"
                End If
                ' Exemption keys are shown as the code followed by its description when Gea finds
                ' it; otherwise the raw "E"-prefixed key is printed.
                If Mid(Key, 1, 1) = "E" Then
                    Dim ES As Esenzione = Gea.GetEsenz(Mid(Key, 2))
                    If ES.Exist Then
                        lineKey = Mid(Key, 2) & " " & ES.Descrizione
                    End If
                End If
                Rows += ConvSSFixedLength(lineKey, 20) + " "
                ' For each state 1 to 3 the key is rebuilt exactly as during accumulation; a
                ' missing combination prints as two zeros. The totals are read without being
                ' removed.
                For Stato As Integer = 1 To 3
                    Dim KEY2 As String = ""
                    KEY2 += CStr(fatt)
                    KEY2 += CStr(Stato)
                    KEY2 += Key
                    Dim TotImpon As Double = 0
                    Dim TotImpos As Double = 0
                    If CollTotali.Contains(KEY2) Then
                        TotImpon = CollTotali.Item(KEY2)
                        TotImpos = CollTotaliPag.Item(KEY2)
                    End If
                    Rows += ConvNSFormat(TotImpon, 2, 15) + " "
                    Rows += ConvNSFormat(TotImpos, 2, 15) + " "
                Next
                q.AddRow(Rows)
            Next
            q.AddRow(LineSep)
            q.AddRow("")
        Next
        q.AddRow("")

        ''
        '' Esegui Preview
        ''
        Dim Str00 As String = "(*) Qui sono riportate le sole fatture Pagate. Mancano le fatture non saldate entro i 12 mesi."
        ' The footnote refers to the "(*)" marker in the state 1 column heading.
        q.AddRow(Str00)
        '
        Try
            ' A print failure shows the message and leaves the method, so the Log entry below is
            ' created only after printing completes.
            Call Stampa_DbClassEseguiStampa(q, PDF, True)
        Catch ex As Exception
            Dim strErrore As String = ""
            MsgBox(ex.Message, MsgBoxStyle.Critical, Title)
            Exit Sub
        End Try
        '
        Dim LogStampa As New Log(Title, Log.LogType.LTInfo, "", #1899-12-30#)
    End Sub


End Class
