' Dialog that edits an article's price tiers by quantity. The caller sets ArticleCode, Var, Valuta
' and PriceTiersText before showing it. On load, each line of text is split on semicolons into a
' tier stored in cPrezzi, keyed by its quantity as a string. CaricaListBox redraws the list from
' that collection. The add, delete and list-selection handlers all change cPrezzi and refresh the
' list, while the save command rebuilds PriceTiersText from cPrezzi and closes with DialogResult
' True, so the caller reads the edited text back from that field.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC
Imports IxleTro


Partial Public Class QuantityPriceWindow
    Inherits Window

    Public ArticleCode As String = ""
    Public Var As String = ""
    Public Valuta As String = ""
    Public PriceTiersText As String = ""
    ''' <summary>
    ''' Working tier shared by the handlers; the For Each loops in btnOk_Click and CaricaListBox use
    ''' this field as their loop variable, so it is overwritten with each entry they visit.
    ''' </summary>
    Public ePrezzo As Listino_PrezziXQta_Struct
    ''' <summary>
    ''' Tiers keyed by the quantity as a string; a Collection keeps insertion order, so the list
    ''' shows tiers in the order they were added, not sorted by quantity.
    ''' </summary>
    Public cPrezzi As New Collection

#Region " LIST01PS_WPF "

