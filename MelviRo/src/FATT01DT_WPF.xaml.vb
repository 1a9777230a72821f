' Provides a modal WPF dialog for editing one line of a customer invoice. The line comes from the
' public Riga field together with header context fields that the caller sets before showing the
' window. On load, the Riga values are copied into the controls and the change handlers are
' attached. Choosing an item, a variant or a quantity then pulls item master data, list prices,
' commissions and the per-line packaging levy into the controls, and each change refreshes the
' line total label. On save, the control values are written back to Riga, the dialog offers to
' create a missing item or stores a changed price in the price list, and it runs a stock check
' before closing with DialogResult True.
Imports System.Windows
Imports System.Windows.Media
Imports ClsB_BaseUC
Imports ClsB_Base
Imports GarroNor
Imports LormeTo

Public Class InvoiceRowEditor
    ''' <summary>
    ''' Row being edited; it must be set before the window loads, because the Loaded handler binds
    ''' every control from it and the OK path writes every control back into it.
    ''' </summary>
    Public Riga As FattureCliente_Riga
    ''' <summary>
    ''' Customer code used to read the customer record, the per-customer container labels, the
    ''' price-list key, and the commission and price lookups.
    ''' </summary>
    Public CodCliFor As String = ""
    Public Valuta As String = ""
    Public CodAgente As String = ""
    Public CodSubAgente As String = ""
    Public CodPagam As String = ""
    ''' <summary>
    ''' Document date passed to the price-list and commission lookups, so prices valid on that date
    ''' are the ones proposed.
    ''' </summary>
    Public DataDoc As Date = Now
    ''' <summary>
    ''' Levy percentage copied into the temporary document that CalcolaCONAI uses for the per-line
    ''' packaging amounts.
    ''' </summary>
    Public PercCONAI As Single = 0.0
    ''' <summary>
    ''' Warehouse passed to the below-stock check and to the serial-number search dialog.
    ''' </summary>
    Public Magaz As String = Gea.GBL_MAGAZ
    Public Causale As String = Gea.GBL_CAUSALI_VENDITA
    Public CodSedeOp As String = ""
    Public Lingua As ClsB_Base.Global.GlobalLanguage = Global.ClsB_Base.Global.GlobalLanguage.Italiano

    ''' <summary>
    ''' Gate for PrezzoChanged. While it is False, price changes made by code (initial binding,
    ''' LeggiListino) do not set PrezzoModificato, so only a price the user changes by hand is later
    ''' written back to the price list.
    ''' </summary>
    Dim PrezzoModificato_EventEnabled As Boolean = False

