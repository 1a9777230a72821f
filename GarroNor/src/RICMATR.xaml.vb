' Shows a window that lists serial numbers for an article in a warehouse, or equipment registered
' in CRM for a customer, and returns the selected entries through EleMatrSel and DialogResult. The
' caller sets the public fields before the window loads. On load, the window fills in a missing
' customer description, builds the search menu and runs an initial search chosen from IsIntervento
' and Causale. Each search sets the heading label, refills ListMatr and calls DisegnaWindow to lay
' out the list for the current mode. The OK command joins the selected rows into EleMatrSel.
Imports ClsB_Base
Imports DorroVo
Imports ClsB_BaseUC
Imports LormeTo
Imports System.Windows.Controls

Partial Public Class RICMATR

    Public Sub New()
        ' Visual Basic impone chiamate a InitializeComponent.
        InitializeComponent()
        ' Aggiungere le informazioni sul costruttore con uno o più argomenti ad InitializeComponent.
    End Sub

    ''' <summary>
    ''' These fields are read by the Loaded handler and the menu searches, so the caller must set
    ''' them before the window is shown.
    ''' </summary>
    Public CustomerCode As String = ""
    Public CodCli_DESC As String = ""
    Public CodSedeOp As String = ""
    Public ArticleCode As String = ""
    Public CodVar As String = ""
    Public Magaz As String = ""
    ''' <summary>
    ''' If the caller leaves the sales causal in place, the initial search lists sale-account
    ''' serials; any other causal starts with the processing-account search.
    ''' </summary>
    Public Causale As String = Gea.GBL_CAUSALI_VENDITA
    Public IsIntervento As Boolean = False
    Dim EleMatr As New Collection
    ''' <summary>
    ''' Filled only by the OK command, with a CRLF after each selected row; for example, selecting A
    ''' and B gives "A" CRLF "B" CRLF. After Cancel it keeps its previous value.
    ''' </summary>
    Public EleMatrSel As String

    Private Sub RICMATR_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        '********************************
        '* Impostazione della Window
        '********************************
        GlobalF35.SetWindow(Me, "Ricerca Matricole")
        GeaForm.VerificaCodiceIdentificazione()

        UC_MenuBarPopup.SetControl(True, True)

        ' The menu bar's save and exit events are routed to the OK and Cancel handlers.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        ListMatr.Focus()

        ' The description is looked up only when a code is given and no description was supplied,
        ' so a description passed by the caller is kept; the CRM heading uses it.
        If Conv(CustomerCode) <> "" And Conv(CodCli_DESC) = "" Then
            Dim Clifor As New AnagRead(CustomerCode)
            CodCli_DESC = Conv(Clifor.DatiAnag.RagSoc)
        End If

        CreaBarraMenu()

        If IsIntervento Then
            NuovaRicercaAssetCRM()
        Else
            If Causale = Gea.GBL_CAUSALI_VENDITA Then
                NuovaRicercaVendita()
            Else
                NuovaRicercaProvDaCodCli()
            End If
        End If


    End Sub

    Public Sub CaricaElencoMatricole()
        ' Warehouse lists allow multiple selection, while the CRM lists switch to single
        ' selection.
        ListMatr.SelectionMode = SelectionMode.Multiple
        ListMatr.Items.Clear()
        Dim Movim As New MovimentoMagazzino
        ' CustomerCode acts as a filter here, which is why the sale and all-serials searches swap
        ' it out temporarily.
        EleMatr = Movim.GeneraElencoMatricoleDisponibili(Magaz, ArticleCode, CodVar, CustomerCode)
        For Each ele As String In EleMatr
            ListMatr.Items.Add(ele)
        Next
        DisegnaWindow()
    End Sub

    Public Sub NuovaRicercaProvDaCodCli()
        Dim Mag As New MagaRead(ArticleCode)

        LabelDescri.Text = Mag.Descri & " (" & Conv(ArticleCode) & ") c/Lavorazione in " & Conv(Magaz)
        CaricaElencoMatricole()
    End Sub
    Public Sub NuovaRicercaVendita()
        Dim Mag As New MagaRead(ArticleCode)

        LabelDescri.Text = Mag.Descri & " (" & Conv(ArticleCode) & ") disponibili c/vendita in " & Conv(Magaz)
        Dim SiCodCli As String = CustomerCode
        ' The literal "VENDITA" is passed as the customer code to request sale-account serials;
        ' the real code is restored afterwards so later searches and the CRM lookups use it.
        CustomerCode = "VENDITA"
        CaricaElencoMatricole()
        CustomerCode = SiCodCli
    End Sub

    Public Sub NuovaRicercaTutte()
        Dim Mag As New MagaRead(ArticleCode)

        LabelDescri.Text = Mag.Descri & " (" & Conv(ArticleCode) & ") in " & Conv(Magaz) & " (c/vendita e c/Lavorazione)"
        Dim SiCodCli As String = CustomerCode
        ' An empty customer code is passed for this search, and the real code is restored
        ' afterwards.
        CustomerCode = ""
        CaricaElencoMatricole()
        CustomerCode = SiCodCli
    End Sub

    Public Sub NuovaRicercaAssetCompCRM()
        CaricaAttrezzaturaCRM(True)
    End Sub
    Public Sub NuovaRicercaAssetCRM()
        CaricaAttrezzaturaCRM(False)
    End Sub
    Public Sub CaricaAttrezzaturaCRM(ByVal AncheComponenti As Boolean)

        ' In intervention mode, or when no article is set, the heading is generic instead of
        ' naming an article.
        If IsIntervento Or Conv(ArticleCode) = "" Then
            LabelDescri.Text = "Attrezzatura "
            If AncheComponenti Then LabelDescri.Text &= " e componenti "
        Else
            Dim Mag As New MagaRead(ArticleCode)
            LabelDescri.Text = Mag.Descri & " (" & Conv(ArticleCode) & ") "
        End If
        LabelDescri.Text &= "presso " & Conv(CodCli_DESC) & " (" & Conv(CustomerCode) & ") "
        ListMatr.SelectionMode = SelectionMode.Single
        ListMatr.Items.Clear()

        Dim Chiave As New CRM_Equipment_Chiave
        ' The key starts from default values and gets only the customer, with an empty serial, so
        ' the object serves as the source for the customer's equipment list.
        Chiave = Chiave.GetKeyDefaultValue
        Chiave.CliFor = Conv(CustomerCode)
        Chiave.Matricola = Conv("")
        Dim CRM_Arti As CRM_Equipment = New CRM_Equipment(Chiave)
        Dim ArtToSearch As String = ArticleCode
        ' In intervention mode the article filter is dropped, so equipment is listed regardless of
        ' article.
        If IsIntervento Then ArtToSearch = ""

        EleMatr = CRM_Arti.GeneraElencoMatricoleDisponibili(ArtToSearch, CustomerCode, CodSedeOp, AncheComponenti)
        For Each EM As String In EleMatr
            ListMatr.Items.Add(EM)
        Next
        DisegnaWindow()
    End Sub
    Public Sub DisegnaWindow()
        ' Intervention mode shortens the list from 170 to 120 to make room for the asset detail
        ' label; otherwise that label is hidden but still takes its layout space.
        If IsIntervento Then
            ListMatr.Height = 120
            LabelDescriAsset.Text = ""
            LabelDescriAsset.Visibility = Windows.Visibility.Visible
        Else
            ListMatr.Height = 170
            LabelDescriAsset.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' The menu is built once at load time, so the customer-dependent entries depend on
    ''' CustomerCode at that moment.
    ''' </summary>
    Public Sub CreaBarraMenu()

        Dim MainMenu As MenuItem = Global.ClsB_Base.GlobalF35.Wpf_SetMenuItem("Ricerca", Nothing)

        MainMenu.Items.Add(Global.ClsB_Base.GlobalF35.Wpf_SetMenuItem("Solo le Matricole in C/Vendita", Sub() NuovaRicercaVendita()))

        If Conv(CustomerCode) <> "" Then
            MainMenu.Items.Add(Global.ClsB_Base.GlobalF35.Wpf_SetMenuItem("Solo le Matricole in C/Lavorazione provenienti dal Cliente/Fornitore", Sub() NuovaRicercaProvDaCodCli()))
        End If

        MainMenu.Items.Add(Global.ClsB_Base.GlobalF35.Wpf_SetMenuItem("Tutte le Matricole a Magazzino", Sub() NuovaRicercaTutte(), "MineLia.png"))

        If Conv(CustomerCode) <> "" Then
            MainMenu.Items.Add(Global.ClsB_Base.GlobalF35.Wpf_SetMenuItem("Attrezzatura del Cliente/Fornitore (CRM)", Sub() NuovaRicercaAssetCRM()))
            MainMenu.Items.Add(Global.ClsB_Base.GlobalF35.Wpf_SetMenuItem("Attrezzatura e Componenti del Cliente/Fornitore (CRM)", Sub() NuovaRicercaAssetCompCRM(), "JALNOREN.png"))
        End If

        MenuPrinc.Items.Add(MainMenu)

    End Sub

    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub
    Private Sub btnOk_Click()
        Wait(0.1F)
        EleMatrSel = ""
        ' Selected items are appended in the order the list reports them.
        For Each ele As String In ListMatr.SelectedItems
            EleMatrSel &= ele & vbCrLf
        Next
        DialogResult = True
    End Sub

    Private Sub ListMatr_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListMatr.SelectionChanged
        ' Asset details are shown only in intervention mode; clearing the label first leaves it
        ' empty when the selected serial has no CRM record.
        If IsIntervento Then

            LabelDescriAsset.Text = ""
            Dim Matri As String = CStr(ListMatr.SelectedValue)

            Dim Chiave As New CRM_Equipment_Chiave
            Chiave = Chiave.GetKeyDefaultValue
            Chiave.CliFor = Conv(CustomerCode)
            Chiave.Matricola = Conv(Matri)
            Dim Arti As New CRM_Equipment(Chiave)

            If Arti.Exist Then
                Dim TestoGar As String = ""
                Dim Mag As New MagaRead(Conv(Arti.CodArt))
                TestoGar &= Conv(Mag.Descri) & " (" & Conv(Arti.CodArt) & ") "
                TestoGar &= vbCrLf
                ' A warranty expiry date later than now shows both expiry dates. Otherwise "IN
                ' ASSISTENZA" appears only if the service flag is set, and nothing is shown if it
                ' is not.
                If Conv(Arti.Garanzia_DataScad, VariantType.Date) > Now Then
                    TestoGar &= "Data Scadenza Garanzia : " & Conv(Arti.Garanzia_DataScad) & " (" & Conv(Arti.Garanzia_DataScad_Produttore) & ")"
                Else
                    If Arti.InAssistenza Then
                        TestoGar &= "IN ASSISTENZA"
                    End If
                End If
                TestoGar &= vbCrLf
                If Arti.ControlloPeriodico Then
                    TestoGar &= "Data Prossimo Controllo Periodico : " & Conv(Arti.Controllo_DataScad) & vbCrLf
                End If
                TestoGar &= vbCrLf
                LabelDescriAsset.Text = TestoGar


            End If
        End If

    End Sub

    Private Sub RICMATR_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' Pressing the left button anywhere on the window lets the user drag it.
        Me.DragMove()
    End Sub

End Class
