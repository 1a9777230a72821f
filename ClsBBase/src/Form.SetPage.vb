' Guards ASP.NET pages by the login and profile stored in session, walks each page's control tree
' to apply shared per-type formatting, and records the page's URL in session so that GoPageBack
' can later return to the page that opened it. SetPage is called first by a page: it checks
' USER_NAME and IsWebPermit, sends the HtmlForm and its top-level Panels through SetPage_Niddle,
' then stores the rebuilt URL under page-specific keys and under the shared "SetPage_PreviousPage"
' key. GoPageBack reads the page-specific back target, adds method=return, and redirects; SetPage
' reacts to that flag on the target page. The remaining routines search the same tree for a user
' control, toggle Enabled across a container, or replace the response body with raw bytes.
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Collections.Specialized
Imports System.Drawing
Imports System.Reflection
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic
Imports System.ServiceModel
Imports System.Data.OleDb

Partial Public Module Form

    ''' <summary>
    ''' The profile comes from session USER_PROFILE. CUSTOMER, SELLER and EMPLOYEE are decided only
    ''' by substring matches on the uppercased form name and never reach IsFormPermit. Any other
    ''' value, including a missing one (CStr gives ""), falls through to IsFormPermit. Example:
    ''' SELLER with "Fatture/Ordi01.aspx" uppercases to a name containing "FATTURE/ORDI01", so
    ''' access is granted.
    ''' </summary>
    Public Function IsWebPermit(FormName As String) As Boolean
        Select Case CStr(HttpContext.Current.Session("USER_PROFILE"))
            Case "CUSTOMER"
                If InStr(UCase(FormName), "STAKEHOLDER") > 0 Then Return True
                Return False
            Case "SELLER"
                If InStr(UCase(FormName), "STAKEHOLDER") > 0 Then Return True
                If InStr(UCase(FormName), "MAGAZ/MAGA13") > 0 Then Return True
                If InStr(UCase(FormName), "FATTURE/ORDI01") > 0 Then Return True
                If InStr(UCase(FormName), "FATTURE/DDT01") > 0 Then Return True
                Return False
            Case "EMPLOYEE"
                If InStr(UCase(FormName), "STAKEHOLDER") > 0 Then Return True
                Return False
        End Select
        Return IsFormPermit(FormName, "", FormPermit_Verify.AllowEnter)
    End Function

    '''' <summary>
    '''' Controllo permesso accesso utente per la pagina richiesta FORM_WEBRIGHT
    '''' </summary>
    '''' <param name="P">Recuperare mediante il parametro Me della page (è un riferimento alla pagina che richiama il Setpage)</param>
    '''' <remarks></remarks>
    Public Sub SetPage(P As System.Web.UI.Page, _
                       Optional VerifyUser As Boolean = True, _
                       Optional DefaultButton As Object = Nothing, _
                       Optional SaveSessionPreviousPage As Boolean = True)
        ' With VerifyUser False both the login check and the permission check are skipped, and
        ' only formatting and URL recording run.
        If VerifyUser Then
            '----------------------------------------------------------------------------------------
            ' VERIFICO SE l'UTENTE E' STATO ACCREDITATO
            '----------------------------------------------------------------------------------------
            If Conv(HttpContext.Current.Session("USER_NAME"), VariantType.String, "") = "" Then
                ' The full requested URL is kept under GOFROMLOGIN before the redirect.
                ' Response.Redirect ends the request here, so the permission check below is not
                ' reached for an anonymous user.
                HttpContext.Current.Session("GOFROMLOGIN") = P.Request.Url.AbsoluteUri
                HttpContext.Current.Response.Redirect("~/Account/LoginGN.aspx")
            End If
            'Controllo permessi su accesso utente
            If Not IsWebPermit(GetPageName(P)) Then
                ' Only the first part of the message goes through Traduci; the second sentence is
                ' appended as written.
                HttpContext.Current.Session("DEFAULTASPX_MSG") = Traduci("Accesso non autorizzato", _
                                                         GlobalLanguage.Unknown, True, True, False) & _
                                  ControlChars.NewLine & _
                                  "L'utente potrebbe non avere i requisiti necessari per accedere alla pagina."
                HttpContext.Current.Response.Redirect("~/Default.aspx")
            End If
        End If

        'Controllo parametri di settagio
        For Each MyControlPanel As System.Web.UI.Control In P.Controls
            ' Matching is on the exact runtime type name, so controls of a derived type are not
            ' recognised as forms or panels.
            Select Case MyControlPanel.GetType.ToString
                Case "System.Web.UI.HtmlControls.HtmlForm"
                    Dim MyControl As System.Web.UI.HtmlControls.HtmlForm = MyControlPanel
                    SetPage_Niddle(MyControlPanel, DefaultButton)
                    For Each cc As System.Web.UI.Control In MyControlPanel.Controls
                        Select Case cc.GetType.ToString
                            Case "System.Web.UI.WebControls.Panel"
                                SetPage_Niddle(cc, DefaultButton)
                        End Select
                    Next
            End Select
        Next

        'SETTAGGIO DEL PREVIUS PAGE
        Dim SS As String = GetPageName(P)
        ' The rebuilt URL always carries ".aspx" even when GetPageName returns the bare name.
        If Right(SS, 5) <> ".aspx" Then SS = SS & ".aspx"
        SS = SS & "?"
        Dim NV As NameValueCollection = P.Request.QueryString
        Dim StrKeys() As String = NV.AllKeys
        Dim i As Integer, ii As Integer
        For i = 0 To StrKeys.GetUpperBound(0)
            SS = SS & P.Server.UrlEncode(StrKeys(i)) & "="
            Dim val() As String = NV.GetValues(i)
            For ii = 0 To val.GetUpperBound(0)
                SS = SS & P.Server.UrlEncode(val(ii)) & "&"
            Next
        Next
        ' The loop leaves a trailing "&", or a lone "?" when there is no query, and this cut
        ' removes it. Example: page "Ordini" with a=1&b=2 builds "Ordini.aspx?a=1&b=2&", which
        ' becomes "Ordini.aspx?a=1&b=2". With no query, "Ordini.aspx?" becomes "Ordini.aspx".
        SS = Mid(SS, 1, Len(SS) - 1)
        If SaveSessionPreviousPage Then
            '==================================================================================================
            ' SALVO LA SESSION PER IL PARENT PAGE
            '==================================================================================================
            Dim Previus_Page As String = Conv(P.Request.QueryString("PreviousPage"), VariantType.String, "")
            ' An explicit PreviousPage in the query string is used only if IsLocalRedirectUrl
            ' accepts it; otherwise it is discarded as if absent.
            If Previus_Page <> "" AndAlso Not IsLocalRedirectUrl(Previus_Page) Then Previus_Page = ""
            If Previus_Page = "" Then
                ' DECIDO SE CANCELLARE O MENO IL PREVIOUS PAGE
                Dim ll As Integer = Len(GetPageName(P))
                ' The shared key holds the URL of the last page that ran SetPage. If that URL
                ' starts with a different page name, it becomes this page's back target. Example:
                ' A records "A.aspx?id=3", then B opens and inherits it. When B sends the user
                ' back with "A.aspx?id=3&method=return", A sees method=return and does not take
                ' B's URL as its own back target.
                If UCase(Mid(Conv(P.Session("SetPage_PreviousPage"), VariantType.String, ""), 1, ll)) <> UCase(Conv(GetPageName(P), VariantType.String, "")) Then
                    ' LA PAGINA CHIAMATE NON E' LA STESSA DI QUELLA RITROVATA IN SESSION QUINDI LA SESSION NON VA CANCELLATA
                    If P.Request.QueryString.Item("method") <> "return" Then
                        ' SE NON STO CLICCANDO IL TASTO GO RETURN DELLA PAGINA ROOT QUESTO VALORE NON VA CANCELLATO
                        Previus_Page = P.Session("SetPage_PreviousPage")
                    End If
                End If
            End If
            ' The page's own URL is always refreshed, so GoPageBack on a later page returns with
            ' the latest query values.
            P.Session(GetPageName(P) & "_SetPage_QueryString") = SS
            ' An empty result leaves any earlier page-specific back target in place, for example
            ' on a reload of the same page.
            If Previus_Page <> "" Then
                P.Session(GetPageName(P) & "_SetPage_PreviousPage") = Previus_Page
            End If
            ' Updated last, so the next page opened reads this page as its caller.
            P.Session("SetPage_PreviousPage") = SS
        End If

        ' The opening of the form is logged with the user name and the rebuilt URL; the instance
        ' is not kept.
        Dim L As New ClsB_Base.Log(P.Session("USER_NAME") + " Open Form (" + SS + ")", ClsB_Base.Log.LogType.LTInfo, "", #1/1/1900#, "")

    End Sub
    ''' <summary>
    ''' Recursive worker over a container's children that dispatches each child to its formatter by
    ''' exact type name. It descends into Panels and into ASP.NET user controls, whose compiled
    ''' class names end in "_ascx".
    ''' </summary>
    Private Sub SetPage_Niddle(MyControlPanel As Object, Optional DefaultButton As Object = Nothing)
        For Each MyControl As System.Web.UI.Control In MyControlPanel.Controls
            ' User-control children are formatted first, then InitControl is called late-bound. A
            ' control without that method throws, and the empty Catch ignores it. The user control
            ' itself then falls through to Case Else below.
            If Right(MyControl.GetType.ToString, 5) = "_ascx" Then
                SetPage_Niddle(MyControl, DefaultButton)
                Try
                    Dim xx As Object = MyControl
                    xx.InitControl() 'PER ESEGUIRE L'INIZIALIZZAZIONE IN CASO DEBBANO ESSERE IMPOSTATI DEFAULT
                Catch
                End Try
            End If
            Dim Modif As Boolean = True
            ' HtmlInputButton and HtmlInputText have empty cases, so they are deliberately left
            ' untouched and not reported to debug output.
            Select Case MyControl.GetType.ToString
                Case "System.Web.UI.WebControls.Panel"
                    SetPage_Niddle(MyControl, DefaultButton)
                Case "System.Web.UI.WebControls.DataGrid"
                    Dim MyControl1 As DataGrid = MyControl
                    SetWebDataGrid(MyControl1)
                Case "System.Web.UI.HtmlControls.HtmlInputButton"
                Case "System.Web.UI.WebControls.Button"
                    Dim MyControl1 As Button = MyControl : SetWebButton(MyControl1, "", "", "")
                Case "System.Web.UI.WebControls.TextBox"
                    Dim MyControl1 As TextBox = MyControl : SetWebTextBox(MyControl1, "", True)
                    ' Each TextBox is wired to DefaultButton individually, and only when the
                    ' caller supplied one.
                    If Not DefaultButton Is Nothing Then
                        SetWebDefaultButton(MyControl1.Page, MyControl1, DefaultButton)
                    End If
                Case "System.Web.UI.HtmlControls.HtmlInputText"
                Case "System.Web.UI.WebControls.DropDownList", "System.Web.UI.WebControls.ListBox", "System.Web.UI.WebControls.CheckBoxList"
                    Dim MyControl1 As Object = MyControl : SetWebDropDownList(MyControl1)
                Case "System.Web.UI.WebControls.HyperLink"
                    Dim MyControl1 As HyperLink = MyControl : SetWebHyperlink(MyControl1, MyControl1.Text, MyControl1.NavigateUrl, 0, "", True)
                Case "System.Web.UI.WebControls.LinkButton"
                    Dim MyControl1 As LinkButton = MyControl : SetWebLinkButton(MyControl1, MyControl1.Text, "", "")
                Case "System.Web.UI.WebControls.Label"
                    Dim MyControl1 As Label = MyControl : SetWebLabel(MyControl1, MyControl1.Text, 0)
                Case "System.Web.UI.WebControls.CheckBox"
                    Dim MyControl1 As CheckBox = MyControl : SetWebCheckBox(MyControl1, MyControl1.Text, 0)
                Case "System.Web.UI.WebControls.RadioButtonList"
                    Dim MyControl1 As RadioButtonList = MyControl : SetWebRadioButtonList(MyControl1)
                Case Else
                    Dim dd As String = MyControl.GetType.ToString
                    ' LiteralControl is ignored silently; every other unmatched type name is
                    ' written to debug output.
                    If dd = "System.Web.UI.LiteralControl" Then
                    Else
                        Debug.WriteLine(dd)
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Accepts only relative, same-site URLs. It rejects empty input, any control character, "//"
    ''' after backslashes are turned into slashes, anything Uri parses as absolute, and a colon
    ''' before the first "/", "?" or "#". Examples: "Ordini.aspx?id=3" is accepted; "\\host/x"
    ''' becomes "//host/x" and is rejected; "javascript:x" has a colon before any separator and is
    ''' rejected; "P.aspx?t=10:30" has its colon after "?" and is accepted.
    ''' </summary>
    Private Function IsLocalRedirectUrl(Url As String) As Boolean
        If String.IsNullOrEmpty(Url) Then Return False
        For Each C As Char In Url
            If Char.IsControl(C) Then Return False
        Next
        Dim U As String = Url.Trim().Replace("\", "/")
        If U.StartsWith("//") Then Return False
        Dim Parsed As Uri = Nothing
        If Uri.TryCreate(U, UriKind.Absolute, Parsed) Then Return False
        Dim Sep As Integer = U.IndexOfAny(New Char() {"/"c, "?"c, "#"c})
        Dim Colon As Integer = U.IndexOf(":"c)
        If Colon >= 0 AndAlso (Sep < 0 OrElse Colon < Sep) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Redirects to the back target that SetPage stored for this page. It does nothing when no
    ''' target is stored or when the target fails IsLocalRedirectUrl.
    ''' </summary>
    Public Sub GoPageBack(P As System.Web.UI.Page, _
                          Optional Anchor As String = "", _
                          Optional ReloadClassInPageBack As Boolean = True)
        ' Any failure is swallowed, so the caller simply stays on the current page.
        Try
            Dim SS As String = P.Session(GetPageName(P) & "_SetPage_QueryString")
            Dim PrevPage As String = P.Session(GetPageName(P) & "_SetPage_PreviousPage")
            If PrevPage Is Nothing Then Exit Sub
            If Not IsLocalRedirectUrl(PrevPage) Then Exit Sub
            Select Case PrevPage
                Case Else
                    If ReloadClassInPageBack Then
                        Dim NewSS As String = "method=return"
                        ' Adds method=return once, joined with "?" or "&" depending on whether a
                        ' query exists. Example: "A.aspx?id=3" becomes
                        ' "A.aspx?id=3&method=return", and "A.aspx" becomes
                        ' "A.aspx?method=return".
                        If InStr(PrevPage, NewSS) = 0 Then
                            If InStr(PrevPage, "?") = 0 Then
                                PrevPage = PrevPage & "?" & NewSS
                            Else
                                PrevPage = PrevPage & "&" & NewSS
                            End If
                        End If
                    End If
                    ' The anchor is placed after the query so the browser scrolls to it on the
                    ' target page.
                    If Anchor <> "" Then PrevPage = PrevPage & "#" & Anchor
                    P.Response.Redirect(PrevPage)
            End Select
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Returns the first control in the form, or in its top-level Panels, whose ID equals
    ''' ObjectName and whose type matches Tipo. It returns Nothing when none is found. The result is
    ''' typed Object and must be cast by the caller.
    ''' </summary>
    Public Function SetWebUserControl(P As System.Web.UI.Page, ObjectName As String, Tipo As UserControl_Type)
        For Each MyControlPanel As System.Web.UI.Control In P.Controls
            Select Case MyControlPanel.GetType.ToString
                Case "System.Web.UI.HtmlControls.HtmlForm"
                    Dim MyControl As System.Web.UI.HtmlControls.HtmlForm = MyControlPanel
                    Dim R As System.Web.UI.Control
                    R = SetWebUserControl_Niddle(MyControlPanel, ObjectName, Tipo)
                    If Not R Is Nothing Then Return R
                    For Each cc As System.Web.UI.Control In MyControlPanel.Controls
                        Select Case cc.GetType.ToString
                            Case "System.Web.UI.WebControls.Panel"
                                R = SetWebUserControl_Niddle(cc, ObjectName, Tipo)
                                If Not R Is Nothing Then Return R
                        End Select
                    Next
            End Select
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Runs the same search starting from any container, such as the Controls of a user control.
    ''' </summary>
    Public Function SetWebUserControl_ASCX(MyControlPanel As Object, ObjectName As String, Tipo As UserControl_Type)
        Dim R As System.Web.UI.Control
        R = SetWebUserControl_Niddle(MyControlPanel, ObjectName, Tipo)
        If Not R Is Nothing Then Return R
        Return Nothing
    End Function
    ''' <summary>
    ''' Descends only into Panels; other containers are not searched. WEB_Vari matches any type
    ''' except Panel and the three named user controls.
    ''' </summary>
    Private Function SetWebUserControl_Niddle(MyControlPanel As Object, ObjectName As String, Tipo As UserControl_Type)
        For Each MyControl As System.Web.UI.Control In MyControlPanel.Controls
            Select Case MyControl.GetType.ToString
                Case "System.Web.UI.WebControls.Panel"
                    Dim R As System.Web.UI.Control
                    R = SetWebUserControl_Niddle(MyControl, ObjectName, Tipo)
                    If Not R Is Nothing Then Return R

                Case "ASP.DataOra_ascx"
                    If Tipo = UserControl_Type.WEB_DataOra Then
                        If MyControl.ID = ObjectName Then Return MyControl
                    End If
                Case "ASP.Informazioni_ascx"
                    If Tipo = UserControl_Type.WEB_Informazioni Then
                        ' Only a parent Panel gets its border changed. The border is changed for
                        ' every Informazioni control scanned, whether or not its ID matches.
                        Dim MyCC As Panel = TryCast(MyControl.Parent, Panel)
                        If MyCC IsNot Nothing Then MyCC.BorderStyle = Web.UI.WebControls.BorderStyle.Outset
                        If MyControl.ID = ObjectName Then Return MyControl
                    End If
                Case "ASP.CodDescr_ascx"
                    If Tipo = UserControl_Type.WEB_CodDescr Then
                        If MyControl.ID = ObjectName Then Return MyControl
                    End If

                Case Else
                    If Tipo = UserControl_Type.WEB_Vari Then
                        If MyControl.ID = ObjectName Then Return MyControl
                    End If
            End Select
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Recurses into Panels and into types whose name starts with "asp.", case-insensitively, which
    ''' covers compiled page and user-control classes. Each other child goes to SetControlEnabled. A
    ''' per-child Try keeps one failing child from stopping the rest.
    ''' </summary>
    Public Sub SetWebPanelEnabled(MyControlPanel As Object, Enabled As Boolean)
        For Each MyControl As Object In MyControlPanel.Controls
            Try
                Select Case MyControl.GetType.ToString
                    Case "System.Web.UI.WebControls.Panel"
                        SetWebPanelEnabled(MyControl, Enabled)
                    Case Else
                        If UCase(Mid(MyControl.GetType.ToString, 1, 4)) = UCase("asp.") Then
                            SetWebPanelEnabled(MyControl, Enabled)
                        Else
                            SetControlEnabled(MyControl, Enabled)
                        End If
                End Select
            Catch ex As Exception
                Dim DD As String = ""
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Late-bound: Enabled is set when the object has it. Otherwise Visible is used, and if that
    ''' also fails the object is left as is.
    ''' </summary>
    Public Sub SetControlEnabled(CT As Object, Enabled As Boolean)
        Try
            CT.Enabled = Enabled
        Catch ex As Exception
            Dim DD As String = ""
            Try
                CT.Visible = Enabled
            Catch
            End Try
        End Try
        Try
            ' SE impostato LAPPLICATION_LOAD_CONTROLS_COLOR ALLORA CAMBIO IL COLORE ANCHE ALLO SFONDO DEL CONTROLLO
            If APPLICATION_LOAD_CONTROLS_COLOR And CT.CssClass.ToString = "" Then
                Select Case CT.GetType.ToString
                    Case "System.Web.UI.WebControls.TextBox", "System.Web.UI.WebControls.DropDownList", "System.Web.UI.WebControls.ListBox", "System.Web.UI.WebControls.CheckBoxList"
                        If Not Enabled Then
                            CT.BackColor = System.Drawing.Color.DimGray
                        Else
                            CT.BackColor = GBL_COLOR_TEXTB
                        End If
                    Case "System.Web.UI.WebControls.Label"
                        CT.forecolor = System.Drawing.Color.DimGray ' cambio il forecolor del test per infradiciare lo stato Disabled
                End Select
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Sends either the given stream or the file at FileName as the whole response, then ends the
    ''' request. OwnStream records that the file was opened here, so only that stream is closed by
    ''' this routine.
    ''' </summary>
    Public Sub WebLoadPageFromStream(Optional S As System.IO.FileStream = Nothing, _
                                    Optional FileName As String = "", _
                                    Optional ExtensionTypeStream As String = "")
        With HttpContext.Current.Response
            Dim OwnStream As Boolean = S Is Nothing
            ' OpenOrCreate creates a missing file; the buffer then has zero length, and an empty
            ' body is sent.
            If S Is Nothing Then S = New FileStream(FileName, FileMode.OpenOrCreate)
            ' The type is taken from the file extension without the dot, for example "report.pdf"
            ' gives "pdf".
            If ExtensionTypeStream = "" And FileName <> "" Then ExtensionTypeStream = Mid(Path.GetExtension(FileName), 2)
            .ClearHeaders()
            .ClearContent()
            .ContentType = WebGetContentType(ExtensionTypeStream)
            ' The whole stream, read from its current position, is buffered in memory before
            ' anything is written.
            Dim buffer(S.Length - 1) As Byte
            S.Read(buffer, 0, S.Length)
            If OwnStream Then S.Close()
            .BinaryWrite(buffer)
            ' Response.End stops the page so that no markup follows the binary content.
            .End()
        End With
    End Sub
    ''' <summary>
    ''' Replaces headers and content with the given bytes, using the content type mapped from Tipo.
    ''' Unlike WebLoadPageFromStream it does not end the response.
    ''' </summary>
    Public Sub WebLoadPageFromByte(buffer As Byte(), _
                                   Tipo As String, _
                                   Optional OpenInNewWindow As Boolean = False)
        With HttpContext.Current.Response
            .ClearHeaders()
            .ClearContent()
            .ContentType = WebGetContentType(Tipo)
            If OpenInNewWindow Then
                ' With OpenInNewWindow, a GUID-named copy is written under the application root
                ' and removed again before sending. The response is marked as an attachment named
                ' STAMPA.PDF whatever Tipo is.
                Dim NF As String = GetCurrentServer.MapPath("~") & Guid.NewGuid().ToString("N") & "STAMPA.PDF"
                IO.IOWriteBinaryFile(NF, buffer, False)
                .AppendHeader("Content-Disposition", "attachment;filename=" & "STAMPA.PDF")
                IO.IOKill(NF, True, False)
            End If
            .BinaryWrite(buffer)
        End With
    End Sub

End Module
