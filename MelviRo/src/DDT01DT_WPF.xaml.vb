' Edits a single delivery-note row (Riga) in a modal window and writes the result back into that
' row object. The caller fills the public fields before the window loads; the Loaded handler then
' sets up the controls, copies the row into them through AssociaControlli, and only afterwards
' attaches the change handlers. Typing an article code runs CodArtChanged, which fills in article
' defaults, reads prices through LeggiListino and recalculates CONAI. Price, discount and quantity
' changes all end in TotaleRiga. On save, the controls are copied back into Riga, a missing
' article may be created, a manually edited price is written to the price list, and stock is
' checked. PrezzoModificato_EventEnabled stops prices loaded by code from counting as user edits.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC

Partial Public Class DdtRowWindow

    ''' <summary>
    ''' The row being edited. It must be assigned before the window loads, because Loaded and
    ''' AssociaControlli read Riga.Prodotto right away.
    ''' </summary>
    Public Riga As DDTCliente_Riga
    ''' <summary>
    ''' Customer code. It is used for the price-list lookup, the container labels, the VAT-included
    ''' price-list check, commissions, serial search and CRM equipment.
    ''' </summary>
    Public CodCliFor As String = ""
    Public Valuta As String = ""
    Public CodAgente As String = ""
    Public CodSubAgente As String = ""
    Public CodPagam As String = ""
    ''' <summary>
    ''' Document date. It feeds price and commission lookups and becomes the install date of CRM
    ''' equipment.
    ''' </summary>
    Public DataDoc As Date = Now
    Public PercCONAI As Single = 0
    Public Magaz As String = GBL_MAGAZ
    Public Causale As String = GBL_CAUSALI_VENDITA
    ''' <summary>
    ''' When set together with GBL_LISTINI_PREZZOACQ_SUINTEVENTI, the price-list key switches to the
    ''' purchase list of the article's supplier.
    ''' </summary>
    Public IsIntervento As Boolean = False
    Public CodSedeOp As String = ""
    ''' <summary>
    ''' Zero means no translation; any other value makes CodArtChanged ask Gea for translated
    ''' descriptions.
    ''' </summary>
    Public Lingua As GlobalLanguage = 0
    ''' <summary>
    ''' Cleared while LeggiListino pushes list prices into UC_Prezzo, so those changes do not set
    ''' PrezzoModificato.
    ''' </summary>
    Private PrezzoModificato_EventEnabled As Boolean = False
    ''' <summary>
    ''' Set only by PrezzoChanged while events are enabled. ScriviListino writes the price list only
    ''' when this is True.
    ''' </summary>
    Private PrezzoModificato As Boolean = False
    ''' <summary>
    ''' True only while btnOk_Click runs, so QtaDocChanged does not reread the price list while
    ''' controls are being copied back.
    ''' </summary>
    Private bSaving As Boolean = False

    ''' <summary>
    ''' Clicking anywhere on the window background lets the user drag the window.
    ''' </summary>
    Private Sub DDT01DT_WPF_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        DragMove() ' allow dragging
    End Sub


    ''' <summary>
    ''' The order of steps matters here. Controls are configured and filled from Riga first, and the
    ''' CodChanged, price, discount, quantity and commission handlers are attached only at the end.
    ''' CodArtChanged overwrites VAT, notes, jolly fields and prices, so attaching it earlier could
    ''' replace the stored row values while they are being shown.
    ''' </summary>
    Private Sub DDT01DT_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles DDT01DT_WPF.Loaded
        GlobalF35.SetWindow(Me, "", True, True)

        ' The popup menu bar's save and exit actions go to the same routines as the OK and Cancel
        ' buttons.
        Me.UC_MenuBarPopup.SetControl(False, True, False)
        AddHandler Me.UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler Me.UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        ALRINO.SetLinkTables(Me.LinkTableCodArt, GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo", "", True, True, False)
        Me.LinkTableCodArt.TxtDesc.Background = Brushes.White
        Me.LinkTableCodArt.TxtDesc.MaxLength = 50

        Gea.SetComboBox_Esenzione(Me.ComboEsenz)

        ALRINO.SetLinkTables(Me.LinkTableContr, GEA_SetLinkTable.Contropartita, "", "", True, True, False)

        Gea.SetComboBox_Variante(Me.ComboVariante)
        ' Each panel whose feature is switched off in the global settings is collapsed, so its
        ' fields stay at whatever values the binding gives them.
        If Not GBL_VARIANTI Then
            Me.PanelVariante.Visibility = Visibility.Collapsed
        End If
        If Not GBL_CONTABILITA Then Me.LinkTableContr.Visibility = Visibility.Collapsed
        If Not Gea.VisualizzaPrezziVendita() Then
            Me.UC_Prezzo.Visibility = Visibility.Collapsed
            Me.BtnGoList.Visibility = Visibility.Collapsed
        End If
        If Not GBL_PROVVIGIONI Then Me.PanelProvvigioni.Visibility = Visibility.Collapsed
        If Not GBL_LOTTI Then Me.PanelLotto.Visibility = Visibility.Collapsed
        If Not GBL_IMBALLI Then Me.PanelCONAI.Visibility = Visibility.Collapsed
        ' The VAT-removal button is hidden by default and shown only when the customer's price
        ' list includes VAT.
        Me.BtnScorporo.Visibility = Visibility.Collapsed
        Dim ReadAn As New AnagRead(Me.CodCliFor, "AN_LISTINO")
        If IsListinoIvato(ReadAn.LISTINO) Then Me.BtnScorporo.Visibility = Visibility.Visible ' Listino non ivato non va scorporato

        ' Custom field labels are replaced only when a caption is configured; otherwise the labels
        ' keep their default text.
        If GBL_MAJOLLY1 <> "" Then Me.LabelANJolly1.Text = GBL_MAJOLLY1
        If GBL_MAJOLLY2 <> "" Then Me.LabelANJolly2.Text = GBL_MAJOLLY2
        If GBL_MAJOLLY3 <> "" Then Me.LabelANJolly3.Text = GBL_MAJOLLY3
        If GBL_MAJOLLY4 <> "" Then Me.LabelANJolly4.Text = GBL_MAJOLLY4
        If GBL_MAJOLLY5 <> "" Then Me.LabelANJolly5.Text = GBL_MAJOLLY5
        If GBL_MAJOLLY6 <> "" Then Me.LabelANJolly6.Text = GBL_MAJOLLY6
        If GBL_MAJOLLY7 <> "" Then Me.LabelANJolly7.Text = GBL_MAJOLLY7
        If GBL_MAJOLLY8 <> "" Then Me.LabelANJolly8.Text = GBL_MAJOLLY8
        If GBL_MAJOLLY9 <> "" Then Me.LabelANJolly9.Text = GBL_MAJOLLY9
        If GBL_MAJOLLY10 <> "" Then Me.LabelANJolly10.Text = GBL_MAJOLLY10

        ' Any error while loading the icon is swallowed, so a missing image file does not stop the
        ' window from opening. The CRM button starts collapsed; TextMatricole_TextChanged shows it
        ' again as soon as the serial field has text, which can already happen during the binding
        ' below.
        Try
            Dim MyImage As Image = GlobalF35.Wpf_CreaImagine(Global.ClsB_Base.Global.APPLICATION_PATH & "\JALNOREN.png", 16, 16)
            GlobalF35.ShowImageToButton(MyImage, Me.BtnInsAttrezzatureCRM)
            Me.BtnInsAttrezzatureCRM.Visibility = Visibility.Collapsed

        Catch ex As Exception
        End Try

        ' Collega i controlli alle variabili
        AssociaControlli(GlobalIOMode.BindFromControl)

        ' Computed after binding so the total label matches the loaded price and quantity.
        Me.TotaleRiga()

        Me.PrezzoModificato_EventEnabled = True

        ' Up to five container columns take their captions from configuration for this customer.
        ' Any column with an empty caption has its input hidden, and an empty first caption also
        ' hides the convert button, which reads TextCont1.
        If GetGBL_USA_CONTENITORI() Then
            Me.LabelCont1.Text = GetGBL_CONTENITORE(1, CodCliFor)
            Me.LabelCont2.Text = GetGBL_CONTENITORE(2, CodCliFor)
            Me.LabelCont3.Text = GetGBL_CONTENITORE(3, CodCliFor)
            Me.LabelCont4.Text = GetGBL_CONTENITORE(4, CodCliFor)
            Me.LabelCont5.Text = GetGBL_CONTENITORE(5, CodCliFor)

            If Conv(Me.LabelCont1.Text, VariantType.String, "") = "" Then
                Me.TextCont1.Visibility = Visibility.Collapsed
                Me.BtnCnvCalcolaQtaDaConf.Visibility = Visibility.Collapsed
            End If
            If Conv(Me.LabelCont2.Text, VariantType.String, "") = "" Then
                Me.TextCont2.Visibility = Visibility.Collapsed
            End If
            If Conv(Me.LabelCont3.Text, VariantType.String, "") = "" Then
                Me.TextCont3.Visibility = Visibility.Collapsed
            End If
            If Conv(Me.LabelCont4.Text, VariantType.String, "") = "" Then
                Me.TextCont4.Visibility = Visibility.Collapsed
            End If
            If Conv(Me.LabelCont5.Text, VariantType.String, "") = "" Then
                Me.TextCont5.Visibility = Visibility.Collapsed
            End If
        Else
            Me.PanelContenitori.Visibility = Visibility.Collapsed
        End If

        ' These handlers are wired only now, so that filling the controls above did not trigger
        ' the article, price or commission logic.
        AddHandler Me.LinkTableCodArt.CodChanged, AddressOf CodArtChanged
        AddHandler Me.UC_Prezzo.TotChanged, AddressOf PrezzoChanged
        AddHandler Me.UC_Prezzo.ScontiChanged, AddressOf ScontiChanged
        AddHandler Me.UC_Qta.QtaChanged, AddressOf QtaDocChanged
        AddHandler Me.TxtPercProvvAg.TextChanged, AddressOf PercProvvChanged
        AddHandler Me.TxtImpProvvAg.TextChanged, AddressOf PercProvvChanged
        AddHandler Me.TxtPercProvvSub.TextChanged, AddressOf PercProvvChanged
        AddHandler Me.TxtImpProvvSub.TextChanged, AddressOf PercProvvChanged

        Me.LinkTableCodArt.TxtCod.Focus()

    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' The steps run in order: copy the controls into Riga, create the article or update the price
    ''' list, check stock, then close the dialog as accepted. Setting DialogResult closes a window
    ''' shown with ShowDialog.
    ''' </summary>
    Private Sub btnOk_Click()

        ' Collega le variabili ai controlli
        Me.bSaving = True
        Me.AssociaControlli(GlobalIOMode.BindFromVariables)

        Me.ScriviArticolo()
        Me.VerificaSottoScorta()

        Me.DialogResult = True

        Me.bSaving = False
    End Sub

    ''' <summary>
    ''' When the article code is not in the warehouse, the user may create it from the row's
    ''' description, unit of measure and price. The method then returns without touching the price
    ''' list, and an empty code returns silently. When the article exists, the price list is updated
    ''' if the price was edited.
    ''' </summary>
    Public Sub ScriviArticolo()

        ' Controlla se l'articolo è presente

        Dim MaRead As MagaRead = GetMagaRead(Riga.Prodotto.Art)
        If Not MaRead.Exist Then
            If Conv(Me.Riga.Prodotto.Art, VariantType.String, "") <> "" Then
                Dim MsgTxt As String = Traduci("Il codice non è presente a magazzino", GlobalLanguage.I, True, True, False) & vbCrLf
                MsgTxt &= Traduci("Inserire il nuovo articolo ?", GlobalLanguage.I, True, True, False) & vbCrLf
                ' The default button is the second one (No), so pressing Enter does not create an
                ' article.
                If GlobalF35.Wpf_MessageBox(MsgTxt, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then
                    Dim Art As New Maga(Me.Riga.Prodotto.Art, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                    Art.Descri = Riga.Prodotto.DescrArt
                    If Conv(Riga.Prodotto.Qta.UnMis, VariantType.String, "") <> "" Then Art.UnMis1 = Riga.Prodotto.Qta.UnMis
                    Art.PrezzoVendita = Riga.Prodotto.Pre
                    Art.Salva(True, Nothing, Nothing, "", False, True)
                End If
            End If
            Exit Sub
        End If

        Me.ScriviListino()

    End Sub

    ''' <summary>
    ''' One method handles both directions. BindFromControl fills the controls from Riga, which is
    ''' how Loaded uses it. BindFromVariables reads the controls back into Riga, as on save.
    ''' </summary>
    Public Sub AssociaControlli(ByVal Verso As GlobalIOMode)

        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Art, Me.LinkTableCodArt.TxtCod, 18, "", "DB_ART")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.DescrArt, Me.LinkTableCodArt.TxtDesc, 50, "", "DB_DESCRART")

        ' The quantity control is set up for the article before Qta is bound, so the quantity is
        ' shown with that article's settings.
        If Verso = GlobalIOMode.BindFromControl Then
            SettaControlQta(Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String, ""))
        End If

        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Var, Me.ComboVariante, 4, "", "DB_VAR")

        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Qta, Me.UC_Qta.Quantita, 0, "UC", "")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Pre, Me.UC_Prezzo.Prezzo, 0, "UC", "")

        If Global.ClsB_Base.Global.GetGBL_MSG_TOOLTIP_SHOW() Then
            Me.UC_Qta.ToolTip = Global.ClsB_Base.Global.GetToolTipDesc("DB_QTA")
            Me.UC_Prezzo.ToolTip = "Prezzo e sconti applicati"
        End If

        ' On save, the row amount is not read from any control. It is recomputed from the current
        ' price, discounts and quantity, and rounded with GBL_ARROTONDAMENTO_EURO.
        If Verso = GlobalIOMode.BindFromVariables Then ' Da Controlli a Variabili
            Dim Prez As GEA_Prezzi = Me.UC_Prezzo.Prezzo
            Dim Imp As Double = Gea.CalcolaImporto(Prez, Conv(Me.UC_Qta.Quantita.Qta, VariantType.Double, ""), 0)
            Imp = Global.ClsB_Base.Global.Arrotonda(Imp, GBL_ARROTONDAMENTO_EURO, False)
            Me.Riga.Prodotto.Importo = Conv(Imp, VariantType.Double, "")
        End If

        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Pre.ProvvAg, Me.TxtPercProvvAg, 0, "", "DB_PROVVAG")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Pre.ImpProvvAg, Me.TxtImpProvvAg, 0, "", "DB_IMPPROVVAG")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Pre.ProvvSub, Me.TxtPercProvvSub, 0, "", "DB_PROVVSUB")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Pre.ImpProvvSub, Me.TxtImpProvvSub, 0, "", "DB_IMPPROVVSUB")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.ImpProvv_Segnalatore, Me.TxtImpProvvSegnalatore, 0, "", "DB_IMPPROVV_SEGNALATORE")

        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Iva.Esenz, Me.ComboEsenz, 3, "", "DB_ESENZ")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Iva.PercIVA, Me.TextPercIVA, 0, "", "DB_PERCIVA")

        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.ImpConai, Me.TextImpCONAI, 0, "", "DB_IMPCONAI")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.TotContrConai, Me.TextTotContrCONAI, 0, "", "DB_TOTCONTRCONAI")

        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Lotto, Me.TextLotto1, 30, "", "DB_LOTTO1")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.DataScadenza, Me.DateTimeScad, 0, "", "DB_DATA_SCADENZA")

        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Note, Me.TxtNote, 0, "", "DB_NOTE")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Articoli_Accessori, Me.TextAccessori, 0, "", "DB_ARTICOLI_ACCESSORI")

        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Matr, Me.TextMatricole, 0, "", "DB_MATR")

        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Contropartita, Me.LinkTableContr, 9, "", "DB_CONTRVEN")

        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Iva.Omaggio, Me.CheckOmaggio, 0, "", "DB_OMAGGIO")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.NumOrd, Me.TextRifOrd, 0, "", "DB_NUMORD")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.NumPP, Me.TextRifPP, 0, "", "Rif. Piano Produzione")

        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.NoMovMag, Me.CheckNoMovMag, 0, "", "Non riporta l'articolo nel movimento di magazzino generato")

        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.QtaContenitore1, Me.TextCont1, 0, "", "DB_CONTENITORE1")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.QtaContenitore2, Me.TextCont2, 0, "", "DB_CONTENITORE2")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.QtaContenitore3, Me.TextCont3, 0, "", "DB_CONTENITORE3")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.QtaContenitore4, Me.TextCont4, 0, "", "DB_CONTENITORE4")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.QtaContenitore5, Me.TextCont5, 0, "", "DB_CONTENITORE5")

        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Jolly.J1, Me.TxtANJolly1, 50, "", "DB_MA_JOLLY1")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Jolly.J2, Me.TxtANJolly2, 50, "", "DB_MA_JOLLY2")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Jolly.J3, Me.TxtANJolly3, 50, "", "DB_MA_JOLLY3")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Jolly.J4, Me.TxtANJolly4, 50, "", "DB_MA_JOLLY4")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Jolly.J5, Me.TxtANJolly5, 50, "", "DB_MA_JOLLY5")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Jolly.J6, Me.TxtANJolly6, 50, "", "DB_MA_JOLLY6")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Jolly.J7, Me.TxtANJolly7, 50, "", "DB_MA_JOLLY7")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Jolly.J8, Me.TxtANJolly8, 50, "", "DB_MA_JOLLY8")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Jolly.J9, Me.TxtANJolly9, 50, "", "DB_MA_JOLLY9")
        Global.ClsB_Base.Global.BindControl(Verso, Me.Riga.Prodotto.Jolly.J10, Me.TxtANJolly10, 50, "", "DB_MA_JOLLY10")

        ' The offset-account description is only stored back into the row; it is never loaded into
        ' a control here.
        If Verso = GlobalIOMode.BindFromVariables Then ' Da Controlli a Variabili
            Me.Riga.Prodotto.Contropartita_Desc = Me.LinkTableContr.TxtDesc.Text
        End If

        ' Passing 9999, which is above 100, makes ScontiChanged rebuild the combined discount from
        ' the three discount fields before it refreshes commissions and the total.
        If Verso = GlobalIOMode.BindFromControl Then
            Me.ScontiChanged(9999)
        End If

    End Sub

    ''' <summary>
    ''' Runs when the article code changes. It loads the article's defaults into the controls and
    ''' then rereads prices and CONAI. Codes that do not exist leave every field as it is.
    ''' </summary>
    Sub CodArtChanged(Cod As String, DR As DataRow)

        ' Partial codes are ignored. For example, with GBL_MINCAR_MAGA = 3, "AB" returns at once;
        ' when the setting is 0 every code is processed.
        If GBL_MINCAR_MAGA > 0 And Cod.Length < GBL_MINCAR_MAGA Then Exit Sub

        Dim MaRead As MagaRead = GetMagaRead(Cod)

        If Not MaRead.Exist Then
            Exit Sub
        End If

        ' La QtaMin in fatturazione è settata
        If Conv(MaRead.QTAMIN_FATTURABILE, VariantType.Single, "") > Conv(Me.UC_Qta.QuantityInput.Text, VariantType.Single, "") Then Me.UC_Qta.QuantityInput.Text = MaRead.QTAMIN_FATTURABILE

        ' Collega il controllo Qta a C+S
        SettaControlQta(Cod)
        Me.UC_Qta.SetUnMis(MaRead.UnMis1)

        Me.TextPercIVA.Text = CStr(MaRead.IVA)

        Form.SetComboBox_Value(Me.ComboEsenz, MaRead.Esenz)

        Me.LinkTableContr.TxtCod.Text = MaRead.ContrVen

        ' The notes are replaced by the article's extra description only when the article is
        ' flagged to carry it into documents.
        If MaRead.DesAggInDoc Then
            Me.TxtNote.Text = MaRead.DesAgg
        End If

        If Lingua <> 0 Then
            Gea.TraduzioneDescrizioneArticoli(Lingua, Cod, Me.LinkTableCodArt.TxtDesc.Text, Me.TxtNote.Text)
        End If

        Me.TxtANJolly1.Text = MaRead.Jolly.J1
        Me.TxtANJolly2.Text = MaRead.Jolly.J2
        Me.TxtANJolly3.Text = MaRead.Jolly.J3
        Me.TxtANJolly4.Text = MaRead.Jolly.J4
        Me.TxtANJolly5.Text = MaRead.Jolly.J5
        Me.TxtANJolly6.Text = MaRead.Jolly.J6
        Me.TxtANJolly7.Text = MaRead.Jolly.J7
        Me.TxtANJolly8.Text = MaRead.Jolly.J8
        Me.TxtANJolly9.Text = MaRead.Jolly.J9
        Me.TxtANJolly10.Text = MaRead.Jolly.J10

        Try
            If MaRead.NoMovMag Then
                Me.CheckNoMovMag.IsChecked = True
            Else
                Me.CheckNoMovMag.IsChecked = False
            End If
        Catch ex As Exception
        End Try

        ' Inactive articles get the inactive marker put in front of the notes, as a visible
        ' warning on the row.
        If MaRead.NonAttivo Then
            Me.TxtNote.Text = Global.LormeTo.Gea.CONST_NONATTIVO & " " & Me.TxtNote.Text
        End If


        ' The price list is read after the quantity may have been raised above, so quantity-tiered
        ' prices use the final quantity.
        Me.LeggiListino()

        Me.CalcolaCONAI()

    End Sub

    ''' <summary>
    ''' The selected value is read inside Try so that an empty selection leaves StrVar empty. A
    ''' non-empty variant with no description in MA_VARIANTI skips the price reload, while an empty
    ''' variant reloads the prices.
    ''' </summary>
    Private Sub ComboVariante_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboVariante.SelectionChanged
        Dim StrVar As String = ""
        Try
            StrVar = Conv(ComboVariante.SelectedValue.Value, VariantType.String, "")
        Catch ex As Exception
        End Try
        If StrVar <> "" Then
            Dim DescriVar As String = LeggiTabella("MA_VARIANTI", "WHERE MA_COD = " & CSQL(StrVar, ConvSQL.Stringa, False), "MA_DESCRI", Nothing, Nothing)
            If DescriVar = "" Then Exit Sub
        End If
        LeggiListino()
    End Sub

    ''' <summary>
    ''' Builds the price-list key that ScriviListino writes to. By default that is the sales list
    ''' for this customer, currency, article and variant. For interventions with the purchase-price
    ''' option, it becomes the purchase list keyed on the article's supplier. Any exception returns
    ''' an empty key.
    ''' </summary>
    Private Function Listino_GetListPK() As Listino_Chiave

        Try


            Dim Chiave As New Listino_Chiave

            Chiave.Tipo = GEA_TipoListino.Vendite
            Chiave.CliFor = Conv(Me.CodCliFor, VariantType.String, "")
            Chiave.Valuta = Conv(Me.Valuta, VariantType.String, "")
            Chiave.CodArt = Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String, "")
            Chiave.Var = Form.GetComboBox_Value(Me.ComboVariante, True)

            If Me.IsIntervento And GBL_LISTINI_PREZZOACQ_SUINTEVENTI Then
                ' Per gli interventi si legge il listino di acquisto dell'articolo
                Chiave.Tipo = GEA_TipoListino.Acquisti
                Dim Maga As New Maga(Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String, ""), False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                Chiave.CliFor = Conv(Maga.Forn, VariantType.String, "")
            End If

            Return Chiave
        Catch ex As Exception
            Return New Listino_Chiave
        End Try

    End Function

    ''' <summary>
    ''' Builds a temporary DDTClienti holding the document's customer, currency, agent and date,
    ''' then asks it for the full price of the current article, variant and quantity. Only a
    ''' non-zero price replaces the price, the two commission percentages and the list notes. A zero
    ''' result leaves whatever price the user entered.
    ''' </summary>
    Public Sub LeggiListino()

        ' Switched off around the updates so that list-driven price changes do not count as manual
        ' edits.
        Me.PrezzoModificato_EventEnabled = False

        Dim DDT As New DDTClienti(0, False, Nothing, Nothing, Nothing, Nothing)
        DDT.CliForFat = Conv(Me.CodCliFor, VariantType.String, "")
        DDT.Valuta = Conv(Me.Valuta, VariantType.String, "")
        DDT.Agente = Conv(Me.CodAgente, VariantType.String, "")
        DDT.Num_Es.Data = Conv(Me.DataDoc, VariantType.Date, "")

        Dim PREZZI As GEA_Prezzi = DDT.LeggiListinoCompleto(Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String, ""), Form.GetComboBox_Value(Me.ComboVariante, True), Conv(Me.UC_Qta.QuantityInput.Text, VariantType.Single, ""), Nothing)

        If PREZZI.Prezzo <> 0 Then

            Global.ClsB_Base.Global.BindControl(GlobalIOMode.BindFromControl, PREZZI, Me.UC_Prezzo.Prezzo, 0, "UC", "")

            Global.ClsB_Base.Global.BindControl(GlobalIOMode.BindFromControl, PREZZI.ProvvAg, Me.TxtPercProvvAg, 0, "", "")
            Global.ClsB_Base.Global.BindControl(GlobalIOMode.BindFromControl, PREZZI.ProvvSub, Me.TxtPercProvvSub, 0, "", "")

            PREZZI.AddToTXTNote(Me.TxtNote)

            ' Recomputes the combined discount and commissions from the newly loaded discounts.
            Me.ScontiChanged(9999)

        End If


        Me.PrezzoModificato_EventEnabled = True

    End Sub

    ''' <summary>
    ''' Saves the price, discounts and commission percentages shown on screen into the price list
    ''' under the Listino_GetListPK key. This happens only when the user changed the price by hand.
    ''' </summary>
    Public Sub ScriviListino()


        If Not PrezzoModificato Then Exit Sub

        Dim Chiave As Listino_Chiave = Listino_GetListPK()

        Dim PREZZI As New GEA_Prezzi


        Global.ClsB_Base.Global.BindControl(GlobalIOMode.BindFromVariables, PREZZI, Me.UC_Prezzo.Prezzo, 0, "UC", "")

        Global.ClsB_Base.Global.BindControl(GlobalIOMode.BindFromVariables, PREZZI.ProvvAg, Me.TxtPercProvvAg, 0, "", "")
        Global.ClsB_Base.Global.BindControl(GlobalIOMode.BindFromVariables, PREZZI.ProvvSub, Me.TxtPercProvvSub, 0, "", "")

        Gea.AggiornaListino(Chiave, PREZZI, True)

    End Sub


    ''' <summary>
    ''' Runs on every total change in UC_Prezzo. The change counts as manual only while events are
    ''' enabled, and the row total is refreshed in every case.
    ''' </summary>
    Public Sub PrezzoChanged(ByVal V As Double)
        If Me.PrezzoModificato_EventEnabled Then
            Me.PrezzoModificato = True
        End If
        Me.TotaleRiga()
    End Sub

    ''' <summary>
    ''' A ScontoTot above 100 means the total should be recomputed as a cascade of the three
    ''' discounts, each applied to what is left after the previous ones. For example, 10, 20 and 5
    ''' give 10, then 10 + 90% of 20 = 28, then 28 + 72% of 5 = 31.6. Values up to 100 are used as
    ''' they are. Commissions are reread only when both commissions and commission tiers are
    ''' enabled.
    ''' </summary>
    Public Sub ScontiChanged(ByVal ScontoTot As Single) ' Chiamata anche da UC_Qta.QtaChanged per ricalcolare gli scaglioni

        If GetGBL_PROVVIGIONI() Then
            If GBL_PROVVIGIONI_SCAGLIONI Then
                If ScontoTot > 100 Then
                    Dim Sc1 As Single = Conv(UC_Prezzo.TxtSc1.Text, VariantType.Single, "")
                    Dim Sc2 As Single = (100 - Sc1) / 100 * Conv(UC_Prezzo.TxtSc2.Text, VariantType.Single, "")
                    Sc1 += Sc2
                    Dim Sc3 As Single = (100 - Sc1) / 100 * Conv(UC_Prezzo.TxtSc3.Text, VariantType.Single, "")
                    Sc1 += Sc3

                    ScontoTot = Sc1
                End If

                Dim Cod As String = Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String, "")
                Dim Variante As String = Form.GetComboBox_Value(Me.ComboVariante, True)
                Dim DocPart As New Documenti
                DocPart.CliForFat = Conv(Me.CodCliFor, VariantType.String, "")
                DocPart.Valuta = Conv(Me.Valuta, VariantType.String, "")
                DocPart.Agente = Conv(Me.CodAgente, VariantType.String, "")
                DocPart.Num_Es.Data = Conv(Me.DataDoc, VariantType.Date, "")
                DocPart.LeggiProvvigioni(Me.TxtPercProvvAg.Text, Me.TxtPercProvvSub.Text, Cod, Variante, ScontoTot, Me.CodAgente, Me.CodSubAgente, Me.CodPagam)
            End If
        End If
        Me.TotaleRiga()
    End Sub

    ''' <summary>
    ''' With quantity-tiered price lists, a quantity change can change the unit price, so the list
    ''' is reread. This is skipped during save. CONAI and the total are recalculated after every
    ''' quantity change.
    ''' </summary>
    Public Sub QtaDocChanged(ByVal V As Double, ByVal V_TC As String)
        If Gea.GetGBL_LISTINI_SCAGLIONI() And Not bSaving Then
            Me.LeggiListino()
        End If
        Me.CalcolaCONAI()
        Me.TotaleRiga()
    End Sub

    Public Sub SettaControlQta(ByVal CodiceArticolo As String)
        Me.UC_Qta.SetControl("Quantità", True, CodiceArticolo, "", "")
    End Sub

    ''' <summary>
    ''' Runs only when packaging is enabled. It puts the article and quantity into a throwaway row
    ''' and document carrying PercCONAI, then shows the computed CONAI amounts. Any error leaves the
    ''' previous values on screen.
    ''' </summary>
    Public Sub CalcolaCONAI()
        Try
            If Not Gea.GBL_IMBALLI Then Exit Sub
            Dim DocR As New Documenti_Riga
            DocR.Art = Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String, "")
            DocR.Qta.Qta = Conv(Me.UC_Qta.QuantityInput.Text, VariantType.Single, "")
            DocR.ImpConai = 0
            DocR.TotContrConai = 0
            Dim Doc As New Documenti
            Doc.PercConai = Conv(Me.PercCONAI, VariantType.Single, "")
            Doc.CalcolaConai(DocR)
            Me.TextImpCONAI.Text = Conv(DocR.ImpConai, VariantType.String, "")
            Me.TextTotContrCONAI.Text = Conv(DocR.TotContrConai, VariantType.String, "")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when the under-stock check is enabled. It checks the article, variant, quantity
    ''' and size/colour quantity against warehouse Magaz.
    ''' </summary>
    Public Sub VerificaSottoScorta()

        If Not GetGBL_SOTTOSCORTA() Then Exit Sub
        Dim Cod As String = Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String, "")
        Dim Variante As String = Form.GetComboBox_Value(Me.ComboVariante, True)
        Dim Qta As Single = Conv(Me.UC_Qta.QuantityInput.Text, VariantType.Single, "")
        Dim QtaTC As String = Conv(Me.UC_Qta.SizeColorInput.Text, VariantType.String, "")
        Dim Maga As New Maga(Cod, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        Maga.IsSottoScorta(Qta, QtaTC, Variante, Me.Magaz, True, True)

    End Sub


    ''' <summary>
    ''' Reads the price and quantity straight from the controls, not from Riga, so the label follows
    ''' unsaved edits. The total is shown with two decimals in the current culture's number format.
    ''' </summary>
    Public Sub TotaleRiga()

        Dim PREZZO As GEA_Prezzi = UC_Prezzo.Prezzo
        Dim TOT As Double = Gea.CalcolaImporto(PREZZO, Conv(UC_Qta.Quantita.Qta, VariantType.Double, ""), 0)
        LabelTotale.Content = "Totale riga : " & String.Format("{0:n2}", Conv(TOT, VariantType.Double, ""))
    End Sub

    ''' <summary>
    ''' Opens the linked customer order only when the reference is a positive number; otherwise it
    ''' shows a message.
    ''' </summary>
    Private Sub BtnGoOrdine_Click(sender As Object, e As RoutedEventArgs) Handles BtnGoOrdine.Click
        If Conv(TextRifOrd.Text, VariantType.Long, "") > 0 Then
            ALRINO.FormGestioneOrdiniCliente(Conv(TextRifOrd.Text, VariantType.Long, ""), "A")
        Else
            Global.ClsB_Base.Global.Messaggio("Riferimento a Documento mancante", "", True, False, False)
        End If

    End Sub

    ''' <summary>
    ''' Opens the serial-number search for this warehouse, customer, site, reason, article and
    ''' variant. The serials the user selects are added after the existing text, not put in its
    ''' place.
    ''' </summary>
    Private Sub BtnRicercaMatricole_Click(sender As Object, e As RoutedEventArgs)
        Dim RicMatr As New RICMATR
        RicMatr.Owner = Me
        RicMatr.Magaz = Me.Magaz
        RicMatr.CustomerCode = Me.CodCliFor
        RicMatr.CodSedeOp = Me.CodSedeOp
        RicMatr.Causale = Me.Causale
        RicMatr.ArticleCode = Me.LinkTableCodArt.TxtCod.Text
        RicMatr.CodVar = Form.GetComboBox_Value(Me.ComboVariante, True)
        RicMatr.IsIntervento = Me.IsIntervento
        If RicMatr.ShowDialog Then
            TextMatricole.Text = Me.TextMatricole.Text & RicMatr.EleMatrSel
        End If

    End Sub

    ''' <summary>
    ''' Needs a positive quantity. It asks for the first serial number, then replaces the field with
    ''' the string Gea builds for that many items starting from it.
    ''' </summary>
    Private Sub BtnMatricole_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim Qta As Single = Conv(Me.UC_Qta.QuantityInput.Text, VariantType.Single, "")
            If Qta <= 0 Then
                Global.ClsB_Base.Global.Messaggio("Inserire la quantità", "", True, False, False)
                Exit Sub
            End If

            Dim PrimaMatr As String = GlobalF35.Wpf_InputBox("Inserire il primo numero di matricola", "Matricola", "", False)

            Dim StrMatr As String = Gea.Matricole_GeneraStringaMatricole(Qta, PrimaMatr, "")

            Me.TextMatricole.Text = StrMatr

        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' The customer code is passed to the lot search only when the document reason is the
    ''' processing reason; otherwise an empty code is sent. A blank result leaves the lot unchanged.
    ''' </summary>
    Private Sub BtnLottiRicerca_Click(sender As Object, e As RoutedEventArgs)

        Dim CodArt As String = Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String, "")
        Dim Variante As String = Form.GetComboBox_Value(Me.ComboVariante, True)
        Dim Qta As Single = Conv(Me.UC_Qta.QuantityInput.Text, VariantType.Single, "")
        Dim TC As String = Conv(Me.UC_Qta.SizeColorInput.Text, VariantType.String, "")
        Dim GeaQta As New GEA_Quantita
        GeaQta = Gea.GEAQTA_SetQta(GeaQta, Qta, TC)

        Dim CodCli As String = ""
        If Me.Causale = GBL_CAUSALI_LAVORAZIONE Then ' Anche su DDT1
            CodCli = Me.CodCliFor
        End If

        Dim LottoReturn As String = ALRINO.GestioneColonneLotti_Ricerca(CodArt, Variante, GeaQta, CodCli)
        If Conv(LottoReturn, VariantType.String, "") <> "" Then
            Me.TextLotto1.Text = LottoReturn
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Only a non-empty progressive lot code replaces the lot field.
    ''' </summary>
    Private Sub BtnLottiProgr_Click(sender As Object, e As RoutedEventArgs)

        Dim LottoReturn As String = ALRINO.GestioneColonneLotti_AssegnaProgr()
        If Conv(LottoReturn, VariantType.String, "") <> "" Then
            Me.TextLotto1.Text = LottoReturn
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' A percentage and a fixed amount for the same beneficiary cannot both be non-zero. If both
    ''' are, the amount wins and the percentage is set to "0"; for example, 5% plus an amount of 20
    ''' becomes 0% plus 20. Setting the text fires this handler again, but the condition is then
    ''' false.
    ''' </summary>
    Public Sub PercProvvChanged()
        If Conv(Me.TxtPercProvvAg.Text, VariantType.Single, "") > 0 And Conv(Me.TxtImpProvvAg.Text, VariantType.Double, "") > 0 Then Me.TxtPercProvvAg.Text = "0"
        If Conv(Me.TxtPercProvvSub.Text, VariantType.Single, "") > 0 And Conv(Me.TxtImpProvvSub.Text, VariantType.Double, "") > 0 Then Me.TxtPercProvvSub.Text = "0"
    End Sub

    Private Sub BtnCreaAccessori_Click(sender As Object, e As RoutedEventArgs)
        Me.GestioneArticoliAccessori()
    End Sub

    ''' <summary>
    ''' The accessories window gets this window's notes, accessories and price text boxes along with
    ''' the parent quantity, agent, customer and currency, so it can write its results straight into
    ''' these controls.
    ''' </summary>
    Public Sub GestioneArticoliAccessori()
        Try
            Me.Opacity = 1
            Dim Accessorio As New DOC_01_ACC_WPF
            Accessorio.Owner = Me
            Accessorio.WND_PADRE = Me
            Accessorio.TEXTBOX_Accessori = Me.TextAccessori
            Accessorio.TEXTBOX_Note = Me.TxtNote
            Accessorio.TEXTBOX_Prezzo = Me.UC_Prezzo.TxtPrezzo
            Accessorio.Qta_Padre = Conv(Me.UC_Qta.QuantityInput.Text, VariantType.Single, "")
            Accessorio.CodAgente = Me.CodAgente
            Accessorio.CodCliFor = Me.CodCliFor
            Accessorio.Valuta = Me.Valuta
            Accessorio.ShowDialog()
            Me.Opacity = 1
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Removes VAT from a VAT-included price after the user confirms. The rate comes from the
    ''' field; if that is 0, from the article; if still 0, from the global default. For example, 122
    ''' at 22% gives 122 / 122 × 100 = 100, rounded with GBL_ARROTONDAMENTO_EURO.
    ''' </summary>
    Private Sub BtnScorporo_Click(sender As Object, e As RoutedEventArgs) Handles BtnScorporo.Click
        Dim Msg As String = ""
        Msg &= Traduci("Si vuole scorporare l'IVA dal prezzo ?", GlobalLanguage.I, True, True, False)
        If GlobalF35.Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then
            Dim Art As String = Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String, "")
            Dim Prez As GEA_Prezzi = Me.UC_Prezzo.Prezzo
            Dim Aliq As Single = Conv(Me.TextPercIVA.Text, VariantType.Single, "")
            If Aliq = 0 Then
                Dim Maga As New Maga(Art, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                Aliq = Maga.IVA
                If Aliq = 0 Then
                    Aliq = GetGBL_IVAORD()
                End If
            End If
            Prez.Prezzo = Global.ClsB_Base.Global.Arrotonda(((Prez.Prezzo / (100 + Aliq)) * 100), Gea.GBL_ARROTONDAMENTO_EURO, False)
            Me.UC_Prezzo.Prezzo = Prez
        End If

    End Sub

    ''' <summary>
    ''' Only an existing exemption with a positive rate overwrites the VAT percentage; a zero-rate
    ''' exemption leaves the current rate unchanged.
    ''' </summary>
    Private Sub ComboEsenz_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboEsenz.SelectionChanged
        Dim Esenz As String = Form.GetComboBox_Value(Me.ComboEsenz, True)
        Dim Esen As Esenzione = Gea.GetEsenz(Esenz)
        If Esen.Exist Then
            If Esen.PercIVA > 0 Then
                Me.TextPercIVA.Text = Conv(Esen.PercIVA, VariantType.String, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens price-list management at the entry for this customer, currency, article and variant.
    ''' </summary>
    Private Sub BtnGoList_Click(sender As Object, e As RoutedEventArgs) Handles BtnGoList.Click
        Dim Chiave As Listino_Chiave = Gea.Listino_GetPK(True, Conv(Me.CodCliFor, VariantType.String, ""), Conv(Me.Valuta, VariantType.String, ""), Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String, ""), Form.GetComboBox_Value(Me.ComboVariante, True))
        ALRINO.FormGestioneListino(Chiave)
    End Sub

    ''' <summary>
    ''' Converts the number of pieces in the first container into the article's quantity and
    ''' size/colour quantity. A zero result leaves the quantity unchanged.
    ''' </summary>
    Private Sub BtnCnvCalcolaQtaDaConf_Click(sender As Object, e As RoutedEventArgs)
        Dim Cod As String = Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String, "")
        Dim QtaGea As GEA_Quantita = Gea.CalcolaQtaFromPezziConf(Cod, Conv(TextCont1.Text, VariantType.Single, ""))
        If QtaGea.Qta <> 0 Then
            Me.UC_Qta.QuantityInput.Text = Conv(QtaGea.Qta, VariantType.String, "")
            Me.UC_Qta.SizeColorInput.Text = Conv(QtaGea.Qta_TC, VariantType.String, "")
        End If
    End Sub

    ''' <summary>
    ''' Opens the linked production plan only when the reference is a positive number.
    ''' </summary>
    Private Sub BtnGoPP_Click(sender As Object, e As RoutedEventArgs) Handles BtnGoPP.Click
        If Conv(TextRifPP.Text, VariantType.Long, "") > 0 Then
            ALRINO.FormGestionePianoProduzione(Conv(TextRifPP.Text, VariantType.Long, ""))
        Else
            Global.ClsB_Base.Global.Messaggio("Riferimento a Documento mancante", "", True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Creates one CRM equipment record per line of the serial field. Each record is keyed on the
    ''' customer and that serial, with the article, site and document date as install date, plus the
    ''' notes when there are any. Both the article and the serials are required, and the user
    ''' confirms the count first.
    ''' </summary>
    Private Sub BtnInsAttrezzatureCRM_Click(sender As Object, e As RoutedEventArgs)

        Dim Articolo As String = Conv(Me.LinkTableCodArt.TxtCod.Text, VariantType.String, "")
        If Articolo = "" Then
            Global.ClsB_Base.Global.Messaggio("Inserire l'Articolo", "", True, False, False)
            Exit Sub
        End If

        Dim Matricole As String = Conv(Me.TextMatricole.Text, VariantType.String, "")
        If Matricole = "" Then
            Global.ClsB_Base.Global.Messaggio("Inserire le Matricole", "", True, False, False)
            Exit Sub
        End If

        Dim NumRighe As Integer = Global.ClsB_Base.Global.NRigheCampoMemo(Matricole)
        Dim Msg As String = ""
        Msg &= Traduci("Saranno associate", GlobalLanguage.I, True, True, False) & " " & CStr(NumRighe) & " " & Traduci("nuove attrezzature nella Scheda Cliente del CRM", GlobalLanguage.I, True, True, False) & vbCrLf
        Msg &= "Si vuole procedere ?"
        If GlobalF35.Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then
            For i As Integer = 1 To NumRighe
                Dim RigaMatr As String = Conv(Global.ClsB_Base.Global.RigaCampoMemo(Matricole, i), VariantType.String, "")


                Dim Chiave As New CRM_Equipment_Chiave
                Chiave = Chiave.GetKeyDefaultValue
                Chiave.CliFor = Conv(Me.CodCliFor, VariantType.String, "")
                Chiave.Matricola = Conv(RigaMatr, VariantType.String, "")
                Dim CRM_Equipment As New CRM_Equipment(Chiave, Nothing)
                CRM_Equipment.CodArt = Articolo
                CRM_Equipment.CodSedeOp = Me.CodSedeOp
                CRM_Equipment.DataInst = Me.DataDoc
                If Conv(Me.TxtNote.Text, VariantType.String, "") <> "" Then
                    CRM_Equipment.Note = Conv(Me.TxtNote.Text, VariantType.String, "")
                End If

                CRM_Equipment.Salva(True, Nothing, Nothing)

            Next

            Global.ClsB_Base.Global.Messaggio("Operazione eseguita correttamente", "", True, False, False)
        End If

    End Sub

    ''' <summary>
    ''' The CRM equipment button is visible only while the serial field has text.
    ''' </summary>
    Private Sub TextMatricole_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextMatricole.TextChanged
        If Conv(Me.TextMatricole.Text, VariantType.String, "") = "" Then
            Me.BtnInsAttrezzatureCRM.Visibility = Visibility.Collapsed
        Else
            Me.BtnInsAttrezzatureCRM.Visibility = Visibility.Visible
        End If
    End Sub
End Class
