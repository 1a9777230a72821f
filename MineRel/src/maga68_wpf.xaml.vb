' Prints a sales/purchases register or a tobacco-sector register for a chosen period,
' customer/supplier range, article range and family. On load the window defaults the period to the
' whole previous month, binds the range lookups and menu, and enables the sales or purchases box
' only where those prices may be shown. The menu bar's go action and a Funzioni menu entry both
' call StampaRegistri, passing a register type code that picks which object builds the print.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class RegistriWindow
    Private InviaNetSend As Boolean = False

    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        ' The selection panel stays hidden while the Loaded handler fills its controls, and is
        ' shown again at that handler's end.
        PanelSel.Visibility = Visibility.Hidden
    End Sub

    Private Sub MAGA68_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Stampa Registro Vendite/Acquisti", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard_Print, Nothing, "")

        ALRINO.SetLinkTables(LinkTableDaCliFor, GEA_SetLinkTable.Anag, "Da Cliente/Fornitore", "", True, True, False)
        ALRINO.SetLinkTables(LinkTableACliFor, GEA_SetLinkTable.Anag, "A Cliente/Fornitore", "", True, True, False)
        ALRINO.SetLinkTables(LinkTableDaCodArt, GEA_SetLinkTable.Magaz, "Da Articolo", "", True, True, False)
        ALRINO.SetLinkTables(LinkTableACodArt, GEA_SetLinkTable.Magaz, "Ad Articolo", "", True, True, False)

        Dim Dadalla As Date = Now
        Dim Aallamm As Date = Now

        Dim Anno As Integer = Year(Now)
        ' Month(Now) - 1 can be 0 in January, so the year steps back and the month becomes 12; for
        ' example, any day in January gives a period of 1 December to 31 December of the year
        ' before.
        Dim Mese As Integer = Month(Now) - 1
        If Mese = 0 Then
            Anno = Anno - 1
            Mese = 12
        End If
        ' The last day comes from UltimoDelMese, so month lengths and leap years are not worked out
        ' here.
        Dadalla = New Date(Anno, Mese, 1)
        Aallamm = UltimoDelMese(Mese, Anno)

        DateTimeDaDataMov.DateValue = Conv(Dadalla, VariantType.Date, "")
        DateTimeADataMov.DateValue = Conv(Aallamm, VariantType.Date, "")

        Gea.SetComboBox_Famiglia(ComboFamiglia)

        ' Each box starts ticked when that kind of price may be shown, otherwise it is unticked
        ' and locked, so that half of the register cannot be asked for.
        If Gea.VisualizzaPrezziVendita() Then
            ChkVendite.IsChecked = True
        Else
            ChkVendite.IsChecked = False
            ChkVendite.IsEnabled = False
        End If
        If Gea.VisualizzaPrezziAcquisto() Then
            ChkAcquisti.IsChecked = True
        Else
            ChkAcquisti.IsChecked = False
            ChkAcquisti.IsEnabled = False
        End If

        ' The go handler is attached only after the defaults are set, so pressing go always prints
        ' the standard register (type 0).
        AddHandler UC_MenuBar.FGo, AddressOf FGo

        ' Tooltips are set only when the global setting allows them, with their text translated
        ' into the current language.
        If [Global].GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione", [Global].GlobalLanguage.Corrente, True, True, False)
            PanelPeriodo.ToolTip = Traduci("Periodo di competenza della stampa", [Global].GlobalLanguage.Corrente, True, True, False)
            Dim strTooltip As String = Traduci("Stampa i movimenti di Vendita/Acquisto", [Global].GlobalLanguage.Corrente, True, True, False)
            ChkVendite.ToolTip = strTooltip
            ChkAcquisti.ToolTip = strTooltip
        End If

        CreaBarraMenu()
        PanelSel.Visibility = Visibility.Visible
    End Sub
    ''' <summary>
    ''' Adds a Funzioni menu with one entry, which prints the tobacco-sector load/unload register
    ''' (type 2).
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim TuttiItems As Boolean = True
        Dim Men As MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None)
        Men.Items.Add(GlobalF35.Wpf_SetMenuItem("Carico/Scarico settore Tabacchi", Sub() RegistroCaricoScarico_SettoreTabacchi(), "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))
        UC_MenuBar.AddMenu(Men)
    End Sub
    Sub FGo()
        StampaRegistri(0)
    End Sub

    ''' <summary>
    ''' Prints the tobacco-sector sales register (type 1).
    ''' </summary>
    Sub Vendite_SettoreTabacchi()
        StampaRegistri(1)
    End Sub
    Sub RegistroCaricoScarico_SettoreTabacchi()
        StampaRegistri(2)
    End Sub

    ''' <summary>
    ''' Shows the wait cursor, works out the ranges and family, then hands them to the object that
    ''' matches TipoRegistro.
    ''' </summary>
    Public Sub StampaRegistri(
                TipoRegistro As Integer) '0 = registro Vendite/Acquisti; 1 = Registro Vendite Settore Tabacchi; 2 = Registro Carico/Scarico Settore Tabacchi
        Dim DaCliFor As String
        Dim ACliFor As String

        Me.Cursor = Input.Cursors.Wait

        DaCliFor = ""
        ' Only the upper-bound box decides: if it is blank the range is "" to "zzzzz" whatever the
        ' lower box holds; if it is filled both boxes are used as typed, so a blank lower box then
        ' starts from "".
        ACliFor = "zzzzz"
        Dim VALORE As String = Conv(LinkTableACliFor.TxtCod.Text, VariantType.String, "")
        If VALORE <> "" Then
            DaCliFor = Conv(LinkTableDaCliFor.TxtCod.Text, VariantType.String, "")
            ACliFor = Conv(LinkTableACliFor.TxtCod.Text, VariantType.String, "")
        End If

        Dim DaCodArt As String
        Dim ACodArt As String

        DaCodArt = ""
        ' Same rule for articles, with a longer upper default so longer article codes still fall
        ' inside the full range.
        ACodArt = "zzzzzzzzzzzzzzzzzz"
        VALORE = Conv(LinkTableACodArt.TxtCod.Text, VariantType.String, "")
        If VALORE <> "" Then
            DaCodArt = Conv(LinkTableDaCodArt.TxtCod.Text, VariantType.String, "")
            ACodArt = Conv(LinkTableACodArt.TxtCod.Text, VariantType.String, "")
        End If

        Dim ValoreCercato As String = Form.GetComboBox_Value(ComboFamiglia, True)


        Select Case TipoRegistro
            Case 0
                Dim objCice As New Documenti
                objCice.StampaRegistroBio(True, Conv(DateTimeDaDataMov.DateValue, VariantType.Date, ""), Conv(DateTimeADataMov.DateValue, VariantType.Date, ""), Conv(DaCliFor, VariantType.String, ""), Conv(ACliFor, VariantType.String, ""), ValoreCercato, Conv(ChkVendite.IsChecked, VariantType.Boolean, ""), Conv(ChkAcquisti.IsChecked, VariantType.Boolean, ""), False, Conv(DaCodArt, VariantType.String, ""), Conv(ACodArt, VariantType.String, ""))

            Case 1
                ' The CSV name is asked for first, starting from the export folder; the print is
                ' then built together with that file name.
                Dim fn As String = GlobForm.SaveDialog([Global].GetPath_Export("") & "\RegistroVendite.CSV", "Inserire il nome se si vuole generare un file CSV abbinato alla stampa", [Global].GlobalFileType.CSV)
                Dim objCice As New DDTClienti(0, False, Nothing, Nothing, Nothing, Nothing)
                objCice.RegistroVendite_SettoreTabacchi(fn, DaCodArt, ACodArt, Conv(DateTimeDaDataMov.DateValue, VariantType.Date, ""), Conv(DateTimeADataMov.DateValue, VariantType.Date, ""), ValoreCercato, "", "")

            Case 2
                Dim Magazzino As String = GlobalF35.Wpf_InputBox("Inserire il codice del magazzino", "", Gea.GetGBL_MAGAZ(), False)
                ' A blank warehouse code stops the print; the cursor is reset here because this
                ' return skips the reset at the end.
                If Conv(Magazzino, VariantType.String, "") = "" Then Me.Cursor = Nothing : Return
                Dim fn As String = GlobForm.SaveDialog([Global].GetPath_Export("") & "\RegistroCS.CSV", "Inserire il nome se si vuole generare un file CSV abbinato alla stampa", [Global].GlobalFileType.CSV)

                Dim objCice As New MovimentoMagazzino(0, False, Nothing, Nothing, Nothing, Nothing)
                objCice.RegistroCaricoScarico_SettoreTabacchi(fn, Magazzino, DaCodArt, ACodArt, Conv(DateTimeDaDataMov.DateValue, VariantType.Date, ""), Conv(DateTimeADataMov.DateValue, VariantType.Date, ""), ValoreCercato, "", "")

        End Select

        ' Puts the normal cursor back after any register type has finished.
        Me.Cursor = Nothing
    End Sub

End Class
