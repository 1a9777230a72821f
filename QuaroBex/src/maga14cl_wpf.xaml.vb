' Drives a window that records one production-cycle advance as a warehouse movement, taking stock
' out of a source variant and loading it into a produced variant of an article. The Loaded handler
' fills the combos, link tables and quantity control and wires the menu bar's FGo event and the
' article-change event. FGo reads every input, validates it, asks for confirmation and passes it
' all to Gea.Produzione_CreaLavorazione. The confirm button, the menu bar and the quick-entry loop
' InserVeloce all reach the movement only through FGo, so its checks apply on every path.
Imports ClsB_Base
Imports LormeTo
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_BaseUC
Imports GarroNor

Partial Public Class ProductionCyclesWindow
    Inherits Window

    ''' <summary>
    ''' The three hint texts are translated once, when the window is built, and then reused by the
    ''' tooltips and by the legend text.
    ''' </summary>
    Dim Msg_VarOrig As String = ClsB_Base.Global.Traduci("se non indicata la variante di origine scarica il codice di derivazione oppure il prodotto Grezzo", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False)
    Dim Msg_VarDest As String = ClsB_Base.Global.Traduci("se non indicata la variante prodotta si intende il prodotto Finito", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False)
    Dim Msg_NOrd As String = ClsB_Base.Global.Traduci("se indicato il n.ordine ed è stato realizzato il prodotto finito, inserisce la quantità come merce da consegnare", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False)


    '*******************************************
    ' Gestione form e inizializzazione varibili
    '*******************************************

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        UC_MenuBar.Loading_HideControls()
        ' The selection panel stays hidden until Loaded has finished filling it, and is shown
        ' again at the end of that handler.
        PanelSel.Visibility = Visibility.Hidden

    End Sub

    Private Sub MAGA14CL_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        ClsB_Base.GlobalF35.SetWindow(Me, "Produzione, Cicli di Lavorazione", True, True)

        Call GarroNor.GeaForm.VerificaCodiceIdentificazione(False)
        ClsB_Base.Global.VENDOR_SITE_HELP_PAGETOVIEW = "MAGA14"

        ' On a handheld device the window gets a fixed 480x640 size and both scroll bars are
        ' turned off.
        If ClsB_Base.Global.APPLICATION_ISPDA = True Then
            Me.WindowState = WindowState.Normal
            Me.Height = 640
            Me.Width = 480
            ScrollViewer1.HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled
            ScrollViewer1.VerticalScrollBarVisibility = ScrollBarVisibility.Disabled
        End If

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        ' Routes the menu bar's go command to FGo, the same method the confirm button calls.
        AddHandler UC_MenuBar.FGo, AddressOf FGo

        ' Runs once before the article handler is attached, so the quantity control is set up for
        ' the empty article code; after that, CodArtChanged refreshes it.
        Call SettaQtaTaglieColori()
        AddHandler LinkTableArticolo.CodChanged, AddressOf CodArtChanged

        ' The two branches differ only in the last argument passed to SetLinkTables, which is True
        ' on a handheld device.
        If ClsB_Base.Global.APPLICATION_ISPDA = True Then
            GarroNor.ALRINO.SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino", Gea.GBL_MAGAZ, True, True, True)
            GarroNor.ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz, "", "", True, True, True)
        Else
            GarroNor.ALRINO.SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino", Gea.GBL_MAGAZ, True, True, False)
            GarroNor.ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz, "", "", True, True, False)
        End If

        Gea.SetComboBox_CausaleMagaz(ComboCausale)
        ' Preselects the processing causale from the global setting once the combo has been filled
        ' with the warehouse causali.
        Call ClsB_Base.Form.SetComboBox_Value(ComboCausale, Gea.GetGBL_CAUSALI_LAVORAZIONE)


        Gea.SetComboBox_Progetto(ComboProgetto)
        Gea.SetComboBox_StatoOrdine(ComboStatoOrd)
        Gea.SetComboBox_StatoOrdine(ComboStatoOrdFor)
        Gea.SetComboBox_Variante(ComboDaVar)
        Gea.SetComboBox_Variante(ComboAVar)

        DateTimeDataMov.DateValue = Now

        ComboDaVar.Visibility = Visibility.Visible
        ComboAVar.Visibility = Visibility.Visible

        TxtLotto.MaxLength = 30
        ' With lot management on, the lot defaults to "AS" followed by today's date as
        ' ConvD_GGMMAA formats it; otherwise the lot label and box are hidden and the lot stays
        ' empty.
        If Gea.GetGBL_LOTTI = True Then
            TxtLotto.Text = "AS" & ClsB_Base.Global.ConvD_GGMMAA(Now)
        Else
            LabelLotto.Visibility = Visibility.Hidden
            TxtLotto.Visibility = Visibility.Hidden
        End If

        Call VisuaLegenda()
        Call CreaBarraMenu()

        If ClsB_Base.Global.GetGBL_MSG_TOOLTIP_SHOW() = True Then

            PanelSel.ToolTip = ClsB_Base.Global.Traduci("Inserire i valori necessari a creare il movimento di lavorazione", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False)
            ComboDaVar.ToolTip = Msg_VarOrig
            ComboAVar.ToolTip = Msg_VarDest
            TxtRifOrd.ToolTip = Msg_NOrd
            TxtRifOrdFor.ToolTip = ClsB_Base.Global.Traduci("Ordine passivo o di lavorazione successiva", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) & vbCrLf & Msg_NOrd

        End If

        PanelSel.Visibility = Visibility.Visible
        ' On a handheld device, quick entry starts at once after loading, so the user is prompted
        ' without touching the form.
        If ClsB_Base.Global.APPLICATION_ISPDA = True Then
            Call InserVeloce()
        End If

    End Sub
    ''' <summary>
    ''' Builds the help legend from the fixed first lines plus the translated source-variant and
    ''' order-number hints; the destination-variant hint appears only as a tooltip.
    ''' </summary>
    Sub VisuaLegenda()

        LabelLegenda.Text = ""
        LabelLegenda.Text = "Questa funzione : " & vbCrLf
        LabelLegenda.Text = LabelLegenda.Text & "- crea un movimento di avanzamento ciclo ( scarica Origine e carica Prodotta )" & vbCrLf
        LabelLegenda.Text = LabelLegenda.Text & "- " & Msg_VarOrig & vbCrLf
        LabelLegenda.Text = LabelLegenda.Text & "- " & Msg_NOrd & vbCrLf

    End Sub
    ''' <summary>
    ''' Adds a Funzioni menu whose single item starts the quick-entry loop.
    ''' </summary>
    Sub CreaBarraMenu()

        Dim A_View As Boolean = True

        '***************
        ' Funzioni
        '***************
        Dim MenuFunction As System.Windows.Controls.MenuItem
        MenuFunction = ClsB_Base.GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        MenuFunction.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Inserimento Veloce", New System.Windows.RoutedEventHandler(AddressOf InserVeloce), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))

        UC_MenuBar.AddMenu(MenuFunction)

    End Sub

    '*******************************************
    ' Verifica ammissibilita e lancio operazione
    '*******************************************
    Public Sub FGo()

        Try

            If Not ClsB_Base.Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Execute) Then
                ClsB_Base.Global.Messaggio("Utente non abilitato a questa operazione", "", True, False, False)
                Exit Sub
            End If

            Dim CausMagaz As String

            Dim QtaDelta As Single
            Dim QtaDelta_TC As String
            Dim Qta1 As GEA_Quantita
            Dim MagaOrig As String
            Dim Cod As String

            Dim TB As String

            Dim CodCommessa As String
            Dim VarOrig As String
            Dim VarDest As String
            Dim NOrd As Long
            Dim NOrdF As Long
            Dim Lotto As String

            CausMagaz = ClsB_Base.Form.GetComboBox_Value(ComboCausale, True)

            QtaDelta = ClsB_Base.Global.Conv(UC_QtaProd.Quantita.Qta, VariantType.Single, "")
            QtaDelta_TC = ClsB_Base.Global.Conv(UC_QtaProd.Quantita.Qta_TC, VariantType.String, "")
            ' The quantity passes on both the numeric value and the sizes/colours text read from
            ' the quantity control.
            Qta1 = New GEA_Quantita
            Qta1.Qta = QtaDelta
            Qta1.Qta_TC = QtaDelta_TC

            MagaOrig = ClsB_Base.Global.Conv(LinkTableMagaz.TxtCod.Text, VariantType.String, "")
            Cod = ClsB_Base.Global.Conv(LinkTableArticolo.TxtCod.Text, VariantType.String, "")


            CodCommessa = ClsB_Base.Form.GetComboBox_Value(ComboProgetto, True)
            VarOrig = ClsB_Base.Form.GetComboBox_Value(ComboDaVar, True)
            VarDest = ClsB_Base.Form.GetComboBox_Value(ComboAVar, True)

            NOrd = CType(ClsB_Base.Global.Conv(TxtRifOrd.Text, VariantType.Long, ""), Long)
            NOrdF = CType(ClsB_Base.Global.Conv(TxtRifOrdFor.Text, VariantType.Long, ""), Long)

            Lotto = CType(ClsB_Base.Global.Conv(TxtLotto.Text, VariantType.String, ""), String)


            If MagaOrig = "" Then
                ClsB_Base.Global.Messaggio("Inserire il magazzino", "", True, False, False)
                Exit Sub
            End If
            If Cod = "" Then
                ClsB_Base.Global.Messaggio("Inserire l'articolo", "", True, False, False)
                Exit Sub
            End If
            If QtaDelta = 0 Then
                ClsB_Base.Global.Messaggio("Inserire la Quantità prodotta", "", True, False, False)
                Exit Sub
            End If

            ' With sizes and colours handled through the composite code (10+4+4), a code of 10
            ' characters or fewer is treated as the parent. If that parent has sizes or colours
            ' defined, the movement is refused, because production must name the child codes. A
            ' longer child code, for example 18 characters, skips this check.
            If Gea.GetGBL_TAGLIECOLORI = True And Gea.GetGBL_TAGLIECOLORI_COD1044 = True Then
                If Len(Cod) <= 10 Then
                    Dim Mg As MagaRead
                    Mg = New MagaRead(Cod, "*", ClsB_Base.Global.GlobalLanguage.Italiano)
                    If ClsB_Base.Global.Conv(Mg.TC_Taglie, VariantType.String, "") <> "" Or ClsB_Base.Global.Conv(Mg.TC_Colori, VariantType.String, "") <> "" Then
                        Dim mymsg As String = ""
                        mymsg = mymsg & ClsB_Base.Global.Traduci("Attenzione !!", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) & " "
                        mymsg = mymsg & ClsB_Base.Global.Conv(Cod, VariantType.String, "") & " "
                        mymsg = mymsg & ClsB_Base.Global.Traduci("prevede una gestione di taglie e colori su griglia", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) & vbCrLf

                        mymsg = mymsg & ClsB_Base.Global.Traduci("La gestione della produzione con codice conposto (10+4+4) necessita che siano riportati i codici figli", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) & vbCrLf
                        ClsB_Base.Global.Messaggio(mymsg, "", True, False, False)
                        Exit Sub
                    End If
                End If
            End If

            TB = ""
            TB = TB & ClsB_Base.Global.Traduci("Questo comando genera un movimento di magazzino", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) & vbCrLf
            TB = TB & ClsB_Base.Global.Traduci("Si vuole procedere ?", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) & vbCrLf

            ' The second button, No, is the default, and only an explicit Yes goes on to create
            ' the movement.
            If ClsB_Base.GlobalF35.Wpf_MessageBox(TB, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, CType(System.Windows.Forms.MessageBoxDefaultButton.Button2, MessageBoxResult), False, False) <> System.Windows.Forms.DialogResult.Yes Then
                Exit Sub
            End If

            Dim NRegAvanziCiclo As Long = 0


            ' The order state combos are passed as their displayed text, while the order numbers
            ' have already been converted to Long.
            NRegAvanziCiclo = Gea.Produzione_CreaLavorazione(ClsB_Base.Global.Conv(DateTimeDataMov.DateValue, VariantType.Date, ""), MagaOrig, CausMagaz, Cod, _
                                            Qta1, VarOrig, VarDest, CodCommessa, NOrd, ClsB_Base.Global.Conv(ComboStatoOrd.Text, VariantType.String, ""), NOrdF, ClsB_Base.Global.Conv(ComboStatoOrdFor.Text, VariantType.String, ""), Lotto)
            ' The success message is shown only when the returned registration number is positive;
            ' any other result gives no message.
            If NRegAvanziCiclo > 0 Then
                Call ClsB_Base.Global.Messaggio("Operazione eseguita correttamente", "", True, False, False)
            End If

        Catch ex As Exception
            Dim Errore As ClsB_Base.Errore
            Errore = New ClsB_Base.Errore
            Errore.ManagedInternalError("", Me.GetType.ToString, ErrInt.DbInsertFailed, "Movimento non generato" & vbCrLf & ex.Message, Nothing, False)

        End Try


    End Sub


    '********************************************************
    '******************* EVENTI SU COMMANDS *****************
    '********************************************************
    Private Sub BtnConfirm_Esegui_Click(sender As Object, e As RoutedEventArgs) Handles BtnConfirm_Esegui.Click

        Call FGo()

    End Sub
    ''' <summary>
    ''' Handler for the article link table's code change; the code and row it receives are not used,
    ''' because the refresh reads the code from the text box.
    ''' </summary>
    Sub CodArtChanged(ByVal Cod As String, ByVal DR As DataRow)

        Call SettaQtaTaglieColori()

    End Sub
    Sub SettaQtaTaglieColori()
        Dim Cod As String = ClsB_Base.Global.Conv(LinkTableArticolo.TxtCod.Text, VariantType.String, "")
        ' Sets up the quantity control again for the current article code, so its sizes/colours
        ' handling follows that article.
        UC_QtaProd.SetControl("Quant. Prodotta", False, Cod, "", "")
    End Sub

    ''' <summary>
    ''' Repeats a prompt sequence of article, quantity and phase/variant, fills the form from the
    ''' answers and calls FGo, which checks the input again and asks for confirmation each time. A
    ''' blank answer to any prompt ends the whole loop, and fields already filled in that round are
    ''' left as they are.
    ''' </summary>
    Sub InserVeloce()
        Do
            '********************** articolo
            Dim Cod As String = ""
            Cod = ClsB_Base.GlobalF35.Wpf_InputBox("Inserire il codice del prodotto o il codice a barre", "", Cod, False)
            If Cod = "" Then Exit Sub
            LinkTableArticolo.TxtCod.Text = Cod

            '************************** quantità prodotta
            Dim Qta As String = ""
            Qta = ClsB_Base.GlobalF35.Wpf_InputBox("Inserire la quantità", "", Qta, False)
            If Qta = "" Then Exit Sub
            Dim Q1 As GEA_Quantita
            Q1 = New GEA_Quantita
            ' The numeric value and the raw typed text are both passed to GEAQTA_SetQta, which
            ' builds the quantity object shown by the control.
            Q1 = Gea.GEAQTA_SetQta(Q1, ClsB_Base.Global.Conv(Qta, VariantType.Single, ""), Qta)
            UC_QtaProd.Quantita = Q1

            Dim Cicloris As String = ""
            Dim Ciclo As String = ""
            Dim M As Maga
            ' Keeps asking for the phase until the article has a previous cycle for it. The Maga
            ' object is rebuilt from the article code on each attempt, and an empty previous cycle
            ' means the phase is not linked to the article.
            Do
                Ciclo = ClsB_Base.GlobalF35.Wpf_InputBox("Inserire il codice Fase/Variante prodotta", "", Ciclo, False)
                If Ciclo = "" Then Exit Sub
                Ciclo = UCase(Ciclo)
                M = New Maga(LinkTableArticolo.TxtCod.Text, True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                Cicloris = M.CicliLavorazione_Precedente(Ciclo)
                If Cicloris = "" Then
                    ClsB_Base.Global.Messaggio("Lavorazione non associata all'articolo", "", True, False, False)
                Else
                    ' When the entered phase is the article's last cycle, the destination is
                    ' cleared, which the form's hint treats as the finished product.
                    If UCase(ClsB_Base.Global.Conv(M.CicliLavorazione_Ultimo, VariantType.String, "")) = UCase(ClsB_Base.Global.Conv(Ciclo, VariantType.String, "")) Then Ciclo = ""
                    Exit Do
                End If
            Loop


            ' The previous cycle becomes the source variant and the entered phase becomes the
            ' produced variant, and both are written into the combos that FGo reads.
            ClsB_Base.Global.BindControl(ClsB_Base.Global.GlobalIOMode.SetControl, Cicloris, ComboDaVar, 0, "", "")
            ClsB_Base.Global.BindControl(ClsB_Base.Global.GlobalIOMode.SetControl, Ciclo, ComboAVar, 0, "", "")


            Call FGo()

        Loop


    End Sub

End Class