#Region "Form Events"
    ''' <summary>
    ''' Set by PrezzoChanged and read by ScriviListino. It stays False unless the price changed
    ''' while the gate above was open.
    ''' </summary>
    Private PrezzoModificato As Boolean = False
    ''' <summary>
    ''' True only while btnOk_Click runs. QtaDocChanged reads it so it does not reload list prices
    ''' over the values being saved.
    ''' </summary>
    Private bSaving As Boolean = False

    ''' <summary>
    ''' Lets the user drag the window by pressing the left mouse button anywhere on it.
    ''' </summary>
    Private Sub FATT01DT_WPF_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub

    ''' <summary>
    ''' Prepares the controls, binds them from Riga, and only then attaches the change handlers.
    ''' Because the handlers are added last, filling the controls from the row does not run
    ''' CodArtChanged, PrezzoChanged or QtaDocChanged, so the stored row values are not overwritten
    ''' by item or list data.
    ''' </summary>
    Private Sub FATT01DT_WPF_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles FATT01DT_WPF.Loaded
        '-----------------------------------------------------
        '   Setta Finestra
        '
        '------------------------------------------------------
        SetWindow(Me)

        '-----------------------------------------
        '   Assegna Coant associati alle label
        '-----------------------------------------
        UC_MenuBarPopup.SetControl()
        ' The popup menu bar's save and exit commands go to the same routines as the OK and Cancel
        ' buttons.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        '------------------------
        '   link table
        '------------------------
        ALRINO.SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo")
        LinkTableCodArt.TxtDesc.Background = Brushes.White
        ' Matches the 50-character limit used when the description is bound in AssociaControlli.
        LinkTableCodArt.TxtDesc.MaxLength = 50
        Gea.SetComboBox_Dipendente(ComboDipendente)
        Gea.SetComboBox_Variante(ComboVariante)

        '----------------------------------
        '   setta gestioni speciali
        '----------------------------------
        If Not Gea.GBL_VARIANTI Then
            PanelVariante.Visibility = Windows.Visibility.Collapsed
        End If
        If Not Gea.GBL_CONTABILITA Then
            LinkTableContr.Visibility = Windows.Visibility.Collapsed
        End If

        ' When sales prices must not be shown, the price editor and the button that opens the
        ' price list are both hidden.
        If Not Gea.VisualizzaPrezziVendita() Then
            UC_Prezzo.Visibility = Windows.Visibility.Collapsed
            BtnGoList.Visibility = Windows.Visibility.Collapsed
        End If
        If Not Gea.GBL_PROVVIGIONI Then
            PanelProvvigioni.Visibility = Windows.Visibility.Collapsed
        End If
        If Not Gea.GBL_LOTTI Then
            PanelLotto.Visibility = Windows.Visibility.Collapsed
        End If
        If Not Gea.GBL_IMBALLI Then
            PanelCONAI.Visibility = Windows.Visibility.Collapsed
        End If

        ' The VAT-removal button and the add-one-cent VAT option start hidden, and each of the
        ' three checks below can turn them on.
        Dim bShowScorporo As Boolean = False
        BtnScorporo.Visibility = Windows.Visibility.Collapsed
        CheckIVA_Add1Cent.Visibility = Windows.Visibility.Collapsed

        ' The customer record is read to check whether its price list already includes VAT. If it
        ' does, prices entered here are gross, and removing the VAT is useful.
        Dim anagCli As Anag = Gea.GetAnag(CodCliFor)
        If Gea.IsListinoIvato(anagCli.LISTINO) Then bShowScorporo = True
        If Gea.GBL_AUTOFFICINE Then bShowScorporo = True

        ' A company name whose first 15 characters, uppercased, match a fixed value also enables
        ' the button.
        If UCase(Mid(GetCOMPANY_NAME(), 1, 15)) = "BIANCHI ALBERTO" Then
            bShowScorporo = True
        End If

        If bShowScorporo Then
            BtnScorporo.Visibility = Windows.Visibility.Visible
            CheckIVA_Add1Cent.Visibility = Windows.Visibility.Visible
        End If

        '-----------------------------------------------------------------------
        '   LinkTable Comboboxes
        '----------------------------------------------------------------------
        Gea.SetComboBox_Esenzione(ComboEsenz)
        ALRINO.SetLinkTables(LinkTableContr, GEA_SetLinkTable.Contropartita)

        '-----------------------------------------------------
        '   Radio Button Rif. Ricevuta Fiscale
        '------------------------------------------------------
        SuperRadioButtonRifRicFisc.SetControl(1, "Tipo Documento")
        ' Index 0 means a transport document and index 1 a fiscal receipt. BtnGoDDT_Click relies
        ' on index 1 to look up an invoice instead of a transport document.
        SuperRadioButtonRifRicFisc.SetDescription("Doc.di Trasporto", 0)
        SuperRadioButtonRifRicFisc.SetDescription("Ricevuta Fiscale", 1)

        UC_NumDDT.SetControl("DDT/Ric.Fisc.", , 1000)

        '---------------------------------------
        '   Traduzione Colonne Anagrafica jolly
        '----------------------------------------
        If Gea.GBL_MAJOLLY1 <> "" Then LabelANJolly1.Text = Gea.GBL_MAJOLLY1
        ' Each extra-field label keeps its default text unless a custom caption is configured for
        ' it.
        If Gea.GBL_MAJOLLY2 <> "" Then LabelANJolly2.Text = Gea.GBL_MAJOLLY2
        If Gea.GBL_MAJOLLY3 <> "" Then LabelANJolly3.Text = Gea.GBL_MAJOLLY3
        If Gea.GBL_MAJOLLY4 <> "" Then LabelANJolly4.Text = Gea.GBL_MAJOLLY4
        If Gea.GBL_MAJOLLY5 <> "" Then LabelANJolly5.Text = Gea.GBL_MAJOLLY5
        If Gea.GBL_MAJOLLY6 <> "" Then LabelANJolly6.Text = Gea.GBL_MAJOLLY6
        If Gea.GBL_MAJOLLY7 <> "" Then LabelANJolly7.Text = Gea.GBL_MAJOLLY7
        If Gea.GBL_MAJOLLY8 <> "" Then LabelANJolly8.Text = Gea.GBL_MAJOLLY8
        If Gea.GBL_MAJOLLY9 <> "" Then LabelANJolly9.Text = Gea.GBL_MAJOLLY9
        If Gea.GBL_MAJOLLY10 <> "" Then LabelANJolly10.Text = Gea.GBL_MAJOLLY10



        ' Copies Riga into the controls. This happens before TotaleRiga so the first total shown
        ' uses the loaded price and quantity.
        AssociaControlli(GlobalIOMode.Bind_to_Control)

        '-------------------------------
        '   Calcola Totale Riga
        '--------------------------------
        TotaleRiga()

        ' Opened only now, so any price change raised while the controls were being filled does
        ' not count as a user edit.
        PrezzoModificato_EventEnabled = True

        '----------------------------------------------------
        '   carica gestione contenitori
        '-----------------------------------------------------
        If Gea.GetGBL_USA_CONTENITORI Then

            ' Container captions depend on the customer. An empty caption hides its quantity box.
            LabelCont1.Text = Gea.GetGBL_CONTENITORE(1, CodCliFor)
            LabelCont2.Text = Gea.GetGBL_CONTENITORE(2, CodCliFor)
            LabelCont3.Text = Gea.GetGBL_CONTENITORE(3, CodCliFor)
            LabelCont4.Text = Gea.GetGBL_CONTENITORE(4, CodCliFor)
            LabelCont5.Text = Gea.GetGBL_CONTENITORE(5, CodCliFor)

            ' Hiding the first box also hides the pieces-to-quantity button, because that button
            ' reads its value from TextCont1.
            If Conv(LabelCont1.Text, VariantType.String) = "" Then
                TextCont1.Visibility = Windows.Visibility.Collapsed
                BtnCnvCalcolaQtaDaConf.Visibility = Windows.Visibility.Collapsed
            End If
            If Conv(LabelCont2.Text, VariantType.String) = "" Then TextCont2.Visibility = Windows.Visibility.Collapsed
            If Conv(LabelCont3.Text, VariantType.String) = "" Then TextCont3.Visibility = Windows.Visibility.Collapsed
            If Conv(LabelCont4.Text, VariantType.String) = "" Then TextCont4.Visibility = Windows.Visibility.Collapsed
            If Conv(LabelCont5.Text, VariantType.String) = "" Then TextCont5.Visibility = Windows.Visibility.Collapsed
        Else
            PanelContenitori.Visibility = Windows.Visibility.Collapsed
        End If

        ' The handlers are attached here, after binding; see the note on the Loaded handler.
        AddHandler LinkTableCodArt.CodChanged, AddressOf CodArtChanged
        AddHandler UC_Prezzo.TotChanged, AddressOf PrezzoChanged
        AddHandler UC_Prezzo.ScontiChanged, AddressOf ScontiChanged

        AddHandler UC_Qta.QtaChanged, AddressOf QtaDocChanged
        AddHandler TxtPercProvvAg.TextChanged, AddressOf PercProvvChanged
        AddHandler TxtImpProvvAg.TextChanged, AddressOf PercProvvChanged
        AddHandler TxtPercProvvSub.TextChanged, AddressOf PercProvvChanged
        AddHandler TxtImpProvvSub.TextChanged, AddressOf PercProvvChanged


        '---------------------------------------------------------------------
        '   Autofocus sul controllo Codice Articolo
        '--------------------------------------------------------------------
        LinkTableCodArt.TxtCod.Focus()

    End Sub

    ''' <summary>
    ''' Closing with False leaves Riga unchanged, because values are written back only in
    ''' btnOk_Click.
    ''' </summary>
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' Save sequence: write the controls into Riga, create the item or update the price list, run
    ''' the below-stock check, then close. Setting DialogResult to True closes the dialog, and
    ''' bSaving is then cleared.
    ''' </summary>
    Private Sub btnOk_Click()
        '---------------------------------------
        '    Salva 
        '---------------------------------------
        bSaving = True
        AssociaControlli(GlobalIOMode.Bind_to_Object)

        ScriviArticolo()

        '-----------------------
        '   Gestione Sottoscorta
        '-----------------------
        VerificaSottoScorta()


        Me.DialogResult = True
        bSaving = False
    End Sub

    ''' <summary>
    ''' For a code missing from the item master, asks whether to create it (No is the default
    ''' button) from the row's description, unit and price. An empty code skips the question, and
    ''' declining leaves the row as entered. For an existing item, the price list is updated
    ''' instead. A newly created item does not get a price-list entry here.
    ''' </summary>
    Public Sub ScriviArticolo()
        Dim ma As MagaRead = Gea.GetMagaRead(Riga.Prodotto.Art)
        If Not ma.Exist Then
            '---------------------------------------
            '   Se non esiste propone di inserirlo
            '--------------------------------------
            If Conv(Riga.Prodotto.Art, VariantType.String) <> "" Then
                Dim msg As String = Traduci("Il codice non è presente a magazzino") & vbCrLf
                msg &= Traduci("Inserire il nuovo articolo ?") & vbCrLf

                Dim ris As Windows.Forms.DialogResult = Wpf_MessageBox(msg, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2)
                If ris = Windows.Forms.DialogResult.Yes Then
                    Dim Alfa As New Maga(Riga.Prodotto.Art)
                    Alfa.Descri = Riga.Prodotto.DescrArt
                    ' An empty unit of measure on the row leaves the new item's default unit in
                    ' place.
                    If Conv(Riga.Prodotto.Qta.UnMis, VariantType.String) <> "" Then Alfa.UnMis1 = Riga.Prodotto.Qta.UnMis

                    Alfa.PrezzoVendita = Riga.Prodotto.Pre
                    Alfa.Salva(True)

                End If
            End If
        Else
            '----------------------------
            '   Salvataggio Listino
            '-----------------------------
            Me.ScriviListino()
        End If

    End Sub

#End Region

#Region "Gestione Collegamento Interfaccia/Oggetto Dati"
    ''' <summary>
    ''' Two-way mapping between Riga and the controls. The same list of BindControl calls serves
    ''' both directions, so a field added to one direction is automatically added to the other. The
    ''' numeric arguments appear to be field lengths. In the Bind_to_Control direction, the quantity
    ''' control is set up for the item before the quantity is bound, and a discount refresh runs at
    ''' the end.
    ''' </summary>
    Public Sub AssociaControlli(ByVal Verso As GlobalIOMode)
        BindControl(Verso, Riga.Prodotto.Art, LinkTableCodArt.TxtCod, 18, "", "DF_ART")
        BindControl(Verso, Riga.Prodotto.DescrArt, LinkTableCodArt.TxtDesc, 50, , "DF_DESCRART")
        If Verso = GlobalIOMode.Bind_to_Control Then
            ' Runs before the quantity is bound, so the quantity editor is already configured for
            ' this item's units when the value arrives.
            SettaControlQta(Conv(LinkTableCodArt.TxtCod.Text, VariantType.String))
        End If

        BindControl(Verso, Riga.Prodotto.Var, ComboVariante, 4, , "DF_VAR")




        BindControl(Verso, Riga.Prodotto.Qta, UC_Qta.Quantita, , "UC", "DF_QTA")
        BindControl(Verso, Riga.Prodotto.Pre, UC_Prezzo.Prezzo, , "UC", "DF_PREZZO")

        UC_Qta.ToolTip = "Quantità della compravendita e/o del carico/scarico" & vbCrLf & _
                         "Indicare sia il valore che l'Unità di Misura (ove richiesta)"

        UC_Prezzo.ToolTip = "Prezzo e sconti applicati"


        ' The line amount is recomputed from the price editor and the quantity, then rounded with
        ' the euro rounding setting before it is stored. The on-screen total in TotaleRiga is not
        ' rounded this way.
        If Verso = GlobalIOMode.Bind_to_Object Then
            Dim pre As GEA_Prezzi = UC_Prezzo.Prezzo
            Dim imp As Double = Gea.CalcolaImporto(pre, Conv(UC_Qta.Quantita.Qta, VariantType.Double))
            imp = Arrotonda(imp, Gea.GBL_ARROTONDAMENTO_EURO)
            Riga.Prodotto.Importo = Conv(imp, VariantType.Double)

        End If


        BindControl(Verso, Riga.Prodotto.NoMovMag, CheckNoMovMag, , , "Non riporta l'articolo nel movimento di magazzino generato")
        BindControl(Verso, Riga.Prodotto.Iva.Omaggio, CheckOmaggio, , , "DF_OMAGGIO")
        BindControl(Verso, Riga.Prodotto.RiferimentoAmministrazione, TextRiferimentoAmministrazione, 20, , "Riferimento Amministrazione riportato su xml della fattura elettronica")

        BindControl(Verso, Riga.Dipendente, ComboDipendente, , , "DF_DIPENDENTE")

        BindControl(Verso, Riga.Prodotto.Pre.ProvvAg, TxtPercProvvAg, , , "DF_PROVVAG")
        BindControl(Verso, Riga.Prodotto.Pre.ImpProvvAg, TxtImpProvvAg, , , "DF_IMPPROVVAG")
        BindControl(Verso, Riga.Prodotto.Pre.ProvvSub, TxtPercProvvSub, , , "DF_PROVVSUB")
        BindControl(Verso, Riga.Prodotto.Pre.ImpProvvSub, TxtImpProvvSub, , , "DF_IMPPROVVSUB")
        BindControl(Verso, Riga.Prodotto.ImpProvv_Segnalatore, TxtImpProvvSegnalatore, , , "DF_IMPPROVV_SEGNALATORE")

        BindControl(Verso, Riga.Prodotto.Iva.Esenz, ComboEsenz, 3, , "DF_ESENZ")
        BindControl(Verso, Riga.Prodotto.Iva.PercIVA, TextPercIVA, , , "DF_PERCIVA")
        BindControl(Verso, Riga.Prodotto.Iva.PercINDED, TextPercInded, , , "DF_PERCINDED")
        BindControl(Verso, Riga.Prodotto.TotaleIVA_Add1Cent, CheckIVA_Add1Cent, , , "DF_TOTIVA_ADD1CENT")

        BindControl(Verso, Riga.Prodotto.ImpConai, TextImpCONAI, , , "DF_IMPCONAI")
        BindControl(Verso, Riga.Prodotto.TotContrConai, TextTotContrCONAI, , , "DF_TOTCONTRCONAI")
        BindControl(Verso, Riga.Prodotto.Lotto, TextLotto1, 30, , "DF_LOTTO1")

        BindControl(Verso, Riga.Prodotto.Note, TxtNote, , , "DF_NOTE")
        BindControl(Verso, Riga.Prodotto.Articoli_Accessori, TextAccessori, , , "DF_ARTICOLI_ACCESSORI")

        BindControl(Verso, Riga.Prodotto.Matr, TextMatricole, , , "DF_MATR")
        BindControl(Verso, Riga.Prodotto.Contropartita, LinkTableContr, 9, , "DF_CONTRVEN")
        BindControl(Verso, Riga.RifRicFisc, SuperRadioButtonRifRicFisc, , , "DF_RIFRICFISC")
        BindControl(Verso, Riga.RifBol.Tipo, UC_NumDDT.TxtSerie, 1, , "DF_TIPOBOL") 'Codice della causale
        BindControl(Verso, Riga.RifBol.Num, UC_NumDDT.TxtNumero, , , "DF_NUMBOL") 'numero della bolla
        BindControl(Verso, Riga.RifBol.Data, UC_NumDDT.DateDataDoc, , , "DF_DATABOL") 'data della bolla
        BindControl(Verso, Riga.RifBol.TipoBolExt, UC_NumDDT.TxtExt, 50, , "DF_TIPOBOLEXT")

        BindControl(Verso, Riga.NumOrd, TextRifOrd, , , "DF_NUMORD")
        BindControl(Verso, Riga.Prodotto.NumPP, TextRifPP, , , "Rif. Piano Produzione")

        BindControl(Verso, Riga.Prodotto.QtaContenitore1, TextCont1, , , "DF_CONTENITORE1")
        BindControl(Verso, Riga.Prodotto.QtaContenitore2, TextCont2, , , "DF_CONTENITORE2")
        BindControl(Verso, Riga.Prodotto.QtaContenitore3, TextCont3, , , "DF_CONTENITORE3")
        BindControl(Verso, Riga.Prodotto.QtaContenitore4, TextCont4, , , "DF_CONTENITORE4")
        BindControl(Verso, Riga.Prodotto.QtaContenitore5, TextCont5, , , "DF_CONTENITORE5")

        BindControl(Verso, Riga.Prodotto.Jolly.J1, TxtANJolly1, 50, , "DF_MA_JOLLY1")
        BindControl(Verso, Riga.Prodotto.Jolly.J2, TxtANJolly2, 50, , "DF_MA_JOLLY2")
        BindControl(Verso, Riga.Prodotto.Jolly.J3, TxtANJolly3, 50, , "DF_MA_JOLLY3")
        BindControl(Verso, Riga.Prodotto.Jolly.J4, TxtANJolly4, 50, , "DF_MA_JOLLY4")
        BindControl(Verso, Riga.Prodotto.Jolly.J5, TxtANJolly5, 50, , "DF_MA_JOLLY5")
        BindControl(Verso, Riga.Prodotto.Jolly.J6, TxtANJolly6, 50, , "DF_MA_JOLLY6")
        BindControl(Verso, Riga.Prodotto.Jolly.J7, TxtANJolly7, 50, , "DF_MA_JOLLY7")
        BindControl(Verso, Riga.Prodotto.Jolly.J8, TxtANJolly8, 50, , "DF_MA_JOLLY8")
        BindControl(Verso, Riga.Prodotto.Jolly.J9, TxtANJolly9, 50, , "DF_MA_JOLLY9")
        BindControl(Verso, Riga.Prodotto.Jolly.J10, TxtANJolly10, 50, , "DF_MA_JOLLY10")

        ' Any exception in this block is swallowed, so a failure here does not stop the binding
        ' done above.
        Try
            If Verso = GlobalIOMode.Bind_to_Object Then
                Riga.Prodotto.Contropartita_Desc = LinkTableContr.TxtDesc.Text

                Riga.Prodotto.Iva.Esenz_Desc = CStr(ComboEsenz.SelectedValue)
            End If

            If Verso = GlobalIOMode.Bind_to_Control Then
                Dim T As String = Mid(UCase(Conv(Riga.Prodotto.Matr, VariantType.String)), 1, 5)
                ' Serial-number text that starts with RITCP or CONCP (compared case-insensitively
                ' on the first five characters) makes the serial-number box read-only. Any other
                ' text leaves it editable.
                If T <> "RITCP" AndAlso T <> "CONCP" Then
                Else
                    TextMatricole.IsEnabled = False
                End If

                ' A value above 100 forces ScontiChanged to rebuild the total discount from the
                ' three cascading discount boxes.
                Dim Sconto As Single = 9999
                Me.ScontiChanged(Sconto)
            End If

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Gestione Articolo"
    ''' <summary>
    ''' Runs when the item code changes. It fills the line with master data (minimum quantity, unit,
    ''' VAT, exemption, offsetting account, notes, extra fields, no-stock-movement flag, inactive
    ''' marker), then reads the list price and recalculates the levy. Codes shorter than the
    ''' configured minimum length, and codes not found in the master, leave the controls untouched.
    ''' </summary>
    Public Sub CodArtChanged(ByVal Cod As String, ByVal DR As DataRow)
        ' With a minimum of 3, typing "AB" does nothing. A minimum of 0 disables this check.
        If Gea.GBL_MINCAR_MAGA > 0 And Cod.Length < Gea.GBL_MINCAR_MAGA Then
            Exit Sub
        End If

        Dim MA As MagaRead = Gea.GetMagaRead(Cod)
        If Not MA.Exist Then Exit Sub

        '-----------------
        '   Controllo Qta min fatturabile
        '---------------------------------
        If Conv(MA.QTAMIN_FATTURABILE, VariantType.Single) > Conv(UC_Qta.QuantityInput.Text, VariantType.Single) Then
            UC_Qta.QuantityInput.Text = CStr(MA.QTAMIN_FATTURABILE)
        End If

        SettaControlQta(Cod)

        '----------------------------
        '   Attribuzione testate
        '-----------------------------
        UC_Qta.SetUnMis(MA.UnMis1)

        TextPercIVA.Text = CStr(MA.IVA)
        SetComboBox_Value(ComboEsenz, MA.Esenz)


        LinkTableContr.TxtCod.Text = MA.ContrVen

        ' The item's additional description replaces the notes only when the item is flagged to
        ' carry it into documents.
        If MA.DesAggInDoc Then TxtNote.Text = MA.DesAgg
        If Lingua <> GlobalLanguage.Italiano Then
            Gea.TraduzioneDescrizioneArticoli(Lingua, Cod, LinkTableCodArt.TxtDesc.Text, TxtNote.Text)
        End If

        '-------------------------
        '   carica anagr. jolly
        '-------------------------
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
            If MA.NoMovMag Then
                CheckNoMovMag.IsChecked = True
            Else
                CheckNoMovMag.IsChecked = False
            End If

        Catch ex As Exception

        End Try

        ' Inactive items get the inactive marker put in front of the notes, so the state is
        ' visible on the line.
        If MA.NonAttivo Then
            TxtNote.Text = Gea.CONST_NONATTIVO & " " & TxtNote.Text
        End If


        '-----------------------------------
        '   Pause to refresh frameworkelements
        '-----------------------------------
        Form.DoEvents()

        '------------------------
        '   Carica Prezzo
        '------------------------
        LeggiListino()

        '--------------
        '   Calcola CONAI
        '---------------
        CalcolaCONAI()
    End Sub

    ''' <summary>
    ''' A selected exemption overwrites the VAT percentage only when the exemption carries a
    ''' positive percentage. Otherwise the current rate is kept.
    ''' </summary>
    Private Sub ComboEsenz_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboEsenz.SelectionChanged
        Dim cod As String = GetComboBox_Value(ComboEsenz, True)
        Dim es As Esenzione = Gea.GetEsenz(cod)
        If es.Exist Then
            If es.PercIVA > 0 Then TextPercIVA.Text = CStr(Conv(es.PercIVA, VariantType.String))
        End If
    End Sub

    Private Sub ComboVariante_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboVariante.SelectionChanged
        Dim CodVar As String = ""
        ' A missing selection makes SelectedValue fail. The exception is swallowed, and the code
        ' stays empty.
        Try
            CodVar = Conv(ComboVariante.SelectedValue.Value, VariantType.String)
        Catch ex As Exception

        End Try

        ' A variant code with no description in the variants table stops here without reloading
        ' prices. An empty code still reloads prices, for the item without a variant.
        If CodVar <> "" Then
            Dim Descri As String = LeggiTabella("MA_VARIANTI", "WHERE MA_COD = " & CSQL(CodVar, ConvSQL.Stringa), "MA_DESCRI")
            If Descri = "" Then Exit Sub
        End If

        LeggiListino()
    End Sub

#End Region

#Region "Listino"
    ''' <summary>
    ''' Builds the sales price-list key from customer, currency, item code and selected variant, in
    ''' the form ScriviListino passes to AggiornaListino. It returns Nothing if building the key
    ''' throws.
    ''' </summary>
    Private Function Listino_GetListPK() As Listino_Chiave
        Dim ris As Listino_Chiave
        Try
            ris = New Listino_Chiave()
            With ris
                .Tipo = GEA_TipoListino.Vendite
                .CliFor = Conv(CodCliFor, VariantType.String)
                .Valuta = Conv(Valuta, VariantType.String)
                .CodArt = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String)
                .Var = Form.GetComboBox_Value(ComboVariante, True)
            End With
        Catch ex As Exception
            Return Nothing
        End Try

        Return ris
    End Function

    ''' <summary>
    ''' Reads the applicable price from the price list through a temporary invoice that carries only
    ''' customer, currency, agent and date, for the current item, variant and quantity. The change
    ''' gate is closed while this runs, so the loaded price is not taken for a user edit.
    ''' </summary>
    Public Sub LeggiListino()
        PrezzoModificato_EventEnabled = False

        Dim Doc As New FatturaClienti()
        Doc.CliForFat = Conv(CodCliFor, VariantType.String)
        Doc.Valuta = Conv(Valuta, VariantType.String)
        Doc.Agente = Conv(CodAgente, VariantType.String)
        Doc.Num_Es.Data = Conv(DataDoc, VariantType.Date)

        Dim pre As GEA_Prezzi = Doc.LeggiListinoCompleto(Conv(LinkTableCodArt.TxtCod.Text, VariantType.String), Form.GetComboBox_Value(ComboVariante, True), Conv(UC_Qta.QuantityInput.Text, VariantType.Single), TxtNote)
        '-----------------
        '  Aggiorna prezzi
        '-----------------
        If pre.Prezzo <> 0.0 Then
            BindControl(GlobalIOMode.Bind_to_Control, pre, UC_Prezzo.Prezzo, , "UC")
            BindControl(GlobalIOMode.Bind_to_Control, pre.ProvvAg, TxtPercProvvAg)
            BindControl(GlobalIOMode.Bind_to_Control, pre.ProvvSub, TxtPercProvvSub)

            '-----------------------------
            '   Aggiunge eventuali note
            '-----------------------------
            pre.AddToTXTNote(TxtNote)
            ' Recalculates tiered commissions from the new discounts. The sentinel value above 100
            ' makes ScontiChanged derive the total discount from the cascading discount boxes.
            ScontiChanged(9999)


        End If


        PrezzoModificato_EventEnabled = True

    End Sub

    ''' <summary>
    ''' Writes the price editor's price and the agent and sub-agent percentages back into the sales
    ''' price list for this customer, item and variant. It does nothing unless the user changed the
    ''' price by hand, so opening and saving an untouched line never alters the list.
    ''' </summary>
    Public Sub ScriviListino()
        '------------------------------------------------
        '   Se il prezzo non è stato modificato non lo scrive
        '------------------------------------------------
        If Not PrezzoModificato Then Exit Sub


        '-------------------------------
        '   Gestione prezzo a Listino
        '------------------------------
        Dim pk As Listino_Chiave = Listino_GetListPK()


        Dim pre As New GEA_Prezzi
        BindControl(GlobalIOMode.Bind_to_Object, pre, UC_Prezzo.Prezzo, , "UC")
        BindControl(GlobalIOMode.Bind_to_Object, pre.ProvvAg, TxtPercProvvAg)
        BindControl(GlobalIOMode.Bind_to_Object, pre.ProvvSub, TxtPercProvvSub)


        Gea.AggiornaListino(pk, pre)
    End Sub

    ''' <summary>
    ''' Called by the price editor on each total change. It counts as a user edit only while the
    ''' gate is open, and it always refreshes the total label.
    ''' </summary>
    Public Sub PrezzoChanged(ByVal V As Double)
        If PrezzoModificato_EventEnabled Then PrezzoModificato = True
        TotaleRiga()
    End Sub
