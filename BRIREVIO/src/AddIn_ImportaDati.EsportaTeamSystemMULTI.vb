' Exports customer invoices in a date and number range, and optionally paid scheduled payments in
' the same date range, as a fixed-width text file with one record per line. Each invoice row from
' FA_TFAT is loaded as a FatturaClienti with its Anag, valued, and laid out as a header, VAT
' slots, exemption slots, total, counterpart slots and a long filler tail. Payment rows from
' SC_SCADENZIARIO become giroconto records with one debit and one credit line. All records collect
' in LinesOUT and are written in one call at the end, and also when an exception is caught.
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports LormeTo
Imports LormeTo.Gea

Partial Public Module AddIn_ImportaDati


    ''' <summary>
    ''' Returns False before any query when ID_DITTA is not 7 characters, and False after an
    ''' exception; otherwise True once the file is written. The defaults 0 and 99999999 for DaNum
    ''' and ANum let the number filter cover the whole range, and LabelEstr receives progress text
    ''' for each invoice.
    ''' </summary>
    Function EsportaFatture_TeamSystemMULTI(NomeFileExp As String, ID_DITTA As String, DaData As Date, AData As Date, Optional AnchePagamenti As Boolean = False, Optional DaNum As Long = 0, Optional ANum As Long = 99999999, Optional LabelEstr As Object = Nothing) As Boolean
        ' Only the length is checked; the content is not validated, and the code is copied as-is
        ' into the first 7 characters of every record.
        If ID_DITTA.Length <> 7 Then
            Dim S As String = ""
            S = S & "L'dentificativo della ditta è un codice di 7 caratteri obbligatorio. " & vbNewLine
            S = S & "Car.1-5 : Codice ditta MULTI " & vbNewLine
            S = S & "Car.6 : Versione Valore fisso 3 o successivo" & vbNewLine
            S = S & "Car.7 : Tipo Record Valore fisso 0 " & vbNewLine

            Messaggio(S, "", True, False, False)
            Return False
        End If

        ' Declared outside the Try so the Catch block can still write whatever records were built
        ' before the failure.
        Dim LinesOUT As New ArrayList
        LinesOUT.Clear()


        Try

            ' "WHERE 0 = 0" lets every following filter start with AND without tracking whether it
            ' is the first condition.
            Dim SQLSelect As String = "SELECT * FROM FA_TFAT WHERE 0 = 0 "

            Dim AggRischio As Boolean = True

            ' BETWEEN includes both ends, so invoices numbered exactly DaNum or ANum are exported.
            SQLSelect &= " AND (TF_NUMERO_ES BETWEEN " & DBFunct.CSQL(Conv(DaNum, VariantType.Long, ""), ConvSQL.Long, False)
            SQLSelect &= " AND " & DBFunct.CSQL(Conv(ANum, VariantType.Long, ""), ConvSQL.Long, False)
            SQLSelect &= ")"

            SQLSelect &= " AND (TF_DATAFAT_ES BETWEEN " & DBFunct.CSQL(Conv(DaData, VariantType.Date, ""), ConvSQL.Date, False)
            SQLSelect &= " AND " & DBFunct.CSQL(Conv(AData, VariantType.Date, ""), ConvSQL.Date, False)
            SQLSelect &= ")"

            SQLSelect &= " ORDER BY TF_DATAFAT_ES, TF_TIPO_ES, TF_NUMERO_ES"

            ' Rows arrive ordered by date, type and number, which is the order of the lines in the
            ' output file.
            With New DBReader(Nothing, Nothing, SQLSelect, False, Nothing, True)

                Do While .Read()

                    ' The document is loaded by TF_NUMERO, while the label and the filter use
                    ' TF_NUMERO_ES.
                    Dim NumeroDoc_Fatt As Long = Conv(.FieldValue("TF_NUMERO"), VariantType.Long, "")
                    LabelEstr_SetText(LabelEstr, "Esportazione Fattura : n. " + Conv(.FieldValue("TF_NUMERO_ES"), VariantType.String, "") + " - " + Conv(.FieldValue("TF_DATAFAT_ES"), VariantType.String, ""), True)
                    ' Lets the UI repaint the progress label during a long export.
                    ClsB_Base.Form.DoEvents()
                    Dim DOCFatt As New FatturaClienti(NumeroDoc_Fatt, True, Nothing, Nothing, False, Nothing, Nothing, Nothing)

                    Dim CodCliForFatt As String = Conv(DOCFatt.CliForFat, VariantType.String, "")
                    Dim Pagam As String = Conv(DOCFatt.Pagam, VariantType.String, "")

                    Dim ANAGCliFor As New LormeTo.Anag(CodCliForFatt, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)

                    ' Valorizza is called before the amounts and the GetElemento_Valorizza_*
                    ' elements below are read.
                    DOCFatt.Valorizza(False)

                    Dim DOCSpMontaggio As Double = Conv(DOCFatt.SpMontaggio, VariantType.Double, "")
                    Dim DOCSpTrasp As Double = Conv(DOCFatt.SpTrasp, VariantType.Double, "")
                    Dim DOCSpImb As Double = Conv(DOCFatt.SpImb, VariantType.Double, "")
                    Dim DOCSpIncasso As Double = Conv(DOCFatt.SpIncasso, VariantType.Double, "")

                    Dim ContribVen As String = Conv(ANAGCliFor.CONTRVEN, VariantType.String, "")


                    Dim IVAEsenz As String = Conv(DOCFatt.Iva.Esenz, VariantType.String, "")

                    If IVAEsenz = "" Then
                        If DOCFatt.Iva.PercIVA = 0 Then
                            IVAEsenz = Conv(GetGBL_IVAORD(), VariantType.String, "") + "%"
                        Else
                            IVAEsenz = Conv(DOCFatt.Iva.PercIVA, VariantType.String, "") + "%"
                        End If
                    End If


                    ' SR accumulates one complete fixed-width record for this invoice; every field
                    ' is appended in order, so its position comes only from the widths of the
                    ' fields before it.
                    Dim SR As String = ""

                    SR = ""

                    'intestazione(record 00)

                    SR &= ConvSSFixedLength(Conv(ID_DITTA, VariantType.String, ""), 7, False)

                    ' The text returned for the customer or supplier is appended directly after
                    ' the 7-character company code.
                    SR &= EsportaTeamSystemMULTI_DatiAnag(ANAGCliFor)

                    ' Credit notes get type code 002 and their label, everything else 001; the
                    ' label is fitted to exactly 15 characters.
                    If IsNotaDiCredito(DOCFatt.TipoDocumento) Then
                        SR &= "002"
                        SR &= ConvSSFixedLength("Nota Cred. cl.", 15, False)
                    Else
                        SR &= "001"
                        SR &= ConvSSFixedLength("Fatt.di vendita", 15, False)
                    End If

                    SR &= ConvSSFixedLength("", 86, False)
                    ' The same document date is written twice in GGMMAAAA form, 8 characters each,
                    ' followed by 8 literal zeros.
                    SR &= ConvD_GGMMAAAA(DOCFatt.Num_Es.Data)
                    SR &= ConvD_GGMMAAAA(DOCFatt.Num_Es.Data)
                    SR &= ConvSSFixedLength("00000000", 8, False)
                    ' Document number zero-padded to 5 digits and series to 2; for example number
                    ' 42, series 1 gives "0004201".
                    SR &= ConvNSConZero(DOCFatt.Num_Es.Numero, 5)
                    SR &= ConvNSConZero(Conv(DOCFatt.Num_Es.Serie, VariantType.Integer, ""), 2)
                    ' The nested pattern builds a 1000-character empty string, replaces its spaces
                    ' with "0" and cuts it to the requested width, giving a field of zeros; it is
                    ' used this way throughout the record.
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 72, False)

                    ' Debug.Print runs only in debug builds, so these length checkpoints do not
                    ' affect the exported file.
                    Debug.Print(SR.Length)

                    'primo gruppo (valorizzazione iva imponibili)(record 00)
                    Dim i As Integer
                    ' inde counts the 31-character slots used by both the VAT and the exemption
                    ' loops, so the padding below fills up to 8 slots in total.
                    Dim inde As Integer = 0
                    ' The scan stops at the first element with zero taxable amount, so a
                    ' zero-amount element ends the list even if later indexes hold values.
                    For i = 1 To 99

                        Dim ElemIva As Documenti_Valorizza_IVA = DOCFatt.GetElemento_Valorizza_IVA(i)

                        If ElemIva.Impon = 0 Then
                            Exit For
                        End If

                        ' Amounts go out in cents: 1234.56 becomes 123456, padded to "00000123456"
                        ' and then "+". Each slot is 11+1+3+5+10+1 = 31 characters.
                        SR &= ConvNSConZero(Arrotonda((ElemIva.Impon * 100), 1, False), 11) + "+"

                        ' A zero rate is written as the value from GetGBL_IVAORD, as a 3-digit
                        ' integer.
                        If ElemIva.PercIVA = 0 Then
                            SR &= ConvNSConZero(Conv(GetGBL_IVAORD(), VariantType.Integer, ""), 3)

                        Else
                            SR &= ConvNSConZero(Conv(ElemIva.PercIVA, VariantType.Integer, ""), 3)

                        End If

                        SR &= ConvSSFixedLength("00000", 5, False)
                        ' Tax in cents, 10 digits plus the sign.
                        SR &= ConvNSConZero(Arrotonda((ElemIva.Impos * 100), 1, False), 10) + "+"
                        inde += 1
                    Next

                    'secondo gruppo (valorizzazione esenzioni)
                    For i = 1 To 99

                        ' Exemption slots keep the same 31-character layout as VAT slots: the rate
                        ' field holds the exemption code as an integer and the tax is always zero.
                        Dim ElemEsenz As Documenti_Valorizza_Esenz = DOCFatt.GetElemento_Valorizza_Esenz(i)

                        If ElemEsenz.Impon = 0 Then
                            Exit For
                        End If

                        SR &= ConvNSConZero(Arrotonda((ElemEsenz.Impon * 100), 1, False), 11) + "+"

                        SR &= ConvNSConZero(Conv(ElemEsenz.Esenz, VariantType.Integer, ""), 3)

                        SR &= ConvSSFixedLength("00000", 5, False)
                        SR &= ConvNSConZero(0, 10) + "+"
                        inde += 1
                    Next


                    'terzo gruppo (valorizzazione controparte)
                    Dim inde_cont As Integer
                    ' Pads the remaining slots with zeros: 2 VAT slots plus 1 exemption slot give
                    ' inde = 3, so slots 4 to 8 add 5 × 31 zeros. When inde is 8 or more, nothing
                    ' is added.
                    inde_cont = inde + 1
                    For i1 = inde_cont To 8 Step 1
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 31, False)
                    Next
                    ' Invoice total from GetTotFat, in cents, 11 digits plus the sign.
                    SR &= ConvNSConZero(Arrotonda((DOCFatt.GetTotFat() * 100), 1, False), 11) + "+"

                    Debug.Print(SR.Length)


                    ' Each counterpart slot is a 7-digit account plus an 11-digit amount and a
                    ' sign, 19 characters, matching the filler width below; as above, the scan
                    ' ends at the first zero amount.
                    Dim inde_contr As Integer = 0
                    For i = 1 To 99

                        Dim ElemContr As Documenti_Valorizza_Controp = DOCFatt.GetElemento_Valorizza_Controp(i)

                        If ElemContr.Impon = 0 Then
                            Exit For
                        End If
                        SR &= ConvNSConZero(Conv(ElemContr.Controp, VariantType.Integer, ""), 7)

                        SR &= ConvNSConZero(Arrotonda((ElemContr.Impon * 100), 1, False), 11) + "+"

                        inde_contr += 1
                    Next

                    'quarto gruppo (valorizzazione dati bancari)
                    Dim inde_cont_1 As Integer
                    ' With one counterpart, inde_cont_1 = 2 and the loop adds 7 empty slots of 19
                    ' zeros, for 8 slots in total.
                    inde_cont_1 = inde_contr + 1
                    For i1 = inde_cont_1 To 8 Step 1
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 19, False)
                    Next

                    ' 3 zeros and 83 spaces close the header part; the payment records write the
                    ' same "000" plus 83 spaces.
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 3, False)
                    SR &= ConvSSFixedLength("", 83, False)

                    ' 80 empty lines of 7+1+12+18+26 = 64 characters each. Payment records write 2
                    ' real lines of this shape plus 78 empty ones, so both record kinds stay
                    ' aligned.
                    For i1 = 1 To 80 Step 1
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 7, False)
                        ' altro
                        SR &= ConvSSFixedLength("", 1, False)
                        'iva indeducibile
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 12, False)
                        'note
                        SR &= ConvSSFixedLength("", 18, False)
                        'codice iva
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 26, False)
                    Next

                    Debug.Print(SR.Length)
                    ' 10 blocks of 1 space plus 18 zeros.
                    For i1 = 1 To 10 Step 1
                        'altro
                        SR &= ConvSSFixedLength("", 1, False)
                        'iva indeducibile
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 18, False)
                    Next

                    ' From here to the end of the record, the filler sequence is the same as in
                    ' the payment record tail, so a change to a width must be made in both places
                    ' to keep the records the same length.
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 6, False)
                    SR &= ConvSSFixedLength("", 1, False)
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 1, False)

                    'note
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 160, False)

                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 15, False)
                    'intra

                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 12, False)
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 60, False)
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 16, False)
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 160, False)
                    SR &= ConvSSFixedLength("", 26, False)
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 42, False)
                    SR &= ConvSSFixedLength("", 2, False)
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 11, False)
                    SR &= ConvSSFixedLength("", 2, False)
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 16, False)
                    SR &= ConvSSFixedLength("", 1, False)

                    Debug.Print(SR.Length)
                    SR &= ConvSSFixedLength("", 20, False)
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 21, False)
                    SR &= ConvSSFixedLength("", 44, False)
                    'DBRischio


                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 8, False)



                    SR &= ConvSSFixedLength("", 1, False)
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 6, False)
                    SR &= ConvSSFixedLength("", 1, False)
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 2, False)

                    SR &= ConvSSFixedLength("", 1, False)
                    SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 24, False)

                    SR &= ConvSSFixedLength("", 20, False)

                    Debug.Print(SR.Length)
                    SR &= ConvSSFixedLength("", 37, False)


                    ' One line per invoice, added in query order.
                    LinesOUT.Add(SR)

                Loop

                ' Reached only when the loop ends normally; the Catch does not close this reader.
                .Close()
            End With


            ' When AnchePagamenti is False, only invoice records are exported.
            If AnchePagamenti Then
                Dim SQLSelectSCA As String = "SELECT * FROM SC_SCADENZIARIO WHERE 0 = 0 "
                ' Only rows with a paid amount above zero and an effective payment date in the
                ' same date range are taken; the number range does not apply to them.
                SQLSelectSCA &= " AND SC_IMPPAGATO > " & DBFunct.CSQL(0, ConvSQL.Number, False)
                SQLSelectSCA &= " AND (SC_DATAEFFPAG BETWEEN " & DBFunct.CSQL(Conv(DaData, VariantType.Date, ""), ConvSQL.Date, False)
                SQLSelectSCA &= " AND " & DBFunct.CSQL(Conv(AData, VariantType.Date, ""), ConvSQL.Date, False)
                SQLSelectSCA &= ")"
                SQLSelectSCA &= " ORDER BY SC_TIPO, SC_DATAEFFPAG "

                With New DBReader(Nothing, Nothing, SQLSelectSCA, False, Nothing, True)

                    Do While .Read()

                        Dim CodCliFor As String = Conv(.FieldValue("SC_CLIFOR"), VariantType.String, "")
                        ' TipoScad decides the direction of the debit and credit lines: 0 takes
                        ' one branch, any other value the other.
                        Dim TipoScad As Integer = Conv(.FieldValue("SC_TIPO"), VariantType.Integer, "")
                        ' Kept as text and converted with CDbl below, so the conversion follows
                        ' the current culture's number format.
                        Dim ImportoPag As String = Conv(.FieldValue("SC_IMPPAGATO"), VariantType.String, "")


                        Dim ANAGCliFor As New LormeTo.Anag(CodCliFor, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)

                        Dim SR As String = ""


                        'intestazione(record 00)

                        SR = ""
                        SR &= ConvSSFixedLength(Conv(ID_DITTA, VariantType.String, ""), 7, False)

                        SR &= EsportaTeamSystemMULTI_DatiAnag(ANAGCliFor)

                        ' Type code 027 with a 15-character label; the date fields, number and
                        ' series that follow are all zeros.
                        SR &= "027"
                        SR &= ConvSSFixedLength("Giroconto", 15, False)

                        SR &= ConvSSFixedLength("", 86, False)
                        SR &= ConvSSFixedLength("00000000", 8, False)
                        SR &= ConvSSFixedLength("00000000", 8, False)
                        SR &= ConvSSFixedLength("00000000", 8, False)
                        SR &= ConvNSConZero(0, 5)
                        SR &= ConvNSConZero(0, 2)
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 72, False)

                        'primo gruppo vuoto (valorizzazione iva imponibili)(record 00)


                        For i = 1 To 8 Step 1
                            ' 8 empty VAT/exemption slots of 31 characters, then a zero total,
                            ' then 8 empty counterpart slots of 19, so this record keeps the
                            ' invoice header layout.
                            SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 31, False)
                        Next

                        SR &= ConvNSConZero(0, 11) + "+"
                        'per 8 volte
                        For i = 1 To 8 Step 1
                            SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 19, False)
                        Next

                        ' Same closing filler as the invoice header; the detail lines start right
                        ' after it.
                        SR &= "000"
                        SR &= ConvSSFixedLength("", 83, False)
                        Debug.Print(SR.Length)

                        'da qui ricomincia record 20

                        If TipoScad = 0 Then

                            ' For TipoScad 0, account 0010001 is debited and 9999999 credited;
                            ' otherwise 9999998 is debited and 0010001 credited. Each line is
                            ' 7+1+12+18+26 = 64 characters, the same shape as the invoice's empty
                            ' lines.
                            SR &= ConvSSFixedLength("0010001", 7, False)
                            'Ruolo                                      1
                            SR &= "D"
                            ' 150.50 becomes 15050 cents, written as "00000015050+", exactly the
                            ' 12 characters that empty lines fill with zeros.
                            SR &= ConvNSConZero(Arrotonda(CDbl(ImportoPag) * 100, 1, False), 11) + "+"
                            SR &= ConvSSFixedLength("", 18, False)
                            SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 26, False)
                            SR &= ConvSSFixedLength("9999999", 7, False)
                            SR &= "A"
                            SR &= ConvNSConZero(Arrotonda(CDbl(ImportoPag) * 100, 1, False), 11) + "+"
                            SR &= ConvSSFixedLength("", 18, False)
                            SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 26, False)
                        Else
                            SR &= ConvSSFixedLength("9999998", 7, False)
                            'Ruolo                                      1
                            SR &= "D"
                            SR &= ConvNSConZero(Arrotonda(CDbl(ImportoPag) * 100, 1, False), 11) + "+"
                            SR &= ConvSSFixedLength("", 18, False)
                            SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 26, False)
                            SR &= ConvSSFixedLength("0010001", 7, False)
                            'Ruolo                                      1
                            SR &= "A"
                            SR &= ConvNSConZero(Arrotonda(CDbl(ImportoPag) * 100, 1, False), 11) + "+"
                            SR &= ConvSSFixedLength("", 18, False)
                            SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 26, False)
                        End If

                        ' 78 empty lines follow the 2 written ones, giving 80 lines as in the
                        ' invoice record.
                        For i = 1 To 78 Step 1
                            SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 7, False)
                            SR &= ConvSSFixedLength("", 1, False)
                            SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 12, False)
                            SR &= ConvSSFixedLength("", 18, False)
                            SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 26, False)
                        Next
                        Debug.Print(SR.Length)


                        Debug.Print(SR.Length)
                        For i1 = 1 To 10 Step 1
                            'altro
                            SR &= ConvSSFixedLength("", 1, False)
                            'iva indeducibile
                            SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 18, False)
                        Next

                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 6, False)
                        SR &= ConvSSFixedLength("", 1, False)
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 1, False)

                        'note
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 160, False)

                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 15, False)
                        'intra
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 12, False)
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 60, False)
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 16, False)
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 160, False)

                        SR &= ConvSSFixedLength("", 26, False)
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 42, False)
                        SR &= ConvSSFixedLength("", 2, False)
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 11, False)
                        SR &= ConvSSFixedLength("", 2, False)
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 16, False)
                        SR &= ConvSSFixedLength("", 1, False)
                        Debug.Print(SR.Length)
                        SR &= ConvSSFixedLength("", 20, False)
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 21, False)
                        SR &= ConvSSFixedLength("", 44, False)
                        'DBRischio
                        'blocco rischio
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 8, False)


                        SR &= ConvSSFixedLength("", 1, False)
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 6, False)
                        SR &= ConvSSFixedLength("", 1, False)
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 2, False)
                        SR &= ConvSSFixedLength("", 1, False)
                        SR &= ConvSSFixedLength(SOSTSTRINGA(ConvSSFixedLength("", 1000, False), " ", "0", True), 24, False)
                        SR &= ConvSSFixedLength("", 20, False)
                        Debug.Print(SR.Length)
                        SR &= ConvSSFixedLength("", 37, False)

                        ' Payment records are appended after all invoice records.
                        LinesOUT.Add(SR)
                    Loop

                    .Close()
                End With

            End If


            ' The file is written once, with every collected line in order.
            ClsB_Base.IO.IOWriteTextFile(NomeFileExp, LinesOUT, False, False)

            ' The success message is shown only after the write returns without an exception.
            Messaggio("Operazione eseguita correttamente", "", True, False, False)
            Return True

        Catch ex As Exception
            Dim ERR As New Errore
            ERR.UnExpectedError(ErrInt.Generic, Traduci("Operazione fallita", GlobalLanguage.Corrente, True, True, False), ex, True, True)
            ' The lines gathered before the exception are still written to NomeFileExp, so the
            ' file can hold a partial export while the function returns False.
            ClsB_Base.IO.IOWriteTextFile(NomeFileExp, LinesOUT, False, False)

            Return False
        End Try


    End Function


End Module
