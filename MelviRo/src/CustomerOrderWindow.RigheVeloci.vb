' Adds to the order window a fast row-entry panel and several actions on the order.
' BtnInsertRow_Click builds an order row from the entry controls, appends it to
' ClsObj.OrdiniCliente_Righe, refreshes the list and then resets the controls. CodArtChanged and
' QtaDocChanged feed LeggiListino, which fills price and commissions and stores wPrezzoLetto, so
' an insert can tell whether the shown price differs from the one read. StampaTutteLeScheda turns
' list rows into semicolon-separated lines for Maga.StampaSchedeLavorazione, and CreaMovcAnticipo
' saves the document before creating an advance-payment accounting movement.
Imports GarroNor
Imports LormeTo
Imports IxleTro
Imports ClsB_Base
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class CustomerOrderWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Works on the selected rows when any are selected, otherwise on every item in the list. Each
    ''' item must be a DataRowView, or the For Each cast throws.
    ''' </summary>
    Public Sub StampaTutteLeScheda(ByVal Tipo As String)
        Dim wRows As System.Collections.IList = Nothing
        If UC_ListWiewRighe.ListView1.SelectedItems.Count > 0 Then
            wRows = UC_ListWiewRighe.ListView1.SelectedItems
        Else
            wRows = UC_ListWiewRighe.ListView1.Items
        End If

        Dim MyCol As New Collection
        ClearCollection(MyCol)

        Dim wLavSingola As Boolean = True
        Me.Cursor = Cursors.Wait

        Dim wRiga As String = ""
        Dim n As Integer = 0
        For Each wRowView As DataRowView In wRows
            DoEvents()

            Dim wCodArt As String = ""
            Dim wDescrArt As String = ""
            Dim wQta As Single = 0
            ' Header values are read again for every row. wDataConsRiga starts as the shipping
            ' date and is replaced by the row's DO_DATAPCONS when that read succeeds.
            Dim wDesc As String = Conv(UC_NumDoc.TxtSerie.Text, vbString, "") + " " + Conv(UC_NumDoc.TxtNumero.Text, vbString, "")
            Dim wDataDoc As Date = CDate(Conv(UC_NumDoc.DateDataDoc.DateValue, vbDate, ""))
            Dim wVsRif As String = Conv(TxtVsRif.Text, vbString, "")
            Dim wDataConsRiga As Date = CDate(Conv(UC_Documenti_DatiSped1.DateTimePicker_DatiSped.DateValue, vbDate, ""))

            Dim wRegAcc As String = ""
            Dim wLotto As String = ""
            Dim wRifPianoProd As String = ""
            ' A failed column read is swallowed. Fields read before the failure keep their values,
            ' later ones keep their defaults, and a row whose DO_ART was never read is skipped by
            ' the check below.
            Try
                wCodArt = Conv(wRowView("DO_ART"), vbString, "")
                wDescrArt = Conv(wRowView("DO_DESCRART"), vbString, "")
                wQta = Conv(wRowView("DO_QTA"), vbSingle, "")
                wDataConsRiga = Conv(wRowView("DO_DATAPCONS"), vbDate, "")
                wRegAcc = Conv(wRowView("DO_ARTICOLI_ACCESSORI"), vbString, "")
                ' Line breaks become "<br>" and semicolons become "<tab>", so accessory text
                ' cannot add fields to a record whose fields are separated by ";".
                wRegAcc = wRegAcc.Replace(vbCrLf, "<br>")
                wRegAcc = wRegAcc.Replace(";", "<tab>")

                wLotto = Conv(wRowView("DO_LOTTO1"), vbString, "")
                wRifPianoProd = Conv(wRowView("DO_RIFPIANOPROD"), vbString, "")
            Catch ex As Exception

            End Try

            If Not wCodArt = "" Then

                ' Fields go in this order: code, quantity, lot, series and number, VsRif, document
                ' date, row delivery date, accessories, production-plan reference. Each is
                ' followed by ";", so every line ends with a separator.
                wRiga = ""
                wRiga = wRiga + Conv(wCodArt, vbString, "") + ";"
                wRiga = wRiga + Conv(wQta, vbString, "") + ";"
                wRiga = wRiga + Conv(wLotto, vbString, "") + ";"
                wRiga = wRiga + Conv(wDesc, vbString, "") + ";"
                wRiga = wRiga + Conv(wVsRif, vbString, "") + ";"
                wRiga = wRiga + Conv(wDataDoc, vbString, "") + ";"
                wRiga = wRiga + Conv(wDataConsRiga, vbString, "") + ";"
                wRiga = wRiga + Conv(wRegAcc, vbString, "") + ";"
                wRiga = wRiga + Conv(wRifPianoProd, vbString, "") + ";"
                MyCol.Add(wRiga)
            End If

        Next
        ' Nothing is printed when no row had an article code. The Maga object is built from the
        ' first collected line only, while all lines go to StampaSchedeLavorazione together.
        If MyCol.Count > 0 Then
            wRiga = MyCol.Item(1)
            Dim wArtBase As String = Conv(CampoMemoRigaColonna(wRiga, 1, 1, ";"), vbString, "")
            Dim MyMaga As New Maga(wArtBase, True, True, Nothing, Nothing, Nothing, "", Nothing, Nothing)
            MyMaga.StampaSchedeLavorazione(Tipo, MyCol, False, "", True)
        End If

        Me.Cursor = Nothing
    End Sub

    Public Sub CreaMovcAnticipo(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The document must already have a number and a nonzero paid advance; otherwise the method
        ' shows a message and stops before asking anything.
        If ClsObj.Num_Es.Numero = 0 Then
            Messaggio("Prima di procedere occorre stampare il documento", "", True, False, False)
            Exit Sub
        End If

        Dim wAnticipoPagato As Double = Conv(UC_Documenti_DatiFatt1.TxtAnticipoPagato.Text, vbDouble, "")
        If Conv(wAnticipoPagato, vbDouble, "") = 0 Then
            Messaggio("Inserire l'importo pagato", "", True, False, False)
            Exit Sub
        End If

        Dim wDivisa As String = Conv(GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa, True), vbString, "")
        ' A non-euro amount is divided by the currency's Cambio and rounded with
        ' GBL_ARROTONDAMENTO_EURO. For example, 110 with Cambio 1.1 becomes 100.
        If wDivisa <> GetGBL_EURO() Then
            Dim wValuta As Valuta = GetValuta(wDivisa)
            wAnticipoPagato = Arrotonda(wAnticipoPagato / wValuta.Cambio, GBL_ARROTONDAMENTO_EURO, False)
        End If

        Dim wMsg As String
        wMsg = ""
        wMsg = wMsg & Traduci("Sarà creato un movimento contabile di anticipo", 98, True, True, False) & vbCrLf
        wMsg = wMsg & Traduci("Si vuole procedere ?", 98, True, True, False) & vbCrLf
        If Wpf_MessageBox(wMsg, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.None, False, False) = System.Windows.Forms.DialogResult.Yes Then
            ' The key is captured before saving. For a new document it is 0, so the number
            ' assigned by FSave is taken afterwards and the same document can be reloaded through
            ' KeyID.
            Dim wKey As Long = ClsObj.Numero

            If FSave(False) Then
                If wKey = 0 Then
                    wKey = ClsObj.Numero
                End If

                Dim wComTer As Boolean = False
                ' wComTer is simply the negation of IsCliente, passed on to
                ' Contabilita_CreaMovC_Pagamento.
                If IsCliente = False Then
                    wComTer = True
                End If

                ' Series and number are joined with no separator, so series "A" and number 12 give
                ' "A12".
                Dim wCausale As String = "Anticipo su Ordine n." + Conv(ClsObj.Num_Es.Serie, vbString, "") + Conv(ClsObj.Num_Es.Numero, vbString, "") + " del " + Conv(ClsObj.Num_Es.Data, vbString, "")

                Dim wKeyMovC As Long = Contabilita_CreaMovC_Pagamento(ClsObj.CliForFat, ClsObj.Num_Es.Data, wAnticipoPagato, wCausale, ClsObj.ContoCorrente, Nothing, wComTer)
                If wKeyMovC = 0 Then
                    Messaggio("Il movimento non è stato generato", "", True, False, False)
                Else
                    ALRINO.FormGestioneMovCont(wKeyMovC)
                End If

                ' The reload runs whether or not the movement was created, as long as FSave
                ' succeeded.
                KeyID = wKey

                CaricaControlli()
            End If
        End If
    End Sub

    Private Sub BtnGoTarga_Click(sender As Object, e As RoutedEventArgs) Handles BtnGoTarga.Click
        If Conv(TxtTarga.Text, vbString, "") <> "" Then
            ALRINO.FormGestioneAuto(Conv(TxtTarga.Text, vbString, ""))
        Else
            Messaggio("Inserire la targa", "", True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Every text change looks the plate up. When it is found, both the billing and the destination
    ''' customer codes take its CodCli; nothing is cleared when it is not found.
    ''' </summary>
    Private Sub TxtTarga_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TxtTarga.TextChanged
        If Conv(TxtTarga.Text, vbString, "") <> "" Then
            Dim MyObj As New Automobili(Conv(TxtTarga.Text, vbString, ""))
            If MyObj.Exist Then
                UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text = MyObj.CodCli
                UC_Documenti_CliFor1.LinkTableCliForDest.TxtCod.Text = MyObj.CodCli
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hidden still reserves layout space, so grid row 0 is set to 0 height to actually collapse
    ''' the panel, and back to 45 when it is shown.
    ''' </summary>
    Public Sub ListView_AllowInsRigheVeloci(ByVal Abilita As Boolean)
        If Abilita Then
            PanelInsRighe.Visibility = Windows.Visibility.Visible
            GridRighe.RowDefinitions(0).Height = New System.Windows.GridLength(45)
        Else
            PanelInsRighe.Visibility = Windows.Visibility.Hidden
            GridRighe.RowDefinitions(0).Height = New System.Windows.GridLength(0)
        End If
    End Sub

    Public Sub InsRigaVeloce()
        BtnInsertRow_Click(Me, Nothing)
    End Sub

    Private Sub BtnInsertRow_Click(sender As Object, e As RoutedEventArgs) Handles BtnInsertRow.Click
        ' An empty description means no article was resolved. The method then calls
        ' ListView_Row_KeyManagement with Elimina and a position one past the last item, and adds
        ' nothing.
        If Conv(LinkTableCodArt.TxtDesc.Text, vbString, "") = "" Then
            Dim Num As Integer
            Num = UC_ListWiewRighe.ListView1.Items.Count + 1
            ListView_Row_KeyManagement(ClsB_Base.Global.GlobalManagementFunction.Elimina, Num)
            Exit Sub
        End If

        ClsObj.LoadListView_RowManagement_Accesso_Avvenuto = True
        Dim wOrdCliRow As New OrdiniCliente_Riga
        wOrdCliRow.SetDefault()

        wOrdCliRow.Prodotto.Art = Conv(LinkTableCodArt.TxtCod.Text, vbString, "")
        wOrdCliRow.Prodotto.DescrArt = Conv(LinkTableCodArt.TxtDesc.Text, vbString, "")
        wOrdCliRow.Prodotto.Qta = UC_Qta.Quantita
        wOrdCliRow.QtaRim = UC_Qta.Quantita
        wOrdCliRow.Prodotto.Pre = UC_Prezzo.Prezzo
        wOrdCliRow.Prodotto.Pre.ProvvAg = CSng(Conv(TxtPercProvvAg.Text, vbSingle, ""))
        wOrdCliRow.Prodotto.Pre.ProvvSub = CSng(Conv(TxtPercProvvSub.Text, vbSingle, ""))
        wOrdCliRow.DataPCons = CDate(Conv(UC_DataConsInsRighe.DateValue, vbDate, ""))
        wOrdCliRow.Prodotto.Lotto = Conv(TxtLottoInsRighe.Text, vbString, "")

        ' Article data replaces VAT, account, Jolly, notes and NoMovMag only when the article
        ' exists; otherwise the typed values stay.
        Dim wMagaRead As MagaRead = GetMagaRead(wOrdCliRow.Prodotto.Art)
        If wMagaRead.Exist Then
            wOrdCliRow.Prodotto.Iva.PercIVA = wMagaRead.IVA
            wOrdCliRow.Prodotto.Iva.Esenz = wMagaRead.Esenz


            If IsCliente = True Then
                wOrdCliRow.Prodotto.Contropartita = wMagaRead.ContrVen
            Else
                wOrdCliRow.Prodotto.Contropartita = wMagaRead.ContrAcq
            End If


            wOrdCliRow.Prodotto.Jolly = wMagaRead.Jolly

            If wMagaRead.DesAggInDoc = True Then
                wOrdCliRow.Prodotto.Note = wMagaRead.DesAgg
            End If

            Dim wLingua As GlobalLanguage
            ' Language index 0 leaves the description and note as typed; any other index passes
            ' them to TraduzioneDescrizioneArticoli.
            wLingua = Conv(UC_Documenti_DatiFatt1.SuperRadioButton_Lingua.SelectedIndex, vbInteger, "")
            If Not wLingua = 0 Then
                TraduzioneDescrizioneArticoli(wLingua, wOrdCliRow.Prodotto.Art, wOrdCliRow.Prodotto.DescrArt, wOrdCliRow.Prodotto.Note)
            End If

            ' The inactive marker is prefixed after translation, so it is never passed to the
            ' translation.
            If wMagaRead.NonAttivo Then
                wOrdCliRow.Prodotto.Note = CONST_NONATTIVO & " " & wOrdCliRow.Prodotto.Note
            End If

            wOrdCliRow.Prodotto.NoMovMag = wMagaRead.NoMovMag
        End If

        ' When neither a percentage nor an exemption is set, including for unknown articles, the
        ' document's default VAT is used.
        If wOrdCliRow.Prodotto.Iva.PercIVA = 0 And wOrdCliRow.Prodotto.Iva.Esenz = "" Then
            wOrdCliRow.Prodotto.Iva.PercIVA = ClsObj.PercIvaDefault
        End If

        wOrdCliRow.DataRCons = CDate(Conv(UC_DataRCons.DateValue, vbDate, ""))
        wOrdCliRow.DataEvasione = UC_DataEvasione.DateValue

        ClsObj.OrdiniCliente_Righe.Add(wOrdCliRow)

        ClsObj.RefreshListView_Righe(True, True, False)

        ' ScriviListino runs only when the entered price is positive and differs from
        ' wPrezzoLetto, the price from the last LeggiListino call.
        If Conv(UC_Prezzo.Prezzo.Prezzo, vbDouble, "") > 0 Then
            If Conv(UC_Prezzo.Prezzo.Prezzo, vbDouble, "") <> Conv(wPrezzoLetto, vbDouble, "") Then
                ScriviListino()
            End If
        End If

        LinkTableCodArt.TxtCod.Text = ""
        LinkTableCodArt.TxtDesc.Text = ""

        ' Calling CodArtChanged with an empty code returns early when GBL_MINCAR_MAGA is positive;
        ' otherwise GetMagaRead is called with "".
        CodArtChanged(LinkTableCodArt.TxtCod.Text)

        SettaControlQta("")
        UC_Qta.Quantita = GEAQTA_SetQta(UC_Qta.Quantita, GBL_DEFAULTQTA, GBL_DEFAULTQTA)

        UC_Prezzo.TxtPrezzo.Text = "0"
        UC_Prezzo.TxtSc1.Text = "0"
        UC_Prezzo.TxtSc2.Text = "0"
        UC_Prezzo.TxtSc3.Text = "0"
        TxtPercProvvAg.Text = "0"
        TxtPercProvvSub.Text = "0"

        ' The row delivery date goes back to the shipping date so the next row starts from it.
        UC_DataConsInsRighe.DateValue = UC_Documenti_DatiSped1.DateTimePicker_DatiSped.DateValue

        TxtLottoInsRighe.Text = ""

        LinkTableCodArt.TxtCod.Focus()
    End Sub

    Public Sub MagazChanged(ByVal Cod As String, Optional ByVal DR As DataRow = Nothing)
        ' Only documents that are not customer documents update the destination warehouse and the
        ' alternative addresses; DR is not used.
        If IsCliente = False Then
            UC_Documenti_CliFor1.CodMagaz_DestOrdiniPassivi = Cod
            UC_Documenti_CliFor1.SetIndirizzoCompany()
            UC_Documenti_CliFor1.CaricaComboIndirizziAlternativi(Cod)
        End If
    End Sub

    Public Sub CodArtChanged(ByVal Cod As String, Optional ByVal DR As DataRow = Nothing)
        ' Codes shorter than the minimum skip the lookup. For example, with GBL_MINCAR_MAGA 3,
        ' "AB" returns at once, and a value of 0 turns the check off.
        If GBL_MINCAR_MAGA > 0 And Cod.Length < GBL_MINCAR_MAGA Then
            Exit Sub
        End If

        Dim wMagaRead As MagaRead = GetMagaRead(Cod)

        If Not wMagaRead.Exist Then
            Exit Sub
        End If


        If IsCliente = True Then
            ' The quantity is only raised, never lowered. For example, with a minimum of 10 and 4
            ' typed, it becomes 10; customer documents use QTAMIN_FATTURABILE and others use
            ' QTAMIN_ACQUISTO.
            If Conv(wMagaRead.QTAMIN_FATTURABILE, vbSingle, "") > Conv(UC_Qta.QuantityInput.Text, vbSingle, "") Then
                UC_Qta.QuantityInput.Text = wMagaRead.QTAMIN_FATTURABILE
            End If
        Else
            'se acquisto verifico quantita minima di acquisto
            If Conv(wMagaRead.QTAMIN_ACQUISTO, vbSingle, "") > Conv(UC_Qta.QuantityInput.Text, vbSingle, "") Then
                UC_Qta.QuantityInput.Text = wMagaRead.QTAMIN_ACQUISTO
            End If
        End If

        SettaControlQta(Cod)

        UC_Qta.SetUnMis(wMagaRead.UnMis1)

        DoEvents()

        ' LeggiListino reads the code from LinkTableCodArt.TxtCod rather than from Cod, so the two
        ' should match when this runs.
        LeggiListino()
    End Sub

    Public Sub SettaControlQta(ByVal CodiceArticolo As String)
        UC_Qta.SetControl("Quantità", True, CodiceArticolo, "", "")
    End Sub

    Public Sub LeggiListino()
        ' A temporary OrdineClienti carries the form's document type, billing party, currency,
        ' agent and date, so the price-list lookup sees the current header values.
        Dim MyObj As New OrdineClienti

        If IsCliente = True Then
            MyObj.TipoDocumento = GetGBL_TIPOORDINE_ORDINE()
        Else
            MyObj.TipoDocumento = GetGBL_TIPOORDINE_ORDFOR()
        End If

        MyObj.CliForFat = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, vbString)

        MyObj.Valuta = GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa)
        MyObj.Agente = Conv(GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Agente), vbString)
        MyObj.Num_Es.Data = CDate(Conv(UC_NumDoc.DateDataDoc.DateValue, vbDate))

        Dim wPrezzi As GEA_Prezzi
        wPrezzi = MyObj.LeggiListinoCompleto(Conv(LinkTableCodArt.TxtCod.Text, vbString), "", Conv(UC_Qta.QuantityInput.Text, vbSingle))

        ' A zero price leaves the price and commission controls as they are, but wPrezzoLetto is
        ' still set to 0.
        If Not wPrezzi.Prezzo = 0 Then
            BindControl(GlobalIOMode.Bind_to_Control, wPrezzi, UC_Prezzo.Prezzo)

            BindControl(GlobalIOMode.Bind_to_Control, wPrezzi.ProvvAg, TxtPercProvvAg)
            BindControl(GlobalIOMode.Bind_to_Control, wPrezzi.ProvvSub, TxtPercProvvSub)

            ScontiChanged(9999)
        End If
        wPrezzoLetto = wPrezzi.Prezzo
    End Sub

    Public Sub QtaDocChanged(ByVal V As Double, ByVal V_TC As String)
        ' The price list is read again only when GetGBL_LISTINI_SCAGLIONI is true, because only
        ' then can the price depend on the quantity passed to LeggiListinoCompleto.
        If GetGBL_LISTINI_SCAGLIONI() = True Then
            LeggiListino()
        End If
    End Sub

End Class
