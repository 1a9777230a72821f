' A WPF dialog edits one payment-terms record, identified by a code, either as a new insert or as
' an edit of an existing one. On load it routes the shared menu bar's save, exit, delete and print
' events to local handlers, fills the mode combo, then copies the key and the record's fields from
' the database object into the controls. Saving runs the same binding routines in the opposite
' direction: the key first, then the fields, then the object's Salva. DialogResult True tells the
' caller that a save or delete succeeded, and a successful OK also stores the code in a global.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.Global

Public Class PaymentEntryWindow
    ''' <summary>
    ''' Record key; AssociaControlliKey binds it to TxtCod, from the form back to the key only in
    ''' insert mode.
    ''' </summary>
    Private KeyCod As String
    Private IsInsert As Boolean
    ''' <summary>
    ''' Record object, created by the DB-to-form pass of AssociaControlli, so that pass must run
    ''' before any save or print uses it.
    ''' </summary>
    Private ClsObj As LormeTo.Pagamento

    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        InitializeComponent()

        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub

    Private Sub TABE08PA_WPF_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Gestione Pagamenti", True, True)

        GarroNor.GeaForm.VerificaCodiceIdentificazione(False)

        ' The menu bar starts linked to a blank record; SetClsLink at the end of AssociaControlli
        ' replaces it with the loaded one.
        UC_MenuBar.SetControl(IsInsert, New LormeTo.Pagamento(""), False, Nothing, False, False, False, False)
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        LormeTo.Gea.SetComboBox_Modalita(ComboBoxModalita)
        ComboBoxModalita.SelectedIndex = 0
        ' The key is bound before the fields because AssociaControlli loads the record by KeyCod.
        AssociaControlliKey(GlobalIOMode.DirectionDB_to_Form)
        AssociaControlli(GlobalIOMode.DirectionDB_to_Form)

        If IsInsert = False Then
            ' In edit mode the key cannot be changed, which matches AssociaControlliKey skipping
            ' the form-to-key copy.
            PanelKey.IsEnabled = False
        End If

        If Form.IsFormPermit(Me.Name, "", FormPermit_Verify.FormPermit_Write) = False Then
            btnOk.Visibility = System.Windows.Visibility.Hidden
        End If
    End Sub

    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub

    Private Sub btnOk_Click()

        If FSave() = True Then
            [Global].GBL_W_CODICE_MODIFICATO = TxtCod.Text
            DialogResult = True
        End If
    End Sub

    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' An empty code stops the save before anything is read from the form.
        If Conv(TxtCod.Text, VariantType.String, "") = "" Then
            Wpf_MessageBox("Inserire il codice", "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
            Return False
        End If

        ' The key is read first so the existence check in AssociaControlli uses the code just
        ' typed.
        AssociaControlliKey(GlobalIOMode.DirectionForm_to_DB)
        If AssociaControlli(GlobalIOMode.DirectionForm_to_DB, ChiediConferma) = False Then
            Return False
        End If

        Return True
    End Function

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        ' Example: saving in edit mode gives Form_to_DB with IsInsert False, so nothing is copied
        ' and KeyCod keeps its original value.
        If Direction = GlobalIOMode.DirectionDB_to_Form Or IsInsert = True Then
            [Global].BindControl(Direction, KeyCod, TxtCod, 3, "", "")
        End If
    End Sub

    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        If Direction = GlobalIOMode.DirectionDB_to_Form Then
            ClsObj = New LormeTo.Pagamento(KeyCod)
        End If
        If Direction = GlobalIOMode.DirectionForm_to_DB Then
            Dim KeyObj As New LormeTo.Pagamento(KeyCod)

            If ChiediConferma = True Then
                Dim Msg As String = Traduci("Si vuole salvare la registrazione ?")
                If IsInsert = True Then
                    ' Only inserts check for an existing record with the same code; if found, the
                    ' question becomes an overwrite warning naming the code.
                    If KeyObj.Exist = True Then
                        Msg = ""
                        Msg += Traduci("Attenzione !!") & " " & _
                               Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " & _
                               Conv(KeyCod, VariantType.String, "") & vbNewLine
                        Msg += Traduci("Si vuole sovrascrivere ?")
                    End If
                End If
                ' Button2 makes No the default answer; choosing No returns False before any field
                ' is copied or saved.
                If Wpf_MessageBox(Msg, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then
                Else
                    Return False
                End If
            End If
        End If

        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" & vbNewLine _
                        & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"
        [Global].BindControl(Direction, ClsObj.Descrizione, TxtDescri, 30, "", "TA_DESCRI")
        [Global].BindControl(Direction, ClsObj.Modalita, ComboBoxModalita, 2, "", "TA_MODALITA")
        ' The twelve GGScad slots, indexed 1 to 12, map one-to-one to the TA_GGSCAD_1 to
        ' TA_GGSCAD_12 fields.
        [Global].BindControl(Direction, ClsObj.GGScad(1), TxtGGScad1, 0, "", "TA_GGSCAD_1")
        [Global].BindControl(Direction, ClsObj.GGScad(2), TxtGGScad2, 0, "", "TA_GGSCAD_2")
        [Global].BindControl(Direction, ClsObj.GGScad(3), TxtGGScad3, 0, "", "TA_GGSCAD_3")
        [Global].BindControl(Direction, ClsObj.GGScad(4), TxtGGScad4, 0, "", "TA_GGSCAD_4")
        [Global].BindControl(Direction, ClsObj.GGScad(5), TxtGGScad5, 0, "", "TA_GGSCAD_5")
        [Global].BindControl(Direction, ClsObj.GGScad(6), TxtGGScad6, 0, "", "TA_GGSCAD_6")
        [Global].BindControl(Direction, ClsObj.GGScad(7), TxtGGScad7, 0, "", "TA_GGSCAD_7")
        [Global].BindControl(Direction, ClsObj.GGScad(8), TxtGGScad8, 0, "", "TA_GGSCAD_8")
        [Global].BindControl(Direction, ClsObj.GGScad(9), TxtGGScad9, 0, "", "TA_GGSCAD_9")
        [Global].BindControl(Direction, ClsObj.GGScad(10), TxtGGScad10, 0, "", "TA_GGSCAD_10")
        [Global].BindControl(Direction, ClsObj.GGScad(11), TxtGGScad11, 0, "", "TA_GGSCAD_11")
        [Global].BindControl(Direction, ClsObj.GGScad(12), TxtGGScad12, 0, "", "TA_GGSCAD_12")
        [Global].BindControl(Direction, ClsObj.GGPag, TxtGGPag, 0, "", "TA_GGPAG")
        [Global].BindControl(Direction, ClsObj.ScontoCassa, TxtPercSconto, 0, "", "TA_SCCASSA")
        [Global].BindControl(Direction, ClsObj.SpIncasso, TxtSpeseIncasso, 0, "", "TA_SPINCASSO")
        [Global].BindControl(Direction, ClsObj.FPA_Tipo, TxtFPA_Condizioni, 10, "", "TA_FPA_TIPO")
        [Global].BindControl(Direction, ClsObj.FPA_Modalita, TxtFPA_Modalita, 10, "", "TA_FPA_MODALITA")

        If Direction = GlobalIOMode.DirectionForm_to_DB Then
            ' Salva receives the code text; a positive result counts as failure and keeps the
            ' dialog open, while zero or a negative result counts as success.
            Dim ReturnVal As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtCod.Text, VariantType.String, ""))
            If ReturnVal > 0 Then
                Return False
            End If
        End If

        ' This runs only after a load, or after a save that succeeded, so the menu bar is never
        ' linked to a record whose save failed.
        UC_MenuBar.SetClsLink(ClsObj)

        Return True
    End Function

    Public Function FPrint() As Boolean
        ' The record is saved before printing, with a confirmation prompt only in insert mode.
        ' Nothing is printed if the save fails.
        If FSave(IsInsert) = True Then
            ' The print uses the record just filled from the form by the save.
            ClsObj.Print("Base", "", Nothing, Nothing)
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub EliminaRecord()
        ' The key is read from the form, and a fresh record is built from it, so any unsaved edits
        ' held in ClsObj are discarded before the delete.
        AssociaControlliKey(GlobalIOMode.DirectionForm_to_DB)
        ClsObj = New LormeTo.Pagamento(KeyCod)
        Dim ReturnVal As Integer = ClsObj.Elimina(KeyCod, True, Nothing, True)
        ' A positive result from Elimina shows the record's own error and leaves the window open.
        If ReturnVal > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            DialogResult = True
        End If
    End Sub

    Private Sub TxtPercSconto_GotFocus(sender As Object, e As RoutedEventArgs) Handles TxtPercSconto.GotFocus

    End Sub
End Class
