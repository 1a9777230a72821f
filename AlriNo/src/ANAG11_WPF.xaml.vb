' Lists customer and supplier records in a WPF window, filling its grid from a WHERE clause built
' from the filter panel, and hosts the menu commands that act on the grid rows. The Loaded handler
' wires the menu bar and grid events and fills the combo boxes and menus. It then either loads the
' grid or leaves it waiting, and every later load goes through FGo, which rebuilds the clause with
' ComponiSELEZ each time. Row-based commands read the AN_COD column from each DataRowView, and
' because the user can change which columns are visible, each of them handles that column being
' absent. Editing and import paths open AnagraficaWindow2 modally and, when it returns True,
' reload only the data set.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.DBFunct
Imports ClsB_Base.IO
Imports ClsB_Base.Form
Imports ClsB_Base.Reflection
Imports ClsB_BaseUC
Imports LormeTo

Public Class AnagListWindow

#Region " EVENT "

	Private TextOut = Nothing

	''' <summary>
	''' Fixed column list passed to both grid loaders in FGo; AN_COD is among them because the row
	''' commands look records up by that code.
	''' </summary>
	Private SoloCampi() As String = {"AN_COD", "AN_RAGSOC", "AN_INDI", "AN_ZIP", "AN_COM", "AN_PROV", "AN_PIVA", "AN_CFIS"}
	''' <summary>
	''' Set the first time the new-user help is shown, so Activated, which fires every time the
	''' window regains focus, shows it at most once per window instance.
	''' </summary>
	Private bVisualizzatoAiutoNuovoUtente As Boolean = False

	Public Sub New()
		InitializeComponent()

		UC_MenuBar.Loading_HideControls()
		' The filter panel stays hidden until Loaded has filled its combos and tooltips; Loaded
		' makes it visible again at the end.
		PanelSel.Visibility = Visibility.Hidden
	End Sub

	Private Sub ANAG11_WPF_Closed(sender As Object, e As EventArgs) Handles Me.Closed

	End Sub

	Private Sub ANAG11_WPF_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

	End Sub

	Private Sub ANAG11_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		ClsB_Base.GlobalF35.SetWindow(Me, "Elenco Anagrafiche", True, True)

		GarroNor.GeaForm.VerificaCodiceIdentificazione()

		UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager)
		' The lambda drops the event arguments and calls FGo with its defaults, so a manual Go
		' also reloads the collection manager, unlike the automatic load below.
		AddHandler UC_MenuBar.FGo, Sub() FGo()
		AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
		AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
		AddHandler UC_ListWiew.Selection_Click, AddressOf LV_SelectionChanged

		' The four combos are filled here so ComponiSELEZ can read their selected values on the
		' first load.
		Gea.SetComboBox_Settore(ComboSettore)
		Gea.SetComboBox_Zona(ComboZona)
		Gea.SetComboBox_Tipologia(ComboTipologia)
		Gea.SetComboBox_Pagamento(ComboPagam)

		' This default equals the threshold in ComponiSELEZ, which adds the last-modified filter
		' only for later dates, so by default no date filter is applied.
		DateTimeDaDataUltMod.DateValue = Conv("01/01/2000", VariantType.Date)

		SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", Nothing, New Anag)

		CreaBarraMenu()

		' Tooltips are set only when the global tooltip option is on.
		If GetGBL_MSG_TOOLTIP_SHOW() = True Then
			PanelSel.ToolTip = ClsB_Base.Global.Traduci("Inserire il valore di filtro sulla selezione")
			SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") & vbNewLine & Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
		End If

		PanelSel.Visibility = Visibility.Visible

		' When lists load automatically the grid is filled without reloading the collection
		' manager; otherwise the grid is only marked as waiting until the user runs Go.
		If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
			FGo(False)
		Else
			UC_ListWiew.SetGrigliaInAttesa()
		End If
	End Sub

	Private Sub ANAG11_WPF_Activated(sender As Object, e As EventArgs) Handles Me.Activated
		' Help for adding a record is shown only to a new user with fewer than three records, and
		' only once per window because of the flag.
		If Gea.IsNewUserAlriNo() Then
			'è un nuovo utente, fare vedere aiuto come inserire l'anagrafica
			If Gea.GBL_TOTALI_NUMANAG < 3 Then
				If bVisualizzatoAiutoNuovoUtente = True Then
					Exit Sub
				End If
				bVisualizzatoAiutoNuovoUtente = True
				ShowInfoHTML("ANAG11_I.HTM",
												  "Per inserire una nuova registrazione premi 'Ctrl-N'" & vbNewLine &
												  "oppure fai click sull'icona qui sopra",
												  True, 3,
												  UC_MenuBar.Btn_New)
			End If
		End If
	End Sub

	Sub FNewRecord()
		' An empty code with IsInsert True opens the edit window on a new record.
		GestioneRecord("", True)
	End Sub
	Sub FOpenRecord()
		' A negative SelectedIndex means no row is selected; otherwise the row goes through the
		' same path as a grid click.
		If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
			Dim DRV As DataRowView = UC_ListWiew.ListView1.SelectedItem
			LV_SelectionChanged(DRV)
		Else
			Messaggio("Selezionare la riga da gestire")
		End If
	End Sub

	''' <summary>
	''' Opens the edit window for the row's AN_COD; it is also the grid's Selection_Click handler
	''' and is reused by FOpenRecord.
	''' </summary>
	Sub LV_SelectionChanged(DRV As DataRowView)
		Dim Cod As String = ""

		' The outer Try also swallows any error raised while the edit window runs.
		Try
			' When the user has hidden the code column, reading AN_COD throws; the exception is
			' swallowed so Cod stays empty and the message below explains which column to add.
			Try
				Cod = Conv(DRV.Item("AN_COD"), VariantType.String)
			Catch ex As Exception
			End Try
			If Cod = "" Then
				Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione")
			Else
				GestioneRecord(Cod, False)
			End If
		Catch ex As Exception
		End Try
	End Sub

