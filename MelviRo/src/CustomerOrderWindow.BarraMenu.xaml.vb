' Builds the order window's menu bar and runs the insert and edit flow for order lines.
' ListView_Row_KeyManagement takes a management function and a row index, and may show a first-use
' hint. It then opens OrderLineWindow as a modal editor filled with header values, and hands the
' result to ClsObj, which updates OrdiniCliente_Righe and refreshes the list. The row being edited
' is shared through ClsObj.OrdiniCliente_Riga_Current, which is set before the dialog and read
' back from it afterwards. CreaBarraMenu assembles three top-level menus whose items depend on
' user rights, the admin flag and feature switches, and the two button handlers close the window
' as a dialog.
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports IxleTro
Partial Public Class CustomerOrderWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Funct selects the action and Riga is the row index as text. Every path ends by passing
    ''' Funct, Riga and the current row to Load_WpfListView_RowManagement, except a cancelled insert
    ''' on an existing row, which returns before the list is touched. Nothing happens at all when
    ''' ClsObj is Nothing.
    ''' </summary>
    Public Sub ListView_Row_KeyManagement(ByVal Funct As [Global].GlobalManagementFunction, ByVal Riga As String)
        Try
            If Me.ClsObj IsNot Nothing Then
                Select Case Funct
                    Case [Global].GlobalManagementFunction.Modify
                        ' For Modify, the current row is replaced by what
                        ' LoadListView_RowManagement_SetDefault returns for it. This happens
                        ' before the hint check and before the editor below reads it.
                        Me.ClsObj.OrdiniCliente_Riga_Current = Me.ClsObj.LoadListView_RowManagement_SetDefault(Me.ClsObj.OrdiniCliente_Riga_Current)

                End Select
                Dim Righe_ROLLBACK As Boolean = False
                Dim RIGHE_STARTINSERT As Boolean = False
                ' RIGHE_STARTINSERT starts true only for Insert, and stays true only while Riga
                ' points at an existing row. In that case a cancelled dialog leaves the list
                ' unchanged.
                If Funct = [Global].GlobalManagementFunction.Insert Then RIGHE_STARTINSERT = True
                Select Case Funct
                    Case [Global].GlobalManagementFunction.Modify
                        ' The first-use hint is shown on Modify only when the user check passes,
                        ' the order total counter is below 1 and the order has no lines yet.
                        If Gea.IsNewUserAlriNo() Then
                            If Gea.GBL_TOTALI_NUMORD < 1 Then
                                If Me.ClsObj.OrdiniCliente_Righe.Count = 0 Then
                                    Me.PanelInsRighe.Background = Brushes.Yellow
                                    ' The short wait and DoEvents give the yellow background a
                                    ' chance to be drawn before the tooltip is shown.
                                    Wait(0.1)
                                    Form.DoEvents()
                                    'Consiglio...
                                    Dim Lbl As String = "Per rendere più veloce l'inserimento delle righe" & vbNewLine & _
                                                        "puoi usare i controlli posti sopra la griglia"
                                    ' The tooltip is anchored to the menu bar's print button.
                                    MessaggioToolTop(Lbl, 4, Me.UC_MenuBar.Btn_Print, 0, 0, Nothing)

                                End If
                            End If
                        End If
                End Select

                Select Case Funct
                    Case [Global].GlobalManagementFunction.Insert, [Global].GlobalManagementFunction.Modify
                        ' An index past the last row means a new row, so the editor starts from
                        ' default values instead of an existing line. Riga counts from 1, so for
                        ' example Riga "4" with 3 rows goes this way.
                        If Conv(Riga, VariantType.Integer, "") > Me.ClsObj.OrdiniCliente_Righe.Count Then
                            Me.ClsObj.OrdiniCliente_Riga_Current = Me.ClsObj.LoadListView_RowManagement_SetDefault(Me.ClsObj.OrdiniCliente_Riga_Current)
                            RIGHE_STARTINSERT = False

                        End If

                        ' This is reached only for an Insert whose index did not exceed the row
                        ' count, so the editor starts from the existing row at that index rather
                        ' than from defaults.
                        If Funct = [Global].GlobalManagementFunction.Insert AndAlso RIGHE_STARTINSERT Then
                            Me.ClsObj.OrdiniCliente_Riga_Current = Me.ClsObj.OrdiniCliente_Righe.Item(Conv(Riga, VariantType.Integer, ""))

                        End If

                        ' Halving the opacity marks the order window as inactive while the modal
                        ' editor is open. Every exit below, including the exception handler,
                        ' restores it to 1.0.
                        Me.Opacity = 0.5
                        ' The editor receives the current row plus header values read from this
                        ' window's controls: counterparty code, currency, agent, sub-agent,
                        ' payment, language index and document date.
                        Dim FormRighe As New OrderLineWindow()
                        FormRighe.Riga = Me.ClsObj.OrdiniCliente_Riga_Current
                        FormRighe.IsCliente = Me.IsCliente
                        FormRighe.CodCliFor = Conv(Me.UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String, "")
                        FormRighe.Valuta = GetComboBox_Value(Me.UC_Documenti_DatiFatt1.Combo_Divisa, True)
                        FormRighe.CodAgente = Conv(GetComboBox_Value(Me.UC_Documenti_DatiFatt1.Combo_Agente, True), VariantType.String, "")
                        FormRighe.CodSubAgente = Conv(GetComboBox_Value(Me.UC_Documenti_DatiFatt1.Combo_SubAgente, True), VariantType.String, "")
                        FormRighe.CodPagam = GetComboBox_Value(Me.UC_Documenti_DatiFatt1.Combo_Pagam, True)
                        FormRighe.Lingua = Conv(Me.UC_Documenti_DatiFatt1.SuperRadioButton_Lingua.SelectedIndex, VariantType.Integer, "")

                        FormRighe.DataDoc = Conv(Me.UC_NumDoc.DateDataDoc.DateValue, VariantType.Date, "")

                        ' Owner ties the editor to this window. ShowDialog blocks until the editor
                        ' closes, and the If takes the True branch only when its DialogResult is
                        ' True.
                        FormRighe.Owner = Me
                        If FormRighe.ShowDialog() Then 'Insert/Modify
                            ' On confirm, the edited row read back from the editor becomes the
                            ' current row used by the list update below.
                            Me.ClsObj.OrdiniCliente_Riga_Current = FormRighe.Riga

                        Else
                            ' On cancel, the flag makes the list update below be followed by a
                            ' Cancel pass. When the insert targeted an existing row, the method
                            ' returns before the list is changed at all.
                            Righe_ROLLBACK = True
                            If RIGHE_STARTINSERT = True Then
                                Me.Opacity = 1.0
                                Exit Sub

                            End If

                        End If
                        Me.Opacity = 1.0

                End Select

                ' The list returned by ClsObj replaces OrdiniCliente_Righe. Any function other
                ' than Insert and Modify skips the editor and comes straight here.
                Me.ClsObj.OrdiniCliente_Righe = Me.ClsObj.Load_WpfListView_RowManagement(Funct, Riga, Me.ClsObj.OrdiniCliente_Righe, Me.ClsObj.OrdiniCliente_Riga_Current)

                ' A cancelled Modify, or a cancelled Insert past the last row, is first applied
                ' and then passed again with Cancel, so the list state after a cancel depends on
                ' ClsObj's Cancel handling.
                If Righe_ROLLBACK = True Then Me.ClsObj.OrdiniCliente_Righe = Me.ClsObj.Load_WpfListView_RowManagement([Global].GlobalManagementFunction.Cancel, Riga, Me.ClsObj.OrdiniCliente_Righe, Me.ClsObj.OrdiniCliente_Riga_Current)
                ' The list view is redrawn from OrdiniCliente_Righe after every applied change.
                Me.ClsObj.RefreshListView_Righe(True, True, False)

            End If

        Catch ex As Exception
            ' Any failure restores the opacity so the window does not stay dimmed, then shows only
            ' the exception text.
            Me.Opacity = 1.0
            System.Windows.MessageBox.Show(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Builds the Funzioni menu, then Importa/Esporta and Stampe, and adds them to UC_MenuBar in
    ''' that order. Items are created through Wpf_SetMenuItem with a caption, a handler and an icon
    ''' name, and submenu headers pass Nothing as the handler.
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim MenuTitle As New MenuItem
        MenuTitle.Header = Traduci("Funzioni", [Global].GlobalLanguage.Default, True, True, False)

        ' Genera, Righe and Lotti appear only with at least limited rights on this form. Inside,
        ' admin-only and feature-switch checks narrow them further.
        If IsFormPermit(Me.Name, "", FormPermit_Verify.Rights_Limited) Then

            Dim MenuGenera As MenuItem = Nothing
            MenuGenera = Wpf_SetMenuItem("Genera", Nothing, "inew.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
            MenuGenera.Items.Add(Wpf_SetMenuItem("Duplica Documento", Sub() DuplicaDocumento1(), "copy.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            MenuGenera.Items.Add(Wpf_SetMenuItem("Duplica Documento con cambio Tipo", Sub() DuplicaDocumento2(), "copy.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

            ' Generating transport documents, invoices, advance entries and Word documents is
            ' restricted to admin users, while duplication is offered to anyone with form rights.
            If GBLUSER_ADMIN = True Then
                MenuGenera.Items.Add(Wpf_SetMenuItem("Documento di Trasporto", AddressOf CreaDDT, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                MenuGenera.Items.Add(Wpf_SetMenuItem("Fattura", AddressOf CreaFattura, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                MenuGenera.Items.Add(Wpf_SetMenuItem("Movimento di Prima Nota di Anticipo", AddressOf CreaMovcAnticipo, "IMoney.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

                MenuGenera.Items.Add(Wpf_SetMenuItem("Documento su File MS Word (da modello)", Sub() GeneraDocWord(), "word.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

            End If
            MenuTitle.Items.Add(MenuGenera)

            If GBLUSER_ADMIN = True Then
                Dim MenuRighe As MenuItem = Nothing
                MenuRighe = Wpf_SetMenuItem("Righe (Modifica su tutte le ..)", Nothing, "edit.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
                ' Ready-quantity calculation is offered only when IsCliente is True.
                If IsCliente Then MenuRighe.Items.Add(Wpf_SetMenuItem("Calcola Quantità Pronta", Sub() ModRighe_QtaPronta(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                MenuRighe.Items.Add(Wpf_SetMenuItem("Riporta Data Prevista Consegna della testata", Sub() ModRighe_DataCons(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                MenuRighe.Items.Add(Wpf_SetMenuItem("Riporta Data Richiesta Consegna della testata", Sub() ModRighe_DataRCons(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                MenuRighe.Items.Add(Wpf_SetMenuItem("Azzera Quantità Consegnata", Sub() ModRighe_AzzeraQtaCons(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                MenuTitle.Items.Add(MenuRighe)
            End If

            ' The Lotti submenu depends on Gea.GetGBL_LOTTI.
            If Gea.GetGBL_LOTTI() = True Then
                Dim MenuLotti As MenuItem = Nothing
                MenuLotti = Wpf_SetMenuItem("Lotti", Nothing, "edit.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
                MenuLotti.Items.Add(Wpf_SetMenuItem("Inserisci Lotto Manuale", AddressOf EvInserisciLotti, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                MenuLotti.Items.Add(Wpf_SetMenuItem("Inserisci Lotto Standard", AddressOf EvInserisciLottiProgr, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                MenuLotti.Items.Add(Wpf_SetMenuItem("Elimina Lotti", AddressOf EvEliminaLotti, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                MenuTitle.Items.Add(MenuLotti)

            End If

        End If

        ' The Articolo submenu is admin-only. Its stock-value item is always added, while the
        ' bill-of-materials and work-cycle items also need form rights and
        ' Gea.GetGBL_DISTINTABASE.
        If GBLUSER_ADMIN = True Then
            Dim MenuArt As MenuItem = Nothing
            MenuArt = Wpf_SetMenuItem("Articolo", Nothing, "Assembly.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
            ' Items with a shortcut text such as Ctrl-G also pass the handler again, together with
            ' this window, to Wpf_SetMenuItem.
            MenuArt.Items.Add(Wpf_SetMenuItem("Mostra Giacenza e Valore Corrente", AddressOf EvArtGetGiacenzaValore, "MineLia.png", "", AddressOf EvArtGetGiacenzaValore, Me, "Ctrl-G", ModifierKeys.None, Key.None))
            If Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Rights_Limited) Then
                If Gea.GetGBL_DISTINTABASE() Then
                    MenuArt.Items.Add(Wpf_SetMenuItem("Esplodi Componenti Distinta base di livello 1", Sub() EvArtEsplodiDistintaBase(), "QuaroBex.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
                    MenuArt.Items.Add(Wpf_SetMenuItem("Inserisci Distinta Base", AddressOf EvArtInsDistintaBase, "QuaroBex.png", "", AddressOf EvArtInsDistintaBase, Me, "Shift-F7", ModifierKeys.None, Key.None))
                End If
                If Gea.GetGBL_DISTINTABASE() Then MenuArt.Items.Add(Wpf_SetMenuItem("Inserisci Ciclo Lavorazione", AddressOf EvArtInsCicloLavorazione, "QuaroBex.png", "", AddressOf EvArtInsCicloLavorazione, Me, "Shift-F8", ModifierKeys.None, Key.None))

            End If
            MenuTitle.Items.Add(MenuArt)

        End If

        ' Verifica is built for every user, and only the price-list item inside it is conditional.
        Dim MenuVerLst As MenuItem = Nothing
        MenuVerLst = Wpf_SetMenuItem("Verifica", Nothing, "LW_EXCEL2.gif", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        ' The price-list item appears when sales prices are visible and IsCliente is True, or
        ' purchase prices are visible and IsCliente is False. And and Or do not short-circuit, so
        ' both visibility functions are called every time.
        If (IsCliente = True And Gea.VisualizzaPrezziVendita()) Or _
            (IsCliente = False And Gea.VisualizzaPrezziAcquisto()) Then
            MenuVerLst.Items.Add(Wpf_SetMenuItem("Prezzi di Listino (tutte le righe ordine)", AddressOf EvArtGetListiniArt, "Imoney.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        End If
        ' The caption names the counterparty: cliente when IsCliente is True, fornitore otherwise.
        Dim Lbl As String = "cliente"
        If IsCliente = False Then Lbl = "fornitore"
        MenuVerLst.Items.Add(Wpf_SetMenuItem("Disponibilità in Giacenza (per tutti gli articoli in ordine al " & Lbl & ")", AddressOf EvArtGetListaGiacCliFor, "MineLia.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        MenuTitle.Items.Add(MenuVerLst)

        ' Speciali is admin-only.
        If GBLUSER_ADMIN = True Then

            Dim MenuSpe As MenuItem = Nothing
            MenuSpe = Wpf_SetMenuItem("Speciali", Nothing, "IService.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
            MenuSpe.Items.Add(Wpf_SetMenuItem("Elenco Merce Consegnata (DDT)", AddressOf MostraMerceConsegnataDDT, "ISolution.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            MenuSpe.Items.Add(Wpf_SetMenuItem("Elenco Merce Consegnata (Fatture)", AddressOf MostraMerceConsegnataFatture, "ISolution.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            ' The production plan item needs either Gea.GetGBL_DISTINTABASE or
            ' Gea.GetGBL_VARIANTI, and also IsCliente.
            If Gea.GetGBL_DISTINTABASE() = True Or Gea.GetGBL_VARIANTI() Then
                If IsCliente Then MenuSpe.Items.Add(Wpf_SetMenuItem("Mostra Stato Avanzamento Piano Produzione", AddressOf MostraPianoProduzione, "QuaroBex.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            End If
            MenuSpe.Items.Add(Wpf_SetMenuItem("Calcola Totale Documento", AddressOf EvTotaleOrdine, "LW_TOTAL.gif", "", AddressOf EvTotaleOrdine, Me, "Ctrl-Z", ModifierKeys.None, Key.None))

            ' The 10+4+4 conversion requires both GBL_TAGLIECOLORI and GBL_TAGLIECOLORI_COD1044.
            If Gea.GBL_TAGLIECOLORI And Gea.GBL_TAGLIECOLORI_COD1044 Then
                MenuSpe.Items.Add(Wpf_SetMenuItem("Converti Codici Padre in Codici Figli Composti (10+4+4)", Sub() ConvertiTC_Cod1044(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

            End If
            MenuTitle.Items.Add(MenuSpe)

        End If

        ' Funzioni is added even when every conditional block was skipped, because it always holds
        ' Verifica.
        Me.UC_MenuBar.AddMenu(MenuTitle)

        Dim MenuImpExp As MenuItem = Nothing
        ' Importa/Esporta needs the same limited form rights. Without them, the menu is not
        ' created and MenuImpExp stays Nothing.
        If Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Rights_Limited) Then
            MenuImpExp = Wpf_SetMenuItem("Importa/Esporta", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

            ' The extra Excel import depends on the configured company name. Upper-casing that
            ' name before InStr makes the match case-insensitive against the upper-case literal.
            If InStr(UCase(COMPANY_NAME), "RENRITIA") > 0 Then
                MenuImpExp.Items.Add(Wpf_SetMenuItem("Importa Righe da file Excel", Sub() ImportaRigheDaXLSPersonalizzato(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            End If

            MenuImpExp.Items.Add(Wpf_SetMenuItem("Importa Righe Ordine da file CSV", AddressOf ImportaRighe_DaCSV, "Import.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            MenuImpExp.Items.Add(Wpf_SetMenuItem("Esporta Righe Ordine su file CSV", AddressOf EsportaRighe_SuCSV, "LW_CSV.gif", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            Me.UC_MenuBar.AddMenu(MenuImpExp)
        End If

        'Stampe
        Dim MenuStampe As MenuItem = Nothing
        ' Stampe is built for every user, and only the production sheet items depend on feature
        ' switches.
        MenuStampe = Wpf_SetMenuItem("Stampe", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        Dim MenuFirme As MenuItem = Wpf_SetMenuItem("Firme", Nothing, "Firma.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        MenuFirme.Items.Add(Wpf_SetMenuItem("Per Accettazione", AddressOf Firma_Destinatario, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MenuStampe.Items.Add(MenuFirme)

        Dim MenuSchedeProduzione As MenuItem = Wpf_SetMenuItem("Schede di Produzione", Nothing, "QuaroBex.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        If Gea.GetGBL_VARIANTI() Then
            MenuSchedeProduzione.Items.Add(Wpf_SetMenuItem("Schede Assemblaggio e Lavorazione", AddressOf EvStaTutteLeSchedaLavorazioneAssemblaggio, "SchedaLavoro.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
            MenuSchedeProduzione.Items.Add(Wpf_SetMenuItem("Schede Lavorazione", AddressOf EvStaTutteLeSchedaLavorazione, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        End If
        If Gea.GetGBL_DISTINTABASE() Then
            MenuSchedeProduzione.Items.Add(Wpf_SetMenuItem("Schede Assemblaggio", AddressOf EvStaTutteLeSchedaAssemblaggio, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End If

        ' Technical sheets are always added, so Schede di Produzione is never empty.
        MenuSchedeProduzione.Items.Add(Wpf_SetMenuItem("Schede Tecniche su stampante predefinita", AddressOf SchedeTecniche_Stampa, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        MenuStampe.Items.Add(MenuSchedeProduzione)

        Dim MenuEtichette As MenuItem = Wpf_SetMenuItem("Etichette", Nothing, "barcode.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        ' The label format entry calls a handler on ALRINO, not a method of this window.
        MenuEtichette.Items.Add(Wpf_SetMenuItem("Configurazione Formato Etichette", AddressOf ALRINO.Configurazione_Etichette_FromWindow, "iService.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        ' The parcel label caption comes from [Global].GetLabel_StampaEtichettePacchi instead of a
        ' fixed text.
        MenuEtichette.Items.Add(Wpf_SetMenuItem([Global].GetLabel_StampaEtichettePacchi(), AddressOf NewStampaEtic, "barcode.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MenuStampe.Items.Add(MenuEtichette)

        Dim MenuAltreStampe As MenuItem = Wpf_SetMenuItem("Altre Stampe", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        MenuAltreStampe.Items.Add(Wpf_SetMenuItem("Stampa Senza Prezzi", Sub() StampaSenzaPrezzi(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MenuAltreStampe.Items.Add(Wpf_SetMenuItem("Stampa Lista di Prelievo Articoli per Ubicazione", AddressOf StampaListaPrelievo, "Acquista.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MenuStampe.Items.Add(MenuAltreStampe)

        Me.UC_MenuBar.AddMenu(MenuStampe)

    End Sub

    ''' <summary>
    ''' Setting DialogResult closes a window opened with ShowDialog and makes that call return
    ''' False.
    ''' </summary>
    Private Sub btnCancel_Click()
        Me.DialogResult = False

    End Sub

    ''' <summary>
    ''' The window closes with True only when FSave(True) reports success; otherwise it stays open
    ''' with its data.
    ''' </summary>
    Private Sub btnOk_Click()
        If Me.FSave(True) = False Then Exit Sub
        Me.DialogResult = True

    End Sub

End Class
