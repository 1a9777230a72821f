' Edits one production-defect record, identified by a key code, either as a new entry or as an
' existing one. On load it sets up the menu bar, lookups and combo, then fills the controls
' through AssociaControlli in INPUT direction. Save, print and delete arrive as menu-bar events
' that call FSave, FPrint and EliminaRecord. AssociaControlli is the shared path for both
' directions and rebuilds the NonConformita object from KeyCod on every call. FSave and
' EliminaRecord therefore run AssociaControlliKey in OUTPUT first. Which panels are editable
' depends on whether the Windows user is the sender, the recipient, a DALRIVIK responsible or an
' admin.
Imports LormeTo
Imports ClsB_Base
Imports ClsB_BaseUC
Imports GarroNor
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class DefectManagementWindow

    ''' <summary>
    ''' Record key, set by the constructor; it is bound to TxtCod on load, and read back from TxtCod
    ''' only in insert mode.
    ''' </summary>
    Private KeyCod As String
    ''' <summary>
    ''' True for a new record; it decides whether the key panel stays editable, which panels open,
    ''' and whether an overwrite warning can appear.
    ''' </summary>
    Private IsInsert As Boolean
    ''' <summary>
    ''' Replaced on every AssociaControlli and EliminaRecord call, so FPrint prints the instance
    ''' built by the save that just ran.
    ''' </summary>
    Private ClsObj As NonConformita

    ''' <summary>
    ''' Only stores the parameters; no data is read until the Loaded event.
    ''' </summary>
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)

        MyBase.New()

        InitializeComponent()

        KeyCod = iKeyCod
        IsInsert = iIsInsert

    End Sub

    ''' <summary>
    ''' The menu bar first gets an empty NonConformita, and only receives the real object when
    ''' AssociaControlli calls SetClsLink at its end.
    ''' </summary>
    Private Sub CRM42_WPF_Loaded(ByVal sender As Object, _
                                   ByVal e As System.Windows.RoutedEventArgs) _
    Handles Me.Loaded

        '--------------------
        Call SetWindow(Me, "Gestione Difetto di Produzione", True, True)

        '----------------------------------------------------
        ' --- VERIFICO PROG.ID. E CHIEDO CODICE IDENTIFICAZIONE
        Call VerificaCodiceIdentificazione(False)

        '--------------------------------------------
        Call UC_MenuBar.SetControl(IsInsert, New NonConformita("", Nothing), False, Nothing, False, False, False, False)

        '----------------------------------------------------
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        ' Menu-bar events are routed to this window's methods, so saving, exiting and deleting all
        ' go through FSave, DialogResult and EliminaRecord.
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        ' --- LINK
        Call ALRINO.SetLinkTables(LinkTableDest, GEA_SetLinkTable.Pres_Dipe, "Collaboratore Destinatario", "", True, True, False)

        ' --- COMBO
        Call Gea.SetComboBox_CRM_TIPODIFETTO(ComboTipoNC)

        ' --- COMBO CLIENTE/FORNITORE
        Call ALRINO.SetLinkTables(LinkTableClifor, GEA_SetLinkTable.Anag, "Cliente", "", True, True, False)
        LinkTableClifor.TxtDesc.Background = Brushes.White

        ' --- LINK
        Call ALRINO.SetLinkTables(LinkTableArt, GEA_SetLinkTable.Magaz, "", "", True, True, False)

        '------------------------------------------------------
        Call AssociaControlliKey(GlobalIOMode.INPUT)
        ' In INPUT direction ChiediConferma has no effect, since the confirmation is only asked in
        ' OUTPUT.
        Call AssociaControlli(GlobalIOMode.INPUT, True)

        '------------------------------------------------------
        If IsInsert = False Then PanelKey.IsEnabled = False

    End Sub

    ''' <summary>
    ''' Setting DialogResult closes the dialog with False.
    ''' </summary>
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()

        ' DialogResult is set only after a successful save, so a refused confirmation or a failed
        ' save leaves the window open.
        If FSave(True) = False Then Exit Sub
        Me.DialogResult = True

    End Sub

    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean

        ' The window is disabled while saving and then restored to its previous state instead of
        ' being forced back to enabled.
        Dim IsEnabled As Boolean = Me.IsEnabled

        Me.IsEnabled = False

        Call AssociaControlliKey(GlobalIOMode.OUTPUT)
        FSave = AssociaControlli(GlobalIOMode.OUTPUT, ChiediConferma)

        Me.IsEnabled = IsEnabled

    End Function

    Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)

        ' INPUT always shows the key; OUTPUT reads it back only when inserting, because an
        ' existing record's key is fixed.
        If Direction = GlobalIOMode.INPUT Or IsInsert = True Then

            Call BindControl(Direction, KeyCod, TxtCod, 0, "", "Codice di riferimento interno del Difetto" & vbNewLine & _
                                           "Se non inserito assume un codice progressivo")

        End If

    End Sub

    ''' <summary>
    ''' Returns False when the user does not answer Yes (the function exits before any assignment)
    ''' or when Salva returns a positive value; otherwise it links the object to the menu bar and
    ''' returns True.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean

        '-----------------------------
        ClsObj = New NonConformita(KeyCod, Nothing)

        '-----------------------------
        If Direction = GlobalIOMode.INPUT Then

            ' A missing sender is taken from the Windows user; for an existing record it is saved
            ' at once, so it persists even if the dialog is then cancelled.
            If ClsObj.Mittente = "" Then

                ClsObj.GetMittenteFromUtenteWindows()

                If ClsObj.Mittente <> "" And IsInsert = False Then Call ClsObj.Salva(True, Nothing, Nothing, "")

            End If

            If ClsObj.Mittente = "" Then

                LabelMittente.Text = "Operatore non riconosciuto"
                LabelMittente.Foreground = Brushes.Red
                BTNINFO16.Visibility = Visibility.Visible

            Else

                BTNINFO16.Visibility = Visibility.Hidden

            End If

            '----------------
            ' --- AMMINISTRAZIONE
            PanelAdmin.IsEnabled = False

            '-----------------
            ' --- INSERIMENTO
            If IsInsert = True Then

                PanelInsert.IsEnabled = True
                PanelRiap.IsEnabled = False
                PanelSoluz.IsEnabled = False

            Else

                Dim CodDipeUtente As String = Gea.GetCodDipeFromUtenteWindows("")
                ' Stays "??" unless the user is a DALRIVIK responsible, so only responsibles have a
                ' real DALRIVIK compared below.
                Dim CodDALRIVIKUtente As String = "??"
                Dim ClsDipe As New Dipendente(CodDipeUtente, False)
                If ClsDipe.RespDALRIVIK = True Then CodDALRIVIKUtente = ClsDipe.DALRIVIK
                PanelInsert.IsEnabled = True
                PanelRiap.IsEnabled = True
                PanelSoluz.IsEnabled = True

                ' ---INSERISCO IN BLOCCO INSERIMENTO SE NON SEI LA PERSONA CHE SOLLEVA IL DUBBIO O SE NON SEI RESP DALRIVIK
                If CodDipeUtente <> ClsObj.Mittente And CodDALRIVIKUtente <> ClsObj.GetDALRIVIKMitt() And GBLUSER_ADMIN = False Then

                    ' The insert and reopen panels lock only when all three checks fail: the user
                    ' is not the sender, not the responsible of the sender's DALRIVIK, and not an
                    ' admin.
                    PanelInsert.IsEnabled = False
                    PanelRiap.IsEnabled = False

                Else

                    ' --- BLOCCO RIAPERTURA SE NON CHIUSO
                    If ClsObj.Chiuso = False Then PanelRiap.IsEnabled = False

                End If

                ' ---SOLUZIONI SOLO DESTINATARIO
                If CodDipeUtente <> ClsObj.Destinatario And CodDALRIVIKUtente <> ClsObj.GetDALRIVIKDest() And GBLUSER_ADMIN = False Then PanelSoluz.IsEnabled = False

            End If

            '-------------------------
            ' --- AMMINISTRAZIONE
            If UCase(Mid(GetCOMPANY_NAME(), 1, 15)) = "VERDI GIANCARLO" Then
                ' When the first 15 characters of the company name, uppercased, match the fixed
                ' string, every panel is re-enabled, overriding the role checks above, and the
                ' note labels are filled.
                PanelAdmin.IsEnabled = True
                PanelInsert.IsEnabled = True
                PanelRiap.IsEnabled = True
                PanelSoluz.IsEnabled = True

                '----------------------------
                LblNoteMatricola.Text = ClsObj.LblMatricola
                LblNoteSoluz.Text = ClsObj.LblNoteSoluz
                LblNoteRiapert.Text = ClsObj.LblNoteRiapert
            End If

        End If

        '-----------------------------------------------
        If Direction = GlobalIOMode.OUTPUT Then

            ' --- CONFERMA
            If ChiediConferma = True Then

                ' Default question; in insert mode, if a record with this key already exists, it
                ' is replaced by an overwrite warning.
                Dim Msg As String = Traduci("Si vuole salvare la registrazione ?", GlobalLanguage.Corrente, True, True, False)
                If IsInsert = True Then
                    If ClsObj.Exist = True Then
                        Msg = ""
                        Msg = Msg + Traduci("Attenzione !!", GlobalLanguage.Corrente, True, True, False) + " " + Traduci("Esiste già una registrazione con lo stesso codice o chiave", GlobalLanguage.Corrente, True, True, False) + " : " + Conv(KeyCod, VariantType.String, "")
                        Msg = Msg & Traduci("Si vuole sovrascrivere ?", GlobalLanguage.Corrente, True, True, False)
                    End If
                End If

                ' The default button is No (Button2); any answer other than Yes leaves before any
                ' binding or saving.
                If Wpf_MessageBox(Msg, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.Yes Then
                Else

                    Exit Function

                End If

            End If

        End If

        '-----------------------------
        Call BindControl(Direction, ClsObj.DataSegn, DateTimeDataUltMod, 0, "", "CA_DATA_SEGN")
        ' The same list of bindings serves both load and save, so a field added here is read and
        ' written alike.
        Call BindControl(Direction, ClsObj.Mittente, TxtMittente, 7, "", "CA_MITTENTE")
        Call BindControl(Direction, ClsObj.Oper, TxtOper, 50, "", "CA_OPER")
        Call BindControl(Direction, ClsObj.TipoNC, ComboTipoNC, 2, "", "CA_TIPO")
        Call BindControl(Direction, ClsObj.Destinatario, LinkTableDest.TxtCod, 7, "", "CA_DESTINATARIO")
        Call BindControl(Direction, ClsObj.CliFor, LinkTableClifor.TxtCod, 10, "", "CA_CODCLI")
        Call BindControl(Direction, ClsObj.DescFor, LinkTableClifor.TxtDesc, 50, "", "CA_DESCCLI")
        Call BindControl(Direction, ClsObj.Matricola, TxtMatricola, 0, "", "CA_MATRICOLA")
        Call BindControl(Direction, ClsObj.Art, LinkTableArt, 0, "", "CA_ART")
        Call BindControl(Direction, ClsObj.RifCliente, TxtNote, 0, "", "CA_RIFCLIENTE")

        'PanelSoluz
        Call BindControl(Direction, ClsObj.DataSoluz, DateTimeDataChiusura, 0, "", "CA_DATA_SOLUZ")
        Call BindControl(Direction, ClsObj.NoteSoluz, TxtNoteSoluz, 0, "", "CA_NOTE_SOLUZ")
        Call BindControl(Direction, ClsObj.Chiuso, CheckChiuso, 0, "", "CA_CHIUSO")

        'PanelRiap
        Call BindControl(Direction, ClsObj.DataRiapert, DateTimeDataRiapert, 0, "", "CA_DATA_RIAP")
        Call BindControl(Direction, ClsObj.NoteRiapert, TxtNoteRiapert, 0, "", "CA_NOTE_RIAP")
        Call BindControl(Direction, ClsObj.ChiusuraVerificata, CheckConfermato, 0, "", "CA_CHIUSURA_VERIFICATA")

        '-----------------------------
        If Direction = GlobalIOMode.OUTPUT Then

            ' Salva receives the menu bar's skip-validation flag and the key text; a positive
            ' result returns False before SetClsLink runs.
            Dim Ris As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtCod.Text, VariantType.String, ""))
            If Ris > 0 Then Return False

        End If

        '-----------------------------
        Call UC_MenuBar.SetClsLink(ClsObj)

        AssociaControlli = True

    End Function

    Public Function FPrint() As Boolean

        ' Prints only if the save succeeds; the save asks for confirmation only in insert mode.
        If FSave(IsInsert) = True Then

            ' Prints the object that FSave has just rebuilt and saved.
            Call ClsObj.Print("Base", "", Nothing, Nothing)

            FPrint = True

        Else

            FPrint = False

        End If

    End Function

    Public Sub EliminaRecord()

        ' Runs first so that, in insert mode, the typed key reaches KeyCod before the object is
        ' built and deleted.
        Call AssociaControlliKey(GlobalIOMode.OUTPUT)

        '-----------------------------
        ClsObj = New NonConformita(KeyCod, Nothing)

        '---------------------------
        Dim Ris As Integer = ClsObj.Elimina(KeyCod, Nothing, Nothing)
        ' A positive result is an error that is shown while the window stays open; otherwise the
        ' dialog closes with True.
        If Ris > 0 Then
            ClsObj.WPF_VisuaErrore()

        Else

            Me.DialogResult = True

        End If

    End Sub

    Private Sub CheckChiuso_Click(sender As Object, e As RoutedEventArgs) Handles CheckChiuso.Click

        ' Ticking Closed stamps today's date as the closure date; unticking it leaves the date
        ' unchanged.
        If CheckChiuso.IsChecked Then DateTimeDataChiusura.DateValue = Now.Date

    End Sub

    Private Sub CheckConfermato_Click(sender As Object, e As RoutedEventArgs) Handles CheckConfermato.Click

        ' Ticking Confirmed stamps today's date on the reopen date; unticking it leaves the date
        ' unchanged.
        If CheckConfermato.IsChecked Then DateTimeDataRiapert.DateValue = Now.Date

    End Sub

    Private Sub ComboTipoNC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboTipoNC.SelectionChanged

        Dim ReferenteScelto As String = ""
        ' Any exception while reading the selected value leaves the string empty, so no recipient
        ' is filled in.
        Try
            ReferenteScelto = Conv(ComboTipoNC.SelectedValue.Value, VariantType.String, "")
        Catch ex As Exception

        End Try

        ' --------- SE SELEZIONATO UN TIPO DI NC CON REFERENTE, PRENDO IL REFERENTE COME DESTINATARIO DEL PROBLEMA
        If ReferenteScelto <> "" Then
            Dim TipoNC As New TipoNonConformita(ReferenteScelto)
            ' The type's referent is filled in only when no recipient was entered, so a recipient
            ' already chosen is never overwritten.
            If LinkTableDest.TxtCod.Text = "" Then
                LinkTableDest.TxtCod.Text = TipoNC.Referente
            End If
        End If

    End Sub

    ''' <summary>
    ''' The button is visible only when the sender was not recognised; the message shows the
    ''' operator text the user must link to a collaborator.
    ''' </summary>
    Private Sub BTNINFO16_Click(sender As Object, e As RoutedEventArgs) Handles BTNINFO16.Click

        Call Messaggio("Attenzione ! L'operatore non è stato riconosciuto e la comunicazione interna del difetto (per email) non sarà disponibile." & vbNewLine & _
                       "Associare l'Utente Windows '" & TxtOper.Text & "' nella scheda del Collaboratore.", "", True, False, False)

    End Sub
End Class
