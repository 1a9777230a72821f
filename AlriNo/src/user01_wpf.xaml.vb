Imports System.Windows
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.Form
Imports ClsB_Base.GlobalF35
Imports GarroNor
Imports GarroNor.GeaForm
Imports LormeTo
Imports IxleTro
Imports ClsB_BaseUC


Partial Public Class UserEditWindow
    ''' <summary>
    ''' IsInsert is True when the window creates a new record. It decides whether the key is read
    ''' back from the screen and whether the key panel stays editable.
    ''' </summary>
    Dim KeyCod As String ' variabile nella quale viene memorizzato il codice della maschera (Se è un'anagrafica la chiave primaria, se è un documento il codice documento)
    Dim IsInsert As Boolean
    ''' <summary>
    ''' ClsObj is created only when data is shown on screen. Save and print write into this same
    ''' instance, so they depend on an earlier load.
    ''' </summary>
    Dim ClsObj As Permessi
    ''' <summary>
    ''' wSalvaPWD keeps the last typed password, so that unchecking Windows authentication can put
    ''' it back instead of leaving the WINDAUTH marker.
    ''' </summary>
    Dim wSalvaPWD As String = ""
    ''' <summary>
    ''' TBPWidth holds the password box width while the box is collapsed to zero during the hover
    ''' preview.
    ''' </summary>
    Dim TBPWidth As Integer = 0

    Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        ' La chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub


    ''' <summary>
    ''' Wires the menu bar events first, then picks the key, fills the profile combo, and only then
    ''' loads the record, because the load builds ClsObj from KeyCod.
    ''' </summary>
    Private Sub USER01_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        SetWindow(Me, "Gestione Utenti", True)
        VerificaCodiceIdentificazione()

        'Imposto il comportamento della barra standard.
        UC_MenuBar.SetControl(IsInsert, New Permessi(""))

        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        ' In insert mode, if no record exists under the current user's name, that name is offered
        ' as the new key. Otherwise KeyCod keeps the value passed to the constructor.
        If IsInsert = True Then
            Dim U As New Permessi(GBLUSER_NAME)
            If U.Exist = False Then KeyCod = GBLUSER_NAME
        End If

        SetComboBox_Profilo(ComboProfilo)

        AssociaControlliKey(GlobalIOMode.FromRecordToVideo)
        AssociaControlli(GlobalIOMode.FromRecordToVideo)

        ' When editing an existing record, the key cannot be changed.
        If IsInsert = False Then PanelKey.IsEnabled = False

        If IsFormPermit(Name) = False Then btnOK.Visibility = Windows.Visibility.Hidden

    End Sub

    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        If FSave() = False Then Exit Sub

        DialogResult = True

    End Sub

    ''' <summary>
    ''' Disables the window while saving and then restores its previous enabled state. The result
    ''' comes from AssociaControlli: False on a password mismatch, a refused confirmation or a
    ''' failed Salva.
    ''' </summary>
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim iStato As Boolean = IsEnabled

        IsEnabled = False
        AssociaControlliKey(GlobalIOMode.FromVideoToRecord)
        FSave = AssociaControlli(GlobalIOMode.FromVideoToRecord, ChiediConferma)
        IsEnabled = iStato
    End Function

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)

        ' The key is read from the screen only in insert mode. When editing, KeyCod keeps its
        ' original value.
        If (Direction = GlobalIOMode.FromRecordToVideo Or IsInsert = True) Then
            BindControl(Direction, KeyCod, TxtCod)
        End If
    End Sub

    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' Only the load direction creates a new Permessi. The save direction reuses ClsObj, so the
        ' fields bound below are written into the record that was loaded.
        If Direction = GlobalIOMode.FromRecordToVideo Then
            ClsObj = New Permessi(KeyCod)
        End If

        If Direction = GlobalIOMode.FromVideoToRecord Then
            'Controllo le password
            If (TxtPassword.Password <> TxtPasswordConf.Password) Then
                Messaggio("Password non corretta")
                Exit Function
            End If
        End If

        If Direction = GlobalIOMode.FromVideoToRecord Then
            Dim U As New Permessi(KeyCod)

            If ChiediConferma = True Then
                Dim Msg As String
                Msg = Traduci("Si vuole salvare la registrazione ?")
                ' Example: in insert mode with a key that already belongs to a user, the plain
                ' save question is replaced by an overwrite warning that shows that key.
                If IsInsert = True Then
                    If U.Exist = True Then
                        Msg = ""
                        Msg += Traduci("Attenzione !!") + " " + Traduci("Esiste già una registrazione con lo stesso codice o chiave") + " : " + Conv(KeyCod, VariantType.String) + vbCrLf
                        Msg += Traduci("Si vuole sovrascrivere ?")
                    End If
                End If
                ' Any answer other than Yes stops before any field is written, and the function
                ' returns False.
                If Wpf_MessageBox(Msg, Title) = System.Windows.Forms.DialogResult.Yes Then
                Else
                    Exit Function
                End If
            End If
        End If

        TxtCod.ToolTip = "Il codice identifica in modo univoco una registrazione" + vbCrLf +
                                                                        "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice"

        ChkWindowsAuth.ToolTip = Traduci("Utilizza l'autenticazione di Windows per accedere a AlriNo" + vbCrLf +
                                                                        "Il nome dell'utente deve essere uguale all'account di Windows")

        BindControl(Direction, ClsObj.Nome, TxtNome, 50, , "AN_NOME")
        BindControl(Direction, ClsObj.Password, TxtPassword, 50, , "AN_PASSWORD")
        BindControl(Direction, ClsObj.Profilo, ComboProfilo, 10, , "AN_PROFILO")
        BindControl(Direction, ClsObj.Admin, ChkAdmin, , , "AN_ADMIN")
        BindControl(Direction, ClsObj.SiglaOperatore, TxtSigla, 2, , "AN_SIGLAOPERATORE")

        If Direction = GlobalIOMode.FromRecordToVideo Then
            ' The WINDAUTH marker in the stored password sets the checkbox. The handlers are
            ' called directly because setting IsChecked to its current value raises no event, and
            ' the panel and buttons must still match.
            If ClsObj.Password = "WINDAUTH" Then
                ChkWindowsAuth.IsChecked = True
                ChkWindowsAuth_Checked(Me, Nothing)
            Else
                ChkWindowsAuth.IsChecked = False
                ChkWindowsAuth_Unchecked(Me, Nothing)
            End If
        End If


        If Direction = GlobalIOMode.FromVideoToRecord Then
            ' Salva receives the key typed on screen. A positive result counts as failure, so the
            ' dialog stays open.
            Dim Ris As Integer = ClsObj.Salva(, , , Conv(TxtCod.Text, VariantType.String))
            If Ris > 0 Then
                Return False
            End If
        End If

        UC_MenuBar.SetClsLink(ClsObj)

        Return True
    End Function


    Public Function FPrint() As Boolean
        ' Prints only after a successful save, and asks for confirmation only in insert mode. If
        ' the save fails, the function returns its default of False.
        If FSave(IsInsert) Then
            ClsObj.Print()
            Return True
        End If

    End Function

    ''' <summary>
    ''' Reads the key (it changes only in insert mode) and deletes through a fresh Permessi. A
    ''' positive result is an error, which is shown while the window stays open.
    ''' </summary>
    Public Sub EliminaRecord()
        Dim resp As Integer
        AssociaControlliKey(GlobalIOMode.FromVideoToRecord)

        ClsObj = New Permessi(KeyCod)
        resp = ClsObj.Elimina(KeyCod)

        If resp > 0 Then ' Si è verificato un errore
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        End If

        DialogResult = True
    End Sub

    Private Sub ChkWindowsAuth_Checked(sender As Object, e As RoutedEventArgs) Handles ChkWindowsAuth.Checked
        ' Both boxes get the same marker, so the equality check in AssociaControlli passes and
        ' WINDAUTH is saved as the password.
        TxtPassword.Password = "WINDAUTH"
        TxtPasswordConf.Password = "WINDAUTH"
        PanelPassword.IsEnabled = False
        BtnShowPwd.Visibility = Windows.Visibility.Hidden
        BtnShowPwd2.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub ChkWindowsAuth_Unchecked(sender As Object, e As RoutedEventArgs) Handles ChkWindowsAuth.Unchecked
        ' If the box still holds the marker, the saved password is restored and the confirmation
        ' box is cleared, so the user must type it again. Otherwise the current text is
        ' remembered.
        If TxtPassword.Password = "WINDAUTH" Then
            TxtPassword.Password = wSalvaPWD
            TxtPasswordConf.Password = ""
        Else
            wSalvaPWD = TxtPassword.Password
        End If

        PanelPassword.IsEnabled = True
        BtnShowPwd.Visibility = Windows.Visibility.Visible
        BtnShowPwd2.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' Hover preview: the PasswordBox collapses to width zero and a plain-text copy takes its
    ''' width. MouseLeave reverses this using the stored width.
    ''' </summary>
    Private Sub BtnShowPwd_MouseEnter(sender As Object, e As MouseEventArgs) Handles BtnShowPwd.MouseEnter
        TBPWidth = TxtPassword.Width
        TxtPassword.Width = 0

        TxtPassword_View.Text = Conv(TxtPassword.Password, VariantType.String)
        TxtPassword_View.Width = TBPWidth

    End Sub

    Private Sub BtnShowPwd_MouseLeave(sender As Object, e As MouseEventArgs) Handles BtnShowPwd.MouseLeave
        TxtPassword.Width = TBPWidth
        TxtPassword_View.Width = 0

    End Sub

    ''' <summary>
    ''' Same preview for the confirmation box, using TBPWidth2.
    ''' </summary>
    Private Sub BtnShowPwd2_MouseEnter(sender As Object, e As MouseEventArgs) Handles BtnShowPwd2.MouseEnter
        TBPWidth2 = TxtPasswordConf.Width
        TxtPasswordConf.Width = 0

        TxtPasswordConf_View.Text = Conv(TxtPasswordConf.Password, VariantType.String)
        TxtPasswordConf_View.Width = TBPWidth2
    End Sub

    Private Sub BtnShowPwd2_MouseLeave(sender As Object, e As MouseEventArgs) Handles BtnShowPwd2.MouseLeave
        TxtPasswordConf.Width = TBPWidth2
        TxtPasswordConf_View.Width = 0

    End Sub

    ''' <summary>
    ''' TBPWidth2 holds the confirmation box width while it is collapsed during the preview.
    ''' </summary>
    Dim TBPWidth2 As Integer = 0

End Class
