' Runs a WPF dialog that splits the amount ImpoMax for account CodPC into entries, each with a
' competence date, a code and an amount. Entries live in DalrivikCollection, which CaricaListBox
' redraws as fixed-width text rows. Entries come from manual input (BtnSelez_Click) or from a
' per-year split over a date range (BtnInsRicalcola_Click). Deleting and selecting read the row
' text back into the collection key. Saving writes the entries to ValueOut and checks their total
' against ImpoMax before it sets DialogResult to True.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports System.Windows.Forms
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls

Public Class DalrivikDistributionWindow
	Public DataComp As DateTime = Now.Date
	Public CodPC As String = ""
	Public ImpoMax As Double = 0
	''' <summary>
	''' Shared working item. It is the loop variable of every For Each here and the edit buffer for
	''' the input, selection and recalculation handlers, so any reload of the list changes its
	''' contents.
	''' </summary>
	Public ImpoDALRIVIK As GEA_Importi_DALRIVIK
	''' <summary>
	''' Keyed by the date as yyyymmdd followed by the code, for example "20240315AB". Generated
	''' entries have an empty code, so their key is the date alone.
	''' </summary>
	Public DalrivikCollection As New Collection
	Public ValueOut As String = ""

	Private Sub CONT02_DALRIVIK_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
		GlobalF35.SetWindow(Me, "", True, True)
		UC_MenuBarPopup.SetControl(False, True, False)
		AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
		AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

		DateTimeCompetenza.DateValue = Conv(DataComp, VariantType.Date, "")

		Dim oConti As New LormeTo.Conti(CodPC, Nothing, False, Nothing, Nothing)

		LabelCodPC.Text = CodPC & " " & oConti.Descr & " - Importo : " & ConvNSFormat(ImpoMax, 2, 10, True, True, False, False)

		LormeTo.Gea.SetComboBox_DALRIVIK(ComboDALRIVIK)
		CaricaListBox()

		DateTimeDaDataComp.DateValue = DataComp
		' Default split period runs from the competence date to 365 days later.
		DateTimeADataComp.DateValue = DataComp.AddDays(365)

		PanelRipperDALRIVIK.ToolTip = "Definisce Data, Importo e Centro di Costo di competenza"
		PanelCalcola.ToolTip = "Definisce un periodo per ripartire l'importo sui più anni di competenza"
		BtnInsRicalcola.ToolTip = "Calcola ripartizione per data di competenza per il periodo indicato"

		Dim PathImage As String = ClsB_Base.Global.APPLICATION_PATH & "\" & "INSROW.PNG"
		If ClsB_Base.IO.IOExist(PathImage) Then
			Dim aviso As System.Windows.Controls.Image = GlobalF35.Wpf_CreaImagine(PathImage, 32, 32)
			GlobalF35.ShowImageToButton(aviso, BtnInsRicalcola)
		End If

		DateTimeCompetenza.Focus()

	End Sub

	Private Sub btnCancel_Click()
		Me.DialogResult = False
	End Sub

	Private Sub btnOk_Click()
		ClsB_Base.Global.Wait(0.1F)

		Dim xTot As Double = 0

		' Each entry becomes one "date;code;amount" line ending in CrLf.
		ValueOut = ""
		For Each ImpoDALRIVIK In DalrivikCollection
			ValueOut += Conv(ImpoDALRIVIK.DataComp.Date, VariantType.String, "")
			ValueOut += ";"
			ValueOut += Conv(ImpoDALRIVIK.DalrivikCode, VariantType.String, "")
			ValueOut += ";"
			ValueOut += Conv(ImpoDALRIVIK.Impo, VariantType.String, "")
			ValueOut += vbCrLf
			' The running total is rounded at each step, so small floating errors do not pile up
			' before the comparison below.
			xTot = ClsB_Base.Global.Arrotonda(xTot + Conv(ImpoDALRIVIK.Impo, VariantType.Double, ""), LormeTo.Gea.GBL_ARROTONDAMENTO_EURO, False)
		Next

		' A zero total asks for confirmation, with No as the default button. Answering No leaves
		' the dialog open.
		If xTot = 0 Then
			Dim sMsg As String = ""
			sMsg += ClsB_Base.Global.Traduci("Si vuole salvare senza creare alcuna ripartizione ?", ClsB_Base.Global.GlobalLanguage.Italian, True, True, False)
			Dim rc As System.Windows.Forms.DialogResult = GlobalF35.Wpf_MessageBox(sMsg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, CType(System.Windows.Forms.MessageBoxDefaultButton.Button2, MessageBoxResult), False, False)
			If rc = System.Windows.Forms.DialogResult.No Then
				Exit Sub
			End If

		Else
			' Only checked when ImpoMax is positive. For example, with ImpoMax 100 and entries 60
			' and 30, the total of 90 is rejected and ValueOut is cleared.
			If ClsB_Base.Global.Arrotonda(xTot, LormeTo.Gea.GBL_ARROTONDAMENTO_EURO, False) <> ClsB_Base.Global.Arrotonda(ImpoMax, LormeTo.Gea.GBL_ARROTONDAMENTO_EURO, False) And ImpoMax > 0 Then
				ValueOut = ""
				ClsB_Base.GlobalF35.Wpf_MessageBox("Il totale degli importi che si vogliono ripartire è diverso da quello della scrittura", "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
				Exit Sub
			End If
		End If

		' "VUOTO" marks a confirmed save with no rows, so ValueOut is never empty when
		' DialogResult becomes True.
		If ValueOut = "" Then
			ValueOut = "VUOTO"
		End If

		Me.DialogResult = True
	End Sub

	Private Sub BtnSelez_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSelez_Up.Click
		Dim nDALRIVIK As String = ClsB_Base.Form.GetComboBox_Value(ComboDALRIVIK, True)

		ImpoDALRIVIK.DataComp = Conv(DateTimeCompetenza.DateValue, VariantType.Date, "")
		ImpoDALRIVIK.DalrivikCode = nDALRIVIK
		ImpoDALRIVIK.Impo = Conv(TextImpo.Text, VariantType.Double, "")

		' A zero amount stops here before the collection is touched, although the buffer fields
		' have already been overwritten.
		If ImpoDALRIVIK.Impo = 0 Then
			ClsB_Base.Global.Messaggio("Inserire l'importo", "", True, False, False)
			Exit Sub
		End If

		' Removing and then adding under the same key replaces an entry with the same date and
		' code. Remove throws when the key is absent, and that error is ignored.
		Try
			DalrivikCollection.Remove(ConvD_AAAAMMGG(ImpoDALRIVIK.DataComp, False) & nDALRIVIK)
		Catch ex As Exception
			' non deve fare niente, lo lascia sparato nella collection
		End Try

		Try
			DalrivikCollection.Add(ImpoDALRIVIK, ConvD_AAAAMMGG(ImpoDALRIVIK.DataComp, False) & nDALRIVIK)
		Catch ex As Exception

		End Try

		CaricaListBox()
	End Sub

	Private Sub BtnDel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDel_Up.Click

		Try
			Dim ValoreVideoString As String = ListBoxDALRIVIK.SelectedItem
			' The row layout comes from CaricaListBox: characters 1–8 hold the yyyymmdd date and
			' characters 11–15 hold the padded code. Trim restores the key, so "20240315  AB   -
			' …" gives "20240315AB".
			Dim cDataString As String = Conv(Mid(ValoreVideoString, 1, 8), VariantType.String, "")
			Dim cDalriVikString As String = Conv(Mid(ValoreVideoString, 11, 5), VariantType.String, "")
			Try
				DalrivikCollection.Remove(cDataString & Trim(cDalriVikString))
				CaricaListBox()
			Catch ex As Exception

			End Try
		Catch ex As Exception

		End Try
	End Sub

	Public Sub CaricaListBox()
		' A monospaced font keeps the fixed-position columns aligned. The delete and selection
		' parsing depend on those positions.
		ListBoxDALRIVIK.FontFamily = New Media.FontFamily("Courier New")
		ListBoxDALRIVIK.Items.Clear()
		Dim cDesrcri As String
		For Each ImpoDALRIVIK In DalrivikCollection
			Dim oDALRIVIK As LormeTo.DALRIVIK = LormeTo.Gea.GetDALRIVIK(Conv(ImpoDALRIVIK.DalrivikCode, VariantType.String, ""))
			cDesrcri = Conv(oDALRIVIK.Descri, VariantType.String, "")


			Dim RowDisplay As String = ""
			RowDisplay &= ConvD_AAAAMMGG(ImpoDALRIVIK.DataComp, False) & "  "
			RowDisplay &= ConvSSFixedLength(Conv(ImpoDALRIVIK.DalrivikCode, VariantType.String, ""), 5, False) & " - "
			RowDisplay &= ConvSSFixedLength(Conv(cDesrcri, VariantType.String, ""), 15, False) & " : "
			RowDisplay &= ConvNSFormat(ImpoDALRIVIK.Impo, 2, 10, True, True, False, False)
			ListBoxDALRIVIK.Items.Add(RowDisplay)
		Next

		' Rows begin with yyyymmdd, so a text sort puts them in date order.
		GlobalF35.Wpf_ListBox_Sort(ListBoxDALRIVIK)
	End Sub

	Private Sub ListBoxDALRIVIK_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListBoxDALRIVIK.SelectionChanged
		Try
			Dim ValoreVideoString As String = ListBoxDALRIVIK.SelectedItem
			Dim cDataString As String = Conv(Mid(ValoreVideoString, 1, 8), VariantType.String, "")
			Dim cDalriVikString As String = Conv(Mid(ValoreVideoString, 11, 5), VariantType.String, "")

			ClsB_Base.Form.SetComboBox_Value(Me.ComboDALRIVIK, cDalriVikString)

			' A missing key throws, and the Catch leaves the fields unchanged.
			ImpoDALRIVIK = DalrivikCollection(cDataString & Trim(cDalriVikString))

			DateTimeCompetenza.DateValue = ConvAAAAMMGG_D(cDataString)
			TextImpo.Text = ConvNSFormat(ImpoDALRIVIK.Impo, 2, 10, True, True, False, False)
		Catch ex As Exception

		End Try
	End Sub


	Private Sub BtnInsRicalcola_Click(sender As Object, e As RoutedEventArgs) Handles BtnInsRicalcola.Click

		Dim TotalePrecedente As Double = 0


		' Recalculation discards all existing entries, including manual ones.
		DalrivikCollection.Clear()

		' Creates one entry per calendar year from the start year to the end year inclusive. If
		' the start year is after the end year, the loop does not run and the list ends up empty.
		For nAnno As Long = DateTimeDaDataComp.DateValue.Year To DateTimeADataComp.DateValue.Year

			Dim dStartData As Date
			Dim dEndData As Date

			If nAnno = DateTimeDaDataComp.DateValue.Year Then
				dStartData = Conv(DateTimeDaDataComp.DateValue, VariantType.Date, "")
			Else
				dStartData = Conv("01/01/" & nAnno, VariantType.Date, "")
			End If

			If nAnno = DateTimeADataComp.DateValue.Year Then
				dEndData = Conv(DateTimeADataComp.DateValue, VariantType.Date, "")
			Else
				dEndData = Conv("31/12/" & nAnno, VariantType.Date, "")
			End If

			Dim nImportoCompetenza As Double

			' The year's share comes from the whole period and that year.
			nImportoCompetenza = LormeTo.Gea.CalcolaImportoCompetenza(Conv(ImpoMax, VariantType.Double, ""), Conv(DateTimeDaDataComp.DateValue, VariantType.Date, ""), Conv(DateTimeADataComp.DateValue, VariantType.Date, ""), Conv(dEndData.Year, VariantType.Long, ""))

			' The last year takes the remainder so the entries add up exactly to ImpoMax. For
			' example, ImpoMax 1000 with earlier shares of 300 and 400 leaves 300 for the last
			' year.
			If nAnno = DateTimeADataComp.DateValue.Year Then
				nImportoCompetenza = ImpoMax - TotalePrecedente
			Else
				TotalePrecedente += nImportoCompetenza
			End If


			' Each entry is dated at its year's start, except the last year, which is dated at the
			' period end. The default range of 2024-03-01 to 2025-03-01 gives entries 20240301 and
			' 20250301.
			ImpoDALRIVIK.DataComp = Conv(dStartData, VariantType.Date, "")
			If nAnno = DateTimeADataComp.DateValue.Year Then
				ImpoDALRIVIK.DataComp = Conv(dEndData, VariantType.Date, "")
			End If
			ImpoDALRIVIK.DalrivikCode = ""
			ImpoDALRIVIK.Impo = Conv(nImportoCompetenza, VariantType.Double, "")

			' The key is the date alone. This matches the date-plus-empty-code key that the delete
			' and selection handlers rebuild.
			DalrivikCollection.Add(ImpoDALRIVIK, ConvD_AAAAMMGG(ImpoDALRIVIK.DataComp, False))

		Next

		CaricaListBox()

	End Sub

End Class
