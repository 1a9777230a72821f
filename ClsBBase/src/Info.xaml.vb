' Two WPF windows. The first shows an HTML file in a browser control and, if the user ticks the
' checkbox before pressing OK, writes a registry flag under the current user whose name is built
' from that file. The second is a topmost, draggable splash box that grows taller with the number
' of message lines. Both constructors only store values, and the shown content is filled in on
' every Activated event.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Navigation
Imports System.Windows.Threading


Partial Public Class InfoHTML
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        SetWindow(Me, "", True, True)
        NomeFileHTML = APPLICATION_PATH & "\MAIN.HTM"
    End Sub

    Dim NomeFileHTML As String = ""
    Public Sub New(ByVal FileHTML As String)
        InitializeComponent()
        SetWindow(Me, "", True, True)
        NomeFileHTML = FileHTML
    End Sub

    ''' <summary>
    ''' Runs on every activation, so returning to the window navigates again and briefly shows the
    ''' loading text.
    ''' </summary>
    Private Sub Info_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Call LoadPage()
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If CheckNonMostrare.IsChecked = True Then
            ' The value name includes the page's file, so each HTML file has its own hide flag; it
            ' is only ever set here, never cleared.
            Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, "HideInfoHTML_" & IO.IOFileProperty_Name(NomeFileHTML), True)
        End If
        Me.DialogResult = True
    End Sub

    Sub LoadPage()
        Try
            ' Mid keeps the first three characters of the version, e.g. "2.5.1" gives "2.5".
            txtHeader.Text = APPLICATION_NAME & " " & APPLICATION_NAME_VERSION & " " & Mid(APPLICATION_VERSION, 1, 3)
            txtHeader.FontWeight = FontWeights.Bold

            Dim NomeFile As String = NomeFileHTML
            If IOExist(NomeFile) Then
                Browser1.Navigate(NomeFile)
            Else
                Messaggio("File non trovato: " & NomeFile, "", True, False, False)
            End If

        Catch ex As Exception


        End Try
    End Sub
    Private Sub Browser1_Navigated(ByVal sender As Object, ByVal e As NavigationEventArgs) Handles Browser1.Navigated
        Browser1.Visibility = System.Windows.Visibility.Visible
        TextLoading.Visibility = System.Windows.Visibility.Hidden
        CheckNonMostrare.Visibility = System.Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' The browser and checkbox stay hidden from Navigating until Navigated, so the checkbox is
    ''' offered only once a page has loaded.
    ''' </summary>
    Private Sub Browser1_Navigating(ByVal sender As Object, ByVal e As NavigatingCancelEventArgs) Handles Browser1.Navigating
        Browser1.Visibility = System.Windows.Visibility.Hidden
        TextLoading.Visibility = System.Windows.Visibility.Visible
        CheckNonMostrare.Visibility = System.Windows.Visibility.Hidden
    End Sub


End Class

Partial Public Class InfoSplashScreen

    Dim Msg As String = ""
    Dim Header As String = ""


    Public Sub New(ByVal iMsg As String, Optional ByVal iHeader As String = "", Optional ByVal AddWidth As Integer = 0, Optional ByVal AddHeight As Integer = 0)

        ' Chiamata richiesta da Progettazione Windows.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        SetWindow(Me, "", True, True)
        Me.Topmost = True
        Header = iHeader
        Msg = iMsg

        ' Height is computed only when the caller passes 0: each line after the first adds 30,
        ' capped at 300. A count of 4 gives 90; a count of 12 gives 330, capped to 300.
        If AddHeight = 0 Then
            Dim nRighe As String = NRigheCampoMemo(iMsg) - 1
            If nRighe > 0 Then
                AddHeight += nRighe * 30
                If AddHeight > 300 Then AddHeight = 300
            End If
        End If
        Try
            ' The window, border and label grow by the same amount so the label keeps its place
            ' inside the border; resize errors are ignored.
            Me.Height += AddHeight
            MainBorder.Height = MainBorder.Height + AddHeight
            LabelCaricamento.Height = LabelCaricamento.Height + AddHeight
        Catch ex As Exception

        End Try
        Try
            Me.Width += AddWidth
            MainBorder.Width = MainBorder.Width + AddWidth
        Catch ex As Exception

        End Try
        Call SetWindowsControls()
    End Sub
    Private Sub InfoSplashScreen_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub
    Sub SetWindowsControls()
    End Sub

    Private Sub Info_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If IOExist(APPLICATION_ICONA) Then
            LogoImage.Source = Wpf_SetJpegImage(APPLICATION_ICONA)
        End If
        Dim MainVersion As String = Mid(APPLICATION_VERSION, 1, 3)
        ' Header and Msg are overwritten on the first activation, so later activations reuse these
        ' filled-in values.
        If Header = "" Then
            Header = APPLICATION_NAME
            If Header = "AlriNo" Then Header += " Pro"
            Header += " " & Mid(APPLICATION_VERSION, 1, 3)
        End If
        ' An empty message keeps the label's existing text.
        If Msg = "" Then Msg = LabelCaricamento.Text
        txtHeader.Text = Header
        LabelCaricamento.Text = Msg
        LabelCaricamento.Visibility = Visibility.Visible
    End Sub


End Class
