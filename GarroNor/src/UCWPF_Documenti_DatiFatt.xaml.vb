' Fills a document's billing fields (payment terms, bank, agents, language, bill grouping, VAT
' rate and exemption, currency, discount) from the customer or supplier record whenever the linked
' customer/supplier code changes. Edits are reported back to the hosting window through events.
' The host calls SetControl or SetControl_LT once after construction: that sets IsCliente,
' subscribes CambioCliForFat to the code-change source, loads the combo and radio lists, and hides
' the controls that do not apply. The host can set EventDisabled while it fills fields itself so
' the handlers stay quiet. The wrapper properties expose the XAML-named controls to the host under
' alternative names.
Imports System
Imports System.Xaml
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Interop
Imports System.Runtime.InteropServices
Imports System.Data

Imports ClsB_Base
Imports LormeTo

Partial Public Class UCWPF_Documenti_DatiFatt
    Inherits UserControl

    ''' <summary>
    ''' Checked by CambioCliForFat (which then skips the whole method), by every text-changed
    ''' handler, and by ComboPagam_SelectionChanged (only before it raises PagamChanged).
    ''' ComboProgetto_SelectionChanged ignores it.
    ''' </summary>
    Public EventDisabled As Boolean = False


    ''' <summary>
    ''' Raised at the end of CambioCliForFat with the code it received, also when no full record was
    ''' found for that code.
    ''' </summary>
    Public Delegate Sub CodCliForFatChangedEventHandler(ByVal NewCod As String)
    Public Event CodCliForFatChanged As CodCliForFatChangedEventHandler
    ''' <summary>
    ''' Raised by the transport, packing, collection, assembly, extra-discount and VAT-rate text
    ''' boxes so the host can recompute totals.
    ''' </summary>
    Public Delegate Sub SpeseChangedEventHandler()
    Public Event SpeseChanged As SpeseChangedEventHandler
    ''' <summary>
    ''' Raised after the payment selection changes and the due-dates layout has been updated.
    ''' </summary>
    Public Delegate Sub PagamChangedEventHandler()
    Public Event PagamChanged As PagamChangedEventHandler
    ''' <summary>
    ''' Raised on every project selection change, including when nothing is selected, in which case
    ''' the argument is "".
    ''' </summary>
    Public Delegate Sub ProgettoChangedEventHandler(ByVal NewCod As String)
    Public Event ProgettoChanged As ProgettoChangedEventHandler

    Public Sub New()
        ' Chiamata richiesta da Progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
    End Sub

    'FUNZIONI UC RIMASTE IDENTICHE A UC STANDARD

    Public Sub SetControl(ByVal UC_Documenti_CliFor1 As UCWPF_Documenti_CliFor)
        ' IsCliente must be set before SetControlContinua, because that method hides the agent,
        ' language and grouping controls when the value is False.
        IsCliente = UC_Documenti_CliFor1.IsCliente

        ' From here on, each code change in the linked control refills this panel through
        ' CambioCliForFat.
        AddHandler UC_Documenti_CliFor1.CodCliForFattChanged, AddressOf CambioCliForFat

        SetControlContinua()
    End Sub
    ''' <summary>
    ''' Same as SetControl, but the code source is a link table. The CodChanged handler ignores the
    ''' DataRow and passes only the code on. With IsCli omitted the panel takes the supplier layout.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub SetControl_LT(ByVal LinkTable_CliFor As ClsB_BaseUC.UCWPF_LinkTable, Optional ByVal IsCli As Boolean = False)
        IsCliente = IsCli

        AddHandler LinkTable_CliFor.CodChanged, AddressOf CambioCliForFat_LT

        SetControlContinua()
    End Sub

    ''' <summary>
    ''' Loads every list before any record is applied. CambioCliForFat selects values with
    ''' SetComboBox_Value, so the combos need their items first.
    ''' </summary>
    Private Sub SetControlContinua()


        SetComboBox_Pagamento(Me.ComboPagam)
        ' The agent, sub-agent and segnalatore combos are all filled from the same agent typology
        ' list with the same argument.
        SetComboBox_CliFor(Me.ComboAgente, GetGBL_LISTE_TIPOLOGIAANAG_AGENTE, 0)
        SetComboBox_CliFor(Me.ComboSubAgente, GetGBL_LISTE_TIPOLOGIAANAG_AGENTE, 0)
        SetComboBox_CliFor(Me.ComboSegnalatore, GetGBL_LISTE_TIPOLOGIAANAG_AGENTE, 0)
        SetComboBox_Divisa(Me.ComboDivisa)
        SetComboBox_Esenzione(Me.ComboEsenz)
        SetComboBox_Progetto(Me.ComboProgetto)

        SetRadioButton_Lingua(Me.SuperRadioButton_Lingua)
        SetRadioButton_RaggrBolle(Me.SuperRadioButton_RaggrBolle)

        ' The due-dates box starts disabled and hidden, and its button hidden. Only
        ' ComboPagam_SelectionChanged makes them visible, and only for an agreed-terms payment in
        ' one of two named windows.
        Me.TextScadenze.IsEnabled = False
        Me.BtnInsList_Scadenze.Visibility = Windows.Visibility.Hidden
        Me.TextScadenze.Visibility = Windows.Visibility.Hidden

        ' Supplier documents have no agents, language or bill grouping. The supplier branch of
        ' CambioCliForFat never fills these controls either.
        If IsCliente = False Then
            Me.PanelAgenti.Visibility = Windows.Visibility.Hidden
            Me.SuperRadioButton_Lingua.Visibility = Windows.Visibility.Hidden
            Me.SuperRadioButton_RaggrBolle.Visibility = Windows.Visibility.Hidden
        End If

    End Sub


    'la aggiungo qui: sono tutte funzioni comuni alla versione orginale della docuemnti
    Public Sub CambioCliForFat_LT(ByVal NewCode As String, ByVal DR As DataRow)
        Dim AR As AnagRead
        Dim DR_ANAG As Anag

        CambioCliForFat(NewCode)

        ' lo evento è generico ed è gestito nella UC di testata (Txt_Agente e Txt_SubAgente)

    End Sub
    ''' <summary>
    ''' Looks up the code twice: GetAnagRead only gates on existence, and GetAnag supplies the
    ''' values copied into the fields. Customers and suppliers read different payment, exemption and
    ''' currency columns.
    ''' </summary>
    Public Sub CambioCliForFat(ByVal NewCode As String)
        Dim AR As AnagRead
        Dim DR_ANAG As Anag
        Dim TmpSingle As Single
        Dim TmpStr As String

        ' While the host has events disabled, a code change leaves every field as it was and
        ' raises nothing.
        If EventDisabled Then Exit Sub

        ' A partially typed code is ignored. For example, with GBL_MINCAR_ANAG = 3 the code "AB"
        ' (length 2) exits here. A minimum of 0 turns the check off.
        If GBL_MINCAR_ANAG > 0 And NewCode.Length < GBL_MINCAR_ANAG Then Exit Sub

        ' An unknown code exits without raising CodCliForFatChanged, so the host is only notified
        ' for codes that exist.
        AR = GetAnagRead(NewCode)
        If AR.Exist = False Then Exit Sub



        DR_ANAG = GetAnag(NewCode)

        ' If the read succeeded but the full record is missing, no field is touched and the event
        ' below is still raised.
        If DR_ANAG.Exist Then
            If IsCliente Then
                'Condizioni di pagamento
                SetComboBox_Value(Me.Combo_Pagam, DR_ANAG.Pagam)
                'Banca d'Appoggio
                Me.TxtBancaAppoggio.Text = DR_ANAG.BANCAAPP.Banca
                Me.TxtIBAN.Text = DR_ANAG.BANCAAPP.IBAN
                Me.TxtBIC.Text = DR_ANAG.BANCAAPP.BIC
                'Agente
                SetComboBox_Value(Me.ComboAgente, DR_ANAG.Agente)
                SetComboBox_Value(Me.ComboSubAgente, DR_ANAG.SubAgente)
                'Lingua
                Me.SuperRadioButton_Lingua.SelectedIndex = DR_ANAG.Lingua
                Me.SuperRadioButton_RaggrBolle.SelectedIndex = DR_ANAG.RAGGRBOLLE
                'Percentuale IVA
                TmpSingle = DR_ANAG.PercIva
                TmpStr = DR_ANAG.Esenz
                ' Fallback to global defaults. If the customer's VAT rate converts to 0 and the
                ' global rate for active invoices is not 0, the global rate is used. For example,
                ' stored 0 and global 22 put "22" in the box. A non-zero stored rate is always
                ' kept.
                If Conv(TmpSingle, VariantType.Single, "") = 0 And Conv(GetGBL_PERCIVA_SUFATTUREATTIVE, VariantType.Single, "") <> 0 Then
                    TmpSingle = Conv(GetGBL_PERCIVA_SUFATTUREATTIVE, VariantType.Single, "")
                End If
                ' In the same way, an empty exemption code is replaced by the global one when that
                ' is not empty.
                If Conv(TmpStr, VariantType.String, "") = "" And Conv(GetGBL_ESENZ_SUFATTUREATTIVE, VariantType.String, "") <> "" Then
                    TmpStr = Conv(GetGBL_ESENZ_SUFATTUREATTIVE, VariantType.String, "")
                End If
                ' Setting this text fires Txt_PercIVA_TextChanged, so filling from the record
                ' raises SpeseChanged unless EventDisabled is set. The discount box does the same.
                Me.TxtPercIVA.Text = TmpSingle
                SetComboBox_Value(Me.ComboEsenz, TmpStr)
                'Valuta
                SetComboBox_Value(Me.ComboDivisa, DR_ANAG.VALUTA)
                'Sconto Standard
                Me.TxtScontoAgg.Text = DR_ANAG.SCONTOBASE
            Else
                'Condizioni di pagamento
                SetComboBox_Value(Me.Combo_Pagam, DR_ANAG.Pagam_F)
                'Banca d'Appoggio
                Me.TxtBancaAppoggio.Text = DR_ANAG.BANCAAPP.Banca
                Me.TxtIBAN.Text = DR_ANAG.BANCAAPP.IBAN
                Me.TxtBIC.Text = DR_ANAG.BANCAAPP.BIC
                'Percentuale IVA
                Me.TxtPercIVA.Text = DR_ANAG.PercIva
                SetComboBox_Value(Me.ComboEsenz, DR_ANAG.Esenz_F)
                'Valuta
                SetComboBox_Value(Me.ComboDivisa, DR_ANAG.VALUTA_F)
                'Sconto Standard
                Me.TxtScontoAgg.Text = DR_ANAG.SCONTOBASE
            End If
        End If

        ' Raised after all fields are filled, so listeners see the panel already updated for the
        ' new code.
        RaiseEvent CodCliForFatChanged(NewCode)

    End Sub
    Private Sub ComboProgetto_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboProgetto.SelectionChanged
        Dim StrScelta As String = ""

        ' When nothing is selected, reading SelectedValue.Value throws. The exception is swallowed
        ' and StrScelta stays "".
        Try
            StrScelta = Conv(ComboProgetto.SelectedValue.Value, VariantType.String, "")
        Catch ex As Exception

        End Try

        RaiseEvent ProgettoChanged(StrScelta)

    End Sub
    ''' <summary>
    ''' Updates the due-dates layout for the chosen payment, then notifies the host. The layout
    ''' update runs even while EventDisabled is set, so loading a document still shows the right
    ''' controls.
    ''' </summary>
    Private Sub ComboPagam_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboPagam.SelectionChanged
        Dim StrScelta As String = ""
        Dim SonoFattAtt As Boolean, SonoFattPass As Boolean
        Dim WINDOW As Windows.Window


        Try
            StrScelta = Conv(ComboPagam.SelectedValue.Value, VariantType.String, "")
        Catch ex As Exception

        End Try

        SonoFattAtt = False
        SonoFattPass = False

        ' The window name decides which branch applies. For an agreed-terms payment, FATT01_WPF
        ' and FORN01_WPF enable due-date entry, and any other window only gets an explanatory
        ' message.
        WINDOW = ClsB_Base.GetWindow(Me)

        'FATTATT
        If IsPagamentoComeConvenuto(UCase(StrScelta)) Then
            If WINDOW.Name = "FATT01_WPF" Or WINDOW.Name = "FORN01_WPF" Then
                SonoFattAtt = True
            Else
                SonoFattPass = True
            End If
        End If

        ' The label height switches between 15, which leaves room for the button and box, and 90,
        ' which gives the message its space. Any payment that is not agreed-terms clears the label
        ' and hides both controls.
        If SonoFattAtt Then
            Me.Label_Scadenze.Text = "Scadenze"
            Me.Label_Scadenze.Height = 15
            Me.BtnInsList_Scadenze.Visibility = Windows.Visibility.Visible
            Me.TxtScadenze.Visibility = Windows.Visibility.Visible
        Else
            If SonoFattPass Then
                Me.Label_Scadenze.Text = "La gestione delle scadenze convenute è prevista solo nelle fatture"
            Else
                Me.Label_Scadenze.Text = ""
            End If
            Me.Label_Scadenze.Height = 90
            Me.BtnInsList_Scadenze.Visibility = Windows.Visibility.Hidden
            Me.TxtScadenze.Visibility = Windows.Visibility.Hidden
        End If


        If EventDisabled Then Exit Sub

        RaiseEvent PagamChanged()
    End Sub
    ''' <summary>
    ''' Only the EventDisabled check runs here. No event is raised, so editing the advance paid does
    ''' not notify the host.
    ''' </summary>
    Private Sub Txt_AnticipoPagato_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Txt_AnticipoPagato.TextChanged
        If EventDisabled Then Exit Sub


    End Sub
    ''' <summary>
    ''' These expense handlers and the discount and VAT ones share one body. Any text change,
    ''' including a programmatic one while EventDisabled is False, raises SpeseChanged.
    ''' </summary>
    Private Sub Txt_SpTrasp_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Txt_SpTrasp.TextChanged
        If EventDisabled Then Exit Sub

        RaiseEvent SpeseChanged()
    End Sub
    Private Sub Txt_SpImb_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Txt_SpImb.TextChanged
        If EventDisabled Then Exit Sub

        RaiseEvent SpeseChanged()
    End Sub
    Private Sub Txt_SpIncasso_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Txt_SpIncasso.TextChanged
        If EventDisabled Then Exit Sub

        RaiseEvent SpeseChanged()
    End Sub
    Private Sub Txt_SpMontaggio_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Txt_SpMontaggio.TextChanged
        If EventDisabled Then Exit Sub

        RaiseEvent SpeseChanged()
    End Sub
    Private Sub Txt_ScontoAgg_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Txt_ScontoAgg.TextChanged
        If EventDisabled Then Exit Sub

        RaiseEvent SpeseChanged()
    End Sub
    Private Sub Txt_PercIVA_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Txt_PercIVA.TextChanged
        If EventDisabled Then Exit Sub

        RaiseEvent SpeseChanged()
    End Sub
    ''' <summary>
    ''' Looks the bank name up from the IBAN typed in TxtIBAN. The wait cursor is shown first and
    ''' DoEvents is called before the search so it can appear.
    ''' </summary>
    Private Sub BtnRicBanca_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnRicBanca.Click
        Dim Banca As String

        Me.Cursor = Input.Cursors.Wait
        DoEvents()
        Banca = ALRINO.RicercaBancaFromIBAN(Me.TxtIBAN.Text, "")
        ' An empty result keeps whatever bank name is already in the box.
        If Banca <> "" Then
            Me.TxtBancaAppoggio.Text = Banca
        End If
        ' Setting the cursor to Nothing returns the control to its inherited cursor.
        Me.Cursor = Nothing
    End Sub


    ''' <summary>
    ''' Chooses between customer and supplier columns in CambioCliForFat and the layout in
    ''' SetControlContinua. It is only set by SetControl or SetControl_LT unless the host assigns it
    ''' directly.
    ''' </summary>
    Public Property IsCliente() As Boolean
        Get
            Return _IsCliente
        End Get
        Set(ByVal value As Boolean)
            _IsCliente = value
        End Set
    End Property
    Private _IsCliente As Boolean
    ''' <summary>
    ''' The order window sets it False. This panel holds no list view of customers/suppliers (its
    ''' lists are the agent combos, which the order still binds and reads), so nothing here reads it.
    ''' </summary>
    Public Property AllowListview_CliFor As Boolean = True
    ''' <summary>
    ''' These wrappers return the XAML-named fields. A setter only replaces the field reference; it
    ''' does not move the control in the visual tree, and the Handles clauses follow the new
    ''' reference.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Property Combo_Segnalatore() As Controls.ComboBox
        Get
            Return Me.ComboSegnalatore
        End Get
        Set(ByVal value As Controls.ComboBox)
            Me.ComboSegnalatore = value
        End Set
    End Property
    <CLSCompliant(False)> _
    Public Property Combo_Agente() As Controls.ComboBox
        Get
            Return Me.ComboAgente
        End Get
        Set(ByVal value As Controls.ComboBox)
            Me.ComboAgente = value
        End Set
    End Property
    <CLSCompliant(False)> _
    Public Property Combo_SubAgente() As Controls.ComboBox
        Get
            Return Me.ComboSubAgente
        End Get
        Set(ByVal value As Controls.ComboBox)
            Me.ComboSubAgente = value
        End Set
    End Property

    <CLSCompliant(False)> _
    Public Property Combo_Divisa() As Controls.ComboBox
        Get
            Return Me.ComboDivisa
        End Get
        Set(ByVal value As Controls.ComboBox)
            Me.ComboDivisa = value
        End Set
    End Property
    <CLSCompliant(False)> _
    Public Property Combo_Progetto() As Controls.ComboBox
        Get
            Return Me.ComboProgetto
        End Get
        Set(ByVal value As Controls.ComboBox)
            Me.ComboProgetto = value
        End Set
    End Property
    <CLSCompliant(False)> _
    Public Property Combo_Esenz() As Controls.ComboBox
        Get
            Return Me.ComboEsenz
        End Get
        Set(ByVal value As Controls.ComboBox)
            Me.ComboEsenz = value
        End Set
    End Property
    <CLSCompliant(False)> _
    Public Property Combo_Pagam() As Controls.ComboBox
        Get
            Return Me.ComboPagam
        End Get
        Set(ByVal value As Controls.ComboBox)
            Me.ComboPagam = value
        End Set
    End Property
    Public Property TxtBancaAppoggio() As Controls.TextBox
        Get
            Return Me.Txt_BancaAppoggio
        End Get
        Set(ByVal value As Controls.TextBox)
            Me.Txt_BancaAppoggio = value
        End Set
    End Property
    Public Property TxtIBAN() As Controls.TextBox
        Get
            Return Me.Txt_IBAN
        End Get
        Set(ByVal value As Controls.TextBox)
            Me.Txt_IBAN = value
        End Set
    End Property
    Public Property TxtBIC() As Controls.TextBox
        Get
            Return Me.Txt_BIC
        End Get
        Set(ByVal value As Controls.TextBox)
            Me.Txt_BIC = value
        End Set
    End Property
    Public Property TxtPercIVA() As Controls.TextBox
        Get
            Return Me.Txt_PercIVA
        End Get
        Set(ByVal value As Controls.TextBox)
            Me.Txt_PercIVA = value
        End Set
    End Property
    Public Property TxtScontoAgg() As Controls.TextBox
        Get
            Return Me.Txt_ScontoAgg
        End Get
        Set(ByVal value As Controls.TextBox)
            Me.Txt_ScontoAgg = value
        End Set
    End Property


    Public Property TxtAnticipoPagato() As Controls.TextBox
        Get
            Return Me.Txt_AnticipoPagato
        End Get
        Set(ByVal value As Controls.TextBox)
            Me.Txt_AnticipoPagato = value
        End Set
    End Property
    Public Property TxtSpImb() As Controls.TextBox
        Get
            Return Me.Txt_SpImb
        End Get
        Set(ByVal value As Controls.TextBox)
            Me.Txt_SpImb = value
        End Set
    End Property
    Public Property TxtSpIncasso() As Controls.TextBox
        Get
            Return Me.Txt_SpIncasso
        End Get
        Set(ByVal value As Controls.TextBox)
            Me.Txt_SpIncasso = value
        End Set
    End Property
    Public Property TxtSpMontaggio() As Controls.TextBox
        Get
            Return Me.Txt_SpMontaggio
        End Get
        Set(ByVal value As Controls.TextBox)
            Me.Txt_SpMontaggio = value
        End Set
    End Property
    Public Property TxtSpTrasp() As Controls.TextBox
        Get
            Return Me.Txt_SpTrasp
        End Get
        Set(ByVal value As Controls.TextBox)
            Me.Txt_SpTrasp = value
        End Set
    End Property
    Public Property TxtPagamConv() As Controls.TextBox
        Get
            Return Me.Txt_PagamConv
        End Get
        Set(ByVal value As Controls.TextBox)
            Me.Txt_PagamConv = value
        End Set
    End Property
    ''' <summary>
    ''' Wraps TextScadenze, the box that holds the due-dates text edited through
    ''' PaymentScheduleWindow.
    ''' </summary>
    Public Property TxtScadenze() As Controls.TextBox
        Get
            Return Me.TextScadenze
        End Get
        Set(ByVal value As Controls.TextBox)
            Me.TextScadenze = value
        End Set
    End Property

    <CLSCompliant(False)> _
    Public Property SuperRadioButton_Lingua() As ClsB_BaseUC.UCWPF_RadioButton
        Get
            Return Me.Super_RadioButton_Lingua
        End Get
        Set(ByVal value As ClsB_BaseUC.UCWPF_RadioButton)
            Me.Super_RadioButton_Lingua = value
        End Set
    End Property
    <CLSCompliant(False)> _
    Public Property PanelIBAN() As Controls.StackPanel
        Get
            Return Me.Panel_Iban
        End Get
        Set(ByVal value As Controls.StackPanel)
            Me.Panel_Iban = value
        End Set
    End Property
    <CLSCompliant(False)> _
    Public Property PanelAnticipo() As Controls.StackPanel
        Get
            Return Me.Panel_Anticipo
        End Get
        Set(ByVal value As Controls.StackPanel)
            Me.Panel_Anticipo = value
        End Set
    End Property

    <CLSCompliant(False)> _
    Public Property SuperRadioButton_RaggrBolle() As ClsB_BaseUC.UCWPF_RadioButton
        Get
            Return Me.Super_RadioButton_RaggrBolle
        End Get
        Set(ByVal value As ClsB_BaseUC.UCWPF_RadioButton)
            Me.Super_RadioButton_RaggrBolle = value
        End Set
    End Property

    Public Property LabelBanca() As Controls.TextBlock
        Get
            Return Me.Label_Banca
        End Get
        Set(ByVal value As Controls.TextBlock)
            Me.Label_Banca = value
        End Set
    End Property
    Public Property LabelSpImp() As Controls.TextBlock
        Get
            Return Me.Label_SpImp
        End Get
        Set(ByVal value As Controls.TextBlock)
            Me.Label_SpImp = value
        End Set
    End Property

    Private Sub BtnInsList_Scadenze_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnInsList_Scadenze.Click
        Try
            Dim w As PaymentScheduleWindow
            Dim w_MAIN As Windows.Window


            ' The panel is dimmed to show that a modal dialog is open, and it is restored after
            ' the dialog closes.
            Me.Opacity = 0.5
            w = New PaymentScheduleWindow
            w_MAIN = ClsB_Base.GetWindow(Me)

            w.Owner = w_MAIN

            ' The due-dates text goes into the dialog and is read back after ShowDialog returns.
            ' The box therefore always takes the dialog's final LS_Scadenze, whether or not the
            ' user changed it.
            w.LS_Scadenze = Me.TextScadenze.Text

            w.ShowDialog()

            Me.TextScadenze.Text = w.LS_Scadenze

            Me.Opacity = 1
        Catch ex As Exception
            ' Any exception from creating, owning or showing the dialog ends here with a message
            ' box.
            ClsB_Base.Messaggio("Selezionare la riga", "", True, False, False)
        End Try
    End Sub

End Class
