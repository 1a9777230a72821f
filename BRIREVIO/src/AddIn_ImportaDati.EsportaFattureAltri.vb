' Exports customer invoices to a semicolon-separated text file, selecting those whose external
' number and invoice date fall within the given ranges, and can also export paid schedule entries
' for the same date range to a second file. For each invoice the code loads the document and its
' billing customer, then appends fixed groups of columns: totals and charges, up to 8 VAT or
' exemption slots, up to 8 sales counterpart slots and up to 12 due-date slots. Unused slots are
' padded so each row lines up with the header. All rows gather in one list, header first, and are
' written in a single call once the reader is closed. The payments export reuses that list after
' the invoice file is written, and a flag records that write so the error path knows whether to
' dump partial invoice rows.
#Region "Imports"
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.IO
Imports ClsB_BaseUC
Imports System.Windows
Imports System.Windows.Controls

Imports LormeTo
Imports GarroNor
Imports DorroVo
Imports System.Xml.Serialization
Imports System.Dynamic
#End Region

Partial Public Module AddIn_ImportaDati


#Region "Esportazioni"

    ''' <summary>
    ''' Returns True after every requested file is written and the success message is shown; on any
    ''' exception it reports the error and returns False. DaNum and ANum bound the external invoice
    ''' number and DaData and AData bound the invoice date, both inclusively through BETWEEN; the
    ''' payment export uses only the date range. LabelEstr defaults to Nothing and is only handed on
    ''' to LabelEstr_SetText for progress text.
    ''' </summary>
    Public Function EsportaFatture_Altri(ByVal NomeFileExp As String, ByVal DaData As Date, ByVal AData As Date, Optional ByVal AnchePagamenti As Boolean = False, Optional NomeFileExp_Pagam As String = "", Optional DaNum As Long = 0, Optional ANum As Long = 99999999, Optional ByVal LabelEstr As Object = Nothing) As Boolean
        Dim ColStr As New ArrayList
        Dim MyReader As DBReader = Nothing
        ' Set only after the invoice file is written, so the Catch block does not write that file
        ' again from a list that by then may hold payment rows.
        Dim FileFattureScritto As Boolean = False

        Try
            ColStr.Clear()

            Dim Str As String = ""

            ' Header row: 19 fixed columns, then 8 triples of taxable, VAT code and tax, 8 pairs
            ' of counterpart code and amount, and 12 pairs of due date and amount, 83 fields in
            ' all, each ending with a semicolon.
            Str = ""
            Str += "NUMERO;"
            Str += "DATA;"
            Str += "COD.CLIENTE;"
            Str += "DESC.CLIENTE;"
            Str += "PARTITA IVA;"
            Str += "CODICE FISCALE;"
            Str += "TIPO (0=ITA,1=INTRA,2=EXTRA) ;"
            Str += "COD.PAGAMENTO;"
            Str += "TOT.FATTURA;"
            Str += "TOT.IMPONIBILE;"
            Str += "TOT.IMPOSTA;"
            Str += "COD.CONTROPARTITA STANDARD;"
            Str += "SPESE IMBALLO;"
            Str += "SPESE TRASPORTO;"
            Str += "SPESE MONTAGGIO;"
            Str += "SPESE INCASSO;"
            Str += "NOTE CREDITO (SI/NO);"
            Str += "VS.RIF.(RIF.N.FAT. PER NOTE CREDITO);"
            Str += "PAGATO;"
            For I = 1 To 8
                Str += "IMPONIBILE " & I & ";"
                Str += "COD.IVA " & I & ";"
                Str += "IMPOSTA " & I & ";"
            Next I
            For I = 1 To 8
                Str += "COD.CONTROPARTITA " & I & ";"
                Str += "IMPONIBILE CONTROPARTITA " & I & ";"
            Next I
            For I = 1 To 12
                Str += "DATA SCADENZA " & I & ";"
                Str += "IMPORTO SCADENZA" & I & ";"
            Next I

            ' The header is the list's first entry, so the file starts with it even when no
            ' invoice matches.
            ColStr.Add(Str)

            '================================================================================
            'FATTURE
            '================================================================================
            Dim Query As String = "SELECT * FROM FA_TFAT WHERE 0 = 0 "
            Dim Primo As Boolean = True

            ' WHERE 0 = 0 lets every filter start with AND. With the defaults 0 and 99999999 the
            ' number filter accepts any external number in that range.
            Query += " AND (TF_NUMERO_ES BETWEEN " & DBFunct.CSQL(Conv(DaNum, VariantType.Long, ""), ConvSQL.Long)
            Query += " AND " & DBFunct.CSQL(Conv(ANum, VariantType.Long, ""), ConvSQL.Long)
            Query += ")"

            Query += " AND (TF_DATAFAT_ES BETWEEN " & DBFunct.CSQL(Conv(DaData, VariantType.Date, ""), ConvSQL.DateTime)
            Query += " AND " & DBFunct.CSQL(Conv(AData, VariantType.Date, ""), ConvSQL.DateTime)
            Query += ")"

            ' Rows come out by invoice date, then document type, then external number, and that is
            ' the order of lines in the file.
            Query += " ORDER BY TF_DATAFAT_ES, TF_TIPO_ES, TF_NUMERO_ES"

            MyReader = New DBReader(Nothing, Nothing, Query, False, Nothing, True)

            Dim IdDoc As Long

            Do While MyReader.Read()
                ' The internal key TF_NUMERO loads the document, while TF_NUMERO_ES and
                ' TF_DATAFAT_ES are the external number and date shown in the progress text.
                IdDoc = Conv(MyReader.FieldValue("TF_NUMERO"), VariantType.Long)

                ' Progress text and DoEvents run once per invoice, before the document is loaded.
                LabelEstr_SetText(LabelEstr, "Esportazione Fattura : n. " + Conv(MyReader.FieldValue("TF_NUMERO_ES"), VariantType.String) + " - " + Conv(MyReader.FieldValue("TF_DATAFAT_ES"), VariantType.String))
                ClsB_Base.Form.DoEvents()

                Dim myDoc As New FatturaClienti(IdDoc, True)

                myDoc.Valorizza()

                Str = ""
                ' Columns are appended in header order; adding or moving one here without changing
                ' the header shifts every later column.
                Str += Conv(myDoc.Num_Es.Numero, VariantType.String, "") + ";"
                Str += Conv(myDoc.Num_Es.Data, VariantType.String, "") + ";"

                Dim CodCliFat As String
                Dim ClienteFatt As Anag

                ' Customer columns come from the invoice's billing party, loaded as Anag by its
                ' code; Ites fills the ITA/INTRA/EXTRA column.
                CodCliFat = Conv(myDoc.CliForFat, VariantType.String)
                ClienteFatt = New Anag(CodCliFat, False)

                Str += Conv(CodCliFat, VariantType.String) + ";"
                Str += Conv(ClienteFatt.DatiAnag.RagSoc, VariantType.String) + ";"
                Str += Conv(ClienteFatt.PartitaIva, VariantType.String) + ";"
                Str += Conv(ClienteFatt.CodFiscale, VariantType.String) + ";"
                Str += Conv(ClienteFatt.Ites, VariantType.String) + ";"

                Dim CondizPag As String

                CondizPag = Conv(myDoc.Pagam, VariantType.String)
                Str += Conv(CondizPag, VariantType.String) + ";"

                Str += Conv(myDoc.GetTotFat(), VariantType.String) + ";"
                Str += Conv(myDoc.GetTotImpon(), VariantType.String) + ";"
                Str += Conv(myDoc.GetTotImpos(), VariantType.String) + ";"

                ' The standard counterpart column is taken from the customer's CONTRVEN, not from
                ' the invoice.
                Dim Contr As String = Conv(ClienteFatt.CONTRVEN, VariantType.String)
                Str += Conv(Contr, VariantType.String) + ";"

                Dim SpMontaggio As Double = Conv(myDoc.SpMontaggio, VariantType.Double)
                Dim SpTrasp As Double = Conv(myDoc.SpTrasp, VariantType.Double)
                Dim SpImb As Double = Conv(myDoc.SpImb, VariantType.Double)
                Dim SpIncasso As Double = Conv(myDoc.SpIncasso, VariantType.Double)

                ' Charges are written in header order: packing, transport, assembly, collection.
                Str += Conv(myDoc.SpImb, VariantType.String) + ";"
                Str += Conv(myDoc.SpTrasp, VariantType.String) + ";"
                Str += Conv(myDoc.SpMontaggio, VariantType.String) + ";"
                Str += Conv(myDoc.SpIncasso, VariantType.String) + ";"

                ' The SI/NO credit note flag is decided from the document type by
                ' Gea.IsNotaDiCredito; VsRif follows as the referenced invoice column.
                If Gea.IsNotaDiCredito(myDoc.TipoDocumento) Then
                    Str += "SI;"
                Else
                    Str += "NO;"
                End If

                Str += Conv(myDoc.VsRif, VariantType.String) + ";"

                ' AnticipoPagato fills the PAGATO column.
                Str += Conv(myDoc.AnticipoPagato, VariantType.String) + ";"

                Dim myDoc_Valorizza_IVA As Documenti_Valorizza_IVA
                Dim myDoc_Valorizza_Esenz As Documenti_Valorizza_Esenz

                Dim ValoriIvaEsenz As Integer = 0
                Dim ValoriControp As Integer

                Dim myDoc_Valorizza_Controp As Documenti_Valorizza_Controp

                Dim Ind As Integer
                ' VAT entries are read from index 1, and the loop stops at the first entry whose
                ' taxable amount is 0, so entries after it are not read.
                For Ind = 1 To 99

                    myDoc_Valorizza_IVA = myDoc.GetElemento_Valorizza_IVA(Ind)

                    If myDoc_Valorizza_IVA.Impon = 0 Then
                        Exit For
                    End If

                    Str += Conv(myDoc_Valorizza_IVA.Impon, VariantType.String) + ";"

                    ' A zero rate is written as the value of Gea.GetGBL_IVAORD() instead of 0.
                    If myDoc_Valorizza_IVA.PercIVA = 0 Then
                        Str += Conv(Gea.GetGBL_IVAORD(), VariantType.String) + ";"
                    Else
                        Str += Conv(myDoc_Valorizza_IVA.PercIVA, VariantType.String) + ";"
                    End If

                    Str += Conv(myDoc_Valorizza_IVA.Impos, VariantType.String) + ";"

                    ValoriIvaEsenz += 1
                Next
                ' Exemption entries use the same triple layout and continue the slot count after
                ' the VAT entries, stopping likewise at the first zero taxable amount.
                For Ind = 1 To 99

                    myDoc_Valorizza_Esenz = myDoc.GetElemento_Valorizza_Esenz(Ind)

                    If myDoc_Valorizza_Esenz.Impon = 0 Then
                        Exit For
                    End If

                    Str += Conv(myDoc_Valorizza_Esenz.Impon, VariantType.String) + ";"
                    ' The code column holds the exemption code prefixed with E:, and the tax
                    ' column is 0.
                    Str += "E:" + Conv(myDoc_Valorizza_Esenz.Esenz, VariantType.String) + ";"
                    Str += Conv(0, VariantType.String) + ";"

                    ValoriIvaEsenz += 1
                Next

                ' Pads the VAT and exemption block to 8 slots with 0, empty code, 0. Example: 2
                ' VAT entries and 1 exemption give ValoriIvaEsenz = 3, so Ind runs 4 to 8 and adds
                ' 5 empty triples; with 8 or more entries the range is empty and nothing is added.
                For Ind = ValoriIvaEsenz + 1 To 8
                    Str += "0;"
                    Str += ";"
                    Str += "0;"
                Next Ind
                Debug.Print(Str.Length)

                ValoriControp = 0
                ' Counterpart entries are written as code then taxable, stopping at the first zero
                ' taxable amount, as with VAT.
                For Ind = 1 To 99

                    myDoc_Valorizza_Controp = myDoc.GetElemento_Valorizza_Controp(Ind)

                    If myDoc_Valorizza_Controp.Impon = 0 Then
                        Exit For
                    End If

                    Str += Conv(myDoc_Valorizza_Controp.Controp, VariantType.String) + ";"
                    Str += Conv(myDoc_Valorizza_Controp.Impon, VariantType.String) + ";"

                    ValoriControp += 1
                Next
                ' Pads to 8 counterpart slots with an empty code and 0, counted the same way as
                ' the VAT padding.
                For Ind = ValoriControp + 1 To 8
                    Str += ";"
                    Str += "0;"
                Next

                '==========================================================
                ' SCADENZE
                '==========================================================
                Dim MyScadenza As Scadenze
                Dim NumScad As Integer = 0

                myDoc.Valorizza()
                ' Each entry in CollScadenze adds its due date and instalment amount, in
                ' collection order.
                For Each MyScadenza In myDoc.CollScadenze
                    NumScad = NumScad + 1

                    Str += Conv(MyScadenza.DataScad, VariantType.String) + ";"
                    Str += Conv(MyScadenza.ImpRata, VariantType.String) + ";"
                Next MyScadenza

                ' Fills the remaining due-date slots up to 12 with the fixed placeholder date and
                ' 0. Example: 3 instalments leave NumScad = 3; the loop adds pairs 4 through 12,
                ' nine in all, and exits when NumScad reaches 13. With 12 or more instalments it
                ' exits on its first pass.
                Do
                    NumScad = NumScad + 1
                    If NumScad <= 12 Then
                        Str += "01/01/2000;"
                        Str += "0;"
                    Else
                        Exit Do
                    End If
                Loop

                '==========================================================
                ColStr.Add(Str)
            Loop

            ' The reader is cleared after closing, so the Catch block only closes a reader that is
            ' still open.
            MyReader.Close()
            MyReader = Nothing

            ' All invoice rows are written in one call; a result other than NoErr becomes an
            ' exception so the Catch path reports it.
            If IOWriteTextFile(NomeFileExp, ColStr) <> ErrInt.NoErr Then Throw New Exception("File non scritto: " & NomeFileExp)
            FileFattureScritto = True

            '================================================================================
            'PAGAMENTI
            '================================================================================
            If AnchePagamenti Then
                ' The list is reused for payment rows; the invoice rows are already on disk by
                ' this point.
                ColStr.Clear()

                Str = ""
                Str += "TIPO (0=ATTIVA,1=PASSIVA) ;"
                Str += "DATA PAGAMENTO;"
                Str += "COD.CLIENTE;"
                Str += "DESC.CLIENTE;"
                Str += "PARTITA IVA;"
                Str += "CODICE FISCALE;"
                Str += "NUMERO FATTURA;"
                Str += "DATA FATTURA;"
                Str += "DATA SCADENZA;"
                Str += "MODALITA';"
                Str += "IMPORTO PAGATO;"
                Str += "DIVISA;"
                Str += "CAMBIO;"
                Str += "BANCA AZIENDA;"
                Str += "ABI;"
                Str += "CAB;"
                Str += "CONTO;"
                Str += "IBAN;"
                Str += "BANCA CLIENTE/FORNITORE;"
                Str += "ABI;"
                Str += "CAB;"
                Str += "CONTO;"
                Str += "IBAN;"
                ColStr.Add(Str)

                ' Selects schedule entries with a paid amount above 0 and an effective payment
                ' date within DaData..AData. Ordering by SC_TIPO groups all entries of one type
                ' before the other.
                Query = "SELECT * FROM SC_SCADENZIARIO WHERE 0 = 0 "
                Query += " AND SC_IMPPAGATO > " & DBFunct.CSQL(0, ConvSQL.Double)
                Query += " AND (SC_DATAEFFPAG BETWEEN " & DBFunct.CSQL(Conv(DaData, VariantType.Date, ""), ConvSQL.DateTime)
                Query += " AND " & DBFunct.CSQL(Conv(AData, VariantType.Date, ""), ConvSQL.DateTime)
                Query += ")"

                Query += " ORDER BY SC_TIPO, SC_DATAEFFPAG "

                MyReader = New DBReader(Nothing, Nothing, Query, False, Nothing, True)

                Dim CodCliFor As String
                Dim TipoClieFor As Integer
                Dim DataOper As Date
                Dim ImpPag As String
                Dim NumDoc_Fat As String
                Dim DataDoc_Fat As String
                Dim DataScad As Date
                Dim ModalitaPag As String
                Dim Divisa As String
                Dim Cambio As String

                Dim MyAnag As Anag
                Dim MyCC As ContoCorrente

                Do While MyReader.Read()
                    ' SC_TIPO fills the first column, whose header reads 0 as receivable and 1 as
                    ' payable.
                    CodCliFor = Conv(MyReader.FieldValue("SC_CLIFOR"), VariantType.String)
                    TipoClieFor = Conv(MyReader.FieldValue("SC_TIPO"), VariantType.Integer)
                    DataOper = Conv(MyReader.FieldValue("SC_DATAEFFPAG"), VariantType.Date)
                    ImpPag = Conv(MyReader.FieldValue("SC_IMPPAGATO"), VariantType.String)
                    ' The invoice number column joins document type and number with no separator.
                    NumDoc_Fat = Conv(MyReader.FieldValue("SC_TIPODOC"), VariantType.String) + Conv(MyReader.FieldValue("SC_NUMDOC"), VariantType.String)
                    ' The document date is converted to Date and then held in a String variable,
                    ' so it is written in that string form.
                    DataDoc_Fat = Conv(MyReader.FieldValue("SC_DATADOC"), VariantType.Date)
                    DataScad = Conv(MyReader.FieldValue("SC_DATASCAD"), VariantType.Date)
                    ModalitaPag = Conv(MyReader.FieldValue("SC_MODALITA"), VariantType.String)
                    Divisa = Conv(MyReader.FieldValue("SC_VALUTA"), VariantType.String)
                    Cambio = Conv(MyReader.FieldValue("SC_CAMBIO"), VariantType.String)

                    MyAnag = New Anag(CodCliFor, False)

                    Str = ""
                    Str += Conv(TipoClieFor, VariantType.String) + ";"
                    Str += Conv(DataOper, VariantType.String) + ";"

                    MyAnag = New Anag(CodCliFor, False)

                    Str += Conv(CodCliFor, VariantType.String) + ";"
                    Str += Conv(MyAnag.DatiAnag.RagSoc, VariantType.String) + ";"
                    Str += Conv(MyAnag.PartitaIva, VariantType.String) + ";"
                    Str += Conv(MyAnag.CodFiscale, VariantType.String) + ";"

                    Str += Conv(NumDoc_Fat, VariantType.String) + ";"
                    Str += Conv(DataDoc_Fat, VariantType.String) + ";"
                    Str += Conv(DataScad, VariantType.String) + ";"

                    Str += Conv(ModalitaPag, VariantType.String) + ";"
                    Str += Conv(ImpPag, VariantType.String) + ";"
                    Str += Conv(Divisa, VariantType.String) + ";"
                    Str += Conv(Cambio, VariantType.String) + ";"

                    ' Company bank columns come from the account that Gea.GetContoCorrente looks
                    ' up by SC_CONTOCORRENTE.
                    MyCC = Gea.GetContoCorrente(Conv(MyReader.FieldValue("SC_CONTOCORRENTE"), VariantType.String))
                    Str += Conv(MyCC.CC.Banca, VariantType.String) + ";"
                    Str += Conv(MyCC.CC.Abi, VariantType.String) + ";"
                    Str += Conv(MyCC.CC.Cab, VariantType.String) + ";"
                    Str += Conv(MyCC.CC.NumCC, VariantType.String) + ";"
                    Str += Conv(MyCC.CC.IBAN, VariantType.String) + ";"

                    ' The customer or supplier bank columns are read straight from the schedule
                    ' row.
                    Str += Conv(MyReader.FieldValue("SC_BANCAAPP"), VariantType.String) + ";"
                    Str += Conv(MyReader.FieldValue("SC_ABI"), VariantType.String) + ";"
                    Str += Conv(MyReader.FieldValue("SC_CAB"), VariantType.String) + ";"
                    Str += Conv(MyReader.FieldValue("SC_NUMCC"), VariantType.String) + ";"
                    Str += Conv(MyReader.FieldValue("SC_IBAN"), VariantType.String) + ";"

                    ColStr.Add(Str)
                Loop

                MyReader.Close()
                MyReader = Nothing

                ' A failed write here still leaves the invoice file in place, since
                ' FileFattureScritto is already True when the Catch block runs.
                If IOWriteTextFile(NomeFileExp_Pagam, ColStr) <> ErrInt.NoErr Then Throw New Exception("File non scritto: " & NomeFileExp_Pagam)
            End If
            '================================================================================

            Messaggio("Operazione eseguita correttamente", "", True)


            ' Reached only when every requested file was written and the success message was
            ' shown.
            Return True
        Catch ex As Exception
            ' The reader is set to Nothing after each normal close, so only one left open by the
            ' failure is closed here.
            If MyReader IsNot Nothing Then MyReader.Close()
            Dim Err As New Errore
            Err.UnExpectedError(ErrInt.Stream_Nowrite, Traduci("Operazione fallita"), ex, True)
            ' On a failure before the invoice file is written, the invoice rows gathered so far are
            ' still written to NomeFileExp; False is returned after the error is reported.
            If Not FileFattureScritto Then IOWriteTextFile(NomeFileExp, ColStr)

            Return False
        End Try

    End Function

#End Region


End Module
