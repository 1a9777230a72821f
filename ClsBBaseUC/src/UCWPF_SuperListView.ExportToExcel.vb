' Exports the list's visible columns and rows to a spreadsheet file, using an Office export class
' that is loaded by reflection. It also exposes the inner list view and adds a checkbox selection
' column. ExportToExcel first creates the export object and deletes the target file. It then
' writes the header on row 1 and each DataTable row on the row after it, taking every cell's
' colors from the rendered WPF control through Cella_GetProperty. Carica_cNumeroColonna must run
' before the row loop, because _cNumeroColonna maps each header to the DataTable column it reads.
' Columns of width 0 are skipped, so spreadsheet column numbers count only visible columns.
Option Explicit On

Imports System.IO

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Media

Imports ClsB_Base
Imports ClsB_Base.Global

Partial Public Class UCWPF_SuperListView
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Stream is the output file path, and an empty value returns at once. Oggetto is typed Object,
    ''' so every call made on it is late-bound.
    ''' </summary>
    Public Sub ExportToExcel(Optional ByVal Stream As String = "")
        If Stream = "" Then Exit Sub

        Dim Oggetto As Object = Nothing
        Const ClassNameDll As String = "IxleTro"
        Const ClassNameOProgID As String = "MsOffice_OOXML"
        ' The Office export class is created by reflection from the DLL in the application folder;
        ' its type name is the file name plus the class, e.g. "IxleTro.MsOffice_OOXML".
        Dim FileDll As String = APPLICATION_PATH & "\" & ClassNameDll & ".DLL"
        Dim AssemblyDll As System.Reflection.Assembly
        Dim NomeClasse As String, ClassNameProgID As String
        Dim T As Type
        Try
            ' GetType returns Nothing for an unknown class name, which makes CreateInstance throw.
            ' Load, lookup and creation failures all end in the message and exit before the target
            ' file is touched.
            AssemblyDll = LoadAssembly(FileDll)
            ClassNameProgID = IOFileProperty_NameWithoutExt(FileDll)  'Questo sarebbe il prefisso dell'assemlby
            '--- [PREFISSO.]ClassePredefinita
            NomeClasse = ClassNameProgID & "." & ClassNameOProgID
            T = AssemblyDll.GetType(NomeClasse)
            Oggetto = Activator.CreateInstance(T)
        Catch ex As Exception
            Messaggio("IxleTro.dll mancante o non compatibile.")
            Exit Sub
        End Try
        ' Any existing file at the path is deleted before the export object opens it.
        IOKill(Stream)
        Oggetto.OpenFile(Stream, True)
        '--- Carica colonne
        Carica_cNumeroColonna()

        '--- Header column
        Dim c As Integer = 0
        ' This new instance is discarded, because the loops below assign each grid column to
        ' Colonne in turn.
        Dim Colonne As New System.Windows.Controls.GridViewColumn()
        For Each Colonne In Wpfgv.Columns
            ' Width 0 marks a hidden column. With widths 80, 0 and 120, only the first and third
            ' are written, as spreadsheet columns 1 and 2.
            If Colonne.Width > 0 Then
                '--- Non è hidden, quindi lo esporto ...
                c += 1
                Dim sText As String = Colonne.Header
                Dim bSottolineato As Boolean = True
                Dim bGrassetto As Boolean = True
                Dim cColore As System.Drawing.Color = ConvBrushToColor(Brushes.LightGray)
                Dim cFontColore As System.Drawing.Color = ConvBrushToColor(Brushes.Black)
                ' The header row is row 1: light gray fill, black text, underlined and bold.
                Oggetto.Excel_SetCellValue(sText, 1, c, , , cColore, cFontColore, bSottolineato, bGrassetto)
            End If
        Next
        ' i is the zero-based row index. It addresses the visual row in Cella_GetProperty and
        ' gives RExcel = i + 2, so the first data row lands on row 2 under the header.
        Dim i As Integer = -1
        '--- Rows
        Dim wprow As DataRow
        Dim l As Integer = 0
        ' Values come from the DataTable while colors come from the displayed rows, so row i of
        ' the table is taken to be visual row i.
        For Each wprow In table.Rows
            i += 1
            Dim RExcel As Integer = i + 2
            Try
                c = 0
                ' nCol counts every grid column, hidden ones included, because Cella_GetProperty
                ' addresses visual positions. c counts only the exported columns.
                Dim nCol As Integer = -1
                For Each Colonne In Wpfgv.Columns
                    nCol += 1
                    If Colonne.Width > 0 Then
                        '--- Non è hidden, quindi lo esporto ...
                        c += 1

                        l = 0
                        Try
                            ' A header with no entry in the map throws here, and l stays 0, so the
                            ' cell takes its value from table column 0.
                            l = _cNumeroColonna(Colonne.Header)
                        Catch ex As Exception

                        End Try
                        Dim lW As Integer = Colonne.Width
                        '************************************************************************************************
                        Dim Testo As String
                        Testo = Conv(wprow.Item(l), VariantType.String)
                        Dim bSottolineato As Boolean = False
                        Dim bGrassetto As Boolean = False
                        ' Default Color values stay unchanged unless the cell has a color of its
                        ' own, which leaves the export object's default formatting in place.
                        Dim cColore As New System.Drawing.Color()
                        Dim cFontColore As New System.Drawing.Color()
                        Dim ComplessTrigger As WPF_ListView_Trigger
                        ComplessTrigger = Cella_GetProperty(i, nCol)
                        Try
                            '--- Assegna colore e font colore
                            If ComplessTrigger.BackColor.Color = Windows.Media.Colors.Transparent Then
                                '--- Nessun VALOREDefinito
                            Else
                                If ComplessTrigger.BackColor.Color = Windows.Media.Colors.White Then
                                    '--- Grigio e testo NERO di default
                                Else
                                    cColore = ConvBrushToColor(ComplessTrigger.BackColor)
                                End If
                            End If
                            If ComplessTrigger.ForeColor.Color = Windows.Media.Colors.Transparent Then
                                '--- Nessun VALOREDefinito
                            Else
                                If ComplessTrigger.ForeColor.Color = Windows.Media.Colors.Black Then
                                    '--- Grigio e testo NERO di default
                                Else
                                    cFontColore = ConvBrushToColor(ComplessTrigger.ForeColor)
                                End If
                            End If
                        Catch ex As Exception
                            Dim dd As String = ""
                        End Try
                        Try
                            ' The format follows the runtime type of the value. Single and Double
                            ' go out as numbers. DateTime goes out as the text from Conv. Boolean
                            ' becomes the translated SI or NO text. Any other type, including
                            ' DBNull, is written with no type argument.
                            Select Case wprow.Item(l).GetType.ToString
                                Case "System.Single", "System.Double"
                                    Oggetto.Excel_SetCellValue(Testo, RExcel, c, , VariantType.Double, cColore, cFontColore, bSottolineato, bGrassetto)
                                Case "System.DateTime"
                                    Oggetto.Excel_SetCellValue(Testo, RExcel, c, , VariantType.String, cColore, cFontColore, bSottolineato, bGrassetto)
                                Case "System.Boolean"
                                    If Conv(wprow.Item(l), VariantType.Boolean) Then
                                        Testo = Traduci("SI")
                                    Else
                                        Testo = Traduci("NO")
                                    End If
                                    Oggetto.Excel_SetCellValue(Testo, RExcel, c, , VariantType.String, cColore, cFontColore, bSottolineato, bGrassetto)
                                Case Else
                                    Oggetto.Excel_SetCellValue(Testo, RExcel, c, , , cColore, cFontColore, bSottolineato, bGrassetto)
                            End Select
                        Catch ex As Exception
                            ' When writing fails, the cell is left empty in the file; the padded
                            ' text is not written anywhere.
                            Testo = ConvSSFixedLength("", lW)
                        End Try

                    End If
                Next
            Catch ex As Exception
                Dim dd As String = ""
            End Try
        Next
        ' Closing with True ends the file before the object reference is released.
        Oggetto.Close(True)
        Oggetto = Nothing
    End Sub

    ''' <summary>
    ''' Reads the background and foreground of one rendered cell. The defaults are white and black,
    ''' which ExportToExcel treats as no color, so a cell with no presenter exports plain.
    ''' </summary>
    Public Function Cella_GetProperty(ByVal Riga As Integer, ByVal Colo As Integer) As WPF_ListView_Trigger
        Cella_GetProperty = Nothing

        Dim flds As New WPF_ListView_Trigger()
        '****************************************************************************************************
        'l'esportazione dei colori è  molto più pesante perchè in questa situazione so che una cella per volta
        flds.BackColor = Brushes.White
        flds.ForeColor = Brushes.Black
        ' Riga is the visual row and Colo is the grid column index, hidden columns included.
        Dim cp As ContentPresenter = GetContentPresenter(Riga, Colo)

        If cp Is Nothing Then

        Else
            '--- Verifica la chil di ContentPresenter
            Dim S As String = VisualTreeHelper.GetChild(cp, 0).ToString
            If InStr(S, "System.Windows.Controls.Label") > 0 Then
                Try
                    Dim lb As Label = VisualTreeHelper.GetChild(cp, 0)
                    ' If the brush cannot be assigned, the Catch keeps the white and black
                    ' defaults.
                    flds.BackColor = lb.Background
                    flds.ForeColor = lb.Foreground
                Catch ex As Exception

                End Try
            ElseIf InStr(S, "System.Windows.Controls.CheckBox") > 0 Then
                Try
                    Dim lb As System.Windows.Controls.CheckBox = VisualTreeHelper.GetChild(cp, 0)
                    flds.BackColor = lb.Background
                    flds.ForeColor = lb.Foreground

                Catch ex As Exception

                End Try
            ElseIf InStr(S, "System.Windows.Controls.TextBox") > 0 Then
                Try
                    Dim lb As TextBox = VisualTreeHelper.GetChild(cp, 0)
                    flds.BackColor = lb.Background
                    flds.ForeColor = lb.Foreground
                Catch ex As Exception

                End Try
            ElseIf InStr(S, "System.Windows.Controls.TextBlock") > 0 Then
                Try
                    Dim lb As TextBlock = VisualTreeHelper.GetChild(cp, 0)
                    flds.BackColor = lb.Background
                    flds.ForeColor = lb.Foreground
                Catch ex As Exception

                End Try
            End If
        End If
        '****************************************************************************************************

        Cella_GetProperty = flds
    End Function

