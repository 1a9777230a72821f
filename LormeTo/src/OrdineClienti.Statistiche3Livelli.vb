Imports ClsB_Base

Partial Public Class OrdineClienti
    Inherits Documenti

    ''' <summary>
    ''' Builds a three-level order statistic: codes Cod1, Cod2 and Cod3 with current-period and
    ''' previous-year totals for amount and quantity. The rows are gathered in a keyed Collection
    ''' and then passed to Statistiche_3Livelli_CreaFile, whose result is returned. Returns False
    ''' for an unknown grouping, when a newer load starts or on any error.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Function Statistiche_3Livelli(ByVal NomeFile As String, _
                                         ByVal DaData As Date, _
                                         ByVal AData As Date, _
                                         ByVal GroupBy As String, _
                                         Optional ByVal CodCli As String = "", _
                                         Optional ByVal CodArt As String = "", _
                                         Optional ByVal Zona As String = "", _
                                         Optional ByVal Tipologia As String = "", _
                                         Optional ByVal TipoArt As String = "", _
                                         Optional ByVal Famiglia As String = "", _
                                         Optional ByVal Categoria As String = "", _
                                         Optional ByVal ComandoSql As String = "", _
                                         Optional ByVal Window As Object = Nothing) As Boolean
        Try

            '########################
            Dim Counter As Integer = 0
            Try
                ' Window is late-bound. The ProcessNumber taken here is compared inside the read
                ' loop, so the load stops once the window starts a newer one. If Window has no
                ' such member, Counter stays 0.
                If Window IsNot Nothing Then Counter = Window.ProcessNumber
            Catch ex As Exception

            End Try
            '########################

            Dim DataComp As String = ""
            ' M1 and M2 both become month grouping and differ only in DataComp. With "AC" the
            ' article is level 2 and the client level 3. With "CA" the client is level 2 and the
            ' article level 3.
            Select Case GroupBy
                Case "M1"
                    GroupBy = Traduci("Mese")
                    DataComp = "AC"
                Case "M2"
                    GroupBy = Traduci("Mese")
                    DataComp = "CA"
            End Select

            Dim Titolo As String = "Statistiche Ordini"
            Dim SQLCommand As String = "SELECT "
            Dim SQLSort As String = ""
            ' Each case picks the first SELECT column, the ORDER BY and DataComp for the grouping.
            ' The month case keeps the DataComp set above. If GroupBy already equals
            ' Traduci("Mese"), DataComp stays "" and the month case falls to the
            ' article-then-client order.
            Select Case GroupBy
                Case Traduci("Zona")
                    SQLCommand += "" & _
                        "AN_ANAG.AN_ZONA, "
                    SQLSort = "" & _
                         " ORDER BY " & _
                            "AN_ANAG.AN_ZONA, " & _
                            "AN_ANAG.AN_COD, " & _
                            "MA_ANAG.MA_COD "
                    Titolo &= " per " & Traduci("Zona")
                    DataComp = "CA"
                Case Traduci("Tipologia")
                    SQLCommand += "" & _
                        "AN_ANAG.AN_TIPOLOGIA, "
                    SQLSort = "" & _
                         " ORDER BY " & _
                            "AN_ANAG.AN_TIPOLOGIA, " & _
                            "AN_ANAG.AN_COD, " & _
                            "MA_ANAG.MA_COD "
                    Titolo &= " per " & Traduci("Tipologia")
                    DataComp = "CA"
                Case Traduci("Tipo Articolo")
                    SQLCommand += "" & _
                        "MA_ANAG.MA_TIPO, "
                    SQLSort = "" & _
                         " ORDER BY " & _
                            "MA_ANAG.MA_TIPO, " & _
                            "MA_ANAG.MA_COD, " & _
                            "AN_ANAG.AN_COD "
                    Titolo &= " per " & Traduci("Tipo Articolo")
                    DataComp = "AC"
                Case Traduci("Famiglia")
                    SQLCommand += "" & _
                        "MA_ANAG.MA_FAMIGLIA, "
                    SQLSort = "" & _
                         " ORDER BY " & _
                            "MA_ANAG.MA_FAMIGLIA, " & _
                            "MA_ANAG.MA_COD, " & _
                            "AN_ANAG.AN_COD "
                    Titolo &= " per " & Traduci("Famiglia")
                    DataComp = "AC"
                Case Traduci("Categoria")
                    SQLCommand += "" & _
                        "MA_ANAG.MA_CATEG, "
                    SQLSort = "" & _
                         " ORDER BY " & _
                            "MA_ANAG.MA_CATEG, " & _
                            "MA_ANAG.MA_COD, " & _
                            "AN_ANAG.AN_COD "
                    Titolo &= " per " & Traduci("Categoria")
                    DataComp = "AC"
                Case Traduci("Mese")
                    SQLCommand += "" & _
                        "" & Table & ".TO_DATAORD as DATAFAT, "
                    Select Case DataComp
                        Case "CA"
                            SQLSort = "" & _
                                 " ORDER BY " & _
                                    "" & Table & ".TO_DATAORD, " & _
                                    "AN_ANAG.AN_COD, " & _
                                    "MA_ANAG.MA_COD "
                        Case Else
                            SQLSort = "" & _
                                 " ORDER BY " & _
                                    "" & Table & ".TO_DATAORD, " & _
                                    "MA_ANAG.MA_COD, " & _
                                    "AN_ANAG.AN_COD "
                    End Select
                    Titolo &= " per " & Traduci("Mese")
                ' A grouping not listed here ends the call before any query is run or file is
                ' created.
                Case Else
                    Return False
            End Select
            ' These columns are read in the loop for every grouping. The grouping column selected
            ' above is read only by the case that matches GroupBy.
            SQLCommand += "" & _
                    "" & Table & ".TO_CLIFAT, " & _
                    "AN_ANAG.AN_RAGSOC, " & _
                    "" & Table_Details_Righe & ".DO_ART, " & _
                    "MA_ANAG.MA_DESCRI, " & _
                    "" & Table_Details_Righe & ".DO_QTA, " & _
                    "" & Table_Details_Righe & ".DO_PREZZO, " & _
                    "" & Table_Details_Righe & ".DO_SC1, " & _
                    "" & Table_Details_Righe & ".DO_SC2, " & _
                    "" & Table_Details_Righe & ".DO_SC3, " & _
                    "" & Table & ".TO_DATAORD, " & _
                    "" & Table & ".TO_TIPO "

            ' Order lines are the base table. Each line joins its order header on the number, its
            ' article on DO_ART and the invoiced customer on TO_CLIFAT.
            Dim Join As String = Table_Details_Righe
            Join = DBCreaJoin(Join, Table, "" & Table_Details_Righe & ".DO_NUMERO = " & Table & ".TO_NUMERO")
            Join = DBCreaJoin(Join, "MA_ANAG", "" & Table_Details_Righe & ".DO_ART = MA_ANAG.MA_COD")
            Join = DBCreaJoin(Join, "AN_ANAG", "" & Table & ".TO_CLIFAT = AN_ANAG.AN_COD")

            SQLCommand += "" & _
                    "FROM " & Join
            ' The range starts one year before DaData so that previous-year lines are also read.
            ' Example: DaData 1 Jan 2024 and AData 31 Mar 2024 query 1 Jan 2023 to 31 Mar 2024.
            ' Lines from Apr to Dec 2023 fall in neither period and are dropped below.
            SQLCommand += "" & _
                " WHERE " & _
                    "(TO_DATAORD BETWEEN " & CSQL(Conv(DaData.AddYears(-1), VariantType.Date), ConvSQL.Data) & " AND " & CSQL(Conv(AData, VariantType.Date), ConvSQL.Data) & ")"

            ' Only the customer, article, zone and tipologia filters are added to Titolo. The
            ' three article filters further down change the query only.
            If CodCli <> "" Then
                SQLCommand += "" & _
                        " AND " & Table & ".TO_CLIFAT = " & " " & CSQL(CodCli)
                Titolo &= ", Cliente " & CSQL(CodCli)
            End If

            If CodArt <> "" Then
                SQLCommand += "" & _
                        " AND " & Table_Details_Righe & ".DO_ART = " & " " & CSQL(CodArt)
                Titolo &= ", Art." & CSQL(CodArt)
            End If

            If Zona <> "" Then
                SQLCommand += "" & _
                        " AND AN_ANAG.AN_ZONA = " & CSQL(Zona) & ""
                Titolo &= ", Zona " & CSQL(Zona)
            End If

            If Tipologia <> "" Then
                SQLCommand += "" & _
                        " AND AN_ANAG.AN_TIPOLOGIA = " & CSQL(Tipologia) & ""
                Titolo &= ", Tipologia " & CSQL(Tipologia)
            End If

            If TipoArt <> "" Then
                SQLCommand += "" & _
                        " AND MA_ANAG.MA_TIPO = " & CSQL(TipoArt) & ""
            End If

            If Famiglia <> "" Then
                SQLCommand += "" & _
                        " AND MA_ANAG.MA_FAMIGLIA = " & CSQL(Famiglia) & ""
            End If

            If Categoria <> "" Then
                SQLCommand += "" & _
                        " AND MA_ANAG.MA_CATEG = " & CSQL(Categoria) & ""
            End If

            ' ComandoSql is appended after AND without parentheses, so it must be a complete
            ' condition on its own.
            If ComandoSql <> "" Then
                SQLCommand += " AND " & Conv(ComandoSql, VariantType.String) & " "
            End If

            ' The sort goes last because it follows every WHERE condition.
            SQLCommand += "" & _
                SQLSort

            ' Items holds one Documenti_Statistiche_3Liv per distinct Cod1, Cod2 and Cod3
            ' combination, keyed by the ID built below.
            Dim Items As New Collection
            ClearCollection(Items)

            Dim DataDB As New DBReader(Nothing, Nothing, SQLCommand, False, Nothing, True)

            ' An error on one row skips only that row. Totals already added to Items stay.
            Do While DataDB.Read
                Try

                    '########################
                    DoEvents()
                    Try
                        ' A changed ProcessNumber means a newer load has started. The reader is
                        ' closed and False is returned without creating the file. DoEvents above
                        ' is what lets that newer load start during this loop.
                        If Window IsNot Nothing Then If Counter <> Window.ProcessNumber Then DataDB.Close() : Return False
                    Catch ex As Exception

                    End Try
                    '########################

                    Try
                        Dim Prz As New GEA_Prezzi
                        Prz.Prezzo = CDbl(Conv(DataDB.FieldValue("DO_PREZZO"), VariantType.Double))
                        Prz.Sc1 = CSng(Conv(DataDB.FieldValue("DO_SC1"), VariantType.Double))
                        Prz.Sc2 = CSng(Conv(DataDB.FieldValue("DO_SC2"), VariantType.Double))
                        Prz.Sc3 = CSng(Conv(DataDB.FieldValue("DO_SC3"), VariantType.Double))
                        Dim Qta As Double = CDbl(Conv(DataDB.FieldValue("DO_QTA"), VariantType.Double))
                        ' The amount is the discounted unit price from Prz.Importo times the
                        ' quantity.
                        Dim Impo As Double = Prz.Importo * Qta

                        'Se qta < 0 allora per simulare un reso e' negativo
                        If Impo < 0 And Qta > 0 Then Qta *= -1
                        'Se tipo e' NC allora per simulare un reso e' negativo
                        If IsNotaDiCredito(Conv(DataDB.FieldValue("TO_TIPO"), VariantType.String)) Then
                            ' A credit note reverses both sign values after the adjustment above.
                            ' Example: a credit-note line for 2 at 10.00 gives Impo −20 and Qta
                            ' −2.
                            Qta *= -1
                            Impo *= -1
                        End If

                        Dim DataFa As Date = Conv(DataDB.FieldValue("TO_DATAORD"), VariantType.Date)
                        Dim CliFat As String = Conv(DataDB.FieldValue("TO_CLIFAT"), VariantType.String)
                        Dim CodArtTestata As String = Conv(DataDB.FieldValue("DO_ART"), VariantType.String)
                        Dim RagSocTestata As String = Conv(DataDB.FieldValue("AN_ANAG.AN_RAGSOC"), VariantType.String)
                        Dim DescrizioneTestata As String = Conv(DataDB.FieldValue("MA_ANAG.MA_DESCRI"), VariantType.String)
                        ' MeseTestata holds the month number through ConvNSConZero with width 2,
                        ' then the month description, and no year. So the same month of both years
                        ' falls into one row, split between the AA and AP totals.
                        Dim MeseTestata As String = ConvNSConZero(DataFa.Month, 2) & " " & GetDescrizioneMese(DataFa.Month)
                        Dim Cod1 As String = ""
                        Dim Cod2 As String = ""
                        Dim Desc2 As String = ""
                        Dim Cod3 As String = ""
                        Dim Desc3 As String = ""

                        ' The client groupings (Zona, Tipologia) put the customer at level 2 and
                        ' the article at level 3. The article groupings (Tipo Articolo, Famiglia,
                        ' Categoria) reverse that. A GroupBy matching no case leaves all codes "",
                        ' and the loop only runs for accepted groupings.
                        Select Case GroupBy
                            Case Traduci("Zona")
                                Cod1 = Conv(DataDB.FieldValue("AN_ANAG.AN_ZONA"), VariantType.String)
                                Cod2 = CliFat
                                Desc2 = RagSocTestata
                                Cod3 = CodArtTestata
                                Desc3 = DescrizioneTestata
                            Case Traduci("Tipologia")
                                Cod1 = Conv(DataDB.FieldValue("AN_ANAG.AN_TIPOLOGIA"), VariantType.String)
                                Cod2 = CliFat
                                Desc2 = RagSocTestata
                                Cod3 = CodArtTestata
                                Desc3 = DescrizioneTestata
                            Case Traduci("Tipo Articolo")
                                Cod1 = Conv(DataDB.FieldValue("MA_ANAG.MA_TIPO"), VariantType.String)
                                Cod2 = CodArtTestata
                                Desc2 = DescrizioneTestata
                                Cod3 = CliFat
                                Desc3 = RagSocTestata
                            Case Traduci("Famiglia")
                                Cod1 = Conv(DataDB.FieldValue("MA_ANAG.MA_FAMIGLIA"), VariantType.String)
                                Cod2 = CodArtTestata
                                Desc2 = DescrizioneTestata
                                Cod3 = CliFat
                                Desc3 = RagSocTestata
                            Case Traduci("Categoria")
                                Cod1 = Conv(DataDB.FieldValue("MA_ANAG.MA_CATEG"), VariantType.String)
                                Cod2 = CodArtTestata
                                Desc2 = DescrizioneTestata
                                Cod3 = CliFat
                                Desc3 = RagSocTestata
                            Case Traduci("Mese")
                                Cod1 = Conv(MeseTestata, VariantType.String)
                                Select Case DataComp
                                    Case "CA"
                                        Cod2 = CliFat
                                        Desc2 = RagSocTestata
                                        Cod3 = CodArtTestata
                                        Desc3 = DescrizioneTestata
                                    Case Else
                                        Cod2 = CodArtTestata
                                        Desc2 = DescrizioneTestata
                                        Cod3 = CliFat
                                        Desc3 = RagSocTestata
                                End Select
                        End Select

                        'Determina se e' anno corrente o precedente
                        Dim AnnoCorrente As Boolean = False
                        ' Both tests are inclusive. A date can match both only when the range
                        ' spans more than a year. Example: DaData 1 Jan 2023 and AData 30 Jun 2024
                        ' make a line from Mar 2023 count in both AA and AP.
                        Dim AnnoPrecedente As Boolean = False

                        ' The current period is DaData to AData as passed.
                        If Conv(DataFa, VariantType.Date) >= Conv(DaData, VariantType.Date) And _
                            Conv(DataFa, VariantType.Date) <= Conv(AData, VariantType.Date) Then
                            AnnoCorrente = True
                        End If

                        ' The previous period is the same range moved back one year.
                        If Conv(DataFa, VariantType.Date) >= Conv(DaData.AddYears(-1), VariantType.Date) And _
                            Conv(DataFa, VariantType.Date) <= Conv(AData.AddYears(-1), VariantType.Date) Then
                            AnnoPrecedente = True
                        End If

                        ' Lines outside both periods are read but add nothing.
                        If AnnoCorrente Or AnnoPrecedente Then
                            Try
                                Dim RowStat As New Documenti_Statistiche_3Liv
                                RowStat.SetDefault()
                                RowStat.Cod1 = Cod1
                                RowStat.Cod2 = Cod2
                                RowStat.Desc2 = Desc2
                                RowStat.Cod3 = Cod3
                                RowStat.Desc3 = Desc3

                                ' Each code is brought to 20 characters before joining. "AB"+"C"
                                ' and "A"+"BC" therefore give different keys.
                                Dim ID As String = ConvSSFixedLength(Cod1, 20, False) & _
                                                    ConvSSFixedLength(Cod2, 20, False) & _
                                                    ConvSSFixedLength(Cod3, 20, False)
                                ' An existing row is taken out and added back with the same key
                                ' after its totals are updated. Collection.Add throws on a key
                                ' already present, so the removal must come first. The re-add also
                                ' moves the row to the end, so Items follows the order rows were
                                ' last updated, not the ORDER BY.
                                If Items.Contains(ID) Then
                                    RowStat = Items(ID)
                                    Items.Remove(ID)
                                End If

                                ' A line in both periods adds its amount and quantity to both
                                ' pairs of totals.
                                If AnnoCorrente Then
                                    RowStat.ImpoAA += Impo
                                    RowStat.QtaAA += Qta
                                End If

                                If AnnoPrecedente Then
                                    RowStat.ImpoAP += Impo
                                    RowStat.QtaAP += Qta
                                End If

                                ' A new row starts from the values SetDefault gives, plus this
                                ' line's totals.
                                Items.Add(RowStat, ID)

                            Catch ex As Exception

                            End Try
                        End If

                    Catch ex As Exception

                    End Try


                Catch ex As Exception

                End Try
            Loop
            ' The reader is closed only on the normal path here or on the abort above. An
            ' exception that escapes the loop goes to the outer handler.
            DataDB.Close()
            DataDB = Nothing

            ' GroupBy has been replaced by the Traduci value for M1 and M2. DataComp tells the
            ' file writer which of levels 2 and 3 is the client and which is the article.
            Dim ret As Boolean = Statistiche_3Livelli_CreaFile(NomeFile, _
                                                        DaData, _
                                                        AData, _
                                                        GroupBy, _
                                                        DataComp, _
                                                        Items)

            Return ret


        Catch ex As Exception
            ' Any failure while building or reading the query returns False, and no file is
            ' created.
            Return False
        End Try
    End Function

End Class
