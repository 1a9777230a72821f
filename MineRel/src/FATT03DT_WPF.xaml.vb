' A WPF dialog for editing one commission row (Provvigioni_Riga) of a customer invoice: on load it
' copies the row into the controls, and on OK it copies them back, recomputes the line amount and
' agent commission, and can write an edited price back to the sales price list. Edits to the
' article, variant, quantity, price and discounts re-read the price list through the linked
' invoice and refresh the line total and commission. CaricaValoriFattura loads that invoice lazily
' and caches it by reference. It fills ClsLinkFattura, CodCliFor, CodPagam, DataDoc and IsAgente,
' which the lookups share. Riga and CodAgente must be set before the window loads, because Loaded
' binds straight from Riga.
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC
Imports System.Windows

Partial Public Class InvoiceRowWindow
    Inherits Window

    ''' <summary>
    ''' Row being edited; read by AssociaControlli on load and written by it on OK.
    ''' </summary>
    Public Riga As Provvigioni_Riga
    ''' <summary>
    ''' Agent code, compared with the invoice's SubAgente to set IsAgente and passed to price list
    ''' and commission lookups.
    ''' </summary>
    Public CodAgente As String = ""

    ''' <summary>
    ''' Invoice referenced by Riga.RifFatt; stays Nothing until CaricaValoriFattura loads a non-zero
    ''' reference, and while Nothing LeggiListino reads no price.
    ''' </summary>
    Private ClsLinkFattura As FatturaClienti = Nothing
    ''' <summary>
    ''' True puts the percentage in the first (agent) slot of LeggiProvvigioni, False in the second
    ''' (sub-agent) slot.
    ''' </summary>
    Private IsAgente As Boolean = True
    Private CodCliFor As String = ""
    ''' <summary>
    ''' Customer, payment and date defaults, restored by CaricaValoriFattura when the referenced
    ''' invoice does not exist.
    ''' </summary>
    Private CodPagam As String = Gea.GBL_PAGAM_RIMDIR
    Private DataDoc As DateTime = Now().Date
    ''' <summary>
    ''' Kept False during load and during LeggiListino, so prices written by code are not counted as
    ''' user edits and do not trigger a variant re-read.
    ''' </summary>
    Private PrezzoModificato_EventEnabled As Boolean = False
    ''' <summary>
    ''' Set only by user price edits; when False, ScriviListino leaves the price list untouched.
    ''' </summary>
    Private PrezzoModificato As Boolean = False

    ''' <summary>
    ''' True while OK binds values back, so quantity events raised then do not re-read the price
    ''' list.
    ''' </summary>
    Private bSaving As Boolean = False

    ''' <summary>
    ''' Last invoice reference loaded. Starting at 0 means a row with RifFatt 0 never creates an
    ''' invoice object.
    ''' </summary>
    Private wOLDRifFatt As Long = 0

    ''' <summary>
    ''' The row is bound into the controls before the change handlers are attached, so loading
    ''' values does not fire article, price, discount or quantity handlers.
    ''' </summary>
    Private Sub FATT03DT_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles FATT03DT_WPF.Loaded
        GlobalF35.SetWindow(Me, "", True, True)
        UC_MenuBarPopup.SetControl(False, True, False)

        ' Menu bar save and exit go through the same paths as OK and Cancel.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        ALRINO.SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo", "", True, True, False)
        LinkTableCodArt.TxtDesc.Background = System.Windows.Media.Brushes.White
        LinkTableCodArt.TxtDesc.MaxLength = 50

        Gea.SetComboBox_Variante(ComboVariante)
        ' With variants disabled the panel is hidden, but the combo is still bound and used in
        ' price list keys.
        If Gea.GBL_VARIANTI = False Then PanelVariante.Visibility = Windows.Visibility.Hidden

        UC_NumDDT.SetControl("DDT", False, 1000)

        AssociaControlli([Global].GlobalIOMode.DA_CONTROLLO)
        TotaleRiga()

        PrezzoModificato_EventEnabled = True

        AddHandler LinkTableCodArt.CodChanged, AddressOf CodArtChanged
        AddHandler UC_Prezzo.TotChanged, AddressOf PrezzoChanged
        AddHandler UC_Prezzo.ScontiChanged, AddressOf ScontiChanged
        AddHandler UC_Qta.QtaChanged, AddressOf QtaDocChanged

        LinkTableCodArt.TxtCod.Focus()

    End Sub

    ''' <summary>
    ''' Closes the dialog without copying controls into Riga, so the row stays as loaded.
    ''' </summary>
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' Controls are copied into Riga before the price list write, and the flag stops quantity
    ''' events from re-reading prices in between.
    ''' </summary>
    Private Sub btnOk_Click()
        bSaving = True

        AssociaControlli([Global].GlobalIOMode.A_CONTROLLO)
        ScriviListino()

        Me.DialogResult = True
        bSaving = False
    End Sub

    ''' <summary>
    ''' DA_CONTROLLO fills the controls from Riga (used on load); A_CONTROLLO reads them back into
    ''' Riga (used on OK).
    ''' </summary>
    Public Sub AssociaControlli(ByVal Verso As [Global].GlobalIOMode)
        [Global].BindControl(Verso, Riga.Prodotto.Art, LinkTableCodArt.TxtCod, 18, "", "")
        [Global].BindControl(Verso, Riga.Prodotto.DescrArt, LinkTableCodArt.TxtDesc, 50, "", "")
        ' On load the quantity control is set up for the article before the quantity is bound into
        ' it.
        If Verso = GlobalIOMode.DA_CONTROLLO Then
            Dim Cod As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
            SettaControlQta(Cod)
        End If

        [Global].BindControl(Verso, Riga.Prodotto.Var, ComboVariante, 4, "", "")
        [Global].BindControl(Verso, Riga.Prodotto.Qta, UC_Qta.Quantita, 0, "UC", "")
        [Global].BindControl(Verso, Riga.Prodotto.Pre, UC_Prezzo.Prezzo, 0, "UC", "")
        ' On save, Importo is recomputed from price and quantity and rounded by
        ' Gea.GBL_ARROTONDAMENTO_EURO, not taken from a control.
        If Verso = GlobalIOMode.A_CONTROLLO Then
            Dim wPrezzo As GEA_Prezzi = UC_Prezzo.Prezzo
            Dim TotalePrezzo As Double = Gea.CalcolaImporto(wPrezzo, Conv(UC_Qta.Quantita.Qta, VariantType.Double, ""), 0)
            TotalePrezzo = [Global].Arrotonda(TotalePrezzo, Gea.GBL_ARROTONDAMENTO_EURO, False)
            Riga.Prodotto.Importo = Conv(TotalePrezzo, VariantType.Double, "")
        End If
        [Global].BindControl(Verso, Riga.Prodotto.Pre.ProvvAg, TxtPercProvvAg, 0, "", "")
        ' The commission amount is refreshed from the saved percentage before TxtImpProvvAg is
        ' read back into Riga.
        If Verso = GlobalIOMode.A_CONTROLLO Then
            CalcolaTotaliProvvigioni()
        End If
        [Global].BindControl(Verso, Riga.Prodotto.Pre.ImpProvvAg, TxtImpProvvAg, 0, "", "")
        [Global].BindControl(Verso, Riga.Prodotto.ImpProvv_Segnalatore, TxtImpProvvSegnalatore, 0, "", "")

        [Global].BindControl(Verso, Riga.RifBol.Tipo, UC_NumDDT.TxtSerie, 1, "", "")
        [Global].BindControl(Verso, Riga.RifBol.Num, UC_NumDDT.TxtNumero, 0, "", "")
        [Global].BindControl(Verso, Riga.RifBol.Data, UC_NumDDT.DateDataDoc, 0, "", "")
        [Global].BindControl(Verso, Riga.RifBol.TipoBolExt, UC_NumDDT.TxtExt, 50, "", "")

        [Global].BindControl(Verso, Riga.RifFatt, TextRifFatt, 0, "", "")
        [Global].BindControl(Verso, Riga.RifOrd, TextRifOrd, 0, "", "")

        'MEGA baco!!!!! Nelle note riferimento sono gia' memorizzate le note del preventivo
        [Global].BindControl(Verso, Riga.Note, TxtNote, 0, "", "")
        ' Shows the stored reference notes; CaricaValoriFattura replaces this text once an invoice
        ' is loaded.
        If Verso = GlobalIOMode.DA_CONTROLLO Then
            Label_Note_Riferimento.Text = Riga.NoteRiferimento
        End If

        If Verso = GlobalIOMode.A_CONTROLLO Then
            CalcolaTotaliProvvigioni()
        End If
    End Sub

    ''' <summary>
    ''' Commission amount = (line amount converted to euro by row currency, optionally minus the
    ''' referrer amount) × percentage / 100, rounded. Example: 1000 euro, 100 deducted, 5% gives
    ''' (900 × 5) / 100 = 45.
    ''' </summary>
    Public Sub CalcolaTotaliProvvigioni()
        ' A zero percentage leaves TxtImpProvvAg as typed; TxtPercProvvAg_TextChanged enables it
        ' for manual entry in that case.
        If Conv(TxtPercProvvAg.Text, VariantType.Single, "") = 0 Then
            Exit Sub
        End If
        Dim wPrezzo As GEA_Prezzi = UC_Prezzo.Prezzo

        Dim TotalePrezzo As Double = Gea.CalcolaImporto(wPrezzo, Conv(UC_Qta.Quantita.Qta, VariantType.Double, ""), 0)
        Dim TotalePrezzoConvertito As Double = Gea.ConvertiValutaEuro(TotalePrezzo, Riga.Valuta)
        Dim TotaleProvvAg As Double = Conv(TotalePrezzoConvertito, VariantType.Double, "")

        If Gea.GetGBL_PROVVIGIONI_DETRAI_IMPSEGNALATORE() Then       'Importo provv.Segnalatore
            TotaleProvvAg -= Conv(TxtImpProvvSegnalatore.Text, VariantType.Double, "")
        End If

        TotaleProvvAg = [Global].Arrotonda((TotaleProvvAg * Conv(TxtPercProvvAg.Text, VariantType.Single, "")) / 100, Gea.GBL_ARROTONDAMENTO_EURO, False)
        [Global].BindControl([Global].GlobalIOMode.DA_CONTROLLO, TotaleProvvAg, TxtImpProvvAg, 0, "", "")
    End Sub

    ''' <summary>
    ''' Handles article code changes: short or unknown codes are ignored, otherwise the quantity
    ''' control and unit are set and prices are re-read.
    ''' </summary>
    Public Sub CodArtChanged(ByVal Cod As String, ByVal DR As DataRow)
        ' The length check applies only when a minimum is configured; e.g. a minimum of 3 ignores
        ' "AB".
        If Gea.GBL_MINCAR_MAGA > 0 And Cod.Length < Gea.GBL_MINCAR_MAGA Then
            Exit Sub
        End If
        Dim Maga As MagaRead = Gea.GetMagaRead(Cod)
        If Maga.Exist = False Then Exit Sub

        SettaControlQta(Cod)
        UC_Qta.SetUnMis(Maga.UnMis1)
        ' Lets pending UI work finish before the price list lookup.
        DoEvents()

        LeggiListino()
    End Sub

    Private Sub ComboVariante_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboVariante.SelectionChanged
        ' Selection changes raised while the row is being loaded do not read the price list.
        If PrezzoModificato_EventEnabled = False Then Exit Sub
        Dim Str As String = ""
        ' A missing selection throws here, and the empty catch leaves Str empty.
        Try
            Str = Conv(ComboVariante.SelectedValue.Value, VariantType.String, "")
        Catch ex As Exception
        End Try

        ' A non-empty variant missing from MA_VARIANTI stops the re-read; an empty variant still
        ' re-reads the price list.
        If Str <> "" Then
            Dim DESCRI As String = LeggiTabella("MA_VARIANTI", "WHERE MA_COD = " & CSQL(Str, ConvSQL.Stringa, False), "MA_DESCRI", Nothing, Nothing)
            If DESCRI = "" Then Exit Sub
        End If

        LeggiListino()
    End Sub

    ''' <summary>
    ''' Builds the sales price list key from customer, currency, article and variant; any failure
    ''' returns an empty key.
    ''' </summary>
    Private Function Listino_GetListPK() As Listino_Chiave
        Dim Chiave As Listino_Chiave

        Try
            Chiave = New Listino_Chiave
            Chiave.Tipo = GEA_TipoListino.Vendite
            Chiave.CliFor = Conv(CodCliFor, VariantType.String, "")
            Chiave.Valuta = Conv(Riga.Valuta, VariantType.String, "")
            Chiave.CodArt = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
            Chiave.Var = GetComboBox_Value(ComboVariante, True)
        Catch ex As Exception
            Chiave = New Listino_Chiave
        End Try

        Return Chiave
    End Function

    ''' <summary>
    ''' Reads price and commission percentage from the price list for the current article, variant
    ''' and typed quantity, through the linked invoice.
    ''' </summary>
    Public Sub LeggiListino()
        PrezzoModificato_EventEnabled = False

        CaricaValoriFattura()

        ' Customer, currency, agent and date are copied onto the invoice object before the lookup.
        If ClsLinkFattura Is Nothing = False Then
            ClsLinkFattura.CliForFat = Conv(CodCliFor, VariantType.String, "")
            ClsLinkFattura.Valuta = Conv(Riga.Valuta, VariantType.String, "")
            ClsLinkFattura.Agente = Conv(CodAgente, VariantType.String, "")
            ClsLinkFattura.Num_Es.Data = Conv(DataDoc, VariantType.Date, "")

            Dim wPrezzo As GEA_Prezzi = ClsLinkFattura.LeggiListinoCompleto(Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, ""), GetComboBox_Value(ComboVariante, True), Conv(UC_Qta.QuantityInput.Text, VariantType.Single, ""), Nothing)
            ' A zero price is taken as not found, and the current price and percentage are kept.
            If wPrezzo.Prezzo <> 0 Then
                [Global].BindControl(GlobalIOMode.DA_CONTROLLO, wPrezzo, UC_Prezzo.Prezzo, 0, "UC", "")
                [Global].BindControl(GlobalIOMode.DA_CONTROLLO, wPrezzo.ProvvAg, TxtPercProvvAg, 0, "", "")
                ' 9999 is above 100, so ScontiChanged rebuilds the cumulative discount from the
                ' three discount fields.
                ScontiChanged(9999)
            End If

        End If

        ' Turned back on only after all values from the price list are written.
        PrezzoModificato_EventEnabled = True
    End Sub

    ''' <summary>
    ''' Called on OK; writes the price and agent percentage back to the sales price list only when
    ''' the user edited the price.
    ''' </summary>
    Public Sub ScriviListino()
        If PrezzoModificato = False Then Exit Sub

        Dim Chiave As Listino_Chiave = Listino_GetListPK()

        Dim Listino As New GEA_Prezzi

        [Global].BindControl(GlobalIOMode.A_CONTROLLO, Listino, UC_Prezzo.Prezzo, 0, "UC", "")
        [Global].BindControl(GlobalIOMode.A_CONTROLLO, Listino.ProvvAg, TxtPercProvvAg, 0, "", "")

        'Aggiorno listino
        Gea.AggiornaListino(Chiave, Listino, True)
    End Sub

    ''' <summary>
    ''' Marks a price edit only while events are enabled, then refreshes totals.
    ''' </summary>
    Public Sub PrezzoChanged(ByVal V As Double)
        If PrezzoModificato_EventEnabled Then PrezzoModificato = True

        TotaleRiga()
    End Sub

    ''' <summary>
    ''' With commissions and tiered commissions enabled, looks up commissions for the article,
    ''' variant and total discount, then refreshes totals.
    ''' </summary>
    Public Sub ScontiChanged(ByVal ScontoTot As Single)
        'Provvigioni per scaglioni
        If Gea.GetGBL_PROVVIGIONI() Then
            If Gea.GetGBL_PROVVIGIONI_SCAGLIONI() Then
                CaricaValoriFattura()

                ' Values above 100 trigger compounding: discounts 10, 10, 10 give 10, then 0.9 ×
                ' 10 = 9 for 19, then 0.81 × 10 = 8.1 for 27.1.
                If ScontoTot > 100 Then     'Sconto Cumulativo
                    Dim Sc1 As Single = Conv(UC_Prezzo.TxtSc1.Text, VariantType.Single, "")
                    Dim Sc2 As Single = ((100 - Sc1) / 100) * Conv(UC_Prezzo.TxtSc2.Text, VariantType.Single, "")
                    Sc1 += Sc2
                    Dim Sc3 As Single = ((100 - Sc1) / 100) * Conv(UC_Prezzo.TxtSc3.Text, VariantType.Single, "")
                    Sc1 += Sc3
                    ScontoTot = Sc1
                End If

                Dim CodArt As String = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
                Dim Var As String = GetComboBox_Value(ComboVariante, True)

                ' A new Documenti carries the invoice's customer, currency, agent and date for the
                ' commission lookup.
                Dim Doc As New Documenti
                Doc.CliForFat = Conv(CodCliFor, VariantType.String, "")
                Doc.Valuta = Conv(Riga.Valuta, VariantType.String, "")
                Doc.Agente = Conv(CodAgente, VariantType.String, "")
                Doc.Num_Es.Data = Conv(DataDoc, VariantType.Date, "")

                If IsAgente Then
                    Doc.LeggiProvvigioni(TxtPercProvvAg.Text, "", CodArt, Var, ScontoTot, CodAgente, "", CodPagam)
                Else
                    Doc.LeggiProvvigioni("", TxtPercProvvAg.Text, CodArt, Var, ScontoTot, "", CodAgente, CodPagam)
                End If
            End If
        End If

        TotaleRiga()
    End Sub

    ''' <summary>
    ''' Quantity changes re-read prices only when price list tiers are enabled and no save is
    ''' running.
    ''' </summary>
    Public Sub QtaDocChanged(ByVal V As Double, ByVal V_TC As String)
        If Gea.GetGBL_LISTINI_SCAGLIONI() = True And bSaving = False Then LeggiListino()

        TotaleRiga()
    End Sub

#Region "Control Qta"

    ''' <summary>
    ''' Sets up the quantity control for the article code given.
    ''' </summary>
    Public Sub SettaControlQta(ByVal CodiceArticolo As String)
        UC_Qta.SetControl("Quantità", True, CodiceArticolo, "", "")
    End Sub