#Region "Property"
    ''' <summary>
    ''' SelectionMode reads and writes on List_View1, so it acts on whichever list view was last set
    ''' through ListView1.
    ''' </summary>
    Public Property ListView1() As ListView
        Get
            Return List_View1
        End Get
        Set(ByVal value As ListView)
            List_View1 = value
        End Set
    End Property
    Public Property SelectionMode() As SelectionMode
        Get
            Return List_View1.SelectionMode
        End Get
        Set(ByVal value As SelectionMode)
            List_View1.SelectionMode = value
        End Set
    End Property
    '****************************************************************************************************************
    Public Sub AddColumnFromDataTable()
        Try
            Dim c As Integer = 0
            ' Each DataTable column becomes an editable grid column 120 wide, with its column name
            ' as both caption and field. An error stops the loop, and the remaining columns are
            ' not added.
            For c = 0 To table.Columns.Count - 1
                Dim CaptionNames As String = table.Columns.Item(c).ColumnName
                Dim CellType As Type = GetType(String)
                Try
                    CellType = table.Columns.Item(c).DataType
                Catch ex As Exception

                End Try
                Dim Editabile As Boolean = True
                AddColumn(CaptionNames, 120, CaptionNames, CellType, Editabile, "", Nothing, Nothing, "", True)
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a checkbox column bound two-way to FieldName, with a translated caption. By default
    ''' it is 55 wide and bound to SELCOL.
    ''' </summary>
    Public Sub AddSelectionColumn(Optional ByVal FieldName As String = "SELCOL", Optional ByVal Width As Integer = 55, Optional ByVal Caption As String = "")
        Dim CellType As Type = GetType(Boolean)
        Dim CaptionIcon As String = ""
        Caption = Traduci(Caption)
        Dim CellBackCol As Windows.Media.SolidColorBrush = Nothing
        Dim CellForeCol As Windows.Media.SolidColorBrush = Nothing

        Dim gvc As New GridViewColumn()
        gvc.Header = Caption
        gvc.Width = Width

        If CaptionIcon <> "" Then
            If IOExist(CaptionIcon) Then
                Try
                    Dim img As System.Windows.Controls.Image
                    img = Wpf_CreaImagine(CaptionIcon)
                    gvc.Header = img
                Catch ex As Exception

                End Try
            End If
        End If


        ' The field name is normalized once, and the mappings, the binding, the Tag and the table
        ' column all use the normalized name.
        FieldName = DB_NomeCampo_GetFieldName(FieldName)
        Try
            ' A duplicate key throws and is ignored, so the first mapping for a caption or field
            ' name is kept; each Add is tried on its own.
            _cEleFieldName_FromHeader.Add(FieldName, Caption,,)
        Catch ex As Exception
        End Try
        Try
            _cEleHeader_FromFieldName.Add(Caption, FieldName,,)
        Catch ex As Exception

        End Try

        Dim Editabile As Boolean = True
        Dim dat As New DataTemplate()
        Dim bnd As New Binding()
        ' When the path cannot be resolved, the checkbox shows unchecked instead of indeterminate.
        bnd.FallbackValue = False
        bnd.Path = New PropertyPath(FieldName)
        If CellType Is Nothing Then
            Try
                CellType = table.Columns(FieldName).DataType
            Catch ex As Exception

            End Try
        End If
        bnd.Mode = BindingMode.TwoWay

        '*************************************************************************
        Dim bReadOnly As Boolean = True
        Dim Required As Boolean = True
        Dim fey As New FrameworkElementFactory(GetType(CheckBox))
        fey.SetBinding(Primitives.ToggleButton.IsCheckedProperty, bnd)
        fey.SetValue(System.Windows.Controls.Control.BackgroundProperty, Brushes.Transparent)
        If CellBackCol IsNot Nothing Then fey.SetValue(System.Windows.Controls.Control.BackgroundProperty, CellBackCol)
        If CellForeCol IsNot Nothing Then fey.SetValue(System.Windows.Controls.Control.ForegroundProperty, CellForeCol)
        '--- 2013-11-07
        Dim l As Integer = Int(Conv(Width - 30, VariantType.Double) / 2)
        fey.SetValue(System.Windows.Controls.Control.MarginProperty, New Thickness(l, 0, l, 0))
        ' Each generated checkbox carries its field name in Tag.
        fey.SetValue(System.Windows.Controls.Control.TagProperty, FieldName)
        Try
            ' If the mouse-enter handler cannot be attached, the column is still built without it.
            fey.AddHandler(System.Windows.Controls.Control.MouseEnterEvent, New System.Windows.Input.MouseEventHandler(AddressOf Cella_MouseEnterEvent))
        Catch ex As Exception
            Dim dd As String = ""
        End Try

        dat.VisualTree = fey
        gvc.CellTemplate = dat


        ' The base style sets black text and the derived style adds a light gray background, the
        ' same header colors that ExportToExcel writes.
        Dim styHed As Style
        styHed = New Style
        styHed.Setters.Add(New Setter(Control.ForegroundProperty, Brushes.Black))
        Dim style As System.Windows.Style
        style = New System.Windows.Style

        style.Setters.Add(New Setter(Control.BackgroundProperty, Brushes.LightGray))
        style.BasedOn = styHed
        gvc.SetValue(GridViewColumn.HeaderContainerStyleProperty, style)

        '--- Salva nella mia tabella infogriglie lo STATO
        Call AddColumn_RecuperaImpostazioni(gvc)
        Wpfgv.Columns.Add(gvc)
        ' With an external data set, the table is expected to hold the field already. Otherwise a
        ' column of the cell type is added so the binding has data. DataTable throws on a
        ' duplicate column name, and no Try surrounds this call.
        If bDataSetEsterno = False Then
            table.Columns.Add(FieldName, CellType)
        End If

    End Sub
#End Region
End Class
