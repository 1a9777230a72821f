' Handles the actions on a customer delivery-note window that work on its row list: assigning
' lots, showing totals with VAT, printing technical and work sheets, collecting signatures,
' generating an SSCC packaging code, showing a map and quick row entry. The rows live in
' ClsObj.DDTCliente_Righe, and most handlers either change that collection and then call
' RefreshListView_Righe, or read the selected or visible rows of UC_ListWiewRighe.ListView1. The
' article dialogs share the wMA_CodArt, wMA_DescrArt and wMA_Qta fields, which EvArt_Valorizza
' must fill and approve before any of them is read. Quick entry builds a row from the input
' controls, adds it, then clears those controls through CodArtChanged and SettaControlQta.
Imports LormeTo
Imports GarroNor
Imports ClsB_Base

Partial Public Class DdtDocumentWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Asks ALRINO for a lot value; the answer "?" ends the method with no change, and any other
    ''' answer is written to the "Lotto" field of every row before the list is redrawn.
    ''' </summary>
    Public Sub evGestioneLotti(TipoVal As String)
        Dim Risp As String
        Risp = GarroNor.ALRINO.InserisciLottoSuRigheDocumento(TipoVal)
        If Risp = "?" Then Exit Sub

        ClsObj.Righe_ModificaValoreSuTutteLeRighe("Lotto", Conv(Risp, VariantType.String))
        EvModificaVisuaColonne(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Sets the same row-management flag that quick insertion sets before a full redraw of the rows
    ''' list, so both paths refresh it the same way.
    ''' </summary>
    Public Sub EvModificaVisuaColonne(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ClsObj.LoadListView_RowManagement_Accesso_Avvenuto = True

        ClsObj.RefreshListView_Righe(True, True, False)
    End Sub

#Region "IMPORTO TOTALE ORDINE"
    ''' <summary>
    ''' Adds up the four expense fields, copies each delivery row into an invoice row, and passes
    ''' the lot to CalcolaIva; the text it returns is shown as is. TotSpese is a Single, so each
    ''' Double conversion is narrowed, e.g. 10.5 + 2 + 0 + 0 gives 12.5.
    ''' </summary>
    Public Sub EvTotaleOrdine(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Client As String = Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String)
        Dim TotSpese As Single = 0

        TotSpese += Conv(UC_Documenti_DatiFatt1.TxtSpIncasso.Text, VariantType.Double)
        TotSpese += Conv(UC_Documenti_DatiFatt1.TxtSpImb.Text, VariantType.Double)
        TotSpese += Conv(UC_Documenti_DatiFatt1.TxtSpTrasp.Text, VariantType.Double)
        TotSpese += Conv(UC_Documenti_DatiFatt1.TxtSpMontaggio.Text, VariantType.Double)

        Dim Coll As New Collection
        Dim ClsObjFattureRiga As FattureCliente_Riga

        ClearCollection(Coll)
        For Each ClsObj1 As DDTCliente_Riga In ClsObj.DDTCliente_Righe
            ' Each pass resets the row and reapplies defaults before copying the product, so
            ' nothing from the previous row carries into the next.
            ClsObjFattureRiga = Nothing
            ClsObjFattureRiga.SetDefault()
            ClsObjFattureRiga.Prodotto = ClsObj1.Prodotto
            ' The amount is recomputed from price and quantity rather than taken from the delivery
            ' row, with 0 as the third argument.
            ClsObjFattureRiga.Prodotto.Importo = Gea.CalcolaImporto(ClsObj1.Prodotto.Pre, ClsObj1.Prodotto.Qta.Qta, 0)
            ' The free-goods flag is cleared on every copied row, whatever the source row held.
            ClsObjFattureRiga.Prodotto.Iva.Omaggio = False
            Coll.Add(ClsObjFattureRiga)
        Next

        Dim Risp As String = Gea.CalcolaIva(True, Client, TotSpese, Coll, "", GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Esenz, True), Nothing,
                                        True, Conv(UC_Documenti_DatiFatt1.TxtPercIVA.Text, VariantType.Single))
        Wpf_MessageBox(Risp)
    End Sub
#End Region

#Region "ATTIVITA"
    ''' <summary>
    ''' Needs an employee in ComboDipendente; it then opens the activity list for that employee and
    ''' the date part of the transport start, and ignores the dialog result.
    ''' </summary>
    Private Sub VisuaAttivita()
        Dim Formatore As String = Conv(ComboDipendente.Text, VariantType.String)

        If Formatore = "" Then
            Messaggio("Addetto non indicato")
            Exit Sub
        End If

        Dim Frm As New DdtListWindow(0)

        Frm.TIPO_FORM = TIPO_FORM
        Frm.Dipendente = ComboDipendente.Text
        Frm.DataIntervento = DateTimePicker_OraInizTrasp.DateTimeValue.Date

        If Frm.ShowDialog() Then
        End If
    End Sub
#End Region

#Region "SCHEDA DISTINTE BASE / TECNICHE"


    ''' <summary>
    ''' Fills the shared wMA_ fields from the DB_ columns of the selected row and returns True only
    ''' when an article code was found; callers read those fields only after a True result.
    ''' </summary>
    Public Function EvArt_Valorizza() As Boolean

        If UC_ListWiewRighe.ListView1.SelectedIndex < 0 Then
            Messaggio("Selezionare la riga da gestire")
            Return False
        End If

        ' Resets the fields first so a value left by an earlier selection cannot pass the
        ' empty-code check below.
        wMA_CodArt = ""
        wMA_DescrArt = ""
        wMA_Qta = 1
        ' A missing column or a bad value is swallowed, leaving the defaults, so an unreadable
        ' code ends up as the "Codice Articolo mancante" message.
        Try
            Dim DR As System.Data.DataRowView
            DR = UC_ListWiewRighe.ListView1.SelectedItem

            wMA_CodArt = Conv(DR.Item("DB_ART"), VariantType.String)
            wMA_DescrArt = Conv(DR.Item("DB_DESCRART"), VariantType.String)
            wMA_Qta = Conv(DR.Item("DB_QTA"), VariantType.String)
        Catch ex As Exception
        End Try

        If wMA_CodArt = "" Then
            Messaggio(Traduci("Operazione non consentita") & vbCrLf &
                      Traduci("Codice Articolo mancante"))
            Return False
        Else
            Return True
        End If
    End Function

    Public Sub EvArtGetGiacenzaValore(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If EvArt_Valorizza() Then
            Gea.CalcolaGiacenzaValore(wMA_CodArt, wMA_Qta, True)
        End If
    End Sub
    Public Sub EvArtInsDistintaBase(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If EvArt_Valorizza() Then
            'INSERISCE LA DISTINTA BASE
            Opacity = 0.5
            Dim Frm As New BomComponentWindow()
            Frm.CodArt = wMA_CodArt
            Frm.DescArt = wMA_DescrArt
            Frm.QtaPezzi = wMA_Qta
            Frm.ShowDialog()
            Opacity = 1
        End If
    End Sub
    Public Sub EvArtInsCicloLavorazione(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If EvArt_Valorizza() Then
            'INSERISCE IL CICLO DI LAVORAZIONE
            Opacity = 0.5
            Dim Frm As New ProcessCycleWindow()
            Frm.CodArt = wMA_CodArt
            Frm.DescArt = wMA_DescrArt
            Frm.QtaPezzi = wMA_Qta
            Frm.ShowDialog()
            Opacity = 1
        End If
    End Sub
    ''' <summary>
    ''' Works on the selected rows, or on all rows when none is selected, after a Yes/No
    ''' confirmation. For each row it builds a Maga from DO_ART and prints the technical sheet file
    ''' only if that file exists.
    ''' </summary>
    Public Sub SchedeTecniche_Stampa(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Righe As IList = Nothing

        If UC_ListWiewRighe.ListView1.SelectedItems.Count > 0 Then
            Righe = UC_ListWiewRighe.ListView1.SelectedItems
        Else
            Righe = UC_ListWiewRighe.ListView1.Items
        End If

        Dim Msg As String = Traduci("Sarà stampata la scheda tecnica contenente un articolo presente a magazzino (su stampante predefinita) ") & vbCrLf
        Msg &= Traduci("Si vuole procedere ?") & vbCrLf
        ' Button2 (No) is the default, so any answer other than Yes leaves without printing.
        If Wpf_MessageBox(Msg, Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        Cursor = System.Windows.Input.Cursors.Wait
        Dim Cnt As String = ""
        Dim NumeroRichiesteStampe As Integer = 0

        For Each DR As System.Data.DataRowView In Righe
            ' Lets the UI process pending messages between rows during a long print run.
            ClsB_Base.Form.DoEvents()

            ' Errors are caught per row, so one failing article does not stop the other sheets.
            Try
                Dim CodArt As String = Conv(DR.Item("DO_ART"), VariantType.String)
                Dim wMa As New LormeTo.Maga(CodArt, False, False)
                Dim Path As String = wMa.GetNomeFile_SchedaTecnica()
                If ClsB_Base.IO.IOExist(Path) Then
                    StampaDocumenti_SuStampantePredefinita(Path)
                End If
            Catch ex As Exception
            End Try
        Next

        ' Setting Cursor to Nothing drops the wait cursor set before the loop.
        Cursor = Nothing
    End Sub

#End Region

#Region "FIRMA INVIO E-MAIL"
    Public Sub Firma_Compilatore(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FirmaCompilatore = FirmaDocumento("Firma Compilatore")
    End Sub
    Public Sub Firma_Conducente(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FirmaConducente = FirmaDocumento("Firma Conducente")
    End Sub
    Public Sub Firma_Destinatario(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FirmaDestinatario = FirmaDocumento("Firma Destinatario")
    End Sub

    ''' <summary>
    ''' Shows the signature window above other windows and returns its bytes only when confirmed.
    ''' Cancelling returns Nothing, and the Firma_ handlers assign that directly, so a cancelled
    ''' signature clears any signature stored earlier.
    ''' </summary>
    Public Function FirmaDocumento(Intestazione As String) As Byte()
        Dim WinSign As New Wpf_Signature(Intestazione, 20000)
        WinSign.Topmost = True
        If WinSign.ShowDialog Then
            Return WinSign.GetSign
        End If
        Return Nothing
    End Function
#End Region

#Region "Scheda Lavorazione/Assemblaggio Multipla"
    Public Sub EvStaTutteLeSchedaAssemblaggio(ByVal sender As System.Object, ByVal e As System.EventArgs)
        StampaTutteLeScheda("A")
    End Sub
    Public Sub EvStaTutteLeSchedaLavorazione(ByVal sender As System.Object, ByVal e As System.EventArgs)
        StampaTutteLeScheda("L")
    End Sub
    Public Sub EvStaTutteLeSchedaLavorazioneAssemblaggio(ByVal sender As System.Object, ByVal e As System.EventArgs)
        StampaTutteLeScheda("AL")
    End Sub

    ''' <summary>
    ''' Builds one semicolon-separated record per row and hands the whole collection to a single
    ''' StampaSchedeLavorazione call with the type code ("A", "L" or "AL"). Department,
    ''' configuration code, cycle and both dates are never read from the row, so they always go out
    ''' as empty strings or 1/1/2000.
    ''' </summary>
    Public Sub StampaTutteLeScheda(ByVal Tipo As String)
        Dim Righe As IList = Nothing

        If UC_ListWiewRighe.ListView1.SelectedItems.Count > 0 Then
            Righe = UC_ListWiewRighe.ListView1.SelectedItems
        Else
            Righe = UC_ListWiewRighe.ListView1.Items
        End If


        Dim Coll As New Collection
        ClearCollection(Coll)

        Dim Flag1 As Boolean = True
        Cursor = System.Windows.Input.Cursors.Wait
        Dim Cnt As String = ""
        Dim NumeroRichiesteStampe As Integer = 0

        For Each DR As System.Data.DataRowView In Righe
            ClsB_Base.Form.DoEvents()

            Dim CodArt As String = ""
            Dim DescArt As String = ""
            Dim Qta As Single = 0
            Dim wMA_RepartoLav1 As String = ""
            Dim wMA_DataConf As Date = #1/1/2000#
            Dim wMA_CodConf As String = ""
            Dim wMA_DataLav As Date = #1/1/2000#
            Dim wMA_DistintaBase As String = ""
            Dim wMA_Lotto As String = ""
            Dim wMA_CicloLav As String = ""

            Try
                CodArt = Conv(DR.Item("DB_ART"), VariantType.String)
                DescArt = Conv(DR.Item("DB_DESCRART"), VariantType.String)
                Qta = Conv(DR.Item("DB_QTA"), VariantType.Single)
                wMA_DistintaBase = Conv(DR.Item("DB_ARTICOLI_ACCESSORI"), VariantType.String)
                ' Line breaks and semicolons in the bill-of-materials text are replaced so they
                ' cannot split the record, since ";" is the field separator.
                wMA_DistintaBase = wMA_DistintaBase.Replace(vbCrLf, "<br>")
                wMA_DistintaBase = wMA_DistintaBase.Replace(";", "<tab>")
                wMA_Lotto = Conv(DR.Item("DB_LOTTO1"), VariantType.String)
            Catch ex As Exception
            End Try

            ' Rows without an article code add no record. For example, code "A1", quantity 2 and
            ' no lot start the record as "A1;2;;;;", followed by the two dates, the BOM text and
            ' an empty cycle, each ended by ";".
            If CodArt <> "" Then
                Cnt = ""
                Cnt &= Conv(CodArt, VariantType.String) & ";"
                Cnt &= Conv(Qta, VariantType.String) & ";"
                Cnt &= Conv(wMA_Lotto, VariantType.String) & ";"
                Cnt &= Conv(wMA_RepartoLav1, VariantType.String) & ";"
                Cnt &= Conv(wMA_CodConf, VariantType.String) & ";"
                Cnt &= Conv(wMA_DataConf, VariantType.String) & ";"
                Cnt &= Conv(wMA_DataLav, VariantType.String) & ";"
                Cnt &= Conv(wMA_DistintaBase, VariantType.String) & ";"
                Cnt &= Conv(wMA_CicloLav, VariantType.String) & ";"
                Coll.Add(Cnt)
            End If
        Next

        If Coll.Count > 0 Then
            ' Collection is 1-based, so Item(1) is the first record.
            Cnt = Coll.Item(1)

            ' The Maga used for printing every record is built from the value read back out of the
            ' first record only.
            Dim Cod As String = Conv(CampoMemoRigaColonna(Cnt, 1, 1), VariantType.String)
            Dim Maga1 As New Maga(Cod, True, True)

            Maga1.StampaSchedeLavorazione(Tipo, Coll)
        End If

        Cursor = Nothing

    End Sub
#End Region

#Region "EVENTI EVAS.IMBALLI"
    ''' <summary>
    ''' Needs three things before it starts: a GS1 prefix other than "0", a document already
    ''' printed, and no SSCC yet. It then saves, creates and saves an ImballoSSCC linked to this
    ''' document, and opens the transport form for the new code.
    ''' </summary>
    Private Sub GestImballi()
        If Gea.GetGBL_EAN_CIFRAESTENSIONE() = "0" Then
            'ERRORE
            Messaggio("Perfisso Azienda x Cod. GS1 SSCC non valorizzato")
            Exit Sub
        End If

        If ClsObj.DocumentoStampato = False Then
            'ERRORE
            Messaggio("Prima di procedere occorre stampare il documento")
            Exit Sub

        End If

        If Conv(ClsObj.CodSSCC, VariantType.String) <> "" Then
            'ERRORE
            Messaggio("Cod. GS1 SSCC già generato")
            Exit Sub

        End If

        Try
            ' Grid events are turned off for the whole sequence and turned back on both on the
            ' normal path and in the Catch.
            DataGridEvent_Enabled = False
            If FSave(False) Then
                Dim ClsObjGE As New ImballoSSCC()
                ClsObjGE.CaricaDatiDocumentoPadre("D", Conv(TxtCod.Text, VariantType.String))
                ' Only a return value of 0 is taken as success; any other result leaves the SSCC
                ' field empty.
                If ClsObjGE.Salva(True, Nothing, Nothing, "", True) = 0 Then
                    UC_Documenti_DatiSped1.TxtCodSSCC.Text = Conv(ClsObjGE.SSCC, VariantType.String)
                    ' Saves a second time so the SSCC just written into the field is stored with
                    ' the document.
                    FSave(False)

                    GarroNor.ALRINO.FormGestioneTrasportoVendita(ClsObjGE.SSCC)
                End If
            End If
            DataGridEvent_Enabled = True
        Catch ex As Exception
            DataGridEvent_Enabled = True
            Messaggio(ex.Message)
        End Try
    End Sub
#End Region

#Region "MAPPA"
    ''' <summary>
    ''' Builds the address text from both address lines and the town and opens the map with zero
    ''' coordinates. For example, "Via Roma 1", "" and "Milano" become "Via Roma 1 , Milano".
    ''' </summary>
    Public Sub MostraMappa(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Cnt As String = ""

        Cnt = Conv(UC_Documenti_CliFor1.UC_DatiAnag1.TxtIndi.Text, VariantType.String) & " " & Conv(UC_Documenti_CliFor1.UC_DatiAnag1.TxtIndi2.Text, VariantType.String)
        If Conv(Cnt, VariantType.String) <> "" Then Cnt &= ", "
        Cnt &= Conv(UC_Documenti_CliFor1.UC_DatiAnag1.TxtCom.Text, VariantType.String)

        ClsB_Base.Reflection.BingMaps_MostraMappa_Coordinate(Cnt, 0, 0)
    End Sub
#End Region

#Region "VE SEGUE LISTA E DETTAGLIO RIGA"
    Private Sub BtnGoMovMag_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnGoMovMag.Click
        GestioneMovMag(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Row 0 of the grid is set to 45 or 0 along with the panel's visibility, because Hidden alone
    ''' would still keep the panel's space in the layout.
    ''' </summary>
    Public Sub ListView_AllowInsRigheVeloci(Abilita As Boolean)
        If Abilita Then
            PanelInsRighe.Visibility = System.Windows.Visibility.Visible
            GridRighe.RowDefinitions(0).Height = New System.Windows.GridLength(45)
        Else
            PanelInsRighe.Visibility = System.Windows.Visibility.Hidden
            GridRighe.RowDefinitions(0).Height = New System.Windows.GridLength(0)
        End If
    End Sub
#End Region

#Region "INSERIMENTO RAPIDO NUOVA RIGA DOCUMENTO"
    ''' <summary>
    ''' Runs the same logic as the insert button, for callers outside the click event.
    ''' </summary>
    Public Sub InsRigaVeloce()
        BtnInsertRow_Click(Me, Nothing)
    End Sub
    ''' <summary>
    ''' With no article description it opens the normal new-row editor at the next position (3 rows
    ''' gives position 4). Otherwise it builds a row from the quick-entry controls, fills it from
    ''' the article master data, adds it, updates the price list if needed and clears the inputs.
    ''' </summary>
    Private Sub BtnInsertRow_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnInsertRow.Click
        If Conv(LinkTableCodArt.TxtDesc.Text, VariantType.String) = "" Then
            Dim PosRiga As Integer = Conv(UC_ListWiewRighe.ListView1.Items.Count + 1, VariantType.String)
            ListView_Row_KeyManagement(GlobalManagementFunction.Nuovo, PosRiga)

            Exit Sub
        End If

        ClsObj.LoadListView_RowManagement_Accesso_Avvenuto = True
        Dim ClsObjDDTRiga As New DDTCliente_Riga
        ClsObjDDTRiga.SetDefault()
        ClsObjDDTRiga.Prodotto.Art = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String)
        ClsObjDDTRiga.Prodotto.DescrArt = Conv(LinkTableCodArt.TxtDesc.Text, VariantType.String)

        ClsObjDDTRiga.Prodotto.Qta = UC_Qta.Quantita
        ClsObjDDTRiga.Prodotto.Pre = UC_Prezzo.Prezzo

        ClsObjDDTRiga.Prodotto.Pre.ProvvAg = Conv(TxtPercProvvAg.Text, VariantType.Single)
        ClsObjDDTRiga.Prodotto.Pre.ProvvSub = Conv(TxtPercProvvSub.Text, VariantType.Single)

        ClsObjDDTRiga.Prodotto.Lotto = Conv(TxtLottoInsRighe.Text, VariantType.String)


        Dim DtTmp As Date = Now.Date
        ' The expiry date is today plus GBL_MAXGG_DATASCAD days.
        ClsObjDDTRiga.DataScadenza = DtTmp.AddDays(Gea.GetGBL_MAXGG_DATASCAD())

        ' Article data (VAT, exemption, account, notes, stock-movement flag) is applied only when
        ' the code exists in the article master.
        Dim MA As MagaRead = Gea.GetMagaRead(ClsObjDDTRiga.Prodotto.Art)
        If MA.Exist Then
            ClsObjDDTRiga.Prodotto.Iva.PercIVA = MA.IVA
            ClsObjDDTRiga.Prodotto.Iva.Esenz = MA.Esenz
            ClsObjDDTRiga.Prodotto.Contropartita = MA.ContrVen
            ClsObjDDTRiga.Prodotto.Jolly = MA.Jolly

            If MA.DesAggInDoc = True Then
                ClsObjDDTRiga.Prodotto.Note = MA.DesAgg
            End If

            ' The radio-button index is read as a GlobalLanguage value, and descriptions are
            ' translated only when that value is not Italian.
            Dim Lingua As GlobalLanguage = Conv(UC_Documenti_DatiFatt1.SuperRadioButton_Lingua.SelectedIndex, VariantType.Integer)
            If Lingua <> GlobalLanguage.Italiano Then Gea.TraduzioneDescrizioneArticoli(Lingua, ClsObjDDTRiga.Prodotto.Art, ClsObjDDTRiga.Prodotto.DescrArt, ClsObjDDTRiga.Prodotto.Note)

            'VERIFICA SE NONATTIVO
            If MA.NonAttivo Then ClsObjDDTRiga.Prodotto.Note = Gea.CONST_NONATTIVO & " " & ClsObjDDTRiga.Prodotto.Note

            ClsObjDDTRiga.Prodotto.NoMovMag = MA.NoMovMag
        End If

        ' The document's default VAT applies only when the row has neither a rate nor an exemption
        ' code, e.g. a 0% article with no exemption.
        If ClsObjDDTRiga.Prodotto.Iva.PercIVA = 0 And ClsObjDDTRiga.Prodotto.Iva.Esenz = "" Then
            ClsObjDDTRiga.Prodotto.Iva.PercIVA = ClsObj.PercIvaDefault
        End If

        ' CONAI is worked out on the product before the row is added, so the added row already
        ' carries it.
        ClsObj.CalcolaConai(ClsObjDDTRiga.Prodotto)

        ClsObj.DDTCliente_Righe.Add(ClsObjDDTRiga)
        ClsObj.RefreshListView_Righe(True, True, False)

        ' The price list is written only for a positive price that differs from wPrezzoLetto.
        If Conv(UC_Prezzo.Prezzo.Prezzo, VariantType.Double) > 0 Then
            If Conv(UC_Prezzo.Prezzo.Prezzo, VariantType.Double) <> Conv(wPrezzoLetto, VariantType.Double) Then
                ScriviListino()
            End If
        End If

        LinkTableCodArt.TxtCod.Text = ""
        LinkTableCodArt.TxtDesc.Text = ""
        CodArtChanged(LinkTableCodArt.TxtCod.Text, Nothing)

        SettaControlQta("")
        ' Quantity goes back to GBL_DEFAULTQTA, ready for the next row.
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
#End Region

#Region "VE SEGUE LISTINO"
    ''' <summary>
    ''' Ignores codes shorter than GBL_MINCAR_MAGA when that setting is above zero (minimum 3 means
    ''' "AB" is ignored) and codes not found in the article master. Otherwise it sets up the
    ''' quantity control for the article and reloads the price list.
    ''' </summary>
    Public Sub CodArtChanged(Cod As String, DR As System.Data.DataRow)
        If Gea.GBL_MINCAR_MAGA > 0 And Cod.Length < Gea.GBL_MINCAR_MAGA Then Exit Sub

        Dim MA As MagaRead = Gea.GetMagaRead(Cod)
        If Not MA.Exist Then Exit Sub

        ' Raises the quantity to the minimum billable one when lower; minimum 5 turns an entered 2
        ' into 5, while 10 stays 10.
        If Conv(MA.QTAMIN_FATTURABILE, VariantType.Single) > Conv(UC_Qta.QuantityInput.Text, VariantType.Single) Then UC_Qta.QuantityInput.Text = CStr(MA.QTAMIN_FATTURABILE)

        SettaControlQta(Cod)
        UC_Qta.SetUnMis(MA.UnMis1)
        ' Lets pending UI updates run before LeggiListino.
        ClsB_Base.Form.DoEvents()
        LeggiListino()
    End Sub

    ''' <summary>
    ''' Configures the quantity control for an article code; BtnInsertRow_Click passes an empty code
    ''' to reset it after an insertion.
    ''' </summary>
    Public Sub SettaControlQta(CodiceArticolo As String)
        UC_Qta.SetControl("Quantità", True, CodiceArticolo, "", "")
    End Sub
#End Region
End Class
