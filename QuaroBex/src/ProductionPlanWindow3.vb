Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Form
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports LormeTo
Imports GarroNor

Partial Public Class ProductionPlanWindow3
    ''' <summary>
    ''' Chooses between two modes of the same window: quality-control management when True,
    ''' production progress otherwise. It changes the title, the default filters, the menus, the
    ''' filter text built by ComponiSELEZ and whether a clicked row opens the plan.
    ''' </summary>
    Public IsControlloQualità As Boolean = False
    Private Tipo_Estrazione As String = ""
    ''' <summary>
    ''' RefreshList sets this to False while the list reloads and back to True afterwards.
    ''' </summary>
    Private EventoChecked_Enabled As Boolean = True
    ''' <summary>
    ''' GetEleTC fills these three fields, and GO_Eseguito_Parziale then passes them to the
    ''' sizes-and-colours grid. GetEleTC must run first for each article, or the grid gets the
    ''' previous article's lists.
    ''' </summary>
    Private EleTag As String()
    Private EleCol As String()
    Private DescrizGriglia As String

    ''' <summary>
    ''' The mode must be known before Loaded runs, because the loaded handler and CreaBarraMenu both
    ''' read it.
    ''' </summary>
    Public Sub New(ByVal bControlloQualita As Boolean)
        InitializeComponent()
        IsControlloQualità = bControlloQualita
        ' The filter panel stays hidden until the loaded handler has set up its controls and
        ' defaults. It is shown again near the end of that handler.
        UC_MenuBar.Loading_HideControls()
        PanelSel.Visibility = Visibility.Hidden
    End Sub

    Private Sub PROD06_WPF_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim Tmp_Title As String = "Stato d'Avanzamento Piani di Produzione"
        If IsControlloQualità = True Then
            Tmp_Title = "Gestione Controllo Qualità"
        End If
        SetWindow(Me, Tmp_Title, True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")

        ' The menu bar's go command is the normal way to load the list. The grid's row click and
        ' checkbox events are routed to the handlers further down.
        AddHandler UC_MenuBar.FGo, Sub() RefreshList()
        AddHandler UC_ListWiew.Selection_Click, AddressOf Me.LV_Selection_Click
        AddHandler UC_ListWiew.CheckBoxChecked, AddressOf Me.LV_Checked

        Gea.SetComboBox_DALRIVIK(ComboDALRIVIK)
        ALRINO.SetLinkTables(LinkTableTerzista, GEA_SetLinkTable.Anag, "Terzista", "", True, True, False)
        ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz, "", "", True, True, False)
        ALRINO.SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino", "", True, True, False)


        ' The range 2000 to 2100 makes both date filters in ComponiSELEZ match almost any row
        ' until the user narrows them.
        DateTimeDaDataPian.DateValue = Conv("01/01/2000", VariantType.Date)
        DateTimeADataPian.DateValue = Conv("31/12/2100", VariantType.Date)
        DateTimeDaDataProd.DateValue = Conv("01/01/2000", VariantType.Date)
        DateTimeADataProd.DateValue = Conv("31/12/2100", VariantType.Date)

        ' In quality-control mode the production date range is narrowed to the last 15 days up to
        ' today. For example, opening on the 20th of a month gives a range that starts on the 5th.
        If IsControlloQualità = True Then
            DateTimeDaDataProd.DateValue = Conv(Now.Date.AddDays(-15), VariantType.Date)
            DateTimeADataProd.DateValue = Conv(Now.Date, VariantType.Date)

        End If

        FinishedQualityRadio.IsChecked = True

        ' In production mode the quality-control group stays laid out but has zero width, so it
        ' takes no space. Its radio buttons are still read only in quality-control mode.
        If IsControlloQualità = False Then
            GroupBoxCQ.Visibility = Visibility.Visible
            GroupBoxCQ.Width = 0
        End If

        ' By default only rows not yet executed are listed. Quality-control mode switches this to
        ' executed rows, since only executed work can be checked.
        RBEvasiNonEvasi.IsChecked = True

        If IsControlloQualità = True Then
            RBEvasiEvasi.IsChecked = True
        End If

        ' The grid stays hidden until RefreshList has defined its columns and filled it.
        UC_ListWiew.Visibility = Visibility.Hidden

        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", [Global].GlobalFileType.None, New PianoProduzione(0, False))


        CreaBarraMenu()

        'SEZIONE TOOLTIP
        If [Global].GetGBL_MSG_TOOLTIP_SHOW = True Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
            SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") & vbCrLf & Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
        End If

        PanelSel.Visibility = Visibility.Visible
        ' The list loads when the window opens only if the order-reference box already holds text.
        ' Otherwise the window waits for the go command.
        If TextRifOrd.Text = "" Then Return
        RefreshList(False, False)
    End Sub

    Public Sub CreaBarraMenu()
        ' The action menus appear only when the form permits the quick bar. The Visualizza menu
        ' below is added in both modes regardless of that permission.
        If IsFormPermit(Name, "", FormPermit_Verify.QuickBar) Then
            If IsControlloQualità = True Then
                Dim mnItemCtrlQ As MenuItem
                mnItemCtrlQ = Wpf_SetMenuItem("Controllo Qualità", Nothing, "")
                mnItemCtrlQ.Items.Add(Wpf_SetMenuItem("Inserisci Dati Controllo Qualità", Sub() GO_CQ_Esegui(), "SchedaLavoro.png", "", Sub() GO_CQ_Esegui(), Me, "Ctrl-Q"))
                mnItemCtrlQ.Items.Add(Wpf_SetMenuItem("Gestione Piano Produzione", Sub() Go_PianoProd(), ""))
                UC_MenuBar.AddMenu(mnItemCtrlQ)
            End If


            If IsControlloQualità = False Then
                Dim mnItemProd As MenuItem
                mnItemProd = Wpf_SetMenuItem("Produzione", Nothing, "")
                mnItemProd.Items.Add(Wpf_SetMenuItem("Invia Ordine Lavorazione a Terzista", Sub() GO_OrdineTerzista(), ""))
                mnItemProd.Items.Add(Wpf_SetMenuItem("Invia Merce a Terzista", Sub() GO_DDTTerzista(), ""))

                mnItemProd.Items.Add(Wpf_SetMenuItem("Lavorazione Eseguita", Sub() GO_Eseguito(), "TODOOK.png", "", Sub() GO_Eseguito(), Me, "Ctrl-L"))
                mnItemProd.Items.Add(Wpf_SetMenuItem("Lavorazione Eseguita Parzialmente", Sub() GO_Eseguito_Parziale(), ""))

                UC_MenuBar.AddMenu(mnItemProd)
            End If
        End If

        Dim mnItemVisualizza As MenuItem
        mnItemVisualizza = Wpf_SetMenuItem("Visualizza", Nothing, "")
        mnItemVisualizza.Items.Add(Wpf_SetMenuItem("Ubicazione Componenti", Sub() SHOW_Ubicazione(), ""))
        UC_MenuBar.AddMenu(mnItemVisualizza)
    End Sub

    Public Sub GO_OrdineTerzista()
        ' Exactly one row must be selected, so the loop below runs once. The plan is reopened by
        ' its number, and the row's article code is passed as the production argument.
        If UC_ListWiew.ListView1.SelectedItems.Count <> 1 Then
            Messaggio("Selezionare la riga da gestire")
            Return
        End If
        Dim Numero As Integer = 0
        Dim Progr As Integer = 0
        Dim CausLavorazione As String = ""
        Dim CausProduzione As String = ""
        Dim TipoLavorazione As String = ""
        Dim xResult As Integer = 0
        Dim TmpMsg As String = Traduci("Preparare l'ordine per il Terzista ?")
        If GlobalF35.Wpf_MessageBox(TmpMsg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
            For Each DRV As DataRowView In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
                Form.DoEvents()
                Numero = Conv(DRV.Item("MM_NUMERO"), VariantType.Long)
                Progr = Conv(DRV.Item("MM_PROGR"), VariantType.Integer)
                CausLavorazione = Conv(DRV.Item("MM_CAUSALE_LAVORAZIONE"), VariantType.String)
                TipoLavorazione = Conv(DRV.Item("MM_TIPO_LAVORAZIONE"), VariantType.String)
                CausProduzione = Conv(DRV.Item("MM_CODART"), VariantType.String)

                Dim PianoP As New PianoProduzione(Numero, True)
                xResult = PianoP.Esegui_CreaOrdiniLavorazione(Progr, CausLavorazione, TipoLavorazione, CausProduzione)
                ' Results 0 and -1 to -4 each show their own message and skip the row. Any other
                ' result is handed to ALRINO.FormGestioneOrdiniCliente with "P".
                If xResult = 0 Then
                    Messaggio("Ordine non eseguito. Il Piano di produzione potrebbe essere stato modificato")
                    Continue For
                End If

                If xResult = -1 Then
                    Messaggio("La ordine di lavorazione risulta essere già stato inviato")
                    Continue For
                End If

                If xResult = -2 Then
                    Messaggio("Lavorazione interna. Non è stata assegnata a terzisti")
                    Continue For
                End If

                If xResult = -3 Then
                    Messaggio("La lavorazione non riporta l'articolo da produrre")
                    Continue For
                End If

                If xResult = -4 Then
                    Messaggio(Traduci("L'articolo da assemblare non ha distinta base."))
                    Continue For
                End If

                ALRINO.FormGestioneOrdiniCliente(xResult, "P")

            Next
        End If
        ' The list is reloaded even when the user answers No, so the status columns always show
        ' what the database holds.
        RefreshList()
    End Sub

    Public Sub GO_DDTTerzista()
        ' Works like GO_OrdineTerzista, with the same result codes and the same single-row rule. A
        ' result outside 0 and -1 to -4 is passed to ALRINO.FormGestioneDDTCliente instead.
        If UC_ListWiew.ListView1.SelectedItems.Count <> 1 Then
            Messaggio("Selezionare la riga da gestire")
            Return
        End If
        Dim Numero As Integer = 0
        Dim Progr As Integer = 0
        Dim CausLavorazione As String = ""
        Dim CausProduzione As String = ""
        Dim TipoLavorazione As String = ""
        Dim xResult As Integer = 0
        Dim TmpMsg As String = Traduci("Preparare il DdT per il Terzista ?")
        If GlobalF35.Wpf_MessageBox(TmpMsg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
            For Each DRV As DataRowView In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
                Form.DoEvents()
                Numero = Conv(DRV.Item("MM_NUMERO"), VariantType.Long)
                Progr = Conv(DRV.Item("MM_PROGR"), VariantType.Integer)
                CausLavorazione = Conv(DRV.Item("MM_CAUSALE_LAVORAZIONE"), VariantType.String)
                TipoLavorazione = Conv(DRV.Item("MM_TIPO_LAVORAZIONE"), VariantType.String)
                CausProduzione = Conv(DRV.Item("MM_CODART"), VariantType.String)

                Dim PianoP As New PianoProduzione(Numero, True)
                xResult = PianoP.Esegui_InviaMerceTerzista(Progr, CausLavorazione, TipoLavorazione, CausProduzione)
                If xResult = 0 Then
                    Messaggio("DDT non eseguito. Il Piano di produzione potrebbe essere stato modificato")
                    Continue For
                End If

                If xResult = -1 Then
                    Messaggio("La merce per la lavorazione risulta essere già stata inviata")
                    Continue For
                End If

                If xResult = -2 Then
                    Messaggio("Lavorazione interna. Non è stata assegnata a terzisti")
                    Continue For
                End If

                If xResult = -3 Then
                    Messaggio("La lavorazione non riporta l'articolo da produrre")
                    Continue For
                End If

                If xResult = -4 Then
                    Messaggio(Traduci("L'articolo da assemblare non ha distinta base."))
                    Continue For
                End If

                ALRINO.FormGestioneDDTCliente(xResult)

            Next
        End If
        RefreshList()
    End Sub

    Public Sub SHOW_Ubicazione()
        ' Allows one to three rows. Each selected article opens its own modal window in turn, so
        ' the next one appears only after the previous is closed.
        If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Return
        End If
        If UC_ListWiew.ListView1.SelectedItems.Count > 3 Then
            Messaggio("Troppe Righe Selezionate")
            Return
        End If

        Dim CodArt As String = ""
        Dim DRV As DataRowView
        For Each DRV In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
            Form.DoEvents()
            CodArt = Conv(DRV.Item("MM_CODART"), VariantType.String)
            Me.Cursor = Cursors.Wait
            Dim magaPT As New Maga(CodArt, False, False)

            Dim TmpTitol As String = "Griglia Ubicazione Componenti"
            Dim Win As New ClsB_BaseUC_Gruppi.ListViewWindow(TmpTitol)
            ' The title is set twice. The window is first created with the bare text, then given
            ' the article's description and code read through Maga.
            TmpTitol = TmpTitol & " " + Conv(magaPT.Descri, VariantType.String) + " (cod." + Conv(magaPT.Codice, VariantType.String) + ")"
            Win.SetTitolo(TmpTitol)
            magaPT.UCWPF_SLV_DistintaBaseValorizzata(Win.ListWiew1)
            Win.ShowDialog()

            Me.Cursor = Nothing
        Next
    End Sub


    Public Sub Go_PianoProd()
        If UC_ListWiew.ListView1.SelectedItems.Count <> 1 Then
            Messaggio(Traduci("Selezionare la riga da gestire"))
            Return
        End If

        Dim Numero As Long = 0

        For Each DRV As DataRowView In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
            Form.DoEvents()
            Numero = Conv(DRV.Item("MM_NUMERO"), VariantType.Long)

            ' The plan dialog opens as a child of this window. The grid reloads only when the
            ' dialog returns True.
            Dim Win1 As New ProductionPlanWindow(Numero, False)
            Win1.Owner = Me
            Dim xResult As Boolean? = Win1.ShowDialog()
            If xResult = True Then
                RefreshList(False, True)
            End If

        Next
    End Sub


    Public Sub GO_Eseguito()
        ' Unlike the other actions, this one accepts several selected rows and records each row's
        ' work through Esegui_Produzione with no quantity, which means the full row.
        If UC_ListWiew.ListView1.SelectedItems.Count = 0 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Return
        End If
        Dim Numero As Integer = 0
        Dim Progr As Integer = 0
        Dim CausLavorazione As String = ""
        Dim CausProduzione As String = ""
        Dim TipoLavorazione As String = ""
        Dim Lotto As String = ""
        Dim xResult As Integer = 0

        Dim TmpMsg As String = Traduci("Le righe selezionate sono state lavorate ?")
        If GlobalF35.Wpf_MessageBox(TmpMsg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
            Me.Cursor = Cursors.Wait

            ' "???" marks that no lot has been asked for yet in this run. The lot typed for the
            ' first row that needs one is reused for every later row without its own lot.
            Dim LottoGen As String = "???"

            For Each DRV As DataRowView In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
                Form.DoEvents()
                Numero = Conv(DRV.Item("MM_NUMERO"), VariantType.Long)
                Progr = Conv(DRV.Item("MM_PROGR"), VariantType.Integer)
                CausLavorazione = Conv(DRV.Item("MM_CAUSALE_LAVORAZIONE"), VariantType.String)
                TipoLavorazione = Conv(DRV.Item("MM_TIPO_LAVORAZIONE"), VariantType.String)
                CausProduzione = Conv(DRV.Item("MM_CODART"), VariantType.String)
                Lotto = Conv(DRV.Item("MM_LOTTO1_ORDCLI"), VariantType.String)


                ' When no operator initials are known, the prompt repeats until the user types
                ' something non-empty. Only then can the row be processed.
                If GetSiglaOperatore() = "" Then
                    Do
                        GBLUSER_SIGLAOPERATORE = GlobalF35.Wpf_InputBox("Sigla Responsabile di Produzione (Max. 2 caratteri)")
                        If GBLUSER_SIGLAOPERATORE <> "" Then Exit Do
                        Messaggio("La sigla dell'addetto responsabile alla produzione è obbligatoria")
                    Loop
                End If

                ' Here a lot is required for any row without one whenever lots are enabled. The
                ' partial version also requires the causale to be "A".
                If Gea.GetGBL_LOTTI = True And Lotto = "" Then
                    If LottoGen = "???" Then
                        Do
                            LottoGen = "AS" & ConvD_GGMMAA(Now)
                            LottoGen = GlobalF35.Wpf_InputBox("Lotto", , LottoGen)
                            If Conv(LottoGen, VariantType.String) <> "" Then Exit Do
                            Messaggio("Il lotto è obbligatorio")
                        Loop
                    End If
                    Lotto = LottoGen
                End If

                Dim PianoP As New PianoProduzione(Numero, True)
                xResult = PianoP.Esegui_Produzione(Progr, CausLavorazione, TipoLavorazione, CausProduzione, Nothing, Lotto)
                If xResult = 0 Then
                    Messaggio("Lavorazione non eseguita. Il Piano di produzione potrebbe essere stato modificato")
                    Continue For
                End If

                If xResult = -1 Then
                    Messaggio("La lavorazione è già stata eseguita")
                    Continue For
                End If

                If xResult = -2 Then
                    Messaggio("Lavorazione interna. Non è stata assegnata a terzisti")
                    Continue For
                End If

                If xResult = -3 Then
                    Messaggio("La lavorazione non riporta l'articolo da produrre")
                    Continue For
                End If

                If xResult = -4 Then
                    Messaggio("L'articolo da assemblare non ha distinta base")
                    Continue For
                End If

                ' The stock-movement form, the lot window and the quality check open only when a
                ' single row is selected. With several rows, each is recorded with no further
                ' windows.
                If UC_ListWiew.ListView1.SelectedItems.Count = 1 Then
                    ALRINO.FormGestioneMovMag(xResult)

                    ' The lot key's warehouse starts as the plan's warehouse. It becomes the
                    ' subcontractor's code when that code exists in the master data, and the
                    ' global warehouse when the always-global setting is on. For example, a plan
                    ' in one warehouse with a known subcontractor uses the subcontractor's code,
                    ' unless that setting forces the global warehouse.
                    If CausLavorazione = "A" And Gea.GetGBL_LOTTI = True And Lotto <> "" Then
                        Dim Tmp_Magaz As String = Conv(DRV.Item("MAGAZ"), VariantType.String)

                        Dim Tmp_Terzista As String = Conv(DRV.Item("MM_TERZISTA"), VariantType.String)
                        If Conv(Tmp_Terzista, VariantType.String) <> "" Then
                            Dim anagrafica As AnagRead = GetAnagRead(Conv(Tmp_Terzista, VariantType.String))
                            If anagrafica.Exist Then
                                Tmp_Magaz = Conv(Tmp_Terzista, VariantType.String)
                            End If
                        End If
                        If Gea.GetGBL_LOTTI_SempreGBL_MAGAZ = True Then Tmp_Magaz = Gea.GBL_MAGAZ
                        Dim Key As New LottiProduzione_Chiave
                        Key.Magaz = Conv(Tmp_Magaz, VariantType.String)
                        Key.CodArt = Conv(CausProduzione, VariantType.String)
                        Key.Var = Conv("", VariantType.String)
                        ' The key's lot comes from Gea.Produzione_CreaAssemblaggio_LottoGen, not
                        ' from the local Lotto variable.
                        Key.Lotto = Conv(Gea.Produzione_CreaAssemblaggio_LottoGen, VariantType.String)


                        Dim Win1 As New ProductionLotWindow(Key, False)
                        Win1.ShowDialog()
                    End If


                    'Se la lavorazione è un collaudo esegue il CQ
                    If Conv(TipoLavorazione, VariantType.String) = GBL_VARIANTE_CTRL_QUALITA Then

                        ' iTmp counts the plan's rows from 1 and stops at the first assembly row
                        ' for the same article. That position becomes the row number for the
                        ' quality check. If the third row matches, row 3 is checked.
                        Dim rigaCQ As PianiProduzione_Riga
                        Dim iTmp As Integer = 0
                        For Each rigaCQ In PianoP.PianiProduzione_Righe
                            iTmp += 1
                            If rigaCQ.CAUSALE_LAVORAZIONE = "A" And rigaCQ.Art = CausProduzione Then
                                GO_CQ_Esegui_PerProgr(Numero, iTmp, Nothing)
                                Exit For
                            End If
                        Next

                    End If

                End If
            Next
            ' The cursor is reset only after the whole selection has been processed.
            Me.Cursor = Nothing

            If UC_ListWiew.ListView1.SelectedItems.Count > 1 Then
                Messaggio("Lavorazioni registrate correttamente")
            End If
        End If
        RefreshList()
    End Sub

    Public Sub GO_Eseguito_Parziale()
        ' Only one row at a time, because the user types the worked quantity. The confirmation
        ' warns that a partial run may leave the customer order's quantities inconsistent.
        If UC_ListWiew.ListView1.SelectedItems.Count <> 1 Then
            Messaggio("Selezionare la riga da gestire")
            Return
        End If
        Dim Numero As Integer = 0
        Dim Progr As Integer = 0
        Dim CausLavorazione As String = ""
        Dim CausProduzione As String = ""
        Dim TipoLavorazione As String = ""
        Dim Lotto As String = ""
        Dim xResult As Integer = 0

        Dim TmpMsg As String = Traduci("La lavorazione parziale potrebbe non aggiornare correttamente le quantità In Produzione/Pronto sull'ordine cliente.") & vbCrLf & Traduci("Le righe selezionate sono state lavorate ?")
        If GlobalF35.Wpf_MessageBox(TmpMsg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
            Me.Cursor = Cursors.Wait

            Dim LottoGen As String = "???"

            For Each DRV As DataRowView In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
                Form.DoEvents()
                Numero = Conv(DRV.Item("MM_NUMERO"), VariantType.Long)
                Progr = Conv(DRV.Item("MM_PROGR"), VariantType.Integer)
                CausLavorazione = Conv(DRV.Item("MM_CAUSALE_LAVORAZIONE"), VariantType.String)
                TipoLavorazione = Conv(DRV.Item("MM_TIPO_LAVORAZIONE"), VariantType.String)
                CausProduzione = Conv(DRV.Item("MM_CODART"), VariantType.String)
                Lotto = Conv(DRV.Item("MM_LOTTO1_ORDCLI"), VariantType.String)

                ' The quantity starts as the row's full quantity and its TC value, and is offered
                ' as the default in the input box. An answer of 0 ends the loop, so nothing is
                ' recorded, though the list is still reloaded.
                Dim TmpQta As New GEA_Quantita()
                TmpQta = GEAQTA_SetQta(TmpQta, 0, "")
                TmpQta.Qta = Conv(DRV.Item("MM_QTA"), VariantType.Single)
                TmpQta.Qta_TC = Conv(DRV.Item("MM_QTA_TC"), VariantType.String)
                TmpQta.Qta = Conv(GlobalF35.Wpf_InputBox("Quantità Lavorata", , TmpQta.Qta), VariantType.Single)
                If TmpQta.Qta = 0 Then Exit For


                ' When sizes and colours are enabled and the user changed the quantity, the grid
                ' splits the new quantity across sizes and colours. The result is then read back
                ' from GBL_WQTA and GBL_WQTA_TC.
                If GBL_TAGLIECOLORI And TmpQta.Qta <> Conv(DRV.Item("MM_QTA"), VariantType.Single) Then
                    GetEleTC(CausProduzione)
                    Dim Win As New GrigliaTC1
                    Win.SetTaglieColori(TmpQta.Qta, TmpQta.Qta_TC, EleTag, EleCol, DescrizGriglia)
                    Win.ShowDialog()
                    TmpQta.Qta = GBL_WQTA
                    TmpQta.Qta_TC = GBL_WQTA_TC
                End If


                ' Here a missing lot is asked for only on assembly rows ("A"), and it uses the
                ' same "???" marker and repeat-until-non-empty prompt as the full version.
                If Gea.GBL_LOTTI = True And CausLavorazione = "A" And Lotto = "" Then
                    If LottoGen = "???" Then
                        Do
                            LottoGen = "AS" & ConvD_GGMMAA(Now)
                            LottoGen = GlobalF35.Wpf_InputBox("Lotto", , LottoGen)
                            If Conv(LottoGen, VariantType.Empty) <> "" Then Exit Do
                            Messaggio("Il lotto è obbligatorio")
                        Loop
                    End If
                    Lotto = LottoGen
                End If


                Dim PianoP As New PianoProduzione(Numero, True)
                ' Unlike GO_Eseguito, this passes the edited quantity, so only that amount is
                ' recorded. The result codes are handled the same way.
                xResult = PianoP.Esegui_Produzione(Progr, CausLavorazione, TipoLavorazione, CausProduzione, TmpQta, Lotto)
                If xResult = 0 Then
                    Messaggio("Lavorazione non eseguita. Il Piano di produzione potrebbe essere stato modificato")
                    Continue For
                End If

                If xResult = -1 Then
                    Messaggio("La lavorazione è già stata eseguita")
                    Continue For
                End If

                If xResult = -2 Then
                    Messaggio("Lavorazione interna. Non è stata assegnata a terzisti")
                    Continue For
                End If

                If xResult = -3 Then
                    Messaggio("La lavorazione non riporta l'articolo da produrre")
                    Continue For
                End If

                If xResult = -4 Then
                    Messaggio("L'articolo da assemblare non ha distinta base")
                    Continue For
                End If

                If UC_ListWiew.ListView1.SelectedItems.Count = 1 Then
                    ALRINO.FormGestioneMovMag(xResult)

                    ' Picks the lot window's warehouse with the same rules as GO_Eseguito. This
                    ' version has no quality-control step afterwards.
                    If CausLavorazione = "A" And Gea.GBL_LOTTI = True And Lotto <> "" Then
                        Dim Tmp_Magaz As String = Conv(DRV.Item("MAGAZ"), VariantType.String)
                        Dim Tmp_Terzista As String = Conv(DRV.Item("MM_TERZISTA"), VariantType.String)
                        If Conv(Tmp_Terzista, VariantType.String) <> "" Then
                            Dim anagrafica As AnagRead = GetAnagRead(Conv(Tmp_Terzista, VariantType.String))
                            If anagrafica.Exist Then
                                Tmp_Magaz = Conv(Tmp_Terzista, VariantType.String)
                            End If
                        End If
                        If Gea.GetGBL_LOTTI_SempreGBL_MAGAZ = True Then Tmp_Magaz = Gea.GBL_MAGAZ
                        Dim Key As New LottiProduzione_Chiave
                        Key.Magaz = Conv(Tmp_Magaz, VariantType.String)
                        Key.CodArt = Conv(CausProduzione, VariantType.String)
                        Key.Var = Conv("", VariantType.String)
                        Key.Lotto = Conv(Gea.Produzione_CreaAssemblaggio_LottoGen, VariantType.String)
                        Dim Win1 As New ProductionLotWindow(Key, False)
                        Win1.ShowDialog()
                    End If

                End If
            Next
            Me.Cursor = Nothing

            If UC_ListWiew.ListView1.SelectedItems.Count > 1 Then
                Messaggio("Lavorazioni registrate correttamente")
            End If
        End If
        RefreshList()
    End Sub


    ''' <summary>
    ''' Esegue il CQ
    ''' </summary>
    Public Sub GO_CQ_Esegui()

        ' Exactly one row is needed. Its row view is passed on, so the check can update that grid
        ' row in place.
        If UC_ListWiew.ListView1.SelectedItems.Count() <> 1 Then
            Messaggio("Selezionare la riga da gestire")
            Return
        End If

        Try

            Dim Numero As Long = 0
            Dim Progr As Long = 0
            Dim DRV As DataRowView
            For Each DRV In UC_ListWiew.ListView1.SelectedItems.Cast(Of Object)().ToList()
                Form.DoEvents()
                Numero = Conv(DRV("MM_NUMERO"), VariantType.Long)
                Progr = Conv(DRV("MM_PROGR"), VariantType.Integer)
                GO_CQ_Esegui_PerProgr(Numero, Progr, DRV)

            Next
        Catch ex As Exception
            Messaggio(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reloads the plan by number and edits row Progr in the detail dialog, with the check date
    ''' preset to today and the warehouse from the filter box. DRV may be Nothing, as when
    ''' GO_Eseguito calls this; then the grid is not touched.
    ''' </summary>
    Public Sub GO_CQ_Esegui_PerProgr(ByVal Numero As Long, ByVal Progr As Integer, ByVal DRV As DataRowView)
        Dim PianoP As New PianoProduzione(Numero, True)

        ' The window is dimmed while the modal dialog is open. It is restored at the end on both
        ' the success and the error paths.
        Me.Opacity = 0.5
        Try

            Dim Win1 As New PROD01DT_WPF
            Win1.Riga = PianoP.PianiProduzione_Righe(Progr)
            Win1.Riga.CQ_DATAVERIFICA = Now.Date

            Win1.Magaz = Conv(LinkTableMagaz.TxtCod.Text, VariantType.String)

            Win1.PosizionaSuItemCQ()
            Win1.Owner = Me

            Dim Ris As Boolean? = Win1.ShowDialog()

            If Ris = True Then
                Me.Cursor = Cursors.Wait

                'Aggiornamento del Progr.Produzione
                Dim DataAtt As Date = Win1.Riga.CQ_DATAVERIFICA
                ' The edited row replaces row Progr in the plan's row collection, keyed by Progr
                ' as text. The whole plan is then saved, so the check is stored before the grid is
                ' changed.
                PianoP.PianiProduzione_Riga_Current = Win1.Riga
                PianoP.PianiProduzione_Righe = PianoP.Load_WpfListView_RowManagement(GlobalManagementFunction.Update, "" & Progr, PianoP.PianiProduzione_Righe, PianoP.PianiProduzione_Riga_Current)
                PianoP.Salva(True, , , , True)
                ' Updates the visible row without a reload. It applies the same rule as the status
                ' loading: a check date after 1 January 2001 turns the status to CONTROLLATO,
                ' which turns the row green.
                If Not DRV Is Nothing Then
                    DRV.Item("MM_CQ_DATAVERIFICA") = Conv(DataAtt, Microsoft.VisualBasic.VariantType.Date)
                    If DataAtt > #1/1/2001# Then
                        DRV.Item("STATOPROD") = "CONTROLLATO"
                    End If
                End If
            End If


        Catch ex As Exception
            Me.Cursor = Nothing
            Messaggio(ex.Message)
        End Try
        Me.Cursor = Nothing
        Me.Opacity = 1
    End Sub


    ''' <summary>
    ''' Reads the article's size and colour codes through MagaRead, when an article code is given,
    ''' and expands them into lists through Gea.GetLista_TaglieColori.
    ''' </summary>
    Public Sub GetEleTC(ByVal CodArt As String)
        Dim Tmp_TC_Taglie As String = ""
        Dim Tmp_TC_Colori As String = ""

        If CodArt <> "" Then
            Dim WW As New MagaRead(CodArt)
            Tmp_TC_Taglie = WW.TC_Taglie
            Tmp_TC_Colori = WW.TC_Colori
        End If

        If Tmp_TC_Taglie <> "" Then
            EleTag = Gea.GetLista_TaglieColori(Tmp_TC_Taglie, "T")
        Else
            ' With no size codes, ReDim (1) makes a two-slot array. Only index 1 is filled with
            ' "T.UN.", and index 0 stays empty. Colours are handled the same way with "C.UN.".
            ReDim EleTag(1)
            EleTag(1) = "T.UN."
        End If

        If Tmp_TC_Colori <> "" Then
            EleCol = Gea.GetLista_TaglieColori(Tmp_TC_Colori, "C")
        Else
            ReDim EleCol(1)
            EleCol(1) = "C.UN."
        End If
        DescrizGriglia = "Cod." & CodArt
    End Sub


    ''' <summary>
    ''' Evento generato dalla selezione di un 'checkbox presente nella listview'
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LV_Checked(ByVal CheckBase As System.Windows.Controls.CheckBox, ByVal Fieldname As String, ByVal Header As String, ByVal Checked As Boolean)
    End Sub

    Public Sub LV_Selection_Click(ByVal DRV As DataRowView)
        Dim Numero As Long = 0
        Try

            Try
                ' A missing or unreadable ID column leaves Numero at 0. The user is then asked to
                ' show the ID column rather than getting an error.
                Numero = Conv(DRV.Item("MM_NUMERO"), VariantType.Long)
            Catch ex As Exception
            End Try

            If Numero = 0 Then
                Messaggio("Selezionare la colonna #ID da 'Lista Valori da Visualizzare' per potere eseguire questa funzione ")
                Return
            End If

            GestioneRecord(Numero, False)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the plan only in quality-control mode. In production mode a row click does nothing.
    ''' After a True result the grid is reloaded.
    ''' </summary>
    Public Sub GestioneRecord(ByVal Numero As Long, ByVal IsInsert As Boolean)
        If IsControlloQualità = False Then
            Return
        End If
        Dim Win As New ProductionPlanWindow(Numero, IsInsert)

        Win.Owner = Me
        Dim Ris As Boolean? = Win.ShowDialog()

        If Ris = True Then
            RefreshList(False, True)
        End If

    End Sub


    Public Function ComponiSELEZ() As String
        ' "WHERE 0 = 0" is always true, so each filter below can be added with a leading AND
        ' whether or not any filter came before it.
        Dim Filtro As String = "WHERE 0 = 0"
        'DATE
        Filtro &= " AND MM_DATA_PIANIFICAZIONE BETWEEN " & DBFunct.CSQL(Conv(DateTimeDaDataPian.DateValue(), VariantType.Date), ConvSQL.DateSql)
        Filtro &= " AND " & DBFunct.CSQL(Conv(DateTimeADataPian.DateValue(), VariantType.Date), ConvSQL.DateSql)

        Filtro &= " AND MM_DATA_PRODUZIONE BETWEEN " & DBFunct.CSQL(Conv(DateTimeDaDataProd.DateValue(), VariantType.Date), ConvSQL.DateSql)
        Filtro &= " AND " & DBFunct.CSQL(Conv(DateTimeADataProd.DateValue(), VariantType.Date), ConvSQL.DateSql)

        'INT
        Dim TextTmp As String = ""
        TextTmp = Conv(TextNumero.Text, VariantType.String)
        If TextTmp <> "" Then
            Filtro &= " AND MM_NUMERO = " & DBFunct.CSQL(TextTmp, ConvSQL.Number)
        End If
        TextTmp = Conv(TextRifOrd.Text, VariantType.String)
        If TextTmp <> "" Then
            Filtro &= " AND MM_RIFORD = " & DBFunct.CSQL(TextTmp, ConvSQL.Number)
        End If

        'COMBO
        TextTmp = GetComboBox_Value(ComboDALRIVIK, True)
        If TextTmp <> "" Then
            Filtro &= " AND MM_DALRIVIK = " & DBFunct.CSQL(TextTmp, ConvSQL.Text)
        End If

        'LINKTABLE
        TextTmp = LinkTableTerzista.TxtCod.Text
        If TextTmp <> "" Then
            Filtro &= " AND MM_TERZISTA = " & DBFunct.CSQL(TextTmp, ConvSQL.Text)
        End If
        TextTmp = LinkTableArticolo.TxtCod.Text
        If TextTmp <> "" Then
            Filtro &= " AND MM_CODART = " & DBFunct.CSQL(TextTmp, ConvSQL.Text)
        End If
        TextTmp = LinkTableMagaz.TxtCod.Text
        If TextTmp <> "" Then
            Filtro &= " AND TM_MAGAZ = " & DBFunct.CSQL(TextTmp, ConvSQL.Text)
        End If

        ' When neither executed radio button is checked, no MM_ESEGUITO filter is added, so both
        ' states are listed.
        If RBEvasiEvasi.IsChecked Then
            Filtro &= " AND MM_ESEGUITO = " & DBFunct.CSQL(True, ConvSQL.Bool)
        End If
        If RBEvasiNonEvasi.IsChecked Then
            Filtro &= " AND MM_ESEGUITO = " & DBFunct.CSQL(False, ConvSQL.Bool)
        End If

        TextTmp = TextNote.Text
        If TextTmp <> "" Then
            ' The note text is matched against both the plan header's notes and the row's notes,
            ' with OR inside parentheses. This keeps it from loosening the AND filters before it.
            Filtro &= " AND (TM_NOTE LIKE " & DBFunct.CSQL(TextTmp, ConvSQL.Text, True)
            Filtro &= " OR MM_NOTE LIKE " & DBFunct.CSQL(TextTmp, ConvSQL.Text, True) & ") "
        End If

        ' The custom SQL text is added as typed inside parentheses, so it must be a valid
        ' condition over the joined columns.
        TextTmp = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
        If TextTmp <> "" Then
            Filtro &= " AND (" & TextTmp & ")"
        End If

        ' The ORDER BY clause is added here because UCWPF_SLV_VisuaStatoRighe puts this string at
        ' the very end of its query. Quality-control mode lists the newest production first,
        ' filtered to "A" or "C" by the radio buttons. Production mode lists the oldest first,
        ' then by priority as text.
        If IsControlloQualità = True Then
            If FinishedQualityRadio.IsChecked Then
                Filtro &= " AND MM_CAUSALE_LAVORAZIONE = " & DBFunct.CSQL("A", ConvSQL.Text)
            End If
            If ProcessingRadio.IsChecked Then
                Filtro &= " AND MM_CAUSALE_LAVORAZIONE = " & DBFunct.CSQL("C", ConvSQL.Text)
            End If
            Filtro &= " ORDER BY MM_DATA_PRODUZIONE DESC"
        Else
            Filtro &= " ORDER BY MM_DATA_PRODUZIONE, MM_PRIORITA"
        End If


        Return Filtro
    End Function


    Public Sub RefreshList(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Me.Cursor = Cursors.Wait

        EventoChecked_Enabled = False

        ' UCWPF_SLV_VisuaStatoRighe defines the grid columns and colour rules and fills the rows
        ' from the filter built here. The grid becomes visible only after that.
        Dim tmp As New PianoProduzione(0, False)
        Dim StrSELEZ As String = ComponiSELEZ()
        tmp = New PianoProduzione(0, False)
        tmp.UCWPF_SLV_VisuaStatoRighe(UC_ListWiew, StrSELEZ)
        UC_ListWiew.Visibility = Visibility.Visible

        EventoChecked_Enabled = True
        Me.Cursor = Nothing
    End Sub

End Class
