' Edits one Imballi_Riga in a WPF dialog. On load it sets up the window, the menu bar, the article
' link table, the variant combo and the container fields. It then copies Riga into the controls
' through AssociaControlli in Reading mode. The menu's save action copies the controls back in
' Writing mode and closes with DialogResult True, while exit closes with False. Changing the
' article code re-initialises the quantity control and its unit of measure.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.Global
Imports GarroNor.ALRINO
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo
Imports LormeTo.Gea

Partial Public Class RigaEditWindow

    ''' <summary>
    ''' Must be assigned before the window loads, because the Loaded handler reads its fields into
    ''' the controls.
    ''' </summary>
    Public Riga As Imballi_Riga

    Private Sub DDT08DT_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Call GlobalF35.SetWindow(Me, "", True, True)
        Call UC_MenuBarPopup.SetControl(False, True, False)

        ' The popup menu bar has no buttons of its own here, so its save and exit events drive the
        ' OK and cancel logic.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        Call SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo", "", True, True, False)
        Call SetComboBox_Variante(ComboVariante)

        ' When variants are disabled globally, the variant panel is hidden even though the combo
        ' is still bound.
        If GBL_VARIANTI = False Then
            PanelVariante.Visibility = Windows.Visibility.Collapsed
        End If

        If GetGBL_USA_CONTENITORI() Then

            LabelCont1.Text = GetGBL_CONTENITORE(1, "")
            LabelCont2.Text = GetGBL_CONTENITORE(2, "")
            LabelCont3.Text = GetGBL_CONTENITORE(3, "")
            LabelCont4.Text = GetGBL_CONTENITORE(4, "")
            LabelCont5.Text = GetGBL_CONTENITORE(5, "")

            ' An empty first container label hides both its textbox and the calculation button,
            ' because the button reads only TextCont1.
            If Conv(LabelCont1.Text, VariantType.String, "") = "" Then
                TextCont1.Visibility = Windows.Visibility.Collapsed
                BtnCnvCalcolaQtaDaConf.Visibility = Windows.Visibility.Collapsed
            End If

            If Conv(LabelCont2.Text, VariantType.String, "") = "" Then TextCont2.Visibility = Windows.Visibility.Collapsed
            If Conv(LabelCont3.Text, VariantType.String, "") = "" Then TextCont3.Visibility = Windows.Visibility.Collapsed
            If Conv(LabelCont4.Text, VariantType.String, "") = "" Then TextCont4.Visibility = Windows.Visibility.Collapsed
            If Conv(LabelCont5.Text, VariantType.String, "") = "" Then TextCont5.Visibility = Windows.Visibility.Collapsed
        Else
            PanelContenitori.Visibility = Windows.Visibility.Collapsed
        End If

        AddHandler LinkTableCodArt.CodChanged, AddressOf CodArtChanged

        Call AssociaControlli(GlobalIOMode.Reading)

        Call LinkTableCodArt.TxtCod.Focus()

    End Sub

    Private Sub btnCancel_Click()
        ' Closes without a Writing pass, so no control value is copied back into Riga.
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        ' Writing must run before DialogResult is set, because setting it closes a window shown
        ' with ShowDialog.
        Call AssociaControlli(GlobalIOMode.Writing)
        Me.DialogResult = True
    End Sub

    Sub AssociaControlli(ByVal Direction As GlobalIOMode)

        Call BindControl(Direction, Riga.Prodotto.Art, LinkTableCodArt, 18)

        Call BindControl(Direction, Riga.Prodotto.Var, ComboVariante, 4)

        ' In Reading mode the quantity control is configured for the loaded article before the
        ' stored quantity is bound into it.
        If Direction = GlobalIOMode.Reading Then
            Dim CodiceArticolo As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String)

            Call SettaControlQta(CodiceArticolo)
        End If

        Call BindControl(Direction, Riga.NumColli, TextColli, 0, , "DI_COLLI")

        Call BindControl(Direction, Riga.Prodotto.Lotto, TextLotto, 0, , "DI_LOTTO")

        Call BindControl(Direction, Riga.DataScad, UC_DataScad, 0, , "DI_DATASCAD")

        Call BindControl(Direction, Riga.Prodotto.Qta, UC_Qta.Quantita, 0, "UC")
        If GetGBL_MSG_TOOLTIP_SHOW() Then UC_Qta.ToolTip = GetToolTipDesc("DI_QTA")

        Call BindControl(Direction, Riga.Prodotto.QtaContenitore1, TextCont1, 0, , "DI_CONTENITORE1")
        Call BindControl(Direction, Riga.Prodotto.QtaContenitore2, TextCont2, 0, , "DI_CONTENITORE2")
        Call BindControl(Direction, Riga.Prodotto.QtaContenitore3, TextCont3, 0, , "DI_CONTENITORE3")
        Call BindControl(Direction, Riga.Prodotto.QtaContenitore4, TextCont4, 0, , "DI_CONTENITORE4")
        Call BindControl(Direction, Riga.Prodotto.QtaContenitore5, TextCont5, 0, , "DI_CONTENITORE5")

        Call BindControl(Direction, Riga.Prodotto.Note, TxtNote, 0, , "DI_NOTE")

        ' The description is only copied from the link table on save. Reading never pushes it into
        ' the control.
        If Direction = GlobalIOMode.Writing Then
            Call BindControl(Direction, Riga.Prodotto.DescrArt, LinkTableCodArt, 50)
        End If

    End Sub

    Private Sub BtnCnvCalcolaQtaDaConf_Click(sender As Object, e As RoutedEventArgs)
        Dim CodArt As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
        Dim PzConf As Single = Conv(TextCont1.Text, VariantType.Single, "")

        Dim QCalc As GEA_Quantita = Gea.CalcolaQtaFromPezziConf(CodArt, PzConf)
        ' A computed quantity of 0 counts as no result and leaves both quantity inputs as they
        ' were.
        If QCalc.Qta = 0 Then Exit Sub

        UC_Qta.QuantityInput.Text = Conv(QCalc.Qta, VariantType.String, "")
        UC_Qta.SizeColorInput.Text = Conv(QCalc.Qta_TC, VariantType.String, "")
    End Sub

    Sub SettaControlQta(ByVal CodiceArticolo As String)
        Call UC_Qta.SetControl("Quantità", True, CodiceArticolo, "", "")
    End Sub

    Sub CodArtChanged(ByVal Cod As String, ByVal DR As DataRow)
        ' This check applies only when GBL_MINCAR_MAGA is positive. With a value of 3, "AB"
        ' returns early and "ABC" goes on, while 0 turns the check off.
        If 0 < GBL_MINCAR_MAGA And Cod.Length < GBL_MINCAR_MAGA Then Exit Sub

        Dim MagaRead As MagaRead = GetMagaRead(Cod)
        ' For an unknown code, the quantity control keeps the setup of the previous article.
        If Not MagaRead.Exist Then Exit Sub

        Call SettaControlQta(Cod)

        ' The unit is applied after SettaControlQta has re-initialised the control for the new
        ' code.
        Call UC_Qta.SetUnMis(MagaRead.UnMis1)

    End Sub

End Class
