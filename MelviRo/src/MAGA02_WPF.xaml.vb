' Drives a WPF window for editing one stock movement: a header (reason, dates, document number,
' source and destination warehouses, project, notes) and a list of item rows. The window loads a
' MovimentoMagazzino object for KeyID, copies its values into the controls, and on save copies
' them back and calls Salva. Row edits go through ListView_Row_KeyManagement, which opens a detail
' dialog, or through a quick-insert strip that appends rows straight into the object's row list.
' The Funzioni menu actions each save first and then reload the window through CaricaControlli, so
' ClsObj is rebuilt from the stored record after each action.
Imports ClsB_Base
Imports System.IO
Imports ClsB_Base.GlobalModule_OfficeApp
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.GlobForm
Imports ClsB_Base.GlobControls
Imports ClsB_Base.Form
Imports ClsB_Base.DB
Imports ClsB_BaseUC
Imports LormeTo
Imports IxleTro
Imports GarroNor
Imports ClsB_BaseUC_Gruppi
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports LormeTo.Gea
Imports ClsB_Base.WPForm

Public Class StockMovementWindow
#Region "Variabili"
    ''' <summary>
    ''' Key of the movement being edited; it is forced to 0 before saving a new movement, and the
    ''' menu actions replace it with the saved or newly created key before reloading.
    ''' </summary>
    Dim KeyID As Long
    ''' <summary>
    ''' True when the window was opened to create a movement; it decides whether the key is bound on
    ''' write and whether PanelKey stays editable.
    ''' </summary>
    Dim IsInsert As Boolean
    ''' <summary>
    ''' Working copy of the movement. A new instance replaces it on every Read in AssociaControlli
    ''' and in EliminaRecord, so references to an older instance go stale after a reload.
    ''' </summary>
    Dim ClsObj As MovimentoMagazzino
    ''' <summary>
    ''' Row count of the movement as it stood at the last Read.
    ''' </summary>
    Dim AssociaControlli_Read_NRighe As Integer = 0
#End Region
#Region "Form"
    ''' <summary>
    ''' Only stores the key and mode; the data itself is loaded later, in the Loaded handler,
    ''' through CaricaControlli.
    ''' </summary>
    Public Sub New(iKeyID As Long, iIsInsert As Boolean)
        Me.InitializeComponent()
        Me.KeyID = iKeyID
        Me.IsInsert = iIsInsert
    End Sub
    ''' <summary>
    ''' The window is kept almost transparent while handlers, combos and link tables are set up, and
    ''' is made fully opaque only at the end. The reason combo, warehouse link tables and
    ''' quick-insert controls must be configured before CaricaControlli, so that the values loaded
    ''' into them have a list to select from.
    ''' </summary>
    Private Sub MAGA02_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' impostazione della WINDOW  
        Me.Opacity = 0.05
        SetWindow(Me, "Gestione Movimenti di Magazzino")
        VerificaCodiceIdentificazione()
        ' The menu bar is first given an empty movement with key 0; AssociaControlli later links
        ' it to the loaded object through SetClsLink.
        UC_MenuBar.SetControl(Me.IsInsert, New MovimentoMagazzino(0, False, , , , ))
        ' gestione Menu e toolbar 
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint
        ' gestione ListView
        AddHandler UC_ListWiew.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        AddHandler UC_ListWiew.Row_KeyManagement, AddressOf ListView_Row_KeyManagement
        ' gestione BarraMenù
        CreaBarraMenu()
        'gestione ComboBox 
        SetComboBox_CausaleMagaz(ComboCausale)
        ' gestione LinkTables
        SetLinkTables(LinkTableMagazProv, GEA_SetLinkTable.Anag, "Magazzino Provenienza")
        SetLinkTables(LinkTableMagazDest, GEA_SetLinkTable.Anag, "Magazzino Destinazione")
        'Setting Progetto
        SetComboBox_Progetto(ComboProgetto)
        ' Setting Controllo Numero Documento
        UC_NumDoc.SetControl("Documento")
        ' gestione permessi
        Me.PanelAmministratore.Visibility = Visibility.Hidden
        ' The admin panel is hidden for everyone, then shown but disabled for administrators, so
        ' they can read its values but not edit them.
        If GBLUSER_ADMIN Then
            Me.PanelAmministratore.IsEnabled = False
            Me.PanelAmministratore.Visibility = Visibility.Visible
        End If
        ' carica i controlli
        CaricaControlli()
        ' gestione selezione inserimento veloce
        If APPLICATION_INSVELOCERIGHE_DISABLE Then
            ' With quick row insertion turned off globally, the strip is hidden and its grid row
            ' collapsed; otherwise the list shows a toggle that calls the same method.
            Call Me.ListView_AllowInsRigheVeloci(False)
        Else
            UC_ListWiew.ShowBtnAllowInsRigheVeloce(True)
            AddHandler UC_ListWiew.AllowInsRigheVeloci_Click, AddressOf ListView_AllowInsRigheVeloci
            PanelInsRighe.Background = Brushes.DarkGray

            ' Setting Link table
            SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo")
            ' Quantity controls start with no article code; CodArtChanged sets them again once a
            ' valid article is typed.
            SettaControlQta("")
            ' Setting Varianti 
            Call SetComboBox_Variante(ComboVariante)
            ' Running the reason handler here hides the load or unload quantity that the current
            ' reason does not allow and fills in the default quantity.
            Call ComboCausale_SelectionChanged(Me, Nothing)
            If GBL_VARIANTI = False Then
                Me.PanelVariante.Visibility = Visibility.Hidden
            End If
            SettaControlQta("")
            Me.PanelInsRighe.ToolTip = Traduci("Per inserire velocemente una nuova riga senza dover accedere alla pagina di popup occorre" & vbNewLine & "inserire i dati in questi spazi e confermare con il comando di 'Inserimento Nuova Riga' posizionato a destra", , , , True)
            AddHandler LinkTableCodArt.CodChanged, AddressOf CodArtChanged
            Me.BtnInsertRow.ToolTip = Traduci("Inserisci Ultima Riga (Ctrl-I)")
            Dim LInsUltiaRigaShortCut As New RoutedCommand()
            LInsUltiaRigaShortCut.InputGestures.Add(New KeyGesture(Key.I, ModifierKeys.Control))
            Me.CommandBindings.Add(New CommandBinding(LInsUltiaRigaShortCut, Sub() InsRigaVeloce()))

        End If
        ' gestione salva (update) e insert 
        If Me.IsInsert = False Then
            ' On an existing movement the key panel is locked, because AssociaControlliKey does
            ' not write the key back when editing.
            Me.PanelKey.IsEnabled = False
        End If
        ' Without form permission the OK button is hidden; CreaBarraMenu applies the same check to
        ' the Funzioni menu.
        If IsFormPermit(Me.Name, "") = False Then
            Me.btnOk.Visibility = Visibility.Hidden
        End If
        Me.Opacity = 1
    End Sub
    ''' <summary>
    ''' The key is bound before the data, because AssociaControlli reads KeyID to build ClsObj.
    ''' </summary>
    Public Sub CaricaControlli()
        Me.AssociaControlliKey(GlobalIOMode.Read)
        Me.AssociaControlli(GlobalIOMode.Read)
    End Sub
    ''' <summary>
    ''' The row-click flag on ClsObj blocks re-entry while the detail dialog is open.
    ''' ListView_Row_KeyManagement catches exceptions raised in its own body, so the flag is
    ''' switched back on afterwards.
    ''' </summary>
    Public Sub LV_Selection_Click_NRiga(NRiga As Integer)
        If Me.ClsObj.ListView_Row_EventRowClickEnabled = False Then Exit Sub
        Me.ClsObj.ListView_Row_EventRowClickEnabled = False
        Me.ListView_Row_KeyManagement(GlobalManagementFunction.Selection, NRiga)
        Me.ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub
    ''' <summary>
    ''' Riga is a row index as text. Insert_Blank and Selection both open the detail dialog. An
    ''' index above the row count means a new row: defaults are applied and the row is treated as an
    ''' insert. For example, with 3 rows, Selection on "2" edits row 2, and cancelling the dialog
    ''' leaves without any change. Selection on "4" starts from defaults; if that dialog is
    ''' cancelled, the list is still updated and then updated again as Insert_Data.
    ''' </summary>
    Public Sub ListView_Row_KeyManagement(Funct As GlobalManagementFunction, Riga As String)
        Try
            If Not ClsObj Is Nothing Then
                Dim InsRigaFromSelect As Boolean = False
                Dim ChiudiRigaFromSelect As Boolean = False
                Select Case Funct
                    Case GlobalManagementFunction.Insert_Blank
                        ' The defaults for a blank insert are applied before the dialog opens, so
                        ' the dialog starts from a clean row and not from the last one edited.
                        ClsObj.MovimentiMagazzino_Riga_Current = Me.ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.MovimentiMagazzino_Riga_Current)
                End Select
                If Funct = GlobalManagementFunction.Selection Then
                    ChiudiRigaFromSelect = True
                End If
                Select Case Funct
                    Case GlobalManagementFunction.Insert_Blank, GlobalManagementFunction.Selection
                        If Conv(Riga, VariantType.Integer) > ClsObj.MovimentiMagazzino_Righe.Count Then
                            ClsObj.MovimentiMagazzino_Riga_Current = Me.ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.MovimentiMagazzino_Riga_Current)
                            ChiudiRigaFromSelect = False
                        End If
                        If Funct = GlobalManagementFunction.Selection AndAlso Conv(Riga, VariantType.Integer) <= ClsObj.MovimentiMagazzino_Righe.Count Then
                            ClsObj.MovimentiMagazzino_Riga_Current = ClsObj.MovimentiMagazzino_Righe(Conv(Riga, VariantType.Integer))
                        End If
                        Me.Opacity = 0.5
                        ' The dialog needs the current reason and source warehouse to validate the
                        ' row; the window dims while it is open.
                        Dim finestra As New MAGA02DT_WPF
                        finestra.Riga = ClsObj.MovimentiMagazzino_Riga_Current
                        finestra.Causale = Form.GetComboBox_Value(ComboCausale)
                        finestra.Magaz = Conv(LinkTableMagazProv.TxtCod.Text, VariantType.String)
                        finestra.Owner = Me
                        If finestra.ShowDialog Then
                            ClsObj.MovimentiMagazzino_Riga_Current = finestra.Riga
                        Else
                            InsRigaFromSelect = True
                            If ChiudiRigaFromSelect Then
                                Me.Opacity = 1
                                Exit Sub
                            End If
                        End If
                        Me.Opacity = 1

                End Select
                ' Every function, including ones that open no dialog, ends here: the object's own
                ' row manager applies the change to the row list, and the ListView is redrawn from
                ' the result.
                ClsObj.MovimentiMagazzino_Righe = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.MovimentiMagazzino_Righe, ClsObj.MovimentiMagazzino_Riga_Current)
                'Rieseguo le stessa funzione ma come I per inserire la riga ex-novo
                If InsRigaFromSelect Then
                    ClsObj.MovimentiMagazzino_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.Insert_Data, Riga, ClsObj.MovimentiMagazzino_Righe, ClsObj.MovimentiMagazzino_Riga_Current)
                End If
                ClsObj.RefreshListView_Righe()
            End If
        Catch ex As Exception
            Me.Opacity = 1
            Messaggio(ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' The Funzioni menu is built only when the form is permitted; each entry calls one of the
    ''' methods in the region below.
    ''' </summary>
    Public Sub CreaBarraMenu()
        ' Pulsante funzioni 
        If IsFormPermit(Me.Name, "") Then
            Dim EnableMag As Boolean = True
            Dim tmp_menu As MenuItem
            tmp_menu = Wpf_SetMenuItem("Funzioni")
            tmp_menu.Items.Add(Wpf_SetMenuItem("Duplica Documento", New RoutedEventHandler(Sub() DuplicaDocumento()), "Import.png"))
            tmp_menu.Items.Add(Wpf_SetMenuItem("Importa Righe da file CSV", AddressOf ImportaRighe_DaCSV, "ExpXML.png"))
            tmp_menu.Items.Add(Wpf_SetMenuItem("Importa Righe Ordini Acquisto", AddressOf ImportaOrdini))
            tmp_menu.Items.Add(Wpf_SetMenuItem("Crea Movimento di Assemblaggio Primo Livello (presso Magazzino Provenienza)", AddressOf Assemblaggio, "Assembly.png"))
            tmp_menu.Items.Add(Wpf_SetMenuItem("Gestione DDT/Fattura", New RoutedEventHandler(Sub() GestDDTFatt()), "MelviRo.png"))
            UC_MenuBar.AddMenu(tmp_menu)
        End If
    End Sub
#End Region
#Region "menu Funzioni"
    ''' <summary>
    ''' Finds the document that generated this movement from its reference to KeyID. For sales
    ''' reasons it looks first for a delivery note in BO_TESTATA, then for a customer invoice in
    ''' FA_TFAT; for purchase reasons it looks only for a supplier invoice in FF_TFAT. Other reasons
    ''' get a message.
    ''' </summary>
    Public Sub GestDDTFatt()
        If Form.GetComboBox_Value(ComboCausale) = Gea.GBL_CAUSALI_VENDITA Then
            Dim Reader As New DBReader
            Reader.Open("", Nothing, "SELECT * FROM BO_TESTATA WHERE TB_RIFMOVMAG = " & CSQL(KeyID))
            If Reader.Read Then
                Dim Numero As Long = Conv(Reader.FieldValue("TB_NUMERO"), VariantType.Long)
                ALRINO.FormGestioneDDTCliente(Conv(Numero, VariantType.Long))
            Else
                Dim ReaderF As New DBReader
                ReaderF.Open("", Nothing, "SELECT * FROM FA_TFAT WHERE TF_RIFMOVMAG = " & CSQL(KeyID))
                If ReaderF.Read Then
                    Dim Numero As Long = Conv(ReaderF.FieldValue("TF_NUMERO"), VariantType.Long)
                    ALRINO.FormGestioneFattureCliente(Conv(Numero, VariantType.Long))
                Else
                    Messaggio("Nessun documento trovato")
                End If
                ReaderF.Close()
                ReaderF = Nothing
            End If
            Reader.Close()
            Reader = Nothing
        ElseIf Form.GetComboBox_Value(ComboCausale) = Gea.GBL_CAUSALI_ACQUISTO Then
            Dim ReaderF As New DBReader
            ReaderF.Open("", Nothing, "SELECT * FROM FF_TFAT WHERE TF_RIFMOVMAG = " & CSQL(KeyID))
            If ReaderF.Read Then
                Dim Numero As Long = Conv(ReaderF.FieldValue("TF_NUMERO"), VariantType.Long)
                ALRINO.FormGestioneFatturaFornitore(Conv(Numero, VariantType.Long))
            Else
                Messaggio("Nessun documento trovato")
            End If
            ReaderF.Close()
            ReaderF = Nothing
        Else
            Messaggio("Funzione non disponinile per questo tipo di Causale ")
        End If
    End Sub
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub
    Private Sub btnOk_Click()
        ' The window closes with True only when the save succeeded; a declined confirmation or a
        ' validation error leaves it open.
        If FSave(True) Then Me.DialogResult = True
    End Sub
    ''' <summary>
    ''' The window is disabled during the write and then returned to its previous enabled state, so
    ''' a window that was already disabled stays that way. The result is False when the user
    ''' declines confirmation or Salva reports errors.
    ''' </summary>
    Public Function FSave(Optional ChiediConferma As Boolean = True) As Boolean
        Dim tmp As Boolean
        tmp = Me.IsEnabled
        Me.IsEnabled = False
        Me.AssociaControlliKey(GlobalIOMode.Write)
        FSave = Me.AssociaControlli(GlobalIOMode.Write, ChiediConferma)
        Me.IsEnabled = tmp
    End Function
    Public Sub AssociaControlliKey(Direction As GlobalIOMode)
        ' The comparison is evaluated left to right: the key is always bound on Read, and on Write
        ' only for a new movement. When editing, TxtCod is therefore never written back into
        ' KeyID.
        If Direction = GlobalIOMode.Read = True Or Me.IsInsert = True Then
            BindControl(Direction, Me.KeyID, TxtCod)
        End If
    End Sub
    ''' <summary>
    ''' On Read, ClsObj is rebuilt from KeyID and bound to the ListView before any control is
    ''' filled. On Write, the controls are copied into ClsObj and Salva is called. The function
    ''' returns False on the early exits (confirmation declined, Salva errors) and True otherwise.
    ''' </summary>
    Public Function AssociaControlli(Direction As GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean
        ' mantenimento disponibilità
        If Direction = GlobalIOMode.Read Then
            Me.ClsObj = New MovimentoMagazzino(Me.KeyID, True, , , , Me.UC_ListWiew)
            Me.AssociaControlli_Read_NRighe = Me.ClsObj.MovimentiMagazzino_Righe.Count
        End If
        ' procedura classica di assegnazione dati neicontrolli 
        If Direction = GlobalIOMode.Write Then
            ' A new movement is saved with key 0; the code typed in TxtCod is passed to Salva
            ' separately below.
            If Me.IsInsert Then Me.KeyID = 0
            If ChiediConferma Then
                If Wpf_MessageBox(Traduci("Si vuole salvare la registrazione ?"), Me.Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) <> Windows.Forms.DialogResult.Yes Then
                    Exit Function
                End If
            End If
        End If
        BindControl(Direction, ClsObj.Causale, ComboCausale, 2, "", "Causale di Movimentazione di Magazzino (o di Contabilità)" & vbNewLine & "In base alla causale è possibile definire se deve essere movimenta il carico e/o lo scarico" & vbNewLine & "Per maggiori dettagli sull'operatività si veda come sono definite le causali in 'Gestione Tabelle'")
        BindControl(Direction, ClsObj.DataMov, DateTimeDataMov, 0, "", "TM_DATAMOV")
        BindControl(Direction, ClsObj.NumDoc.Serie, UC_NumDoc.TxtSerie, 1, "", "TM_TIPODOC")
        BindControl(Direction, ClsObj.NumDoc.Numero, UC_NumDoc.TxtNumero, 0, "", "TM_NUMDOC")
        BindControl(Direction, ClsObj.NumDoc.Data, UC_NumDoc.DateDataDoc, 0, "", "TM_DATADOC")
        BindControl(Direction, ClsObj.MagazProv, LinkTableMagazProv, 5, "", "TM_PROV")
        BindControl(Direction, ClsObj.MagazDest, LinkTableMagazDest, 5, "", "TM_DEST")
        BindControl(Direction, ClsObj.Progetto, ComboProgetto, 10, "", "TM_PROGETTO")
        BindControl(Direction, ClsObj.Note, TxtNote, 0, "", "TM_NOTE")

        If Direction = GlobalIOMode.Read Then
            ' Operator and last-change date are only displayed; they are never written back from
            ' the controls.
            BindControl(Direction, ClsObj.Operatore, TxtOperatore)
            BindControl(Direction, ClsObj.DataUltMod, DateTimeDataUltMod)
            ' The info panel appears only when the movement carries a document number, for example
            ' 0 hides it and 12 shows it.
            If ClsObj.NumDoc.Numero <> 0 Then
                Me.PanelInfo1.Visibility = Visibility.Visible
            Else
                Me.PanelInfo1.Visibility = Visibility.Hidden
            End If
        End If
        ' Salvo la classe
        If Direction = GlobalIOMode.Write Then
            Dim RC As Integer
            ' A positive return code means validation failed: errors are shown and the rows listed
            ' in Salva_ValidaClasseDettagli_ErroriRiga are highlighted in the list, and the
            ' function returns False.
            RC = Me.ClsObj.Salva(Me.UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text, VariantType.String), True)
            If RC > 0 Then
                Me.ClsObj.WPF_VisuaErrore()
                Me.UC_ListWiew.Righe_Evidenzia(Me.ClsObj.Salva_ValidaClasseDettagli_ErroriRiga)
                Exit Function
            End If
        End If
        Me.UC_MenuBar.SetClsLink(ClsObj)
        Return True
    End Function
    Private Sub BtnInfo16_Click(sender As Object, e As RoutedEventArgs) Handles BtnInfo16.Click
        Messaggio("Le modifiche ai movimenti dovrebbero essere fatte sui documenti che le hanno generate piuttosto che da qui." & vbNewLine & "Una eventuale modifica successiva del documento padre ricoprirebbe le modifiche apportate in questa sede.")
    End Sub
    ''' <summary>
    ''' Printing always saves first without asking, so the printout reflects the controls; nothing
    ''' is printed when the save fails.
    ''' </summary>
    Public Function FPrint() As Boolean
        If Me.FSave(False) Then
            Call Me.ClsObj.Print()
            FPrint = True
        Else
            FPrint = False
        End If
    End Function
    ''' <summary>
    ''' The key is read from TxtCod only for a new movement. The object is rebuilt on that key
    ''' before Elimina runs, and the window closes with True only when Elimina returns 0 or less.
    ''' </summary>
    Public Sub EliminaRecord()
        ' controllo congruita Key
        Me.AssociaControlliKey(GlobalIOMode.Write)
        ' re istanzazione della classe sull'ID cambiato in eliminazione
        ClsObj = New MovimentoMagazzino(KeyID, False, , , , )
        ' eliminazione
        Dim RC As Integer
        RC = Me.ClsObj.Elimina(KeyID, , True)
        If RC > 0 Then
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        Else
            Me.DialogResult = True
        End If
    End Sub
    ''' <summary>
    ''' The current document is saved first, then CreaNuovoMovimento returns the key of the copy;
    ''' reloading on that key switches the window to the duplicate.
    ''' </summary>
    Public Sub DuplicaDocumento()
        Dim Err As String = ""
        Err = Err & Traduci("Questo comando crea una copia del documento corrente. Procedere alla duplicazione ?") & vbNewLine
        If Wpf_MessageBox(Err, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Windows.Forms.DialogResult.Yes Then
            ' salvo documento
            If Me.FSave(False) Then
                Me.KeyID = Me.ClsObj.CreaNuovoMovimento(False)
                Me.CaricaControlli()
            End If
        End If
    End Sub
    ''' <summary>
    ''' A new movement has Numero 0 until it is saved, so the key is taken again after FSave. Rows
    ''' are imported into a separate instance loaded from that key and saved there; the window then
    ''' reloads so that ClsObj picks up the imported rows.
    ''' </summary>
    Public Sub ImportaRighe_DaCSV(sender As Object, e As EventArgs)
        ' assegna una chiave all'ordine che ancora non ce l'ha 
        Dim KeyCorrente As Long
        KeyCorrente = Me.ClsObj.Numero
        If Me.FSave(False) = False Then
            Exit Sub
        Else
            If KeyCorrente = 0 Then
                KeyCorrente = ClsObj.Numero
            End If
        End If
        ' apro il file di interscambio
        Dim Testo As String
        Testo = ""
        Testo = Testo & Traduci("Verranno importati gli articoli") & vbNewLine
        Testo = Testo & Traduci("Il file CSV selezionato deve avere una riga di intestazione che sarà ignorata. Le colonne devono avere come separatore ';' e devono contenere") & " :" & vbNewLine
        Testo = Testo & Traduci("- Colonna A : Codice Articolo") & vbNewLine
        Testo = Testo & Traduci("- Colonna B : Variante") & vbNewLine
        Testo = Testo & Traduci("- Colonna C : Quantità Carico") & vbNewLine
        Testo = Testo & Traduci("- Colonna D : Quantità Scarico") & vbNewLine
        Testo = Testo & Traduci("- Colonna E : Costo Unitario") & vbNewLine
        Call Messaggio(Testo)
        Dim PathFile As String
        PathFile = OpenDialog(APPLICATION_DBPATH & "\RIGHEMOV.CSV", "Importa Righe Movimento", GlobalFileType.CommaSeparati)
        ' An empty path means the file dialog was cancelled; nothing has been imported at that
        ' point, although the movement has already been saved.
        If PathFile = "" Then Exit Sub
        Me.Cursor = Cursors.Wait
        '' campi localia  
        Dim CodiceCliente As String
        CodiceCliente = Me.TxtCod.Text
        ' carico l'ordine 
        Dim tmp_Classe As New MovimentoMagazzino(KeyCorrente, True, , , , )
        tmp_Classe.ImportaRighe_DaCSV(PathFile)
        tmp_Classe.Salva(True, Nothing, Nothing, 0, True)
        Me.Cursor = Nothing
        '' Ricarico l'ordine 
        Me.KeyID = KeyCorrente
        Me.CaricaControlli()
    End Sub
    ''' <summary>
    ''' The source warehouse must hold a code other than GBL_MAGAZ, because it is passed to the
    ''' order picker as the supplier code.
    ''' </summary>
    Public Sub ImportaOrdini(sender As Object, e As EventArgs)
        If LinkTableMagazProv.TxtCod.Text = "" Or LinkTableMagazProv.TxtCod.Text = GBL_MAGAZ Then
            Call Messaggio("Indicare il Fornitore per utilizzare questa funzione.")
            Exit Sub
        End If

        ' assegna una chiave all'ordine che ancora non ce l'ha 
        Dim KeyCorrente As Long
        KeyCorrente = Me.ClsObj.Numero
        If Me.FSave(False) = False Then
            Exit Sub
        Else
            If KeyCorrente = 0 Then
                KeyCorrente = ClsObj.Numero
            End If
        End If
        Me.Opacity = 0.5
        ' Selezione dell'ordine da Importare
        Dim Finestra As New SelectDocument_WPF
        Finestra.TipoDocumento = GEA_TipoDocumento.OrdineFornitori
        Finestra.InputCodCli = ClsObj.MagazProv
        ' The selected purchase orders are imported into ClsObj only when the picker is confirmed;
        ' the window is reloaded from KeyCorrente in both cases.
        If Finestra.ShowDialog Then
            ClsObj.ImportaOrdiniAcquisto(Finestra.OutputSelected)
        End If
        Me.Opacity = 1

        ' carico l'ordine 
        Me.KeyID = KeyCorrente
        Me.CaricaControlli()
    End Sub
    ''' <summary>
    ''' Runs only in the premium edition. After saving, CreaAssemblaggioLivello1 returns the key of
    ''' the new assembly movement, or 0 when no row has an article with a bill of materials. The new
    ''' movement opens in its own window, and afterwards this movement is reloaded.
    ''' </summary>
    Public Sub Assemblaggio(sender As Object, e As EventArgs)
        If GeaPRM.IsPremiumVersion(False, , "MAGA02.Assemblaggio") = False Then Exit Sub
        Messaggio("Sarà creato un nuovo movimento di assemblaggio di tutti gli articoli con distinta base e quantità in carico presenti nelle righe")
        ' assegna una chiave all'ordine che ancora non ce l'ha 
        Dim KeyCorrente As Long
        KeyCorrente = ClsObj.Numero
        If FSave(False) = False Then
            Exit Sub
        Else
            If KeyCorrente = 0 Then
                KeyCorrente = ClsObj.Numero
            End If
        End If
        Dim NewDoc As Long
        NewDoc = ClsObj.CreaAssemblaggioLivello1
        If NewDoc = 0 Then
            Messaggio("Nessun Articolo possiede Distinta Base")
        Else
            FormGestioneMovMag(NewDoc)
        End If
        UC_MenuBar.Btn_Delete.Visibility = Visibility.Visible
        Me.KeyID = KeyCorrente
        Me.CaricaControlli()

    End Sub
#End Region
#Region "Gestione merceologia "
    ''' <summary>
    ''' The grid row is set to height 0 as well as hiding the panel, so the hidden strip leaves no
    ''' empty space above the list; 45 is its height when shown.
    ''' </summary>
    Public Sub ListView_AllowInsRigheVeloci(Abilita As Boolean)
        If Abilita Then
            Me.PanelInsRighe.Visibility = Visibility.Visible
            Me.GridRighe.RowDefinitions(0).Height = New GridLength(45)
        Else
            Me.PanelInsRighe.Visibility = Visibility.Hidden
            Me.GridRighe.RowDefinitions(0).Height = New GridLength(0)
        End If
    End Sub
    Public Sub InsRigaVeloce()
        Me.BtnInsertRow_Click(Me, Nothing)
    End Sub
    ''' <summary>
    ''' With no article description, the button falls back to the detail dialog for a new row at
    ''' index count + 1, which is past the end, so it starts from defaults. Otherwise a row is built
    ''' from the quick fields and appended directly, without the dialog.
    ''' </summary>
    Private Sub BtnInsertRow_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnInsertRow.Click
        Dim Riga As MovimentiMagazzino_Riga
        Dim Read As MagaRead
        If Conv(LinkTableCodArt.TxtDesc.Text, VariantType.String) = "" Then
            Dim tmp_Riga As Integer = Conv(UC_ListWiew.ListView1.Items.Count + 1, VariantType.String)
            Call ListView_Row_KeyManagement(GlobalManagementFunction.Insert_Blank, tmp_Riga)
        Else
            ' suppongo ci sia la capacità di inserimento veloce 
            Me.ClsObj.LoadListView_RowManagement_Accesso_Avvenuto = True
            ' verifico la presenza dell'articolo 
            ' Gestione veloce ( fa l'assegnazione dei dati se in inserimento e aziona l'evento OnGot per il tasto ENTER dell'ultimo campo) 
            Riga = Nothing
            Riga.SetDefault()
            Riga.Art = Conv(LinkTableCodArt.TxtCod.Text, VariantType.String)
            Riga.DescrArt = Conv(LinkTableCodArt.TxtDesc.Text, VariantType.String)
            Riga.Var = Conv(ComboVariante.Text, VariantType.String)
            Riga.QtaCar = UC_QtaCar.Quantita
            Riga.QtaScar = UC_QtaScar.Quantita
            ' Articles marked as not active are still added, but their note is prefixed with
            ' CONST_NONATTIVO.
            Read = Gea.GetMagaRead(Riga.Art)
            If Read.Exist Then
                If Read.NonAttivo Then
                    Riga.Note = CONST_NONATTIVO & " " & Riga.Note
                End If
            End If
            ClsObj.MovimentiMagazzino_Righe.Add(Riga)
            '' rinfresco il ListView
            ClsObj.RefreshListView_Righe()
            ' pulisco i campi 
            LinkTableCodArt.TxtCod.Text = ""
            ' After the append the strip is reset: code, variant and quantity controls are
            ' cleared, and the reason handler runs again to restore the default quantities and
            ' visibility.
            LinkTableCodArt.TxtDesc.Text = ""
            CodArtChanged(LinkTableCodArt.TxtCod.Text, Nothing)
            SettaControlQta("")
            ComboVariante.Text = ""
            Me.ComboCausale_SelectionChanged(Me, Nothing)
            LinkTableCodArt.TxtCod.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Codes shorter than GBL_MINCAR_MAGA are ignored while that setting is above 0, for example
    ''' with 3, "AB" exits. Unknown articles are ignored too. For a known article, both quantity
    ''' controls are set up for its code and its first unit of measure.
    ''' </summary>
    Public Sub CodArtChanged(Cod As String, DR As DataRow)
        If GBL_MINCAR_MAGA > 0 And Cod.Length < GBL_MINCAR_MAGA Then
            Exit Sub
        End If
        Dim R As MagaRead
        R = Gea.GetMagaRead(Cod)
        If R.Exist = False Then
            Exit Sub
        End If
        ' setting controllo della quantità 
        SettaControlQta(Cod)
        UC_QtaCar.SetUnMis(R.UnMis1)
        UC_QtaScar.SetUnMis(R.UnMis1)
        Call Form.DoEvents()
    End Sub
    Public Sub SettaControlQta(CodiceArticolo As String)
        Me.UC_QtaCar.SetControl("Qta Carico", True, CodiceArticolo)
        Me.UC_QtaScar.SetControl("Qta Scarico", True, CodiceArticolo)
    End Sub
    ''' <summary>
    ''' Both quantities are first shown and set to 0, then the reason decides which stays visible
    ''' and gets GBL_DEFAULTQTA. Any exception is swallowed, for example when no reason is selected
    ''' and SelectedValue is Nothing, so both stay visible at 0.
    ''' </summary>
    Private Sub ComboCausale_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboCausale.SelectionChanged
        ' Movimento di Carico/scarico ?
        Me.UC_QtaCar.Visibility = Visibility.Visible
        Me.UC_QtaCar.Quantita = Gea.GEAQTA_SetQta(UC_QtaCar.Quantita, 0, "0")
        Me.UC_QtaScar.Visibility = Visibility.Visible
        Me.UC_QtaScar.Quantita = Gea.GEAQTA_SetQta(UC_QtaScar.Quantita, 0, "0")
        Try
            Dim Causale As String
            Causale = Conv(ComboCausale.SelectedValue.value, VariantType.String)
            Dim CausaleMag As CausaleMagazzino
            CausaleMag = Gea.GetCausaleMagazzino(Causale)
            If CausaleMag.Carico = False Then
                Me.UC_QtaCar.Visibility = Visibility.Hidden
            Else
                Me.UC_QtaCar.Visibility = Visibility.Visible
                Me.UC_QtaCar.Quantita = Gea.GEAQTA_SetQta(UC_QtaCar.Quantita, GBL_DEFAULTQTA, GBL_DEFAULTQTA)
            End If
            If CausaleMag.Scarico = False Then
                Me.UC_QtaScar.Visibility = Visibility.Hidden
            Else
                Me.UC_QtaScar.Visibility = Visibility.Visible
                Me.UC_QtaScar.Quantita = Gea.GEAQTA_SetQta(UC_QtaScar.Quantita, GBL_DEFAULTQTA, GBL_DEFAULTQTA)
            End If


        Catch ex As Exception

        End Try
    End Sub
#End Region
End Class
