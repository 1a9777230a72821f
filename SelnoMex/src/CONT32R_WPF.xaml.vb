' A WPF window that prints VAT liquidation summaries for a date range the user picks with two date
' pickers. The constructor hides the selection panel and some menu bar controls. The Loaded
' handler then sets the window up, defaults the range to the current calendar year, wires the menu
' bar's FGo event, builds the menus and only then shows the panel. Each print action reads the
' same two pickers and passes the range to a report class (Liquidazione or Contab_StampeElenchi).
' The other menu items open related windows.
Imports System.Windows
Imports System.Windows.Markup
Imports ClsB_Base

Public Class VatSummaryWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector


    Public Sub New()
        ' This call is required by the InitializeComponent().
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        ' The panel stays hidden until the Loaded handler has filled in default dates and built
        ' the menus, so the user never sees an unset range.
        PanelSel.Visibility = Visibility.Hidden
    End Sub

    Private Sub CONT32R_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Call GlobalF35.SetWindow(Me, "Stampa Riepilogo Liquidazioni IVA", True, True)
        Call GarroNor.GeaForm.VerificaCodiceIdentificazione(False)
        ClsB_Base.Global.VENDOR_SITE_HELP_PAGETOVIEW = "CONT32"

        Call UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard_Print, Nothing, "")

        '------------------ Inizializza
        Dim Dal As Date = CDate(ClsB_Base.Global.Conv("01/01/" & Now.Year, VariantType.Date, ""))
        Dim Al As Date = CDate(ClsB_Base.Global.Conv("31/12/" & Now.Year, VariantType.Date, ""))

        '------------------ Valorizzazione
        DateTimeDaDataLiq.DateValue = Dal
        DateTimeADataLiq.DateValue = Al

        ' FGo handles the menu bar's own go event and is also bound to the "Riepilogo Liquidazione
        ' IVA" item, so both run the same print.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        ' The tooltip joins three translated hint lines with vbCrLf so each hint shows on its own
        ' line.
        PanelSel.ToolTip = ClsB_Base.Global.Traduci("La stampa del riepilogo riporta i totali per aliquota di tutte le liquidazioni comprese nel periodo", ClsB_Base.Global.GlobalLanguage.Italian, True, True, False) & vbCrLf _
                           & ClsB_Base.Global.Traduci("Se i totali risultano a zero occorre rieseguire la stampa delle liquidazioni attivando l'opzione 'Salva Totali Liquidazione'", ClsB_Base.Global.GlobalLanguage.Italian, True, True, False) & vbCrLf _
                           & ClsB_Base.Global.Traduci("Se nel riepilogo sono presenti date di liquidazione eseguite per errore accedere alla 'Gestione Liquidazioni' e rimuoverle", ClsB_Base.Global.GlobalLanguage.Italian, True, True, False)

        Call CreaBarraMenu()
        PanelSel.Visibility = Visibility.Visible
    End Sub

    Sub CreaBarraMenu()
        Dim ObjPadre As System.Windows.Controls.MenuItem
        '------------------ Funzioni
        ObjPadre = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None)
        ObjPadre.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione Liquidazioni", AddressOf GestioneLiquidazioni, "Imoney.png", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))
        ' A lambda wraps Print_XMLTrimastrale because it takes no sender and event arguments,
        ' unlike the handlers bound with AddressOf.
        ObjPadre.Items.Add(GlobalF35.Wpf_SetMenuItem("Comunica Liquidazioni IVA (XML)", Sub() Print_XMLTrimastrale(), "ExpXML.png", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))

        Call UC_MenuBar.AddMenu(ObjPadre)

        '------------------ Stampe
        Dim ObjPRT As System.Windows.Controls.MenuItem
        ObjPRT = GlobalF35.Wpf_SetMenuItem("Stampe", Nothing, "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None)
        ' This is wrapped in a lambda for the same reason: FGo has no sender and event parameters.
        ObjPRT.Items.Add(GlobalF35.Wpf_SetMenuItem("Riepilogo Liquidazione IVA", Sub() FGo(), "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))
        ObjPRT.Items.Add(GlobalF35.Wpf_SetMenuItem("Riepilogo IVA Per Cassa", AddressOf BtnPrint_Riepilogo_IVAxCassa, "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))
        ObjPRT.Items.Add(GlobalF35.Wpf_SetMenuItem("Riepilogo Split Payment", AddressOf BtnPrint_Riepilogo_SplitPayment, "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))
        Call UC_MenuBar.AddMenu(ObjPRT)
    End Sub

    '********************************************************************************
    ' Go By FOF6
    '********************************************************************************
    Sub FGo()
        Try
            Dim FlagOK As Boolean = True
            Me.Cursor = System.Windows.Input.Cursors.Wait
            ' The Liquidazione object is built from the date part of the end date, and the summary
            ' then gets the full start and end range. Any exception is shown in a message box, and
            ' the Finally block always restores the cursor.
            Dim objLiq As New Liquidazione(DateTimeADataLiq.DateValue.Date, True, Nothing, Nothing)
            Call objLiq.Stampa_RiepilogoLiq(DateTimeDaDataLiq.DateValue, DateTimeADataLiq.DateValue, False)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    Private Sub BtnPrint_Riepilogo_IVAxCassa(sender As Object, e As RoutedEventArgs)
        Dim FlagOK As Boolean = True
        Me.Cursor = System.Windows.Input.Cursors.Wait
        ' The picker values pass through Conv before CDate, the same conversion used for the
        ' defaults, so this report gets the same range as the liquidation summary.
        Dim Dal As Date = CDate(ClsB_Base.Global.Conv(DateTimeDaDataLiq.DateValue, VariantType.Date, ""))
        Dim AL As Date = CDate(ClsB_Base.Global.Conv(DateTimeADataLiq.DateValue, VariantType.Date, ""))
        Dim Obj As New Contab_StampeElenchi()
        Obj.RiepilogoFattIVAxCassa_Stampa(Dal, AL, True, False)
        Me.Cursor = Nothing
    End Sub

    Private Sub BtnPrint_Riepilogo_SplitPayment(sender As Object, e As RoutedEventArgs)
        Dim FlagOK As Boolean = True
        Me.Cursor = System.Windows.Input.Cursors.Wait
        ' This uses the same range handling as the cash-basis VAT summary, but calls the split
        ' payment report.
        Dim Dal As Date = CDate(ClsB_Base.Global.Conv(DateTimeDaDataLiq.DateValue, VariantType.Date, ""))
        Dim AL As Date = CDate(ClsB_Base.Global.Conv(DateTimeADataLiq.DateValue, VariantType.Date, ""))
        Dim Obj As New Contab_StampeElenchi()
        Obj.RiepilogoFattSplitPayment_Stampa(Dal, AL, True, False)
        Me.Cursor = Nothing
    End Sub

    Private Sub GestioneLiquidazioni(sender As Object, e As RoutedEventArgs)
        ' A fixed date literal is passed here, not the range selected in the pickers.
        Call GarroNor.ALRINO.FormGestioneLiquidazioni(#1/1/2000#)
    End Sub

    '*******************************************************************
    ' XML Liquidazioni IVA
    '*******************************************************************
    Private Sub Print_XMLTrimastrale()
        Dim Obj As New SpesometroWindow
        ' The window is handed to LanciaWindow before SetLIQIVA is called on the same instance.
        Call GlobForm.LanciaWindow(Obj, True, "")
        Call Obj.SetLIQIVA()
    End Sub

End Class
