' Shows the discount-tier commission list for one article and variant, and lets the user add,
' replace, remove and save tiers. Loaded builds ClsList from CodArt and Var. The add and delete
' handlers edit ClsList.cPrezzi, which is keyed by the discount as text, and then rebuild the list
' box from it. Selecting a row parses the discount back from the row text and reloads the fields.
' Ok saves through Salva and closes the dialog only when the save succeeds.
Imports ClsB_Base
Imports ClsB_Base.Form
Imports ClsB_Base.Global


Public Class CommissionTierWindow

    ''' <summary>
    ''' The caller must set these before the window loads, because Loaded reads them to build the
    ''' label and ClsList.
    ''' </summary>
    Public CodArt As String = "", Var As String = ""
    Public ClsList As LormeTo.Listino_ProvvXSconti

#Region " INITIALIZE "

    Sub New()

        ' Chiamata richiesta dalla finestra Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region " LOADED "

    Private Sub LIST19_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ClsB_Base.GlobalF35.SetWindow(Me, "Provvigioni a scaglione di sconto", True, False)
        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        VENDOR_SITE_HELP_PAGETOVIEW = "LIST19"

        Dim VerIsEdit As Boolean = False
        ' VerIsEdit becomes True when the user lacks modify permission or the global price-list
        ' update flag is off.
        If Not(IsFormPermit(Me.Name, "", FormPermit_Verify.Modifica)) Or Not(LormeTo.Gea.GBL_AGGIORNA_LISTINI) Then
            VerIsEdit = True
        End If

        UC_MenuBarPopup.SetControl(False, True, VerIsEdit)
        AddHandler UC_MenuBarPopup.FSave, AddressOf Me.btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf Me.btnCancel_Click

        Dim mrDe As New LormeTo.MagaRead(CodArt, "*", GlobalLanguage.Italiano)

        Dim Txt As String = CodArt + " " + Conv(mrDe.Descri, VariantType.Empty, "")
        ' The variant is appended only when variants are enabled and Var is not empty.
        If LormeTo.Gea.GBL_VARIANTI And Conv(Var, VariantType.String, "") <> "" Then Txt = Txt + " / Var." + Conv(Var, VariantType.String, "")
        Me.LabelCodArt.Text = Txt
        ClsList = New LormeTo.Listino_ProvvXSconti(CodArt, Var)

        CaricaListBox()

        TextSconto.ToolTip = "Sconto massimo dello scaglione"
        TextProvvAg.ToolTip = "Percentuale di provvigione sulla vendita dell'articolo"
        TextProvvSub.ToolTip = "Percentuale di provvigione sulla vendita dell'articolo"
        ListBoxScaglioni.ToolTip = "Lista degli scaglioni per sconto"

        TextSconto.Focus()

    End Sub

#End Region

#Region " BUTTON "


    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub


    Private Sub btnOk_Click()

        Wait(0.1)

        'Aggiornamento SqlList
        If ClsList.Salva() <> 0 Then
            Messaggio("Errore durante la fase di salvataggio. Verificare l'integrità delle tabelle.", "", True, False, False)
            Exit Sub
        End If

        DialogResult = True

    End Sub

#End Region

#Region " AGGIUNTA - ELIMINA DA LISTA "

    Private Sub BtnSelez_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSelez_Up.Click

        Dim Key As Single = Conv(Me.TextSconto.Text, VariantType.Single, "")
        ' A discount of zero is refused, since the discount is the tier key.
        If Key = 0 Then Messaggio("Inserire la Sconto", "", True, False, False) : Exit Sub

        ClsList.ePrezzo.Sconto = Key
        ClsList.ePrezzo.ProvvAg = Conv(Me.TextProvvAg.Text, VariantType.Single, "")
        ClsList.ePrezzo.ProvvSub = Conv(Me.TextProvvSub.Text, VariantType.Single, "")

        ' Removing first and then adding means an existing tier with the same discount is
        ' replaced. A missing key on Remove is ignored.
        Try : ClsList.cPrezzi.Remove(CStr(Key)) : Catch ex As Exception : End Try

        Try : ClsList.cPrezzi.Add(ClsList.ePrezzo, CStr(Key)) : Catch ex As Exception : End Try

        CaricaListBox()

    End Sub


    Private Sub BtnDel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDel_Up.Click

        Try

            ' Key is held as Single so that CStr(Key) produces the same text key used when the
            ' tier was added.
            Dim Key As Single = Conv(Me.TextSconto.Text, VariantType.Double, "")

            Try
                Me.ClsList.cPrezzi.Remove(CStr(Key))
                CaricaListBox()
            Catch ex As Exception
            End Try

        Catch ex As Exception
        End Try

    End Sub

    Sub CaricaListBox()
        ListBoxScaglioni.FontFamily = New Windows.Media.FontFamily("Courier New")
        ListBoxScaglioni.Items.Clear()

        For Each Item As Object In ClsList.cPrezzi
            ' This reuses ClsList.ePrezzo as scratch space, so after the loop it holds the last
            ' tier.
            ClsList.ePrezzo = CType(Item, LormeTo.Listino_ProvvXSconti_Struct)
            Dim Txt As String = ""
            ' The discount must lead each row, because the selection handler reads it back from
            ' the first five characters. Changing this format breaks that lookup.
            Txt += ConvNSFormat(ClsList.ePrezzo.Sconto, 2, 5, True, True, False, False) & "% - Provvigioni "
            Txt += ConvNSFormat(ClsList.ePrezzo.ProvvAg, 2, 5, True, True, False, False) & "% / "
            Txt += ConvNSFormat(ClsList.ePrezzo.ProvvSub, 2, 5, True, True, False, False) & "% "

            ListBoxScaglioni.Items.Add(Txt)
        Next
    End Sub


    Private Sub ListBoxScaglioni_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListBoxScaglioni.SelectionChanged
        Try
            ' Clearing the list or a missing key can raise errors here, and they are swallowed.
            Dim StrTmp As String = ListBoxScaglioni.SelectedItem
            Dim Key As Single = Conv(Mid(StrTmp, 1, 5), VariantType.Single, "")

            TextSconto.Text = Key

            ' Looks up the tier by its text key, so it only matches rows whose parsed discount
            ' converts to the same string.
            ClsList.ePrezzo = CType(ClsList.cPrezzi.Item(CStr(Key)), LormeTo.Listino_ProvvXSconti_Struct)
            TextProvvAg.Text = ClsList.ePrezzo.ProvvAg
            TextProvvSub.Text = ClsList.ePrezzo.ProvvSub
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
