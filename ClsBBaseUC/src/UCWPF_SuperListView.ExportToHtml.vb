' Turns the rows of the bound DataTable into a report, either as an HTML table string or as an
' Excel sheet written through a late-bound helper library. Both exports walk the grid columns in
' display order and skip columns whose width is zero or unset. For each cell they take the
' DataTable column index from _cNumeroColonna by header, and the colours from Cella_GetProperty.
' Carica_cNumeroColonna is called first in each method, before that lookup is used.
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls

Partial Public Class UCWPF_SuperListView
    Inherits UserControl

    ''' <summary>
    ''' Returns the HTML in a StringBuilder. When Stream is a path, the same text is also written to
    ''' that file and the path is passed to ExecuteWinCmd.
    ''' </summary>
    Public Function ExportToHtml(Optional ByVal Stream As String = "") As System.Text.StringBuilder

        ' Runs before any row is read, because the cell loop below looks up each column's
        ' DataTable index in _cNumeroColonna by header text.
        Carica_cNumeroColonna()

        Dim s As New System.Text.StringBuilder("")

        ' The cCell strings style only the header row; data cells build their own tags with
        ' alignment and colours per cell.
        Dim cTableOpen As String = "<table border='1'>"
        Dim cTableClose As String = "</table>"
        Dim cRowOpen As String = "<tr>"
        Dim cRowClose As String = "</tr>"
        Dim cCellOpen As String = "<td align='center' bgcolor='#cccccc'><b>"
        Dim cCellClose As String = "</b></td>"

        'scrive il Titolo delle Colonne
        s.Append(cTableOpen.ToString)
        s.Append(cRowOpen.ToString)

        Dim Colonne As New GridViewColumn

        For Each Colonne In Wpfgv.Columns
            ' A NaN width (auto-size) compares false here, so auto-width columns are left out,
            ' just as zero-width ones are.
            If Colonne.Width > 0 Then
                s.Append(cCellOpen.ToString)
                s.Append(System.Net.WebUtility.HtmlEncode(Convert.ToString(Colonne.Header)))
                s.Append(cCellClose.ToString)
            End If
        Next

        s.Append(cRowClose.ToString)

        ' Starts at -1 and is incremented at the top of each row, so the first data row is 0 when
        ' passed to Cella_GetProperty.
        Dim indice_riga As Int32 = -1
        Dim n_col As Integer = 0

        For Each riga As System.Data.DataRow In table.Rows
            s.Append(cRowOpen.ToString)
            indice_riga += 1
            For Each Colonne In Wpfgv.Columns
                ' Reset for every column, so a header missing from _cNumeroColonna (Item throws)
                ' leaves 0 and the cell reads the row's first column.
                n_col = 0
                Try
                    n_col = _cNumeroColonna.Item(Colonne.Header)
                Catch ex As Exception

                End Try
                ' Used as a character count for padding; auto width becomes 0, which pads nothing.
                Dim Width As Int32 = If(Double.IsNaN(Colonne.Width), 0, Colonne.Width)
                Dim sValue As String
                Try
                    Select Case riga(n_col).GetType.ToString
                        Case "System.Single"
                            Dim f As Double = Conv(riga(n_col), VariantType.Single, "")
                            ' Only the last three characters are compared, ignoring case:
                            ' "report.xls" gets the fixed n2 format with two decimals, while
                            ' "report.xlsx" ends in "LSX" and uses the global format.
                            If UCase(Right(Stream, 3)) = "XLS" Then
                                sValue = String.Format("{0:n2}", f)
                            Else
                                sValue = String.Format(GBL_FORMAT_SINGLE_S, f)
                            End If
                            ' Right-aligns numbers in a field as wide as the column: with width
                            ' 80, "3.50" becomes 76 spaces followed by "3.50".
                            sValue = sValue.PadLeft(Width)

                        Case "System.Double"
                            Dim f As Double = Conv(riga(n_col), VariantType.Double, "")
                            If UCase(Right(Stream, 3)) = "XLS" Then
                                sValue = String.Format("{0:n2}", f)
                            Else
                                sValue = String.Format(GBL_FORMAT_DOUBLE_S, f)
                            End If
                            sValue = sValue.PadLeft(Width)

                        Case "System.DateTime"
                            sValue = Conv(riga(n_col), VariantType.String, "")
                            sValue = ConvSSFixedLength(sValue, Width, False)
                        Case Else
                            sValue = Conv(riga(n_col), VariantType.String, "")
                            sValue = ConvSSFixedLength(sValue, Width, False)
                    End Select
                Catch ex As Exception
                    ' Any failure reading or converting the value, such as an index out of range,
                    ' yields a blank cell instead of aborting the export.
                    sValue = ConvSSFixedLength("", Width, False)
                End Try

                ' White background and black text are the defaults kept if the trigger lookup
                ' below throws. If only ForeColor throws, the new background is kept.
                Dim ColoreSfondo As String = ConvBrushToRGB(System.Windows.Media.Brushes.White)
                Dim ColoreX As String = ConvBrushToRGB(System.Windows.Media.Brushes.Black)


                Dim oCellaTrigger As WPF_ListView_Trigger = Cella_GetProperty(indice_riga, n_col)
                Try
                    ColoreSfondo = ConvBrushToRGB(oCellaTrigger.BackColor)
                    ColoreX = ConvBrushToRGB(oCellaTrigger.ForeColor)
                Catch ex As Exception
                    Dim errorString As String = ""
                End Try

                ' Stays "center" only when reading the value throws; numeric types go right and
                ' everything else goes left.
                Dim align As String = "center"

                Try

                    Select Case riga(n_col).GetType.ToString
                        Case "System.Single", "System.Double", "System.Int32", "System.Int64"
                            align = "right"
                        Case Else
                            align = "left"
                    End Select
                Catch ex As Exception

                End Try


                Dim cCellOpenHTML As String = "<td align='" & align & "' bgcolor='#" & ColoreSfondo & "'><b><font color='#" & ColoreX & "'>"
                Dim cCellCloseHTML As String = "</font></b></td>"


                ' The value is computed for every column, but a cell is emitted only for columns
                ' that also got a header cell, so header and body columns line up.
                If Colonne.Width > 0 Then
                    s.Append(cCellOpenHTML.ToString)
                    s.Append(System.Net.WebUtility.HtmlEncode(sValue))
                    s.Append(cCellCloseHTML.ToString)
                End If


            Next
            s.Append(cRowClose.ToString)
        Next

        s.Append(cTableClose.ToString)

        ' The returned StringBuilder holds the full table whether or not a file was written.
        If Stream <> "" Then
            IOWriteTextFile(Stream, New String() {s.ToString}, False, False)
            ExecuteWinCmd(Stream, "", False, True)
        End If

        Return s

    End Function

    ''' <summary>
    ''' Writes the visible columns to an Excel file through the helper library. An empty Stream does
    ''' nothing. An existing file at that path is deleted once the library is loaded.
    ''' </summary>
    Public Sub ExportToExcel2000(Optional ByVal Stream As String = "")

        If Stream = "" Then Exit Sub

        ' Held as Object so that OpenFile, Excel_ScriviFoglio and Close are resolved at run time
        ' on the loaded type.
        Dim oExcel As Object = Nothing

        ' The type loaded is the file name without extension plus ".MSOffice", which gives
        ' "IxleTro.MSOffice". Every call on oExcel is late-bound.
        Dim ProjectExcel As String = APPLICATION_PATH & "\IxleTro.DLL"
        Dim mAssembly As System.Reflection.Assembly
        Dim mType As Type
        Try
            mAssembly = LoadAssembly(ProjectExcel)
            Dim Ns As String = IOFileProperty_NameWithoutExt(ProjectExcel)
            Ns = Ns & ".MSOffice"
            mType = mAssembly.GetType(Ns)
            oExcel = Activator.CreateInstance(mType)

        Catch ex As Exception
            ' Returning here happens before IOKill, so a failed load leaves any existing file at
            ' Stream unchanged.
            Messaggio("IxleTro.dll mancante o non compatibile.", "", True, False, False)
            Exit Sub
        End Try

        ' The order matters: the old file is removed, the workbook is opened, and only then is the
        ' sheet filled and written.
        IOKill(Stream, True)
        oExcel.OpenFile(Stream)
        Carica_cNumeroColonna()


        ' One extra row for the headers. Since VB array bounds are inclusive, row 0 and column 0
        ' of Foglio stay unused and sheet rows start at 1.
        Dim NumeroRighe As Integer = table.Rows.Count + 1
        Dim NumeroColonne As Integer = Wpfgv.Columns.Count


        Dim Foglio(NumeroRighe, NumeroColonne) As OFFICE_Excel_Cells

        Dim Colonna As Int32 = 0

        Dim Colonne As New GridViewColumn

        For Each Colonne In Wpfgv.Columns

            ' Colonna counts only visible columns, so the sheet has no gaps: grid widths 50, 0, 70
            ' fill sheet columns 1 and 2.
            If Colonne.Width > 0 Then
                Colonna += 1
                Foglio(1, Colonna).Value = Colonne.Header
                Foglio(1, Colonna).Border = True
                Foglio(1, Colonna).Bold = True
                Foglio(1, Colonna).BackColor = ConvBrushToColor(System.Windows.Media.Brushes.LightGray)
            End If
        Next

        Dim indice_riga As Int32 = -1
        Dim n_col As Integer = 0

        For Each riga As System.Data.DataRow In table.Rows
            indice_riga += 1

            ' Row 1 holds the headers, so data row 0 goes to sheet row 2.
            Dim IndiceFoglio As Int32 = indice_riga + 2

            ' An exception outside the inner handlers drops the rest of the current row only; the
            ' loop goes on with the next row.
            Try
                Colonna = 0
                ' i is the position in the grid including hidden columns, and it is what is passed
                ' to Cella_GetProperty below.
                Dim i As Int32 = -1
                For Each Colonne In Wpfgv.Columns
                    i += 1

                    If Colonne.Width > 0 Then
                        Colonna += 1
                        n_col = 0
                        Try
                            n_col = _cNumeroColonna.Item(Colonne.Header)
                        Catch ex As Exception

                        End Try
                        Dim sValue As String
                        Dim Width As Int32 = Colonne.Width
                        Foglio(IndiceFoglio, Colonna).Border = True
                        Try
                            Select Case riga(n_col).GetType.ToString
                                Case "System.Single"
                                    Dim f As Double = Conv(riga(n_col), VariantType.Single, "")
                                    Dim vv As String = Conv(f, VariantType.String, "")
                                    ' Swaps decimal and thousands separators through a
                                    ' placeholder: "1.234,56" becomes "1^234,56", then "1^234.56",
                                    ' then "1,234.56".
                                    vv = vv.Replace(".", "^")
                                    vv = vv.Replace(",", ".")
                                    vv = vv.Replace("^", ",")
                                    Foglio(IndiceFoglio, Colonna).Value = vv
                                Case "System.Double"
                                    Dim f As Double = Conv(riga(n_col), VariantType.Double, "")
                                    Dim vv As String = Conv(f, VariantType.String, "")
                                    vv = vv.Replace(".", "^")
                                    vv = vv.Replace(",", ".")
                                    vv = vv.Replace("^", ",")
                                    Foglio(IndiceFoglio, Colonna).Value = vv
                                Case "System.DateTime"
                                    Dim dd As Date = Conv(riga(n_col), VariantType.Date, "")
                                    ' The month abbreviation follows the current culture; the
                                    ' replacements turn the Italian ones that differ into English,
                                    ' so "dd-ago-yy" becomes "dd-aug-yy".
                                    sValue = Format(dd, "dd-MMM-yy")
                                    sValue = sValue.Replace("gen", "jan")
                                    sValue = sValue.Replace("mag", "may")
                                    sValue = sValue.Replace("giu", "jun")
                                    sValue = sValue.Replace("lug", "jul")
                                    sValue = sValue.Replace("ago", "aug")
                                    sValue = sValue.Replace("set", "sep")
                                    sValue = sValue.Replace("ott", "oct")
                                    sValue = sValue.Replace("dic", "dec")
                                    Foglio(IndiceFoglio, Colonna).Value = sValue
                                Case "System.Boolean"
                                    If CBool(Conv(riga(n_col), VariantType.Boolean, "")) = True Then
                                        ' The yes and no labels are passed through Traduci from
                                        ' their Italian keys "SI" and "NO".
                                        Foglio(IndiceFoglio, Colonna).Value = Traduci("SI", GBL_LAN_ITALIAN, True, True, False)
                                    Else
                                        Foglio(IndiceFoglio, Colonna).Value = Traduci("NO", GBL_LAN_ITALIAN, True, True, False)
                                    End If
                                Case "System.String"
                                    ' Text values get a leading apostrophe; other unlisted types
                                    ' are written as plain strings.
                                    Foglio(IndiceFoglio, Colonna).Value = "'" + Conv(riga(n_col), VariantType.String, "")
                                Case Else
                                    Foglio(IndiceFoglio, Colonna).Value = Conv(riga(n_col), VariantType.String, "")
                            End Select

                        Catch ex As Exception
                            sValue = ConvSSFixedLength("", Width, False)
                        End Try

                        Dim oCellaTrigger As WPF_ListView_Trigger = Cella_GetProperty(indice_riga, i)

                        Try

                            ' The background is copied only when it is neither transparent nor
                            ' white, so default cells keep the sheet's own fill; the text colour
                            ' is always copied.
                            If oCellaTrigger.BackColor.Color <> Colors.Transparent Then
                                If oCellaTrigger.BackColor.Color <> Colors.White Then
                                    Foglio(IndiceFoglio, Colonna).BackColor = ConvBrushToColor(oCellaTrigger.BackColor)
                                End If
                            End If
                            Foglio(IndiceFoglio, Colonna).ForeColor = ConvBrushToColor(oCellaTrigger.ForeColor)

                        Catch ex As Exception
                            Dim errorString As String = ""
                        End Try

                    End If


                Next

            Catch ex As Exception
                Dim errorString As String = ""
            End Try

        Next

        Try
            ' A write failure is reported, and Close is still called afterwards.
            oExcel.Excel_ScriviFoglio(Stream, "", Foglio)
        Catch ex As Exception
            Messaggio(ex.Message, "", True, False, False)
        End Try

        ' Runs even after a failed write, because the write error is caught above.
        oExcel.Close(True)
        oExcel = Nothing

    End Sub

End Class
