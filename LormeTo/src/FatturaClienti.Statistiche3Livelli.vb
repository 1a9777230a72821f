' Builds a three-level invoiced-sales statistic that compares a requested date range with the same
' range one year earlier, and prints a CONAI totals block. Statistiche_3Livelli assembles one SQL
' query over invoice detail rows joined to invoice header, article and customer tables. It turns
' each row into a signed amount and quantity and accumulates them into a Collection keyed by three
' fixed-width codes. It then passes that Collection to Statistiche_3Livelli_CreaFile.
' StampaRiepConai_Totali prints and then zeroes the shared StaConai_Tot_ accumulators, so each
' call closes one group and starts the next from zero.
Imports System.Web
Imports ClsB_Base
Imports ClsB_BaseUC
Imports System.ServiceModel


Partial Public Class FatturaClienti
    Inherits Documenti



    ''' <summary>
    ''' Writes a dashed separator, then one totals row for the current group, then a blank line, all
    ''' through late-bound calls to Printer.AddRow.
    ''' </summary>
    Private Sub StampaRiepConai_Totali(ByVal Printer As Object)
        Dim Row As String

        ' When the CONAI amount is zero nothing is printed and none of the three accumulators is
        ' reset, so weight and contribution totals carry into the next group.
        If StaConai_Tot_ImpConai = 0 Then Exit Sub


        Row = ""
        ' 82 blank characters push the dashes under the three 13-character numeric columns that
        ' follow.
        Row = Row & ConvSSFixedLength(CStr(Conv("", VariantType.String)), 82)
        'INSERISCO LINEA SEPARAZIONE
        Row = Row & ConvSSFixedLength("-------------", 13)
        Row = Row & ConvSSFixedLength("-------------", 13)
        Row = Row & ConvSSFixedLength("-------------", 13)
        Printer.AddRow(Row)


        Row = ""
        ' 52 blanks plus the 30-character label add up to 82, so the label ends exactly where the
        ' numeric columns start.
        Row = Row & ConvSSFixedLength(CStr(Conv("", VariantType.String)), 82 - 30)
        Row = Row & ConvSSFixedLength(CStr(Conv("Totale " & StaConai_OldTipo, VariantType.String)), 30)
        ' Weight is printed with no decimals and both amounts with two, each right in a
        ' 13-character column.
        Row = Row & ConvNSFormat(StaConai_Tot_PESOTOT, 0, 13)
        Row = Row & ConvNSFormat(StaConai_Tot_ImpConai, 2, 13)
        Row = Row & ConvNSFormat(StaConai_Tot_TOTCONTRCONAI, 2, 13)

        Printer.AddRow(Row)

        Printer.AddRow("")

        ' Resetting here is what makes the totals per group instead of running totals.
        StaConai_Tot_PESOTOT = 0
        StaConai_Tot_ImpConai = 0
        StaConai_Tot_TOTCONTRCONAI = 0
    End Sub


    ''' <summary>
    ''' Returns False for an unknown GroupBy, when the Window's ProcessNumber changes during the
    ''' read, or on any unhandled error; otherwise returns whatever the file builder returns.
    ''' GroupBy is compared with translated labels, so callers pass the Traduci text, except for the
    ''' codes M1 and M2.
    ''' </summary>
    <CLSCompliant(False)> _
     Public Function Statistiche_3Livelli(ByVal NomeFile As String, ByVal DaData As Date, ByVal AData As Date, ByVal GroupBy As String, _
                            Optional ByVal CodCli As String = "", Optional ByVal CodArt As String = "", Optional ByVal Agente As String = "", _
                            Optional ByVal Zona As String = "", Optional ByVal Tipologia As String = "", _
                            Optional ByVal TipoArt As String = "", Optional ByVal Famiglia As String = "", Optional ByVal Categoria As String = "", _
                            Optional ByVal AgenteInterno As String = "", Optional ByVal ComandoSql As String = "", _
                            Optional ByVal Window As Object = Nothing) As Boolean
        Try
            ' Snapshot of the window's process number; the read loop compares against it to
            ' abandon the run when it changes. Errors from the late-bound access are ignored.
            Dim ProcCount As Integer = 0
            Try
                If Not Window Is Nothing Then
                    ProcCount = Window.ProcessNumber
                End If
            Catch ex As Exception

            End Try

            'se ho due valori anziche' uno...
            Dim AutoCalcolaCumulativi As String = ""
            ' M1 and M2 both mean monthly grouping; AC makes article the second level and customer
            ' the third, CA the reverse.
            Select Case GroupBy
                Case "M1"
                    GroupBy = Traduci("Mese")
                    AutoCalcolaCumulativi = "AC"
                Case "M2"
                    GroupBy = Traduci("Mese")
                    AutoCalcolaCumulativi = "CA"
            End Select


            Dim Titolo As String
            Dim Row As String
            Dim SelectSQL As String
            Dim OrderSQL As String

            Dim DBC As String

            Dim Liv1 As String
            Dim Liv2 As String
            Dim Liv3 As String
            Dim ImpoArt As Double
            Dim ImpoRidArt As Double
            Dim QtaArt As Double
            Dim DataFat As Date
            Dim CliFat As String
            Dim CodArt1 As String
            Dim DescArt As String
            Dim DescCli As String
            Dim MeseStr As String
            Dim AppoPrezzi As GEA_Prezzi


            Dim MeseInCorso As Boolean
            Dim AnnoPrecInCorso As Boolean
            Dim NomePrec As String
            Dim CodPrec As String

            Titolo = "Statistiche Fatturato"

            SelectSQL = "SELECT "

            OrderSQL = ""

            'GROUPBY, ORDER BY E STAMPA PRIMA CHIAVE LIV2
            Select Case GroupBy
                ' Each case adds the first-level column to the SELECT, and the ORDER BY keeps rows
                ' sharing first and second level adjacent; the AC/CA value set here is also handed
                ' to the file builder.
                Case Traduci("Zona")
                    SelectSQL = SelectSQL & "AN_ANAG.AN_ZONA, "
                    OrderSQL = " ORDER BY AN_ANAG.AN_ZONA, AN_ANAG.AN_COD, MA_ANAG.MA_COD "
                    Titolo = Titolo & " per " & Traduci("Zona")

                    AutoCalcolaCumulativi = "CA"
                Case Traduci("Tipologia")
                    SelectSQL = SelectSQL & "AN_ANAG.AN_TIPOLOGIA, "
                    OrderSQL = " ORDER BY AN_ANAG.AN_TIPOLOGIA, AN_ANAG.AN_COD, MA_ANAG.MA_COD "
                    Titolo = Titolo & " per " & Traduci("Tipologia")

                    AutoCalcolaCumulativi = "CA"

                Case Traduci("Tipo Articolo")
                    SelectSQL = SelectSQL & "MA_ANAG.MA_TIPO, "
                    OrderSQL = " ORDER BY MA_ANAG.MA_TIPO, MA_ANAG.MA_COD, AN_ANAG.AN_COD "
                    Titolo = Titolo & " per " & Traduci("Tipo Articolo")

                    AutoCalcolaCumulativi = "AC"

                Case Traduci("Famiglia")
                    SelectSQL = SelectSQL & "MA_ANAG.MA_FAMIGLIA, "
                    OrderSQL = " ORDER BY MA_ANAG.MA_FAMIGLIA, MA_ANAG.MA_COD, AN_ANAG.AN_COD "
                    Titolo = Titolo & " per " & Traduci("Famiglia")

                    AutoCalcolaCumulativi = "AC"

                Case Traduci("Categoria")
                    SelectSQL = SelectSQL & "MA_ANAG.MA_CATEG, "
                    OrderSQL = " ORDER BY MA_ANAG.MA_CATEG, MA_ANAG.MA_COD, AN_ANAG.AN_COD "
                    Titolo = Titolo & " per " & Traduci("Categoria")

                    AutoCalcolaCumulativi = "AC"

                Case Traduci("Mese")
                    ' Monthly grouping orders by full invoice date, so rows for one month arrive
                    ' sorted by day rather than by customer or article.
                    SelectSQL = SelectSQL & Table & ".TF_DATAFAT_ES as DATAFAT, "

                    If AutoCalcolaCumulativi = "CA" Then
                        OrderSQL = " ORDER BY " & Table & ".TF_DATAFAT_ES, AN_ANAG.AN_COD, MA_ANAG.MA_COD "
                    Else
                        OrderSQL = " ORDER BY " & Table & ".TF_DATAFAT_ES, MA_ANAG.MA_COD, AN_ANAG.AN_COD "
                    End If


                    Titolo = Titolo & " per " & Traduci("Mese")
                Case Else
                    ' Any other grouping value ends the function before a query is run.
                    Return False
            End Select


            SelectSQL = SelectSQL & Table & ".TF_CLIFAT, "
            SelectSQL = SelectSQL & "AN_ANAG.AN_RAGSOC, "

            SelectSQL = SelectSQL & Table_Details_Righe & ".DF_ART, "
            SelectSQL = SelectSQL & "MA_ANAG.MA_DESCRI, "
            SelectSQL = SelectSQL & Table_Details_Righe & ".DF_QTA, "
            SelectSQL = SelectSQL & Table_Details_Righe & ".DF_PREZZO, "
            SelectSQL = SelectSQL & Table_Details_Righe & ".DF_SC1, "
            SelectSQL = SelectSQL & Table_Details_Righe & ".DF_SC2, "
            SelectSQL = SelectSQL & Table_Details_Righe & ".DF_SC3, "
            SelectSQL = SelectSQL & Table & ".TF_DATAFAT_ES, "
            SelectSQL = SelectSQL & Table & ".TF_TIPO "


            DBC = Table_Details_Righe
            ' Every detail row is joined to its invoice header, its article and its customer.
            DBC = DBCreaJoin(DBC, "FA_TFAT", Table_Details_Righe & ".DF_NUMERO = FA_TFAT.TF_NUMERO")
            DBC = DBCreaJoin(DBC, "MA_ANAG", Table_Details_Righe & ".DF_ART = MA_ANAG.MA_COD")
            DBC = DBCreaJoin(DBC, "AN_ANAG", Table & ".TF_CLIFAT = AN_ANAG.AN_COD")

            SelectSQL = SelectSQL & "FROM " & DBC

            ' The lower bound is moved back one year so that previous-year rows are fetched in the
            ' same query; a range of 1 March to 31 May fetches from 1 March of the prior year to
            ' 31 May.
            SelectSQL = SelectSQL & " WHERE (TF_DATAFAT_ES BETWEEN " & CSQL(Conv(DaData.AddYears(-1), VariantType.Date), ConvSQL.Date)
            SelectSQL = SelectSQL & " AND " & CSQL(Conv(AData, VariantType.Date), ConvSQL.Date) & ")"

            ' Free-gift lines are excluded from the statistic.
            SelectSQL = SelectSQL & " AND " & Table_Details_Righe & ".DF_OMAGGIO <>  " & CSQL(True, ConvSQL.Boolean)

            If CodCli <> "" Then
                ' Each optional filter is added only when its argument is non-empty, and each adds
                ' one more AND condition.
                SelectSQL = SelectSQL & " AND FA_TFAT.TF_CLIFAT =  " & CSQL(CodCli, ConvSQL.String)
                Titolo = Titolo & ", Cliente " & CSQL(CodCli, ConvSQL.String)
            End If

            If CodArt <> "" Then
                SelectSQL = SelectSQL & " AND " & Table_Details_Righe & ".DF_ART =  " & CSQL(CodArt, ConvSQL.String)
                Titolo = Titolo & ", Art." & CSQL(CodArt, ConvSQL.String)
            End If

            If Agente <> "" Then
                SelectSQL = SelectSQL & " AND (" & Table & ".TF_AGENTE = " & CSQL(Agente, ConvSQL.String) & " OR "
                SelectSQL = SelectSQL & Table & ".TF_SUBAGENTE =  " & CSQL(Agente, ConvSQL.String) & ") "
                Titolo = Titolo & ", Agente " & CSQL(Agente, ConvSQL.String)
            End If

            If Zona <> "" Then
                SelectSQL = SelectSQL & " AND AN_ANAG.AN_ZONA = " & CSQL(Zona, ConvSQL.String)
                Titolo = Titolo & ", Zona " & CSQL(Zona, ConvSQL.String)
            End If

            If Tipologia <> "" Then
                SelectSQL = SelectSQL & " AND AN_ANAG.AN_TIPOLOGIA = " & CSQL(Tipologia, ConvSQL.String)
                Titolo = Titolo & ", Tipologia " & CSQL(Tipologia, ConvSQL.String)
            End If

            If AgenteInterno <> "" Then
                SelectSQL = SelectSQL & " AND " & Table_Details_Righe & ".DF_DIPENDENTE  = " & CSQL(AgenteInterno, ConvSQL.String)
                Titolo = Titolo & ", Agente Interno " & CSQL(AgenteInterno, ConvSQL.String)
            End If


            If TipoArt <> "" Then
                SelectSQL = SelectSQL & " AND MA_ANAG.MA_TIPO = " & CSQL(TipoArt, ConvSQL.String)
            End If

            If Famiglia <> "" Then
                SelectSQL = SelectSQL & " AND MA_ANAG.MA_FAMIGLIA = " & CSQL(Famiglia, ConvSQL.String)
            End If

            If Categoria <> "" Then
                SelectSQL = SelectSQL & " AND MA_ANAG.MA_CATEG = " & CSQL(Categoria, ConvSQL.String)
            End If

            If ComandoSql <> "" Then
                ' ComandoSql is appended as written, as one more AND condition.
                SelectSQL = SelectSQL + " AND " + Conv(ComandoSql, VariantType.String) + " "
            End If


            'ORDER BY
            SelectSQL = SelectSQL & OrderSQL


            Dim Stats As New Collection
            Dim DBR As DBReader


            ' Starts the accumulator empty; entries are keyed by the 60-character code built for
            ' each row.
            ClearCollection(Stats)
            'ESEGUO QUERY
            DBR = New DBReader(, , SelectSQL)
            Do While DBR.Read

                Try

                    ' Lets the UI process events during a long read, which is also how the
                    ' window's process number can change mid-loop.
                    Form.DoEvents()

                    Try
                        If Not Window Is Nothing Then
                            ' A changed process number means the run was superseded; the reader is
                            ' closed before returning False.
                            If ProcCount <> Window.ProcessNumber Then
                                DBR.Close()
                                Return False
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    Try

                        ' The net unit amount comes from AppoPrezzi.Importo using price and the
                        ' three discounts, and is then multiplied by quantity.
                        AppoPrezzi = New GEA_Prezzi
                        AppoPrezzi.Prezzo = Conv(DBR.FieldValue("DF_PREZZO"), VariantType.Double)
                        AppoPrezzi.Sc1 = Conv(DBR.FieldValue("DF_SC1"), VariantType.Double)
                        AppoPrezzi.Sc2 = Conv(DBR.FieldValue("DF_SC2"), VariantType.Double)
                        AppoPrezzi.Sc3 = Conv(DBR.FieldValue("DF_SC3"), VariantType.Double)
                        QtaArt = Conv(DBR.FieldValue("DF_QTA"), VariantType.Double)
                        ImpoArt = AppoPrezzi.Importo * QtaArt


                        ' Makes quantity follow the sign of the amount: price -10 with quantity 3
                        ' gives amount -30 and quantity -3.
                        If ImpoArt < 0 And QtaArt > 0 Then QtaArt = QtaArt * -1
                        ' Credit notes flip both signs, so 30 and 3 become -30 and -3 and reduce
                        ' the totals.
                        If IsNotaDiCredito(CStr(Conv(DBR.FieldValue("TF_TIPO"), VariantType.String))) Then
                            QtaArt = QtaArt * -1
                            ImpoArt = ImpoArt * -1
                        End If
                        ' Self-invoices are zeroed rather than skipped, so they can still create
                        ' an entry holding zero.
                        If IsAutoFatturaFromTipo(CStr(Conv(DBR.FieldValue("TF_TIPO"), VariantType.String))) Then
                            QtaArt = QtaArt * 0
                            ImpoArt = ImpoArt * 0
                        End If


                        DataFat = CDate(Conv(DBR.FieldValue("TF_DATAFAT_ES"), VariantType.Date))

                        CliFat = CStr(Conv(DBR.FieldValue("TF_CLIFAT"), VariantType.String))

                        CodArt1 = CStr(Conv(DBR.FieldValue("DF_ART"), VariantType.String))

                        ' Fields are read with table-qualified names here but unqualified names
                        ' above.
                        DescCli = CStr(Conv(DBR.FieldValue("AN_ANAG.AN_RAGSOC"), VariantType.String))
                        DescArt = CStr(Conv(DBR.FieldValue("MA_ANAG.MA_DESCRI"), VariantType.String))

                        ' Builds the monthly key as two-digit month plus month name, for example
                        ' "03" followed by the description; it carries no year, so the same month
                        ' in both years shares one entry.
                        MeseStr = ConvNSConZero(DataFat.Month, 2) & " " & GetDescrizioneMese(DataFat.Month)

                        Liv1 = ""
                        Liv2 = ""
                        NomePrec = ""
                        CodPrec = ""
                        Liv3 = ""

                        ' Liv1 is the grouping key; Liv2 and CodPrec, the other two key parts, are
                        ' customer and article codes in the order the grouping needs, while
                        ' NomePrec and Liv3 carry their descriptions.
                        Select Case GroupBy
                            Case Traduci("Zona")
                                Liv1 = CStr(Conv(DBR.FieldValue("AN_ANAG.AN_ZONA"), VariantType.String))
                                Liv2 = CliFat
                                NomePrec = DescCli
                                CodPrec = CodArt1
                                Liv3 = DescArt
                            Case Traduci("Tipologia")
                                Liv1 = CStr(Conv(DBR.FieldValue("AN_ANAG.AN_TIPOLOGIA"), VariantType.String))
                                Liv2 = CliFat
                                NomePrec = DescCli
                                CodPrec = CodArt1
                                Liv3 = DescArt
                            Case Traduci("Tipo Articolo")
                                Liv1 = CStr(Conv(DBR.FieldValue("MA_ANAG.MA_TIPO"), VariantType.String))
                                Liv2 = CodArt1
                                NomePrec = DescArt
                                CodPrec = CliFat
                                Liv3 = DescCli
                            Case Traduci("Famiglia")
                                Liv1 = CStr(Conv(DBR.FieldValue("MA_ANAG.MA_FAMIGLIA"), VariantType.String))
                                Liv2 = CodArt1
                                NomePrec = DescArt
                                CodPrec = CliFat
                                Liv3 = DescCli
                            Case Traduci("Categoria")
                                Liv1 = CStr(Conv(DBR.FieldValue("MA_ANAG.MA_CATEG"), VariantType.String))
                                Liv2 = CodArt1
                                NomePrec = DescArt
                                CodPrec = CliFat
                                Liv3 = DescCli
                            Case Traduci("Mese")
                                Liv1 = CStr(Conv((MeseStr), VariantType.String))

                                '13/02/06
                                If AutoCalcolaCumulativi = "CA" Then
                                    ' CA puts the customer at the second level and the article at
                                    ' the third.
                                    Liv2 = CliFat
                                    NomePrec = DescCli
                                    CodPrec = CodArt1
                                    Liv3 = DescArt
                                Else
                                    ' Any other value, AC included, puts the article at the second
                                    ' level and the customer at the third.
                                    Liv2 = CodArt1
                                    NomePrec = DescArt
                                    CodPrec = CliFat
                                    Liv3 = DescCli
                                End If


                        End Select

                        MeseInCorso = False
                        AnnoPrecInCorso = False

                        ' Both flags are tested independently; when the requested range is longer
                        ' than a year a row can fall in both windows and is added to both columns.
                        If Conv(DataFat, VariantType.Date) >= Conv(DaData, VariantType.Date) And Conv(DataFat, VariantType.Date) <= Conv(AData, VariantType.Date) Then MeseInCorso = True
                        '13/02/06

                        If Conv(DataFat, VariantType.Date) >= Conv(DaData.AddYears(-1), VariantType.Date) And Conv(DataFat, VariantType.Date) <= Conv(AData.AddYears(-1), VariantType.Date) Then AnnoPrecInCorso = True


                        ' Rows in the gap between the previous-year window and the current window
                        ' are read but never accumulated.
                        If MeseInCorso Or AnnoPrecInCorso Then

                            Try
                                Dim AppoDataStat3Liv As New Documenti_Statistiche_3Liv

                                AppoDataStat3Liv.SetDefault()
                                AppoDataStat3Liv.Cod1 = Liv1
                                AppoDataStat3Liv.Cod2 = Liv2
                                AppoDataStat3Liv.Desc2 = NomePrec
                                AppoDataStat3Liv.Cod3 = CodPrec
                                AppoDataStat3Liv.Desc3 = Liv3

                                Dim Ch As String
                                ' Each key part is fixed at 20 characters, so the three parts line
                                ' up and different combinations give different keys.
                                Ch = ConvSSFixedLength(Liv1, 20) & ConvSSFixedLength(Liv2, 20) & ConvSSFixedLength(CodPrec, 20)
                                ' A Collection key cannot be replaced in place, so an existing
                                ' entry is taken out and added again below; the re-added entry
                                ' moves to the end of the Collection.
                                If Stats.Contains(Ch) Then
                                    AppoDataStat3Liv = CType(Stats.Item(Ch), Documenti_Statistiche_3Liv)

                                    Stats.Remove(Ch)
                                End If

                                If MeseInCorso Then
                                    ' Current-period amounts go to the AA fields and previous-year
                                    ' amounts to the AP fields of the same entry.
                                    AppoDataStat3Liv.ImpoAA += ImpoArt
                                    AppoDataStat3Liv.QtaAA += QtaArt
                                End If

                                If AnnoPrecInCorso Then
                                    AppoDataStat3Liv.ImpoAP += ImpoArt
                                    AppoDataStat3Liv.QtaAP += QtaArt
                                End If

                                ' A new entry starts from SetDefault values before the amounts are
                                ' added.
                                Stats.Add(AppoDataStat3Liv, Ch)

                            Catch ex As Exception

                            End Try

                        End If

                    Catch ex As Exception

                    End Try

                Catch ex As Exception

                End Try

            Loop
            ' The reader is closed only after a normal loop end; the early return above closes it
            ' separately.
            DBR.Close()
            DBR = Nothing

            ' The file builder receives the translated GroupBy, the AC/CA choice and the filled
            ' Collection.
            Return Statistiche_3Livelli_CreaFile(NomeFile, DaData, AData, GroupBy, AutoCalcolaCumulativi, Stats)

        Catch ex As Exception
            ' Query, connection or file errors all collapse into a plain False with no detail.
            Return False
        End Try
    End Function


End Class
