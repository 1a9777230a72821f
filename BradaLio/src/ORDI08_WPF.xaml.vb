' Window that collects a customer order request, or an offer request once SetOfferta is called,
' and saves it as a LormeTo.WWW_ECommerce document. On load it sets up the menu bar, combos and
' grid, then either reopens the document numbered by Numero or starts an empty one. Rows live in
' cEleRighe and are shown in the grid by CaricaListBox after every change, while AssociaControlli
' moves one row between the input controls and its structure in either direction. Picking a
' customer refills the alternative addresses in ElencoIndAlt and ComboDest, and picking an
' article, variant or quantity fetches a list price through LeggiListino. Saving copies customer,
' destination and rows into ClsOrdi and calls its Salva.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports LormeTo
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor

Public Class OrderRequestWindow
    ''' <summary>
    ''' Number of an existing request to reopen; it must be set before the window loads. Zero means
    ''' a new, empty document is created in ClsOrdi.
    ''' </summary>
    Public Numero As Long = 0
    ''' <summary>
    ''' Starts True; while it stays True, the price lookup uses the sales list, the anagraphic
    ''' VALUTA currency and the sales-price visibility check.
    ''' </summary>
    Dim IsCliente As Boolean = True
    ''' <summary>
    ''' Chooses the window title on load and the document type written at save time.
    ''' </summary>
    Dim IsOfferta As Boolean = False


    ''' <summary>
    ''' Rows being edited, in grid order. VB Collections are 1-based, so grid row i is item i + 1.
    ''' </summary>
    Private cEleRighe As New Collection
    ''' <summary>
    ''' Alternative addresses of the selected customer, filled by ComboCli_SelectionChanged in the
    ''' same order as ComboDest after its leading blank item.
    ''' </summary>
    Private ElencoIndAlt As Collection
    Public ClsOrdi As LormeTo.WWW_ECommerce

    ''' <summary>
    ''' Must be called before the window loads for the title to change; the save reads the flag
    ''' again to pick the offer document type.
    ''' </summary>
    Public Sub SetOfferta()
        IsOfferta = True
    End Sub


    Private Sub ORDI08_WPF_Activated(sender As Object, e As EventArgs) Handles Me.Activated
    End Sub

    Private Sub ORDI08_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.[Loaded]
        '---------CREAZIONE GRAFICA----------------
        Dim Titolo As String = "Richiesta Ordine"
        If IsOfferta Then Titolo = "Richiesta Offerta"
        Call GlobalF35.SetWindow(Me, Titolo)
        txtHeader.Text = Titolo

        '-----------------------------------
        Call VerificaCodiceIdentificazione()
        '---------------------------------------------------------

        VENDOR_SITE_HELP_PAGETOVIEW = "ORDI18"
        '--------------------------------------
        '------------------------------------------
        Dim CanStamp As Boolean = False
        ' The third SetControl argument is True when this form name is not permitted or
        ' Gea.GBL_AGGIORNA_LISTINI is off.
        If Not Form.IsFormPermit(Me.Name) Or Not Gea.GBL_AGGIORNA_LISTINI Then CanStamp = True
        UC_MenuBarPopup.SetControl(True, False, CanStamp)
        ' The menu bar's save and exit events reuse the OK and Cancel handlers.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click



        Gea.SetComboBox_CliFor(ComboCli, "")
        Call Gea.SetComboBox_CliFor_ControllaDirittiStakeholder_AlriNoDeskTop(ComboCli)

        Call ALRINO.SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "Codice" + ConvSSFixedLength("", 40, False) + "Descrizione Articolo")
        LinkTableCodArt.TxtDesc.Background = Brushes.White
        LinkTableCodArt.TxtDesc.MaxLength = 50

        Call Gea.SetComboBox_Variante(ComboVariante)
        If Not Gea.GBL_VARIANTI Then PanelVariante.Visibility = Visibility.Hidden

        If IsCliente Then
            If Not Gea.VisualizzaPrezziVendita() Then UC_Prezzo.Visibility = Visibility.Hidden
        End If
        If APPLICATION_ISEXTERNALUSER_CUSTOMER_CODE <> "" Then UC_Prezzo.IsEnabled = False


        AddHandler LinkTableCodArt.CodChanged, AddressOf CodArtChanged
        AddHandler UC_Qta.QtaChanged, AddressOf QtaDocChanged


        Call SettaControlQta("")

        Dim ToolTip_Acquista As String = Traduci("Inserisci Articolo")
        BtnAcquista.ToolTip = ToolTip_Acquista

        Dim ToolTip_AcquistaTogli As String = Traduci("Elimina Articolo")
        BtnAcquistaTogli.ToolTip = ToolTip_AcquistaTogli

        Call SettaListView()

        AddHandler UC_ListWiew.Selection_Changed, AddressOf LV_Selection_Changed

        Call ClearCollection(cEleRighe)
        ' A non-zero Numero reloads the stored document and copies its rows into cEleRighe, so
        ' later edits work on that collection until save.
        If Numero <> 0 Then
            ClsOrdi = New LormeTo.WWW_ECommerce(Numero, True, Nothing, Nothing)

            '-----------------------  CLIFOR (ComboCli) -----------------------------
            Try
                ' Any failure here, including an unknown customer, is swallowed, so the window
                ' still opens with whatever was filled so far.
                Dim cAnagRead As LormeTo.AnagRead = Gea.GetAnagRead(ClsOrdi.CliForFat)
                ComboCli.Text = cAnagRead.DatiAnag.RagSoc
                If ComboCli.Text = "" Then
                    Messaggio(Traduci("Anagrafica non riconosciuta") + vbNewLine + "Si consiglia di uscire senza salvare")
                End If

                '----------------------- SEDE DESTINAZIONE (ComboDest) ---------------------
                Dim cAnagIndAlt As LormeTo.Anag_IndAlt

                cAnagIndAlt = Nothing
                Dim Index As Integer = 0
                ' Relies on ElencoIndAlt having been filled by ComboCli_SelectionChanged; if it is
                ' still Nothing the loop throws, the Try swallows it, and no destination gets
                ' selected.
                For Each cAnagIndAlt In ElencoIndAlt
                    ' Index is incremented before the comparison, so the first address maps to
                    ' combo item 1, skipping the blank item 0.
                    Index += 1
                    ' An empty shipping address never matches, so ComboDest keeps its default
                    ' selection.
                    If Conv(ClsOrdi.DatiAnagSped.Indi, VariantType.String, "") <> "" Then
                        If Conv(ClsOrdi.DatiAnagSped.Indi, VariantType.String, "") = Conv(cAnagIndAlt.DatiAnag.Indi, VariantType.String, "") Then
                            ComboDest.SelectedIndex = Index
                            Exit For
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try

            '---------------------------------------------
            Dim cEleRigaAppo As LormeTo.WWW_ECommerce_Riga
            For Each cEleRigaAppo In ClsOrdi.WWW_ECommerce_Righe
                Call cEleRighe.Add(cEleRigaAppo)
            Next
        Else
            ClsOrdi = New LormeTo.WWW_ECommerce(0, False, Nothing, Nothing)
        End If


        Call CaricaListBox()


        '-----------------------------------------
        LinkTableCodArt.Focus()
    End Sub

    '-------------------------------------------------------------------------
    Sub SettaListView()
        UC_ListWiew.SetControl(Nothing, False, False, "", "", Nothing, 24)
        UC_ListWiew.AddColumn("COD", 85, "Codice", GetType(String), True, "", Nothing, Nothing, "", True)
        Dim LarghezzaDesc As Integer = 220
        ' With variants on, the description column is narrowed to leave room for the 30-wide VAR
        ' column.
        If Gea.GBL_VARIANTI Then LarghezzaDesc = 170
        UC_ListWiew.AddColumn("DESC", LarghezzaDesc, "Descrizione", GetType(String), True, "", Nothing, Nothing, "", True)
        ' The VAR column exists only when Gea.GBL_VARIANTI is set; CaricaListBox checks the same
        ' flag before writing it, otherwise the row would reference a missing column.
        If Gea.GBL_VARIANTI Then UC_ListWiew.AddColumn("VAR", 30, "Variante", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew.AddColumn("QTA", 60, "Qta", GetType(Single), True, "", Nothing, Nothing, "{0:n2}", True)

        Dim LarghezzaPrezzo As Integer = 80
        Dim LarghezzaSconto As Integer = 50
        ' When sales prices are hidden, price, discount and amount columns are kept at width 0
        ' instead of being left out, so CaricaListBox can still write every column.
        If Not Gea.VisualizzaPrezziVendita() Then
            LarghezzaPrezzo = 0
            LarghezzaSconto = 0
        End If
        UC_ListWiew.AddColumn("PREZZO", LarghezzaPrezzo, "Prezzo", GetType(Double), True, "", Nothing, Nothing, "{0:n2}", True)
        UC_ListWiew.AddColumn("SC1", LarghezzaSconto, "Sc.1", GetType(Single), True, "", Nothing, Nothing, "{0:n2}", True)
        UC_ListWiew.AddColumn("SC2", LarghezzaSconto, "Sc.2", GetType(Single), True, "", Nothing, Nothing, "{0:n2}", True)
        UC_ListWiew.AddColumn("SC3", LarghezzaSconto, "Sc.3", GetType(Single), True, "", Nothing, Nothing, "{0:n2}", True)
        UC_ListWiew.AddColumn("IMPORTO", LarghezzaPrezzo, "Importo", GetType(Double), True, "", Nothing, Nothing, "{0:n2}", True)

    End Sub


    Private Sub btnCancel_Click()
        ' Answering No sets StopClose so the menu bar keeps the window open; Yes returns without
        ' setting it and lets the close proceed.
        If GlobalF35.Wpf_MessageBox("Si vuole uscire senza salvare ?", "", Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2) = Forms.DialogResult.No Then
            UC_MenuBarPopup.StopClose = True
            Exit Sub
        End If

    End Sub

    Private Sub btnOk_Click()

        '----------------------- MESSAGGIO CONFERMA -------------------------

        Dim Msg As String = ""
        Msg += Traduci("Si vuole salvare la registrazione ?")
        ' No leaves the window open with nothing written to ClsOrdi.
        If GlobalF35.Wpf_MessageBox(Msg, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2) = Forms.DialogResult.No Then
            Exit Sub
        End If


        Call Wait(0.1)



        '---------------------------------------------------------

        Dim Cod As String = ""
        Dim Euro As String = Gea.GBL_EURO

        Try
            ' With no customer selected, SelectedItem is Nothing and the access throws, which
            ' lands in the same "not recognised" message.
            Cod = Conv(ComboCli.SelectedItem.Value, VariantType.String, "")
            Dim Anag As LormeTo.Anag
            Anag = Gea.GetAnag(Cod)
            If Not Anag.Exist Then
                Messaggio("Anagrafica non riconosciuta")
                Exit Sub
            End If
        Catch ex As Exception
            Messaggio("Anagrafica non riconosciuta")
            Exit Sub
        End Try
        ClsOrdi.TipoDocumento = Gea.GetGBL_TIPOORDINE_ORDINE()
        ' The order type is set first and replaced by the client-quote type only for offers.
        If IsOfferta Then
            ClsOrdi.TipoDocumento = Gea.GetGBL_TIPOORDINE_PREVENTIVOCLIENTI()
        End If
        ClsOrdi.CliForFat = Cod

        ClsOrdi.CliForDest = Cod
        '-----------------------------
        ClsOrdi.CambioCliForFat(Cod)
        ' The alternative address below is assigned after these change calls, so it is the last
        ' value written to DatiAnagSped.
        ClsOrdi.CambioCliForDest(Cod)

        '-------------------- Indirizzo Alternativo ---------------------
        Dim Index As Integer
        Index = ComboDest.SelectedIndex

        Dim cAnagIndAlt As LormeTo.Anag_IndAlt
        cAnagIndAlt = Nothing
        Try
            ' Index 0 is the blank entry, meaning no alternative address. Example: ComboDest holds
            ' "", A, B; choosing B gives 2 and ElencoIndAlt(2) is B.
            If Index > 0 Then
                cAnagIndAlt = ElencoIndAlt(Index)
                ClsOrdi.DatiAnagSped = cAnagIndAlt.DatiAnag
            End If
        Catch ex As Exception
        End Try


        '---------------------------      Righe  -------------------------------
        ClsOrdi.WWW_ECommerce_Righe.Clear()
        Dim cEleRigaAppo As LormeTo.WWW_ECommerce_Riga
        For Each cEleRigaAppo In cEleRighe
            ClsOrdi.WWW_ECommerce_Righe.Add(cEleRigaAppo)
        Next


        '---------------------------------------------------------
        If ClsOrdi.Salva(True, SaveDetails:=True) <> 0 Then
            Messaggio("Errore durante la fase di salvataggio. Verificare l'integrità delle tabelle.")
            Exit Sub
        End If

        Messaggio("La richiesta è stata inoltrata")
        ' Setting DialogResult closes a window that was opened with ShowDialog and reports success
        ' to the caller.
        DialogResult = True

    End Sub

    '------------------------------------------------------------------------------
    Private Sub BtnSelez_Click(sender As Object, e As RoutedEventArgs) Handles BtnAcquista.Click
        ' A blank or unreadable quantity converts to 0 and blocks the insert.
        Dim Qta As Double = Conv(UC_Qta.QuantityInput.Text, VariantType.Double, "")
        If Qta = 0 Then
            Messaggio("Inserire la quantità")
            Exit Sub
        End If

        Dim ele As LormeTo.WWW_ECommerce_Riga = Nothing
        ' SetDefault is called on a variable initialised to Nothing; this works only if
        ' WWW_ECommerce_Riga is a value type, since an instance call on a null reference would
        ' throw outside any Try.
        Call ele.SetDefault()

        '-------------------- Associa Controlli --------------------------
        Call AssociaControlli(GlobalIOMode.WriteStructure, ele)

        '-------------------------------------------
        Try
            cEleRighe.Add(ele)
            ' After adding, the row is reset and read back into the controls, blanking the inputs
            ' for the next article.
            ele.SetDefault()
            Call AssociaControlli(GlobalIOMode.ReadStructure, ele)
        Catch ex As Exception
        End Try

        Call CaricaListBox()
    End Sub

    ''' <summary>
    ''' Direction decides the flow: WriteStructure copies controls into Riga (hence ByRef),
    ''' ReadStructure copies Riga into the controls. The numbers are the lengths passed for text
    ''' fields.
    ''' </summary>
    Sub AssociaControlli(ByVal Direction As GlobalIOMode, ByRef Riga As LormeTo.WWW_ECommerce_Riga)
        Call BindControl(Direction, Riga.Prodotto.Art, LinkTableCodArt.TxtCod, 18)
        Call BindControl(Direction, Riga.Prodotto.DescrArt, LinkTableCodArt.TxtDesc, 50)
        Call BindControl(Direction, Riga.Prodotto.Var, ComboVariante, 4)
        Call BindControl(Direction, Riga.Prodotto.Qta, UC_Qta.Quantita, 0, "UC")
        Call BindControl(Direction, Riga.Prodotto.Pre, UC_Prezzo.Prezzo, 0, "UC")
        Call BindControl(Direction, Riga.Prodotto.Note, TxtNote)
    End Sub

    Private Sub BtnDel_Click(sender As Object, e As RoutedEventArgs) Handles BtnAcquistaTogli.Click
        Dim Index As Integer

        Try
            Try
                Index = UC_ListWiew.ListView1.SelectedIndex
                ' Converts the 0-based grid index to the 1-based Collection. With no selection
                ' SelectedIndex is -1, Remove(0) throws, and the inner Catch shows the selection
                ' message.
                cEleRighe.Remove(Index + 1)
                Call CaricaListBox()


            Catch ex As Exception
                Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
                Exit Sub
            End Try
        Catch ex As Exception
        End Try
    End Sub

    Public Sub CaricaListBox()
        ' Rebuilds the grid from scratch on each call, so it always mirrors cEleRighe in the same
        ' order.
        UC_ListWiew.table.Rows.Clear()

        For Each cRig As LormeTo.WWW_ECommerce_Riga In cEleRighe
            Dim RowNew As DataRow = UC_ListWiew.table.NewRow
            RowNew("COD") = Conv(cRig.Prodotto.Art, VariantType.String, "")
            RowNew("DESC") = Conv(cRig.Prodotto.DescrArt, VariantType.String, "")
            ' VAR is written only when the column was created in SettaListView.
            If Gea.GBL_VARIANTI Then RowNew("VAR") = Conv(cRig.Prodotto.Var, VariantType.String, "")
            RowNew("PREZZO") = Arrotonda(Conv(cRig.Prodotto.Pre.Prezzo, VariantType.Double, ""))
            RowNew("QTA") = Arrotonda(Conv(cRig.Prodotto.Qta.Qta, VariantType.Single, ""))
            RowNew("SC1") = Arrotonda(Conv(cRig.Prodotto.Pre.Sc1, VariantType.Single, ""))
            RowNew("SC2") = Arrotonda(Conv(cRig.Prodotto.Pre.Sc2, VariantType.Single, ""))
            RowNew("SC3") = Arrotonda(Conv(cRig.Prodotto.Pre.Sc3, VariantType.Single, ""))

            RowNew("IMPORTO") = Arrotonda(Conv(cRig.Prodotto.Pre.Importo, VariantType.Double, ""))

            UC_ListWiew.table.Rows.Add(RowNew)
        Next
    End Sub

    Public Sub LV_Selection_Changed(ByVal DRV As DataRowView)
        Try
            Dim Index As Integer = UC_ListWiew.ListView1.SelectedIndex
            Dim cEle As LormeTo.WWW_ECommerce_Riga
            ' Same +1 shift as in BtnDel_Click; a -1 index after the grid is cleared makes this
            ' throw, and the error is ignored.
            cEle = cEleRighe(Index + 1)
            Call AssociaControlli(GlobalIOMode.ReadStructure, cEle)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ComboCli_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboCli.SelectionChanged
        Dim Cod As String = ""

        Try
            Cod = Conv(ComboCli.SelectedItem.Value, VariantType.String, "")

            Dim SearchAllInCollect As Boolean = True
            ' The panel stays hidden unless at least one alternative address is read.
            PanelDest.Visibility = Visibility.Hidden
            ComboDest.Items.Clear()
            ' The leading blank item keeps ComboDest indices one ahead of the 0-based position,
            ' matching ElencoIndAlt's 1-based keys.
            ComboDest.Items.Add("")

            ElencoIndAlt = New Collection
            Call ElencoIndAlt.Clear()
            Dim Read As New DBReader
            Call Read.Open("", Nothing, "SELECT * FROM AN_INDALT WHERE AN_COD = " & CSQL(Cod))

            Do While Read.Read()
                Dim Ele As New LormeTo.Anag_IndAlt
                Ele.CodSedeOp = Conv(Read.FieldValue("AN_CODSEDEOP"), VariantType.String, "")
                Ele.DatiAnag.RagSoc = Conv(Read.FieldValue("AN_RAGSOC"), VariantType.String, "")
                Ele.DatiAnag.RagSoc2 = Conv(Read.FieldValue("AN_RAGSOC2"), VariantType.String, "")
                Ele.DatiAnag.Indi = Conv(Read.FieldValue("AN_INDI"), VariantType.String, "")
                Ele.DatiAnag.Indi2 = Conv(Read.FieldValue("AN_INDI2"), VariantType.String, "")
                Ele.DatiAnag.CAP = Conv(Read.FieldValue("AN_CAP"), VariantType.String, "")
                Ele.DatiAnag.Zip = Conv(Read.FieldValue("AN_ZIP"), VariantType.String, "")
                ' When the ZIP field is empty it is derived from CAP through ConvNSConZero with
                ' length 5.
                If Conv(Ele.DatiAnag.Zip, VariantType.String, "") = "" Then Ele.DatiAnag.Zip = ConvNSConZero(Ele.DatiAnag.CAP, 5)
                Ele.DatiAnag.Com = Conv(Read.FieldValue("AN_COM"), VariantType.String, "")
                Ele.DatiAnag.Prov = Conv(Read.FieldValue("AN_PROV"), VariantType.String, "")
                Ele.DatiAnag.Naz = Conv(Read.FieldValue("AN_NAZ"), VariantType.String, "")
                Call ElencoIndAlt.Add(Ele)
                Call ComboDest.Items.Add(Ele.DatiAnag.RagSoc + " " + Ele.DatiAnag.Indi + " " + Ele.DatiAnag.Com + " (" + Ele.DatiAnag.Prov + ")")
                PanelDest.Visibility = Visibility.Visible
            Loop
            Call Read.Close()
            Read = Nothing

        Catch ex As Exception
        End Try


    End Sub


    '-------------------------------------------------------------------------
    Public Sub CodArtChanged(ByVal Cod As String, ByVal DR As DataRow)
        ' Codes shorter than the configured minimum are ignored when that minimum is above zero.
        ' Example: minimum 3 and code "AB" exits here; a minimum of 0 lets any code through.
        If Gea.GBL_MINCAR_MAGA > 0 And Cod.Length < Gea.GBL_MINCAR_MAGA Then Exit Sub
        Dim MagaRead As LormeTo.MagaRead = Gea.GetMagaRead(Cod)
        ' Unknown articles leave quantity, unit and price untouched.
        If Not MagaRead.Exist Then Exit Sub
        Call SettaControlQta(Cod)
        UC_Qta.SetUnMis(MagaRead.UnMis1)
        Call LeggiListino()
        '----------------------------------------

    End Sub

    Private Sub ComboVariante_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboVariante.SelectionChanged
        Call LeggiListino()
    End Sub

    '----------------------------------------------------------------------
    Public Sub SettaControlQta(ByVal CodiceArticolo As String)
        UC_Qta.SetControl("Quantità", True, CodiceArticolo)
    End Sub
    Public Sub QtaDocChanged(ByVal V As Double, ByVal V_TC As String)
        ' The price lookup takes the quantity as input, so it is repeated on quantity changes only
        ' when Gea.GetGBL_LISTINI_SCAGLIONI() is true.
        If Gea.GetGBL_LISTINI_SCAGLIONI() Then Call LeggiListino()
    End Sub
    '---------------------------------------------------------------------------------------------------
    Private Function Listino_GetListPK(ByVal CodCliFor As String, ByVal CodValuta As String) As LormeTo.Listino_Chiave
        ' Builds the price-list key from the current article and variant controls; on any error
        ' the result is Nothing.
        Try
            Dim Chiave As New LormeTo.Listino_Chiave
            If IsCliente Then
                Chiave.Tipo = LormeTo.GEA_TipoListino.Vendite
            Else
                Chiave.Tipo = LormeTo.GEA_TipoListino.Acquisti
            End If
            Chiave.CliFor = Conv(CodCliFor, VariantType.String, "")
            Chiave.Valuta = Conv(CodValuta, VariantType.String, "")
            Chiave.CodArt = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, "")
            Chiave.Var = Form.GetComboBox_Value(ComboVariante)
            Listino_GetListPK = Chiave
        Catch ex As Exception
            Listino_GetListPK = Nothing
        End Try
    End Function

    '-------------------------------------------------------------------------
    Public Sub LeggiListino()
        Dim Cod As String = ""
        ' The currency starts as Gea.GBL_EURO and is replaced by the customer's currency once the
        ' anagraphic is found.
        Dim Valuta As String = Gea.GBL_EURO
        Try
            Cod = Conv(ComboCli.SelectedItem.Value, VariantType.String, "")
            Dim cAnag As LormeTo.Anag = Gea.GetAnag(Cod)

            If cAnag.Exist Then
                If IsCliente Then
                    Valuta = cAnag.VALUTA
                Else
                    Valuta = cAnag.VALUTA_F
                End If
            Else
                ' Without a valid customer no price can be read, so the article code is cleared to
                ' make the user pick the customer first.
                Messaggio("Inserire prima il cliente")
                LinkTableCodArt.TxtCod.Text = ""
                Exit Sub

            End If
        Catch ex As Exception
            Messaggio("Inserire il cliente")
            LinkTableCodArt.TxtCod.Text = ""
            Exit Sub
        End Try

        ' A throwaway OrdineClienti is used only to call LeggiListinoCompleto with this customer
        ' and currency; it is never saved.
        Dim Ordi As New LormeTo.OrdineClienti(0, False, Nothing, Nothing)

        Ordi.CliForFat = Conv(Cod, VariantType.String, "")


        Ordi.Valuta = Conv(Valuta, VariantType.String, "")
        Dim cPrezzo As LormeTo.GEA_Prezzi = Ordi.LeggiListinoCompleto(Conv(LinkTableCodArt.TxtCod.Text, VariantType.String, ""), _
                                                                  Form.GetComboBox_Value(ComboVariante), Conv(UC_Qta.QuantityInput.Text, VariantType.Single, ""))

        ' A zero price result leaves UC_Prezzo unchanged, so a price already present is kept when
        ' no list price is found.
        If cPrezzo.Prezzo <> 0 Then
            Call BindControl(GlobalIOMode.ReadStructure, cPrezzo, UC_Prezzo.Prezzo, 0, "UC")
        End If

    End Sub


End Class
