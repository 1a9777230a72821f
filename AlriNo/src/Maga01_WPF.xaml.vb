' Article editing window: the constructor or SetUpdate fixes the article key and whether the
' record is new, and the Loaded handler fills combos, link tables and multimedia fields and shows
' or hides optional panels by configuration flags before CaricaControlli reads the record into the
' controls. Two list views, bill-of-materials rows and processing cycles, send row clicks and key
' actions into matching KeyManagement methods. Those methods edit ClsObj's current row in a modal
' child window and write the result back into ClsObj's row collection. KeyCod and IsInsert must be
' set before the window loads, because Loaded passes IsInsert to the menu bar and uses it to lock
' the key panel.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports ClsB_Base
Imports ClsB_Base.Static_Class
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor

Partial Public Class ArticleEditWindow
    Inherits System.Windows.Window

    Private AssociaControlli_Read_DistintaBases As Integer = 0
    Private AssociaControlli_Read_CicliLavoraziones As Integer = 0
    Private WMsgFileNotFound As String = "I file immagini/Schede tecniche devono essere depositati nella cartella bin\DATI\Archivio\MAGA\IMMAGINI (o \SchedeTecniche) con nome [CODICEARTICOLO].jpg "

    ''' <summary>
    ''' Only stores the key and the insert mode. Every control is filled later by the Loaded
    ''' handler, so both values must be in place before the window is shown.
    ''' </summary>
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        ' Necessaria per la finestra di progettazione.
        InitializeComponent()

        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub

    ''' <summary>
    ''' Points an already built window at another article and reloads its controls here directly,
    ''' without waiting for Loaded. The window loses its title bar and the menu bar's close is
    ''' disabled, so this form of use runs without normal window chrome.
    ''' </summary>
    Public Sub SetUpdate(ByVal iKeyCod As String)
        KeyCod = iKeyCod
        IsInsert = False
        PanelKey.IsEnabled = False
        ' Example: SetUpdate("") ends with IsInsert True and the key panel editable, while
        ' SetUpdate("A1") leaves the key panel locked and the record in update mode.
        If Conv(iKeyCod, VariantType.String, "") = "" Then
            IsInsert = True
            PanelKey.IsEnabled = True
        End If
        UC_MenuBar.DisableClose = True
        Me.WindowStyle = System.Windows.WindowStyle.None

        CaricaControlli()
    End Sub

    ''' <summary>
    ''' The key controls are read before the remaining controls, and both passes use
    ''' GlobalIOMode.Read.
    ''' </summary>
    Sub CaricaControlli()
        ' . Associa Controlli che individuano la Chiave
        AssociaControlliKey(GlobalIOMode.Read)
        ' . Associa Controlli 
        AssociaControlli(GlobalIOMode.Read, True)
    End Sub

    Private Sub MAGA01_WPF_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    End Sub

    Private Sub MAGA01_WPF_Deactivated(sender As Object, e As EventArgs) Handles Me.Deactivated
        If UC_MenuBar.DisableClose = True Then
        End If
    End Sub

    Private Sub MAGA01_WPF_Loaded(ByVal sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The window is made almost transparent while dozens of controls are configured, then
        ' restored to full opacity as the last step of this handler.
        Me.Opacity = 0.05
        ClsB_Base.GlobalF35.SetWindow(Me, "Gestione Articoli", True, True)

        Call VerificaCodiceIdentificazione(False)
        ' The menu bar gets the insert mode and a Maga object built with empty and Nothing
        ' arguments.
        UC_MenuBar.SetControl(IsInsert, New LormeTo.Maga("", False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing), False, Nothing, False, False, False, False)

        ' Menu bar actions (save, exit, delete, print) are routed to this window's handlers. They
        ' are attached here and not in the constructor, so they exist only once the window has
        ' loaded.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        ' Each list view raises two events: a click on a row opens it for editing, and the
        ' keyboard row actions carry the requested function and the row.
        AddHandler UC_ListWiewDistintaBase.Selection_Click_NRiga, AddressOf LV_Selection_Click_NDistinta
        AddHandler UC_ListWiewDistintaBase.Row_KeyManagement, AddressOf ListView_Distinta_KeyManagement

        AddHandler UC_ListWiewCicli.Selection_Click_NRiga, AddressOf LV_Selection_Click_NCicli
        AddHandler UC_ListWiewCicli.Row_KeyManagement, AddressOf ListView_Cicli_KeyManagement

        Call CreaBarraMenu()

        AddHandler UC_PrezzoAcquisto.TotChanged, AddressOf PrAcqChanged
        AddHandler UC_PrezzoVendita.TotChanged, AddressOf PrVenChanged


        ' ........ SET ComboBox
        LormeTo.Gea.SetComboBox_TipoArt(ComboTipoArt)
        LormeTo.Gea.SetComboBox_Famiglia(ComboFamiglia)
        LormeTo.Gea.SetComboBox_Categoria(ComboCategoria, "")
        LormeTo.Gea.SetComboBox_GRMERCEOLOGICO(ComboGrMerceologico)
        LormeTo.Gea.SetComboBox_UnMis(ComboBoxUnMis)
        LormeTo.Gea.SetComboBox_UnMis(ComboBoxUnMis2)
        LormeTo.Gea.SetComboBox_Reparto(ComboReparto)
        LormeTo.Gea.SetComboBox_BILANCE(ComboBilancia)
        LormeTo.Gea.SetComboBox_IMBALLO(ComboImballo)

        ' ........ Setta i PREZZI
        If LormeTo.Gea.VisualizzaPrezziVendita() = False Then
            UC_PrezzoVendita.Visibility = Visibility.Hidden
        End If
        If LormeTo.Gea.VisualizzaPrezziAcquisto() = False Then
            UC_PrezzoAcquisto.Visibility = Visibility.Hidden
        End If
        LormeTo.Gea.SetComboBox_Esenzione(ComboEsenz)

        ' ........ Collega i LinkTable
        GarroNor.ALRINO.SetLinkTables(LinkTableForn, GEA_SetLinkTable.Anag, "Fornitore Abituale", "", True, True, False)
        GarroNor.ALRINO.SetLinkTables(LinkTableContrVen, GEA_SetLinkTable.Contropartita, "Contropartita Vendite", "", True, True, False)
        GarroNor.ALRINO.SetLinkTables(LinkTableContrAcq, GEA_SetLinkTable.Contropartita, "Contropartita Acquisti", "", True, True, False)
        GarroNor.ALRINO.SetLinkTables(LinkTableContrLav, GEA_SetLinkTable.Contropartita, "Contropartita Lavorazioni", "", True, True, False)

        ' . MULTIMEDIALE
        SuperTextMultimedia1.SetControl(UCWPF_SuperText.TypeOfText.File, "Documentazione Articolo", GlobalFileType.All, Nothing)
        SuperTextMultimedia2.SetControl(UCWPF_SuperText.TypeOfText.File, "Documentazione Articolo", GlobalFileType.All, Nothing)
        SuperTextMultimedia3.SetControl(UCWPF_SuperText.TypeOfText.File, "Documentazione Articolo", GlobalFileType.All, Nothing)

        LormeTo.Gea.SetComboBox_Variante(ComboPPROD_DALRIVIK)
        GarroNor.ALRINO.SetLinkTables(LinkTablePPROD_TERZISTA, GEA_SetLinkTable.Anag, "Terzista Assemblaggio", "", True, True, False)
        GarroNor.ALRINO.SetLinkTables(LinkTableDeriv_Cod, GEA_SetLinkTable.Magaz, "Codice Prodotto di Derivazione", "", True, True, False)
        LormeTo.Gea.SetComboBox_Variante(ComboDeriv_Variante)

        ' 19/04/2021 Rendo visibili i pannelli in base alla configurazione
        If GBL_DISTINTABASE = False Then
            PanelDistinta.Visibility = Visibility.Collapsed
        Else
            Dim fileIcona As String = APPLICATION_PATH + "\QuaroBex.png"
            If ClsB_Base.IO.IOExist(fileIcona) Then
                Dim Img_Copy As Image = Wpf_CreaImagine(fileIcona, 32, 32)
                ClsB_Base.GlobalF35.ShowImageToButton(Img_Copy, BtnCaricaTreeViewDB)
            End If
            BtnCaricaTreeViewDB.ToolTip = ClsB_Base.Global.Traduci("Mostra l'albero della distinta base con tutti i componenti ai diversi livelli. Questa operazione potrebbe durare alcuni secondi.", GlobalLanguage.Current, True, True, False)
        End If

        ' The cycles panel is tied to GBL_VARIANTI.
        If GBL_VARIANTI = False Then
            PanelCicli.Visibility = Visibility.Collapsed
        End If

        If GBL_TAGLIECOLORI = True Then
            SetComboBox_Stagione(ComboBoxTC_Stagione)
            SetComboBox_Linea(ComboBoxTC_Linea)
            SetComboBox_TaglieColori(ComboBoxTC_Taglie, "T")
            SetComboBox_TaglieColori(ComboBoxTC_Colori, "C")
        Else
            PanelTC.Visibility = Visibility.Collapsed
        End If

        If GBL_GRANDE_DISTRIBUZIONE = True Then
            Gea.SetComboBox_GRMERCEOLOGICO(ComboDipartimento)
            SetComboBox_GD_SUBDIPARTIMENTO(ComboSubDipartimento)
        Else
            PanelGDO.Visibility = Visibility.Collapsed
        End If

        ' Each custom field label keeps its design-time text unless a non-empty caption is
        ' configured for it.
        If GBL_MAJOLLY1 <> "" Then       ' 06/01/2020
            LabelANJolly1.Text = GBL_MAJOLLY1
        End If
        If GBL_MAJOLLY2 <> "" Then
            LabelANJolly2.Text = GBL_MAJOLLY2
        End If
        If GBL_MAJOLLY3 <> "" Then
            LabelANJolly3.Text = GBL_MAJOLLY3
        End If
        If GBL_MAJOLLY4 <> "" Then
            LabelANJolly4.Text = GBL_MAJOLLY4
        End If
        If GBL_MAJOLLY5 <> "" Then
            LabelANJolly5.Text = GBL_MAJOLLY5
        End If
        If GBL_MAJOLLY6 <> "" Then
            LabelANJolly6.Text = GBL_MAJOLLY6
        End If
        If GBL_MAJOLLY7 <> "" Then
            LabelANJolly7.Text = GBL_MAJOLLY7
        End If
        If GBL_MAJOLLY8 <> "" Then
            LabelANJolly8.Text = GBL_MAJOLLY8
        End If
        If GBL_MAJOLLY9 <> "" Then
            LabelANJolly9.Text = GBL_MAJOLLY9
        End If
        If GBL_MAJOLLY10 <> "" Then
            LabelANJolly10.Text = GBL_MAJOLLY10
        End If

        If GetGBL_MSG_TOOLTIP_SHOW() = True Then
            UC_ListWiewDistintaBase.ToolTip = "Elenco dei componenti necessari alla produzione"
            UC_ListWiewCicli.ToolTip = "Elenco delle lavorazioni che devono essere eseguite nel processo di produzione"
        End If

        ' Record data is read only after every combo, link table and panel has been set up.
        Call CaricaControlli()

        ' ........ Set Controlli
        If IsInsert = False Then PanelKey.IsEnabled = False ' Set

        ' Write permission is checked against this window's Name. Without it only the OK button is
        ' hidden.
        If ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.Write) = False Then
            btnOk.Visibility = Visibility.Hidden
        End If

        Me.Opacity = 1
    End Sub

    ' . EVENT DISTINTA BASE 
    Public Sub LV_Selection_Click_NDistinta(ByVal NRiga As Integer)
        If ClsObj.ListView_Row_EventRowClickEnabled = False Then Exit Sub
        ClsObj.ListView_Row_EventRowClickEnabled = False
        ListView_Distinta_KeyManagement(GlobalManagementFunction.Edit, NRiga)
        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub

    ''' <summary>
    ''' Riga is the row index as a string. Add resets the current row to defaults. Edit on an
    ''' existing index loads that row, while an index past the end falls back to defaults like Add.
    ''' Delete skips the dialog. After the dialog, Load_WpfListView_RowManagement applies Funct to
    ''' the list with the current row, and a cancelled Add gets a second GetReadToComplete pass.
    ''' </summary>
    Public Sub ListView_Distinta_KeyManagement(ByVal Funct As GlobalManagementFunction, ByVal Riga As String)
        Try

            If (Not ClsObj Is Nothing) Then
                Select Case Funct
                    Case GlobalManagementFunction.Add
                        ClsObj.DistintaBase_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.DistintaBase_Current)
                End Select
                ' ........
                Dim ShowForm As Boolean = False
                Dim FunctGetReadToComplete As Boolean = False
                ' Only a genuine Edit is marked to complete. On cancel it leaves the method, so
                ' the list stays untouched.
                If Funct = GlobalManagementFunction.Edit Then FunctGetReadToComplete = True ' Devi Completare
                Select Case Funct
                    Case GlobalManagementFunction.Add, GlobalManagementFunction.Edit
                        ' Example: with 3 rows, a click on row "5" gives 5 > 3, so the row starts
                        ' from defaults and a cancel does not exit early.
                        If Conv(Riga, VariantType.Integer, "") > ClsObj.DistintaBases.Count Then ' provo a premere in un rigo vuoto
                            ClsObj.DistintaBase_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.DistintaBase_Current)
                            FunctGetReadToComplete = False
                        ElseIf Funct = GlobalManagementFunction.Edit Then
                            ClsObj.DistintaBase_Current = ClsObj.DistintaBases(Conv(Riga, VariantType.Integer, ""))
                        End If

                        Me.Opacity = 0.5
                        Dim fWin As New BomItemEditWindow
                        fWin.Riga = ClsObj.DistintaBase_Current
                        fWin.Owner = Me
                        ' ShowDialog returns a nullable Boolean. If treats both False and Nothing
                        ' as a cancel.
                        If fWin.ShowDialog Then
                            ClsObj.DistintaBase_Current = fWin.Riga
                        Else
                            ' A cancelled Add still reaches the row management calls below, with
                            ' the defaulted current row.
                            ShowForm = True
                            If FunctGetReadToComplete Then
                                Me.Opacity = 1
                                Exit Sub
                            End If
                        End If
                        Me.Opacity = 1
                    Case GlobalManagementFunction.Delete

                End Select
                ' ........
                ClsObj.DistintaBases = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.DistintaBases, ClsObj.DistintaBase_Current)
                If ShowForm Then
                    ClsObj.DistintaBases = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.GetReadToComplete, Riga, ClsObj.DistintaBases, ClsObj.DistintaBase_Current)
                End If

                ' The list view is redrawn from ClsObj after every path that reaches here,
                ' including Delete.
                ClsObj.RefreshListView_Distinta(True, False)
            End If
        Catch ex As System.Exception
            ' Opacity is restored so that an error raised while the editor is open does not leave
            ' the window dimmed.
            Me.Opacity = 1
            Messaggio(ex.Message)
        End Try

    End Sub

    ' . EVENT CICLI
    Public Sub LV_Selection_Click_NCicli(ByVal NRiga As Integer)
        If ClsObj.ListView_Row_EventRowClickEnabled = False Then Exit Sub
        ClsObj.ListView_Row_EventRowClickEnabled = False
        ListView_Cicli_KeyManagement(GlobalManagementFunction.Edit, NRiga)
        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub

    ''' <summary>
    ''' Mirrors ListView_Distinta_KeyManagement step for step, using CicliLavoraziones,
    ''' CicliLavorazione_Current and CicliLavorazioneWindow, with the same outcomes on Add, Edit,
    ''' empty-row click, cancel and Delete.
    ''' </summary>
    Public Sub ListView_Cicli_KeyManagement(ByVal Funct As GlobalManagementFunction, ByVal Riga As String)
        Try

            If (Not ClsObj Is Nothing) Then
                Select Case Funct
                    Case GlobalManagementFunction.Add
                        ClsObj.CicliLavorazione_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.CicliLavorazione_Current)
                End Select
                ' ........
                Dim ShowForm As Boolean = False
                Dim FunctGetReadToComplete As Boolean = False
                If Funct = GlobalManagementFunction.Edit Then FunctGetReadToComplete = True ' Devi Completare
                Select Case Funct
                    Case GlobalManagementFunction.Add, GlobalManagementFunction.Edit
                        ' Example: with 2 cycle rows, Riga "3" exceeds the count, so a new default
                        ' row is edited and a cancel does not exit early.
                        If Conv(Riga, VariantType.Integer, "") > ClsObj.CicliLavoraziones.Count Then ' provo a premere in un rigo vuoto
                            ClsObj.CicliLavorazione_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.CicliLavorazione_Current)
                            FunctGetReadToComplete = False
                        ElseIf Funct = GlobalManagementFunction.Edit Then
                            ClsObj.CicliLavorazione_Current = ClsObj.CicliLavoraziones(Conv(Riga, VariantType.Integer, ""))
                        End If

                        Me.Opacity = 0.5
                        Dim fWin As New CicliLavorazioneWindow
                        fWin.Riga = ClsObj.CicliLavorazione_Current
                        fWin.Owner = Me
                        ' On confirm the edited row replaces the current row. On cancel, Edit
                        ' exits, while Add goes on to the two management calls.
                        If fWin.ShowDialog Then
                            ClsObj.CicliLavorazione_Current = fWin.Riga
                        Else
                            ShowForm = True
                            If FunctGetReadToComplete Then
                                Me.Opacity = 1
                                Exit Sub
                            End If
                        End If
                        Me.Opacity = 1
                    Case GlobalManagementFunction.Delete

                End Select
                ' ........
                ClsObj.CicliLavoraziones = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.CicliLavoraziones, ClsObj.CicliLavorazione_Current)
                If ShowForm Then
                    ' The extra GetReadToComplete pass runs only after a cancelled dialog that did
                    ' not exit early.
                    ClsObj.CicliLavoraziones = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.GetReadToComplete, Riga, ClsObj.CicliLavoraziones, ClsObj.CicliLavorazione_Current)
                End If

                ClsObj.RefreshListView_Cicli(True, False)
            End If
        Catch ex As System.Exception
            ' Any failure is reported as a message and does not propagate to the list view that
            ' raised the event.
            Me.Opacity = 1
            Messaggio(ex.Message)
        End Try

    End Sub

    ''' <summary>Fills the combo with the sub-departments (table TA_GD_SUBDIPARTIMENTO), as Gea fills the departments.</summary>
    Private Sub SetComboBox_GD_SUBDIPARTIMENTO(ByVal CB As Object)
        Form.SetComboBox_Table(CB, "TA_GD_SUBDIPARTIMENTO", "TA_DESCRI", "TA_COD")
    End Sub

End Class
