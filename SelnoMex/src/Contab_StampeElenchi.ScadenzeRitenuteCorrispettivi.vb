' Two unrelated partial classes. The first fills a list view with withholding-tax due dates, one
' row per supplier document, and normalizes each row's dates and signs before binding. The second
' is a window that lists cash receipts for a date range and can register them as accounting
' entries. In the window, the constructor hides the controls and the Loaded handler sets the
' defaults. Every period change, and the initial load, then goes through FGo to refresh the list.
Imports System.Windows

Imports ClsB_Base
Imports ClsB_BaseUC
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports LormeTo

Partial Public Class Contab_StampeElenchi
	Inherits DBClass

#Region "UCWPF_SuperListView"

#Region "Estrazione VOCI DI STAMPE TRIMESTRALI/ANNUALI"
	<CLSCompliant(False)> _
	Public Sub UCWPF_SLV_EstraiScadenzeRitenuteAcconto(ByVal UC_ListWiew As UCWPF_SuperListView, ByVal SELEZ As String)
		Dim DBox_Appoggio As New DBMaster(Nothing, Nothing, "", False, Nothing, True)
		DBox_Appoggio.Open("", Nothing, SELEZ, False, Nothing)
		Dim DRow As System.Data.DataRow
		For Each DRow In DBox_Appoggio.DS.Tables(0).Rows
			' Payment dates before 2000 are treated as missing, and the document date takes their
			' place, so the due-date arithmetic below always starts from a real date.
			If Conv(DRow("W_DATAPAG"), VariantType.Date, "") < #1/1/2000# Then
				DRow("W_DATAPAG") = Conv(DRow("TF_DATAFAT_ES"), VariantType.Date, "")
			End If
			' Di default
			Dim dataDATASCAD As Date
			dataDATASCAD = Conv(DRow("W_DATAPAG"), VariantType.Date, "")
			dataDATASCAD = dataDATASCAD.AddMonths(1)
			' The default due date is the 15th of the month after payment, so a payment on
			' 28/03 falls due 15/04.
			dataDATASCAD = New Date(dataDATASCAD.Year, dataDATASCAD.Month, 15)
			Try
				' Only when the withholding amount is zero is the date replaced by a quarterly
				' rule. Each month of a calendar quarter goes to the 20th of the second month
				' after the quarter ends. For example, January +4, February +3 and March +2 all
				' give 20 May, and October to December roll into 20 February of the next year.
				If Conv(Conv(DRow("W_RITACC"), VariantType.Double, "") * (-1), VariantType.Double, "") = 0 Then
					dataDATASCAD = Conv(DRow("W_DATAPAG"), VariantType.Date, "")
					Select Case Month(dataDATASCAD)
						Case 1, 4, 7, 10
							dataDATASCAD = dataDATASCAD.AddMonths(4)
						Case 2, 5, 8, 11
							dataDATASCAD = dataDATASCAD.AddMonths(3)
						Case 3, 6, 9, 12
							dataDATASCAD = dataDATASCAD.AddMonths(2)
					End Select
					dataDATASCAD = New Date(dataDATASCAD.Year, dataDATASCAD.Month, 20)
				End If
			Catch ex As Exception
				' Non faccio nulla
			End Try
			' Any exception inside the Try is swallowed, so every row still gets W_DATASCAD, using
			' whatever value dataDATASCAD held when the exception occurred.
			DRow("W_DATASCAD") = Conv(dataDATASCAD, VariantType.Date, "")
			DRow("W_NUMERO_ES") = Conv(DRow("TF_TIPO_ES"), VariantType.String, "") + Conv(DRow("TF_NUMERO_ES"), VariantType.String, "")
			' Credit notes have both withholding amounts negated after the due date is chosen, so
			' the sign never affects the zero test above.
			If Gea.IsNotaDiCredito(DRow("TF_TIPO")) Then
				DRow("W_RITACC") = Conv(Conv(DRow("W_RITACC"), VariantType.Double, "") * (-1), VariantType.Double, "")
				DRow("W_RITENASARCO") = Conv(Conv(DRow("W_RITENASARCO"), VariantType.Double, "") * (-1), VariantType.Double, "")
			End If
		Next
		' The data set is bound before the data box is closed. The columns are declared afterwards
		' and refer to fields of the bound table.
		UC_ListWiew.SetControl(DBox_Appoggio.DS, False, False, "", "", Nothing, 24)
		DBox_Appoggio.Close()
		DBox_Appoggio = Nothing

		UC_ListWiew.AddColumn("W_DATASCAD", 100, "Data Scadenza", GetType(Date), True, "", Nothing, Nothing, "", True)
		UC_ListWiew.AddColumn("W_DATAPAG", 100, "Data Pagamento", GetType(Date), True, "", Nothing, Nothing, "", True)
		UC_ListWiew.AddColumn("W_NUMERO_ES", 100, "Numero Documento", GetType(String), True, "", Nothing, Nothing, "", True)
		UC_ListWiew.AddColumn("TF_DATAFAT_ES", 100, "Data Documento", GetType(Date), True, "", Nothing, Nothing, "", True)
		UC_ListWiew.AddColumn("TF_FORN", 50, "Cod.Forn.", GetType(String), True, "", Nothing, Nothing, "", True)
		UC_ListWiew.AddColumn("TF_RAGSOCFORN", 220, "Fornitore", GetType(String), True, "", Nothing, Nothing, "", True)
		UC_ListWiew.AddColumn("W_RITACC", 110, "Ritenuta d'Acconto", GetType(Double), True, "", Nothing, Nothing, "{0:n2}", True)
		Dim wLarg As Integer = 110
		' The professional-fund withholding column is still added but gets width 0, hiding it,
		' when no fund description is configured.
		If Conv(Gea.GetGBL_CASSAPROF_DESCRI(), VariantType.String, "") = "" Then wLarg = 0
		UC_ListWiew.AddColumn("W_RITENASARCO", wLarg, "Rit.Cassa Prof.", GetType(Double), True, "", Nothing, Nothing, "{0:n2}", True)
		UC_ListWiew.AddColumn("TOTFAT", 110, "Totale Fattura", GetType(Double), True, "", Nothing, Nothing, "{0:n2}", True)
		UC_ListWiew.AddColumn("TF_IMPONVAL", 110, "Imponibile", GetType(Double), True, "", Nothing, Nothing, "{0:n2}", True)
		UC_ListWiew.AddColumn("TF_IMPOSVAL", 110, "IVA", GetType(Double), True, "", Nothing, Nothing, "{0:n2}", True)
	End Sub