#End Region

#Region "Provvigioni"
    ''' <summary>
    ''' Reloads agent and sub-agent commissions for the total discount when both commissions and
    ''' commission tiers are enabled. In every case it ends by refreshing the total label.
    ''' </summary>
    Public Sub ScontiChanged(ByVal ScontoTot As Single)
        If Gea.GetGBL_PROVVIGIONI Then
            If Gea.GetGBL_PROVVIGIONI_SCAGLIONI Then
                ' A value above 100 is the sentinel used by the callers in this class. The three
                ' discounts are then applied in cascade, each on what remains after the previous
                ' ones.
                If ScontoTot > 100 Then
                    '------------------------------------------------------------------------
                    '   Caso particolare (sconto a scalare e non totale)
                    '-----------------------------------------------------------------------
                    Dim Sc1 As Single = Conv(UC_Prezzo.TxtSc1.Text, VariantType.Single)
                    Dim Sc2 As Single = (100 - Sc1) / 100 * Conv(UC_Prezzo.TxtSc2.Text, VariantType.Single)
                    Sc1 += Sc2

                    ' Example: discounts of 10, 10 and 10 give 10, then 10 + 90% of 10 = 19, then
                    ' 19 + 81% of 10 = 27.1 as the total discount.
                    Dim Sc3 As Single = (100 - Sc1) / 100 * Conv(UC_Prezzo.TxtSc3.Text, VariantType.Single)
                    Sc1 += Sc3

                    ScontoTot = Sc1
                End If

                '-------------------------------------------
                '   Gestione scaglioni provvigionali
                '-------------------------------------------
                Dim CodArt As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String)
                Dim CodVar As String = Form.GetComboBox_Value(ComboVariante, True)


                Dim Doc As New Documenti()
                Doc.CliForFat = Conv(CodCliFor, VariantType.String)

                Doc.Valuta = Conv(Valuta, VariantType.String)

                Doc.Agente = Conv(CodAgente, VariantType.String)
                Doc.Num_Es.Data = Conv(DataDoc, VariantType.Date)


                ' The commission text boxes, item, variant, total discount, agent, sub-agent and
                ' payment code are passed to the commission lookup on a temporary document that
                ' has the customer, currency, agent and date.
                Doc.LeggiProvvigioni(TxtPercProvvAg.Text, TxtPercProvvSub.Text, CodArt, CodVar, ScontoTot, CodAgente, CodSubAgente, CodPagam)
            End If
        End If
        TotaleRiga()
    End Sub

