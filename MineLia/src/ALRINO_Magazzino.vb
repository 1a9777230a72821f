' Builds warehouse stock-and-value reports and closes warehouse periods. GiacenzeValori_Estrai_Wpf
' calls GiacenzeValori_ComponiFROM to get SQL that sums loaded and unloaded quantities per article
' and variant, loads the result into a WPF list view, and then recalculates each row's unit cost
' with Maga.GetValore for the chosen valuation type. ChiusuraMagazzino sums the stock for a period
' and writes closing and opening movements for each warehouse, article and variant with nonzero
' stock, or deletes the period's movements. After a successful close over all warehouses, it
' stores the closing date through ChiusuraMagazzino_SalvaDataChiusuraMagazzino.
Imports ClsB_Base
Imports LormeTo
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports LormeTo.Gea



Module ALRINO_Magazzino

#Region "Giacenze e valori"
    ''' <summary>
    ''' Fetch per il report delle Giacenze e dei Valori
    ''' </summary>
    ''' <param name="WHERECMD">La Where per la testata</param>
    ''' <param name="WHERECMD_DETAIL">La Where per il dettaglio</param>
    ''' <param name="UC_ListWiew">La UserControlWPF dove caricare i dati</param>
    ''' <param name="TIPOESTR">Il tipo di estrazione. E' usata per il calcolo del costo</param>
    ''' <param name="DADATA">La data iniziale per l'estrazione</param>
    ''' <param name="ADATA">La data finale per l'estrazione</param>
    ''' <param name="MAGAZ">Il magazzino sul quale estrarre</param>
    ''' <param name="ORDERBY">Eventuale ordinamento</param>
    ''' <param name="AggiornaCosto">Se True, aggiorna anche il costo nel file di anagrafica articoli</param>
    ''' <param name="SoloGiacMaggioriZero">Se True, estrae SOLO le giacenze diverse da zero</param>
    ''' <param name="IncludiMargine">Se True, estrae anche i dati per il calcolo del margine</param>
    ''' <param name="VisuaAltriDatiArticolo">Se True, visualizza anche le colonne di Tipo, Famiglia e Categoria</param>
    <System.CLSCompliant(False)>
    Public Sub GiacenzeValori_Estrai_Wpf(ByVal WHERECMD As String, ByVal WHERECMD_DETAIL As String, ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, ByVal TIPOESTR As String,
                                         ByVal DADATA As Date, ByVal ADATA As Date, Optional ByVal MAGAZ As String = "", Optional ByVal ORDERBY As String = "",
                                         Optional ByVal AggiornaCosto As Boolean = False, Optional ByVal SoloGiacMaggioriZero As Boolean = False,
                                         Optional ByVal IncludiMargine As Boolean = False, Optional ByVal VisuaAltriDatiArticolo As Boolean = False)

        ' Only the exact text "Costo Corrente" sets this flag. With it, the SQL takes its COSTO
        ' column from the recent current-cost history instead of the article master. Every other
        ' TIPOESTR value keeps MA_ANAG.MA_COSTO as the SQL cost.
        Dim IsCostoCorrente As Boolean = False
        Select Case TIPOESTR
            Case "Costo Corrente"
                IsCostoCorrente = True
            Case Else
        End Select

        'Compone la stringa di estrazione dei movimenti
        Dim StrSql As String = GiacenzeValori_ComponiFROM(, , IncludiMargine, IsCostoCorrente, VisuaAltriDatiArticolo)
        Dim StrW As String = WHERECMD
        ' With no warehouse given, the query is rebuilt with the AN_ANAG join so each row carries
        ' MM_MAGAZ and AN_RAGSOC, and it is filtered with the detail WHERE instead of the header
        ' one. GiacenzeValori_ComponiFROM emits no GROUP BY, so the summed columns rely on the
        ' WHERE text passed in to supply it.
        If MAGAZ = "" Then
            StrSql = GiacenzeValori_ComponiFROM(True, , IncludiMargine, IsCostoCorrente, VisuaAltriDatiArticolo)
            StrW = WHERECMD_DETAIL
        End If
        Dim SelectCmd As String = StrSql & " " & StrW & " " & ORDERBY
        ' The query is wrapped as derived table T1 so the computed GIAC column can be filtered on.
        ' The outer query only sees T1, so the table prefixes in ORDER BY are rewritten to T1. For
        ' example, MM_MOV.MM_CODART becomes T1.MM_CODART.
        If SoloGiacMaggioriZero = True Then
            Dim TmpOrderBy As String = ORDERBY
            TmpOrderBy = SOSTSTRINGA(TmpOrderBy, "MM_MOV", "T1", True)
            TmpOrderBy = SOSTSTRINGA(TmpOrderBy, "MA_ANAG", "T1", True)
            TmpOrderBy = SOSTSTRINGA(TmpOrderBy, "AN_ANAG", "T1", True)
            SelectCmd = "SELECT T1.* FROM (" & StrSql & " " & StrW & ") T1 " & "WHERE T1.GIAC <> 0 " & TmpOrderBy
        End If
        Dim QTA_TOT As Long() = New Long(0) {}

        ' The dataset is handed to the list view before the connection is closed. The rows that
        ' the loop below edits are read back from UC_ListWiew.ListView1.Items, not from this
        ' object.
        Dim DBDestDb As New DBMaster(Nothing, Nothing, "")
        DBDestDb.Open("", Nothing, SelectCmd, False, Nothing)
        UC_ListWiew.SetControl(DBDestDb.DS, False, False, "", "", Nothing, 24)
        DBDestDb.Close()
        DBDestDb = Nothing


        ' Any exception while adding columns or in the recalculation loop is swallowed. The grid
        ' then keeps whatever values it already had.
        Dim dgmDocList As DataGridManager = Nothing
        Try

            If MAGAZ = "" Then
                UC_ListWiew.AddColumn("MM_MAGAZ", 50, "Cod.Magazzino", GetType(String), True)
                UC_ListWiew.AddColumn("AN_RAGSOC", 120, "Magazzino", GetType(String), True)
            End If
            UC_ListWiew.AddColumn("MM_CODART", 160, "Cod.Articolo", GetType(String), True)
            UC_ListWiew.AddColumn("MA_DESCRI", 120, "Articolo", GetType(String), True)
            If GetGBL_VARIANTI() Then
                UC_ListWiew.AddColumn("MM_VAR", 60, "Variante", GetType(String), True)
            End If
            'visualizza unità di misura
            UC_ListWiew.AddColumn("MA_UNMIS1", 40, "U.M.", GetType(String), True)

            If VisuaAltriDatiArticolo Then
                UC_ListWiew.AddColumn("MA_TIPO", 120, "Tipo", GetType(String), True)
                UC_ListWiew.AddColumn("MA_FAMIGLIA", 120, "Famiglia", GetType(String), True)
                UC_ListWiew.AddColumn("MA_CATEG", 120, "Categoria", GetType(String), True)
            End If

            ' The _TC columns are empty text placeholders from the SQL. They are added with width
            ' 0, so they sit in the row data without taking visible space.
            UC_ListWiew.AddColumn("QC", 90, "Qta Caricate", GetType(Single), True)
            UC_ListWiew.AddColumn("QC_TC", 0, "Qta Caricate TC", GetType(String), True)
            UC_ListWiew.AddColumn("QS", 90, "Qta Scaricate", GetType(Single), True)
            UC_ListWiew.AddColumn("QS_TC", 0, "Qta Scaricate TC", GetType(String), True)
            UC_ListWiew.AddColumn("GIAC", 90, "Giacenza", GetType(Single), True)
            UC_ListWiew.AddColumn("GIAC_TC", 0, "Giacenza TC", GetType(String), True)
            UC_ListWiew.AddColumn("COSTO", 90, "Valore Unitario", GetType(Double), True, , , , "{0:n2}")
            UC_ListWiew.AddColumn("VALORE", 90, "Valore Totale", GetType(Double), True, , , , "{0:n2}")

            If IncludiMargine = True Then
                UC_ListWiew.AddColumn("PRVEND", 90, "Pr.Vendita", GetType(Double), True, , , , "{0:n2}")
                UC_ListWiew.AddColumn("MARGINE", 70, "% Ricavo", GetType(Single), True, , , , "{0:n2}")
            End If

            ' For this type the SQL values are kept as they are: COSTO is MA_ANAG.MA_COSTO and
            ' VALORE is that cost times GIAC, rounded to 2 decimals on Access-like and SQL
            ' Server-like databases.
            If TIPOESTR = "Valore (Costo)" Then
                Exit Sub
            End If

            Dim iCounter As Integer = 0
            For Each dgmDocList_RowView As DataRowView In UC_ListWiew.ListView1.Items
                Try
                    iCounter += 1
                    ' DoEvents keeps a desktop UI responsive during long recalculations. It is
                    ' skipped in web projects.
                    If IsWebProject() = False Then Form.DoEvents()

                    Dim GIAC As Double = CType(Conv(dgmDocList_RowView.Item("GIAC"), VariantType.Double, ""), Double)
                    ' Rows with zero stock get cost and value forced to 0, so no valuation call is
                    ' made for them.
                    If GIAC = 0 Then

                        dgmDocList_RowView.Item("COSTO") = 0
                        dgmDocList_RowView.Item("VALORE") = 0

                    Else

                        Dim CODART As String = CType(Conv(dgmDocList_RowView.Item("MM_CODART"), VariantType.String, ""), String)
                        Dim VAR As String = ""
                        If GetGBL_VARIANTI() Then
                            VAR = CType(Conv(dgmDocList_RowView.Item("MM_VAR"), VariantType.String, ""), String)
                        End If
                        Dim COSTO As Double = CType(Conv(dgmDocList_RowView.Item("COSTO"), VariantType.Double, ""), Double)
                        Dim VALORE As Double = COSTO * GIAC

                        ' The cost read from the row is kept so the article master is written only
                        ' when the recalculated cost differs.
                        Dim OrigCOSTO As Double = CType(Conv(COSTO, VariantType.Double, ""), Double)
                        Dim AggiornaCostoInAnag As Boolean = False
                        If AggiornaCosto = True Then AggiornaCostoInAnag = True
                        Dim Maga As Maga = Nothing

                        Select Case TIPOESTR
                            Case "Costo Corrente"
                                ' For current cost, GetValore is called only when the SQL subquery
                                ' found no recent history value, which leaves COSTO at 0. Costo
                                ' Medio, LIFO and FIFO always recalculate. Any other type keeps
                                ' the SQL cost.
                                If COSTO = 0 Then

                                    Maga = New Maga(CODART)
                                    COSTO = Maga.GetValore(GEA_TipoValorizzazione.CostoCorrente, CType(Conv(DADATA, VariantType.Date, ""), Date), CType(Conv(ADATA, VariantType.Date, ""), Date), VAR, CType(Conv(MAGAZ, VariantType.String, ""), String), , , ArrotondamentoPrezzi(), , AggiornaCostoInAnag)

                                End If
                            Case "Costo Medio"
                                Maga = New Maga(CODART)
                                COSTO = Maga.GetValore(GEA_TipoValorizzazione.CostoMedio, CType(Conv(DADATA, VariantType.Date, ""), Date), CType(Conv(ADATA, VariantType.Date, ""), Date), VAR, CType(Conv(MAGAZ, VariantType.String, ""), String), , , ArrotondamentoPrezzi(), , AggiornaCostoInAnag)

                            Case "LIFO"
                                Maga = New Maga(CODART)
                                COSTO = Maga.GetValore(GEA_TipoValorizzazione.LIFO, CType(Conv(DADATA, VariantType.Date, ""), Date), CType(Conv(ADATA, VariantType.Date, ""), Date), VAR, CType(Conv(MAGAZ, VariantType.String, ""), String), , , ArrotondamentoPrezzi(), , AggiornaCostoInAnag)

                            Case "FIFO"
                                Maga = New Maga(CODART)
                                COSTO = Maga.GetValore(GEA_TipoValorizzazione.FIFO, CType(Conv(DADATA, VariantType.Date, ""), Date), CType(Conv(ADATA, VariantType.Date, ""), Date), VAR, CType(Conv(MAGAZ, VariantType.String, ""), String), , , ArrotondamentoPrezzi(), , AggiornaCostoInAnag)

                            Case Else

                        End Select

                        ' This writes the article master once more, separately from the
                        ' AggiornaCostoInAnag flag already passed to GetValore. It runs only when
                        ' the cost changed. For example, a row cost of 0 recalculated to 12.5 is
                        ' saved as 12.5.
                        If AggiornaCosto = True Then
                            If OrigCOSTO <> COSTO Then
                                Dim Maga1 As New Maga(CODART)
                                Maga1.Costo = COSTO
                                Maga1.Salva(True)
                            End If
                        End If

                        ' VALORE is recomputed from the possibly new cost. For example, COSTO 10
                        ' and GIAC 3 give 30, rounded with GBL_ARROTONDAMENTO_EURO.
                        VALORE = Arrotonda(COSTO * GIAC, GBL_ARROTONDAMENTO_EURO)
                        dgmDocList_RowView.Item("COSTO") = COSTO
                        dgmDocList_RowView.Item("VALORE") = VALORE


                        If IncludiMargine = True Then
                            ' The margin is recomputed from the cost just written to the row, not
                            ' from MA_COSTO as in the SQL. For example, PRVEND 15 and COSTO 10
                            ' give (15/10-1)*100 = 50, rounded to 0.01.
                            dgmDocList_RowView.Item("MARGINE") = Arrotonda(CDbl((Conv(dgmDocList_RowView.Item("PRVEND"), VariantType.Double, "") / Conv(dgmDocList_RowView.Item("COSTO"), VariantType.Double, "") - 1) * 100), 0.01)
                        End If

                    End If

                    ' An exception inside this per-row Try skips only the rest of that row's work.
                    ' The loop then continues with the next item.
                    dgmDocList.DBMaster.MoveNextRow()

                Catch ex As Exception

                End Try

            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Compone la select di estrazione con il FROM delle tabelle necessarie
    ''' </summary>
    ''' <param name="JoinANANAG">Se TRUE esegue la JOIN con l'anagrafica clienti/fornitori</param>
    ''' <returns>Una stringa con la select di estrazione</returns>
    Private Function GiacenzeValori_ComponiFROM(Optional ByVal JoinANANAG As Boolean = False, Optional VersioneDatagrid As Boolean = False, Optional IncludiMargine As Boolean = True,
                                                 Optional ByVal IsCostoCorrente As Boolean = False, Optional VisuaAltriDatiArticolo As Boolean = False) As String
        ' Returns only the SELECT list and FROM joins. The caller appends WHERE, any grouping and
        ' ORDER BY. The column aliases (COSTO, PRVEND, MARGINE, GIAC, VALORE and the _TC
        ' placeholders) must match the names GiacenzeValori_Estrai_Wpf uses for its columns.
        Dim StrSql As String = ""

        StrSql &= "SELECT MM_MOV.MM_CODART, "
        StrSql &= "MA_ANAG.MA_DESCRI, "
        'visualizza unità di misura
        StrSql &= "MA_ANAG.MA_UNMIS1, "

        If VisuaAltriDatiArticolo Then
            StrSql &= "MA_ANAG.MA_TIPO, "
            StrSql &= "MA_ANAG.MA_FAMIGLIA, "
            StrSql &= "MA_ANAG.MA_CATEG, "
        End If

        Dim COSTO As String = "MA_ANAG.MA_COSTO "

        ' The current cost is the most recent MA_STORICOCOSTOCORRENTE value for the same article
        ' and variant, dated within the last N days counted back from today, not from the
        ' extraction dates. For example, with N = 30 only entries from the last 30 days qualify.
        ' If none qualify, the subquery yields NULL.
        If IsCostoCorrente = True Then

            COSTO = ""
            COSTO &= "(SELECT TOP 1 MA_VALORE " &
                     "FROM MA_STORICOCOSTOCORRENTE " &
                     "WHERE MA_CODART = MM_MOV.MM_CODART " &
                     "AND MA_VAR = MM_MOV.MM_VAR "
            COSTO &= " AND MA_DATA >= " & CSQL(Now.AddDays(GetGBL_MAXGG_VALIDITA_COSTOCORRENTE() * -1).Date) & " "
            COSTO &= " ORDER BY MA_DATA DESC) "
        End If

        ' The same COSTO expression is reused below inside VALORE, so the total value always uses
        ' the same cost source as the COSTO column.
        StrSql &= COSTO & " AS COSTO, "

        Dim PrVend As String
        ' Each line applies one discount to the already discounted expression, nesting the full
        ' previous text. For example, price 100 with SC1 10, SC2 5 and SC3 0 gives 90, then 85.5,
        ' then 85.5.
        PrVend = "(LS_LIST.LS_PREZZO)"
        PrVend &= " - (" & PrVend & ") * LS_LIST.LS_SC1 / 100"
        PrVend &= " - (" & PrVend & ") * LS_LIST.LS_SC2 / 100"
        PrVend &= " - (" & PrVend & ") * LS_LIST.LS_SC3 / 100"

        If IncludiMargine = True Then
            If VersioneDatagrid = True Then
                StrSql &= PrVend & " AS PRVEND, "
                ' The margin divides by MA_COSTO plus 0.0001, so a zero cost gives a very large
                ' value instead of a division by zero. It always uses the master cost, even when
                ' COSTO comes from the history subquery.
                StrSql &= "((((" & PrVend & ") / (MA_ANAG.MA_COSTO + .0001)) -1) * 100) AS MARGINE, "

            Else
                ' Round is applied only on Access-like and SQL Server-like databases. Other
                ' databases get the unrounded expressions.
                If GetTipo_IsAccessLike() Or GetTipo_IsSQLServerLike() Then
                    StrSql &= "Round(" & PrVend & ", " & CType(GetGBL_DECIMALI_PREZZI(), String) & ") AS PRVEND, "
                    StrSql &= "Round((((" & PrVend & ") / (MA_ANAG.MA_COSTO + .0001)) -1) * 100, 2) AS MARGINE, "
                Else
                    StrSql &= PrVend & " AS PRVEND, "
                    StrSql &= "((((" & PrVend & ") / (MA_ANAG.MA_COSTO + .0001)) -1) * 100) AS MARGINE, "
                End If

            End If
        End If

        Dim QC As String = "Sum(MM_MOV.MM_QTACAR)"
        Dim QS As String = "Sum(MM_MOV.MM_QTASCAR)"

        If JoinANANAG = True Then
            StrSql &= "MM_MOV.MM_MAGAZ, "
            StrSql &= "AN_ANAG.AN_RAGSOC, "
        End If

        StrSql &= "MM_MOV.MM_VAR, "


        ' QIMP and the _TC columns are constant placeholders: zero or empty text. They give the
        ' result the column set the grid expects.
        StrSql &= "(0) AS QIMP, "
        StrSql &= "('') AS QIMP_TC, "
        StrSql &= QC & " AS QC, "
        StrSql &= "('') AS QC_TC, "
        StrSql &= QS & " AS QS, "
        StrSql &= "('') AS QS_TC, "
        ' Stock is total loaded minus total unloaded. For example, 50 loaded and 20 unloaded give
        ' GIAC 30.
        StrSql &= "(" & QC & " - " & QS & ") AS GIAC, "
        StrSql &= "('') AS GIAC_TC, "

        If VersioneDatagrid = True Then
            StrSql &= "((" & QC & " - " & QS & ") * " & COSTO & ") AS VALORE "
        Else
            If GetTipo_IsAccessLike() Or GetTipo_IsSQLServerLike() Then
                StrSql &= "Round(((" & QC & " - " & QS & ") * " & COSTO & "), 2) AS VALORE "
            Else
                StrSql &= "((" & QC & " - " & QS & ") * " & COSTO & ") AS VALORE "
            End If
        End If

        ' The joins are nested in parentheses, as Access-style SQL needs when more than one join
        ' is used. The LEFT JOIN keeps movements that have no matching price list row. For those
        ' rows, PRVEND and MARGINE are NULL.
        StrSql &= " FROM ((MM_MOV INNER JOIN MA_ANAG ON MM_MOV.MM_CODART = MA_ANAG.MA_COD) "
        StrSql &= " LEFT JOIN LS_LIST ON (LS_LIST.LS_TIPO = 0 AND MM_MOV.MM_CODART = LS_LIST.LS_CODART AND MM_MOV.MM_VAR = LS_LIST.LS_VAR AND LS_VALUTA = " & CSQL(GetGBL_EURO(), ConvSQL.Stringa) & " AND LS_NUMLIS = 1)) "

        If JoinANANAG = True Then
            StrSql &= " LEFT JOIN AN_ANAG ON MM_MOV.MM_MAGAZ = AN_ANAG.AN_COD "
        End If

        Return StrSql
    End Function

