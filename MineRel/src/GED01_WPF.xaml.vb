' Edits one electronic document record, identified by a document type and file name, in a WPF
' window that loads it into controls, saves it, deletes it or opens its file. The constructor
' keeps the key and the insert flag, and the Loaded handler wires the menu bar's save, exit and
' delete events. It also fills the controls, binding the key first and then the record. Saving
' reads the key from its controls and then calls AssociaControlli in BindToClass mode, which asks
' for confirmation, saves, and may copy the file named by NomeFile_Orig to the record's own file
' path.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.User
Imports ClsB_Base.Form
Imports ClsB_Base.IO
Imports ClsB_Base.LinkGrid

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Input
Imports System.Data.SqlClient

Imports LormeTo
Imports LormeTo.Gea
Imports GarroNor.ALRINO
Imports GarroNor
Imports ClsB_BaseUC

Public Class GedDocumentWindow
	Private KeyList As GED_Documenti_Chiave
	Private IsInsert As Boolean
	Public NomeFile_Orig As String = ""
	Private ClsObj As GED_Documenti
	Public Sub New(ByVal iKeyList As GED_Documenti_Chiave, _
				   ByVal iIsInsert As Boolean)

		InitializeComponent()
		Me.KeyList = iKeyList
		Me.IsInsert = iIsInsert

	End Sub

	Private Sub GED01_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

		Call SetWindow(Me, "Gestione Elettronica Documentale", True, True)
		Call VerificaCodiceIdentificazione(False)

		Call UC_MenuBar.SetControl(IsInsert, New GED_Documenti(Nothing, Nothing), False, Nothing, False, True, False, False)
		AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
		AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
		AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord

		Call UC_MenuBarPopup.SetControl(False, False, False)
		AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
		AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

		Call CreaBarraMenu()

		Call SetComboBox_GED_TIPODOC(Me.ComboTipoDoc)

		Call UC_NumDoc.SetControl("Documento", False, 1000)

		Call SetLinkTables(Me.LinkTableForn, GEA_SetLinkTable.Anag, "Cliente/Fornitore", "", True, True, False)

		Call AssociaControlliKey(GlobalIOMode.BindToControl)
		Call AssociaControlli(GlobalIOMode.BindToControl)
		' When editing an existing record the key panel is locked so the key cannot change, and
		' ModKey is the only code here that unlocks it.
		If IsInsert = False Then
			Me.PanelKey.IsEnabled = False
		End If

		' Without form permission, the OK button of the popup menu bar is hidden.
		If IsFormPermit(Me.Name) = False Then
			Me.UC_MenuBarPopup.BtnOK.Visibility = Visibility.Hidden
		End If

	End Sub

	Public Sub CreaBarraMenu()
		Dim ToolBarOK As Boolean = True

		Dim Menu As System.Windows.Controls.MenuItem

		Menu = Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
		Call Menu.Items.Add(Wpf_SetMenuItem("Mostra Documento", AddressOf BtnGoFile_Click, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
		Call UC_MenuBar.AddMenu(Menu)

	End Sub

	Public Sub ModKey()
		Me.PanelKey.IsEnabled = True
	End Sub

	Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
		' The key is always shown in its controls, but it is read back only when inserting, so in
		' edit mode KeyList keeps its original values.
		If Direction = GlobalIOMode.BindToControl Or IsInsert Then

			Call BindControl(Direction, KeyList.TipoDoc, Me.ComboTipoDoc, , , "")
			Call BindControl(Direction, KeyList.NomeFile, Me.SuperTxtNomeFile, , , "")

		End If
	End Sub

	Public Function AssociaControlli(ByVal Direction As GlobalIOMode) As Boolean

		' When editing, a save reuses the object loaded when the window opened, so fields bound
		' only for display keep their loaded values.
		If Direction = GlobalIOMode.BindToControl Or IsInsert Then

			ClsObj = New GED_Documenti(KeyList)

		End If

		If Direction = GlobalIOMode.BindToClass Then

			Dim Msg As String = Traduci("Si vuole salvare la registrazione ?")
			' An insert onto a key that already has a record replaces the normal question with an
			' overwrite warning.
			If IsInsert = True Then
				If ClsObj.Exist = True Then
					Msg = ""
					Msg += Traduci("Attenzione !!") + " " + Traduci("Esiste già una registrazione con lo stesso codice o chiave") + vbCrLf
					Msg += Traduci("Si vuole sovrascrivere ?")
				End If
			End If

			' Any answer other than Yes returns False before anything is saved, so the window
			' stays open.
			If Wpf_MessageBox(Msg, Me.Title, MessageBoxButtons.YesNo, MessageBoxImage.Question) <> Forms.DialogResult.Yes Then
				Return False
			End If

		End If

		Call BindControl(Direction, ClsObj.NumDoc.Serie, Me.UC_NumDoc.TxtSerie, , , "")
		Call BindControl(Direction, ClsObj.NumDoc.Numero, Me.UC_NumDoc.TxtNumero, , , "")
		Call BindControl(Direction, ClsObj.NumDoc.Data, Me.UC_NumDoc.DateDataDoc, , , "")

		Call BindControl(Direction, ClsObj.NumDoc.Ext, Me.UC_NumDoc.TxtExt, , , "")

		Call BindControl(Direction, ClsObj.Attivo, Me.CheckBoxAttivo)

		Call BindControl(Direction, ClsObj.CliFor, Me.LinkTableForn)

		Call BindControl(Direction, ClsObj.Note, Me.TextNote)


		' The last-change date and the operator are only shown, never written back.
		If Direction = GlobalIOMode.BindToControl Then

			Call BindControl(Direction, ClsObj.DataUltMod, Me.DateTimeDataUltMod)
			Call BindControl(Direction, ClsObj.Operatore, Me.TxtOperatore)

		End If

		If Direction = GlobalIOMode.BindToClass Then
			Dim IRC As Integer

			IRC = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione)
			' A positive code from Salva counts as failure, so the window stays open and no file
			' is copied.
			If IRC > 0 Then
				Return False
			End If

			' The copy happens only when the source file exists and the target does not, so a file
			' already at the target path is left alone.
			If IOExist(NomeFile_Orig) = True And IOExist(ClsObj.GetFileName()) = False Then
				Call IOFileCopy(NomeFile_Orig, ClsObj.GetFileName(), True)
			End If

		End If

		Call UC_MenuBar.SetClsLink(ClsObj)

		Return True

	End Function

	Public Sub EliminaRecord()
		Dim Canc As GED_Documenti
		Dim IRC As Integer
		Dim Msg As String
		Dim AnchePDF As Boolean = False

		' The key comes from the controls only in insert mode, because AssociaControlliKey reads
		' it back only then.
		Call AssociaControlliKey(GlobalIOMode.BindToClass)

		Msg = Traduci("Eliminare anche il documento PDF collegato ?")
		If Wpf_MessageBox(Msg, Me.Title, MessageBoxButtons.YesNo, MessageBoxImage.Question) = Forms.DialogResult.Yes Then
			AnchePDF = True
		End If

		Canc = New GED_Documenti(Me.KeyList, Nothing)
		IRC = Canc.Elimina(Me.KeyList, AnchePDF)
		If IRC > 0 Then
			Call Canc.WPF_VisuaErrore()
		Else
			' When closing is disabled, the window detaches from its owner and hides instead of
			' ending the dialog.
			If UC_MenuBar.DisableClose = True Then
				Me.Owner = Nothing
				Me.Hide()
			Else
				Me.DialogResult = True
			End If
		End If

	End Sub


	Private Sub btnCancel_Click()
		Me.DialogResult = False
	End Sub

	Private Sub btnOk_Click()

		Call AssociaControlliKey(GlobalIOMode.BindToClass)
		If AssociaControlli(GlobalIOMode.BindToClass) = False Then
			Exit Sub
		End If
		Me.DialogResult = True

	End Sub

	Private Sub BtnGoFile_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnGoFile.Click
		' If the original file still exists it is opened; otherwise the record's stored file is
		' shown.
		If IOExist(NomeFile_Orig) = True Then
			Call ExecuteWinCmd(NomeFile_Orig, "", False, True)
		Else
			Call ClsObj.ViewFile()
		End If
	End Sub
End Class
