' Wraps a text box with a search button and an execute button whose roles depend on a TypeOfText
' mode chosen by SetControl. BtnExe_Click sends the text to an e-mail form, a Skype call or a
' Windows command. BtnSearch_Click fills the text from a file dialog, from an SQL command builder
' when a DBClass was supplied, or from both. Until SetControl is called, _OpenDialog and _Execute
' are False and _ClsObj is Nothing, so neither button does anything even though _TypeText starts
' as File. Every text change is re-raised as TextBaseChanged.
Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base
Imports ClsB_Base.Global

Partial Public Class UCWPF_SuperText
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Enum"
    Public Enum TypeOfText
        SimpleText = 0
        File = 1
        WebPage = 2
        EmailAddress = 3
        ComandoSQL = 4
        Skype = 5
    End Enum
#End Region

#Region "Proprietà"
    Private _TypeText As TypeOfText = TypeOfText.File
    Private _OpenDialog As Boolean = False
    Private _OpenDialog_Title As String = ""
    Private _OpenDialog_Filter As GlobalFileType = GlobalFileType.None
    Private _Execute As Boolean = False
    Private _ClsObj As ClsB_Base.DBClass = Nothing
    Public Property TextBase() As String
        Get
            TextBase = TxtBase.Text
        End Get
        Set(value As String)
            TxtBase.Text = value
        End Set
    End Property
#End Region

#Region "Sub"
    ''' <summary>
    ''' SetControl only ever sets _Execute to True, never back to False. A second
    ''' call with SimpleText keeps whatever an earlier call enabled.
    ''' </summary>
    Public Sub SetControl(Optional TypeText As TypeOfText = TypeOfText.File,
    Optional OpenDialog_Title As String = "", Optional OpenDialog_Filter As GlobalFileType = GlobalFileType.None, Optional iClsObj As ClsB_Base.DBClass = Nothing)

        _TypeText = TypeText

        ' Only the translated title is stored, and only for the File type; for other types it is
        ' translated and then discarded.
        OpenDialog_Title = Traduci(OpenDialog_Title, GlobalLanguage.Default, True, True, False)

        Me.BtnSearch.ToolTip = Traduci("Ricerca", GlobalLanguage.Default, True, True, False)
        Me.BtnSearch.Visibility = Windows.Visibility.Hidden
        Me.BtnExe.ToolTip = Traduci("Gestione", GlobalLanguage.Default, True, True, False)
        Me.BtnExe.Visibility = Windows.Visibility.Hidden


        ' Reset on every call, unlike _Execute, so switching away from File turns the dialog off.
        _OpenDialog = False
        If _TypeText = TypeOfText.File Then
            _OpenDialog = True
            Me.BtnSearch.Visibility = Windows.Visibility.Visible
            _OpenDialog_Title = OpenDialog_Title
            _OpenDialog_Filter = OpenDialog_Filter
        End If
        If _TypeText <> TypeOfText.SimpleText Then
            _Execute = True
            Me.BtnExe.Visibility = Windows.Visibility.Visible
            If _TypeText = TypeOfText.EmailAddress Then
                Me.BtnExe.ToolTip = Traduci("Invia Email", GlobalLanguage.Default, True, True, False)
            End If

        End If

        ' With a DBClass and any type other than SimpleText, the search button opens the SQL
        ' builder and the execute button is hidden. For File both apply, and on a click the file
        ' dialog runs first and the SQL builder then receives the updated text. _ClsObj is never
        ' cleared by a later call without iClsObj.
        If _TypeText <> TypeOfText.SimpleText Then
            If iClsObj IsNot Nothing Then
                Me.BtnSearch.Visibility = Windows.Visibility.Visible
                Me.BtnExe.Visibility = Windows.Visibility.Hidden
                _ClsObj = iClsObj
            End If
        End If

        ' Margins follow the final visibility. Only search hidden (e.g. WebPage): text right
        ' margin 23. Only execute hidden (DBClass given): text 23, search 0. Both hidden
        ' (SimpleText): text 0. Both visible (File, no DBClass): margins keep their markup values.
        If Me.BtnSearch.Visibility = Windows.Visibility.Hidden Then
            Dim M As Windows.Thickness = Me.TxtBase.Margin
            M.Right = 23
            Me.TxtBase.Margin = M
        End If

        If Me.BtnExe.Visibility = Windows.Visibility.Hidden Then
            Dim M As Windows.Thickness = Me.TxtBase.Margin
            M.Right = If(Me.BtnSearch.Visibility = Windows.Visibility.Hidden, 0, 23)
            Me.TxtBase.Margin = M
            M = Me.BtnSearch.Margin
            M.Right = 0
            Me.BtnSearch.Margin = M
        End If

    End Sub
#End Region

#Region "Eventi"
    ''' <summary>
    ''' Any exception is discarded without a message, unlike BtnSearch_Click, which shows one.
    ''' </summary>
    Private Sub BtnExe_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Try
            If _Execute Then
                If _TypeText = TypeOfText.EmailAddress Then
                    InvioEMail_Form(Conv(TxtBase.Text, VariantType.String, ""), "", "", "", "")
                Else
                    If _TypeText = TypeOfText.Skype Then
                        ChiamaUtenteSkype(Conv(TxtBase.Text, VariantType.String, ""))
                    Else
                        ' File, WebPage and ComandoSQL all land here and pass the raw text
                        ' unchanged to ExecuteWinCmd.
                        ExecuteWinCmd(TxtBase.Text, "", False, True)
                    End If
                End If
            End If

        Catch ex As Exception
        End Try

    End Sub

    Private Sub BtnSearch_Click(sender As Object, e As RoutedEventArgs)
        Try

            If _OpenDialog Then
                Dim Risp As String = ClsB_Base.GlobForm.OpenDialog(TxtBase.Text, _OpenDialog_Title, _OpenDialog_Filter)
                ' An empty answer leaves the current text unchanged.
                If Risp <> "" Then
                    TxtBase.Text = Risp
                End If
            End If

            If _ClsObj IsNot Nothing Then
                ' The window that hosts this control is passed to the SQL builder together with
                ' the current text.
                Dim W As Window = ClsB_Base.GlobalF35.GetWindow(Me)
                Dim Risp As String = ClsB_Base.GlobalF35.LoadCreaComandoSQLWpf(_ClsObj, W, TxtBase.Text)
                If Risp <> "" Then
                    TxtBase.Text = Risp
                End If
            End If


        Catch ex As Exception
            Messaggio(ex.Message, "", True, False, False)
        End Try
    End Sub

    Public Event TextBaseChanged(ByVal TextBase As String)

    ''' <summary>
    ''' Fires on every edit, including text set by the buttons or through the TextBase property.
    ''' </summary>
    Private Sub TxtBase_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        RaiseEvent TextBaseChanged(TxtBase.Text)
    End Sub

#End Region

End Class