#End Region

    ''' <summary>
    ''' Returns 0 on success, or ErrInt.SaveDB if any exception occurs during extraction, movement
    ''' saving or deletion. When EliminaMovPrec is True, the period's movements are deleted and no
    ''' closing movements are written. Opening movements are still generated first if GeneraMovApert
    ''' is True.
    ''' </summary>
    Function ChiusuraMagazzino(ByVal SoloMagaz As String, ByVal DaData As Date, ByVal AData As Date,
                               ByVal GeneraMovApert As Boolean, ByVal EliminaMovPrec As Boolean, ByVal TIPOESTR As String,
                               Optional ByVal LabelEstr As Object = Nothing,
                               Optional ByVal ProgressBar As Object = Nothing) As Long

        ProgressBar_SetValue(ProgressBar, 0)

        'Codice di ritorno
        Dim Errore As Integer = 0

        'La data dei movimenti di apertura è il giorno successivo
        'quella dei movimenti di chiusura è il giorno stesso
        Dim DataApertura As Date = AData.Date.AddDays(1)
        Dim DataChiusura As Date = AData.Date


        Dim DBDest As New DBClass
        Try

            Dim DocDest As MovimentoMagazzino

            Dim MovMagRiga As MovimentiMagazzino_Riga = Nothing

            Dim Magaz As String
            Dim Articolo As String
            Dim Var As String
            Dim Giac As Double 'semplifico giacenza senza tc
            Dim GiacTc As String 'giacenza con tc

            ' The stock extraction is needed either to write closing movements (when not deleting)
            ' or to write opening movements.
            If GeneraMovApert = True Or EliminaMovPrec = False Then
                Dim StrSql As String

                'Compone la stringa di estrazione dei movimenti
                StrSql = ""
                StrSql &= "SELECT MM_MAGAZ, "
                StrSql &= "MM_CODART, "
                StrSql &= "MM_VAR, "

                Dim QC As String = "Sum(MM_QTACAR)"
                Dim QS As String = "Sum(MM_QTASCAR)"

                StrSql &= QC & " AS QC, "
                StrSql &= "('') AS QC_TC, "
                StrSql &= QS & " AS QS, "
                StrSql &= "('') AS QS_TC, "
                StrSql &= "(" & QC & " - " & QS & ") AS GIAC, "
                StrSql &= "('') AS GIAC_TC "
                StrSql &= " FROM MM_MOV "
                StrSql &= " WHERE MM_DATAMOV BETWEEN " & CSQL(Conv(DaData, VariantType.Date, ""))
                StrSql &= " AND " & CSQL(Conv(AData, VariantType.Date, ""))

                If SoloMagaz <> "" Then
                    StrSql &= " AND MM_MAGAZ = " & CSQL(SoloMagaz, ConvSQL.Stringa)
                End If

                StrSql &= " GROUP BY MM_MAGAZ, "
                StrSql &= "MM_CODART, "
                StrSql &= "MM_MOV.MM_VAR, "
                ' Mid drops the trailing ", " left by the GROUP BY list. For example,
                ' "MM_MOV.MM_VAR, " ends as "MM_MOV.MM_VAR".
                StrSql = Mid(StrSql, 1, Len(StrSql) - 2)

                StrSql &= " ORDER BY MM_MAGAZ, MM_CODART"
                StrSql &= ", MM_VAR "

                ' The first pass only counts the grouped rows, to give the progress bar its total.
                ' The query is then opened again for the real work.
                Dim MaxRec As Long = 0
                Dim DBDestDb = New DBReader(Nothing, Nothing, StrSql)
                Do While DBDestDb.Read
                    MaxRec += 1
                Loop
                DBDestDb.Close()
                DBDestDb = Nothing

                DBDestDb = New DBReader(Nothing, Nothing, StrSql)
                Try
                Dim I As Long = 0
                Do While DBDestDb.Read
                    I += 1

                    Magaz = CType(Conv(DBDestDb.FieldValue("MM_MAGAZ"), VariantType.String, ""), String)
                    Articolo = CType(Conv(DBDestDb.FieldValue("MM_CODART"), VariantType.String, ""), String)
                    Var = CType(Conv(DBDestDb.FieldValue("MM_VAR"), VariantType.String, ""), String)
                    Dim Costo As Double = 0
                    Giac = CType(Conv(DBDestDb.FieldValue("GIAC"), VariantType.Double, ""), Double)
                    GiacTc = CStr(Giac)

                    ' With sizes and colours enabled, the stock is taken from Maga.GetGiacenza_TC
                    ' for the same period, warehouse and variant. The numeric Giac is then derived
                    ' from that text, replacing the SQL sum.
                    If GetGBL_TAGLIECOLORI() = True Then
                        Dim Maga As New Maga(Articolo)
                        Dim Colonna As GEA_MagazCaricoScarico = Nothing
                        GiacTc = Maga.GetGiacenza_TC(CDate(Conv(DaData, VariantType.Date, "")), CDate(Conv(AData, VariantType.Date, "")), Var, Magaz)(Colonna)

                        Giac = GEAQTA_GetQtaFromTC(GiacTc)
                    End If

                    ' Rows with zero stock produce no movements at all.
                    If Giac <> 0 Then

                        Select Case TIPOESTR
                            Case "Costo Corrente"
                                'Qui non eseguo il controllo per i movimenti di magazzino perchè la valorizzazione è diversa da articolo ad articolo,
                                'per cui è inutile controllare prima sui movimenti; il valore viene ritornato dalla chiamata alla funzione
                                'ed è sicuramente zero se non trova movimenti nel periodo o non trova un costo per l'articolo (caso ad es. che ci sono solo movimenti contabili)
                                Dim MagaVal As New Maga(Articolo)
                                Costo = MagaVal.GetValore(GEA_TipoValorizzazione.CostoCorrente, CType(Conv(DaData, VariantType.Date, ""), Date), CType(Conv(AData, VariantType.Date, ""), Date), Var, CType(Conv(Magaz, VariantType.String, ""), String), , , ArrotondamentoPrezzi())
                            Case "Costo Medio"
                                Dim MagaVal As New Maga(Articolo)
                                Costo = MagaVal.GetValore(GEA_TipoValorizzazione.CostoMedio, CType(Conv(DaData, VariantType.Date, ""), Date), CType(Conv(AData, VariantType.Date, ""), Date), Var, CType(Conv(Magaz, VariantType.String, ""), String), , , ArrotondamentoPrezzi())

                            Case "LIFO"
                                Dim MagaVal As New Maga(Articolo)
                                Costo = MagaVal.GetValore(GEA_TipoValorizzazione.LIFO, CType(Conv(DaData, VariantType.Date, ""), Date), CType(Conv(AData, VariantType.Date, ""), Date), Var, CType(Conv(Magaz, VariantType.String, ""), String), , , ArrotondamentoPrezzi())

                            Case "FIFO"
                                Dim MagaVal As New Maga(Articolo)
                                Costo = MagaVal.GetValore(GEA_TipoValorizzazione.FIFO, CType(Conv(DaData, VariantType.Date, ""), Date), CType(Conv(AData, VariantType.Date, ""), Date), Var, CType(Conv(Magaz, VariantType.String, ""), String), , , ArrotondamentoPrezzi())
                        End Select

                        Dim QtaScar As GEA_Quantita

                        QtaScar = New GEA_Quantita()
                        ' QtaScar holds the signed stock. It becomes the unload of the closing
                        ' movement or the load of the opening movement.
                        QtaScar.Qta = CType(Conv(Giac, VariantType.Double, ""), Single)
                        QtaScar.Qta_TC = CType(Conv(GiacTc, VariantType.String, ""), String)

                        ' The closing movement is dated AData. It unloads positive stock to bring
                        ' it to zero. With negative stock it loads the opposite amount instead.
                        ' For example, Giac -4 gives QtaCar 4 and QtaScar 0.
                        If EliminaMovPrec = False Then

                            DocDest = New MovimentoMagazzino(0, True, Nothing, DBDest)
                            DocDest.Causale = GetGBL_CAUSALI_CHIUSURA()
                            DocDest.DataMov = DataChiusura
                            DocDest.MagazProv = Magaz
                            DocDest.MagazDest = Magaz

                            ClearCollection(DocDest.MovimentiMagazzino_Righe)

                            MovMagRiga.Art = Articolo
                            MovMagRiga.Var = Var
                            MovMagRiga.Magaz = Magaz
                            MovMagRiga.MagazCon = Magaz
                            MovMagRiga.CostoUnitario = 0   ' the row is reused: no cost left from the previous opening
                            MovMagRiga.QtaScar = QtaScar
                            MovMagRiga.QtaCar = GEAQTA_SetQta(MovMagRiga.QtaCar, 0, "0")
                            If Giac < 0 Then
                                MovMagRiga.QtaScar = GEAQTA_SetQta(MovMagRiga.QtaScar, 0, "0")
                                MovMagRiga.QtaCar = GEAQTA_Moltiplica(QtaScar, -1)
                                ' Without sizes and colours, the TC text is reset to the plain
                                ' number so it matches the sign-flipped quantity.
                                If GetGBL_TAGLIECOLORI() = False Then MovMagRiga.QtaCar.Qta_TC = CStr(MovMagRiga.QtaCar.Qta)

                            End If

                            DocDest.MovimentiMagazzino_Righe.Add(MovMagRiga)

                            DocDest.Salva(True)

                        End If

                        ' The opening movement is dated the day after AData. It reloads the same
                        ' quantity with the calculated unit cost. For example, Giac 5 loads 5,
                        ' while Giac -4 unloads 4.
                        If GeneraMovApert = True Then
                            'Genera movimenti di apertura
                            DocDest = New MovimentoMagazzino(0, True, Nothing, DBDest)
                            DocDest.Causale = GetGBL_CAUSALI_APERTURA()
                            DocDest.DataMov = DataApertura
                            DocDest.MagazProv = Magaz
                            DocDest.MagazDest = Magaz

                            ClearCollection(DocDest.MovimentiMagazzino_Righe)

                            MovMagRiga.Art = Articolo
                            MovMagRiga.Var = Var
                            MovMagRiga.Magaz = Magaz
                            MovMagRiga.MagazCon = Magaz

                            MovMagRiga.QtaScar = GEAQTA_SetQta(MovMagRiga.QtaScar, 0, "0")
                            MovMagRiga.QtaCar = QtaScar
                            If Giac < 0 Then
                                MovMagRiga.QtaScar = GEAQTA_Moltiplica(QtaScar, -1)
                                If GetGBL_TAGLIECOLORI() = False Then MovMagRiga.QtaScar.Qta_TC = CStr(MovMagRiga.QtaScar.Qta)

                                MovMagRiga.QtaCar = GEAQTA_SetQta(MovMagRiga.QtaCar, 0, "0")
                            End If
                            ' The cost is the value from the valuation Select above. It stays 0
                            ' when TIPOESTR matches none of its cases.
                            MovMagRiga.CostoUnitario = Costo
                            DocDest.MovimentiMagazzino_Righe.Add(MovMagRiga)

                            DocDest.Salva(True)
                        End If
                    End If

                    Try
                        Form.DoEvents()
                        ' Progress covers 0 to 50, scaled on the row count from the first pass.
                        ' For example, row 10 of 40 gives Int(12.5) = 12.
                        Dim Valore As Single = Int(I / MaxRec * 50)
                        If Valore > 50 Then Valore = 50
                        ProgressBar_SetValue(ProgressBar, Valore)

                        ' LabelEstr is an Object, so Text is set late-bound. Any failure here,
                        ' including in DoEvents or the progress bar, is ignored.
                        If LabelEstr Is Nothing = False Then
                            Dim msg As String = "Processing .. " & Magaz & " " & Articolo & "  (" & CStr(I) & "/" & CStr(MaxRec) & ")"
                            LabelEstr.Text = msg
                        End If
                    Catch ex As Exception

                    End Try

                Loop
                Finally
                DBDestDb.Close()
                DBDestDb = Nothing
                End Try
            End If

            If EliminaMovPrec = True Then

                Dim Sql As String = " WHERE "
                Dim SqlT As String

                Sql &= " MM_DATAMOV BETWEEN " & CSQL(Conv(DaData, VariantType.Date, ""))
                Sql &= " AND " & CSQL(Conv(AData, VariantType.Date, ""))
                If SoloMagaz <> "" Then
                    Sql &= " AND MM_MAGAZ = " & CSQL(SoloMagaz, ConvSQL.Stringa)
                End If

                ' The header table uses the TM_ prefix, so the same date and warehouse filter is
                ' rewritten for it. For example, MM_DATAMOV becomes TM_DATAMOV.
                SqlT = Sql.Replace("MM_", "TM_")

                Dim RecDeleted As Integer = 0
                Dim RecTDeleted As Integer = 0

                ' Rows are deleted from MM_MOV before headers are deleted from MM_TMOV. The two
                ' counts are reported together in the message below.
                Dim SQLCMD As String = "DELETE FROM MM_MOV " & Sql
                ExecuteSQL(SQLCMD, Nothing, "", Nothing, False, False, RecDeleted)

                Dim SQLCMDT As String = "DELETE FROM MM_TMOV " & SqlT
                ExecuteSQL(SQLCMDT, Nothing, "", Nothing, False, False, RecTDeleted)

                Messaggio("Movimenti Eliminati : " & CStr(RecTDeleted) & " con " & CStr(RecDeleted) & " righe")

            End If
            ProgressBar_SetValue(ProgressBar, 0, False)
        Catch ex As Exception
            Errore = ErrInt.SaveDB
        End Try

        ' Only a close over all warehouses updates the global closing date. This step runs after
        ' the Try, and is skipped when the work above returned 213.
        If Errore = 0 AndAlso Conv(SoloMagaz, VariantType.String, "") = "" Then

            ' The date is stored in the shared Gea setting before it is persisted. The save
            ' routine reads it from there, not from a parameter.
            GBL_DATACH_MAGAZ = CType(Conv(AData, VariantType.Date, ""), Date)
            ChiusuraMagazzino_SalvaDataChiusuraMagazzino()

        End If

        Return Errore
    End Function

    ''' <summary>
    ''' Persists the current Gea.GBL_DATACH_MAGAZ under its own name as a configuration key. In web
    ''' projects it is also copied into the session, so the current session sees the new date.
    ''' </summary>
    Private Sub ChiusuraMagazzino_SalvaDataChiusuraMagazzino()
        Dim CHIAVE As String = "GBL_DATACH_MAGAZ"
        If IsWebProject() Then System.Web.HttpContext.Current.Session("GBL_DATACH_MAGAZ") = Gea.GBL_DATACH_MAGAZ
        Gea.InsertTACONFIG(CHIAVE, Gea.GBL_DATACH_MAGAZ)
    End Sub


End Module
