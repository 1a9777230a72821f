' Builds the columns of a WPF GridView list control and handles events from its cells. AddColumn
' settles a column's caption, width and format, then picks a cell element based on the data type
' and on whether the column is editable. It records the caption and field name in two collections,
' each keyed by one of them, then adds the column to Wpfgv and, unless an external dataset is in
' use, to the backing table. Each templated cell element carries its field name in Tag. The
' mouse-enter handler uses that Tag to record the column under the pointer, and the checkbox and
' textbox handlers use it to look up the caption before raising events.
#Region "Imports"

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Media
Imports ClsB_Base

#End Region

Partial Public Class UCWPF_SuperListView
	Inherits System.Windows.Controls.UserControl

#Region "Classi"
#End Region

#Region "Variabili"
#End Region

#Region "Eventi"
#End Region

#Region "AddColumn"	
	''' <summary>
	''' In the templated view, Type must be either passed in or readable from table's column,
	''' because its ToString chooses the cell element. Caption is translated before it is stored in
	''' the collections, so they hold the translated text.
	''' </summary>
	Public Sub AddColumn(ByVal FieldName As String, ByVal Width As Integer, ByVal Caption As String,
																		ByVal Type As Type, Optional ByVal AllowUpdate As Boolean = True,
																		Optional NomeFileIntestazione As String = "",
																		Optional BackColor As SolidColorBrush = Nothing,
																		Optional ForeColor As SolidColorBrush = Nothing,
																		Optional StringFormat As String = "",
																		Optional bTranslate As Boolean = True)

		' Columns captioned "Numero", "#ID", "?" or empty get width 0, which also keeps them out
		' of translation.
		If Caption = "Numero" Or Caption = "#ID" Then
			Width = 0
		End If
		If Caption = "?" Or Caption = "" Then
			Width = 0
		End If

		If bTranslate Then
			' Only visible columns with captions longer than two characters are translated; a
			' caption such as "Qt" is kept as is.
			If Width > 0 And Caption.Length > 2 Then
				Caption = Traduci(Caption, GlobalLanguage.ITA, True, True, False)
			End If
		End If

		FieldName = Conv(FieldName, VariantType.String, "")

		' A width of 250 is treated as the default and replaced by a width for the type: Double
		' gives 120, Int32 or Int64 gives 90, DateTime gives 160. Other types keep 250.
		If Width = 250 AndAlso Type IsNot Nothing Then
			Select Case Type.ToString
				Case "System.Double"
					Width = 120
				Case "System.Single", "System.Integer", "System.Int32", "System.Int64"
					Width = 90
				Case "System.DateTime"
					Width = 160
				Case Else
			End Select
		End If

		' Plain decimal patterns become composite formats with group separators, e.g. "0.00"
		' becomes "{0:n2}". StringFormat reaches the cell only in the read-only Label branch.
		Select Case StringFormat
			Case "0.00" : StringFormat = "{0:n2}"
			Case "0.000" : StringFormat = "{0:n3}"
			Case "0.0000" : StringFormat = "{0:n4}"
			Case "0.00000" : StringFormat = "{0:n5}"
		End Select

		Dim c As New GridViewColumn
		c.Header = Caption
		c.Width = Width
		' An existing header image replaces the text caption; if loading fails, the text header
		' stays.
		If NomeFileIntestazione <> "" Then
			If IOExist(NomeFileIntestazione) Then
				Try
					Dim imgWpf As System.Windows.Controls.Image
					imgWpf = Wpf_CreaImagine(NomeFileIntestazione, 0, 0)
					c.Header = imgWpf
				Catch ex As Exception
				End Try
			End If
		End If

		FieldName = DB_NomeCampo_GetFieldName(FieldName)

		' VB Collection keys are case-insensitive and a duplicate key throws, which is swallowed
		' here. The first column to claim a caption or field name keeps it, and each Add is
		' tried on its own.
		Try
			' The item is the field name and the key is the caption, so this collection maps a
			' caption to its field name.
			_cEleFieldName_FromHeader.Add(FieldName, Caption)
		Catch ex As Exception
		End Try
		Try
			' Maps a field name to its caption; the checkbox and textbox handlers read it.
			_cEleHeader_FromFieldName.Add(Caption, FieldName)
		Catch ex As Exception
		End Try

		' The static view uses a plain member binding with no template. It therefore sets no Tag
		' and no mouse-enter handler, and it ignores the colours and StringFormat.
		If bVistaStatica Then
			c.DisplayMemberBinding = New System.Windows.Data.Binding(FieldName)
		Else
			Dim cellTemplate As New DataTemplate()
			Dim binder As New Binding
			' If the path cannot be resolved on a row, the cell shows an empty string.
			binder.FallbackValue = ""
			binder.Path = New PropertyPath(FieldName)

			If Type Is Nothing Then
				' If the lookup fails, Type stays Nothing.
				Try
					Type = table.Columns(FieldName).DataType
				Catch ex As Exception
				End Try
			End If
			' A cell is editable only when both the control and the column allow it; TwoWay writes
			' edits back to the source.
			If bEditabile And AllowUpdate Then
				binder.Mode = BindingMode.TwoWay

				Select Case Type.ToString
					Case "System.Boolean"
						Dim factory As New FrameworkElementFactory(GetType(CheckBox))
						factory.SetBinding(ToggleButton.IsCheckedProperty, binder)
						factory.SetValue(Control.BackgroundProperty, Brushes.Transparent)
						If Not BackColor Is Nothing Then factory.SetValue(Control.BackgroundProperty, BackColor)
						If Not ForeColor Is Nothing Then factory.SetValue(Control.ForegroundProperty, ForeColor)
						' Centres the checkbox by splitting the width left after 30 units between
						' the two margins. Width 90 gives 30 on each side; width 0 gives -15.
						Dim halfRemainder As Integer = Int(Conv(Width - 30, VariantType.Double, "") / 2)
						factory.SetValue(MarginProperty, New Thickness(halfRemainder, 0, halfRemainder, 0))
						' The Tag is how Cella_MouseEnterEvent and the checkbox and textbox
						' handlers learn which field the element belongs to.
						factory.SetValue(FrameworkElement.TagProperty, FieldName)
						Try
							factory.AddHandler(MouseEnterEvent, New System.Windows.Input.MouseEventHandler(AddressOf Cella_MouseEnterEvent))
						Catch ex As Exception
						End Try
						cellTemplate.VisualTree = factory

					Case "System.DateTime"
						Dim factory As New FrameworkElementFactory(GetType(DatePicker))
						factory.SetBinding(DatePicker.SelectedDateProperty, binder)
						If Not BackColor Is Nothing Then factory.SetValue(System.Windows.Controls.Control.BackgroundProperty, BackColor)
						If Not ForeColor Is Nothing Then factory.SetValue(System.Windows.Controls.Control.ForegroundProperty, ForeColor)
						' Dates show in the short format of the current culture.
						factory.SetValue(DatePicker.SelectedDateFormatProperty, DatePickerFormat.Short)
						factory.SetValue(FrameworkElement.TagProperty, FieldName)
						Try
							factory.AddHandler(MouseEnterEvent, New System.Windows.Input.MouseEventHandler(AddressOf Cella_MouseEnterEvent))
						Catch ex As Exception
						End Try
						cellTemplate.VisualTree = factory

					Case Else
						Dim factory As New FrameworkElementFactory(GetType(TextBox))
						factory.SetBinding(TextBox.TextProperty, binder)
						If Not BackColor Is Nothing Then factory.SetValue(Control.BackgroundProperty, BackColor)
						If Not ForeColor Is Nothing Then factory.SetValue(Control.ForegroundProperty, ForeColor)
						Select Case Type.ToString
							' Numeric text boxes are right-aligned and made 12 narrower than the
							' column, clamped at 0; e.g. width 90 gives 78.
							Case "System.Double", "System.Single", "System.Integer", "System.Int32", "System.Int64"
								factory.SetValue(TextBox.TextAlignmentProperty, TextAlignment.Right)
								Dim nWidth = Width - 12
								If nWidth < 0 Then nWidth = 0
								factory.SetValue(FrameworkElement.WidthProperty, Conv(nWidth, VariantType.Double, ""))
						End Select
						factory.SetValue(FrameworkElement.TagProperty, FieldName)
						Try
							factory.AddHandler(MouseEnterEvent, New System.Windows.Input.MouseEventHandler(AddressOf Cella_MouseEnterEvent))
						Catch ex As Exception
						End Try
						cellTemplate.VisualTree = factory
				End Select
			Else
				' Read-only cells bind OneWay, so the source never receives values from the cell.
				binder.Mode = BindingMode.OneWay
				Select Case Type.ToString
					Case "System.Boolean"

						Dim factory As New FrameworkElementFactory(GetType(CheckBox))
						factory.SetBinding(ToggleButton.IsCheckedProperty, binder)
						factory.SetValue(Control.BackgroundProperty, Brushes.Transparent)
						If Not BackColor Is Nothing Then factory.SetValue(Control.BackgroundProperty, BackColor)
						If Not ForeColor Is Nothing Then factory.SetValue(Control.ForegroundProperty, ForeColor)

						' The disabled checkbox shows the value without letting the user toggle
						' it.
						factory.SetValue(System.Windows.UIElement.IsEnabledProperty, False)
						Dim halfRemainder As Integer = Int(Conv(Width - 30, VariantType.Double, "") / 2)
						factory.SetValue(MarginProperty, New Thickness(halfRemainder, 0, halfRemainder, 0))
						factory.SetValue(FrameworkElement.TagProperty, FieldName)
						Try
							factory.AddHandler(MouseEnterEvent, New System.Windows.Input.MouseEventHandler(AddressOf Cella_MouseEnterEvent))
						Catch ex As Exception
						End Try
						cellTemplate.VisualTree = factory
					Case "System.String"
						' Strings use a TextBlock with a fixed width of 2000, whatever the column
						' width is.
						Dim factory As New FrameworkElementFactory(GetType(System.Windows.Controls.TextBlock))
						factory.SetBinding(System.Windows.Controls.TextBlock.TextProperty, binder)
						factory.SetValue(System.Windows.Controls.TextBlock.BackgroundProperty, Brushes.Transparent)
						If Not BackColor Is Nothing Then factory.SetValue(System.Windows.Controls.TextBlock.BackgroundProperty, BackColor)
						factory.SetValue(System.Windows.Controls.TextBlock.ForegroundProperty, Brushes.Black)
						If Not ForeColor Is Nothing Then factory.SetValue(System.Windows.Controls.TextBlock.ForegroundProperty, ForeColor)
						factory.SetValue(MarginProperty, New Thickness(0, 0, 0, 0))
						factory.SetValue(WidthProperty, Conv(2000, VariantType.Double, ""))
						factory.SetValue(FrameworkElement.TagProperty, FieldName)
						Try
							factory.AddHandler(MouseEnterEvent, New System.Windows.Input.MouseEventHandler(AddressOf Cella_MouseEnterEvent))
						Catch ex As Exception
						End Try
						cellTemplate.VisualTree = factory
					Case Else
						' All remaining types use a Label of height 24 with negative vertical
						' margins.
						Dim factory As New FrameworkElementFactory(GetType(System.Windows.Controls.Label))
						factory.SetBinding(Label.ContentProperty, binder)
						factory.SetValue(HeightProperty, Convert.ToDouble(24))
						factory.SetValue(Control.BackgroundProperty, Brushes.Transparent)
						If Not BackColor Is Nothing Then factory.SetValue(Control.BackgroundProperty, BackColor)
						factory.SetValue(Control.ForegroundProperty, Brushes.Black)
						If Not ForeColor Is Nothing Then factory.SetValue(Control.ForegroundProperty, ForeColor)
						factory.SetValue(MarginProperty, New Thickness(0, -6, 0, -4))
						factory.SetValue(WidthProperty, Conv(2000, VariantType.Double, ""))

						Select Case Type.ToString
							Case "System.Double", "System.Single", "System.Integer", "System.Int32", "System.Int64"
								factory.SetValue(System.Windows.Controls.Control.HorizontalContentAlignmentProperty, System.Windows.HorizontalAlignment.Right)
								factory.SetValue(System.Windows.FrameworkElement.HorizontalAlignmentProperty, System.Windows.HorizontalAlignment.Right)
						End Select

						Select Case Type.ToString
							Case "System.DateTime"
								' DateTime values default to day/month/year when no format was
								' given.
								If StringFormat = "" Then
									StringFormat = "{0:dd/MM/yyyy}"
								End If
						End Select
						' The format is applied through ContentStringFormat, which only a content
						' control such as this Label offers.
						If StringFormat <> "" Then factory.SetValue(System.Windows.Controls.ContentControl.ContentStringFormatProperty, StringFormat)
						factory.SetValue(FrameworkElement.TagProperty, FieldName)
						Try
							factory.AddHandler(MouseEnterEvent, New System.Windows.Input.MouseEventHandler(AddressOf Cella_MouseEnterEvent))
						Catch ex As Exception
						End Try
						cellTemplate.VisualTree = factory
				End Select
			End If
			c.CellTemplate = cellTemplate
		End If

		' The header gets a light gray background and inherits its black foreground from ss1
		' through BasedOn.
		Dim ss1 As New Style()
		ss1.Setters.Add(New Setter(System.Windows.Controls.Control.ForegroundProperty, Brushes.Black))
		Dim headerContainerStyle As Style = New Style()
		headerContainerStyle.Setters.Add(New Setter(Control.BackgroundProperty, Brushes.LightGray))
		headerContainerStyle.BasedOn = ss1
		c.SetValue(GridViewColumn.HeaderContainerStyleProperty, headerContainerStyle)

		' The column is passed to AddColumn_RecuperaImpostazioni before it joins Wpfgv, so any
		' changes made there are in place once it is added.
		AddColumn_RecuperaImpostazioni(c)
		Wpfgv.Columns.Add(c)

		' When bDataSetEsterno is set, table is left untouched; otherwise it gains a column with
		' the resolved field name and type.
		If Not bDataSetEsterno Then table.Columns.Add(FieldName, Type)
	End Sub
#End Region

#Region "Eventi Celle"
	''' <summary>
	''' Pumps pending messages first, then identifies the element by searching for a type name in
	''' Source.ToString. It casts the source and stores its Tag as the field under the pointer. A
	''' source matching none of the four names, such as a DatePicker, leaves the stored field
	''' unchanged.
	''' </summary>
	Private Sub Cella_MouseEnterEvent(sender As Object, e As RoutedEventArgs)
		ClsB_Base.Form.DoEvents()
		Dim sSource As String = e.Source.ToString
		If InStr(sSource, "System.Windows.Controls.Label") > 0 Then
			Try
				Dim lbl As Label = CType(e.Source, Label)
				MouseOnColonna_NomeCampo_MOUSEENTER = Conv(lbl.Tag, VariantType.String, "")
				Debug.Print(lbl.Tag + "  - Label")
			Catch ex As Exception
			End Try
		ElseIf InStr(sSource, "System.Windows.Controls.CheckBox") > 0 Then
			Try
				Dim chk As CheckBox = CType(e.Source, CheckBox)
				MouseOnColonna_NomeCampo_MOUSEENTER = Conv(chk.Tag, VariantType.String, "")
				Debug.Print(chk.Tag + "  - CheckBox")
			Catch ex As Exception
			End Try
		ElseIf InStr(sSource, "System.Windows.Controls.TextBox") > 0 Then
			Try
				Dim txt As TextBox = CType(e.Source, TextBox)
				MouseOnColonna_NomeCampo_MOUSEENTER = Conv(txt.Tag, VariantType.String, "")
				Debug.Print(txt.Tag + "  - TextBox")
			Catch ex As Exception
			End Try
		ElseIf InStr(sSource, "System.Windows.Controls.TextBlock") > 0 Then
			Try
				Dim tb As TextBlock = CType(e.Source, TextBlock)
				MouseOnColonna_NomeCampo_MOUSEENTER = Conv(tb.Tag, VariantType.String, "")
				Debug.Print(tb.Tag + "  - TextBlock")
			Catch ex As Exception
			End Try
		End If
	End Sub

	''' <summary>
	''' The field name comes from the source's Tag and the caption from _cEleHeader_FromFieldName.
	''' If the lookup fails, both stay empty but the event is still raised, with True.
	''' </summary>
	Private Sub CheckBox_Checked(sender As Object, e As RoutedEventArgs)
		Dim oParent As Object = e.OriginalSource.parent
		Dim sFieldName As String = ""
		Dim sCaption As String = ""
		Try
			sFieldName = e.OriginalSource.tag
			sCaption = _cEleHeader_FromFieldName(sFieldName)
		Catch ex As Exception
		End Try
		RaiseEvent CheckBoxChecked(CType(e.OriginalSource, CheckBox), sFieldName, sCaption, True)
	End Sub

	''' <summary>
	''' Mirrors CheckBox_Checked but reports False.
	''' </summary>
	Private Sub CheckBox_UnChecked(sender As Object, e As RoutedEventArgs)
		Dim sFieldName As String = ""
		Dim sCaption As String = ""
		Try
			sFieldName = e.OriginalSource.tag
			sCaption = _cEleHeader_FromFieldName(sFieldName)
		Catch ex As Exception
		End Try
		RaiseEvent CheckBoxChecked(CType(e.OriginalSource, CheckBox), sFieldName, sCaption, False)
	End Sub

	''' <summary>
	''' The type of the value in the first row decides whether the field is numeric. An empty table
	''' or a DBNull value skips the replacement, because the exception is swallowed or no case
	''' matches.
	''' </summary>
	Private Sub TextBox_Modified(sender As Object, e As RoutedEventArgs)
		Dim sFieldName As String = ""
		Dim sCaption As String = ""
		Try
			sFieldName = e.OriginalSource.tag
			sCaption = _cEleHeader_FromFieldName(sFieldName)
		Catch ex As Exception
		End Try
		Try
			Select Case table.Rows(0)(sFieldName).GetType.ToString
				Case "System.Double", "System.Single", "System.Long", "System.Decimal", "System.Integer", "System.Int16", "System.Int32", "System.Int64"
					Dim sText As String = Conv(e.OriginalSource.text, VariantType.String, "")
					' InStr is 1-based, so nPos is one past the comma's index. For "3,5" nPos is
					' 2; the text becomes "3.5" and the caret lands just after the dot.
					Dim nPos As Integer = Conv(InStr(sText, ","), VariantType.Integer, "")
					If nPos > 0 Then
						sText = sText.Replace(",", ".")
						e.OriginalSource.text = Conv(sText, VariantType.String, "")
						e.OriginalSource.SelectionStart = nPos
						e.OriginalSource.SelectionLength = 0
					End If
			End Select
		Catch ex As Exception
		End Try
		' Raised on every call, whether or not the text was changed.
		RaiseEvent TextBoxModified(CType(e.OriginalSource, TextBox), sFieldName, sCaption)
	End Sub
#End Region

End Class
