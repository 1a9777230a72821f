' Imports a text file of invoice headers and detail rows into customer invoices. Each line whose
' first column starts with T opens a new invoice, and the D lines after it become that invoice's
' rows until the next T line or the end of the file. A single index j walks the file and is shared
' by the header loop and the nested row loop. The row loop steps j back by one when it meets the
' next header, so the outer loop reads that header next. For each header the billing customer is
' resolved, a new invoice is filled from the columns, any missing article is created, and the
' invoice is saved once all its rows are added. Desktop builds ask for confirmation of the file's
' first header and first row, and a failure inside one header's block is logged while the import
' continues with the next line.
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35

Partial Public Class FatturaClienti
    Inherits Documenti

#Region " Importa Da File Csv "

    ''' <summary>
    ''' Returns the number of invoices whose Salva returned 0. LabelCounter defaults to Nothing and
    ''' is passed unchanged to LabelEstr_SetText for the progress text.
    ''' </summary>
    Public Function ImportaDaCSV(ByVal FileCSV As String, Optional ByVal LabelCounter As Object = Nothing) As Integer

        ' A missing file leaves before the return value is set, so the caller gets 0 and no
        ' progress text is written.
        If ClsB_Base.IO.IOExist(FileCSV) = False Then
            Exit Function
        End If

        Dim ArrFile As New ArrayList

        ' Each element is handled as one record and is read as ArrFile(j - 1), because j is
        ' 1-based.
        ArrFile = ClsB_Base.IO.IOReadTextFile_ArrayList(FileCSV)

        Dim NumRec As Integer = ArrFile.Count

        ' j is the 1-based position of the current record, and both the header loop and the row
        ' loop advance it. n_Righe counts rows added to invoices, whether or not their invoice
        ' later saves.
        Dim j As Integer = 0
        Dim n_Registrazioni As Integer = 0
        Dim n_Righe As Integer = 0

        ' Exit Function returns this value, so cancelling either confirmation returns 0. The other
        ' exits use Return with n_Registrazioni.
        ImportaDaCSV = 0

        ' The Try sits inside the loop, so one failing header is logged and the import carries on
        ' with the following lines.
        Do
            j = j + 1
            ' This check also guards the first pass: an empty file gives NumRec 0, so the loop
            ' ends at once and the function returns 0.
            If j > NumRec Then Exit Do

            Dim Rec As String = ArrFile(j - 1)

            Try

                ' At this level only the first character of the first column decides the line
                ' kind, compared in upper case. D lines with no header before them, blank lines
                ' and any other text are passed over and only show up in the skipped count.
                Dim TipoRiga As String = Conv(CampoMemoRigaColonna(Rec, 1, 1), VariantType.String)

                If Mid(UCase(TipoRiga), 1, 1) = "T" Then

                    '************************************************************************
                    '*********** RIGA TESTATA  **********************************************
                    '************************************************************************

                    '   1	T  (Ricordare di Abilitare in Impostazioni di Gestione - Gruppo Varie - Inserimenti - Accettare Testate Con Stesso Numero Di Documento Ma Tipo Differente)
                    '   2	Tipo Documento *
                    '   3	Data *
                    '   4	Numero *
                    '   5	Serie 
                    '   6	Ext 
                    '   7	Codice Cliente Fatturrazione * (Se è vuoto lo genera in automatico)
                    '   8	Codice Cliente Destinazione (Se è vuoto o diverso dal cliente di Fatturazione lo genera in automatico) 
                    '                                 (Viene utilizzato anche per il controllo di solidarieta e l'assegnazione dell'agente)
                    '   9	Ragione Sociale Destinazione
                    '  10	Indirizzo Destinazione
                    '  11	Cap Destinazione
                    '  12	Citta  Destinazione
                    '  13	Prov Destinazione
                    '  14  Codice Fiscale Cliente Fatturazione (Se è vuoto o diverso dal cliente di Fatturazione lo genera in automatico)
                    '  15  Partita Iva Cliente Fatturazione (Se è vuoto o diverso dal cliente di Fatturazione lo genera in automatico)
                    '  16  Telefono Cliente (Se è vuoto o diverso dal cliente di Fatturazione lo genera in automatico)
                    '  17  Fax Cliente (Se è vuoto o diverso dal cliente di Fatturazione lo genera in automatico)
                    '  18  EMail Cliente (Se è vuoto o diverso dal cliente di Fatturazione lo genera in automatico)
                    '  19  Sn ! (solo se Sn deve diventare una nota credito)
                    '  20	Codice Pagamento (D-Default : Usa Pagamento Presente Nel Cliente)
                    '  21	Divisa (D-Default : Usa Euro)
                    '  22	Iban Banca Appoggio
                    '  23	Banca Appoggio
                    '  24	ScontoAggiuntivo (0-Nessuno)
                    '  25  Percentuale Iva (D=DefaultImpostazioniGestione - 0=NonImpostataOVariabilePerRiga - S=DefaultDaAziendaDaFissareInAziendaACaratteriS1AS2)
                    '  26  Codice Esenzioni Iva (E=OKIvaMaEsneteSePrevistoDaProdotti - Usare V per Iva Esente senza esenzioni su tutte le righe e S per Iva Soggetta senza esenzioni su tutte le righe)
                    '  27	Data Consegna 
                    '  28	Agente (Se tipoprorpa impostato su attiva prende la percentuale da anagafica agente / anagrafica articolo)
                    '  29	SubAgente  (Se tipoprorpa impostato su attiva prende la percentuale da anagafica agente / anagrafica articolo)
                    '  30	Progetto 
                    '  31	Sp Trasp 
                    '  32	Sp Imballo 
                    '  33	Sp Montaggio 
                    '  34	Sp Incasso % 
                    '  35	Sp Bolli 
                    '  36	Campo Jolly 1
                    '  37	Campo Jolly 2
                    '  38	Campo Jolly 3
                    '  39	Campo Jolly 4
                    '  40	Campo Jolly 5
                    '  41	Campo Jolly 6
                    '  42	Campo Jolly 7
                    '  43	Campo Jolly 8
                    '  44	Campo Jolly 9
                    '  45	Campo Jolly 10
                    '  46	Note 
                    '  47	SubPpaConvenzione 
                    '  48	FPA_AltriDatiGeneraliTipo           XXXXXXXXXXX
                    '  49	FPA_AltriDatiGeneraliDatiRiferimento XXXXXXXXXXX
                    '  50	FPA_DatiBolloVirtuale               XXXXXXXXXXX
                    '  51	FPA_OrdAcq_Num 
                    '  52	FPA_OrdAcq_Data 
                    '  53	FPA_NumItem 
                    '  54	FPA_CodiceCommessaConvenzione 
                    '  55	FPA_CodiceCUP 
                    '  56	FPA_CodiceCIG 


                    Dim TipoDocumento As String = ""

                    ' The document type comes from the second and third characters of the first
                    ' column: TAB gives AB, TA gives A, and a bare T leaves the type the new
                    ' invoice already has.
                    If Mid(UCase(TipoRiga), 2, 2) <> "" Then
                        TipoDocumento = Mid(UCase(TipoRiga), 2, 2)
                        Dim TTipoFat As TipoFatture = Gea.GetTipoFat(TipoDocumento)
                        ' An unknown type stops the whole import, not just this line. Invoices
                        ' saved before this point stay saved and are counted in the result.
                        If TTipoFat.Exist = False Then
                            Messaggio("Il tipo documento " + TipoDocumento + " non esiste" + vbNewLine + "Il processo è stato interrotto", "", True, False, False)
                            Return n_Registrazioni
                        End If
                    End If

                    ' Header values are read from column 2 onward, one position lower than the
                    ' numbers in the list above. Column 2 is the date, 3 the number, and so on up
                    ' to 35 for stamp charges.
                    Dim NumDoc_Data As Date = Conv(CampoMemoRigaColonna(Rec, 1, 2), VariantType.Date)
                    Dim NumDoc_Numero As Long = Conv(CampoMemoRigaColonna(Rec, 1, 3), VariantType.Long)
                    Dim NumDoc_Serie As String = Conv(CampoMemoRigaColonna(Rec, 1, 4), VariantType.String)
                    Dim NumDoc_Ext As String = Conv(CampoMemoRigaColonna(Rec, 1, 5), VariantType.String)
                    ' An empty billing code is passed as is to GetCodiceClienteOrInsertAnag, and
                    ' the code it returns is the one the invoice uses.
                    Dim CliForFat As String = Conv(CampoMemoRigaColonna(Rec, 1, 6), VariantType.String)
                    Dim CliForDest As String = Conv(CampoMemoRigaColonna(Rec, 1, 7), VariantType.String)
                    Dim RagSocDest As String = Conv(CampoMemoRigaColonna(Rec, 1, 8), VariantType.String)
                    Dim IndiDest As String = Conv(CampoMemoRigaColonna(Rec, 1, 9), VariantType.String)
                    Dim ZipDest As String = Conv(CampoMemoRigaColonna(Rec, 1, 10), VariantType.String)
                    Dim ComDest As String = Conv(CampoMemoRigaColonna(Rec, 1, 11), VariantType.String)
                    Dim ProvDest As String = Conv(CampoMemoRigaColonna(Rec, 1, 12), VariantType.String)
                    Dim CodiFisc As String = Conv(CampoMemoRigaColonna(Rec, 1, 13), VariantType.String)
                    ' A non-empty tax code under 11 characters is converted to a Long and passed
                    ' to ConvNSConZero with width 11. Codes of 11 characters or more, and empty
                    ' ones, are kept as read.
                    If CodiFisc <> "" Then
                        If Len(CodiFisc) < 11 Then
                            CodiFisc = ConvNSConZero(Conv(CodiFisc, VariantType.Long), 11)
                        End If
                    End If
                    Dim ParIva As String = Conv(CampoMemoRigaColonna(Rec, 1, 14), VariantType.String)
                    Dim Tel As String = Conv(CampoMemoRigaColonna(Rec, 1, 15), VariantType.String)
                    Dim Fax As String = Conv(CampoMemoRigaColonna(Rec, 1, 16), VariantType.String)
                    Dim EMail As String = Conv(CampoMemoRigaColonna(Rec, 1, 17), VariantType.String)
                    Dim NotaCredito As Boolean = False
                    ' Only an exact uppercase S in column 18 marks a credit note. The switch to
                    ' the credit-note type is applied after the header type is set, so it
                    ' overrides any type given in the first column.
                    If Conv(CampoMemoRigaColonna(Rec, 1, 18), VariantType.String) = "S" Then NotaCredito = True
                    Dim CodPag As String = Conv(CampoMemoRigaColonna(Rec, 1, 19), VariantType.String)
                    Dim Valuta As String = Conv(CampoMemoRigaColonna(Rec, 1, 20), VariantType.String)
                    Dim IbanBancaApp As String = Conv(CampoMemoRigaColonna(Rec, 1, 21), VariantType.String)
                    Dim BancaAppoggio As String = Conv(CampoMemoRigaColonna(Rec, 1, 22), VariantType.String)
                    ' Column 23 feeds the customer reference, and the additional discount comes
                    ' from column 24.
                    Dim VsRif As String = Conv(CampoMemoRigaColonna(Rec, 1, 23), VariantType.String)
                    Dim ScontoAggiuntivo As Single = 0F
                    ScontoAggiuntivo = Conv(CampoMemoRigaColonna(Rec, 1, 24), VariantType.Single)
                    Dim PercIva As Single = Conv(CampoMemoRigaColonna(Rec, 1, 25), VariantType.Single)
                    Dim EsenzIva As String = Conv(CampoMemoRigaColonna(Rec, 1, 26), VariantType.String)
                    Dim DataCons As Date = Conv(CampoMemoRigaColonna(Rec, 1, 27), VariantType.Date)
                    Dim CliForAgent As String = Conv(CampoMemoRigaColonna(Rec, 1, 28), VariantType.String)
                    Dim CliForSubAgent As String = Conv(CampoMemoRigaColonna(Rec, 1, 29), VariantType.String)
                    Dim CodProgett As String = Conv(CampoMemoRigaColonna(Rec, 1, 30), VariantType.String)
                    Dim SpTrasp As Double = Conv(CampoMemoRigaColonna(Rec, 1, 31), VariantType.Double)
                    Dim SpImbalo As Double = Conv(CampoMemoRigaColonna(Rec, 1, 32), VariantType.Double)
                    Dim SpMontaggio As Double = Conv(CampoMemoRigaColonna(Rec, 1, 33), VariantType.Double)
                    Dim SpIncasso As Double = Conv(CampoMemoRigaColonna(Rec, 1, 34), VariantType.Double)
                    Dim SpBolli As Double = Conv(CampoMemoRigaColonna(Rec, 1, 35), VariantType.Double)

                    ' Note is read from column 40 and the ten extra fields from columns 41 to 50,
                    ' so columns 36 to 39 are not read for headers.
                    Dim Note As String = Conv(CampoMemoRigaColonna(Rec, 1, 40), VariantType.String)

                    ' The upper bound of 10 gives indexes 0 to 10. Only 1 to 10 are filled, so KJ
                    ' maps straight to the extra-field position.
                    Dim CampoJolly(10) As String

                    Dim KJ As Integer
                    For KJ = 1 To 10
                        CampoJolly(KJ) = Conv(CampoMemoRigaColonna(Rec, 1, 40 + KJ), VariantType.String)
                    Next

                    ' The electronic-invoicing fields come from columns 51 to 56 and are copied
                    ' onto the header even when empty.
                    Dim FPA_OrdAcq_Num As String = Conv(CampoMemoRigaColonna(Rec, 1, 51), VariantType.String)
                    Dim FPA_OrdAcq_Data As Date = Conv(CampoMemoRigaColonna(Rec, 1, 52), VariantType.Date)
                    Dim FPA_NumItem As String = Conv(CampoMemoRigaColonna(Rec, 1, 53), VariantType.String)
                    Dim FPA_CodiceCommessaConvenzione As String = Conv(CampoMemoRigaColonna(Rec, 1, 54), VariantType.String)
                    Dim FPA_CodiceCUP As String = Conv(CampoMemoRigaColonna(Rec, 1, 55), VariantType.String)
                    Dim FPA_CodiceCIG As String = Conv(CampoMemoRigaColonna(Rec, 1, 56), VariantType.String)

                    '******************************************************
                    '*** Verifica Validita e Salvataggio Clienti Inseriti
                    '******************************************************

                    Dim DatiNew As New Global_DatiAnag
                    ' Name and address are each split into two 30-character parts with Mid. A
                    ' 45-character name puts characters 1 to 30 in RagSoc and 31 to 45 in RagSoc2,
                    ' and anything past 60 is dropped. Nation, web and mobile are left empty.
                    DatiNew.RagSoc = Conv(Mid(RagSocDest, 1, 30), VariantType.String)
                    DatiNew.RagSoc2 = Conv(Mid(RagSocDest, 31, 30), VariantType.String)
                    DatiNew.Indi = Conv(Mid(IndiDest, 1, 30), VariantType.String)
                    DatiNew.Indi2 = Conv(Mid(IndiDest, 31, 30), VariantType.String)
                    DatiNew.Zip = Conv(ZipDest, VariantType.String)
                    DatiNew.Com = Conv(ComDest, VariantType.String)
                    DatiNew.Prov = Conv(ProvDest, VariantType.String)
                    DatiNew.Naz = ""
                    DatiNew.Telefono = Conv(Tel, VariantType.String)
                    DatiNew.Fax = Conv(Fax, VariantType.String)
                    DatiNew.EMail = Conv(EMail, VariantType.String)
                    DatiNew.Web = ""
                    DatiNew.Cell = ""

                    ' j is 1 only when the very first line of the file is a header. The
                    ' confirmation therefore appears at most once per import, is skipped if the
                    ' file starts with any other line, and is never shown in web builds.
                    If j = 1 Then
                        If IsWebProject() = False Then
                            Dim MSG As String = Traduci("Verificare che la prima registrazione sia stata riconosciuta correttamente") + vbNewLine
                            MSG += vbNewLine
                            MSG += "Numero : " & NumDoc_Numero & vbNewLine
                            MSG += "Data : " & NumDoc_Data & vbNewLine
                            MSG += "Codice : " + CliForFat + vbNewLine
                            MSG += "Destinazione Merce (Opzionale) : " + RagSocDest + vbNewLine
                            MSG += vbTab + IndiDest + vbNewLine
                            MSG += vbTab + ZipDest + " " + ComDest + " " + ProvDest + " " + vbNewLine
                            MSG += "Codice Pagamento : " + CodPag + vbNewLine
                            MSG += "Divisa : " + Conv(Valuta, VariantType.String) + vbNewLine
                            MSG += vbNewLine
                            MSG += Traduci("Si vuole procedere ?") + vbNewLine

                            ' No is the default button. Answering No returns 0 before the customer
                            ' lookup and before anything is saved.
                            If Wpf_MessageBox(MSG, Traduci("Conferma"), Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                                Exit Function
                            End If

                        End If
                    End If

                    ' The billing customer is resolved from the file's code, the destination data,
                    ' the tax code and the VAT number.
                    Dim CodiceCliente As String = Me.GetCodiceClienteOrInsertAnag(CliForFat, DatiNew, CodiFisc, ParIva, "", "")
                    ' With no destination code, the goods go to the billing customer.
                    If Conv(CliForDest, VariantType.String) = "" Then
                        CliForDest = CodiceCliente
                    End If
                    '******************************************************
                    '*** Gestione Testate
                    '******************************************************

                    Dim TestataNew As New FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)

                    ' Without a type in the first column, the header keeps whatever type the
                    ' constructor gave it.
                    If TipoDocumento <> "" Then TestataNew.TipoDocumento = TipoDocumento

                    TestataNew.Num_Es.Data = Conv(NumDoc_Data, VariantType.Date)
                    ' The year is taken from the document date, not read from the file.
                    TestataNew.Num_Es.Anno = TestataNew.Num_Es.Data.Year
                    TestataNew.Num_Es.Numero = NumDoc_Numero
                    TestataNew.Num_Es.Serie = Conv(NumDoc_Serie, VariantType.String)
                    TestataNew.Num_Es.Ext = Conv(NumDoc_Ext, VariantType.String)

                    ' Registration, competence and VAT settlement dates all equal the document
                    ' date, because the file has no separate columns for them.
                    TestataNew.DataReg = Conv(NumDoc_Data, VariantType.Date)
                    TestataNew.DataComp = Conv(NumDoc_Data, VariantType.Date)
                    TestataNew.DataLiqIVA = Conv(NumDoc_Data, VariantType.Date)

                    TestataNew.CliForFat = CodiceCliente
                    TestataNew.CliForDest = CliForDest
                    ' The Cambio calls run before the optional overrides below. Whatever they
                    ' place on the header is replaced by non-empty CSV values and kept where the
                    ' CSV column is empty.
                    TestataNew.CambioCliForFat(CodiceCliente, False)
                    TestataNew.CambioCliForDest(CliForDest)

                    ' The shipping name is replaced only when the file gives one; otherwise the
                    ' shipping data stays as it is.
                    If RagSocDest <> "" Then
                        TestataNew.DatiAnagSped.RagSoc = Conv(Mid(RagSocDest, 1, 30), VariantType.String)
                        TestataNew.DatiAnagSped.RagSoc2 = Conv(Mid(RagSocDest, 31, 30), VariantType.String)
                    End If

                    ' Postcode, town and province are copied only together with a non-empty street
                    ' address. A line with a town but no address keeps the existing shipping
                    ' address.
                    If IndiDest <> "" Then
                        TestataNew.DatiAnagSped.Indi = Conv(Mid(IndiDest, 1, 30), VariantType.String)
                        TestataNew.DatiAnagSped.Indi2 = Conv(Mid(IndiDest, 31, 30), VariantType.String)
                        TestataNew.DatiAnagSped.Zip = Conv(ZipDest, VariantType.String)
                        TestataNew.DatiAnagSped.Com = Conv(ComDest, VariantType.String)
                        TestataNew.DatiAnagSped.Prov = Conv(ProvDest, VariantType.String)
                    End If

                    ' This runs after the first-column type is set, so a credit-note flag always
                    ' wins.
                    If NotaCredito = True Then
                        TestataNew.TipoDocumento = Gea.GetGBL_TIPOFATTURA_NOTACREDITO
                    End If
                    ' Each of these optional fields overwrites the header only when non-empty, so
                    ' a blank column keeps the value already there.
                    If Conv(CodPag, VariantType.String) <> "" Then
                        TestataNew.Pagam = Conv(CodPag, VariantType.String)
                    End If
                    If Conv(Valuta, VariantType.String) <> "" Then
                        TestataNew.Valuta = Conv(Valuta, VariantType.String)
                    End If
                    If Conv(IbanBancaApp, VariantType.String) <> "" Then
                        TestataNew.BancaAppoggio.IBAN = Conv(IbanBancaApp, VariantType.String)
                    End If
                    If Conv(BancaAppoggio, VariantType.String) <> "" Then
                        TestataNew.BancaAppoggio.Banca = Conv(BancaAppoggio, VariantType.String)
                    End If

                    ' These four are assigned even when the column is empty or zero, so they
                    ' always replace any value already on the header.
                    TestataNew.VsRif = VsRif
                    TestataNew.ScontoAgg = ScontoAggiuntivo
                    TestataNew.Iva.PercIVA = PercIva
                    TestataNew.Iva.Esenz = EsenzIva

                    ' The delivery date is set only when it is later than the fixed cut-off in the
                    ' code. Any other date leaves the header's own value.
                    If DataCons > #1/1/2020# Then
                        TestataNew.DataCons = Conv(DataCons, VariantType.Date)
                    End If

                    If Conv(CliForAgent, VariantType.String) <> "" Then
                        TestataNew.Agente = Conv(CliForAgent, VariantType.String)
                    End If
                    If Conv(CliForSubAgent, VariantType.String) <> "" Then
                        TestataNew.SubAgente = Conv(CliForSubAgent, VariantType.String)
                    End If

                    If Conv(CodProgett, VariantType.String) <> "" Then
                        TestataNew.Progetto = Conv(CodProgett, VariantType.String)
                    End If

                    ' Charges and the note are assigned unconditionally, unlike the optional coded
                    ' fields above.
                    TestataNew.SpTrasp = SpTrasp
                    TestataNew.SpImb = SpImbalo
                    TestataNew.SpMontaggio = SpMontaggio
                    TestataNew.SpIncasso = SpIncasso
                    TestataNew.SpBolli = SpBolli

                    TestataNew.Note = Note

                    ' Only non-empty extra fields are written, by position KJ, so blank columns do
                    ' not clear existing values.
                    For KJ = 1 To 10
                        If Conv(CampoJolly(KJ), VariantType.String) <> "" Then
                            TestataNew.Jolly.SetJolly(KJ, Conv(CampoJolly(KJ), VariantType.String))
                        End If
                    Next

                    TestataNew.FPA_OrdAcq_Num = FPA_OrdAcq_Num
                    TestataNew.FPA_OrdAcq_Data = FPA_OrdAcq_Data
                    TestataNew.FPA_NumItem = FPA_NumItem
                    TestataNew.FPA_CodiceCommessaConvenzione = FPA_CodiceCommessaConvenzione
                    TestataNew.FPA_CodiceCUP = FPA_CodiceCUP
                    TestataNew.FPA_CodiceCIG = FPA_CodiceCIG

                    '******************************************************
                    '*** Gestione Righe
                    '******************************************************

                    TestataNew.FattureCliente_Righe.Clear()

                    ' The row loop consumes this header's D lines with the same index j. It stops
                    ' at the next T line or the end of the file, and it steps over any other line
                    ' kind without effect.
                    Do
                        j = j + 1
                        If j > NumRec Then Exit Do

                        Rec = ArrFile(j - 1)
                        TipoRiga = Conv(CampoMemoRigaColonna(Rec, 1, 1), VariantType.String)

                        If Mid(UCase(TipoRiga), 1, 1) = "T" Then
                            ' Stepping back one lets the outer loop's increment land on this T
                            ' line again, so the line starts the next invoice instead of being
                            ' lost. For example, with a header at 1, rows at 2 to 4 and a header
                            ' at 5, the row loop stops with j at 4 and the outer loop resumes at
                            ' 5.
                            j = j - 1
                            Exit Do
                        ElseIf Mid(UCase(TipoRiga), 1, 1) = "D" Then

                            'FORMATO
                            ' 11 - D (Riga Documento)
                            ' 12 - Codice Articolo *
                            ' 13 - Descrizione Articolo
                            ' 14 - Codice Variante 
                            ' 15 - Qta * 
                            ' 16 - Prezzo * 
                            ' 17 - Sconto 1 *
                            ' 18 - Sconto 2 *
                            ' 19 - Sconto 3 *
                            ' 20 - % Iva *
                            ' 21 - Codice Esenzione
                            ' 22 - Riferimento Bolla
                            ' 23 - Numero Bolla 
                            ' 24 - Tipo Bolla 
                            ' 25 - Tipo Bolla Estero Id
                            ' 26 - Lotto
                            ' 28 - Provvigione Agente
                            ' 29 - Provvigione Sub Agente                              
                            ' 30 - Note !
                            ' 31 - Jolly 1                      
                            ' 32 - Jolly 2                      
                            ' 33 - Jolly 3                      
                            ' 34 - Jolly 4                      
                            ' 35 - Jolly 5                      
                            ' 36 - Jolly 6                      
                            ' 37 - Jolly 7                      
                            ' 38 - Jolly 8
                            ' 39 - Jolly 9
                            ' 40 - Jolly10                      

                            Dim CodArt As String = Conv(CampoMemoRigaColonna(Rec, 1, 2), VariantType.String)
                            ' Row columns are: description 3, variant 4, quantity 5, price 6,
                            ' discounts 7 to 9, VAT percent 10, exemption 11, delivery-note data
                            ' 12 to 15, lot 16, commissions 18 and 19, note 20 and extra fields 21
                            ' to 30. Column 17 is not read.
                            Dim DescrArt As String = Conv(CampoMemoRigaColonna(Rec, 1, 3), VariantType.String)
                            Dim Variante As String = Conv(CampoMemoRigaColonna(Rec, 1, 4), VariantType.String)
                            Dim Qta As Single = Conv(CampoMemoRigaColonna(Rec, 1, 5), VariantType.Single)
                            Dim Prezzo As Double = Conv(CampoMemoRigaColonna(Rec, 1, 6), VariantType.Double)
                            Dim Sc1 As Single = Conv(CampoMemoRigaColonna(Rec, 1, 7), VariantType.Single)
                            Dim Sc2 As Single = Conv(CampoMemoRigaColonna(Rec, 1, 8), VariantType.Single)
                            Dim Sc3 As Single = Conv(CampoMemoRigaColonna(Rec, 1, 9), VariantType.Single)
                            Dim PerIva As Single = Conv(CampoMemoRigaColonna(Rec, 1, 10), VariantType.Single)
                            Dim EsenzIvaRiga As String = Conv(CampoMemoRigaColonna(Rec, 1, 11), VariantType.String)
                            ' An exemption code not found by Gea.GetEsenz is blanked rather than
                            ' rejected, so the row still imports without an exemption.
                            If Conv(EsenzIvaRiga, VariantType.String) <> "" Then
                                Dim TEsenzioni As Esenzione = Gea.GetEsenz(EsenzIvaRiga)
                                If TEsenzioni.Exist = False Then
                                    EsenzIvaRiga = ""
                                End If
                            End If
                            Dim RifBol_Data As Date = Conv(CampoMemoRigaColonna(Rec, 1, 12), VariantType.Date)
                            Dim RifBol_ID As Long = Conv(CampoMemoRigaColonna(Rec, 1, 13), VariantType.Long)
                            Dim RifBol_Tipo As String = Conv(CampoMemoRigaColonna(Rec, 1, 14), VariantType.String)
                            Dim RifBol_TipoBolExt As String = Conv(CampoMemoRigaColonna(Rec, 1, 15), VariantType.String)
                            Dim Lotto As String = Conv(CampoMemoRigaColonna(Rec, 1, 16), VariantType.String)
                            Dim ProvvAg As Single = Conv(CampoMemoRigaColonna(Rec, 1, 18), VariantType.Single)
                            Dim ProvvSub As Single = Conv(CampoMemoRigaColonna(Rec, 1, 19), VariantType.Single)
                            Dim NoteRow As String = Conv(CampoMemoRigaColonna(Rec, 1, 20), VariantType.String)

                            Dim CampoJollyRow(10) As String

                            For KJ = 1 To 10
                                CampoJollyRow(KJ) = Conv(CampoMemoRigaColonna(Rec, 1, 20 + KJ), VariantType.String)
                            Next

                            ' j is 2 here only when the file's first line is a header and its
                            ' second line is a row, so this check runs at most once per import.
                            If j = 2 Then
                                If IsWebProject() = False Then
                                    Dim MSG As String = Traduci("Verificare che la prima riga sia stata riconosciuta correttamente") + vbNewLine
                                    MSG += vbNewLine
                                    MSG += "Codice : " + CodArt + vbNewLine
                                    MSG += "Descrizione : " + DescrArt + vbNewLine
                                    MSG += "Variante : " + Variante + vbNewLine
                                    MSG += "Quantita : " & Qta & " " & vbNewLine
                                    MSG += "Prezzo : " & Prezzo & vbNewLine
                                    MSG += "% IVA (0=IVA Ordinaria) : " + Conv(PerIva, VariantType.String) + vbNewLine
                                    MSG += "Cod.Esenzione : " + Conv(EsenzIvaRiga, VariantType.String) + vbNewLine
                                    MSG += vbNewLine
                                    MSG += Traduci("Si vuole procedere ?") + vbNewLine

                                    If Wpf_MessageBox(MSG, Traduci("Conferma"), Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                                        ' Returns 0. The customer lookup for the first header has
                                        ' already run by now, but no article or invoice has been
                                        ' saved.
                                        Exit Function
                                    End If

                                End If
                            End If

                            Dim TestataRiga As New FattureCliente_Riga
                            TestataRiga.Prodotto.Art = CodArt                                ' B_AGG_DATI 5
                            TestataRiga.Prodotto.DescrArt = DescrArt                         ' B_AGG_DATI 6
                            ' The article is loaded by code. A missing article is created with
                            ' only the file's description and saved at once, whether or not the
                            ' invoice later saves.
                            Dim TMaga As New Maga(CodArt, False)
                            If TMaga.Exist = False Then
                                TMaga.Descri = DescrArt
                                TMaga.Salva(True, Nothing, Nothing, "", False)
                            End If

                            ' The quantity is stored both as a number and as its text form in
                            ' Qta_TC.
                            TestataRiga.Prodotto.Qta.Qta = Conv(Qta, VariantType.Single)
                            TestataRiga.Prodotto.Qta.Qta_TC = Conv(Qta, VariantType.String)
                            ' Unit of measure, sales counter-account and extra fields come from
                            ' the article record, which is why the article is loaded or created
                            ' first.
                            TestataRiga.Prodotto.Qta.UnMis = Conv(TMaga.UnMis1, VariantType.String)
                            TestataRiga.Prodotto.Pre.Prezzo = Conv(Prezzo, VariantType.Double)
                            TestataRiga.Prodotto.Pre.Sc1 = Conv(Sc1, VariantType.Single)
                            TestataRiga.Prodotto.Pre.Sc2 = Conv(Sc2, VariantType.Single)
                            TestataRiga.Prodotto.Pre.Sc3 = Conv(Sc3, VariantType.Single)
                            TestataRiga.Prodotto.Iva.PercIVA = PerIva
                            TestataRiga.Prodotto.Iva.Esenz = EsenzIvaRiga
                            TestataRiga.Prodotto.Contropartita = TMaga.ContrVen
                            TestataRiga.Prodotto.Jolly = TMaga.Jolly

                            TestataRiga.RifBol.Data = Conv(RifBol_Data, VariantType.Date)
                            TestataRiga.RifBol.Num = RifBol_ID
                            TestataRiga.RifBol.Tipo = Conv(RifBol_Tipo, VariantType.String)
                            TestataRiga.RifBol.TipoBolExt = Conv(RifBol_TipoBolExt, VariantType.String)

                            TestataRiga.Prodotto.Lotto = Lotto
                            TestataRiga.Prodotto.Pre.ProvvAg = ProvvAg
                            TestataRiga.Prodotto.Pre.ProvvSub = ProvvSub
                            TestataRiga.Prodotto.Note = NoteRow

                            ' CSV extra fields overwrite, position by position, the values taken
                            ' from the article. Blank columns keep the article's value.
                            For KJ = 1 To 10
                                If Conv(CampoJollyRow(KJ), VariantType.String) <> "" Then
                                    TestataRiga.Prodotto.Jolly.SetJolly(KJ, Conv(CampoJollyRow(KJ), VariantType.String))
                                End If
                            Next

                            ' CalcolaConai runs on the finished product data, after price,
                            ' quantity and article fields are all set.
                            CalcolaConai(TestataRiga.Prodotto)

                            ' The row is counted as soon as it is added, whether or not the
                            ' invoice save below succeeds.
                            TestataNew.FattureCliente_Righe.Add(TestataRiga)            ' B_AGG_DATI 7
                            n_Righe += 1
                        End If
                    Loop
                    ' The invoice is saved once, after all its rows are collected. Only a return
                    ' of 0 counts as imported, and a non-zero result is not reported here.
                    If TestataNew.Salva(True, Nothing, Nothing, 0, True) = 0 Then
                        n_Registrazioni += 1
                    End If
                    ' Saltate is the current position minus saved invoices and counted rows. For
                    ' example, with a header at 1, three rows and the next header at 5, and the
                    ' first invoice saved, j is 4 and 4 - 1 - 3 gives 0.
                    LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " : " & n_Registrazioni & " e " & n_Righe & " righe, Saltate : " & (j - n_Registrazioni - n_Righe) & " (Tot." & NumRec & ")")
                End If

            Catch ex As Exception
                ' Any exception while handling a header, its rows or its save lands here, with j
                ' at the line being processed. That invoice is not saved, the outer loop resumes
                ' at j + 1, and the header's remaining D lines are then passed over as non-header
                ' lines.
                Dim MyErr As New ClsB_Base.Errore
                MyErr.ManagedInternalError("", Me.GetType.ToString, ErrInt.DbInsertFailed, Traduci("Operazione fallita") + " Errore sulla riga " & j)
            End Try
        Loop While j <= NumRec

        ' The final text shows only the imported invoice count, replacing the per-header progress
        ' text.
        LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " : " & n_Registrazioni)
        Return n_Registrazioni

    End Function

#End Region


End Class
