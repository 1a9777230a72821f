' Prepares Windows Forms forms and ASP.NET pages for display, and clears their input controls.
' SetForm sets the caption, icon and sizing. It then walks the control tree with SetForm_Niddle to
' derive tab order from position, apply colours, translate labels and empty inputs, and finally
' runs the focus pass. The focus pass shares SetForm_MinTabIndex as a running threshold across its
' recursive calls. CleanControls and CleanControl reset values by matching on the type name.
' SetPage_GN1 checks the user's access, walks the page's form and panels, and stores the current
' URL in session so later pages can find their predecessor.
Option Explicit On
Imports System.ServiceModel
Imports ClsB_BaseForm
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web.UI

Partial Public Module Form

    ''' <summary>
    ''' Running threshold for the focus pass. It is reset to 999999999 before each walk and lowered
    ''' while the walk recurses, so it only holds valid data during a single
    ''' SetForm_GotFocusOnControlTopLeft call.
    ''' </summary>
    Private SetForm_MinTabIndex As Long = 999999999
    Public GBL_KEYWORDS_COLLECTIONTABLE As New Collection
    Public GBL_COMBOSAVED As New Collection
    Public GBL_LEGGITABELLA_COLLECTION As New Collection
    Public Sub SetForm(ByVal F As System.Windows.Forms.Form, ByVal Caption As String, Optional ByVal VerifyUser As Boolean = True)

        Dim FSavedCursor As System.Windows.Forms.Cursor = F.Cursor
        ' The wait cursor stays on through the control walk, and the saved cursor is put back just
        ' before the method returns.
        F.Cursor = Cursors.WaitCursor

        ' Mid(..., 1, 2) keeps the first two characters of the culture, so "it-IT" gives "it". The
        ' hint tooltip is attached to the form itself.
        If APPLICATION_TRANSLATE And Mid(GetCulture(), 1, 2) = "it" Then
            Dim L_toolTip As New ToolTip
            L_toolTip.AutoPopDelay = 5000
            L_toolTip.InitialDelay = 1000
            L_toolTip.ReshowDelay = 500
            L_toolTip.ShowAlways = True
            L_toolTip.SetToolTip(F, Traduci("Per velocizzare il caricamento di questa form disattivare la traduzione", GlobalLanguage.Unknown, True, True, False))
        End If

        ' The form name is appended in brackets, so caption "Clienti" on form FrmClienti gives
        ' "Clienti (FrmClienti)".
        F.Text = Caption + " (" + Conv(F.Name, VariantType.String, "") + ")"
        F.AutoScroll = True

        ' A zero MaximumSize tells Windows Forms that the form has no upper size limit.
        Dim MaxSize As System.Drawing.Size
        MaxSize.Height = 0
        MaxSize.Width = 0
        F.MaximumSize = MaxSize

        If IOExist(APPLICATION_ICONA) Then
            F.Icon = New System.Drawing.Icon(APPLICATION_ICONA)
        End If
        ' MDI children fill their parent window, while stand-alone forms keep their designed
        ' state.
        If F.MdiParent IsNot Nothing Then F.WindowState = System.Windows.Forms.FormWindowState.Maximized
        If APPLICATION_LOAD_CONTROLS_COLOR Then F.BackColor = GBL_COLOR_FORMB

        ' This pass must run first because it rewrites every TabIndex, and the focus pass compares
        ' those new values.
        SetForm_Niddle(F)
        SetForm_GotFocusOnControlTopLeft(F)

        ' The Log object is built only for what its constructor does, because the instance is
        ' never read afterwards.
        Dim OpenFormLog As New Log(GBLUSER_NAME & " Open Form (" & F.Name & ")", Log.LogType.LTInfo, "", #1/1/1900#, "")

        F.Cursor = FSavedCursor

    End Sub
    ''' <summary>
    ''' Resetting the threshold keeps a value left over from an earlier form from hiding this form's
    ''' controls.
    ''' </summary>
    Public Sub SetForm_GotFocusOnControlTopLeft(ByVal F As System.Windows.Forms.Form)
        SetForm_MinTabIndex = 999999999
        SetForm_GotFocusOnControlTopLeft_Niddle(F)
    End Sub
    ''' <summary>
    ''' Descends into TabControl, TabPage and Panel, and skips Button, Label and ToolBar. Any other
    ''' control whose TabIndex is above 10000 becomes the new threshold, and its children are
    ''' searched too. Because TabIndex is Y*10000+X, a control at (5,10) has 100005 and qualifies,
    ''' while a control on row 0 never does. A control whose TabIndex is not below the current
    ''' threshold is skipped together with its children.
    ''' </summary>
    Public Sub SetForm_GotFocusOnControlTopLeft_Niddle(ByVal MyControlPanel As Object)
        ' The Try wraps the whole loop, so an error ends the walk of this container quietly.
        ' Containers that were already recursed into keep their own results.
        Try
            Dim c As System.Windows.Forms.Control
            For Each c In MyControlPanel.Controls
                If c.TabIndex < SetForm_MinTabIndex Then
                    Select Case c.GetType.ToString()
                        Case "System.Windows.Forms.TabControl"
                            SetForm_GotFocusOnControlTopLeft_Niddle(c)

                        Case "System.Windows.Forms.TabPage"
                            SetForm_GotFocusOnControlTopLeft_Niddle(c)

                        Case "System.Windows.Forms.Panel"
                            SetForm_GotFocusOnControlTopLeft_Niddle(c)

                        Case "System.Windows.Forms.Button"

                        Case "System.Windows.Forms.Label"

                        Case "System.Windows.Forms.ToolBar"

                        Case Else

                            If c.TabIndex > 10000 Then
                                SetForm_MinTabIndex = c.TabIndex
                            End If
                            SetForm_GotFocusOnControlTopLeft_Niddle(c)
                    End Select
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' For each child, this sets the TabIndex and the optional bold font, then applies
    ''' type-specific styling or recurses.
    ''' </summary>
    Private Sub SetForm_Niddle(ByVal MyControlPanel As Object)
        Dim c As System.Windows.Forms.Control

        ' Pending window messages are processed before each container is handled, which keeps the
        ' form responsive during long walks.
        Application.DoEvents()
        For Each c In MyControlPanel.Controls
            ' The per-control Try lets the type handling below run even if the TabIndex or font
            ' step fails.
            Try
                ' Orders controls by row and then by column, so (120,48) gives 480120. The result
                ' stays ordered as long as X is below 10000. A Y above roughly 214748 overflows
                ' CInt, and the Catch absorbs it.
                c.TabIndex = CInt(c.Location.Y * 10000 + c.Location.X)
                If GBL_FONT_BOLD Then
                    Dim L_FontBold As New System.Drawing.Font(c.Font, System.Drawing.FontStyle.Bold)
                    c.Font = L_FontBold
                End If
            Catch ex As Exception
                Dim L_Err As String = ""
            End Try

            ' The match is on the exact type name, so a subclass of a handled type falls to Case
            ' Else and is only recursed into.
            Select Case c.GetType.ToString()
                Case "System.Windows.Forms.TabControl"
                    ' Children are processed before the tab strip is switched to flat, hot-tracked
                    ' buttons.
                    SetForm_Niddle(c)
                    Dim LocalTabControl As New System.Windows.Forms.TabControl
                    LocalTabControl = DirectCast(c, System.Windows.Forms.TabControl)
                    LocalTabControl.Appearance = TabAppearance.FlatButtons
                    LocalTabControl.HotTrack = True

                Case "System.Windows.Forms.TabPage"
                    SetForm_Niddle(c)

                Case "System.Windows.Forms.Panel"
                    Dim LocalPanel As New System.Windows.Forms.Panel
                    LocalPanel = DirectCast(c, System.Windows.Forms.Panel)
                    LocalPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
                    If APPLICATION_LOAD_CONTROLS_COLOR Then LocalPanel.BackColor = GBL_COLOR_PANELB
                    SetForm_Niddle(c)

                ' Toolbars and status bars are neither styled nor searched.
                Case "System.Windows.Forms.ToolBar"

                Case "System.Windows.Forms.StatusBar"

                Case "System.Windows.Forms.Button"
                    SetWinButton(c, "", "")

                Case "System.Windows.Forms.Label"
                    If APPLICATION_LOAD_CONTROLS_COLOR Then
                        c.BackColor = GBL_COLOR_LABELB
                        c.ForeColor = GBL_COLOR_LABELF
                    End If
                    ' Every label's design-time text goes through Traduci when the form loads.
                    c.Text = Traduci(c.Text, GlobalLanguage.Unknown, True, True, False)

                Case "System.Windows.Forms.TextBox"
                    If APPLICATION_LOAD_CONTROLS_COLOR Then
                        c.BackColor = GBL_COLOR_TEXTB
                        c.ForeColor = GBL_COLOR_TEXTF
                    End If
                    ' Any design-time text is discarded, so text boxes always open empty.
                    c.Text = ""

                Case "System.Windows.Forms.DateTimePicker"
                    If APPLICATION_LOAD_CONTROLS_COLOR Then
                        c.BackColor = GBL_COLOR_TEXTB
                        c.ForeColor = GBL_COLOR_TEXTF
                    End If
                    Dim LocalDateTimePicker As New System.Windows.Forms.DateTimePicker
                    LocalDateTimePicker = DirectCast(c, System.Windows.Forms.DateTimePicker)
                    LocalDateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.Long

                Case "System.Windows.Forms.ListBox"
                    If APPLICATION_LOAD_CONTROLS_COLOR Then
                        c.BackColor = GBL_COLOR_TEXTB
                        c.ForeColor = GBL_COLOR_TEXTF
                    End If
                    Dim LocalListBox As New System.Windows.Forms.ListBox
                    LocalListBox = DirectCast(c, System.Windows.Forms.ListBox)
                    ' Design-time items are removed, so list boxes start empty.
                    LocalListBox.Items.Clear()

                Case "System.Windows.Forms.Splitter"
                    Dim LocalSplitter As New System.Windows.Forms.Splitter
                    LocalSplitter = DirectCast(c, System.Windows.Forms.Splitter)
                    LocalSplitter.BackColor = System.Drawing.Color.DarkGray

                ' Unlisted controls, such as a GroupBox or a user control, get their children
                ' processed but are not styled themselves.
                Case Else
                    SetForm_Niddle(c)
            End Select


        Next
    End Sub
    ''' <summary>
    ''' Wraps Application.DoEvents so that a failure while pumping messages is silently ignored.
    ''' </summary>
    Public Sub DoEvents()
        Try
            Application.DoEvents()
        Catch ex As Exception
            Dim L_err As String = ""
        End Try
    End Sub

    ''' <summary>
    ''' Containers are cleared child-first and then recoloured. Every other control is passed to
    ''' CleanControl, which also receives web containers because only Windows Forms container names
    ''' are matched here.
    ''' </summary>
    Public Sub CleanControls(ByVal MyControlPanel As Object)
        Dim c As Object
        For Each c In MyControlPanel.Controls
            Select Case c.GetType.ToString()
                Case "System.Windows.Forms.TabControl"
                    CleanControls(c)
                    If APPLICATION_LOAD_CONTROLS_COLOR Then c.BackColor = GBL_COLOR_PANELB

                Case "System.Windows.Forms.TabPage"
                    CleanControls(c)
                    If APPLICATION_LOAD_CONTROLS_COLOR Then c.BackColor = GBL_COLOR_PANELB

                Case "System.Windows.Forms.Panel"
                    CleanControls(c)
                    If APPLICATION_LOAD_CONTROLS_COLOR Then c.BackColor = GBL_COLOR_PANELB

                Case Else
                    CleanControl(c)

            End Select
        Next
    End Sub
    ''' <summary>
    ''' Members are late-bound on Object, chosen by full type name. Any member a type lacks raises
    ''' an error that the Catch swallows, so the control is simply left as it was.
    ''' </summary>
    Public Sub CleanControl(ByVal Control As Object)
        Try
            Select Case Control.GetType.ToString()
                Case "System.Windows.Forms.CheckBox"
                    ' Assigning 0 to Checked converts it to False.
                    Control.Checked = 0
                Case "ClsB_Base.LinkTable"
                    Control.TxtCod.Text = ""
                Case "ClsB_BaseForm.SuperRadioButton"
                    Control.SelectedIndex = 0
                Case "ClsB_BaseForm.SuperText"
                    Control.TextBase = ""
                Case "ClsB_BaseForm.LinkTable"
                    Control.TxtCod.Text = ""
                ' Labels and buttons are deliberately left unchanged so their captions survive.
                Case "System.Windows.Forms.Label"
                Case "System.Windows.Forms.Button"


                Case "System.Web.UI.WebControls.DropDownList"
                    Dim LocalDropDownList As DropDownList
                    LocalDropDownList = DirectCast(Control, DropDownList)
                    ' A SelectedIndex of -1 clears the selection without removing any items.
                    LocalDropDownList.SelectedIndex = -1

                Case "System.Web.UI.WebControls.ListBox"
                    Dim LocalListBox As System.Web.UI.WebControls.ListBox
                    LocalListBox = DirectCast(Control, System.Web.UI.WebControls.ListBox)
                    LocalListBox.SelectedIndex = -1

                Case "System.Web.UI.WebControls.RadioButtonList"
                    Dim LocalRadioButtonList As RadioButtonList
                    LocalRadioButtonList = DirectCast(Control, RadioButtonList)
                    ' Index 0 selects the first option rather than leaving the list empty.
                    LocalRadioButtonList.SelectedIndex = 0


                Case "System.Web.UI.WebControls.CheckBox"
                    Control.Checked = 0
                Case "System.Web.UI.WebControls.Calendar"
                    Dim LocalCalendar As Calendar
                    LocalCalendar = DirectCast(Control, Calendar)
                    ' The calendar is moved to today, both as the selected date and as the
                    ' displayed month.
                    LocalCalendar.SelectedDate = Now()
                    LocalCalendar.VisibleDate = Now()

                ' These match the compiled type names of ASP.NET user controls.
                Case "ASP.DataOra_ascx"
                    Control.dataora = Now()
                Case "ASP.CodDescr_ascx"
                    Control.dataora = ""

                Case Else
                    ' Any other type is cleared through its Text property. Types without one fall
                    ' into the Catch.
                    Control.Text = ""

            End Select
        Catch ex As Exception
            Dim L_Err As String = ""
        End Try

    End Sub

    ''' <summary>
    ''' These accessors read HttpContext.Current, so they only work on a thread that is serving a
    ''' request; elsewhere Current is Nothing.
    ''' </summary>
    Public Function GetCurrentSession() As System.Web.SessionState.HttpSessionState
        Return System.Web.HttpContext.Current.Session
    End Function
    Public Function GetCurrentResponse() As System.Web.HttpResponse
        Return System.Web.HttpContext.Current.Response
    End Function
    Public Function GetCurrentRequest() As System.Web.HttpRequest
        Return System.Web.HttpContext.Current.Request
    End Function
    Public Function GetCurrentServer() As System.Web.HttpServerUtility
        Return System.Web.HttpContext.Current.Server
    End Function
    ''' <summary>
    ''' The DirectCast fails when the current handler is not a Page.
    ''' </summary>
    Public Function GetCurrentPage() As System.Web.UI.Page
        Return DirectCast(System.Web.HttpContext.Current.Handler, System.Web.UI.Page)
    End Function
    Public Function GetCurrentURL() As String
        Dim objRequest As System.Web.HttpRequest = System.Web.HttpContext.Current.Request

        Return objRequest.Url.ToString()
    End Function

    ''' <summary>
    ''' Runs the access checks, prepares the controls, and then records the navigation state in
    ''' session.
    ''' </summary>
    Public Sub SetPage_GN1(ByVal P As Page, Optional ByVal VerifyUser As Boolean = True, Optional ByVal DefaultButton As Object = Nothing)
        ' Both conditions must hold: the caller asked for verification and form permissions are
        ' enabled globally.
        If VerifyUser And GetAPPLICATION_FORMPERMIT_ENABLED() Then
            ' A user with no name in session is logged and redirected to Password.aspx.
            ' Response.Redirect ends the response by default.
            If Conv(HttpContext.Current.Session("USER_NAME"), VariantType.String, "") = "" Then
                Dim IdentificationRequiredLog As New Log("Identification required for IP " & HttpContext.Current.Request.ServerVariables("REMOTE_ADDR"), Log.LogType.LTInfo, "", #1/1/1900#, "")
                HttpContext.Current.Response.Redirect("Password.aspx")
            End If
            ' Permission is checked against the page name combined with the "mod" query value.
            If Not IsFormPermit(GetPageName(P), HttpContext.Current.Request.QueryString("mod"), FormPermit_Verify.AllowEnter) Then
                Dim AccessDeniedLog As New Log(P.Session("USER_NAME") + " ACCESS DENIED at form " + GetPageName(P), Log.LogType.LTInfo, "", #1/1/1900#, "")
                ErroreGestito(GetPageName(P), "SetPage", ErrInt.NoPermission, Traduci("Accesso non autorizzato", GlobalLanguage.Unknown, True, True, False) & " : L'utente potrebbe non avere i requisiti necessari per accedere alla pagina.", Nothing)
            End If
        End If

        Dim c As Web.UI.Control
        ' Only top-level HtmlForm controls are prepared. Each form is passed to SetPage_Niddle,
        ' and so is each Panel placed directly inside it.
        For Each c In P.Controls
            Select Case c.GetType.ToString()
                Case "System.Web.UI.HtmlControls.HtmlForm"
                    Dim frm As System.Web.UI.HtmlControls.HtmlForm = DirectCast(c, System.Web.UI.HtmlControls.HtmlForm)
                    SetPage_Niddle(c, DefaultButton)
                    For Each cc As System.Web.UI.Control In c.Controls
                        Select Case cc.GetType.ToString()
                            Case "System.Web.UI.WebControls.Panel"
                                SetPage_Niddle(cc, DefaultButton)
                        End Select
                    Next

            End Select
        Next

        If DefaultButton IsNot Nothing Then
        End If

        ' Rebuilds the page URL from the query string. For page Ordini with ?id=5&mod=A the loop
        ' yields "Ordini.aspx?id=5&mod=A&".
        Dim nv As System.Collections.Specialized.NameValueCollection = P.Request.QueryString
        Dim aKeys As String() = nv.AllKeys
        Dim sQueryString As String = GetPageName(P) & ".aspx?"
        Dim i As Integer
        Dim j As Integer
        For i = 0 To aKeys.GetUpperBound(0)
            sQueryString = sQueryString & P.Server.UrlEncode(aKeys(i)) & "="

            Dim aValues As String() = nv.GetValues(i)
            For j = 0 To aValues.GetUpperBound(0)
                sQueryString = sQueryString & P.Server.UrlEncode(aValues(j)) & "&"
            Next
        Next
        ' Drops the last character: the trailing "&" normally, or the "?" when there are no keys,
        ' which leaves "Ordini.aspx".
        sQueryString = Mid(sQueryString, 1, Len(sQueryString) - 1)
        ' An explicit PreviousPage in the query wins. Otherwise the last recorded URL is used,
        ' provided it does not start with this page's name (compared case-insensitively) and
        ' method is not "return". For example, "Clienti.aspx?id=3" becomes Ordini's predecessor,
        ' but reloading Ordini keeps the predecessor it already had.
        Dim PreviousPage As String = Conv(P.Request.QueryString("PreviousPage"), VariantType.String, "")

        If PreviousPage = "" Then
            Dim L As Integer = Len(GetPageName(P))
            If UCase(Mid(Conv(P.Session("SetPage_PreviousPage"), VariantType.String, ""), 1, L)) <> UCase(Conv(GetPageName(P), VariantType.String, "")) Then
                If P.Request.QueryString("method") <> "return" Then
                    PreviousPage = P.Session("SetPage_PreviousPage")
                End If
            End If
        End If

        ' Per-page keys hold this page's own URL and its predecessor.
        P.Session(GetPageName(P) & "_SetPage_QueryString") = sQueryString
        If PreviousPage <> "" Then P.Session(GetPageName(P) & "_SetPage_PreviousPage") = PreviousPage

        ' The global key is overwritten only after it was read above, so the next page sees this
        ' URL as its candidate predecessor.
        P.Session("SetPage_PreviousPage") = sQueryString
        Dim OpenPageLog As New Log(P.Session("USER_NAME") + " Open Form (" + sQueryString + ")", Log.LogType.LTInfo, "", #1/1/1900#, "")

    End Sub

End Module
