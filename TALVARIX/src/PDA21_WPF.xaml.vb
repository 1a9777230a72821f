' Drives a window that creates a customer delivery note (DDT) and prints it. Picking a customer
' loads its alternative addresses and fills a header summary. Adding rows first saves a draft
' document, opens the quick row-insertion form and reloads the document to show its rows in the
' grid. The menu's Go action asks for confirmation, saves and prints with the chosen print module,
' then resets the form. Exiting without printing deletes any draft that is still held.
Imports ClsB_Base.Global
Imports ClsB_BaseUC.GEAControlsWPF
Imports ClsB_BaseUC.GlobalWPF
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Border
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC
Imports ClsB_Base



Public Class DdtWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Document being built: Nothing until a customer is chosen or rows are added, reloaded by
    ''' number after row insertion, and set back to Nothing after a successful print so that FExit
    ''' does not delete it.
    ''' </summary>
    Dim ClsObj As LormeTo.DDTClienti = Nothing

    Private ClsAnag As LormeTo.Anag
    ''' <summary>
    ''' One-based collection of alternative addresses; item N matches ComboDest index N, because
    ''' index 0 of the combo is a blank entry.
    ''' </summary>
    Private ElencoIndAlt As Collection
    Private IndAlt As ClsB_Base.Global.Global_DatiAnag

    Private Sub PDA21_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Genera DDT", True, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        VENDOR_SITE_HELP_PAGETOVIEW = "PDA21"

        ' Runs these CRM import routines only when the first 15 characters of the company name, in
        ' upper case, match a fixed value.
        If UCase(Mid(GetCOMPANY_NAME(), 1, 15)) = "JALMEVO MIDANOR" Then
            POPOLA_CRM_COMMERCIALE.POPOLA_CRM_STATMENSILE_GetStats("C:\_DA FARE\GNReg", 2025)
            POPOLA_CRM_COMMERCIALE.ELEEMAIL_SpostaInCodaProviderConBlocco("C:\_DA FARE\_SORTING.TXT")
            POPOLA_CRM_COMMERCIALE.POPOLA_CRM_COMMERCIALE_GetFromGN5_TXT("C:\_DA FARE\__GN5_VerifyAnag.OUT")
            POPOLA_CRM_COMMERCIALE.POPOLA_CRM_COMMERCIALE_GetFromCsv_UserSixNet("C:\_DA FARE\__GN_AccessRegistry.OUT")
            POPOLA_CRM_COMMERCIALE.POPOLA_CRM_COMMERCIALE_GetFromGN5_TXT("C:\_DA FARE\__GN5_Start.OUT")
        End If


        '-- Prepara Barra menu
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "Crea/Stampa Documento")

        'Set Event Handler for Menu Bar
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FExit, AddressOf FExit

        'Set Event HandLer For List View
        AddHandler UC_ListWiew_Articoli.Selection_Click_NRiga, AddressOf LVRic_Selection_Click_NRiga
        AddHandler UC_ListWiew_Articoli.Row_KeyManagement, AddressOf LVRic_Row_KeyManagement


        ' Every change of the customer code goes through CodCliChanged, which reloads addresses
        ' and rebuilds the header summary.
        AddHandler LinkTableCliFor.CodChanged, AddressOf CodCliChanged
        ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Cliente", "", False, True, True)


        ' The destination combo stays hidden until a customer with alternative addresses is
        ' loaded.
        ComboDest.Visibility = Visibility.Hidden
        ComboDest.Items.Clear()

        GEA.SetComboBox_CausaleMagaz(ComboCausale)
        ' Selects the default sales causal; if this changes the selection,
        ' ComboCausale_SelectionChanged fills the print-module combo.
        Form.SetComboBox_Value(ComboCausale, GetGBL_CAUSALI_VENDITA())
        LabelInfo.Text = ""

        Call CreaBarraMenu()
        Call CreaGridArticoli()
    End Sub


    Sub CodCliChanged()


        'Prendi Indirizzi alternativi
        Dim PK As String = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
        ' Loads the customer record for the typed code; IndAlts and DatiAnag from this object feed
        ' both the combo and CopiaDatiTestata.
        ClsAnag = New Anag(PK, True, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        ElencoIndAlt = ClsAnag.IndAlts

        ComboDest.Visibility = Visibility.Hidden
        ComboDest.Items.Clear()
        If ClsAnag.Exist Then

            'Carica Combo con l'anagrafica
            ComboDest.Items.Add("")
            For R = 1 To ElencoIndAlt.Count
                IndAlt = ElencoIndAlt(R).DatiAnag
                ComboDest.Items.Add(IndAlt.RagSoc & " " & IndAlt.Indi & " " & IndAlt.Com & " (" & IndAlt.Prov & ")")
                ' Visibility is set inside the loop, so the combo stays hidden when the customer
                ' has no alternative addresses.
                ComboDest.Visibility = Visibility.Visible
            Next
        End If

        'Copia Dati su Form
        CopiaDatiTestata()


    End Sub

    Sub CopiaDatiTestata()
        Dim S As String
        Dim Riga As Integer

        Try
            ' Creates an empty document (number 0) when none is held yet; later calls reuse the
            ' same object.
            If ClsObj Is Nothing Then
                ClsObj = New LormeTo.DDTClienti(0, False, Nothing, Nothing, Nothing, Nothing)
            End If

            'Copia Dati su Form
            ClsObj.Num_Es.Data = Now.Date
            ClsObj.Num_Es.Serie = ""
            ClsObj.Num_Es.Numero = 0
            ClsObj.Num_Es.Ext = ""


            'Cliente
            ClsObj.CliForDest = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
            'Causale
            ClsObj.Causale = Form.GetComboBox_Value(ComboCausale, True)
            ' Applies the customer as the invoicing party; the bank, payment and currency shown
            ' below are read back from the document after this call.
            ClsObj.CambioCliForFat(Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, ""), False)

            'Destinazione Merce Indirizzo Alternativo
            Riga = ComboDest.SelectedIndex
            ' SelectedIndex -1 (no choice) or 0 (blank) uses the main address; for example, index
            ' 2 takes ElencoIndAlt(2), the second alternative address.
            If Riga <= 0 Then
                ' If no customer has been loaded, ClsAnag is Nothing and this raises; the Catch
                ' below leaves LabelInfo as it was.
                ClsObj.DatiAnagSped = Me.ClsAnag.DatiAnag
            Else
                ClsObj.DatiAnagSped = ElencoIndAlt(Riga).DatiAnag
            End If

            ClsObj.Mezzo = ClsAnag.MEZZO
            ClsObj.Vettore = ClsAnag.Vettore
            ClsObj.Porto = ClsAnag.PORTO
            ClsObj.Resa = ClsAnag.RESA

            S = ""
            ' Builds the read-only summary: name, address, postcode/town/province/country, then
            ' shipping terms, bank, and payment with currency, one group per line.
            S = S + Conv(ClsObj.DatiAnagSped.RagSoc, VariantType.String, "") _
                  + Conv(ClsObj.DatiAnagSped.RagSoc2, VariantType.String, "") + vbCrLf
            S = S + Conv(ClsObj.DatiAnagSped.Indi, VariantType.String, "") _
                  + Conv(ClsObj.DatiAnagSped.Indi2, VariantType.String, "") + vbCrLf
            S = S + Conv(ClsObj.DatiAnagSped.CAP, VariantType.String, "") + " " _
                  + Conv(ClsObj.DatiAnagSped.Com, VariantType.String, "") + " " _
                  + Conv(ClsObj.DatiAnagSped.Prov, VariantType.String, "") + " " _
                  + Conv(ClsObj.DatiAnagSped.Naz, VariantType.String, "") + vbCrLf
            S = S + "Porto:" + Conv(ClsObj.Porto, VariantType.String, "") + _
                      ", Resa:" + Conv(ClsObj.Resa, VariantType.String, "") + _
                      ", Vettore:" + Conv(ClsObj.Vettore, VariantType.String, "") + vbCrLf

            S = S + "Banca:" + Conv(ClsObj.BancaAppoggio.Banca, VariantType.String, "") + vbCrLf
            S = S + "Pagamento:" + Conv(ClsObj.Pagam, VariantType.String, "") + _
                      ", Divisa:" + Conv(ClsObj.Valuta, VariantType.String, "") + vbCrLf
            S = S + vbCrLf

            'Visualizza Info
            LabelInfo.Text = S
        Catch ex As Exception
            Dim AS1 As String = ""
        End Try


    End Sub

    Sub InserRighe(ByVal sender As Object, ByVal e As EventArgs)

        'Cliente
        Dim Cod As String = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
        ' Rows cannot be added until a customer code is present.
        If Conv(Cod, VariantType.String, "") = "" Then
            Messaggio("Inserire il cliente", "", True, False, False)
            Exit Sub
        End If


        If ClsObj Is Nothing Then
            'Creazione Documento
            ClsObj = New LormeTo.DDTClienti(0, False, Nothing, Nothing, Nothing, Nothing)
        End If

        'Salva i dati per sessione di Modifica 
        Call CopiaDatiTestata()


        ' A return of 0 from Salva counts as success; the draft gets a number that the
        ' quick-insert form needs.
        If ClsObj.Salva(True, Nothing, Nothing, 0, True, True) = 0 Then
            ' The number is kept because the quick-insert form writes the rows under this document
            ' number.
            Dim NumSave As Long = ClsObj.Numero
            ClsObj.CliForFat = Cod
            ClsObj.Valuta = ClsAnag.VALUTA

            'Inserimento Rapido Righe per Documento
            Me.Opacity = 0.5
            ALRINO.FormGestioneDDTCliente_InsRigheVeloce(GEA_TipoDocumento.DDTClienti, ClsObj.Numero, ClsObj.CliForFat, ClsObj.Valuta)
            Me.Opacity = 1

            ' Reloads the saved document by number so that the rows written by the quick-insert
            ' form are in DDTCliente_Righe.
            ClsObj = New LormeTo.DDTClienti(NumSave, True, Nothing, Nothing, Nothing, Nothing)

            'Popola Griglia
            MostraRighe()

        End If
    End Sub

    Sub MostraRighe()
        Dim Riga As LormeTo.DDTCliente_Riga

        ' Rebuilds the grid from scratch from the document's rows; the column keys must match
        ' those created in CreaGridArticoli.
        UC_ListWiew_Articoli.table.Rows.Clear()
        For Each Riga In ClsObj.DDTCliente_Righe
            Dim R As DataRow = UC_ListWiew_Articoli.table.NewRow
            R.Item("CODART") = Conv(Riga.Prodotto.Art, VariantType.String, "")
            R.Item("DESCRART") = Conv(Riga.Prodotto.DescrArt, VariantType.String, "")
            ' The variant is filled only when variants are enabled, matching the zero-width VAR
            ' column used otherwise.
            If GBL_VARIANTI Then R.Item("VAR") = Conv(Riga.Prodotto.Var, VariantType.String, "")
            ' Converted to Single to match the QTA column type declared in CreaGridArticoli.
            R.Item("QTA") = Conv(Riga.Prodotto.Qta.Qta, VariantType.Single, "")
            R.Item("QTA_TC") = Conv(Riga.Prodotto.Qta.Qta_TC, VariantType.String, "")
            R.Item("UNMIS") = Conv(Riga.Prodotto.Qta.UnMis, VariantType.String, "")
            UC_ListWiew_Articoli.table.Rows.Add(R)
        Next
    End Sub

    Sub LVRic_Selection_Click_NRiga(ByVal NRiga As Integer)
        ' A click is routed as FVedi, and that case has no action in LVRic_Row_KeyManagement.
        LVRic_Row_KeyManagement(GlobalManagementFunction.FVedi, NRiga)
    End Sub

    Sub LVRic_Row_KeyManagement(ByVal Funct As GlobalManagementFunction, ByVal Riga As String)
        Try
            Select Case Funct
                Case GlobalManagementFunction.FAdd
                    ' Adding from the list goes through the same save-then-insert path as the
                    ' Righe menu item.
                    InserRighe(Me, Nothing)

                Case GlobalManagementFunction.FVedi

                Case GlobalManagementFunction.FDel
                    ' The row-management call returns the updated row collection, which replaces
                    ' the document's rows.
                    ClsObj.DDTCliente_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.FDel, Riga, ClsObj.DDTCliente_Righe, ClsObj.DDTCliente_Riga_Current)

            End Select
        Catch ex As Exception
            ' Any exception from the row actions is swallowed and no message is shown.
            Dim AS1 As String = ""
        End Try
    End Sub

    Sub CreaGridArticoli()
        '---------------
        'Create Columns
        UC_ListWiew_Articoli.SetControl(Nothing, False, False, "AllowInsDel", "", Nothing, 24)

        UC_ListWiew_Articoli.AllowSort = False

        ' Column keys here are the ones MostraRighe fills; a width of 0 keeps a column present but
        ' not visible.
        UC_ListWiew_Articoli.AddColumn("CODART", 100, "Cod.", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew_Articoli.AddColumn("DESCRART", 170, "Articolo", GetType(String), True, "", Nothing, Nothing, "", True)
        Dim Appo As Integer = 0
        ' VAR gets a width of 40 only when variants are enabled; otherwise it stays at 0.
        If GBL_VARIANTI = True Then Appo = 40
        UC_ListWiew_Articoli.AddColumn("VAR", Appo, "Variante", GetType(String), True, "", Nothing, Nothing, "", True)

        UC_ListWiew_Articoli.AddColumn("QTA", 60, "Qta", GetType(Single), True, "", Nothing, Nothing, "", True)
        ' QTA_TC is always created with width 0, so its value is in the table but not shown.
        UC_ListWiew_Articoli.AddColumn("QTA_TC", 0, "Qta TC", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew_Articoli.AddColumn("UNMIS", 30, "U.M.", GetType(String), True, "", Nothing, Nothing, "", True)

        UC_ListWiew_Articoli.table.Rows.Clear()
    End Sub
    Sub CreaBarraMenu()
        '---------------------
        'Crea Gruppo Principale
        Dim GroupExist As Boolean = True

        'Creare voci principali
        Dim item1 As MenuItem = GlobalF35.Wpf_SetMenuItem("Righe", New RoutedEventHandler(AddressOf InserRighe), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        'Set MenuBar
        UC_MenuBar.AddMenu(item1)
    End Sub

    Sub FExit()
        ' Asks for confirmation only when the grid has rows; a No answer sets AbortExit so the
        ' window stays open.
        If UC_ListWiew_Articoli.table.Rows.Count <> 0 Then
            If GlobalF35.Wpf_MessageBox("Si vuole uscire senza salvare ?", Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) <> System.Windows.Forms.DialogResult.Yes Then
                UC_MenuBar.AbortExit = True
                Exit Sub
            End If
        End If

        ' Deletes the document still held, including a draft saved by InserRighe; after a
        ' successful print ClsObj is Nothing, so nothing is deleted.
        If ClsObj IsNot Nothing Then
            ClsObj.Elimina(ClsObj.Numero, Nothing, True, Nothing)
        End If
    End Sub

    Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Me.Cursor = Cursors.Wait
        LabelEstr_SetText(UC_MenuBar.LabelEstr, "Stampa in corso", True)


        ' Wait cursor and status text are set before the call and restored after it, including
        ' when validation exits early.
        Call ScriviNuovoDocumento()


        LabelEstr_SetText(UC_MenuBar.LabelEstr, "", True)
        Me.Cursor = Nothing
    End Sub

    Sub ScriviNuovoDocumento()
        'Verifico campi input
        Dim Cod As String = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String, "")
        If Conv(Cod, VariantType.String, "") = "" Then
            Messaggio("Inserire il cliente", "", True, False, False)
            Exit Sub
        End If

        ' The check uses the grid's row count, so rows must have been shown through MostraRighe.
        If UC_ListWiew_Articoli.table.Rows.Count = 0 Then
            Messaggio("Nessun prodotto inserito", "", True, False, False)
            Exit Sub
        End If

        'Conferma
        Dim MSG As String
        ' Nested Traduci calls translate the second sentence separately before the full message is
        ' translated.
        MSG = Traduci("Sarà salvato e stampato il documento" & vbCrLf & Traduci("Si vuole procedere ?", GlobalLanguage.Italian, True, True, False) _
                      , GlobalLanguage.Italian, True, True, False)
        If GlobalF35.Wpf_MessageBox(MSG, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = System.Windows.Forms.DialogResult.Yes Then

            'Copia tutto 
            CopiaDatiTestata()

            'Salva Documento
            If ClsObj.Salva(True, Nothing, Nothing, 0, True, True) = 0 Then

                'Prepara i dati per Stampa ---------------
                APPLICATION_PRINTPREVIEW = True
                Me.Cursor = Cursors.Wait

                'Stampa
                ClsObj.Stampa(GetModuloStampa(), False)
                Me.Cursor = Nothing

            Else
                Me.Cursor = Nothing
                Messaggio("Errore durante il salvataggio del documento", "", True, False, False)
                Exit Sub
            End If

            Me.Cursor = Nothing
            Messaggio("Operazione eseguita correttamente", "", True, False, False)

            'Svuotamento
            ClsObj = Nothing
            ClsAnag = Nothing
            LinkTableCliFor.TxtCod.Text = ""
            ComboDest.Visibility = Visibility.Hidden
            ComboDest.Items.Clear()
            LabelInfo.Text = ""

            UC_ListWiew_Articoli.table.Rows.Clear()

        End If
    End Sub

    Private Sub ComboCausale_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboCausale.SelectionChanged
        Dim K As String = ""

        Try
            ' If no causal is selected, SelectedValue is Nothing and this raises; the empty Catch
            ' leaves the module combo unchanged.
            K = Conv(ComboCausale.SelectedValue.Value, VariantType.String, "")

            'Prepara la Combo Moduli di Stampa
            Dim Y = GetCausaleMagazzino(K)

            ComboModuloStampa.Items.Clear()
            ComboModuloStampa.Items.Add("")

            ' ModuliAlternativi is a memo field holding one print module per line; each line
            ' becomes a combo entry after the leading blank.
            Dim AS2 As String = Conv(Y.ModuliAlternativi, VariantType.String, "")
            Dim N As Integer = NRigheCampoMemo(AS2)
            For K2 As Integer = 1 To N
                Dim AS1 As String = Conv(RigaCampoMemo(AS2, K2), VariantType.String, "")
                ComboModuloStampa.Items.Add(Conv(AS1, VariantType.String, ""))
            Next


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the module text from ComboModuloStampa, or "" if it cannot be read.
    ''' </summary>
    Private Function GetModuloStampa() As String
        Dim K As String = ""
        Try
            K = Conv(ComboModuloStampa.Text, VariantType.String, "")
        Catch ex As Exception

        End Try

        Return K
    End Function

End Class
