' Prints a text summary of the VAT settlements whose settlement date falls in a given range,
' either to a printer or to PDF. Stampa_RiepilogoLiq reads the stored settlement records in date
' order. For each one it prints a totals row, the extra items and one detail row per exemption and
' rate. Along the way it builds two groupings of those detail rows: one keyed by exemption code
' and rate, printed after the period total, and one merged by exemption, rate and deductibility
' percentage, passed to StampaLiquidazione_TabelleIVA on a new page. All output goes through the
' class-level PrinterRegistri, which is set up first and sent to print at the end.
Imports ClsB_Base.Global
Imports LormeTo.Gea
Imports ClsB_Base.DBFunct
Imports ClsB_Base.DBClass
Imports System.Windows.Forms
Partial Public Class Liquidazione
    Inherits ClsB_Base.DBClass

    ''' <summary>
    ''' Returns 0 both when the summary is printed and when printer setup yields no printer. Returns
    ''' 1 when any exception occurs, so callers cannot tell a cancelled print from a completed one
    ''' by the result.
    ''' </summary>
    Public Function Stampa_RiepilogoLiq(ByVal DaDataLiq As Date, ByVal ADataLiq As Date, Optional ByVal PDF As Boolean = False) As Long

        Try

            Dim PTitoloStampa As String = "Stampa riepilogo liquidazioni IVA"
            Dim PMessaggio As String = ""
            PMessaggio &= PTitoloStampa & vbCrLf
            ' The message is shown in the printer prompt. The figures come from stored settlement
            ' records and are not recalculated here, which is why the warning is needed.
            PMessaggio &= "ATTENZIONE !! I valori riportati sono stati generati in precedenza e potrebbe essere necessario ripetere la Stampa dei Registri IVA (o modificare i totali da essa calcolati)"

            PrinterRegistri = Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Text, PDF, "", True, "ASK", PMessaggio, False)
            ' A Nothing printer ends the method before any row is built.
            If PrinterRegistri Is Nothing Then Return (0)

            PrinterRegistri.PDoc.DocumentName = PTitoloStampa

            ' 132 is the sum of all column widths used below (12+13+4+12+11+12+11+12+11+11+11+12),
            ' so the separator spans exactly one row.
            Dim PStringaSep As String = "".PadLeft(132, "-")
            Dim PLinea As String = ""

            Dim PDataLiq As String = "LIQUIDAZIONE IVA DAL " & Conv(DaDataLiq, VariantType.String) & " AL " & Conv(ADataLiq, VariantType.String)

            Dim PRagioneSociale As String = GetCOMPANY_NAME() & " - P.IVA " & GetCOMPANY_PIVA()
            Dim PIndirizzoSoc As String = GetCOMPANY_ADDRESS() & " - " & GetCOMPANY_CAP() & " " & GetCOMPANY_CITY() & " " & GetCOMPANY_PROV()

            PrinterRegistri.AddRow(PRagioneSociale)
            PrinterRegistri.AddRow(PIndirizzoSoc)
            PrinterRegistri.AddRow(PDataLiq)
            PrinterRegistri.AddRow("")

            PLinea = ""

            ' First header row: the three 23-wide group titles each sit over one taxable/tax
            ' column pair of the second row (12+11). The widths again total 132.
            PLinea &= ConvSSFixedLength("", 12)           'Data 
            PLinea &= ConvSSFixedLength("", 13)    'Esenzione
            PLinea &= ConvSSFixedLength("", 4)                   '%IVA
            PLinea &= ConvSSFixedLength("          Vendite      ", 23)
            PLinea &= ConvSSFixedLength("         Acquisti      ", 23)
            PLinea &= ConvSSFixedLength("      Corrispettivi    ", 23)
            PLinea &= ConvSSFixedLength("  Diff.IVA ", 11)
            PLinea &= ConvSSFixedLength("    IVA    ", 11)
            PLinea &= ConvSSFixedLength("    IVA     ", 12)              'Liquidata  IVA versata

            PrinterRegistri.AddRow(PLinea)

            PLinea = ""
            PLinea &= ConvSSFixedLength("Data Liq.", 12)           'Data 
            PLinea &= ConvSSFixedLength("Esenzione    ", 13)      'Esenzione
            PLinea &= ConvSSFixedLength("%IVA", 4)                   '%IVA
            PLinea &= ConvSSFixedLength(" Imponib.(*)", 12)
            PLinea &= ConvSSFixedLength("Imposte(**)", 11)
            PLinea &= ConvSSFixedLength("  Imponibile", 12)
            PLinea &= ConvSSFixedLength("    Imposte", 11)
            PLinea &= ConvSSFixedLength("  Imponibile", 12)
            PLinea &= ConvSSFixedLength("    Imposte", 11)

            ' "per Cassa" is printed when cash accounting is on and also when neither flag is set.
            ' Only the document-date flag on its own changes the heading.
            If GetGBL_GESTIONE_IVAXCASSA() = True Then
                PLinea &= ConvSSFixedLength("  per Cassa", 11)
            ElseIf GetGBL_LIQIVAxDATADOC() = True Then
                PLinea &= ConvSSFixedLength(" x DataDoc.", 11)
            Else
                PLinea &= ConvSSFixedLength("  per Cassa", 11)
            End If
            PLinea &= ConvSSFixedLength("  a credito", 11)
            PLinea &= ConvSSFixedLength("   Liquidata", 12)              'Liquidata  IVA versata

            PrinterRegistri.AddRow(PLinea)


            ' Between includes both ends of the range. The ordering by date matters because the
            ' credit total below keeps the last record's value.
            Dim PSQL As String = "SELECT * FROM " & Table & " WHERE LT_DATALIQ Between " & CSQL(DaDataLiq) & " And " & CSQL(ADataLiq) & " ORDER BY LT_DATALIQ"
            Dim PLiq_Righe As New Collection : ClearCollection(PLiq_Righe)

            ' Both arrays have indices 0 to 9. Index 0 is unused and 1 to 9 map in order to the
            ' nine numeric columns of a settlement row.
            Dim PLiq_TotPeriodo(9) As Double
            Dim PLiq(9) As Double
            Dim PLiq_RigheSuTabelleIVA As New Collection : ClearCollection(PLiq_RigheSuTabelleIVA) 'Conterrà le righe delle Liquidazioni aggregate per i mov. di IVA

            Dim PReader As New ClsB_Base.DBReader(Nothing, Nothing, PSQL)
            While PReader.Read

                Dim PDataA As Date = Conv(PReader.FieldValue("LT_DATALIQ"), VariantType.Date)

                PLiq(1) = Conv(PReader.FieldValue("LT_TOTIMPONVEN"), VariantType.Double)            'IMPONIBILI VENDITE
                ' The reverse charge, intra and extra purchase taxables are removed from sales
                ' taxable, as the (*) footnote states. For example, 10000 sales minus 1000, 500
                ' and 0 prints 8500.
                PLiq(1) -= Conv(PReader.FieldValue("LT_IMPONACQ_REVERSE_CHARGE"), VariantType.Double)   'Nuove Fatture cin Reverse-Charge che NON devono essere incluse nel punto (*)
                PLiq(1) -= Conv(PReader.FieldValue("LT_IMPONACQINTRA"), VariantType.Double)            'Nuove Fatture cin Reverse-Charge che NON devono essere incluse nel punto (*)
                PLiq(1) -= Conv(PReader.FieldValue("LT_IMPONACQEXTRA"), VariantType.Double)          'Nuove Fatture cin Reverse-Charge che NON devono essere incluse nel punto (*)

                PLiq(2) = Conv(PReader.FieldValue("LT_TOTIVAVEN"), VariantType.Double)              'IMPOSTE 

                PLiq(3) = Conv(PReader.FieldValue("LT_TOTIMPONACQ"), VariantType.Double)            'IMPONIBILI ACQUISTI
                PLiq(4) = Conv(PReader.FieldValue("LT_TOTIVAACQ"), VariantType.Double)             'IMPOSTE
                PLiq(5) = Conv(PReader.FieldValue("LT_IMPONCORR"), VariantType.Double)             'IMPONIBILI CORRISPETTIVI
                PLiq(6) = Conv(PReader.FieldValue("LT_IVACORR"), VariantType.Double)                'IMPOSTE
                PLiq(7) = Conv(PReader.FieldValue("LT_IVADASOSP"), VariantType.Double)             'LIQ IVA DA VERSARE (IVA A DEBITO) '
                PLiq(8) = Conv(PReader.FieldValue("LT_IVAACREDITO"), VariantType.Double)            'LIQ IVA A CREDITO '
                PLiq(9) = Conv(PReader.FieldValue("LT_IVAVERSATA"), VariantType.Double)             'IVA VERSATA

                For PMov As Integer = 1 To 9
                    PLiq_TotPeriodo(PMov) += PLiq(PMov)
                    ' The credit column is not summed but overwritten, so the period total shows
                    ' the last settlement's credit. Credits of 300 then 120 give a total of 120,
                    ' not 420.
                    If PMov = 8 Then PLiq_TotPeriodo(PMov) = PLiq(PMov)
                Next

                PrinterRegistri.AddRow(PStringaSep)

                PLinea = ""
                PLinea &= ConvSSFixedLength(Conv(PDataA, VariantType.String), 12)           'Data 
                PLinea &= ConvSSFixedLength("", 13)     'Esenzione
                PLinea &= ConvSSFixedLength("", 4)        '%IVA
                PLinea &= ConvNSFormat(PLiq(1), 2, 12)
                PLinea &= ConvNSFormat(PLiq(2), 2, 11)
                PLinea &= ConvNSFormat(PLiq(3), 2, 12)
                PLinea &= ConvNSFormat(PLiq(4), 2, 11)
                PLinea &= ConvNSFormat(PLiq(5), 2, 12)
                PLinea &= ConvNSFormat(PLiq(6), 2, 11)
                PLinea &= ConvNSFormat(PLiq(7), 2, 11)
                PLinea &= ConvNSFormat(PLiq(8), 2, 11)
                PLinea &= ConvNSFormat(PLiq(9), 2, 12)              'Liquidata  IVA versata

                PrinterRegistri.AddRow(PLinea)

                'VOCI AGGIUNTIVE DEL PERIODO
                Stampa_RiepilogoLiq_VociAgg("Acconto Iva", Conv(PReader.FieldValue("LT_ACCONTO"), VariantType.Double))

                Stampa_RiepilogoLiq_VociAgg("Inter.xIVA Trim.", Conv(PReader.FieldValue("LT_IMPOSTATRIM"), VariantType.Double))

                Stampa_RiepilogoLiq_VociAgg("Iva a Debito", Conv(PReader.FieldValue("LT_IVAADEBITO"), VariantType.Double))

                Stampa_RiepilogoLiq_VociAgg("Arrot.IVA", Conv(PReader.FieldValue("LT_ARROTIVA"), VariantType.Double))


                'RIGHE LIQ
                Dim PLiqGest As New Liquidazione(PDataA, True, Nothing, Nothing)
                ' A Liquidazione is loaded for this settlement date, and its rows supply the
                ' per-exemption and per-rate detail under the settlement row.
                For Each P_Liq_Riga As Liquidazione_Riga In PLiqGest.Liquidazione_Righe

                    Dim PLiq_Riga As Liquidazione_Riga = P_Liq_Riga

                    Dim ESENZ_DESCR As String = GetDescrizioneIVA(Conv(PLiq_Riga.ESENZ, VariantType.String), PLiq_Riga.PERCINDED)
                    Dim PercIva As String = Conv(PLiq_Riga.PERCIVA, VariantType.String)
                    ' Only the printed label changes: a zero rate prints blank here. The row's own
                    ' PERCIVA stays zero for the grouping keys below.
                    If PercIva = "0" Then PercIva = "" 'aggiusto le percentuali nulle che erano state aggiornate a zero (è vietato l'inserimento di zeri)

                    ' Rows with exemption ZZ and both percentages 99 are neither printed nor
                    ' grouped by exemption and rate. They still reach the summary merge further
                    ' down.
                    If Not (PLiq_Riga.ESENZ = "ZZ" And PLiq_Riga.PERCINDED = 99 And PLiq_Riga.PERCIVA = 99) Then

                        If Conv(PLiq_Riga.ESENZ, VariantType.String) <> "" Then
                            Dim E As LormeTo.Esenzione = GetEsenz(PLiq_Riga.ESENZ)
                            ' Exemptions flagged EscludiDaIVP show "(FC)" in place of the rate.
                            If E.EscludiDaIVP Then PercIva = "(FC)"
                        End If

                        PLinea = ""

                        PLinea &= ConvSSFixedLength("          >", 12)           'Data 
                        PLinea &= ConvSSFixedLength(ESENZ_DESCR, 13)     'Esenzione
                        PLinea &= ConvSSFixedLength(PercIva, 4)                   '%IVA

                        ' These subtractions change the row object itself. The reduced sales
                        ' taxable therefore flows into both groupings below, not only into this
                        ' printed line.
                        PLiq_Riga.TOTIMPONVEN -= Conv(PLiq_Riga.IMPONACQ_REVERSECHARGE, VariantType.Double)     'Nuove Fatture cin Reverse-Charge che NON devono essere incluse nel punto (*)
                        PLiq_Riga.TOTIMPONVEN -= Conv(PLiq_Riga.IMPONACQINTRA, VariantType.Double)              'Nuove Fatture cin Reverse-Charge che NON devono essere incluse nel punto (*)
                        PLiq_Riga.TOTIMPONVEN -= Conv(PLiq_Riga.IMPONACQEXTRA, VariantType.Double)          'Nuove Fatture cin Reverse-Charge che NON devono essere incluse nel punto (*)
                        PLinea &= ConvNSFormat(PLiq_Riga.TOTIMPONVEN, 2, 12)
                        PLinea &= ConvNSFormat(PLiq_Riga.TOTIVAVEN, 2, 11)
                        PLinea &= ConvNSFormat(PLiq_Riga.TOTIMPONACQ, 2, 12)
                        PLinea &= ConvNSFormat(PLiq_Riga.TOTIVAACQ, 2, 11)
                        PLinea &= ConvNSFormat(PLiq_Riga.IMPONCORR, 2, 12)
                        PLinea &= ConvNSFormat(PLiq_Riga.IVACORR, 2, 11)
                        ' Detail rows leave the three settlement columns blank, keeping the total
                        ' width at 132.
                        PLinea &= ConvSSFixedLength("", 11)
                        PLinea &= ConvSSFixedLength("", 11)
                        PLinea &= ConvSSFixedLength("", 12)              'Liquidata  IVA versata
                        PrinterRegistri.AddRow(PLinea)

                        'NB : I righe aggregate per registro IVA sono un DUPLICATO di quelle normali quindi ricalcolo le totalizzazioni
                        Try

                            'Aggrego :
                            Dim PLiqRigaA As New Liquidazione_Riga : PLiqRigaA.SetDefault()

                            ' The key joins exemption code and rate; an empty exemption at rate 22
                            ' gives "EI22". Collection keys ignore case, so codes differing only
                            ' in case share a group.
                            Dim PKey As String = "E" & Conv(PLiq_Riga.ESENZ, VariantType.String) & "I" & Conv(PLiq_Riga.PERCIVA, VariantType.String)
                            If PLiq_RigheSuTabelleIVA.Contains(PKey) Then
                                ' The existing group is taken, removed and re-added after summing.
                                ' Re-adding puts it at the end of the collection, so groups print
                                ' in order of last update, not first appearance.
                                PLiqRigaA = PLiq_RigheSuTabelleIVA.Item(PKey)
                                PLiq_RigheSuTabelleIVA.Remove(PKey)
                            End If
                            ' ESENZ is replaced with the description, which is what the group
                            ' table prints in its exemption column.
                            PLiqRigaA.ESENZ = ESENZ_DESCR
                            PLiqRigaA.PERCIVA = PLiq_Riga.PERCIVA

                            PLiqRigaA.TOTIMPONVEN += PLiq_Riga.TOTIMPONVEN
                            PLiqRigaA.TOTIVAVEN += PLiq_Riga.TOTIVAVEN
                            PLiqRigaA.TOTIMPONACQ += PLiq_Riga.TOTIMPONACQ
                            PLiqRigaA.TOTIVAACQ += PLiq_Riga.TOTIVAACQ
                            PLiqRigaA.IMPONCORR += PLiq_Riga.IMPONCORR
                            PLiqRigaA.IVACORR += PLiq_Riga.IVACORR

                            PLiq_RigheSuTabelleIVA.Add(Key:=PKey, Item:=PLiqRigaA)

                        Catch ex As Exception

                            ' Any failure while grouping is swallowed. The detail row stays
                            ' printed but its amounts may be missing from the group table.
                            Dim S As String = ""

                        End Try

                    End If

                    '-------------------------------------------------------------------------------------------------------------
                    'GESTIONE RIEPILOGO IVA
                    'Riepilogo Iva
                    If PLiq_Righe Is Nothing Then

                        ' The first row seeds the summary collection unchanged.
                        PLiq_Righe = New Collection : ClearCollection(PLiq_Righe)
                        PLiq_Righe.Add(Item:=PLiq_Riga)

                    Else

                        ' The summary is rebuilt as a new collection. Each existing entry is
                        ' copied in its original order, and the incoming row is merged via Somma
                        ' into the entry with the same exemption (case-insensitive), rate and
                        ' deductibility. If no entry matches, the row is appended at the end.
                        Dim PAdded As Boolean = False
                        Dim P_Liq_Riga_S As Liquidazione_Riga
                        Dim PLiq_S As New Collection : ClearCollection(PLiq_S)
                        For Each P_Liq_Riga_S In PLiq_Righe

                            If UCase(Conv(P_Liq_Riga_S.ESENZ, VariantType.String)) = UCase(Conv(PLiq_Riga.ESENZ, VariantType.String)) Then
                                If Conv(P_Liq_Riga_S.PERCIVA, VariantType.Double) = Conv(PLiq_Riga.PERCIVA, VariantType.Double) Then
                                    If Conv(P_Liq_Riga_S.PERCINDED, VariantType.Double) = Conv(PLiq_Riga.PERCINDED, VariantType.Double) Then
                                        P_Liq_Riga_S.Somma(PLiq_Riga)
                                        PAdded = True
                                    End If
                                End If
                            End If
                            PLiq_S.Add(P_Liq_Riga_S)
                        Next


                        If PAdded = False Then PLiq_S.Add(PLiq_Riga)

                        ' The rebuilt collection replaces the previous one for the next detail
                        ' row.
                        PLiq_Righe = PLiq_S


                    End If

                Next
            End While
            ' The reader is closed only on the normal path; an exception skips this line.
            PReader.Close() : PReader = Nothing


            'Totalizzazione per Periodo
            PLinea = ""
            ' Period totals row. Columns 1 to 7 and 9 are sums over all settlements, while the
            ' credit column holds the last settlement's value.
            PLinea &= ConvSSFixedLength("TOT.PERIODO", 12)           'Data 
            PLinea &= ConvSSFixedLength("", 13)     'Esenzione
            PLinea &= ConvSSFixedLength("", 4)                   '%IVA
            PLinea &= ConvNSFormat(PLiq_TotPeriodo(1), 2, 12)
            PLinea &= ConvNSFormat(PLiq_TotPeriodo(2), 2, 11)
            PLinea &= ConvNSFormat(PLiq_TotPeriodo(3), 2, 12)
            PLinea &= ConvNSFormat(PLiq_TotPeriodo(4), 2, 11)
            PLinea &= ConvNSFormat(PLiq_TotPeriodo(5), 2, 12)
            PLinea &= ConvNSFormat(PLiq_TotPeriodo(6), 2, 11)
            PLinea &= ConvNSFormat(PLiq_TotPeriodo(7), 2, 11)
            PLinea &= ConvNSFormat(PLiq_TotPeriodo(8), 2, 11)
            PLinea &= ConvNSFormat(PLiq_TotPeriodo(9), 2, 12)              'Liquidata  IVA versata
            PrinterRegistri.AddRow(PStringaSep)
            PrinterRegistri.AddRow(PLinea)


            'Stampa delle sole Esenzioni x Aliquota 
            'ESTRAGGO SOLTANTO LE ESENZIONI PER TABELLE IVA

            For Each PLiq_Riga As Liquidazione_Riga In PLiq_RigheSuTabelleIVA


                ' Each group covers every settlement in the range, since the grouping collection
                ' is never reset inside the loop.
                PLinea = ""
                PLinea &= ConvSSFixedLength("          >", 12)           'Data 
                PLinea &= ConvSSFixedLength(PLiq_Riga.ESENZ, 13)     'Esenzione
                ' The raw rate is printed here, so a zero rate shows as "0" and no "(FC)" marker
                ' appears, unlike the detail rows.
                PLinea &= ConvSSFixedLength(Conv(PLiq_Riga.PERCIVA, VariantType.String), 4)                   '%IVA
                PLinea &= ConvNSFormat(PLiq_Riga.TOTIMPONVEN, 2, 12)
                PLinea &= ConvNSFormat(PLiq_Riga.TOTIVAVEN, 2, 11)
                PLinea &= ConvNSFormat(PLiq_Riga.TOTIMPONACQ, 2, 12)
                PLinea &= ConvNSFormat(PLiq_Riga.TOTIVAACQ, 2, 11)
                PLinea &= ConvNSFormat(PLiq_Riga.IMPONCORR, 2, 12)
                PLinea &= ConvNSFormat(PLiq_Riga.IVACORR, 2, 11)
                PLinea &= ConvSSFixedLength("", 11)
                PLinea &= ConvSSFixedLength("", 11)
                PLinea &= ConvSSFixedLength("", 12)              'Liquidata  IVA versata
                PrinterRegistri.AddRow(PLinea)

            Next

            ' Closes the group table before the footnotes that explain the (*) and (**) markers in
            ' the header.
            PrinterRegistri.AddRow(PStringaSep)

            'NUOVA DICITURA AD INTEGRAZIONE DELL'IMPONIBILE 
            PLinea = "(*) Imponibile Vendite NON comprende le fatture con Split Payment e le autofatture per Acquisti Intra/Extra/Reverse Charge"
            ' Footnote for the (*) marker on the sales taxable column.
            PrinterRegistri.AddRow(PLinea)
            PLinea = "(**) Imposta Vendite comprende anche l'IVA su autofatture "
            PrinterRegistri.AddRow(PLinea)
            ' A page break follows, and the period heading is repeated so the VAT tables start on
            ' a page of their own.
            PrinterRegistri.AddAfterPage()

            PrinterRegistri.AddRow(PDataLiq)
            PrinterRegistri.AddRow("")
            ' Receives the rows merged by exemption, rate and deductibility, including the
            ' ZZ/99/99 rows left out of the group table above.
            StampaLiquidazione_TabelleIVA(PLiq_Righe)
            ' Printing or PDF output happens only here. Every earlier AddRow call only queues text
            ' on PrinterRegistri.
            Stampa_DbClassEseguiStampa(PrinterRegistri, , True)

            Return (0)

        Catch ex As Exception
            ' Rows queued before the exception are not sent to print by this method.
            Return (1)
        End Try

    End Function

End Class
