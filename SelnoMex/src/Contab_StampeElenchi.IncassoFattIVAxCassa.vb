' Lists, for a date range, the collections on customer invoices under cash-basis VAT, and works
' out the taxable and tax part of each one. One query joins the payment schedule to the invoice
' headers and gets instalments collected in the period, plus last-year instalments still open at
' the period end. Each row is split into taxable and tax amounts, printed in fixed-width columns
' and added to totals. The totals are left in CalcoloIVASOSP_Impon and CalcoloIVASOSP_Imposta.
' When printing is requested, it also lists instalments unpaid for over a year, then prints the
' report.
Imports ClsB_Base
Imports ClsB_Base.Log.LogType
Imports LormeTo

Partial Public Class Contab_StampeElenchi
    Inherits ClsB_Base.DBClass


    Private Sub IncassoFattIVAxCassa_Stampa(ByVal AncheStampa As Boolean, ByVal DaData As Date, ByVal AData As Date, Optional ByVal NOTUSED_Preview As Boolean = True, Optional ByVal PDF As Boolean = False)
        ' Reset first so that a caller reading these fields after the early exit below gets zero,
        ' not a previous run's totals.
        CalcoloIVASOSP_Impon = 0
        CalcoloIVASOSP_Imposta = 0

        'File To Print
        Dim PrintReport_Obj As Object = Nothing
        ' This printer object collects the rows when AncheStampa is False; it is then never
        ' printed, so the call only fills the totals.
        PrintReport_Obj = Stampa_DbClassSetPrinter(Printer.TypePrint.Text, PDF, "", True, "", "", False)

        Dim dataOPComp As Date

        'Dichiarazione IVA
        If AncheStampa Then
            Dim Message As String = ""
            Message = ""
            Message &= Traduci("Stampa incassi da fatture con IVA per Cassa compresi nel periodo", GlobalLanguage.Italiano, True, True, False) & vbCrLf
            Message &= Traduci("Pur non trattandosi di stampa fiscale si consiglia di conservarla unitamente alla stampa dei Registri IVA", GlobalLanguage.Italiano, True, True, False) & vbCrLf
            ' The second set-up passes "ASK" and the explanatory text; when it returns Nothing the
            ' method ends before any query, leaving the totals at zero.
            PrintReport_Obj = Stampa_DbClassSetPrinter(Printer.TypePrint.Text, PDF, "", True, "ASK", Message, False)
            If PrintReport_Obj Is Nothing Then Exit Sub
            PrintReport_Obj.PDoc.DocumentName = "Stampa Incassi Fatture con Iva Per Cassa"
        End If

        ' The period goes into class fields before the first header is printed; the header is
        ' printed again from the page-break check and before the second list.
        StaFattIvaSosp_DaData = DaData
        StaFattIvaSosp_AData = AData
        Call IncassoPagamFattIVAxCassa_Stampa_Testata(PrintReport_Obj, False)

        ' Both limits move back one year. A period of 1 Jan to 31 Mar 2023 takes collections in
        ' the period on invoices dated from 1 Jan 2022, plus instalments on invoices dated 1 Jan
        ' to 31 Mar 2022 that are unpaid or collected after 31 Mar 2023.
        dataOPComp = DaData.AddYears(-1)
        Dim dataOldComp As Date
        dataOldComp = AData.AddYears(-1)
        'Cerca le scadenze dell'anno con incasso o con riferimento AL
        Dim SQL As String
        SQL = "SC_SCADENZIARIO"
        ' Each schedule row is matched to its invoice header through SC_RIFFATT = TF_NUMERO, which
        ' supplies the invoice date, totals and withholdings used below.
        SQL = DBCreaJoin(SQL, "FA_TFAT", "SC_SCADENZIARIO.SC_RIFFATT = FA_TFAT.TF_NUMERO")
        SQL = "FROM " & SQL
        SQL = "SELECT SC_SCADENZIARIO.*, TF_DATAFAT_ES, TF_IMPONVAL, TF_IMPOSVAL, TF_RITACC, TF_RITENASARCO " & SQL
        SQL &= " WHERE ( "
        SQL &= " (SC_DATAEFFPAG Between " & CSQL(DaData, ConvSQL.Date, False) & " And  " & CSQL(AData, ConvSQL.Date, False) & ") "
        ' Includes dataOPComp, as the Between of the second group does.
        SQL &= " AND TF_DATAFAT_ES >= " & CSQL(dataOPComp, ConvSQL.Date, False) & " "
        SQL &= " AND SC_TIPO = " & CSQL(GEA_TipoScadenze.Attive, ConvSQL.INTEGER_CV, False)
        SQL &= " AND SC_IVAXCASSA = " & CSQL(True, ConvSQL.Boolean, False)
        SQL &= " AND SC_IVAINSOSPENSIONE = " & CSQL(False, ConvSQL.Boolean, False)
        ' Only instalments with a collected amount enter through this group; unpaid ones reach the
        ' report only through the second group.
        SQL &= " AND (SC_IMPPAGATO <> 0) "
        SQL &= " ) OR ( "
        SQL &= " (TF_DATAFAT_ES Between " & CSQL(dataOPComp, ConvSQL.Date, False) & " And  " & CSQL(dataOldComp, ConvSQL.Date, False) & ") "
        SQL &= " AND SC_TIPO = " & CSQL(GEA_TipoScadenze.Attive, ConvSQL.INTEGER_CV, False)
        SQL &= " AND SC_IVAXCASSA = " & CSQL(True, ConvSQL.Boolean, False)
        SQL &= " AND SC_IVAINSOSPENSIONE = " & CSQL(False, ConvSQL.Boolean, False)
        ' An instalment collected after AData still counts as open at the period end, so it is
        ' taken here and not by the first group.
        SQL &= " AND (SC_IMPPAGATO = 0 OR SC_DATAEFFPAG > " & CSQL(AData, ConvSQL.Date, False) & ") "
        SQL &= " ) "
        SQL &= " ORDER BY SC_DATAEFFPAG "
        Dim Totale_ImponFatt As Double = 0
        Dim Totale_SostFatt As Double = 0
        Dim Rs1 As New ClsB_Base.DBReader(Nothing, Nothing, "", False, Nothing, True)
        Rs1.Open("", Nothing, SQL, False, Nothing)
        While Rs1.Read
            Dim DataScad As Date
            Dim ValutaScad As String
            Dim ImportoScad As Double
            Dim ImportoPagato As Double
            Dim SostImponFatt As Double
            Dim SostImposteFatt As Double
            Dim SC_RITACC As Double
            Dim SC_RITENA As Double
            Dim ImponScad As Double
            Dim ImposScad As Double

            'Controllo rottura pagina
            If StaFattIvaSosp_RIGA > 90 Then
                Call IncassoPagamFattIVAxCassa_Stampa_Testata(PrintReport_Obj, False)
            End If

            DataScad = Conv(Rs1.FieldValue("SC_DATAEFFPAG"), VariantType.Date, "")
            ValutaScad = Conv(Rs1.FieldValue("SC_VALUTA"), VariantType.String, "")
            ImportoScad = Conv(Rs1.FieldValue("SC_IMPORTO"), VariantType.Double, "")
            ImportoPagato = Conv(Rs1.FieldValue("SC_IMPPAGATO"), VariantType.Double, "")

            ' By default the invoice's own taxable and tax totals are used; the steps below may
            ' replace them with per-instalment figures.
            ImponScad = CDbl(Conv(Rs1.FieldValue("TF_IMPONVAL"), VariantType.Double, ""))
            ImposScad = CDbl(Conv(Rs1.FieldValue("TF_IMPOSVAL"), VariantType.Double, ""))

            'Calcola Solo lo Sbilancio di Iva per calcolarne l'IVA EXIGIBILE
            SC_RITACC = CDbl(Conv(Rs1.FieldValue("TF_RITACC"), VariantType.Double, ""))
            SC_RITENA = CDbl(Conv(Rs1.FieldValue("TF_RITENASARCO"), VariantType.Double, ""))
            Dim Impon_Sosp As Double
            Dim Imposta_Sosp As Double
            Dim ScadenzaANOPRECED As Boolean = False
            ' If reading or converting the two per-instalment fields throws, the invoice totals
            ' are kept and ScadenzaANOPRECED stays False.
            Try
                Impon_Sosp = CDbl(Conv(Rs1.FieldValue("SC_IVAXCASSA_IMPONIBILE"), VariantType.Double, ""))
                Imposta_Sosp = CDbl(Conv(Rs1.FieldValue("SC_IVAXCASSA_IMPOSTA"), VariantType.Double, ""))
                If Impon_Sosp > 0 Or Imposta_Sosp > 0 Then
                    'Dichiarazione IVA
                    'La Scadenza NON e' di fatturazione, e' un pagamento/incasso durante l'anno, calcola Lo sbilanciamento
                    ScadenzaANOPRECED = True
                    ImposScad = Arrotonda(Imposta_Sosp, Gea.GBL_ARROTONDAMENTO_EURO, False)
                    ' Example: paid 610 and a stored tax of 110 with no stored taxable give a
                    ' taxable of 610 − 110 = 500.
                    ImponScad = Arrotonda(ImportoPagato - ImposScad, Gea.GBL_ARROTONDAMENTO_EURO, False) ' Perche limpon registrato e un diff e NON lo riscrivo nel dbase e nemmeno sulle scadenze
                    If Impon_Sosp > 0 Then ImponScad = Arrotonda(Impon_Sosp, Gea.GBL_ARROTONDAMENTO_EURO, False)
                End If
            Catch ex As Exception
            End Try
            ' These start as the full invoice amounts; they are kept unless the proportional split
            ' below runs.
            SostImponFatt = CDbl(Conv(ImponScad, VariantType.Double, ""))
            SostImposteFatt = CDbl(Conv(ImposScad, VariantType.Double, ""))
            If Not ScadenzaANOPRECED Then
                ' A split is needed for a foreign currency or a partial collection. Example:
                ' taxable 1000, tax 220, withholding 200 means 1020 is due; paying 1020 keeps
                ' 1000/220, paying 610 triggers the split.
                If ValutaScad <> Gea.GetGBL_EURO() Or ImportoPagato < ImponScad + ImposScad - SC_RITACC - SC_RITENA Then
                    If ValutaScad <> Gea.GetGBL_EURO() Then
                        ImportoPagato = Gea.ConvertiValutaEuro(ImportoPagato, ValutaScad)
                        ImportoScad = Gea.ConvertiValutaEuro(ImportoScad, ValutaScad)
                        ImponScad = Gea.ConvertiValutaEuro(ImponScad, ValutaScad)
                        ImposScad = Gea.ConvertiValutaEuro(ImposScad, ValutaScad)
                    End If
                    Dim Perc As Single
                    ' The ratio is kept in single precision; taxable 1000 and tax 220 give 0.22.
                    Perc = CSng(ImposScad / ImponScad)
                    If ImportoPagato > 0 Then
                        ' The tax is taken out of the gross collected: 610 / 1.22 × 0.22 = 110,
                        ' and the taxable is the rest, 500.
                        SostImposteFatt = Arrotonda(ImportoPagato / (1 + Perc) * Perc, Gea.GBL_ARROTONDAMENTO_EURO, False)
                        SostImponFatt = Arrotonda(CDbl(Conv(ImportoPagato - SostImposteFatt, VariantType.Double, "")), Gea.GBL_ARROTONDAMENTO_EURO, False)
                    Else
                        ' With nothing collected (an open row from the second group), the
                        ' instalment amount is split instead: 1220 gives 220 tax and 1000 taxable.
                        SostImposteFatt = Arrotonda(ImportoScad / (1 + Perc) * Perc, Gea.GBL_ARROTONDAMENTO_EURO, False)
                        SostImponFatt = Arrotonda(CDbl(Conv(ImportoScad - SostImposteFatt, VariantType.Double, "")), Gea.GBL_ARROTONDAMENTO_EURO, False)
                    End If
                End If
            End If

            Dim NumFattScad As Long
            Dim GruppoSpeseCliente As FatturaClienti
            NumFattScad = Conv(Rs1.FieldValue("SC_RIFFATT"), VariantType.Double, "")
            GruppoSpeseCliente = New FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
            ' The invoice is loaded by the number read from the schedule row; its code, date,
            ' customer and totals fill the printed columns.
            GruppoSpeseCliente = New FatturaClienti(NumFattScad, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)

            Dim StrCodice As String
            ' The code is the series, number and extension joined with no separator.
            StrCodice = Conv(GruppoSpeseCliente.Num_Es.Serie, VariantType.String, "") + Conv(GruppoSpeseCliente.Num_Es.Numero, VariantType.String, "") + Conv(GruppoSpeseCliente.Num_Es.Ext, VariantType.String, "")
            ' When no invoice matches, placeholder text marks the row so it still prints and still
            ' counts in the totals.
            If Not GruppoSpeseCliente.Exist Then
                StrCodice = "*NO RifID*"
                GruppoSpeseCliente.CliForFat = "Manca"
                GruppoSpeseCliente.DatiAnagSped.RagSoc = "#ID in Scaden"
            End If

            Dim Message As String = ""
            ' The payment-date column is filled only when something was collected, so open
            ' instalments show it blank.
            If ImportoPagato > 0 Then
                Message &= ConvSSFixedLength(Conv(DataScad, VariantType.String, ""), 10, False) & " "
            Else
                Message &= ConvSSFixedLength("", 10, False) & " "
            End If

            Message &= ConvSSFixedLength(Conv(StrCodice, VariantType.String, ""), 10, True) & " " 'Codice Provvisorio
            Message &= ConvSSFixedLength(Conv(GruppoSpeseCliente.Num_Es.Data, VariantType.String, ""), 10, False) & " "    'Data sostituita con data Fattura/nota cr
            Message &= ConvSSFixedLength(Conv(GruppoSpeseCliente.CliForFat, VariantType.String, ""), 5, False) & " "
            Message &= ConvSSFixedLength(Conv(GruppoSpeseCliente.DatiAnagSped.RagSoc, VariantType.String, ""), 13, False) & " "
            Message &= ConvSSFixedLength(Conv(GruppoSpeseCliente.Valuta, VariantType.String, ""), 3, False)
            ' These three columns are the whole invoice's totals, next to the computed collected
            ' part in the last two.
            Message &= ConvNSFormat(GruppoSpeseCliente.GetTotImpon(), 2, 14, True, True, False, False) & " "
            Message &= ConvNSFormat(GruppoSpeseCliente.GetTotImpos(), 2, 14, True, True, False, False) & " "
            Message &= ConvNSFormat(GruppoSpeseCliente.GetTotFat(), 2, 14, True, True, False, False) & " "
            Message &= ConvNSFormat(SostImponFatt, 2, 15, True, True, False, False) & " "
            Message &= ConvNSFormat(SostImposteFatt, 2, 15, True, True, False, False) & " "
            PrintReport_Obj.AddRow(Message)
            StaFattIvaSosp_RIGA = StaFattIvaSosp_RIGA + 1

            ' Only the two computed columns are summed; the invoice totals are printed for
            ' reference only.
            Totale_ImponFatt += SostImponFatt
            Totale_SostFatt += SostImposteFatt
        End While
        Rs1.Close()
        Rs1 = Nothing

        ' The results are stored here even when AncheStampa is False and nothing is printed.
        CalcoloIVASOSP_Impon = Totale_ImponFatt
        CalcoloIVASOSP_Imposta = Totale_SostFatt

        Dim Message2 As String
        Message2 = ""
        ' Given the widths passed, 91 spaces plus a 10-character pad or label make 101
        ' (11+11+11+6+14+3+3×15). This sets the dashes and totals under the last two columns.
        Message2 = ConvSSFixedLength("", 91, False)
        Message2 &= ConvSSFixedLength("", 10, False)
        Message2 &= "--------------- "
        Message2 &= "--------------- "
        PrintReport_Obj.AddRow(Message2)
        Message2 = ConvSSFixedLength("", 91, False)
        Message2 &= "Totali    "
        Message2 &= ConvNSFormat(Totale_ImponFatt, 2, 15, True, True, False, False) & " "
        Message2 &= ConvNSFormat(Totale_SostFatt, 2, 15, True, True, False, False) & " "
        PrintReport_Obj.AddRow(Message2)


        'Cerca le scadenze da piu di un anno non incassate.
        Try
            ' The list of long-unpaid instalments is built only when printing, and it does not
            ' change the totals already stored.
            If AncheStampa Then
                Dim CONTRighe As Integer = 0
                SQL = "SELECT * FROM SC_SCADENZIARIO "
                ' The cutoff is strictly before one year ahead of DaData; documents from that date
                ' on are handled by the first query.
                SQL &= " WHERE SC_DATADOC < " & CSQL(DaData.AddYears(-1), ConvSQL.Date, False) & " "
                SQL &= " AND SC_TIPO = " & CSQL(GEA_TipoScadenze.Attive, ConvSQL.INTEGER_CV, False)
                SQL &= " AND (SC_IVAXCASSA = " & CSQL(True, ConvSQL.Boolean, False) & ") "
                SQL &= " AND SC_IVAINSOSPENSIONE = " & CSQL(False, ConvSQL.Boolean, False)
                ' Only instalments with no collection at all are listed; partly paid ones are left
                ' out.
                SQL &= " AND (SC_IMPPAGATO = 0) "
                SQL &= " ORDER BY SC_DATADOC "
                Rs1 = New ClsB_Base.DBReader(Nothing, Nothing, "", False, Nothing, True)
                Rs1.Open("", Nothing, SQL, False, Nothing)
                While Rs1.Read
                    CONTRighe = CONTRighe + 1
                    ' The header and the note are printed once, before the first row, so an empty
                    ' result adds nothing to the report.
                    If CONTRighe = 1 Then
                        Call IncassoPagamFattIVAxCassa_Stampa_Testata(PrintReport_Obj, False)

                        PrintReport_Obj.AddRow("")
                        PrintReport_Obj.AddRow("Le scadenze seguenti si riferiscono a documenti emessi da oltre un anno e non risultano pagate.")
                        PrintReport_Obj.AddRow("Se devono essere incluse nella dichiarazione : ")
                        PrintReport_Obj.AddRow("   - Sommarle ai totali calcolati ")
                        PrintReport_Obj.AddRow("   - Modificare la scadenza togliendo la gestione 'IVA per Cassa' per non sommarla nei mesi successivi")
                        PrintReport_Obj.AddRow("")
                    End If
                    Dim ImportoScad As Double

                    ImportoScad = Conv(Rs1.FieldValue("SC_IMPORTO"), VariantType.Double, "")

                    Dim NumFattScad As Long
                    Dim GruppoSpeseCliente As FatturaClienti
                    Dim Message3 As String = ""
                    NumFattScad = Conv(Rs1.FieldValue("SC_RIFFATT"), VariantType.Long, "")
                    GruppoSpeseCliente = New FatturaClienti(NumFattScad, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
                    If True Then
                        Message3 &= ConvSSFixedLength("", 10, False) & " "
                        Message3 &= ConvSSFixedLength(Conv(GruppoSpeseCliente.Num_Es.Numero, VariantType.String, ""), 10, False) & " "
                        Message3 &= ConvSSFixedLength(Conv(GruppoSpeseCliente.Num_Es.Data, VariantType.String, ""), 10, False) & " "    'Data sostituita con data Fattura/nota cr
                        Message3 &= ConvSSFixedLength(Conv(GruppoSpeseCliente.CliForFat, VariantType.String, ""), 5, False) & " "
                        Message3 &= ConvSSFixedLength(Conv(GruppoSpeseCliente.DatiAnagSped.RagSoc, VariantType.String, ""), 13, False) & " "
                        Message3 &= ConvNSFormat(GruppoSpeseCliente.GetTotImpon(), 2, 15, True, True, False, False) & " "
                        Message3 &= ConvNSFormat(GruppoSpeseCliente.GetTotImpos(), 2, 15, True, True, False, False) & " "
                        Message3 &= ConvNSFormat(GruppoSpeseCliente.GetTotFat(), 2, 15, True, True, False, False) & " "
                        ' These rows show the instalment amount for the user to add to the
                        ' declared totals by hand, as the note above says.
                        Message3 &= ConvSSFixedLength("Importo Rata : ", 15, False) & " "
                        Message3 &= ConvNSFormat(ImportoScad, 2, 15, True, True, False, False) & " "
                        PrintReport_Obj.AddRow(Message3)

                    End If

                End While
                ' An error anywhere in this section drops the rest of the list silently, and
                ' printing still goes ahead.
                Rs1.Close()
                Rs1 = Nothing
            End If
        Catch ex As Exception
        End Try

        Try
            ' Errors raised while printing are shown, and no log entry is built for them.
            If AncheStampa Then Stampa_DbClassEseguiStampa(PrintReport_Obj, PDF, True, False, True)
        Catch ex As Exception
            Dim ErrMessage As String = ""
            ' After a printing error the message is shown and the method returns here, so the log
            ' entry below is never built.
            Messaggio(ex.Message)
            Exit Sub
        End Try
        ' A log entry is built on every other call, even when nothing was printed.
        Dim LogStampa As New Log("Stampa Incassi Fatture con IVA Per Cassa", Log.LogType.LTInfo, "", #1/1/1900#, "")
    End Sub


End Class
