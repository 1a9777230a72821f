' Prints the grid as fixed-width text. PrintTestata first rebuilds Visible_FieldsDataGrid from the
' grid columns so the line fits in 131 characters, and returns the header line built from it.
' Print then walks every grid row and formats each visible cell by the data type of its table
' column. Along the way it keeps per-column partial and grand totals and calls Print_SubTotal
' whenever the grouping column's printed value changes. It ends with a totals line and a row
' count. Each visible entry's MaxLength carries the real grid column index, so the row loop
' depends on PrintTestata having run first.
Partial Public Class DataGridManager

#Region "PRINT GRID"
    ''' <summary>
    ''' FieldName_ColoSubTotal is compared with the field name stripped of any AS alias. An empty
    ''' string turns subtotals off, and so does a name that matches no visible column.
    ''' </summary>
    Public Sub Print(Optional ByVal FieldName_ColoSubTotal As String = "")
        Dim TestataStr As String = PrintTestata()
        Dim Dividere As String = "", I As Integer = 0
        For I = 1 To Len(TestataStr)
            Dividere &= "-"
        Next
        Dim PG As New Printer(Printer.TypePrint.Text, False)
        PG.PDoc.DocumentName = _CaptMaster & " " & Master_TipoSelezione

        Dim RIGA As Integer = 0, COLONNA As Integer = 0
        ' "???" marks that no group value has been seen yet, so the first row never triggers a
        ' subtotal.
        Dim ValoreLastSubTotale As String = "???"
        'RIGA,COLONNA: RIGA E CELLA SU CUI SI STA ELABORANDO
        PG.AddRow("", Printer.TypeOfRow.Header)
        '<--STAMPA INTESTAZIONE TABELLA    
        '-->STAMPA CORPO TABELLA 
        PG.AddRow(TestataStr, Printer.TypeOfRow.Header)
        ' Slot n of each array belongs to the nth visible column, counted from 1 like COLONNA;
        ' slot 0 is never used. TotColo_InizioRiga keeps the partial totals as they stood before
        ' the current row.
        Dim TotColo_Parz(100) As Double, TotColo_Totale(100) As Double, TotColo_InizioRiga(100) As Double
        'TotColo_Parz : Totali parziali per colonna 
        'TotColo_Totale : Totali generali per colonna
        For I = 1 To 100
            TotColo_Parz(I) = 0
            TotColo_Totale(I) = 0
        Next

        Dim MAX_righe As Integer
        MAX_righe = CalcolaMaxRighe()
        For RIGA = 0 To MAX_righe - 1
            TestataStr = " "
            ' The snapshot is taken before this row's values are added. If the grouping column
            ' then shows a new value, the subtotal covers only the earlier rows, even for numeric
            ' columns that come before the grouping column and have already been summed.
            Array.Copy(TotColo_Parz, TotColo_InizioRiga, TotColo_Parz.Length)
            Dim FieldDG As FieldDataGrid = Nothing
            COLONNA = 0
            ' COLONNA runs from 1 over visible columns only, so it indexes the total arrays and
            ' not grid columns.
            For Each FieldDG In Visible_FieldsDataGrid
                COLONNA = COLONNA + 1
                Dim SVal As String  'String Formattata

                Dim Num_car As Integer 'N° di caratteri della colonna 
                ' Width here is a character count computed by
                ' SetVisibleCol_FromDataGridColumnStyle, not pixels.
                Num_car = FieldDG.Width

                Dim FN As String = "???"
                Try
                    FN = DB_NomeCampo_SenzaFormulaAS(Conv(FieldDG.FieldName, VariantType.Empty, ""), False)

                    Dim Tipo As String = ""
                    ' Names starting with SUM are formatted as Double without looking at the
                    ' table. A column name missing from the current table falls back to text,
                    ' which is printed but never totalled.
                    If UCase(Mid(FN, 1, 3)) = "SUM" Then
                        Tipo = "System.Double"
                    Else
                        Try
                            Tipo = _DBM.DS.Tables(_DBM.IT).Columns(FN).DataType.ToString()
                        Catch Ex As Exception
                            Tipo = "System.String"
                        End Try
                    End If

                    ' Only Single, Double and Int32 columns are right-aligned and added to the
                    ' totals. Decimal, DateTime and every other type goes through the text branch.
                    Select Case Tipo
                        Case "System.Single"
                            Dim ValoreNumerico As Double
                            ' MaxLength holds the grid column index stored by
                            ' SetVisibleCol_FromDataGridColumnStyle. GetCellValue returns "" on
                            ' any error, so the Conv call receives text even for bad cells.
                            ValoreNumerico = (Conv(GetCellValue(RIGA, FieldDG.MaxLength), VariantType.Single, ""))
                            TotColo_Parz(COLONNA) = TotColo_Parz(COLONNA) + ValoreNumerico
                            TotColo_Totale(COLONNA) = TotColo_Totale(COLONNA) + ValoreNumerico
                            SVal = String.Format(GBL_FORMAT_SINGLE_S, ValoreNumerico)
                            SVal = SVal.PadLeft(Num_car) 'Allineo a destra
                        Case "System.Double"
                            Dim ValoreNumerico As Double
                            ValoreNumerico = Conv(GetCellValue(RIGA, FieldDG.MaxLength), VariantType.Double, "")
                            TotColo_Parz(COLONNA) = TotColo_Parz(COLONNA) + ValoreNumerico
                            TotColo_Totale(COLONNA) = TotColo_Totale(COLONNA) + ValoreNumerico
                            SVal = String.Format(GBL_FORMAT_DOUBLE_S, ValoreNumerico)
                            SVal = SVal.PadLeft(Num_car) 'Allineo a destra
                        Case "System.Int32"
                            Dim ValoreNumerico As Double
                            ValoreNumerico = Conv(GetCellValue(RIGA, FieldDG.MaxLength), VariantType.Long, "")
                            TotColo_Parz(COLONNA) = TotColo_Parz(COLONNA) + ValoreNumerico
                            TotColo_Totale(COLONNA) = TotColo_Totale(COLONNA) + ValoreNumerico
                            SVal = String.Format(GBL_FORMAT_LONG, ValoreNumerico)
                            SVal = SVal.PadLeft(Num_car) 'Allineo a destra
                        Case Else
                            SVal = Conv(GetCellValue(RIGA, FieldDG.MaxLength), VariantType.String, "")
                            SVal = ConvSSFixedLength(SVal, Num_car, False)
                    End Select
                Catch ex As Exception
                    ' Any error while reading or formatting gives a blank cell of the column
                    ' width. Sums already added for this cell stay in the totals.
                    SVal = ConvSSFixedLength("", Num_car, False)
                End Try
                ' Embedded CR/LF pairs become spaces so that one grid row stays on one printed
                ' line.
                SVal = SVal.Replace(vbCrLf, " ")
                ' Mid keeps the leftmost characters. For example, "1234567.89" in a column 8
                ' characters wide prints as "1234567.".
                If SVal.Length > Num_car Then
                    'Tronca il campo se + lungo
                    SVal = Mid(SVal, 1, Num_car)
                End If

                ' Group changes are detected on the formatted, truncated text. Two values that
                ' differ only past the column width count as the same group.
                If FieldName_ColoSubTotal = FN Then
                    If ValoreLastSubTotale <> SVal And ValoreLastSubTotale <> "???" Then
                        'STAMPA SUBTOTALE 
                        Print_SubTotal(TotColo_InizioRiga, PG)
                        ' Removing the snapshot leaves in each slot only what this row has added
                        ' so far, so the new group starts with this row. Example: the snapshot is
                        ' 30, the current partial is 35, and the new partial becomes 5.
                        For I = 1 To 100
                            TotColo_Parz(I) = TotColo_Parz(I) - TotColo_InizioRiga(I)
                        Next
                    End If
                    ValoreLastSubTotale = SVal
                End If

                ' Every cell is followed by one space and the line starts with one space, matching
                ' the header layout built in PrintTestata.
                TestataStr &= SVal & " "
            Next
            PG.AddRow(TestataStr, Printer.TypeOfRow.Body)
        Next
        Try
            'SIMULA UNA ULTIMA RIGA PER STAMPARE IL SUBTOTALE
            If FieldName_ColoSubTotal <> "" Then
                ' The last group never sees a change of value, so its subtotal is printed here
                ' from the running partials.
                Print_SubTotal(TotColo_Parz, PG)
            End If
            ' STAMPA TOTALE 

            Dim TotaleEx As String = "", Dividere2 As String
            TestataStr = " "
            Dim FieldDG As FieldDataGrid = Nothing

            COLONNA = 0
            For Each FieldDG In Visible_FieldsDataGrid
                COLONNA = COLONNA + 1

                Dim TotStr As String 'Tot. Formattato

                TotStr = ""
                ' The row count is every DataGridView row, the same count used to drive the loop
                ' above.
                If TotaleEx = "" Then TotaleEx = "Totale Righe : " & MAX_righe
                ' Columns with a grand total of exactly 0 pass an empty string to the formatting
                ' below.
                If TotStr = "" And TotColo_Totale(COLONNA) <> 0 Then
                    TotStr = Conv(TotColo_Totale(COLONNA), VariantType.String, "")
                End If

                Dim SVALTOT As String = ""
                SVALTOT = Conv(TotStr, VariantType.String, "")
                Dim Tipo As String = ""
                ' Names starting with SUM, or containing " + " after the first character, are
                ' totalled as Double. Unlike the row loop, the table lookup uses the full
                ' FieldName, including any AS alias.
                If UCase(Mid(FieldDG.FieldName, 1, 3)) = "SUM" Then
                    Tipo = "System.Double"
                ElseIf InStr(Conv(FieldDG.FieldName, VariantType.String, ""), " + ") > 1 Then
                    Tipo = "System.Double"
                Else
                    Try
                        Tipo = _DBM.DS.Tables(_DBM.IT).Columns(FieldDG.FieldName).DataType.ToString()
                    Catch Ex As Exception
                        Tipo = "System.Double"
                        ' When the column cannot be found in the table, a non-zero total is
                        ' printed as a number and a zero total as blank text.
                        If Conv(TotStr, VariantType.Double, "") = 0 Then
                            Tipo = "System.String"
                        End If
                    End Try
                End If
                Dim Num_car As Integer = FieldDG.Width
                'FORMATTA IL VALORE IN BASE AL TIPO DI COLONNA
                Select Case Tipo
                    Case "System.Single"
                        SVALTOT = String.Format(GBL_FORMAT_SINGLE_S, Conv(SVALTOT, VariantType.Single, ""))
                        SVALTOT = SVALTOT.PadLeft(Num_car) 'Allinea a dx.
                    Case "System.Double"
                        SVALTOT = String.Format(GBL_FORMAT_DOUBLE_S, Conv(SVALTOT, VariantType.Double, ""))
                        SVALTOT = SVALTOT.PadLeft(Num_car) 'Allinea a dx.
                    Case "System.Int32"
                        SVALTOT = String.Format(GBL_FORMAT_LONG, Conv(SVALTOT, VariantType.Double, ""))
                        SVALTOT = SVALTOT.PadLeft(Num_car) 'Allinea a dx.
                    Case Else
                        SVALTOT = Conv(SVALTOT, VariantType.String, "")
                        SVALTOT = ConvSSFixedLength(SVALTOT, Num_car, False)
                End Select
                If SVALTOT.Length > Num_car Then
                    'Tronca il campo se + lungo
                    SVALTOT = Mid(SVALTOT, 1, Num_car)
                End If
                TestataStr &= SVALTOT & " "
            Next

            ' The "=" rule is exactly as long as the totals line it sits above.
            Dividere2 = ""
            For I = 1 To Len(TestataStr)
                Dividere2 &= "="
            Next
            PG.AddRow(Dividere2, Printer.TypeOfRow.Body)
            PG.AddRow(TestataStr, Printer.TypeOfRow.Body)
            PG.AddRow(TotaleEx, Printer.TypeOfRow.Body)
        Catch ex As Exception
        End Try
        ' The document is printed even if building the totals failed, because that catch is empty.
        PG.PrintDoc(Nothing)
    End Sub
    ''' <summary>
    ''' Builds one subtotal line from the given per-column sums and adds it to the printer, followed
    ''' by an empty line. Printer is typed Object, so AddRow is resolved at run time. Any error
    ''' drops the whole subtotal silently.
    ''' </summary>
    Private Sub Print_SubTotal(ByVal TotColo_Parziali() As Double, ByVal Printer As Object)
        Try
            Dim I As Integer
            Dim CHPSTR As String = "", COLONNA As Integer

            Dim TotaleEx As String = "", StampaSubTotalecol As String
            Dim SVALTOT As String, SVALTOT1 As String
            Dim Num_car_tot As Integer
            CHPSTR = " "
            Dim FieldDG As FieldDataGrid = Nothing
            COLONNA = 0
            For Each FieldDG In Visible_FieldsDataGrid
                COLONNA = COLONNA + 1

                StampaSubTotalecol = ""
                ' Only strictly positive sums become text. Zero and negative subtotals are handled
                ' like an empty value.
                If StampaSubTotalecol = "" And TotColo_Parziali(COLONNA) > 0 Then
                    StampaSubTotalecol = Conv(TotColo_Parziali(COLONNA), VariantType.String, "")
                End If
                SVALTOT = Conv(StampaSubTotalecol, VariantType.String, "")
                Dim Tipo As String
                Try
                    ' Here the table lookup has no Int32 case, so Int32 columns go through the
                    ' text branch. A failed lookup gives Double only for a positive sum.
                    Tipo = _DBM.DS.Tables(_DBM.IT).Columns(FieldDG.FieldName).DataType.ToString()
                Catch Ex As Exception
                    Tipo = "System.String"
                    If TotColo_Parziali(COLONNA) > 0 Then Tipo = "System.Double"
                End Try
                Num_car_tot = FieldDG.Width
                Select Case Tipo
                    Case "System.Single"
                        SVALTOT = String.Format(GBL_FORMAT_SINGLE_S, Conv(SVALTOT, VariantType.Single, ""))
                        SVALTOT = SVALTOT.PadLeft(Num_car_tot) 'Allinea a dx.
                    Case "System.Double"
                        SVALTOT = String.Format(GBL_FORMAT_DOUBLE_S, Conv(SVALTOT, VariantType.Double, ""))
                        SVALTOT = SVALTOT.PadLeft(Num_car_tot) 'Allinea a dx.
                    Case Else
                        SVALTOT = Conv(SVALTOT, VariantType.String, "")
                        'PER I SUBTOTALI 
                        If SVALTOT = "" Then
                            ' Text columns with nothing to show are filled with dashes. For
                            ' example, a width of 5 gives "-----", which visually separates the
                            ' subtotal from the rows.
                            SVALTOT1 = ""
                            For I = 1 To Num_car_tot
                                SVALTOT1 = SVALTOT1 & "-"
                            Next
                            SVALTOT = SVALTOT1
                        End If
                        SVALTOT = ConvSSFixedLength(SVALTOT, Num_car_tot, False)
                End Select

                CHPSTR &= SVALTOT & " "
                'STAMPA IL CAMPO SU STRINGA DI PRINT
            Next


            Printer.AddRow(CHPSTR)
            Printer.AddRow("") 'RIGA BIANCA
        Catch Ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds Visible_FieldsDataGrid from every grid column in index order and fits the
    ''' cumulative line length to MaxCharPerRow. Column visibility is not checked; a column is
    ''' dropped only when its character width comes out as zero or less.
    ''' </summary>
    Private Sub SetVisibleCol_FromDataGridColumnStyle(Optional ByVal MaxCharPerRow As Integer = 131)
        ClearCollection(Visible_FieldsDataGrid)
        Dim I As Integer = 0
        Dim HD As String, HW As String
        Dim S As String = " "
        Try
            For I = 0 To _DG.Columns.Count - 1
                HD = _DG.Columns(I).Name 'Codice
                HW = _DG.Columns(I).HeaderText 'Descrizione
                Dim Num_car As Integer 'n° di caratteri presi dal datagrid
                ' DataGridView widths are pixels, and dividing by 8 gives characters. A 200-pixel
                ' column gives 25 characters. Assigning the Double result to an Integer rounds to
                ' even, so 204 pixels give 26.
                Num_car = _DG.Columns(I).Width / 8

                ' S starts as one space and grows by each header plus a space. With a limit of 131
                ' and S at 120 characters, a 20-character column is cut to 11.
                If Len(S) + Num_car > MaxCharPerRow Then
                    Num_car = MaxCharPerRow - Len(S)
                End If

                HW = ConvSSFixedLength_TroncaDescrizione(HW, Num_car)
                S &= HW & " "

                Dim Dgd As FieldDataGrid
                Dgd = Nothing
                Dgd.FieldName = HD
                Dgd.Description = HW
                Dgd.Width = Num_car
                ' Storing the grid column index here lets Print and ExportToHtml read the right
                ' cell even after earlier columns were dropped.
                Dgd.MaxLength = I 'Usato solo per farci stare la col. index

                If Num_car > 0 Then Visible_FieldsDataGrid.Add(Dgd) 'Aggiunge Colonna Visibile
                ' Once the line passes the limit, no further columns are considered.
                If Len(S) > MaxCharPerRow Then
                    Exit For
                End If
            Next
        Catch EV As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Always uses the 131-character limit, and refills Visible_FieldsDataGrid as a side effect
    ''' that Print relies on.
    ''' </summary>
    Private Function PrintTestata() As String
        Dim TestataStr As String = " "
        SetVisibleCol_FromDataGridColumnStyle(131)

        Dim Dgd As FieldDataGrid
        Dgd = Nothing

        For Each Dgd In Visible_FieldsDataGrid
            Dim HW As String = Dgd.Description
            Dim Num_car As Integer = Dgd.Width 'n° di caratteri da considerare.
            HW = ConvSSFixedLength_TroncaDescrizione(HW, Num_car)
            TestataStr &= HW & " "
        Next
        Return TestataStr
    End Function

#End Region

End Class
