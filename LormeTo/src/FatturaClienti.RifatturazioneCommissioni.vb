Imports ClsB_Base

Partial Public Class FatturaClienti
    Inherits Documenti


    ''' <summary>
    ''' Selects each invoice header with its client name, gross total and payment-schedule figures
    ''' (paid, still due, next due date) and returns it as text through ConvDataSetToString.
    ''' cWhereOut is appended right after the FROM clause, so it must be empty or begin with WHERE,
    ''' ORDER BY or another clause that may follow FROM.
    ''' </summary>
    Public Function WWW_Fatture(ByVal cWhereOut As String, ByVal AncheScadenze As Boolean) As String
        WWW_Fatture = ""
        Try

            Dim cSQL As String
            cSQL = ""

            cSQL = "SELECT " & Me.Table & ".TF_NUMERO, TF_DATAFAT_ES, TF_TIPO_ES, TF_NUMERO_ES, TF_CLIFAT, AN_ANAG.AN_RAGSOC, TF_VALUTA, TF_IMPONVAL, TF_IMPOSVAL, (TF_IMPONVAL + TF_IMPOSVAL) AS SALDOTOTFAT, TF_STAMPATA, "
            cSQL &= "FA_TOTSCAD.TF_SCAD_PAGATE AS SCAD_PAGATO, "
            Dim cWhere As String
            ' Still-due amount is schedule total minus paid. Only Access-like and SQL Server-like
            ' databases round it to 2 decimals; other databases return the raw difference.
            cWhere = "(TF_SCAD_TOTIMPORTO - TF_SCAD_TOTIMPPAGATO) AS SCAD_DAPAGARE, "
            If DBFunct.GetTipo_IsAccessLike Or DBFunct.GetTipo_IsSQLServerLike Then
                cWhere = "(Round(TF_SCAD_TOTIMPORTO - TF_SCAD_TOTIMPPAGATO, 2)) AS SCAD_DAPAGARE, "
            End If
            cSQL &= cWhere
            cSQL &= "FA_TOTSCAD.TF_SCAD_DATAPROXSCAD AS SCAD_PROSSIMASCAD,  "
            cSQL &= "TF_NOTE "
            Dim nPrevValue As Boolean
            ' The flag is saved and forced to False only while the two joins below are built, then
            ' restored once the FROM text is complete, so the caller's setting is unchanged
            ' afterwards.
            nPrevValue = Me.IgnoreLinkTableMaster
            Me.IgnoreLinkTableMaster = False
            Dim cFrom As String
            cFrom = Me.Table

            cFrom = MyBase.ComponiFromJoin_TestLinkTable_Master(cFrom, "AN_ANAG", Me.Table & ".TF_CLIFAT = AN_ANAG.AN_COD")
            cFrom = MyBase.ComponiFromJoin_TestLinkTable_Master(cFrom, "FA_TOTSCAD", Me.Table & ".TF_NUMERO = FA_TOTSCAD.TF_NUMERO")

            cFrom = "FROM " & cFrom
            cSQL &= cFrom

            Me.IgnoreLinkTableMaster = nPrevValue
            Dim mydbMaster As DBMaster
            ' The query runs once here. Everything below reads the DataSet it filled, and the
            ' Finally block closes it whether or not the conversion succeeds.
            mydbMaster = New DBMaster(Nothing, Nothing, cSQL & cWhereOut, False, Nothing, True)
            Try

                MyBase.LoadListFields(False)
                Dim vHeader As Collection
                vHeader = MyBase.LoadGrid_DataSetString_GetHeader(mydbMaster.DS)

                ' A VB Collection refuses a second item with an existing key, so TF_CLIFAT must be
                ' removed before it is re-added with the "Codice" caption.
                vHeader.Remove("TF_CLIFAT")

                vHeader.Add("Codice", "TF_CLIFAT", Nothing, Nothing)
                vHeader.Add("Cliente", "AN_RAGSOC", Nothing, Nothing)
                vHeader.Add("Totale", "SALDOTOTFAT", Nothing, Nothing)
                vHeader.Add("Pagato", "SCAD_PAGATO", Nothing, Nothing)
                vHeader.Add("Da Pagare", "SCAD_DAPAGARE", Nothing, Nothing)
                vHeader.Add("Prossima Rata", "SCAD_PROSSIMASCAD", Nothing, Nothing)
                WWW_Fatture = ConvDataSetToString(mydbMaster.DS, vHeader, "")
            Finally
                mydbMaster.Close()
                mydbMaster = Nothing
            End Try
        Catch ex As Exception
            ' Throw on its own rethrows the same exception with its stack intact. Callers see
            ' every failure.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Bills commissions to each article's producer. It reads the lines of the invoices listed in
    ''' ELENCOSQL and takes PercRifatturazione from each article's blob. It adds one new invoice per
    ''' producer, or per producer and client when wPerCommessa is set. wDettagliata chooses one row
    ''' per source line or a single summed row per invoice.
    ''' </summary>
    Public Sub CreaFattura_RifatturazioneCommissioni(ByVal ELENCOSQL As String, ByVal wDescrizioneCommissione As String, ByVal wPerCommessa As Boolean, ByVal wDettagliata As Boolean)
        Dim ObjFAT As FatturaClienti
        ObjFAT = Nothing

        Dim wForn As String
        wForn = ""

        Dim wIMPOSCOMM_TOTALE As Double
        wIMPOSCOMM_TOTALE = 0

        Dim cQuery As String
        cQuery = "FA_DFAT"
        cQuery = DBFunct.DBCreaJoin(cQuery, "FA_TFAT", "FA_DFAT.DF_NUMERO = FA_TFAT.TF_NUMERO")
        cQuery = DBFunct.DBCreaJoin(cQuery, "MA_ANAG", "FA_DFAT.DF_ART = MA_ANAG.MA_COD")

        cQuery = "SELECT FA_TFAT.TF_NUMERO_ES, FA_TFAT.TF_DATAFAT_ES, FA_TFAT.TF_CLIFAT, FA_TFAT.TF_RAGSOC, FA_TFAT.TF_PROGETTO, FA_DFAT.*, MA_ANAG.MA_BLOB, MA_ANAG.MA_FORN FROM " & cQuery

        ' ELENCOSQL is inserted verbatim inside IN (...), so it must be a comma-separated list of
        ' invoice numbers or a subquery returning them.
        cQuery &= " WHERE DF_NUMERO IN (" & ELENCOSQL & ") "

        cQuery &= " AND MA_ANAG.MA_FORN > " & DBFunct.CSQL("", ConvSQL.Text, False)
        ' Rows sharing a grouping key must be consecutive. The loop opens a new invoice on every
        ' key change, so without this order one producer could get several invoices.
        cQuery &= " ORDER BY MA_ANAG.MA_FORN, FA_TFAT.TF_CLIFAT, FA_DFAT.DF_NUMERO "
        'in testa al file comm è trattenuta, poi si deve trovare il produttore, e poi il cliente/commessa, e poi l'id

        Dim myrs As DBReader
        myrs = New DBReader(Nothing, Nothing, "", False, Nothing, True)
        myrs.Open("", Nothing, cQuery, False, Nothing)


        While myrs.Read = True
            Try
                Dim lNumFatt As Long
                lNumFatt = Conv(myrs.FieldValue("TF_NUMERO_ES"), VariantType.Long, "")
                Dim nDataFatt As Date
                nDataFatt = Conv(myrs.FieldValue("TF_DATAFAT_ES"), VariantType.Date, "")
                Dim wCliente As String
                wCliente = Conv(myrs.FieldValue("TF_CLIFAT"), VariantType.String, "")
                Dim wRagSoc As String
                wRagSoc = Conv(myrs.FieldValue("TF_RAGSOC"), VariantType.String, "")

                Dim wProgetto As String
                wProgetto = Conv(myrs.FieldValue("TF_PROGETTO"), VariantType.String, "")

                Dim wArticolo As String
                wArticolo = Conv(myrs.FieldValue("DF_ART"), VariantType.String, "")
                Dim wDescArt As String
                wDescArt = Conv(myrs.FieldValue("DF_DESCRART"), VariantType.String, "")
                Dim wProduttore As String
                wProduttore = Conv(myrs.FieldValue("MA_FORN"), VariantType.String, "")
                Dim cBlob As String
                cBlob = Conv(myrs.FieldValue("MA_BLOB"), VariantType.String, "")

                Dim wPercRifatt As Single
                ' A line whose percentage does not come out above zero is skipped entirely at the
                ' test below. It opens no invoice and adds nothing to the total.
                wPercRifatt = Conv(GetFromBlob(cBlob, "PercRifatturazione"), VariantType.Single, "")

                Dim wFiltroComparazionePerCreareUnanuovaFatturaFornitore As String
                ' The key is upper-cased, so producer codes differing only in case share one
                ' invoice. In per-client mode it becomes, for example, "P1;C01".
                wFiltroComparazionePerCreareUnanuovaFatturaFornitore = UCase(wProduttore)

                If wPerCommessa = True Then
                    wFiltroComparazionePerCreareUnanuovaFatturaFornitore = UCase(wProduttore & ";" & wCliente)
                End If


                If wPercRifatt > 0 Then
                    If wFiltroComparazionePerCreareUnanuovaFatturaFornitore <> wForn Then
                        ' wForn is empty only before the first qualifying row, when there is no
                        ' open invoice to close yet.
                        If wForn <> "" Then
                            If Not ObjFAT Is Nothing Then
                                ' In summary mode the accumulated total becomes a single row,
                                ' described by the invoice's note, just before the invoice is
                                ' saved.
                                If wDettagliata = False Then
                                    Dim nRigaFat As Documenti_Riga
                                    nRigaFat = Nothing
                                    nRigaFat.SetDefault()

                                    nRigaFat.DescrArt = Conv(ObjFAT.NoteDoc, VariantType.String, "")
                                    nRigaFat.Qta.Qta = 1
                                    ' Summary mode rounds only the total, while detailed mode
                                    ' rounds each row. If rounding is to cents, three commissions
                                    ' of 0.333 give 1.00 here but 0.99 as three detailed rows.
                                    nRigaFat.Pre.Prezzo = Arrotonda(wIMPOSCOMM_TOTALE, GBL_ARROTONDAMENTO_EURO, False)
                                    ObjFAT.AggiungiRigaDaProdotto(nRigaFat)
                                End If
                                ObjFAT.Salva(True, Nothing, Nothing, 0, True, 0, True)
                            End If
                        End If
                        ' The new invoice is dated today for document, registration, competence
                        ' and VAT-settlement dates, whatever the dates of the source invoices.
                        ObjFAT = New FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
                        ObjFAT.TipoDocumento = GEA.GetGBL_TIPOFATTURA_FATTURA()
                        ObjFAT.Num_Es.Data = Now.Date
                        ObjFAT.DataReg = Conv(Now.Date, VariantType.Date, "")
                        ObjFAT.DataComp = Conv(Now.Date, VariantType.Date, "")
                        ObjFAT.DataLiqIVA = Conv(Now.Date, VariantType.Date, "")

                        'ANAGRAFICA FORNITORE

                        ObjFAT.CliForFat = wProduttore
                        ' The producer becomes both billing and destination party. Its shipping
                        ' data and payment terms are read from its master record below.
                        ObjFAT.CambioCliForFat(wProduttore, False)

                        Dim objANAG As LormeTo.Anag
                        objANAG = GEA.GetAnag(wProduttore)


                        ObjFAT.DatiAnagSped = objANAG.DatiAnag
                        ObjFAT.CliForDest = wProduttore
                        ObjFAT.CambioCliForDest(wProduttore)

                        ObjFAT.Pagam = objANAG.Pagam

                        ObjFAT.Progetto = wProgetto
                        ObjFAT.NoteDoc = wDescrizioneCommissione
                        If wPerCommessa = True Then
                            ' In per-client mode the note also carries the client's name. The same
                            ' note later describes the summary row.
                            ObjFAT.NoteDoc = Conv(ObjFAT.NoteDoc, VariantType.String, "") + " " + wRagSoc

                        End If

                        ' The key is stored and the total reset only after the new invoice is set
                        ' up, so the next rows accumulate into this invoice.
                        wForn = wFiltroComparazionePerCreareUnanuovaFatturaFornitore

                        wIMPOSCOMM_TOTALE = 0

                    End If


                    Dim nPrezzo As GEA_Prezzi
                    nPrezzo = Nothing
                    nPrezzo.SetDefault()

                    nPrezzo.Prezzo = Conv(myrs.FieldValue("DF_PREZZO"), VariantType.Double, "")
                    nPrezzo.Sc1 = Conv(myrs.FieldValue("DF_SC1"), VariantType.Single, "")
                    nPrezzo.Sc2 = Conv(myrs.FieldValue("DF_SC2"), VariantType.Single, "")
                    nPrezzo.Sc3 = Conv(myrs.FieldValue("DF_SC3"), VariantType.Single, "")

                    Dim wQta As Single
                    wQta = Conv(myrs.FieldValue("DF_QTA"), VariantType.Single, "")

                    Dim wIMPONIBILE As Double
                    wIMPONIBILE = CalcolaImporto(nPrezzo, wQta, 0)

                    Dim wImponileIMPOSC As Double
                    ' The commission is the line amount times the percentage over 100. For
                    ' example, a line amount of 90 at 5% gives 4.5.
                    wImponileIMPOSC = (wIMPONIBILE * Conv(wPercRifatt, VariantType.Single, "")) / 100

                    If wDettagliata Then
                        Dim nRigaFat As Documenti_Riga
                        nRigaFat = Nothing
                        nRigaFat.SetDefault()
                        nRigaFat.DescrArt = wDescrizioneCommissione & " " & wDescArt
                        ' Each detailed row points back to the source invoice number, date and
                        ' client.
                        nRigaFat.Note = "Rif.Ns.Fatt.n." & Conv(lNumFatt, VariantType.String, "") & " del " & Conv(nDataFatt, VariantType.String, "") & ", " & Conv(wRagSoc, VariantType.String, "")
                        nRigaFat.Qta.Qta = 1
                        nRigaFat.Pre.Prezzo = Arrotonda(wImponileIMPOSC, GBL_ARROTONDAMENTO_EURO, False)

                        ObjFAT.AggiungiRigaDaProdotto(nRigaFat)

                    Else
                        wIMPOSCOMM_TOTALE += wImponileIMPOSC
                    End If

                End If
            Catch ex As Exception
                ' A failing row is reported and the loop goes on with the next row. Anything that
                ' row had not yet added is lost, and the open invoice stays open.
                Dim xEr As String
                xEr = ""
                xEr = ex.Message
                Messaggio("Errore nella rifatturazione commissioni: " & xEr, "", True, False, False)
            End Try

        End While

        myrs.Close()
        myrs = Nothing

        ' The last group is never followed by a key change, so it is closed and saved here, with
        ' the same summary-row step as in the loop.
        If wForn <> "" Then
            If Not ObjFAT Is Nothing Then
                If wDettagliata = False Then
                    Dim nRigaFat As Documenti_Riga
                    nRigaFat = Nothing
                    nRigaFat.SetDefault()
                    nRigaFat.DescrArt = Conv(ObjFAT.NoteDoc, VariantType.String, "")
                    nRigaFat.Qta.Qta = 1
                    nRigaFat.Pre.Prezzo = Arrotonda(wIMPOSCOMM_TOTALE, GBL_ARROTONDAMENTO_EURO, False)
                    ObjFAT.AggiungiRigaDaProdotto(nRigaFat)
                End If

                ObjFAT.Salva(True, Nothing, Nothing, 0, True, 0, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the e-invoice file name as "IT", the company VAT number, "_" and a progressive
    ''' identifier. If anything fails while building the identifier, "00000" is used.
    ''' </summary>
    Public Function GetNomeFileFatturaPA(Optional ByVal bMsgAlertSeNonConforme As Boolean = False) As String
        Dim cIdenUnivoco As String = "00000"
        Dim cNomeFileOUT As String
        Try

            Dim cCodiceAnnoStr As String
            cCodiceAnnoStr = ""
            Dim nAnno As Integer
            ' The year code counts from 2014, is clamped at 0 and wraps every 36 years. 2015 gives
            ' 1, and 2050 gives 36, which wraps to 0.
            nAnno = Me.Num_Es.Data.Year - 2014
            If nAnno < 0 Then nAnno = 0
            While nAnno >= 36
                nAnno -= 36
            End While
            cCodiceAnnoStr = ConvNumBased(nAnno, 36)

            Dim cCodiceProgressivoAnnuo As String
            cCodiceProgressivoAnnuo = ""
            Dim nProgr As Long
            ' Numbers of at least 7 digits that start with the year's last two digits lose that
            ' prefix. For example, 2400123 in 2024 becomes 123. If this fails, the full number is
            ' kept.
            nProgr = Conv(Me.Num_Es.Numero, VariantType.Long, "")
            Try
                Dim cNumEs As String
                cNumEs = Conv(Me.Num_Es.Numero, VariantType.String, "")
                Dim cAnno As String
                cAnno = Conv(Me.Num_Es.Data.Year, VariantType.String, "")
                If cNumEs.Length >= 7 Then
                    If Mid(cNumEs, 1, 2) = Mid(cAnno, 3, 2) Then nProgr = Conv(Mid(cNumEs, 3), VariantType.Long, "")
                End If
            Catch ex As Exception

            End Try


            '    Codici da cinque caratteri di cifre e lettere maiuscole 
            '    da utilizzare progressivamente e ricominciando da "00001"
            '    per ciascun anno. Ad esempio le prime due fatture del 2015 
            '    potrebbero essere numerate 1400001 e 1400002.

            If Conv(nProgr, VariantType.Long, "") < 10000 Then
                ' Below 10000 the progressive is 4 zero-padded digits, so 123 becomes "0123". With
                ' the year code that makes 5 characters.
                cCodiceProgressivoAnnuo = ConvNSConZero(Conv(nProgr, VariantType.Long, ""), 4)
            Else
                'A partire da 10000 si può continuare la sequenza numerica cambiando
                '    il primo carattere con una lettera: la numerazione "10000" è già
                'stata raggiunta da qualcuno, quindi a questo trasmittente non resta
                'che cominciare con "A0000". Successivamente si arriva a "Z9999" e a 
                'quel punto occorre usare il secondo carattere, aggiungendo una lettera 
                'o un numero: il trimittente comincerà quindi con due caratteri, seguiti 
                'naturalmente da tre numeri. Con questo metodo si può arrivare ad infiniti 
                'progressivi annuali e quindi (per quanto non se ne prevede la necessità) 
                'è sufficiente che ciascuno continui a trasmettere le proprie fatture in 
                'ordine cronologico di data e numero fattura.

                'Continuo con A0000
                Dim iInteroNum As Long
                ' The offset is 10 × 36³ − 10000 = 456560, so progressive 10000 maps to 466560.
                ' With base-36 digits 0-9 then A-Z, that is "A000" and 10001 is "A001", continuing
                ' past 9999 without a gap.
                iInteroNum = nProgr + (36 * 36 * 36 * 10 - 10000)
                cCodiceProgressivoAnnuo = ConvNumBased(iInteroNum, 36)


            End If

            ' A series replaces the leading part of the progressive. Below 1000 it keeps the last
            ' three digits, so series "S" with 45 gives "S045". From 1000 the offset 12960 − 1000
            ' maps 1000 to 12960, which is "A00" in base 36.
            If Conv(Me.Num_Es.Serie, VariantType.String, "") <> "" Then

                Dim cCodUffAliq As String
                cCodUffAliq = Conv(Me.Num_Es.Serie, VariantType.String, "")
                '    Questo codice alfanumerico è assai importante per la trasmissione delle 
                '    fatture dovendo obbligatoriamente prevedere da 3 a 7 caratteri da utilizzare
                '    per differenziare i progressivi di fatturazione da un punto vendita all'altro
                '    e dovendo contenere obbligatoriamente almeno una lettera maiuscola. Possono
                '    dunque essere permessi codici come "SEDE01A" o "UFFTO", ma non "11111".

                If nProgr < 1000 Then
                    cCodiceProgressivoAnnuo = cCodUffAliq & Mid(cCodiceProgressivoAnnuo, 2, 3)
                Else
                    Dim z As Long
                    z = nProgr + (36 * 36 * 10 - 1000)
                    cCodiceProgressivoAnnuo = cCodUffAliq & ConvNumBased(z, 36)
                End If
            End If


            ' The year code always comes first. A series longer than one character therefore makes
            ' the identifier longer than 5.
            cIdenUnivoco = cCodiceAnnoStr & cCodiceProgressivoAnnuo


        Catch ex As Exception

        End Try

        cNomeFileOUT = "IT" & GetCOMPANY_PIVA() & "_" & cIdenUnivoco & ".XML"      'UnivocoFattura
        '  Le specifiche SDI permettono ai trasmittenti di
        '    scegliere come parte variabile del nome file 
        '    un progressivo numerico di cinque cifre, una 
        '    codifica alfanumerica di cinque caratteri che 
        '    dovrà contenere almeno una lettera maiuscola 
        '    oppure una loro combinazione.
        If bMsgAlertSeNonConforme Then
            ' Only the length is checked. For example, series "SEDE" gives 1 + 4 + 3 = 8
            ' characters and triggers the warning.
            If Len(cIdenUnivoco) <> 5 Then
                Dim cMsg As String
                cMsg = "Attenzione, il nome file " & cNomeFileOUT & " non è conforme alle specifiche SDI" & vbCrLf
                cMsg &= "Prima di inviarlo alla piattaforma sarà necessario modificare il nome file indicando un progressivo di 5 caratteri" & vbCrLf
                cMsg &= "In caso contrario il flusso potrebbe essere rifiutato"
                Messaggio(cMsg, "", True, False, False)
            End If
        End If
        GetNomeFileFatturaPA = cNomeFileOUT
    End Function

End Class
