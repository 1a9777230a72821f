' Code-behind for a WPF menu bar user control that offers exit, run/print/search, new-record and
' help commands, both as buttons and as items of a "Comandi" menu. SetControl is the entry point:
' it stores the bar type and an optional extra menu, rebuilds the menu through CreaBarraMenu, then
' picks the run button's image and tooltip and shows or collapses the new button. Clicks reach the
' host only through the FExit, FGo, FNewRecord and FOpenRecord events. A host handling FExit can
' set AbortExit to cancel closing, and DisableClose makes exit hide the window instead of closing
' it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base.[Global]
Imports ClsB_Base

Partial Public Class UCWPF_MenuBar
    ''' <summary>
    ''' Raised before the window is closed or hidden; a handler that sets AbortExit to True stops
    ''' that one exit.
    ''' </summary>
    Public Event FExit()
    ''' <summary>
    ''' Raised by BtnOpen_Click, whether it is started by the button or by the run item in the menu.
    ''' </summary>
    Public Event FGo()
    Public Event FNewRecord()
    Public Event FOpenRecord()

    ''' <summary>
    ''' Chooses the run command: Standard gives Esegui with OPEN.PNG, Standard_Print gives Stampa
    ''' with PRINT.PNG, and Manager and Search both give Cerca with CERCA.PNG; only Manager adds the
    ''' new-record and management items.
    ''' </summary>
    Enum TypeOfMenuBar
        [Standard]
        Standard_Print
        Manager
        Search
    End Enum

    Private TipoGestione As TypeOfMenuBar = TypeOfMenuBar.Standard
    ''' <summary>
    ''' Kept so that a later SetControl call without M1 re-adds the same extra menu after
    ''' CreaBarraMenu has cleared the items.
    ''' </summary>
    Private SalvaM1 As MenuItem = Nothing
    Private BtnNewWidth As Double
    Private BtnNewMargin As Thickness

    ''' <summary>
    ''' Reset to False as soon as it cancels an exit, so each True value stops one click only.
    ''' </summary>
    Public AbortExit As Boolean = False
    Public DisableClose As Boolean = False

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BtnNewWidth = BtnNew.Width
        ' Read after InitializeComponent, so these hold the designer's values; SetControl restores
        ' them for Manager after HideBtnNew or a non-Manager call has zeroed them.
        BtnNewMargin = BtnNew.Margin

    End Sub
    Private Sub UCWPF_MenuBar_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded

    End Sub

    ''' <summary>
    ''' Hidden keeps each control's layout space, unlike the zero width that SetControl gives
    ''' BtnNew.
    ''' </summary>
    Public Sub Loading_HideControls()

        BtnExit.Visibility = Windows.Visibility.Hidden
        BtnOpen.Visibility = Windows.Visibility.Hidden
        BtnNew.Visibility = Windows.Visibility.Hidden
        BtnHelp.Visibility = Windows.Visibility.Hidden
        Label_Estr.Visibility = Windows.Visibility.Hidden
        Progress_Bar1.Visibility = Windows.Visibility.Hidden
    End Sub

    Public Sub SetControl(Optional ByVal Type As TypeOfMenuBar = TypeOfMenuBar.Standard, Optional M1 As MenuItem = Nothing, Optional DescrizioneEsegui As String = "")
        TipoGestione = Type
        If M1 IsNot Nothing Then
            SalvaM1 = M1
        End If
        ' CreaBarraMenu clears MenuPrinc, so the extra menu has to be added after it; it lands
        ' after "Comandi", which stays at index 0.
        CreaBarraMenu()

        If SalvaM1 IsNot Nothing Then
            AddMenu(SalvaM1)
        End If

        Dim strFile = ""
        Dim strTootlip = ""
        Dim Img As Windows.Controls.Image = Nothing

        ' The image is replaced only when its file exists; if it is missing, BtnOpen keeps its
        ' current template while the tooltip is still set.
        If TipoGestione = TypeOfMenuBar.Standard Then
            strFile = APPLICATION_PATH & "\OPEN.PNG"
            If IOExist(strFile) Then
                Img = GlobalF35.Wpf_CreaImagine(strFile, 32, 32)
            End If
            strTootlip = Traduci("Esegui", GlobalLanguage.ITA, True, True, False)
        End If
        If TipoGestione = TypeOfMenuBar.Standard_Print Then
            strFile = APPLICATION_PATH & "\PRINT.PNG"
            If IOExist(strFile) Then
                Img = GlobalF35.Wpf_CreaImagine(strFile, 32, 32)
            End If
            strTootlip = Traduci("Stampa", GlobalLanguage.ITA, True, True, False)
        End If
        If TipoGestione = TypeOfMenuBar.Manager Or TipoGestione = TypeOfMenuBar.Search Then
            strFile = APPLICATION_PATH & "\CERCA.PNG"
            If IOExist(strFile) Then
                Img = GlobalF35.Wpf_CreaImagine(strFile, 32, 32)
            End If
            strTootlip = Traduci("Cerca", GlobalLanguage.ITA, True, True, False)
        End If

        ' The template is made of a single Image element, so the button draws only the 32 by 32
        ' picture.
        If Not IsNothing(Img) Then
            Dim template As New ControlTemplate(GetType(Windows.Controls.Button))
            Dim factory As New FrameworkElementFactory(GetType(Windows.Controls.Image))
            factory.SetValue(Windows.Controls.Image.SourceProperty, Img.Source)
            factory.SetValue(FrameworkElement.WidthProperty, Img.Width)
            factory.SetValue(FrameworkElement.HeightProperty, Img.Height)
            template.VisualTree = factory
            BtnOpen.Template = template
        End If
        If strTootlip <> "" Then
            BtnOpen.ToolTip = strTootlip
        End If

        BtnExit.Visibility = Windows.Visibility.Visible
        BtnOpen.Visibility = Windows.Visibility.Visible
        ' Outside Manager, the new button gets zero width and margin as well as Hidden, so it
        ' takes no room in the bar.
        If TipoGestione = TypeOfMenuBar.Manager Then
            BtnNew.Visibility = Windows.Visibility.Visible
            BtnNew.Width = BtnNewWidth
            BtnNew.Margin = BtnNewMargin
        Else
            BtnNew.Visibility = Windows.Visibility.Hidden
            BtnNew.Width = 0
            BtnNew.Margin = New Thickness(0, 0, 0, 0)

        End If
        BtnHelp.Visibility = Windows.Visibility.Visible

        ' A given description overrides the tooltip chosen above and the header of the first item
        ' of "Comandi", which is the run command.
        If DescrizioneEsegui <> "" Then
            BtnOpen.ToolTip = DescrizioneEsegui
            ' An exception here, for example when the menu is not shaped as expected, is swallowed
            ' and only the header change is lost.
            Try
                MenuPrinc.Items(0).Items(0).Header = DescrizioneEsegui
            Catch ex As Exception

            End Try
        End If

        ' The text is set while the label is hidden; BtnOpen_Click shows it while FGo runs.
        Label_Estr.Text = Traduci("Elaborazione in corso", GlobalLanguage.ITA, True, True, False)
        Label_Estr.Visibility = Windows.Visibility.Hidden
        Progress_Bar1.Visibility = Windows.Visibility.Hidden

    End Sub

    Public Sub AddMenu(M1 As MenuItem)
        MenuPrinc.Items.Add(M1)
    End Sub

    Public Sub CreaBarraMenu()
        ' win is the hosting window, passed to every item that carries a shortcut text such as F2
        ' or ESC.
        Dim win As Window = GlobalF35.GetWindow(Me)
        MenuPrinc.Items.Clear()

        'Comandi
        Dim MenuComandi = GlobalF35.Wpf_SetMenuItem("Comandi", Nothing, "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)

        ' Caption and icon follow the same type rules SetControl uses for BtnOpen.
        Dim Str = "Esegui" : Dim Str2 = "open.png"
        If TipoGestione = TypeOfMenuBar.Standard_Print Then
            Str = "Stampa" : Str2 = "print.png"
        End If
        If TipoGestione = TypeOfMenuBar.Manager Or TipoGestione = TypeOfMenuBar.Search Then
            Str = "Cerca" : Str2 = "cerca.png"
        End If
        MenuComandi.Items.Add(GlobalF35.Wpf_SetMenuItem(Str, AddressOf BtnOpen_Click, Str2, "", AddressOf BtnOpen_Click, win, "F2", ModifierKeys.None, Key.None))

        ' The caption names the opposite of the current global flag, because this item flips the
        ' flag while it runs; the caption is fixed when the menu is built.
        If TipoGestione = TypeOfMenuBar.Manager Or TipoGestione = TypeOfMenuBar.Search Then
            Dim Str3 = "Cerca Senza Selezione"
            If APPLICATION_COLLECTION_MANAGER_DISABLE = True Then
                Str3 = "Cerca Con Selezione"
            End If
            MenuComandi.Items.Add(GlobalF35.Wpf_SetMenuItem(Str3, AddressOf BtnOpenCollManagerInverso_Click, "", "", AddressOf BtnOpenCollManagerInverso_Click, win, "Shift-F2", ModifierKeys.None, Key.None))
        End If

        If TipoGestione = TypeOfMenuBar.Manager Then
            MenuComandi.Items.Add(GlobalF35.Wpf_SetMenuItem("Nuova Registrazione", AddressOf BtnNew_Click, "new.png", "", AddressOf BtnNew_Click, win, "Ctrl-N", ModifierKeys.None, Key.None))
            MenuComandi.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione Registrazione", AddressOf BtnGestione_Click, "open.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        End If

        'SEPARATORE
        MenuComandi.Items.Add(New Separator())

        MenuComandi.Items.Add(GlobalF35.Wpf_SetMenuItem(ToDoList.GBL_MSG_TODOLIST, Sub() ToDoList_Visua(), "TODO.png", "", Nothing, Nothing, "", ModifierKeys.None, Key.None))
        MenuComandi.Items.Add(GlobalF35.Wpf_SetMenuItem("Guida", AddressOf BtnHelp_Click, "help.png", "", AddressOf BtnHelp_Click, win, "F1", ModifierKeys.None, Key.None))

        'SEPARATORE
        MenuComandi.Items.Add(New Separator())

        MenuComandi.Items.Add(GlobalF35.Wpf_SetMenuItem("Uscita", AddressOf BtnExit_Click, "exit.png", "", AddressOf BtnExit_Click, win, "ESC", ModifierKeys.None, Key.None))
        MenuPrinc.Items.Add(MenuComandi)

    End Sub

    Private Sub ToDoList_Visua()
        ToDoList.ViewToDoList()
    End Sub

    Private Sub BtnExit_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        RaiseEvent FExit()
        If AbortExit = True Then
            AbortExit = False
            Return
        End If
        ' Walks up the Parent chain until an object whose base type is exactly
        ' System.Windows.Window is found; if none is found, the walk ends through the outer Try
        ' once Parent runs out, and nothing is closed.
        Dim Cnt As Object = Me
        Try
            Do
                Select Case Cnt.GetType.BaseType.ToString
                    Case "System.Windows.Window"
                        Dim win As Windows.Window = CType(Cnt, Windows.Window)
                        Try
                            ' Setting DialogResult throws when the window was not shown as a
                            ' dialog; that exception is ignored and closing still goes ahead.
                            If DisableClose = False Then win.DialogResult = False
                        Catch ex As Exception

                        End Try
                        Try
                            If DisableClose = False Then
                                win.Close()
                            Else
                                ' The owner is cleared before hiding, so the hidden window no
                                ' longer follows its former owner.
                                win.Owner = Nothing
                                win.Hide()
                            End If
                        Catch ex As Exception

                        End Try
                        Exit Do
                End Select
                Cnt = Cnt.Parent
            Loop
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Exposes the designer's button; setting it changes only the reference that SetControl and
    ''' HideBtnNew use.
    ''' </summary>
    Public Property Btn_New As Windows.Controls.Button
        Get
            Return BtnNew
        End Get
        Set(Value As Windows.Controls.Button)
            BtnNew = Value
        End Set
    End Property


    Private Sub BtnOpenCollManagerInverso_Click(sender As Object, e As System.Windows.RoutedEventArgs)

        ' Flips the global flag only for the FGo handlers started by BtnOpen_Click, then puts back
        ' the saved value.
        Dim GbApplicationCollectionManagerDisable As Boolean = APPLICATION_COLLECTION_MANAGER_DISABLE

        APPLICATION_COLLECTION_MANAGER_DISABLE = Not APPLICATION_COLLECTION_MANAGER_DISABLE

        BtnOpen_Click(sender, e)

        APPLICATION_COLLECTION_MANAGER_DISABLE = GbApplicationCollectionManagerDisable
    End Sub

    Private Sub BtnOpen_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' The label's text and visibility are saved so that both return to their earlier state
        ' once the FGo handlers finish.
        Dim SalvaStr As String = LabelEstr.Text
        Dim SalvaImg As Object = LabelEstr.Visibility
        LabelEstr.Visibility = Windows.Visibility.Visible
        LabelEstr.Text = ClsB_Base.[Global].Traduci("Elaborazione in corso", GlobalLanguage.ITA, True, True, False)
        Wait(0.1)
        RaiseEvent FGo()
        LabelEstr.Text = SalvaStr
        LabelEstr.Visibility = SalvaImg
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        RaiseEvent FNewRecord()
    End Sub

    ''' <summary>
    ''' Same collapse as the non-Manager branch of SetControl; a later SetControl call with Manager
    ''' restores the saved width and margin.
    ''' </summary>
    Public Sub HideBtnNew()
        BtnNew.Visibility = Windows.Visibility.Hidden
        BtnNew.Width = 0
        BtnNew.Margin = New Thickness(0, 0, 0, 0)
    End Sub

    Private Sub BtnGestione_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        RaiseEvent FOpenRecord()
    End Sub

    Private Sub BtnHelp_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Help()
    End Sub

    ''' <summary>
    ''' Wraps the Label_Estr element so hosts can change the progress text that BtnOpen_Click saves
    ''' and restores.
    ''' </summary>
    Public Property LabelEstr As Windows.Controls.TextBlock
        Get
            Return Label_Estr
        End Get
        Set(Value As Windows.Controls.TextBlock)
            Label_Estr = Value
        End Set
    End Property

    Public Property ProgressBar1 As Windows.Controls.ProgressBar
        Get
            Return Progress_Bar1
        End Get
        Set(Value As Windows.Controls.ProgressBar)
            Progress_Bar1 = Value
        End Set
    End Property

End Class
