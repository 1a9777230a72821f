' Lists supplier payments on invoices under cash-basis VAT within a date range, one fixed-width
' text row per maturity, and adds up the taxable amount and the VAT that each payment makes due.
' The print method picks maturity rows by a two-branch SQL query and works out each row's euro
' split. The header method starts each page. Both methods share the period fields
' StaFattIvaSosp_DaData and StaFattIvaSosp_AData, the page counter StaFattIvaSosp_Pag and the row
' counter StaFattIvaSosp_RIGA. The final totals are left in CalcoloIVASOSP_Impon and
' CalcoloIVASOSP_Imposta for other members of the class to read.
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.DBFunct
Imports LormeTo
Imports LormeTo.Gea

Partial Public Class Contab_StampeElenchi : Inherits DBClass

    ''' <summary>
    ''' When AncheStampa is False, rows are still built in the print object and the totals are still
    ''' stored, but nothing is printed or logged. This lets the method be used only to compute the
    ''' totals.
    ''' </summary>
    Private Sub PagamFattIVAxCassa_Stampa(ByVal AncheStampa As Boolean, ByVal DaData As Date, ByVal AData As Date, _
                           Optional ByVal NOTUSED_Preview As Boolean = True, _
                           Optional ByVal PDF As Boolean = False)

        ' The totals are reset first, so a cancelled prompt that returns early leaves them at zero
        ' rather than holding an earlier run's values.
        CalcoloIVASOSP_Impon = 0
        CalcoloIVASOSP_Imposta = 0
        ' This print object is made without a prompt. It stays in use only when AncheStampa is
        ' False.
        Dim AbsPrintData As Object = Me.Stampa_DbClassSetPrinter(Printer.TypePrint.Text, PDF, , True)

        If AncheStampa Then
            Dim Msg1 As String = ""
            Msg1 = Msg1 & Traduci("Stampa pagamenti di fatture con IVA per Cassa compresi nel periodo", GlobalLanguage.ENG) & vbCrLf
            Msg1 = Msg1 & Traduci("Pur non trattandosi di stampa fiscale si consiglia di conservarla unitamente alla stampa dei Registri IVA", GlobalLanguage.ENG) & vbCrLf
            ' With "ASK" the user is shown Msg1. A Nothing result means the user cancelled, and
            ' the method stops before any query runs.
            AbsPrintData = Me.Stampa_DbClassSetPrinter(Printer.TypePrint.Text, PDF, , True, "ASK", Msg1)
            If AbsPrintData Is Nothing Then Return
            AbsPrintData.PDoc.DocumentName = "Stampa Pagamenti Fatture con Iva Per Cassa"
        End If

        'INFO AZIENDA
        StaFattIvaSosp_DaData = DaData
        ' The header method reads these two fields to print the period in its second line.
        StaFattIvaSosp_AData = AData
        IncassoPagamFattIVAxCassa_Stampa_Testata(AbsPrintData, True)

        '*****************************      
        'INIZIO ELABORAZIONI ANALITICHE
        '*****************************
        Dim DaDataEs As Date = DaData.AddYears(-1)
        ' The same period shifted back one year bounds the invoice dates used by the query.
        Dim AdataEs As Date = AData.AddYears(-1)

        Dim SQL As String
        SQL = "SC_SCADENZIARIO"
        SQL = DBCreaJoin(SQL, "AN_ANAG", "SC_SCADENZIARIO.SC_CLIFOR = AN_ANAG.AN_COD")
        SQL = DBCreaJoin(SQL, "FF_TFAT", "SC_SCADENZIARIO.SC_RIFFATTFORN = FF_TFAT.TF_NUMERO")
        SQL = "FROM " & SQL
        Dim SQLSel As String = "SELECT SC_SCADENZIARIO.*, TF_IMPONVAL, TF_IMPOSVAL, TF_RITACC, TF_RITENASARCO, AN_RAGSOC " & SQL
        SQLSel = SQLSel & " WHERE ( "
        ' First branch: passive cash-VAT maturities with a non-zero paid amount, paid within the
        ' period, on invoices dated no earlier than one year before DaData.
        SQLSel = SQLSel & " (SC_DATAEFFPAG Between " & CSQL(DaData, ConvSQL.Data) & " And  " & CSQL(AData, ConvSQL.Data) & ") "
        SQLSel = SQLSel & " AND TF_DATAFAT_ES >= " & CSQL(DaDataEs, ConvSQL.Data) & " "
        SQLSel = SQLSel & " AND SC_TIPO = " & CSQL(GEA_TipoScadenze.Passive, ConvSQL.Numero)
        SQLSel = SQLSel & " AND (SC_IVAXCASSA = " & CSQL(True, ConvSQL.Booleano) & ") "
        SQLSel = SQLSel & " AND (SC_IMPPAGATO <> 0) "
        SQLSel = SQLSel & " ) OR ( "
        ' Second branch: cash-VAT maturities on invoices dated in the period one year earlier that
        ' are unpaid or paid after AData. These still appear, with a blank payment date when
        ' unpaid.
        SQLSel = SQLSel & " (TF_DATAFAT_ES Between " & CSQL(DaDataEs, ConvSQL.Data) & " And  " & CSQL(AdataEs, ConvSQL.Data) & ") "
        SQLSel = SQLSel & " AND SC_TIPO = " & CSQL(GEA_TipoScadenze.Passive, ConvSQL.Numero)
        SQLSel = SQLSel & " AND (SC_IVAXCASSA = " & CSQL(True, ConvSQL.Booleano) & ") "
        SQLSel = SQLSel & " AND (SC_IMPPAGATO = 0 OR SC_DATAEFFPAG > " & CSQL(AData, ConvSQL.Data) & ") "
        SQLSel = SQLSel & " ) "
        ' Ordering by payment date groups the unpaid rows, whose payment date is empty, apart from
        ' the dated ones.
        SQLSel = SQLSel & " ORDER BY SC_DATAEFFPAG "
        Dim TotImpon As Double = 0
        Dim TotIVA As Double = 0
        Dim RS As New ClsB_Base.DBReader
        RS.Open(, , SQLSel)
        While RS.Read()
            ' The header leaves the counter at 5, so a page holds about 86 detail rows before the
            ' next header forces a page break.
            If StaFattIvaSosp_RIGA > 90 Then IncassoPagamFattIVAxCassa_Stampa_Testata(AbsPrintData, True) 'cambio pag.

            Dim DataPag As Date = CDate(Conv(RS.FieldValue("SC_DATAEFFPAG"), VariantType.Date))
            Dim Valuta As String = CStr(Conv(RS.FieldValue("SC_VALUTA"), VariantType.String))
            Dim ImpRata As Double = CDbl(Conv(RS.FieldValue("SC_IMPORTO"), VariantType.Double))
            Dim ImpPagRata As Double = CDbl(Conv(RS.FieldValue("SC_IMPPAGATO"), VariantType.Double))

            Dim ImpTotImpon As Double = CDbl(Conv(RS.FieldValue("TF_IMPONVAL"), VariantType.Double))
            Dim ImpTotImpos As Double = CDbl(Conv(RS.FieldValue("TF_IMPOSVAL"), VariantType.Double))
            Dim ImpTotRitAcc As Double = CDbl(Conv(RS.FieldValue("TF_RITACC"), VariantType.Double))
            Dim ImpTotRitEnasarco As Double = CDbl(Conv(RS.FieldValue("TF_RITENASARCO"), VariantType.Double))

            Dim CliOrFor As String = CStr(Conv(RS.FieldValue("AN_RAGSOC"), VariantType.String))
            'calcolo come viene incassato
            Dim ImponVal As Double
            Dim ImpostaVal As Double
            Dim trovato As Boolean = False
            ' Reading the stored cash-VAT split can fail; the exception is swallowed and trovato
            ' stays False, so the proportional calculation below is used instead.
            Try
                ImponVal = CDbl(Conv(RS.FieldValue("SC_IVAXCASSA_IMPONIBILE"), VariantType.Double))
                ImpostaVal = CDbl(Conv(RS.FieldValue("SC_IVAXCASSA_IMPOSTA"), VariantType.Double))
                If ImponVal > 0 Or ImpostaVal > 0 Then
                    trovato = True
                    ImpTotImpos = Arrotonda(ImpostaVal, GBL_ARROTONDAMENTO_EURO)
                    ' The taxable amount defaults to the paid amount minus the stored tax, and the
                    ' stored taxable amount replaces it when positive. Example: paid 610 and
                    ' stored tax 110 with no stored taxable amount gives 500.
                    ImpTotImpon = Arrotonda(ImpPagRata - ImpTotImpos, GBL_ARROTONDAMENTO_EURO)
                    If ImponVal > 0 Then ImpTotImpon = Arrotonda(ImponVal, GBL_ARROTONDAMENTO_EURO)
                Else 'Sono questi vuoti nei casi DOC_TRA per cui calcolo proporzionale
                End If
            Catch ex As Exception
            End Try
            'Se Hanno rinunciato al calcolo proporzionale in euro:
            Dim Impon As Double = CDbl(Conv(ImpTotImpon, VariantType.Double))
            ' If no split is stored and the invoice is in euro and fully paid, these remain the
            ' invoice's own taxable and tax totals.
            Dim Imposta As Double = CDbl(Conv(ImpTotImpos, VariantType.Double))

            If Not trovato Then
                ' A proportional split is needed for foreign currency, or when the payment is
                ' below the invoice total net of both withholdings, which means a partial payment.
                If Valuta <> GetGBL_EURO() Or ImpPagRata < ImpTotImpon + ImpTotImpos - ImpTotRitAcc - ImpTotRitEnasarco Then
                    If Valuta <> GetGBL_EURO() Then
                        ImpPagRata = ConvertiValutaEuro(ImpPagRata, Valuta)
                        ImpRata = ConvertiValutaEuro(ImpRata, Valuta)
                        ImpTotImpon = ConvertiValutaEuro(ImpTotImpon, Valuta)
                        ImpTotImpos = ConvertiValutaEuro(ImpTotImpos, Valuta)
                    End If
                    'ATTENZIONE CALCOLO PROPORZIONALE MA MARGINI DI ERRORE
                    Dim PercIVA As Single = CSng(ImpTotImpos / ImpTotImpon)
                    If ImpPagRata > 0 Then
                        ' The tax is taken out of the gross payment. Example: 610 / 1.22 * 0.22 =
                        ' 110, so Impon = 610 - 110 = 500. The taxable amount is found by
                        ' subtraction, so the two parts always add up to the payment.
                        Imposta = Arrotonda(ImpPagRata / (1 + PercIVA) * PercIVA, GBL_ARROTONDAMENTO_EURO)
                        Impon = Arrotonda(CDbl(Conv(ImpPagRata - Imposta, VariantType.Double, "")), GBL_ARROTONDAMENTO_EURO)
                    Else 'ImpPagRata = 0
                        ' With nothing paid, the maturity amount ImpRata is split instead, so
                        ' unpaid rows still show the VAT they would carry.
                        Imposta = Arrotonda(ImpRata / (1 + PercIVA) * PercIVA, GBL_ARROTONDAMENTO_EURO)
                        Impon = Arrotonda(CDbl(Conv(ImpRata - Imposta, VariantType.Double, "")), GBL_ARROTONDAMENTO_EURO)
                    End If
                End If
            End If

            ' The maturity's supplier-invoice ID loads the document for its number, date, currency
            ' and totals.
            Dim IDDoc As Long = CLng(Conv(RS.FieldValue("SC_RIFFATTFORN"), VariantType.Double))
            Dim Doc As New FatturaFornitore(IDDoc)
            Dim NumDoc As String = CStr(Conv(Doc.Num_Es.Serie, VariantType.String) + _
                                   Conv(Doc.Num_Es.Numero, VariantType.String) + _
                                   Conv(Doc.Num_Es.Ext, VariantType.String))
            ' A maturity whose invoice record is missing is still printed and totalled, with
            ' placeholder text in the number and name columns.
            If Not Doc.Exist Then NumDoc = "*NO RifID*" : Doc.CliForFat = "Manca" : CliOrFor = "#ID in Scaden"
            Dim DataDoc As String = CStr(Conv(Doc.Num_Es.Data, VariantType.String, ""))

            'INIZIO RIGA STAMPA
            Dim Riga As String = ""
            ' Only paid maturities print a payment date; unpaid rows from the second query branch
            ' leave the column blank.
            If ImpPagRata > 0 Then
                Riga = Riga & ConvSSFixedLength(CStr(Conv(DataPag, VariantType.String, "")), 10, False) & " "
            Else 'caso DOC_TRA
                Riga = Riga & ConvSSFixedLength("", 10, False) & " " 'data incasso
            End If
            Riga = Riga & ConvSSFixedLength(CStr(Conv(NumDoc, VariantType.String, "")), 10, True) & " "
            Riga = Riga & ConvSSFixedLength(CStr(Conv(DataDoc, VariantType.String, "")), 10, False) & " "
            Riga = Riga & ConvSSFixedLength(CStr(Conv(Doc.CliForFat, VariantType.String, "")), 5, False) & " "
            Riga = Riga & ConvSSFixedLength(CStr(Conv(CliOrFor, VariantType.String, "")), 13, False) & " "
            Riga = Riga & ConvSSFixedLength(CStr(Conv(Doc.Valuta, VariantType.String, "")), 3, False)
            ' These three columns show the invoice's own totals in its currency. The last two
            ' columns show this row's euro split.
            Riga = Riga & ConvNSFormat(Doc.GetTotImpon(), 2, 14, True) & " "
            Riga = Riga & ConvNSFormat(Doc.GetTotImpos(), 2, 14, True) & " "
            Riga = Riga & ConvNSFormat(Doc.GetTotFat(), 2, 14, True) & " "
            Riga = Riga & ConvNSFormat(Impon, 2, 15, True) & " "
            Riga = Riga & ConvNSFormat(Imposta, 2, 15, True) & " "
            AbsPrintData.AddRow(Riga)
            'VALUTAZIONI SU CALCOLO DELL'IVA PER CASSA DI DITTA
            '============================================


            StaFattIvaSosp_RIGA += 1
            ' The page-row counter and both totals go up once per row, including rows with
            ' placeholder invoice data.
            TotImpon += Impon
            TotIVA += Imposta
            '============================================
        End While
        RS.Close()
        RS = Nothing
        ' The totals are stored only after the loop finishes, so other members see the figures for
        ' the whole period.
        CalcoloIVASOSP_Impon = TotImpon
        CalcoloIVASOSP_Imposta = TotIVA

        Dim Riga1 As String = ""
        ' The columns before the split columns add up to 101 characters (91 + 10), so the dashes
        ' and totals sit under the Impon and Imposta columns.
        Riga1 = ConvSSFixedLength("", 91, False)
        Riga1 = Riga1 & ConvSSFixedLength("", 10, False)
        Riga1 = Riga1 & "--------------- "
        Riga1 = Riga1 & "--------------- "
        AbsPrintData.AddRow(Riga1)

        Riga1 = ConvSSFixedLength("", 91, False)
        Riga1 = Riga1 & "Totali    "
        Riga1 = Riga1 & ConvNSFormat(TotImpon, 2, 15, True) & " "
        Riga1 = Riga1 & ConvNSFormat(TotIVA, 2, 15, True) & " "
        AbsPrintData.AddRow(Riga1)

        '*****************************
        'STAMPA
        '*****************************
        Try
            ' Printing errors are shown, and no log entry is created for them.
            If AncheStampa Then Me.Stampa_DbClassEseguiStampa(AbsPrintData, PDF)
        Catch ex As Exception
            Dim Tmp As String = ""
            ' The error is shown and the method exits, so the log entry below is created only
            ' after a successful print or when no print was asked for.
            Messaggio(ex.Message)
            Exit Sub
        End Try

        ' The entry records only the report's name at info level.
        Dim LOG As New ClsB_Base.Log("Stampa Pagamenti Fatture con IVA Per Cassa", ClsB_Base.Log.LogType.LTInfo, , #1/1/1900#)

    End Sub

    ''' <summary>
    ''' Prints the five header rows of a page. IsForn switches the labels between supplier payments
    ''' and customer receipts.
    ''' </summary>
    Private Sub IncassoPagamFattIVAxCassa_Stampa_Testata(ByRef Printer As Object, Optional ByVal IsForn As Boolean = False)
        ' A page break comes before every header except when the page counter is still zero, so
        ' the first page opens without a blank page only if the counter is zero at the start.
        If StaFattIvaSosp_Pag > 0 Then Printer.AddAfterPage()
        StaFattIvaSosp_Pag += 1
        Dim T1 As String = "Azienda : " + GetCOMPANY_NAME() + _
                           " - Data : " + Conv(Now().Date) + _
                           " - Pag. " + CStr(StaFattIvaSosp_Pag)
        Dim INC As String = "Incassi "
        If IsForn Then INC = "Pagamenti "
        Dim T2 As String = INC + "Fatture con IVA in Sospensione o per Cassa" + _
                           " Dal " + Conv(StaFattIvaSosp_DaData, VariantType.String) + _
                           " al " + Conv(StaFattIvaSosp_AData, VariantType.String)
        Dim Titolo As String = ""
        If IsForn Then
            Titolo = Titolo & ConvSSFixedLength("Data Pag.", 10, False) & " "
        Else
            Titolo = Titolo & ConvSSFixedLength("Data Inc.", 10, False) & " "
        End If
        Titolo = Titolo & ConvSSFixedLength("Num. Fatt.", 10, False) & " "
        Titolo = Titolo & ConvSSFixedLength("Data Fatt.", 10, False) & " "
        Titolo = Titolo & ConvSSFixedLength("Cod.", 5, False) & " "
        If IsForn Then
            Titolo = Titolo & ConvSSFixedLength("Fornitore", 13, False) & " "
        Else
            Titolo = Titolo & ConvSSFixedLength("Cliente", 13, False) & " "
        End If
        Titolo = Titolo & ConvSSFixedLength("Div", 3, False)
        Titolo = Titolo & ConvSSFixedLength(" Impon.Fattura", 14, False) & " "
        Titolo = Titolo & ConvSSFixedLength("   IVA Fattura", 14, False) & " "
        Titolo = Titolo & ConvSSFixedLength("   Tot.Fattura", 14, False) & " "
        Titolo = Titolo & ConvSSFixedLength("Impon.+Es.(EUR)", 15, False) & " "
        Titolo = Titolo & ConvSSFixedLength("IVA Incass(EUR)", 15, False) & " "
        ' The separator is 132 blanks turned into dashes, about the width of a full detail row.
        Dim RigaSep As String = ConvSSFixedLength("", 132, False)
        RigaSep = RigaSep.Replace(" ", "-")

        Printer.AddRow(T1)
        Printer.AddRow(T2)
        Printer.AddRow(RigaSep)
        Printer.AddRow(Titolo)
        Printer.AddRow(RigaSep)

        ' Five rows have just been written: the two title lines, two separators and the column
        ' titles. The caller's page-break check counts on top of this value.
        StaFattIvaSosp_RIGA = 5
    End Sub


End Class
