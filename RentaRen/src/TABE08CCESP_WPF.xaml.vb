' Provides a WPF dialog for creating or editing a fixed-asset category record identified by a
' code. On load it sets up the window, wires the menu bar's save, exit, delete and print events,
' configures four account link tables, and then binds the key and the record's fields to the
' controls. Saving runs the same bindings in the opposite direction and then calls the record's
' Salva. The ClsObj field holds the record: loading creates it, and save, print and the menu-bar
' link reuse it. Deleting replaces it with a fresh instance. A successful save or delete closes
' the dialog with DialogResult True.
Imports System.Windows
Imports ClsB_Base
Imports LormeTo
Imports GarroNor

Partial Public Class FixedAssetCategoryForm
    ''' <summary>
    ''' Holds the record code passed in by the caller; during a save in insert mode it is bound
    ''' against TxtCod.
    ''' </summary>
    Private KeyCod As String
    Private IsInsert As Boolean
    ''' <summary>
    ''' Created by the DbToCtrl binding at load; saving assumes it already exists, so
    ''' AssociaControlli must run in DbToCtrl mode before any save or print.
    ''' </summary>
    Private ClsObj As LormeTo.CategoriaCespiti

#Region " New() "
    Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        MyBase.New()
        InitializeComponent()
        Me.KeyCod = iKeyCod
        Me.IsInsert = iIsInsert
    End Sub
#End Region

#Region " Apertura/Chiusura Form "
    Private Sub TABE08CCESP_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Call GlobalF35.SetWindow(Me, "Gestione Categoria Cespiti", True, True)
        Call GeaForm.VerificaCodiceIdentificazione(False)

        'IMPOSTAZIONI INIZIALI DELLA TOOLBAR - MENU BUTTON - STANDARD
        Call UC_MenuBar.SetControl(Me.IsInsert, New LormeTo.CategoriaCespiti(""), False, Nothing, False, False, False, False)
        ' These handlers are attached on every Loaded event, so the bar's buttons reach the same
        ' save, exit, delete and print paths as the form's own buttons.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        'IMPOSTAZIONI INIZIALI LINKTABLE
        Call ALRINO.SetLinkTables(LinkTableConto_AO, GEA_SetLinkTable.Contropartita, "Conto Ammortamento Ordinario", "", True, True, False)
        Call ALRINO.SetLinkTables(LinkTableFondo_AO, GEA_SetLinkTable.Contropartita, "Fondo Ammortamento Ordinario", "", True, True, False)
        Call ALRINO.SetLinkTables(LinkTableConto_AA, GEA_SetLinkTable.Contropartita, "Conto Ammortamento Anticipato", "", True, True, False)
        Call ALRINO.SetLinkTables(LinkTableFondo_AA, GEA_SetLinkTable.Contropartita, "Fondo Ammortamento Anticipato", "", True, True, False)

        ' The key is bound before the other fields because AssociaControlli builds ClsObj from
        ' KeyCod.
        Call Me.AssociaControlliKey([Global].GlobalIOMode.DbToCtrl)
        Call Me.AssociaControlli([Global].GlobalIOMode.DbToCtrl)

        ' In edit mode the key panel is disabled, so the existing code cannot be changed.
        If Me.IsInsert = False Then PanelKey.IsEnabled = False
        'SE L'UTENTE NON HA IL PERMESSO DI AGGIORNAMENTO 
        If IsFormPermit(Me.Name, "", FormPermit_Verify.Aggiornamento) = False Then btnOk.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        If Me.FSave() = False Then Exit Sub
        ' Publishes the saved code in a global only after FSave succeeds, so that value is set
        ' just on a confirmed save.
        GBL_W_CODICE_MODIFICATO = TxtCod.Text
        Me.DialogResult = True
    End Sub
#End Region

