''' <summary>
''' Edits one price-list row, keyed by client/supplier or list number, article, variant and
''' currency, in a modal window that reports its outcome through DialogResult. The constructor
''' shapes the form from the key's sales/purchase type, the forced table name and global settings,
''' and the Loaded handler then fills the key controls and the record fields. KeyList is the shared
''' state: AssociaControlliKey writes the key controls back into it, and AssociaControlli,
''' EliminaRecord and the tier dialogs all build from it. That is why save and delete read the key
''' first. Saving asks for confirmation, copies the fields into a Listino and calls Salva, and the
''' window closes only when that succeeds.
''' </summary>
Public Class PriceListWindow

#Region "Dichiarazioni"

    Private KeyList As LormeTo.Listino_Chiave
    Private IsInsert As Boolean
    Private ClsObj As LormeTo.Listino

#End Region

#Region "Inzializzazione"

    ''' <summary>
    ''' Re-enables the key panel that the constructor disables when an existing row is opened.
    ''' </summary>
    Public Sub ModKey()


        PanelKey.IsEnabled = True
    End Sub

    ''' <summary>
    ''' The key is loaded before the record fields so that both are shown together from the key
    ''' passed to the constructor.
    ''' </summary>
    Private Sub LIST01_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.IN_CONTROL)
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.IN_CONTROL)


    End Sub

    Public Sub New(ByVal iKeyList As LormeTo.Listino_Chiave, ByVal iIsInsert As Boolean)

        ' La chiamata è richiesta da Progettazione Windows Form.
        InitializeComponent()

        '' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        Me.KeyList = iKeyList
        Me.IsInsert = iIsInsert

        ClsB_Base.GlobalF35.SetWindow(Me, "Gestione Listino", True, True)


        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)


        Dim eReadOnly As Boolean = False
        ' The form is read-only if the user lacks write permission on this form or the global flag
        ' for updating price lists is off. Both conditions are evaluated, because Or does not
        ' short-circuit.
        If ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.FP_Write) = False Or LormeTo.Gea.GBL_AGGIORNA_LISTINI = False Then
            eReadOnly = True
        End If

        UC_MenuBar.SetControl(IsInsert, New LormeTo.Listino(Nothing, Nothing, #1/1/2000#), False, Nothing, eReadOnly, True, False, eReadOnly)

        ' The menu bar's save, exit and delete events are routed to this window's handlers, so all
        ' closing goes through btnOk_Click, btnCancel_Click or EliminaRecord.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord

        UC_MenuBarPopup.SetControl(False, False, eReadOnly)

        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        CreaBarraMenu()

        'Gestisce il controllo LinkTable per il codice cliente o fornitore
        Dim con As String = "Cliente"
        LabelTipo.Text = "VENDITE"
        ' Purchase lists link the first key field to suppliers and label the form ACQUISTI. Every
        ' other type links it to clients and shows VENDITE.
        If KeyList.Tipo = LormeTo.GEA_TipoListino.Acquisti Then

            con = "Fornitore"
            LabelTipo.Text = "ACQUISTI"
        End If
        GarroNor.ALRINO.SetLinkTables(LinkTableCliFor, LormeTo.GEA_SetLinkTable.Anag, con, "", True, True, False)

        'Inserimento articolo
        GarroNor.ALRINO.SetLinkTables(LinkTableCodArt, LormeTo.GEA_SetLinkTable.Magaz, "", "", True, True, False)

        'combo varianti
        LormeTo.Gea.SetComboBox_Variante(ComboVariante)

        'Gestione varianti
        If LormeTo.Gea.GBL_VARIANTI = False Then
            PanelVariante.Visibility = Windows.Visibility.Hidden

        End If

        'Nasconde gli sconti se non inseriti nei dati fissi 
        If LormeTo.Gea.GetGBL_NASCONDI_SCONTO_1() Then
            TextSc1.Visibility = Windows.Visibility.Hidden
        End If
        If LormeTo.Gea.GetGBL_NASCONDI_SCONTO_2() Then
            TextSc2.Visibility = Windows.Visibility.Hidden
        End If
        If LormeTo.Gea.GetGBL_NASCONDI_SCONTO_3() Then
            TextSc3.Visibility = Windows.Visibility.Hidden
        End If

        'combo divise
        LormeTo.Gea.SetComboBox_Divisa(ComboDivisa)

        'Dati per l'inserimento del listino a seconda del tipo primario di cliente o fornitore
        If KeyList.ForceTableName = "LS_PREF" Then
            LabelNumLis.Visibility = Windows.Visibility.Hidden
            TextNumLis.Visibility = Windows.Visibility.Hidden
        Else
            LinkTableCliFor.Visibility = Windows.Visibility.Hidden
        End If


        ' The quantity-tier text box stays disabled in every case. Its text changes only through
        ' the dialog opened by BtnInsList_PrzXQta_Click.
        PanelPRZXQTA.Visibility = Windows.Visibility.Hidden
        TextPRZXQTA.IsEnabled = False

        PanelProvv.Visibility = Windows.Visibility.Hidden
        ' The commission fields appear only for sales lists, and only when commissions are enabled
        ' globally.
        If KeyList.Tipo = LormeTo.GEA_TipoListino.Vendite Then
            If LormeTo.Gea.GetGBL_PROVVIGIONI() Then
                PanelProvv.Visibility = Windows.Visibility.Visible
            End If
        End If

        If LormeTo.Gea.GetGBL_LISTINI_SCAGLIONI() Then
            PanelPRZXQTA.Visibility = Windows.Visibility.Visible
        End If

        ' On an existing row the key cannot be edited unless ModKey is called.
        If iIsInsert = False Then Me.PanelKey.IsEnabled = False

        DataUltMod.IsEnabled = False


    End Sub

    Public Sub CodCliforChanged(ByVal Cod As String, ByVal DR As DataRow)

    End Sub
#End Region

#Region "Barra Menu"

    Public Sub CreaBarraMenu()

        ' The common-conditions menu is added only for non-purchase lists, and only when the user
        ' has write permission.
        If KeyList.Tipo = LormeTo.GEA_TipoListino.Acquisti Then Exit Sub
        If ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.FP_Write) = False Then Exit Sub

        Dim MenuVarie As System.Windows.Controls.MenuItem = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Condizioni Comuni", Nothing, "", "Definisce valori validi per tutti i listini (orizzontali) se non diversamente definito nel singolo listino", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None)

        MenuVarie.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Prezzi Vendita a scaglioni di Quantità", AddressOf ScaglionePrzXQta_Generico, "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))
        MenuVarie.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Provvigioni a scaglioni di Sconto", AddressOf ScaglioneProvvXSconti, "", "", Nothing, Nothing, "", System.Windows.Input.ModifierKeys.None, System.Windows.Input.Key.None))

        UC_MenuBar.AddMenu(MenuVarie)

    End Sub

#End Region

#Region "CallBack Associa Controlli"

    Public Sub AssociaControlliKey(ByVal Direction As ClsB_Base.Global.GlobalIOMode)

        ' Key controls are always filled on load, but they are read back only for a new row. When
        ' an existing row is saved or deleted, KeyList keeps the key it was opened with.
        Dim eSet As Boolean = (Direction = ClsB_Base.Global.GlobalIOMode.IN_CONTROL Or IsInsert = True)

        If eSet = True Then


            Dim DBKey As New LormeTo.Listino(Nothing, Nothing, #1/1/2000#)
            DBKey.Table = KeyList.ForceTableName
            DBKey.SetDefaultListaChiavi()

            ' This mirrors the constructor's visibility choice: for LS_PREF the client/supplier
            ' code comes from the link control, otherwise it comes from the list-number box.
            If KeyList.ForceTableName = "LS_PREF" Then
                ClsB_Base.Global.BindControl(Direction, KeyList.CliFor, LinkTableCliFor, 5, "", "LS_CLIFOR")
            Else
                ClsB_Base.Global.BindControl(Direction, KeyList.CliFor, TextNumLis, 0, "", "LS_NUMLIS")
            End If

            ClsB_Base.Global.BindControl(Direction, KeyList.CodArt, LinkTableCodArt, 18, "", "LS_CODART")

            ClsB_Base.Global.BindControl(Direction, KeyList.Var, ComboVariante, 4, "", "LS_VAR")

            ClsB_Base.Global.BindControl(Direction, KeyList.Valuta, ComboDivisa, 4, "", "LS_VALUTA")


        End If


    End Sub


    Public Function AssociaControlli(ByVal Direction As ClsB_Base.Global.GlobalIOMode) As Boolean

        ' The record object is built from the current KeyList, which is why btnOk_Click refreshes
        ' the key before calling this.
        Dim ObjClass As New LormeTo.Listino(KeyList, Nothing, #1/1/2000#)

        If Direction = ClsB_Base.Global.GlobalIOMode.OUT_CONTROL Then

            Dim str As String = ClsB_Base.Global.Traduci("Si vuole salvare la registrazione ?", ClsB_Base.Global.GlobalLanguage.IT, True, True, False)

            ' For a new row whose key already exists, the plain save question is replaced by an
            ' overwrite warning. Answering Yes saves over the existing row.
            If IsInsert Then
                If ObjClass.Exist Then
                    str = ""
                    str += ClsB_Base.Global.Traduci("Attenzione !!", ClsB_Base.Global.GlobalLanguage.IT, True, True, False) & " " & ClsB_Base.Global.Traduci("Esiste già una registrazione con lo stesso codice o chiave", ClsB_Base.Global.GlobalLanguage.IT, True, True, False) & vbCrLf
                    str += ClsB_Base.Global.Traduci("Si vuole sovrascrivere ?", ClsB_Base.Global.GlobalLanguage.IT, True, True, False)
                End If
            End If

            If ClsB_Base.GlobalF35.Wpf_MessageBox(str, "Gestione Listino", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, CType(256, System.Windows.MessageBoxResult), False, False) = System.Windows.Forms.DialogResult.Yes Then
            Else
                ' If the user does not answer Yes, nothing is bound or saved. btnOk_Click then
                ' returns without setting DialogResult, so the window stays open.
                Return False
            End If

        End If

        ClsB_Base.Global.BindControl(Direction, ObjClass.Pre.Prezzo, TextPrezzo, 0, "", "LS_PREZZO")
        ClsB_Base.Global.BindControl(Direction, ObjClass.Pre.Sc1, TextSc1, 0, "", "LS_SC1")
        ClsB_Base.Global.BindControl(Direction, ObjClass.Pre.Sc2, TextSc2, 0, "", "LS_SC2")
        ClsB_Base.Global.BindControl(Direction, ObjClass.Pre.Sc3, TextSc3, 0, "", "LS_SC3")
        ClsB_Base.Global.BindControl(Direction, ObjClass.Pre.ProvvAg, TextProvvAg, 0, "", "LS_PROVVAG")
        ClsB_Base.Global.BindControl(Direction, ObjClass.Pre.ProvvSub, TextProvvSub, 0, "", "LS_PROVVSUB")
        ClsB_Base.Global.BindControl(Direction, ObjClass.PrzXQTA, TextPRZXQTA, 0, "", "LS_PRZXQTA")

        ClsB_Base.Global.BindControl(Direction, ObjClass.DesAgg, TextDesAgg, 0, "", "Descrizione Aggiuntiva" & vbCrLf & "Descrizione che compare sui documenti successivamente a quella indicata nella scheda dell'articolo" & vbCrLf & "Da utilizzare per descrizioni personalizzate da comunicare a clienti/fornitori")

        'Gestione note articolo
        ClsB_Base.Global.BindControl(Direction, ObjClass.Note, TextNote, 0, "", "LS_NOTE")


        ' History and last-modified date are only displayed and are never copied back into the
        ' object before Salva.
        If Direction = ClsB_Base.Global.GlobalIOMode.IN_CONTROL Then

            ClsB_Base.Global.BindControl(Direction, ObjClass.Storico, TextStorico, 0, "", "LS_STORICO")
            ClsB_Base.Global.BindControl(Direction, ObjClass.DataUltMod, DataUltMod, 0, "", "LS_DATAULT")

        End If

        If Direction = ClsB_Base.Global.GlobalIOMode.OUT_CONTROL Then

            ' Any positive error number counts as a failed save, so the window stays open. Zero or
            ' a negative value falls through to success.
            Dim ErrNum As Integer = ObjClass.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing)

            If ErrNum > 0 Then
                Return False
            End If
        End If

        'se tutto va bene metto l'oggetto nella barra
        UC_MenuBar.SetClsLink(ObjClass)

        Return True
    End Function

#End Region

#Region "Delete"

    Public Sub EliminaRecord()

        ' The key is refreshed from the controls first. For an existing row this leaves KeyList
        ' unchanged.
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.OUT_CONTROL)

        Dim ObjClass As New LormeTo.Listino(KeyList, Nothing, #1/1/2000#)

        Dim ErrNum As Integer = ObjClass.Elimina(Nothing)
        ' On a positive error number the error is shown and the window stays open. Otherwise
        ' DialogResult True closes it.
        If ErrNum > 0 Then
            ObjClass.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If

    End Sub
#End Region

#Region "CallBack"

    Public Sub ScaglioneProvvXSconti(ByVal sender As Object, ByVal e As EventArgs)

        Try

            ' KeyList is written from the controls only on save or delete. An article code typed
            ' but not yet saved is therefore not seen here, and an empty code stops the action
            ' with a request to save the base list first.
            Dim Codice As String = ClsB_Base.Global.Conv(Me.KeyList.CodArt, VariantType.String, "")
            Dim Variante As String = ClsB_Base.Global.Conv(Me.KeyList.Var, VariantType.String, "")

            If Codice = "" Then
                ClsB_Base.Global.Messaggio("E' necessario salvare prima il listino base", "", True, False, False)
                Exit Sub
            End If

            ' The window is dimmed while the modal tier dialog is open and restored when
            ' ShowDialog returns.
            Me.Opacity = 0.5

            Dim frmScagli_WPF As New CommissionTierWindow

            frmScagli_WPF.Owner = Me
            frmScagli_WPF.CodArt = ClsB_Base.Global.Conv(Codice, VariantType.String, "")
            frmScagli_WPF.Var = ClsB_Base.Global.Conv(Variante, VariantType.String, "")

            frmScagli_WPF.ShowDialog()

            Me.Opacity = 1

        Catch ex As Exception

            ' Any exception while opening the dialog is reported with the same fixed message.
            ClsB_Base.Global.Messaggio("Selezionare la riga", "", True, False, False)

        End Try


    End Sub


    ''' <summary>
    ''' Works like ScaglioneProvvXSconti, but also passes the currency to the price-tier dialog.
    ''' </summary>
    Public Sub ScaglionePrzXQta_Generico(ByVal sender As Object, ByVal e As EventArgs)

        Try

            Dim Codice As String = ClsB_Base.Global.Conv(Me.KeyList.CodArt, VariantType.String, "")
            Dim Variante As String = ClsB_Base.Global.Conv(Me.KeyList.Var, VariantType.String, "")
            Dim Valuta As String = ClsB_Base.Global.Conv(Me.KeyList.Valuta, VariantType.String, "")

            If Codice = "" Then
                ClsB_Base.Global.Messaggio("E' necessario salvare prima il listino base", "", True, False, False)
                Exit Sub
            End If

            Me.Opacity = 0.5

            Dim frmScagli_WPF As New PriceBreakListWindow

            frmScagli_WPF.Owner = Me
            frmScagli_WPF.CodArt = Codice
            frmScagli_WPF.Var = Variante
            frmScagli_WPF.Valuta = Valuta

            frmScagli_WPF.ShowDialog()

            Me.Opacity = 1

        Catch ex As Exception

            ClsB_Base.Global.Messaggio("Selezionare la riga", "", True, False, False)

        End Try


    End Sub

