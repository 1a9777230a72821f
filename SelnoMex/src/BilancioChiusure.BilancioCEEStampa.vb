' Builds a balance sheet in the CEE layout for the year of the end date: for the income-statement,
' assets and liabilities sections it reads the chart items in code order, sums each item's yearly
' debit/credit balances, prints an indented text report and collects CSV lines and XBRL key/value
' pairs. After the three sections it derives aggregate XBRL figures from the collected values. It
' then prints, writes the CSV and creates the XBRL file, depending on the extraction type. The
' StaBil_* fields carry section, row and page state between this method and the heading routine.
' The XBRL collections are instance fields filled here before the XBRL step reads them, so that
' order matters.
Imports System.Windows.Forms
Imports ClsB_Base
Imports LormeTo

Partial Public Class BilancioChiusure
    Inherits DBClass

    'app Bilancio



    'rendiconto 
    '--------------------------------------------------------------------------------
    Public Sub EstraiBilancioCEE_Estrai_Stampa(ByVal wTipoEstr As String, ByVal DaData As Date, ByVal AData As Date, Optional ByVal Preview As Boolean = False, Optional ByVal PDF As Boolean = False, Optional ByVal NomeFileCSV As String = "", Optional ByVal ProgressBar As Object = Nothing)
        Dim wNomeFileXBRL As String
        Dim wConPrinter As Boolean
        Dim wConFile As Boolean


        ' Derives the XBRL name from the CSV name by uppercasing, swapping the extension and
        ' lowercasing, so the whole path ends up lowercase: "D:\Out\Bil.csv" becomes
        ' "d:\out\bil.xbrl". An empty CSV name gives an empty name here, which is replaced by a
        ' default path near the end.
        wNomeFileXBRL = UCase(NomeFileCSV)
        wNomeFileXBRL = wNomeFileXBRL.Replace(".CSV", ".XBRL")
        wNomeFileXBRL = LCase(wNomeFileXBRL)

        ' "S" means print only and "X" means files only. Any other value does both.
        wConPrinter = True
        wConFile = True
        If wTipoEstr = "S" Then wConFile = False
        If wTipoEstr = "X" Then wConPrinter = False


        Dim wAnno As Long = AData.Year
        Me.StaBil_Anno = wAnno


        Me.StaBil_Pag = 0

        'istanzio stampante
        Dim wStp As Object = Nothing
        If wConPrinter = True Then
            ' When printing, the user is prompted, and a Nothing result ends the method before
            ' anything is extracted.
            wStp = Me.Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Text, PDF, "", True, "ASK", "", False)
            If wStp Is Nothing Then Exit Sub
        Else
            ' Even in file-only mode a printer object is created, without the prompt, because
            ' every report row below is still added to it.
            wStp = Me.Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Text, PDF, "", True, "", "", False)
        End If

        wStp.PDoc.DocumentName = "Stampa Bilancio CEE"

        Call ProgressBar_SetValue(ProgressBar, 0, True)

        ' 100 is the progress denominator used when the count query fails.
        Dim wNumRec As Integer = 100
        Try

            Dim DbRes1 As New DBReader(Nothing, Nothing, "SELECT COUNT(*) AS TOTROWS FROM PC_PIANOCEE", False, Nothing, True)
            If DbRes1.Read = True Then
                ' The count is converted to a string and then implicitly back into the Integer.
                wNumRec = Conv(DbRes1.FieldValue("TOTROWS"), VariantType.String, "")
            End If
            DbRes1.Close()
            DbRes1 = Nothing

        Catch ex As Exception
        End Try

        Dim wCount As Integer = 0
        Dim wTotCC As Double = 0
        Dim wTotAL As Double = 0
        Dim wTotEP As Double = 0


        ' Only the XBRL collections are reset here; BilCEE_Lista_VociValori_CSV is appended to but
        ' not cleared by this method.
        Me.XBRL_Lista_Voci_itcc.Clear()
        Call ClearCollection(Me.XBRL_cVal_Voci_itcc)

        Dim k As Integer = 0
        ' The three passes share the same row counter and progress counter.
        For k = 1 To 3 '1 utile, 2 attivo, 3 passivo
            Dim wImporto As Double = 0

            Me.StaBil_TIPOSTA = ""
            Select Case k
                Case 1
                    Me.StaBil_TIPOSTA = "CE"
                Case 2
                    Me.StaBil_TIPOSTA = "ATT"
                Case 3
                    Me.StaBil_TIPOSTA = "PASS"
            End Select

            ' A heading is printed at the start of each section, after StaBil_TIPOSTA has been set
            ' for it.
            Call EstraiBilancioCEE_StampaTestata(wStp)



            Dim wSQL As String

            wSQL = "SELECT * FROM PC_PIANOCEE "

            If Me.StaBil_TIPOSTA = "CE" Then
                ' The comparison is strictly greater than the section prefix, so the bare prefix
                ' code itself is excluded and only codes that extend it are read.
                wSQL = wSQL & " WHERE (PC_CODCEE > " & DBFunct.CSQL(Gea.GBL_PCCEE_MASTRO_CE, ConvSQL.Stringa, False) & " AND PC_CODCEE < " & DBFunct.CSQL(Gea.GBL_PCCEE_MASTRO_CE & "zzzzz", ConvSQL.Stringa, False) & ") "
            ElseIf Me.StaBil_TIPOSTA = "ATT" Then
                wSQL = wSQL & " WHERE (PC_CODCEE > " & DBFunct.CSQL(Gea.GBL_PCCEE_MASTRO_ATTIVO, ConvSQL.Stringa, False) & " AND PC_CODCEE < " & DBFunct.CSQL(Gea.GBL_PCCEE_MASTRO_ATTIVO & "zzzzz", ConvSQL.Stringa, False) & ") "
            ElseIf Me.StaBil_TIPOSTA = "PASS" Then
                wSQL = wSQL & " WHERE (PC_CODCEE > " & DBFunct.CSQL(Gea.GBL_PCCEE_MASTRO_PASSIVO, ConvSQL.Stringa, False) & " AND PC_CODCEE < " & DBFunct.CSQL(Gea.GBL_PCCEE_MASTRO_PASSIVO & "zzzzz", ConvSQL.Stringa, False) & ") "
            End If

            ' Ordering by code places each parent code before its sub-codes, which the indentation
            ' below relies on.
            wSQL = wSQL & " ORDER BY PC_CODCEE"

            Dim DbRes As New ClsB_Base.DBReader(Nothing, Nothing, wSQL, False, Nothing, True)
            Do While DbRes.Read = True

                Try
                    If IsWebProject() = False Then Application.DoEvents()
                    wCount += 1

                    Dim wCodiceVoceBilancio As String = Conv(DbRes.FieldValue("PC_CODCEE"), VariantType.String, "")
                    Dim wDescr As String = Conv(DbRes.FieldValue("PC_DESCR"), VariantType.String, "")
                    Dim wNote As String = Conv(DbRes.FieldValue("PC_NOTE"), VariantType.String, "")
                    Dim wNoteXBRL As String = Conv(wNote, VariantType.String, "")

                    ' Items without a note get a synthetic key built from code and description.
                    If wNoteXBRL = "" Then wNoteXBRL = "__" & wCodiceVoceBilancio & "__" & wDescr & "__"

                    ' Asset and liability items get a "P" prefix and every other item gets "E".
                    ' The sign handling below strips this prefix with Mid(…, 2).
                    If Left(wCodiceVoceBilancio, 1) = Gea.GBL_PCCEE_MASTRO_PASSIVO Then
                        wNoteXBRL = "P" & wNoteXBRL
                    ElseIf Left(wCodiceVoceBilancio, 1) = Gea.GBL_PCCEE_MASTRO_ATTIVO Then
                        wNoteXBRL = "P" & wNoteXBRL
                    Else
                        'costo-ricavo
                        wNoteXBRL = "E" & wNoteXBRL
                    End If

                    Dim impo As Double = 0
                    Dim SQLb As String
                    SQLb = "SELECT BI_IMPDARE, BI_IMPAVERE FROM MC_BILANCIO_CEE "
                    ' The range from the code to code & "zzzz" includes all sub-codes, so a
                    ' parent's amount is the sum of its whole subtree.
                    SQLb = SQLb & " WHERE BI_ANNO = " & DBFunct.CSQL(wAnno, ConvSQL.Numero, False)
                    SQLb = SQLb & " AND BI_CODCEE >= " & DBFunct.CSQL(wCodiceVoceBilancio, ConvSQL.Stringa, False)
                    SQLb = SQLb & " AND BI_CODCEE <= " & DBFunct.CSQL(wCodiceVoceBilancio & "zzzz", ConvSQL.Stringa, False)

                    Dim DbRes2 As New ClsB_Base.DBReader(Nothing, Nothing, SQLb, False, Nothing, True)
                    Do While DbRes2.Read = True
                        Dim wImpDare As Double = 0
                        Dim wImpAvere As Double = 0
                        Dim wSaldo As Double = 0

                        wImpDare = Conv(DbRes2.FieldValue("BI_IMPDARE"), VariantType.Double, "")
                        wImpAvere = Conv(DbRes2.FieldValue("BI_IMPAVERE"), VariantType.Double, "")
                        ' Assets take debit minus credit, while liabilities and income/cost items
                        ' take credit minus debit. For example, an asset with debit 1000 and
                        ' credit 250 gives 750, and a liability with credit 500 and debit 100
                        ' gives 400.
                        If Left(wCodiceVoceBilancio, 1) = Gea.GBL_PCCEE_MASTRO_PASSIVO Then
                            wSaldo = wImpAvere - wImpDare
                        ElseIf Left(wCodiceVoceBilancio, 1) = Gea.GBL_PCCEE_MASTRO_ATTIVO Then
                            wSaldo = wImpDare - wImpAvere
                        Else
                            'costoricavo
                            wSaldo = wImpAvere - wImpDare
                        End If
                        ' Each balance row is rounded before it is added, so the item total is a
                        ' sum of rounded values.
                        wSaldo = Arrotonda(wSaldo)

                        impo += wSaldo
                    Loop
                    DbRes2.Close()
                    DbRes2 = Nothing

                    Dim wImprimi As Boolean = True
                    If wImprimi = True Then
                        Dim wImpoStr As String = Conv(ConvNSFormat(impo, 2, 0, True, True, False, False), VariantType.String, "")
                        ' A zero amount is blanked in the indented column and first column, but
                        ' the second column is formatted separately and still shows it.
                        If impo = 0 Then wImpoStr = ""


                        Dim wImpoStrCol1 As String = wImpoStr
                        Dim wImpoStrCol2 As String = Conv(ConvNSFormat(impo, 2, 0, True, True, False, False), VariantType.String, "")
                        ' Codes of one or two characters are section headings. They alone feed the
                        ' section total, are preceded by a blank line and show their amount only
                        ' in the second column.
                        If wCodiceVoceBilancio.Length <= 2 Then
                            wImporto += impo

                            'riga vuota
                            wStp.AddRow("")
                            Me.StaBil_RIGA += 1
                            wImpoStr = ""
                            wImpoStrCol1 = ""
                        ElseIf wCodiceVoceBilancio.Length <= 4 Then

                            ' Codes of three or four characters are indented by length minus 2
                            ' spaces and show their amount only in the first column.
                            wDescr = ConvSSFixedLength("", wCodiceVoceBilancio.Length - 2, False) & wDescr

                            wImpoStr = ""
                            wImpoStrCol2 = ""
                        Else
                            wDescr = ConvSSFixedLength("", wCodiceVoceBilancio.Length - 2, False) & wDescr

                            'stampo in verticale
                            wImpoStr = ConvSSFixedLength(Conv(wImpoStr, VariantType.String, ""), 25 - ((wCodiceVoceBilancio.Length) - 3), True) & ConvSSFixedLength("", wCodiceVoceBilancio.Length - 3, False)
                            wImpoStrCol1 = ""
                            wImpoStrCol2 = ""
                        End If

                        Dim a As String
                        a = ""
                        ' The widths 10, 60, 25, 15 and 15, each followed by a space, give a
                        ' 130-character row. The second amount column starts at character 115.
                        a = a & ConvSSFixedLength(Conv(wCodiceVoceBilancio, VariantType.String, ""), 10, False) & " "
                        a = a & ConvSSFixedLength(Conv(wDescr, VariantType.String, ""), 60, False) & " "
                        a = a & ConvSSFixedLength(Conv(wImpoStr, VariantType.String, ""), 25, False) & " "
                        a = a & ConvSSFixedLength(Conv(wImpoStrCol1, VariantType.String, ""), 15, True) & " "
                        a = a & ConvSSFixedLength(Conv(wImpoStrCol2, VariantType.String, ""), 15, True) & " "
                        wStp.AddRow(a)
                        Me.StaBil_RIGA += 1

                        'Csv
                        Try
                            ' The CSV line holds code, description (already indented for codes
                            ' longer than two characters) and the formatted amount, with zero
                            ' amounts not blanked.
                            Dim t As String = ""
                            t = t + Conv(wCodiceVoceBilancio, VariantType.String, "") + ";"
                            t = t + Conv(wDescr, VariantType.String, "") + ";"
                            t = t + Conv(ConvNSFormat(impo, 2, 0, True, True, False, False), VariantType.String, "") + ";"
                            Me.BilCEE_Lista_VociValori_CSV.Add(t)
                        Catch ex As Exception
                        End Try

                        Try
                            Dim wImpo As Double = impo

                            ' Negative income-statement amounts are made positive, except for the
                            ' four listed keys, which keep their sign. Costs computed as credit
                            ' minus debit, such as -700, are therefore stored as 700.
                            Select Case Me.StaBil_TIPOSTA
                                Case "CE"
                                    If wImpo < 0 Then
                                        'determina segno
                                        Select Case Mid(wNoteXBRL, 2)
                                            'andare al segno
                                            Case "TotaleProventiOneriFinanziari"
                                            Case "TotaleRettificheValoreAttivitaFinanziarie"
                                            Case "TotalePartiteStraordinarie"
                                            Case "ProventiOneriFinanziariUtiliPerditeCambi"

                                            Case Else
                                                wImpo = wImpo * -1
                                        End Select
                                    End If
                            End Select

                            ' Zero amounts are not stored. Amounts sharing a key are summed: 300
                            ' and then 200 under one note leave 500. The old entry is removed
                            ' first because Collection.Add raises an error on a duplicate key.
                            If wImpo <> 0 Then
                                Me.XBRL_Lista_Voci_itcc.Add(wNoteXBRL)
                                If Me.XBRL_cVal_Voci_itcc.Contains(wNoteXBRL) Then
                                    wImpo += Me.XBRL_cVal_Voci_itcc(wNoteXBRL)
                                    Me.XBRL_Lista_Voci_itcc.Remove(wNoteXBRL)
                                    Me.XBRL_cVal_Voci_itcc.Remove(wNoteXBRL)
                                End If
                                Me.XBRL_cVal_Voci_itcc.Add(wImpo, wNoteXBRL)
                            End If

                        Catch ex As Exception
                        End Try

                    End If

                Catch ex As Exception
                End Try

                ' The heading is printed again once more than 90 rows have been counted.
                If Me.StaBil_RIGA > 90 Then
                    Call EstraiBilancioCEE_StampaTestata(wStp)
                End If


                Try
                    ' The percentage is truncated: 45 rows read out of 300 gives 15.
                    Dim progress As Single = Int((wCount / wNumRec) * 100)
                    Call ProgressBar_SetValue(ProgressBar, progress, True)
                Catch ex As Exception
                End Try

            Loop
            DbRes.Close()
            DbRes = Nothing


            'Tot
            Dim wDesTot1 As String = ""
            Dim wNoteXBRL1 As String = ""
            ' The section total is the sum of the heading codes' amounts only, and each section
            ' has its own fixed XBRL key.
            Select Case Me.StaBil_TIPOSTA
                Case "CE"
                    wDesTot1 = "Utile/Perdita di esercizio"
                    wNoteXBRL1 = "EUtilePerditaEsercizio"
                    wTotEP = wImporto
                Case "ATT"
                    wDesTot1 = "Totale Attività"
                    wNoteXBRL1 = "PTotaleAttivo"
                    wTotCC = wImporto
                Case "PASS"
                    wDesTot1 = "Totale Passività"
                    wNoteXBRL1 = "PTotalePassivo"
                    wTotAL = wImporto
            End Select

            ' Unlike item amounts, the section total is stored even when it is zero, and it is
            ' added to any value already under that key.
            Try
                Dim wImpo As Double = wImporto
                Me.XBRL_Lista_Voci_itcc.Add(wNoteXBRL1)
                If Me.XBRL_cVal_Voci_itcc.Contains(wNoteXBRL1) Then
                    wImpo += Me.XBRL_cVal_Voci_itcc(wNoteXBRL1)
                    Me.XBRL_Lista_Voci_itcc.Remove(wNoteXBRL1)
                    Me.XBRL_cVal_Voci_itcc.Remove(wNoteXBRL1)
                End If
                Me.XBRL_cVal_Voci_itcc.Add(wImpo, wNoteXBRL1)

            Catch ex As Exception
            End Try

            ' A string of 132 blanks with the blanks replaced gives a 132-dash separator.
            Dim wSep As String = ConvSSFixedLength("", 132, False)
            wSep = wSep.Replace(" ", "-")
            Dim wImpoStr1 As String = Conv(ConvNSFormat(wImporto, 2, 0, True, True, False, False), VariantType.String, "")

            Dim r As String
            r = ""
            ' A 113-character description plus one space puts the total at character 115, in line
            ' with the second amount column of the item rows.
            r = r & ConvSSFixedLength(Conv(wDesTot1, VariantType.String, ""), 113, False) & " "
            r = r & ConvSSFixedLength(Conv(wImpoStr1, VariantType.String, ""), 15, True) & " "
            wStp.AddRow(wSep)
            wStp.AddRow(r)
            wStp.AddRow(wSep)
            Me.StaBil_RIGA += 3

        Next

        Try
            ' When no item supplies this key, it is derived as production value minus production
            ' costs, each taken as 0 if absent. For example, 1000 - 700 gives 300.
            Dim wNoteXBRL As String = "EDifferenzaValoreCostiProduzione"
            If Me.XBRL_cVal_Voci_itcc.Contains(wNoteXBRL) = False Then
                Dim wNoteXBRLC As String = "ETotaleValoreProduzione"
                Dim wNoteXBRLF As String = "ETotaleCostiProduzione"
                Dim wImpoC As Double = 0
                If Me.XBRL_cVal_Voci_itcc.Contains(wNoteXBRLC) Then wImpoC = Me.XBRL_cVal_Voci_itcc(wNoteXBRLC)
                Dim wImpoF As Double = 0
                If Me.XBRL_cVal_Voci_itcc.Contains(wNoteXBRLF) Then wImpoF = Me.XBRL_cVal_Voci_itcc(wNoteXBRLF)
                Dim wImpo As Double = wImpoC - wImpoF

                Me.XBRL_Lista_Voci_itcc.Add(wNoteXBRL)
                Me.XBRL_cVal_Voci_itcc.Add(wImpo, wNoteXBRL)
            End If

        Catch ex As Exception
        End Try


        Try
            Dim a1 As Boolean = False
            Dim a2 As Boolean = False
            Dim a3 As Boolean = False
        Catch ex As Exception
        End Try

        Try
            Dim IsVisible As Boolean = True

            Dim wNoteXBRLtot As String
            Dim wNoteXBRL1 As String
            Dim wNoteXBRL2 As String
            Dim wNoteXBRL3 As String
            Dim wNoteXBRL4 As String
            Dim wImpo1 As Double = 0
            Dim wImpo2 As Double = 0
            Dim wImpo3 As Double = 0
            Dim wImpo4 As Double = 0
            Dim wImpo As Double = 0

            ' This result is always recomputed as the sum of the four keys, replacing any stored
            ' value. For example, 300 + (-50) + 0 + 20 gives 270; the last three are the keys that
            ' keep their sign above.
            wNoteXBRLtot = "ERisultatoPrimaImposte"
            wNoteXBRL1 = "EDifferenzaValoreCostiProduzione"
            wNoteXBRL2 = "ETotaleProventiOneriFinanziari"
            wNoteXBRL3 = "ETotaleRettificheValoreAttivitaFinanziarie"
            wNoteXBRL4 = "ETotalePartiteStraordinarie"
            If Me.XBRL_cVal_Voci_itcc.Contains(wNoteXBRL1) Then wImpo1 = Me.XBRL_cVal_Voci_itcc(wNoteXBRL1)
            If Me.XBRL_cVal_Voci_itcc.Contains(wNoteXBRL2) Then wImpo2 = Me.XBRL_cVal_Voci_itcc(wNoteXBRL2)
            If Me.XBRL_cVal_Voci_itcc.Contains(wNoteXBRL3) Then wImpo3 = Me.XBRL_cVal_Voci_itcc(wNoteXBRL3)
            If Me.XBRL_cVal_Voci_itcc.Contains(wNoteXBRL4) Then wImpo4 = Me.XBRL_cVal_Voci_itcc(wNoteXBRL4)

            wImpo = wImpo1 + wImpo2 + wImpo3 + wImpo4

            If Me.XBRL_cVal_Voci_itcc.Contains(wNoteXBRLtot) Then
                Me.XBRL_Lista_Voci_itcc.Remove(wNoteXBRLtot)
                Me.XBRL_cVal_Voci_itcc.Remove(wNoteXBRLtot)
            End If

            Me.XBRL_Lista_Voci_itcc.Add(wNoteXBRLtot)
            Me.XBRL_cVal_Voci_itcc.Add(wImpo, wNoteXBRLtot)
        Catch ex As Exception
        End Try


        'stampa
        If wConPrinter = True Then
            Try
                ' Printing errors are swallowed, so the file outputs below still run.
                Call Me.Stampa_DbClassEseguiStampa(wStp, False, True, False, True)
            Catch ex As Exception
                Dim a As String = ""
            End Try
        End If

        Try
            If wConFile = True Then
                ' The whole accumulated CSV list is written to NomeFileCSV.
                IOWriteTextFile(NomeFileCSV, Me.BilCEE_Lista_VociValori_CSV, False, False)
            End If
        Catch ex As Exception
        End Try

        If wConFile Then
            ' Without a CSV name the XBRL file goes to the "CONTAB" archive path, named with the
            ' prefix, "Bil_" and the year.
            If wNomeFileXBRL = "" Then wNomeFileXBRL = GetPath_Archivio("CONTAB") & "\" & Gea.GED_AddPref2FileName() & "Bil_" & wAnno & ".xbrl"

            Dim p As Boolean = False
            ' The flag passed to the XBRL step is true only in a web project.
            If IsWebProject() Then p = True
            EstraiBilancioCEE_Crea_xbrl(DaData, AData, wNomeFileXBRL, p)
        End If

        ' The progress bar is set back to 0 after all outputs finish.
        Call ProgressBar_SetValue(ProgressBar, 0, False)

        Dim l1 As New Log("Stampa Bilancio CEE.")
    End Sub


End Class
