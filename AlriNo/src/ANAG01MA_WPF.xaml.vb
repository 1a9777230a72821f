' A WPF dialog for editing one marketing contact record held in the public Riga field. On load it
' copies Riga's values into the controls through AssociaControlli. The menu bar's save action
' copies the control values back into Riga and closes the dialog with DialogResult True. Its exit
' action closes with False and skips the copy back.
Imports ClsB_Base
Imports GarroNor

Public Class MarketingContactWindow
    ''' <summary>
    ''' The caller must set this before showing the window, because Loaded reads its members at
    ''' once.
    ''' </summary>
    Public Riga As LormeTo.Anag_Marketing

#Region "Form & Controls"

    Private Sub ANAG01MA_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles ANAG01MA_WPF.Loaded
        '----------------------------------------------------------------------------------------
        SetWindow(Me, "", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        '----------------------------------------------------------------------------------------
        'Setting Buttons
        UC_MenuBarPopup.SetControl(False, True, False)
        ' The handlers take no parameters, so AddHandler binds them through relaxed delegate
        ' conversion.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click
        'Setting SuperTexts
        SuperTextEmail.SetControl(ClsB_BaseUC.UCWPF_SuperText.TypeOfText.EmailAddress, "", Nothing, Nothing)
        SuperTextSkype.SetControl(ClsB_BaseUC.UCWPF_SuperText.TypeOfText.Skype, "", Nothing, Nothing)
        '----------------------------------------------------------------------------------------
        AssociaControlli([Global].GlobalIOMode.IOFromDB2Control)
        TxtNome.Focus()
        '----------------------------------------------------------------------------------------
    End Sub

    Private Sub btnCancel_Click()
        DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        ' The values are written back before DialogResult is set, because setting DialogResult
        ' closes a modal window.
        AssociaControlli([Global].GlobalIOMode.IOFromControl2DB)
        Wait(0.1)
        DialogResult = True
    End Sub
#End Region
#Region "CONTROLS MAPPING"
    ''' <summary>
    ''' A single field list serves both directions, so any field added here is both loaded and
    ''' saved.
    ''' </summary>
    Sub AssociaControlli(ByVal Verso As [Global].GlobalIOMode)
        BindControl(Verso, Riga.Nome, TxtNome, 30)
        BindControl(Verso, Riga.Tipo, TxtTipo, 30)
        BindControl(Verso, Riga.Tel, TxtTel, 30)
        BindControl(Verso, Riga.TelCell, TxtTelCell, 30)
        BindControl(Verso, Riga.EMail, SuperTextEmail, 90)
        BindControl(Verso, Riga.Skype, SuperTextSkype, 90)
        BindControl(Verso, Riga.Richiamare, ChkRichiamare)
        BindControl(Verso, Riga.ContattareIl, DateTimeContattareIl)
        BindControl(Verso, Riga.ContattareAlle, TxtContattareAlle, 5)
        BindControl(Verso, Riga.UltCont, TxtUltCont, 20)
        BindControl(Verso, Riga.Note, TxtNote)
    End Sub
#End Region

    Private Sub ANAG01MA_WPF_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' DragMove is called only from the left-button-down handler, because it needs the left
        ' button to be pressed.
        DragMove()
    End Sub
End Class