#End Region

#Region "CallBack"

    Private Sub btnCancel_Click()

        Me.DialogResult = False

    End Sub

    Private Sub btnOk_Click()

        ' The window is disabled during the confirmation prompt and the save, and its previous
        ' enabled state is restored afterwards. The key is read before the record because
        ' AssociaControlli builds its object from KeyList.
        Dim StatoWindow As Boolean = Me.IsEnabled
        Me.IsEnabled = False
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.OUT_CONTROL)
        Dim eAss As Boolean = AssociaControlli(ClsB_Base.Global.GlobalIOMode.OUT_CONTROL)
        Me.IsEnabled = StatoWindow

        If eAss = False Then Exit Sub

        ' Setting DialogResult closes the modal window and tells the caller the save succeeded.
        Me.DialogResult = True

    End Sub

#End Region

    ''' <summary>
    ''' Unlike the menu actions, this does not require a saved article code.
    ''' </summary>
    Private Sub BtnInsList_PrzXQta_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnInsList_PrzXQta.Click
        'apertura della window per l'inserimento degli scaglioni di quantità con prezzi diversi dal prezzo di listino.

        Try

            Dim Codice As String = ClsB_Base.Global.Conv(Me.KeyList.CodArt, VariantType.String, "")
            Dim Variante As String = ClsB_Base.Global.Conv(Me.KeyList.Var, VariantType.String, "")
            Dim Valuta As String = ClsB_Base.Global.Conv(Me.KeyList.Valuta, VariantType.String, "")

            Me.Opacity = 0.5

            Dim frmScagli_WPF As New QuantityPriceWindow

            frmScagli_WPF.Owner = Me
            frmScagli_WPF.ArticleCode = Codice
            frmScagli_WPF.Var = Variante
            frmScagli_WPF.Valuta = Valuta
            ' The current tier text is handed to the dialog and read back after it closes, however
            ' it was closed. The new text reaches the record only on the next save, through the
            ' LS_PRZXQTA binding.
            frmScagli_WPF.PriceTiersText = TextPRZXQTA.Text

            frmScagli_WPF.ShowDialog()
            TextPRZXQTA.Text = frmScagli_WPF.PriceTiersText

            Me.Opacity = 1

        Catch ex As Exception

            ClsB_Base.Global.Messaggio("Selezionare la riga", "", True, False, False)

        End Try

    End Sub

    ''' <summary>
    ''' The label is cleared first, so it reads "con IVA" only while the typed list number is one
    ''' that IsListinoIvato reports as VAT-inclusive.
    ''' </summary>
    Private Sub TextNumLis_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TextNumLis.TextChanged
        LabelNLis.Text = ""
        Dim IDListino As Integer = ClsB_Base.Global.Conv(TextNumLis.Text, VariantType.Integer, "")

        If LormeTo.Gea.IsListinoIvato(IDListino) Then
            LabelNLis.Text = "con IVA"
        End If

    End Sub
End Class
