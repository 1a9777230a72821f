' A WPF user control that provides a popup window's command bar: confirm, exit and help buttons,
' plus a "Comandi" menu that mirrors them with keyboard shortcuts. Host code calls SetControl once
' the control is initialized. SetControl applies the default/cancel and visibility settings and
' rebuilds the menu through CreaBarraMenu. Confirm raises FSave. Exit raises FExit and then,
' unless a handler has set StopClose, walks up the Parent chain to the containing Window and
' closes or hides it.
Imports System.Windows
Imports System.Windows.Controls
Imports Forms = System.Windows.Forms
Imports System.Windows.Input
Imports System.Windows.Media
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Global

''' <summary>
''' Interaction logic for UC_MenuBarPopup.xaml
''' </summary>
Partial Public Class UCWPF_MenuBarPopup
    Inherits UserControl

    Public Event FExit()
    Public Event FSave()

    Public HideSave As Boolean = True
    Public ShowMenu As Boolean = True

    Public DisabledDefault As Boolean = False

    ''' <summary>
    ''' When True, exit hides the window and clears its Owner instead of setting DialogResult and
    ''' closing it.
    ''' </summary>
    Public DisableClose As Boolean = False

    ''' <summary>
    ''' A FExit handler sets this to True to keep the window open; BtnCancel_Click resets it before
    ''' raising the event.
    ''' </summary>
    Public StopClose As Boolean = False

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub UCWPF_MenuBar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    End Sub


    Public Sub SetControl(Optional iDisabledDefault As Boolean = False, Optional iShowMenu As Boolean = True, Optional iHideSave As Boolean = False)
        'DOPO ESSERSI ASSICURATO L'AVVENUTA INIZIALIZZAZIONE
        'PER DISABILITARE LEVENTONALE DEFAULT/CANCEL DEL BOTTONE COMFERMA
        DisabledDefault = iDisabledDefault
        ' Clearing IsDefault and IsCancel stops Enter and Esc from triggering the buttons
        ' directly; CreaBarraMenu then maps confirm to F5 instead of ENTER.
        If DisabledDefault Then
            Btn_OK.IsDefault = False
            btn_Cancel.IsCancel = False
        End If

        ShowMenu = iShowMenu
        HideSave = iHideSave

        ' CreaBarraMenu always hides MenuPrinc, so the visibility choice must be applied after it.
        CreaBarraMenu()
        If (ShowMenu) Then
            MenuPrinc.Visibility = Windows.Visibility.Visible
        Else
            MenuPrinc.Visibility = Windows.Visibility.Hidden
        End If

        If HideSave Then
            Btn_OK.Visibility = Windows.Visibility.Hidden
            ' Zero width is set as well as Hidden because a Hidden element still takes its layout
            ' space.
            Btn_OK.Width = 0
        End If
    End Sub

    Public Sub AddMenu(M1 As MenuItem)
        MenuPrinc.Items.Add(M1)
    End Sub

    Public Sub CreaBarraMenu()

        ' The containing window is passed to each shortcut-bearing item.
        Dim VMid1 As Window = GetWindow(Me)

        Dim BarraMenu As MenuItem
        ' Clearing first lets repeated SetControl calls rebuild the menu without duplicating
        ' items.
        MenuPrinc.Items.Clear()

        BarraMenu = Wpf_SetMenuItem("Comandi", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        'ALTRIMENTI NON SI CAPISCE CHE SONO SU UN MENu
        BarraMenu.Foreground = Brushes.Navy
        BarraMenu.FontWeight = System.Windows.FontWeights.Bold

        Dim KeyOK As String = "ENTER"
        If (DisabledDefault) Then
            KeyOK = "F5"
        End If
        BarraMenu.Items.Add(Wpf_SetMenuItem("Conferma", AddressOf BtnOK_Click, "", "", AddressOf BtnOK_Click, VMid1, KeyOK, ModifierKeys.None, Key.None))

        BarraMenu.Items.Add(Wpf_SetMenuItem("Uscita", AddressOf BtnCancel_Click, "exit.png", "", AddressOf BtnExit_ESC_Click, VMid1, "ESC", ModifierKeys.None, Key.None))

        BarraMenu.Items.Add(New Controls.Separator())

        BarraMenu.Items.Add(Wpf_SetMenuItem("Guida", AddressOf BtnHelp_Click, "help.png", "", AddressOf BtnHelp_Click, VMid1, "F1", ModifierKeys.None, Key.None))

        MenuPrinc.Visibility = System.Windows.Visibility.Hidden

        MenuPrinc.Items.Add(BarraMenu)
    End Sub

    Private Sub BtnExit_ESC_Click(sender As Object, e As RoutedEventArgs)
        If APPLICATION_CONFERMA_ESC Then
            ClsB_Base.Form.DoEvents()
            ' Only a Yes answer proceeds to exit; any other answer leaves the window open.
            If (Wpf_MessageBox("Si vuole uscire senza salvare ?", "", Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, CType(256, System.Windows.MessageBoxResult), False, False) = Forms.DialogResult.Yes) Then
                BtnCancel_Click(Me, Nothing)
            End If
        Else
            BtnCancel_Click(Me, Nothing)

        End If
    End Sub


    Private Sub BtnCancel_Click(sender As Object, e As RoutedEventArgs)
        StopClose = False
        RaiseEvent FExit()
        If Not StopClose Then
            'BISOGNA ANDARE A CERCARE IL WINDOWS CONTENITORE...
            Dim VMid As Object = Me
            Try
                Do
                    ' The match is on the direct base type, so only a class derived straight from
                    ' Window is taken as the container. If the top of the chain is reached without
                    ' a match, the failure on Nothing is caught by the outer Catch, which ends the
                    ' search.
                    If VMid.GetType().BaseType.ToString = "System.Windows.Window" Then
                        Dim VMid1 As Window = VMid
                        Try
                            ' Setting DialogResult throws on a window not shown as a dialog; the
                            ' empty Catch lets closing continue for plain windows.
                            If Not DisableClose Then VMid1.DialogResult = False
                        Catch ex As Exception
                        End Try

                        Try
                            If Not DisableClose Then
                                VMid1.Close()
                            Else
                                VMid1.Owner = Nothing
                                VMid1.Hide()

                            End If
                        Catch ex As Exception
                        End Try

                        Exit Do
                    End If

                    VMid = VMid.Parent
                Loop
            Catch ex As Exception
            End Try
        Else
            ' The close was vetoed while Esc is still bound to the cancel button, so the user is
            ' told to call SetControl(True).
            If btn_Cancel.IsCancel Then
                Messaggio("Definire UC_MenuBarPopup.SetControl(True)", "", True, False, False)
            End If
        End If
    End Sub


    Private Sub BtnOK_Click(sender As Object, e As RoutedEventArgs)
        Wait(0.3)
        RaiseEvent FSave()


    End Sub


    Private Sub BtnHelp_Click(sender As Object, e As RoutedEventArgs)
        Help()
    End Sub

    ''' <summary>
    ''' These properties expose the XAML buttons so host code can adjust or replace them.
    ''' </summary>
    Public Property BtnHelp As Controls.Button
        Get
            Return Btn_Help
        End Get
        Set(value As Controls.Button)
            Btn_Help = value
        End Set
    End Property
    Public Property BtnOK As Controls.Button
        Get
            Return Btn_OK
        End Get
        Set(value As Controls.Button)
            Btn_OK = value
        End Set
    End Property
    Public Property BtnCancel As Controls.Button
        Get
            Return btn_Cancel
        End Get
        Set(value As Controls.Button)
            btn_Cancel = value
        End Set
    End Property
End Class
