' Computes quantities for the article held in _Codice: amounts committed to open production lines,
' amounts still to ship on customer or supplier orders, and stock, loads and unloads over a date
' range from movement records. Each public method builds an SQL string, reads it through DBReader
' and returns either plain Singles or GEA_Quantita values, whose Qta_TC carries a size/colour
' breakdown when Gea.GetGBL_TAGLIECOLORI() is on. With that flag on, queries fetch unaggregated
' rows and the breakdowns are summed in code through Gea helpers; with it off, SQL SUM returns a
' single row. The two order methods share CreaSelez_OrdiniDaEvadere, and GetGiacenza_GEAQTA merges
' the results of GetGiacenza and GetGiacenza_TC.
Imports ClsB_Base
Imports ClsB_Base.Global


Partial Public Class Maga
    Inherits DBClass


    ''' <summary>Impegnato in evasione a lavorazione di varianti gestite in taglie e colori</summary>
    ''' <param name="Variante">Variante</param>
    ''' <param name="MagazImp">Magazzino ove è stato impegnato</param>
    ''' <returns>Tipo GEA_Quantita</returns>
    Public Function GetInLavorazioni_GEAQTA(ByVal Variante As String, ByVal MagazImp As String) As GEA_Quantita
        ' Starting at zero and an empty breakdown means that no matching rows yields a zero
        ' result.
        Dim Retr As New GEA_Quantita
        Retr.Qta = 0
        Retr.Qta_TC = ""

        Dim Sql As String = ""
        ' Size/colour breakdowns are text and cannot be summed by SQL, so each row is fetched and
        ' merged in code; otherwise SUM gives one aggregate row.
        If Gea.GetGBL_TAGLIECOLORI() Then
            Sql = "SELECT (MM_QTA) AS DAEVADERE, MM_QTA_TC "
        Else
            Sql = "SELECT SUM(MM_QTA) AS DAEVADERE "
        End If
        ' The join is needed because the warehouse filter uses the header column TM_MAGAZ.
        Sql += " FROM MM_PPROD_D INNER JOIN MM_PPROD_T ON MM_PPROD_T.TM_NUMERO = MM_PPROD_D.MM_NUMERO "
        Sql &= " WHERE MM_PPROD_D.MM_CODART = " & CSQL(_Codice, ConvSQL.Testo, False)
        ' The variant filter applies only when variants are enabled; otherwise the Variante
        ' argument is ignored.
        If Gea.GetGBL_VARIANTI() Then
            Sql &= " AND MM_PPROD_D.MM_VAR = " & CSQL(Variante, ConvSQL.Testo, False)
        End If
        ' An empty MagazImp leaves out the warehouse filter, so every warehouse counts.
        If Conv(MagazImp, vbString, "") <> "" Then
            Sql &= " AND MM_PPROD_T.TM_MAGAZ = " & CSQL(MagazImp, ConvSQL.Testo, False)
        End If
        ' Only lines with processing code "A" that are not yet executed are counted.
        Sql &= " AND MM_CAUSALE_LAVORAZIONE = " & CSQL("A", ConvSQL.Testo, False)
        Sql &= " AND MM_ESEGUITO = " & CSQL(False, ConvSQL.Booleano, False)

        Dim RsImp As New DBReader(DBC_Command, DBC_CN, Sql, False, Nothing, True)

        If Gea.GetGBL_TAGLIECOLORI() Then
            While RsImp.Read
                Retr.Qta += Conv(RsImp.FieldValue("DAEVADERE"), vbSingle, "")
                ' Each row's breakdown is merged into the running breakdown, while Qta keeps the
                ' numeric total alongside it.
                Retr.Qta_TC = Gea.GEAQTA_Somma(Retr.Qta_TC, Conv(RsImp.FieldValue("MM_QTA_TC"), vbString, ""))
            End While
        Else
            ' The aggregate query gives one row, so only the first read is used.
            If RsImp.Read Then
                Retr.Qta = Conv(RsImp.FieldValue("DAEVADERE"), vbSingle, "")
                ' Without sizes/colours the breakdown is just the total's text form, e.g. 12 gives
                ' "12".
                Retr.Qta_TC = Retr.Qta
            End If
        End If

        RsImp.Close()
        RsImp = Nothing

        ' In the single-line If, both statements after the colon run only when the total is
        ' negative, so a negative result becomes 0 with an empty breakdown.
        If Retr.Qta < 0 Then Retr.Qta = 0 : Retr.Qta_TC = ""

        ' The result is always expressed in the article's first unit of measure.
        Retr.UnMis = UnMis1
        Return Retr
    End Function

    ''' <summary>
    ''' Impegnato x "clienti"
    ''' </summary>
    ''' <param name="Variante">Variante</param>
    ''' <param name="MagazImp">Magazzino ove è stato impegnato</param>
    ''' <param name="DataConsegnaMax">(optional)Data di consegna massima considerata</param>
    Public Function GetImpegnatoDaOrdini_GEAQTA(ByVal Variante As String, ByVal MagazImp As String, Optional ByVal DataConsegnaMax As Date = #12/31/2100#) As GEA_Quantita
        Dim Retr As New GEA_Quantita
        Retr.Qta = 0
        Retr.Qta_TC = ""

        Dim Sql As String = ""
        ' The default IsPassivi of False selects the customer order type.
        Dim RsImp As New DBReader(DBC_Command, DBC_CN, CreaSelez_OrdiniDaEvadere(Variante, MagazImp, DataConsegnaMax), False, Nothing, True)

        If Gea.GetGBL_TAGLIECOLORI() Then
            While RsImp.Read
                Retr.Qta += Conv(RsImp.FieldValue("DAEVADERE"), vbSingle, "")
                ' The open breakdown per line is ordered minus consumed, matching DAEVADERE; e.g.
                ' ordered 10 and consumed 4 adds 6.
                Retr.Qta_TC = Gea.GEAQTA_Somma(Retr.Qta_TC, Conv(RsImp.FieldValue("DO_QTA_UNMIS1_TC"), vbString, ""))
                Retr.Qta_TC = Gea.GEAQTA_Sottrae(Retr.Qta_TC, Conv(RsImp.FieldValue("DO_QTACONS_UNMIS1_TC"), vbString, ""))
            End While

        Else
            If RsImp.Read Then
                Retr.Qta = Conv(RsImp.FieldValue("DAEVADERE"), vbSingle, "")
                Retr.Qta_TC = Retr.Qta
            End If
        End If

        RsImp.Close()
        RsImp = Nothing

        ' The same negative clamp as the production query.
        If Retr.Qta < 0 Then Retr.Qta = 0 : Retr.Qta_TC = ""

        Retr.UnMis = UnMis1

        Return Retr
    End Function

    ''' <summary>
    ''' Ordinato (clienti e fornitori)
    ''' </summary>
    ''' <param name="Variante">Variante</param>
    ''' <param name="MagazImp">Magazzino ove è stato impegnato</param>
    ''' <param name="DataConsegnaMax">(optional)Data di consegna massima considerata</param>
    Public Function GetOrdinato_GEAQTA(ByVal Variante As String, ByVal MagazImp As String, Optional ByVal DataConsegnaMax As Date = #12/31/2100#) As GEA_Quantita
        Dim Retr As New GEA_Quantita
        Retr.Qta = 0
        Retr.Qta_TC = ""

        Dim Sql As String = ""
        ' Passing True restricts the query to the supplier order type returned by
        ' GetGBL_TIPOORDINE_ORDFOR.
        Dim RsImp As New DBReader(DBC_Command, DBC_CN, CreaSelez_OrdiniDaEvadere(Variante, MagazImp, DataConsegnaMax, True), False, Nothing, True)

        If Gea.GetGBL_TAGLIECOLORI() Then
            While RsImp.Read
                ' Rows come from CreaSelez_OrdiniDaEvadere, which keeps only lines still open, so
                ' each DAEVADERE here is positive.
                Retr.Qta += Conv(RsImp.FieldValue("DAEVADERE"), vbSingle, "")
                Retr.Qta_TC = Gea.GEAQTA_Somma(Retr.Qta_TC, Conv(RsImp.FieldValue("DO_QTA_UNMIS1_TC"), vbString, ""))
                Retr.Qta_TC = Gea.GEAQTA_Sottrae(Retr.Qta_TC, Conv(RsImp.FieldValue("DO_QTACONS_UNMIS1_TC"), vbString, ""))
            End While

        Else
            If RsImp.Read Then
                Retr.Qta = Conv(RsImp.FieldValue("DAEVADERE"), vbSingle, "")
                Retr.Qta_TC = Retr.Qta
            End If
        End If

        RsImp.Close()
        RsImp = Nothing

        If Retr.Qta < 0 Then Retr.Qta = 0 : Retr.Qta_TC = ""

        Retr.UnMis = UnMis1

        Return Retr
    End Function

    ''' <summary>
    ''' Returns the SQL text for order lines still to fill for the current article; the selected
    ''' columns depend on the size/colour flag, and callers read DAEVADERE plus the two _TC columns.
    ''' </summary>
    Private Function CreaSelez_OrdiniDaEvadere(ByVal Variante As String, ByVal MagazImp As String, ByVal DataConsegnaMax As Date, Optional ByVal IsPassivi As Boolean = False) As String

        Dim TabT As String = "OR_TESTATA"
        Dim TabD As String = "OR_DETTAGLIO"
        Dim Sql As String = ""

        If Gea.GetGBL_TAGLIECOLORI() Then
            Sql = "SELECT (DO_QTA_UNMIS1 - DO_QTACONS_UNMIS1) AS DAEVADERE, DO_QTA_UNMIS1_TC, DO_QTACONS_UNMIS1_TC "
        Else
            Sql = "SELECT SUM(DO_QTA_UNMIS1 - DO_QTACONS_UNMIS1) AS DAEVADERE "
        End If

        Sql &= " FROM " & TabD
        Sql &= " INNER JOIN " & TabT & " ON " & TabT & ".TO_NUMERO = " & TabD & ".DO_NUMERO "
        ' Fully consumed or over-consumed lines are excluded, so a line ordered 5 and consumed 5
        ' never appears.
        Sql &= " WHERE DO_QTA_UNMIS1 > DO_QTACONS_UNMIS1 "
        If IsPassivi Then
            Sql &= " AND TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_ORDFOR(), ConvSQL.Testo, False)
        Else
            Sql &= " AND TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_ORDINE(), ConvSQL.Testo, False)
        End If
        Sql &= " AND DO_ART = " & CSQL(_Codice, ConvSQL.Testo, False)
        If Gea.GetGBL_VARIANTI() Then
            Sql &= " AND DO_VAR = " & CSQL(Variante, ConvSQL.Testo, False)
        End If
        ' The default date acts as "no limit"; only an earlier date adds the inclusive
        ' delivery-date filter.
        If DataConsegnaMax < #12/31/2100# Then
            Sql &= " AND DO_DATAPCONS <= " & CSQL(DataConsegnaMax, ConvSQL.Data, False)
        End If
        ' Here MagazImp is compared straight to an empty string, with no Conv as in the production
        ' query.
        If MagazImp <> "" Then
            Sql &= " AND TO_MAGAZ = " & CSQL(MagazImp, ConvSQL.Testo, False)

        End If

        Return Sql

    End Function


    ''' <summary>Giacenza nel periodo</summary>
    ''' <param name="DataIn">Data Inziale</param>
    ''' <param name="DataFin">Data Finale</param>
    ''' <param name="Variante">Variante ricercata</param>
    ''' <param name="Magazzino">Magazzino ricercato</param>
    Public Function GetGiacenza_GEAQTA(ByVal DataIn As Date, ByVal DataFin As Date, Optional ByVal Variante As String = "*", Optional ByVal Magazzino As String = "") As GEA_Quantita()
        ' Three elements: index 0 stock, 1 loads, 2 unloads, matching GetGiacenza's order.
        Dim Ris(2) As GEA_Quantita

        ' Any exception is swallowed and the array is returned with whatever was set before it.
        Try
            Dim GIAC() As Single = GetGiacenza(DataIn, DataFin, Variante, Magazzino)
            Ris(0).Qta = GIAC(0)
            Ris(1).Qta = GIAC(1)
            Ris(2).Qta = GIAC(2)

            ' The plain number as text is the default breakdown, replaced below when sizes/colours
            ' are on.
            Ris(0).Qta_TC = Conv(GIAC(0), vbString, "")
            Ris(1).Qta_TC = Conv(GIAC(1), vbString, "")
            Ris(2).Qta_TC = Conv(GIAC(2), vbString, "")

            Ris(0).UnMis = UnMis1
            Ris(1).UnMis = UnMis1
            Ris(2).UnMis = UnMis1

            If Gea.GetGBL_TAGLIECOLORI() Then

                ' A second pass over the movements builds the text breakdowns in the same index
                ' order.
                Dim GIAC_TC() As String = GetGiacenza_TC(DataIn, DataFin, Variante, Magazzino)
                Ris(0).Qta_TC = GIAC_TC(0)
                Ris(1).Qta_TC = GIAC_TC(1)
                Ris(2).Qta_TC = GIAC_TC(2)

            End If

        Catch ex As Exception

        End Try

        Return Ris

    End Function

    ''' <summary>Giacenza nel periodo</summary>
    ''' <param name="DataIn">Data Inziale</param>
    ''' <param name="DataFin">Data Finale</param>
    ''' <param name="EsportaGiac">Restituire così com'è il calcolo o solo il codice</param>
    Public Function GetMagazziniMovim(ByVal DataIn As Date, ByVal DataFin As Date, Optional ByVal EsportaGiac As Boolean = False) As ArrayList
        ' Returns one entry per warehouse that has movements for the article in the range.
        Dim Ris As New ArrayList

        Dim Sql As String = ""

        Dim C_QC As String = "Sum(MM_MOV.MM_QTACAR)"
        Dim C_QS As String = "Sum(MM_MOV.MM_QTASCAR)"

        Sql &= "SELECT MM_MOV.MM_CODART, "
        Sql &= "MM_MOV.MM_MAGAZ, "

        Sql &= C_QC & " AS QC, "
        Sql &= C_QS & " AS QS, "
        Sql &= "(" & C_QC & " - " & C_QS & ") AS GIAC "

        Sql &= " FROM MM_MOV "
        ' BETWEEN includes both end dates.
        Sql &= " WHERE MM_DATAMOV BETWEEN " & CSQL(Conv(DataIn, vbDate, ""), ConvSQL.Data, False)
        Sql &= " AND " & CSQL(Conv(DataFin, vbDate, ""), ConvSQL.Data, False)
        Sql &= " AND MM_MOV.MM_CODART = " & CSQL(_Codice, ConvSQL.Testo, False)


        Sql &= " GROUP BY MM_MOV.MM_CODART, "
        Sql &= "MM_MOV.MM_MAGAZ "

        ' Sorting by net stock descending puts the warehouse holding the most first.
        Sql &= " ORDER BY (" & C_QC & " - " & C_QS & ") DESC "

        ' The reader is created without a query and then opened with Sql, passing an empty string
        ' and Nothing rather than DBC_Command and DBC_CN.
        Dim Rs1 As New DBReader(Nothing, Nothing, "", False, Nothing, True)
        Rs1.Open("", Nothing, Sql, False, Nothing)
        Dim MAGAZ As String
        Dim QC As Single, QS As Single, GIAC As Single

        While Rs1.Read
            ' The field is read by its table-qualified name, as in the SELECT list.
            MAGAZ = Conv(Rs1.FieldValue("MM_MOV.MM_MAGAZ").ToString, vbString, "")
            QC = Rs1.FieldValue("QC")
            QS = Rs1.FieldValue("QS")
            GIAC = Rs1.FieldValue("GIAC")

            If EsportaGiac = False Then
                'non esporto il calcolo della giac ma solo il codice magazz.
                Ris.Add(MAGAZ)
            Else
                Dim Str As String
                ' Export format is warehouse;loads;unloads;stock; with a trailing semicolon, e.g.
                ' "W1;100;30;70;".
                Str = MAGAZ & ";"
                Str += Conv(QC, vbString, "") & ";"
                Str += Conv(QS, vbString, "") & ";"
                Str += Conv(GIAC, vbString, "") & ";"

                Ris.Add(Str)
            End If
        End While

        Rs1.Close()
        Rs1 = Nothing

        Return Ris
    End Function

    ''' <summary>Giacenza nel periodo (no taglie/colore)</summary>
    ''' <param name="DataIn">Data Inziale</param>
    ''' <param name="DataFin">Data Finale</param>
    ''' <param name="Variante">Variante ricercata</param>
    ''' <param name="Magazzino">Magazzino ricercato</param>
    Public Function GetGiacenza(ByVal DataIn As Date, ByVal DataFin As Date, Optional ByVal Variante As String = "*", Optional ByVal Magazzino As String = "") As Single()

        Dim GIAC As Single = 0
        Dim QC As Single = 0
        Dim QS As Single = 0

        Try
            ' "*" means all variants; a specific variant is dropped when variants are disabled.
            If Variante <> "*" And Gea.GetGBL_VARIANTI() = False Then Variante = "*"

            Dim Sql As String = ""

            Dim C_QC As String = "Sum(MM_MOV.MM_QTACAR)"
            Dim C_QS As String = "Sum(MM_MOV.MM_QTASCAR)"

            Sql &= "SELECT MM_MOV.MM_CODART, "
            ' The warehouse and variant columns join the SELECT and GROUP BY only when filtered,
            ' so that a single group row results.
            If Magazzino <> "" Then Sql &= "MM_MOV.MM_MAGAZ, "
            If Variante <> "*" Then Sql &= "MM_MOV.MM_VAR, "
            Sql &= C_QC & " AS QC, "
            Sql &= C_QS & " AS QS, "
            Sql &= "(" & C_QC & " - " & C_QS & ") AS GIAC "

            Sql &= " FROM MM_MOV "
            Sql &= " WHERE MM_DATAMOV BETWEEN " & CSQL(Conv(DataIn, vbDate, ""), ConvSQL.Data, False)
            Sql &= " AND " & CSQL(Conv(DataFin, vbDate, ""), ConvSQL.Data, False)
            Sql &= " AND MM_MOV.MM_CODART = " & CSQL(_Codice, ConvSQL.Testo, False)
            If Variante <> "*" Then Sql &= " AND MM_MOV.MM_VAR = " & CSQL(Variante, ConvSQL.Testo, False)
            If Magazzino <> "" Then Sql &= " AND MM_MAGAZ = " & CSQL(Magazzino, ConvSQL.Testo, False)

            Sql &= " GROUP BY MM_MOV.MM_CODART, "
            If Magazzino <> "" Then Sql &= "MM_MOV.MM_MAGAZ, "
            If Variante <> "*" Then Sql &= "MM_MOV.MM_VAR, "

            ' Removes the trailing ", " left by the GROUP BY list, e.g. "GROUP BY
            ' MM_MOV.MM_CODART, " becomes "GROUP BY MM_MOV.MM_CODART".
            Sql = Mid(Sql, 1, Len(Sql) - 2)

            Dim RsGiac As New DBReader(DBC_Command, DBC_CN, Sql, False, Nothing, True)

            ' Only the first group row is read; no movements leaves all three at zero.
            If RsGiac.Read Then
                GIAC = RsGiac.FieldValue("GIAC")
                QC = RsGiac.FieldValue("QC")
                QS = RsGiac.FieldValue("QS")
            Else
                GIAC = 0
                QC = 0
                QS = 0
            End If

            RsGiac.Close()
            RsGiac = Nothing

        Catch ex As Exception
            ' The failure is logged with article, variant and warehouse, and the method still
            ' returns the three values as they stand.
            Dim Mex As New Errore()
            Mex.ManagedInternalError("", Me.GetType.ToString, ErrInt.DbSelectFailed, "Giacenza non calcolata Art." & _Codice & " var." & Variante & " Magaz." & Magazzino, Nothing, False)
        End Try

        ' Index order is stock, loads, unloads, which GetGiacenza_GEAQTA depends on.
        Dim RisultatiF(2) As Single

        RisultatiF(0) = GIAC
        RisultatiF(1) = QC
        RisultatiF(2) = QS

        Return RisultatiF

    End Function



    ''' <summary>Giacenza nel periodo Taglie e colore</summary>
    ''' <param name="DataIn">Data Inziale</param>
    ''' <param name="DataFin">Data Finale</param>
    ''' <param name="Variante">Variante ricercata</param>
    ''' <param name="Magazzino">Magazzino ricercato</param>
    Public Function GetGiacenza_TC(ByVal DataIn As Date, ByVal DataFin As Date, Optional ByVal Variante As String = "*", Optional ByVal Magazzino As String = "") As String()

        Dim GIAC As String = ""
        Dim QC As String = ""
        Dim QS As String = ""

        Try
            ' As in GetGiacenza, a variant filter is ignored when variants are disabled.
            If Variante <> "*" And Gea.GetGBL_VARIANTI() = False Then Variante = "*"


            Dim Sql As String = ""

            ' No grouping here: each movement's breakdown must be combined in code.
            Sql &= "SELECT MM_CODART, "
            If Magazzino <> "" Then Sql &= "MM_MAGAZ, "
            If Variante <> "*" Then Sql &= "MM_VAR, "


            Sql &= "MM_QTACAR, "
            Sql &= "MM_QTASCAR, "
            Sql &= "MM_QTACAR_TC, "
            Sql &= "MM_QTASCAR_TC "
            Sql &= " FROM MM_MOV "
            Sql &= " WHERE MM_DATAMOV BETWEEN " & CSQL(Conv(DataIn, vbDate, ""), ConvSQL.Data, False)
            Sql &= " AND " & CSQL(Conv(DataFin, vbDate, ""), ConvSQL.Data, False)
            Sql &= " AND MM_CODART = " & CSQL(_Codice, ConvSQL.Testo, False)
            If Magazzino <> "" Then Sql &= " AND MM_MAGAZ = " & CSQL(Magazzino, ConvSQL.Testo, False)
            If Variante <> "*" Then Sql &= " AND MM_VAR = " & CSQL(Variante, ConvSQL.Testo, False)

            Dim RsGiacTC As New DBReader(DBC_Command, DBC_CN, Sql, False, Nothing, True)
            Dim MMQC As String, MMQS As String

            While RsGiacTC.Read
                MMQC = Conv(RsGiacTC.FieldValue("MM_QTACAR_TC"), vbString, "")
                ' When the text breakdown yields no quantity, the rounded numeric column is used
                ' instead, so movements without a breakdown still count.
                If Gea.GEAQTA_GetQtaFromTC(MMQC) = 0 Then
                    MMQC = Arrotonda(Conv(RsGiacTC.FieldValue("MM_QTACAR"), vbString, ""))
                End If

                MMQS = Conv(RsGiacTC.FieldValue("MM_QTASCAR_TC"), vbString, "")
                If Gea.GEAQTA_GetQtaFromTC(MMQS) = 0 Then
                    MMQS = Arrotonda(Conv(RsGiacTC.FieldValue("MM_QTASCAR"), vbString, ""))
                End If

                QC = Gea.GEAQTA_Operazione("+", QC, MMQC)
                QS = Gea.GEAQTA_Operazione("+", QS, MMQS)

                ' Stock adds each load and subtracts each unload; e.g. rows (load 5, unload 0) and
                ' (load 0, unload 2) give 3.
                GIAC = Gea.GEAQTA_Operazione("+", GIAC, MMQC)
                GIAC = Gea.GEAQTA_Operazione("-", GIAC, MMQS)

            End While
            RsGiacTC.Close()
            RsGiacTC = Nothing

        Catch ex As Exception
            ' Logged the same way as in GetGiacenza; the partial totals are still returned.
            Dim Mex As New Errore()
            Mex.ManagedInternalError("", Me.GetType.ToString, ErrInt.DbSelectFailed, "Giacenza non calcolata Art." & _Codice & " var." & Variante & " Magaz." & Magazzino, Nothing, False)
        End Try

        ' Same stock, loads, unloads order as GetGiacenza, so callers can pair indexes.
        Dim RisultatiF(2) As String

        RisultatiF(0) = GIAC
        RisultatiF(1) = QC
        RisultatiF(2) = QS

        Return RisultatiF
    End Function
End Class
