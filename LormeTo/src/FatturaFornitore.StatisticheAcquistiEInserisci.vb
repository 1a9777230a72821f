' Builds purchase statistics from supplier invoices into a list view, inserts a supplier invoice
' from externally supplied header and row data, and hooks into the XML import and export of the
' base class. The two statistics methods share the Stat_Cod, Stat_Desc, Stat_TotQta, Stat_Impo and
' Stat_Qta fields. The reading loop adds into them while a group lasts, and the row writer turns
' them into a list view line each time the group code changes. On import, ImportaXML_PK_SetRenum
' fills ImportaXML_collNewPK with new header numbers keyed by the old ones. ImportaXML_PK_GetRenum
' then reads that collection to repoint detail rows, and ImportaXML_PK_SalvaTuttiIRecord walks it
' to save each invoice again.
Imports ClsB_Base
Imports ClsB_BaseUC

Partial Public Class FatturaFornitore
    Inherits Documenti

    ''' <summary>
    ''' Purchase statistics into the list view: the supplier invoice rows of the period (gifts left
    ''' out, credit notes subtracted), one line per article, supplier, zone, type, family, category,
    ''' month or year as GroupBy says (its translated label), with the commercial summary (last year,
    ''' last month, previous year...) and the last twelve months when asked. A new run of the window
    ''' (its ProcessNumber) stops the one in progress.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub UCWPF_SLV_Statistiche_Acquisti(ByVal UC_ListWiew As UCWPF_SuperListView, ByVal TipoFattura As String, ByVal DaData As Date, ByVal AData As Date, ByVal GroupBy As String, Optional ByVal CodFor As String = "", Optional ByVal CodArt As String = "", Optional ByVal Zona As String = "", Optional ByVal Tipologia As String = "", Optional ByVal TipoArt As String = "", Optional ByVal Famiglia As String = "", Optional ByVal Categoria As String = "", Optional ByVal StatPerQta As Boolean = False, Optional ByVal RiepilogoCommerciale As Boolean = False, Optional ByVal RiepilogoPerMese As Boolean = False, Optional ByVal ComandoSql As String = "", Optional ByVal Window As Object = Nothing)
        ' The outer Try swallows any error, so a failed run leaves whatever lines were already
        ' added and still writes the log at the end.
        Try
            Dim InternalCounter As Integer = 0
            If Window IsNot Nothing Then
                Try
                    ' Window is an Object, so ProcessNumber is resolved late-bound; if the object
                    ' has no such member the Catch leaves InternalCounter at 0.
                    InternalCounter = Window.ProcessNumber
                Catch ex As Exception
                End Try
            End If

            Dim CampoGruppo As String = ""
            Dim P_JOIN_FOR As Boolean = False
            Dim P_JOIN_ART As Boolean = False
            ' GroupBy is matched against translated labels, so callers must pass the text as
            ' Traduci returns it; any other value groups by article code.
            Select Case GroupBy
                Case [Global].Traduci("Fornitore")
                    CampoGruppo = Table & ".TF_FORN" : P_JOIN_FOR = True
                Case [Global].Traduci("Zona")
                    CampoGruppo = "AN_ANAG.AN_ZONA" : P_JOIN_FOR = True
                Case [Global].Traduci("Tipologia")
                    CampoGruppo = "AN_ANAG.AN_TIPOLOGIA" : P_JOIN_FOR = True
                Case [Global].Traduci("Tipo Articolo")
                    CampoGruppo = "MA_ANAG.MA_TIPO" : P_JOIN_ART = True
                Case [Global].Traduci("Famiglia")
                    CampoGruppo = "MA_ANAG.MA_FAMIGLIA" : P_JOIN_ART = True
                Case [Global].Traduci("Categoria")
                    CampoGruppo = "MA_ANAG.MA_CATEG" : P_JOIN_ART = True
                ' Month and year both group on the raw invoice date; the month or year code is
                ' built per row further down and relies on the date ordering.
                Case [Global].Traduci("Mese"), [Global].Traduci("Anno")
                    CampoGruppo = Table & ".TF_DATAFAT_ES"
                Case Else
                    CampoGruppo = Table_Details_Righe & ".DF_ART"
            End Select
            ' A zone or type filter needs the supplier join even when grouping by article,
            ' otherwise the WHERE conditions below would name a table missing from FROM.
            If Zona <> "" Or Tipologia <> "" Then P_JOIN_FOR = True
            If TipoArt <> "" Or Famiglia <> "" Or Categoria <> "" Then P_JOIN_ART = True

            Dim P_SELECT As String = "SELECT " & CampoGruppo & " AS GRUPPO, "
            ' AN_RAGSOC is only present when the supplier table is joined; it is read only for the
            ' Fornitore grouping, which always sets that join.
            If P_JOIN_FOR Then P_SELECT += "AN_ANAG.AN_RAGSOC, "
            P_SELECT += Table_Details_Righe & ".DF_DESCRART, "
            P_SELECT += Table_Details_Righe & ".DF_QTA, "
            P_SELECT += Table_Details_Righe & ".DF_PREZZO, "
            P_SELECT += Table_Details_Righe & ".DF_SC1, "
            P_SELECT += Table_Details_Righe & ".DF_SC2, "
            P_SELECT += Table_Details_Righe & ".DF_SC3, "
            P_SELECT += Table & ".TF_DATAFAT_ES, "
            P_SELECT += Table & ".TF_TIPO "

            ' Each DBCreaJoin result becomes the left side of the next join, so header, article
            ' and supplier tables are chained onto the detail rows.
            Dim P_SELECT_FROM As String = DBCreaJoin(Table_Details_Righe, Table, Table_Details_Righe & ".DF_NUMERO = " & Table & ".TF_NUMERO")
            If P_JOIN_ART Then P_SELECT_FROM = DBCreaJoin(P_SELECT_FROM, "MA_ANAG", Table_Details_Righe & ".DF_ART = MA_ANAG.MA_COD")
            If P_JOIN_FOR Then P_SELECT_FROM = DBCreaJoin(P_SELECT_FROM, "AN_ANAG", Table & ".TF_FORN = AN_ANAG.AN_COD")
            P_SELECT += "FROM " & P_SELECT_FROM

            ' Both bounds are inclusive and apply to the external invoice date, not to the
            ' registration date.
            P_SELECT += " WHERE (TF_DATAFAT_ES BETWEEN " & CSQL([Global].Conv(DaData, VariantType.Date), ConvSQL.Data)
            P_SELECT += " AND " & CSQL([Global].Conv(AData, VariantType.Date), ConvSQL.Data) & ")"
            ' Solo quelli NON OMAGGIO
            P_SELECT += " AND " & Table_Details_Righe & ".DF_OMAGGIO <> " & CSQL(True, ConvSQL.Booleano)
            If TipoFattura <> "" Then P_SELECT += " AND " & Table & ".TF_TIPO = " & CSQL(TipoFattura, ConvSQL.Stringa)
            If CodFor <> "" Then P_SELECT += " AND " & Table & ".TF_FORN = " & CSQL(CodFor, ConvSQL.Stringa)
            If CodArt <> "" Then P_SELECT += " AND " & Table_Details_Righe & ".DF_ART = " & CSQL(CodArt, ConvSQL.Stringa)
            If Zona <> "" Then P_SELECT += " AND AN_ANAG.AN_ZONA = " & CSQL(Zona, ConvSQL.Stringa)
            If Tipologia <> "" Then P_SELECT += " AND AN_ANAG.AN_TIPOLOGIA = " & CSQL(Tipologia, ConvSQL.Stringa)
            If TipoArt <> "" Then P_SELECT += " AND MA_ANAG.MA_TIPO = " & CSQL(TipoArt, ConvSQL.Stringa)
            If Famiglia <> "" Then P_SELECT += " AND MA_ANAG.MA_FAMIGLIA = " & CSQL(Famiglia, ConvSQL.Stringa)
            If Categoria <> "" Then P_SELECT += " AND MA_ANAG.MA_CATEG = " & CSQL(Categoria, ConvSQL.Stringa)
            If ComandoSql <> "" Then P_SELECT += " AND " + [Global].Conv(ComandoSql, VariantType.String) + " "
            ' The ORDER BY is required: the loop only notices a group change between consecutive
            ' rows, so unordered rows would split one group into several lines.
            P_SELECT += " ORDER BY " & CampoGruppo

            If UC_ListWiew IsNot Nothing Then
                UC_ListWiew.SetControl(Nothing, False)
                UC_ListWiew.AddColumn("CODART", 100, "Codice")
                UC_ListWiew.AddColumn("DESCRART", 150, "Descrizione")
                UC_ListWiew.AddColumn("IMPORTO", 110, "Importo", GetType(Double), True, , , , "{0:n2}")
                UC_ListWiew.AddColumn("QTA", 90, "Quantità", GetType(Single), True, , , , "{0:n2}")
                UC_ListWiew.AddColumn("PRMEDIO", 110, "Prezzo Medio", GetType(Double), True, , , , "{0:n2}")
                If RiepilogoCommerciale Then
                    UC_ListWiew.AddColumn("ULTANNO", 110, "Ultimo Anno", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("ULTMESE", 110, "Ultimo Mese", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("ANNOPREC", 110, "Anno Prec.", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("ULTMESE_ANNOPREC", 110, "Ult.Mese Anno Prec.", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("MESESUCC_ANNOPREC", 110, "Mese Succ. Anno Prec.", GetType(Double), True, , , , "{0:n2}")
                End If
                If RiepilogoPerMese Then
                    ' MESE1 is the month of AData and MESE12 is eleven months earlier; if AData
                    ' falls in March, the headers run from the April before (MESE12) to March
                    ' (MESE1), each headed by the first three letters of the month name plus the
                    ' year.
                    For i As Integer = 12 To 1 Step -1
                        Dim k As String = Mid(GetDescrizioneMese(Month(AData.AddMonths(1 - i))), 1, 3) & " " & Year(AData.AddMonths(1 - i))
                        UC_ListWiew.AddColumn("MESE" & i, 110, k, GetType(Double), True, , , , "{0:n2}")
                    Next
                End If
            End If

            ' Starting from an empty code makes the first row call the row writer, which does
            ' nothing while Stat_Cod is empty, and then start the first group.
            Stat_Cod = ""
            Dim myCursor As New DBReader(, , P_SELECT)
            While myCursor.Read
                Try
                    ' Letting the UI process events here is what allows a new run to change
                    ' Window.ProcessNumber while this loop is still reading.
                    Form.DoEvents()
                    If Window IsNot Nothing Then
                        Try
                            ' When a newer run has started, the cursor is closed and the method
                            ' leaves at once, without writing the pending group or the log entry.
                            If InternalCounter <> Window.ProcessNumber Then myCursor.Close() : Exit Sub
                        Catch ex As Exception
                        End Try
                    End If

                    Dim DF_Prezzi As New GEA_Prezzi
                    DF_Prezzi.Prezzo = [Global].Conv(myCursor.FieldValue("DF_PREZZO"), VariantType.Double)
                    DF_Prezzi.Sc1 = [Global].Conv(myCursor.FieldValue("DF_SC1"), VariantType.Double)
                    DF_Prezzi.Sc2 = [Global].Conv(myCursor.FieldValue("DF_SC2"), VariantType.Double)
                    DF_Prezzi.Sc3 = [Global].Conv(myCursor.FieldValue("DF_SC3"), VariantType.Double)
                    Dim Qta As Double = [Global].Conv(myCursor.FieldValue("DF_QTA"), VariantType.Double)
                    ' Importo is the unit value GEA_Prezzi gives for the price and the three
                    ' discounts, multiplied by the quantity.
                    Dim Importo As Double = DF_Prezzi.Importo * Qta
                    ' A row with a negative value but positive quantity gets its quantity negated,
                    ' e.g. price -5 and quantity 2 give Importo -10 and Qta -2, so the average
                    ' price stays positive.
                    If Importo < 0 And Qta > 0 Then Qta = Qta * -1
                    ' Credit notes flip both values so they subtract from the group totals; a
                    ' credit row of 10 for quantity 2 adds -10 and -2.
                    If Gea.IsNotaDiCredito([Global].Conv(myCursor.FieldValue("TF_TIPO"), VariantType.String)) Then
                        Qta *= -1
                        Importo *= -1
                    End If

                    Dim Data As Date = [Global].Conv(myCursor.FieldValue("TF_DATAFAT_ES"), VariantType.Date)
                    Dim NewCodice As String = [Global].Conv(myCursor.FieldValue("GRUPPO"), VariantType.String)
                    Dim NewDescr As String = ""
                    Select Case GroupBy
                        Case [Global].Traduci("Fornitore")
                            NewDescr = [Global].Conv(myCursor.FieldValue("AN_RAGSOC"), VariantType.String)
                        Case [Global].Traduci("Mese")
                            NewCodice = Month(Data) & "/" & Year(Data)
                        Case [Global].Traduci("Anno")
                            NewCodice = Year(Data)
                        ' These groupings keep an empty description because only the group code is
                        ' selected for them.
                        Case [Global].Traduci("Zona"), [Global].Traduci("Tipologia"), [Global].Traduci("Tipo Articolo"), [Global].Traduci("Famiglia"), [Global].Traduci("Categoria")
                        Case Else
                            NewDescr = [Global].Conv(myCursor.FieldValue("DF_DESCRART"), VariantType.String)
                    End Select

                    ' A change of code first writes the previous group's totals, then resets every
                    ' accumulator for the new group.
                    If NewCodice <> Stat_Cod Then
                        UCWPF_SLV_Statistiche_Acquisti_AggiungiRiga(UC_ListWiew, StatPerQta, RiepilogoCommerciale, RiepilogoPerMese)
                        Stat_Cod = NewCodice
                        Stat_Desc = NewDescr
                        Stat_TotQta = 0
                        ' Thirty-five slots cover the total (0), the five summary buckets (1 to 5)
                        ' and up to 24 monthly buckets (11 to 34).
                        For x As Integer = 0 To 34
                            Stat_Impo(x) = 0
                            Stat_Qta(x) = 0
                        Next
                    End If

                    Stat_Impo(0) += Importo
                    Stat_TotQta += Qta

                    ' 1 = ultimo anno, 2 = ultimo mese, 3 = anno precedente, 4 = ultimo mese anno precedente,
                    ' 5 = mese successivo anno precedente, 10 + n = n-esimo mese a ritroso
                    Dim nMesiReal As Long = Date_DiffMesi(Data, AData) + 1
                    ' Examples: nMesiReal 1 adds to buckets 1, 2 and 11; 12 adds to 1, 5 and 22;
                    ' 13 adds to 3, 4 and 23; 24 adds to 3 and 34. Values outside 1 to 24 only
                    ' reach the totals.
                    If nMesiReal >= 1 And nMesiReal <= 12 Then Stat_Impo(1) += Importo : Stat_Qta(1) += Qta
                    If nMesiReal = 1 Then Stat_Impo(2) += Importo : Stat_Qta(2) += Qta
                    If nMesiReal >= 13 And nMesiReal <= 24 Then Stat_Impo(3) += Importo : Stat_Qta(3) += Qta
                    If nMesiReal = 13 Then Stat_Impo(4) += Importo : Stat_Qta(4) += Qta
                    If nMesiReal = 12 Then Stat_Impo(5) += Importo : Stat_Qta(5) += Qta
                    If nMesiReal >= 1 And nMesiReal <= 24 Then Stat_Impo(10 + nMesiReal) += Importo : Stat_Qta(10 + nMesiReal) += Qta
                Catch ex As Exception
                End Try
            End While
            myCursor.Close()
            myCursor = Nothing

            ' The last group never meets a code change inside the loop, so it is written here;
            ' with no rows Stat_Cod is still empty and nothing is added.
            UCWPF_SLV_Statistiche_Acquisti_AggiungiRiga(UC_ListWiew, StatPerQta, RiepilogoCommerciale, RiepilogoPerMese)
        Catch ex As Exception
        End Try

        Dim aLog As New Log("Caricata ListView Statistiche Acquisti.", Log.LogType.Info)
    End Sub

    ''' <summary>
    ''' Turns the Stat_* accumulators into one list view row, using the column names created by the
    ''' statistics method, so the two lists of names must stay in step.
    ''' </summary>
    Private Sub UCWPF_SLV_Statistiche_Acquisti_AggiungiRiga(ByVal UC_ListWiew As UCWPF_SuperListView, Optional StatPerQta As Boolean = False, Optional RiepilogoCommerciale As Boolean = False, Optional RiepilogoPerMese As Boolean = False)
        Try
            ' Rows whose group code is empty are dropped, including any rows read before the first
            ' non-empty code.
            If Stat_Cod = "" Then Exit Sub

            Dim row As DataRow = UC_ListWiew.table.NewRow
            row("CODART") = [Global].Conv(Stat_Cod, VariantType.String)
            row("DESCRART") = [Global].Conv(Stat_Desc, VariantType.String)
            row("IMPORTO") = [Global].Arrotonda([Global].Conv(Stat_Impo(0), VariantType.Double)) 'VALORI IN MEMORIA SONO CON 4 DECIMALI
            row("QTA") = [Global].Arrotonda([Global].Conv(Stat_TotQta, VariantType.Double))
            Dim Prezzo As Double = 0
            ' The average price is total value over total quantity, e.g. 250 over 20 gives 12.5;
            ' with zero quantity it stays 0 instead of dividing by zero.
            If Stat_TotQta <> 0 Then Prezzo = [Global].Arrotonda(Stat_Impo(0) / Stat_TotQta)
            row("PRMEDIO") = [Global].Arrotonda([Global].Conv(Prezzo, VariantType.Double))
            If RiepilogoCommerciale Then
                ' StatPerQta only switches the summary and monthly columns to quantities; IMPORTO,
                ' QTA and PRMEDIO are always filled.
                If StatPerQta Then
                    row("ULTANNO") = [Global].Arrotonda([Global].Conv(Stat_Qta(1), VariantType.Single))
                    row("ULTMESE") = [Global].Arrotonda([Global].Conv(Stat_Qta(2), VariantType.Single))
                    row("ANNOPREC") = [Global].Arrotonda([Global].Conv(Stat_Qta(3), VariantType.Single))
                    row("ULTMESE_ANNOPREC") = [Global].Arrotonda([Global].Conv(Stat_Qta(4), VariantType.Single))
                    row("MESESUCC_ANNOPREC") = [Global].Arrotonda([Global].Conv(Stat_Qta(5), VariantType.Single))
                Else
                    row("ULTANNO") = [Global].Arrotonda([Global].Conv(Stat_Impo(1), VariantType.Double)) 'VALORI IN MEMORIA SONO CON 4 DECIMALI
                    row("ULTMESE") = [Global].Arrotonda([Global].Conv(Stat_Impo(2), VariantType.Double)) 'VALORI IN MEMORIA SONO CON 4 DECIMALI
                    row("ANNOPREC") = [Global].Arrotonda([Global].Conv(Stat_Impo(3), VariantType.Double)) 'VALORI IN MEMORIA SONO CON 4 DECIMALI
                    row("ULTMESE_ANNOPREC") = [Global].Arrotonda([Global].Conv(Stat_Impo(4), VariantType.Double)) 'VALORI IN MEMORIA SONO CON 4 DECIMALI
                    row("MESESUCC_ANNOPREC") = [Global].Arrotonda([Global].Conv(Stat_Impo(5), VariantType.Double)) 'VALORI IN MEMORIA SONO CON 4 DECIMALI
                End If
            End If
            If RiepilogoPerMese Then
                ' Column MESEx takes bucket 10 + x, so MESE1 holds the month of the end date
                ' (nMesiReal 1) and MESE12 the month eleven months earlier.
                For x = 12 To 1 Step -1
                    If StatPerQta Then
                        row("MESE" & x) = [Global].Arrotonda([Global].Conv(Stat_Qta(10 + x), VariantType.Single))
                    Else
                        row("MESE" & x) = [Global].Arrotonda([Global].Conv(Stat_Impo(10 + x), VariantType.Double)) 'VALORI IN MEMORIA SONO CON 4 DECIMALI
                    End If
                Next
            End If

            ' The row is added only after every column is set, so any exception above drops the
            ' whole group line.
            UC_ListWiew.table.Rows.Add(row)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills this document's header and rows from caller data, saves it, and compares the VAT it
    ''' computes with iTotImposXControllo. It returns 0 on success or an error code.
    ''' </summary>
    Public Function InserisciFattura(ByVal iCodCli As String, ByVal iPagam As String, ByVal iValuta As String, ByVal iDataReg As Date,
                                     ByVal iNumDoc As GEA_Numero_Esterno, ByVal iRitAcc As Double, ByVal iPagato As Double,
                                     ByVal iRighe As ArrayList, ByVal iTotImposXControllo As Double,
                                     ByVal wFattServizi As Boolean, ByVal wReverseCharge As Boolean, ByVal wIVAxCassa As Boolean, ByVal wTogliDaSpesometro As Boolean, ByVal iRitCassaProf As Double,
                                     Optional ByVal iNote As String = "",
                                     Optional ByVal iSetTipoDocDiversoDaFA As String = "",
                                     Optional ByVal iNoVerify As Boolean = False,
                                     Optional ByVal iDocumenti_Scadenze As Collection = Nothing) As Long

        Try
            ' A document number is assigned only when none exists yet, so a caller that already
            ' set W_Numero keeps it.
            If W_Numero = 0 Then
                W_Numero = AssegnaProgr()
            End If

            Me.CliForFat = iCodCli
            ' The supplier is applied before any change of document type, so the type change works
            ' on a document that already has its supplier.
            CambioCliForFat(Me.CliForFat)
            If iSetTipoDocDiversoDaFA <> "" Then
                CambioTipoDocumento(iSetTipoDocDiversoDaFA)
            End If

            Me.Num_Es = iNumDoc
            Me.DataReg = iDataReg
            Me.DataReg = iDataReg
            Me.DataComp = iDataReg 'RIFERIMENTO PER CALCOLO SCADENZE
            ' The VAT settlement date comes from the external document date, while registration
            ' and competence use iDataReg.
            Me.DataLiqIVA = iNumDoc.Data
            Me.Pagam = iPagam
            Me.Valuta = iValuta
            Me.Iva.Esenz = ""
            Me.Iva.PercIVA = 0
            Me.Iva.PercINDED = 0
            ' An is kept for later: its company name goes into the duplicate message and its VAT
            ' rounding flag may be toggled after saving.
            Dim An As Anag = Gea.GetAnag(Me.CliForFat)
            If An.Exist Then
                Me.ContoCorrente = An.ContoCorrente_F
                Me.FattServizi = An.FornDiServizi_F
            End If
            ' The bank lookup uses the ContoCorrente just taken from the supplier record, so it
            ' must follow that assignment.
            Me.BancaAppoggio = Gea.CaricaBancaAppoggio(Me.CliForFat, iPagam, Me.ContoCorrente)
            Note = iNote
            AnticipoPagato = iPagato
            RitAcc = iRitAcc
            RitCassaProf = iRitCassaProf
            RifMovCont = 0
            RifMovMag = 0

            ' The caller's flag replaces the service-supplier value taken from the supplier record
            ' a few lines above.
            FattServizi = wFattServizi
            FattReverseCharge = wReverseCharge
            IVAxCassa = wIVAxCassa
            TogliSempreDaSpesometro = wTogliDaSpesometro

            Dim Imponib As Double = 0
            Dim EsenteIVA As Double = 0
            For Each Rr As FattureFornitore_Riga In iRighe
                ' Rows without a Contropartita are neither copied nor counted in the totals.
                If [Global].Conv(Rr.Prodotto.Contropartita, VariantType.String) <> "" Then 'NON FATTURO RIGHE CON ZERO
                    Dim RR_Copia As New FattureFornitore_Riga
                    RR_Copia.SetDefault()
                    RR_Copia.Prodotto = Rr.Prodotto
                    RR_Copia.Prodotto.Contropartita = Rr.Prodotto.Contropartita
                    RR_Copia.Prodotto.Pre.Prezzo = Rr.Prodotto.Pre.Prezzo
                    RR_Copia.Prodotto.Pre.Sc1 = Rr.Prodotto.Pre.Sc1
                    RR_Copia.Prodotto.Pre.Sc2 = Rr.Prodotto.Pre.Sc2
                    RR_Copia.Prodotto.Pre.Sc3 = Rr.Prodotto.Pre.Sc3
                    RR_Copia.Prodotto.TotaleIVA_Forzata = Rr.Prodotto.TotaleIVA_Forzata
                    Dim IvaZero As Boolean = False
                    ' A row counts as VAT-exempt only if its exemption code exists and that
                    ' exemption has a VAT rate of 0; otherwise its rates are copied and it counts
                    ' as taxable.
                    If [Global].Conv(Rr.Prodotto.Iva.Esenz, VariantType.String) <> "" Then
                        Dim E As Esenzione = Gea.GetEsenz([Global].Conv(Rr.Prodotto.Iva.Esenz, VariantType.String))
                        If E.PercIVA = 0 Then
                            IvaZero = True
                        End If
                    End If
                    If IvaZero Then
                        RR_Copia.Prodotto.Iva.Esenz = [Global].Conv(Rr.Prodotto.Iva.Esenz, VariantType.String)
                        ' Totals add each row's Pre.Prezzo, exempt rows going to EsenteIVA and the
                        ' others to Imponib.
                        EsenteIVA = EsenteIVA + Rr.Prodotto.Pre.Prezzo
                    Else
                        RR_Copia.Prodotto.Iva.PercIVA = Rr.Prodotto.Iva.PercIVA
                        RR_Copia.Prodotto.Iva.PercINDED = Rr.Prodotto.Iva.PercINDED
                        If [Global].Conv(Rr.Prodotto.Iva.Esenz, VariantType.String) <> "" Then
                            RR_Copia.Prodotto.Iva.Esenz = [Global].Conv(Rr.Prodotto.Iva.Esenz, VariantType.String)
                        End If
                        Imponib = Imponib + Rr.Prodotto.Pre.Prezzo
                    End If
                    RR_Copia.NumOrd = Rr.NumOrd
                    RR_Copia.NumDDT = Rr.NumDDT
                    ' The delivery note reference is copied only when it carries a non-zero
                    ' number.
                    If [Global].Conv(Rr.RifBol.Num, VariantType.Long) <> 0 Then
                        RR_Copia.RifBol = Rr.RifBol
                    End If
                    Me.FattureFornitore_Righe.Add(RR_Copia)

                    ' When the global option is on, every row with an article code and a non-zero
                    ' price writes that price into the purchase price list, keyed by supplier,
                    ' currency, article and variant.
                    If Gea.GetGBL_AGGIORNA_LISTINI_ACQUISTO_AUTOMATICO Then
                        If [Global].Conv(Rr.Prodotto.Art, VariantType.String) <> "" Then
                            If [Global].Conv(Rr.Prodotto.Pre.Prezzo, VariantType.Double) <> 0 Then
                                Dim Chiave As New Listino_Chiave
                                Chiave.Tipo = GEA_TipoListino.Acquisti
                                Chiave.CliFor = [Global].Conv(iCodCli, VariantType.String)
                                Chiave.Valuta = [Global].Conv(iValuta, VariantType.String)
                                Chiave.CodArt = [Global].Conv(Rr.Prodotto.Art, VariantType.String)
                                Chiave.Var = [Global].Conv(Rr.Prodotto.Var, VariantType.String)
                                Dim Pr As New GEA_Prezzi
                                Pr.SetDefault()
                                Pr = Rr.Prodotto.Pre
                                Gea.AggiornaListino(Chiave, Pr)
                            End If
                        End If
                    End If
                End If
            Next

            ' Due dates passed by the caller replace the document's own and are then copied into
            ' the text rows.
            If Not iDocumenti_Scadenze Is Nothing Then
                Me.Documenti_Scadenze = iDocumenti_Scadenze
                Me.Scadenze_CopiaIn_RigheSuTesto()
            End If

            ' Invoice total is taxable plus tax plus exempt, rounded to the euro rounding setting,
            ' e.g. 100 + 22 + 10 = 132.
            Dim TFat As Double = [Global].Arrotonda(Imponib + iTotImposXControllo + EsenteIVA, Gea.GBL_ARROTONDAMENTO_EURO)
            Me.TotFat = TFat
            Me.TotImpon = Imponib
            Me.TotImpos = iTotImposXControllo
            Me.TotEsente = EsenteIVA
            Me.Valorizza()
            If iNoVerify Then
                ' When iNoVerify is set, a document already registered is reported with its
                ' number, date and supplier name, and 212 is returned without saving.
                If Salva_ValidaClasse_FatturaGiaRegistrata() Then
                    Dim Msg As String = "Documento già presente" & vbCrLf
                    Msg = Msg + "N." + [Global].Conv(iNumDoc.Numero, VariantType.String) + " del " + [Global].Conv(iNumDoc.Data, VariantType.String) + " di " + [Global].Conv(An.DatiAnag.RagSoc, VariantType.String)
                    [Global].Messaggio(Msg)
                    Return 212
                End If
            End If

            ' A True result from Salva is handled as a failed insert.
            If Me.Salva(iNoVerify, Nothing, Nothing, 0, True) Then
                Return ErrInt.DbInsertFailed
            End If

            ' After the save, the VAT the document computed is compared with the total passed by
            ' the caller, both rounded, e.g. 22.01 against 22.00 gives 0.01.
            If iTotImposXControllo <> 0 Then
                'CONTROLLO CALCOLO IVA
                'RIPORTA L'ESATTO ARROTONDAMENTO ALL'EURO --> EFFETTUA LO SCON_STO CON IL TOT PASSATO AL RICHIAMO !!!
                Dim VariaIVA As Double = 0
                VariaIVA = [Global].Arrotonda(Me.TotImpos, Gea.GBL_ARROTONDAMENTO_EURO) - [Global].Arrotonda(iTotImposXControllo, Gea.GBL_ARROTONDAMENTO_EURO)
                VariaIVA = [Global].Arrotonda(VariaIVA, Gea.GBL_ARROTONDAMENTO_EURO)
                Select Case VariaIVA
                    Case 0
                    ' A difference of exactly one cent toggles the supplier's mathematical VAT
                    ' rounding flag, saves the supplier, then recomputes and saves the invoice so
                    ' it reflects the new rounding.
                    Case 0.01, -0.01
                        Dim AttivDisatt As String = ""
                        If An.IVAARROTMAT_F Then
                            An.IVAARROTMAT_F = False
                            AttivDisatt = "disattivato"
                        Else
                            An.IVAARROTMAT_F = True
                            AttivDisatt = "attivato"
                        End If
                        An.Salva(True)
                        Dim Msg As String = [Global].Traduci("E' stato " + AttivDisatt + " l'arrotondamento matematico dell'IVA su ") + An.DatiAnag.RagSoc
                        [Global].Messaggio(Msg)
                        Me.Valorizza()
                        Me.Salva(True)
                    ' Larger differences only show a warning; the invoice stays saved with the
                    ' computed VAT.
                    Case Else
                        Dim Msg As String = ""
                        Msg = Msg + [Global].Traduci("Attenzione !!") + " " + [Global].Traduci("Il calcolo dell'IVA risulta errato.") + vbCrLf
                        Msg = Msg + [Global].Traduci("Segnalare al fornitore per la riemissione della fattura o procedere alla rettifica manuale dell'IVA.") + vbCrLf
                        [Global].Messaggio(Msg)
                End Select
            End If

            Return 0

        Catch ex As Exception
            ' Any exception is reported as a failed insert, even after a save has already taken
            ' place.
            Return ErrInt.DbInsertFailed
        End Try


    End Function

    ''' <summary>
    ''' Links detail rows to their header for XML export, pairing DF_NUMERO with TF_NUMERO.
    ''' </summary>
    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As DataSet)
        MyBase.EsportaXML_SetRelation_TabDetail(DS, Me.Table_Details_Righe, "DF_NUMERO", "TF_NUMERO")
    End Sub

    ''' <summary>
    ''' Chooses the internal number of an imported header: it reuses the number of an existing
    ''' invoice with the same external number, date, series and extension, otherwise it takes a new
    ''' progressive.
    ''' </summary>
    Protected Overrides Sub ImportaXML_PK_SetRenum(ByVal bDeleteDetails As Boolean)
        Dim MyID As Long = 0
        ' OldID is the number the header had in the imported file; detail rows still point to it
        ' until they are renumbered.
        Dim OldID As Long = [Global].Conv(Me.DataRow_Salva("TF_NUMERO"), VariantType.Long)
        Dim Num_Es As New GEA_Numero_Esterno
        Num_Es.Anno = [Global].Conv(Me.DataRow_Salva("TF_ANNO_ES"), VariantType.Long)
        Num_Es.Serie = [Global].Conv(Me.DataRow_Salva("TF_TIPO_ES"), VariantType.String)
        Num_Es.Numero = [Global].Conv(Me.DataRow_Salva("TF_NUMERO_ES"), VariantType.Long)
        Num_Es.Ext = [Global].Conv(Me.DataRow_Salva("TF_TIPOEXT_ES"), VariantType.String)
        Num_Es.Data = [Global].Conv(Me.DataRow_Salva("TF_DATAFAT_ES"), VariantType.Date)

        'VERIFICO SE ESISTE UN ID PER LA COMPOSIZIONE DEL DOCUMENTO
        Dim s As String = "SELECT * FROM " + Me.Table
        s = s & " WHERE TF_NUMERO_ES = " & DBFunct.CSQL(Num_Es.Numero, ConvSQL.Intero)
        ' Both bounds are the same date, so only invoices on that exact invoice date match.
        s = s & " AND ( TF_DATAFAT_ES BETWEEN " & DBFunct.CSQL(Num_Es.Data, ConvSQL.Data)
        s = s & " AND " & DBFunct.CSQL(Num_Es.Data, ConvSQL.Data) & " ) "
        s = s & " AND TF_TIPO_ES = " & DBFunct.CSQL(Num_Es.Serie, ConvSQL.Stringa)
        s = s & " AND TF_TIPOEXT_ES = " & DBFunct.CSQL(Num_Es.Ext, ConvSQL.Stringa)
        Dim Rs As New DBReader(Nothing, Nothing, s, False, Nothing, True)
        If Rs.Read Then
            MyID = [Global].Conv(Rs.FieldValue("TF_NUMERO"), VariantType.Long)
            DataRow_Salva("TF_NUMERO") = MyID
            ' Deleting the existing detail rows lets the following save write the imported rows
            ' without duplicates.
            If bDeleteDetails Then
                Try
                    'NON ESSENDO STATO IMPOSTATO IN AUTOMATICO DAL DATABASE 
                    'VERRANNO CANCELLATE ANCHE LE RIGHE .... QUESTA E' UNA PEZZA
                    'POHI COMUNQUE SARANNO RICREATE CON IL SUCCESSIVO SALVA
                    Dim sDeleteDetail(1) As String
                    sDeleteDetail(0) = "DELETE FROM " + Me.Table_Details_Righe + " WHERE DF_NUMERO = " + DBFunct.CSQL(MyID, ConvSQL.Lungo)
                    DBFunct.ExecuteSQL_MultipleRows(sDeleteDetail, Nothing, "", Nothing, True, False)
                Catch ex As Exception
                End Try
            End If
        Else
            ' A new invoice gets a number from the progressive table and starts with no stock or
            ' accounting movement references.
            MyID = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "FG", True, 0, 0)
            DataRow_Salva("TF_NUMERO") = MyID
            DataRow_Salva("TF_RIFMOVMAG") = 0
            DataRow_Salva("TF_RIFMOVCONT") = 0
        End If
        Rs.Close()
        Rs = Nothing

        If MyID <> 0 Then
            ' The collection stores the new number keyed by the old one, which is how
            ' ImportaXML_PK_GetRenum finds the new number from a detail row's DF_NUMERO.
            Me.ImportaXML_collNewPK.Add(MyID, OldID)
        End If
    End Sub

    ''' <summary>
    ''' Repoints each imported detail row from its old header number to the new one; header rows are
    ''' left untouched.
    ''' </summary>
    Protected Overrides Sub ImportaXML_PK_GetRenum()
        Try
            If Me.DataRow_Salva.Table.TableName = Me.Table_Details_Righe Then
                ' If the old number has no entry, the lookup throws, the Catch swallows it, and
                ' DF_NUMERO keeps its imported value.
                Dim NewID As Long = [Global].Conv(ImportaXML_collNewPK(CStr(Me.DataRow_Salva("DF_NUMERO"))), VariantType.Long)
                DataRow_Salva("DF_NUMERO") = NewID
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub ImportaXML_PK_SalvaTuttiIRecord()
        Try
            ' Each imported invoice is reloaded and saved again. A failing invoice does not stop
            ' the loop; the first error is raised after the others are saved.
            Dim PrimoErrore As Exception = Nothing
            For Each MyID As Long In Me.ImportaXML_collNewPK
                Try
                    ' Loading the invoice by its new number and saving it makes the saved rows and
                    ' totals go through the normal save of the document.
                    Dim iCli As New FatturaFornitore(MyID, True)
                    iCli.Salva(True)
                Catch exDoc As Exception
                    If PrimoErrore Is Nothing Then PrimoErrore = exDoc
                End Try
            Next
            ' The first error is raised only after every invoice has been tried, so one failure
            ' does not leave the rest unsaved.
            If PrimoErrore IsNot Nothing Then Throw PrimoErrore
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
