' Configures ASP.NET web controls, registers client-side JavaScript, and decides per-form access
' rights from a collection of FormPermit entries. The styling helpers apply global fonts and
' colours only when APPLICATION_LOAD_CONTROLS_COLOR is on and the control has no CssClass, and
' they pass texts through Traduci. SetFormPermitBase and SetFormPermitUser build the permission
' collection. IsFormPermit reads that collection from the session in web projects or from
' GBLUSER_FORMPERMIT otherwise, and falls back to defaults based on the user profile. The WebJS_
' helpers register script blocks under fixed keys, so a function body is emitted only once per
' page and request.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Reflection
Imports System.Drawing
Imports System.Text

Partial Public Module Form


#Region "Web Controls"


  '-----------------------------------------------------------------------------------------------------
  ' Impostazioni WebControls Generiche di default
  '-----------------------------------------------------------------------------------------------------
  Public Sub SetWebTextBox(ByVal CT As TextBox, Optional ByVal ToolTip As String = "", Optional ByVal Enabled As Boolean = True)
    ' Global styling is applied only when no CssClass is set, so a CSS class always overrides the
    ' application colours and font.
    If APPLICATION_LOAD_CONTROLS_COLOR And CT.CssClass.ToString = "" Then
      CT.Font.Name = GBL_FONTNAME_TEXT
      CT.ForeColor = GBL_COLOR_TEXTF
      CT.BackColor = GBL_COLOR_TEXTB
    End If
    ' The tooltip is translated even when no ToolTip argument is given, so a tooltip set in markup
    ' is also localised.
    SetControlEnabled(CT, Enabled)
    If ToolTip <> "" Then CT.ToolTip = ToolTip
    CT.ToolTip = Traduci(CT.ToolTip)
    FontBoldEnabled(CT)
    ' Every control styled here gets TabIndex 1, so among these controls the tab order follows
    ' their order in the page.
    CT.TabIndex = 1
  End Sub


  '-----------------------------------------------------------------------------------------------------
  ' Impostazioni WebControls Generiche di default e icona di visualizzazione Codice-Descrizione menu
  '-----------------------------------------------------------------------------------------------------
  Public Function SetWebTextBox_CodiceDescrizione(ByVal CT As TextBox, Optional ByVal TABNAME As String = "", Optional ByVal TABFIELD As String = "", _
                                                  Optional ByVal TABCODFIELD As String = "", Optional ByVal NOT_OSED As Object = Nothing, Optional ByVal CN As Object = Nothing) As String

    'Se il tabname non è specificato non imposto l'icona del menu
    If TABNAME <> "" Then
      ' The textbox text is used as the code to look up, and the description found for it is
      ' returned. NOT_OSED is not passed on, and the fifth argument is always Nothing.
      Return ReadRecordDescription(TABNAME, TABFIELD, TABCODFIELD, CT.Text, Nothing, CN)
    Else
      ' With no table name there is nothing to look up, so the caller gets an empty description.
      Return ""
    End If

  End Function


  '-----------------------------------------------------------------------------------------------------
  ' Impostazioni WebControls Bottone di default
  '-----------------------------------------------------------------------------------------------------
  Public Sub SetWebButton(ByVal CT As Button, Optional ByVal Text As String = "", Optional ByVal ToolTip As String = "", Optional ByVal MsgRichConf As String = "")

    ' This uses the same CssClass rule as SetWebTextBox, but with button font and colours. The
    ' foreground colour setting is used for the border.
    If APPLICATION_LOAD_CONTROLS_COLOR And CT.CssClass.ToString = "" Then
      CT.Font.Name = GBL_FONTNAME_BUTTON
      CT.BackColor = GBL_COLOR_BUTTONB
      CT.BorderColor = GBL_COLOR_BUTTONF
    End If
    If Text <> "" Then CT.Text = Text
    CT.Text = Traduci(CT.Text)
    If ToolTip <> "" Then CT.ToolTip = ToolTip
    CT.ToolTip = Traduci(CT.ToolTip)
    CT.TabIndex = 1
    ' A button whose ID is "btnDel" (in any letter case) always asks for confirmation, even when
    ' the caller passes no message.
    If MsgRichConf = "" And Conv(CT.ID).ToUpper = "BTNDEL" Then MsgRichConf = Traduci("Si vuole eliminare la registrazione ?")
    Select Case MsgRichConf
      Case ""
      Case Else
        ' confirm() returns false when the user cancels, and returning false from onclick stops
        ' the postback. The message is escaped for JavaScript so that quotes inside it cannot
        ' break the single-quoted string.
        CT.Attributes.Add("onclick", "return confirm('" & HTML_MyEncode_ForJavaScript(Traduci(MsgRichConf)) & "');")
    End Select
  End Sub


  '-----------------------------------------------------------------------------------------------------
  ' Impostazioni WebControls Immage Bottone
  '-----------------------------------------------------------------------------------------------------
  Public Sub SetWebImageButton(ByVal CT As ImageButton, Optional ByVal Text As String = "", Optional ByVal ToolTip As String = "", Optional ByVal MsgRichConf As String = "")
    Dim S As StringBuilder

    If APPLICATION_LOAD_CONTROLS_COLOR And CT.CssClass.ToString = "" Then
      CT.Font.Name = GBL_FONTNAME_BUTTON
      CT.BackColor = GBL_COLOR_BUTTONB
      CT.BorderColor = GBL_COLOR_BUTTONF
    End If

    If ToolTip <> "" Then CT.ToolTip = ToolTip
    CT.ToolTip = Traduci(CT.ToolTip)
    CT.TabIndex = 1
    If MsgRichConf = "" And Conv(CT.ID).ToUpper = "BTNDEL" Then MsgRichConf = Traduci("Si vuole eliminare la registrazione ?")
    ' The message is translated and escaped once here, and both onclick variants below reuse it.
    MsgRichConf = HTML_MyEncode_ForJavaScript(Traduci(MsgRichConf))

    Select Case MsgRichConf
      Case ""
      Case Else
        'Messaggio che deve essere simulato solo se sono stati superati i controlli
        'Prima si simula la validazione su tutto il form e poi si simula il messaggio richiesto
        If CT.ValidationGroup = "" Then
          CT.Attributes.Add("onclick", "return confirm('" & MsgRichConf & "');")
        Else
          ' Page_ClientValidate is the ASP.NET client validation function. If validation fails,
          ' the script returns false before the confirmation dialog is shown. The alert line is
          ' emitted as a JavaScript comment, so the user never sees it.
          S = New StringBuilder
          S.Append(" if(Page_ClientValidate() == false){" & vbCrLf)
          S.Append("   // alert('" & Traduci("Validazione base non superata") & "');" & vbCrLf)
          S.Append("   return false;" & vbCrLf)
          S.Append(" } " & vbCrLf)
          S.Append(" else { " & vbCrLf)
          S.Append("   return confirm('" & MsgRichConf & "');" & vbCrLf)
          S.Append(" } " & vbCrLf)
          CT.Attributes.Add("onclick", S.ToString)
        End If

    End Select
  End Sub


  '-----------------------------------------------------------------------------------------------------
  ' Definisce colori e varie della webgrid per pagina contenente la grid
  '-----------------------------------------------------------------------------------------------------
  Public Sub SetWebDataGrid(ByVal CT As DataGrid)
    ' Fixed colours are applied regardless of APPLICATION_LOAD_CONTROLS_COLOR or CssClass, and
    ' header sorting is switched on.
    CT.HeaderStyle.BackColor = Color.LightGray
    CT.BackColor = Color.LightBlue
    CT.BorderColor = Color.DarkGray
    CT.AlternatingItemStyle.BackColor = Color.LightCyan
    CT.FooterStyle.BackColor = Color.LightGray
    CT.PagerStyle.BackColor = Color.DarkGray
    CT.AllowSorting = True
  End Sub


  '----------------------------------------------------------------------------------------------------------------------------------
  'Preleva il nome della pagina aperta da querystring
  '----------------------------------------------------------------------------------------------------------------------------------
  Public Function GetPageNameFromQueryString(ByVal QueryString As String) As String
    Dim Idx As Integer

    ' The match is case-insensitive and finds the first ".asp", which also covers ".aspx". For
    ' example, "Ordini.aspx?id=3" finds ".ASP" at position 7 and returns "Ordini".
    Idx = InStr(UCase(QueryString), ".ASP")
    ' A string without ".asp" gives an empty name instead of the whole string.
    If Idx = 0 Then Return ""
    Return Mid(QueryString, 1, Idx - 1)
  End Function


  '------------------------------------------------------------------------------------------------------------------------------------------------
  ' Ritorna il nome della pagina da aprire nella lingua pertinente
  '------------------------------------------------------------------------------------------------------------------------------------------------
  Public Function GetPageName(ByVal P As Page) As String
    Dim C As Control
    Dim I As HtmlControls.HtmlForm

    'ASP.net 2.0 
    Try
      ' This returns the app-relative path, such as "~/Ordini.aspx", and not a bare form name.
      Return P.AppRelativeVirtualPath
    Catch ex As Exception
      'Non è ASP2.0
    End Try

    'ASP.net 1.1, il nome dele form svuole essere lo stesso del nome della pagina
    Try

      ' Only the page's top-level controls are scanned. The first HtmlForm found supplies the
      ' name.
      For Each C In P.Controls
        Select Case C.GetType().ToString
          Case "System.Web.UI.HtmlControls.HtmlForm"
            I = C
            Return I.Name
        End Select
      Next
    Catch ex As Exception
      Return ""
    End Try

    Return ""
  End Function


  '----------------------------------------------------------------------------------------------------------------------------------
  'ROUTINE PRIVATA PER ADDIZIONARE UN NUOVO ELEMENTO ALL'OGGETTO FP 
  '----------------------------------------------------------------------------------------------------------------------------------
  Public Sub SetFormPermitBase(ByRef FP As Collection, ByVal FormName As String, ByVal FormMod As String, ByVal AllowEnter As Boolean)
    Dim F As FormPermit

    ' The new entry grants read, write and log rights, and only AllowEnter comes from the caller.
    ' The name is stored exactly as passed, which works because IsFormPermit compares names
    ' case-insensitively.
    F.FormName = FormName
    F.FormMod = FormMod
    F.AllowEnter = AllowEnter
    F.Lettura = True
    F.Scrittura = True
    F.Log = True
    ' Duplicates are not checked. When several entries match, IsFormPermit uses the first one in
    ' collection order.
    FP.Add(F)
  End Sub


  '----------------------------------------------------------------------------------------------------------------------------------
  'ROUTINE PRIVATA PER INSERIRE OD AGGIORNARE ELEMENTO ALL'OGGETTO FP MANUALMENTE DEFINITO 
  '----------------------------------------------------------------------------------------------------------------------------------
  Public Sub SetFormPermitUser(ByRef FP As Collection, ByVal FPU As FormPermit)
    Dim I As Integer, F As FormPermit

    'Estrae le autorizzazioni relative a tale pagina
    For I = 1 To FP.Count
      F = FP(I)
      ' The name and module are matched case-insensitively, so "ordini" and "ORDINI" refer to the
      ' same entry.
      If UCase(F.FormName) = UCase(FPU.FormName) And UCase(F.FormMod) = UCase(FPU.FormMod) Then
        F.AllowEnter = FPU.AllowEnter
        F.Lettura = FPU.Lettura
        F.Scrittura = FPU.Scrittura
        F.Log = FPU.Log
        ' The entry is updated by removing it and adding it again, which moves it to the end of
        ' the collection. This changes which entry comes first when duplicates exist.
        FP.Remove(I)
        FP.Add(F)
        Exit Sub
      End If
    Next
    ' A new entry is stored in upper case, whereas entries from SetFormPermitBase keep the
    ' caller's casing.
    F.FormName = UCase(FPU.FormName)
    F.FormMod = UCase(FPU.FormMod)
    F.AllowEnter = FPU.AllowEnter
    F.Lettura = FPU.Lettura
    F.Scrittura = FPU.Scrittura
    F.Log = FPU.Log
    FP.Add(F)
  End Sub


  '-----------------------------------------------------------------------------------------------------
  'Routine pubblica per verificare l'esistenza del permesso di accedere ad un determinato modulo
  '-----------------------------------------------------------------------------------------------------
  Public Function IsFormPermit(ByVal FormName As String, Optional ByVal FormMod As String = "", Optional ByVal VerType As FormPermit_Verify = FormPermit_Verify.AllowEnter) As Boolean
    Dim AllowEnter As Boolean, FP As Collection, I As Integer, J As Integer, F As FormPermit, ON_STAR As Boolean, IdxStar As Integer, SP As String

    'Se la form permit non è attiva non verifica i permessi e ritorna true
    If GetAPPLICATION_FORMPERMIT_ENABLED() = False Then Return True
    'Forzatura form menu
    If UCase(FormName) = "MENU" Or UCase(FormName) = "MENU_WPF" Then Return True

    'Ottiene il nome della form se il nome passato è in realtà la pagina aspx
    If IsWebProject() Then
      ' A page path such as "~/Pages/Ordini.aspx" is reduced to its last segment, and ".aspx" is
      ' removed. Replace is case-sensitive, so only a lowercase ".aspx" extension is stripped.
      SP = IOPathGetLastNode(FormName, "/")
      SP = SP.Replace(".aspx", "")
      FormName = SP
    End If


    'Permessi di default in caso di problemi con l'utente
    AllowEnter = False

    'L'utenza GUEST ha accesso Solo in Visualizzazione al Menu e al Login 
    If GetGBLUSER_PROFILE() = "GUEST" Then
      ' GUEST may only enter and read. A GUEST checking for write or log access gets false unless
      ' a matching entry says otherwise.
      Select Case VerType
        Case FormPermit_Verify.AllowEnter, FormPermit_Verify.Lettura
          AllowEnter = True
      End Select
    End If
    'L'utenza USER ha accesso ad ALLOW, a LETTURA e a SCRITTURA
    If GetGBLUSER_PROFILE() = "USER" Then
      Select Case VerType
        Case FormPermit_Verify.AllowEnter, FormPermit_Verify.Lettura, FormPermit_Verify.Scrittura
          AllowEnter = True
      End Select
    End If
    'L'utenza ADMIN ha accesso a tutto
    If GetGBLUSER_PROFILE() = "ADMIN" Then
      ' ADMIN gets the same defaults as USER. Log is not granted by any profile default.
      Select Case VerType
        Case FormPermit_Verify.AllowEnter, FormPermit_Verify.Lettura, FormPermit_Verify.Scrittura
          AllowEnter = True
      End Select
    End If

    '* Import on 03/04/2008, se il permesso di accesso è multiutenza il permesso si trova internamente al form user
    If IsWebProject() Then
      FP = CType(HttpContext.Current.Session("USER_FORMPERMIT"), Collection)
    Else
      FP = GBLUSER_FORMPERMIT
    End If


    'Se l'utente è amministratore generale i permessi sono assoluti
    If GetGBLUSER_ADMIN() Then
      ' The general administrator flag grants enter, read and write at once, before the collection
      ' is read. A Log check still goes through the entries below.
      Select Case VerType
        Case FormPermit_Verify.AllowEnter, FormPermit_Verify.Lettura, FormPermit_Verify.Scrittura
          Return True
      End Select
    End If

    ' When no permission collection is loaded, the profile-based default from above is returned.
    If FP Is Nothing Then Return AllowEnter

    'Estrae le autorizzazioni relative alla pagina passata
    '------------------------------------------------------------------------------------------
    'Ciclo di 2 e MAI DI PIU'. PER IL SECONDO GIRO IDXSTAR DEVE ESSERE SEMPRE A 2
    For IdxStar = 1 To 2
      ' The first pass accepts only exact name matches and the second pass only wildcard matches.
      ' Because of this, an exact entry always wins over a wildcard entry for the same form.
      For I = 1 To FP.Count
        F = FP(I)

        '* Import on 23/08/2011
        FormName = FormName.Replace("_WPF", "")
        ' "_WPF" is removed from both names, so a check for "ORDINI_WPF" matches an entry for
        ' "ORDINI".
        F.FormName = F.FormName.Replace("_WPF", "")

        'Verifica la presenza dell'asterisco
        ON_STAR = False
        Try
          ' An entry ending in "*" is a prefix rule. For example, entry "ORD*" has J = 3, and for
          ' FormName "ORDINI" the comparison is "ORD*" against "ORD" & "*", which sets ON_STAR. A
          ' bare "*" gives J = 0 and never matches.
          If Right(F.FormName, 1) = "*" Then
            J = Len(F.FormName) - 1
            If J > 0 Then
              If UCase(F.FormName) = UCase(Mid(FormName, 1, J)) & "*" Then ON_STAR = True
            End If
          End If
        Catch ex As Exception
          'Non è un problema
        End Try


        'NON CAPISCO PERCHE' IL 2° GIRO FUNZIONA SENZA CONSIDERARE ESATTAMENTE I VALORI DE STAR
        If ((IdxStar = 1 And UCase(F.FormName) = UCase(FormName)) Or (IdxStar = 2 And ON_STAR)) And UCase(F.FormMod) = UCase(FormMod) Then 'La stessa form
          ' The requested kind of check picks the matching field of the entry. An unknown kind
          ' falls back to AllowEnter.
          Select Case VerType
            Case FormPermit_Verify.AllowEnter
              AllowEnter = F.AllowEnter
            Case FormPermit_Verify.Lettura
              AllowEnter = F.Lettura
            Case FormPermit_Verify.Scrittura
              AllowEnter = F.Scrittura
            Case FormPermit_Verify.Log
              AllowEnter = F.Log
            Case Else
              AllowEnter = F.AllowEnter
          End Select
          ' The module must match exactly, ignoring case. With the default FormMod of "", only
          ' entries with an empty module are considered. The first qualifying entry decides the
          ' result.
          If UCase(F.FormMod) = UCase(FormMod) Then Return AllowEnter
        End If
      Next
    Next
    ' Reached only when no entry matched in either pass, so the profile-based default applies.
    Return AllowEnter
  End Function


  '---------------------------------------------------------------------------------------------------------------------------
  'Imposta il bottone di default attivato dal tasto Invio sulla casella di testo
  '---------------------------------------------------------------------------------------------------------------------------
  Public Sub SetWebDefaultButton(ByRef Page As Page, ByRef objTextControl As TextBox, ByRef objDefaultButton As Button)
    Dim ScriptBuilder As StringBuilder

    Try
      ' The button is looked up through document.all by its ClientID. The handler therefore does
      ' nothing in browsers that do not expose document.all.
      objTextControl.Attributes.Add("onkeydown", "fnTrapKD(document.all." + objDefaultButton.ClientID + ")")
      ScriptBuilder = New StringBuilder()
      ScriptBuilder.Append("<SCRIPT language=""javascript"">" & vbCrLf)
      ScriptBuilder.Append("function fnTrapKD(btn){" & vbCrLf)
      ScriptBuilder.Append(" if (document.all){" & vbCrLf)
      ' Key code 13 is Enter. The default submit is cancelled and this textbox's default button is
      ' clicked instead.
      ScriptBuilder.Append("   if (event.keyCode == 13)" & vbCrLf)
      ScriptBuilder.Append("   { " & vbCrLf)
      ScriptBuilder.Append("     event.returnValue=false;" & vbCrLf)
      ScriptBuilder.Append("     event.cancel = true;" & vbCrLf)
      ScriptBuilder.Append("     btn.click();" & vbCrLf)
      ScriptBuilder.Append("   } " & vbCrLf)
      ScriptBuilder.Append(" } " & vbCrLf)
      ScriptBuilder.Append("}" & vbCrLf)
      ScriptBuilder.Append("</SCRIPT>" & vbCrLf)
      ' The function is registered once per page, and every textbox wired by this method calls the
      ' same fnTrapKD with its own button.
      If Not Page.ClientScript.IsClientScriptBlockRegistered("SetDefaultButton") Then Page.ClientScript.RegisterClientScriptBlock(Page.GetType, "SetDefaultButton", ScriptBuilder.ToString())
    Catch ex As Exception
      'Non è un errore critico se salta.
    End Try
  End Sub


  '---------------------------------------------------------------------------------------------------------------------------
  ' Impostazione di un hiperlink in execute againsto un click di un WebControl utilizzando un evento Javascript
  '---------------------------------------------------------------------------------------------------------------------------
  Public Sub SetWebLocationOnEvent(ByRef Page As Page, ByVal WebControl As WebControl, Optional ByVal JavaEvent As String = "onclick", _
                                   Optional ByVal PageName As String = "", Optional ByVal DestinationWindow As String = "parent", _
                                   Optional ByVal DestinationWindow_FramesParameter As String = "0")
    Dim ScriptBuilder As StringBuilder

    ' When no page is given, the click navigates to the application start page.
    If PageName = "" Then PageName = APPLICATION_STARTPAGE
    ' PageName and DestinationWindow are placed inside double-quoted JavaScript strings.
    ' DestinationWindow must be "parent", "window" or "parent.frames", otherwise the script shows
    ' the alert.
    WebControl.Attributes.Add(JavaEvent, "SetWebLocationOnEvent(""" & PageName & """, """ & DestinationWindow & """);")

    ScriptBuilder = New StringBuilder()
    ScriptBuilder.Append("<SCRIPT language=""javascript"">" & vbCrLf)
    ScriptBuilder.Append("function SetWebLocationOnEvent(newURL, DestinationWindow)" & vbCrLf)
    ScriptBuilder.Append("{" & vbCrLf)
    ScriptBuilder.Append("   switch (DestinationWindow)" & vbCrLf)
    ScriptBuilder.Append("   {" & vbCrLf)
    ScriptBuilder.Append("     case ""parent"":" & vbCrLf)
    ScriptBuilder.Append("        parent.location.href = newURL;" & vbCrLf)
    ScriptBuilder.Append("        break;" & vbCrLf)
    ScriptBuilder.Append("     case ""window"":" & vbCrLf)
    ScriptBuilder.Append("        window.location.href = newURL;" & vbCrLf)
    ScriptBuilder.Append("        break;" & vbCrLf)
    ScriptBuilder.Append("     case ""parent.frames"":" & vbCrLf)
    ' The frame index is written into the function body. Because the block is registered only once
    ' per page, the index from the first call applies to every later call on that page.
    ScriptBuilder.Append("        parent.frames[" & DestinationWindow_FramesParameter & "].location.href = newURL;" & vbCrLf)
    ScriptBuilder.Append("        break;" & vbCrLf)
    ScriptBuilder.Append("     default:" & vbCrLf)
    ScriptBuilder.Append("        alert(""Finestra di destinazione non settata in ClsB_Base.Form.SetWebLocationOnEvent"");" & vbCrLf)
    ScriptBuilder.Append("   }" & vbCrLf)
    ScriptBuilder.Append("}" & vbCrLf)
    ScriptBuilder.Append("</SCRIPT>" & vbCrLf)
    If Not Page.ClientScript.IsClientScriptBlockRegistered("SetWebLocationOnEvent") Then Page.ClientScript.RegisterClientScriptBlock(Page.GetType, "SetWebLocationOnEvent", ScriptBuilder.ToString())

  End Sub


  '-----------------------------------------------------------------------------------------------------
  ' DEVELOP A PAG 418 DEL LIBRO
  '-----------------------------------------------------------------------------------------------------
  Public Sub Prova_AddControlLink(ByRef Page As Page)
    ' The hyperlink is rendered to a string first and is then added as a control between literals
    ' that open and close an h3 heading, at the end of the page's control collection.
    Page.Controls.Add(New LiteralControl("<h3>Value: "))

    Dim myHyperLink As New HyperLink()
    myHyperLink.NavigateUrl = "http://localhost"
    myHyperLink.Target = "_blank"
    myHyperLink.Text = "hyper link"

    Dim writer As New System.IO.StringWriter()
    Dim hrmTextWriter As New HtmlTextWriter(writer)
    Dim value As String

    myHyperLink.RenderControl(hrmTextWriter)
    value = writer.ToString()

    Page.Controls.Add(myHyperLink)

    Page.Controls.Add(New LiteralControl("</h3>"))
  End Sub


  '-----------------------------------------------------------------------------------------------------
  ' Impostazioni WebControls RadioButton
  ' M = Mattina
  ' P = Pomeriggio
  '-----------------------------------------------------------------------------------------------------
  Public Sub SetRadioButton_Mattina_Pomeriggio(ByVal RB As Object)
    Try
      ' RB is late-bound, so a missing SetControl or SetDescription method fails at run time, and
      ' the empty Catch swallows it. The first argument equals the highest index described
      ' afterwards, which is 2 for indices 0 to 2 here.
      RB.SetControl(2)
      RB.SetDescription("Tutto Giorno", 0)
      RB.SetDescription("Mattina", 1)
      RB.SetDescription("Pomeriggio", 2)
    Catch ex As Exception
    End Try
  End Sub


  '-----------------------------------------------------------------------------------------------------
  ' Impostazioni WebControls RadioButton
  ' B = BASSA
  ' N = NORMALE
  ' A = ALTA
  '-----------------------------------------------------------------------------------------------------
  Public Sub SetRadioButton_Urgenza(ByVal RB As Object)
    Try
      ' The second argument of SetControl is a caption, here "Priorità". The descriptions are not
      ' passed through Traduci.
      RB.SetControl(2, "Priorità")
      RB.SetDescription("Bassa", 0)
      RB.SetDescription("Media", 1)
      RB.SetDescription("Alta", 2)
    Catch ex As Exception
    End Try
  End Sub


  '-----------------------------------------------------------------------------------------------------
  ' Impostazioni WebControls RadioButton
  '-----------------------------------------------------------------------------------------------------
  Public Sub SetRadioButton_Lingua(ByVal RB As Object)
    Try
      ' SetControl(4) is followed by descriptions for indices 0 to 4, giving five languages.
      RB.SetControl(4, "Lingua")
      RB.SetDescription("Italiano", 0)
      RB.SetDescription("Inglese", 1)
      RB.SetDescription("Tedesco", 2)
      RB.SetDescription("Francese", 3)
      RB.SetDescription("Spagnolo", 4)
    Catch ex As Exception
    End Try
  End Sub


  '---------------------------------------------------------------------------------------------------------------------------
  ' Forzatura di un postback inserendola in testa o in coda alla pagina
  '---------------------------------------------------------------------------------------------------------------------------
  Public Sub WebJS_ForcePostBack(ByVal Page As Page)
    Dim ScriptBuilder As StringBuilder
    ScriptBuilder = New StringBuilder
    ScriptBuilder.Append("<script language='JavaScript' type='text/javascript'>" & vbLf)
    ScriptBuilder.Append("<!--" & vbLf)
    ' GetPostBackEventReference produces the client postback call with the page as target and
    ' "PBArg" as argument. As a startup script, it runs once the form has loaded.
    ScriptBuilder.Append(Page.ClientScript.GetPostBackEventReference(Page, "PBArg") & ";" & vbLf)
    ScriptBuilder.Append("// -->" & vbLf)
    ScriptBuilder.Append("</")
    ScriptBuilder.Append("script>" & vbLf)
    ' The key is fixed, so further calls in the same request do not add a second postback script.
    Page.ClientScript.RegisterStartupScript(GetType(Page), "AutoPostBackScript", ScriptBuilder.ToString)
  End Sub


  '---------------------------------------------------------------------------------------------------------------------------
  'Funzione Javascript incaricata a forzare la ricarica della pagina
  '---------------------------------------------------------------------------------------------------------------------------
  Public Sub WebJS_ForceReloadPage(ByVal Page As Page)
    Dim Script As StringBuilder

    Script = New StringBuilder
    Script.Append("<script type=""text/javascript"">" & vbCrLf)
    Script.Append("function JS_ForceReloadPage(){" & vbCrLf)
    Script.Append(" document.location.reload();" & vbCrLf)
    Script.Append("}" & vbCrLf)
    Script.Append("</script>" & vbCrLf)
    ' The function is defined once per page. The startup call below invokes it on every request
    ' where this method runs, and addScriptTags=True wraps that call in script tags.
    If Not Page.ClientScript.IsClientScriptBlockRegistered("WebJS_ForceReloadPage") Then Page.ClientScript.RegisterClientScriptBlock(Page.GetType, "WebJS_ForceReloadPage", Script.ToString())
    Page.ClientScript.RegisterStartupScript(Page.GetType(), "ForceReloadPage", "JS_ForceReloadPage();", True)
  End Sub


  '---------------------------------------------------------------------------------------------------------------------------
  'Funzione Javascript incaricata a forzare il posizionamento all'interno dell'HTML
  '---------------------------------------------------------------------------------------------------------------------------
  Public Sub WebJS_GoToAnchor(ByRef Page As Page, ByVal anchor As String)
    Dim Script As StringBuilder

    Script = New StringBuilder
    Script.Append("<script type=""text/javascript"">" & vbCrLf)
    Script.Append("function fnScroll_toAnchor(){" & vbCrLf)
    ' The anchor is the id of the target element and is inserted into a single-quoted string. The
    ' function is registered only once per page, so within one request the first anchor passed is
    ' the one used.
    Script.Append(" document.getElementById('" & anchor & "').scrollIntoView(true);" & vbCrLf)
    Script.Append("}" & vbCrLf)
    Script.Append("</script>" & vbCrLf)
    If Not Page.ClientScript.IsClientScriptBlockRegistered("WebJS_GoToAnchor") Then Page.ClientScript.RegisterClientScriptBlock(Page.GetType, "WebJS_GoToAnchor", Script.ToString())
    ' The startup key is "alert", which is shared by every caller using that key on this page
    ' type.
    Page.ClientScript.RegisterStartupScript(Page.GetType(), "alert", "fnScroll_toAnchor();", True)
  End Sub


  '---------------------------------------------------------------------------------------------------------------------------
  ' Javascript incaricata a chiudere la pagina
  '---------------------------------------------------------------------------------------------------------------------------
  Public Sub WebJS_CloseWindow(ByRef Page As Page)
    Dim Script As String

    ' As a client script block, this is emitted near the start of the form, so the window closes
    ' as soon as the browser parses it.
    Script = "<script>window.close();</script>"
    Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "keyClientBlock", Script)
  End Sub


  '---------------------------------------------------------------------------------------------------------------------------
  ' Javascript incaricata ad eseguire una funzione all'avvio della pagina
  '---------------------------------------------------------------------------------------------------------------------------
  Public Sub WebJS_EseguiJSFuction(ByRef Page As Page, ByVal Funzione As String)
    ' One trailing semicolon is removed before the call is wrapped. For example, "Apri();" and
    ' "Apri()" both produce "Apri();" under the key "tmp_Apri()", so the same call is registered
    ' only once.
    If Right(Funzione, 1) = ";" Then Funzione = Mid(Funzione, 1, Len(Funzione) - 1)
    Page.ClientScript.RegisterStartupScript(GetType(Page), "tmp_" & Funzione, "<script type='text/javascript'>" & Funzione & ";</script>", False)
  End Sub


  '---------------------------------------------------------------------------------------------------------------------------
  ' Esportazione del contenuto di una ListView in un file Excel
  '---------------------------------------------------------------------------------------------------------------------------
  Public Sub WebJS_ListViewToExcel(ByRef Page As Page, ByVal ListView1 As Object)
    ' Any output buffered so far is discarded, and the response is sent as a download named
    ' GridExport.xls. The file contains the ListView's rendered HTML under an Excel content type.
    Page.Response.Clear()
    Page.Response.Buffer = True
    Page.Response.ContentType = "application/vnd.ms-excel"
    Page.Response.AddHeader("content-disposition", "attachment;filename=GridExport.xls")
    Page.Response.Charset = ""
    Page.EnableViewState = False
    Dim oStringWriter As New System.IO.StringWriter()
    Dim oHtmlTextWriter As New System.Web.UI.HtmlTextWriter(oStringWriter)
    ListView1.RenderControl(oHtmlTextWriter)
    Page.Response.Write(oStringWriter.ToString())
    ' Response.End stops processing of the page here, so no code after this call and no normal
    ' page rendering takes place.
    Page.Response.End()
  End Sub

#End Region

End Module
