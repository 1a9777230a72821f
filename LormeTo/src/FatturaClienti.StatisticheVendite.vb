Imports ClsB_Base
Imports ClsB_Base.Log
Imports ClsB_BaseUC


Partial Public Class FatturaClienti
    Inherits Documenti

#Region "Routines Statistiche di vendita"
    ''' <summary>
    ''' Builds sales statistics for DaData through AData, both as list-view columns and as DataTable
    ''' columns, from one query over invoice lines. Rows arrive sorted by the grouping column. Each
    ''' row's amount and quantity are added into the class fields Stat_Impo, Stat_Qta, Stat_TotQta
    ''' and Stat_TotAcq. When the grouping code changes, UCWPF_SLV_Statistiche_Vendite_AggiungiRiga
    ''' is called with the group just finished, the fields are cleared for the new group, and one
    ''' last call after the loop handles the final group. Either UC_ListWiew or DT may be Nothing,
    ''' which skips its columns.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub UCWPF_SLV_Statistiche_Vendite(ByVal UC_ListWiew As UCWPF_SuperListView, ByRef DT As DataTable, ByVal DaData As Date, ByVal AData As Date, ByVal GroupBy As String, Optional ByVal CodCli As String = "", Optional ByVal CodArt As String = "", Optional ByVal Agente As String = "", Optional ByVal Zona As String = "", Optional ByVal Tipologia As String = "", Optional ByVal TipoArt As String = "", Optional ByVal Famiglia As String = "", Optional ByVal Categoria As String = "", Optional ByVal AgenteInterno As String = "", Optional ByVal TipoValPerRicavo As String = "", Optional ByVal StatPerQta As Boolean = False, Optional ByVal RiepilogoCommerciale As Boolean = False, Optional ByVal RiepilogoPerMese As Boolean = True, Optional ByVal RiepilogoRicavato As Boolean = True, Optional ByVal ComandoSql As String = "", Optional ByVal Window As Object = Nothing)
        Try
            ' Stays 0 when there is no window or the late-bound ProcessNumber read fails. The loop
            ' later compares against this value.
            Dim InternalCounter As Integer = 0
            If Window IsNot Nothing Then
                Try
                    InternalCounter = Window.ProcessNumber
                Catch ex As Exception
                End Try
            End If

            ' Set in a class field before any row-adding call, so it is already in place when the
            ' first group is handed over.
            Stat_TotaleFattPeriodo = TotaleFattPeriodo(DaData, AData)

            ' Valuation is on only for the four known labels. Any other TipoValPerRicavo,
            ' including empty, leaves out the value columns and the per-row cost lookup.
            Dim P_VALORIZZA_RIGA As Boolean = True

            Dim P_VALORE_TIPO As GEA_TipoValorizzazione
            Select Case TipoValPerRicavo
                Case [Global].Traduci("Costo Corrente")
                    P_VALORE_TIPO = GEA_TipoValorizzazione.CostoCorrente
                Case [Global].Traduci("Costo Medio")
                    P_VALORE_TIPO = GEA_TipoValorizzazione.CostoMedio
                ' LIFO and FIFO are compared untranslated, unlike the two cost labels above.
                Case "LIFO"
                    P_VALORE_TIPO = GEA_TipoValorizzazione.LIFO
                Case "FIFO"
                    P_VALORE_TIPO = GEA_TipoValorizzazione.FIFO
                Case Else
                    P_VALORIZZA_RIGA = False
                    P_VALORE_TIPO = 0
            End Select


            Dim P_TITOLO As String

            P_TITOLO = "Statistiche Fatturato"

            Dim P_SELECT As String = "SELECT "
            Dim P_ORDERBY As String = ""
            ' The customer and article tables are joined only when a grouping or a filter reads
            ' their columns. These flags record that need.
            Dim P_JOIN_CLI As Boolean = False
            Dim P_JOIN_ART As Boolean = False


            ' The ORDER BY picks the column that the group-break test in the loop compares. Rows
            ' with the same code must arrive together, or one code would give several rows. An
            ' unknown GroupBy, including the "Articolo" label, takes the per-article branch with
            ' the line's own description.
            Select Case GroupBy
                Case [Global].Traduci("Cliente")
                    P_SELECT += Table & ".TF_CLIFAT, "
                    P_SELECT += "AN_ANAG.AN_RAGSOC, "
                    P_SELECT += Table_Details_Righe & ".DF_ART, "
                    P_ORDERBY = " ORDER BY " & Table & ".TF_CLIFAT"
                    P_JOIN_CLI = True
                    P_TITOLO += " per Cliente"
                Case [Global].Traduci("Zona")
                    P_SELECT += "AN_ANAG.AN_ZONA, "
                    P_SELECT += Table_Details_Righe & ".DF_ART, "
                    P_ORDERBY = " ORDER BY AN_ANAG.AN_ZONA"
                    P_JOIN_CLI = True
                    P_TITOLO += " per " & [Global].Traduci("Zona")
                Case [Global].Traduci("Tipologia")
                    P_SELECT += "AN_ANAG.AN_TIPOLOGIA, "
                    P_SELECT += Table_Details_Righe & ".DF_ART, "
                    P_ORDERBY = " ORDER BY AN_ANAG.AN_TIPOLOGIA"
                    P_JOIN_CLI = True
                    P_TITOLO += " per " & [Global].Traduci("Tipologia")
                Case [Global].Traduci("Tipo Articolo")
                    P_SELECT += "MA_ANAG.MA_TIPO, "
                    P_SELECT += Table_Details_Righe & ".DF_ART, "
                    P_ORDERBY = " ORDER BY MA_ANAG.MA_TIPO"
                    P_JOIN_ART = True
                    P_TITOLO += " per " & [Global].Traduci("Tipo Articolo")
                Case [Global].Traduci("Famiglia")
                    P_SELECT += "MA_ANAG.MA_FAMIGLIA, "
                    P_SELECT += Table_Details_Righe & ".DF_ART, "
                    P_ORDERBY = " ORDER BY MA_ANAG.MA_FAMIGLIA"
                    P_JOIN_ART = True
                    P_TITOLO += " per " & [Global].Traduci("Famiglia")
                Case [Global].Traduci("Categoria")
                    P_SELECT += "MA_ANAG.MA_CATEG, "
                    P_SELECT += Table_Details_Righe & ".DF_ART, "
                    P_ORDERBY = " ORDER BY MA_ANAG.MA_CATEG"
                    P_JOIN_ART = True
                    P_TITOLO += " per " & [Global].Traduci("Categoria")
                ' Month and year share the same SQL, ordered by date. They differ only in how the
                ' code is built in the loop.
                Case [Global].Traduci("Mese"), [Global].Traduci("Anno")
                    P_SELECT += Table & ".TF_DATAFAT_ES, "
                    P_SELECT += Table_Details_Righe & ".DF_ART, "
                    P_ORDERBY = " ORDER BY " & Table & ".TF_DATAFAT_ES"
                    P_TITOLO += " per Mese/Anno"
                Case Else
                    P_SELECT += Table_Details_Righe & ".DF_ART, "
                    P_SELECT += Table_Details_Righe & ".DF_DESCRART, "
                    P_ORDERBY = " ORDER BY " & Table_Details_Righe & ".DF_ART"
            End Select

            ' These filters read AN_ANAG or MA_ANAG columns, so the join is forced even when the
            ' grouping itself doesn't need it.
            If Agente <> "" Or Zona <> "" Or Tipologia <> "" Then P_JOIN_CLI = True
            If TipoArt <> "" Or Famiglia <> "" Or Categoria <> "" Then P_JOIN_ART = True

            P_SELECT += Table_Details_Righe & ".DF_QTA, "
            P_SELECT += Table_Details_Righe & ".DF_PREZZO, "
            P_SELECT += Table_Details_Righe & ".DF_SC1, "
            P_SELECT += Table_Details_Righe & ".DF_SC2, "
            P_SELECT += Table_Details_Righe & ".DF_SC3, "
            P_SELECT += Table & ".TF_DATAFAT_ES, "
            P_SELECT += Table & ".TF_TIPO "
            Dim P_SELECT_FROM As String = Table_Details_Righe

            P_SELECT_FROM = DBCreaJoin(P_SELECT_FROM, "FA_TFAT", Table_Details_Righe & ".DF_NUMERO = FA_TFAT.TF_NUMERO")

            If P_JOIN_ART Then P_SELECT_FROM = DBCreaJoin(P_SELECT_FROM, "MA_ANAG", Table_Details_Righe & ".DF_ART = MA_ANAG.MA_COD")
            If P_JOIN_CLI Then P_SELECT_FROM = DBCreaJoin(P_SELECT_FROM, "AN_ANAG", Table & ".TF_CLIFAT = AN_ANAG.AN_COD")


            P_SELECT += "FROM " & P_SELECT_FROM


            ' Only rows in DaData..AData are read. The previous-year buckets filled in the loop
            ' therefore get values only when this range itself reaches back that far, such as a
            ' 24-month range.
            P_SELECT += " WHERE (TF_DATAFAT_ES BETWEEN " & CSQL([Global].Conv(DaData, VariantType.Date), ConvSQL.Data)
            P_SELECT += " AND " & CSQL([Global].Conv(AData, VariantType.Date), ConvSQL.Data) & ")"


            ' Solo quelli NON OMAGGIO
            P_SELECT += " AND " & Table_Details_Righe & ".DF_OMAGGIO <> " & CSQL(True, ConvSQL.Booleano)


            If CodCli <> "" Then
                P_SELECT += " AND FA_TFAT.TF_CLIFAT =  " & CSQL(CodCli, ConvSQL.Stringa)
                P_TITOLO += ", Cliente " & CSQL(CodCli, ConvSQL.Stringa)
            End If

            If CodArt <> "" Then
                P_SELECT += " AND " & Table_Details_Righe & ".DF_ART =  " & CSQL(CodArt, ConvSQL.Stringa)
                P_TITOLO += ", Art." & CSQL(CodArt, ConvSQL.Stringa)
            End If

            If Agente <> "" Then
                P_SELECT += " AND (" & Table & ".TF_AGENTE = " & CSQL(Agente, ConvSQL.Stringa)
                P_SELECT += " OR " & Table & ".TF_SUBAGENTE =  " & CSQL(Agente, ConvSQL.Stringa) & ") "
                P_TITOLO += ", Agente " & CSQL(Agente, ConvSQL.Stringa)
            End If

            If Zona <> "" Then
                P_SELECT += " AND AN_ANAG.AN_ZONA = " & CSQL(Zona, ConvSQL.Stringa)
                P_TITOLO += ", Zona " & CSQL(Zona, ConvSQL.Stringa)
            End If

            If Tipologia <> "" Then
                P_SELECT += " AND AN_ANAG.AN_TIPOLOGIA = " & CSQL(Tipologia, ConvSQL.Stringa)
                P_TITOLO += ", Tipologia " & CSQL(Tipologia, ConvSQL.Stringa)
            End If

            If AgenteInterno <> "" Then
                P_SELECT += " AND " & Table_Details_Righe & ".DF_DIPENDENTE  = " & CSQL(AgenteInterno, ConvSQL.Stringa)
                P_TITOLO += ", Agente Interno " & CSQL(AgenteInterno, ConvSQL.Stringa)
            End If

            If TipoArt <> "" Then
                P_SELECT += " AND MA_ANAG.MA_TIPO = " & CSQL(TipoArt, ConvSQL.Stringa)
            End If

            If Famiglia <> "" Then
                P_SELECT += " AND MA_ANAG.MA_FAMIGLIA = " & CSQL(Famiglia, ConvSQL.Stringa)
            End If

            If Categoria <> "" Then
                P_SELECT += " AND MA_ANAG.MA_CATEG = " & CSQL(Categoria, ConvSQL.Stringa)
            End If


            If ComandoSql <> "" Then
                P_SELECT = P_SELECT + " AND " + [Global].Conv(ComandoSql, VariantType.String) + " "
            End If


            P_SELECT += P_ORDERBY

            Dim nMesi As Long = Date_DiffMesi(DaData, AData)

            ' The aggregate groupings produce no description, so the code column widens to 200 and
            ' the description column gets width 0. Customer and per-article groupings keep both.
            Dim WidthValue As Integer = 110
            Dim WidthDescr As Integer = 100
            Dim WidhAllArt As Integer = 150
            Select Case GroupBy
                Case [Global].Traduci("Zona"), [Global].Traduci("Tipologia"), [Global].Traduci("Tipo Articolo"), [Global].Traduci("Famiglia"), [Global].Traduci("Categoria"), [Global].Traduci("Mese"), [Global].Traduci("Anno")
                    WidthDescr = 200
                    WidhAllArt = 0
            End Select


            If UC_ListWiew IsNot Nothing Then
                UC_ListWiew.SetControl(Nothing, False)

                ' The list-view column names match the DataTable columns added below, one for one,
                ' under the same options.
                UC_ListWiew.AddColumn("CODART", WidthDescr, "Codice")
                UC_ListWiew.AddColumn("DESCRART", WidhAllArt, "Descrizione")
                UC_ListWiew.AddColumn("IMPORTO", 110, "Importo", GetType(Double), True, , , , "{0:n2}")
                UC_ListWiew.AddColumn("QTA", 90, "Quantità", GetType(Single), True, , , , "{0:n2}")
                UC_ListWiew.AddColumn("PRMEDIO", 110, "Prezzo Medio", GetType(Double), True, , , , "{0:n2}")
                UC_ListWiew.AddColumn("PERCFATT", 60, "% Fatturato", GetType(Double), True, , , , "{0:n2}")
                If RiepilogoCommerciale Then
                    UC_ListWiew.AddColumn("ULTANNO", WidthValue, "Ultimo Anno", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("ULTMESE", 110, "Ultimo Mese", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("ANNOPREC", WidthValue, "Anno Prec.", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("ULTMESE_ANNOPREC", WidthValue, "Ult.Mese Anno Prec.", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("MESESUCC_ANNOPREC", WidthValue, "Mese Succ. Anno Prec.", GetType(Double), True, , , , "{0:n2}")
                End If

                If P_VALORIZZA_RIGA Then
                    UC_ListWiew.AddColumn("VALTOT", 110, "Valore Totale", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("VALUNIT", 110, "Valore Unitario", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("PERCRICAVO", 60, "% Ricavo", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("COMPUSATI", 140, "Totale Componenti Usati")
                    UC_ListWiew.AddColumn("COMPUSATI_PERPEZZO", 140, "Componenti Usati per pezzo")
                End If

                ' The columns are added from MESE12 down to MESE1. i = 12 gives m = -11, a header
                ' for the month eleven months before AData. i = 1 gives m = 0, AData's own month.
                ' Each header is the first three letters of the month name, a space and the year.
                If RiepilogoPerMese Then
                    For i As Integer = 12 To 1 Step -1
                        Dim m As Integer = (i - 1) * -1
                        Dim k As String = Mid(GetDescrizioneMese(Month(AData.AddMonths(m))), 1, 3) & " " & Year(AData.AddMonths(m))
                        ' A quantity statistic shows month columns as Single with no format
                        ' string. An amount statistic uses Double with two decimals. The DataTable
                        ' month columns below are Double either way.
                        If StatPerQta Then
                            UC_ListWiew.AddColumn("MESE" & i, WidthValue, k, GetType(Single), True, , , , "")
                        Else
                            UC_ListWiew.AddColumn("MESE" & i, WidthValue, k, GetType(Double), True, , , , "{0:n2}")
                        End If
                    Next
                End If

            End If


            ' DT must arrive without these column names, because DataColumnCollection.Add throws
            ' on a duplicate name, and the outer handler would then report the error and end the
            ' method.
            If DT IsNot Nothing Then
                DT.Columns.Add(New DataColumn("CODART", GetType(String)))
                DT.Columns.Add(New DataColumn("DESCRART", GetType(String)))
                DT.Columns.Add(New DataColumn("IMPORTO", GetType(Double)))
                DT.Columns.Add(New DataColumn("QTA", GetType(Single)))
                DT.Columns.Add(New DataColumn("PRMEDIO", GetType(Double)))
                DT.Columns.Add(New DataColumn("PERCFATT", GetType(Double)))

                If RiepilogoCommerciale Then
                    DT.Columns.Add(New DataColumn("ULTANNO", GetType(Double)))
                    DT.Columns.Add(New DataColumn("ULTMESE", GetType(Double)))
                    DT.Columns.Add(New DataColumn("ANNOPREC", GetType(Double)))
                    DT.Columns.Add(New DataColumn("ULTMESE_ANNOPREC", GetType(Double)))
                    DT.Columns.Add(New DataColumn("MESESUCC_ANNOPREC", GetType(Double)))
                End If


                If P_VALORIZZA_RIGA Then
                    DT.Columns.Add(New DataColumn("VALTOT", GetType(Double)))
                    DT.Columns.Add(New DataColumn("VALUNIT", GetType(Double)))
                    DT.Columns.Add(New DataColumn("PERCRICAVO", GetType(Double)))
                    DT.Columns.Add(New DataColumn("COMPUSATI", GetType(String)))
                    DT.Columns.Add(New DataColumn("COMPUSATI_PERPEZZO", GetType(String)))
                End If

                If RiepilogoPerMese Then
                    For i As Integer = 12 To 1 Step -1
                        DT.Columns.Add(New DataColumn("MESE" & i, GetType(Double)))
                    Next
                End If

            End If

            Dim myCursor As New DBReader(, , P_SELECT)

            ' Index 0 of Stat_Impo holds the group's total amount over every row read, whatever
            ' its date. Indexes 1 to 5 are the commercial summaries, and 11 to 34 are the monthly
            ' buckets.
            Const C_Valorizza_Righe As Integer = 0 ' Totale importi della riga


            While myCursor.Read

                ' Any failure inside one row skips only that row. The loop then continues with the
                ' next one.
                Try
                    Form.DoEvents()

                    ' Another process started in the window ends this one. The cursor closes and
                    ' the method returns without handing over the current group and without the
                    ' closing log entry.
                    If Window IsNot Nothing Then
                        Try
                            If InternalCounter <> Window.ProcessNumber Then
                                myCursor.Close()
                                Exit Sub
                            End If
                        Catch ex As Exception

                        End Try
                    End If

                    Dim DF_Prezzi As New GEA_Prezzi

                    DF_Prezzi.Prezzo = [Global].Conv(myCursor.FieldValue("DF_PREZZO"), VariantType.Double)
                    DF_Prezzi.Sc1 = [Global].Conv(myCursor.FieldValue("DF_SC1"), VariantType.Double)
                    DF_Prezzi.Sc2 = [Global].Conv(myCursor.FieldValue("DF_SC2"), VariantType.Double)
                    DF_Prezzi.Sc3 = [Global].Conv(myCursor.FieldValue("DF_SC3"), VariantType.Double)

                    Dim Qta As Double = [Global].Conv(myCursor.FieldValue("DF_QTA"), VariantType.Double)
                    ' For example, quantity 2 at a net unit price of -10 gives -20, and the
                    ' quantity becomes -2. A credit note at quantity 2 and price 10 then flips
                    ' both, giving amount -20 and quantity -2.
                    Dim Importo As Double = DF_Prezzi.Importo * Qta

                    If Importo < 0 And Qta > 0 Then
                        Qta = Qta * -1
                    End If

                    If Gea.IsNotaDiCredito([Global].Conv(myCursor.FieldValue("TF_TIPO"), VariantType.String)) Then
                        Qta *= -1
                        Importo *= -1
                    End If

                    ' Multiplying by zero keeps the row in the grouping, so it can still open a
                    ' new group, while it adds nothing to the totals.
                    If Gea.IsAutoFatturaFromTipo([Global].Conv(myCursor.FieldValue("TF_TIPO"), VariantType.String)) Then
                        Qta *= 0
                        Importo *= 0
                    End If

                    ' This date drives the month buckets below. For the month and year groupings,
                    ' it is also the date used to build the code.
                    Dim Data As Date = [Global].Conv(myCursor.FieldValue("TF_DATAFAT_ES"), VariantType.Date)

                    Dim NewCodice As String = ""
                    Dim NewDescr As String = ""
                    Select Case GroupBy
                        Case [Global].Traduci("Cliente")
                            NewCodice = [Global].Conv(myCursor.FieldValue(Table & ".TF_CLIFAT"), VariantType.String)
                            NewDescr = [Global].Conv(myCursor.FieldValue("AN_ANAG.AN_RAGSOC"), VariantType.String)
                        Case [Global].Traduci("Zona")
                            NewCodice = [Global].Conv(myCursor.FieldValue("AN_ANAG.AN_ZONA"), VariantType.String)

                        Case [Global].Traduci("Tipologia")
                            NewCodice = [Global].Conv(myCursor.FieldValue("AN_ANAG.AN_TIPOLOGIA"), VariantType.String)

                        Case [Global].Traduci("Tipo Articolo")
                            NewCodice = [Global].Conv(myCursor.FieldValue("MA_ANAG.MA_TIPO"), VariantType.String)

                        Case [Global].Traduci("Famiglia")
                            NewCodice = [Global].Conv(myCursor.FieldValue("MA_ANAG.MA_FAMIGLIA"), VariantType.String)

                        Case [Global].Traduci("Categoria")
                            NewCodice = [Global].Conv(myCursor.FieldValue("MA_ANAG.MA_CATEG"), VariantType.String)

                        Case [Global].Traduci("Mese")
                            Dim d As Date = [Global].Conv(myCursor.FieldValue(Table & ".TF_DATAFAT_ES"), VariantType.Date)
                            ' The month is not zero-padded. Month 3 gives "3/" followed by the
                            ' year. Date order keeps each month's rows together, so the group
                            ' break still works.
                            NewCodice = Month(d) & "/" & Year(Data)

                        Case [Global].Traduci("Anno")
                            Dim d As Date = [Global].Conv(myCursor.FieldValue(Table & ".TF_DATAFAT_ES"), VariantType.Date)
                            NewCodice = Year(Data)

                        Case Else
                            NewCodice = [Global].Conv(myCursor.FieldValue("DF_ART"), VariantType.String)
                            NewDescr = [Global].Conv(myCursor.FieldValue("DF_DESCRART"), VariantType.String)

                    End Select

                    ' Stat_Cod is not reset by this method, so the first row is compared with
                    ' whatever that field already holds. The row-adding call runs before the
                    ' fields are cleared, so it sees the previous group's totals.
                    If NewCodice <> Stat_Cod Then
                        UCWPF_SLV_Statistiche_Vendite_AggiungiRiga(UC_ListWiew, DT, DaData, AData, GroupBy, P_VALORIZZA_RIGA, StatPerQta, RiepilogoCommerciale, RiepilogoPerMese)
                        Stat_Cod = NewCodice
                        Stat_Desc = NewDescr
                        Stat_TotQta = 0
                        Stat_TotAcq = 0
                        ' Indexes 0 through 34 are cleared, which covers the total, the five
                        ' summaries and the 24 monthly buckets up to 10 + 24.
                        For x As Integer = 0 To 34
                            Stat_Impo(x) = 0
                            Stat_Qta(x) = 0
                        Next
                    End If

                    Stat_Impo(C_Valorizza_Righe) = Stat_Impo(C_Valorizza_Righe) + Importo
                    Stat_TotQta += Qta

                    ' The cost is looked up line by line through the article's valuation for the
                    ' same period, and is passed the signed quantity. A failed lookup leaves that
                    ' line's cost out of Stat_TotAcq, without notice.
                    If P_VALORIZZA_RIGA And Not GroupBy = [Global].Traduci("Articolo") Then
                        Try
                            Dim CodArticolo As String = [Global].Conv(myCursor.FieldValue("DF_ART"), VariantType.String)
                            Dim MyMaga As New Maga(CodArticolo)

                            Dim CostoAcq As Double = MyMaga.GetValore(P_VALORE_TIPO, DaData, AData, , , Qta, , Gea.ArrotondamentoPrezzi)
                            Stat_TotAcq += (CostoAcq)

                        Catch ex As Exception

                        End Try
                    End If

                    ' The +1 makes a month difference of 0 land in bucket 1. A difference of 0
                    ' fills indexes 1, 2 and 11. A difference of 11 gives 12 and fills 1, 5 and
                    ' 22. A difference of 12 gives 13 and fills 3, 4 and 23.
                    Dim nMesiReal As Long = Date_DiffMesi(Data, AData) + 1


                    ' ULTIMO ANNO
                    If nMesiReal >= 1 And nMesiReal <= 12 Then
                        Stat_Impo(1) = Stat_Impo(1) + Importo
                        Stat_Qta(1) = Stat_Qta(1) + Qta
                    End If


                    ' ULTIMO MESE
                    If nMesiReal = 1 Then
                        Stat_Impo(2) = Stat_Impo(2) + Importo
                        Stat_Qta(2) = Stat_Qta(2) + Qta
                    End If


                    ' ANNO PRECEDENTE
                    If nMesiReal >= 13 And nMesiReal <= 24 Then
                        Stat_Impo(3) = Stat_Impo(3) + Importo
                        Stat_Qta(3) = Stat_Qta(3) + Qta
                    End If

                    ' ULTIMO MESE ANNO PRECEDENTE
                    If nMesiReal = 13 Then
                        Stat_Impo(4) = Stat_Impo(4) + Importo
                        Stat_Qta(4) = Stat_Qta(4) + Qta
                    End If

                    ' MESE SUCCESSIVO ANNO PRECEDENTE
                    If nMesiReal = 12 Then
                        Stat_Impo(5) = Stat_Impo(5) + Importo
                        Stat_Qta(5) = Stat_Qta(5) + Qta
                    End If


                    ' Each of the 24 months from AData backwards gets its own slot at 10 +
                    ' nMesiReal, which is 11 to 34. Older rows still count in index 0 but in no
                    ' bucket.
                    If nMesiReal >= 1 And nMesiReal <= 24 Then
                        Stat_Impo(10 + nMesiReal) = Stat_Impo(10 + nMesiReal) + Importo
                        Stat_Qta(10 + nMesiReal) = Stat_Qta(10 + nMesiReal) + Qta
                    End If

                Catch ex As Exception

                End Try


            End While

            myCursor.Close()

            myCursor = Nothing

            ' Hands over the last group. It runs even when the query returned no rows, with the
            ' fields as they were left.
            UCWPF_SLV_Statistiche_Vendite_AggiungiRiga(UC_ListWiew, DT, DaData, AData, GroupBy, P_VALORIZZA_RIGA, StatPerQta, RiepilogoCommerciale, RiepilogoPerMese)

        Catch ex As Exception
            ' The error is reported under this page's name, and the method returns before the log
            ' entry below.
            ErroreGestito(NomePagina, "Statistiche Vendite", 0, ex.Message, Nothing)
            Exit Sub
        End Try

        ' Reached only when the loop ends normally. A process change or an error returns earlier.
        Dim aLog As New Log("Caricata ListView Statistiche.", LogType.Info)

    End Sub

#End Region

End Class
