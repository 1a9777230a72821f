Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class TipoCorrispettiviWindow
    ''' <summary>
    ''' Record key: it stays as passed in edit mode, and in insert mode AssociaControlliKey
    ''' refreshes it from TxtCod before saving or deleting.
    ''' </summary>
    Private KeyCod As String
    Private IsInsert As Boolean
    Private ClsObj As TipoCorrispettivo

    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        InitializeComponent()
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub

    Private Sub TABE08TC_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Gestione Tipo Corrispettivi")
        GeaForm.VerificaCodiceIdentificazione()

        UC_MenuBar.SetControl(IsInsert, New TipoCorrispettivo(""))
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        ' The key is bound before the other fields because AssociaControlli builds ClsObj from
        ' KeyCod.
        AssociaControlliKey(GlobalIOMode.Input)
        AssociaControlli(GlobalIOMode.Input)

        ' In edit mode the key panel is locked, and AssociaControlliKey skips ToDBase, so KeyCod
        ' keeps its original value.
        If IsInsert = False Then PanelKey.IsEnabled = False

        If IsFormPermit(Name) = False Then
            btnOk.Visibility = Visibility.Hidden
        End If
    End Sub

    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        If FSave() = True Then
            ' The saved code is left in GBL_W_CODICE_MODIFICATO before the dialog closes with
            ' True.
            GBL_W_CODICE_MODIFICATO = TxtCod.Text
            DialogResult = True
        End If
    End Sub

    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' A blank code stops the save before any field is bound or written.
        If Conv(TxtCod.Text) = "" Then
            Wpf_MessageBox("Inserire il codice")
            Return False
        End If

        ' The key is copied first so the existence check and Salva both use the current code.
        AssociaControlliKey(GlobalIOMode.ToDBase)
        Return AssociaControlli(GlobalIOMode.ToDBase, ChiediConferma)
    End Function

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        If Direction = GlobalIOMode.Input Or IsInsert = True Then
            BindControl(Direction, KeyCod, TxtCod, 2)
        End If
    End Sub

    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        If Direction = GlobalIOMode.Input Then
            ClsObj = New TipoCorrispettivo(KeyCod)
        End If
        If Direction = GlobalIOMode.ToDBase Then
            ' A separate instance is used only to test whether the key exists, leaving ClsObj's
            ' bound values untouched.
            Dim ClsControllo As TipoCorrispettivo = New TipoCorrispettivo(KeyCod)
            If ChiediConferma = True Then
                Dim MsgConferma As String = Traduci("Si vuole salvare la registrazione ?")
                If IsInsert = True Then
                    ' The overwrite warning replaces the plain question only when inserting a key
                    ' that already exists; edits always get the plain question.
                    If ClsControllo.Exist = True Then
                        MsgConferma = ""
                        MsgConferma += Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " & Conv(KeyCod) & vbCrLf
                        MsgConferma += Traduci("Si vuole sovrascrivere ?")
                    End If
                End If
                ' The default button is No, so anything but an explicit Yes cancels before any
                ' field is written.
                If Wpf_MessageBox(MsgConferma, Me.Title,
                    Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2) <> Forms.DialogResult.Yes Then Return False
            End If
        End If

        ' The same calls serve both directions: Input fills the boxes from ClsObj, and ToDBase
        ' copies the boxes back before Salva.
        BindControl(Direction, ClsObj.Descri, TxtDescri, 30, , "TA_DESCRI")
        BindControl(Direction, ClsObj.Conto, TxtConto, 9, , "TA_CONTO")
        BindControl(Direction, ClsObj.PrGest, TxtPrGest, 2, , "TA_PROGRGEST")

        Dim Errore As Integer
        If Direction = GlobalIOMode.ToDBase Then
            Errore = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing,
                                       Conv(TxtCod.Text))
            ' Only a positive code counts as failure; zero or a negative value continue to the
            ' link step.
            If Errore > 0 Then Return False
        End If

        UC_MenuBar.SetClsLink(ClsObj)
        Return True
    End Function

    Public Function FPrint() As Boolean
        ' Saves, asking only in insert mode; a failed save falls through and returns the default
        ' False.
        If FSave(IsInsert) = False Then
        Else
            ' Printing happens only after a successful save, so the printout matches the stored
            ' record.
            ClsObj.Print("Base")
            Return True
        End If
    End Function

    Public Sub EliminaRecord()
        ' The key is read from the text box first so that, in insert mode, the typed code is the
        ' one deleted.
        AssociaControlliKey(GlobalIOMode.ToDBase)
        ClsObj = New TipoCorrispettivo(KeyCod)
        Dim Errore As Integer = ClsObj.Elimina(KeyCod)
        If Errore > 0 Then
            ' On failure the object shows its own error and the window stays open; success closes
            ' it with True.
            ClsObj.WPF_VisuaErrore()
        Else
            DialogResult = True
        End If
    End Sub
End Class
