' Code-behind for a customer invoice window that builds invoice rows from an article entry panel,
' looks up and saves price-list prices, recalculates commissions from discounts, keeps the
' document dates aligned, and fills public-administration order references and a pick list from
' the saved invoice. The article code field drives the flow: CodArtChanged sets the quantity and
' calls LeggiListino, which records the price it read in wPrezzoLetto. BtnInsertRow_Click later
' compares the entered price against that value to decide whether ScriviListino writes the price
' back. Rows are collected in ClsObj.FattureCliente_Righe, which the list view, the totals and the
' pick-list printout all read.
Imports ClsB_BaseUC
Imports ClsB_Base
Imports LormeTo
Imports System.Windows
Imports IxleTro
Imports GarroNor
Partial Public Class InvoiceWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Aggiunge una riga alla lista delle righe
    ''' </summary>
    Private Sub BtnInsertRow_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnInsertRow.Click
        ' With no article description filled in, no row is built from the entry fields; the
        ' row-management routine is called instead with the next row number, so 3 listed rows give
        ' 4.
        If Conv(LinkTableCodArt.TxtDesc.Text, VariantType.String, "") = "" Then
            Dim NumRiga As Integer
            NumRiga = Conv(UC_ListWiewRighe.ListView1.Items.Count + 1, VariantType.String, "")
            ListView_Row_KeyManagement(ClsB_Base.Global.GlobalManagementFunction.Ins_Mod, NumRiga)
            Exit Sub
        End If

        ClsObj.LoadListView_RowManagement_Accesso_Avvenuto = True
        Dim Riga As FattureCliente_Riga
        Riga = New FattureCliente_Riga() : Riga.SetDefault()
        Riga.Prodotto.Art = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
        Riga.Prodotto.DescrArt = Conv(LinkTableCodArt.TxtDesc.Text, VariantType.String, "")
        Riga.Prodotto.Qta = UC_Qta.Quantita
        Riga.Prodotto.Pre = UC_Prezzo.Prezzo
        ' Commission percentages come from their own text boxes, not from the price control
        ' assigned on the line above.
        Riga.Prodotto.Pre.ProvvAg = Conv(TxtPercProvvAg.Text, VariantType.Single, "")
        Riga.Prodotto.Pre.ProvvSub = Conv(TxtPercProvvSub.Text, VariantType.Single, "")
        Riga.Prodotto.Lotto = Conv(TxtLottoInsRighe.Text, VariantType.String, "")

        Dim R As MagaRead = Nothing
        R = Gea.GetMagaRead(Riga.Prodotto.Art)
        ' Only an article found in the warehouse data supplies VAT, exemption, counterpart
        ' account, notes and the stock-movement flag; an unknown code keeps the defaults set by
        ' SetDefault.
        If R.Exist Then
            Riga.Prodotto.Iva.PercIVA = R.IVA
            Riga.Prodotto.Iva.Esenz = R.Esenz
            Riga.Prodotto.Contropartita = R.ContrVen
            Riga.Prodotto.Jolly = R.Jolly
            If R.DesAggInDoc Then Riga.Prodotto.Note = R.DesAgg

            Dim L As ClsB_Base.Global.GlobalLanguage
            ' The language radio button index is used directly as the language value; any language
            ' other than Italian asks for translated description and notes.
            L = Conv(UC_Documenti_DatiFatt1.SuperRadioButton_Lingua.SelectedIndex, VariantType.Integer, "")
            If L <> ClsB_Base.Global.GlobalLanguage.ITA Then
                Gea.TraduzioneDescrizioneArticoli(L, Riga.Prodotto.Art, Riga.Prodotto.DescrArt, Riga.Prodotto.Note)
            End If

            If R.NonAttivo Then Riga.Prodotto.Note = Gea.CONST_NONATTIVO & " " & Riga.Prodotto.Note

            Riga.Prodotto.NoMovMag = R.NoMovMag

            Dim L1 As String
            L1 = UC_MenuBar.LabelEstr.Text
            ' A menu-bar label beginning with "Promo : " (eight characters) is appended to the
            ' notes on a new line and then cleared, so a promotion is attached to one row only.
            If Mid(L1, 1, 8) = "Promo : " Then
                If Riga.Prodotto.Note <> "" Then Riga.Prodotto.Note = Riga.Prodotto.Note & vbCrLf
                Riga.Prodotto.Note = Riga.Prodotto.Note & L1
                LabelEstr_SetText(UC_MenuBar.LabelEstr, "", True)
            End If

        End If
        ' Applies whether or not the article was found: zero VAT with no exemption code falls back
        ' to the default rate, and it runs before the CONAI calculation.
        If Riga.Prodotto.Iva.PercIVA = 0 And Riga.Prodotto.Iva.Esenz = "" Then Riga.Prodotto.Iva.PercIVA = ClsObj.PercIvaDefault
        ClsObj.CalcolaConai(Riga.Prodotto)

        ClsObj.FattureCliente_Righe.Add(Riga)

        ' The list is refreshed before the totals are recalculated, so the new row appears on
        ' screen first.
        ClsObj.RefreshListView_Righe(True, True, False)

        ValorizzaTotaliFattura()

        ' The price list is written only for a positive price that differs from the last one read;
        ' for example, read 10 and typed 12 triggers ScriviListino, while a price of 0 never does.
        If Conv(UC_Prezzo.Prezzo.Prezzo, VariantType.Double, "") > 0 Then
            If Conv(UC_Prezzo.Prezzo.Prezzo, VariantType.Double, "") <> Conv(wPrezzoLetto, VariantType.Double, "") Then ScriviListino()
        End If

        LinkTableCodArt.TxtCod.Text = ""
        LinkTableCodArt.TxtDesc.Text = ""
        ' Clearing the code and calling CodArtChanged resets the article-dependent state the same
        ' way a user edit of the code would.
        CodArtChanged(LinkTableCodArt.TxtCod.Text, Nothing)

        SettaControlQta("")
        ' The quantity returns to the global default ready for the next row.
        UC_Qta.Quantita = Gea.GEAQTA_SetQta(UC_Qta.Quantita, Gea.GBL_DEFAULTQTA, Gea.GBL_DEFAULTQTA)
        UC_Prezzo.TxtPrezzo.Text = "0"
        UC_Prezzo.TxtSc1.Text = "0"
        UC_Prezzo.TxtSc2.Text = "0"
        UC_Prezzo.TxtSc3.Text = "0"
        TxtPercProvvAg.Text = "0"
        TxtPercProvvSub.Text = "0"
        TxtLottoInsRighe.Text = ""

        LinkTableCodArt.TxtCod.Focus()

    End Sub

    Public Sub CodArtChanged(ByVal Cod As String, ByVal DR As System.Data.DataRow)
        ' Codes shorter than the configured minimum are ignored, for example a minimum of 3 skips
        ' "AB"; a minimum of 0 disables the check.
        If Gea.GBL_MINCAR_MAGA > 0 And Cod.Length < Gea.GBL_MINCAR_MAGA Then
            Exit Sub
        End If

        Dim M As MagaRead
        M = Gea.GetMagaRead(Cod)
        If M.Exist Then
            ' The quantity is raised to the article's minimum billable amount when lower, for
            ' example a minimum of 5 turns a typed 2 into 5.
            If Conv(M.QTAMIN_FATTURABILE, VariantType.Single, "") > Conv(UC_Qta.QuantityInput.Text, VariantType.Single, "") Then UC_Qta.QuantityInput.Text = M.QTAMIN_FATTURABILE
            SettaControlQta(Cod)
            UC_Qta.SetUnMis(M.UnMis1)
            DoEvents()
            ' The price lookup runs after the quantity has been adjusted, so tiered prices see the
            ' corrected amount.
            LeggiListino()
        End If


    End Sub


    Public Sub SettaControlQta(ByVal CodiceArticolo As String)
        UC_Qta.SetControl("Quantità", True, CodiceArticolo, "", "")
    End Sub

    ''' <summary>
    ''' Builds a temporary invoice object carrying customer, currency, agent and document date, then
    ''' asks it for the complete price of the article at the current quantity, passing the menu-bar
    ''' label so the lookup can write to it.
    ''' </summary>
    Public Sub LeggiListino()
        LabelEstr_SetText(UC_MenuBar.LabelEstr, "", True)
        Dim listino As FatturaClienti
        listino = New FatturaClienti(0, False, Nothing, Nothing, False, Nothing, Nothing, Nothing)
        listino.CliForFat = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String, "")
        listino.Valuta = GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa, True)
        listino.Agente = Conv(GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Agente, True), VariantType.String, "")
        listino.Num_Es.Data = Conv(UC_NumDoc.DateDataDoc.DateValue, VariantType.Date, "")

        Dim Prezzo As GEA_Prezzi
        Prezzo = listino.LeggiListinoCompleto(Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, ""), "", Conv(UC_Qta.QuantityInput.Text, VariantType.Single, ""), UC_MenuBar.LabelEstr)
        ' Only a nonzero price overwrites the price and commission controls, but wPrezzoLetto is
        ' always updated, so after a zero result any positive entered price counts as changed.
        If Prezzo.Prezzo <> 0 Then
            BindControl(ClsB_Base.Global.GlobalIOMode.Out, Prezzo, UC_Prezzo.Prezzo, 0, "UC", "")
            BindControl(ClsB_Base.Global.GlobalIOMode.Out, Prezzo.ProvvAg, TxtPercProvvAg, 0, "", "")
            BindControl(ClsB_Base.Global.GlobalIOMode.Out, Prezzo.ProvvSub, TxtPercProvvSub, 0, "", "")

            ' A value above 100 makes ScontiChanged rebuild the total discount from the three
            ' discount fields.
            ScontiChanged(9999)
        End If
        wPrezzoLetto = Prezzo.Prezzo
    End Sub

    Public Sub QtaDocChanged(ByVal V As Double, ByVal V_TC As String)
        ' Quantity changes only re-read the price when tiered price lists are enabled.
        If Gea.GetGBL_LISTINI_SCAGLIONI Then
            LeggiListino()
        End If
    End Sub

    Public Sub ScontiChanged(ByVal ScontoTot As Single)
        If Gea.GetGBL_PROVVIGIONI() Then
            If Gea.GBL_PROVVIGIONI_SCAGLIONI Then
                Dim Sc1 As Single
                Dim Sc2 As Single
                Dim Sc3 As Single
                ' Discounts cascade, each applying to what remains: 10, 20 and 5 give 10 + 0.9×20
                ' = 28, then 28 + 0.72×5 = 31.6.
                If ScontoTot > 100 Then
                    Sc1 = Conv(UC_Prezzo.TxtSc1.Text, VariantType.Single, "")
                    Sc2 = (100 - Sc1) / 100 * Conv(UC_Prezzo.TxtSc2.Text, VariantType.Single, "")
                    Sc1 = Sc1 + Sc2
                    Sc3 = (100 - Sc1) / 100 * Conv(UC_Prezzo.TxtSc3.Text, VariantType.Single, "")
                    Sc1 = Sc1 + Sc3
                    ScontoTot = Sc1
                End If

                Dim CodArt As String
                Dim Tariffa As String
                CodArt = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
                Tariffa = ""

                ' Commission lookup needs the same customer, currency, agent and date context as
                ' the price lookup, plus sub-agent and payment code.
                Dim fat As New Documenti()
                fat.CliForFat = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String, "")
                fat.Valuta = GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa, True)
                fat.Agente = Conv(GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Agente, True), VariantType.String, "")
                fat.Num_Es.Data = Conv(UC_NumDoc.DateDataDoc.DateValue, VariantType.Date, "")

                Dim Agente As String
                Dim SubAgente As String
                Dim CodPag As String
                Agente = Conv(GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Agente, True), VariantType.String, "")
                SubAgente = Conv(GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_SubAgente, True), VariantType.String, "")
                CodPag = GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Pagam, True)

                fat.LeggiProvvigioni(TxtPercProvvAg.Text, TxtPercProvvSub.Text, CodArt, Tariffa, ScontoTot, Agente, SubAgente, CodPag)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The key targets the sales price list of the current customer, currency and article with an
    ''' empty variant; the price and commissions are bound from the on-screen controls before the
    ''' update.
    ''' </summary>
    Public Sub ScriviListino()
        Dim Chiave As Listino_Chiave
        Chiave = New Listino_Chiave()
        Chiave.Tipo = GEA_TipoListino.Vendite
        Chiave.CliFor = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String, "")
        Chiave.Valuta = GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa, True)
        Chiave.CodArt = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
        Chiave.Var = ""

        Dim Prezzo As GEA_Prezzi
        Prezzo = New GEA_Prezzi()
        BindControl(ClsB_Base.Global.GlobalIOMode.InOut, Prezzo, UC_Prezzo.Prezzo, 0, "UC", "")
        BindControl(ClsB_Base.Global.GlobalIOMode.InOut, Prezzo.ProvvAg, TxtPercProvvAg, 0, "", "")
        BindControl(ClsB_Base.Global.GlobalIOMode.InOut, Prezzo.ProvvSub, TxtPercProvvSub, 0, "", "")

        Gea.AggiornaListino(Chiave, Prezzo, True)

    End Sub

    Private Sub CheckBoxFattServizi_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CheckBoxFattServizi.Checked
        AbilitaModificheRitenute()
    End Sub

    Private Sub CheckBoxFattServizi_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CheckBoxFattServizi.Unchecked
        AbilitaModificheRitenute()
    End Sub

    ''' <summary>
    ''' The withholding panel is enabled by default and disabled only for a services invoice when a
    ''' global withholding percentage is set.
    ''' </summary>
    Public Sub AbilitaModificheRitenute()
        PanelRitAcc.IsEnabled = True
        If CheckBoxFattServizi.IsChecked = True Then
            If Gea.GetGBL_RITACC_PERC <> 0 Then
                PanelRitAcc.IsEnabled = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' The registration date carries over to the competence date.
    ''' </summary>
    Private Sub DataOraDataReg_DateChanged(ByVal Data As Date)
        DateTimeDataComp.DateValue = Data
    End Sub
    ''' <summary>
    ''' The document date cascades to the registration, competence and VAT settlement dates.
    ''' </summary>
    Private Sub DataOraDataDoc_DateChanged(ByVal Data As Date)
        DateTimeDataReg.DateValue = Data
        DateTimeDataComp.DateValue = Data
        DateTimeDataLiqIVA.DateValue = Data
    End Sub

    Private Sub BTNRicDatiPA_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BTNRicDatiPA.Click
        Dim FPA_OrdAcq_Num As String

        FPA_OrdAcq_Num = Conv(TextPA_ORDACQ_NUM.Text, VariantType.String, "")
        ' An existing order number blocks the function so an earlier reference is not overwritten.
        If FPA_OrdAcq_Num <> "" Then
            Messaggio("Funzione non disponibile" & vbCrLf & "Riferimento all'ordine già presente" & vbCrLf & "Rimuoverlo prima di rieseguire la funzione", "", True, False, False)
        Else

            Dim Num As Long
            Dim bSave As Boolean

            Num = ClsObj.Numero
            bSave = True

            Me.Cursor = System.Windows.Input.Cursors.Wait
            ' The invoice is saved first so the reference lookup works on stored rows; if saving
            ' fails, nothing is filled.
            If FSave(False) Then
                Dim RitornoFunzione As String
                RitornoFunzione = ClsObj.SetRiferimentoOrdineAcquisto()
                ' The error codes only produce a message; the fields below are still copied from
                ' ClsObj.
                If RitornoFunzione = "E3" Then
                    Messaggio("Non sono presenti riferimenti a ordini o a progetti" & vbCrLf & "Le celle non possono essere valorizzate", "", True, False, False)
                End If
                If RitornoFunzione = "E2" Then
                    Messaggio("Sono presenti riferimenti a ordini diversi" & vbCrLf & "Le celle non possono essere valorizzate", "", True, False, False)
                End If

                TextPA_ORDACQ_NUM.Text = ClsObj.FPA_OrdAcq_Num
                TextPA_ORDACQ_DATA.DateValue = ClsObj.FPA_OrdAcq_Data
                TextPA_NUMITEM.Text = ClsObj.FPA_NumItem
                TextPA_COD_COMMESSA_CONVENZIONE.Text = ClsObj.FPA_CodiceCommessaConvenzione
                TextPA_CIG.Text = ClsObj.FPA_CodiceCIG
                TextPA_CUP.Text = ClsObj.FPA_CodiceCUP

            End If

            ' The wait cursor is reset whether or not saving succeeded.
            Me.Cursor = Nothing
        End If

    End Sub

#Region "Stampa Lista Prelievo"
    Public Sub StampaListaPrelievo(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ProdottiDaStampare As Collection
        Dim R As FattureCliente_Riga
        Dim DestFileTemp As String

        ' Printing requires a successful save, and the list holds one product for each invoice row
        ' in list order.
        If FSave(False) Then
            ProdottiDaStampare = New Collection()
            ClearCollection(ProdottiDaStampare)

            For Each R In ClsObj.FattureCliente_Righe
                ProdottiDaStampare.Add(R.Prodotto)
            Next

            ' Series and number are joined with no separator, so series "A" and number 12 give
            ' "n.A12".
            DestFileTemp = "Lista di Prelievo Fattura n." + Conv(ClsObj.Num_Es.Serie, VariantType.String, "") + Conv(ClsObj.Num_Es.Numero, VariantType.String, "") + " del " + Conv(ClsObj.Num_Es.Data, VariantType.String, "")

            ClsObj.StampaListaPrelievo(DestFileTemp, ProdottiDaStampare, False, "", True)

        End If

    End Sub
#End Region


End Class