#End Region

#End Region

End Class

Public Partial Class CorrispettiviWindow
	Inherits System.Windows.Window

	''' <summary>
	''' Built in the Loaded handler and reused as both the button tooltip and the opening of the
	''' registration confirmation message.
	''' </summary>
	Private TT_BtnRegstra As String = ""

	''' <summary>
	''' Keeps the selection panel and the menu bar controls hidden until Loaded has configured them.
	''' </summary>
	Sub New()
		' Richiamo il metodo per disegnare i controlli inseriti sulla window
		InitializeComponent()

		Me.UC_MenuBar.Loading_HideControls()
		Me.PanelSel.Visibility = Visibility.Hidden
	End Sub

	Private Sub FATT22_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
		SetWindow(Me, "Elenco e Registrazione Corrispettivi", True, True)
		GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

		Me.UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
		AddHandler Me.UC_MenuBar.FGo, AddressOf FGo

		' The default range is the current calendar month, from the 1st to its last day, which the
		' Prec/Succ buttons treat as a whole-month period.
		Me.DateTimeDaData.DateValue = New Date(Year(Now), Month(Now), 1)
		Me.DateTimeAData.DateValue = UltimoDelMese(Month(Now), Year(Now))
		' Stays hidden until FGo has loaded a list, so registration cannot start before a range
		' has been shown.
		Me.BtnSave_Registra.Visibility = Visibility.Hidden
		CreaBarraMenu()

		TT_BtnRegstra = ""
		TT_BtnRegstra &= Traduci("Sarà eseguita la generazione dei movimenti di registrazione corrispettivi su sezionale principale", GlobalLanguage.Italiano, True, True, False) & Chr(13) & Chr(10)
		TT_BtnRegstra &= Traduci("I movimenti generati sovrascriveranno le registrazioni corrispettivi già presenti alla stessa data", GlobalLanguage.Italiano, True, True, False)

		If GetGBL_MSG_TOOLTIP_SHOW() Then
			Me.PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", GlobalLanguage.Italiano, True, True, False)
			Dim TEMP_STR As String = "Visualizza i totali del periodo "
			Me.BtnPrec.ToolTip = Traduci(TEMP_STR & "precedente", GlobalLanguage.Italiano, True, True, False)
			Me.BtnSucc.ToolTip = Traduci(TEMP_STR & "successivo", GlobalLanguage.Italiano, True, True, False)
			Me.BtnSave_Registra.ToolTip = TT_BtnRegstra
		End If

		Me.PanelSel.Visibility = Visibility.Visible
		' The list is loaded once at startup with the default month. Later loads come from the
		' period buttons and the menu bar's FGo event.
		FGo()
	End Sub

	Public Sub CreaBarraMenu()
		Dim PAbilitaCommandBar As Boolean = True
		Dim WMnuFunzioni As System.Windows.Controls.MenuItem = Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None)
		WMnuFunzioni.Items.Add(Wpf_SetMenuItem("Periodo Precedente", AddressOf BtnPrec_Click, "DELALL.png", "", AddressOf BtnPrec_Click, Me, "Ctrl-P", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))
		WMnuFunzioni.Items.Add(Wpf_SetMenuItem("Periodo Successivo", AddressOf BtnSucc_Click, "SELEZALL.png", "", AddressOf BtnSucc_Click, Me, "Ctrl-S", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))
		WMnuFunzioni.Items.Add(Wpf_SetMenuItem("Registra Movimenti Contabili", AddressOf BtnSave_Registra_Click, "save.png", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))
		Me.UC_MenuBar.AddMenu(WMnuFunzioni)
	End Sub

	''' <summary>
	''' Reloads the list for the current range through FatturaClienti, showing a wait cursor while
	''' it runs.
	''' </summary>
	Public Sub FGo()
		Me.Cursor = System.Windows.Input.Cursors.Wait
		Dim objFattura As FatturaClienti = New FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
		objFattura.UCWPF_SLV_ElencoCorrispettivi(UC_ListWiew, Me.DateTimeDaData.DateValue, Me.DateTimeAData.DateValue)
		Me.BtnSave_Registra.Visibility = Visibility.Visible
		UC_ListWiew.Visibility = Visibility.Visible
		Me.Cursor = Nothing
	End Sub

	Private Sub BtnPrec_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnPrec.Click
		' Verifica della data 
		Dim WTS As TimeSpan = Me.DateTimeAData.DateValue.Subtract(Me.DateTimeDaData.DateValue)
		' The span is counted inclusively, so 10/03 to 16/03 is 7 days.
		Dim WNumGio As Integer = WTS.Days + 1
		' A range ending on the last day of its start month and spanning at least 28 days counts
		' as a month (WNumGio = 0). Then whole calendar months are stepped: 01/03–31/03 becomes
		' 01/02–28/02.
		If Date.Compare(Me.DateTimeAData.DateValue, UltimoDelMese(Month(Me.DateTimeDaData.DateValue), Year(Me.DateTimeDaData.DateValue))) = 0 Then
			If WNumGio >= 28 Then
				WNumGio = 0
			End If
		End If
		Me.DateTimeAData.DateValue = Me.DateTimeDaData.DateValue.AddDays(-1)
		If WNumGio = 0 Then
			Me.DateTimeDaData.DateValue = New Date(Year(Me.DateTimeAData.DateValue), Month(Me.DateTimeAData.DateValue), 1)
		Else
			' Otherwise the window moves back by its own length: 10/03–16/03 becomes 03/03–09/03.
			Me.DateTimeDaData.DateValue = Me.DateTimeDaData.DateValue.AddDays(WNumGio * -1)
		End If
		FGo()
	End Sub

	Private Sub BtnSucc_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSucc.Click
		' Verifica della data 
		Dim WTS As TimeSpan = Me.DateTimeAData.DateValue.Subtract(Me.DateTimeDaData.DateValue)
		Dim WNumGio As Integer = WTS.Days + 1
		' Uses the same month test as BtnPrec_Click, so both directions agree on when to step by
		' calendar month.
		If Date.Compare(Me.DateTimeAData.DateValue, UltimoDelMese(Month(Me.DateTimeDaData.DateValue), Year(Me.DateTimeDaData.DateValue))) = 0 Then
			If WNumGio >= 28 Then
				WNumGio = 0
			End If
		End If
		Me.DateTimeDaData.DateValue = Me.DateTimeAData.DateValue.AddDays(1)
		If WNumGio = 0 Then
			' In month mode the new end is the last day of the new start's month: 01/02–28/02
			' becomes 01/03–31/03.
			Me.DateTimeAData.DateValue = UltimoDelMese(Month(Me.DateTimeDaData.DateValue), Year(Me.DateTimeDaData.DateValue))
		Else
			' Otherwise the window moves forward by its length: 10/03–16/03 becomes 17/03–23/03.
			Me.DateTimeAData.DateValue = Me.DateTimeAData.DateValue.AddDays(WNumGio)
		End If
		FGo()
	End Sub

	Private Sub BtnSave_Registra_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSave_Registra.Click
		Dim Msg As String = ""

		Msg &= Me.TT_BtnRegstra & Chr(13) & Chr(10) & Chr(13) & Chr(10)
		Msg &= Traduci("Si vuole procedere ?", GlobalLanguage.Italiano, True, True, False)
		' The default button is No (Button2), so pressing Enter does not start registration.
		' Entries are generated only after an explicit Yes.
		If Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then
			Dim objFattura As FatturaClienti = New FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
			' Registers the receipts for the range currently in the date pickers, which may differ
			' from the list on screen if the dates were edited without reloading.
			objFattura.RegistraCorrispettivi(Me.DateTimeDaData.DateValue, Me.DateTimeAData.DateValue)
		End If
	End Sub

End Class