#End Region

#Region "Qta"
    ''' <summary>
    ''' With tiered price lists, a new quantity can fall into a different tier, so the price is
    ''' re-read, except while saving. The levy and the total are recalculated in every case.
    ''' </summary>
    Public Sub QtaDocChanged(ByVal V As Double, ByVal V_TC As String)
        If Gea.GetGBL_LISTINI_SCAGLIONI And Not bSaving Then
            LeggiListino()
        End If
        CalcolaCONAI()
        TotaleRiga()
    End Sub

    ''' <summary>
    ''' Sets the caption on the quantity editor and configures it for the given item code.
    ''' </summary>
    Public Sub SettaControlQta(ByVal CodiceArticolo As String)
        UC_Qta.SetControl("Quantità", True, CodiceArticolo)
    End Sub

    ''' <summary>
    ''' Computes the per-line levy amounts on a temporary row that holds only the item code and
    ''' quantity, using a temporary document that carries PercCONAI, and shows the results. It does
    ''' nothing when packaging management is off. Errors are swallowed and leave the boxes
    ''' unchanged.
    ''' </summary>
    Public Sub CalcolaCONAI()
        Try
            If Gea.GBL_IMBALLI Then

                Dim rigaConai As New Documenti_Riga()
                rigaConai.Art = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String)
                rigaConai.Qta.Qta = Conv(UC_Qta.QuantityInput.Text, VariantType.Single)

                ' Both amounts start at zero, so an item with no levy data shows zeros rather than
                ' a previous result.
                rigaConai.ImpConai = 0.0
                rigaConai.TotContrConai = 0.0

                Dim Doc As New Documenti()
                Doc.PercConai = CSng(Conv(PercCONAI, VariantType.Single))

                Doc.CalcolaConai(rigaConai)

                TextImpCONAI.Text = Conv(rigaConai.ImpConai, VariantType.String)
                TextTotContrCONAI.Text = Conv(rigaConai.TotContrConai, VariantType.String)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks the item, variant, quantity and size/colour quantity of this line against stock in
    ''' the window's warehouse, when below-stock management is on. The check's return value is not
    ''' used here.
    ''' </summary>
    Public Sub VerificaSottoScorta()
        '-----------------------------
        '   Gestione Sottoscorta
        '-----------------------------
        If Not Gea.GetGBL_SOTTOSCORTA() Then Exit Sub

        Dim CodArt As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String)
        Dim CodVar As String = Form.GetComboBox_Value(ComboVariante, True)
        Dim Qta As Single = Conv(UC_Qta.QuantityInput.Text, VariantType.Single)
        Dim QtaTC As String = Conv(UC_Qta.SizeColorInput.Text, VariantType.String)

        Dim articolo As New Maga(CodArt)
        articolo.IsSottoScorta(Qta, QtaTC, CodVar, Magaz, )


    End Sub


