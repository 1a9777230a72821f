' Implements a WPF dialog that builds a SQL filter condition from the field list supplied by
' ClsBiz, appending clauses of the form field, operator, value, joined by AND or OR, into the
' editable TxtCSQL box, and returns that text through ComandoSQLOut when confirmed. Named presets
' store the SQL text as XML files in APPLICATION_PATH named "CSQL_<table>_<name>.xml", listed in
' ComboTipoSel, and choosing one reloads its text. On load the preset comes from TypeSel set by
' the caller or, if empty, from a value under the current user's registry key for the application.
' ClsBiz must be assigned before the window is shown.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class CreaComandoSQLWpf
	Public TypeColl As String = "M"
	''' <summary>
	''' Preset name to select on load; when left empty it is read from the registry.
	''' </summary>
	Public TypeSel As String = ""
	''' <summary>
	''' Source of ListaCampi_Desc (descriptions, field names, types) and of Table, which prefixes
	''' preset files and the registry key.
	''' </summary>
	Public ClsBiz As DBClass
	Dim CollAll As New Collection
	Dim CollAllOut As New Collection
	Dim CollAllOutTotal_Groupby As New Collection
	''' <summary>
	''' Last preset name resolved by GetNomeFileConfig, used after saving to reselect the new entry.
	''' </summary>
	Dim UltimoNomeInserito As String = ""
	''' <summary>
	''' Filled only by btnOk_Click; stays empty when the dialog is cancelled.
	''' </summary>
	Public ComandoSQLOut As String = ""
	''' <summary>
	''' Serialized preset content; index 0 is left unused and entries start at 1, both when saving
	''' and when loading.
	''' </summary>
	Public ConfSet_Array() As XMLConfSet

	Private Sub CreaComandoSQLWpf_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
		SetWindow(Me, "", True, False)

		If IOExist(APPLICATION_ICONA) Then
			LogoImage.Source = Wpf_SetJpegImage(APPLICATION_ICONA)
		End If

		txtHeader.Text = "Filtro di Selezione"

		ListBoxANDOR.Items.Clear()
		ListBoxANDOR.Items.Add("AND")
		ListBoxANDOR.Items.Add("OR")
		ListBoxANDOR.SelectedIndex = 0

		ListBoxCSSegno.Items.Clear()
		ListBoxCSSegno.Items.Add("=")
		ListBoxCSSegno.Items.Add("<>")
		ListBoxCSSegno.Items.Add(">")
		ListBoxCSSegno.Items.Add("<")
		ListBoxCSSegno.Items.Add("LIKE")
		ListBoxCSSegno.SelectedIndex = 0

		' Fields and the preset list are loaded first so the SelectedValue assignment below can
		' find the stored name in the combo.
		CaricaListeDefault()
		CaricaComboTipoSel()

		'ruoto da chiamata esterna
		If TypeSel = "" Then
			Try
				' Lookup is "CSQL_CreaComandoSQL_<table>", a different prefix from the preset
				' files; any registry read failure is ignored and no preset is selected.
				Dim registeRegKey As String = GetRegistryKey()
				If registeRegKey <> "" Then
					TypeSel = Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" + APPLICATION_NAME, registeRegKey, Nothing)
				End If
			Catch ex As Exception
			End Try
		End If
		If TypeSel <> "" Then
			ComboTipoSel.SelectedValue = TypeSel
			' The handler is invoked directly so the preset's SQL text is loaded as part of
			' startup.
			ComboTipoSel_SelectionChanged(Me, Nothing)
		End If

		Try
			' Icons are optional; when the file is missing the button keeps its default content
			' and width.
			Dim cImageFileName As String = APPLICATION_PATH & "\Save.png"
			If IOExist(cImageFileName) Then
				Dim imgs = Wpf_CreaImagine(cImageFileName, 32, 32)
				ShowImageToButton(imgs, btnSaveConfig)
				btnSaveConfig.Width = 32
				btnSaveConfig.ToolTip = Traduci("Salva Configurazione", GlobalLanguage.Unknown, True, True, False)
			End If
			cImageFileName = APPLICATION_PATH & "\Delete.png"
			If IOExist(cImageFileName) Then
				Dim imgs = Wpf_CreaImagine(cImageFileName, 32, 32)
				ShowImageToButton(imgs, btnDeleteConfig)
				btnDeleteConfig.Width = 32
				btnDeleteConfig.ToolTip = Traduci("Elimina Configurazione", GlobalLanguage.Unknown, True, True, False)
			End If
		Catch ex As Exception

		End Try


		If GetGBL_MSG_TOOLTIP_SHOW() Then
			PanelConfig.ToolTip = Traduci("Dopo avere selezionato le voci da riportare sulla griglia" + vbCrLf + Traduci("è possibile salvare la configurazione in modo che all'accesso successivo", GlobalLanguage.Unknown, True, True, False) + vbCrLf + Traduci("possa essere richiamata come 'Tipo Selezione' già definito", GlobalLanguage.Unknown, True, True, False), GlobalLanguage.Unknown, True, True, False)
			PanelVoci.ToolTip = Traduci("E' possibile aggiungere un filtro in aggiunta (AND) o il alternativa OR) a quello precedente", GlobalLanguage.Unknown, True, True, False)
			ListBoxAll.ToolTip = Traduci("Voci che possono essere usate come filtro delle registrazione", GlobalLanguage.Unknown, True, True, False)
			PanelSegno.ToolTip = Traduci("Operatore (>, <, o =) e Valore che deve essere trovato per rispettare il filtro", GlobalLanguage.Unknown, True, True, False)
			TxtCSQL.ToolTip = Traduci("Il comando SQL può essere generato attraverso i comandi a sinistra e modificatore a piacere" + vbCrLf + Traduci("Se il comando inserito può variare a seconda del tipo di database usato", GlobalLanguage.Unknown, True, True, False) + vbCrLf + Traduci("Qualora sia inserito un comando non interpretabile dal database verrà generato un errore", GlobalLanguage.Unknown, True, True, False), GlobalLanguage.Unknown, True, True, False)
		End If

	End Sub

	''' <summary>
	''' Lets the user move the borderless window by dragging anywhere on it.
	''' </summary>
	Private Sub CreaComandoSQLWpf_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles MyBase.MouseLeftButtonDown
		MyBase.DragMove()
	End Sub

	Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs)
		' Setting DialogResult closes the dialog and returns the value to the caller of
		' ShowDialog.
		DialogResult = False
	End Sub

	Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs)
		Me.ComandoSQLOut = TxtCSQL.Text
		DialogResult = True
	End Sub

	Sub CaricaListeDefault()
		Dim t As Integer

		ListBoxAll.Items.Clear()
		If ClsBiz IsNot Nothing Then
			ClsBiz.LoadListFields(True)
			' ListBoxAll items are added in the same order as ListaCampi_Desc, and the later
			' lookups match on the description text.
			For t = 0 To UBound(ClsBiz.ListaCampi_Desc)
				ListBoxAll.Items.Add(ClsBiz.ListaCampi_Desc(t).Description)
			Next
		End If
		Try
			' Throws when the list is empty; the exception is swallowed on purpose.
			ListBoxAll.ScrollIntoView(ListBoxAll.Items(0))
		Catch ex As Exception

		End Try
	End Sub

	Private Sub ListBoxAll_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListBoxAll.SelectionChanged
		Dim cSell As String

		' The field is found by description; if several entries share it, the last match sets the
		' value.
		cSell = Conv(ListBoxAll.SelectedItem, VariantType.String, "")
		Dim t As Integer
		For t = 0 To UBound(ClsBiz.ListaCampi_Desc)
			If cSell = ClsBiz.ListaCampi_Desc(t).Description Then
				' Numeric and boolean types get a default value of "0", date types get today's
				' date through ConvDS, and any other type gets an empty value.
				Select Case UCase(ClsBiz.ListaCampi_Desc(t).VarType.ToString())
					Case "INT", "INT16", "INTEGER"
						TxtValore.Text = "0"
					Case "LONG", "INT32", "INT64"
						TxtValore.Text = "0"
					Case "SINGLE", "SHORT"
						TxtValore.Text = "0"
					Case "DOUBLE", "FLOAT", "DECIMAL"
						TxtValore.Text = "0"
					Case "DATETIME", "DATE"
						TxtValore.Text = ConvDS(Now.Date)
					Case "BOOLEAN"
						TxtValore.Text = "0"
					Case Else
						TxtValore.Text = ""
				End Select

			End If
		Next

	End Sub

	Private Sub ListBoxAll_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles ListBoxAll.MouseDoubleClick
		BtnSelez_Click(Me, Nothing)
	End Sub

	Private Sub BtnSelez_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnSelez.Click
		Dim cSell As String

		cSell = Conv(ListBoxAll.SelectedItem, VariantType.String, "")

		' Both a field and a non-empty value are required before a clause is appended.
		If cSell = "" Then
			Messaggio("Selezionare il campo", "", True, False, False)
			Exit Sub
		End If
		If Conv(TxtValore.Text, VariantType.String, "") = "" Then
			Messaggio("Indicare il valore", "", True, False, False)
			Exit Sub
		End If

		Dim t As Integer
		For t = 0 To UBound(ClsBiz.ListaCampi_Desc)
			If cSell = ClsBiz.ListaCampi_Desc(t).Description Then
				' The connector is added only when text already exists, so the first clause has no
				' leading AND or OR.
				If Conv(TxtCSQL.Text, VariantType.String, "") <> "" Then
					TxtCSQL.Text = TxtCSQL.Text + " " + ListBoxANDOR.SelectedItem + " "
				End If

				Dim tnpF As String = ClsBiz.ListaCampi_Desc(t).FieldName
				' Strips a column alias: for "T.Nome AS Descr", " AS " is found at position 7, so
				' Mid keeps "T.Nome".
				Dim p As Integer = InStr(UCase(tnpF), " AS ")
				If p > 0 Then
					tnpF = Mid(tnpF, 1, p - 1)
				End If

				TxtCSQL.Text += " " + tnpF
				TxtCSQL.Text = TxtCSQL.Text + " " + ListBoxCSSegno.SelectedItem + " "

				Select Case UCase(ClsBiz.ListaCampi_Desc(t).VarType.ToString())
					Case "INT", "INT16", "INTEGER"
						TxtCSQL.Text = TxtCSQL.Text + CSQL(TxtValore.Text, ConvSQL.INTEGER_CV, False)
					Case "LONG", "INT32", "INT64"
						TxtCSQL.Text = TxtCSQL.Text + CSQL(TxtValore.Text, ConvSQL.LONG_CV, False)
					Case "SINGLE", "SHORT"
						TxtCSQL.Text = TxtCSQL.Text + CSQL(TxtValore.Text, ConvSQL.SINGLE_CV, False)
					Case "DOUBLE", "FLOAT", "DECIMAL"
						TxtCSQL.Text = TxtCSQL.Text + CSQL(TxtValore.Text, ConvSQL.DOUBLE_CV, False)
					Case "DATETIME", "DATE"										'DATE E DATETIME
						TxtCSQL.Text = TxtCSQL.Text + CSQL(TxtValore.Text, ConvSQL.DATE_CV, False)
					Case "BOOLEAN"												'BOOLEAN.
						TxtCSQL.Text = TxtCSQL.Text + CSQL(TxtValore.Text, ConvSQL.BOOL_CV, False)
					Case Else
						' Only text fields pass True to CSQL when LIKE is chosen; for numeric,
						' date and boolean types the operator is written but the value is
						' formatted as usual.
						If ListBoxCSSegno.SelectedItem = "LIKE" Then
							TxtCSQL.Text = TxtCSQL.Text + CSQL(TxtValore.Text, ConvSQL.CHAR_CV, True)
						Else
							TxtCSQL.Text = TxtCSQL.Text + CSQL(TxtValore.Text, ConvSQL.CHAR_CV, False)
						End If
				End Select

			End If
		Next

	End Sub

	Function GetRegistryKey() As String
		Dim cKey As String = ""

		cKey += "CSQL_"
		' Without ClsBiz the key is just "CSQL_".
		If ClsBiz Is Nothing = False Then
			cKey = cKey + "CreaComandoSQL_" + Conv(ClsBiz.Table, VariantType.String, "")
		End If

		Return cKey
	End Function

	Private Sub btnSaveConfig_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
		Try
			Dim t As Integer = 1
			' ReDim(1) gives slots 0 and 1; the SQL text goes into slot 1 under the name "CSQL".
			ReDim ConfSet_Array(1)

			ConfSet_Array(t).FieldName = "CSQL"
			ConfSet_Array(t).Fieldvalue = TxtCSQL.Text
			t = t + 1

			' The name is asked after the content is built; cancelling or giving an empty name
			' exits without writing anything.
			Dim fname As String = GetNomeFileConfig()
			If Conv(fname, VariantType.String, "") = "" Then
				Exit Sub
			End If

			XMLSerialize(fname, ConfSet_Array)

			' The name is copied before the combo is rebuilt, because clearing the items can raise
			' SelectionChanged.
			Dim curSet As String = UltimoNomeInserito
			CaricaComboTipoSel()
			ComboTipoSel.SelectedValue = Conv(curSet, VariantType.String, "")
			ComboTipoSel_SelectionChanged(Me, Nothing)

		Catch ex As Exception
			Messaggio("Salvataggio non effettuato", "", True, False, False)
		End Try
	End Sub

	Private Sub btnDeleteConfig_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
		Dim fname As String = GetNomeFileConfig()
		If Conv(fname, VariantType.String, "") = "" Then
			Exit Sub
		End If
		' The input box is prefilled with the current preset, and whatever name the user confirms
		' is the file removed.
		IOKill(fname, True, False)
		CaricaComboTipoSel()
	End Sub

	''' <summary>
	''' Builds APPLICATION_PATH\CSQL_&lt;Table&gt;_&lt;name&gt;.xml, e.g. table "Ordini" and name
	''' "Aperti" give "CSQL_Ordini_Aperti.xml"; the prefix must match the filter in
	''' CaricaComboTipoSel. Returns "" when no name is given.
	''' </summary>
	Function GetNomeFileConfig(Optional ChiediConferma As Boolean = True) As String
		Dim nomeSet As String = Conv(ComboTipoSel.SelectedValue, VariantType.String, "")


		If ChiediConferma Then
			nomeSet = Wpf_InputBox("Inserire il tipo di Selezione", "", nomeSet, False)
		End If
		If nomeSet = "" Then
			GetNomeFileConfig = ""
			Exit Function
		End If

		UltimoNomeInserito = nomeSet

		Dim cKey As String = ""
		cKey += "CSQL_"
		If ClsBiz Is Nothing = False Then
			cKey = cKey + Conv(ClsBiz.Table, VariantType.String, "") + "_"
		End If
		GetNomeFileConfig = APPLICATION_PATH + "\" + cKey + nomeSet & ".xml"

	End Function


	Sub CaricaComboTipoSel()
		Try
			ComboTipoSel.Items.Clear()
			Dim cKey As String = ""
			cKey += "CSQL_"
			If ClsBiz Is Nothing = False Then
				cKey = cKey + ClsBiz.Table + "_"
			End If
			' Lists only the preset files for the current table.
			Dim CurFile() As String = IOGetFileList(APPLICATION_PATH, cKey & "*.xml")
			If CurFile Is Nothing Then
				Exit Sub
			End If
			Dim t As Integer
			For t = 0 To UBound(CurFile)
				Dim curName As String = CurFile(t)
				curName = curName.Replace(".xml", "")
				' Removing the folder and prefix leaves the bare preset name; the earlier Replace
				' removes ".xml" wherever it appears in the path.
				curName = curName.Replace(APPLICATION_PATH + "\" + cKey, "")
				' A blank first entry is added only when at least one preset exists, so the user
				' can return to no preset.
				If t = 0 Then
					ComboTipoSel.Items.Add("")
				End If
				ComboTipoSel.Items.Add(curName)

			Next
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' A blank selection reloads the field list and leaves TxtCSQL untouched; otherwise the file is
	''' read without prompting.
	''' </summary>
	Private Sub ComboTipoSel_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboTipoSel.SelectionChanged
		Dim fname As String

		Try
			fname = GetNomeFileConfig(False)
			If Conv(fname, VariantType.String, "") = "" Then
				CaricaListeDefault()
				Exit Sub
			End If
			XMLDeserialize(fname, ConfSet_Array)

			Dim t As Integer = 1
			' Reading starts at index 1 to match the save layout; entries with other field names
			' are ignored.
			For t = 1 To UBound(ConfSet_Array)
				Dim Valore As Object = ConfSet_Array(t).Fieldvalue
				Select Case ConfSet_Array(t).FieldName
					Case "CSQL"
						TxtCSQL.Text = Valore
				End Select
			Next
		Catch ex As Exception
			' Any failure, such as a deleted or unreadable file, is reported with a message
			' instead of propagating.
			Messaggio("Impostazioni non caricate", "", True, False, False)
		End Try

	End Sub

End Class
