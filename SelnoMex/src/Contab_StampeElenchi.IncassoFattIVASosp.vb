' Builds a report of customer payments, received within a date range, against invoices whose VAT
' is suspended, and works out the taxable and tax share of each payment. A single SQL query joins
' the payment schedule to the invoice headers, and rows are read one by one. For each row the
' split comes from the amounts stored on the payment, or else from the invoice's own VAT ratio.
' The rest of the invoice's details are loaded and written as a fixed-width text line. Running
' totals go to a totals row and to the class fields CalcoloIVASOSP_Impon and
' CalcoloIVASOSP_Imposta, which hold the result even when nothing is printed.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports LormeTo
Imports LormeTo.Gea


Partial Public Class Contab_StampeElenchi
    Inherits DBClass



#Region "Variabili"

#End Region

#Region "Stampa Elenco Fattura IVA in Sospensione Pagate"



    ''' <summary>
    ''' Stampa Incassi per Fatture con IVA in Sospensione pagate nell'Arco di Dati DaData-AData
    ''' (Utile per Controllare Elenco Fatture per Riclassificare il Finito)
    ''' </summary>
    ''' <param name="PDF">Esportazione in formato PDF</param>
    Public Sub IncassoFattIVASosp_Stampa(ByVal AncheStampa As Boolean, ByVal DaData As Date, ByVal AData As Date, Optional ByVal NOTUSED_Preview As Boolean = True, Optional ByVal PDF As Boolean = False)
        ' The result fields are reset first, so an early exit leaves them at zero rather than at a
        ' previous run's totals.
        CalcoloIVASOSP_Impon = 0
        CalcoloIVASOSP_Imposta = 0

        ' A text print object is always created, so rows and totals are built even when
        ' AncheStampa is false; only the final print depends on that flag.
        Dim Sp As Object = Stampa_DbClassSetPrinter(Printer.TypePrint.Text, , , True, "")
        If AncheStampa Then
            Dim Nota As String = ""
            Nota &= Traduci("Stampa incassi da fatture con IVA in sospensione compresi nel periodo", GlobalLanguage.Stampa_Dinamiche) & vbCrLf
            Nota &= Traduci("Pur non trattandosi di stampa fiscale si consiglia di conservarla unitamente alla stampa dei Registri IVA", GlobalLanguage.Stampa_Dinamiche) & vbCrLf
            ' When printing, this replaces the earlier object with one that asks the user for
            ' output options and shows the note. Nothing means the user gave up, and the sub exits
            ' with the totals still zero.
            Sp = Stampa_DbClassSetPrinter(Printer.TypePrint.Text, PDF, , True, "ASK", Nota)
            If Sp Is Nothing Then Exit Sub
            Sp.PDoc.DocumentName = "Stampa Incassi Fatture con Iva in Sospensione"
        End If

        ' The period is stored in class fields before the first header call below.
        StaFattIvaSosp_DaData = DaData
        StaFattIvaSosp_AData = AData

        ' Stampa Testata
        IncassoPagamFattIVAxCassa_Stampa_Testata(Sp, False)

        Dim Tabella As String = "SC_SCADENZIARIO"
        ' Each schedule row is linked to its invoice through SC_RIFFATT = TF_NUMERO.
        Tabella = DBCreaJoin(Tabella, "FA_TFAT", "SC_SCADENZIARIO.SC_RIFFATT = FA_TFAT.TF_NUMERO")
        Tabella = "FROM " & Tabella
        ' Campi Necessari

        Dim Sql As String = "SELECT SC_SCADENZIARIO.*, TF_IMPONVAL, TF_IMPOSVAL, TF_RITACC, TF_RITENASARCO " & Tabella

        ' Between includes both DaData and AData.
        Sql &= " WHERE SC_DATAEFFPAG Between " & CSQL(DaData, ConvSQL.Data) & " And  " & CSQL(AData, ConvSQL.Data) & " "
        ' Leggo Solo Fatture Non Acquisti e IVA in Sospensione
        Sql &= " AND SC_TIPO = " & CSQL(GEA_TipoScadenze.Attive, ConvSQL.Intero)
        Sql &= " AND SC_IVAINSOSPENSIONE = " & CSQL(True, ConvSQL.Booleano)
        ' Considero Solo Importo Pagato e Non Addebiti/Accrediti ecc..
        Sql &= " AND (SC_IMPPAGATO <> 0) "
        ' Escludo Dati Storici
        Sql &= " AND SC_DATADOC < " & CSQL(#1/1/2015#, ConvSQL.Data)
        ' Ordino per Data Effettiva di Incasso
        Sql &= " ORDER BY SC_DATAEFFPAG "

        Dim TotaleSp1 As Double = 0
        Dim TotaleSp2 As Double = 0

        Dim vMyRs As New DBReader
        vMyRs.Open("", Nothing, Sql)
        Do While vMyRs.Read
            ' Once the row counter passes 90, the header routine is called again before the next
            ' row.
            If StaFattIvaSosp_RIGA > 90 Then
                IncassoPagamFattIVAxCassa_Stampa_Testata(Sp, False)
            End If
            Dim TF_DATAINC As Date = Conv(vMyRs.FieldValue("SC_DATAEFFPAG"), VariantType.Date)
            Dim Valuta As String = Conv(vMyRs.FieldValue("SC_VALUTA"), VariantType.String)

            Dim RP_IMPORTO As Double = Conv(vMyRs.FieldValue("SC_IMPPAGATO"), VariantType.Double)
            Dim TF_IMPONVAL As Double = Conv(vMyRs.FieldValue("TF_IMPONVAL"), VariantType.Double)
            Dim TF_IMPOSVAL As Double = Conv(vMyRs.FieldValue("TF_IMPOSVAL"), VariantType.Double)
            Dim TF_RITACC As Double = Conv(vMyRs.FieldValue("TF_RITACC"), VariantType.Double)
            Dim TF_RITENASARCO As Double = Conv(vMyRs.FieldValue("TF_RITENASARCO"), VariantType.Double)

            '-----------------------------------------
            ' Calcolo IVA su Incasso
            ' effettuo calcolo proporzionale su Base Imponibile e Imposta Fattura Originale
            '-----------------------------------------


            Dim Trovato As Boolean = False
            Try
                ' These columns are read inside a Try. If reading or converting them throws,
                ' Trovato stays false and the proportional split below is used.
                Dim SC_IVAXCASSA_IMPONIBILE As Double = Conv(vMyRs.FieldValue("SC_IVAXCASSA_IMPONIBILE"), VariantType.Double)
                Dim SC_IVAXCASSA_IMPOSTA As Double = Conv(vMyRs.FieldValue("SC_IVAXCASSA_IMPOSTA"), VariantType.Double)
                If SC_IVAXCASSA_IMPONIBILE > 0 Or SC_IVAXCASSA_IMPOSTA > 0 Then
                    ' Registrato su Pagamento
                    Trovato = True
                    TF_IMPOSVAL = Arrotonda(SC_IVAXCASSA_IMPOSTA, GBL_ARROTONDAMENTO_EURO)
                    ' The taxable part is the payment minus the stored tax. For example, a payment
                    ' of 610 with a stored tax of 110 gives 500.
                    TF_IMPONVAL = Arrotonda(RP_IMPORTO - TF_IMPOSVAL, GBL_ARROTONDAMENTO_EURO)
                    If SC_IVAXCASSA_IMPONIBILE > 0 Then
                        ' Alcune Volte calcola per tirare fine riga. Piuttosto Prendere SC_IVAXCASSA_IMPONIBILE
                        TF_IMPONVAL = Arrotonda(SC_IVAXCASSA_IMPONIBILE, GBL_ARROTONDAMENTO_EURO)
                    End If
                End If
            Catch ex As Exception
            End Try


            Dim Impon As Double = Conv(TF_IMPONVAL, VariantType.Double)
            Dim Impos As Double = Conv(TF_IMPOSVAL, VariantType.Double)

            '-----------------------------------------
            ' Calcolo IVA su Riga e IVA su Incasso
            ' effettuo calcolo proporzionale su Base Imponibile e Imposta Fattura Originale
            If Trovato = False Then
                ' A full payment in euro keeps the invoice totals as they are. For example, an
                ' invoice of 1000 + 220 with no withholdings, paid 1220, is not less than 1220, so
                ' 1000 and 220 are used. Partial or foreign-currency payments are split instead.
                If Valuta <> GetGBL_EURO() Or RP_IMPORTO < TF_IMPONVAL + TF_IMPOSVAL - TF_RITACC - TF_RITENASARCO Then
                    If Valuta <> GetGBL_EURO() Then
                        RP_IMPORTO = ConvertiValutaEuro(RP_IMPORTO, Valuta)
                        TF_IMPONVAL = ConvertiValutaEuro(TF_IMPONVAL, Valuta)
                        TF_IMPOSVAL = ConvertiValutaEuro(TF_IMPOSVAL, Valuta)
                    End If

                    ' Worked example: invoice taxable 1000 and tax 220 give Perc 0.22. A payment
                    ' of 610 then gives 610 / 1.22 * 0.22 = 110 of tax and 500 of taxable.
                    Dim Perc As Single = TF_IMPOSVAL / TF_IMPONVAL
                    Impos = Arrotonda(RP_IMPORTO / (1 + Perc) * Perc, GBL_ARROTONDAMENTO_EURO)
                    Impon = Arrotonda(Conv(RP_IMPORTO - Impos, VariantType.Double), GBL_ARROTONDAMENTO_EURO)
                End If
            End If

            '---------------------------------------------
            ' Controllo Se se Fattua
            '---------------------------------------------
            Dim RifFat As Long = Conv(vMyRs.FieldValue("SC_RIFFATT"), VariantType.Double)

            Dim F As New FatturaClienti(0, False)
            ' Loads the invoice the payment refers to. When it does not exist, placeholder texts
            ' below flag the row instead.
            F = New FatturaClienti(RifFat, False)

            Dim S01 As String = Conv(F.Num_Es.Serie, VariantType.String) + Conv(F.Num_Es.Numero, VariantType.String) + Conv(F.Num_Es.Ext, VariantType.String)
            If F.Exist = False Then
                S01 = "*NO RifID*"
                F.CliForFat = "Manca"
                F.DatiAnagSped.RagSoc = "#ID in Scaden"
            End If
            ' Riga della fattura
            Dim Riga As String = ""


            ' Columns are fixed-width: 10, 10, 10, 5, 13 and 3 characters, each text field
            ' followed by a space except currency. Then come three 14-wide amounts and two 15-wide
            ' amounts, each also followed by a space.
            Riga &= ConvSSFixedLength(Conv(TF_DATAINC, VariantType.String), 10) & " "
            Riga &= ConvSSFixedLength(Conv(S01, VariantType.String), 10, True) & " "
            Riga &= ConvSSFixedLength(Conv(F.Num_Es.Data, VariantType.String), 10) & " "

            Riga &= ConvSSFixedLength(Conv(F.CliForFat, VariantType.String), 5) & " "
            Riga &= ConvSSFixedLength(Conv(F.DatiAnagSped.RagSoc, VariantType.String), 13) & " "
            Riga &= ConvSSFixedLength(Conv(F.Valuta, VariantType.String), 3)
            Riga &= ConvNSFormat(F.GetTotImpon, 2, 14, True, True) & " "     ' Totale Imponibile Fattura
            Riga &= ConvNSFormat(F.GetTotImpos, 2, 14, True, True) & " "    ' Totale Imposta Fattura
            Riga &= ConvNSFormat(F.GetTotFat, 2, 14, True, True) & " "    ' Totale Fattura
            Riga &= ConvNSFormat(Impon, 2, 15, True, True) & " "        ' Imponibile Sospeso
            Riga &= ConvNSFormat(Impos, 2, 15, True, True) & " "          ' Imposta Sospesa
            Sp.AddRow(Riga)

            ' Feeds the page-break test at the top of the loop.
            StaFattIvaSosp_RIGA += 1

            ' Only the split payment amounts are summed, not the invoice totals.
            TotaleSp1 += Impon
            TotaleSp2 += Impos

        Loop
        vMyRs.Close()
        vMyRs = Nothing

        ' The totals are published before printing, so they survive a print error.
        CalcoloIVASOSP_Impon = TotaleSp1
        CalcoloIVASOSP_Imposta = TotaleSp2


        '' Riga di Totale.
        Dim RigaTot As String = ""
        ' The padding of 91 + 10 equals the 101 characters before the last two amount columns.
        ' That is 11 + 11 + 11 + 6 + 14 + 3 + 3 × 15, so the dashes and totals sit under the
        ' suspended taxable and tax columns.
        RigaTot = ConvSSFixedLength("", 91)
        RigaTot &= ConvSSFixedLength("", 10)
        RigaTot &= "--------------- "
        RigaTot &= "--------------- "
        Sp.AddRow(RigaTot)

        RigaTot = ConvSSFixedLength("", 91)
        RigaTot &= "Totali    "
        RigaTot &= ConvNSFormat(TotaleSp1, 2, 15, True, True) & " "
        RigaTot &= ConvNSFormat(TotaleSp2, 2, 15, True, True) & " "
        Sp.AddRow(RigaTot)

        ' Print errors are reported and no log entry is written; the totals stay set.
        Try
            If AncheStampa Then Stampa_DbClassEseguiStampa(Sp, PDF, True)
        Catch ex As Exception
            Dim X As String = ""
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try

        ' The log entry is created only when printing was skipped or finished without an
        ' exception.
        Dim LOG As New Log("Stampa Incassi Fatture con IVA in Sospensione", Log.LogType.LTInfo)

    End Sub

#End Region


End Class
