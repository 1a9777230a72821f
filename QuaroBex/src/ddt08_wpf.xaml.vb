' Edits one ImballoSSCC record and its rows, keyed by KeyID, and handles saving, deleting,
' printing, duplicating and label printing. On load, CaricaControlli builds ClsObj from the key
' and copies its fields into the controls. Saving goes through FSave, which copies the controls
' back into that same ClsObj and calls Salva. Printing, duplication and label printing all save
' first without asking. Row edits open Imballi_wpf modally and then rebuild Imballi_Righe through
' Load_WpfListView_RowManagement. ClsObj is shared by every handler and is replaced on load, on
' duplication and on delete.
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base.Global
Imports LormeTo.Gea
Imports ClsB_Base
Imports LormeTo

Public Class DeliveryNoteWindow

    ''' <summary>
    ''' Record key, read from TxtCod when inserting, blanked before an insert save and replaced by
    ''' the new key after duplication.
    ''' </summary>
    Private KeyID As String
    ''' <summary>
    ''' Decides whether the key panel stays editable, whether the key is written back from TxtCod,
    ''' and how the menu bar is set up.
    ''' </summary>
    Private IsInsert As Boolean
    ''' <summary>
    ''' Created only when reading the controls, so CaricaControlli must run before any write path
    ''' uses it.
    ''' </summary>
    Private ClsObj As LormeTo.ImballoSSCC
    Public Sub New(ByVal iKeyID As String, ByVal iIsInsert As Boolean)
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        KeyID = iKeyID
        IsInsert = iIsInsert

    End Sub

    ''' <summary>
    ''' The combo items must exist before CaricaControlli so that the Documento code can be shown as
    ''' one of them. PanelKey is locked after loading, so an existing record's key cannot change.
    ''' </summary>
    Private Sub MAGA02_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ClsB_Base.GlobalF35.SetWindow(Me, "Gestione Imballi Logistici")

        GarroNor.GeaForm.VerificaCodiceIdentificazione()

        'attiva o disattiva toolbars
        UC_MenuBar.SetControl(IsInsert, New LormeTo.ImballoSSCC())

        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        ' The lambda calls FPrint and discards its Boolean result, because the menu event expects
        ' no return value.
        AddHandler UC_MenuBar.FPrint, Sub() FPrint()

        AddHandler UC_ListWiew.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga

        AddHandler UC_ListWiew.Row_KeyManagement, AddressOf ListView_Row_KeyManagement


        CreaBarraMenu()
        ComboDocumento.Items.Clear()
        ComboDocumento.Items.Add("DDT")
        ComboDocumento.Items.Add("Fattura")
        ComboDocumento.Items.Add("Altro")

        TxtNumero_PKey.IsEnabled = False

        UC_NumDoc.SetControl("Documento")


        ' The admin panel is hidden by default. For admin users it is shown but disabled, so it is
        ' view-only.
        PanelAmministratore.Visibility = Windows.Visibility.Hidden
        If GBLUSER_ADMIN = True Then
            PanelAmministratore.IsEnabled = False
            PanelAmministratore.Visibility = Windows.Visibility.Visible
        End If

        CaricaControlli()
        If IsInsert = False Then PanelKey.IsEnabled = False

        ' Without edit permission the OK button is hidden, though the menu bar save handler is
        ' still wired.
        If ClsB_Base.Form.IsFormPermit(Name, "", ClsB_Base.FormPermit_Verify.Modifica) = False Then
            btnOk.Visibility = Windows.Visibility.Hidden
        End If

    End Sub