#Region " LIST01PS_WPF_MouseLeftButtonDown "
    ''' <summary>
    ''' Pressing the left button anywhere on the window starts dragging it.
    ''' </summary>
    Private Sub LIST01PS_WPF_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles LIST01PS_WPF.MouseLeftButtonDown
        Me.DragMove()
    End Sub
#End Region

#Region " LIST01PS_WPF_Loaded "
    Private Sub LIST01PS_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Prezzi a scaglioni di quantità", True, False)
        VerificaCodiceIdentificazione(False)
        VENDOR_SITE_HELP_PAGETOVIEW = "LIST01"

        Dim ReadOnly_ As Boolean = False
        ' Editing is blocked when the form lacks modify permission or price-list updates are
        ' globally disabled.
        If (Not Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Modifica) Or GBL_AGGIORNA_LISTINI = False) Then ReadOnly_ = True
        UC_MenuBarPopup.SetControl(False, True, ReadOnly_)
        ' The menu bar's save and exit commands are the only paths that set DialogResult.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        Dim M As New MagaRead(ArticleCode, "*", [Global].GlobalLanguage.Italiano)
        Dim Testo As String = ArticleCode + " " + Conv(M.Descri, VariantType.Empty, "")
        If GBL_VARIANTI And Conv(Var, VariantType.String, "") <> "" Then Testo = Testo + " / Var." + Conv(Var, VariantType.String, "")
        Testo = Testo + " - Valuta : " + Conv(Valuta, VariantType.String, "")

        LabelCodArt.Text = Testo

        ClearCollection(cPrezzi)
        Dim LS_PxQT As ArrayList = ConvMemoToArrayList(PriceTiersText)
        For Each k As String In LS_PxQT
            Dim KEY_R As String = k
            ' Columns are quantity;price;discount1;discount2;discount3, so a line "10;5.5;10;0;0"
            ' becomes a tier for quantity 10 at price 5.5 with first discount 10.
            ePrezzo.Qta = Conv(GetValueFromColumn(KEY_R, 1, ";"), VariantType.Single, "") : ePrezzo.Prezzo.Prezzo = Conv(GetValueFromColumn(KEY_R, 2, ";"), VariantType.Double, "")
            ePrezzo.Prezzo.Sc1 = Conv(GetValueFromColumn(KEY_R, 3, ";"), VariantType.Single, "") : ePrezzo.Prezzo.Sc2 = Conv(GetValueFromColumn(KEY_R, 4, ";"), VariantType.Single, "") : ePrezzo.Prezzo.Sc3 = Conv(GetValueFromColumn(KEY_R, 5, ";"), VariantType.Single, "")
            ' The Single quantity becomes the string key, e.g. "10", which BtnSelez_Click,
            ' BtnDel_Click and the selection handler rebuild with CStr to find the same tier.
            cPrezzi.Add(ePrezzo, ePrezzo.Qta)
        Next
        CaricaListBox()

        TextQta.ToolTip = "Quantità minima dello scaglione"
        UC_Prezzo1.ToolTip = "Prezzo e sconti applicati"
        ListBoxScaglioni.ToolTip = "Lista degli scaglioni per quantità"

        TextQta.Focus()
    End Sub
#End Region

#Region " btnCancel_Click "
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub
#End Region

#Region " btnOk_Click "
    Private Sub btnOk_Click()
        Wait(0.1)
        Dim L As New Listino(Nothing, Nothing, #1/1/2000#)
        PriceTiersText = ""
        ' Rebuilds the text from scratch, one line per tier in collection order, each ending with
        ' CR LF.
        For Each ePrezzo In cPrezzi
            Dim Riga As String = L.Format_RigaPrezziScaglioni(ePrezzo)
            PriceTiersText += Riga & vbCrLf
        Next

        Me.DialogResult = True
    End Sub
#End Region

#Region " BtnSelez_Click "
    Private Sub BtnSelez_Click(sender As Object, e As RoutedEventArgs) Handles BtnSelez_Up.Click
        Dim LQtaScaglione As Single = Conv(TextQta.Text, VariantType.Double, "")
        ' A zero quantity, including text that does not convert to a number, is rejected before
        ' any tier is touched.
        If LQtaScaglione = 0 Then
            Messaggio("Inserire la quantità", "", True, False, False) : Exit Sub
        End If

        ePrezzo.Qta = LQtaScaglione
        ePrezzo.Prezzo = UC_Prezzo1.Prezzo
        If ePrezzo.Prezzo.Prezzo = 0 Then
            Messaggio("Inserire il prezzo", "", True, False, False) : Exit Sub
        End If

        ' Removing first makes a tier with the same quantity get replaced; when none exists Remove
        ' throws and the error is ignored, and the re-added tier goes to the end of the list.
        Try
            cPrezzi.Remove(CStr(LQtaScaglione))
        Catch ex As Exception
        End Try
        Try
            cPrezzi.Add(ePrezzo, LQtaScaglione)
        Catch ex As Exception
        End Try
        CaricaListBox()
    End Sub
#End Region

#Region " BtnDel_Click "
    Private Sub BtnDel_Click(sender As Object, e As RoutedEventArgs) Handles BtnDel_Up.Click
        Try
            ' Deletes the tier whose quantity is typed in TextQta; a quantity with no tier leaves
            ' the list unchanged.
            Dim LQtaScaglione As Single = Conv(TextQta.Text, VariantType.Double, "")
            Try
                cPrezzi.Remove(CStr(LQtaScaglione))
                CaricaListBox()
                Exit Sub
            Catch ex As Exception
            End Try

        Catch ex As Exception
        End Try

    End Sub
#End Region

#End Region

    Sub CaricaListBox()
        Me.ListBoxScaglioni.FontFamily = New System.Windows.Media.FontFamily("Courier New")
        ListBoxScaglioni.Items.Clear()
        For Each ePrezzo In cPrezzi
            Dim Testo As String = ""
            ' The quantity is formatted with 15 as its width argument, which the selection handler
            ' relies on to read it back.
            Testo += [Global].ConvNSFormat(ePrezzo.Qta, 2, 15, True, True, False, False) & " - "
            Testo += [Global].ConvNSFormat(Me.ePrezzo.Prezzo.Prezzo, 2, 10, True, True, False, False) & " (Sconti "
            Testo += [Global].ConvNSFormat(Me.ePrezzo.Prezzo.Sc1, 2, 5, True, True, False, False) & " "
            Testo += [Global].ConvNSFormat(Me.ePrezzo.Prezzo.Sc2, 2, 5, True, True, False, False) & " "
            Testo += [Global].ConvNSFormat(Me.ePrezzo.Prezzo.Sc3, 2, 5, True, True, False, False) & ") "
            ListBoxScaglioni.Items.Add(Testo)
        Next
    End Sub

    Private Sub ListBoxScaglioni_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBoxScaglioni.SelectionChanged
        ' Failures, such as having no selected item after the list is cleared, are ignored.
        Try
            Dim r As String = ListBoxScaglioni.SelectedItem
            ' The first 15 characters are the quantity column, matching the 15 passed to
            ' ConvNSFormat for the quantity in CaricaListBox.
            Dim Qta As Single = Conv(Mid(r, 1, 15), VariantType.Single, "")
            TextQta.Text = Qta
            Me.ePrezzo = cPrezzi(CStr(Qta))
            UC_Prezzo1.Prezzo = Me.ePrezzo.Prezzo
        Catch ex As Exception
        End Try
    End Sub

End Class