#Region " FSave Form "
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        'MANCA LA CHIAVE PRIMARIA
        If Conv(TxtCod.Text, VariantType.String, "") = "" Then Wpf_MessageBox("Inserire il codice", "", Windows.Forms.MessageBoxButtons.OK, Windows.MessageBoxImage.None, Windows.MessageBoxResult.None, False, False) : Return False

        ' Binds the key first so that the record-existence check and the save both see the current
        ' code.
        Call Me.AssociaControlliKey([Global].GlobalIOMode.CtrlToDb)
        FSave = Me.AssociaControlli([Global].GlobalIOMode.CtrlToDb, ChiediConferma)
    End Function


    Public Sub AssociaControlliKey(ByVal Direction As [Global].GlobalIOMode)
        'LEGAME FRA LE KEY E I CONTROLLI E OPERAZIONI PER ATTIVARE/DISATTIVARE LE KEY
        If Direction = [Global].GlobalIOMode.DbToCtrl OrElse Me.IsInsert = True Then
            Call [Global].BindControl(Direction, KeyCod, TxtCod, 3, "", "")
        End If
    End Sub

    Public Function AssociaControlli(ByVal Direction As [Global].GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim SqlErr As Integer
        Dim tmpObj As LormeTo.CategoriaCespiti
        Dim xMsg As String

        'OGGETTO DA AGGIORNARE
        If Direction = [Global].GlobalIOMode.DbToCtrl Then ClsObj = New LormeTo.CategoriaCespiti(KeyCod)

        If Direction = [Global].GlobalIOMode.CtrlToDb Then
            ' Used only to test whether a record with this key already exists, so the confirmation
            ' text can warn about overwriting.
            tmpObj = New LormeTo.CategoriaCespiti(KeyCod)
            'EVENTUALI CONTROLLI/FORMATTAZIONI/ELABORAZIONI PRIMA DEL SALVATAGGIO
            If ChiediConferma = True Then
                xMsg = Traduci("Si vuole salvare la registrazione ?", [Global].GlobalLanguage.Corrente, True, True, False)
                If Me.IsInsert = True Then
                    ' The overwrite warning appears only in insert mode and only when confirmation
                    ' is requested. FPrint asks for confirmation only in insert mode.
                    If tmpObj.Exist = True Then
                        xMsg = "" : xMsg &= Traduci("Attenzione !!", [Global].GlobalLanguage.Corrente, True, True, False) & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave", [Global].GlobalLanguage.Corrente, True, True, False) & " : " & Conv(KeyCod, VariantType.String, "") & vbCrLf
                        xMsg &= Traduci("Si vuole sovrascrivere ?", [Global].GlobalLanguage.Corrente, True, True, False)
                    End If
                End If
                ' The default button is No (Button2). Any answer other than Yes leaves the
                ' function early with its default value False, which cancels the save.
                If Wpf_MessageBox(xMsg, Me.Title, Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, CType(Windows.Forms.MessageBoxDefaultButton.Button2, Windows.MessageBoxResult), False, False) <> Windows.Forms.DialogResult.Yes Then Exit Function
            End If
        End If

        'DESCRIZIONE BINDING BETWEEN DB and CONTROL 
        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" & vbCrLf & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"
        Call [Global].BindControl(Direction, ClsObj.Descrizione, TxtDescri, 30, "", "TA_DESCRI")
        Call [Global].BindControl(Direction, ClsObj.PercAO, TxtPerc_AO, 0, "", "TA_PERC_AO")
        Call [Global].BindControl(Direction, ClsObj.ContoAO, LinkTableConto_AO, 0, "", "TA_CONTO_AO")
        Call [Global].BindControl(Direction, ClsObj.FondoAO, LinkTableFondo_AO, 0, "", "TA_FONDO_AO")
        Call [Global].BindControl(Direction, ClsObj.PercAA, TxtPerc_AA, 0, "", "TA_PERC_AA")
        Call [Global].BindControl(Direction, ClsObj.ContoAA, LinkTableConto_AA, 0, "", "TA_CONTO_AA")
        Call [Global].BindControl(Direction, ClsObj.FondoAA, LinkTableFondo_AA, 0, "", "TA_FONDO_AA")

        'CARICO SU DISCO LE MODIFICHE
        If Direction = [Global].GlobalIOMode.CtrlToDb Then
            ' Passes the menu bar's skip-validation flag and the trimmed code text. A result
            ' greater than zero is treated as failure.
            SqlErr = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtCod.Text, VariantType.String, ""))
            If SqlErr > 0 Then Return False
        End If

        ' Runs after both loading and a successful save, so the menu bar always points at the
        ' current ClsObj.
        Call UC_MenuBar.SetClsLink(ClsObj)
        Return True
    End Function
#End Region

#Region " FUNZIONI CONTROLLO RECORD "
    Public Function FPrint() As Boolean
        If FSave(IsInsert) = True Then
            ' Printing happens only after a save succeeds (silent outside insert mode), so the
            ' printout matches the stored record.
            Call ClsObj.Print("Base", "", Nothing, Nothing)
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub EliminaRecord()
        Dim SqlErr As Integer

        ' In insert mode this reads the code from the text box; otherwise the constructor's key is
        ' used.
        Call Me.AssociaControlliKey([Global].GlobalIOMode.CtrlToDb)
        ClsObj = New LormeTo.CategoriaCespiti(KeyCod)
        ' Deletion uses a freshly built object for the key, not the one loaded into the form.
        SqlErr = ClsObj.Elimina(KeyCod, True, Nothing, True)
        If SqlErr > 0 Then
            ' On failure the error is shown and the dialog stays open; on success it closes with
            ' True, like a save.
            Call ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True
        End If
    End Sub
#End Region


End Class