#Region "Gestione ListView e Click"

    Public Sub CaricaControlli()
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.ReadClass)
        AssociaControlli(ClsB_Base.Global.GlobalIOMode.ReadClass, True)
    End Sub
    ''' <summary>
    ''' Clears the click flag while the row dialog is open, so repeated click events are ignored
    ''' until editing finishes. ListView_Row_KeyManagement catches its own errors, so the flag is
    ''' always restored.
    ''' </summary>
    Public Sub LV_Selection_Click_NRiga(ByVal NRiga As Integer)
        If ClsObj.ListView_Row_EventRowClickEnabled = False Then Exit Sub
        ClsObj.ListView_Row_EventRowClickEnabled = False
        ListView_Row_KeyManagement(GlobalManagementFunction.Edit, NRiga)
        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub
    ''' <summary>
    ''' For Edit and Insert, opens the row dialog on Imballi_Riga_Current, then rebuilds the row
    ''' list through ClsObj for any function.
    ''' </summary>
    Public Sub ListView_Row_KeyManagement(ByVal Funct As ClsB_Base.Global.GlobalManagementFunction, ByVal Riga As String)
        Try

            If ClsObj Is Nothing Then Exit Sub
            'Richiede anche la lettura dei dati precedenti per poter sostituire solo quelli specifici della tupla
            If Funct = ClsB_Base.Global.GlobalManagementFunction.Insert Then
                ClsObj.Imballi_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Imballi_Riga_Current)
            End If
            Dim Aggiornato As Boolean = False
            Dim gestInv As Boolean = False
            If Funct = ClsB_Base.Global.GlobalManagementFunction.Edit Then
                gestInv = True
            End If

            If Funct = ClsB_Base.Global.GlobalManagementFunction.Edit Or Funct = ClsB_Base.Global.GlobalManagementFunction.Insert Then
                ' A row number past the end is treated as a new row. Example: with 3 rows, Riga
                ' "4" gives 4 > 3, so defaults are loaded and cancelling does not exit early.
                If Conv(Riga, VariantType.Integer) > ClsObj.Imballi_Righe.Count Then
                    ClsObj.Imballi_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Imballi_Riga_Current)
                    gestInv = False
                ElseIf Funct = ClsB_Base.Global.GlobalManagementFunction.Edit Then
                    ClsObj.Imballi_Riga_Current = ClsObj.Imballi_Righe(Conv(Riga, VariantType.Integer))
                End If
                ' Dims the window while the modal dialog is open. Every exit path, including the
                ' Catch, resets it to 1.
                Opacity = 0.5

                ' Apre la finestra di dettaglio riga
                Dim wnd As New Imballi_wpf
                wnd.Riga = ClsObj.Imballi_Riga_Current
                wnd.Owner = Me
                If wnd.ShowDialog = True Then
                    ClsObj.Imballi_Riga_Current = wnd.Riga
                Else
                    ' On cancel, an existing row being edited is left untouched by exiting early.
                    ' A new row instead triggers a second reload with ValidateEQuit.
                    Aggiornato = True
                    If gestInv = True Then
                        Opacity = 1
                        Exit Sub
                    End If
                End If
                Opacity = 1
            End If


            ' ricarica la lista
            ClsObj.Imballi_Righe = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.Imballi_Righe, ClsObj.Imballi_Riga_Current)
            ' Ricarica ancora la lista per un eventuale sistemazione riga creata incompleta
            If Aggiornato = True Then ClsObj.Imballi_Righe = ClsObj.Load_WpfListView_RowManagement(ClsB_Base.Global.GlobalManagementFunction.ValidateEQuit, Riga, ClsObj.Imballi_Righe, ClsObj.Imballi_Riga_Current)
            ClsObj.RefreshListView_Righe()
        Catch ex As Exception
            Opacity = 1
            Messaggio(ex.Message)

        End Try
    End Sub

    Public Sub CreaBarraMenu()
        Dim ItemFunzioni As MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni")


        ' Duplication is offered only with edit permission; label printing is always offered.
        If ClsB_Base.Form.IsFormPermit(Name, "", ClsB_Base.FormPermit_Verify.Modifica) = True Then
            ItemFunzioni.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Duplica Documento", AddressOf DuplicaDocumento, "copy.png"))
        End If
        ItemFunzioni.Items.Add(ClsB_Base.GlobalF35.Wpf_SetMenuItem("Stampa Etichette Pacchi", New RoutedEventHandler(AddressOf NewStampaEtic), "barcode.png"))

        UC_MenuBar.AddMenu(ItemFunzioni)

    End Sub

    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub
    ''' <summary>
    ''' The window closes with a True result only when the save succeeded.
    ''' </summary>
    Private Sub btnOk_Click()
        If FSave() = False Then Exit Sub
        DialogResult = True
    End Sub

    ''' <summary>
    ''' Disables the window during the write to block input, then restores its previous enabled
    ''' state.
    ''' </summary>
    Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim oldEnable As Boolean
        oldEnable = IsEnabled
        IsEnabled = False

        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.WriteClass)
        FSave = AssociaControlli(ClsB_Base.Global.GlobalIOMode.WriteClass, ChiediConferma)

        IsEnabled = oldEnable
    End Function

    Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)

        ' On read the key is always shown. On write it is taken from TxtCod only when inserting,
        ' since an existing key is locked.
        If (Direction = GlobalIOMode.ReadClass Or IsInsert = True) Then
            BindControl(Direction, KeyID, TxtCod, 0)
        End If

    End Sub

    ''' <summary>
    ''' Runs the same BindControl calls in both directions. Read creates ClsObj first; write asks
    ''' for confirmation before touching anything.
    ''' </summary>
    Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean

        'Inizializzazione classe
        If Direction = GlobalIOMode.ReadClass Then

            ClsObj = New LormeTo.ImballoSSCC(KeyID, True, , , , UC_ListWiew)
        End If

        'Inizializzazione Chiave
        If Direction = GlobalIOMode.WriteClass Then
            If IsInsert = True Then KeyID = ""
            Dim ClsObjNew As New LormeTo.ImballoSSCC(KeyID)
            If ChiediConferma = True Then
                ' Answering anything but Yes returns False before any field is written back.
                If GlobalF35.Wpf_MessageBox(Traduci("Si vuole salvare la registrazione ?"), Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) <> System.Windows.Forms.DialogResult.Yes Then AssociaControlli = False : Exit Function
            End If
        End If


        BindControl(Direction, ClsObj.Documento, ComboDocumento, 1)

        BindControl(Direction, ClsObj.NumDoc.Serie, UC_NumDoc.TxtSerie, 1)
        BindControl(Direction, ClsObj.NumDoc.Numero, UC_NumDoc.TxtNumero, 0)
        BindControl(Direction, ClsObj.NumDoc.Ext, UC_NumDoc.TxtExt, 50)
        BindControl(Direction, ClsObj.NumDoc.Data, UC_NumDoc.DateDataDoc, 0)



        BindControl(Direction, ClsObj.NumeroPkey, TxtNumero_PKey, 0)

        ' Maps stored codes D, F and A to the combo texts. Any other code leaves the text as the
        ' binding set it.
        If Direction = GlobalIOMode.ReadClass Then
            If ClsObj.Documento = "D" Then
                ComboDocumento.Text = "DDT"
            ElseIf ClsObj.Documento = "F" Then
                ComboDocumento.Text = "Fattura"
            ElseIf ClsObj.Documento = "A" Then
                ComboDocumento.Text = "Altro"
            End If

            ' Operator and last-modified date are only displayed, never written back.
            BindControl(Direction, ClsObj.Operatore, TxtOperatore, 0)

            BindControl(Direction, ClsObj.DataUltMod, DateTimeDataUltMod, 0)
        End If

        If Direction = GlobalIOMode.WriteClass Then
            Dim ris As Integer
            ' A result above zero means the save failed, and FSave reports False. The code typed
            ' in TxtCod is passed to Salva separately.
            ris = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text, VariantType.String), True)
            If ris > 0 Then Return False
        End If
        ' Links the menu bar to ClsObj after both a load and a successful save.
        UC_MenuBar.SetClsLink(ClsObj)
        Return True

    End Function


    ''' <summary>
    ''' Saves without asking and prints the "Base" layout only if the save succeeded; otherwise it
    ''' returns False.
    ''' </summary>
    Function FPrint() As Boolean
        If FSave(False) = True Then
            ClsObj.Print("Base")
            FPrint = True
        End If
    End Function
    Public Sub EliminaRecord()
        Dim Risp As Integer

        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.WriteClass)

        ' Reloads a fresh instance for the key, so unsaved edits in the old ClsObj are discarded.
        ClsObj = New LormeTo.ImballoSSCC(KeyID, False)
        Risp = ClsObj.Elimina(KeyID)
        ' Failure shows ValidateError if it has text. Success closes the window with a True
        ' result.
        If Risp > 0 Then
            Dim ErrText As String = Conv(ClsObj.ValidateError, VariantType.String)
            If ErrText <> "" Then Messaggio(ErrText)
        Else
            DialogResult = True
        End If

    End Sub

    Public Sub DuplicaDocumento()
        'Richiesta Conferma
        Dim TextMsg As String = ""

        TextMsg = TextMsg & Traduci("Questo comando crea una copia del documento corrente. Procedere alla duplicazione ?") & vbCrLf

        If GlobalF35.Wpf_MessageBox(TextMsg, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) <> System.Windows.Forms.DialogResult.Yes Then Exit Sub
        'duplica
        If FSave(False) = True Then
            ' Saves the current record, creates the copy, then reloads the controls, so the window
            ' now shows the copy under its new key.
            KeyID = ClsObj.CreaNuovoMovimento()
            CaricaControlli()
        End If
    End Sub

