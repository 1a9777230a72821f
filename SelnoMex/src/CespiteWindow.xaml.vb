' A WPF dialog for viewing, inserting, editing, deleting and printing one fixed-asset record,
' identified by a key code, along with its two row lists: depreciations and variations. The
' constructor only stores the key and the mode. The Loaded handler wires the menu bar and the
' list-row events, prepares the lookup controls, and then loads the record into ClsObj and onto
' the screen through AssociaControlliKey and AssociaControlli in Input mode. Saving runs the same
' two methods in Output mode, and closing depends on their result. Row edits open a child dialog
' and feed the result back through ClsObj's row-management methods, so every handler depends on
' ClsObj already being set.
Imports ClsB_Base.Global
Imports ClsB_Base
Imports System.Windows
Imports System.Windows.Controls

Public Class CespiteWindow

    ''' <summary>
    ''' Record key. In insert mode it is passed to BindControl in both directions with TxtCod; in
    ''' edit mode it is only bound on Input.
    ''' </summary>
    Private KeyCod As String
    ''' <summary>
    ''' True when creating a record. It decides whether the key panel stays enabled, whether the key
    ''' is bound back on save, whether the overwrite warning is shown, and whether printing asks for
    ''' confirmation.
    ''' </summary>
    Private IsInsert As Boolean
    ''' <summary>
    ''' Current asset object, shared by the row handlers, the menu actions and the save path.
    ''' AssociaControlli creates it on Input, and EliminaRecord replaces it.
    ''' </summary>
    Dim ClsObj As LormeTo.Cespite

    ''' <summary>
    ''' Only stores the key and the mode; nothing is read until the Loaded event.
    ''' </summary>
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)

        InitializeComponent()
        Me.KeyCod = iKeyCod
        Me.IsInsert = iIsInsert

    End Sub

    Private Sub PRES01_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ClsB_Base.GlobalF35.SetWindow(Me, "Gestione Cespiti", True, True)

        GarroNor.GeaForm.VerificaCodiceIdentificazione()
        'IMPOSTAZIONE MENUBAR

        UC_MenuBar.SetControl(IsInsert, New LormeTo.Cespite)


        ' Menu-bar Save goes through btnOk_Click, so the window closes only after a successful
        ' save; Exit closes with a negative result.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        '==================================================================
        '       AGGANCIO EVENTI GESTIONE RIGA LISTVIEW
        '==================================================================

        ' AMMORTAMENTI
        AddHandler UC_ListWiew_Ammortamenti.Selection_Click_NRiga, AddressOf LV_Selection_Click_NAmmortamenti
        ' A row click opens the row for editing, and key actions on the list pass their function
        ' code directly.
        AddHandler UC_ListWiew_Ammortamenti.Row_KeyManagement, AddressOf ListView_Ammortamenti_KeyManagement

        ' VARIAZIONI
        AddHandler UC_ListWiew_Variazioni.Selection_Click_NRiga, AddressOf LV_Selection_Click_NVariazioni
        AddHandler UC_ListWiew_Variazioni.Row_KeyManagement, AddressOf ListView_Variazioni_KeyManagement

        CreaBarraMenu()    'Crea la barra menu

        Gea.SetComboBox_CategoriaCespite(ComboCategoria)

        GarroNor.ALRINO.SetLinkTables(LinkTableForn, LormeTo.GEA_SetLinkTable.Anag, "Fornitore")
        GarroNor.ALRINO.SetLinkTables(LinkTableContoCesp, LormeTo.GEA_SetLinkTable.Contropartita, "Conto Cespite")
        GarroNor.ALRINO.SetLinkTables(LinkTableCespRif, LormeTo.GEA_SetLinkTable.Cespiti, "Cespite Padre")

        UC_NumDocAcq.SetControl("Documento")
        UC_NumDocVen.SetControl("Doc./Dism.")

        ' Non-admins never see this panel; admins see it but cannot edit it.
        PanelAmministratore.Visibility = Visibility.Hidden
        If GBLUSER_ADMIN = True Then
            PanelAmministratore.IsEnabled = False
            PanelAmministratore.Visibility = Visibility.Visible
        End If

        '===========================================

        AssociaControlliKey(GlobalIOMode.Input)
        ' Input builds ClsObj. The row handlers and the menu actions all read ClsObj, so this
        ' must run during load.
        AssociaControlli(GlobalIOMode.Input)

        ' In edit mode the key cannot be changed, which matches AssociaControlliKey not binding
        ' the key back on Output.
        If IsInsert = False Then PanelKey.IsEnabled = False
        ' Without write permission the OK button is hidden.
        If Not ClsB_Base.Form.IsFormPermit(Me.Name, "", ClsB_Base.FormPermit_Verify.Scrittura) Then
            btnOk.Visibility = Visibility.Hidden 'S7
        End If
    End Sub

    ''' <summary>
    ''' The flag acts as a re-entry guard, so clicks raised while the row dialog is open are
    ''' ignored. The called handler catches its own exceptions, so the flag is always restored.
    ''' </summary>
    Public Sub LV_Selection_Click_NAmmortamenti(ByVal NRiga As Int32)
        If ClsObj.ListView_Row_EventRowClickEnabled = False Then Exit Sub
        ClsObj.ListView_Row_EventRowClickEnabled = False
        Call ListView_Ammortamenti_KeyManagement(GlobalManagementFunction.Modifica, NRiga)
        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub
    ''' <summary>
    ''' Numeric function values 0 and 1 open AmmortamentoWindow on the current row; any other
    ''' function goes straight to Load_WpfListView_RowManagement. Riga is the row position as text.
    ''' </summary>
    Public Sub ListView_Ammortamenti_KeyManagement(ByVal Funct As ClsB_Base.Global.GlobalManagementFunction, ByVal Riga As String)
        Try
            If ClsObj Is Nothing Then Exit Sub

            Select Case Funct
                Case ClsB_Base.Global.GlobalManagementFunction.Nuovo
                    ClsObj.Ammortamenti_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Ammortamenti_Current)
            End Select

            Dim RefreshObj As Boolean = False
            Dim ModificaEseguita As Boolean = False

            If Funct = ClsB_Base.Global.GlobalManagementFunction.Modifica Then
                ModificaEseguita = True
            End If

            Select Case Funct
                Case 0, 1

                    ' A row past the end is treated as new. For example, with 3 rows, Riga "4"
                    ' gives 4 > 3, so a default row is loaded and ModificaEseguita is cleared so
                    ' that a cancel still updates the list.
                    If Conv(Riga, VariantType.Integer, "") > ClsObj.Ammortamentis.Count Then
                        ClsObj.Ammortamenti_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Ammortamenti_Current)
                        ModificaEseguita = False
                    ElseIf Funct = ClsB_Base.Global.GlobalManagementFunction.Modifica Then
                        ClsObj.Ammortamenti_Current = ClsObj.Ammortamentis.Item(Conv(Riga, VariantType.Integer, ""))
                    End If


                    ' Dims the window while the modal row dialog is open; every path out of this
                    ' block restores full opacity.
                    Me.Opacity = 0.5
                    Dim m_EG_V As New AmmortamentoWindow()  'chiama inseriment orighe

                    m_EG_V.Riga = ClsObj.Ammortamenti_Current
                    m_EG_V.Owner = Me
                    ' On OK the edited row becomes the current row and is then merged into the
                    ' list.
                    If m_EG_V.ShowDialog Then
                        ClsObj.Ammortamenti_Current = m_EG_V.Riga

                    Else
                        ' On cancel of an existing row's edit, the method leaves without touching
                        ' the list. Otherwise the list is updated with Funct and then passed again
                        ' with AggiornaDopoModifica.
                        RefreshObj = True

                        If ModificaEseguita = True Then
                            Me.Opacity = 1
                            Exit Sub
                        End If

                    End If
                    Me.Opacity = 1

            End Select


            ' The list is replaced by the returned collection rather than modified in place.
            ClsObj.Ammortamentis = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.Ammortamentis, ClsObj.Ammortamenti_Current)
            If RefreshObj Then ClsObj.Ammortamentis = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.AggiornaDopoModifica, Riga, ClsObj.Ammortamentis, ClsObj.Ammortamenti_Current)


            ClsObj.RefreshListView_Ammortamenti(, False)

        Catch ex As Exception
            ' Errors are only shown to the user; nothing propagates to the list control.
            GlobalF35.Wpf_MessageBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same guard as the depreciation click, applied to the variations list.
    ''' </summary>
    Public Sub LV_Selection_Click_NVariazioni(ByVal NRiga As Int32)
        If ClsObj.ListView_Row_EventRowClickEnabled = False Then Exit Sub
        ClsObj.ListView_Row_EventRowClickEnabled = False
        Call ListView_Variazioni_KeyManagement(GlobalManagementFunction.Modifica, NRiga)
        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub
    ''' <summary>
    ''' Same flow as ListView_Ammortamenti_KeyManagement, using Variazionis, Variazioni_Current and
    ''' VariazioneWindow.
    ''' </summary>
    Public Sub ListView_Variazioni_KeyManagement(ByVal Funct As ClsB_Base.Global.GlobalManagementFunction, ByVal Riga As String)
        Try
            If ClsObj Is Nothing Then Exit Sub

            Select Case Funct
                Case ClsB_Base.Global.GlobalManagementFunction.Nuovo
                    ClsObj.Variazioni_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Variazioni_Current)
            End Select

            Dim RefreshObj As Boolean = False
            Dim ModificaEseguita As Boolean = False

            If Funct = ClsB_Base.Global.GlobalManagementFunction.Modifica Then
                ModificaEseguita = True
            End If

            Select Case Funct
                Case 0, 1

                    If Conv(Riga, VariantType.Integer, "") > ClsObj.Variazionis.Count Then
                        ClsObj.Variazioni_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Variazioni_Current)
                        ModificaEseguita = False
                    ElseIf Funct = ClsB_Base.Global.GlobalManagementFunction.Modifica Then
                        ClsObj.Variazioni_Current = ClsObj.Variazionis.Item(Conv(Riga, VariantType.Integer, ""))
                    End If


                    Me.Opacity = 0.5
                    Dim m_EG_V As New VariazioneWindow()  'chiama inseriment orighe

                    m_EG_V.Riga = ClsObj.Variazioni_Current
                    m_EG_V.Owner = Me
                    If m_EG_V.ShowDialog Then
                        ClsObj.Variazioni_Current = m_EG_V.Riga

                    Else
                        RefreshObj = True

                        If ModificaEseguita = True Then
                            Me.Opacity = 1
                            Exit Sub
                        End If

                    End If
                    Me.Opacity = 1

            End Select


            ClsObj.Variazionis = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.Variazionis, ClsObj.Variazioni_Current)
            If RefreshObj Then ClsObj.Variazionis = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.AggiornaDopoModifica, Riga, ClsObj.Variazionis, ClsObj.Variazioni_Current)


            ClsObj.RefreshListView_Variazioni(, False)

        Catch ex As Exception
            GlobalF35.Wpf_MessageBox(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Adds a "Funzioni" menu whose items open the purchase or sale accounting movement linked to
    ''' the asset; the first item also passes an image, this window and a shortcut text.
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim VoceMenu As MenuItem

        VoceMenu = GlobalF35.Wpf_SetMenuItem("Funzioni")
        VoceMenu.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione Movimento Contabile Acquisto", AddressOf GestioneMovContAcq, "SelnoMex.png", "", AddressOf GestioneMovContAcq, Me, "Ctrl-P"))
        VoceMenu.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione Movimento Contabile Vendita", AddressOf GestioneMovContVen))
        UC_MenuBar.AddMenu(VoceMenu)
    End Sub

    ''' <summary>
    ''' Setting DialogResult closes a window shown with ShowDialog and returns the value to the
    ''' caller.
    ''' </summary>
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        If Not (FSave()) Then Exit Sub
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' Key first, then fields. Passing False skips the confirmation question but still saves.
    ''' </summary>
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean

        AssociaControlliKey(GlobalIOMode.Output)

        Return AssociaControlli(GlobalIOMode.Output, ChiediConferma)

    End Function

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)

        ' The key is read on every load but written back only in insert mode.
        If Direction = GlobalIOMode.Input Or IsInsert Then
            BindControl(Direction, KeyCod, TxtCod)
        End If

    End Sub
    ''' <summary>
    ''' Returns False when the user declines the confirmation (Exit Function leaves the default
    ''' False) or when Salva reports an error; SetClsLink is then skipped.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean

        If Direction = GlobalIOMode.Input Then
            ' Each Input reloads the asset from KeyCod and binds it to both row lists.
            ClsObj = New LormeTo.Cespite(KeyCod, True, , , , UC_ListWiew_Ammortamenti, UC_ListWiew_Variazioni)
        End If

        If Direction = GlobalIOMode.Output Then
            ' Reads any stored record with the same key, so that an insert can warn before
            ' overwriting it.
            Dim ReadSave As New LormeTo.Cespite(KeyCod)


            If ChiediConferma Then
                Dim Msg As String = Traduci("Si vuole salvare la registrazione ?")

                If IsInsert Then
                    If ReadSave.Exist Then
                        Msg = ""
                        ' In insert mode with an existing key, the plain question is replaced by
                        ' an overwrite warning naming the key.
                        Msg += Traduci("Attenzione !!") + " " + Traduci("Esiste già una registrazione con lo stesso codice o chiave") + " : " + Conv(KeyCod, VariantType.String, "") + vbCrLf
                        Msg += Traduci("Si vuole sovrascrivere ?")
                    End If
                End If

                If GlobalF35.Wpf_MessageBox(Msg, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Windows.Forms.DialogResult.Yes Then
                Else
                    Exit Function
                End If

            End If

        End If

        BindControl(Direction, ClsObj.Descrizione, TxtDescri, 40)
        BindControl(Direction, ClsObj.Note, TextNote, 1500)
        BindControl(Direction, ClsObj.AnnoIns, TxtAnnoIns)
        BindControl(Direction, ClsObj.BeneImmateriale, CheckBoxImmateriale)

        BindControl(Direction, ClsObj.Fornitore, LinkTableForn, 5)
        BindControl(Direction, ClsObj.Categoria, ComboCategoria, 3)


        ' ACQUISTI ACQUISTI ACQUISTI
        BindControl(Direction, ClsObj.Descri_Acq, TxtDescriAcq, 50)

        '------------- Fattura
        BindControl(Direction, ClsObj.Fatt_Acq.Serie, UC_NumDocAcq.TxtSerie, 1)
        BindControl(Direction, ClsObj.Fatt_Acq.Numero, UC_NumDocAcq.TxtNumero)
        BindControl(Direction, ClsObj.Fatt_Acq.Data, UC_NumDocAcq.DateDataDoc)
        '----------------
        BindControl(Direction, ClsObj.Importo_Acq, TxtImportoAcq)

        ' VENDITA VENDITA VENDITA
        BindControl(Direction, ClsObj.Descri_Ven, TxtDescriVen, 50)

        '------------- Fattura
        BindControl(Direction, ClsObj.Fatt_Ven.Serie, UC_NumDocVen.TxtSerie, 1)
        BindControl(Direction, ClsObj.Fatt_Ven.Numero, UC_NumDocVen.TxtNumero)
        BindControl(Direction, ClsObj.Fatt_Ven.Data, UC_NumDocVen.DateDataDoc)


        '-----------------

        BindControl(Direction, ClsObj.Importo_Ven, TxtImportoVen)
        BindControl(Direction, ClsObj.CespRif, LinkTableCespRif, 5)
        BindControl(Direction, ClsObj.ContoCesp, LinkTableContoCesp, 9)

        ' These three values are only displayed; they are never copied back from the screen on
        ' save.
        If Direction = GlobalIOMode.Input Then
            BindControl(Direction, ClsObj.Ammortizzato, CheckBoxAmmortizzato)
            BindControl(Direction, ClsObj.RIFMOVCONT_ACQ, TxtRifMovContAcq)
            BindControl(Direction, ClsObj.RIFMOVCONT_VEN, TxtRifMovContVen)
        End If

        If Direction = GlobalIOMode.Output Then

            ' The code is taken from TxtCod, not from KeyCod, and a positive result means the save
            ' failed.
            Dim Ris As Int32 = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text, VariantType.String), True)
            If Ris > 0 Then
                Return (False)
            End If
        End If

        'il metodo SetClsLink serve sia per settare la variabile ClsLink per poter verificare 
        'se ci sono modifiche che per settare la variabile ClsBase, la variabile statica ClsBase viene utilizzata
        'da NEXTANDALL per il settaggio dei controlli nel caso rientri nella stessa maschera di inserimento SENZA DOVER
        'RICHIAMARE IL LOAD
        UC_MenuBar.SetClsLink(ClsObj)

        Return (True)
    End Function
    Public Function FPrint() As Boolean

        ' Printing always saves first, asking only in insert mode, where the code may already
        ' exist. Nothing is printed if the save fails.
        If Me.FSave(IsInsert) Then
            ClsObj.Print("Base")
            Return (True)
        Else
            Return (False)
        End If

    End Function
    ''' <summary>
    ''' Builds a fresh object from the key without the list controls and deletes by key. On failure
    ''' the errors are shown and the window stays open; on success it closes with True.
    ''' </summary>
    Public Sub EliminaRecord()
        AssociaControlliKey(GlobalIOMode.Output)
        ClsObj = New LormeTo.Cespite(KeyCod, , , , , )

        Dim Ris As Int32 = ClsObj.Elimina(KeyCod)
        If Ris > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If

    End Sub

    ''' <summary>
    ''' Opens the accounting movement linked to the purchase. Zero means no movement is linked, so a
    ''' message is shown instead. The value reflects the record as loaded, since it is never written
    ''' back from the screen.
    ''' </summary>
    Public Sub GestioneMovContAcq(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ClsObj.RIFMOVCONT_ACQ = 0 Then
            GlobalF35.Wpf_MessageBox("Non è possibile agganciare il movimento")
            Exit Sub
        End If
        GarroNor.ALRINO.FormGestioneMovCont(ClsObj.RIFMOVCONT_ACQ)
    End Sub
    ''' <summary>
    ''' Same check and action for the sale movement.
    ''' </summary>
    Public Sub GestioneMovContVen(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ClsObj.RIFMOVCONT_VEN = 0 Then
            GlobalF35.Wpf_MessageBox("Non è possibile agganciare il movimento")
            Exit Sub
        End If
        GarroNor.ALRINO.FormGestioneMovCont(ClsObj.RIFMOVCONT_VEN)
    End Sub

End Class
