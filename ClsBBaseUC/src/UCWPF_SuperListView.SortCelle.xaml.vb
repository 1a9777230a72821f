' Supplies a WPF list view control with column building, sorting, cell styling, search and row
' selection. Columns are built from code with a cell template and header style, and each one reads
' back a saved width before it joins the grid view. Header clicks drive a single-key sort on the
' default collection view, and the header and direction are remembered so that the sort can be run
' again. Cell colouring and margins find each cell's content by walking the visual tree of the row
' containers. Enter and double-click report the selected row, and Ctrl+F searches forward from the
' selection.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports ClsB_Base

Partial Public Class UCWPF_SuperListView
    Inherits UserControl


    ''' <summary>
    ''' Reads a saved width for the column from a store opened with the names of the hosting window
    ''' and this control. The header and current width go in as the query, and a stored width is
    ''' applied only when it converts to an integer above zero. Any failure, such as a missing
    ''' window or control name, is swallowed and the column keeps the width it was given.
    ''' </summary>
    Private Sub AddColumn_RecuperaImpostazioni(ByVal GVCol As GridViewColumn)
        Try
            Dim LV As New ListView_Module(GetWindow(Me.List_View1).Name, GetUcSuperListView(Me.List_View1).Name)
            If LV.FileAlreadyExist Then
                Dim ris As New ListView_Module_Struct
                ris.Header = GVCol.Header
                ris.Length = GVCol.Width
                ris = LV.CaptureValue(ris, "")
                If Conv(ris.Length, VariantType.Integer) > 0 Then
                    GVCol.Width = Conv(ris.Length, VariantType.Integer)
                End If
            End If
            ' Close runs whether or not the file existed, but an exception raised earlier skips
            ' it.
            LV.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds an image column whose cell template shows the static image file when that file
    ''' exists. If the file does not exist, the template has no visual tree and the cells stay
    ''' empty. The header gets a light gray background through a style based on one that sets a
    ''' black foreground. Any saved width is applied before the column is added to Wpfgv.
    ''' </summary>
    Public Sub AddColumnImage(ByVal Width As Integer, ByVal Caption As String, ByVal NomeFileImmagine_Statico As String)
        Dim myGridTemplate As New DataTemplate()
        If IOExist(NomeFileImmagine_Statico) Then
            Dim myImage As ImageSource
            ' The path is turned straight into a Uri, so it has to be an absolute path or URI.
            myImage = New BitmapImage(New Uri(NomeFileImmagine_Statico))
            Dim imageFactory As New FrameworkElementFactory(GetType(Image))
            imageFactory.SetValue(Image.SourceProperty, myImage)
            ' The image width matches the column width passed in. A later saved width changes only
            ' the column, not this value.
            imageFactory.SetValue(FrameworkElement.WidthProperty, CDbl(Width))
            myGridTemplate.VisualTree = imageFactory
        End If

        Dim NomeFileImmagine_Dinamico As String = "c:\pro2.bmp"
        If IOExist(NomeFileImmagine_Dinamico) Then
            Dim myImage As Image = Wpf_CreaImagine(NomeFileImmagine_Dinamico, 0, 0)
            myImage.Name = "MyImage"
            myImage.Width = 100
            myImage.Height = 100

            Dim myBind As Binding = New Binding

            myBind.Source = New Uri(NomeFileImmagine_Dinamico)
            myBind.Mode = BindingMode.OneWay

            myGridTemplate.Resources.Add("MyImage", myImage)
            '----------------------
            Dim dt As New DataTrigger

            dt.Binding = New System.Windows.Data.Binding("AN_DALRIVIK")

            dt.Value = "23"

            Dim a As New Setter
            a.Property = Image.SourceProperty
            a.Value = Nothing
            dt.Setters.Add(a)
            myGridTemplate.Triggers.Add(dt)

            '---------------------------------
            ListView1.Resources("R1") = myGridTemplate
            '----------------------------
        End If

        ' The column is added as the last one in the grid view, so its index is the column count
        ' before the call.
        Dim gvc1 As New GridViewColumn()
        gvc1.Header = Caption
        gvc1.Width = Width
        gvc1.CellTemplate = myGridTemplate
        Dim CellStyle As New Style()
        CellStyle.Setters.Add(New Setter(Control.ForegroundProperty, Brushes.Black))
        Dim HeadStyle As New Style()
        HeadStyle.Setters.Add(New Setter(Control.BackgroundProperty, Brushes.LightGray))
        ' BasedOn brings the black foreground from CellStyle into the header style along with the
        ' gray background.
        HeadStyle.BasedOn = CellStyle
        gvc1.SetValue(GridViewColumn.HeaderContainerStyleProperty, HeadStyle)
        ' The saved width has to be read before Columns.Add so that the column is first shown at
        ' its restored width.
        AddColumn_RecuperaImpostazioni(gvc1)
        Wpfgv.Columns.Add(gvc1)
    End Sub

    ''' <summary>
    ''' Adds one conditional DataTrigger to the template. It fires when the bound field FieldName
    ''' equals Value and then applies only the setters whose trigger settings are present.
    ''' Background, foreground, gradient, bold and italic each add their own setter, so one trigger
    ''' can change several properties at once.
    ''' </summary>
    Private Sub Test_AddColDataTrigger(ByVal dt As DataTemplate, ByVal iTrigger As WPF_ListView_Trigger)
        Dim CondTrig As New DataTrigger

        CondTrig.Binding = New System.Windows.Data.Binding(iTrigger.FieldName)
        CondTrig.Value = iTrigger.Value

        ' A BackColor or ForeColor left as Nothing adds no setter, so that property keeps whatever
        ' the template already gives it.
        If iTrigger.BackColor IsNot Nothing Then
            Dim bgSetter As New Setter
            bgSetter.Property = Control.BackgroundProperty
            bgSetter.Value = iTrigger.BackColor
            CondTrig.Setters.Add(bgSetter)
        End If
        If iTrigger.ForeColor IsNot Nothing Then
            Dim bgSetter As New Setter
            bgSetter.Property = Control.ForegroundProperty
            bgSetter.Value = iTrigger.ForeColor
            CondTrig.Setters.Add(bgSetter)
        End If

        ' The gradient is built only when all three colours differ from Nothing. The plain And
        ' evaluates all three tests even when the first one fails.
        If iTrigger.BackColor1 <> Nothing And iTrigger.BackColor2 <> Nothing And iTrigger.BackColor3 <> Nothing Then
            Dim backgroundBrush = New LinearGradientBrush()
            ' StartPoint (0.5,0) and EndPoint (0.5,1) give a vertical gradient. BackColor1 is at
            ' the top, BackColor2 at the middle (offset 0.5) and BackColor3 at the bottom.
            backgroundBrush.StartPoint = New Point(0.5, 0)
            backgroundBrush.EndPoint = New Point(0.5, 1)
            backgroundBrush.GradientStops.Add(New GradientStop(iTrigger.BackColor1, 0.0))
            backgroundBrush.GradientStops.Add(New GradientStop(iTrigger.BackColor2, 0.5))
            backgroundBrush.GradientStops.Add(New GradientStop(iTrigger.BackColor3, 1.0))

            Dim bgSetter As New Setter
            bgSetter.Property = Control.BackgroundProperty
            bgSetter.Value = backgroundBrush
            CondTrig.Setters.Add(bgSetter)
        End If

        If iTrigger.FontBold Then
            Dim bgSetter As New Setter
            bgSetter.Property = Control.FontWeightProperty
            bgSetter.Value = FontWeights.Bold
            CondTrig.Setters.Add(bgSetter)
        End If

        If iTrigger.FontItalic Then
            Dim bgSetter As New Setter
            bgSetter.Property = Control.FontStyleProperty
            bgSetter.Value = FontStyles.Italic
            CondTrig.Setters.Add(bgSetter)
        End If

        ' The trigger is added to the template passed in, so it applies to every cell built from
        ' that template after this call.
        dt.Triggers.Add(CondTrig)
    End Sub

    ''' <summary>
    ''' Returns True only when the grid view holds at least one column. An exception while reading
    ''' Wpfgv also gives False.
    ''' </summary>
    Public Function HasColumn() As Boolean
        Try
            If Wpfgv.Columns.Count > 0 Then
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function
#Region "Ordinamento"
    ' Storage For the Previous Clicked Column Header
    ' Storage For Previous Sort Direction
    ''' <summary>
    ''' Re-applies the current sort, for instance after the data is reloaded. Each call to the
    ''' handler with the same header flips the direction, so two calls end where they began:
    ''' Descending becomes Ascending, then Descending again. Nothing happens if no header has been
    ''' clicked yet.
    ''' </summary>
    Public Sub SortByLastClickedColumn()
        ' The saved event args are the only record of the last sort header, so nothing can be
        ' replayed before the first accepted click.
        If LoadGridWpf_SortClickedColumn Is Nothing Then
            Exit Sub
        End If
        GridViewColumnHeaderClickedHandler(Me, LoadGridWpf_SortClickedColumn)
        GridViewColumnHeaderClickedHandler(Me, LoadGridWpf_SortClickedColumn)
    End Sub
    ' Only Responds To The Click Of a Column Border Or Text
    Private Sub GridViewColumnHeaderClickedHandler(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' With AllowSort off, the click is not even recorded, so a later SortByLastClickedColumn
        ' replays the last click made while sorting was allowed.
        If AllowSort = False Then
            Exit Sub
        End If
        ' The args are stored before they are validated, so a click on padding or on a non-header
        ' source also becomes the one that gets replayed.
        LoadGridWpf_SortClickedColumn = e
        Dim headerClicked As GridViewColumnHeader = TryCast(e.OriginalSource, GridViewColumnHeader)
        If headerClicked IsNot Nothing Then
            ' The padding header fills the space to the right of the last column and has no column
            ' to sort.
            If headerClicked.Role = GridViewColumnHeaderRole.Padding Then
                Return
            End If

            Dim direction As ListSortDirection

            ' Reverse Previous Sort If Repeat Heading Is Clicked
            If headerClicked IsNot _lastHeaderClicked Then
                direction = ListSortDirection.Ascending
            Else
                If _lastDirection = ListSortDirection.Ascending Then
                    direction = ListSortDirection.Descending
                Else
                    direction = ListSortDirection.Ascending
                End If
            End If

            ' A header that is not a plain string gives Nothing here, and that Nothing is passed
            ' on to find the field name.
            Dim header As String = TryCast(headerClicked.Column.Header, String)

            ' The sort key is the data field name returned for the header text, not the caption
            ' itself. This lets a caption differ from the column name in the source data.
            Dim cEleFieldName As String = _cEleFieldName_FromHeader(header)

            Sort(cEleFieldName, direction)


            If direction = ListSortDirection.Ascending Then
                ' Only the clicked column gets an arrow template. Ascending uses the up-arrow
                ' resource and descending the down-arrow resource, both looked up in this
                ' control's resources.
                headerClicked.Column.HeaderTemplate = TryCast(Me.Resources("HeaderTemplateArrowUp"), DataTemplate)
            Else
                headerClicked.Column.HeaderTemplate = TryCast(Me.Resources("HeaderTemplateArrowDown"), DataTemplate)
            End If

            ' Remove Arrow From Previously Sorted Header  
            If _lastHeaderClicked IsNot Nothing AndAlso _lastHeaderClicked IsNot headerClicked Then
                _lastHeaderClicked.Column.HeaderTemplate = Nothing
            End If

            ' These two fields decide the next direction. Clicking the same header A, A, A gives
            ' Ascending, Descending, Ascending, while switching to header B restarts at Ascending.
            _lastHeaderClicked = headerClicked
            _lastDirection = direction
        End If
    End Sub
    ''' <summary>
    ''' Sorts the ListView's default collection view on a single property. Earlier sort descriptions
    ''' are cleared first, so the previous key is never kept as a secondary sort.
    ''' </summary>
    Public Sub Sort(ByVal sortBy As String, ByVal direction As ListSortDirection)
        Try
            ' Views come from the default view of ItemsSource, so the same view is shared by any
            ' other control bound to that source. If no view is returned, the resulting exception
            ' is swallowed and the order does not change.
            Dim dataView As ICollectionView = CollectionViewSource.GetDefaultView(ListView1.ItemsSource)

            dataView.SortDescriptions.Clear()
            Dim sd As New SortDescription(sortBy, direction)
            dataView.SortDescriptions.Add(sd)
            dataView.Refresh()
        Catch ex As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Finds the ContentPresenter of cell NCOLO in row NRIGA by trying two known layouts of the row
    ''' template. The first expects ListViewItem &gt; Border &gt; Border &gt; Grid with the
    ''' GridViewRowPresenter as the Grid's second child. The second expects ListViewItem &gt; Border
    ''' &gt; GridViewRowPresenter. The result is Nothing when neither layout matches or when the row
    ''' has no generated container, for example a row scrolled out of view under virtualization.
    ''' </summary>
    Private Function GetContentPresenter(ByVal NRIGA As Integer, ByVal NCOLO As Integer) As ContentPresenter
        Dim v7 As ContentPresenter = Nothing
        Try
            Dim myListViewItem As ListViewItem
            Dim myBorder As Border
            Dim GridViewRowPresenter1 As GridViewRowPresenter
            Dim myGrid As Grid
            myListViewItem = CType(ListView1.ItemContainerGenerator.ContainerFromIndex(NRIGA), ListViewItem)
            myBorder = CType(VisualTreeHelper.GetChild(myListViewItem, 0), Border)
            myBorder = CType(VisualTreeHelper.GetChild(myBorder, 0), Border)
            myGrid = CType(VisualTreeHelper.GetChild(myBorder, 0), Grid)
            GridViewRowPresenter1 = CType(VisualTreeHelper.GetChild(myGrid, 1), GridViewRowPresenter)
            v7 = CType(VisualTreeHelper.GetChild(GridViewRowPresenter1, NCOLO), ContentPresenter)
        Catch ex As Exception
        End Try
        ' This second attempt runs even after the first one succeeded. It replaces v7 only if
        ' every step of the second layout works, and otherwise v7 keeps the first result.
        Try
            Dim ListViewItem1 As ListViewItem
            Dim BorderX As Border
            Dim GridViewRowPresenterX As GridViewRowPresenter
            ListViewItem1 = CType(ListView1.ItemContainerGenerator.ContainerFromIndex(NRIGA), ListViewItem)
            BorderX = CType(VisualTreeHelper.GetChild(ListViewItem1, 0), Border)
            GridViewRowPresenterX = CType(VisualTreeHelper.GetChild(BorderX, 0), GridViewRowPresenter)
            v7 = CType(VisualTreeHelper.GetChild(GridViewRowPresenterX, NCOLO), ContentPresenter)
        Catch ex As Exception
        End Try
        Return v7
    End Function

    'questa routine può analizzaere qualsiasi controkllo anche se è all'interno di un controllo composto vedi types
    Public Sub Cella_Colora(Optional ByVal NRIGA As Int32 = -2, Optional ByVal NCOLO As Int32 = -1, Optional ByVal iBackColor As Brush = Nothing, Optional ByVal iForeColor As Brush = Nothing)
        Try
            Dim ColorRowStart As Int32 = 0
            ' The default row range comes from the row count of table, while the cells are looked
            ' up by ListView container index. The two are taken to match row for row.
            Dim ColorRowStop As Int32 = table.Rows.Count - 1
            Try
                If NRIGA = -2 Then
                    NRIGA = Me.ListView1.SelectedIndex
                End If
                If NRIGA >= 0 Then
                    ColorRowStart = NRIGA
                    ColorRowStop = NRIGA
                End If
            Catch ex As Exception
                Dim AAA As String = "hh"
            End Try
            '---------------------------------------------------
            Dim ColorColStart As Int32 = 0
            Dim ColorColStop As Int32 = Me.Wpfgv.Columns.Count - 1
            If NCOLO >= 0 Then
                ColorColStart = NCOLO
                ColorColStop = NCOLO
            End If

            '----------------------------
            Dim coRiga As Int32 = 0
            Dim coCol As Int32 = 0
            For coRiga = ColorRowStart To ColorRowStop
                ' DoEvents runs once per row, before that row's cells are processed.
                DoEvents()

                For coCol = ColorColStart To ColorColStop
                    Dim v7 As ContentPresenter = GetContentPresenter(coRiga, coCol)
                    '------------------
                    If v7 IsNot Nothing Then

                        ' The cell control's type is found by searching its ToString text for the
                        ' full type name. TextBox is tested before TextBlock, and neither name
                        ' contains the other, so each control matches only its own branch.
                        Dim s As String = VisualTreeHelper.GetChild(v7, 0).ToString()

                        If InStr(s, "System.Windows.Controls.Label") > 0 Then
                            Try
                                Dim MyOBJ As Label = CType(VisualTreeHelper.GetChild(v7, 0), Label)
                                If iBackColor IsNot Nothing Then
                                    MyOBJ.Background = iBackColor
                                End If
                                If iForeColor IsNot Nothing Then
                                    MyOBJ.Foreground = iForeColor
                                End If
                            Catch ex As Exception
                                Dim A As String = "hh"
                            End Try
                        ElseIf InStr(s, "System.Windows.Controls.CheckBox") > 0 Then
                            Try
                                Dim MyOBJ As CheckBox = CType(VisualTreeHelper.GetChild(v7, 0), CheckBox)
                                If iBackColor IsNot Nothing Then
                                    MyOBJ.Background = iBackColor
                                End If
                                If iForeColor IsNot Nothing Then
                                    MyOBJ.Foreground = iForeColor
                                End If
                            Catch ex As Exception
                                Dim A As String = "hh"
                            End Try
                        ElseIf InStr(s, "System.Windows.Controls.TextBox") > 0 Then
                            Try
                                Dim MyOBJ As TextBox = CType(VisualTreeHelper.GetChild(v7, 0), TextBox)
                                If iBackColor IsNot Nothing Then
                                    MyOBJ.Background = iBackColor
                                End If
                                If iForeColor IsNot Nothing Then
                                    MyOBJ.Foreground = iForeColor
                                End If
                            Catch ex As Exception
                                Dim a As String = "hh"
                            End Try
                        ElseIf InStr(s, "System.Windows.Controls.TextBlock") > 0 Then
                            Try
                                Dim MyOBJ As TextBlock = CType(VisualTreeHelper.GetChild(v7, 0), TextBlock)
                                If iBackColor IsNot Nothing Then
                                    MyOBJ.Background = iBackColor
                                End If
                                If iForeColor IsNot Nothing Then
                                    MyOBJ.Foreground = iForeColor
                                End If
                            Catch ex As Exception
                                Dim a As String = "hh"
                            End Try

                        End If

                    End If
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub

    'questa routine può analizzaere qualsiasi controkllo anche se è all'interno di un controllo composto vedi types
    Public Sub Cella_Margine(Optional ByVal NRIGA As Int32 = -2, Optional ByVal NCOLO As Int32 = -1, Optional ByVal ileft As Int32 = 0, Optional ByVal itop As Int32 = 0, Optional ByVal iright As Int32 = 0, Optional ByVal ibottom As Int32 = 0)
        Try
            Dim ColorRowStart As Int32 = 0
            Dim ColorRowStop As Int32 = Me.table.Rows.Count - 1
            Try

                If NRIGA = -2 Then
                    NRIGA = Me.ListView1.SelectedIndex
                End If

                If NRIGA >= 0 Then
                    ColorRowStart = NRIGA
                    ColorRowStop = NRIGA
                End If
            Catch ex As Exception
            End Try
            '---------------------------------------------------
            Dim ColorColStart As Int32 = 0
            Dim ColorColStop As Int32 = Me.Wpfgv.Columns.Count - 1
            If NCOLO >= 0 Then
                ColorColStart = NCOLO
                ColorColStop = NCOLO
            End If

            '----------------------------
            Dim coRiga As Int32 = 0
            Dim coCol As Int32 = 0
            For coRiga = ColorRowStart To ColorRowStop

                For coCol = ColorColStart To ColorColStop
                    Dim v7 As ContentPresenter = GetContentPresenter(coRiga, coCol)
                    '------------------
                    If v7 IsNot Nothing Then

                        Dim s As String = VisualTreeHelper.GetChild(v7, 0).ToString()

                        If InStr(s, "System.Windows.Controls.Label") > 0 Then
                            Try
                                Dim MyOBJ As Label = CType(VisualTreeHelper.GetChild(v7, 0), Label)

                                Dim myleft As Integer = ileft
                                Dim myright As Integer = iright
                                Dim mytop As Integer = itop
                                Dim mybottom As Integer = ibottom

                                ' The existing margin is a Double and is converted to Integer
                                ' here, so fractional margins are rounded when they are kept.
                                If myleft = -999 And myright = -999 Then
                                    myleft = MyOBJ.Margin.Left
                                    myright = MyOBJ.Margin.Right
                                End If
                                If mytop = -999 And mybottom = -999 Then
                                    mytop = MyOBJ.Margin.Top
                                    mybottom = MyOBJ.Margin.Bottom
                                End If

                                MyOBJ.Margin = New Thickness(myleft, mytop, myright, mybottom)

                            Catch ex As Exception
                            End Try
                        ElseIf InStr(s, "System.Windows.Controls.CheckBox") > 0 Then
                            Try
                                Dim MyOBJ As CheckBox = CType(VisualTreeHelper.GetChild(v7, 0), CheckBox)
                                Dim myleft As Integer = ileft
                                Dim myright As Integer = iright
                                Dim mytop As Integer = itop
                                Dim mybottom As Integer = ibottom

                                If myleft = -999 And myright = -999 Then
                                    myleft = MyOBJ.Margin.Left
                                    myright = MyOBJ.Margin.Right
                                End If
                                If mytop = -999 And mybottom = -999 Then
                                    mytop = MyOBJ.Margin.Top
                                    mybottom = MyOBJ.Margin.Bottom
                                End If

                                MyOBJ.Margin = New Thickness(myleft, mytop, myright, mybottom)
                            Catch ex As Exception
                            End Try
                        ElseIf InStr(s, "System.Windows.Controls.TextBox") > 0 Then
                            Try
                                Dim MyOBJ As TextBox = CType(VisualTreeHelper.GetChild(v7, 0), TextBox)
                                Dim myleft As Integer = ileft
                                Dim myright As Integer = iright
                                Dim mytop As Integer = itop
                                Dim mybottom As Integer = ibottom

                                If myleft = -999 And myright = -999 Then
                                    myleft = MyOBJ.Margin.Left
                                    myright = MyOBJ.Margin.Right
                                End If
                                If mytop = -999 And mybottom = -999 Then
                                    mytop = MyOBJ.Margin.Top
                                    mybottom = MyOBJ.Margin.Bottom
                                End If

                                MyOBJ.Margin = New Thickness(myleft, mytop, myright, mybottom)
                            Catch ex As Exception
                            End Try
                        ElseIf InStr(s, "System.Windows.Controls.TextBlock") > 0 Then
                            Try
                                Dim MyOBJ As TextBlock = CType(VisualTreeHelper.GetChild(v7, 0), TextBlock)

                                Dim myleft As Integer = ileft
                                Dim myright As Integer = iright
                                Dim mytop As Integer = itop
                                Dim mybottom As Integer = ibottom

                                If myleft = -999 And myright = -999 Then
                                    myleft = MyOBJ.Margin.Left
                                    myright = MyOBJ.Margin.Right
                                End If
                                If mytop = -999 And mybottom = -999 Then
                                    mytop = MyOBJ.Margin.Top
                                    mybottom = MyOBJ.Margin.Bottom
                                End If

                                MyOBJ.Margin = New Thickness(myleft, mytop, myright, mybottom)
                            Catch ex As Exception
                            End Try
                        End If

                    ElseIf v7 IsNot Nothing Then
                        Dim myleft As Integer = ileft
                        Dim myright As Integer = iright
                        Dim mytop As Integer = itop
                        Dim mybottom As Integer = ibottom

                        If myleft = -999 And myright = -999 Then
                            myleft = v7.Margin.Left
                            myright = v7.Margin.Right
                        End If
                        If mytop = -999 And mybottom = -999 Then
                            mytop = v7.Margin.Top
                            mybottom = v7.Margin.Bottom
                        End If

                        v7.Margin = New Thickness(myleft, mytop, myright, mybottom)
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Enter on a read-only list reports the selected row, and Ctrl+F opens the search.
    ''' </summary>
    Private Sub List_View1_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles List_View1.KeyUp
        ' Key-ups within one second of tDisabilitaEventoEnter are ignored. TrovaStringa sets that
        ' time when it ends, so the Enter that closes the search box does not also select a row.
        If Now <= tDisabilitaEventoEnter.AddSeconds(1) Then

            Exit Sub
        End If

        Select Case e.Key
            Case Key.Return
                If bEditabile = False Then
                    SelezionataRiga()
                End If
            Case Else
        End Select
        ' Ctrl+F needs Control among the held modifiers. Other modifiers held at the same time do
        ' not prevent the search.
        If e.Key = Key.F And If((Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control, True, False) Then
            TrovaStringa()
        End If
    End Sub

    ''' <summary>
    ''' Asks for a text, with the previous search offered as the default, and selects the first
    ''' later row holding it. The search starts at the row after the selection, with no wrap-around:
    ''' with row 4 selected it checks rows 5 to the end, and with nothing selected (-1) it starts at
    ''' row 0. Matching is a case-insensitive substring test on each value converted to a string.
    ''' </summary>
    Public Sub TrovaStringa()
        Try
            UltimaStringaCercata = Wpf_InputBox(Traduci("Trova", 98) & " : ", "Trova", UltimaStringaCercata)
            ' An empty answer ends the search, but it still stamps the time so that the Enter used
            ' to close the box is ignored by the key-up handler.
            If Conv(UltimaStringaCercata, VariantType.String) = "" Then
                tDisabilitaEventoEnter = Now
                Exit Sub
            End If

            Dim Ini As Integer = Me.ListView1.SelectedIndex + 1
            Me.Cursor = System.Windows.Input.Cursors.Wait
            For i1 As Integer = Ini To Me.ListView1.Items.Count - 1
                Dim dr As DataRowView = Me.ListView1.Items(i1)

                Dim riga As Integer = 0
                Dim colo As Integer = 0
                Dim c1 As New GridViewColumn
                ' Values are read from the DataRowView by position for as many positions as there
                ' are grid columns. These are the row's own data columns, which need not be the
                ' ones the grid shows.
                For colo = 0 To Wpfgv.Columns.Count - 1
                    Dim ValoreCella As String = ""
                    Try
                        ValoreCella = Conv(dr(colo), VariantType.String)
                        If InStr(UCase(ValoreCella), UCase(UltimaStringaCercata)) > 0 Then

                            ' The match is selected and scrolled into view, and the cursor is
                            ' reset here because Exit Sub skips the reset at the end of the
                            ' method.
                            Me.List_View1.SelectedIndex = i1
                            Me.List_View1.ScrollIntoView(Me.List_View1.Items(i1))
                            Me.tDisabilitaEventoEnter = Now
                            Me.Cursor = Nothing
                            Exit Sub
                        End If
                    Catch ee As Exception
                    End Try
                Next
            Next
            ' The not-found message appears only after every remaining row is checked. An
            ' exception in the outer loop, such as an item that is not a DataRowView, skips the
            ' message.
            Messaggio("Impossibile trovare i dati cercati")

        Catch ex As Exception
        End Try
        Me.tDisabilitaEventoEnter = Now
        Me.Cursor = Nothing
    End Sub

    Private Sub List_View1_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles List_View1.MouseDoubleClick
        Dim tipo As Type = e.OriginalSource.GetType()


        ' Double-clicking a read-only list reports the selected row the same way Enter does.
        If bEditabile = False Then
            SelezionataRiga()
        End If

    End Sub

    ''' <summary>
    ''' Reports the selected row through three events: the row itself, its 1-based number, and the
    ''' cell under the last known mouse column. With no selection it inserts a row below instead and
    ''' raises none of these events.
    ''' </summary>
    Private Sub SelezionataRiga()
        If ListView1.SelectedIndex < 0 Then

            Btn_LW_InsertRowBelow_Click(Me, Nothing)
            Exit Sub
        End If

        ' Selection_Click_NRiga and Selection_Click_Cella both report SelectedIndex + 1, so the
        ' first row is number 1.
        Dim R As DataRowView = ListView1.SelectedItem
        RaiseEvent Selection_Click(R)
        RaiseEvent Selection_Click_NRiga(ListView1.SelectedIndex + 1)

        Debug.Print("ULTIMA CELLA " & MouseOnColonna_NomeCampo_OK)

        ' The column is found from the field name stored as MouseOnColonna_NomeCampo_OK, not from
        ' which cell was clicked.
        Dim NCOLONNA As Int32 = GetNumColumn_FromFieldName(MouseOnColonna_NomeCampo_OK)
        ' MyValue starts as an empty string and stays that way if the row has no field with the
        ' stored name, so Selection_Click_Cella is always raised.
        Dim MyValue As Object = ""
        Try
            MyValue = R(MouseOnColonna_NomeCampo_OK)
        Catch ex As Exception
        End Try
        RaiseEvent Selection_Click_Cella(ListView1.SelectedIndex + 1, NCOLONNA, MouseOnColonna_NomeCampo_OK, MyValue)
    End Sub
End Class