#End Region
#Region "Stampa Etichette"

    ''' <summary>
    ''' Adapts the menu item's RoutedEventHandler signature to StampaEtichette.
    ''' </summary>
    Sub NewStampaEtic(sender As Object, e As EventArgs)
        StampaEtichette()
    End Sub
    Sub StampaEtichette()
        If FSave(False) = False Then Exit Sub
        ' Fills the document data before Doc_CodDest, NumDoc and SSCC are read for the labels.
        ClsObj.SetDatiDocFromDocPKey()

        Dim ClsEtic As New EtichettePacchi(False)
        ClsEtic.CodCli = ClsObj.Doc_CodDest
        ClsEtic.CodCli_DatiAnag = Gea.GetAnagRead(ClsEtic.CodCli).DatiAnag
        ClsEtic.NumDoc_Es = ClsObj.NumDoc
        ClsEtic.DataDoc = ClsObj.NumDoc.Data
        ClsEtic.SSCC = ClsObj.SSCC

        For Each Riga As LormeTo.Imballi_Riga In ClsObj.Imballi_Righe
            Dim DocRiga As New LormeTo.Documenti_Riga
            DocRiga.SetDefault()
            DocRiga.Art = Riga.Art
            DocRiga.DescrArt = Riga.DescrArt
            ' Each label row takes Colli as its quantity, along with the row's lot and expiry
            ' date.
            DocRiga.Qta = Riga.Colli
            ClsEtic.AddRiga(DocRiga, Riga.Lotto, 0, Riga.DataScad)
        Next
        ClsEtic.StampaEtichette("I")

    End Sub
#End Region

End Class
