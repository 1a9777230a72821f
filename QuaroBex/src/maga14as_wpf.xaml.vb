' Collects a warehouse, an article, a produced quantity, an optional subcontractor, a project,
' order numbers and a lot, and turns them into one assembly stock movement through
' Gea.Produzione_CreaAssemblaggio. The Loaded handler fills the combos, link tables and defaults.
' The confirm button and the menu bar's FGo event both lead into FGo, which validates the input,
' asks for confirmation and creates the movement. CreaLottiDaDDT and InserVeloce reuse FGo in
' batch: they write the article code into LinkTableArticolo and the quantity into UC_QtaProd, then
' call FGo(True), so the window's controls are the state shared between them. After an interactive
' desktop run with lots enabled and a lot given, ProductionLotWindow opens on the lot that was
' generated.
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo

''' <summary>
''' Interaction logic for maga14as_wpf.xaml
''' </summary>
Partial Public Class ProductionAssemblyWindow
  Inherits Window

  ''' <summary>
  ''' Shared text that serves as the tooltip of both order fields and is appended to the legend on
  ''' every change of production type.
  ''' </summary>
  Dim Msg_NOrd As String = Traduci("se indicato il n.ordine inserisce la quantità come merce da consegnare")
  '------------------------------------------------------------
  Public Sub New()
    Me.InitializeComponent()

    UC_MenuBar.Loading_HideControls()

    ' The panel stays hidden while Loaded fills the controls and is made visible again at the end
    ' of Loaded.
    PanelSel.Visibility = Visibility.Hidden
  End Sub
  '----------------------------------------------------------
  Private Sub MAGA14AS_WPF_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
    GlobalF35.SetWindow(Me, "Produzione, Assemblaggio", True, True)
    GeaForm.VerificaCodiceIdentificazione(False)
    VENDOR_SITE_HELP_PAGETOVIEW = "MAGA14"

    ' On a PDA the window is a fixed 640x480 normal window with both scrollbars of ScrollViewer1
    ' disabled.
    If APPLICATION_ISPDA Then
      WindowState = System.Windows.WindowState.Normal
      Me.Height = 640
      Me.Width = 480
      ScrollViewer1.HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled
      ScrollViewer1.VerticalScrollBarVisibility = ScrollBarVisibility.Disabled
    End If

    UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Search,
                          Nothing, "")
    ' The menu bar's FGo event is wired to the same FGo that the confirm button calls, so
    ' searching from the menu bar runs the full interactive path, including the confirmation
    ' dialog.
    AddHandler UC_MenuBar.FGo, AddressOf Me.FGo

    ' Sets up the quantity control for the article currently shown; the handler added next repeats
    ' this each time the article code changes.
    SettaQtaTaglieColori()

    AddHandler LinkTableArticolo.CodChanged, AddressOf CodArtChanged
    ' FGo and ComboBoxTipoEstr_SelectionChanged compare these two item texts literally, so any
    ' change to a text here must be made there as well.
    ComboBoxTipoEstr.Items.Clear()
    ComboBoxTipoEstr.Items.Add("Assemblaggio (1' Livello)")
    ComboBoxTipoEstr.Items.Add("Rientro materiale da Terzista (Assemblaggio 1'Livello)")
    ComboBoxTipoEstr.SelectedIndex = 0

    If APPLICATION_ISPDA Then
      ' The PDA branch and the desktop branch pass the same arguments except the last flag.
      ALRINO.SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino", Gea.GBL_MAGAZ, True, True, True)
      ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz, "", "", True, True, True)
    Else
      ALRINO.SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino", Gea.GBL_MAGAZ, True, True, False)
      ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz, "", "", True, True, False)
    End If

    Gea.SetComboBox_CausaleMagaz(ComboCausale)
    ' The default reason is the processing reason from Gea.GetGBL_CAUSALI_LAVORAZIONE.
    Form.SetComboBox_Value(ComboCausale, Gea.GetGBL_CAUSALI_LAVORAZIONE)
    ALRINO.SetLinkTables(LinkTableTerzista, GEA_SetLinkTable.Anag, "Terzista", "", True, True, False)
    Gea.SetComboBox_Progetto(ComboProgetto)
    Gea.SetComboBox_StatoOrdine(ComboStatoOrd)
    Gea.SetComboBox_StatoOrdine(ComboStatoOrdFor)

    '
    TxtLotto.MaxLength = 30
    If Gea.GetGBL_LOTTI Then
      ' With lots enabled the lot defaults to "AS" followed by today's date from ConvD_GGMMAA,
      ' limited to 30 characters; with lots disabled the lot label and field are hidden.
      TxtLotto.Text = "AS" & ConvD_GGMMAA(Now)
    Else
      LabelLotto.Visibility = Visibility.Hidden
      TxtLotto.Visibility = Visibility.Hidden
    End If

    DateTimeDataMov.DateValue = Now

    ' Called directly to build the legend and set the subcontractor field's visibility for the
    ' initial selection; the handler never reads sender or e, so passing Nothing for them is
    ' harmless.
    ComboBoxTipoEstr_SelectionChanged(Me, Nothing)

    CreaBarraMenu()

    If GetGBL_MSG_TOOLTIP_SHOW() Then
      PanelSel.ToolTip = Traduci("Inserire i valori necessari a creare il movimento di assemblaggio")
      TxtRifOrd.ToolTip = Msg_NOrd
      TxtRifOrdFor.ToolTip = Traduci("Ordine passivo o di lavorazione successiva") & vbCrLf &
                             Msg_NOrd
      ComboBoxTipoEstr.ToolTip = Traduci("Esegue le operazioni e i movimenti di magazzino indicati a fondo pagina")
    End If

    '
    PanelSel.Visibility = Visibility.Visible

    ' On a PDA the quick-insert loop starts as soon as the window has loaded.
    If APPLICATION_ISPDA Then InserVeloce()
  End Sub

  '---------------------------------------------------------------------
  Public Sub CreaBarraMenu()
    ' The "Funzioni" menu gets quick insert and component location; the DDT lot generation item is
    ' added only when lots are enabled, since that function needs a lot code.
    Dim miMenu As MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni")
    miMenu.Items.Add(GlobalF35.Wpf_SetMenuItem("Inserimento Veloce", AddressOf InserVeloce))
    If Gea.GetGBL_LOTTI Then
      miMenu.Items.Add(GlobalF35.Wpf_SetMenuItem("Generazione Movimenti e Lotti di Produzione da righe DDT", AddressOf CreaLottiDaDDT))
    End If
    miMenu.Items.Add(GlobalF35.Wpf_SetMenuItem("Ubicazione Componenti", AddressOf Me.SHOW_Ubicazione))
    UC_MenuBar.AddMenu(miMenu)
  End Sub
  '---------------------------------------------------------------------
  Public Sub FGo(Optional ByVal IsRunningWizard As Boolean = False)
    ' All work is inside one Try; any exception, including one raised while creating the movement,
    ' is reported through Errore.ManagedInternalError as a failed insertion, and the caller
    ' carries on.
    Try
      '
      If Not Form.IsFormPermit(Me.Name, "", FormPermit_Verify.Modify) Then
        Messaggio("Utente non abilitato a questa operazione")
        Exit Sub
      End If

      '
      Dim GBL_CAUSALE_MAGAZ As String = Form.GetComboBox_Value(ComboCausale)

      ' The quantity is read from UC_QtaProd both as a Single and as its Qta_TC text and copied
      ' into a new GEA_Quantita; batch callers assign UC_QtaProd.Quantita just before calling, so
      ' this picks up their value.
      Dim QtaProdotta As Single = CType(Conv(UC_QtaProd.Quantita.Qta, VariantType.Single), Single)
      Dim QtaProdotta_TC As String = Conv(UC_QtaProd.Quantita.Qta_TC, VariantType.String)
      Dim GEA_qta As New GEA_Quantita
      GEA_qta.Qta = QtaProdotta
      GEA_qta.Qta_TC = QtaProdotta_TC

      '
      Dim TipoProduzione As String
      Dim GBL_MAGAZ As String

      '
      Dim Cod As String
      Dim COD_TERZ_PRODUZIONE As String

      '
      Dim CodArt As String
      Dim GBL_PROGETTI As String


      Dim NumOrd As Long
      Dim NumOrdFor As Long

      '
      Dim Lotto As String
      Dim NewIdDoc As Long

      '
      TipoProduzione = ComboBoxTipoEstr.SelectedItem

      '
      GBL_MAGAZ = Conv(LinkTableMagaz.TxtCod.Text, VariantType.String)

      '
      Cod = Conv(LinkTableTerzista.TxtCod.Text, VariantType.String)
      COD_TERZ_PRODUZIONE = Cod

      '
      CodArt = Conv(LinkTableArticolo.TxtCod.Text, VariantType.String)
      GBL_PROGETTI = Form.GetComboBox_Value(ComboProgetto)

      '
      NumOrd = CType(Conv(TxtRifOrd.Text, VariantType.Long), Long)
      NumOrdFor = CType(Conv(TxtRifOrdFor.Text, VariantType.Long), Long)
      Lotto = Conv(TxtLotto.Text, VariantType.String)

      '
      If GBL_MAGAZ = "" Then
        Messaggio("Inserire il magazzino")
        Exit Sub
      End If
      If CodArt = "" Then
        Messaggio("Inserire l'articolo")
        Exit Sub
      End If
      If QtaProdotta = 0 Then
        Messaggio("Inserire la Quantità prodotta")
        Exit Sub
      End If
      If ComboBoxTipoEstr.SelectedItem = "Rientro materiale da Terzista (Assemblaggio 1'Livello)" Then
        If COD_TERZ_PRODUZIONE = "" Then
          Messaggio("Inserire il terzista")
          Exit Sub
        End If
      End If

      ' Test Codice Articolo con TC
      If Gea.GetGBL_TAGLIECOLORI And
         Gea.GetGBL_TAGLIECOLORI_COD1044 Then
        ' The size and colour check looks up only codes of 10 characters or fewer. If such an
        ' article has sizes or colours, production must be posted on the composed child codes
        ' (10+4+4), so the method stops; an 18-character composed code skips the lookup.
        If Len(CodArt) <= 10 Then
          Dim MR As New MagaRead(CodArt)
          If Conv(MR.TC_Taglie, VariantType.String) <> "" Or
             Conv(MR.TC_Colori, VariantType.String) <> "" Then
            Dim Msg As String = ""
            Msg = Msg + Traduci("Attenzione !!") + " " +
                  Conv(CodArt, VariantType.String) + " " +
                  Traduci("prevede una gestione di taglie e colori su griglia") +
                  vbCrLf
            Msg &= Traduci("La gestione della produzione con codice conposto (10+4+4) necessita che siano riportati i codici figli") & vbCrLf
            Messaggio(Msg)
            Exit Sub
          End If
        End If
      End If

      '
      Dim okEseg As Boolean = False
      ' In wizard mode the Yes/No confirmation is skipped; in interactive mode the default button
      ' is the second one, so pressing Enter declines.
      If Not IsRunningWizard Then
        Dim Msg As String = ""

        '
        Msg = ""
        Msg &= Traduci("Questo comando genera un movimento di magazzino") & vbCrLf
        Msg &= Traduci("Si vuole procedere ?") & vbCrLf
        If GlobalF35.Wpf_MessageBox(Msg, Me.Title,
                                    System.Windows.Forms.MessageBoxButtons.YesNo,
                                    MessageBoxImage.Question,
                                    System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
          okEseg = True
        End If
      Else
        okEseg = True
      End If

      '
      If Not okEseg Then Exit Sub

      '
      NewIdDoc = Gea.Produzione_CreaAssemblaggio(TipoProduzione, CType(Conv(DateTimeDataMov.DateValue, VariantType.Date), Date),
                                                 GBL_MAGAZ, GBL_CAUSALE_MAGAZ, CodArt,
                                                 GEA_qta,
                                                 COD_TERZ_PRODUZIONE, GBL_PROGETTI,
                                                 NumOrd,
                                                 Conv(ComboStatoOrd.Text, VariantType.String),
                                                 NumOrdFor,
                                                 Conv(ComboStatoOrdFor.Text, VariantType.String),
                                                 Lotto,
                                                 "")
      ' The success message appears only for interactive runs; batch callers show a single message
      ' of their own at the end.
      If NewIdDoc > 0 And Not IsRunningWizard Then Messaggio("Operazione eseguita correttamente")
      ' PDA and wizard runs stop here, so a batch loop is never held up by the lot dialog; only
      ' interactive desktop runs fall through.
      If APPLICATION_ISPDA Or IsRunningWizard Then
      Else
        '
        If TipoProduzione = "Assemblaggio (1' Livello)" Or
           TipoProduzione = "Rientro materiale da Terzista (Assemblaggio 1'Livello)" Then
          If Gea.GetGBL_LOTTI And
             Lotto <> "" Then
            Dim MagazLotti As String = GBL_MAGAZ
            ' When that setting is on, the lot window always opens on the global warehouse rather
            ' than on the warehouse chosen on screen.
            If Gea.GetGBL_LOTTI_SempreGBL_MAGAZ Then MagazLotti = Gea.GetGBL_MAGAZ
            Dim Chiave As New LottiProduzione_Chiave
            Chiave.Magaz = Conv(MagazLotti, VariantType.String)
            Chiave.CodArt = Conv(CodArt, VariantType.String)
            Chiave.Var = Conv("", VariantType.String)
            ' The lot key takes its lot from Gea.Produzione_CreaAssemblaggio_LottoGen, read
            ' after the assembly is created, not from TxtLotto.
            Chiave.Lotto = Conv(Gea.Produzione_CreaAssemblaggio_LottoGen, VariantType.String)

            Dim f As New ProductionLotWindow(Chiave, False)
            f.ShowDialog()
          End If
        End If
      End If
      '
    Catch ex As Exception
      Dim Errore As New Errore
      Errore.ManagedInternalError("", Me.GetType.ToString, ErrInt.DbInsertFailed, "Movimento non generato")
    End Try
  End Sub
  '-----------------------------------------------------------------------------------
  Private Sub BtnConfirm_Esegui_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnConfirm_Esegui.Click
    ' The button always runs the interactive path: confirmation dialog, then the lot window if it
    ' applies.
    FGo()
  End Sub
  '-----------------------------------------------------------
  Private Sub ComboBoxTipoEstr_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxTipoEstr.SelectionChanged
    Dim Selitem As String
    ' The legend is rebuilt from scratch and the subcontractor field is hidden; only the
    ' return-from-subcontractor case shows that field again.
    LabelLegenda.Text = ""
    LinkTableTerzista.Visibility = Visibility.Hidden

    LabelLegenda.Text = "Questa funzione : " & vbCrLf
    '
    Selitem = ComboBoxTipoEstr.SelectedItem
    Select Case Selitem
      Case "Rientro materiale da Terzista (Assemblaggio 1'Livello)"
        '
        LinkTableTerzista.Visibility = Visibility.Visible
        '
        LabelLegenda.Text &= "- crea un movimento di assemblaggio al primo livello presso il terzista (scarica i componenti e carica il prodotto finito)." & vbCrLf
        LabelLegenda.Text &= "- crea un movimento di scarico del prodotto finito presso il terzista e lo carica nel magazzino." & vbCrLf
        LabelLegenda.Text &= "- se indicato il lotto di produzione genera la registrazione del lotto abbinando i componenti ai rispettivi lotti di acquisti." & vbCrLf

      Case "Assemblaggio (1' Livello)"
        '
        LabelLegenda.Text &= "- crea un movimento di assemblaggio al 1'livello (scarica componenti e carica prodotto finito)." & vbCrLf
        LabelLegenda.Text &= "- se indicato il lotto di produzione genera la registrazione del lotto" & vbCrLf
        LabelLegenda.Text &= "  abbinando i componenti ai rispettivi lotti di acquisti." & vbCrLf
      ' Reached when nothing is selected, in which case the user is prompted to choose a
      ' production type.
      Case Else
        '
        GlobalF35.Wpf_MessageBox("Selezionare Tipo Produzione")
    End Select
    '
    LabelLegenda.Text &= "- " & Msg_NOrd & vbCrLf
  End Sub
  '-----------------------------------------------------------
  Public Sub CodArtChanged(Cod As String, DR As DataRow)
    ' The DataRow is not used; only the new code matters, and it is read back from
    ' LinkTableArticolo.
    SettaQtaTaglieColori()
  End Sub
  '-----------------------------------------------------------
  Public Sub SettaQtaTaglieColori()
    ' Passes the article code currently in LinkTableArticolo and the label "Quant. Prodotta" to
    ' UC_QtaProd.SetControl, so the quantity control is always set up for the article on screen.
    Dim CodArt As String

    '
    CodArt = Conv(LinkTableArticolo.TxtCod.Text, VariantType.String)

    '
    UC_QtaProd.SetControl("Quant. Prodotta", False, CodArt, "", "")
  End Sub
  '-----------------------------------------------------------
  Public Sub CreaLottiDaDDT()
    ' Lot generation from DDT needs a lot code; with an empty lot the method stops before changing
    ' any data.
    Dim Lotto As String = Conv(TxtLotto.Text, VariantType.String)

    '
    If Conv(Lotto, VariantType.String) = "" Then
      Messaggio("Indicare il codice del Lotto assemblato")
      Exit Sub
    End If

    '
    Dim LP As New LottiProduzione()
    ' Any lot already present, even one registered only in part, blocks the whole operation, so no
    ' lot is ever generated twice.
    If LP.IsPresent(Lotto) Then
      Messaggio("Il Lotto è già presente, anche se registrato parzialmente questa operazione non può essere utilizzata")
      Exit Sub
    End If

    '
    Try
      '
      Dim Msg As String = ""
      Msg = "Verranno creati Movimenti di Magazzino e Lotti di Produzione della merce già presente su DDT di Vendita" & vbCrLf
      '
      Msg &= Traduci("Questa funzione serve per creare a posteriori i movimenti di lavorazioni") & vbCrLf
      Msg &= Traduci("La creazione non è immediata, prima della reale generazione dei movimenti verrà mostrato l'elenco dei prodotti per cui saranno eseguite le registrazioni, tuttavia si tratta di una funzione piuttosto delicata per cui non si deve procedere oltre se non si è perfettamente a conoscenza del corretto utilizzo") & vbCrLf & vbCrLf
      '
      Msg &= Traduci("Questa funzione modificherà una grossa quantità di dati") & vbCrLf
      Msg &= Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & vbCrLf & vbCrLf
      '
      Msg &= Traduci("Si vuole procedere ?") & vbCrLf
      If GlobalF35.Wpf_MessageBox(Msg, Me.Title,
                                  System.Windows.Forms.MessageBoxButtons.YesNo,
                                  MessageBoxImage.Question,
                                  System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
        ' 
        Dim al_Articoli As Collection = LP.GetArticoliFromDocument(Lotto)
        ' The articles are read from the sale documents linked to the lot, each as a GEA_Quantita;
        ' an empty collection means no document row carries this lot.
        If al_Articoli.Count = 0 Then
          Messaggio("Sui documenti non sono presenti articoli" & vbCrLf &
                    "associati al lotto " & Lotto)
          Exit Sub
        End If

        '
        Dim Titolo As String
        Titolo = ("Articoli presenti su DDT con Lotto " + Conv(Lotto, VariantType.String))
        ' The list is shown for review only. Closing it does not proceed; a second Yes/No
        ' confirmation follows.
        Dim f As New ClsB_BaseUC_Gruppi.ListViewWindow(Titolo)
        f.SetTitolo(Titolo)

        ' Fills the list with one row per collected article, showing its code, description and
        ' quantity.
        CreaLottiDaDDT_CaricaListView(f.ListWiew1, al_Articoli)

        '
        Msg = ""
        Msg &= "Ora verrà mostrato l'elenco degli articoli e le quantità" & vbCrLf
        Msg &= "Verificare che i dati siano corretti e al termine chiudere la finestra" & vbCrLf
        Msg &= "Se i dati sono corretti, per procedere rispondere positivamente alla successiva richiesta di conferma" & vbCrLf
        Messaggio(Msg)

        f.ShowDialog()

        '
        Msg = "Ora è tutto pronto per creare Movimenti di Magazzino e Lotti di Produzione" & vbCrLf
        Msg &= Traduci("Continuare solo se la verifica è stata positiva") & vbCrLf & vbCrLf
        Msg &= Traduci("Si vuole procedere ?") & vbCrLf
        If GlobalF35.Wpf_MessageBox(Msg, Me.Title,
                                    System.Windows.Forms.MessageBoxButtons.YesNo,
                                    MessageBoxImage.Question,
                                    System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
          '
          Me.Cursor = Cursors.Wait
          '
          Dim ObjOut As New GEA_Quantita
          '
          For Each obj In al_Articoli
            '
            ObjOut = CType(obj, GEA_Quantita)
            ' Code and description come from UnMis, which is read here as a multi-column text: row
            ' 1, column 1 is the code and row 1, column 2 is the description.
            Dim CodArt As String = CampoMemoRigaColonna(ObjOut.UnMis, 1, 1)
            Dim DescrArt As String = CampoMemoRigaColonna(ObjOut.UnMis, 1, 2)

            '
            Dim Msg1 As String = Traduci("Elaborazione in corso") & " : " & CodArt & " - " & DescrArt
            LabelEstr_SetText(UC_MenuBar.LabelEstr, Msg1)
            ' DoEvents lets the progress label repaint between articles, since the loop runs on
            ' the UI thread.
            Form.DoEvents()

            '        
            LinkTableArticolo.TxtCod.Text = CodArt
            ' Each article goes through the same controls FGo reads: the code goes into
            ' LinkTableArticolo and the quantity object into UC_QtaProd.
            UC_QtaProd.Quantita = ObjOut
            ' Runs without confirmation and without the lot window. FGo catches its own
            ' exceptions, so one failing article does not stop the loop, and the final success
            ' message still appears.
            FGo(True)


          Next
          '
          LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
          Me.Cursor = Nothing
          '
          Messaggio("Operazione eseguita correttamente")
        End If
      End If
    Catch ex As Exception
      ' Clears the progress text and restores the cursor when an exception escapes, then shows the
      ' exception message.
      LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
      Me.Cursor = Nothing
      Messaggio(ex.Message)
    End Try
  End Sub
  '----------------------------------------------------------------------
  <CLSCompliant(False)>
  Public Sub CreaLottiDaDDT_CaricaListView(ByVal ListView1 As UCWPF_SuperListView,
                                           ByVal al_Articoli As Collection)

    ' Builds three columns: code, description and quantity, with the quantity as Single.
    ListView1.SetControl(Nothing, False, False, "", "")

    ' Colonne
    ListView1.AddColumn("CodArt", 120, "Cod.Articolo", GetType(String),
                        True)
    ListView1.AddColumn("DescrArt", 300, "Articolo", GetType(String),
                        True)
    ListView1.AddColumn("QTA", 90, "Quantità", GetType(Single),
                        True)

    '
    Dim row As DataRow
    Dim ObjOut As New GEA_Quantita
    '
    For Each obj In al_Articoli
      '
      ObjOut = CType(obj, GEA_Quantita)
      Dim CodArt As String = CampoMemoRigaColonna(ObjOut.UnMis, 1, 1)
      Dim DescrArt As String = CampoMemoRigaColonna(ObjOut.UnMis, 1, 2)

      '
      row = ListView1.table.NewRow()
      row("CodArt") = Conv(CodArt, VariantType.String)
      row("DescrArt") = Conv(DescrArt, VariantType.String)
      ' DataRow lookup by name ignores case when no two columns differ only in case, so "Qta"
      ' reaches the column added as "QTA".
      row("Qta") = Conv(ObjOut.Qta, VariantType.Single)
      ListView1.table.Rows.Add(row)
    Next

  End Sub
  '-----------------------------------------------------------------------------------------------------------------------------------------
  Public Sub SHOW_Ubicazione()
    ' The component location grid needs an article code; without one the method stops before the
    ' wait cursor is set.
    Dim CodArt As String

    '
    CodArt = Conv(LinkTableArticolo.TxtCod.Text, VariantType.String)
    If Conv(CodArt, VariantType.String) = "" Then
      Messaggio("Indicare l'articolo da assemblare")
      Exit Sub
    End If

    '
    Me.Cursor = Cursors.Wait

    '
    Dim MR As New Maga(CodArt)
    '
    Dim Titolo As String
    Titolo = "Griglia Ubicazione Componenti"
    Dim f As New ClsB_BaseUC_Gruppi.ListViewWindow(Titolo)
    ' The window is created with the short title, then SetTitolo extends it with the article's
    ' description and code.
    Titolo &= " " & Conv(MR.Descri, VariantType.String) & " (cod." & Conv(MR.Codice, VariantType.String) & ")"
    f.SetTitolo(Titolo)

    MR.UCWPF_SLV_DistintaBaseValorizzata(f.ListWiew1)
    ' The wait cursor stays on while the dialog is open and is set back to the arrow after it
    ' closes.
    f.ShowDialog()

    '
    Me.Cursor = Cursors.Arrow
  End Sub
  '-------------------------------------------------------
  Public Sub InserVeloce()
    '
    Dim Msg As String = ""
    '
    Msg &= "Questa funzione permette di creare velocemente gli assemblaggi chiedendo ripetutamente Codice Articolo e Quantità" & vbCrLf
    '
    Msg &= "Per rendere l'operazione più rapida non verrà dato messaggio di conferma dell'esecuzione se corretta, ma solo segnalazioni di eventuali errori"
    ' The loop repeats code and quantity prompts; an empty answer to either prompt ends it, and
    ' nothing is posted for that pass.
    Messaggio(Msg)
    '
    Do
      '
      Dim CodArt As String = ""
      CodArt = GlobalF35.Wpf_InputBox("Inserire il codice del prodotto o il codice a barre")
      If CodArt = "" Then Exit Do
      '
      LinkTableArticolo.TxtCod.Text = CodArt

      '
      Dim Qta As String = ""
      Qta = GlobalF35.Wpf_InputBox("Inserire la quantità")
      If Qta = "" Then Exit Do
      '
      Dim GEA_Qta As New GEA_Quantita
      ' The quantity text is converted to Single and passed along with its original text to build
      ' the quantity object that FGo will read.
      GEA_Qta = Gea.GEAQTA_SetQta(GEA_Qta, CType(Conv(Qta, VariantType.Single), Single), Qta)
      ' FGo(True) gives no success message, so only its validation messages or error reports
      ' appear between prompts.
      UC_QtaProd.Quantita = GEA_Qta

      '
      FGo(True)

    Loop

  End Sub

End Class
