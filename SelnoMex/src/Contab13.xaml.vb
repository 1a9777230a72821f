' Prints journal entries for one value chosen in a combo box over a registration date range, with
' optional movement details. The constructor hides the selection panel, and it stays hidden until
' loading has set up the menu bar, the combo, the default current-year range and the tooltips. The
' menu bar's go action then checks the choice and prints.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports GarroNor
Imports LormeTo

Partial Public Class PrintByDalrivikWindow
    Inherits System.Windows.Window

    Private InviaNetSend As Boolean = False

    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        ' Stays hidden until the Loaded handler has finished setting up its controls.
        PanelSel.Visibility = System.Windows.Visibility.Hidden
    End Sub

    Private Sub CONT13DALRIVIK_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
		GlobalF35.SetWindow(Me, "Stampa Movimenti Prima Nota per DALRIVIK", True, True)
		GeaForm.VerificaCodiceIdentificazione()
		VENDOR_SITE_HELP_PAGETOVIEW = "CONT13"
		UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard_Print)
		Gea.SetComboBox_DALRIVIK(ComboDALRIVIK)
		DateTimeDaDataReg.DateValue = Conv("01/01/" & Now.Year.ToString, VariantType.Date)
		DateTimeADataReg.DateValue = Conv("31/12/" & Now.Year.ToString, VariantType.Date)
		ChkDettagli.IsChecked = True
		AddHandler UC_MenuBar.FGo, AddressOf FGo
		If GetGBL_MSG_TOOLTIP_SHOW() Then
			PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione",GlobalLanguage.CurrentLanguage,True)
			PanelPeriodo.ToolTip = Traduci("Periodo di competenza della stampa",GlobalLanguage.CurrentLanguage,True)
			ChkDettagli.ToolTip = Traduci("Stampa anche i dettagli dei movimenti",GlobalLanguage.CurrentLanguage,True)
		End If
		PanelSel.Visibility = System.Windows.Visibility.Visible
	End Sub
	Public Sub FGo()
		Dim DALRIVIK As String = ClsB_Base.Form.GetComboBox_Value(ComboDALRIVIK)
		' An empty selection stops here with a message, and nothing is printed.
		If DALRIVIK = "" Then
			Messaggio("Centro di Costo obbligatorio")
		Else
			' The wait cursor covers the print call and is cleared afterwards.
			Me.Cursor = Cursors.Wait
			Dim Obj As New Contab_StampeElenchi
			Obj.StampaPrimaNotaPerDALRIVIK(DALRIVIK, DateTimeDaDataReg.DateValue, DateTimeADataReg.DateValue, ChkDettagli.IsChecked.Value)
			Me.Cursor = Nothing
		End If
	End Sub

End Class
