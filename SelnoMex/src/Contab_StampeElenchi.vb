' Prints, for sales or purchase invoices, the VAT that liquidation by document date moves into or
' out of a period compared with the registration date, and leaves the totals in public fields for
' the caller. The two public entry points zero those totals and pick a routine from the global
' settings: VAT on a cash basis goes to the cash routines, liquidation by document date goes to
' DifferenzeLIQIVA_xDataDoc_Stampa, and otherwise only a message is shown. That routine runs two
' queries, one for invoices to subtract and one for invoices to add, and writes fixed-width rows
' and totals to a text printer object. For sales it also calls itself on purchases to add the VAT
' of self-invoices. Period bounds and the row counter sit in shared instance fields, so the
' recursive call changes them too.
Imports ClsB_Base
Imports LormeTo
Imports LormeTo.Gea

Partial Public Class Contab_StampeElenchi
    Inherits ClsB_Base.DBClass

    'IVA SOSPENSA da vendita
    Private StaFattIvaSosp_DaData As Date = Now
    Private StaFattIvaSosp_AData As Date = Now
    Private StaFattIvaSosp_Pag As Integer = 0
    ''' <summary>
    ''' Counts the rows written since the last header; once it passes 90, the header routine is
    ''' called again.
    ''' </summary>
    Private StaFattIvaSosp_RIGA As Integer = 0

    ''' <summary>
    ''' Both entry points show this only when printing was requested and neither cash-basis VAT nor
    ''' liquidation by document date is active.
    ''' </summary>
    Public StampaRegIva_EccezioniLIQIVA_NonAttive_Msg As String = "Questa Funzione è disponibile solo attivando 'Iva per Cassa' o 'Liquidazione IVA per Data Documento'"

    ''' <summary>
    ''' Hold the imponibile and tax of the last run, written at the end of
    ''' DifferenzeLIQIVA_xDataDoc_Stampa. The entry points zero them first, so they stay zero when
    ''' no routine runs or the printer dialog is cancelled.
    ''' </summary>
    Public CalcoloIVASOSP_Impon As Double = 0
    Public CalcoloIVASOSP_Imposta As Double = 0

    Public CalcoloIVASplitPayment_Impon As Double = 0
    Public CalcoloIVASplitPayment_Imposta As Double = 0

    'LIBERA
    Private StaLib_RigheStampate As Integer = 0
    Private StaLib_ProgrPag As Integer = 0
    Private StaLib_DaDataComp As Date
    Private StaLib_ADataComp As Date
    Private StaLib_Prova As Boolean

#Region "IMPORT Incassi Pagamenti Fatture con IVA Per Cassa"

    ''' <summary>
    ''' Sales side. AncheStampa decides whether a printer is requested and the output printed; with
    ''' it False the document-date routine only computes the public totals. NOTUSED_Preview and PDF
    ''' are not passed on.
    ''' </summary>
    Public Sub StampaRegIva_DifferenzeLIQIVA_FattAttive(ByVal AncheStampa As Boolean, ByVal DaData As Date, ByVal AData As Date, Optional ByVal NOTUSED_Preview As Boolean = True, Optional ByVal PDF As Boolean = False)
        CalcoloIVASOSP_Impon = 0
        CalcoloIVASOSP_Imposta = 0
        If (Gea.GetGBL_GESTIONE_IVAXCASSA) Then
            '--------------------------------------
            'x Cassa
            Me.IncassoFattIVAxCassa_Stampa(AncheStampa, DaData, AData, True, False)
            '--------------------------------------
        ElseIf (Gea.GetGBL_LIQIVAxDATADOC) Then
            '--------------------------------------
            'x Data Documento
            Me.DifferenzeLIQIVA_xDataDoc_Stampa(AncheStampa, DaData, AData, "A")
            '--------------------------------------
        Else
            '--------------------------------------
            If AncheStampa Then
                Messaggio(StampaRegIva_EccezioniLIQIVA_NonAttive_Msg)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Purchase-side twin of the sales entry point; it differs only in the cash routine it calls
    ''' and in passing "P".
    ''' </summary>
    Public Sub StampaRegIva_DifferenzeLIQIVA_FattPassive(ByVal AncheStampa As Boolean, ByVal DaData As Date, ByVal AData As Date, Optional ByVal NOTUSED_Preview As Boolean = True, Optional ByVal PDF As Boolean = False)
        CalcoloIVASOSP_Impon = 0
        CalcoloIVASOSP_Imposta = 0
        If (Gea.GetGBL_GESTIONE_IVAXCASSA) Then
            '--------------------------------------
            'x Cassa
            Me.PagamFattIVAxCassa_Stampa(AncheStampa, DaData, AData, True, False)
            '--------------------------------------
        ElseIf (Gea.GetGBL_LIQIVAxDATADOC) Then
            '--------------------------------------
            'x Data Documento
            Me.DifferenzeLIQIVA_xDataDoc_Stampa(AncheStampa, DaData, AData, "P")
            '--------------------------------------
        Else
            '--------------------------------------
            If AncheStampa Then
                Messaggio(StampaRegIva_EccezioniLIQIVA_NonAttive_Msg)
            End If
        End If
    End Sub

    ''' <summary>
    ''' TipoAP "A" reads sales invoices and any other value reads purchase invoices. SOLOCAUSALE is
    ''' honoured only on the purchase side and narrows the query to one causale.
    ''' </summary>
    Private Sub DifferenzeLIQIVA_xDataDoc_Stampa(ByVal AncheStampa As Boolean, ByVal DaData As Date, ByVal AData As Date, Optional ByVal TipoAP As String = "A", Optional ByVal PDF As Boolean = False, Optional ByVal SOLOCAUSALE As String = "")
        ' A text printer is always created so rows can be added even when nothing will be printed.
        ' With AncheStampa it is replaced by one chosen through the ASK dialog, and Nothing from
        ' that dialog ends the routine before any total is set.
        Dim P As Object = Me.Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Text, PDF)
        If AncheStampa Then
            Dim Msg As String = ""
            Msg = Msg & Traduci("Stampa Fatture Passive con periodo diverso su Date Documento/Registrazione") & vbCrLf
            Msg = Msg & Traduci("Pur non trattandosi di stampa fiscale si consiglia di conservarla unitamente alla stampa dei Registri IVA") & vbCrLf
            P = Me.Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Text, PDF, , , "ASK", Msg)
            If (P Is Nothing) Then Exit Sub
            P.PDoc.DocumentName = "Stampa Differenze Registro/Liquidazione IVA : Per Data Documento"
        End If
        ' Stored in shared fields before the header is written; the recursive self-invoice call
        ' writes the same fields again.
        Me.StaFattIvaSosp_DaData = DaData
        Me.StaFattIvaSosp_AData = AData
        Call DifferenzeLIQIVA_xDataDoc_Stampa_Testata(P, True)
        Dim SommaIMPONVALUTA As Double = 0
        Dim SommaIVAVALUTA As Double = 0
        ' Set when a printed row of the first pass has a day after the 15th, which adds a warning
        ' after the totals.
        Dim PrimaQuindicina As Boolean = False
        ' Pass 1 collects invoices registered in the period whose document date falls before it;
        ' these are removed. Pass 2 collects invoices whose document date is in the period but
        ' that were registered after its end; these are added. For a monthly period, an invoice
        ' dated in the previous month but registered this month lands in pass 1 with negated
        ' amounts, while one dated this month and registered next month lands in pass 2 with
        ' positive amounts.
        For JJ As Integer = 1 To 2
            Dim Primo As Boolean = True
            Dim Q As String
            Dim W As String
            W = "TM_DATADOC"
            ' With the user-date setting, the effective registration date column replaces
            ' TM_DATADOC as the document date in both passes.
            If (Gea.GetGBL_LIQIVAxDATADOC_DATAUTENTE) Then
                W = "TM_DATAEFFREG"
            End If
            Dim FROM As String = "MC_TMOV"
            ' Joins the accounting movement to the sales or purchase invoice header through the
            ' invoice's link to the movement number.
            If (TipoAP = "A") Then
                FROM = DBCreaJoin(FROM, "FA_TFAT", "MC_TMOV.TM_NUMERO = FA_TFAT.TF_RIFMOVCONT")
            Else
                FROM = DBCreaJoin(FROM, "FF_TFAT", "MC_TMOV.TM_NUMERO = FF_TFAT.TF_RIFMOVCONT")
            End If
            FROM = "FROM " & FROM
            Q = "SELECT * " & FROM
            If JJ = 1 Then
                Q = Q & " WHERE (TM_DATAREG Between " & CSQL(DaData, ConvSQL.Data) & " And  " & CSQL(AData, ConvSQL.Data) & ") "
                Q = Q & " AND " & W & " < " & CSQL(DaData, ConvSQL.Data) & " "
            Else
                Q = Q & " WHERE (" & W & " Between " & CSQL(DaData, ConvSQL.Data) & " And  " & CSQL(AData, ConvSQL.Data) & ") "
                Q = Q & " AND TM_DATAREG > " & CSQL(AData, ConvSQL.Data) & " "
            End If
            If (TipoAP = "A") Then
                ' The sales side takes the customer invoice causale range plus the self-invoice
                ' causale. The purchase side takes the supplier range and, when SOLOCAUSALE is
                ' given, only that causale.
                Q = Q & " AND ((TM_CAUSALE >= " & CSQL(Gea.GetGBL_PRIMACAUSCONTFATTCLI, ConvSQL.Stringa) & " AND TM_CAUSALE <= " & CSQL(Gea.GetGBL_ULTIMACAUSCONTFATTCLI, ConvSQL.Stringa) & ") or TM_CAUSALE = " & CSQL(Gea.GetGBL_CAUSCONT_AUTOFATTURAFOR, ConvSQL.Stringa) & ")"
            Else
                Q = Q & " AND (TM_CAUSALE >= " & CSQL(Gea.GetGBL_PRIMACAUSCONTFATTFOR, ConvSQL.Stringa) & " AND TM_CAUSALE <= " & CSQL(Gea.GetGBL_ULTIMACAUSCONTFATTFOR, ConvSQL.Stringa) & ")"
                If (SOLOCAUSALE <> "") Then
                    Q = Q & " AND (TM_CAUSALE = " & CSQL(SOLOCAUSALE, ConvSQL.Stringa) & ")"
                End If
            End If
            Q = Q & " ORDER BY TM_DATAREG "
            Dim drD1 As New DBReader

            drD1.Open(, , Q)
            While drD1.Read = True

                ' More than 90 rows since the last header triggers a new header before the next
                ' row.
                If Me.StaFattIvaSosp_RIGA > 90 Then
                    Call DifferenzeLIQIVA_xDataDoc_Stampa_Testata(P, True)
                End If

                ' Defaults come from the invoice header; for purchases, the counterpart and name
                ' come from the supplier columns.
                Dim TF_DATAFAT As Date = Conv(drD1.FieldValue("TF_DATAFAT"), VariantType.Date)
                Dim TF_NUMERO_ES As String = Conv(drD1.FieldValue("TF_TIPO_ES"), VariantType.String) + Conv(drD1.FieldValue("TF_NUMERO_ES"), VariantType.String) + Conv(drD1.FieldValue("TF_TIPOEXT_ES"), VariantType.String)
                Dim TF_DATAFAT_ES As Date = Conv(drD1.FieldValue("TF_DATAFAT_ES"), VariantType.Date)
                Dim TF_CLIFAT As String = ""
                Dim TF_RAGSOC As String = ""
                If (TipoAP = "A") Then
                    TF_CLIFAT = Conv(drD1.FieldValue("TF_CLIFAT"), VariantType.String)
                    TF_RAGSOC = Conv(drD1.FieldValue("TF_RAGSOC"), VariantType.String)
                Else
                    TF_CLIFAT = Conv(drD1.FieldValue("TF_FORN"), VariantType.String)
                    TF_RAGSOC = Conv(drD1.FieldValue("TF_RAGSOCFORN"), VariantType.String)
                End If
                Dim TF_VALUTA As String = Conv(drD1.FieldValue("TF_VALUTA"), VariantType.String)

                Dim TF_IMPONVAL As Double = Conv(drD1.FieldValue("TF_IMPONVAL"), VariantType.Double)
                Dim TF_IMPOSVAL As Double = Conv(drD1.FieldValue("TF_IMPOSVAL"), VariantType.Double)

                Dim TF_IMPONLIRE As Double = Conv(drD1.FieldValue("TF_IMPONLIRE"), VariantType.Double)
                Dim TF_IMPOSLIRE As Double = Conv(drD1.FieldValue("TF_IMPOSLIRE"), VariantType.Double)

                Dim TM_FA_IMPVAL As Double = Conv(drD1.FieldValue("TM_FA_IMPVAL"), VariantType.Double)

                ' When both local-currency amounts are zero, euro invoices copy their currency
                ' amounts. For other currencies, the movement total becomes the imponibile and the
                ' tax is zero.
                If (TF_IMPONLIRE = 0 And TF_IMPOSLIRE = 0) Then
                    If (TF_VALUTA = Gea.GetGBL_EURO) Then
                        TF_IMPONLIRE = TF_IMPONVAL
                        TF_IMPOSLIRE = TF_IMPOSVAL
                    Else
                        TF_IMPONVAL = TM_FA_IMPVAL
                        TF_IMPOSVAL = 0
                    End If
                End If

                ' Gives the movement total the invoice's sign so the comparison below can match.
                ' For example, an invoice total of -122 against a movement total of 122 turns the
                ' latter into -122.
                If (TF_IMPONVAL + TF_IMPOSVAL < 0 And TM_FA_IMPVAL > 0) Then
                    'se l'importo originale non è negativo
                    '(caso di scambio percentuali iva con segni + e -
                    ' (vds. correzione storica dati: "Gea_Update_20060131_politica_segni_AutoFatture.txt")
                    TM_FA_IMPVAL = TM_FA_IMPVAL * -1
                End If

                'se richiamato da F.Passive o se gli importi sono diversi ricalcolo IVA
                If (TipoAP = "P" Or arrotonda((TF_IMPONVAL + TF_IMPOSVAL), Gea.GBL_ARROTONDAMENTO_EURO) <> arrotonda(TM_FA_IMPVAL, Gea.GBL_ARROTONDAMENTO_EURO)) Then

                    ' Purchases always, and sales whose rounded totals differ, take their data
                    ' from the accounting movement instead: registration date, document type with
                    ' number and extension, document date and counterpart. The name gets a leading
                    ' asterisk to mark such rows.
                    TF_DATAFAT = Conv(drD1.FieldValue("TM_DATAREG"), VariantType.Date)
                    TF_NUMERO_ES = Conv(drD1.FieldValue("TM_TIPODOC"), VariantType.String) + Conv(drD1.FieldValue("TM_NUMDOC"), VariantType.String) + Conv(drD1.FieldValue("TM_EXTDOC"), VariantType.String)
                    TF_DATAFAT_ES = Conv(drD1.FieldValue("TM_DATADOC"), VariantType.Date)
                    TF_CLIFAT = Conv(drD1.FieldValue("TM_FA_CLIFOR"), VariantType.String)
                    Dim An As AnagRead = Gea.GetAnagRead(TF_CLIFAT)
                    TF_RAGSOC = "*" + Conv(An.DatiAnag.RagSoc, VariantType.String)
                    TF_VALUTA = Conv(drD1.FieldValue("TM_FA_VALUTA"), VariantType.String)

                    Try
                        TF_IMPONLIRE = 0
                        TF_IMPOSLIRE = 0
                        Dim QD1 As String = ""
                        ' Sums the movement detail by VAT rate and non-deductible percentage. The
                        ' non-deductible share of each group's tax is subtracted, so a group with
                        ' tax 100 and PERCINDED 40 adds 60 to the tax.
                        QD1 = QD1 & "SELECT DM_FA_PERCIVA AS PERCIVA, DM_FA_PERCINDED AS PERCINDED, SUM(DM_FA_IMPON) AS IMPON, SUM(DM_FA_IVA) AS IVA "
                        QD1 = QD1 & " FROM MC_DMOV "
                        QD1 = QD1 & " WHERE DM_NUMERO = " & CSQL(Conv(drD1.FieldValue("TM_NUMERO"), VariantType.Long), ConvSQL.Lungo)
                        QD1 = QD1 & " GROUP BY DM_FA_PERCIVA, DM_FA_PERCINDED "
                        Dim oDr1 As New DBReader
                        oDr1.Open(, , QD1)
                        Do While oDr1.Read
                            TF_IMPONLIRE += Conv(oDr1.FieldValue("IMPON"), VariantType.Double)
                            TF_IMPOSLIRE += Conv(oDr1.FieldValue("IVA"), VariantType.Double)
                            Dim PercIndedVal As Single = Conv(oDr1.FieldValue("PERCINDED"), VariantType.Double)
                            If (PercIndedVal > 0) Then
                                Dim ScorporoVal As Double = arrotonda(((Conv(oDr1.FieldValue("IVA"), VariantType.Double) * PercIndedVal) / 100), Gea.GBL_ARROTONDAMENTO_EURO)
                                TF_IMPOSLIRE = arrotonda(TF_IMPOSLIRE - ScorporoVal, Gea.GBL_ARROTONDAMENTO_EURO)
                            End If
                        Loop
                        oDr1.Close()
                        oDr1 = Nothing

                        ' Currency amounts follow the recomputed figures only for euro; otherwise
                        ' the movement total stays as imponibile with zero tax.
                        If (TF_VALUTA = Gea.GetGBL_EURO) Then
                            TF_IMPONVAL = TF_IMPONLIRE
                            TF_IMPOSVAL = TF_IMPOSLIRE
                        Else
                            TF_IMPONVAL = TM_FA_IMPVAL
                            TF_IMPOSVAL = 0
                        End If

                    Catch ex As Exception
                        ' An error while reading the detail is ignored, and the sums keep whatever
                        ' had been added, starting from zero, before it.
                        Dim Msg As String = ""
                    End Try
                End If

                ' Pass 1 invoices are taken out of the period, so their local-currency amounts are
                ' negated before printing and summing; the currency columns keep their sign.
                If (JJ = 1) Then
                    TF_IMPONLIRE = TF_IMPONLIRE * -1
                    TF_IMPOSLIRE = TF_IMPOSLIRE * -1
                End If

                ' Rows with zero tax are neither printed nor added to the totals.
                If TF_IMPOSLIRE <> 0 Then
                    ' Each pass prints its heading once, before its first printed row; pass 2 adds
                    ' a blank line to separate it.
                    If Primo = True Then
                        Dim Msg00 As String = ""
                        If JJ = 1 Then
                            Msg00 = "Esclude fatture registrate nel periodo ma con Data Documento precedente"
                        Else
                            P.AddRow("")
                            Me.StaFattIvaSosp_RIGA += 1
                            Msg00 = "Include fatture con Data Documento del periodo ma registrate successivamente"
                        End If
                        P.AddRow(Msg00)
                        Me.StaFattIvaSosp_RIGA += 1
                        Primo = False
                    End If
                    ' Fixed-width columns: dates and document number 10, code 5, name 13 and
                    ' currency 3, then the currency amounts at 14 and the local amounts at 15.
                    ' Rows with the self-invoice causale end with "AF".
                    Dim S As String = ""
                    S = S & ConvSSFixedLength(Conv(TF_DATAFAT, VariantType.String), 10) & " "
                    S = S & ConvSSFixedLength(Conv(TF_NUMERO_ES, VariantType.String), 10, True) & " "
                    S = S & ConvSSFixedLength(Conv(TF_DATAFAT_ES, VariantType.String), 10) & " "
                    S = S & ConvSSFixedLength(Conv(TF_CLIFAT, VariantType.String), 5) & " "
                    S = S & ConvSSFixedLength(Conv(TF_RAGSOC, VariantType.String), 13) & " "
                    S = S & ConvSSFixedLength(Conv(TF_VALUTA, VariantType.String), 3)
                    S = S & ConvNSFormat(TF_IMPONVAL, 2, 14) & " "
                    S = S & ConvNSFormat(TF_IMPOSVAL, 2, 14) & " "
                    S = S & ConvNSFormat(TF_IMPONVAL + TF_IMPOSVAL, 2, 14) & " "
                    S = S & ConvNSFormat(TF_IMPONLIRE, 2, 15) & " "
                    S = S & ConvNSFormat(TF_IMPOSLIRE, 2, 15) & " "
                    Dim CAUSALE As String = Conv(drD1.FieldValue("TM_CAUSALE"), VariantType.String)
                    If CAUSALE = Gea.GetGBL_CAUSCONT_AUTOFATTURAFOR Then
                        S = S & "AF"
                    End If
                    P.AddRow(S)
                    Me.StaFattIvaSosp_RIGA += 1
                    ' The totals add the local-currency amounts, already negated for pass 1.
                    SommaIMPONVALUTA += TF_IMPONLIRE
                    SommaIVAVALUTA += TF_IMPOSLIRE
                    If (JJ = 1) Then
                        ' TF_DATAFAT is the registration date when the row was rebuilt from the
                        ' movement.
                        If (TF_DATAFAT.Day > 15) Then
                            PrimaQuindicina = True
                        End If
                    End If
                End If
            End While
            drD1.Close()
            drD1 = Nothing
        Next

        If (TipoAP = "A") Then
            ' For sales, the routine calls itself without printing for purchase invoices with the
            ' self-invoice causale. That call leaves its tax total in CalcoloIVASOSP_Imposta,
            ' which is added here, on its own row, to the tax sum only. The call also advances the
            ' shared row counter.
            Me.DifferenzeLIQIVA_xDataDoc_Stampa(False, DaData, AData, "P", False, Gea.GetGBL_CAUSCONT_AUTOFATTURAFOR)
            Dim IMPOSLIRE As Double = CalcoloIVASOSP_Imposta
            If (IMPOSLIRE <> 0) Then
                P.AddRow("")
                Dim S As String = ""
                S = ConvSSFixedLength("", 91)
                S = S & "IVA da AutoFatture"
                S = S & ConvSSFixedLength("", 8)
                S = S & ConvNSFormat(IMPOSLIRE, 2, 15) & " "
                P.AddRow(S)
                SommaIVAVALUTA += IMPOSLIRE
            End If
        End If
        ' Written after the recursive call, so the caller sees this run's totals and not those of
        ' the self-invoice pass.
        Me.CalcoloIVASOSP_Impon = SommaIMPONVALUTA
        Me.CalcoloIVASOSP_Imposta = SommaIVAVALUTA
        'TOTALI
        Dim T As String = ""
        ' The dash and total lines are padded by 91 plus 10 spaces, so they line up under the two
        ' local-currency columns of the rows.
        T = ConvSSFixedLength("", 91)
        T = T & ConvSSFixedLength("", 10)
        T = T & "--------------- "
        T = T & "--------------- "
        P.AddRow(T)

        T = ConvSSFixedLength("", 91)
        T = T & "Totali    "
        T = T & ConvNSFormat(SommaIMPONVALUTA, 2, 15) & " "
        T = T & ConvNSFormat(SommaIVAVALUTA, 2, 15) & " "
        P.AddRow(T)

        ' Shown when pass 1 printed an invoice dated after the 15th.
        If PrimaQuindicina Then
            P.AddRow("")
            P.AddRow("ATTENZIONE !!  Alcune fatture potrebbero non essere state conteggiate nel periodo precedente perchè registrate dopo il giorno 15.")
        End If

        ' Printing happens only when requested; a print error is shown as a message and does not
        ' stop the routine.
        Try
            If AncheStampa Then
                Me.Stampa_DbClassEseguiStampa(P, PDF, True)
            End If
        Catch ex As Exception
            Dim RR As String = ""
            Messaggio(ex.Message)
        End Try

        ' An info-type log entry is created at the end of every run that gets past the printer
        ' dialog.
        Dim LOCAL_Log As New ClsB_Base.Log("Stampa Incassi Fatture con IVA Per Cassa", ClsB_Base.Log.LogType.LTInfo, "", #1/1/1900#)

    End Sub

#End Region

End Class
