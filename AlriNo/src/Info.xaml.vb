' A draggable WPF information window that shows the application name and icon, plus either vendor
' credits or text supplied by the caller. The parameterless constructor keeps the designed size.
' The three-argument constructor resizes the window by a view code and stores that code and the
' external text in fields. Activated reads those fields and IsSplashScreen to fill the labels, so
' callers must set IsSplashScreen before showing the window.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports ClsB_Base


Public Class Info
    ''' <summary>
    ''' When True, Activated shows the loading label, hides the confirm button and ignores the view
    ''' code.
    ''' </summary>
    Public IsSplashScreen As Boolean = False
    Private IsGreatDimension As Boolean = False
    ''' <summary>
    ''' Chooses the window size in the constructor and the label text in Activated; it stays empty
    ''' with the parameterless constructor, so Activated takes the credits branch.
    ''' </summary>
    Public GreatDimension_TypeView As String = ""
    Public ExternalInfo As String = ""

    ''' <summary>
    ''' DragMove needs the left button to be held down, which this event guarantees, and it lets the
    ''' user move the window from any point on it.
    ''' </summary>
    Private Sub Info_MouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub
    Public Sub SetWindowsControls()
        Me.MainBorder.Style = Application.Current.Resources(GarroNor.ALRINO.GetWindowStyle(GarroNor.ALRINO.GEA_WindowStyle.BorderBackground_PopupWindows))
        Me.txtHeader.FontWeight = FontWeights.Bold

        ' The header gets the title style only when this vendor flag is set; otherwise it keeps
        ' just the bold weight set above.
        If [Global].VENDOR_GEANETCLONE = True Then
            Me.txtHeader.Style = Application.Current.Resources(GarroNor.ALRINO.GetWindowStyle(GarroNor.ALRINO.GEA_WindowStyle.TextBlock_Titolo))
        End If

        Me.LabelCaricamento.Style = Application.Current.Resources(GarroNor.ALRINO.GetWindowStyle(GarroNor.ALRINO.GEA_WindowStyle.TextBlock_Titolo))
    End Sub

    Sub New()
        InitializeComponent()
        GlobalF35.SetWindow(Me, "", True, False)
        Me.SetWindowsControls()
    End Sub

    Sub New(ByVal GreatDimension As Boolean, ByVal TypeView As String, ByVal iExternalINFO As String)
        InitializeComponent()
        GlobalF35.SetWindow(Me, "", True, False)
        Me.Topmost = True
        Me.IsGreatDimension = GreatDimension
        Me.ExternalInfo = iExternalINFO

        ' For example, with code "1" on a 1920×1080 screen, Height is Int(1080*9/10)=972, the
        ' border 918, Width Int(1920*7/10)=1344 and the border 1312. Codes "3" and "5" fall to
        ' Case Else and grow by 400 and 300.
        Select Case TypeView
            Case "0"
                Me.Height += 60
                Me.MainBorder.Height = Me.MainBorder.Height + 60
            Case "1" '**** System Info
                Me.Height = Int(([Global].APPLICATION_SCREEN_HEIGHT * 9) / 10)
                Me.MainBorder.Height = Int(Me.Height - 54)
                Me.Width = Int(([Global].APPLICATION_SCREEN_WIDTH * 7) / 10)
                Me.MainBorder.Width = Me.Width - 32
            Case "2" 'Lista Thread Attivi
                Me.Height += 400
                Me.MainBorder.Height = Me.MainBorder.Height + 200
            Case "4"
                Me.Height += 100
                Me.MainBorder.Height = Me.MainBorder.Height + 100
            Case Else
                Me.Height += 400
                Me.MainBorder.Height = Me.MainBorder.Height + 400
                Me.Width += 300
                Me.MainBorder.Width = Me.MainBorder.Width + 300

        End Select
        Me.GreatDimension_TypeView = TypeView
        ' The icon stays hidden unless main.ico exists in the application folder.
        Me.Immagine.Visibility = Visibility.Hidden
        Dim IconPath As String = [Global].APPLICATION_PATH & "\" & "main.ico"
        If ClsB_Base.IO.IOExist(IconPath) Then
            Me.Immagine.Source = GlobalF35.Wpf_SetJpegImage(IconPath)
            Me.Immagine.Visibility = Visibility.Visible
        End If
    End Sub


    ''' <summary>
    ''' This handler runs on every activation, so the text fields are cleared first and then
    ''' refilled.
    ''' </summary>
    Private Sub Info_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Me.txtCompanyVendor.Text = ""
        Me.txtNavUri.Text = ""
        Me.txtNavUri2.Text = ""
        Me.txtDeveloper.Text = ""


        If ClsB_Base.IO.IOExist([Global].APPLICATION_ICONA) Then
            LogoImage.Source = GlobalF35.Wpf_SetJpegImage([Global].APPLICATION_ICONA)
        End If
        ' Mid with start 1 and length 3 keeps the first three characters, so "2.15.4" gives "2.1".
        Dim APPLICATION_VERSION_RETURN As String = Mid([Global].APPLICATION_VERSION, 1, 3)
        Me.txtHeader.Text = [Global].APPLICATION_NAME + " " + [Global].APPLICATION_NAME_VERSION + " " + Mid([Global].APPLICATION_VERSION, 1, 3)

        If Me.IsSplashScreen = True Then
            Me.LabelCaricamento.Visibility = Visibility.Visible
            Me.BTNCONFERMA.Visibility = Visibility.Hidden

        Else

            Select Case Me.GreatDimension_TypeView
                Case "1"
                    Me.LabelCaricamento.Visibility = Visibility.Visible
                    Me.LabelCaricamento.Text = "Info Sistema"
                    Me.txtCompanyVendor.Text = Me.ExternalInfo
                Case "2" 'List Threads activate
                    Me.LabelCaricamento.Visibility = Visibility.Visible
                    Me.LabelCaricamento.Text = "Info Thread"
                    Me.txtCompanyVendor.Text = Me.ExternalInfo
                Case "3" 'LISTA CARTELLE DI SISTEMA
                    Me.LabelCaricamento.Visibility = Visibility.Visible
                    Me.LabelCaricamento.Text = "Cartelle di Sistema"
                    Me.txtCompanyVendor.Text = Me.ExternalInfo
                Case "4" 'Servizio Assistenza IT
                    Me.LabelCaricamento.Visibility = Visibility.Visible
                    Me.LabelCaricamento.Text = "Servizio Assistenza"
                    Me.txtCompanyVendor.Text = Me.ExternalInfo
                Case "5"
                    Me.LabelCaricamento.Visibility = Visibility.Visible
                    Me.LabelCaricamento.Text = ToDoList.GBL_MSG_TODOLIST
                    Me.txtCompanyVendor.Text = Me.ExternalInfo
                Case Else
                    ' The full version and the revision are joined with no separator.
                    Dim VersionLabel As String = [Global].APPLICATION_VERSION + [Global].APPLICATION_VERSION_INT_REVISION
                    Me.LabelCaricamento.Text = "Revision " & VersionLabel
                    Dim CompanyVendorText As String
                    CompanyVendorText = vbCrLf
                    CompanyVendorText = CompanyVendorText + "Produced by" + vbCrLf
                    CompanyVendorText = CompanyVendorText + [Global].VENDOR_NAME + vbCrLf
                    Me.txtCompanyVendor.Text = CompanyVendorText
                    ' VENDOR_SITE must be an absolute URI, because the Uri constructor throws
                    ' otherwise.
                    Dim NavCompany As Uri = New Uri([Global].VENDOR_SITE)
                    Me.Nav1.NavigateUri = NavCompany
                    Me.txtNavUri.Text = [Global].VENDOR_SITE
                    Me.txtNavUri2.Text = [Global].VENDOR_EMAIL
                    Dim DeveloperText As String = ""
                    ' The distributor line is added only when a distributor name is set.
                    If ([Global].VENDOR_DISTRIBUTORE <> "") Then DeveloperText = DeveloperText + vbCrLf + "Distribuito da : " + [Global].VENDOR_DISTRIBUTORE
                    Me.txtDeveloper.Text = DeveloperText
            End Select

            Me.BTNCONFERMA.Visibility = Visibility.Visible
        End If
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Setting DialogResult closes a window that was opened with ShowDialog.
        Me.DialogResult = True

    End Sub

    Private Sub OnNavigationRequest(ByVal sender As Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
        ' The link is handed to Process.Start. Handled stops the event from being routed any
        ' further.
        Process.Start(e.Uri.ToString())
        e.Handled = True
    End Sub

    Private Sub OnNavigationRequest_SendMail(ByVal sender As Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
        ' The mail goes to the address shown in txtNavUri2. Only the credits branch fills it, with
        ' VENDOR_EMAIL, and every other view code leaves it empty.
        [Global].InvioEMail_Form(Me.txtNavUri2.Text, "", "", "", "")
        e.Handled = True
    End Sub

End Class
