' Edits one bank account record, identified by a short code, in a dialog window. The constructor
' keeps the code and whether the record is new. On loading, the window wires the menu bar's save,
' exit, delete and print events and fills the controls from a ContoCorrente object through
' AssociaControlliKey and AssociaControlli. On save, the same two methods copy the controls back
' into the shared ClsObj before its Salva runs. Saving and deleting close the dialog with a True
' result only on success, and cancelling closes it with False.
Imports ClsB_BaseUC_Gruppi
Imports ClsB_BaseUC
Imports ClsB_Base
Imports System.Windows
Imports LormeTo
Imports GarroNor
Imports System.Windows.Controls
Partial Public Class BankAccountWindow
    Inherits Window
    ''' <summary>
    ''' Record code. It is overwritten from TxtCod on save only in insert mode.
    ''' </summary>
    Dim KeyCod As String
    Dim IsInsert As Boolean
    ''' <summary>
    ''' Filled by the Load pass of AssociaControlli. The Save pass writes the controls into this
    ''' same object, so a load must have run first.
    ''' </summary>
    Dim ClsObj As LormeTo.ContoCorrente
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        InitializeComponent()
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub
    Private Sub TABE08CC_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Gestione Conti Correnti", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(IsInsert, New ContoCorrente(""), False, Nothing, False, False, False, False)
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint
        CreaBarraMenu()
        ' The historical ABI, CAB and account fields stay read-only until the user picks the menu
        ' entry that unlocks them.
        PanelABICABCC.IsEnabled = False
        Call AssociaControlliKey([Global].GlobalIOMode.Load)
        Call AssociaControlli([Global].GlobalIOMode.Load)
        ' For an existing record the code box is locked. Since AssociaControlliKey also skips
        ' saving outside insert mode, KeyCod cannot change there.
        If (Not IsInsert) Then PanelKey.IsEnabled = False
        ' Without modify permission the OK button is hidden, but the menu bar's save event stays
        ' wired.
        If (Not Form.IsFormPermit(Me.Name, "", FormPermit_Verify.ExistModify)) Then
            btnOk.Visibility = System.Windows.Visibility.Hidden
        End If
    End Sub
    Public Sub CreaBarraMenu()
        Dim mTopMenu As MenuItem
        mTopMenu = GlobalF35.Wpf_SetMenuItem("Funzioni")
        mTopMenu.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione Abi, Cab e Conto Corrente", AddressOf GestioneABICABCC))
        Me.UC_MenuBar.AddMenu(mTopMenu)
    End Sub
    Public Sub GestioneABICABCC(ByVal sender As System.Object, ByVal e As System.EventArgs)
        [Global].Messaggio([Global].Traduci("I valori ABI, CAB e Conto Corrente non sono più usati ma mantenuti solo come storico") + vbNewLine + [Global].Traduci("Questi valori sono contenuti nel codice IBAN che è l'unico che deve essere valorizzato per la gestione dei flussi CBI e SEPA"), "", True, False, False)
        PanelABICABCC.IsEnabled = True
    End Sub
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub
    Private Sub btnOk_Click()
        If (FSave()) Then
            ' The saved code is left in a global so the caller can read it after the dialog
            ' closes.
            [Global].GBL_W_CODICE_MODIFICATO = TxtCod.Text
            Me.DialogResult = True
        End If
    End Sub
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' An empty code is rejected before any control is bound back.
        If ([Global].Conv(TxtCod.Text, VariantType.String) = "") Then
            GlobalF35.Wpf_MessageBox("Inserire il codice")
            Return False
        End If
        ' The key is saved first so that KeyCod holds the typed code when AssociaControlli checks
        ' for an existing record with it.
        Call AssociaControlliKey([Global].GlobalIOMode.Save)
        Return AssociaControlli([Global].GlobalIOMode.Save, ChiediConferma)
    End Function
    Public Sub AssociaControlliKey(ByVal Direction As [Global].GlobalIOMode)
        ' On Load the key is always shown. On Save it is read back only for a new record.
        If (Direction = [Global].GlobalIOMode.Load Or IsInsert) Then
            [Global].BindControl(Direction, KeyCod, TxtCod, 5, "", "")
        End If
    End Sub
    Public Function AssociaControlli(ByVal Direction As [Global].GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        If (Direction = [Global].GlobalIOMode.Load) Then ClsObj = New ContoCorrente(KeyCod)
        If (Direction = [Global].GlobalIOMode.Save) Then
            Dim Sql As String
            Dim ClsSave As New ContoCorrente(KeyCod)
            ' FPrint passes False outside insert mode, which skips the confirmation.
            If (ChiediConferma) Then
                Sql = [Global].Traduci("Si vuole salvare la registrazione ?")
                If (IsInsert) Then
                    ' For a new record whose code already exists, the plain question becomes an
                    ' overwrite warning. Button2 makes No the default, and any answer other than
                    ' Yes returns False before anything is bound.
                    If (ClsSave.Exist) Then
                        Sql = ""
                        Sql += [Global].Traduci("Attenzione !!") + " " + [Global].Traduci("Esiste già una registrazione con lo stesso codice o chiave") + " : " + [Global].Conv(KeyCod, VariantType.String) + vbNewLine
                        Sql += [Global].Traduci("Si vuole sovrascrivere ?")
                    End If
                End If
                If (GlobalF35.Wpf_MessageBox(Sql, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes) Then Return False
            End If
        End If
        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" + vbNewLine + "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"
        [Global].BindControl(Direction, ClsObj.CC.Banca, TxtBanca, 30, "", "TA_BANCA")
        [Global].BindControl(Direction, ClsObj.CC.Sportello, TxtSportello, 50, "", "TA_SPORTELLO")
        [Global].BindControl(Direction, ClsObj.CC.IBAN, TxtIBAN, 50, "", "TA_IBAN")
        [Global].BindControl(Direction, ClsObj.CC.BIC, TextBIC, 16, "", "TA_BIC")
        [Global].BindControl(Direction, ClsObj.CC.Abi, TxtABI, 5, "", "TA_ABI")
        [Global].BindControl(Direction, ClsObj.CC.Cab, TxtCAB, 5, "", "TA_CAB")
        [Global].BindControl(Direction, ClsObj.CC.NumCC, TxtConto, 12, "", "TA_NUMCC")
        [Global].BindControl(Direction, ClsObj.Comm_RIBA_Att, TxtRIBAAtt, 0, "", "TA_COMM_RIBA_ATT")
        [Global].BindControl(Direction, ClsObj.Comm_RIBA_Pass, TxtRIBAPass, 0, "", "TA_COMM_RIBA_PASS")
        [Global].BindControl(Direction, ClsObj.Comm_Bon_Att, TxtBBAtt, 0, "", "TA_COMM_BON_ATT")
        [Global].BindControl(Direction, ClsObj.Comm_Bon_Pass, TxtBBPass, 0, "", "TA_COMM_BON_PASS")
        [Global].BindControl(Direction, ClsObj.Comm_RID_Att, TxtRIDAtt, 0, "", "TA_COMM_RID_ATT")
        [Global].BindControl(Direction, ClsObj.Comm_RID_Pass, TxtRIDPass, 0, "", "TA_COMM_RID_PASS")
        If (Direction = [Global].GlobalIOMode.Save) Then
            ' Salva gets the menu bar's skip-validation flag and the typed code. A positive result
            ' counts as failure, so the function returns False and skips SetClsLink.
            Dim mRit As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, [Global].Conv(TxtCod.Text, VariantType.String, ""))
            If (mRit > 0) Then
                AssociaControlli = False
                Exit Function
            End If
        End If
        UC_MenuBar.SetClsLink(ClsObj)
        AssociaControlli = True
    End Function

    Public Function FPrint() As Boolean
        ' Printing always saves first, asking only in insert mode. If the save fails, nothing is
        ' printed.
        If (FSave(IsInsert)) Then
            ' Prints with the object as just saved, so the data includes any unsaved edits the
            ' user confirmed.
            ClsObj.Print("Base", "", Nothing, Nothing)
            FPrint = True
        Else
            Return False
        End If
    End Function
    Public Sub EliminaRecord()
        AssociaControlliKey([Global].GlobalIOMode.Save)
        ' Rebuilt from KeyCod, which in insert mode has just been taken from TxtCod.
        ClsObj = New ContoCorrente(KeyCod)
        Dim rit As Integer = ClsObj.Elimina(KeyCod, True, Nothing, True)
        ' A positive result shows the object's error and leaves the window open.
        If (rit > 0) Then ClsObj.WPF_VisuaErrore() : Exit Sub
        Me.DialogResult = True
    End Sub
    Private Sub BtnRicBanca_Click(sender As Object, e As RoutedEventArgs) Handles BtnRicBanca.Click
        Dim mRitorno As String
        ' The wait cursor and DoEvents let the window repaint before the lookup, which may be
        ' slow.
        Me.Cursor = Input.Cursors.Wait
        Form.DoEvents()
        mRitorno = ALRINO.RicercaBancaFromIBAN(TxtIBAN.Text, "1")
        Select Case mRitorno
            ' A bare ";" leaves both fields unchanged. Otherwise a result such as "X;Y" puts X in
            ' TxtBanca and Y in TxtSportello.
            Case Is = ";"
            Case Else
                TxtBanca.Text = [Global].CampoMemoRigaColonna(mRitorno, 1, 1, ";")
                TxtSportello.Text = [Global].CampoMemoRigaColonna(mRitorno, 1, 2, ";")
                Exit Select
        End Select
        Me.Cursor = Nothing
    End Sub
End Class
