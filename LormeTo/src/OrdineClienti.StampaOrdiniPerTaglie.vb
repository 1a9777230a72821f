' Adds two order features to OrdineClienti: an A4 landscape report of open order quantities split
' by size, and a list view that shows the price list entry for each line of the current order.
' StampaOrdiniPerTaglie builds one query of unfilled order lines sorted by article and walks it
' row by row. It prints an article header whenever the article code changes and accumulates each
' row's per-size residual into StampaOrdiniPerTaglie_Totali. StampaOrdiniPerTaglie_TotaliArt
' prints that running total, with optional stock and availability rows, for the article held in
' StampaOrdiniPerTaglie_OldArt. These two class-level fields are the only state shared between the
' methods, so the total must be printed before OldArt changes. UCWPF_SLV_VerificaPrezziListini is
' independent: it reads the in-memory order lines, not the database.
Imports ClsB_Base

Partial Public Class OrdineClienti
    Inherits Documenti



#If Not BASELIGHT Then
    Public Sub StampaOrdiniPerTaglie(ByVal SELEZWHERE As String, ByVal SoloTipoOrdine As String, ByVal Preview As Boolean, ByVal StampaAncheGiacenze As Boolean, ByVal SoloFornAbit As String)
        [Global].APPLICATION_PRINTPREVIEW = Preview
        ' "???" marks that no article has been printed yet: TotaliArt returns at once while it is
        ' set, and the first printable row differs from it, so it opens the first article header
        ' (unless an article code is literally "???").
        StampaOrdiniPerTaglie_OldArt = "???"
        StampaOrdiniPerTaglie_Totali = Nothing

        Dim Printer As Object
        ' All report columns line up on a 62-character prefix followed by 5-character size
        ' columns; the header adds 24+10+11+11+6 = 62 before the 70-wide TAGLIE title.
        Printer = Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.A4_Landscape, False, "", True, "ASK", "", False)

        ' When no printer object is returned, the report is abandoned before any query runs.
        If Printer Is Nothing Then
            Exit Sub
        End If
        Printer.PDoc.DocumentName = "Stampa Ordinato per Taglie"
        '_____________________________
        Dim MyColonne As String = ""
        '___
        MyColonne = ""
        MyColonne = MyColonne & [Global].ConvSSFixedLength("Articolo/Cl.o Forn.", 24)
        MyColonne = MyColonne & [Global].ConvSSFixedLength("Ordine N.", 10)
        MyColonne = MyColonne & [Global].ConvSSFixedLength("Del", 11)
        MyColonne = MyColonne & [Global].ConvSSFixedLength("Consegna", 11)
        ' Caption for the TO_AN_JOLLY1 column, printed as the last 6 characters of each detail
        ' row's prefix.
        Dim Descri As String = Gea.GetGBL_ANJOLLY(1, False)
        MyColonne = MyColonne & [Global].ConvSSFixedLength(Descri, 6)
        MyColonne = MyColonne & [Global].ConvSSFixedLength("TAGLIE", 70)
        Printer.AddRow(MyColonne, ClsB_Base.Printer.TypeOfRow.Intestazione1)
        '_____________________________
        Try


            Dim SQL As String
            SQL = DBCreaJoin("OR_DETTAGLIO", "OR_TESTATA", "OR_DETTAGLIO.DO_NUMERO = OR_TESTATA.TO_NUMERO")
            SQL = DBCreaJoin(SQL, "AN_ANAG", "OR_TESTATA.TO_CLIFAT = AN_ANAG.AN_COD")
            If SoloFornAbit <> "" Then
                ' MA_ANAG is joined only when a supplier filter is given, because only the MA_FORN
                ' condition below needs it.
                SQL = DBCreaJoin(SQL, "MA_ANAG", "OR_DETTAGLIO.DO_ART = MA_ANAG.MA_COD")
            End If
            '*_
            SQL = "SELECT OR_TESTATA.TO_TIPO, OR_TESTATA.TO_CLIFAT, OR_TESTATA.TO_DATAORD, OR_TESTATA.TO_DATACONS, OR_TESTATA.TO_TIPO_ES, OR_TESTATA.TO_NUMERO_ES, OR_TESTATA.TO_CLISPED, OR_TESTATA.TO_AN_JOLLY1, AN_ANAG.AN_RAGSOC, OR_DETTAGLIO.* " &
                  " FROM " & SQL & " " & SELEZWHERE
            ' An explicit order type narrows the report to that type; otherwise both customer
            ' orders and supplier orders are included.
            If SoloTipoOrdine <> "" Then
                SQL = SQL & " AND OR_TESTATA.TO_TIPO = " & CSQL(SoloTipoOrdine, ConvSQL.dbSQL_Text, False)
            Else
                'disabilito il vecchio ricalcolo giacenze/disponibilit per ordine cliente (fatturato/carico) ed uso le giacenze per taglie
                SQL = SQL & " AND ( OR_TESTATA.TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_ORDINE, ConvSQL.dbSQL_Text, False)
                SQL = SQL & " OR OR_TESTATA.TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_ORDFOR, ConvSQL.dbSQL_Text, False) & ") "
            End If
            If SoloFornAbit <> "" Then
                SQL = SQL & " AND MA_ANAG.MA_FORN = " & CSQL(SoloFornAbit, ConvSQL.dbSQL_Text, False)
            End If
            ' Only order headers not yet marked as filled are read.
            SQL = SQL & " AND OR_TESTATA.TO_EVASO = " & CSQL(False, ConvSQL.dbSQL_Boolean, False)
            ' Sorting by article first is required: the grouping logic below only detects a change
            ' of article, so unsorted rows would split one article into several groups with
            ' separate totals.
            SQL = SQL & " ORDER BY OR_DETTAGLIO.DO_ART, OR_DETTAGLIO.DO_DATAPCONS, OR_TESTATA.TO_DATAORD, OR_TESTATA.TO_TIPO_ES, OR_TESTATA.TO_NUMERO_ES"

            Dim Cont As Integer = 0
            Dim RigaDesADT As String = ""
            Dim Sconto As Double = 0
            '*_
            Dim MyReaderOR As DBReader = New DBReader(Nothing, Nothing, SQL, False, Nothing, True)
            Do While MyReaderOR.Read
                ' Lets the desktop UI repaint during long reads; skipped in web projects, where no
                ' message loop exists.
                If IsWebProject() = False Then
                    System.Windows.Forms.Application.DoEvents()
                End If
                '_____________________________
                Try
                    '_____________________________
                    Dim DataEvConsegna As Date = Conv(MyReaderOR.FieldValue("DO_DATAPCONS"), VariantType.Date, "")
                    If DataEvConsegna < Conv(MyReaderOR.FieldValue("TO_DATAORD"), VariantType.Date, "") Then DataEvConsegna = Conv(MyReaderOR.FieldValue("TO_DATACONS"), VariantType.Date, "")
                    Dim Articolo As String = Conv(MyReaderOR.FieldValue("OR_DETTAGLIO.DO_ART"), VariantType.String, "")
                    ' Residual per size = ordered minus delivered, worked on the size-coded
                    ' quantity strings.
                    Dim QtaTc As String = GEAQTA_Sottrae(Conv(MyReaderOR.FieldValue("DO_QTA_TC"), VariantType.String, ""), Conv(MyReaderOR.FieldValue("DO_QTACONS_TC"), VariantType.String, ""))
                    ' Customer orders are negated so that they count as demand against stock and
                    ' supplier orders as supply: 10 ordered and 4 delivered on a customer order
                    ' gives -6, while the same figures on a supplier order give +6.
                    If Conv(MyReaderOR.FieldValue("TO_TIPO"), VariantType.String, "") = Gea.GetGBL_TIPOORDINE_ORDINE Then
                        QtaTc = GEAQTA_Moltiplica(QtaTc, -1)
                    End If
                    ' TotTK is the total of the residual across all sizes; a row whose total is
                    ' zero is neither printed nor added to the totals.
                    Dim TotTK As Single = GEAQTA_GetQtaFromTC(QtaTc)
                    Dim DaConsegnare_GEAQTA As New GEA_Quantita
                    DaConsegnare_GEAQTA = GEAQTA_SetQta(DaConsegnare_GEAQTA, TotTK, QtaTc)
                    '_____________________________
                    If TotTK <> 0 Then
                        'stampa totali articolo prec.
                        If StampaOrdiniPerTaglie_OldArt <> Articolo Then
                            If StampaAncheGiacenze = True Then
                                StampaOrdiniPerTaglie_TotaliArt(Printer)
                            Else
                                Call Printer.AddRow("")
                            End If
                            '_____________________________
                            Dim Maga1 As New Maga(Articolo, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                            Dim Taglie As String = Maga1.TC_Taglie
                            Dim SSearch As String = Conv(Articolo, VariantType.String, "") + " " + Conv(Maga1.Descri, VariantType.String, "")
                            '_____________________________
                            MyColonne = ""
                            MyColonne = MyColonne & [Global].ConvSSFixedLength(Conv(SSearch, VariantType.String, ""), 62)
                            '_____________________________
                            Dim Cont1 As Integer = 0
                            ' The first element of the returned list is skipped, so the size
                            ' labels start right after the 62-character prefix, above the quantity
                            ' columns of the detail rows.
                            For Each Taglia As String In GetLista_TaglieColori(Taglie, "T")
                                Cont1 = Cont1 + 1
                                If Cont1 > 1 Then
                                    MyColonne = MyColonne & [Global].ConvSSFixedLength(Conv(Taglia, VariantType.String, ""), 5, True)
                                End If
                            Next
                            Printer.AddRow(MyColonne)
                            StampaOrdiniPerTaglie_OldArt = Articolo
                            'azzero il totale
                            StampaOrdiniPerTaglie_Totali = GEAQTA_SetQta(StampaOrdiniPerTaglie_Totali, 0, "")
                        End If
                        ''_____________________________
                        MyColonne = ""
                        ' Detail prefix widths 1+6+17+1+1+7+1+11+11+6 add up to 62, matching the
                        ' header and the size labels.
                        MyColonne = MyColonne & [Global].ConvSSFixedLength("", 1)
                        MyColonne = MyColonne & [Global].ConvSSFixedLength(Conv(MyReaderOR.FieldValue("TO_CLISPED"), VariantType.String, ""), 6)
                        '_____________________________
                        MyColonne = MyColonne & [Global].ConvSSFixedLength(Conv(MyReaderOR.FieldValue("AN_RAGSOC"), VariantType.String, ""), 17)
                        '_____________________________
                        MyColonne = MyColonne & [Global].ConvSSFixedLength("", 1)
                        MyColonne = MyColonne & [Global].ConvSSFixedLength(Conv(MyReaderOR.FieldValue("TO_TIPO_ES"), VariantType.String, ""), 1)
                        MyColonne = MyColonne & [Global].ConvNSFormat(Conv(MyReaderOR.FieldValue("TO_NUMERO_ES"), VariantType.Double, ""), 0, 7, True, True, False, False)
                        MyColonne = MyColonne & [Global].ConvSSFixedLength("", 1)
                        MyColonne = MyColonne & [Global].ConvSSFixedLength(Conv(MyReaderOR.FieldValue("TO_DATAORD"), VariantType.String, ""), 11)
                        MyColonne = MyColonne & [Global].ConvSSFixedLength(Conv(MyReaderOR.FieldValue("DO_DATAPCONS"), VariantType.String, ""), 11)
                        MyColonne = MyColonne & [Global].ConvSSFixedLength(Conv(MyReaderOR.FieldValue("TO_AN_JOLLY1"), VariantType.String, ""), 6)
                        '_____________________________
                        Try
                            ' The per-size array is read from index 1 up to the configured
                            ' maximum, capped at 16 columns (16 × 5 = 80 characters).
                            Dim QtaTK() As Single = Gea.GEAQTA_GetQtaXTaglieFromTC(DaConsegnare_GEAQTA)
                            '_____________________________
                            Dim MaxTaglie As Integer = GetGBL_TAGLIECOLORI_MAXTAGLIE()
                            If MaxTaglie > 16 Then MaxTaglie = 16
                            ' If the array has fewer entries than MaxTaglie, the exception is
                            ' swallowed and the row is still printed with the size columns added
                            ' so far.
                            For Cont = 1 To MaxTaglie
                                '_____________________________
                                MyColonne = MyColonne & [Global].ConvNSFormat(Conv(QtaTK(Cont), VariantType.Double, ""), 0, 5, True, False, False, False)
                            Next
                        Catch ex As Exception
                        End Try
                        Printer.AddRow(MyColonne)
                        ' Running per-size total for the current article, signed as above.
                        StampaOrdiniPerTaglie_Totali = GEAQTA_Somma(StampaOrdiniPerTaglie_Totali, DaConsegnare_GEAQTA)
                    End If
                Catch ex As Exception
                    Dim xxx As String = ""
                    ' A row that fails is logged and skipped; the loop goes on with the next row.
                    Dim MyLogRiga As New Log("Stampa Ordini Per Taglie: riga ordine non stampata. " & ex.Message, Log.LogType.Info, "", #1/1/1900#, "")
                End Try
            Loop
            MyReaderOR.Close()
            MyReaderOR = Nothing
            'stampa totali ultimo articolo prec.
            If StampaAncheGiacenze = True Then
                StampaOrdiniPerTaglie_TotaliArt(Printer)
            Else
                Call Printer.AddRow("")
            End If
            '_____________________________
        Catch ex As Exception
            ' Any failure while querying or reading is reported, and execution still reaches the
            ' print call below with whatever rows were already added.
            ErroreGestito(NomePagina, "Stampa Ordini Per Taglie", ErrInt.NoPrinter, "Errore di impostazione stampa", Nothing)
        End Try
        '_____________________________
        Call Stampa_DbClassEseguiStampa(Printer, False, True, False, True)
    End Sub

    ''' <summary>
    ''' Prints the totals row for the article in StampaOrdiniPerTaglie_OldArt, then its stock and
    ''' availability rows, then a blank line, and finally resets the running total to zero.
    ''' </summary>
    Private Sub StampaOrdiniPerTaglie_TotaliArt(ByVal Printer As Object)

        If StampaOrdiniPerTaglie_OldArt = "???" Then Exit Sub

        '_____________________________
        Dim MyColonne As String = ""
        '___
        MyColonne = ""
        ' 52 blank characters plus the 10-character label keep the 62-character prefix used by the
        ' detail rows.
        MyColonne = MyColonne & [Global].ConvSSFixedLength(Conv("", VariantType.String, ""), 52)
        MyColonne = MyColonne & [Global].ConvSSFixedLength(Conv("Totali ", VariantType.String, ""), 10)
        ' Declared outside the Try so the availability loop below can reuse the totals; if reading
        ' the totals fails it stays Nothing, the availability loop throws, and the Giacenza and
        ' Dispon. rows are silently omitted.
        Dim QtaTK() As Single = Nothing
        Try
            Dim Cont As Integer = 0
            QtaTK = Gea.GEAQTA_GetQtaXTaglieFromTC(StampaOrdiniPerTaglie_Totali)
            '_____________________________
            Dim MaxTaglie As Integer = GetGBL_TAGLIECOLORI_MAXTAGLIE()
            If MaxTaglie > 16 Then MaxTaglie = 16
            For Cont = 1 To MaxTaglie
                '_____________________________
                MyColonne = MyColonne & [Global].ConvNSFormat(Conv(QtaTK(Cont), VariantType.Double, ""), 0, 5, True, False, False, False)
            Next
        Catch ex As Exception
        End Try
        Printer.AddRow(MyColonne)

        Dim GiacQtaTK() As Single = Nothing
        Try
            Dim MyColonne1 As String = ""
            MyColonne1 = ""
            MyColonne1 = MyColonne1 & [Global].ConvSSFixedLength(Conv("", VariantType.String, ""), 52)
            MyColonne1 = MyColonne1 & [Global].ConvSSFixedLength(Conv("Giacenza ", VariantType.String, ""), 10)
            '_____________________________
            Dim MyColonne2 As String = ""
            MyColonne2 = ""
            MyColonne2 = MyColonne2 & [Global].ConvSSFixedLength(Conv("", VariantType.String, ""), 52)
            MyColonne2 = MyColonne2 & [Global].ConvSSFixedLength(Conv("Dispon. ", VariantType.String, ""), 10)

            '_____________________________
            Dim Articolo As String = StampaOrdiniPerTaglie_OldArt
            Dim Maga1 As New Maga(Articolo, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
            Dim GiacenzaGEAQTA(2) As GEA_Quantita
            '_____________________________
            GiacenzaGEAQTA = Maga1.GetGiacenza_GEAQTA(GetGBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, "*", "")
            '_____________________________
            GiacQtaTK = Gea.GEAQTA_GetQtaXTaglieFromTC(GiacenzaGEAQTA(0))
            '_____________________________
            Dim Cont As Integer = 0
            Dim MaxTaglie As Integer = GetGBL_TAGLIECOLORI_MAXTAGLIE()
            If MaxTaglie > 16 Then MaxTaglie = 16
            For Cont = 1 To MaxTaglie
                '_____________________________
                MyColonne1 = MyColonne1 & [Global].ConvNSFormat(Conv(GiacQtaTK(Cont), VariantType.Double, ""), 0, 5, True, False, False, False)
                ' Availability per size = stock + order total. Since customer residuals are
                ' negative and supplier residuals positive, stock 5 with a customer residual of -6
                ' and a supplier residual of +3 gives 5 + (-3) = 2.
                Dim QTA11 As Double = Conv(GiacQtaTK(Cont), VariantType.Double, "") + Conv(QtaTK(Cont), VariantType.Double, "")
                MyColonne2 = MyColonne2 & [Global].ConvNSFormat(Conv(QTA11, VariantType.Double, ""), 0, 5, True, False, False, False)
            Next
            ' Both rows are added only after every size column has been built, so a failure
            ' part-way through prints neither of them.
            Printer.AddRow(MyColonne1)
            Printer.AddRow(MyColonne2)
        Catch ex As Exception
        End Try
        Printer.AddRow("")

        'azzero il totale
        StampaOrdiniPerTaglie_Totali = GEAQTA_SetQta(StampaOrdiniPerTaglie_Totali, 0, "")
        '_____________________________
    End Sub
#End If


    ''' <summary>
    ''' Sets up an eight-column list view, then, for each line of the current order, reads the price
    ''' list entry keyed by customer or supplier flag, invoicing party, currency, article and
    ''' variant, and adds a row with price, three discounts and the date of the last change.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub UCWPF_SLV_VerificaPrezziListini(ByVal ListView1 As ClsB_BaseUC.UCWPF_SuperListView, ByRef DT As DataTable)
        If ListView1 IsNot Nothing Then
            '----------------------------------------------------------------------
            ListView1.SetControl(Nothing, False, False, "", "", Nothing, 24)

            ' The column keys given here must match the names assigned to Row below, or the
            ' assignments fail and that line is dropped by its Try.
            ListView1.AddColumn("CodComp", 120, "Cod.Articolo", GetType(System.String), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("Comp", 240, "Articolo", GetType(System.String), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("Var", 50, "Variante", GetType(System.String), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("Prezzo", 90, "Prezzo", GetType(System.Double), True, "", Nothing, Nothing, GetGBL_FORMAT_DOUBLE_S, True)
            ListView1.AddColumn("Sc1", 40, "Sc.1", GetType(System.Single), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("Sc2", 40, "Sc.2", GetType(System.Single), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("Sc3", 40, "Sc.3", GetType(System.Single), True, "", Nothing, Nothing, "", True)
            ListView1.AddColumn("DataUltMod", 100, "Data Ultima Modifica", GetType(System.DateTime), True, "", Nothing, Nothing, "", True)
        End If

        If DT IsNot Nothing Then
        End If


        Try

            Dim OrdiniCliente_RigaELE As OrdiniCliente_Riga
            '_____________________________
            For Each OrdiniCliente_RigaELE In OrdiniCliente_Righe


                ' A line whose lookup or row building fails is skipped silently; the remaining
                ' lines are still processed.
                Try
                    Dim CodArt As String = Conv(OrdiniCliente_RigaELE.Prodotto.Art, VariantType.String, "")
                    Dim CodVar As String = Conv(OrdiniCliente_RigaELE.Prodotto.Var, VariantType.String, "")
                    Dim Qta As Single = Conv(OrdiniCliente_RigaELE.Prodotto.Qta.Qta, VariantType.Single, "")
                    Dim QtaDaConsegnare As Single = Conv(OrdiniCliente_RigaELE.Prodotto.Qta.Qta, VariantType.Single, "") - Conv(OrdiniCliente_RigaELE.QtaCons.Qta, VariantType.Single, "")


                    '------------------------------------------------------------------------------------
                    Dim Listino_ChiaveK As Listino_Chiave = Listino_GetPK(IsCliente, Conv(CliForFat, VariantType.String, ""), Conv(Valuta, VariantType.String, ""), Conv(CodArt, VariantType.String, ""), CodVar)
                    Dim Listino_GestK As New Listino(Listino_ChiaveK, Nothing, #1/1/2000#)
                    Dim DataUltMod As Date = Conv(Listino_GestK.DataUltMod, VariantType.Date, "")
                    ' The time part is dropped so the column shows only the date.
                    DataUltMod = DataUltMod.Date

                    '------------------------------------------------------------------------------------
                    'popola listview_superlist
                    If ListView1 IsNot Nothing Then
                        Dim Row As System.Data.DataRow = ListView1.table.NewRow
                        '_____________________________

                        Row("CodComp") = Conv(OrdiniCliente_RigaELE.Prodotto.Art, VariantType.String, "")
                        Row("Comp") = Conv(OrdiniCliente_RigaELE.Prodotto.DescrArt, VariantType.String, "")
                        Row("Var") = Conv(OrdiniCliente_RigaELE.Prodotto.Var, VariantType.String, "")
                        Row("Prezzo") = Conv(Listino_GestK.Pre.Prezzo, VariantType.Double, "")
                        Row("Sc1") = Conv(Listino_GestK.Pre.Sc1, VariantType.Single, "")
                        Row("Sc2") = Conv(Listino_GestK.Pre.Sc2, VariantType.Single, "")
                        Row("Sc3") = Conv(Listino_GestK.Pre.Sc3, VariantType.Single, "")
                        Row("DataUltMod") = Conv(DataUltMod.Date, VariantType.Date, "")

                        ListView1.table.Rows.Add(Row)
                    End If

                    If DT IsNot Nothing Then
                        Dim RowSlv As DataRow = DT.NewRow
                        '_____________________________

                        '------------------------------------------------------------------------------------
                        DT.Rows.Add(RowSlv)
                    End If

                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception

        End Try


        ' Writes an informational log entry that names the runtime type of the object, which may
        ' be a subclass of OrdineClienti.
        Dim MyLog As New Log("Caricata Verifica Prezzi di Listino. Oggetto " & Me.GetType.ToString, Log.LogType.Info, "", #1/1/1900#, "")
    End Sub


End Class
