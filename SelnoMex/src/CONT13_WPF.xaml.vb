' Window for printing account cards: the user picks a from/to account range, a competence period
' and print options, and the menu bar's Go action passes them to
' Contab_StampeElenchi.Stampa_Schede. The constructor keeps the selection panel hidden. The Loaded
' handler sets up the controls and defaults, wires the menu bar's FGo event to FGo, and then shows
' the panel.
Imports System.Windows
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo

Public Class SchedeStampaWindow

    Dim InviaNetSend As Boolean = False

    ''' <summary>
    ''' PanelSel stays hidden from construction until the Loaded handler has finished configuring
    ''' the controls, and the end of that handler makes it visible.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub UTIL91_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        SetWindow(Me, "Stampa Schede", True, True)

        VerificaCodiceIdentificazione()

        ' COMBO BOX MENU
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard_Print, Nothing, "")


        ' Both ends of the range use the same Contropartita link table type, and their TxtCod
        ' texts go to Stampa_Schede unchanged.
        ALRINO.SetLinkTables(LinkTableDaCodPC, GEA_SetLinkTable.Contropartita, "Da Conto")
        ALRINO.SetLinkTables(LinkTableACodPC, GEA_SetLinkTable.Contropartita, "A Conto")

        ' The strings are day/month/year, so for year Y the period defaults to 01/01/Y through
        ' 31/12/Y.
        DateTimeDaDataComp.DateValue = Conv("01/01/" & Now.Year.ToString, VariantType.Date)
        DateTimeADataComp.DateValue = Conv("31/12/" & Now.Year.ToString, VariantType.Date)

        ' Only these two options start checked; the other checkboxes keep their markup defaults.
        ChkMovDa1Gen.IsChecked = True

        ChkDettagli.IsChecked = True

        AddHandler UC_MenuBar.FGo, AddressOf FGo

        ' Tooltips are assigned only when the global tooltip flag is on.
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
            PanelPeriodo.ToolTip = Traduci("Periodo di competenza della stampa")
            ChkMovDa1Gen.ToolTip = Traduci("Crea una riga di totali dei movimenti dal 1 Gennaio alla data di inizio periodo (se diversa da 1-1)")
            ChkAnnoPrecedente.ToolTip = Traduci("Questa opzione può essere utile quando l'anno precedente non è ancora stato chiuso")
            ChkDettagli.ToolTip = Traduci("Stampa anche i dettagli dei movimenti")
        End If

        PanelSel.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' Reads each control's current value at click time. IsChecked.Value requires every checkbox to
    ''' hold True or False, because a Nothing (indeterminate) state throws.
    ''' </summary>
    Public Sub FGo()

        Dim DoSelection As Boolean = True

        Me.Cursor = Cursors.Wait

        Dim CONT45_WPF_B As New Contab_StampeElenchi

        CONT45_WPF_B.Stampa_Schede(LinkTableDaCodPC.TxtCod.Text, _
                                LinkTableACodPC.TxtCod.Text, _
                                DateTimeDaDataComp.DateValue, _
                                DateTimeADataComp.DateValue, _
                                ChkDettagli.IsChecked.Value, _
                                ChkAnnoPrecedente.IsChecked.Value, _
                                CheckSoloSaldoDiversoZero.IsChecked.Value, _
                                ChkMovDa1Gen.IsChecked.Value)

        ' Ripristina il cursore del mouse
        Me.Cursor = Nothing

    End Sub

End Class
