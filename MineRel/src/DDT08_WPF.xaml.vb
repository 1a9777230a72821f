' Edits one goods shipment or receipt, held in an ImballoSSCC object found by KeyID, with
' TipoTrasporto choosing the purchase or the sales variant. On Loaded the window wires the menu
' bar and list view events, fills the combos and link tables, then calls CaricaControlli, which
' rebuilds ClsObj from KeyID and copies its fields into the controls. Saving runs the same two
' binding routines in the opposite direction and ends in ClsObj.Salva. Printing, duplication,
' label printing and order import all save first and then act on ClsObj. Package rows are edited
' in RigaEditWindow and written back into ClsObj.Imballi_Righe.
Option Explicit On
Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo.Gea
Imports ClsB_Base.Form
Imports ClsB_BaseUC.Global
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo
Imports System.Windows

Public Class DeliveryNoteWindow

    ''' <summary>
    ''' Key of the record shown. It is cleared when an insert is saved, replaced by the new key
    ''' after duplication, and reset by the import routine before reloading.
    ''' </summary>
    Dim KeyID As String
    Dim IsInsert As Boolean
    Dim TipoTrasporto As GEA_TipoListino
    ''' <summary>
    ''' Nothing until CaricaControlli runs in Loaded; the row handlers and the later actions depend
    ''' on it being set.
    ''' </summary>
    Dim ClsObj As LormeTo.ImballoSSCC

    ''' <summary>
    ''' Only stores the parameters; all control setup waits for the Loaded event.
    ''' </summary>
    Public Sub New(ByVal iKeyID As String, ByVal iIsInsert As Boolean, ByVal iTipoTrasporto As GEA_TipoListino)
        InitializeComponent()

        KeyID = iKeyID
        IsInsert = iIsInsert
        TipoTrasporto = iTipoTrasporto

    End Sub

    Private Sub DDT08_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        SetWindow(Me, "Gestione Spedizioni/Ricezioni Merce", True, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        VENDOR_SITE_HELP_PAGETOVIEW = "DDT18"

        ' MENU BAR
        UC_MenuBar.SetControl(IsInsert, New LormeTo.ImballoSSCC("", False, Nothing, Nothing, "", Nothing), False, Nothing, False, False, False, False)
        ' Save goes through btnOk_Click, so the window closes with DialogResult True only when
        ' FSave succeeds.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint


        ' LISTVIEW
        AddHandler UC_ListWiew.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        ' The list view raises this event directly with a function code, while row clicks pass
        ' through LV_Selection_Click_NRiga and its re-entry guard.
        AddHandler UC_ListWiew.Row_KeyManagement, AddressOf ListView_Row_KeyManagement

        'BARRA DEI MENU
        CreaBarraMenu()

        ' CODICE SSCC
        TxtCod.IsEnabled = False
        ' The SSCC code can be typed only when inserting a purchase; in every other case it stays
        ' read-only.
        If IsInsert And TipoTrasporto = GEA_TipoListino.Acquisti Then
            TxtCod.IsEnabled = True
        End If

        '  STATO TRASPORTO
        SetComboBox_StatoTrasportoMerce(ComboStatoTrasporto)

        ' FORNITORE DALLA QUALE PROVIENE LA MERCE 
        ' CLIENTE A CUI VIENE SPEDITA LA MERCE
        Dim IDCliente As String
        Dim IDMagaz As String
        IDCliente = "Cliente"
        IDMagaz = "Mag. Destinazione Merce"
        ' Purchases relabel the link tables as supplier and source warehouse; sales keep customer
        ' and destination warehouse.
        If TipoTrasporto = GEA_TipoListino.Acquisti Then
            IDCliente = "Fornitore"
            IDMagaz = "Mag. Provenienza Merce"
        End If
        ALRINO.SetLinkTables(LinkTable_CliForFatt, GEA_SetLinkTable.Anag, IDCliente, "", True, True, False)
        ALRINO.SetLinkTables(LinkTable_Magaz, GEA_SetLinkTable.Anag, IDMagaz, "", True, True, False)


        ' Tipo documento di riferimento
        ComboTipoDocumento.Items.Clear()
        ' The order of these items matters: AssociaControlli maps the stored codes D, F, B and A
        ' to indexes 1 to 4 and leaves index 0, the empty entry, for any other value.
        ComboTipoDocumento.Items.Add("")
        ComboTipoDocumento.Items.Add("DDT")
        ComboTipoDocumento.Items.Add("Fattura")
        ComboTipoDocumento.Items.Add("Bolla Doganale")
        ComboTipoDocumento.Items.Add("Altro")

        TxtNumero_PKey.IsEnabled = False

        UC_NumDoc.SetControl("Documento", False, 1000)

        ' Vettore
        SetComboBox_CliFor(Combo_Vettore, GetGBL_LISTE_TIPOLOGIAANAG_VETTORE, 0)

        ' Hidden keeps the panel's layout space. Admins see the panel but cannot edit it, so the
        ' operator and last-change fields stay read-only.
        PanelAmministratore.Visibility = System.Windows.Visibility.Hidden
        If GBLUSER_ADMIN = True Then
            PanelAmministratore.IsEnabled = False
            PanelAmministratore.Visibility = System.Windows.Visibility.Visible
        End If

        ' Must run after the combos and link tables are filled, because binding selects values
        ' inside them.
        CaricaControlli()

        If IsInsert = False Then
            ' Locks the key fields of an existing record so KeyID cannot be changed.
            PanelKey.IsEnabled = False
        End If

        ' Visibilita su OK e duplica
        If IsFormPermit(Me.Name) = False Then
            ' Users without permission on this form lose the OK button.
            btnOk.Visibility = System.Windows.Visibility.Hidden
        End If

    End Sub

    ''' <summary>
    ''' Loads the key fields and then the record. In this direction AssociaControlli creates a new
    ''' ClsObj from KeyID, so calling this again after KeyID changes loads a different record.
    ''' </summary>
    Public Sub CaricaControlli()

        AssociaControlliKey(GlobalIOMode.BindId_ToControl)
        AssociaControlli(GlobalIOMode.BindId_ToControl, True)

    End Sub


    ''' <summary>
    ''' The flag stops a second click from starting another edit while the row dialog is open.
    ''' ListView_Row_KeyManagement catches its own exceptions, so the flag is always switched back
    ''' on.
    ''' </summary>
    Public Sub LV_Selection_Click_NRiga(ByVal NRiga As Integer)

        If ClsObj.ListView_Row_EventRowClickEnabled = False Then Exit Sub
        ClsObj.ListView_Row_EventRowClickEnabled = False

        ListView_Row_KeyManagement(GlobalManagementFunction.GetDataFromRow, NRiga)

        ClsObj.ListView_Row_EventRowClickEnabled = True

    End Sub
    ''' <summary>
    ''' Edits one package row. Example with three rows: Riga "4" is greater than the count, so a
    ''' blank default row is opened and, if confirmed, goes through the list update as a new row;
    ''' Riga "2" loads item 2 for editing.
    ''' </summary>
    Public Sub ListView_Row_KeyManagement(ByVal Funct As ClsB_Base.Global.GlobalManagementFunction, ByVal Riga As String)
        Dim Cancella As Boolean
        Dim ChiediElimina As Boolean

        Try
            If ClsObj IsNot Nothing Then

                ' A new row starts from defaults before the dialog is shown.
                If GlobalManagementFunction.NewSetDefault = Funct Then
                    ClsObj.Imballi_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Imballi_Riga_Current)
                End If

                Cancella = False ' SE RIPORTA INDIETRO ALLORA IMPOSTO IL SOTTODOCUMENTO CON STATO NON CANCELLABILE
                ChiediElimina = False
                ' ChiediElimina is set only when editing an existing row, so cancelling that
                ' dialog leaves the list untouched. Cancelling a new row instead sets Cancella and
                ' continues to both list updates below.
                If Funct = GlobalManagementFunction.GetDataFromRow Then ChiediElimina = True

                Select Case Funct
                    Case GlobalManagementFunction.GetDataFromRow, GlobalManagementFunction.NewSetDefault

                        If Conv(Riga, VariantType.Integer, "") > ClsObj.Imballi_Righe.Count Then
                            ClsObj.Imballi_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Imballi_Riga_Current)
                            ' A row number past the end means a new row, so a cancel must not take
                            ' the early exit.
                            ChiediElimina = False
                        ElseIf Funct = GlobalManagementFunction.GetDataFromRow Then
                            ' PASSO DALLA LISTA IL SOTTOELEMENTO SELEZIONATO
                            ClsObj.Imballi_Riga_Current = ClsObj.Imballi_Righe.Item(Conv(Riga, VariantType.Integer, ""))
                        End If

                        ' The owner window is dimmed while the modal dialog is open, and opacity
                        ' is restored on every exit path, including the error handler.
                        Me.Opacity = 0.5
                        Dim iForm As New RigaEditWindow
                        iForm.Riga = ClsObj.Imballi_Riga_Current
                        iForm.Owner = Me
                        ' ShowDialog returns a nullable Boolean; a dialog closed without a result
                        ' counts as cancel here.
                        If iForm.ShowDialog Then
                            ClsObj.Imballi_Riga_Current = iForm.Riga
                        Else
                            ' SE NON SALVO ALLORA ELIMINO L'ELEMENTO
                            Cancella = True
                            If ChiediElimina Then
                                Me.Opacity = 1
                                Exit Sub

                            End If
                        End If
                        Me.Opacity = 1

                End Select


                ' AGGIORNO LA LISTA  ...c'è il ByRef che lo fa in automatico
                ClsObj.Imballi_Righe = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.Imballi_Righe, ClsObj.Imballi_Riga_Current)

                ' ELIMINO SOTTODOCUMENTO
                If Cancella Then
                    ' Runs a second update with GoNext when the dialog was cancelled for a new
                    ' row.
                    ClsObj.Imballi_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.GoNext, Riga, ClsObj.Imballi_Righe, ClsObj.Imballi_Riga_Current)
                End If

                ' Redraws the list view from Imballi_Righe after any change.
                ClsObj.RefreshListView_Righe(True, False)

            End If

        Catch ex As Exception
            ' errore nella gestione della riga
            Me.Opacity = 1
            ' The error is shown and not rethrown, so the click guard and the window opacity are
            ' always restored.
            Wpf_MessageBox(ex.Message, Me.Title, Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
        End Try

    End Sub


    ''' <summary>
    ''' The Functions menu exists only for saved records. Sales get duplication (with permission)
    ''' and package labels; purchases get the import submenu (with permission).
    ''' </summary>
    Public Sub CreaBarraMenu()

        Dim w As System.Windows.Controls.MenuItem

        ' ULTERIORE MENU SE NON INSERIMENTO
        If IsInsert = False Then
            Dim w0 As System.Windows.Controls.MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni", Nothing, "", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None)
            w0.Items.Add(GlobalF35.Wpf_SetMenuItem("Tracciatura Posizione", Sub() Monitoraggio(), "search.png", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))

            ' SOLO SE INSERIMENTO VENDITA
            If TipoTrasporto = GEA_TipoListino.Vendite Then
                If IsFormPermit(Me.Name) Then
                    w0.Items.Add(GlobalF35.Wpf_SetMenuItem("Duplica Documento", Sub() DuplicaDocumento(), "copy.png", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))
                End If
                ' This handler is passed by AddressOf and so has the sender and e signature; the
                ' other entries use lambdas.
                w0.Items.Add(GlobalF35.Wpf_SetMenuItem("Stampa Etichette Pacchi", AddressOf NewStampaEtic, "barcode.png", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))
            Else
                If IsFormPermit(Me.Name) Then
                    w = GlobalF35.Wpf_SetMenuItem("Importa", Nothing, "Import.png", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None)
                    w.Items.Add(GlobalF35.Wpf_SetMenuItem("Righe Offerte", Sub() ImportaPreventivi(), "Import.png", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))
                    w.Items.Add(GlobalF35.Wpf_SetMenuItem("Righe Ordini", Sub() ImportaOrdini(), "Import.png", "", Nothing, Nothing, "", Input.ModifierKeys.None, Input.Key.None))
                    w0.Items.Add(w)
                End If
            End If
            ' INSERISCO NELLA BARRA DEI MENU
            UC_MenuBar.AddMenu(w0)
        End If

    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' The window closes only after a successful save.
    ''' </summary>
    Private Sub btnOk_Click()
        If FSave(True) = False Then Exit Sub
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' A purchase needs an SSCC code before anything is bound. The window is disabled while binding
    ''' and saving, then set back to its previous state instead of forced to enabled. Returns False
    ''' when validation fails, the user declines, or Salva reports errors.
    ''' </summary>
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean

        If TipoTrasporto = GEA_TipoListino.Acquisti Then
            If Conv(TxtCod.Text, VariantType.String, "") = "" Then
                Wpf_MessageBox("Inserire il codice SSCC", "", Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
                Return False
            End If
        End If

        Dim Enab As Boolean

        Enab = Me.IsEnabled
        Me.IsEnabled = False

        AssociaControlliKey(GlobalIOMode.BindControl_ToId)
        FSave = AssociaControlli(GlobalIOMode.BindControl_ToId, ChiediConferma)

        Me.IsEnabled = Enab

    End Function

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)

        ' In the save direction the key is read back only on insert, so an existing record's KeyID
        ' is never taken from the locked text box.
        If Direction = GlobalIOMode.BindId_ToControl Or IsInsert Then
            LabelTipoTrasporto.Text = "VENDITA"
            If TipoTrasporto = GEA_TipoListino.Acquisti Then
                LabelTipoTrasporto.Text = "ACQUISTO"
            End If
            ' CODICE
            BindControl(Direction, KeyID, TxtCod, 0, "", "")
        End If

    End Sub

    ''' <summary>
    ''' Binds each ClsObj field to its control in the given direction. Loading builds a new ClsObj
    ''' tied to the list view. Saving clears KeyID on insert, can ask for confirmation and then
    ''' calls Salva. If the user declines, the function exits with its default False and nothing is
    ''' saved.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean

        If Direction = GlobalIOMode.BindId_ToControl Then
            ClsObj = New LormeTo.ImballoSSCC(KeyID, True, Nothing, Nothing, "", UC_ListWiew)

        End If

        If Direction = GlobalIOMode.BindControl_ToId Then
            ' se inserimento resetto il codice
            If IsInsert Then KeyID = ""

            Dim NuovoObj As New LormeTo.ImballoSSCC(KeyID, False, Nothing, Nothing, "", Nothing)

            If ChiediConferma Then
                ' The default button is No, so pressing Enter does not save.
                If Wpf_MessageBox(Traduci("Si vuole salvare la registrazione ?"), Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) <> Forms.DialogResult.Yes Then
                    Exit Function
                End If
            End If

        End If

        ' SSCC   STATO TRASPORTO 
        BindControl(Direction, ClsObj.StatoTrasporto, ComboStatoTrasporto, 20, "", "TI_STATO")

        ' CODICE CLIENTE CON CUI è STATO ANCHE FATTURATO IL DOCUMENTO 
        BindControl(Direction, ClsObj.CliForFat, LinkTable_CliForFatt.TxtCod, 5, "", "TI_CLIFOR")

        BindControl(Direction, ClsObj.CodSedeOp, Text_CodSedeOp, 3, "", "TI_CODSEDEOP")

        ' MAGAZZINO DESTINAZIONE
        BindControl(Direction, ClsObj.Magaz, LinkTable_Magaz, 5, "", "TI_MAGAZ")

        ' VS RIFERIMENTO
        BindControl(Direction, ClsObj.VsRif, TxtVsRif, 50, "", "TI_VSRIF")

        ' VETTORE
        BindControl(Direction, ClsObj.Vettore, Combo_Vettore, 5, "", "TB_VETTORE")

        ' DATA INIZIO TRASPORTO
        BindControl(Direction, ClsObj.InizioTrasp, DateTimeDataInizioTrasp, 0, "", "TI_INIZIOTRASP")

        ' DATA DI CONSEGNA STIMATA
        BindControl(Direction, ClsObj.DataCons, DateTimeDataCons, 0, "", "TI _DATACONS")

        ' NOTE
        BindControl(Direction, ClsObj.Note, TxtNote, 0, "", "TI_NOTE")

        ' TRAGITTO
        BindControl(Direction, ClsObj.Tragitto, TxtTragitto, 0, "", "TI_TRAGITTO")

        ' TIPO DOCUMENTO DI RIFERIMENTO
        BindControl(Direction, ClsObj.TipoDocumento, ComboTipoDocumento, 1, "", "TI_DOCUMENTO")

        ' NUMERO PKEY
        BindControl(Direction, ClsObj.NumeroPkey, TxtNumero_PKey, 0, "", "")

        'DOC
        BindControl(Direction, ClsObj.NumDoc.Serie, UC_NumDoc.TxtSerie, 1, "", "TI_TIPODOC")
        BindControl(Direction, ClsObj.NumDoc.Numero, UC_NumDoc.TxtNumero, 0, "", "TI_NUMDOC")
        BindControl(Direction, ClsObj.NumDoc.Ext, UC_NumDoc.TxtExt, 50, "", "TI_TIPOEXTDOC")
        BindControl(Direction, ClsObj.NumDoc.Data, UC_NumDoc.DateDataDoc, 0, "", "TI_DATADOC")

        ' SE IN VISUALIZZAZIONE ASSOCIO GLI ALTRI CAMPI
        If Direction = GlobalIOMode.BindId_ToControl Then

            ' Loading only: turns the stored letter into a combo index. For example, "F" selects
            ' index 2, "Fattura"; an unknown or empty code stays on index 0.
            ComboTipoDocumento.SelectedIndex = 0
            Select Case ClsObj.TipoDocumento
                Case "D"
                    ComboTipoDocumento.SelectedIndex = 1
                Case "F"
                    ComboTipoDocumento.SelectedIndex = 2
                Case "B"
                    ComboTipoDocumento.SelectedIndex = 3
                Case "A"
                    ComboTipoDocumento.SelectedIndex = 4
            End Select

            ' OPERATORE
            BindControl(Direction, ClsObj.Operatore, TxtOperatore, 0, "", "")

            ' DATA ULTIMA MODIFICA
            BindControl(Direction, ClsObj.DataUltMod, DateTimeDataUltMod, 0, "", "")

        End If

        ' SE SALVATAGGIO, ALLORA FACCIO IL SALVA 

        If Direction = GlobalIOMode.BindControl_ToId Then

            ' The transport direction is set on the object before Salva, and the SSCC text is
            ' passed to it. A result greater than zero means failure: the function returns False
            ' and skips SetClsLink.
            ClsObj.TipoTrasporto = TipoTrasporto
            Dim Err As Integer
            Err = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtCod.Text, VariantType.String, ""), True)
            If Err > 0 Then
                AssociaControlli = False
                Exit Function
            End If
        End If
        ' Points the menu bar at the current object after every load or successful save.
        UC_MenuBar.SetClsLink(ClsObj)

        AssociaControlli = True

    End Function

    ' STAMPA
    Public Function FPrint() As Boolean

        ' Saves without asking, then prints; returns False when the save fails.
        If FSave(False) Then
            ClsObj.Print("Base", "", Nothing, Nothing)

            FPrint = True
        End If

    End Function

    ' ELIMINA 
    Public Sub EliminaRecord()
        Dim Err As Integer

        ' Reads the key from the controls (only when inserting, see AssociaControlliKey), then
        ' deletes through a fresh object. On errors the window stays open; on success it closes
        ' with True.
        AssociaControlliKey(GlobalIOMode.BindControl_ToId)

        ClsObj = New LormeTo.ImballoSSCC(KeyID, False, Nothing, Nothing, "", Nothing)

        Err = ClsObj.Elimina(KeyID, Nothing, True, Nothing)
        If Err > 0 Then
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        End If

        Me.DialogResult = True

    End Sub

    ' DUPLICA DOCUMENTO
    Public Sub DuplicaDocumento()
        Dim t As String = ""

        t = t & Traduci("Questo comando crea una copia del documento corrente. Procedere alla duplicazione ?") & vbCrLf

        ' Default is No. On Yes the current record is saved, CreaNuovoTrasportoVendita returns the
        ' copy's key, and the window reloads to show the copy.
        If GlobalF35.Wpf_MessageBox(t, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then

            If FSave(False) Then
                KeyID = ClsObj.CreaNuovoTrasportoVendita(False)
                CaricaControlli()
            End If

        End If

    End Sub


    Public Sub Monitoraggio()

        ' Shows only a message.
        Messaggio("Contattare il servizio di assistenza ", "", True, False, False)

    End Sub

    ' STAMPA ETICHETTE PACCHI
    Public Sub NewStampaEtic(sender As Object, e As EventArgs)
        StampaEtichette()
    End Sub

    ''' <summary>
    ''' Saves first, then builds a label job from the linked document: destination code with its
    ''' registry data, document number and date, SSCC, and one line per package row with its lot and
    ''' expiry date.
    ''' </summary>
    Public Sub StampaEtichette()
        If FSave(False) = False Then Exit Sub

        ClsObj.SetDatiDocFromDocPKey()

        ' Frm peer immagine su stampa				
        Dim AnagEtich As New LormeTo.EtichettePacchi(False, "", True)  ' pring  in false carico tutto senza campare su frmPAr

        AnagEtich.CodCli = ClsObj.Doc_CodDest
        Dim r As AnagRead = GetAnagRead(AnagEtich.CodCli)
        AnagEtich.CodCli_DatiAnag = r.DatiAnag

        AnagEtich.NumDoc_Es = ClsObj.NumDoc
        AnagEtich.DataDoc = ClsObj.NumDoc.Data

        AnagEtich.SSCC = ClsObj.SSCC

        ' ARRICCHISCO CON I DATI DEL PRODOTTO
        Dim i As LormeTo.Imballi_Riga
        For Each i In ClsObj.Imballi_Righe
            Dim p As Documenti_Riga
            p = New Documenti_Riga
            p.SetDefault()
            p = i.Prodotto

            ' IN QUESTO CASO CONSIDERO IL N' DI COLLI COMPLETAMENTE CONTENUTI A KG

            p.Qta.Qta = i.NumColli
            AnagEtich.AddRiga(p, i.Prodotto.Lotto, 0, i.DataScad)
        Next

        AnagEtich.StampaEtichette("I")


    End Sub

    Public Sub ImportaPreventivi()
        fImportaOrdini(True)
    End Sub
    Public Sub ImportaOrdini()
        fImportaOrdini(False)
    End Sub

    ''' <summary>
    ''' Preventivi selects quotes instead of orders as the source. The SSCC is captured before
    ''' saving; if it was empty (a new record), the code set by the save is used. KeyID is then set
    ''' to it so that CaricaControlli reloads the saved record, including the imported rows.
    ''' </summary>
    Public Sub fImportaOrdini(Optional ByVal Preventivi As Boolean = False)
        Dim s As String

        s = ClsObj.SSCC

        If FSave(False) Then
            ' SE è vuoto lo prelevo 
            If s = "" Then s = ClsObj.SSCC
            KeyID = s

            Me.Opacity = 0.5
            Dim f As New SelectDocument_WPF
            f.TipoDocumento = GEA_TipoDocumento.OrdineClienti
            If Preventivi Then
                f.TipoDocumento = GEA_TipoDocumento.PreventivoClienti
            End If

            ' Only documents for the invoiced customer or supplier of this record are offered.
            f.InputCodCli = ClsObj.CliForFat
            If f.ShowDialog Then
                ' A wait cursor is shown during the import and cleared afterwards.
                Me.Cursor = Input.Cursors.Wait
                ClsObj.ImportaOrdini(f.OutputSelected)
                Me.Cursor = Nothing
            End If
            Me.Opacity = 1

            KeyID = s
            CaricaControlli()

        End If

    End Sub

End Class
