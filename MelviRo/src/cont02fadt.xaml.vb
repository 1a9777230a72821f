' A modal dialog for editing one invoice line, either a customer line in RigaCli or a supplier
' line in RigaFor, chosen by TipoIns. Before showing it, the caller sets CliFor and the matching
' line object. On load, AssociaControlli copies the line into the controls and may prefill the
' counter-account from the account's master record. OK validates, writes the controls back into
' the same line object and closes with DialogResult True, while Cancel closes with False.
Imports LormeTo
Imports ClsB_Base
Imports ClsB_BaseUC

Partial Public Class InvoiceDetailWindow
	''' <summary>
	''' Zero selects RigaCli and hides the indeductible VAT fields; any other value selects RigaFor.
	''' </summary>
	Public TipoIns As Integer = 0 '0=attiva; 1=passiva
	''' <summary>
	''' Account code read only on Loaded, to look up the default counter-account.
	''' </summary>
	Public CliFor As String
	''' <summary>
	''' Only the line matching TipoIns is read or written, so that one must be non-null before the
	''' window loads.
	''' </summary>
	Public RigaCli As LormeTo.FattureCliente_Riga
	Public RigaFor As LormeTo.FattureFornitore_Riga

	Public Sub New(Optional ByVal iTipoIns As Integer = 0)
		InitializeComponent()

		' Imposto il TipoIns
		TipoIns = iTipoIns

		Dim sTit As String = "Dettagli Fatture "
		' For example, TipoIns 0 gives the title "Dettagli Fatture Attive" and 1 gives "Dettagli
		' Fatture Passive".
		If TipoIns = 0 Then sTit += "Attive" Else sTit += "Passive"
		ClsB_Base.GlobalF35.SetWindow(Me, sTit, True, True)
		GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

		UC_MenuBarPopup.SetControl(False, True, False)
		' The menu bar's save and exit buttons run the same handlers as OK and Cancel.
		AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
		AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

		GarroNor.ALRINO.SetLinkTables(LinkTableCodPC, GEA_SetLinkTable.Contropartita, "", "", True, True, False)
		AddHandler LinkTableCodPC.CodChanged, AddressOf CodPCChanged

		If TipoIns = 0 Then
			LabelPercIvaInded.Visibility = Visibility.Hidden
			TxtPercIvaInded.Visibility = Visibility.Hidden
		End If

		LormeTo.Gea.SetComboBox_Esenzione(ComboEsenz)
	End Sub

	Private Sub CONT02FADT_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
		' Associo i controlli al formato
		AssociaControlli(ClsB_Base.Global.GlobalIOMode.TO_CONTROL)

		' Preseleziono codici
		If LinkTableCodPC.TxtCod.Text = "" Then
			' Runs after binding, so a code already on the line is kept and only an empty one is
			' defaulted.
			Dim A As New Anag(CliFor, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
			If A.Exist Then
				' Customer lines take the account's sales counter-account and supplier lines its
				' purchase one.
				If TipoIns = 0 Then LinkTableCodPC.TxtCod.Text = A.CONTRVEN Else LinkTableCodPC.TxtCod.Text = A.CONTRACQ
			End If
		End If
	End Sub

	Public Sub CodPCChanged(ByVal Cod As String, ByVal DR As DataRow)

	End Sub

	''' <summary>
	''' TO_CONTROL fills the controls from the line, and FROM_CONTROL writes them back.
	''' </summary>
	Public Sub AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode)
		If TipoIns = 0 Then
			ClsB_Base.Global.BindControl(Direction, RigaCli.Prodotto.Contropartita, LinkTableCodPC, 9, "", "")
			ClsB_Base.Global.BindControl(Direction, RigaCli.Prodotto.Qta.Qta, TextQta, 0, "", "")
			ClsB_Base.Global.BindControl(Direction, RigaCli.Prodotto.Pre.Prezzo, TextImporto, 0, "", "")
			ClsB_Base.Global.BindControl(Direction, RigaCli.Prodotto.Iva.PercIVA, TxtPercIVA, 0, "", "")
			ClsB_Base.Global.BindControl(Direction, RigaCli.Prodotto.Iva.PercINDED, TxtPercIvaInded, 0, "", "")
			ClsB_Base.Global.BindControl(Direction, RigaCli.Prodotto.Iva.Esenz, ComboEsenz, 3, "", "")
			Try
				' The descriptions are copied only when reading from the controls, as the line's
				' values are stored.
				If Direction = ClsB_Base.Global.GlobalIOMode.FROM_CONTROL Then
					RigaCli.Prodotto.Contropartita_Desc = LinkTableCodPC.TxtDesc.Text
					RigaCli.Prodotto.Iva.Esenz_Desc = ComboEsenz.SelectedValue
				End If
			Catch exx As Exception

			End Try
		Else
			ClsB_Base.Global.BindControl(Direction, RigaFor.Prodotto.Contropartita, LinkTableCodPC, 9, "", "")
			ClsB_Base.Global.BindControl(Direction, RigaFor.Prodotto.Qta.Qta, TextQta, 0, "", "")
			ClsB_Base.Global.BindControl(Direction, RigaFor.Prodotto.Pre.Prezzo, TextImporto, 0, "", "")
			ClsB_Base.Global.BindControl(Direction, RigaFor.Prodotto.Iva.PercIVA, TxtPercIVA, 0, "", "")
			ClsB_Base.Global.BindControl(Direction, RigaFor.Prodotto.Iva.PercINDED, TxtPercIvaInded, 0, "", "")
			ClsB_Base.Global.BindControl(Direction, RigaFor.Prodotto.Iva.Esenz, ComboEsenz, 3, "", "")
			Try
				If Direction = ClsB_Base.Global.GlobalIOMode.FROM_CONTROL Then
					RigaFor.Prodotto.Contropartita_Desc = LinkTableCodPC.TxtDesc.Text
					RigaFor.Prodotto.Iva.Esenz_Desc = ComboEsenz.SelectedValue
				End If
			Catch exx As Exception

			End Try
		End If
	End Sub

	Private Sub btnCancel_Click()
		Me.DialogResult = False
	End Sub

	Private Sub btnOk_Click()
		Dim MsgErr As String = ""

		' Errors pile up one per line, and any error keeps the dialog open.
		If LinkTableCodPC.TxtCod.Text = "" Then MsgErr += "Contropartita obbligatoria" & vbCrLf

		If MsgErr <> "" Then
			ClsB_Base.Global.Messaggio(MsgErr, "", True, False, False)
		Else
			' The line is changed only after validation passes, so a rejected save leaves it
			' untouched.
			AssociaControlli(ClsB_Base.Global.GlobalIOMode.FROM_CONTROL)
			Me.DialogResult = True
		End If
	End Sub


End Class
