Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo


''' <summary>
''' Logica di interazione per PROD07_WPF.xaml
''' </summary>
Partial Public Class ComponentAvailabilityWindow
    Dim TT_BtnRegstra As String = "" ' per mantenere in memoria il Tooltip del pulsante registra


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' rende visibili solo le principali
        Me.UC_MenuBar.Loading_HideControls()

        ' Hidden until the Loaded handler has filled in the default date and warehouse, so the
        ' selection is never shown half set up.
        PanelSel.Visibility = Windows.Visibility.Hidden

    End Sub

    ''' <summary>
    ''' The default date is one month ahead with the time dropped; AddMonths clamps to month end, so
    ''' 31 January gives 28 or 29 February.
    ''' </summary>
    Private Sub PROD07_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Verifica Disponibilità Netta dei Componenti", True, True)

        VerificaCodiceIdentificazione(False)
        Me.UC_MenuBar.SetControl(ClsB_BaseUC.UCWPF_MenuBar.TypeOfMenuBar.Standard)
        AddHandler Me.UC_MenuBar.FGo, AddressOf FGo


        ' data precalcolata
        ' Verifica disponibilità nella data successiva alla data di calcolo
        Me.DateTimeAData.DateValue = Now.AddMonths(1).Date

        ' magazzino preimpostato
        SetLinkTables(Me.LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino")
        Me.LinkTableMagaz.TxtCod.Text = Gea.GetGBL_MAGAZ()

        ' voci invisibili
        Me.UC_ListWiew.Visibility = Windows.Visibility.Hidden

        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = [Global].Traduci("Inserire il valore di filtro sulla selezione")
        End If

        PanelSel.Visibility = Windows.Visibility.Visible
    End Sub


    Sub FGo()

        Me.Cursor = Cursors.Wait

        Me.UC_ListWiew.Visibility = Windows.Visibility.Visible


        ' legge dati
        Dim myMpr As New PianoProduzione()

        ' The warehouse is passed as the raw text of the code box.
        myMpr.UCWPF_SLV_VerificaDispoComponenti(Me.UC_ListWiew, Me.DateTimeAData.DateValue, Me.LinkTableMagaz.TxtCod.Text)


        Me.UC_ListWiew.Visibility = Windows.Visibility.Visible

        ' Setting Nothing restores the window's inherited default cursor.
        Me.Cursor = Nothing
    End Sub


End Class
