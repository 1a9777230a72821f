' Exports customer invoice rows in a date and external-number range to a fixed-width text file, in
' one of several record layouts chosen by a layout code. The public export reads the invoice
' headers, loads each invoice, then walks its rows in DDT date and number order and appends one or
' more text lines per row to a shared list. Each layout's lines depend on state carried from row
' to row: the last DDT date and number, a line counter, and the DDT's customer and project codes.
' The list is written to the file both on success and after an error, so a failed run still leaves
' a partial file. A private helper builds one fixed-width customer master-data record.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.Errore
Imports ClsB_Base.DBFunct
Imports System.Data.SqlClient
Imports ClsB_Base.ExcelLib
Imports System.Runtime
Imports LormeTo
Imports ClsB_BaseUC
Imports GarroNor
Imports System.IO.Compression
Imports DorroVo
Imports ClsB_Base.Form


Partial Public Module AddIn_ImportaDati

    ''' <summary>
    ''' Builds one 260-character customer record: the numbered fields add up to 126
    ''' (5+32+30+5+25+2+16+11), and the constant tail adds 134 (1+6+32+1+8+64+11+11). Each value
    ''' goes through ConvSSFixedLength to fill its fixed width.
    ''' </summary>
    Private Function EsportaTeamSystemMULTI_DatiAnag(ByVal ClsAnag As Anag) As String
        Dim Riga As String = ""
        Dim DatiAnag As Global_DatiAnag


        Riga &= ConvSSFixedLength("00000", 5)

        ' The company name always comes from the main master data. Address, ZIP code, town and
        ' province switch to the secondary-location data when its address is not empty.
        DatiAnag = ClsAnag.DatiAnag
        If Conv(ClsAnag.DatiAnagSL.Indi, VariantType.String, "") <> "" Then
            '--- Per l'eventuale invio a Teamsystem usa la sede secondaria
            DatiAnag = ClsAnag.DatiAnagSL
        End If
        '--- Ragione Sociale
        Riga &= ConvSSFixedLength(Conv(ClsAnag.DatiAnag.RagSoc, VariantType.String, "") + " " + Conv(ClsAnag.DatiAnag.RagSoc2, VariantType.String, ""), 32)
        '--- Indirizzo
        Riga &= ConvSSFixedLength(Conv(DatiAnag.Indi, VariantType.String, "") + " " + Conv(DatiAnag.Indi2, VariantType.String, ""), 30)
        '--- Cap
        Riga &= ConvSSFixedLength(Conv(DatiAnag.Zip, VariantType.String, ""), 5)
        '--- Comune
        Riga &= ConvSSFixedLength(Conv(DatiAnag.Com, VariantType.String, ""), 25)
        '--- Prov
        Riga &= ConvSSFixedLength(Conv(DatiAnag.Prov, VariantType.String, ""), 2)
        '--- Cod.Fiscale
        Riga &= ConvSSFixedLength(Conv(ClsAnag.CodFiscale, VariantType.String, ""), 16)
        '--- P.Iva
        Riga &= ConvSSFixedLength(Conv(ClsAnag.PartitaIva, VariantType.String, ""), 11)
        Debug.Print(Riga.Length + 7)
        '--- GIA1
        Riga &= "N"
        '--- GIA2
        Riga &= ConvSSFixedLength("000000", 6)
        '--- GIA3
        Riga &= ConvSSFixedLength("", 32)
        '--- GIA4
        Riga &= ConvSSFixedLength("", 1)
        '--- GIA5
        Riga &= ConvSSFixedLength("00000000", 8)
        '--- GIA6
        Riga &= ConvSSFixedLength("", 64)
        '--- GIA7
        Riga &= ConvSSFixedLength("00000000000", 11)
        '--- GIA8
        Riga &= ConvSSFixedLength("00000000000", 11)


        Debug.Print(Riga.Length + 7)
        Return Riga
    End Function


    ''' <summary>
    ''' Returns True after writing the file and False when validation or the export fails. DaNum and
    ''' ANum default to a range of 0 to 99999999, which leaves only the date range as a real filter.
    ''' LabelEstr, when given, receives progress text.
    ''' </summary>
    Public Function EsportaFatture_FILCONAD(ByVal NomeFileExp As String, ByVal ID_DITTA As String, ByVal DaData As Date, ByVal AData As Date, ByVal TipoTracciato As String, Optional ByVal DaNum As Long = 0, Optional ByVal ANum As Long = 99999999, Optional ByVal LabelEstr As Object = Nothing) As Boolean
        Dim objDBR As DBReader = Nothing
        Dim Testo As String
        Dim ArrList As ArrayList
        Dim ClsDDTC As DDTClienti
        Dim ClsFattC As FatturaClienti

        ' The layout code is upper-cased once, so every later comparison against the layout codes
        ' ignores case.
        TipoTracciato = UCase(TipoTracciato)


        ' The company id must be 1 to 15 characters because it is written into a 15-character
        ' field of the header record. On failure the user gets a message and no query runs.
        If ID_DITTA.Length < 1 Or ID_DITTA.Length > 15 Then
            Dim Msg As String = ""
            Msg &= "L'identificativo della ditta è obbigatorio." & vbCrLf
            Msg &= "E' un codice di non più di 15 caratteri con cui il mittente è identificato dal destinatario." & vbCrLf
            Messaggio(Msg)
            Return False
        End If


        ' The list collects every output line across all invoices. The file is written from it
        ' only once, at the end or in the error handler.
        ArrList = New ArrayList
        ArrList.Clear()

        Try
            Dim SQL As String
            Dim Where As Boolean

            ' Selects invoices whose external number and external date both fall inside the
            ' requested ranges. Ordering by date, type and number keeps the file in document
            ' order.
            SQL = "SELECT TF_NUMERO, TF_NUMERO_ES FROM FA_TFAT WHERE 0 = 0 "

            Where = True
            SQL &= " AND (TF_NUMERO_ES BETWEEN " & CSQL(Conv(DaNum, VariantType.Long, ""), ConvSQL.Numero) & _
                    " AND " & CSQL(Conv(ANum, VariantType.Long, ""), ConvSQL.Numero) & ")"
            SQL &= " AND (TF_DATAFAT_ES BETWEEN " & CSQL(Conv(DaData, VariantType.Date, ""), ConvSQL.Data) & _
            " AND " & CSQL(Conv(AData, VariantType.Date, ""), ConvSQL.Data) & ")"
            SQL &= " ORDER BY TF_DATAFAT_ES, TF_TIPO_ES, TF_NUMERO_ES"

            objDBR = New DBReader(, , SQL)

            Do While objDBR.Read
                ' TF_NUMERO is the internal key used to load the full invoice and to select its
                ' rows.
                Dim ID As Long = Conv(objDBR.FieldValue("TF_NUMERO"), VariantType.Long, "")

                ClsFattC = New FatturaClienti(ID, True)
                ClsFattC.Valorizza()

                ' Shows which invoice is being exported and yields to the UI between invoices.
                LabelEstr_SetText(LabelEstr, "Esportazione Fattura : n. " & Conv(ClsFattC.Num_Es.Numero, VariantType.String, "") _
                                                          & " - " & Conv(ClsFattC.Num_Es.Data, VariantType.String, ""), True)
                ClsB_Base.Form.DoEvents()

                Dim ImponibileTot As Double = 0
                Dim NumeroRighe As Integer = 0


                ' Any error while exporting one invoice ends the export as a failure below; the
                ' lines already added, for that invoice too, are still written there.
                Try

                    Dim ContatoreLinee As Integer = 0
                    ' These values describe the last DDT that produced output. The initial date
                    ' works as a sentinel, so the first row of each invoice normally counts as a
                    ' new DDT.
                    Dim DataBolla As Date = #1/1/2000#
                    Dim NumBolla As Long = 0
                    Dim CodArtBolla As String = ""
                    Dim CodArt As String = ""
                    Dim CodContesa As String = ""


                    Dim Tabelle As String = "FA_DFAT"
                    ' The rows are joined to their invoice header so that both sets of columns are
                    ' readable from one reader.
                    Tabelle = DBCreaJoin(Tabelle, "FA_TFAT", "FA_DFAT.DF_NUMERO = FA_TFAT.TF_NUMERO")

                    '--- Ordine Cronologico delle righe
                    Dim SqlStr As String = "SELECT * FROM " & Tabelle & _
                    " WHERE DF_NUMERO = " & CSQL(ID, ConvSQL.Numero) & _
                    " ORDER BY DF_NUMERO, DF_DATABOL, DF_NUMBOL"

                    Dim objDBR1 As New DBReader
                    Dim NumEsFatt As GEA_Numero_Esterno

                    Dim DataRifBolla As Date
                    Dim Prezzi As GEA_Prezzi

                    Dim RiSco As Double
                    Dim RiAdd As Double
                    Dim Applica As Boolean

                    objDBR1.Open(, , SqlStr)
                    Do While objDBR1.Read
                        ClsB_Base.Form.DoEvents()

                        ' Builds the DDT's external number from the row; its year is taken from
                        ' the DDT date. It is used both to look up the DDT and to detect a change
                        ' of DDT.
                        NumEsFatt = New GEA_Numero_Esterno
                        NumEsFatt.Serie = Conv(objDBR1.FieldValue("DF_TIPOBOL"), VariantType.String, "")
                        NumEsFatt.Numero = Conv(objDBR1.FieldValue("DF_NUMBOL"), VariantType.Long, "")
                        NumEsFatt.Ext = Conv(objDBR1.FieldValue("DF_TIPOBOLEXT"), VariantType.String, "")
                        NumEsFatt.Anno = Year(Conv(objDBR1.FieldValue("DF_DATABOL"), VariantType.Date, ""))


                        ' The DDT date is reduced to a bare day so that two rows of the same DDT
                        ' compare equal even if their stored times differ.
                        DataRifBolla = Conv(objDBR1.FieldValue("DF_DATABOL"), VariantType.Date, "")

                        '--- Finisce nella Data senza considerare Ore,min e sec
                        DataRifBolla = DataRifBolla.Date

                        Prezzi = New GEA_Prezzi
                        Prezzi.Prezzo = Conv(objDBR1.FieldValue("DF_PREZZO"), VariantType.Double, "")
                        Prezzi.Sc1 = Conv(objDBR1.FieldValue("DF_SC1"), VariantType.Single, "")
                        Prezzi.Sc2 = Conv(objDBR1.FieldValue("DF_SC2"), VariantType.Single, "")
                        Prezzi.Sc3 = Conv(objDBR1.FieldValue("DF_SC3"), VariantType.Single, "")


                        Dim Qta As Double = Conv(objDBR1.FieldValue("DF_QTA"), VariantType.Double, "")
                        ' The unit amount starts from CalcolaImporto over price and three
                        ' discounts. In the header/detail layout it is recomputed with a different
                        ' last argument.
                        Dim Importo As Double = CalcolaImporto(Prezzi, 1, 0)


                        Dim Omaggio As Boolean = Conv(objDBR1.FieldValue("DF_OMAGGIO"), VariantType.Boolean, "")

                        Dim ArtOL As String = Conv(objDBR1.FieldValue("DF_ART"), VariantType.String, "")
                        Dim DescArtOL As String = Conv(objDBR1.FieldValue("DF_DESCRART"), VariantType.String, "")

                        Dim PercIVA As Single = Conv(objDBR1.FieldValue("DF_PERCIVA"), VariantType.Single, "")
                        Dim Esenzione As String = Conv(objDBR1.FieldValue("DF_ESENZ"), VariantType.String, "")



                        ' The VAT rate starts from the global ordinary rate. It is replaced by the
                        ' invoice's rate if that is non-zero, then lowered to the row rate if that
                        ' is positive and smaller, and zeroed by any invoice or row exemption.
                        ' Example: global 22, invoice 0, row 10, no exemption gives 10; the same
                        ' row with an exemption code gives 0.
                        Dim IvaOL As Single = Conv(GetGBL_IVAORD(), VariantType.Single, "")
                        If ClsFattC.Iva.PercIVA <> 0 Then IvaOL = ClsFattC.Iva.PercIVA
                        If PercIVA > 0 And PercIVA < IvaOL Then IvaOL = PercIVA
                        If ClsFattC.Iva.Esenz <> "" Then IvaOL = 0
                        If Esenzione <> "" Then IvaOL = 0

                        Dim Riga As String

                        If TipoTracciato = "FILCONAD" Or TipoTracciato = "REALCO" Then
                            ' The DDT is looked up only when the date or number differs from the
                            ' last exported DDT. If no DDT is found, the destination and project
                            ' codes from the previous DDT stay in use.
                            If DataBolla <> DataRifBolla Or NumBolla <> NumEsFatt.Numero Then
                                '--- Recupera il Codice DDT cliente
                                ClsDDTC = New DDTClienti(0, False)
                                Dim IDDocT As Long = ClsDDTC.GetPK(NumEsFatt)

                                If IDDocT > 0 Then
                                    ClsDDTC = New DDTClienti(IDDocT, False)
                                    CodArtBolla = ClsDDTC.CliForDest
                                    CodContesa = ClsDDTC.Progetto
                                End If
                            End If


                            ' In the single-line layout, the DDT destination customer's VAT number
                            ' becomes the code written in the 11-character field.
                            If TipoTracciato = "REALCO" Then
                                Dim ClsAnagB As Anag = New Anag(CodArtBolla, False)
                                CodArt = ClsAnagB.PartitaIva
                            End If

                            If TipoTracciato = "FILCONAD" Then
                                Importo = CalcolaImporto(Prezzi, 1, 0.001)
                            End If
                        End If

                        Riga = ""

                        ' Rows whose unit amount is not positive produce no lines, add nothing to
                        ' the totals, and do not update the last-DDT state.
                        If Importo > 0 Then
                            If TipoTracciato = "FILCONAD" Then
                                ' A header record is written only at the first row of each new
                                ' DDT. Its progressive number is shared by all the detail records
                                ' that follow it.
                                If DataBolla <> DataRifBolla Or NumBolla <> NumEsFatt.Numero Then

                                    ContatoreLinee += 1
                                    Riga = "01"                                                                         '1 - Operazione
                                    Riga &= ConvNSConZero(ContatoreLinee, 5)                                            '2 - Numero Progressivo
                                    Riga &= ConvNSConZero(ClsFattC.Num_Es.Numero, 6)                                    '3 - Numero fattura/Nota Credito
                                    Riga &= ConvD_AAMMGG(ClsFattC.Num_Es.Data)                                          '4 - Data Documento
                                    Riga &= ConvNSConZero(NumEsFatt.Numero, 6)                                          '5 - Numero Bolla
                                    Riga &= ConvD_AAMMGG(DataRifBolla)                                                  '6 - Data Ddt
                                    Riga &= ConvSSFixedLength(ID_DITTA, 15)                                             '7 - Codice Fornitore
                                    Riga &= ConvSSFixedLength("", 1)                                                    '8 - 5 a disposizione dell’utenza
                                    ' When the company name contains the given text, fields 9 and
                                    ' 10 hold the invoicing customer and then the project code
                                    ' twice; the project falls back to the invoice's own project
                                    ' if the DDT had none. Otherwise they hold the invoicing
                                    ' customer twice, then the DDT destination customer.
                                    If InStr(UCase(COMPANY_NAME), "FATTORIA MONTEVERDE") > 0 Then
                                        Riga &= ConvSSFixedLength(ClsFattC.CliForFat, 15)                 '9 - 5 a disposizione dell’utenza
                                        If CodContesa = "" Then CodContesa = ClsFattC.Progetto
                                        Riga &= ConvSSFixedLength(CodContesa, 15)                     '9 - 5 a disposizione dell’utenza
                                        Riga &= ConvSSFixedLength(CodContesa, 15)                         '10 - 5 a disposizione dell’utenza
                                    Else
                                        Riga &= ConvSSFixedLength(ClsFattC.CliForFat, 15)                 '9 - 5 a disposizione dell’utenza
                                        Riga &= ConvSSFixedLength(ClsFattC.CliForFat, 15)                         '10 - 5 a disposizione dell’utenza
                                        Riga &= ConvSSFixedLength(CodArtBolla, 15)                         '10 - 5 a disposizione dell’utenza
                                    End If

                                    Riga &= ConvSSFixedLength("", 1)                                   '10 - 5 a disposizione dell’utenza

                                    ' The document type picks N for credit notes and F for
                                    ' invoices.
                                    If IsNotaDiCredito(ClsFattC.TipoDocumento) Then
                                        Riga &= ConvSSFixedLength("N", 1)                          '11 - N = Nota credito,  F= Fattura
                                    Else
                                        Riga &= ConvSSFixedLength("F", 1)                          '11 - N = Nota credito,  F= Fattura
                                    End If

                                    Riga &= ConvSSFixedLength("EUR", 3)                                      '12 - EU / EUR    ( Euro)
                                    Riga &= ConvSSFixedLength("", 31)                                  '13 - Libero

                                    ArrList.Add(Riga)
                                End If

                                '----------------------------
                                '--- REGISTRAZIONE DI DETTAGLIO
                                '----------------------------

                                Riga = "02"                                                     '1 - Operazione
                                ' The detail record repeats the counter of its DDT header, which
                                ' is not incremented here.
                                Riga &= ConvNSConZero(ContatoreLinee, 5)                    '2 - Numero Progressivo
                                Riga &= ConvSSFixedLength(ArtOL, 15)                        '3 - Codice EAN
                                Riga &= ConvSSFixedLength(DescArtOL, 30)                    '4 - Descrizione articolo libera
                                Riga &= ConvSSFixedLength(Conv(objDBR1.FieldValue("DF_UNMIS"), VariantType.String, ""), 2)    '5 - Unita di misura
                                ' Quantity and amounts are written as implied-decimal integers.
                                ' For example, Qta 2.5 becomes 250 in 7 positions, and a unit
                                ' amount of 1.234 with Qta 2 gives 1234 as unit price and 2468 as
                                ' total.
                                Riga &= ConvNSConZero(Arrotonda(Qta * 100, 1), 7)           '6 - Quantità
                                Riga &= ConvNSConZero(Arrotonda(Importo, 0.001) * 1000, 9)  '7 - Prezzo unitario Nelle operazioni di vendita il prezzo comprende l’imballo a perdere e le spese accessorie.
                                Riga &= ConvNSConZero(Arrotonda(Importo * Qta, 0.001) * 1000, 9)                                 '8 - Importo senza sconto al lordo di “* IVA”
                                Riga &= ConvNSConZero(0, 4)                                 '9 - Sconto (3 Decimali) es. 12,250%

                                ' The flag is blank for a positive VAT rate and 1 for zero. The
                                ' rate itself follows in two positions.
                                If IvaOL > 0 Then Riga &= ConvSSFixedLength("", 1) Else Riga &= ConvSSFixedLength("1", 1)   '10 - C: assoggettamento ad iva ordinaria.    1:Fuori campo

                                Riga &= ConvNSConZero(IvaOL, 2)                            '10 - C: assoggettamento ad IVA ordinaria.    1:Fuori campo
                                Riga &= ConvSSFixedLength("", 1)                            '11 - Campo libero

                                ' Gift rows carry 7 or 6, depending on the same company-name test;
                                ' other rows carry 1.
                                If Omaggio Then
                                    If InStr(UCase(COMPANY_NAME), "FATTORIA MONTEVERDE") > 0 Then
                                        Riga &= ConvSSFixedLength("7", 1)                  '12 - Omaggi B2B
                                    Else
                                        Riga &= ConvSSFixedLength("6", 1)                  '12 - Omaggi B2B
                                    End If
                                Else
                                    Riga &= ConvSSFixedLength("1", 1)                  '12 - Omaggi B2B
                                End If

                                Riga &= ConvSSFixedLength("", 40)                           '13 - Campo libero

                                ArrList.Add(Riga)

                            ElseIf TipoTracciato = "REALCO" Then
                                ' The article code is prefixed with W and fitted into 6 positions,
                                ' so long codes lose their trailing characters.
                                Riga = ConvSSFixedLength("W" & ArtOL, 6)                                                  'Codice articolo padre = Q,R,W    ,P,I
                                Riga &= ConvNSConZero(Arrotonda(Qta * 100, 1), 11)                  'Quantità
                                ' The destination customer code is written without its first
                                ' character.
                                Riga &= ConvSSFixedLength(Mid(CodArtBolla, 2), 4)
                                Riga &= ConvNSConZero(NumEsFatt.Numero, 9)
                                Riga &= ConvSSFixedLength(ConvD_GGMMAA(DataRifBolla), 6)
                                Riga &= "RD"
                                Riga &= ConvNSConZero(0, 8)
                                ' Int truncates rather than rounds, so an amount of 12.349 is
                                ' written as 1234.
                                Riga &= ConvNSConZero(Int(Importo * 100), 7)                 ' Imponibile Senza decimali
                                Riga &= ConvSSFixedLength(DescArtOL, 40)

                                ' Gift rows write 52 in the VAT field instead of the computed
                                ' rate.
                                If Omaggio Then IvaOL = 52.0
                                Riga &= ConvNSConZero(IvaOL, 2)
                                Riga &= ConvSSFixedLength(CodArt, 11)

                                ' The barcode is read from the article master for the row's
                                ' article code.
                                Dim AR As MagaRead = New MagaRead(ArtOL)
                                Riga &= ConvSSFixedLength(AR.CodBar, 13)
                                Riga &= ConvNSConZero(0, 7)
                                ' A minus sign marks invoices whose reason code equals the
                                ' configured customer-return reason.
                                If ClsFattC.Causale = GetGBL_CAUSALI_RESOCLIENTE() Then Riga &= "-" Else Riga &= " "
                                Riga &= "1"

                                ArrList.Add(Riga)

                            Else
                                '--- Realizza il Tracciato semplice dell'esportazione Righe Fatture
                                Riga = ""

                                ' Any other layout code gets the simple row layout, using the
                                ' configured decimal counts for quantity and price and two
                                ' decimals for each discount.
                                Riga &= ConvSSFixedLength(ClsFattC.CliForFat, 5)                                          '1 - Cliente fatturazione
                                Riga &= ConvSSFixedLength(ClsFattC.CliForDest, 5)                                            '2 - Cliente Ordine
                                Riga &= ConvSSFixedLength(ClsFattC.Num_Es.Serie, 1)                                'SerieDoc
                                Riga &= ConvNSConZero(ClsFattC.Num_Es.Numero, 9)                                   'NumDoc
                                Riga &= ConvD_AAAAMMGG(ClsFattC.Num_Es.Data)                                           'DataDoc
                                Riga &= ConvSSFixedLength(ArtOL, 18)                             'Cod Articolo
                                Riga &= ConvSSFixedLength(DescArtOL, 40)                         'Des Articolo
                                Riga &= ConvNSFormat(Qta, GetGBL_DECIMALI_QTA(), 11)                      'Qta
                                Riga &= ConvNSFormat(Prezzi.Prezzo, GetGBL_DECIMALI_PREZZI(), 15)        'Prezzo
                                Riga &= ConvNSFormat(Prezzi.Sc1, 2, 5)                                  'RiSc1
                                Riga &= ConvNSFormat(Prezzi.Sc2, 2, 5)                                  'RiSc2
                                Riga &= ConvNSFormat(Prezzi.Sc3, 2, 5)                                  'RiSc3


                                ArrList.Add(Riga)
                            End If

                            ' Gift rows are left out of the taxable total.
                            If Not Omaggio Then
                                ImponibileTot += (Importo * Qta)
                            End If

                            NumeroRighe += 1

                            ' The last-DDT state changes only after an exported row, so the next
                            ' row of the same DDT skips the DDT lookup and the header.
                            DataBolla = DataRifBolla
                            NumBolla = NumEsFatt.Numero
                        End If


                    Loop

                    ' The row reader is closed after each invoice, before the next invoice is
                    ' loaded.
                    objDBR1.Close()
                    objDBR1 = Nothing

                Catch ex As Exception
                    Throw
                End Try

            Loop


            objDBR.Close()
            objDBR = Nothing

            ' All collected lines are written in one call after every invoice is processed.
            IOWriteTextFile(NomeFileExp, ArrList)

            Messaggio("Operazione eseguita correttamente")
            Return True

        Catch ex As Exception
            ' On any failure the header reader is closed and the error is reported. The lines
            ' gathered so far, including those from the invoice that failed, are still written to
            ' the file.
            If objDBR IsNot Nothing Then objDBR.Close()
            Dim ClsErrore As New Errore
            ClsErrore.UnExpectedError(ErrInt.NoCast, Traduci("Operazione fallita"), ex, True)

            IOWriteTextFile(NomeFileExp, ArrList)

            Return False
        End Try


    End Function


End Module