#End Region

#Region "Calcolo Importo Totale"
    ''' <summary>
    ''' Shows the line total, calculated from the price editor and the quantity, formatted to two
    ''' decimals. Unlike the amount stored on save, it is not rounded with the euro rounding setting
    ''' first.
    ''' </summary>
    Public Sub TotaleRiga()
        Dim pre As GEA_Prezzi = UC_Prezzo.Prezzo
        Dim imp As Double = Gea.CalcolaImporto(pre, Conv(UC_Qta.Quantita.Qta, VariantType.Double))

        LabelTotale.Content = "Totale riga : " & String.Format("{0:n2}", Conv(imp, VariantType.Double))
    End Sub

#End Region

#Region "Gestione Documenti"
    ''' <summary>
    ''' Opens the referenced customer order only when the reference is a positive number. Otherwise
    ''' it reports the missing reference.
    ''' </summary>
    Private Sub BtnGoOrdine_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoOrdine.Click
        If Conv(TextRifOrd.Text, VariantType.Long) > 0 Then
            ALRINO.FormGestioneOrdiniCliente(Conv(TextRifOrd.Text, VariantType.Long), "A")
        Else
            Messaggio("Riferimento a Documento mancante")
        End If
    End Sub

    ''' <summary>
    ''' Builds the external document number from number, year of the date, series and extension. It
    ''' then opens either the customer invoice (fiscal receipt selected) or the customer transport
    ''' document with that number. A key that is not found (0 or less) shows the missing-reference
    ''' message.
    ''' </summary>
    Private Sub BtnGoDDT_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoDDT.Click
        Dim NN As GEA_Numero_Esterno

        NN.Numero = Conv(UC_NumDDT.TxtNumero.Text, VariantType.Long)
        ' Only the year of the date is used, so a document is identified by number, series and
        ' extension within that year.
        NN.Anno = Year(Conv(UC_NumDDT.DateDataDoc.DateValue, VariantType.Date))
        NN.Serie = Conv(UC_NumDDT.TxtSerie.Text, VariantType.String)
        NN.Ext = Conv(UC_NumDDT.TxtExt.Text, VariantType.String)


        '---------------------------------------------------
        '   gestione ricevuta fiscale
        '-----------------------------------------------
        If SuperRadioButtonRifRicFisc.SelectedIndex = 1 Then
            Dim fat As New FatturaClienti()
            Dim PK As Long = fat.GetPK(NN)
            If PK > 0 Then
                ALRINO.FormGestioneFattureCliente(PK)
            Else
                Messaggio("Riferimento a Documento mancante")
            End If

            Exit Sub
        End If


        '--------------------------------------------
        '   DDT cliente
        '--------------------------------------------
        Dim Doc As New DDTClienti()
        Dim PD As Long = Doc.GetPK(NN)
        If PD > 0 Then
            ALRINO.FormGestioneDDTCliente(PD)
        Else
            Messaggio("Riferimento a Documento mancante")
        End If
    End Sub

    ''' <summary>
    ''' Removes VAT from the unit price after confirmation (No is the default button). The rate is
    ''' taken from the line first, then from the item, then from the general ordinary VAT rate.
    ''' Example: a gross price of 122 at 22% becomes 122 / 122 × 100 = 100, rounded with the price
    ''' rounding setting.
    ''' </summary>
    Private Sub BtnScorporo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnScorporo.Click
        Dim msg As String = ""
        msg &= Traduci("Si vuole scorporare l'IVA dal prezzo ?")

        Dim ris As Windows.Forms.DialogResult = Wpf_MessageBox(msg, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2)
        If ris = Windows.Forms.DialogResult.Yes Then
            Dim Cod As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String)
            Dim Pre As GEA_Prezzi = UC_Prezzo.Prezzo
            Dim PercIva As Single = Conv(TextPercIVA.Text, VariantType.Single)
            If PercIva = 0 Then
                Dim ma As MagaRead = Gea.GetMagaRead(Cod)
                PercIva = ma.IVA
                If PercIva = 0 Then PercIva = Gea.GetGBL_IVAORD()
            End If

            Pre.Prezzo = Arrotonda((Pre.Prezzo / (100 + PercIva)) * 100, Gea.ArrotondamentoPrezzi)

            Dim Dec As Integer = Gea.ArrotondamentoPrezzi()

            ' Assigning the modified price back is what updates the editor, and the editor's
            ' change event then refreshes the total.
            UC_Prezzo.Prezzo = Pre
        End If
    End Sub

#End Region

#Region "Gestione Matricole Lotti Articoli accessori"
    ''' <summary>
    ''' Opens the serial-number search for this warehouse, customer, operating site, reason, item
    ''' and variant. Confirmed selections are appended to the existing serial-number text, not
    ''' substituted for it.
    ''' </summary>
    Private Sub BtnRicercaMatricole_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim frm As New RICMATR()
        frm.Owner = Me
        frm.Magaz = Magaz
        frm.CustomerCode = CodCliFor
        frm.CodSedeOp = CodSedeOp
        frm.Causale = Causale
        frm.ArticleCode = LinkTableCodArt.TxtCod.Text
        frm.CodVar = Form.GetComboBox_Value(ComboVariante, True)
        If frm.ShowDialog() Then
            '-------------------------------------------
            '   Ritorna elenco matricole selezionate
            '-------------------------------------------
            TextMatricole.Text &= frm.EleMatrSel
        End If

    End Sub

    ''' <summary>
    ''' Generates a sequence of serial numbers from a typed first number, sized by the quantity. The
    ''' result replaces the serial-number text. A quantity of zero or less stops with a message, and
    ''' any error is swallowed.
    ''' </summary>
    Private Sub BtnMatricole_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            '---------------------------------
            'Recupero Quantita' e unita' di misura
            '----------------------------------
            Dim Qta As Single = Conv(UC_Qta.QuantityInput.Text, VariantType.Single)

            If Qta <= 0 Then
                Messaggio("Inserire la quantità")
                Exit Sub
            End If

            Dim PrimoNumero As String = Wpf_InputBox("Inserire il primo numero di matricola")

            Dim Matricole As String = Gea.Matricole_GeneraStringaMatricole(Qta, PrimoNumero)

            TextMatricole.Text = Matricole
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Searches lots for the item, variant and quantity, including the size/colour part. An empty
    ''' result leaves the current lot unchanged.
    ''' </summary>
    Private Sub BtnLottiRicerca_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim CodArt As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String)
        Dim CodVar As String = Form.GetComboBox_Value(Me.ComboVariante, True)
        Dim Qta As Single = Conv(UC_Qta.QuantityInput.Text, VariantType.Single)
        Dim Qta_TC As String = Conv(UC_Qta.SizeColorInput.Text, VariantType.String)

        Dim MyQta As New GEA_Quantita
        MyQta = Gea.GEAQTA_SetQta(MyQta, Qta, Qta_TC)

        Dim Lotto As String = ALRINO.GestioneColonneLotti_Ricerca(CodArt, CodVar, MyQta)
        If Conv(Lotto, VariantType.String) <> "" Then
            TextLotto1.Text = Lotto
        End If
    End Sub
    ''' <summary>
    ''' Puts a newly assigned progressive lot code in the box, unless the result is empty.
    ''' </summary>
    Private Sub BtnLottiProgr_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim Lotto As String = ALRINO.GestioneColonneLotti_AssegnaProgr()
        If Conv(Lotto, VariantType.String) <> "" Then
            TextLotto1.Text = Lotto
        End If
    End Sub


    ''' <summary>
    ''' Attached to all four commission boxes. When an agent or sub-agent has both a percentage and
    ''' an amount above zero, the percentage is reset to 0, so that commission uses only the fixed
    ''' amount.
    ''' </summary>
    Public Sub PercProvvChanged()
        If Conv(TxtPercProvvAg.Text, VariantType.Single) > 0 And Conv(TxtImpProvvAg.Text, VariantType.Double) > 0 Then
            TxtPercProvvAg.Text = "0"
        End If
        If Conv(TxtPercProvvSub.Text, VariantType.Single) > 0 And Conv(TxtImpProvvSub.Text, VariantType.Double) > 0 Then
            TxtPercProvvSub.Text = "0"
        End If
    End Sub
#End Region

#Region "Articoli Accessori"
    Private Sub BtnCreaAccessori_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        GestioneArticoliAccessori()
    End Sub

    ''' <summary>
    ''' Opens the accessory-items window modally and passes it the accessories, notes and price text
    ''' boxes themselves, so that window can write into them directly. It also passes the parent
    ''' quantity, agent, customer and currency. Errors are swallowed.
    ''' </summary>
    Public Sub GestioneArticoliAccessori()
        Try
            Me.Opacity = 1.0
            Dim frm As New GarroNor.DOC_01_ACC_WPF()
            frm.Owner = Me
            frm.WND_PADRE = Me

            frm.TEXTBOX_Accessori = TextAccessori
            frm.TEXTBOX_Note = TxtNote
            frm.TEXTBOX_Prezzo = UC_Prezzo.TxtPrezzo

            frm.Qta_Padre = Conv(UC_Qta.QuantityInput.Text, VariantType.Single)

            frm.CodAgente = CodAgente
            frm.CodCliFor = CodCliFor
            frm.Valuta = Valuta

            frm.ShowDialog()

            Me.Opacity = 1.0
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Gestione Contenitori Jolly Convert ecc..."
    ''' <summary>
    ''' Opens price-list management for the list entry of this customer, currency, item and variant.
    ''' </summary>
    Private Sub BtnGoList_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoList.Click
        Dim PK As Listino_Chiave = Gea.Listino_GetPK(True, Conv(CodCliFor, VariantType.String), Conv(Valuta, VariantType.String), Conv(LinkTableCodArt.TxtCod.Text, VariantType.String), Form.GetComboBox_Value(ComboVariante, True))
        ALRINO.FormGestioneListino(PK)
    End Sub

    ''' <summary>
    ''' Converts the piece count in the first container box into the item's quantity and size/colour
    ''' quantity. A zero result leaves the quantity controls unchanged.
    ''' </summary>
    Private Sub BtnCnvCalcolaQtaDaConf_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim Cod As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String)
        Dim Qta As GEA_Quantita = Gea.CalcolaQtaFromPezziConf(Cod, Conv(Me.TextCont1.Text, VariantType.Single))
        If Qta.Qta = 0 Then Exit Sub

        UC_Qta.QuantityInput.Text = Conv(Qta.Qta, VariantType.String)
        UC_Qta.SizeColorInput.Text = Conv(Qta.Qta_TC, VariantType.String)
    End Sub

#End Region

#Region "Gestione Piano di Produzione"
    ''' <summary>
    ''' Opens the referenced production plan only when the reference is a positive number. Otherwise
    ''' it reports the missing reference.
    ''' </summary>
    Private Sub BtnGoPP_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoPP.Click
        If Conv(TextRifPP.Text, VariantType.Long) > 0 Then
            ALRINO.FormGestionePianoProduzione(Conv(TextRifPP.Text, VariantType.Long))
        Else
            Messaggio("Riferimento a Documento mancante")
        End If
    End Sub
#End Region

End Class
