' Code-behind for a window that looks up a bank from an IBAN, opens a product list dialog, and
' saves its fields. The OK and cancel handlers either hide the window or close it through
' DialogResult, and OK closes only after a successful save.
#Region "Imports"

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports LormeTo
Imports DorroVo

#End Region

Partial Class AnagraficaWindow2
	Inherits System.Windows.Window

#Region "Properties"

#End Region

#Region "Events"

	Private Sub BtnRicBanca_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnRicBanca.Click

		' The wait cursor is set and DoEvents is called so the cursor change can show before the
		' lookup blocks.
		Cursor = Cursors.Wait
		Form.DoEvents()
		Dim ba As String = GarroNor.ALRINO.RicercaBancaFromIBAN(TextIBAN.Text, "")
		' An empty result leaves the current bank text unchanged.
		If ba <> "" Then TextBancaApp.Text = ba
		Cursor = Nothing

	End Sub

	Sub EleMAGA11AS(ByVal sender As System.Object, ByVal e As System.EventArgs)

		Dim objZoom As New AssemblyProductListWindow(KeyCod)
		objZoom.Owner = Me
		If objZoom.ShowDialog Then objZoom.FGo(False, True)

	End Sub

	Private Sub btnCancel_Click()

		' With DisableClose set, the window is detached from its owner and hidden instead of
		' closing.
		If UC_MenuBar.DisableClose Then
			Owner = Nothing : Hide()
		Else
			DialogResult = False
		End If

	End Sub

	Private Sub btnOk_Click()

		If Not FSave() Then Exit Sub
		If UC_MenuBar.DisableClose Then
			Owner = Nothing : Hide()
		Else
			' The edited code is stored in a global before the dialog closes.
			[Global].GBL_W_CODICE_MODIFICATO = Me.TxtCod.Text
			DialogResult = True
		End If

	End Sub

	Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean

		Dim SaveIsEnabled As Boolean = IsEnabled
		' The window is disabled while saving, and then its earlier enabled state is restored
		' rather than forced to true.
		IsEnabled = False
		AssociaControlliKey(GlobalIOMode.Save)
		FSave = AssociaControlli(GlobalIOMode.Save, ChiediConferma)
		IsEnabled = SaveIsEnabled

	End Function

	Public Sub AssociaControlliKey(ByVal Direction As [Global].GlobalIOMode)

		' The key is bound on every load, but on save only when IsInsert is true.
		Dim Upd As Boolean = (Direction = GlobalIOMode.Load) Or Me.IsInsert
		If Upd Then
			BindControl(Direction, Me.KeyCod, TxtCod, 5, "", "")
		End If

	End Sub

#End Region

End Class
