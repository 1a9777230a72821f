' Exports customer invoices, and optionally paid or collected schedule entries, as
' semicolon-separated rows in a text file. Invoices are read from FA_TFAT by number and date
' range, and each one is loaded with its customer record and turned into one fixed-layout row.
' When requested, rows for schedule entries with a paid amount in the same date range follow the
' invoice rows. All rows are collected in memory and written at the end, after a header row that
' holds their count. On any exception, whatever rows were built so far are written without the
' header.
Imports ClsB_Base
Imports LormeTo
Imports ClsB_BaseUC

Partial Public Module AddIn_ImportaDati

    ''' <summary>
    ''' Returns True after the file is written and False when any step throws. Both ranges are
    ''' inclusive because they use SQL BETWEEN. The default DaNum/ANum of 0 to 99999999 accepts
    ''' every invoice number. LabelEstr receives progress text for each record, and NOT_USED is
    ''' never read.
    ''' </summary>
    Public Function EsportaFatture_TeamSystem(ByVal NomeFileExp As String, _
                                          ByVal NOT_USED As String, _
                                          ByVal DaData As Date, _
                                          ByVal AData As Date, _
                                          Optional ByVal AnchePagamenti As Boolean = False, _
                                          Optional ByVal DaNum As Long = 0, _
                                          Optional ByVal ANum As Long = 99999999, _
                                          Optional ByVal LabelEstr As Object = Nothing) As Boolean
        Dim RS As DBReader = Nothing
        ' Fatture is declared outside the Try so the Catch block can still write the rows already
        ' built.
        Dim Fatture As New ArrayList

        Fatture.Clear()
        Try
            'Fatture
            Dim SQL As String = "SELECT * FROM FA_TFAT WHERE 0 = 0 "
            Dim Aperta As Boolean = True

            SQL = SQL & " AND (TF_NUMERO_ES" & " BETWEEN " & CSQL(Conv(DaNum, VariantType.Long), ConvSQL.NumberFieldInSQL)
            SQL = SQL & " AND " & CSQL(Conv(ANum, VariantType.Long), ConvSQL.NumberFieldInSQL)
            SQL = SQL & ")"
            SQL = SQL & " AND (TF_DATAFAT_ES" & " BETWEEN " & CSQL(Conv(DaData, VariantType.Date), ConvSQL.DateFieldInSQL)
            SQL = SQL & " AND " & CSQL(Conv(AData, VariantType.Date), ConvSQL.DateFieldInSQL)
            SQL = SQL & ")"
            ' Rows come out in date order, then by document type and number, and the file keeps
            ' that order.
            SQL = SQL & " ORDER BY TF_DATAFAT_ES, TF_TIPO_ES, TF_NUMERO_ES"
            RS = New DBReader(, , SQL)
            Do While RS.Read
                ' The invoice object is built from TF_NUMERO, while the filter and progress label
                ' use TF_NUMERO_ES.
                Dim Num_Es As Long = CLng(Conv(RS.FieldValue("TF_NUMERO"), VariantType.Long))
                LabelEstr_SetText(LabelEstr, "Esportazione Fattura : n. " + Conv(RS.FieldValue("TF_NUMERO_ES"), VariantType.String) + " - " + Conv(RS.FieldValue("TF_DATAFAT_ES"), VariantType.String), True)
                ' DoEvents lets the progress label repaint while the loop runs.
                ClsB_Base.Form.DoEvents()
                Dim Fattura As New FatturaClienti(Num_Es, True)
                Dim CliFor As String = CStr(Conv(Fattura.CliForFat, VariantType.String))
                Dim Pagam As String = CStr(Conv(Fattura.Pagam, VariantType.String))
                Dim Cli As New Anag(CliFor)
                Fattura.Valorizza(False)

                Dim ImpSpMontaggio As Double = CDbl(Conv(Fattura.SpMontaggio, VariantType.Double))
                Dim ImpSpTrasp As Double = CDbl(Conv(Fattura.SpTrasp, VariantType.Double))
                Dim ImpSpImb As Double = CDbl(Conv(Fattura.SpImb, VariantType.Double))
                Dim ImpSpIncasso As Double = CDbl(Conv(Fattura.SpIncasso, VariantType.Double))

                Dim IvaOrd As String = CStr(Conv(Cli.CONTRVEN, VariantType.String))

                Dim FR As String = ""

                'TESTATA
                FR = ";"
                If Gea.IsNotaDiCredito(Fattura.TipoDocumento) = True Then
                    FR = FR & ConvSSFixedLength("NCC", 3) & ";"
                Else
                    FR = FR & ConvSSFixedLength("FAV", 3) & ";"
                End If
                FR = FR & ";"
                FR = FR & ConvD_GG_MM_AAAA(CDate(Conv(Fattura.Num_Es.Data, VariantType.Date))) & ";"
                FR = FR & ";"
                ' Series and number are joined with no separator, so series "A" with number 15
                ' becomes "A15".
                FR = FR + Conv(Fattura.Num_Es.Serie, VariantType.String) + Conv(Fattura.Num_Es.Numero, VariantType.String) + ";"
                FR = FR & ";"

                'TOTALE FATTURA DA REGISTRARE
                FR = FR & EsportaFatture_Gruppo24Ore_Importi(Fattura.GetTotFat) & ";"

                FR = FR + Conv(Cli.CodFiscale, VariantType.String) + ";"
                FR = FR + Conv(Cli.PartitaIva, VariantType.String) + ";"
                FR = FR & ";"
                FR = FR & ";"

                'RITENUTE SU IMPONIBILE
                FR = FR & "N;"
                FR = FR & ";"
                FR = FR & ";"

                'DETTAGLIO IVA SU MERCI / SERVIZI PER IMPONIBILE
                Debug.Print(CStr(FR.Length))
                ' NumDettIva counts the four-field VAT blocks written by both loops below. The
                ' count is used afterwards to pad the section to five blocks.
                Dim NumDettIva As Integer = 0
                Dim IRiga As Integer = 1
                Do While IRiga <= 99
                    Dim Natt As Documenti_Valorizza_IVA = Fattura.GetElemento_Valorizza_IVA(IRiga)

                    ' The first summary element with a zero taxable amount ends the list, and at
                    ' most 99 elements are read. Each block holds rate, taxable amount, tax and an
                    ' empty field.
                    If Natt.Impon = 0 Then Exit Do

                    'IMPONIBILE E IMPOSTA
                    If Natt.PercIVA = 0 Then
                        ' A zero rate is written as the global ordinary VAT rate rather than as 0.
                        FR = FR + Conv(Gea.GetGBL_IVAORD, VariantType.String) + ";"
                    Else
                        FR = FR + Conv(Natt.PercIVA, VariantType.String) + ";"
                    End If
                    FR = FR & EsportaFatture_Gruppo24Ore_Importi(Natt.Impon) & ";"
                    FR = FR & EsportaFatture_Gruppo24Ore_Importi(Natt.Impos) & ";"
                    FR = FR & ";"

                    NumDettIva += 1
                    IRiga += 1
                Loop

                'DETTAGLIO IVA ESENTE PER IMPONIBILE
                IRiga = 1
                Do While IRiga <= 99
                    Dim Esent As Documenti_Valorizza_Esenz = Fattura.GetElemento_Valorizza_Esenz(IRiga)

                    If Esent.Impon = 0 Then Exit Do

                    ' An exempt block holds the exemption code, the taxable amount and two empty
                    ' fields, so it stays four fields wide like a taxed block.
                    FR = FR + Conv(Esent.Esenz, VariantType.String) + ";"
                    FR = FR & EsportaFatture_Gruppo24Ore_Importi(Esent.Impon) & ";"
                    FR = FR & ";"
                    FR = FR & ";"

                    NumDettIva += 1
                    IRiga += 1
                Loop

                ' Pads the section with empty blocks up to five. For example, two taxed lines and
                ' one exempt line give NumDettIva 3, so IRiga starts at 4 and two empty blocks are
                ' added. At 5 or more blocks nothing is added.
                Dim To30 As Integer = NumDettIva + 1
                IRiga = To30
                Do While IRiga <= 5
                    FR = FR & ";;;;"
                    IRiga += 1
                Loop
                Debug.Print(CStr(FR.Length))

                'IMPONIBILE

                'PARTE PER RIGHE DESCRITTIVE
                Dim NumRigheDesc As Integer = 0
                ' Exactly one descriptive block is written, and it carries the invoice's total
                ' taxable amount. The loop below pads this section to ten blocks: IRiga runs from
                ' 2 to 10, adding nine empty blocks.
                FR = FR & ";"
                FR = FR & EsportaFatture_Gruppo24Ore_Importi(Fattura.GetTotImpon) & ";"
                FR = FR & ";"
                FR = FR & ";"
                NumRigheDesc += 1
                'FINE PARTE PER RIGHE DESCRITTIVE

                To30 = NumRigheDesc + 1
                IRiga = To30
                Do While IRiga <= 10
                    FR = FR & ";;;;"
                    IRiga += 1
                Loop

                'RAGIONE SOCIALE
                FR = FR + Conv(Cli.DatiAnag.RagSoc, VariantType.String) + Conv(Cli.DatiAnag.RagSoc2, VariantType.String) + ";"
                FR = FR & ";"
                FR = FR & ";"

                'INDIRIZZO
                FR = FR + Conv(Cli.DatiAnag.Indi, VariantType.String) + Conv(Cli.DatiAnag.Indi2, VariantType.String) + ";"
                FR = FR & ";"
                FR = FR + Conv(Cli.DatiAnag.Com, VariantType.String) + ";"
                FR = FR + Conv(Cli.DatiAnag.Prov, VariantType.String) + ";"
                FR = FR + Conv(Cli.DatiAnag.Zip, VariantType.String) + ";"

                'SIGLA STATO (ITALIA=IT), FACOLTATIVO
                FR = FR & ";"
                'PARTITA IVA STATO ESTERO, FACOLTATIVO
                FR = FR & ";"
                'FLAG FATTURA DIFFERITA, FACOLTATIVO
                FR = FR & ";"

                ' Each finished invoice becomes one entry, and later one line, in the output.
                Fatture.Add(FR)
            Loop
            RS.Close()
            RS = Nothing

            ' Schedule entries are filtered only by SC_DATAEFFPAG within the same date range and
            ' by SC_IMPPAGATO greater than zero. The invoice number range is not applied to them.
            If AnchePagamenti = True Then
                'Pagamenti
                SQL = "SELECT * FROM SC_SCADENZIARIO WHERE 0 = 0 "
                SQL = SQL & " AND SC_IMPPAGATO > " & CSQL(0, ConvSQL.IntegerFieldInSQL)
                SQL = SQL & " AND (SC_DATAEFFPAG" & " BETWEEN " & CSQL(Conv(DaData, VariantType.Date), ConvSQL.DateFieldInSQL)
                SQL = SQL & " AND " & CSQL(Conv(AData, VariantType.Date), ConvSQL.DateFieldInSQL)
                SQL = SQL & ")"
                SQL = SQL & " ORDER BY SC_TIPO, SC_DATAEFFPAG "
                RS = New DBReader(, , SQL)
                Do While RS.Read
                    'CodCli, Tipo, Importo, DataIn, DataFat, TipoFat, NumFat
                    Dim CliFor As String = CStr(Conv(RS.FieldValue("SC_CLIFOR"), VariantType.String))
                    Dim Tipo As Integer = CInt(Conv(RS.FieldValue("SC_TIPO"), VariantType.Integer))
                    Dim Importo As String = CStr(Conv(RS.FieldValue("SC_IMPPAGATO"), VariantType.String))
                    Dim DataIn As Date = CDate(Conv(RS.FieldValue("SC_DATAEFFPAG"), VariantType.Date))
                    Dim DataFat As Date = CDate(Conv(RS.FieldValue("SC_DATADOC"), VariantType.Date))
                    Dim TipoFat As String = CStr(Conv(RS.FieldValue("SC_TIPODOC"), VariantType.String))
                    Dim NumFat As Long = CLng(Conv(RS.FieldValue("SC_NUMDOC"), VariantType.Long))

                    Dim Str As String = "Incasso"
                    ' Only Tipo 1 is labelled as a payment in the progress text.
                    If Tipo = 1 Then
                        Str = "Pagamento"
                    End If
                    LabelEstr_SetText(LabelEstr, "Esportazione " & Str & " : " & CStr(DataIn), True)
                    ClsB_Base.Form.DoEvents()
                    Dim Cli As New Anag(CliFor)

                    Dim FR As String = ""

                    ' Unlike an invoice row, a payment row starts directly with the payment date
                    ' instead of an empty field.
                    FR = ConvD_GG_MM_AAAA(CDate(Conv(DataIn, VariantType.Date))) & ";"
                    ' Tipo 0 writes INC;FV; and any other value writes PAG;FA;.
                    If Tipo = 0 Then
                        FR = FR & "INC;FV;"
                    Else
                        FR = FR & "PAG;FA;"
                    End If
                    FR = FR & ConvD_GG_MM_AAAA(CDate(Conv(DataFat, VariantType.Date))) & ";"
                    FR = FR & ";"
                    ' The document reference is the document type joined to the number with no
                    ' separator, matching the invoice rows.
                    FR = FR + Conv(TipoFat, VariantType.String) + Conv(NumFat, VariantType.String) + ";"
                    FR = FR & ";"
                    FR = FR & EsportaFatture_Gruppo24Ore_Importi(CDbl(Importo)) & ";"
                    FR = FR + Conv(Cli.CodFiscale, VariantType.String) + ";"
                    FR = FR + Conv(Cli.PartitaIva, VariantType.String) + ";"
                    FR = FR & ";"
                    FR = FR & ";"
                    FR = FR & "N;"
                    FR = FR & ";"
                    FR = FR & ";"
                    Debug.Print(CStr(FR.Length))

                    'DETTAGLIO IVA SU MERCI / SERVIZI PER IMPONIBILE
                    Dim NumDettIva As Integer = 0
                    Dim IRiga As Integer = 1
                    Dim To30 As Integer
                    ' Payment rows have no VAT detail, so all five VAT blocks are written empty to
                    ' keep the column layout.
                    Do While IRiga <= 5
                        FR = FR & ";;;;"
                        IRiga += 1
                    Loop

                    'PARTE PER RIGHE DESCRITTIVE
                    Dim NumRigheDesc As Integer = 0
                    FR = FR & ";"
                    ' The single descriptive block carries the paid amount, written the same way
                    ' as the total earlier in the row.
                    FR = FR & EsportaFatture_Gruppo24Ore_Importi(CDbl(Importo)) & ";"
                    FR = FR & ";"
                    FR = FR & ";"
                    NumRigheDesc += 1
                    'FINE PARTE PER RIGHE DESCRITTIVE

                    To30 = NumRigheDesc + 1
                    IRiga = To30
                    Do While IRiga <= 10
                        FR = FR & ";;;;"
                        IRiga += 1
                    Loop

                    FR = FR + Conv(Cli.DatiAnag.RagSoc, VariantType.String) + Conv(Cli.DatiAnag.RagSoc2, VariantType.String) + ";"
                    FR = FR & ";"
                    FR = FR & ";"
                    FR = FR + Conv(Cli.DatiAnag.Indi, VariantType.String) + Conv(Cli.DatiAnag.Indi2, VariantType.String) + ";"
                    FR = FR & ";"
                    FR = FR + Conv(Cli.DatiAnag.Com, VariantType.String) + ";"
                    FR = FR + Conv(Cli.DatiAnag.Prov, VariantType.String) + ";"
                    FR = FR + Conv(Cli.DatiAnag.Zip, VariantType.String) + ";"
                    FR = FR & ";"
                    FR = FR & ";"
                    FR = FR & ";"

                    ' Payment rows go into the same list, after all invoice rows.
                    Fatture.Add(FR)
                Loop

                RS.Close()
                RS = Nothing
            End If

            Dim NR As New ArrayList
            Dim Riga As String

            NR.Clear()

            ' The header's first field is the number of rows that follow, invoices and payments
            ' together, and the second field is the literal 4.0. The remaining fields are empty.
            NR.Add(CStr(Fatture.Count) & ";4.0;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;;")

            For Each Riga In Fatture
                NR.Add(Riga)
            Next

            ' The header is written first, followed by every row in the order built.
            ClsB_Base.IO.IOWriteTextFile(NomeFileExp, NR)
            Messaggio("Operazione eseguita correttamente", "", True)

            Return True
        Catch ex As Exception
            ' Closes the reader left open by whichever query loop threw.
            If RS IsNot Nothing Then
                RS.Close()
                RS = Nothing
            End If

            Dim Er As New Errore
            Er.UnExpectedError(ErrInt.Generic, Traduci("Operazione fallita", GlobalLanguage.LG_ITA), ex)

            ' The partial rows are written to the same file without the header row, and the call
            ' then returns False.
            ClsB_Base.IO.IOWriteTextFile(NomeFileExp, Fatture)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts the amount to a string through Conv and passes that string through Conv once more.
    ''' The output is whatever text Conv produces for a Double.
    ''' </summary>
    Private Function EsportaFatture_Gruppo24Ore_Importi(ByVal ImpoIn As Double) As String
        Dim Temp As String = CStr(Conv(ImpoIn, VariantType.String))

        Return CStr(Conv(Temp, VariantType.String))
    End Function

End Module
