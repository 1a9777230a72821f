' Shows stock and sales/purchase statistics for one article code in a WPF dialog. The constructor
' creates a Maga object for the code, then fills three sections in turn: stock levels, sales and
' purchase statistics, and the supplier list. The Loaded handler then sets the header and wires
' the menu bar's save and exit events so they close the dialog with a result. The supplier rows
' loaded for the list box are kept in SelRowListaForn, so a selection can find its row by position
' and show that supplier's price, notes and purchase figures. Rows from the business layer are
' semicolon-separated strings, read field by field with CampoMemoRigaColonna.
Imports ClsB_BaseUC
Imports System.Windows
Imports System.Windows.Controls

Imports ClsB_Base
Imports LormeTo

Public Class MAGASTAT
    ''' <summary>
    ''' Code passed to the constructor; CaricaFornitori queries suppliers with it, while the
    ''' selection handler uses ClsObj.Codice instead.
    ''' </summary>
    Dim CodArt As String = ""
    Dim ClsObj As Maga
    Public Sub New(iCodArt As String)
        MyBase.New()
        ' L'chiamata è richiesta dal progettista.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        CodArt = iCodArt
        ' Every loader reads ClsObj, so it must exist before the three Carica calls below, and
        ' CodArt must already be set.
        ClsObj = New Maga(CodArt, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)

        ' These run inside the constructor, before Loaded fires, so the data is filled before the
        ' header and menu bar are set up.
        CaricaGiacenze()
        CaricaStatistiche()
        CaricaFornitori()
    End Sub
    Private Sub MAGASTAT_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        GlobalF35.SetWindow(Me, "Statistiche Articolo", True, False)
        GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBarPopup.SetControl(True, True, False)
        ' Both menu bar events close the dialog by setting DialogResult: save sets True, exit sets
        ' False.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        Dim CodDes As String
        ' Header text is code and description joined by " - ", for example "A100 - Bolt".
        CodDes = ClsObj.Codice & " - " & ClsObj.Descri
        txtHeader.Text = CodDes
        CreaBarraMenu()
    End Sub
    Public Sub CaricaGiacenze()
        Try
            With ClsObj
                Dim giac() As Single

                ' Stock is taken from the day after Gea.GBL_DATACH_MAGAZ to a fixed far-future
                ' bound. Element 0 goes to the stock label, element 1 to the loaded quantity and
                ' element 2 to the unloaded quantity.
                giac = .GetGiacenza(Gea.GBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, "*", "")
                BindControl(GlobalIOMode.Input, giac(0), LabelGiac, 0, "", "")
                BindControl(GlobalIOMode.Input, giac(1), LabelQtaCar, 0, "", "")
                BindControl(GlobalIOMode.Input, giac(2), LabelQtaScar, 0, "", "")

                LabelGiac.Foreground = Media.Brushes.Green
                ' Negative stock turns red; zero or positive stock stays green.
                If giac(0) < 0 Then LabelGiac.Foreground = Media.Brushes.Red

                LabelQtaCar.Foreground = Media.Brushes.Blue
                LabelQtaScar.Foreground = Media.Brushes.Blue
                TextGiacenze.Text = ""
                ' The per-warehouse detail is built only when stock is non-zero; otherwise
                ' TextGiacenze stays empty.
                If giac(0) <> 0 Then
                    Dim TestoGiac As String
                    TestoGiac = ""

                    Dim rowDettGiac As String
                    rowDettGiac = ""
                    ' Uses the same date range as the total above. Each row holds four fields:
                    ' field 1 is the registry code, 2 the loaded quantity, 3 the unloaded quantity
                    ' and 4 the total.
                    For Each rowDettGiac In .GetMagazziniMovim(Gea.GBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, True)
                        Dim RagSoc As String
                        Dim CodAna As String

                        CodAna = Conv(CampoMemoRigaColonna(rowDettGiac, 1, 1, ";"), VariantType.String, "")
                        Dim objAna As AnagRead
                        objAna = Gea.GetAnagRead(CodAna)
                        RagSoc = Conv(objAna.DatiAnag.RagSoc, VariantType.String, "")

                        Dim Carico, Scarico, Tot As Single
                        Carico = Conv(CampoMemoRigaColonna(rowDettGiac, 1, 2, ";"), VariantType.Single, "")
                        Scarico = Conv(CampoMemoRigaColonna(rowDettGiac, 1, 3, ";"), VariantType.Single, "")
                        Tot = Conv(CampoMemoRigaColonna(rowDettGiac, 1, 4, ";"), VariantType.Single, "")

                        ' Each line has fixed-width columns: the name with its code is fitted to
                        ' 45 characters and each quantity to 9. The Courier New font set below
                        ' keeps these columns aligned.
                        TestoGiac &= ConvSSFixedLength(RagSoc & " (" & CodAna & ")", 45, False) & "     "
                        TestoGiac &= "Car.:" & ConvSSFixedLength(Conv(Carico, VariantType.String, ""), 9, True) & "   "
                        TestoGiac &= "Scar.:" & ConvSSFixedLength(Conv(Scarico, VariantType.String, ""), 9, True) & "    "
                        TestoGiac &= "Tot.:" & ConvSSFixedLength(Conv(Tot, VariantType.String, ""), 9, True)
                        TestoGiac &= vbCrLf
                    Next
                    TextGiacenze.FontFamily = New Media.FontFamily("Courier New")
                    TextGiacenze.Text = TestoGiac
                End If
            End With
        Catch ex As Exception
            ' Any error shows its message, and the labels keep whatever was bound before the
            ' failure.
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Public Sub CaricaStatistiche()
        Dim Testo As String = ""
        ' When sales prices may not be shown, both sales panels are hidden and the text is
        ' cleared.
        If Gea.VisualizzaPrezziVendita = True Then
            ' The "UA" call's return value is ignored. Its results are read afterwards from the
            ' Gea.Statistiche_VendAcq_* properties, so the bindings must follow the call.
            Gea.Statistiche_VendAcq("V", "UA", ClsObj.Codice, "", Date.MinValue, Date.MinValue)
            BindControl(GlobalIOMode.Input, Gea.Statistiche_VendAcq_TotImpo, LabelVendImpo, 0, "", "")
            BindControl(GlobalIOMode.Input, Gea.Statistiche_VendAcq_TotQta, LabelVendQta, 0, "", "")
            BindControl(GlobalIOMode.Input, Gea.Statistiche_VendAcq_StatPrzMedio, LabelVendPrMedio, 0, "", "")
            LabelVendPrMin.Text = ""
            ' A minimum or maximum of zero or less leaves its label blank instead of showing "Min.
            ' 0".
            If Gea.Statistiche_VendAcq_StatPrzMin > 0 Then LabelVendPrMin.Text = "Min. " + Conv(Gea.Statistiche_VendAcq_StatPrzMin, VariantType.String, "")
            LabelVendPrMax.Text = ""
            If Gea.Statistiche_VendAcq_StatPrzMax > 0 Then LabelVendPrMax.Text = "Max. " + Conv(Gea.Statistiche_VendAcq_StatPrzMax, VariantType.String, "")
            Testo = ""
            ' The "UM" and "UT" calls each return a text line, and the lines are stacked in the
            ' sales box.
            Testo &= Gea.Statistiche_VendAcq("V", "UM", ClsObj.Codice, "", Date.MinValue, Date.MinValue) & vbCrLf
            Testo &= Gea.Statistiche_VendAcq("V", "UT", ClsObj.Codice, "", Date.MinValue, Date.MinValue) & vbCrLf

            TextVendite.Text = Testo
        Else
            PanelVend1.Visibility = Windows.Visibility.Hidden
            PanelVend2.Visibility = Windows.Visibility.Hidden
            TextVendite.Text = ""
        End If

        ' Same sequence as the sales block, with "A" for purchases, and gated by the
        ' purchase-price setting.
        If Gea.VisualizzaPrezziAcquisto = True Then
            Gea.Statistiche_VendAcq("A", "UA", ClsObj.Codice, "", Date.MinValue, Date.MinValue)
            BindControl(GlobalIOMode.Input, Gea.Statistiche_VendAcq_TotImpo, LabelAcqImpo, 0, "", "")
            BindControl(GlobalIOMode.Input, Gea.Statistiche_VendAcq_TotQta, LabelAcqQta, 0, "", "")
            BindControl(GlobalIOMode.Input, Gea.Statistiche_VendAcq_StatPrzMedio, LabelAcqPrMedio, 0, "", "")
            LabelAcqPrMin.Text = ""
            If Gea.Statistiche_VendAcq_StatPrzMin > 0 Then LabelAcqPrMin.Text = "Min. " + Conv(Gea.Statistiche_VendAcq_StatPrzMin, VariantType.String, "")
            LabelAcqPrMax.Text = ""
            If Gea.Statistiche_VendAcq_StatPrzMax > 0 Then LabelAcqPrMax.Text = "Max. " + Conv(Gea.Statistiche_VendAcq_StatPrzMax, VariantType.String, "")
            Testo = ""
            Testo &= Gea.Statistiche_VendAcq("A", "UM", ClsObj.Codice, "", Date.MinValue, Date.MinValue) & vbCrLf
            Testo &= Gea.Statistiche_VendAcq("A", "UT", ClsObj.Codice, "", Date.MinValue, Date.MinValue) & vbCrLf

            TextAcquisti.Text = Testo
        Else
            PanelAcq1.Visibility = Windows.Visibility.Hidden
            PanelAcq2.Visibility = Windows.Visibility.Hidden
            TextAcquisti.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Keeps the supplier rows in the same order as the list box items, so a selected index can be
    ''' mapped back to its full row.
    ''' </summary>
    Dim SelRowListaForn As Collection = Nothing
    Public Sub CaricaFornitori()
        TextFornitori.Text = ""
        If Gea.VisualizzaPrezziAcquisto = True Then
            Dim SelCodForn As String
            SelCodForn = ""

            ListBoxForn.Items.Clear()
            SelRowListaForn = ClsObj.ListaFornitoriPrezzi(CodArt, SelCodForn)
            ' If the first query returns no rows while SelCodForn is non-empty, the query is
            ' repeated with an empty code.
            If SelRowListaForn.Count = 0 And Conv(SelCodForn, VariantType.String, "") <> "" Then SelRowListaForn = ClsObj.ListaFornitoriPrezzi(CodArt, "")
            For Each rowFornRead As String In SelRowListaForn
                Dim CodAnag As String = CampoMemoRigaColonna(rowFornRead, 1, 1, ";")
                Dim RagSoc As String = CampoMemoRigaColonna(rowFornRead, 1, 2, ";")
                ' Only the company name is shown; the code and price stay in SelRowListaForn for
                ' the selection handler.
                ListBoxForn.Items.Add(RagSoc)
            Next
        Else
            PanelAcq3.Visibility = Windows.Visibility.Hidden
            PanelAcq4.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
    Private Sub ListBoxForn_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListBoxForn.SelectionChanged
        Dim SelCodAnagForn As String = ""
        Dim SelRagSocForn As String
        Dim TextForn As String = ""
        ' This local CodArt hides the field of the same name.
        Dim CodArt As String = ClsObj.Codice

        Try
            ' The Collection is 1-based, so list index 0 maps to item 1. With no selection,
            ' SelectedIndex is -1, the item lookup fails, and the empty Catch leaves TextFornitori
            ' unchanged.
            Dim Index As Integer = ListBoxForn.SelectedIndex + 1
            Dim rowFornRead As String = SelRowListaForn.Item(Index)

            SelCodAnagForn = CampoMemoRigaColonna(rowFornRead, 1, 1, ";")
            SelRagSocForn = CampoMemoRigaColonna(rowFornRead, 1, 2, ";")
            Dim ImportoUnitarioAcquisto As Double
            ' Field 3 is the unit price, field 4 is a code printed after the price, and field 5
            ' holds the offer notes.
            ImportoUnitarioAcquisto = Conv(CampoMemoRigaColonna(rowFornRead, 1, 3, ";"), VariantType.Double, "")
            Dim CodArticoloPrezzo As String
            CodArticoloPrezzo = CampoMemoRigaColonna(rowFornRead, 1, 4, ";")
            Dim NoteOfferta As String
            NoteOfferta = CampoMemoRigaColonna(rowFornRead, 1, 5, ";")

            Dim ObjAnag As Anag
            ObjAnag = Gea.GetAnag(Conv(SelCodAnagForn, VariantType.String, ""))

            TextForn = TextForn + Traduci("Importo Unitario Articolo", GlobalLanguage.Corrente, True, True, False) + " : " + String.Format(GBL_FORMAT_DOUBLE_S, ImportoUnitarioAcquisto) + " " + Conv(CodArticoloPrezzo, VariantType.String, "") + vbCrLf
            If Conv(NoteOfferta, VariantType.Empty, "") <> "" Then
                TextForn = TextForn + Traduci("Note e Offerte Speciali", GlobalLanguage.Corrente, True, True, False) + " : " + Conv(NoteOfferta, VariantType.String, "") + vbCrLf
            End If

            Dim Testo As String = ""
            ' Passing the supplier code limits these purchase statistics to the selected supplier,
            ' unlike the article-wide figures in CaricaStatistiche.
            Testo &= "Acq." & Gea.Statistiche_VendAcq("A", "UA", CodArt, SelCodAnagForn, Date.MinValue, Date.MinValue) & vbCrLf
            Testo &= "Acq." & Gea.Statistiche_VendAcq("A", "UM", CodArt, SelCodAnagForn, Date.MinValue, Date.MinValue) & vbCrLf
            TextForn &= Testo

            TextForn &= ObjAnag.StatisticheVendutoAcquistato("A")

            ' The supplier's own code for the article is added only when code association is
            ' enabled and the lookup returns a non-empty value.
            If Gea.GetGBL_ASSOCIA_CODICI_CLIFOR Then
                Dim CodRif As String
                CodRif = ClsObj.GetCodiceCliFor(ObjAnag.Codice, "")
                If Conv(CodRif, VariantType.String, "") <> "" Then
                    TextForn = TextForn + Traduci("Vs.Cod.", GlobalLanguage.Corrente, True, True, False) + ":" + Conv(CodRif, VariantType.String, "") + vbCrLf
                End If
            End If
            If Conv(ObjAnag.ValutazioneFornitore, VariantType.String, "") <> "" Then TextForn = TextForn + "Valutazione Fornitore: " + Conv(ObjAnag.ValutazioneFornitore, VariantType.String, "") + vbCrLf
            ' The text is assigned only once it is complete, so an error partway through leaves
            ' the previous supplier's details on screen.
            TextFornitori.Text = TextForn
        Catch ex As Exception

        End Try
    End Sub
    Public Sub CreaBarraMenu()
    End Sub
    ''' <summary>
    ''' Closes the dialog with a False result.
    ''' </summary>
    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub
    Private Sub btnOk_Click()
        ' Closes the dialog with a True result after a short Wait.
        Wait(0.1)
        DialogResult = True
    End Sub

    ''' <summary>
    ''' Pressing the left button anywhere on the window drags it.
    ''' </summary>
    Private Sub MAGASTAT_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub
End Class
