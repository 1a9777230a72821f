' Lists articles whose stock is below their minimum, lists the suppliers that have purchase prices
' for an article, and exports articles to a MagazzinoVerticale. UCWPF_SLV_ElencoSottoScorta sums
' stock movements per article to get stock and shortfall. For each row it keeps, it looks up the
' nearest open supplier order and calls ListaFornitoriPrezzi to name the main and alternative
' suppliers, then adds the row to the list view. ListaFornitoriPrezzi returns semicolon-separated
' strings. The report and ListaFornitoriPrezziToString split these strings back by column
' position, so the field order is shared by all three. ExportMagazVerticale reads articles with a
' caller-supplied filter and passes them to MagazzinoVerticale one at a time, then makes one final
' bulk insert.
Imports ClsB_Base
Imports ClsB_BaseUC


Partial Public Class Maga
    Inherits DBClass

    ''' <summary>
    ''' Fills UC_ListWiew with one row per article and variant (and per warehouse when Magazzino is
    ''' given), taken from movements dated between DataIn and DataFin inclusive. Only articles below
    ''' MA_GIACMIN are kept, unless SoloSottoscorta is False. Window is late-bound: its
    ''' ProcessNumber is captured here and checked again while reading, so a newer load on the same
    ''' window makes this one stop early.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub UCWPF_SLV_ElencoSottoScorta(WhereClause As String, UC_ListWiew As UCWPF_SuperListView,
                                           Optional ByVal SoloSottoscorta As Boolean = True,
                                           Optional DataIn As Date = #1/1/1900#, Optional DataFin As Date = #12/31/2100#,
                                           Optional Magazzino As String = "", Optional ByVal Window As Object = Nothing)

        ' If Window has no usable ProcessNumber, the error is swallowed and ProcessNumber stays 0.
        ' The later checks then throw and are ignored too, so loading continues to the end.
        Dim ProcessNumber As Integer = 0
        Try
            If Window IsNot Nothing Then ProcessNumber = Window.ProcessNumber()
        Catch ex As Exception
        End Try

        Dim sSQL As String
        Dim sCampoCarico As String = "Sum(MM_MOV.MM_QTACAR)"
        Dim sCampoScarico As String = "Sum(MM_MOV.MM_QTASCAR)"

        sSQL = ""
        ' Estrae il saldo del magazzino in quantità in base alla movimentazione
        sSQL &= "SELECT MM_MOV.MM_CODART, "
        sSQL &= "MM_MOV.MM_VAR, "
        ' The warehouse column is selected and grouped only when a warehouse is given, so without
        ' one the stock is summed across all warehouses. The same condition in the GROUP BY must
        ' stay paired with this one, or the grouping won't match the select list.
        If Magazzino <> "" Then sSQL &= "MM_MOV.MM_MAGAZ, "
        sSQL &= Table & ".MA_DESCRI, "
        sSQL &= Table & ".MA_FORN, "
        sSQL &= Table & ".MA_GIACMIN, "
        sSQL &= sCampoCarico & " AS QC, "
        sSQL &= sCampoScarico & " AS QS, "
        ' Worked example: MA_GIACMIN 100, loads 150 and unloads 80 give GIAC 70 and MANCANTI 100 -
        ' 70 = 30. With a minimum of 50, the same movements give -20, which the reading loop drops
        ' unless SoloSottoscorta is False.
        sSQL &= "(" & sCampoCarico & " - " & sCampoScarico & ") AS GIAC, "
        ' mancanti
        sSQL &= "( " & Table & ".MA_GIACMIN - (" & sCampoCarico & " - " & sCampoScarico & ")) AS MANCANTI, "
        ' Taglia ultima virgola
        sSQL = Mid(sSQL, 1, Len(sSQL) - 2)
        ' Because of the inner join, movements whose article code is missing from Table are
        ' ignored. Articles with no movements in the date range never appear, even if their
        ' minimum is above zero.
        sSQL &= " FROM MM_MOV INNER JOIN " & Table & " ON MM_MOV.MM_CODART = " & Table & ".MA_COD "
        ' Both bounds are inclusive. With the default arguments every movement matches.
        sSQL &= " WHERE MM_DATAMOV BETWEEN " & CSQL(Conv(DataIn, VariantType.Date, ""), ConvSQL.Data, False) & " AND " & CSQL(Conv(DataFin, VariantType.Date, ""), ConvSQL.Data, False)
        If Magazzino <> "" Then sSQL &= " AND MM_MAGAZ = " & CSQL(Magazzino, ConvSQL.Stringa, False)
        If SoloSottoscorta = True Then
        End If
        ' WhereClause is appended after the WHERE conditions exactly as given, so it must be empty
        ' or begin with " AND".
        sSQL &= WhereClause
        sSQL &= " GROUP BY MM_MOV.MM_CODART, "
        sSQL &= "MM_MOV.MM_VAR, "
        If Magazzino <> "" Then sSQL &= "MM_MOV.MM_MAGAZ, "
        sSQL &= Table & ".MA_DESCRI, "
        sSQL &= Table & ".MA_FORN, "
        sSQL &= Table & ".MA_GIACMIN, "
        ' Taglia ultima virgola
        sSQL = Mid(sSQL, 1, Len(sSQL) - 2)

        Dim sSQLGroup As String = sSQL

        ' The columns added below must match the names that each DataRow fills later in the loop.
        UC_ListWiew.SetControl(Nothing, False, False, "", "", Nothing, 24)
        UC_ListWiew.AddColumn("CODART", 180, "Cod.Articolo", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("DESCRART", 200, "Descrizione", GetType(String), True, "", Nothing, Nothing, "", True)
        Dim VarLenght As Integer = 0
        If GetGBL_VARIANTI() Then VarLenght = 50
        ' The variant column gets width 0 unless GetGBL_VARIANTI returns True; then it gets 50.
        UC_ListWiew.AddColumn("VAR", VarLenght, "Var.", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("GIACMIN", 70, "Giac.Min.", GetType(Single), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("GIACENZA", 70, "Giacenza", GetType(Single), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("MANCANTI", 70, "Mancanti", GetType(Single), True, "", Nothing, Nothing, "", True)
        ' DATAPROX, ORDPROX and QTAPROX are filled from the earliest open supplier order line of
        ' the article and variant.
        UC_ListWiew.AddColumn("DATAPROX", 90, "Data Pross.Consegna", GetType(Date), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("ORDPROX", 80, "Ord.Pross.Consegna", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("QTAPROX", 60, "Qta.Pross.Consegna", GetType(Single), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("CODFORN", 50, "Cod.Fornitore", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("DESCRFORN", 120, "Fornitore", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("FORNITORI", 280, "Altri Fornitori", GetType(String), True, "", Nothing, Nothing, "", True)
        Dim Rs As DBReader = Nothing
        Try
            Dim Righe As Integer = 0
            Rs = New DBReader(Nothing, Nothing, sSQLGroup, False, Nothing, True)
            While Rs.Read
                ClsB_Base.Form.DoEvents()
                Try
                    ' DoEvents lets the window start a new load, which changes its ProcessNumber.
                    ' Exit Sub then abandons this load, and the Finally block still closes Rs.
                    If Window IsNot Nothing Then If ProcessNumber <> Window.ProcessNumber() Then Exit Sub
                Catch ex As Exception
                End Try
                ' Any error while building a row, such as a conversion or query failure, skips
                ' only that row; reading goes on with the next one.
                Try
                    ' Mancanti is read first so that rows not below minimum are dropped before the
                    ' per-row order and supplier queries run.
                    Dim Mancanti As Single = Conv(Rs.FieldValue("MANCANTI"), VariantType.Single, "")
                    If SoloSottoscorta = False Or Mancanti > 0 Then
                        Dim CODART As String = Conv(Rs.FieldValue("MM_MOV.MM_CODART"), VariantType.String, "")
                        Dim VAR As String = Conv(Rs.FieldValue("MM_MOV.MM_VAR"), VariantType.String, "")
                        Dim DESCRART As String = Conv(Rs.FieldValue(Table & ".MA_DESCRI"), VariantType.String, "")
                        Dim GIACMIN As Double = Conv(Rs.FieldValue(Table & ".MA_GIACMIN"), VariantType.Double, "")
                        Dim GIACENZA As Double = Conv(Rs.FieldValue("GIAC"), VariantType.Double, "")
                        Dim CODFORN As String = Conv(Rs.FieldValue(Table & ".MA_FORN"), VariantType.String, "")
                        Dim DESCRFORN As String = ""
                        ' Prende la data + prossima e quantità
                        ' legge l'ordine fornitore con data piu vicina
                        Dim rox As DBReader
                        ' Fa il select dell'articolo da ordinare
                        Dim DatPross As Date = #1/1/2100#
                        ' When no open order exists, DatPross stays 1/1/2100, Ord stays empty and
                        ' QtaInOrdine stays 0, and these values go into the row.
                        Dim Ord As String = ""
                        Dim QtaInOrdine As Double = 0
                        rox = New DBReader(Nothing, Nothing, "", False, Nothing, True)
                        sSQL = "SELECT * "
                        sSQL &= " FROM OR_DETTAGLIO INNER JOIN OR_TESTATA ON OR_DETTAGLIO.DO_NUMERO = OR_TESTATA.TO_NUMERO "
                        sSQL &= " WHERE TO_TIPO = " & CSQL(GetGBL_TIPOORDINE_ORDFOR(), ConvSQL.Stringa, False)
                        sSQL &= " AND DO_ART = " & CSQL(CODART, ConvSQL.Stringa, False)
                        sSQL &= " AND DO_VAR = " & CSQL(VAR, ConvSQL.Stringa, False)
                        ' An order line counts as open only while its delivered quantity is less
                        ' than its ordered quantity, both in the first unit of measure.
                        sSQL &= " AND DO_QTACONS_UNMIS1 < DO_QTA_UNMIS1 "
                        ' The lines are sorted by expected delivery date, and the loop below reads
                        ' only the first one, so the earliest open line wins. QtaInOrdine takes
                        ' that line's DO_QTA field.
                        sSQL &= " ORDER BY DO_DATAPCONS "
                        rox.Open("", Nothing, sSQL, False, Nothing)
                        While rox.Read()
                            DatPross = Conv(rox.FieldValue("DO_DATAPCONS"), VariantType.Date, "")
                            Ord = Conv(rox.FieldValue("DO_NUMERO"), VariantType.String, "")
                            QtaInOrdine = Conv(rox.FieldValue("DO_QTA"), VariantType.Double, "")
                            Exit While
                        End While
                        rox.Close()
                        rox = Nothing

                        Dim FORNITORI As String = ""
                        ' The supplier list is first looked up for the exact variant.
                        Dim Prezzi As Collection = ListaFornitoriPrezzi(CODART, VAR)
                        ' Se non ha trovato Articolo con variente specifica estrae le condizioni generiche
                        If Prezzi.Count = 0 And Conv(VAR, VariantType.Empty, "") <> "" Then
                            ' This fallback runs only for a non-empty variant with no entries of
                            ' its own; it retries with the variant argument left at its default.
                            Prezzi = ListaFornitoriPrezzi(CODART)
                        End If
                        If Prezzi.Count > 0 Then
                            Dim i As Integer
                            ' Collection indexes start at 1, so the loop runs from 1 to Count.
                            For i = 1 To Prezzi.Count
                                Dim r As String = Prezzi.Item(i)
                                Dim cFornit As String = CampoMemoRigaColonna(r, 1, 1, ";")
                                Dim DescrFornit As String = CampoMemoRigaColonna(r, 1, 2, ";")
                                Dim Importo As Double = Conv(CampoMemoRigaColonna(r, 1, 3, ";"), VariantType.Double, "")
                                Dim Valuta As String = CampoMemoRigaColonna(r, 1, 4, ";")
                                ' Example with entries A, B, C. If MA_FORN is empty, A becomes
                                ' CODFORN and DESCRFORN takes A's name; B and C then go to
                                ' FORNITORI as "B; C; ". If MA_FORN is B, A and C go to FORNITORI
                                ' and B's name fills DESCRFORN.
                                If CODFORN = "" Then
                                    CODFORN = Conv(cFornit, VariantType.String, "")
                                    DESCRFORN = Conv(DescrFornit, VariantType.String, "")
                                Else
                                    If cFornit = CODFORN Then
                                        DESCRFORN = Conv(DescrFornit, VariantType.String, "")
                                    Else
                                        FORNITORI = FORNITORI + Conv(DescrFornit, VariantType.String, "") + "; "
                                    End If
                                End If
                            Next
                        Else
                            FORNITORI = ""
                        End If
                        ' Se non è stato trovato il fornitore prova a cercarlo direttamente
                        ' Esamina se esiste un fornitore 
                        If DESCRFORN = "" Then
                            If CODFORN <> "" Then
                                Dim MyAnag As AnagRead = GetAnagRead(CODFORN)
                                DESCRFORN = Conv(MyAnag.DatiAnag.RagSoc, VariantType.String, "")
                            End If
                        End If

                        ClsB_Base.Form.DoEvents()
                        ' Blocca thread
                        Try
                            ' A second cancellation check runs after the slower per-row queries,
                            ' just before the row is added.
                            If Window IsNot Nothing Then If ProcessNumber <> Window.ProcessNumber() Then Exit Sub
                        Catch ex As Exception
                        End Try

                        Righe = Righe + 1
                        Dim RowTB As DataRow = UC_ListWiew.table.NewRow()
                        RowTB("CODART") = Conv(CODART, VariantType.String, "")
                        RowTB("DESCRART") = Conv(DESCRART, VariantType.String, "")
                        RowTB("VAR") = Conv(VAR, VariantType.String, "")
                        ' Quantities are converted to Single and then passed through Arrotonda
                        ' before being stored.
                        RowTB("GIACMIN") = Arrotonda(Conv(GIACMIN, VariantType.Single, ""))
                        RowTB("GIACENZA") = Arrotonda(Conv(GIACENZA, VariantType.Single, ""))
                        RowTB("MANCANTI") = Arrotonda(Conv(Mancanti, VariantType.Single, ""))
                        RowTB("DATAPROX") = Conv(DatPross, VariantType.Date, "")
                        RowTB("ORDPROX") = Conv(Ord, VariantType.String, "")
                        RowTB("QTAPROX") = Arrotonda(Conv(QtaInOrdine, VariantType.Single, ""))
                        RowTB("CODFORN") = Conv(CODFORN, VariantType.String, "")
                        RowTB("DESCRFORN") = Conv(DESCRFORN, VariantType.String, "")
                        RowTB("FORNITORI") = Conv(FORNITORI, VariantType.String, "")
                        UC_ListWiew.table.Rows.Add(RowTB)
                    End If
                Catch ex As Exception
                End Try
            End While
            Rs.Close()
            Rs = Nothing
        Catch ex As Exception
        Finally
            Try
                If Rs IsNot Nothing Then Rs.Close()
            Catch ex As Exception
            End Try
        End Try
        ' The log entry is written after a normal end or a caught error. A cancelled load leaves
        ' through Exit Sub and writes no entry.
        Dim Log As Log = New Log("Caricata ListView Stato Avanzamento Ordine. Oggetto " & Me.GetType.ToString, ClsB_Base.Log.LogType.Primary, "", #1/1/1900#, "")
    End Sub


    ' restituisce i fornitori da cui è possibile approvigionare l'articolo
    ' Restituisce collection del tipo , "CodFornit ; DescrFornit ; Importo ; Valuta ; Note ; "
    Public Function ListaFornitoriPrezzi(Optional CodArt As String = "", Optional Variante As String = "") As Collection
        ' Without a code, the member Codice is used, so the lookup applies to the current article.
        If CodArt = "" Then CodArt = Codice
        Dim r As New Collection
        ClearCollection(r)

        Try
            Dim rs As New DBReader(Nothing, Nothing, "", False, Nothing, True)
            Dim sSQL As String
            sSQL = "SELECT AN_ANAG.AN_RAGSOC, LS_PREF.* "
            sSQL &= " FROM LS_PREF INNER JOIN AN_ANAG ON LS_PREF.LS_CLIFOR = AN_ANAG.AN_COD "
            ' Only purchase price-list rows are read. The variant is compared by equality, so only
            ' rows whose LS_VAR equals the passed Variante are returned.
            sSQL &= " WHERE LS_TIPO = " & CSQL(GEA_TipoListino.Acquisti, ConvSQL.Numero, False) & " AND LS_CODART = " & CSQL(CodArt, ConvSQL.Stringa, False)
            sSQL &= " AND LS_VAR = " & CSQL(Variante, ConvSQL.Stringa, False)
            rs.Open("", Nothing, sSQL, False, Nothing)

            Dim CodForn As String
            Dim DescrForn As String
            While rs.Read
                CodForn = Conv(rs.FieldValue("LS_CLIFOR"), VariantType.String, "")
                DescrForn = Conv(rs.FieldValue("AN_RAGSOC"), VariantType.String, "")
                Dim sRiga As String
                ' The amount is computed by CalcolaImporto from the price and three discounts,
                ' with 1 and 0 as the remaining arguments.
                Dim impor As Double = CalcolaImporto(New GEA_Prezzi With {.Prezzo = Conv(rs.FieldValue("LS_PREZZO"), VariantType.Double, ""),
                                                .Sc1 = Conv(rs.FieldValue("LS_SC1"), VariantType.Single, ""),
                                                .Sc2 = Conv(rs.FieldValue("LS_SC2"), VariantType.Single, ""),
                                                .Sc3 = Conv(rs.FieldValue("LS_SC3"), VariantType.Single, "")}, 1, 0)
                Dim Valuta As String = Conv(rs.FieldValue("LS_VALUTA"), VariantType.String, "")
                Dim Note As String = Conv(rs.FieldValue("LS_NOTE"), VariantType.String, "")
                ' Semicolons and line breaks are removed from Note so that it can't add columns or
                ' lines. Callers split each entry by ";" and read it as row 1 through
                ' CampoMemoRigaColonna.
                Note = Note.Replace(";", " ") : Note = Note.Replace(vbCrLf, "-")
                sRiga = ""
                ' Entry layout is code;name;amount;currency;note; and callers read columns 1 to 4
                ' by position.
                sRiga &= CodForn & ";"
                sRiga &= DescrForn & ";"
                sRiga = sRiga + Conv(impor, VariantType.String, "") + ";"
                sRiga &= Valuta & ";"
                sRiga &= Note & ";"
                r.Add(sRiga)
            End While
            rs.Close()
            rs = Nothing
        Catch ex As Exception
        End Try
        ' If the query fails, the entries collected before the error are returned, possibly none.
        Return r
    End Function

    ''' <summary>
    ''' Returns one CRLF-terminated text line per supplier entry of ListaFornitoriPrezzi, or the
    ''' fixed text below when there are no entries.
    ''' </summary>
    Public Function ListaFornitoriPrezziToString(Optional CodArt As String = "", Optional Variante As String = "") As String
        Dim r As String = ""
        Dim Fornitori As Collection = ListaFornitoriPrezzi(CodArt, Variante)
        Dim Forn As String
        For Each Forn In Fornitori
            Dim CodForn As String = CampoMemoRigaColonna(Forn, 1, 1, ";")
            Dim DescrForn As String = CampoMemoRigaColonna(Forn, 1, 2, ";")
            Dim Prezzo As Double = Conv(CampoMemoRigaColonna(Forn, 1, 3, ";"), VariantType.Double, "")
            Dim Valuta As String = CampoMemoRigaColonna(Forn, 1, 4, ";")
            Dim Riga As String = ""
            ' Name and code are padded or cut to 18 and 5 characters so the lines align in
            ' columns. The price is formatted by ConvNSFormat and the currency is fixed at 4
            ' characters.
            Riga &= ConvSSFixedLength(DescrForn, 18, False) & "(" & ConvSSFixedLength(CodForn, 5, False) & "):"
            Riga &= ConvNSFormat(Prezzo, 2, 13, True, True, False, False) & " "
            Riga &= ConvSSFixedLength(Valuta, 4, False)
            r &= Riga & vbCrLf
        Next
        If r = "" Then r = "Nessuna registrazione trovata"
        Return r
    End Function

    ''' <summary>
    ''' WhereClause follows the table name directly, so it must carry its own WHERE keyword or be
    ''' empty, unlike the filter of the list-view method.
    ''' </summary>
    Public Sub ExportMagazVerticale(ByVal WhereClause As String)
        Dim MyMagaz As New MagazzinoVerticale
        ' A TipoEstrazione of "X" makes the export stop before any article is read, after showing
        ' the object's own error text.
        If MyMagaz.TipoEstrazione = "X" Then
            Messaggio(MyMagaz.MsgErrore_TipoEstrazione, "", True, False, False)
            Exit Sub
        End If

        Dim ret As Long = 0
        Dim Righe As Integer = 0
        Dim rs As New DBReader(Nothing, Nothing, "", False, Nothing, True)
        Dim sSQL As String = "SELECT * FROM " & Table & " " & WhereClause
        rs.Open("", Nothing, sSQL, False, Nothing)
        While rs.Read
            ClsB_Base.Form.DoEvents()
            Dim CodArt As String = Conv(rs.FieldValue("MA_COD"), VariantType.String, "")
            Dim Descri As String = Conv(rs.FieldValue("MA_DESCRI"), VariantType.String, "")
            Dim DesAgg As String = Conv(rs.FieldValue("MA_DESAGG"), VariantType.String, "")
            Dim UnMis As String = Conv(rs.FieldValue("MA_UNMIS"), VariantType.String, "")
            Dim QtaGC As New GEA_Quantita
            ' The minimum stock and its MA_GIACMIN_TC value are combined into one GEA_Quantita
            ' through GEAQTA_SetQta.
            QtaGC = GEAQTA_SetQta(QtaGC, CSng(Conv(rs.FieldValue("MA_GIACMIN"), VariantType.Single, "")), Conv(rs.FieldValue("MA_GIACMIN_TC"), VariantType.String, ""))
            Dim Peso As Double = Conv(rs.FieldValue("MA_PESOUNIT"), VariantType.Double, "")
            ret = MyMagaz.AggiungiRiga_Articolo(CodArt, Descri, DesAgg, UnMis, QtaGC, Peso)
            ' A non-zero result stops the export at this article. InserisciLista_Articoli is then
            ' never called, and the final count message is not shown.
            If ret <> 0 Then
                Messaggio("Export fallito articolo con codice " & CodArt, "", True, False, False)
                rs.Close()
                Exit Sub
            End If
            ' Righe counts the articles accepted by AggiungiRiga_Articolo; it is the number
            ' reported when the export succeeds.
            Righe = Righe + 1
        End While
        rs.Close()
        rs = Nothing

        ' The articles collected row by row are passed on here in one call, and a non-zero result
        ' is reported as an export error.
        ret = MyMagaz.InserisciLista_Articoli()
        If ret <> 0 Then
            Messaggio("Si è verificato un errore sull'esportazione degli articoli", "", True, False, False)
        Else
            Messaggio(Traduci("Registrazioni esportate", GlobalLanguage.Corrente, True, True, False) & " : " & Righe, "", True, False, False)
        End If
    End Sub


End Class