#End Region

	''' <summary>
	''' Shows the edit window modally; only a True dialog result triggers a refresh, and that
	''' refresh reloads just the data set with the current filters.
	''' </summary>
	Sub GestioneRecord(Cod As String, IsInsert As Boolean)
		Dim Frm As New AnagraficaWindow2(Cod, IsInsert)
		Frm.Owner = Me
		If Frm.ShowDialog() = True Then FGo(False, True)
	End Sub
	''' <summary>
	''' Builds the WHERE and ORDER BY text for AN_ANAG from the filter panel. It starts from an
	''' always-true condition so every filter can be appended as ' AND ...' without tracking whether
	''' it is the first. Empty fields add nothing, so with all fields empty and ChkNonAttivi checked
	''' the result is 'WHERE 0 = 0 ORDER BY AN_ANAG.AN_RAGSOC'.
	''' </summary>
	Function ComponiSELEZ(Optional OrderBY As Boolean = True) As String
		Dim SELEZ As String = "WHERE 0 = 0"
		Dim s As String

		' Inactive records are excluded unless the user asks for them.
		If Not ChkNonAttivi.IsChecked Then
			SELEZ = SELEZ & " AND AN_ANAG.AN_NONATTIVO = " & CSQL(False, ConvSQL.BOOL_CV)
		End If

		' Code range: with both bounds a BETWEEN is used; with only the lower bound it becomes a
		' LIKE through CSQL's third argument. For example Da = 'A10' with an empty A box gives
		' 'AN_COD LIKE' on that value, while a value only in the A box adds nothing.
		If Conv(txtDaCod.Text, VariantType.String, "") <> "" Then
			If Conv(txtACod.Text, VariantType.String, "") <> "" Then
				SELEZ = SELEZ & " AND AN_ANAG.AN_COD BETWEEN " & CSQL(Conv(txtDaCod.Text, VariantType.String, ""))
				SELEZ = SELEZ & " AND " & CSQL(Conv(txtACod.Text, VariantType.String))
			Else
				SELEZ = SELEZ & " AND AN_ANAG.AN_COD LIKE " & CSQL(Conv(txtDaCod.Text, VariantType.String), , True)
			End If
		End If
		' Same rule for company name, except that a single value is matched against both name
		' columns and AN_ELENCO_INDALT, wrapped in parentheses so the ORs stay inside one AND
		' term.
		If Conv(TxtDaRagSoc.Text, VariantType.String, "") <> "" Then
			If Conv(TxtARagSoc.Text, VariantType.String, "") <> "" Then
				SELEZ = SELEZ & " AND AN_ANAG.AN_RAGSOC BETWEEN " & CSQL(Conv(TxtDaRagSoc.Text, VariantType.String, ""))
				SELEZ = SELEZ & " AND " & CSQL(Conv(TxtARagSoc.Text, VariantType.String, ""))
			Else
				SELEZ = SELEZ & " AND (AN_ANAG.AN_RAGSOC LIKE " & CSQL(Conv(TxtDaRagSoc.Text, VariantType.String, ""), , True)
				SELEZ = SELEZ & " or AN_ANAG.AN_RAGSOC2 LIKE " & CSQL(Conv(TxtDaRagSoc.Text, VariantType.String, ""), , True)
				SELEZ = SELEZ & " or AN_ANAG.AN_ELENCO_INDALT LIKE " & CSQL(Conv(TxtDaRagSoc.Text, VariantType.String, ""), , True)
				SELEZ = SELEZ & ") "
			End If
		End If

		' One box searches both partita IVA and codice fiscale.
		s = Conv(txtCFisc.Text, VariantType.String, "")
		If s <> "" Then
			SELEZ = SELEZ & " AND (AN_ANAG.AN_PIVA LIKE " & CSQL(s, , True)
			SELEZ = SELEZ & " OR AN_ANAG.AN_CFIS LIKE " & CSQL(s, , True) & ") "
		End If


		s = ClsB_Base.Form.GetComboBox_Value(ComboSettore)
		If s <> "" Then
			SELEZ = SELEZ & " AND AN_ANAG.AN_NOME_CONTENITORE1 = " & CSQL(s)
		End If
		' The activity description and the privacy flags below are substring matches inside
		' AN_BLOB.
		s = TextDescrAtt.Text
		If s <> "" Then
			SELEZ = SELEZ & " AND AN_ANAG.AN_BLOB LIKE " & CSQL(s, , True)
		End If
		s = ClsB_Base.Form.GetComboBox_Value(ComboZona)
		If s <> "" Then
			SELEZ = SELEZ & " AND AN_ANAG.AN_ZONA = " & CSQL(s)
		End If
		s = ClsB_Base.Form.GetComboBox_Value(ComboTipologia)
		If s <> "" Then
			SELEZ = SELEZ & " AND AN_ANAG.AN_TIPOLOGIA = " & CSQL(s)
		End If
		s = ClsB_Base.Form.GetComboBox_Value(ComboPagam)
		If s <> "" Then
			SELEZ = SELEZ & " AND AN_ANAG.AN_PAGAM = " & CSQL(s)
		End If

		' The privacy filters look for 'Prv_C:True' or 'Prv_M:True' text in the blob; unchecked
		' boxes add no condition, so they never select records with the flag off.
		If ChkPrivacy_ComunicazioneTerzi.IsChecked = True Then
			SELEZ = SELEZ & " AND AN_ANAG.AN_BLOB LIKE " & CSQL("Prv_C:True", , True)
		End If
		If ChkPrivacy_Marketing.IsChecked = True Then
			SELEZ = SELEZ & " AND AN_ANAG.AN_BLOB LIKE " & CSQL("Prv_M:True", , True)
		End If

		' Customer and supplier filters only narrow to True; an unchecked box does not exclude
		' either kind.
		If ChkCliente.IsChecked = True Then
			SELEZ = SELEZ & " AND AN_ANAG.AN_CLIENTE = " & CSQL(ChkCliente.IsChecked, ConvSQL.BOOL_CV)
		End If
		If ChkFornitore.IsChecked = True Then
			SELEZ = SELEZ & " AND AN_ANAG.AN_FORNITORE = " & CSQL(ChkFornitore.IsChecked, ConvSQL.BOOL_CV)
		End If
		' Only dates after the 1 January 2000 default set in Loaded add a last-modified filter.
		If Conv(DateTimeDaDataUltMod.DateValue, VariantType.Date) > #1/1/2000# Then
			SELEZ = SELEZ & " AND AN_ANAG.DATAULTMOD >= " & CSQL(Conv(DateTimeDaDataUltMod.DateValue, VariantType.Date), ConvSQL.DATA)
		End If
		s = TextNote.Text
		If s <> "" Then
			SELEZ = SELEZ & " AND AN_ANAG.AN_NOTE LIKE " & CSQL(s, , True)
		End If

		' Custom SQL from the text box is appended verbatim inside parentheses, keeping any OR it
		' contains from combining with the earlier AND terms.
		s = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
		If s <> "" Then
			SELEZ = SELEZ & " AND (" & s & ")"
		End If

		' The sort is always by company name.
		SELEZ = SELEZ & " ORDER BY AN_ANAG.AN_RAGSOC"

		Return SELEZ
	End Function

	''' <summary>
	''' Loads the grid with the current filters. ReloadDataSetOnly refreshes only the data, as done
	''' after an edit dialog; otherwise the full load runs and LoadCollectionManager is passed
	''' through.
	''' </summary>
	Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)
		Dim DBx As New Anag
		Dim SELEZ As String = ComponiSELEZ(True)
		If ReloadDataSetOnly = True Then
			DBx.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampi)
		Else
			DBx.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampi, LoadCollectionManager)
		End If
	End Sub

	''' <summary>
	''' Adds three top-level menus (import/export, functions, prints) to the menu bar; some entries
	''' depend on the edition or on the company name.
	''' </summary>
	Sub CreaBarraMenu()
		Dim MS_IMPEXP As System.Windows.Controls.MenuItem = GlobalF35.Wpf_SetMenuItem("Importa/Esporta")

		MS_IMPEXP.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa Anagrafiche", AddressOf Importa, "Import.png"))
		MS_IMPEXP.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa Anagrafica da Partita IVA", AddressOf ImportAnagDaPIVA, "Import.png"))
		MS_IMPEXP.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa Anagrafica da QR Code", AddressOf ImportAnagDaQRCode, "Import.png"))

		' This import entry appears only when the first 15 characters of the company name,
		' upper-cased, equal a fixed value.
		If UCase(Mid(GetCOMPANY_NAME(), 1, 15)) = "JALMEVO MIDANOR" Then
			MS_IMPEXP.Items.Add(GlobalF35.Wpf_SetMenuItem("Importa Anagrafica da registrazione utente AlriNo", AddressOf ImportAnagUtenteAlriNo, "Import.png"))
		End If

		MS_IMPEXP.Items.Add(New System.Windows.Controls.Separator())

		MS_IMPEXP.Items.Add(GlobalF35.Wpf_SetMenuItem("Esporta XML", AddressOf EsportaXML, "ExpXML.png"))

		' The CSV export is also bound to Ctrl-M for this window.
		MS_IMPEXP.Items.Add(GlobalF35.Wpf_SetMenuItem("Esporta Rubrica EMail (CSV)", AddressOf EsportaCSVEmail, "LW_CSV.gif", , AddressOf EsportaCSVEmail, Me, "Ctrl-M"))

		UC_MenuBar.AddMenu(MS_IMPEXP)

		Dim MS_INVIA_EMAIL As System.Windows.Controls.MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni")

		' Mass mailing is not offered in the start version.
		If Not Gea.IsStartVersion Then
			MS_INVIA_EMAIL.Items.Add(GlobalF35.Wpf_SetMenuItem("Invio Email (Mass Mailing)", Sub() InvioEmailConCOMU11EM(), "mail.png"))
		End If
		' The calendar export is added to the Importa/Esporta menu object, not to Funzioni.
		MS_IMPEXP.Items.Add(GlobalF35.Wpf_SetMenuItem("Esporta su Calendario di Windows", Sub() InserisciCalendario(), "Calendar.png"))

		Dim MS_COMUN As System.Windows.Controls.MenuItem = GlobalF35.Wpf_SetMenuItem("Comunicazioni Personalizzate", , "news.png")
		MS_COMUN.Items.Add(GlobalF35.Wpf_SetMenuItem("Crea file Comunicazioni Personalizzate", AddressOf StampaLettereNotifiche, "office.png"))
		MS_COMUN.Items.Add(GlobalF35.Wpf_SetMenuItem("Invia Email Comunicazioni Personalizzate", AddressOf EmailLettereNotifiche, "mail.png"))
		MS_COMUN.Items.Add(GlobalF35.Wpf_SetMenuItem("Invia Email Informativa Privacy", AddressOf EmailPrivacy, "mail.png"))
		MS_INVIA_EMAIL.Items.Add(MS_COMUN)

		MS_INVIA_EMAIL.Items.Add(GlobalF35.Wpf_SetMenuItem("Invia SMS", AddressOf SMSCircolari, "TALVARIX.png"))

		Dim MS_UTILI As System.Windows.Controls.MenuItem = GlobalF35.Wpf_SetMenuItem("Utilità", , "IService.png")
		MS_UTILI.Items.Add(GlobalF35.Wpf_SetMenuItem("Inserisci Codice IBAN", Sub() ValorizzaIBAN()))
		MS_INVIA_EMAIL.Items.Add(MS_UTILI)

		' Creating DDT models is offered only when the company name contains a fixed text.
		If InStr(UCase(COMPANY_NAME), "RENRITIA") > 0 Then
			MS_INVIA_EMAIL.Items.Add(GlobalF35.Wpf_SetMenuItem("Crea nuovi DDT per i clienti selezionati", Sub() NC_CreaNuoviDDT()))
		End If

		UC_MenuBar.AddMenu(MS_INVIA_EMAIL)

		Dim MS_STAMPE As System.Windows.Controls.MenuItem = GlobalF35.Wpf_SetMenuItem("Stampe")

		Dim MS_ETICHE As System.Windows.Controls.MenuItem = GlobalF35.Wpf_SetMenuItem("Etichette", , "barcode.png")
		MS_ETICHE.Items.Add(GlobalF35.Wpf_SetMenuItem("Configurazione Formato Etichette", AddressOf GarroNor.ALRINO.Configurazione_Etichette_FromWindow, "iService.png"))
		MS_ETICHE.Items.Add(GlobalF35.Wpf_SetMenuItem("Stampa Etichette", AddressOf NewStampaEtic, "barcode.png"))
		MS_STAMPE.Items.Add(MS_ETICHE)
		UC_MenuBar.AddMenu(MS_STAMPE)
	End Sub

	''' <summary>
	''' Looks up a partita IVA through the web service, saves a new record from the returned data
	''' and opens it for editing.
	''' </summary>
	Sub ImportAnagDaPIVA(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim IVA As String = ""

		If IVA = "" Then
			' The input box is the only source of the number; an empty answer ends the method.
			IVA = GlobalF35.Wpf_InputBox("Inserire la Partita IVA", "Importa Anagrafica da Partita IVA", "")
		End If


		If IVA <> "" Then
			If ControllaPIVA_FromWebService(IVA) = True Then
				Dim DatiAnag As Global_DatiAnag = ControllaPIVA_FromWebService_DatiAnag

				Dim DBx As Anag = New Anag
				DBx.DatiAnag = DatiAnag

				' The same value is stored as partita IVA and codice fiscale.
				DBx.PartitaIva = IVA
				DBx.CodFiscale = IVA

				' The record is saved before the edit window opens so that it has a code; closing
				' the window with False leaves the saved record in place.
				DBx.Salva()

				Dim Cod As String = DBx.Codice

				Dim Frm As New AnagraficaWindow2(Cod, False)
				Frm.Owner = Me
				If Frm.ShowDialog() = True Then FGo(False, True)
			Else
				' On failure the message depends on the cause: no internet connection, the service
				' not answering (no message at all), or a number it does not recognise.
				If IsWebAvailable() = False Then
					Messaggio("Connessione Internet non disponibile")
				Else
					If ControllaPIVA_FromWebService_NoService Then
					Else
						Messaggio("Anagrafica non riconosciuta")
					End If
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Builds a record from a QR code file, saves it and opens it for editing.
	''' </summary>
	Sub ImportAnagDaQRCode(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim FileToImport As String = GlobForm.OpenDialog("", "Importa Anagrafica da File QR Code", GlobalFileType.SaveAF7_QR)

		If FileToImport <> "" Then
			Dim DA As Global_DatiAnag = Gea.GetDatiAnagFromQRCode(FileToImport)
			' An empty Naz is taken as a file that could not be read.
			If DA.Naz = "" Then
				Messaggio("Anagrafica non riconosciuta")
			Else
				Dim DBx As Anag = New Anag
				DBx.DatiAnag = DA

				' The record's Naz, Fax, Telefono and Cell are cleared, and partita IVA, codice
				' fiscale, invoice email and destination code are read from DA's Cell, Telefono,
				' EMail and Fax.
				DBx.DatiAnag.Naz = ""
				DBx.DatiAnag.Fax = "" 'Fax
				DBx.DatiAnag.Telefono = ""  'Telefono
				DBx.DatiAnag.Cell = ""  'Cell

				DBx.PartitaIva = DA.Cell
				DBx.CodFiscale = DA.Telefono
				DBx.EmailFattCli = DA.EMail
				DBx.CodDestinatarioFatturaPA = DA.Fax

				DBx.Salva()

				Dim Cod As String = DBx.Codice

				Dim Frm As New AnagraficaWindow2(Cod, False)
				Frm.Owner = Me
				If Frm.ShowDialog() = True Then FGo(False, True)
			End If
		End If
	End Sub

	''' <summary>
	''' Parses a text registration file line by line into one record, then saves and opens it.
	''' </summary>
	Sub ImportAnagUtenteAlriNo(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim FileToImport As String = GlobForm.OpenDialog("C:\_DA FARE\Import.txt", "File da importare", GlobalFileType.TEXT)

		If FileToImport <> "" Then
			Dim MyArr() As String = IOReadTextFile(FileToImport)
			Dim s As String
			Dim n As Integer
			Dim DBx As Anag = New Anag
			Dim Settore As String = ""


			n = 0

			Settore = ""

			For Each s In MyArr
				' Any error on a line is swallowed and parsing continues with the next one.
				Try
					' n counts lines from the 'Ragione sociale : ' header. The header sets n to 1
					' and each following line adds one, so the next two lines are read as address
					' and as ZIP plus town. A second header restarts the count.
					If n >= 1 Then
						n = n + 1
					End If

					If Mid(s, 1, 18) = "Ragione sociale : " Then
						n = 1
					End If

					Select Case n
						Case 1
							' The name is read from fixed columns: characters 19 to 48, then 49 to
							' 78.
							DBx.DatiAnag.RagSoc = Mid(s, 19, 30)
							DBx.DatiAnag.RagSoc2 = Mid(s, 49, 30)
						Case 2
							s = Trim(s)
							DBx.DatiAnag.Indi = Mid(s, 1, 30)
							DBx.DatiAnag.Indi2 = Mid(s, 31, 30)
						Case 3
							s = Trim(s)
							' Example: '20100 Milano (MI)' gives Zip '20100' and Com 'Milano
							' (MI)'; the '(' at position 8 then gives Prov 'MI' and Com 'Milano '
							' with its trailing space.
							DBx.DatiAnag.Zip = Mid(s, 1, 5)
							DBx.DatiAnag.Com = Mid(s, 7, 30)

							Dim n2 As Integer = InStr(DBx.DatiAnag.Com, "(")

							If n2 > 0 Then
								DBx.DatiAnag.Prov = Mid(DBx.DatiAnag.Com, n2 + 1, 2)
								DBx.DatiAnag.Com = Mid(DBx.DatiAnag.Com, 1, n2 - 1)
							End If
					End Select
					' Labelled lines are matched on every line, independently of n; lines in the
					' numbered cases have already been trimmed.
					If Mid(s, 1, 8) = "Email : " Then
						DBx.DatiAnag.EMail = Mid(s, 9)
					End If
					If Mid(s, 1, 6) = "Web : " Then
						DBx.DatiAnag.Web = Mid(s, 7)
					End If
					If Mid(s, 1, 14) = "Partita IVA : " Then
						DBx.PartitaIva = Mid(s, 15)
					End If
					If Mid(s, 1, 17) = "Codice Fiscale : " Then
						DBx.CodFiscale = Mid(s, 18)
					End If
					If Mid(s, 1, 11) = "Telefono : " Then
						DBx.DatiAnag.Telefono = Mid(s, 12)
					End If
					If Mid(s, 1, 6) = "Fax : " Then
						DBx.DatiAnag.Fax = Mid(s, 7)
					End If
					If Mid(s, 1, 10) = "Settore : " Then
						' Only the first three characters go into Settore; the whole value,
						' upper-cased, goes into J1.
						DBx.Settore = Mid(s, 11, 3)
						DBx.Jolly.J1 = UCase(Mid(s, 11))
					End If
					If Mid(s, 1, 7) = "Data : " Then
						' Ten characters after the label are converted to a date and stored as
						' AAAAMMGG text.
						DBx.Jolly.J2 = ConvD_AAAAMMGG(Conv(Mid(s, 8, 10), VariantType.Date, ""))
					End If
					' The text after 'Version ' is kept with the 'PRO : ' marker removed.
					If Mid(s, 1, 8) = "Version " Then
						DBx.Jolly.J4 = Mid(s, 9)
						DBx.Jolly.J4 = DBx.Jolly.J4.Replace("PRO : ", "")
					End If
				Catch ex As Exception
				End Try

			Next

			' Nothing is saved unless a header line was found; the record gets payment code '50'
			' and a bank looked up from its IBAN before saving.
			If n > 0 Then
				DBx.Pagam = "50"

				DBx.BANCAAPP.Banca = GarroNor.ALRINO.RicercaBancaFromIBAN(DBx.BANCAAPP.IBAN)

				DBx.Salva()

				Dim Cod As String = DBx.Codice

				Dim Frm As New AnagraficaWindow2(Cod, False)
				Frm.Owner = Me
				If Frm.ShowDialog() = True Then FGo(False, True)
			End If
		End If
	End Sub
	Sub Importa(ByVal sender As Object, ByVal e As System.EventArgs)
		GarroNor.ALRINO.FormGestioneToolsImportaDati()
	End Sub

	Sub EsportaXML(ByVal sender As Object, ByVal e As System.EventArgs)
		' Exits silently unless the premium check passes.
		If Not GeaPRM.IsPremiumVersion(False, True, "ANAG11.ExportXML") Then
			Exit Sub
		End If
		' For a cloud connection only the explanation is shown and nothing is exported.
		If IsCloudConnection() Then
			Messaggio(Traduci("Questa funzione serve per inviare dati dalle sedi distaccate (periferia) verso il database centrale.") & vbNewLine &
					 Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud)."))
		Else
			Messaggio(Traduci("Stanno per essere esportate tutte le righe visualizzate.") & vbNewLine & vbNewLine &
							 Traduci("L'esportazione non è consentita per database remoti connessi attraverso AlriNo DbService (cloud).") & vbNewLine &
							 Traduci("Se le righe sono troppe potrebbero verificarsi errori e potrebbe essere necessario esportare in blocchi più piccoli"))
			' The default file is ANAG.XML in the export folder; cancelling the dialog exports
			' nothing.
			Dim NomeFileEXP As String = GlobForm.SaveDialog(GetPath_Export("") & "\" & "ANAG.XML", "Esporta XML", GlobalFileType.XML)
			If NomeFileEXP <> "" Then
				Dim DBx As New Anag
				' The clause is rebuilt from the panel now, so filters changed since the last Go
				' affect the export.
				Dim SELEZ As String = ComponiSELEZ(True)
				DBx.EsportaXML(NomeFileEXP, SELEZ)
			End If
		End If
	End Sub

	''' <summary>
	''' Re-saves every record that has ABI, CAB and account number but no IBAN, after a Yes/No
	''' confirmation that defaults to No.
	''' </summary>
	Sub ValorizzaIBAN()
		Dim s As String = ""
		s = s & Traduci("Sarà impostato il codice IBAN di tutti i clienti/fornitori a cui non è stato assegnato partendo dai codici ABI, CAB e Conto Corrente.") & vbNewLine
		s = s & Traduci("Lo scopo è riallineare le anagrafiche alle nuove disposizioni SEPA anche per anagrafiche in cui il codice IBAN non è stato inserito.") & vbNewLine
		s = s & Traduci("Saranno modificate solo le anagrafiche senza codici IBAN tuttavia è importante avere un backup di sicurezza. ") & vbNewLine
		s = s & Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & vbNewLine
		s = s & Traduci("Si vuole procedere ?")

		If GlobalF35.Wpf_MessageBox(s, Traduci("Inserimento codici IBAN"), System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
			Me.Cursor = Input.Cursors.Wait

			Dim Cod As String
			Dim Iban As String
			Dim n As Integer = 0

			Dim DBR As DBReader
			Dim SQL As String

			' Rows without ABI, CAB or account number are never read.
			SQL = "SELECT AN_COD, AN_IBAN FROM AN_ANAG "
			SQL = SQL & " WHERE AN_ABI <> " + CSQL("")
			SQL = SQL & " AND AN_CAB <> " + CSQL("")
			SQL = SQL & " AND AN_NUMCC <> " + CSQL("")
			SQL = SQL & " ORDER BY AN_COD"

			DBR = New DBReader()
			DBR.Open("", Nothing, SQL)

			While DBR.Read
				Cod = Conv(DBR.FieldValue("AN_COD").ToString(), VariantType.String)
				Iban = Conv(DBR.FieldValue("AN_IBAN").ToString(), VariantType.String)
				' Each row is loaded even when it already has an IBAN, so its name can be shown in
				' the progress label.
				Dim D As Anag = New Anag(Cod)

				' Only records with an empty IBAN are saved and counted; the loop itself never
				' assigns the IBAN.
				If Conv(Iban, VariantType.String) = "" Then
					n = n + 1
					D.Salva()
				End If

				Dim str As String = ""
				str = Traduci("Elaborazione in corso") & " : " & Conv(D.DatiAnag.RagSoc, VariantType.String) & " (" & Cod & ")"
				LabelEstr_SetText(UC_MenuBar.LabelEstr, str)
				' DoEvents lets the progress label repaint during the loop.
				DoEvents()
			End While

			DBR.Close()
			DBR = Nothing

			LabelEstr_SetText(UC_MenuBar.LabelEstr, "")

			Me.Cursor = Nothing

			Messaggio("Anagrafiche modificate : " & n)
		End If
	End Sub

	''' <summary>
	''' Prints labels for the selected rows, or for every grid row when none is selected.
	''' </summary>
	Sub NewStampaEtic(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim ListaSEL As System.Collections.IList = Nothing
		Dim DRV As DataRowView

		If UC_ListWiew.ListView1.SelectedItems.Count > 0 Then
			ListaSEL = UC_ListWiew.ListView1.SelectedItems
		Else
			ListaSEL = UC_ListWiew.ListView1.Items
		End If

		Me.Cursor = Input.Cursors.Wait

		Dim Lista As New Collection

		For Each DRV In ListaSEL
			DoEvents()

			Dim Cod As String = ""
			Try
				Cod = Conv(DRV.Item("AN_COD"), VariantType.String)
			Catch ex As Exception
				Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione")
				Exit For
			End Try

			' Each code is added followed by ';'.
			Lista.Add(Conv(Cod, VariantType.String) & ";")
		Next

		Dim DBx As New Anag

		DBx.StampaEtichette("", Lista)

		Me.Cursor = Nothing
	End Sub

	''' <summary>
	''' Writes a semicolon-separated contact file from every grid row, not just the selection, with
	''' one line per email address found.
	''' </summary>
	Sub EsportaCSVEmail(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			Dim S As String
			S = "Saranno esportate solo le anagrafiche che contengono un indirizzo email"
			Messaggio(S)

			Dim NomeFileEXP As String = GlobForm.SaveDialog(GetPath_Export("") & "\" & "EMAIL.CSV", "Esporta CSV", GlobalFileType.CSV)
			If NomeFileEXP <> "" Then
				Dim arr As ArrayList = New ArrayList
				' Twelve header columns: each line below has four leading fields plus the eight in
				' Sub1, in the same order as the header.
				arr.Add("Nome;Cognome;Indirizzo di posta elettronica;Cellulare;Via (uff.);Città (uff.);CAP (uff.);Provincia (uff.);Pagina Web professionale;Telefono (ufficio);Fax (ufficio);Società")

				Dim DRV As DataRowView

				Me.Cursor = Input.Cursors.Wait

				For Each DRV In UC_ListWiew.ListView1.Items
					DoEvents()

					' Errors for a single record are swallowed so the other rows are still
					' exported.
					Try
						Dim Cod As String = ""
						Try
							Cod = Conv(DRV.Item("AN_COD"), VariantType.String)
						Catch ex As Exception
							Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione")
							Exit For
						End Try

						' The full record is loaded because the export needs fields and marketing
						' contacts that the grid may not show.
						Dim WV As Anag = New Anag(Cod, True)

						Dim Sub1 As String = ""

						' Sub1 holds the office fields shared by the main contact line and every
						' marketing contact line of the same record.
						Sub1 = Sub1 & Conv(WV.DatiAnag.Indi, VariantType.String) & ";"
						Sub1 = Sub1 & Conv(WV.DatiAnag.Com, VariantType.String) & ";"
						Sub1 = Sub1 & Conv(WV.DatiAnag.CAP, VariantType.String) & ";"
						Sub1 = Sub1 & Conv(WV.DatiAnag.Prov, VariantType.String) & ";"
						Sub1 = Sub1 & Conv(WV.DatiAnag.Web, VariantType.String) & ";"
						Sub1 = Sub1 & Conv(WV.DatiAnag.Telefono, VariantType.String) & ";"
						Sub1 = Sub1 & Conv(WV.DatiAnag.Fax, VariantType.String) & ";"
						Sub1 = Sub1 & Conv(WV.DatiAnag.RagSoc, VariantType.String) & ";"


						' The record's own data yields a line only when its email is set, with the
						' name and referente in the first two columns.
						If Conv(WV.DatiAnag.EMail, VariantType.String) <> "" Then
							Dim S1 As String = ""

							S1 = S1 & Conv(WV.DatiAnag.RagSoc, VariantType.String) & ";"
							S1 = S1 & Conv(WV.Referente, VariantType.String) & ";"
							S1 = S1 & Conv(WV.DatiAnag.EMail, VariantType.String) & ";"
							S1 = S1 & Conv(WV.DatiAnag.Cell, VariantType.String) & ";"


							S1 = S1 & Sub1
							arr.Add(S1)
						End If

						' Each marketing contact with an email gives one more line; for the record
						' whose code equals GBL_MAGAZ the contact name goes in the company column
						' and the referente column is left empty.
						For Each MR As Anag_Marketing In WV.Marketings
							If Conv(MR.EMail, VariantType.String) <> "" Then
								Dim Soc As String = Conv(WV.DatiAnag.RagSoc, VariantType.String)
								Dim Referente As String = Conv(MR.Nome, VariantType.String)

								If Cod = Gea.GBL_MAGAZ Then
									Soc = Conv(MR.Nome, VariantType.String)
									Referente = ""
								End If

								Dim S1 As String = ""

								S1 = S1 & Conv(Soc, VariantType.String) & ";"
								S1 = S1 & Conv(Referente, VariantType.String) & ";"
								S1 = S1 & Conv(MR.EMail, VariantType.String) & ";"
								S1 = S1 & Conv(MR.TelCell, VariantType.String) & ";"

								S1 = S1 & Sub1
								arr.Add(S1)
							End If
						Next

					Catch ex As Exception
					End Try
				Next

				' The file is written only after all rows have been processed.
				IOWriteTextFile(NomeFileEXP, arr)
				Me.Cursor = Nothing

				Messaggio("Operazione eseguita correttamente")
			End If
		Catch ex As Exception
			GlobalF35.Wpf_MessageBox("Operazione fallita")
		End Try
	End Sub

	''' <summary>
	''' The four menu entries map to StampeMultiple modes: 1 SMS, 2 create documents, 3 email
	''' documents, 4 email the privacy document.
	''' </summary>
	Sub SMSCircolari(ByVal sender As Object, ByVal e As System.EventArgs)
		StampeMultiple(1)
	End Sub

	Sub StampaLettereNotifiche(ByVal sender As Object, ByVal e As System.EventArgs)
		StampeMultiple(2)
	End Sub

	Sub EmailLettereNotifiche(ByVal sender As Object, ByVal e As System.EventArgs)
		StampeMultiple(3)
	End Sub

	Sub EmailPrivacy(ByVal sender As Object, ByVal e As System.EventArgs)
		StampeMultiple(4)
	End Sub

	''' <summary>
	''' Runs one mode over the selected rows: it prompts for the template, subject, body or SMS text
	''' as needed, asks for confirmation, then processes each row. TipoStampa values other than 1 to
	''' 4 end with 'Operazione non consentita' once the earlier checks pass.
	''' </summary>
	Sub StampeMultiple(Optional TipoStampa As Integer = 0)
		Dim ListaSEL As System.Collections.IList = Nothing

		If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
			Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
			Exit Sub
		End If

		Dim DRV As DataRowView
		Dim Cod As String

		' Only the first selected row is checked here, so a missing code column is reported before
		' any prompt.
		Try
			ListaSEL = UC_ListWiew.ListView1.SelectedItems
			DRV = UC_ListWiew.ListView1.SelectedItems.Item(0)
			Cod = Conv(DRV.Item("AN_COD"), VariantType.String)
		Catch ex As Exception
			Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione")
			Exit Sub
		End Try


		Dim s As String = ""

		Dim SoloEmail As Boolean = False
		' Modes 3 and 4 send email, so they need a subject and a body.
		If TipoStampa = 3 Or TipoStampa = 4 Then
			SoloEmail = True
		End If

		Dim Oggetto As String = "Comunicazione"
		Dim CorpoMessaggio As String = ""
		CorpoMessaggio = CorpoMessaggio & Traduci("Cordiali Saluti") & vbNewLine
		CorpoMessaggio = CorpoMessaggio & GetCOMPANY_NAME() & vbNewLine

		' The default template is the sample letter in the application folder; mode 4 switches to
		' the privacy template and subject.
		Dim FileWORD As String = APPLICATION_PATH & "\EsempioLetteraCircolare.docx"
		If TipoStampa = 4 Then
			FileWORD = APPLICATION_PATH & "\Privacy.docx"
			Oggetto = Traduci("Documentazione Privacy")
		End If
		' Document modes require an existing file whose name ends in DOCX, case-insensitively.
		If TipoStampa = 2 Or TipoStampa = 3 Or TipoStampa = 4 Then
			FileWORD = GlobForm.OpenDialog(FileWORD, "Selezionare il file DOCX da inviare", GlobalFileType.WORD_DOCX)
			If FileWORD = "" Then Exit Sub
			If Not IOExist(FileWORD) Then
				Messaggio(FileWORD & vbNewLine & Traduci("File non trovato"))
				Exit Sub
			End If
			If UCase(Right(FileWORD, 4)) <> "DOCX" Then
				Messaggio("Il file deve essere in formato Microsoft Word (docx)")
				Exit Sub
			End If
		End If

		If SoloEmail Then
			' An empty subject or body cancels the whole operation.
			Oggetto = GlobalF35.Wpf_InputBox("Inserire l'oggetto del messaggio", , Oggetto)
			If Conv(Oggetto, VariantType.String) = "" Then Exit Sub

			CorpoMessaggio = Traduci("Inviamo in allegato quanto in oggetto") & vbNewLine & vbNewLine & CorpoMessaggio
			CorpoMessaggio = GlobalF35.Wpf_InputBox("Inserire il corpo della email", , CorpoMessaggio, True)
			If CorpoMessaggio = "" Then Exit Sub
		End If


		If TipoStampa = 1 Then
			If Conv(APPLICATION_SMS_PRODUCT, VariantType.String) = "" Then
				Messaggio("Provider SMS mancante")
				Exit Sub
			End If

			' The SMS text is asked for again, prefilled, until it has 160 characters or fewer; a
			' 170-character text shows the length message and reopens the box. An empty answer
			' cancels.
			Do
				CorpoMessaggio = GlobalF35.Wpf_InputBox("Inserire il testo SMS da inviare (max 160 caratteri)", , CorpoMessaggio, True)
				If CorpoMessaggio = "" Then Exit Sub
				If CorpoMessaggio.Length > 160 Then Messaggio("Testo troppo lungo : " & CorpoMessaggio.Length & " caratteri")
			Loop Until CorpoMessaggio.Length <= 160
		End If

		If TipoStampa = 2 Or TipoStampa = 3 Or TipoStampa = 4 Then
			If SoloEmail = True Then
				s = Traduci("Verranno inviati i documenti via email alle righe selezionate") & " (" & Oggetto & ")"
			Else
				s = Traduci("Verranno creati i PDF dei documenti selezionati nella cartella") & vbNewLine & GetPath_Archivio("NOTIFICHE")
			End If
		ElseIf TipoStampa = 1 Then
			s = Traduci("Verrà inviato un SMS alle righe selezionate")
		Else
			Messaggio("Operazione non consentita")
			Exit Sub
		End If


		Dim Trovato As System.Windows.Forms.DialogResult
		Dim bOk As Boolean = True
		Dim ss As String = ""

		Try
			Dim str As String
			str = s & vbNewLine
			str = str & Traduci("Si vuole procedere ?") & vbNewLine

			Trovato = GlobalF35.Wpf_MessageBox(str, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2)

			If Trovato = System.Windows.Forms.DialogResult.Yes Then
				Dim Plist As ClsB_Base.Printer = Nothing

				Me.Cursor = Input.Cursors.Wait

				' The loop walks the selection captured before the prompts.
				For Each DRV In ListaSEL
					DoEvents()

					' Errors on one row are swallowed so the remaining rows are still processed.
					Try
						Dim Xanag As Anag
						Dim Codice As String = ""

						Try
							Codice = Conv(DRV.Item("AN_COD"), VariantType.String)
						Catch ex As Exception
							Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione")
							Exit For
						End Try
						Xanag = Gea.GetAnag(Codice)

						ss = ""
						ss = ss & Xanag.DatiAnag.RagSoc & " ("
						ss = ss & Conv(Xanag.Codice, VariantType.String) & ")"


						Dim StrTemp As String
						StrTemp = Traduci("Elaborazione in corso") & " : " & ss
						LabelEstr_SetText(UC_MenuBar.LabelEstr, StrTemp)
						DoEvents()

						If TipoStampa = 2 Or TipoStampa = 3 Or TipoStampa = 4 Then
							' The copy is named from the archive folder, a prefix and the
							' upper-cased file name. It is upper-cased first because Replace is
							' case-sensitive, so 'Privacy.docx' for code C001 becomes
							' 'PRIVACY_C001.DOCX' after the prefix.
							Dim FileDocx As String = GetPath_Archivio("NOTIFICHE") & "\" & Gea.GED_AddPref2FileName() & IOFileProperty_Name(UCase(FileWORD))

							FileDocx = FileDocx.Replace(".DOCX", "_" & Conv(Codice, VariantType.String) & ".DOCX")


							IOFileCopy(FileWORD, FileDocx, True)

							Dim ElencoSostituzione As Collection = New Collection
							' Placeholders in the copy are replaced with the record's values; mode
							' 2 stops here and leaves the file in the archive.
							ElencoSostituzione = Xanag.Get_WordCollReplaceText(New OFFICE_WORD_ReplaceText)
							Word_DocX_ReplaceTextAndSave(FileDocx, ElencoSostituzione)

							' A record without email is reported and skipped; the others get the
							' filled copy as an attachment.
							If SoloEmail = True Then
								If Conv(Xanag.DatiAnag.EMail, VariantType.String) = "" Then
									Messaggio(Traduci("Indirizzo email mancante") & " : " & Xanag.Codice)
								Else
									Gea.InvioEMail_e_LogComunicazione(COMPANY_EMAIL, Xanag.DatiAnag.EMail, Oggetto, CorpoMessaggio, "", "", "", FileDocx, False, False, False)
								End If
							End If
						ElseIf TipoStampa = 1 Then
							' SMS mode needs a mobile number; records without one are reported and
							' skipped.
							If Conv(Xanag.Cellulare, VariantType.String) = "" Then
								Messaggio("Cellulare mancante : Cod." & Xanag.Codice)
							Else
								Gea.InvioSMS_e_LogComunicazione(Xanag.Cellulare, Conv(CorpoMessaggio, VariantType.String))
							End If
						End If
					Catch ex As Exception
					End Try
				Next

				LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
				Me.Cursor = Nothing

				Messaggio("Operazione eseguita correttamente")
			End If
		Catch ex As Exception
			Messaggio("Operazione fallita")
		End Try
	End Sub

	''' <summary>
	''' Creates one empty DDT per selected customer after confirmation.
	''' </summary>
	Sub NC_CreaNuoviDDT()
		Dim ListaSEL As System.Collections.IList = Nothing

		If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
			Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
			Exit Sub
		End If

		Dim DRV As DataRowView
		Dim Cod As String

		Try
			ListaSEL = UC_ListWiew.ListView1.SelectedItems
			DRV = UC_ListWiew.ListView1.SelectedItems.Item(0)
			Cod = Conv(DRV.Item("AN_COD"), VariantType.String)
		Catch ex As Exception
			Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione")
			Exit Sub
		End Try


		Dim bOk As Boolean = True
		Dim ss As String = ""

		Try
			Dim str As String
			str = "Si stanno creando DDT modello (senza righe) con data odierna per i clienti selezionati" & vbNewLine
			str = str & Traduci("Si vuole procedere ?") & vbNewLine

			Dim Trovato As System.Windows.Forms.DialogResult = GlobalF35.Wpf_MessageBox(str, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2)

			If Trovato = System.Windows.Forms.DialogResult.Yes Then
				Me.Cursor = Input.Cursors.Wait

				For Each DRV In ListaSEL
					DoEvents()

					Try
						Dim Xanag As Anag
						Dim Codice As String = ""

						Try
							Codice = Conv(DRV.Item("AN_COD"), VariantType.String)
						Catch ex As Exception
							Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione")
							Exit For
						End Try
						Xanag = Gea.GetAnag(Codice)

						ss = ""
						ss = ss & Xanag.DatiAnag.RagSoc & " ("
						ss = ss & Conv(Xanag.Codice, VariantType.String) & ")"


						Dim StrTemp As String
						StrTemp = Traduci("Elaborazione in corso") & " : " & ss
						LabelEstr_SetText(UC_MenuBar.LabelEstr, StrTemp)
						DoEvents()

						'CREA MODELLO DDT CON DATA DEL GIORNO SUCCESSIVO

						Dim DOCZ As New DDTClienti(0, False)
						' The same code is used as invoice and destination customer, each
						' assignment followed by its Cambio call with that code.
						DOCZ.CliForFat = Codice
						DOCZ.CambioCliForFat(Codice)
						DOCZ.CliForDest = Codice
						DOCZ.CambioCliForDest(Codice)
						' Every document date is set to tomorrow, and today's date text in the
						' transport place/date field is replaced by tomorrow's.
						DOCZ.Num_Es.Data = Now.Date.AddDays(1)
						DOCZ.DataCons = Now.Date.AddDays(1)
						DOCZ.InizioTrasp = Now.Date.AddDays(1)
						DOCZ.Trasp_LuogoData_Compilazione = DOCZ.Trasp_LuogoData_Compilazione.Replace(Conv(Now.Date, VariantType.String), Conv(Now.Date.AddDays(1), VariantType.String))
						DOCZ.DataComp = Now.Date.AddDays(1)
						DOCZ.DataLiqIVA = Now.Date.AddDays(1)
						DOCZ.DataReg = Now.Date.AddDays(1)
						DOCZ.DataScadenza = Now.Date.AddDays(1)

						' A positive return value from Salva is treated as a failed save and
						' reported with the customer code.
						If DOCZ.Salva(True, Nothing) > 0 Then
							Messaggio("Documento non salvato. Cliente " & Codice)
						End If

					Catch ex As Exception
					End Try
				Next

				LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
				Me.Cursor = Nothing

				Messaggio("Operazione eseguita correttamente")
			End If
		Catch ex As Exception
			Messaggio("Operazione fallita")
		End Try
	End Sub

	''' <summary>
	''' Writes an ICS calendar file with one 'Contattare' event per row whose contact date is still
	''' in the future, using selected rows or all rows.
	''' </summary>
	Private Sub InserisciCalendario()
		Dim ListaSEL As System.Collections.IList = Nothing

		If UC_ListWiew.ListView1.SelectedItems.Count > 0 Then
			ListaSEL = UC_ListWiew.ListView1.SelectedItems
		Else
			ListaSEL = UC_ListWiew.ListView1.Items
		End If

		Dim s As String
		s = Traduci("Sta per essere creata una lista di Eventi generandoli dalla data di contatto prevista sulla scheda anagrafica") & vbNewLine
		s = s & Traduci("Saranno ignorate date precedenti ad oggi") & vbNewLine
		s = s & vbNewLine

		If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
			s = s & Traduci("L'operazione potrebbe durare alcuni minuti") & vbNewLine
			s = s & Traduci("Per velocizzare le operazioni selezionare 'Ragione Sociale' e 'Contattare il' nella 'Lista Valori da Visualizzare'") & vbNewLine
			s = s & Traduci("altrimenti si consiglia di processare solo piccoli blocchi di righe") & vbNewLine
			s = s & vbNewLine
		End If

		s = s & Traduci("Si vuole procedere ?") & vbNewLine

		Dim WWX As System.Windows.Forms.DialogResult = GlobalF35.Wpf_MessageBox(s, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2)
		If WWX <> System.Windows.Forms.DialogResult.Yes Then
			Exit Sub
		End If

		Me.Cursor = Input.Cursors.Wait

		Dim arr As ArrayList = New ArrayList()
		Dim WC As ClsB_Base.Global.Calendar_WriteEvent = Nothing

		Dim DRV As DataRowView
		For Each DRV In ListaSEL
			DoEvents()

			Dim Cod As String = ""

			Try
				Cod = Conv(DRV.Item("AN_COD"), VariantType.String)

				Dim RagSoc As String = ""
				' This initial date marks 'not read': if the grid lacks either column, the
				' exception keeps it and the record is loaded instead.
				Dim Contatto As Date = #12/30/1899#
				Try
					RagSoc = Conv(DRV.Item("AN_RAGSOC"), VariantType.String)
					Contatto = Conv(DRV.Item("AN_CONTATTAREIL"), VariantType.Date)
				Catch ex As Exception
				End Try

				' A missing name or date sends the row to a full record load, which is slower; the
				' prompt suggests adding both columns to the grid.
				If RagSoc = "" Or Contatto = #12/30/1899# Then
					Dim R As Anag = Gea.GetAnag(Cod)
					RagSoc = Conv(R.DatiAnag.RagSoc, VariantType.String)
					Contatto = Conv(R.ContattareIl, VariantType.Date)
				End If

				' Only dates later than now become events; earlier ones are skipped.
				If Contatto > Now Then
					Dim Oggetto As String = Traduci("Contattare") & " " & Conv(RagSoc, VariantType.String)
					Dim LuogoEvento As String = ""
					Dim MessaggioEvento As String = ""

					WC.SetDefault(Contatto, 0, 0, Oggetto, LuogoEvento, MessaggioEvento)

					arr.Add(WC)
				End If

			Catch ex As Exception
			End Try
		Next

		If arr.Count > 0 Then
			' The list is copied into an array of exactly arr.Count items; three events, for
			' example, fill indexes 0 to 2.
			Dim ER(arr.Count - 1) As ClsB_Base.Global.Calendar_WriteEvent
			Dim n As Integer = -1
			For Each WC In arr
				n = n + 1
				ER(n) = WC
			Next
			Calendar_WriteFileICS(ER, GetCOMPANY_EMAIL())
		Else
			Messaggio("Nessun documento trovato")
		End If
		Me.Cursor = Nothing
	End Sub

	''' <summary>
	''' Collects the email addresses of the selected rows, or of all rows, into a text file and
	''' opens the mailing form on it.
	''' </summary>
	Private Sub InvioEmailConCOMU11EM()
		Dim ListaSEL As System.Collections.IList = Nothing

		If UC_ListWiew.ListView1.SelectedItems.Count > 0 Then
			ListaSEL = UC_ListWiew.ListView1.SelectedItems
		Else
			ListaSEL = UC_ListWiew.ListView1.Items
		End If

		Dim s As String
		s = Traduci("Sta per essere preparata una lista con gli indirizzi email delle anagrafiche selezionate") & vbNewLine
		s = s & Traduci("Al termine verrà riproposta la finestra per selezionare il contenuto della email per la spedizione") & vbNewLine
		s = s & Traduci("Per rendere più veloce questa operazione l'indirizzo email dovrebbe essere presente nella griglia") & vbNewLine
		s = s & Traduci("Si vuole procedere ?") & vbNewLine

		Dim WWX As System.Windows.Forms.DialogResult = GlobalF35.Wpf_MessageBox(s, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2)
		If WWX <> System.Windows.Forms.DialogResult.Yes Then
			Exit Sub
		End If

		Me.Cursor = Input.Cursors.Wait

		' The file name includes the user name, so each user writes a separate list in the export
		' folder.
		Dim NomeFile As String = GetPath_Export("") & "\LISTA_EM_" & GBLUSER_NAME & ".TXT"
		Dim Lista As ArrayList = New ArrayList
		Dim LOG1 As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
		ClearCollection(LOG1)

		Dim DRV As DataRowView
		For Each DRV In ListaSEL
			DoEvents()

			Dim Xemail As String = ""

			Try
				' The email is read from the grid when that column is present; otherwise the
				' record is read by code, and if the code column is missing too the method stops
				' with a message.
				Xemail = Conv(DRV.Item("AN_EMAIL"), VariantType.String)
			Catch ex As Exception
				Try
					Dim Cod As String = Conv(DRV.Item("AN_COD"), VariantType.String)
					Dim WV As AnagRead = New AnagRead(Cod, "*")
					Xemail = Conv(WV.DatiAnag.EMail, VariantType.String)
				Catch ex2 As Exception
					Messaggio(Traduci("Selezionare le colonne necessarie da 'Lista Valori da Visualizzare' per potere eseguire questa funzione tra cui") & vbNewLine &
							  Traduci("l'indirizzo email oppure il codice"))
					Me.Cursor = Nothing
					Exit Sub
				End Try
			End Try

			' Empty addresses are skipped; if none remain no file is written and no form opens.
			If Conv(Xemail, VariantType.String) <> "" Then
				Lista.Add(Xemail)
			End If
		Next

		Me.Cursor = Nothing

		If Lista.Count > 0 Then
			IOWriteTextFile(NomeFile, Lista)
			GarroNor.ALRINO.FormInvioEMail(NomeFile)
		Else
			Messaggio("Nessun indirizzo email presente nelle righe selezionate")
		End If
	End Sub

End Class
