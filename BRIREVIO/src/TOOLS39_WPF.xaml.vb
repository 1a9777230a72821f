' Lets the user choose an export layout, a date range and an invoice number range, then writes
' invoices to a file, and for some layouts payments too. On load it fills the layout list and
' restores the last choices from the current user's registry key; the layout selection handler
' then sets the default file name and shows or hides the payment file and company code panels.
' RunExport is attached to the menu bar's FGo event. After confirmation it picks one of four
' export routines by the selected layout text, and only when that routine returns True does it
' save the settings back to the registry for the next load.
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Input

'NAMESPACE DEFINITION
Partial Public Class InvoiceExportWindow

    Private InviaNetSend As Boolean = False

    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
    End Sub

    '*******************************************************************
    Private Sub TOOLS39_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ClsB_Base.GlobalF35.SetWindow(CType(Me, Window), "Esportazione Fatture e Pagamenti", True, True)
        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        '****************
        UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        ' Hidden to start with; the layout selection handler decides its final visibility.
        PanelID_Ditta.Visibility = Windows.Visibility.Hidden

        '****************
        ComboBoxTipoEstr.Items.Clear()
        ' These item texts must match the literals compared in ComboBoxTipoEstr_SelectionChanged
        ' and RunExport, and the text saved under TOOLS39_TipoEstr; a text changed here alone
        ' makes that layout fall through to the Standard branch.
        ComboBoxTipoEstr.Items.Add("Standard")
        ComboBoxTipoEstr.Items.Add("FILCONAD")
        ComboBoxTipoEstr.Items.Add("Team System")
        ComboBoxTipoEstr.Items.Add("Team System MULTI")
        ComboBoxTipoEstr.Items.Add("Realco")
        Try
            Dim OldParameters As String = ClsB_Base.Global.Registry_Read(Registry.CurrentUser, "software\" + ClsB_Base.Global.APPLICATION_NAME, "TOOLS39_TipoEstr", Nothing)
            If ClsB_Base.Global.Conv(OldParameters, VariantType.String, "") <> "" Then
                ' If the saved text is not one of the list items, the combo keeps no selection,
                ' which both the handler and RunExport treat like Standard.
                ComboBoxTipoEstr.SelectedItem = ClsB_Base.Global.Conv(OldParameters, VariantType.String, "")
            Else
                ComboBoxTipoEstr.SelectedItem = "Standard"
            End If
            ' The handler ignores sender and e, so passing Nothing is enough. The empty Catch
            ' blocks below leave the defaults in place when a registry read or conversion fails.
            ComboBoxTipoEstr_SelectionChanged(Me, Nothing)
        Catch ex As Exception
        End Try

        '******************
        Dim MeseAnnoODSP As String = "01/01/" + Now.Year.ToString
        Dim DaData As Date = ClsB_Base.Global.Conv(MeseAnnoODSP, VariantType.Date, "")
        Try
            Dim OldParameters As String = ClsB_Base.Global.Registry_Read(Registry.CurrentUser, "software\" + ClsB_Base.Global.APPLICATION_NAME, "TOOLS39_DataUltimaExp", Nothing)
            If ClsB_Base.Global.Conv(OldParameters, VariantType.String, "") <> "" Then
                DaData = ClsB_Base.Global.Conv(OldParameters, VariantType.Date, "")
                ' Starts the day after the last successful export's end date, so that day is not
                ' exported twice; a saved end date of the 15th gives a start of the 16th.
                DaData = DaData.AddDays(1)
            End If
        Catch ex As Exception
        End Try
        DateTimeDaDataComp.DateValue = DaData
        ' The end date always defaults to today; only the start date is restored.
        DateTimeADataComp.DateValue = Now.Date

        '*****************
        TxtDaNum.Text = "0"
        ' The default range 0 to 99999999 lets every invoice number through; RunExport converts
        ' both boxes to Long.
        TxtANum.Text = "99999999"

        '*****************
        SuperTextFileName.TextBase = ClsB_Base.Global.GetPath_Export("") + "\EXP_FATT.CSV"
        Try
            Dim OldParameters As String = ClsB_Base.Global.Registry_Read(Registry.CurrentUser, "software\" + ClsB_Base.Global.APPLICATION_NAME, "TOOLS39_File", Nothing)
            If ClsB_Base.Global.Conv(OldParameters, VariantType.String, "") <> "" Then
                SuperTextFileName.TextBase = OldParameters
            End If
        Catch ex As Exception
        End Try

        '*****************
        SuperTextFileNamePagam.TextBase = ClsB_Base.Global.GetPath_Export("") + "\EXP_PAG.CSV"
        Try
            Dim OldParameters As String = ClsB_Base.Global.Registry_Read(Registry.CurrentUser, "software\" + ClsB_Base.Global.APPLICATION_NAME, "TOOLS39_FilePagam", Nothing)
            If ClsB_Base.Global.Conv(OldParameters, VariantType.String, "") <> "" Then
                SuperTextFileNamePagam.TextBase = OldParameters
            End If
        Catch ex As Exception
        End Try

        Try
            Txt_ID_Ditta.Text = ClsB_Base.Global.Registry_Read(Registry.CurrentUser, "software\" + ClsB_Base.Global.APPLICATION_NAME, "TOOLS39_IDDITTA", Nothing)
            Dim OldParameters As String = ClsB_Base.Global.Registry_Read(Registry.CurrentUser, "software\" + ClsB_Base.Global.APPLICATION_NAME, "TOOLS39_TeamSystem_AnchePagam", Nothing)
            ' Compared with the exact text "True", so this depends on RunExport's conversion of
            ' the check state giving that text.
            If OldParameters = "True" Then
                ChkTeamSystem_AnchePagam.IsChecked = True
            End If
        Catch ex As Exception
        End Try

        ' Runs after all saved values are loaded so the layout's panels are applied last. The
        ' invoice file box keeps the name loaded above.
        Dim SavedFileName As String = SuperTextFileName.TextBase
        ComboBoxTipoEstr_SelectionChanged(Me, Nothing)
        SuperTextFileName.TextBase = SavedFileName
        '****************************
        AddHandler UC_MenuBar.FGo, AddressOf RunExport
    End Sub

    '*****************************************************
    Private Sub ComboBoxTipoEstr_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged
        Dim TipoEstr As String = ClsB_Base.Global.Conv(ComboBoxTipoEstr.SelectedItem, VariantType.String, "")

        ' Each call first resets to the Standard state: payment file panel and payment check box
        ' shown, company code panel hidden, CSV file name. The blocks below then override this, so
        ' switching layouts leaves nothing from the previous one.
        ChkTeamSystem_AnchePagam.Visibility = Windows.Visibility.Visible

        SuperTextFileName.TextBase = ClsB_Base.Global.GetPath_Export("") + "\EXP_FATT.CSV"

        PanelFilePagam.Visibility = Windows.Visibility.Visible

        PanelID_Ditta.Visibility = Windows.Visibility.Hidden

        ' Team System writes a TXT file and hides the payment file box, but keeps the payment
        ' check box, which is passed to its export routine.
        If TipoEstr = "Team System" Then
            SuperTextFileName.TextBase = ClsB_Base.Global.GetPath_Export("") + "\EXP_FATT.TXT"
            PanelFilePagam.Visibility = Windows.Visibility.Hidden
        End If
        If TipoEstr = "Team System MULTI" Then
            SuperTextFileName.TextBase = ClsB_Base.Global.GetPath_Export("") + "\EXP_FATT.TXT"
            PanelFilePagam.Visibility = Windows.Visibility.Hidden
            PanelID_Ditta.Visibility = Windows.Visibility.Visible
            ' Describes the seven-character record header expected in the company code box for
            ' this layout, with its own example.
            Lbl_ID_Ditta.Text = "Intestazione record : Codice Ditta (5chr) + Versione (1chr) + TipoRecord (1chr). Esempio (0000130)"
        End If

        ' FILCONAD and Realco share one panel setup and one export routine; the routine receives
        ' the layout name to tell them apart.
        If TipoEstr = "FILCONAD" Or TipoEstr = "Realco" Then
            SuperTextFileName.TextBase = ClsB_Base.Global.GetPath_Export("") + "\EXP_FATT.TXT"
            ChkTeamSystem_AnchePagam.Visibility = Windows.Visibility.Hidden
            PanelFilePagam.Visibility = Windows.Visibility.Hidden

            PanelID_Ditta.Visibility = Windows.Visibility.Visible
            Lbl_ID_Ditta.Text = "Codice Identificativo Mittente"
        End If

    End Sub

    '*******************************************************************
    Sub RunExport()
        Try

            Dim tmpMSG As String = ""
            tmpMSG = tmpMSG + ClsB_Base.Global.Traduci("L'esportazione creerà un flusso contenente i dati di tutte le fatture del periodo selezionato", ClsB_Base.Global.GlobalLanguage.Italiano, True, True, False) + vbCrLf
            tmpMSG = tmpMSG + ClsB_Base.Global.Traduci("Si vuole procedere ?", ClsB_Base.Global.GlobalLanguage.Italiano, True, True, False) + vbCrLf
            ' The default button is the second one (No), so pressing Enter cancels the export.
            If ClsB_Base.GlobalF35.Wpf_MessageBox(tmpMSG, "Esportazione", Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.Yes Then

                Me.Cursor = Cursors.Wait
                Dim flgOK As Boolean = False

                ' SelectedItem is an Object compared with text; with no selection none of these
                ' tests match and the Standard routine runs.
                If ComboBoxTipoEstr.SelectedItem = "Team System" Then
                    ' Team System gets an empty company code, while the MULTI variant below gets
                    ' the code typed by the user.
                    flgOK = EsportaFatture_TeamSystem(SuperTextFileName.TextBase, "", DateTimeDaDataComp.DateValue, DateTimeADataComp.DateValue, ChkTeamSystem_AnchePagam.IsChecked, ClsB_Base.Global.Conv(TxtDaNum.Text, VariantType.Long, ""), ClsB_Base.Global.Conv(TxtANum.Text, VariantType.Long, ""), UC_MenuBar.LabelEstr)

                ElseIf ComboBoxTipoEstr.SelectedItem = "Team System MULTI" Then
                    flgOK = EsportaFatture_TeamSystemMULTI(SuperTextFileName.TextBase, Txt_ID_Ditta.Text, DateTimeDaDataComp.DateValue, DateTimeADataComp.DateValue, ChkTeamSystem_AnchePagam.IsChecked, ClsB_Base.Global.Conv(TxtDaNum.Text, VariantType.Long, ""), ClsB_Base.Global.Conv(TxtANum.Text, VariantType.Long, ""), UC_MenuBar.LabelEstr)

                ElseIf ComboBoxTipoEstr.SelectedItem = "FILCONAD" Or ComboBoxTipoEstr.SelectedItem = "Realco" Then
                    flgOK = EsportaFatture_FILCONAD(SuperTextFileName.TextBase, Txt_ID_Ditta.Text, DateTimeDaDataComp.DateValue, DateTimeADataComp.DateValue, ComboBoxTipoEstr.SelectedItem, ClsB_Base.Global.Conv(TxtDaNum.Text, VariantType.Long, ""), ClsB_Base.Global.Conv(TxtANum.Text, VariantType.Long, ""), UC_MenuBar.LabelEstr)

                Else
                    ' Only this branch gets the payment file path, together with the payment check
                    ' box.
                    flgOK = EsportaFatture_Altri(SuperTextFileName.TextBase, DateTimeDaDataComp.DateValue, DateTimeADataComp.DateValue, ChkTeamSystem_AnchePagam.IsChecked, SuperTextFileNamePagam.TextBase, ClsB_Base.Global.Conv(TxtDaNum.Text, VariantType.Long, ""), ClsB_Base.Global.Conv(TxtANum.Text, VariantType.Long, ""), UC_MenuBar.LabelEstr)
                End If

                ' Restored whatever the routine returned; the Catch restores it when the routine
                ' throws.
                Me.Cursor = Nothing

                ' Settings are saved only after a successful export, so a failed or refused run
                ' does not move the next start date forward.
                If flgOK Then
                    ClsB_Base.Global.Registry_Write(Registry.CurrentUser, "software\" + ClsB_Base.Global.APPLICATION_NAME, "TOOLS39_TipoEstr", ComboBoxTipoEstr.SelectedItem)
                    ' The end date saved here is read back on the next load as the last export
                    ' date, and one day is added to it to give the new start.
                    ClsB_Base.Global.Registry_Write(Registry.CurrentUser, "software\" + ClsB_Base.Global.APPLICATION_NAME, "TOOLS39_DataUltimaExp", ClsB_Base.Global.Conv(DateTimeADataComp.DateValue, VariantType.String, ""))
                    ClsB_Base.Global.Registry_Write(Registry.CurrentUser, "software\" + ClsB_Base.Global.APPLICATION_NAME, "TOOLS39_TeamSystem_AnchePagam", ClsB_Base.Global.Conv(ChkTeamSystem_AnchePagam.IsChecked, VariantType.String, ""))
                    ClsB_Base.Global.Registry_Write(Registry.CurrentUser, "software\" + ClsB_Base.Global.APPLICATION_NAME, "TOOLS39_File", SuperTextFileName.TextBase)
                    ClsB_Base.Global.Registry_Write(Registry.CurrentUser, "software\" + ClsB_Base.Global.APPLICATION_NAME, "TOOLS39_FilePagam", SuperTextFileNamePagam.TextBase)
                    ClsB_Base.Global.Registry_Write(Registry.CurrentUser, "software\" + ClsB_Base.Global.APPLICATION_NAME, "TOOLS39_IDDITTA", Txt_ID_Ditta.Text)

                End If

            End If

        Catch ex As Exception
            Me.Cursor = Nothing
            ' Any exception from the routines is shown as an error box, and no settings are saved.
            ClsB_Base.GlobalF35.Wpf_MessageBox(ex.Message, "Esportazione", Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.Error, Windows.Forms.MessageBoxDefaultButton.Button1, False, False)
        End Try

    End Sub

End Class
