' Shows on-screen totals of journal entries for a date range: loading locks the window's extract
' by window name and defaults the range to the current year, the menu bar's go action fills the
' list, and closing resets the counter and releases the lock.
Option Strict Off
Option Explicit On

Imports ClsB_Base
Imports GarroNor
Imports LormeTo

Public Class TotalsByDalrivikWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Counts go actions since the window opened and is reset to zero on close.
    ''' </summary>
    Public ProcessNumber As Integer = 0

    Private Sub CONT12DALRIVIK_WPF_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        ProcessNumber = 0
        ' Releases the lock taken at load under the same window name.
        Gea.TemporaryExtractForm_UnLock(Me.Name)
    End Sub

    Private Sub CONT12DALRIVIK_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
		GlobalF35.SetWindow(Me, "Totali Movimenti Prima Nota per DALRIVIK", True, True)
		GeaForm.VerificaCodiceIdentificazione()
		VENDOR_SITE_HELP_PAGETOVIEW = "CONT12"
		UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard)
		AddHandler UC_MenuBar.FGo, AddressOf FGo
		Gea.TemporaryExtractForm_Lock(Me.Name)
		Dim Year As String = Now.Year.ToString
		' The text is day/month/year, so the range runs from the first to the last day of the
		' current calendar year.
		DateTimeDaDataEstr.DateValue = Conv("01/01/" & Year, VariantType.Date)
		DateTimeADataEstr.DateValue = Conv("31/12/" & Year, VariantType.Date)
		If GetGBL_MSG_TOOLTIP_SHOW() Then PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione",GlobalLanguage.CurrentLanguage,True)
		UC_ListWiew.Visibility = System.Windows.Visibility.Hidden
	End Sub
	Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
		UC_ListWiew.Visibility = System.Windows.Visibility.Visible
		ProcessNumber += 1

		Dim Obj As New Contab_StampeElenchi
		Obj.ElencoPrimaNotaPerDALRIVIK_Wpf(UC_ListWiew, DateTimeDaDataEstr.DateValue, DateTimeADataEstr.DateValue, Me)
	End Sub
End Class