#End Region

    ''' <summary>
    ''' Opens the referenced invoice when the reference is positive, otherwise shows a message.
    ''' </summary>
    Private Sub BtnGoFatt_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoFatt.Click
        Dim RifCliFor As Long = Conv(TextRifFatt.Text, VariantType.Long, "")
        If RifCliFor > 0 Then
            ALRINO.FormGestioneFattureCliente(RifCliFor)
        Else
            [Global].Messaggio("Riferimento a Documento mancante", "", True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Opens the referenced order with "A" when the reference is positive, otherwise shows a
    ''' translated message.
    ''' </summary>
    Private Sub BtnGoOrdine_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoOrdine.Click
        Dim RifOrd As Long = Conv(TextRifOrd.Text, VariantType.Long, "")
        If RifOrd > 0 Then
            ALRINO.FormGestioneOrdiniCliente(RifOrd, "A")
        Else
            [Global].Messaggio([Global].Traduci("Riferimento a Documento mancante", GlobalLanguage.Corrente, True, True, False), "", True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Finds the delivery note by number, year of its date and series, then opens it.
    ''' </summary>
    Private Sub BtnGoDDT_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoDDT.Click
        Dim RifBol As New GEA_Numero_Esterno

        RifBol.Numero = Conv(UC_NumDDT.TxtNumero.Text, VariantType.Long, "")
        RifBol.Anno = Year(Conv(UC_NumDDT.DateDataDoc.DateValue, VariantType.Date, ""))
        RifBol.Serie = Conv(UC_NumDDT.TxtSerie.Text, VariantType.String, "")

        ' This instance is used only to call GetPK.
        Dim DocDDT_Cli As New DDTClienti(0, False, Nothing, Nothing, Nothing, Nothing)
        Dim RifCliFor As Long = DocDDT_Cli.GetPK(RifBol)

        If RifCliFor > 0 Then
            ALRINO.FormGestioneDDTCliente(RifCliFor)
        Else
            [Global].Messaggio("Riferimento a Documento mancante", "", True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' A non-zero percentage locks the amount field and computes it; a zero percentage unlocks it
    ''' for manual entry.
    ''' </summary>
    Private Sub TxtPercProvvAg_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TxtPercProvvAg.TextChanged
        If Conv(TxtPercProvvAg.Text, VariantType.Single, "") = 0 Then
            TxtImpProvvAg.IsEnabled = True
        Else
            TxtImpProvvAg.IsEnabled = False

            CalcolaTotaliProvvigioni()
        End If
    End Sub

    ''' <summary>
    ''' Shows the line amount with two decimals, e.g. 1234.5 as 1,234.50 under a culture that uses
    ''' these separators, then refreshes the commission.
    ''' </summary>
    Public Sub TotaleRiga()
        Dim wPrezzo As GEA_Prezzi = UC_Prezzo.Prezzo
        Dim TotaleImporto As Double = Gea.CalcolaImporto(wPrezzo, Conv(UC_Qta.Quantita.Qta, VariantType.Double, ""), 0)

        LabelTotale.Content = "Totale riga : " & String.Format("{0:n2}", (Conv(TotaleImporto, VariantType.Double, "")))

        CalcolaTotaliProvvigioni()
    End Sub

    ''' <summary>
    ''' Editing the referrer amount recomputes the commission, because it may be subtracted from the
    ''' base.
    ''' </summary>
    Private Sub TxtImpProvvSegnalatore_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TxtImpProvvSegnalatore.TextChanged
        CalcolaTotaliProvvigioni()
    End Sub

    ''' <summary>
    ''' Loads the invoice named in TextRifFatt and sets customer, payment, date and agent role from
    ''' it; the same reference is not loaded twice.
    ''' </summary>
    Public Sub CaricaValoriFattura()
        Riga.RifFatt = Conv(TextRifFatt.Text, VariantType.Long, "")
        ' Example: with 0 loaded first, TextRifFatt 0 exits here; 57 loads invoice 57, and 57
        ' again exits.
        If Riga.RifFatt = wOLDRifFatt Then
            Exit Sub            'Gia' caricata
        End If
        wOLDRifFatt = Riga.RifFatt

        ClsLinkFattura = New FatturaClienti(Riga.RifFatt, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
        If ClsLinkFattura.Exist = True Then
            ' An agent code equal to the invoice's sub-agent selects the sub-agent role.
            If Conv(CodAgente, VariantType.String, "") = Conv(ClsLinkFattura.SubAgente, VariantType.String, "") Then
                IsAgente = False
            Else
                IsAgente = True
            End If
            CodCliFor = Conv(ClsLinkFattura.CliForFat, VariantType.String, "")
            CodPagam = Conv(ClsLinkFattura.Pagam, VariantType.String, "")
            DataDoc = Conv(ClsLinkFattura.Num_Es.Data, VariantType.Date, "")

            Dim NUMDOC As String = ""
            Dim DATA_FATT As String = ""
            Dim CLIFOR_C As String = ""
            Dim NOMCF_C As String = ""
            Dim TOTFAT As String = ""
            Dim VALUTA As String = ""

            VALUTA = Gea.GBL_EURO
            ' Document number joins series, number and extension with no separator.
            NUMDOC = Conv(ClsLinkFattura.Num_Es.Serie, VariantType.String, "") + Conv(ClsLinkFattura.Num_Es.Numero, VariantType.String, "") + Conv(ClsLinkFattura.Num_Es.Ext, VariantType.String, "")
            DATA_FATT = Conv(ClsLinkFattura.Num_Es.Data, VariantType.String, "")
            CLIFOR_C = Conv(ClsLinkFattura.CliForFat, VariantType.String, "")
            NOMCF_C = Conv(ClsLinkFattura.DatiAnagSped.RagSoc, VariantType.String, "")
            TOTFAT = [Global].ConvNSFormat(ClsLinkFattura.GetTotFat(), 2, 11, True, True, False, False)

            VALUTA = Conv(ClsLinkFattura.Valuta, VariantType.String, "")

            ' Fields are padded to fixed widths so the lines of the reference label line up.
            Dim S As String = ""
            S += "Fattura N. " & [Global].ConvSSFixedLength(NUMDOC, 8, False) + vbCrLf
            S += "del " & [Global].ConvSSFixedLength(Conv(DATA_FATT, VariantType.String, ""), 10, False) + vbCrLf
            S += "Tot.Fattura : " & [Global].ConvSSFixedLength(VALUTA, 4, False) & [Global].ConvSSFixedLength(TOTFAT, 11, False) + vbCrLf
            S += "Cliente : " & [Global].ConvSSFixedLength(CLIFOR_C, 5, False) & " " & [Global].ConvSSFixedLength(NOMCF_C, 30, False) + vbCrLf

            Label_Note_Riferimento.Text = S
        Else
            IsAgente = True
            CodCliFor = ""
            CodPagam = Gea.GBL_PAGAM_RIMDIR
            DataDoc = Now().Date

            Label_Note_Riferimento.Text = ""
        End If
    End Sub

End Class
