' Generates invoices up to a chosen date from delivery notes, fiscal receipts and assistance fees.
' The Loaded handler fills the combos, sets both dates to a default and builds the menu.
' RunInvoicing is reached from the menu bar's FGo event or from the Generate button. It checks
' permission, both dates and a Yes/No confirmation, then runs the selected phases in a fixed
' order. Every phase reads the same invoice type, dates, customer code, progress bar and
' transaction flag from the controls. AnnullaChiusura passes the invoice date to an external
' invoice list, where generated invoices can be removed.
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Generazione Fatture da Ddt
''' </summary>
''' <remarks></remarks>
Public Class DdtInvoiceWindow
    Private VoceRiapertura As String = "Riapertura DDT fatturati"

    ''' <summary>
    ''' Controls stay hidden from construction until the Loaded handler has configured them, and
    ''' PanelGenera becomes visible again only near the end of that handler.
    ''' </summary>
    Public Sub New()

        ' dopo la chiamata a InitializeComponent(), aggiungere il codice di costruzione
        InitializeComponent()


        ' Questa è una istruzione chiave per evitare flikering su tutta la pagina
        UC_MenuBar.Loading_HideControls()
        PanelGenera.Visibility = Visibility.Hidden
    End Sub
    Private Sub DDT21_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Call GlobalF35.SetWindow(Me, "Genera Fatture", True, True)
        Call GeaForm.VerificaCodiceIdentificazione(False)

        Call UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")

        ' Both the menu bar's FGo event and BtnConfirm_Genera lead to RunInvoicing, so a change to
        ' the run logic affects both entry points.
        AddHandler UC_MenuBar.FGo, AddressOf RunInvoicing  'Add event handler 
        Call Gea.SetComboBox_CausaleMagaz(ComboCausale)
        Call Gea.SetComboBox_Tipofattura(ComboTipoFattura, "F")
        ' The combo is first filled with invoice types and then set to the standard invoice type.
        ' ComboCausale_SelectionChanged later resets it to the same default before applying any
        ' causale-specific type.
        Call SetComboBox_Value(ComboTipoFattura, Gea.GetGBL_TIPOFATTURA_FATTURA)
        Call ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Solo Cliente", "", True, True, False)

        CheckBoxDDT.IsChecked = True
        CheckBoxRicFisc.IsChecked = True
        CheckBoxAssistenza.IsChecked = True
        Dim xData As Date = Now
        Dim xAnno As Integer = Year(Now)
        ' Both dates default to the last day of the previous month. In January, Month gives 1, so
        ' xMese becomes 0 and is replaced by 12 with the year decreased by one. In May, xMese is 4
        ' and the year is unchanged.
        Dim xMese As Integer = Month(Now) - 1
        If xMese = 0 Then
            xAnno = xAnno - 1
            xMese = 12
        End If
        xData = ClsB_Base.Global.UltimoDelMese(xMese, xAnno)
        DateTimeADataDDT.DateValue = Conv(xData, VariantType.Date)
        DateTimeDataFattura.DateValue = Conv(xData, VariantType.Date)

        CheckBoxAbilitaTrans.IsChecked = True
        ' When the database does not use transactions, the option is forced off and locked, so
        ' every generation phase receives False.
        If Not DB_USETRANSACTION Then
            CheckBoxAbilitaTrans.IsEnabled = False
            CheckBoxAbilitaTrans.IsChecked = False
        End If
        Call CreaBarraMenu()

        If GetGBL_MSG_TOOLTIP_SHOW() = True Then
            Dim xStr As String = ""
            xStr = Traduci("La data di fatturazione dovrebbe coincidere con l'ultimo giorno utile dei DDT da includere") & vbNewLine
            xStr = xStr & Traduci("Se nel peridoo verranno trovate incongruenze come DDT non stampati ne viene data segnalazione")
            PanelGenera.ToolTip = xStr
            ComboTipoFattura.ToolTip = Traduci("Il tipo fattura generato potrebbe essere diverso se si tratta di fattura elettronica")
            ComboCausale.ToolTip = Traduci("Si può estrapolare solo una tipologia di DDT da includere, altrimenti saranno inclusi tutti i documenti di Vendita")
            LinkTableCliFor.ToolTip = Traduci("Si può creare la fattura di un solo cliente, se non indicato saranno fatturati i documenti di tutti i clienti")
            xStr = Traduci("Si possono selezionare solo alcuni tipi di documenti o di servizi")
            CheckBoxDDT.ToolTip = xStr
            CheckBoxRicFisc.ToolTip = xStr
            CheckBoxAssistenza.ToolTip = xStr
            CheckBoxAbilitaTrans.ToolTip = "L'uso delle transazioni assicura che non saranno apportate modifiche al database fino al termine di una operazione" & vbNewLine & _
                "Le operazioni in corso depositano queste informazioni su aree di memoria RAM" & vbNewLine & _
                "ne consegue che operazioni piuttosto lunghe potrebbero causare un crash di sistema" & vbNewLine & _
                "Si consiglia di non utilizzare le Transazioni se prima non è stato consultato il servizio di Assistenza"
        End If

        PanelGenera.Visibility = Visibility.Visible

        ' If the premium check fails, the handler stops here. The panel is already visible, but
        ' the data-safety warning is never shown.
        If Not GeaPRM.IsPremiumVersion(False, True, "DDT21") Then Exit Sub

        Dim xMsg As String
        xMsg = Traduci("Questa funzione modificherà una grossa quantità di dati") & vbNewLine
        xMsg = xMsg & Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & vbNewLine
        xMsg = xMsg & Traduci("Si consiglia di terminare ogni altra operazione, anche da eventuali PC collegati") & vbNewLine
        Call Messaggio(xMsg)

    End Sub
    Sub CreaBarraMenu()
        Dim MiSottoMenu As MenuItem
        MiSottoMenu = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing)
        MiSottoMenu.Items.Add(GlobalF35.Wpf_SetMenuItem("Elimina Fatture Generate", Sub() AnnullaChiusura(), "Delete.png"))
        Call UC_MenuBar.AddMenu(MiSottoMenu)
    End Sub
    Public Sub RunInvoicing()
        Dim xFormFatture As LormeTo.FatturaClienti

        ' Checks run in this order: permission, then both dates, then a Yes/No prompt whose
        ' default button is No. Any failure returns before any data is touched.
        If Not Form.IsFormPermit(Me.Name, "") Then
            Call Messaggio("Utente non abilitato a questa operazione")
            Exit Sub
        End If

        If Not GeaPRM.IsValidDateDoc(DateTimeDataFattura.DateValue) Then Exit Sub
        If Not GeaPRM.IsValidDateDoc(DateTimeADataDDT.DateValue) Then Exit Sub

        Dim xStr As String = ""
        xStr = xStr & Traduci("Si sta per eseguire la fatturazione di tutti i documenti fino al") & " "
        xStr = xStr & Conv(DateTimeADataDDT.DateValue, VariantType.String, "") & vbNewLine
        xStr = xStr & Traduci("Si vuole procedere ?") & vbNewLine
        If GlobalF35.Wpf_MessageBox(xStr, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2) <> Forms.DialogResult.Yes Then Return

        ' One DDTClienti instance serves the delivery-note phase, the assistance phase and the
        ' final exemption step, while the receipt phase creates its own FatturaClienti.
        Dim xFormDocVend As New LormeTo.DDTClienti

        Cursor = Cursors.Wait
        Dim xMsg As String = Traduci("Fatturazione in corso")
        Dim xIDMaxFatture As String


        Dim xFatturaElettr As Boolean = True
        Dim xTipoFattura As String = ClsB_Base.Form.GetComboBox_Value(ComboTipoFattura)
        If CheckBoxDDT.IsChecked Then
            Call LabelEstr_SetText(UC_MenuBar.LabelEstr, xMsg & " : Documenti di Trasporto")
            ' DoEvents lets the status label repaint before the long generation call blocks the UI
            ' thread.
            Call Form.DoEvents()
            ' The causale filter applies to delivery notes and receipts only. The customer code
            ' comes from LinkTableCliFor, and its tooltip states that leaving it empty invoices
            ' all customers.
            Call xFormDocVend.GeneraFattureDaDDT(xTipoFattura, Conv(DateTimeADataDDT.DateValue, VariantType.Date), Conv(DateTimeDataFattura.DateValue, VariantType.Date), Conv(ClsB_Base.Form.GetComboBox_Value(ComboCausale), VariantType.String), LinkTableCliFor.TxtCod.Text, "", UC_MenuBar.ProgressBar1, CheckBoxAbilitaTrans.IsChecked)
        End If

        If CheckBoxRicFisc.IsChecked Then
            Call LabelEstr_SetText(UC_MenuBar.LabelEstr, xMsg & " : Ricevute Fiscali S/F")
            Call Form.DoEvents()
            xFormFatture = New LormeTo.FatturaClienti
            Call xFormFatture.GeneraFattureDaRicFisc(xTipoFattura, Conv(DateTimeADataDDT.DateValue, VariantType.Date), Conv(DateTimeDataFattura.DateValue, VariantType.Date), ClsB_Base.Form.GetComboBox_Value(ComboCausale), LinkTableCliFor.TxtCod.Text, "", UC_MenuBar.ProgressBar1, CheckBoxAbilitaTrans.IsChecked)
        End If

        If CheckBoxAssistenza.IsChecked Then
            Call LabelEstr_SetText(UC_MenuBar.LabelEstr, xMsg & " : Canoni di Assistenza")
            Call Form.DoEvents()
            ' The assistance phase takes no causale argument, so ComboCausale has no effect on it.
            Call xFormDocVend.GeneraFattureDaAssistenze(xTipoFattura, Conv(DateTimeADataDDT.DateValue, VariantType.Date), Conv(DateTimeDataFattura.DateValue, VariantType.Date), LinkTableCliFor.TxtCod.Text, "", UC_MenuBar.ProgressBar1, CheckBoxAbilitaTrans.IsChecked)
        End If
        xFormDocVend.Close()
        ' This step runs whichever checkboxes were set, even when none was, and uses the invoice
        ' date rather than the delivery-note date.
        xIDMaxFatture = xFormDocVend.AssegnaEsenzArt8C(Conv(DateTimeDataFattura.DateValue, VariantType.Date), True)

        Call LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
        Cursor = Nothing
        Call Messaggio("Operazione eseguita correttamente")

    End Sub

    ''' <summary>
    ''' cambiato il tipo di causale viene aggiornato il tipo fattura generata
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ComboCausale_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboCausale.SelectionChanged


        ' SelectedValue is Nothing when no causale is selected. The resulting exception is caught,
        ' and xCausale stays empty.
        Dim xCausale As String = ""
        Try
            xCausale = Conv(ComboCausale.SelectedValue.Value, VariantType.String, "")
        Catch ex As Exception

        End Try
        ' The standard type is applied first, so a causale that does not exist or has no
        ' configured invoice type falls back to it. A non-empty TIPOFATTURA_GENERATA then
        ' overrides that default.
        ClsB_Base.Form.SetComboBox_Value(ComboTipoFattura, Gea.GetGBL_TIPOFATTURA_FATTURA)
        Dim xFormCausMagaz As New CausaleMagazzino(xCausale)
        If xFormCausMagaz.Exist Then
            If Conv(xFormCausMagaz.TIPOFATTURA_GENERATA, VariantType.String, "") <> "" Then
                Call ClsB_Base.Form.SetComboBox_Value(ComboTipoFattura, Conv(xFormCausMagaz.TIPOFATTURA_GENERATA, VariantType.String, ""))
            End If
        End If


    End Sub

    Private Sub BtnConfirm_Genera_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnConfirm_Genera.Click
        RunInvoicing()
    End Sub
    ''' <summary>
    ''' Annullamento delle fatture appena generate, richiamo la funzione anche preseente nel maschermao delle fatture, qui passo la data della fattura
    ''' </summary>
    ''' <remarks></remarks>
    Sub AnnullaChiusura()

        ' The message explains how deletion is done inside the invoice list; this method itself
        ' only shows the message and opens that list.
        Dim xMsg As String
        xMsg = xMsg & Traduci("Sta per essere aperto l'elenco delle fatture con data") & " "
        xMsg = xMsg & Conv(DateTimeDataFattura.DateValue, VariantType.String, "") & vbNewLine
        xMsg = xMsg & Traduci("Selezionare i documenti da eliminare quindi richiamare la voce presente nel Menù 'Speciali' presente a Barra Comandi") & vbNewLine
        Call Messaggio(xMsg)

        ' The invoice list is BradaLio's window (FATT11); the current invoice date goes as its parameter.
        ' The invoices just generated appear only if that date was not changed after generation.
        Call ClsB_Base.Global.StartFormFromAssembly("BradaLio.DLL", "FATT11", Conv(DateTimeDataFattura.DateValue, VariantType.String, ""))

    End Sub


End Class
