' Builds and prints fixed-width text reports of invoices whose VAT is suspended, and computes
' totals for them. RiepilogoFattSplitPayment_Stampa stores the period, resets the page counter and
' gets a printer object. It then prints a header and queries the invoices in that period. For each
' invoice it loads the document, packs its VAT and exemption lines into a semicolon-separated memo
' string, and parses that string back into printed rows and running totals. The header routines
' share the class fields StaFattIvaSosp_Pag, StaFattIvaSosp_RIGA, StaFattIvaSosp_DaData and
' StaFattIvaSosp_AData with the main routine, so the period fields must be set and the page
' counter reset before the first header is printed.
Partial Public Class Contab_StampeElenchi
    Inherits ClsB_Base.DBClass

#Region "Riepilogo Fatture IVA per Cassa"

#End Region

    ''' <summary>
    ''' Prints the page header of the cash-VAT report; wTIPO selects the layout: 1 is payments
    ''' (supplier columns), 9 is a totals-only header, and any other value is receipts (client
    ''' columns).
    ''' </summary>
    Private Sub RiepilogoFattIVAxCassa_Stampa_Testata(ByRef Printer As Object, ByVal wTIPO As Integer)

        ' The page counter is 0 only on the first call, so no page break comes before the first
        ' page; every later call starts a new page first.
        If StaFattIvaSosp_Pag > 0 Then
            Printer.AddAfterPage()
        End If

        StaFattIvaSosp_Pag = StaFattIvaSosp_Pag + 1
        Dim tit1 As String = "Azienda : " & ClsB_Base.Global.GetCOMPANY_NAME() & " - Pag. " & StaFattIvaSosp_Pag
        Dim tit2 As String = "INCASSI "
        ' Receipts is the default title; 1 and 9 override it, so an unknown wTIPO still prints as
        ' receipts.
        If wTIPO = 1 Then tit2 = "PAGAMENTI "
        If wTIPO = 9 Then tit2 = "TOTALI "
        tit2 = tit2 + "Fatture con IVA per Cassa dal " + ClsB_Base.Global.Conv(StaFattIvaSosp_DaData, VariantType.String, "") + " al " + ClsB_Base.Global.Conv(StaFattIvaSosp_AData, VariantType.String, "")
        Dim op_testo As String

        ' The totals layout prints only the two title lines and a blank line, with no column
        ' headings or separators.
        If wTIPO = 9 Then
            ' Solo Tot. Fattura / + Pag.Fatt
            Printer.AddRow(tit1)
            Printer.AddRow(tit2)
            Printer.AddRow("")
            ' Sets the row counter to the number of rows just printed (3), which a caller can
            ' compare against a page limit.
            StaFattIvaSosp_RIGA = 3

        Else
            ' Titoli per i dettagli del documento
            op_testo = ""
            op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Data Fatt.", 10, False) & " "
            op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Num. Fatt.", 10, False) & " "
            op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Cod.", 5, False) & " "
            ' Only the party label changes between payments and receipts; the column width stays
            ' at 13, so both layouts line up the same way.
            If wTIPO = 1 Then
                op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Fornitore", 13, False) & " "
            Else
                op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Cliente", 13, False) & " "
            End If
            op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Dv ", 3, False)
            op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Impon.Fattura", 13, False) & " "
            op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("  IVA Fattura", 13, False) & " "
            op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("  Tot.Fattura", 13, False) & " "
            If wTIPO = 1 Then
                op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Data Pag.", 10, False) & " "
            Else
                op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Data Inc.", 10, False) & " "
            End If
            op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Impon.+Es.(E)", 13, False) & " "
            op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("IVA Inc.(EUR)", 13, False) & " "
            op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("IVA", 6, False) & " "

            ' Riga separatrice
            Dim wLine As String = ClsB_Base.Global.ConvSSFixedLength("", 132, False)
            ' Pads an empty string to 132 spaces and turns every space into a dash, giving a
            ' 132-character rule.
            wLine = wLine.Replace(" ", "-")

            ' Stampa del Titolo
            Printer.AddRow(tit1)
            Printer.AddRow(tit2)
            Printer.AddRow(wLine)
            Printer.AddRow(op_testo)
            Printer.AddRow(wLine)
            ' Five header rows were printed: two titles, two rules and the column headings.
            StaFattIvaSosp_RIGA = 5

        End If


    End Sub

    ''' <summary>
    ''' Prints the split-payment invoice summary for DaData..AData and stores the taxable and VAT
    ''' totals in CalcoloIVASplitPayment_Impon and CalcoloIVASplitPayment_Imposta. With AncheStampa
    ''' False the report is built and the totals are stored, but printing is not run. PDF is passed
    ''' through to printer setup and execution.
    ''' </summary>
    Public Sub RiepilogoFattSplitPayment_Stampa(ByVal DaData As Date, ByVal AData As Date, Optional ByVal AncheStampa As Boolean = True, Optional PDF As Boolean = False)

        StaFattIvaSosp_DaData = DaData
        StaFattIvaSosp_AData = AData
        ' Resetting the page counter makes the first header call skip the page break and number
        ' the first page as 1.
        StaFattIvaSosp_Pag = 0

        ' Titolo del Report
        Dim Titolo As String = "Riepilogo delle Fatture con Split Payment"

        ' Variabili per intestazione raggruppamento
        Dim IntestTxt As String = ""

        ' Stampa intestazione del Report
        IntestTxt = IntestTxt & ClsB_Base.Global.Traduci(Titolo, ClsB_Base.Global.GlobalLanguage.Italiano, True, True, False) & vbCrLf

        ' Instanziazione dell'oggetto ptint e provider di stampa
        Dim ptint As Object

        ptint = MyBase.Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Text, PDF, "", True, "ASK", IntestTxt, False)
        ' If no printer is obtained, the method exits before querying, so the
        ' CalcoloIVASplitPayment totals keep their previous values.
        If ptint Is Nothing Then
            Exit Sub
        End If

        ' Nome del Documento
        ptint.PDoc.DocumentName = Titolo

        ' Collection raggruppatore
        Dim ColSplitPay As New Collection
        ClsB_Base.Global.ClearCollection(ColSplitPay)

        ' Collection dei totali sempre utile anche quando si stampa solo anno contabile e totali
        Dim TotColl_Impon As New Collection
        Dim TotColl_Impos As New Collection
        ClsB_Base.Global.ClearCollection(TotColl_Impon)
        ClsB_Base.Global.ClearCollection(TotColl_Impos)

        Dim wAliquota As String = ""

        ' Gestione attivita
        Dim Attivita As ClsB_Base.Log
        Dim wStorico As Boolean = True

        ' Stampa intestazioni delle colonne
        Call RiepilogoFattSplitPayment_Stampa_Testata(ptint)

        ' [1] Costruzione query + lista dati anagrafica
        Dim xSQL As String = "FA_TFAT"
        ' Joins invoice headers to the registry on the billing party code so that AN_RAGSOC can be
        ' printed next to each invoice.
        xSQL = ClsB_Base.DBFunct.DBCreaJoin(xSQL, "AN_ANAG", "FA_TFAT.TF_CLIFAT = AN_ANAG.AN_COD")
        xSQL = "FROM " & xSQL

        ' lista dei codici principali del record corrente
        Dim Query As String = "SELECT FA_TFAT.*, AN_ANAG.AN_RAGSOC " & xSQL

        ' lista dei codici principali del record corrente
        Query = Query & " WHERE  "

        ' Filtro Competenza Economica
        Query = Query & " (TF_DATAFAT_ES Between " & ClsB_Base.DBFunct.CSQL(DaData, ClsB_Base.ConvSQL.DataAncheVuota, False) & " And  " & ClsB_Base.DBFunct.CSQL(AData, ClsB_Base.ConvSQL.DataAncheVuota, False) & ") "

        ' Filtro per condizione di IVA in sospensione
        Query = Query & " AND TF_IVAINSOSPENSIONE = " & ClsB_Base.DBFunct.CSQL(True, ClsB_Base.ConvSQL.Bool, False)
        ' Keeps only invoices dated within the period on TF_DATAFAT_ES that have suspended VAT,
        ' excluding pro-forma invoices. They are ordered by that date, which sets the print order.
        Query = Query & " AND TF_TIPO <> " & ClsB_Base.DBFunct.CSQL(Gea.GetGBL_TIPOFATTURA_FATTURAPROFORMA(), ClsB_Base.ConvSQL.CHAR_CV, False)
        Query = Query & " ORDER BY TF_DATAFAT_ES "

        Dim TotImpon As Double = 0
        Dim TotEsentiIva As Double = 0
        Dim TotImpos As Double = 0

        Dim Rec As New ClsB_Base.DBReader(Nothing, Nothing, "", False, Nothing, True)
        ' The query is built by concatenation, but the dates and flags go through CSQL, which
        ' formats them for the SQL text.
        Rec.Open("", Nothing, Query, False, Nothing)

        While Rec.Read

            ' The page limit is checked once per invoice, not once per row. A new header starts
            ' when more than 90 rows are counted, and all rows of one invoice go to the same page
            ' even if that pushes past 90.
            If StaFattIvaSosp_RIGA > 90 Then
                ' Stampa intestazioni delle colonne
                Call RiepilogoFattSplitPayment_Stampa_Testata(ptint)
            End If


            Dim wCliente As String = ClsB_Base.Global.Conv(Rec.FieldValue("AN_RAGSOC"), VariantType.String, "")

            Dim Documento_Num As String = "*NO RifID*"
            Dim Documento_Data As Date = New Date(1900, 1, 1)
            Dim Documento_Anag As String = ""
            Dim Documento_Totali As String = ""
            ' TF_NUMERO is the key used to load the full document below.
            Dim Documento_ID_Num As Long = ClsB_Base.Global.Conv(Rec.FieldValue("TF_NUMERO"), VariantType.Double, "")
            Dim FC As LormeTo.FatturaClienti = New LormeTo.FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
            ' The object is rebuilt with the real ID. When the document does not exist, the
            ' placeholder number "*NO RifID*", the 1/1/1900 date and empty totals stay in place.
            FC = New LormeTo.FatturaClienti(Documento_ID_Num, True, Nothing, Nothing, False, Nothing, Nothing, Nothing)
            If FC.Exist = True Then
                ' The displayed number joins series, number and extension with no separators.
                Documento_Num = ClsB_Base.Global.Conv(FC.Num_Es.Serie, VariantType.String, "") + ClsB_Base.Global.Conv(FC.Num_Es.Numero, VariantType.String, "") + ClsB_Base.Global.Conv(FC.Num_Es.Ext, VariantType.String, "")
                Documento_Data = ClsB_Base.Global.Conv(FC.Num_Es.Data, VariantType.Date, "")
                Documento_Anag = ""
                ' The registry block is 5 + 1 + 24 + 1 + 3 = 34 characters, matching the 34-wide
                ' field in the first detail row.
                Documento_Anag = Documento_Anag & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Conv(FC.CliForFat, VariantType.String, ""), 5, False) & " "
                Documento_Anag = Documento_Anag & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Conv(wCliente, VariantType.String, ""), 24, False) & " "
                Documento_Anag = Documento_Anag & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Conv(FC.Valuta, VariantType.String, ""), 3, False)
                Documento_Totali = ""
                ' Three 13-wide amounts, each followed by a space, make 42 characters, matching
                ' the 42-wide totals field of the detail row.
                Documento_Totali = Documento_Totali & ClsB_Base.Global.ConvNSFormat(FC.GetTotImpon(), 2, 13, True, True, False, False) & " "
                Documento_Totali = Documento_Totali & ClsB_Base.Global.ConvNSFormat(FC.GetTotImpos(), 2, 13, True, True, False, False) & " "
                Documento_Totali = Documento_Totali & ClsB_Base.Global.ConvNSFormat(FC.GetTotFat(), 2, 13, True, True, False, False) & " "
            Else
                ' When the document is missing, this text takes the registry column, so the row
                ' still shows the ID and the client name.
                Documento_Anag = "# Manca ID " & Documento_ID_Num & " di " & wCliente
            End If

            ' Carica dettagli di IVA inseriti nel documento
            Dim wVal As String = ""
            ' The document's VAT and exemption breakdowns must be computed before the
            ' GetElemento_Valorizza calls below can return them.
            FC.Valorizza(False)
            Dim DocDetIVA As LormeTo.Documenti_Valorizza_IVA
            Dim DocDetESE As LormeTo.Documenti_Valorizza_Esenz
            ' Reads up to 99 VAT lines, stopping at the first one with zero taxable amount, so a
            ' zero line cuts off any lines after it.
            For i As Integer = 1 To 99

                ' Fix degli utlimi righe vuote
                DocDetIVA = FC.GetElemento_Valorizza_IVA(i)
                If DocDetIVA.Impon = 0 Then
                    Exit For
                End If

                ' Esamina IVA
                Dim wIva As Single = Gea.GetGBL_IVAORD()
                ' A zero rate falls back to the rate returned by Gea.GetGBL_IVAORD, so the printed
                ' rate is never 0% for a VAT line.
                If DocDetIVA.PercIVA <> 0 Then
                    wIva = DocDetIVA.PercIVA
                End If
                ' Credit notes are turned negative so they subtract from the report totals; for
                ' example, a 100 / 22 line becomes -100 / -22.
                If Gea.IsNotaDiCredito(FC.TipoDocumento) = True Then
                    DocDetIVA.Impon = DocDetIVA.Impon * -1
                    DocDetIVA.Impos = DocDetIVA.Impos * -1
                End If
                Dim DatiIvato As String = ""
                ' VAT rows have the form "taxable;tax;rate;0;;", for example "100;22;22;0;;".
                ' Column 4 (the indeducible percentage) is always 0, and column 5 (the exemption
                ' code) is empty.
                DatiIvato = DatiIvato + ClsB_Base.Global.Conv(DocDetIVA.Impon, VariantType.String, "")
                DatiIvato = DatiIvato & ";"
                DatiIvato = DatiIvato + ClsB_Base.Global.Conv(DocDetIVA.Impos, VariantType.String, "")
                DatiIvato = DatiIvato & ";"
                DatiIvato = DatiIvato + ClsB_Base.Global.Conv(wIva, VariantType.String, "")
                DatiIvato = DatiIvato & ";0;;"
                wVal = wVal & DatiIvato & vbCrLf
            Next

            ' Carica dettagli di Esenzione inseriti nel documento
            For i As Integer = 1 To 99

                ' Fix degli utlimi righe vuote
                DocDetESE = FC.GetElemento_Valorizza_Esenz(i)
                ' Like the VAT loop, this stops at the first exemption line with zero taxable
                ' amount, with at most 99 lines.
                If DocDetESE.Impon = 0 Then
                    Exit For
                End If

                ' Esamina ESE
                If Gea.IsNotaDiCredito(FC.TipoDocumento) = True Then
                    ' Exemption lines carry no tax, so only the taxable amount is negated for
                    ' credit notes.
                    DocDetESE.Impon = DocDetESE.Impon * -1
                End If
                Dim DatiEsenz As String = ""
                ' Exemption rows have the form "taxable;0;0;0;code;", so column 5 holds the
                ' exemption code and marks the row as an exemption when it is parsed.
                DatiEsenz = DatiEsenz + ClsB_Base.Global.Conv(DocDetESE.Impon, VariantType.String, "")
                DatiEsenz = DatiEsenz & ";0;0;0;"
                DatiEsenz = DatiEsenz + ClsB_Base.Global.Conv(DocDetESE.Esenz, VariantType.String, "")
                DatiEsenz = DatiEsenz & ";"
                wVal = wVal & DatiEsenz & vbCrLf

                ' Scalo Eventuali esenz. non conatbilizzabili
                Dim Esenzione As LormeTo.Esenzione = Gea.GetEsenz(DocDetESE.Esenz)
                ' Exemptions flagged EscludiDaIVP are added up separately and later subtracted
                ' from the taxable total stored for the calculation. They are still printed and
                ' included in TotImpon.
                If Esenzione.EscludiDaIVP = True Then
                    TotEsentiIva = TotEsentiIva + DocDetESE.Impon
                End If

            Next

            ' Every VAT and exemption row was appended with a line break, so the number of memo
            ' lines equals the number of detail rows to print.
            Dim RigheCampoMemo As Integer = ClsB_Base.Global.NRigheCampoMemo(wVal)
            Dim NumeroRigaCampoMemo As Integer = 0

            ' Trasferisco sulle collezioni righe del doc
            For NumeroRigaCampoMemo = 1 To RigheCampoMemo
                Try
                    ' Each row is parsed back column by column; the Try around the row means a row
                    ' that fails to convert or print is skipped without stopping the report.
                    Dim wImpon As Double = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(wVal, NumeroRigaCampoMemo, 1, ";"), VariantType.Double, "")
                    Dim wImpos As Double = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(wVal, NumeroRigaCampoMemo, 2, ";"), VariantType.Double, "")
                    Dim wPerc As Single = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(wVal, NumeroRigaCampoMemo, 3, ";"), VariantType.Single, "")
                    Dim wPercInd As Single = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(wVal, NumeroRigaCampoMemo, 4, ";"), VariantType.Single, "")
                    Dim wEsen As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(wVal, NumeroRigaCampoMemo, 5, ";"), VariantType.String, "")
                    ' The label is rate plus "%", with "I" and the indeducible percentage appended
                    ' when that is above 0. An exemption code replaces the whole label with "E"
                    ' plus the code. For example, "100;22;22;0;;" gives "22%".
                    wAliquota = wPerc & "%"
                    If wPercInd > 0 Then
                        wAliquota = wAliquota & "I" & wPercInd
                    End If
                    If wEsen <> "" Then
                        wAliquota = "E" & wEsen
                    End If
                    ' Raggruppamento delle aliquote in collection
                    If ColSplitPay.Contains(wAliquota) = False Then
                        ' A Collection throws on a duplicate key, so each label is added only the
                        ' first time it appears.
                        ColSplitPay.Add(wAliquota, wAliquota)
                    End If


                    Dim RowsTxt As String = ""
                    ' Stampa Tasse e Totale
                    If NumeroRigaCampoMemo = 1 Then
                        ' Only the first row of an invoice carries date, number, registry and
                        ' totals (10+1+10+1+34+42 = 98 characters); later rows get 98 blanks so
                        ' the amounts stay in the same columns.
                        RowsTxt = RowsTxt & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Conv(Documento_Data, VariantType.String, ""), 10, False) & " "
                        RowsTxt = RowsTxt & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Conv(Documento_Num, VariantType.String, ""), 10, True) & " "
                        RowsTxt = RowsTxt & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Conv(Documento_Anag, VariantType.String, ""), 34, False)
                        RowsTxt = RowsTxt & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Conv(Documento_Totali, VariantType.String, ""), 42, False)
                    Else
                        RowsTxt = RowsTxt & ClsB_Base.Global.ConvSSFixedLength("", 98, False)
                    End If
                    RowsTxt = RowsTxt & ClsB_Base.Global.ConvNSFormat(wImpon, 2, 13, True, True, False, False) & " "
                    RowsTxt = RowsTxt & ClsB_Base.Global.ConvNSFormat(wImpos, 2, 13, True, True, False, False) & " "
                    RowsTxt = RowsTxt & ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Conv(wAliquota, VariantType.String, ""), 6, False) & " "
                    ' The amount columns appended here sit after position 98, under the
                    ' "Impon.+Es.(E)", "IVA S.P.(EUR)" and "IVA" headings.
                    ptint.AddRow(RowsTxt)

                    ' Totali Generali
                    StaFattIvaSosp_RIGA = StaFattIvaSosp_RIGA + 1
                    ' Running totals include every printed row: VAT and exemption lines, with
                    ' credit notes already negative.
                    TotImpon = TotImpon + wImpon
                    TotImpos = TotImpos + wImpos

                Catch ex As Exception
                    Dim dbg As String = ""
                End Try
            Next

        End While
        Rec.Close()
        Rec = Nothing

        Dim RowsTot As String
        RowsTot = ""
        ' Together, 88 + 10 blanks reach column 98, so the two dash groups fall under the taxable
        ' and VAT amount columns.
        RowsTot = ClsB_Base.Global.ConvSSFixedLength("", 88, False)
        RowsTot = RowsTot & ClsB_Base.Global.ConvSSFixedLength("", 10, False)
        RowsTot = RowsTot & "------------- "
        RowsTot = RowsTot & "------------- "
        ptint.AddRow(RowsTot)

        ' "Totali    " is 10 characters, so 88 blanks plus the label again end at column 98,
        ' aligning the totals with the detail amounts.
        RowsTot = ClsB_Base.Global.ConvSSFixedLength("", 88, False)
        RowsTot = RowsTot & "Totali    "
        RowsTot = RowsTot & ClsB_Base.Global.ConvNSFormat(TotImpon, 2, 13, True, True, False, False) & " "
        RowsTot = RowsTot & ClsB_Base.Global.ConvNSFormat(TotImpos, 2, 13, True, True, False, False) & " "
        ptint.AddRow(RowsTot)

        ' For example, TotImpon 1000 with 200 of excluded exemptions stores 800 as the taxable
        ' amount, while the VAT total is stored unchanged.
        CalcoloIVASplitPayment_Impon = TotImpon - TotEsentiIva
        CalcoloIVASplitPayment_Imposta = TotImpos


        Try
            ' LANCIO LA STAMPA
            If AncheStampa = True Then
                ' The totals are already stored at this point, so they are available even when
                ' AncheStampa is False or printing fails.
                MyBase.Stampa_DbClassEseguiStampa(ptint, PDF, True, False, True)
            End If
        Catch ex As Exception
            Dim dbg As String = ""
            ' A printing error is shown to the user, and the method returns before the activity
            ' log entry is created.
            Messaggio(ex.Message)
            Exit Sub
        End Try

        ' Creates an informational log entry named after the report title once the report has been
        ' built, and printed when AncheStampa was True.
        Attivita = New ClsB_Base.Log(Titolo, ClsB_Base.Log.LogType.LTInfo, "", #1/1/1900#, "")
    End Sub

    ''' <summary>
    ''' Prints the split-payment page header with the same page-break and page-number handling as
    ''' the cash-VAT header, but with a fixed layout.
    ''' </summary>
    Private Sub RiepilogoFattSplitPayment_Stampa_Testata(ByRef Printer As Object)

        ' The page counter is reset to 0 by the main routine, so the first header needs no page
        ' break.
        If StaFattIvaSosp_Pag > 0 Then
            Printer.AddAfterPage()
        End If

        StaFattIvaSosp_Pag = StaFattIvaSosp_Pag + 1
        Dim tit1 As String = "Azienda : " & ClsB_Base.Global.GetCOMPANY_NAME() & " - Pag. " & StaFattIvaSosp_Pag
        Dim tit2 As String
        tit2 = "Fatture con Split Payment dal " + ClsB_Base.Global.Conv(StaFattIvaSosp_DaData, VariantType.String, "") + " al " + ClsB_Base.Global.Conv(StaFattIvaSosp_AData, VariantType.String, "")

        ' Titoli per i dettagli del documento
        Dim op_testo As String = ""
        op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Data Fatt.", 10, False) & " "
        op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Num. Fatt.", 10, False) & " "
        op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Cod.", 5, False) & " "
        ' The client column here is 24 wide, matching the 24-wide name field in Documento_Anag, so
        ' the headings line up with the 34-character registry block.
        op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Cliente", 24, False) & " "
        op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Dv ", 3, False)
        op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Impon.Fattura", 13, False) & " "
        op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("  IVA Fattura", 13, False) & " "
        op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("  Tot.Fattura", 13, False) & " "
        op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("Impon.+Es.(E)", 13, False) & " "
        op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("IVA S.P.(EUR)", 13, False) & " "
        op_testo = op_testo & ClsB_Base.Global.ConvSSFixedLength("IVA", 6, False) & " "

        ' Riga separatrice
        Dim wLine As String = ClsB_Base.Global.ConvSSFixedLength("", 132, False)
        ' The rule is 132 dashes, while the heading line is 133 characters including its trailing
        ' space.
        wLine = wLine.Replace(" ", "-")

        ' Stampa del Titolo
        Printer.AddRow(tit1)
        Printer.AddRow(tit2)
        Printer.AddRow(wLine)
        Printer.AddRow(op_testo)
        Printer.AddRow(wLine)
        ' Five header rows were printed; the main loop adds one per detail row and reprints the
        ' header once the count passes 90.
        StaFattIvaSosp_RIGA = 5

    End Sub

End Class
