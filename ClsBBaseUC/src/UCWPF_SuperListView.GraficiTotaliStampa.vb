' Adds charting, column totals and file export to the list view grid, all working from the grid's
' columns (Wpfgv.Columns) and the rows of table. A grid column is tied to data through its header:
' _cEleFieldName_FromHeader gives the field name, and Carica_cNumeroColonna turns that into a
' table column index in _cNumeroColonna. Grafici and ExportToCSV rebuild that index map before
' they read any cells. CreaStampa asks for a file name and then calls the export that matches the
' requested format. GetTotal returns its sums as aligned text lines instead of writing a file.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Documents
Imports System.Windows.Documents.FixedPage
Imports ClsB_Base
Imports ClsB_Base.OleDbClass

Partial Public Class UCWPF_SuperListView
    Inherits System.Windows.Controls.UserControl



    ''' <summary>
    ''' Decides from the runtime type of the value in the first table row, under the field mapped to
    ''' the column header. Single, Double, Decimal, Int16, Int32 and Int64 return True. An empty
    ''' table or an unmapped header throws inside the Try and returns False. A DBNull in row 0 gives
    ''' "System.DBNull" and also returns False.
    ''' </summary>
    Public Function Print_Colo_IsNumeric(ByVal GVCol As GridViewColumn) As Boolean
        Try
            Dim colHeaderName As String = GVCol.Header
            Dim fieldName As String = _cEleFieldName_FromHeader(colHeaderName)
            Dim Ris As String = table.Rows(0).Item(fieldName).GetType.ToString
            Select Case Ris
                Case "System.Double", "System.Single", _
                "System.Long", _
                "System.Decimal", _
                "System.Integer", "System.Int16", "System.Int32", "System.Int64"
                    Return True
            End Select
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-row type test as Print_Colo_IsNumeric, but only System.Double counts.
    ''' </summary>
    Public Function Print_Colo_IsDouble(ByVal GVCol As GridViewColumn) As Boolean
        Try
            Dim colHeaderName As String = GVCol.Header
            Dim fieldName As String = _cEleFieldName_FromHeader(colHeaderName)
            Dim Ris As String = table.Rows(0).Item(fieldName).GetType.ToString
            Select Case Ris
                Case "System.Double"
                    Return True
            End Select
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a text matrix for the chart. Row 0 holds the headers and column 0 holds a per-row
    ''' marker. It then passes the matrix, together with the headers of the non-numeric columns, to
    ''' GRAFICI_CaricaGrafico. Nothing runs unless ZedGraph.dll is in the application folder; if it
    ''' is missing, a message is shown and the project page is opened instead.
    ''' </summary>
    Private Sub Grafici()
        If Not IOExist(APPLICATION_PATH & "\ZedGraph.dll") Then
            Messaggio("ZedGraph.dll mancante o non compatibile" & Chr(13) & Chr(10) & _
            "Questa libreria può essere liberamente scaricata da Internet e copiata nella cartella dell'applicazione", "", True, False, False)
            ExecuteWinCmd("http://sourceforge.net/projects/zedgraph/", "", False, True)
            Exit Sub
        End If
        Try


            Dim rNum As Integer = table.Rows.Count
            Dim cNum As Integer = Wpfgv.Columns.Count

            Dim righe As Integer
            Dim colonne As Integer

            ' VB upper bounds are inclusive, so 3 rows and 2 columns give a 4 x 3 array, which
            ' leaves room for the header row and the marker column.
            Dim BufferGraf(rNum, cNum) As String

            ' Index 0 is never used; ColonneOK(n) describes grid column n-1.
            Dim ColonneOK(cNum) As Boolean
            Dim ColonneSaltare As Integer = 0


            BufferGraf(0, 0) = ""
            righe = 0
            Do While righe <= rNum - 1
                BufferGraf(righe + 1, 0) = ""
                righe = righe + 1
            Loop
            colonne = 0

            Do While colonne <= cNum - 1
                Dim col As New GridViewColumn
                col = Wpfgv.Columns(colonne)
                BufferGraf(0, colonne + 1) = col.Header
                colonne = colonne + 1
            Loop
            ' Rebuilds the header-to-index map so that columns added, removed or renamed since the
            ' last call are resolved correctly.
            Carica_cNumeroColonna()
            righe = 0
            Do While righe <= rNum - 1
                Dim toSkip As Boolean = True
                If toSkip Then
                    colonne = 0
                    For colonne = 0 To cNum - 1
                        ' Grid column n is read from the table column mapped to its header; a
                        ' column with no mapped table column is charted as empty text.
                        Dim numColTab As Integer = -1
                        Try
                            numColTab = _cNumeroColonna.Item(Wpfgv.Columns(colonne).Header)
                        Catch ex As Exception

                        End Try
                        If numColTab < 0 Then
                            BufferGraf(righe + 1, colonne + 1) = ""
                            ColonneOK(colonne + 1) = False
                            Continue For
                        End If
                        Dim tmpFrom As String = Conv(table.Rows(righe).Item(numColTab), VariantType.String, "")
                        ' A numeric cell is rounded by Arrotonda and stored as text. A column is
                        ' marked numeric only on row 0, and any later non-numeric cell clears the
                        ' mark for good. For example, values 1.5, "x", 2 give True, then False,
                        ' then stay False.
                        If IsNumeric(table.Rows(righe).Item(numColTab)) Then
                            Dim DblTemp As Double = Arrotonda(Conv(table.Rows(righe).Item(numColTab), VariantType.Double, ""))
                            BufferGraf(righe + 1, colonne + 1) = DblTemp
                            If righe = 0 Then
                                ColonneOK(colonne + 1) = True
                            End If
                        Else
                            BufferGraf(righe + 1, colonne + 1) = tmpFrom
                            ColonneOK(colonne + 1) = False
                        End If
                    Next colonne
                Else
                    BufferGraf(righe + 1, 0) = "[SALTARE]"
                    ColonneSaltare = ColonneSaltare + 1
                End If
                righe = righe + 1
            Loop

            ' Arrays are reference types, so this plain assignment shares BufferGraf rather than
            ' copying it.
            Dim tmpBufferGraf(rNum, cNum) As String
            If ColonneSaltare = 0 Then
                tmpBufferGraf = BufferGraf
            Else
                Dim NewRighe As Integer = 0
                ' The compacted array keeps the header row plus one row for each row not marked
                ' "[SALTARE]".
                Dim ArrNew(rNum - ColonneSaltare, cNum) As String
                For colonne = 1 To cNum
                    ArrNew(0, colonne) = BufferGraf(0, colonne)
                Next
                For righe = 1 To rNum
                    If BufferGraf(righe, 0) <> "[SALTARE]" Then
                        NewRighe = NewRighe + 1
                        For colonne = 1 To cNum
                            ArrNew(NewRighe, colonne) = BufferGraf(righe, colonne)
                        Next
                    End If
                Next
                tmpBufferGraf = ArrNew
            End If

            '
            '------------------------- GRAFICO ------------------------------------
            '

            Dim arrColumns(0) As String
            Dim ColNum As Integer = 0
            Dim ColOK As Boolean = False
            Dim AtLeastOneOK As Boolean = False
            ' Collects the headers to leave out of the chart: every column not marked numeric,
            ' plus any column headed "?". Slot 0 of arrColumns stays empty.
            For colonne = 1 To UBound(ColonneOK)
                ColOK = ColonneOK(colonne)
                If Conv(ColOK, VariantType.Boolean, "") = False Or Wpfgv.Columns(colonne - 1).Header = "?" Then
                    ColNum = ColNum + 1
                    ReDim Preserve arrColumns(ColNum)
                    arrColumns(ColNum) = Wpfgv.Columns(colonne - 1).Header
                Else
                    AtLeastOneOK = True
                End If
            Next

            ' The chart is drawn only if at least one column qualified as numeric.
            If AtLeastOneOK Then
                GRAFICI_CaricaGrafico(tmpBufferGraf, arrColumns)
            Else
                Messaggio("Nessuna colonna numerica riconosciuta", "", True, False, False)
            End If
            Exit Sub
        Catch ex As Exception
            Messaggio(ex.Message, "", True, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Returns one line per visible column in the form "Header.......... : total", followed by a
    ''' "Totale righe" line. SoloCampi limits the output by substring match on the field name, and
    ''' it must also contain "TOTALERIGHE" for the row count to appear. SoloRigheSel sums list items
    ''' instead of the whole table.
    ''' </summary>
    Private Function GetTotal(Optional ByVal SoloRigheSel As Boolean = False, Optional ByVal SoloCampi As String = "") As String
        Dim Buffer As String = ""
        Try
            Dim c As Integer
            Dim TotalRighe As Integer
            Dim stotalerighe As String = ""
            Dim col As New GridViewColumn
            For Each col In Wpfgv.Columns
                Try
                    Dim colHeaderName As String = col.Header
                    Dim CampoIniziale As String = _cEleFieldName_FromHeader(colHeaderName)

                    Dim CampoDB As String = CampoIniziale
                    ' A field written as an expression with an alias uses the alias. For
                    ' "Qty*Price AS Amount", " AS " is found at position 10, and Mid from 14 gives
                    ' "Amount".
                    c = InStr(UCase(CampoIniziale), " AS ")
                    If c > 0 Then
                        CampoDB = Mid(CampoIniziale, c + 4)
                    End If
                    Dim okRiga As Boolean = True
                    If SoloCampi <> "" And InStr(SoloCampi, CampoDB) = 0 Then
                        okRiga = False
                    End If
                    '--------------------------------
                    If TotalRighe = 0 Then
                        Dim okTotaleRighe As Boolean = True
                        If SoloCampi <> "" And InStr(SoloCampi, "TOTALERIGHE") = 0 Then
                            okTotaleRighe = False
                        End If
                        If okTotaleRighe Then
                            Dim NumRighe As Integer = table.Rows.Count
                            If SoloRigheSel Then NumRighe = ListView1.SelectedItems.Count
                            stotalerighe = "Totale righe".PadRight(20, ".") + " : " + _
                                        Conv(NumRighe, VariantType.String, "") + vbCrLf
                        End If
                    End If
                    If okRiga Then


                        ' Hidden columns (width 0) and "?" columns are never totalled.
                        If col.Width > 0 And Not (colHeaderName = "?") Then
                            Dim Tot As String = ""
                            Try
                                If SoloRigheSel Then
                                    Dim ColItems As IList = Nothing
                                    ' If nothing is selected, every list item is summed, so the
                                    ' result still covers the visible rows.
                                    If ListView1.SelectedItems.Count > 0 Then
                                        ColItems = ListView1.SelectedItems
                                    Else
                                        ColItems = ListView1.Items
                                    End If
                                    Dim BlockNumeric As Boolean = True
                                    Dim TmpTOT As Double = 0
                                    For Each CurRowView As DataRowView In ColItems
                                        DoEvents()
                                        ' Non-numeric values are skipped; if no value is numeric,
                                        ' Tot stays empty and the column gets no line.
                                        If IsNumericByType(CurRowView.Item(CampoDB)) Then
                                            TmpTOT = TmpTOT + Conv(CurRowView.Item(CampoDB), VariantType.Double, "")
                                        Else
                                            Continue For
                                        End If
                                        ' The format gives two decimals with group separators for
                                        ' the current culture, padded to 15 characters. For
                                        ' example, 1234.5 becomes "1,234.50" in en-US.
                                        Tot = String.Format("{0:###,###,##0.00}", TmpTOT)
                                        Tot = Tot.PadLeft(15)
                                    Next
                                Else
                                    ' DataTable.Compute sums the column over all table rows. A
                                    ' non-numeric column makes it throw; the error is caught, Tot
                                    ' stays empty, and no line is written for that column.
                                    Tot = String.Format("{0:###,###,##0.00}", table.Compute("sum(" & CampoDB & ")", ""))
                                    Tot = Tot.PadLeft(15)
                                End If
                            Catch ex As Exception

                            End Try
                            If Conv(Tot, VariantType.String, "") <> "" Then
                                Buffer = Buffer + colHeaderName.PadRight(20, ".") + " : " + _
                                            Conv(Tot, VariantType.String, "") + vbCrLf
                            End If
                        End If
                        '--------------------------------
                    End If
                Catch ex As Exception

                End Try
            Next col
            Buffer = Buffer & stotalerighe
        Catch ex As Exception

        End Try
        ' Errors are swallowed, so the caller gets whatever lines were built before the failure.
        Return Buffer
    End Function


    ''' <summary>
    ''' Tipo selects the format: "XML", "HTML", "Excel2", "Excel", "Excel2000" or "CSV". Each case
    ''' proposes a GRIGLIA file in the export folder and does nothing if SaveDialog returns an empty
    ''' name. The wait cursor is set only after the dialog closes.
    ''' </summary>
    Public Sub CreaStampa(ByVal Tipo As String)
        Dim Win As Window = GetWindow(Me)
        Dim DlgTitle As String = "Nome File da generare"
        Select Case Tipo
            Case "XML"
                Dim DefaultName As String = GetPath_Export("") & "\GRIGLIA.XML"
                Dim fsave As String
                fsave = SaveDialog(DefaultName, DlgTitle, [Global].GlobalFileType.AMX_XML)
                Win.Cursor = Cursors.Wait
                DoEvents()
                Try
                    ' Writes data with its schema embedded, so the file can be read back with its
                    ' column types.
                    If fsave <> "" Then data.WriteXml(fsave, XmlWriteMode.WriteSchema)
                Catch ex As Exception
                    Messaggio(ex.Message, "", True, False, False)

                End Try
            ' "HTML" and "Excel2" both call ExportToHtml; only the suggested name and the dialog
            ' file type differ.
            Case "HTML", "Excel2"
                Dim DefaultName As String = GetPath_Export("") & "\GRIGLIA.XLS"
                Dim XFileType As [Global].GlobalFileType = [Global].GlobalFileType.AMX_EXCEL
                If Tipo = "HTML" Then
                    DefaultName = GetPath_Export("") & "\GRIGLIA.HTML"
                    XFileType = [Global].GlobalFileType.AMX_HTML
                End If
                Dim fsave As String
                fsave = SaveDialog(DefaultName, DlgTitle, XFileType)
                Win.Cursor = Cursors.Wait
                DoEvents()
                Try
                    If fsave <> "" Then ExportToHtml(fsave)
                Catch ex As Exception

                End Try
            Case "Excel"
                Dim DefaultName As String = GetPath_Export("") & "\GRIGLIA.XLSX"
                Dim fsave As String
                fsave = SaveDialog(DefaultName, DlgTitle, [Global].GlobalFileType.AMX_EXCEL)
                Win.Cursor = Cursors.Wait
                DoEvents()
                Try
                    If fsave <> "" Then ExportToExcel(fsave)
                Catch ex As Exception

                End Try
            Case "Excel2000"
                Dim DefaultName As String = GetPath_Export("") & "\GRIGLIA.XLS"
                Dim fsave As String
                fsave = SaveDialog(DefaultName, DlgTitle, [Global].GlobalFileType.AMX_EXCEL)
                Win.Cursor = Cursors.Wait
                DoEvents()
                Try
                    If fsave <> "" Then ExportToExcel2000(fsave)
                Catch ex As Exception

                End Try
            Case "CSV"
                Dim DefaultName As String = GetPath_Export("") & "\GRIGLIA.CSV"
                Dim fsave As String
                fsave = SaveDialog(DefaultName, DlgTitle, [Global].GlobalFileType.AMX_CSV)
                Win.Cursor = Cursors.Wait
                DoEvents()
                Try
                    If fsave <> "" Then ExportToCSV(fsave)
                Catch ex As Exception

                End Try

        End Select
        ' Export errors are caught, so the wait cursor is reset after every case, and also for
        ' an unknown Tipo.
        Win.Cursor = Nothing

    End Sub

    ''' <summary>
    ''' Maps each header to the zero-based position of the table column whose ColumnName equals the
    ''' header's field name. For example, with table columns ID, NAME, TOT, a header mapped to NAME
    ''' gets 1. Headers "?" and headers with no matching column get no entry, so lookups for them
    ''' fail in the callers.
    ''' </summary>
    Private Sub Carica_cNumeroColonna()
        _cNumeroColonna.Clear()
        Dim col As New GridViewColumn
        For Each col In Wpfgv.Columns
            Dim i As Integer = -1
            Dim OFLDB As String = _cEleFieldName_FromHeader.Item(col.Header)
            Try
                Dim dc As DataColumn
                Select Case CStr(col.Header)
                    Case "?"

                    Case Else
                        For Each dc In table.Columns
                            i = i + 1
                            If dc.ColumnName = OFLDB Then
                                ' The header is the key; a second column with the same header
                                ' makes Add throw, which is caught, so the first index is kept.
                                _cNumeroColonna.Add(i, col.Header)
                                Exit For
                            End If
                        Next
                End Select

            Catch ex As Exception

            End Try

        Next
    End Sub

    ''' <summary>
    ''' Builds ";"-separated text with one line per table row, using only visible columns in grid
    ''' order. Every field is followed by ";", header line included. When Stream holds a path, the
    ''' text is also written there and opened; the StringBuilder is returned in either case.
    ''' </summary>
    Public Function ExportToCSV(Optional Stream As String = "") As Text.StringBuilder
        Carica_cNumeroColonna()

        Dim strFile As New Text.StringBuilder("")
        Dim col As New GridViewColumn
        For Each col In Wpfgv.Columns
            If col.Width > 0 Then
                strFile.Append(col.Header)
                strFile.Append(";")
            End If
        Next
        strFile.Append(Chr(13) & Chr(10))

        Dim numRow As Integer = -1
        Dim numColArr As Integer = 0
        Dim rw As DataRow
        For Each rw In table.Rows
            numRow = numRow + 1

            For Each col In Wpfgv.Columns
                If col.Width > 0 Then
                    numColArr = -1
                    Try
                        ' A header with no matching table column keeps numColArr at -1, so
                        ' reading that cell fails and the placeholder below is written.
                        numColArr = _cNumeroColonna.Item(col.Header)
                    Catch ex As Exception

                    End Try

                    Dim It As String
                    Dim DblDato As Double
                    Dim ColumnWidth As Integer = col.Width

                    Try
                        ' Single and Double values use the global format strings. DateTime and
                        ' other types go through Conv; only the other types are escaped.
                        Select Case rw.Item(numColArr).GetType.ToString
                            Case "System.Single"
                                DblDato = Conv(rw.Item(numColArr), VariantType.Single, "")
                                It = String.Format(GBL_FORMAT_SINGLE_S, DblDato)
                            Case "System.Double"
                                DblDato = Conv(rw.Item(numColArr), VariantType.Double, "")
                                It = String.Format(GBL_FORMAT_DOUBLE_S, DblDato)
                            Case "System.DateTime"
                                It = Conv(rw.Item(numColArr), VariantType.String, "")
                            Case Else
                                It = Conv(rw.Item(numColArr), VariantType.String, "")
                                ' Double quotes become single quotes and ";" becomes "," so the
                                ' ";" separator stays unambiguous; CR+LF pairs and a lone CR or
                                ' LF become "<br/>".
                                It = It.Replace("""", "'")

                                It = It.Replace(";", ",")
                                ' Tabs become spaces.
                                It = It.Replace(Chr(9), " ")
                                It = It.Replace(Chr(13) & Chr(10), "<br/>")
                                It = It.Replace(Chr(13), "<br/>")
                                It = It.Replace(Chr(10), "<br/>")

                        End Select
                    Catch ex As Exception
                        ' On any read or conversion failure, the ConvSSFixedLength result sized to
                        ' the column width is written instead, so the field count per line stays
                        ' the same.
                        It = ConvSSFixedLength("", ColumnWidth, False)
                    End Try
                    strFile.Append(It & ";")

                End If
            Next
            strFile.Append(Chr(13) & Chr(10))
        Next

        ' An empty Stream skips the file, which lets callers use only the returned text.
        If Stream <> "" Then
            Dim Buffer(0) As String
            Buffer(0) = strFile.ToString
            IOWriteTextFile(Stream, Buffer, False, False)
            ExecuteWinCmd(Stream, "", False, True)
        End If

        Return strFile
    End Function

End Class
