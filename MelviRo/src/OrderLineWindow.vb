' Edits a single order line (an OrdiniCliente_Riga) in a dialog, for either a customer or a
' supplier order, binding the line's article, quantities, price and discounts, VAT, commissions,
' dates, lot, containers and extra fields to WPF controls. The caller sets Riga and the public
' context fields before the window loads. Loaded then sets which panels are visible, copies Riga
' into the controls through AssociaControlli in Visualizza mode, and only after that attaches the
' change handlers. Entering an article code pulls in the article's data and its list price, and
' changes to quantity, price or discounts recompute the remaining quantity, the commissions and
' the line total. OK copies the controls back into Riga in Scrivi mode, then either offers to
' create a missing article or writes an edited price back to the price list, and closes with
' DialogResult True.
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows
Imports System.Windows.Media
Imports System.Data

Public Class OrderLineWindow

    ''' <summary>
    ''' The order line being edited. It must be set before the window loads, because Loaded binds
    ''' every control from it at once.
    ''' </summary>
    Public Riga As OrdiniCliente_Riga
    ''' <summary>
    ''' True for a sales line and False for a purchase line; this selects sales or purchase prices,
    ''' price lists, minimum quantities, lead times, counter-accounts and which panels are shown.
    ''' </summary>
    Public IsCliente As Boolean = True
    Public CodCliFor As String = ""
    Public Valuta As String = ""
    Public CodAgente As String = ""
    Public CodSubAgente As String = ""
    Public CodPagam As String = ""
    ''' <summary>
    ''' Document date used as the starting day when a suggested delivery date is computed from the
    ''' article's lead time in CodArtChanged.
    ''' </summary>
    Public DataDoc As Date = Now
    ''' <summary>
    ''' When it is not Indefinito, the article description and notes are translated into this
    ''' language after an article code is entered.
    ''' </summary>
    Public Lingua As GlobalLanguage = GlobalLanguage.Indefinito

    ''' <summary>
    ''' Cleared while LeggiListino loads a price, so that price-list values do not count as a user
    ''' edit. It is first set True at the end of Loaded, after the initial binding.
    ''' </summary>
    Private PrezzoModificato_EventEnabled As Boolean = False
    ''' <summary>
    ''' Set by PrezzoChanged only while event tracking is enabled. ScriviListino does nothing unless
    ''' it is True, so only prices the user edited get written back to the price list.
    ''' </summary>
    Private PrezzoModificato As Boolean = False

    ''' <summary>
    ''' Stops QtaDocChanged from reloading the price list while the save in btnOk_Click is running.
    ''' </summary>
    Private bSaving As Boolean = False             'Flag Settato a Vero nel Ok Button Click

    Private Sub ORDI01DT_WPF_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub

    ''' <summary>
    ''' The order inside this handler matters: visibility and labels are set first, then Riga is
    ''' shown, and the change handlers are added last. Because the handlers are attached afterwards,
    ''' the initial binding fires none of CodArtChanged, PrezzoChanged, ScontiChanged or the
    ''' quantity handlers.
    ''' </summary>
    Private Sub ORDI01DT_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ORDI01DT_WPF.Loaded

        GlobalF35.SetWindow(Me, "", True, True)
        UC_MenuBarPopup.SetControl(False, True, False)

        ' The popup menu bar's save and exit commands go to the same handlers as the OK and Cancel
        ' actions.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        ALRINO.SetLinkTables(LinkTableCodArt, 7, "Codice/Descrizione Articolo", "", True, True, False)
        LinkTableCodArt.TxtDesc.Background = Brushes.White
        LinkTableCodArt.TxtDesc.MaxLength = 50

        Gea.SetComboBox_Variante(ComboVariante)
        If Gea.GBL_VARIANTI = False Then
            PanelVariante.Visibility = Windows.Visibility.Hidden
        End If


        If Gea.GBL_CONTABILITA = False Then
            LinkTableContr.Visibility = Windows.Visibility.Hidden
        End If


        'Nella classe AnagRead c'è il metodo che restituisce il listino
        'Qui cerco se almeno uno dei listini per prezzi vendita o acquisto è codificato 
        'ossia è >=0, altrimenti non carico il campo prezzo 
        If (IsCliente = True And Gea.VisualizzaPrezziVendita() = True) Or
            (IsCliente = False And Gea.VisualizzaPrezziAcquisto() = True) Then
        Else
            ' The price editor and the price-list button are shown only when prices of the
            ' matching side (sales for customers, purchases for suppliers) may be displayed.
            UC_Prezzo.Visibility = Windows.Visibility.Hidden
            BtnGoList.Visibility = Windows.Visibility.Hidden
        End If

        If Gea.GBL_PROVVIGIONI = False Then
            PanelProvvigioni.Visibility = Windows.Visibility.Hidden
        Else
            ' Commissions apply only to customer lines, so the panel stays hidden for suppliers
            ' even when commissions are enabled globally.
            If IsCliente = False Then
                PanelProvvigioni.Visibility = Windows.Visibility.Hidden
            End If
        End If

        If IsCliente = False Then
            PanelAccessori.Visibility = Windows.Visibility.Hidden
        End If


        If Gea.GBL_LOTTI = False Then
            PanelLotto.Visibility = Windows.Visibility.Hidden
        End If


        If IsCliente = False Then
            BtnFindLotti.Visibility = Windows.Visibility.Hidden
            BtnInsLotti.Visibility = Windows.Visibility.Hidden
        End If

        ' The VAT-removal button starts hidden and is shown when the customer's price list is
        ' VAT-inclusive, or always when GBL_AUTOFFICINE is set.
        BtnScorporo.Visibility = Windows.Visibility.Hidden
        Dim AN As New AnagRead(CodCliFor, "AN_LISTINO")
        If Gea.IsListinoIvato(AN.LISTINO) = True Then
            BtnScorporo.Visibility = Windows.Visibility.Visible
        End If


        If Gea.GBL_AUTOFFICINE = True Then
            BtnScorporo.Visibility = Windows.Visibility.Visible
        End If


        Gea.SetComboBox_Esenzione(ComboEsenz)


        ALRINO.SetLinkTables(LinkTableContr, 10, "", "", True, True, False)


        ' A configured caption replaces a label's text only when it is non-empty; otherwise the
        ' label keeps the text it already has.
        If Gea.GBL_MAJOLLY1 <> "" Then LabelANJolly1.Text = Gea.GBL_MAJOLLY1
        If Gea.GBL_MAJOLLY2 <> "" Then LabelANJolly2.Text = Gea.GBL_MAJOLLY2
        If Gea.GBL_MAJOLLY3 <> "" Then LabelANJolly3.Text = Gea.GBL_MAJOLLY3
        If Gea.GBL_MAJOLLY4 <> "" Then LabelANJolly4.Text = Gea.GBL_MAJOLLY4
        If Gea.GBL_MAJOLLY5 <> "" Then LabelANJolly5.Text = Gea.GBL_MAJOLLY5
        If Gea.GBL_MAJOLLY6 <> "" Then LabelANJolly6.Text = Gea.GBL_MAJOLLY6
        If Gea.GBL_MAJOLLY7 <> "" Then LabelANJolly7.Text = Gea.GBL_MAJOLLY7
        If Gea.GBL_MAJOLLY8 <> "" Then LabelANJolly8.Text = Gea.GBL_MAJOLLY8
        If Gea.GBL_MAJOLLY9 <> "" Then LabelANJolly9.Text = Gea.GBL_MAJOLLY9
        If Gea.GBL_MAJOLLY10 <> "" Then LabelANJolly10.Text = Gea.GBL_MAJOLLY10


        ' This binds Riga into the controls. AssociaControlli ends by calling ScontiChanged(9999),
        ' which also refreshes the total.
        AssociaControlli(GlobalIOMode.Visualizza)

        'Calcola subito l'importo della riga e lo visualizza
        TotaleRiga()
        ' Price edits are tracked as user changes only from this point on, so loading the line
        ' does not mark the price as modified.
        PrezzoModificato_EventEnabled = True

        If Gea.GetGBL_USA_CONTENITORI() = True Then
            LabelCont1.Text = Gea.GetGBL_CONTENITORE(1, CodCliFor)
            LabelCont2.Text = Gea.GetGBL_CONTENITORE(2, CodCliFor)
            LabelCont3.Text = Gea.GetGBL_CONTENITORE(3, CodCliFor)
            LabelCont4.Text = Gea.GetGBL_CONTENITORE(4, CodCliFor)
            LabelCont5.Text = Gea.GetGBL_CONTENITORE(5, CodCliFor)

            ' A container with no configured label has its quantity box hidden. An empty first
            ' container also hides the button that converts container pieces into a quantity,
            ' since that button reads TextCont1.
            If Conv(LabelCont1.Text, VariantType.String, "") = "" Then
                TextCont1.Visibility = Windows.Visibility.Hidden
                BtnCnvCalcolaQtaDaConf.Visibility = Windows.Visibility.Hidden
            End If
            If Conv(LabelCont2.Text, VariantType.String, "") = "" Then
                TextCont2.Visibility = Windows.Visibility.Hidden
            End If
            If Conv(LabelCont3.Text, VariantType.String, "") = "" Then
                TextCont3.Visibility = Windows.Visibility.Hidden
            End If
            If Conv(LabelCont4.Text, VariantType.String, "") = "" Then
                TextCont4.Visibility = Windows.Visibility.Hidden
            End If
            If Conv(LabelCont5.Text, VariantType.String, "") = "" Then
                TextCont5.Visibility = Windows.Visibility.Hidden
            End If
        Else
            PanelContenitori.Visibility = Windows.Visibility.Hidden
        End If

        AddHandler LinkTableCodArt.CodChanged, AddressOf CodArtChanged
        AddHandler LinkTableCodArt.CodChanged_NotFound, AddressOf CodArtChanged_NotFound
        AddHandler UC_Prezzo.TotChanged, AddressOf PrezzoChanged
        AddHandler UC_Prezzo.ScontiChanged, AddressOf ScontiChanged
        AddHandler UC_Qta.QtaChanged, AddressOf QtaDocChanged
        AddHandler UC_QtaCons.QtaChanged, AddressOf QtaConsChanged
        AddHandler TxtPercProvvAg.TextChanged, AddressOf PercProvvChanged
        AddHandler TxtImpProvvAg.TextChanged, AddressOf PercProvvChanged
        AddHandler TxtPercProvvSub.TextChanged, AddressOf PercProvvChanged
        AddHandler TxtImpProvvSub.TextChanged, AddressOf PercProvvChanged

        LinkTableCodArt.TxtCod.Focus()

    End Sub


    ''' <summary>
    ''' Closing with DialogResult False leaves Riga untouched, because the controls are copied back
    ''' only in btnOk_Click.
    ''' </summary>
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' The steps run in a fixed order: validate, copy the controls into Riga, update the article
    ''' master or price list from those values, then close. ScriviArticolo reads Riga, so it must
    ''' come after AssociaControlli.
    ''' </summary>
    Private Sub btnOk_Click()
        'Controlla i dati prima di uscire

        'controll tempo di lavorazione piu di 1 e meno di 15 minuti
        If (Conv(TextTempoInst.Text, VariantType.Single, "") > 1 And Conv(TextTempoInst.Text, VariantType.Single, "") < 15) Then
            ' Only values strictly between 1 and 15 are rejected here, so 0, 1 and 15 or more all
            ' pass.
            Messaggio("Il Tempo di Lavorazione deve essere espresso in minuti (minimo 15)", "", True, False, False)
            Exit Sub
        End If

        bSaving = True

        ' In Scrivi mode every control's value is written into Riga, and the remaining quantity
        ' and the rounded line amount are stored as well.
        AssociaControlli(GlobalIOMode.Scrivi)

        'quando viene premuto il pulsante ok
        'e' il momento di aggiornare il magazzino
        ScriviArticolo()


        Me.DialogResult = True

        bSaving = False

    End Sub

    ''' <summary>
    ''' For an article code not found in the warehouse, asks whether to create it. On Yes, it saves
    ''' a new article with the line's description and unit, and with its price as the sale price for
    ''' customers or as the purchase price plus supplier for suppliers. For an existing article it
    ''' calls ScriviListino instead. An empty code does neither.
    ''' </summary>
    Public Sub ScriviArticolo()
        Dim MR As MagaRead = Gea.GetMagaRead(Riga.Prodotto.Art)

        'se l'articolo non esiste a magazzino lo chiedo e lo inserisco 
        If MR.Exist = False Then
            If Conv(Riga.Prodotto.Art, VariantType.String, "") <> "" Then
                Dim s As String
                s = Traduci("Il codice non è presente a magazzino", CType(98, GlobalLanguage), True, True, False) & vbCrLf
                s = s & Traduci("Inserire il nuovo articolo ?", CType(98, GlobalLanguage), True, True, False) & vbCrLf
                If GlobalF35.Wpf_MessageBox(s, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then

                    Dim MA As New Maga(Riga.Prodotto.Art, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                    MA.Descri = Riga.Prodotto.DescrArt
                    If Conv(Riga.Prodotto.Qta.UnMis, VariantType.String, "") <> "" Then MA.UnMis1 = Riga.Prodotto.Qta.UnMis
                    If IsCliente = True Then
                        MA.PrezzoVendita = Riga.Prodotto.Pre
                    Else
                        MA.Forn = CodCliFor
                        MA.PrezzoAcquisto = Riga.Prodotto.Pre
                    End If
                    MA.Salva(True, Nothing, Nothing, "", False, True)
                End If
            End If
        Else
            'altrimenti cerco il prezzo nella tabella dei listini per verificare se è cambiato
            ScriviListino()

        End If

    End Sub


    ''' <summary>
    ''' Moves the data in both directions: Visualizza copies Riga into the controls and Scrivi
    ''' copies the controls into Riga, each BindControl call passing a maximum length and a field
    ''' key. The quantity controls must be configured for the article before their values are shown,
    ''' which is why SettaControlQta runs before the quantities are bound.
    ''' </summary>
    Public Sub AssociaControlli(ByVal Verso As GlobalIOMode)

        Dim bTmp As Boolean

        BindControl(Verso, Riga.Prodotto.Art, LinkTableCodArt.TxtCod, 18, "", "DO_ART")
        BindControl(Verso, Riga.Prodotto.DescrArt, LinkTableCodArt.TxtDesc, 50, "", "DO_DESCRART")

        If Verso = GlobalIOMode.Visualizza Then
            Dim CodArt As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
            ' The article code is read back from the text box it was just bound to, so that the
            ' quantity controls are configured for that article.
            SettaControlQta(CodArt)
        End If

        BindControl(Verso, Riga.Prodotto.Var, ComboVariante, 4, "", "DO_VAR")

        BindControl(Verso, Riga.Prodotto.Qta, UC_Qta.Quantita, 0, "UC", "")
        BindControl(Verso, Riga.QtaCons, UC_QtaCons.Quantita, 0, "UC", "")
        BindControl(Verso, Riga.QtaLan, UC_QtaLan.Quantita, 0, "UC", "")
        BindControl(Verso, Riga.QtaPro, UC_QtaPro.Quantita, 0, "UC", "")
        BindControl(Verso, Riga.QtaImp, UC_QtaImp.Quantita, 0, "UC", "")
        BindControl(Verso, Riga.Prodotto.Pre, UC_Prezzo.Prezzo, 0, "UC", "")

        bTmp = GetGBL_MSG_TOOLTIP_SHOW()
        If bTmp = True Then
            UC_Qta.ToolTip = GetToolTipDesc("DO_QTA")
            UC_QtaCons.ToolTip = GetToolTipDesc("DO_QTACONS")
            UC_QtaRim.ToolTip = "Quantità Rimanente data dalla differenza tra quantità in ordine e quantità consegnata"

            UC_QtaLan.ToolTip = GetToolTipDesc("DO_QTALAN")

            UC_QtaPro.ToolTip = GetToolTipDesc("DO_QTAPRO")
            UC_Prezzo.ToolTip = "Prezzo e sconti applicati"
        End If

        If Verso = GlobalIOMode.Scrivi Then
            Dim fTmp As Single
            ' Unlike CalcolaQtaRimanente, no lower bound is applied here: 10 ordered and 12
            ' delivered stores -2 as the remaining quantity.
            fTmp = Conv(UC_Qta.Quantita.Qta, VariantType.Single, "") - Conv(UC_QtaCons.Quantita.Qta, VariantType.Single, "")
            Riga.QtaRim.Qta = Conv(CType(fTmp, Object), VariantType.Single, "")
        Else
            CalcolaQtaRimanente()
        End If

        'calcolo dell'importo della riga
        If Verso = GlobalIOMode.Scrivi Then
            Dim P As GEA_Prezzi = UC_Prezzo.Prezzo
            Dim Importo As Double
            ' The stored amount is the price, after its discounts as applied by CalcolaImporto,
            ' times the quantity, rounded with the configured euro rounding. TotaleRiga shows the
            ' same calculation without this rounding, formatted to two decimals.
            Importo = Gea.CalcolaImporto(P, Conv(UC_Qta.Quantita.Qta, VariantType.Double, ""), 0)
            Importo = ClsB_Base.Arrotonda(Importo, Gea.GBL_ARROTONDAMENTO_EURO, False)
            Riga.Prodotto.Importo = Conv(Importo, VariantType.Double, "")
        End If

        BindControl(Verso, Riga.Prodotto.NoMovMag, CheckNoMovMag, 0, "", "Non riporta l'articolo nel movimento di magazzino generato dai documenti successivamente generati da questa riga")
        BindControl(Verso, Riga.Prodotto.Pre.ProvvAg, TxtPercProvvAg, 0, "", "DO_PROVVAG")
        BindControl(Verso, Riga.Prodotto.Pre.ImpProvvAg, TxtImpProvvAg, 0, "", "DO_IMPPROVVAG")
        BindControl(Verso, Riga.Prodotto.Pre.ProvvSub, TxtPercProvvSub, 0, "", "DO_PROVVSUB")
        BindControl(Verso, Riga.Prodotto.Pre.ImpProvvSub, TxtImpProvvSub, 0, "", "DO_IMPPROVVSUB")
        BindControl(Verso, Riga.Prodotto.ImpProvv_Segnalatore, TxtImpProvvSegnalatore, 0, "", "DO_IMPPROVV_SEGNALATORE")
        BindControl(Verso, Riga.TempoInst, TextTempoInst, 0, "", "DO_TEMPO_INST")
        BindControl(Verso, Riga.Prodotto.NumPP, TextRifPP, 0, "", "DO_RIFPIANOPROD")

        BindControl(Verso, Riga.Prodotto.Iva.PercIVA, TextPercIVA, 0, "", "DO_PERCIVA")
        BindControl(Verso, Riga.Prodotto.Iva.Esenz, ComboEsenz, 3, "", "DO_ESENZ")

        BindControl(Verso, Riga.DataPCons, DateTimeCons, 0, "", "DO_DATAPCONS")
        BindControl(Verso, Riga.DataRCons, DateTimeRCons, 0, "", "DO_DATARCONS")
        BindControl(Verso, Riga.DataEvasione, DateTimeEvasione, 0, "", "DO_DATA_EVASIONE")


        BindControl(Verso, Riga.Prodotto.Lotto, TextLotto1, 30, "", "DO_LOTTO1")


        BindControl(Verso, Riga.Prodotto.Articoli_Accessori, TextAccessori, 0, "", "DO_ARTICOLI_ACCESSORI")

        BindControl(Verso, Riga.Prodotto.Note, TxtNote, 0, "", "DO_NOTE")

        BindControl(Verso, Riga.Prodotto.Contropartita, LinkTableContr, 9, "", "DO_CONTRVEN")

        BindControl(Verso, Riga.Prodotto.QtaContenitore1, TextCont1, 0, "", "DO_CONTENITORE1")
        BindControl(Verso, Riga.Prodotto.QtaContenitore2, TextCont2, 0, "", "DO_CONTENITORE2")
        BindControl(Verso, Riga.Prodotto.QtaContenitore3, TextCont3, 0, "", "DO_CONTENITORE3")
        BindControl(Verso, Riga.Prodotto.QtaContenitore4, TextCont4, 0, "", "DO_CONTENITORE4")
        BindControl(Verso, Riga.Prodotto.QtaContenitore5, TextCont5, 0, "", "DO_CONTENITORE5")


        BindControl(Verso, Riga.Prodotto.Jolly.J1, TxtANJolly1, 50, "", "DO_MA_JOLLY1")
        BindControl(Verso, Riga.Prodotto.Jolly.J2, TxtANJolly2, 50, "", "DO_MA_JOLLY2")
        BindControl(Verso, Riga.Prodotto.Jolly.J3, TxtANJolly3, 50, "", "DO_MA_JOLLY3")
        BindControl(Verso, Riga.Prodotto.Jolly.J4, TxtANJolly4, 50, "", "DO_MA_JOLLY4")
        BindControl(Verso, Riga.Prodotto.Jolly.J5, TxtANJolly5, 50, "", "DO_MA_JOLLY5")
        BindControl(Verso, Riga.Prodotto.Jolly.J6, TxtANJolly6, 50, "", "DO_MA_JOLLY6")
        BindControl(Verso, Riga.Prodotto.Jolly.J7, TxtANJolly7, 50, "", "DO_MA_JOLLY7")
        BindControl(Verso, Riga.Prodotto.Jolly.J8, TxtANJolly8, 50, "", "DO_MA_JOLLY8")
        BindControl(Verso, Riga.Prodotto.Jolly.J9, TxtANJolly9, 50, "", "DO_MA_JOLLY9")
        BindControl(Verso, Riga.Prodotto.Jolly.J10, TxtANJolly10, 50, "", "DO_MA_JOLLY10")


        If Verso = GlobalIOMode.Scrivi Then
            ' The counter-account description is taken from the link control's description box
            ' because only its code goes through BindControl.
            Riga.Prodotto.Contropartita_Desc = LinkTableContr.TxtDesc.Text
        End If

        'Calcola subito l'importo della riga e lo visualizza
        If Verso = GlobalIOMode.Visualizza Then
            ' 9999 is above 100, so ScontiChanged recomputes the cascaded discount from the three
            ' discount boxes and then refreshes the commissions and the total.
            ScontiChanged(9999)
        End If


        'controllo tipologia di cliente
        If InStr(UCase(COMPANY_NAME), "WELMETOR") > 0 Or InStr(UCase(COMPANY_NAME), "VELVENIA") > 0 Then
            If Gea.Profili_GestisciSoloClienteDiRiferimento() <> "" Then
                LinkTableCodArt.TxtDesc.IsEnabled = False
                UC_Qta.ComboUnMis.IsEnabled = False
                UC_QtaCons.QuantityInput.IsEnabled = False
                UC_QtaLan.QuantityInput.IsEnabled = False
                UC_QtaPro.QuantityInput.IsEnabled = False
                UC_QtaImp.QuantityInput.IsEnabled = False
                PanelIVA.IsEnabled = False
            End If
        End If

    End Sub


    ''' <summary>
    ''' Called when the typed code is not an article code. When codes are linked to customers or
    ''' suppliers, it looks up the article code mapped to CodCliFor and this code, and puts it in
    ''' the code box. It does nothing if no mapping is found.
    ''' </summary>
    Public Sub CodArtChanged_NotFound(ByVal Cod As String, ByVal DR As System.Data.DataRow)
        If Gea.GBL_ASSOCIA_CODICI_CLIFOR = True Then
            Dim bAggiornaArticolo As Boolean = True
            Dim MA As New Maga("", False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
            Dim S As String = MA.GetCodiceCliFor(CodCliFor, Cod)
            If Conv(S, VariantType.String, "") <> "" Then
                LinkTableCodArt.TxtCod.Text = S
            End If
        End If
    End Sub


    ''' <summary>
    ''' Fills the line from the article master whenever the code changes. It returns early on a code
    ''' shorter than GBL_MINCAR_MAGA (for example "AB" when the minimum is 3) or on an unknown
    ''' article, and ends by loading the list price.
    ''' </summary>
    Public Sub CodArtChanged(ByVal Cod As String, ByVal DR As System.Data.DataRow)
        If Gea.GBL_MINCAR_MAGA > 0 And Cod.Length < Gea.GBL_MINCAR_MAGA Then Exit Sub

        'leggo dal magazzino e pulisco il campo descrizione art
        Dim MA As MagaRead = Gea.GetMagaRead(Cod)
        If MA.Exist = False Then Exit Sub

        If IsCliente = True Then
            'vendita 
            If Conv(MA.QTAMIN_FATTURABILE, VariantType.Single, "") > Conv(UC_Qta.QuantityInput.Text, VariantType.Single, "") Then UC_Qta.QuantityInput.Text = MA.QTAMIN_FATTURABILE
        Else
            'acquisto
            If Conv(MA.QTAMIN_ACQUISTO, VariantType.Single, "") > Conv(UC_Qta.QuantityInput.Text, VariantType.Single, "") Then UC_Qta.QuantityInput.Text = MA.QTAMIN_ACQUISTO
        End If

        SettaControlQta(Cod)

        UC_Qta.SetUnMis(MA.UnMis1)

        TextPercIVA.Text = MA.IVA
        Form.SetComboBox_Value(ComboEsenz, MA.Esenz)

        If IsCliente Then
            LinkTableContr.TxtCod.Text = MA.ContrVen
        Else
            LinkTableContr.TxtCod.Text = MA.ContrAcq
        End If

        If MA.DesAggInDoc Then TxtNote.Text = MA.DesAgg

        If Lingua <> GlobalLanguage.Indefinito Then
            ' Runs after the notes have been filled from the additional description, so the
            ' translation sees the final description and notes.
            Gea.TraduzioneDescrizioneArticoli(Lingua, Cod, LinkTableCodArt.TxtDesc.Text, TxtNote.Text)
        End If


        'imposto la data di consegna suggerita in base al lead time dell'articolo
        Try

            Dim GG As Integer = 0
            If IsCliente Then
                If Conv(MA.GG_EVASIONE, VariantType.Integer, "") > 0 Then
                    GG = Conv(MA.GG_EVASIONE, VariantType.Integer, "")
                End If
            Else
                If Conv(MA.GG_APPROVVIGIONAMENTO, VariantType.Integer, "") > 0 Then
                    GG = Conv(MA.GG_APPROVVIGIONAMENTO, VariantType.Integer, "")
                End If
            End If

            ' With no positive lead time, the line's stored delivery date is kept. Otherwise the
            ' date starts at DataDoc and moves forward one working day GG times. Each step adds
            ' days until it reaches a day that is neither a Saturday nor reported by IsFestivo, so
            ' with no holidays reported a Monday with GG=3 gives Thursday.
            If GG = 0 Then
                DateTimeCons.DateValue = Conv(Riga.DataPCons, VariantType.Date, "")
            Else
                Dim DataCons As Date = Conv(DataDoc, VariantType.Date, "")
                For i As Integer = 1 To Conv(GG, VariantType.Integer, "")
                    Do
                        DataCons = DataCons.AddDays(1)
                    Loop While IsFestivo(DataCons) OrElse DataCons.DayOfWeek = DayOfWeek.Saturday
                Next
                DateTimeCons.DateValue = Conv(DataCons, VariantType.Date, "")
            End If


        Catch ex As Exception
        End Try


        TxtANJolly1.Text = MA.Jolly.J1
        TxtANJolly2.Text = MA.Jolly.J2
        TxtANJolly3.Text = MA.Jolly.J3
        TxtANJolly4.Text = MA.Jolly.J4
        TxtANJolly5.Text = MA.Jolly.J5
        TxtANJolly6.Text = MA.Jolly.J6
        TxtANJolly7.Text = MA.Jolly.J7
        TxtANJolly8.Text = MA.Jolly.J8
        TxtANJolly9.Text = MA.Jolly.J9
        TxtANJolly10.Text = MA.Jolly.J10


        Try
            If MA.NoMovMag = True Then
                CheckNoMovMag.IsChecked = True
            Else
                CheckNoMovMag.IsChecked = False
            End If
        Catch ex As Exception
        End Try


        ' An inactive article is flagged by putting the inactive marker in front of the notes, and
        ' the line is not blocked.
        If MA.NonAttivo = True Then
            TxtNote.Text = Gea.CONST_NONATTIVO & " " & TxtNote.Text
        End If

        ' Called last, so that the price lookup uses the quantity as already raised to the article
        ' minimum.
        LeggiListino()

    End Sub

    ''' <summary>
    ''' A selected variant whose code has no description in MA_VARIANTI stops here, and the price is
    ''' not reloaded. An empty selection reloads the price for the article without a variant.
    ''' </summary>
    Private Sub ComboVariante_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboVariante.SelectionChanged
        Dim CodVar As String = ""
        Try
            CodVar = Conv(ComboVariante.SelectedValue.Value, VariantType.String, "")
        Catch ex As Exception
        End Try

        If CodVar <> "" Then
            Dim S As String
            S = LeggiTabella("MA_VARIANTI", "WHERE MA_COD = " & CSQL(CodVar, ConvSQL.Default, False), "MA_DESCRI", Nothing, Nothing)
            If S = "" Then Exit Sub
        End If

        LeggiListino()
    End Sub

    ''' <summary>
    ''' Builds the price-list key from the sales or purchase side, the customer or supplier, the
    ''' currency, the article code and the variant, as ScriviListino needs it. Any exception while
    ''' building it returns Nothing.
    ''' </summary>
    Private Function Listino_GetListPK() As Listino_Chiave

        Try

            Dim PK As Listino_Chiave = Nothing

            If IsCliente = True Then
                'listino vendita
                PK.Tipo = GEA_TipoListino.Vendite
            Else
                'Listino Acquisto
                PK.Tipo = GEA_TipoListino.Acquisti
            End If

            PK.CliFor = Conv(CodCliFor, VariantType.String, "")
            PK.Valuta = Conv(Valuta, VariantType.String, "")
            PK.CodArt = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
            PK.Var = Form.GetComboBox_Value(ComboVariante, True)

            Return PK

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Looks up the complete price for the current article, variant and quantity through a
    ''' temporary order header that carries the order type for the side, the customer or supplier,
    ''' the currency and the agent.
    ''' </summary>
    Public Sub LeggiListino()

        ' Event tracking is switched off while the looked-up price is pushed into the price
        ' control, so that ScriviListino does not take it for a user edit.
        PrezzoModificato_EventEnabled = False

        Dim LS As New OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing)
        If IsCliente = True Then
            LS.TipoDocumento = Gea.GetGBL_TIPOORDINE_ORDINE()
        Else
            LS.TipoDocumento = Gea.GetGBL_TIPOORDINE_ORDFOR()
        End If
        LS.CliForFat = Conv(CodCliFor, VariantType.String, "")
        LS.Valuta = Conv(Valuta, VariantType.String, "")
        LS.Agente = Conv(CodAgente, VariantType.String, "")
        ' The header date is fixed at 1/1/1900 rather than DataDoc; ScontiChanged builds its
        ' header the same way.
        LS.Num_Es.Data = Conv(#1/1/1900#, VariantType.Date, "")

        Dim P As GEA_Prezzi = Nothing

        P = LS.LeggiListinoCompleto( _
            Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, ""), _
            Form.GetComboBox_Value(ComboVariante, True), _
            Conv(UC_Qta.QuantityInput.Text, VariantType.Single, ""), _
            Nothing _
            )

        ' A zero price leaves the current price, commissions and notes unchanged, so a manually
        ' entered price is kept when the list has nothing for this article.
        If (P.Prezzo <> 0) Then

            BindControl(GlobalIOMode.Visualizza, P, UC_Prezzo.Prezzo, 0, "UC", "")

            BindControl(GlobalIOMode.Visualizza, P.ProvvAg, TxtPercProvvAg, 0, "", "")
            BindControl(GlobalIOMode.Visualizza, P.ProvvSub, TxtPercProvvSub, 0, "", "")

            'stampo il prezzo e i seguenti campi solo se il prezzo era abilitato
            'prezzo acquisto / vendita 
            'provv ag / sub
            'annotazioni 
            P.AddToTXTNote(TxtNote)


            ScontiChanged(9999)

        End If

        PrezzoModificato_EventEnabled = True

    End Sub

    ''' <summary>
    ''' Writes the price, discounts and agent and sub-agent commission percentages from the controls
    ''' into the price-list entry for this article. It runs only when the user edited the price
    ''' after loading.
    ''' </summary>
    Public Sub ScriviListino()

        If PrezzoModificato = False Then Exit Sub

        Dim PK As Listino_Chiave = Listino_GetListPK()

        Dim P As GEA_Prezzi = Nothing

        BindControl(GlobalIOMode.Scrivi, P, UC_Prezzo.Prezzo, 0, "UC", "")

        BindControl(GlobalIOMode.Scrivi, P.ProvvAg, TxtPercProvvAg, 0, "", "")
        BindControl(GlobalIOMode.Scrivi, P.ProvvSub, TxtPercProvvSub, 0, "", "")
        Gea.AggiornaListino(PK, P, True)

    End Sub


    ''' <summary>
    ''' Every price change refreshes the total, but only a change made while tracking is on marks
    ''' the price as modified.
    ''' </summary>
    Public Sub PrezzoChanged(ByVal V As Double)
        If PrezzoModificato_EventEnabled = True Then PrezzoModificato = True
        TotaleRiga()
    End Sub


    ''' <summary>
    ''' A ScontoTot above 100 means the total discount must be recomputed from the three cascaded
    ''' discounts. With 10, 20 and 5: the second adds 90/100 × 20 = 18, giving 28; the third adds
    ''' 72/100 × 5 = 3.6, giving 31.6. The commission percentages are then looked up by discount
    ''' band for the article, agent, sub-agent and payment terms.
    ''' </summary>
    Public Sub ScontiChanged(ByVal ScontoTot As Single)

        If Gea.GetGBL_PROVVIGIONI() = True Then
            If Gea.GBL_PROVVIGIONI_SCAGLIONI = True Then

                If ScontoTot > 100 Then
                    Dim PercSconto1 As Single
                    Dim PercSconto2 As Single
                    Dim PercSconto3 As Single
                    PercSconto1 = Conv(UC_Prezzo.TxtSc1.Text, VariantType.Single, "")
                    PercSconto2 = (100 - PercSconto1) / 100 * Conv(UC_Prezzo.TxtSc2.Text, VariantType.Single, "")
                    PercSconto1 += PercSconto2
                    PercSconto3 = (100 - PercSconto1) / 100 * Conv(UC_Prezzo.TxtSc3.Text, VariantType.Single, "")
                    PercSconto1 += PercSconto3
                    ScontoTot = PercSconto1
                End If

                Dim CodArt As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
                Dim CodVar As String = Form.GetComboBox_Value(ComboVariante, True)
                Dim DC As Documenti = New Documenti
                DC.CliForFat = Conv(CodCliFor, VariantType.String, "")
                DC.Valuta = Conv(Valuta, VariantType.String, "")
                DC.Agente = Conv(CodAgente, VariantType.String, "")
                DC.Num_Es.Data = Conv(#1/1/1900#, VariantType.Date, "")
                ' The two percentage text boxes are passed in so that LeggiProvvigioni can fill
                ' them.
                DC.LeggiProvvigioni(TxtPercProvvAg.Text, TxtPercProvvSub.Text, CodArt, CodVar, ScontoTot, CodAgente, CodSubAgente, CodPagam)
            End If
        End If

        TotaleRiga()

    End Sub


    Public Sub QtaDocChanged(ByVal V As Double, ByVal V_TC As String)

        ' With quantity-band price lists, a quantity change can move the line into another band,
        ' so the price is reloaded, except while OK is saving.
        If Gea.GetGBL_LISTINI_SCAGLIONI() And bSaving = False Then LeggiListino()
        CalcolaQtaRimanente()
        TotaleRiga()

    End Sub

    ''' <summary>
    ''' A commission cannot be both a percentage and an amount; when both are above zero the
    ''' percentage is cleared and the amount is kept. Clearing it fires this handler again, which
    ''' then finds the percentage at zero and changes nothing.
    ''' </summary>
    Public Sub PercProvvChanged()

        If Conv(TxtPercProvvAg.Text, VariantType.Single, "") > 0 And Conv(TxtImpProvvAg.Text, VariantType.Double, "") > 0 Then
            TxtPercProvvAg.Text = "0"
        End If

        If Conv(TxtPercProvvSub.Text, VariantType.Single, "") > 0 And Conv(TxtImpProvvSub.Text, VariantType.Double, "") > 0 Then
            TxtPercProvvSub.Text = "0"
        End If

    End Sub

    Public Sub QtaConsChanged(ByVal V As Double, ByVal V_TC As String)

        CalcolaQtaRimanente()

    End Sub


    Public Sub QtaRimChanged(ByVal V As Double, ByVal V_TC As String)

        CalcolaQtaRimanente()

    End Sub

    ''' <summary>
    ''' Shows ordered minus delivered quantity, read-only. A positive remainder is shown in red;
    ''' zero or an over-delivery is shown as 0 in green. For example, 10 ordered and 4 delivered
    ''' shows 6 in red, while 10 ordered and 12 delivered shows 0 in green.
    ''' </summary>
    Public Sub CalcolaQtaRimanente()

        'evito che le quantita rimanente possa andare in negativo
        Dim Q As GEA_Quantita = UC_Qta.Quantita

        ' The delivered quantity takes the ordered unit first so that the two quantities can be
        ' subtracted.
        UC_QtaCons.SetUnMis(UC_Qta.Quantita.UnMis)

        'verifica se le qta sono coerenti per poter effettuare la differenza
        Q = Gea.GEAQTA_Sottrae(UC_Qta.Quantita, UC_QtaCons.Quantita)
        If Q.Qta > 0 Then
            UC_QtaRim.Quantita = Q
            UC_QtaRim.QuantityInput.Foreground = Brushes.Red
        Else
            UC_QtaRim.Quantita = Gea.GEAQTA_SetQta(UC_QtaRim.Quantita, 0, "")
            UC_QtaRim.QuantityInput.Foreground = Brushes.Green
        End If

        UC_QtaRim.QuantityInput.IsEnabled = False

    End Sub


    ''' <summary>
    ''' Sets the caption of each quantity control and ties it to the article. The ready-quantity
    ''' control is captioned as quantity in delivery on purchase lines.
    ''' </summary>
    Public Sub SettaControlQta(ByVal CodiceArticolo As String)

        UC_Qta.SetControl("Quantità", True, CodiceArticolo, "", "")
        UC_QtaCons.SetControl("Qta Consegnata", True, CodiceArticolo, "", "")
        UC_QtaRim.SetControl("Qta Rimanente", True, CodiceArticolo, "", "")
        UC_QtaLan.SetControl("Q.In Produzione", True, CodiceArticolo, "", "")

        Dim S As String = "Qta Pronta"

        If IsCliente = False Then
            S = "Q.In Consegna"
        End If

        UC_QtaPro.SetControl(S, True, CodiceArticolo, "", "")
        UC_QtaImp.SetControl("Qta Impegnata (NON USATO)", True, CodiceArticolo, "", "")

    End Sub

    ''' <summary>
    ''' Only displays the total, computed as price with discounts times quantity, formatted with two
    ''' decimals. Nothing is stored on Riga here.
    ''' </summary>
    Public Sub TotaleRiga()

        Dim P As GEA_Prezzi = UC_Prezzo.Prezzo
        Dim Importo As Double
        Importo = Gea.CalcolaImporto(P, Conv(UC_Qta.Quantita.Qta, VariantType.Double, ""), 0)

        LabelTotale.Content = "Totale riga : " & String.Format("{0:n2}", Conv(Importo, VariantType.Double, ""))

    End Sub

    ''' <summary>
    ''' After the user confirms, removes VAT from the price using the line's VAT rate, or if that is
    ''' 0 the article's rate, or if that is also 0 the default order rate. For example, 122 at 22%
    ''' becomes 122 / 122 × 100 = 100, rounded with the euro rounding.
    ''' </summary>
    Private Sub BtnScorporo_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnScorporo.Click

        Dim S As String = ""
        S = S & Traduci("Si vuole scorporare l'IVA dal prezzo ?", CType(98, GlobalLanguage), True, True, False)
        If GlobalF35.Wpf_MessageBox(S, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then

            Dim CodArt As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
            Dim Prezzo As GEA_Prezzi = UC_Prezzo.Prezzo
            Dim IVA As Single = Conv(TextPercIVA.Text, VariantType.Single, "")
            If IVA = 0 Then
                Dim MA As New Maga(CodArt, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                IVA = MA.IVA
                If IVA = 0 Then IVA = Gea.GetGBL_IVAORD()
            End If
            Prezzo.Prezzo = Arrotonda((Prezzo.Prezzo / (100 + IVA) * 100), Gea.GBL_ARROTONDAMENTO_EURO, False)
            UC_Prezzo.Prezzo = Prezzo

        End If

    End Sub


    ''' <summary>
    ''' Searches lots for the article and variant with a requested quantity of zero, and fills the
    ''' lot box only when a lot is returned.
    ''' </summary>
    Private Sub BtnLottiRicerca_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim CodArt As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
        Dim CodVar As String = Form.GetComboBox_Value(ComboVariante, True)
        Dim QtaRich As GEA_Quantita = Nothing
        QtaRich = Gea.GEAQTA_SetQta(QtaRich, 0, "0")
        Dim Lotto As String = ALRINO.GestioneColonneLotti_Ricerca(CodArt, CodVar, QtaRich, "")
        If Conv(Lotto, VariantType.String, "") <> "" Then TextLotto1.Text = Lotto

    End Sub

    ''' <summary>
    ''' Asks for the next progressive lot code and fills the lot box only when one comes back.
    ''' </summary>
    Private Sub BtnLottiProgr_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim Lotto As String = ALRINO.GestioneColonneLotti_AssegnaProgr()
        If Conv(Lotto, VariantType.String, "") <> "" Then TextLotto1.Text = Lotto

    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Help()
    End Sub

    Private Sub BtnCreaAccessori_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        GestioneArticoliAccessori()
    End Sub

    ''' <summary>
    ''' Opens the accessory-articles dialog modally, passing this window's accessories, notes and
    ''' price text boxes themselves so that the dialog can write into them, along with the line
    ''' quantity and the customer context. Any exception is swallowed.
    ''' </summary>
    Public Sub GestioneArticoliAccessori()
        Try
            Me.Opacity = 1

            Dim FORM As New DOC_01_ACC_WPF

            FORM.Owner = Me

            FORM.WND_PADRE = Me

            FORM.TEXTBOX_Accessori = TextAccessori
            FORM.TEXTBOX_Note = TxtNote
            FORM.TEXTBOX_Prezzo = UC_Prezzo.TxtPrezzo
            FORM.Qta_Padre = Conv(UC_Qta.QuantityInput.Text, VariantType.Single, "")
            FORM.CodAgente = CodAgente
            FORM.CodCliFor = CodCliFor
            FORM.Valuta = Valuta

            FORM.ShowDialog()

            Me.Opacity = 1

        Catch ex As Exception
        End Try
    End Sub


    Private Sub BtnGoList_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoList.Click
        ' Opens the price-list maintenance for the same key values used by LeggiListino: side,
        ' customer or supplier, currency, article and variant.
        Dim PK As Listino_Chiave = Gea.Listino_GetPK(IsCliente, Conv(CodCliFor, VariantType.String, ""), Conv(Valuta, VariantType.String, ""), Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, ""), Form.GetComboBox_Value(ComboVariante, True))
        ALRINO.FormGestioneListino(PK)
    End Sub


    Private Sub BtnGoPP_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoPP.Click
        ' Opens the production plan only when the reference is a positive number; otherwise it
        ' shows a missing-reference message.
        If Conv(TextRifPP.Text, VariantType.Long, "") > 0 Then
            ALRINO.FormGestionePianoProduzione(Conv(TextRifPP.Text, VariantType.Long, ""))
        Else
            Messaggio("Riferimento a Documento mancante", "", True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Converts the pieces in the first container box into a line quantity for the article. The
    ''' quantity and size/colour inputs are overwritten only when the result is non-zero.
    ''' </summary>
    Private Sub BtnCnvCalcolaQtaDaConf_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim CodArt As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
        Dim RETURN_GEA_Q As GEA_Quantita = Gea.CalcolaQtaFromPezziConf(CodArt, Conv(TextCont1.Text, VariantType.Single, ""))
        If RETURN_GEA_Q.Qta <> 0 Then
            UC_Qta.QuantityInput.Text = Conv(RETURN_GEA_Q.Qta, VariantType.String, "")
            UC_Qta.SizeColorInput.Text = Conv(RETURN_GEA_Q.Qta_TC, VariantType.String, "")
        End If
    End Sub


End Class
