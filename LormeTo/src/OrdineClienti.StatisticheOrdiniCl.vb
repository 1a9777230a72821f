' Builds and runs a sales statistics query over order lines joined to their order headers, then
' fills a list view and/or a DataTable with one row per group. The caller picks the grouping by a
' translated label and can narrow it with filters. The SELECT, joins, WHERE and ORDER BY are
' concatenated into a single SQL string and read row by row. Rows with the same group code must
' arrive one after another, because totals are kept in the class-level Stat_ fields and flushed
' through UCWPF_SLV_Statistiche_OrdiniCl_AggiungiRiga each time the code changes, plus once after
' the last row.
#Region "Option and Imports"

Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports ClsB_Base.Log
Imports ClsB_Base.Global.StoredProcedureParameters
Imports ClsB_Base.Global
Imports ClsB_Base.DBReader
Imports ClsB_Base.Form
Imports ClsB_Base.DBFunct

#End Region

Partial Public Class OrdineClienti
    Inherits Documenti

    ''' <summary>
    ''' Sets up the output columns first, then streams the query result, accumulating amounts and
    ''' quantities per group into the shared Stat_ fields. UC_ListWiew and DT may each be Nothing,
    ''' so a caller can fill either one or both. Any exception is swallowed by the outer Catch,
    ''' which ends the method early with no error shown.
    ''' </summary>
    <System.CLSCompliant(False)> _
    Public Sub UCWPF_SLV_Statistiche_OrdiniCl(ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, _
                                              ByRef DT As DataTable, _
                                              ByVal TipoDoc As String, _
                                              ByVal DaData As Date, ByVal AData As Date, ByVal GroupBy As String, _
                                              Optional ByVal CodCli As String = "", _
                                              Optional ByVal CodArt As String = "", _
                                              Optional ByVal Zona As String = "", _
                                              Optional ByVal Tipologia As String = "", _
                                              Optional ByVal TipoArt As String = "", _
                                              Optional ByVal Famiglia As String = "", _
                                              Optional ByVal Categoria As String = "", _
                                              Optional ByVal StatPerQta As Boolean = False, _
                                              Optional ByVal RiepilogoCommerciale As Boolean = False, _
                                              Optional ByVal RiepilogoPerMese As Boolean = True, _
                                              Optional ByVal ComandoSql As String = "", _
                                              Optional ByVal Window As Object = Nothing)

        Dim Log As ClsB_Base.Log

        Try
            ' The window's ProcessNumber is captured here so the read loop can notice a newer run
            ' on the same window; Window is late-bound, so a window without that member is ignored
            ' through the empty Catch.
            Dim WindowProcessNumber As Integer = 0
            Try
                If Window IsNot Nothing Then WindowProcessNumber = Window.ProcessNumber
            Catch ex As Exception
            End Try

            Dim StrTitolo As String = "Statistiche Ordini"
            Dim D As Integer = 0 ''' Conto gruppi raggruppamento
            Dim Comando As String = "SELECT "
            Dim Sort As String = ""
            ' These flags decide whether the article table (TipoFamiglia) and the customer table
            ' (TipoPartita) are joined; both must be set before the FROM clause is built.
            Dim TipoPartita As Boolean = False
            Dim TipoFamiglia As Boolean = False

            ' Each Case compares against Traduci output, so GroupBy must hold the translated
            ' label; any other value falls to Case Else, which groups by article code.
            Select Case GroupBy
                Case Traduci("Cliente/Fornitore")
                    Comando = Comando & Table & ".TO_CLIFAT, "
                    Comando = Comando & "AN_ANAG.AN_RAGSOC, "
                    Sort = " ORDER BY " & Table & ".TO_CLIFAT"
                    TipoPartita = True
                    StrTitolo = StrTitolo & " per Cliente/Fornitore"
                Case Traduci("Zona")
                    Comando = Comando & "AN_ANAG.AN_ZONA, "
                    Sort = " ORDER BY AN_ANAG.AN_ZONA"
                    TipoPartita = True
                    StrTitolo = StrTitolo & " per " & Traduci("Zona")
                Case Traduci("Tipologia")
                    Comando = Comando & "AN_ANAG.AN_TIPOLOGIA, "
                    Sort = " ORDER BY AN_ANAG.AN_TIPOLOGIA"
                    TipoPartita = True
                    StrTitolo = StrTitolo & " per " & Traduci("Tipologia")
                Case Traduci("Tipo Articolo")
                    Comando = Comando & "MA_ANAG.MA_TIPO, "
                    Sort = " ORDER BY MA_ANAG.MA_TIPO"
                    TipoFamiglia = True
                    StrTitolo = StrTitolo & " per " & Traduci("Tipo Articolo")
                Case Traduci("Famiglia")
                    Comando = Comando & "MA_ANAG.MA_FAMIGLIA, "
                    Sort = " ORDER BY MA_ANAG.MA_FAMIGLIA"
                    TipoFamiglia = True
                    StrTitolo = StrTitolo & " per " & Traduci("Famiglia")
                Case Traduci("Categoria")
                    Comando = Comando & "MA_ANAG.MA_CATEG, "
                    Sort = " ORDER BY MA_ANAG.MA_CATEG"
                    TipoFamiglia = True
                    StrTitolo = StrTitolo & " per " & Traduci("Categoria")
                ' Mese and Anno both sort by order date, so all rows of the same month or year
                ' come out next to each other and form one group.
                Case Traduci("Mese"), Traduci("Anno")
                    Comando = Comando & Table & ".TO_DATAORD, "
                    Comando = Comando & Table_Details_Righe & ".DO_ART, "
                    Sort = " ORDER BY " & Table & ".TO_DATAORD"
                    StrTitolo = StrTitolo & " per Mese/Anno"
                Case Else
                    Comando = Comando & Table_Details_Righe & ".DO_ART, "
                    Comando = Comando & Table_Details_Righe & ".DO_DESCRART, "
                    Sort = " ORDER BY " & Table_Details_Righe & ".DO_ART"
            End Select

            ' A filter on a customer or article attribute needs that table joined even when the
            ' grouping does not use it; otherwise the WHERE clause would name a table missing from
            ' FROM.
            If Zona <> "" Or Tipologia <> "" Then TipoPartita = True
            If TipoArt <> "" Or Famiglia <> "" Or Categoria <> "" Then TipoFamiglia = True

            Comando = Comando & Table_Details_Righe & ".DO_QTA, "
            Comando = Comando & Table_Details_Righe & ".DO_PREZZO, "
            Comando = Comando & Table_Details_Righe & ".DO_SC1, "
            Comando = Comando & Table_Details_Righe & ".DO_SC2, "
            Comando = Comando & Table_Details_Righe & ".DO_SC3, "
            Comando = Comando & Table & ".TO_DATAORD, "
            Comando = Comando & Table & ".TO_TIPO "

            ' The FROM always starts with the order lines joined to their header on the order
            ' number; the other two tables are added only when the flags ask for them.
            Dim Join As String = Table_Details_Righe
            Join = DBCreaJoin(Join, Table, Table_Details_Righe & ".DO_NUMERO = " & Table & ".TO_NUMERO")

            If TipoFamiglia Then Join = DBCreaJoin(Join, "MA_ANAG", Table_Details_Righe & ".DO_ART = MA_ANAG.MA_COD")
            If TipoPartita Then Join = DBCreaJoin(Join, "AN_ANAG", Table & ".TO_CLIFAT = AN_ANAG.AN_COD")
            Comando = Comando & "FROM " & Join

            ' The date range is inclusive at both ends, and both dates go through CSQL so they are
            ' written in SQL date form.
            Comando = Comando & " WHERE (TO_DATAORD BETWEEN " & CSQL(Conv(DaData, VariantType.Date), ConvSQL.Data)
            Comando = Comando & " AND " & CSQL(Conv(AData, VariantType.Date), ConvSQL.Data) & ")"
            ' Lines with zero or negative price or quantity are left out, so they add nothing to
            ' amounts, quantities or the average price.
            Comando = Comando & " AND " & Table_Details_Righe & ".DO_PREZZO >  " & CSQL(0, ConvSQL.Valuta)
            Comando = Comando & " AND " & Table_Details_Righe & ".DO_QTA >  " & CSQL(0, ConvSQL.Valuta)

            'filtri
            If CodCli <> "" Then
                ' The title gets the same quoted literal CSQL produces, so the code shows up with
                ' its quotes in the heading.
                Comando = Comando & " AND " & Table & ".TO_CLIFAT =  " & CSQL(CodCli, ConvSQL.Stringa)
                StrTitolo = StrTitolo & ", Cliente/Fornitore " & CSQL(CodCli, ConvSQL.Stringa)
            End If
            If CodArt <> "" Then
                Comando = Comando & " AND " & Table_Details_Righe & ".DO_ART =  " & CSQL(CodArt, ConvSQL.Stringa)
                StrTitolo = StrTitolo & ", Art." & CSQL(CodArt, ConvSQL.Stringa)
            End If
            ' An empty TipoDoc means no filter on order type.
            If TipoDoc <> "" Then
                Comando = Comando & " AND (" & Table & ".TO_TIPO = " & CSQL(TipoDoc, ConvSQL.Stringa) & ") "
                StrTitolo = StrTitolo & ", TipoDoc " & CSQL(TipoDoc, ConvSQL.Stringa)
            End If

            If Zona <> "" Then
                Comando = Comando & " AND AN_ANAG.AN_ZONA = " & CSQL(Zona, ConvSQL.Stringa)
                StrTitolo = StrTitolo & ", Zona " & CSQL(Zona, ConvSQL.Stringa)
            End If
            If Tipologia <> "" Then
                Comando = Comando & " AND AN_ANAG.AN_TIPOLOGIA = " & CSQL(Tipologia, ConvSQL.Stringa)
                StrTitolo = StrTitolo & ", Tipologia " & CSQL(Tipologia, ConvSQL.Stringa)
            End If
            ' These three article filters narrow the query but, unlike the customer filters above,
            ' add nothing to the title.
            If TipoArt <> "" Then Comando = Comando & " AND MA_ANAG.MA_TIPO = " & CSQL(TipoArt, ConvSQL.Stringa)
            If Famiglia <> "" Then Comando = Comando & " AND MA_ANAG.MA_FAMIGLIA = " & CSQL(Famiglia, ConvSQL.Stringa)
            If Categoria <> "" Then Comando = Comando & " AND MA_ANAG.MA_CATEG = " & CSQL(Categoria, ConvSQL.Stringa)
            ' ComandoSql is appended as-is after AND, so it must be a complete boolean SQL
            ' expression.
            If ComandoSql <> "" Then Comando = Comando + " AND " + Conv(ComandoSql, VariantType.String) + " "

            ''' Ordine e filtri
            Comando = Comando & Sort
            Dim Month As Long = Date_DiffMesi(DaData, AData)

            ' For the aggregate groupings the description column is hidden (width 0) and the code
            ' column is widened to 200, because only Cliente/Fornitore and the article grouping
            ' fill a description.
            Dim W_Importo As Integer = 110
            Dim W_Cod As Integer = 100
            Dim W_Desc As Integer = 150
            'aggiorno il valore totale col raggruppamento
            Select Case GroupBy
                Case Traduci("Tipologia"), Traduci("Zona"), Traduci("Famiglia"), Traduci("Tipo Articolo"), _
                Traduci("Categoria"), Traduci("Mese"), Traduci("Anno")
                    W_Cod = 200
                    W_Desc = 0
            End Select

            If UC_ListWiew IsNot Nothing Then
                UC_ListWiew.SetControl(Nothing, False, , , , , 24)
                UC_ListWiew.AddColumn("CODART", W_Cod, "Codice", GetType(String), True)
                UC_ListWiew.AddColumn("DESCRART", W_Desc, "Descrizione", GetType(String), True)
                UC_ListWiew.AddColumn("IMPORTO", W_Importo, "Importo", GetType(Double), True, , , , "{0:n2}")
                UC_ListWiew.AddColumn("QTA", 90, "Quantità", GetType(Single), True, , , , "{0:n2}")
                UC_ListWiew.AddColumn("PRMEDIO", W_Importo, "Prezzo Medio", GetType(Double), True, , , , "{0:n2}")

                ' RiepilogoCommerciale adds five comparison columns: last year, last month,
                ' previous year, and two months of the previous year.
                If RiepilogoCommerciale Then
                    UC_ListWiew.AddColumn("ULTANNO", W_Importo, "Ultimo Anno", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("ULTMESE", W_Importo, "Ultimo Mese", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("ANNOPREC", W_Importo, "Anno Prec.", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("ULTMESE_ANNOPREC", W_Importo, "Ult.Mese Anno Prec.", GetType(Double), True, , , , "{0:n2}")
                    UC_ListWiew.AddColumn("MESESUCC_ANNOPREC", W_Importo, "Mese Succ. Anno Prec.", GetType(Double), True, , , , "{0:n2}")
                End If
                If RiepilogoPerMese Then
                    ' Month columns are added from MESE12 down to MESE1, so they read oldest to
                    ' newest from left to right; for mm = 12 the offset is -11 months from AData,
                    ' and for mm = 1 it is 0, giving AData's own month.
                    For mm As Integer = 12 To 1 Step -1
                        Dim Mese As Integer = (mm - 1) * -1
                        ' The header is the first three characters of the month description
                        ' followed by the year of the shifted date.
                        Dim MeseDesc As String = Mid(GetDescrizioneMese(AData.AddMonths(Mese).Month), 1, 3) & " " & AData.AddMonths(Mese).Year
                        If StatPerQta Then
                            UC_ListWiew.AddColumn("MESE" & mm, W_Importo, MeseDesc, GetType(Single), True)
                        Else
                            UC_ListWiew.AddColumn("MESE" & mm, W_Importo, MeseDesc, GetType(Double), True, , , , "{0:n2}")
                        End If
                    Next
                End If
            End If

            ' Columns are appended to the DataTable passed in, so DT must not already hold these
            ' names; a duplicate makes Add throw, and the outer Catch then ends the method with no
            ' rows.
            If DT IsNot Nothing Then
                DT.Columns.Add(New DataColumn("CODART", GetType(String)))
                DT.Columns.Add(New DataColumn("DESCRART", GetType(String)))
                DT.Columns.Add(New DataColumn("IMPORTO", GetType(Double)))
                DT.Columns.Add(New DataColumn("QTA", GetType(Single)))
                DT.Columns.Add(New DataColumn("PRMEDIO", GetType(Double)))
                If RiepilogoCommerciale Then
                    DT.Columns.Add(New DataColumn("ULTANNO", GetType(Double)))
                    DT.Columns.Add(New DataColumn("ULTMESE", GetType(Double)))
                    DT.Columns.Add(New DataColumn("ANNOPREC", GetType(Double)))
                    DT.Columns.Add(New DataColumn("ULTMESE_ANNOPREC", GetType(Double)))
                    DT.Columns.Add(New DataColumn("MESESUCC_ANNOPREC", GetType(Double)))
                End If
                If RiepilogoPerMese Then
                    For mm As Integer = 12 To 1 Step -1
                        DT.Columns.Add(New DataColumn("MESE" & mm, GetType(Double)))
                    Next
                End If
            End If

            ' The reader runs the assembled SQL; the Finally below closes it even when the loop
            ' leaves through Exit Sub.
            Dim R As New ClsB_Base.DBReader(, , Comando)
            Try

            ''' Aggiorno la Table
            While R.Read
                ' DoEvents lets the window process input while rows are read. The inner Catch
                ' means an error on one row skips the rest of that row's work, and the loop goes
                ' on to the next row.
                Try
                    DoEvents()
                    Try
                        ' If the window's ProcessNumber changed since the start, the method
                        ' returns at once; the final flush and the log entry are then skipped.
                        If Window IsNot Nothing Then If WindowProcessNumber <> Window.ProcessNumber Then Exit Sub
                    Catch ex As Exception
                    End Try

                    Dim PrezzoRiga As New GEA_Prezzi
                    PrezzoRiga.Prezzo = Conv(R.FieldValue("DO_PREZZO"), VariantType.Double)
                    PrezzoRiga.Sc1 = Conv(R.FieldValue("DO_SC1"), VariantType.Double)
                    PrezzoRiga.Sc2 = Conv(R.FieldValue("DO_SC2"), VariantType.Double)
                    PrezzoRiga.Sc3 = Conv(R.FieldValue("DO_SC3"), VariantType.Double)
                    Dim RiganteQta As Double = Conv(R.FieldValue("DO_QTA"), VariantType.Double)
                    ' The line amount is the unit value GEA_Prezzi.Importo computes from the price
                    ' and the three discounts set above, multiplied by the line quantity.
                    Dim RiganteImporto As Double = PrezzoRiga.Importo() * RiganteQta
                    Dim RiganteData As Date = Conv(R.FieldValue("TO_DATAORD"), VariantType.Date)
                    Dim Codice As String = ""
                    Dim Descrizione As String = ""

                    Select Case GroupBy
                        Case Traduci("Cliente/Fornitore")
                            Codice = Conv(R.FieldValue(Table & ".TO_CLIFAT"), VariantType.String)
                            Descrizione = Conv(R.FieldValue("AN_ANAG.AN_RAGSOC"), VariantType.String)
                        Case Traduci("Zona")
                            Codice = Conv(R.FieldValue("AN_ANAG.AN_ZONA"), VariantType.String)
                        Case Traduci("Tipologia")
                            Codice = Conv(R.FieldValue("AN_ANAG.AN_TIPOLOGIA"), VariantType.String)
                        Case Traduci("Tipo Articolo")
                            Codice = Conv(R.FieldValue("MA_ANAG.MA_TIPO"), VariantType.String)
                        Case Traduci("Famiglia")
                            Codice = Conv(R.FieldValue("MA_ANAG.MA_FAMIGLIA"), VariantType.String)
                        Case Traduci("Categoria")
                            Codice = Conv(R.FieldValue("MA_ANAG.MA_CATEG"), VariantType.String)
                        Case Traduci("Mese")
                            Dim RiganteData2 As Date = Conv(R.FieldValue(Table & ".TO_DATAORD"), VariantType.Date)
                            ' The month group code is "month/year", for example month 7 of year Y
                            ' gives "7/Y", so the same month in different years forms separate
                            ' groups.
                            Codice = DateAndTime.Month(RiganteData2) & "/" & Year(RiganteData)
                        Case Traduci("Anno")
                            Dim RiganteData2 As Date = Conv(R.FieldValue(Table & ".TO_DATAORD"), VariantType.Date)
                            Codice = Year(RiganteData)
                        Case Else
                            Codice = Conv(R.FieldValue("DO_ART"), VariantType.String)
                            Descrizione = Conv(R.FieldValue("DO_DESCRART"), VariantType.String)
                    End Select

                    ' A new code means the previous group is complete: it is flushed as a row, and
                    ' then its code, description and all 35 accumulator slots (0 to 34) are reset
                    ' for the new group.
                    If Codice <> Stat_Cod Then
                        UCWPF_SLV_Statistiche_OrdiniCl_AggiungiRiga(UC_ListWiew, DT, StatPerQta, RiepilogoCommerciale, RiepilogoPerMese)
                        Stat_Cod = Codice : Stat_Desc = Descrizione : Stat_TotQta = 0
                        For n As Integer = 0 To 34
                            Stat_Impo(n) = 0 : Stat_Qta(n) = 0
                        Next
                    End If

                    ' Slot 0 and Stat_TotQta hold the group's total amount and quantity over the
                    ' whole date range, with no month bucketing.
                    Stat_Impo(0) += RiganteImporto : Stat_TotQta += RiganteQta

                    ' Month2 counts months back from AData, starting at 1. If Date_DiffMesi gives
                    ' 0 for a line in AData's month, Month2 is 1 and the line goes into slots 1, 2
                    ' and 11. Month2 = 13 goes into slots 3, 4 and 23.
                    Dim Month2 As Long = Date_DiffMesi(RiganteData, AData) + 1
                    If Month2 >= 1 And Month2 <= 12 Then
                        Stat_Impo(1) += RiganteImporto : Stat_Qta(1) += RiganteQta
                    End If
                    If Month2 = 1 Then
                        Stat_Impo(2) += RiganteImporto : Stat_Qta(2) += RiganteQta
                    End If
                    If Month2 >= 13 And Month2 <= 24 Then
                        Stat_Impo(3) += RiganteImporto : Stat_Qta(3) += RiganteQta
                    End If
                    If Month2 = 13 Then
                        Stat_Impo(4) += RiganteImporto : Stat_Qta(4) += RiganteQta
                    End If
                    If Month2 = 12 Then
                        Stat_Impo(5) += RiganteImporto : Stat_Qta(5) += RiganteQta
                    End If
                    ' Slots 11 to 34 hold the 24 individual months; Month2 = 24 reaches slot 34,
                    ' the highest index the reset loop clears, and lines older than 24 months
                    ' count only in slot 0.
                    If Month2 >= 1 And Month2 <= 24 Then
                        Stat_Impo(10 + Month2) += RiganteImporto : Stat_Qta(10 + Month2) += RiganteQta
                    End If
                Catch ex As Exception
                End Try
            End While
            Finally
                R.Close()
                R = Nothing
            End Try

            ' Flushes the last group, which no later code change would otherwise trigger.
            UCWPF_SLV_Statistiche_OrdiniCl_AggiungiRiga(UC_ListWiew, DT, StatPerQta, RiepilogoCommerciale, RiepilogoPerMese)

        Catch ex As Exception
        End Try

        ' The log entry is written even after an error swallowed by the outer Catch, but not after
        ' the early Exit Sub in the loop.
        Log = New ClsB_Base.Log("Caricata ListView Statistiche.")

    End Sub

End Class
