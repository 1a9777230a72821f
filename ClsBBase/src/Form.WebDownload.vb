Imports System.IO
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Media         'Brush
Imports System.Windows.Forms         'ListView

Imports ClsB_Base.TypeOfPageToReturn
Imports ClsB_Base.TypeSqlToReturn

Partial Public Module Form
'################################################################################################################################################################################
'##################################################             WEB                        ######################################################################################
'################################################################################################################################################################################

#Region "WEB: Open_CSV_Window_Popup"
    ''' <summary>
    ''' dt is late-bound and must offer Columns with ColumnName and Rows indexed by row and then
    ''' column, as a DataTable does. The CSV text is built in memory and written to the page's
    ''' response in one go, after which the response is flushed and ended.
    ''' </summary>
    Public Sub WebJS_ListViewToCSV(ByRef Page As System.Web.UI.Page, ByVal dt As Object)

        ' Clearing drops anything already buffered for the page, so the download holds only the
        ' CSV text. Buffering keeps the output back until the Flush at the end.
        Page.Response.Clear()
        Page.Response.Buffer = True
        ' The attachment disposition makes the browser save the output as GridExport.csv rather
        ' than display it.
        Page.Response.AddHeader("content-disposition", "attachment;filename=GridExport.csv")
        Page.Response.ContentType = "application/text"
        Page.Response.Charset = ""

        Dim sb As New System.Text.StringBuilder()

        ' Every column name is followed by a comma, the last one included. For example, columns A
        ' and B give the header line "A,B," and then CR LF.
        For k As Integer = 0 To (dt.Columns.Count - 1)
            'add separator
            sb.Append(dt.Columns(k).ColumnName + ","c)
        Next

        'append new line
        sb.Append(vbCr & vbLf)
        ' Each value is written through ToString with its commas turned into periods, so a value
        ' stays one field. For example, a cell holding "1,5" is written as "1.5,".
        For i As Integer = 0 To (dt.Rows.Count - 1)
            For k As Integer = 0 To (dt.Columns.Count - 1)
                'add separator
                sb.Append((dt.Rows(i)(k).ToString()).Replace(",", ".") + ",")
            Next

            'append new line
            sb.Append(vbCr & vbLf)
        Next

        ' End comes after Flush so the buffered CSV reaches the client first. End then stops the
        ' page, so nothing the page would render afterwards is added to the file.
        Page.Response.Output.Write(sb.ToString())
        Page.Response.Flush()
        Page.Response.End()

    End Sub
#End Region

#Region "WEB: View immagine"
    ''' <summary>
    ''' Response.Redirect with only a URL also ends the current response, so code after this call
    ''' does not run for the request.
    ''' </summary>
    Public Sub WebJS_ViewImage(ByVal URLName As String)

        Dim HttpCTX As System.Web.HttpContext = System.Web.HttpContext.Current
        HttpCTX.Response.Redirect(URLName)

    End Sub
#End Region

#Region "WEB: Apri window PopUP"
    ''' <summary>
    ''' The script tag is written at the current point of the response and runs when the browser
    ''' parses it. JavaScriptStringEncode escapes quotes and similar characters in URLName, so the
    ''' URL stays inside the single-quoted literal.
    ''' </summary>
    Public Sub WebJS_OpenWindowPopup(ByVal URLName As String)

        Dim sCMD As String
        Dim HttpCTX As System.Web.HttpContext = System.Web.HttpContext.Current

        sCMD = "<SCRIPT language='javascript'>window.open ('" & System.Web.HttpUtility.JavaScriptStringEncode(URLName) & "',null,'toolbars=no,resizable=yes,scrollbars');</SCRIPT>"
        HttpCTX.Response.Write(sCMD)

    End Sub
#End Region

#Region "WEB: Download FILE"
    ''' <summary>
    ''' The string is downloaded as IMPORTA plus the given extension, with the content type derived
    ''' from that extension.
    ''' </summary>
    Public Sub WebDownloadStringFromWeb(ByVal sString As String, ByVal ExtensionTypeStream As String)

        WebDownloadFromWeb(sString, "", "", ExtensionTypeStream)

    End Sub

    ''' <summary>
    ''' With OpenNewWindow, the arguments travel through session state under the ExportFile_ keys,
    ''' and a script opens ExportFile.aspx; the current response is not ended in that case.
    ''' Otherwise the file or the string is written to the current response, which is then flushed
    ''' and ended. If both sFileName and sString are empty, an empty response is ended.
    ''' </summary>
    Public Sub WebDownloadFromWeb(Optional ByVal sString As String = "",
                                  Optional ByVal sFileName As String = "",
                                  Optional ByVal sContentType As String = "",
                                  Optional ByVal sExtensionTypeStream As String = "",
                                  Optional ByVal OpenNewWindow As Boolean = False)

        If OpenNewWindow Then

            System.Web.HttpContext.Current.Session("ExportFile_FileName") = sFileName
            System.Web.HttpContext.Current.Session("ExportFile_ContentType") = sContentType
            System.Web.HttpContext.Current.Session("ExportFile_String") = sString
            System.Web.HttpContext.Current.Session("ExportFile_ExtensionTypeStream") = sExtensionTypeStream

            Dim URLName As String = "ExportFile.aspx"

            Dim sCMD As String = "<SCRIPT language='javascript'>window.open ('" & URLName & "',null,'toolbars=no,resizable=yes,scrollbars');</SCRIPT>"
            System.Web.HttpContext.Current.Response.Write(sCMD)

        Else

            Try

                Try

                    ' An empty extension is taken from the file name. WebGetContentType accepts it
                    ' with or without the dot, so "pdf" and ".pdf" both give application/pdf.
                    If sExtensionTypeStream = "" Then
                        sExtensionTypeStream = IOFileProperty_Extension(sFileName)
                    End If

                    If sContentType = "" Then
                        If sExtensionTypeStream <> "" Then
                            sContentType = WebGetContentType(sExtensionTypeStream)
                        Else
                            ' When there is neither a content type nor an extension, the response
                            ' is labelled text/HTML.
                            sContentType = "text/HTML"
                        End If
                    End If

                    ' A file name takes precedence over sString when both are given.
                    If Conv(sFileName, VariantType.String, "") <> "" Then

                        'Esamina il file
                        Dim tempFileName As String
                        Dim tempDataStreamOUT As Byte()

                        'Esegue la rimozione dei path dal file (nella clausola ContentDisposition)
                        tempFileName = IOFileProperty_Name(sFileName)

                        ' The whole file is read into memory before anything is written. A
                        ' zero-length buffer gets the "file not found" text, so an empty file is
                        ' never sent as a download.
                        tempDataStreamOUT = IOGetBufferFromStream(IOGetStream(sFileName, IOMode.Input, False))

                        If tempDataStreamOUT.Length > 0 Then
                            'Setta la risposta con i parametri di restituzione dati.
                            System.Web.HttpContext.Current.Response.ContentType = sContentType
                            System.Web.HttpContext.Current.Response.AppendHeader("Content-disposition", "attachment; target=_self; filename=" + tempFileName)
                            System.Web.HttpContext.Current.Response.OutputStream.Write(tempDataStreamOUT, 0, tempDataStreamOUT.Length)
                        Else
                            System.Web.HttpContext.Current.Response.Write(Traduci("File non trovato", GlobalLanguage.Unknown, True, True, False))
                        End If

                    ElseIf Conv(sString, VariantType.String, "") <> "" Then

                        ' This default only names the file. The content type was already fixed
                        ' above, so an empty extension sends sString as text/HTML under the name
                        ' IMPORTA.TXT.
                        If sExtensionTypeStream = "" Then
                            sExtensionTypeStream = "TXT"
                        End If

                        System.Web.HttpContext.Current.Response.ContentType = sContentType
                        System.Web.HttpContext.Current.Response.AppendHeader("Content-disposition", "attachment; target=_self; filename=IMPORTA." + sExtensionTypeStream)
                        System.Web.HttpContext.Current.Response.Write(sString)

                    End If

                Catch
                    ' An error in either branch is written as text naming the file and
                    ' Err.Description, and the response is still flushed and ended below.
                    System.Web.HttpContext.Current.Response.Write("Errore nella ricerca del file (" & sFileName & "). Contattare l'assistenza. Errore: " & Err.Description)
                End Try

            Finally
            End Try

            'Una response.close o una response.end all'interno del try-catch
            'genera un'eccezione, quindi flush ed end vengono eseguiti dopo il blocco.
            System.Web.HttpContext.Current.Response.Flush()
            ' This runs for every call without OpenNewWindow, whether the download succeeded,
            ' found nothing or failed.
            System.Web.HttpContext.Current.Response.End()

        End If

    End Sub

#End Region

#Region "WEB: GET HOST Name"
    ''' <summary>
    ''' HTTP_HOST is the Host header of the request, including any port the client put there.
    ''' </summary>
    Public Function Web_GetHost() As String

        Dim SQL As String
        Dim HttpCTX As System.Web.HttpContext = System.Web.HttpContext.Current

        SQL = HttpCTX.Request.ServerVariables("HTTP_HOST")


        Return SQL

    End Function
#End Region
#Region "WEB: GET HOST Address"
    ''' <summary>
    ''' REMOTE_HOST is the client's host as reported by the web server, not this server's.
    ''' </summary>
    Public Function Web_GetHost_Address() As String

        Dim SQL As String
        Dim HttpCTX As System.Web.HttpContext = System.Web.HttpContext.Current

        SQL = HttpCTX.Request.ServerVariables("REMOTE_HOST")


        Return SQL

    End Function
#End Region
#Region "WEB: GET Page URL"
    ''' <summary>
    ''' HTTP_REFERER is the page that linked to the current request, not the current page. It may be
    ''' empty when the browser sends no Referer header.
    ''' </summary>
    Public Function Web_GetPageUrl() As String

        Dim SQL As String
        Dim HttpCTX As System.Web.HttpContext = System.Web.HttpContext.Current

        SQL = HttpCTX.Request.ServerVariables("HTTP_REFERER")


        Return SQL

    End Function
#End Region
#Region "WEB: GET Page URL WithOut SERVER"
    ''' <summary>
    ''' The URL variable is the path of the current request, without scheme, host or query string.
    ''' </summary>
    Public Function Web_GetPageUrl_WithoutServer() As String

        Dim SQL As String
        Dim HttpCTX As System.Web.HttpContext = System.Web.HttpContext.Current

        SQL = HttpCTX.Request.ServerVariables("URL")


        Return SQL

    End Function
#End Region

#Region "WEB: GET HTTPs Redirect"
    Public Sub Web_Https_Redirect()

        Dim HttpCTX As System.Web.HttpContext = System.Web.HttpContext.Current

        Dim sMySelf As String
        Dim sServerName As String
        Dim sStandAloneUrl As String
        Dim Query As String
        Dim sRedirectUrl As String

        ' The HTTPS server variable is "on" for secure requests. Any other value is treated as
        ' plain HTTP and redirected.
        sMySelf = HttpCTX.Request.ServerVariables("HTTPS")
        sServerName = HttpCTX.Request.ServerVariables("HTTP_HOST")
        sStandAloneUrl = ""

        Query = ""
        sStandAloneUrl = HttpCTX.Request.RawUrl

        sRedirectUrl = sServerName
        sRedirectUrl &= sStandAloneUrl

        If Len(Query) > 0 Then
            sRedirectUrl = sRedirectUrl & "?" & Query
        End If

        If UCase(sMySelf) <> "ON" Then
            'Redirect
            HttpCTX.Response.Redirect("https://" & sRedirectUrl)
        End If

    End Sub

#End Region

#Region "WEB: DirittiDiAccesso_SoloADMIN"
    Public Sub Web_DirittiDiAccesso_SoloADMIN()

        Dim HttpCTX As System.Web.HttpContext = System.Web.HttpContext.Current

        ' The comparison is with the exact text "ADMIN". The message for Default.aspx is handed
        ' over through session state because the redirect ends this response.
        If HttpCTX.Session("USER_NAME") <> "ADMIN" Then
            'Redirect
            HttpCTX.Session("DEFAULTASPX_MSG") = Traduci("Accesso non autorizzato.", GlobalLanguage.Unknown, True, True, False) & vbCrLf & _
                                                 "L'utente potrebbe non avere i requisiti necessari per accedere alla pagina."
            HttpCTX.Response.Redirect("~/Default.aspx")
        End If

    End Sub

#End Region

#Region "Web_GetFileUrl"
    Public Function Web_GetFileURL(ByVal Codice As String, ByVal Extension As String) As String

        Dim myServiceInstance As ServiceReference1.LoginData = GetLoginDataService()
        Dim MyURL As String = ""

        If myServiceInstance Is Nothing Then

            Dim req As System.Web.HttpRequest = System.Web.HttpContext.Current.Request
            Dim baseUrl As String = req.Url.GetLeftPart(UriPartial.Authority) & _
                req.ApplicationPath
            MyURL = MyURL & baseUrl & "public/"

            'Se codice o extension sono valorizzati allora
            '   viene costruito il path del FILE
            If Codice <> "" Or Extension <> "" Then
                ' A dot is placed between the two parts whenever either one is set. For example,
                ' Codice "A1" with Extension "pdf" gives "A1.pdf", while "A1" with an empty
                ' Extension gives "A1.".
                MyURL = MyURL + Codice & "." & Extension
            End If
        Else
            MyURL = GetServizioDatabase().Endpoint.Address.ToString
            MyURL = MyURL.Replace("DbService.asmx", "")
            MyURL = MyURL & "public/" + myServiceInstance.CompanyName + "/"
            'Se codice o extension sono valorizzati allora
            '   viene costruito il path del FILE
            If Codice <> "" Or Extension <> "" Then
                MyURL = MyURL + Codice & "." & Extension
            End If
        End If

        Return MyURL

    End Function
#End Region

'################################################################################################################################################################################
'##################################################               WINDOWSFORM              ######################################################################################
'################################################################################################################################################################################

#Region "WINDOWSFORM: ListView/DataGridView"

    Public Function SetDataGridView_SetCol(Optional ByVal Description As String = "",
                                           Optional ByVal DimCol As Integer = 80,
                                           Optional ByVal Allineamento As HorizontalAlignment = HorizontalAlignment.Left,
                                           Optional ByVal FieldName As String = "") As Cls_ListFieldsxListView

        Return SetListView_SetCol(Description, DimCol, Allineamento, FieldName)

    End Function

    Public Function SetListView_SetCol(Optional ByVal Description As String = "",
                                       Optional ByVal DimCol As Integer = 80,
                                       Optional ByVal Allineamento As HorizontalAlignment = HorizontalAlignment.Left,
                                       Optional ByVal FieldName As String = "") As Cls_ListFieldsxListView

        Dim ListField As Cls_ListFieldsxListView

        ListField.FieldName = FieldName
        ListField.Description = Description
        ' The width given by the caller is multiplied by 8. For example, the default 80 is stored
        ' as 640.
        ListField.DimCol = Int(DimCol * 8)
        ListField.Allineamento = Allineamento

        Return ListField

    End Function

#End Region

#Region "Imposta Menu e TreeView dai comandi dell'AddIn"
    '
    Public Sub SetBaseMenu_Menu(ByVal Menu As MenuItem,
                                ByVal Treeview1 As TreeView,
                                ByVal NomeAssembly As String,
                                ByVal DRATAVIO_Command() As Global_AddInModule_Command,
                                ByVal TestoMenu As String,
                                ByVal ClassEventHandler As EventHandler,
                                Optional ByVal ExpandNode As Boolean = False)
        '
        Dim I As Integer
        ' The tree and menu are built from DRATAVIO_Command starting at index 1. "MENU" entries
        ' open a submenu at their Level, and every other entry becomes an item wired to
        ' ClassEventHandler. Items are attached at once, but a submenu is attached to its parent
        ' only when it is closed, either because the level drops or because the last entry is
        ' reached.
        Dim I_Liv_Pre As Integer
        Dim I_Liv As Integer
        '
        Dim UbC As Integer
        '
        Const MAX_MENU = 100
        ' A level above 10 or more than 100 "MENU" entries runs past these arrays. The exception
        ' is swallowed by the outer Try and leaves a partly built menu.
        Const MAX_LIVELLI = 10
        Dim Mi(MAX_MENU) As MenuItem
        Dim Tn(MAX_MENU) As TreeNode
        '
        Dim I_AddUltimo() As Integer
        '
        Dim ParentTn As TreeNode
        '
        Dim I_Liv_Val As Integer
        '
        Try
            ' Pool objects are created up front, and each "MENU" entry takes the next one in
            ' order, starting at 1.
            UbC = UBound(Mi)
            For I = 0 To UbC
                Mi(I) = New MenuItem("MENU " & I)
                Tn(I) = New TreeNode("MENU " & I)
            Next I
            '
            ReDim I_AddUltimo(MAX_LIVELLI)
            '
            Menu.MenuItems.Clear()
            Menu.Visible = True
            '
            ParentTn = New TreeNode
            '
            If Not Treeview1 Is Nothing Then
                ' The ampersand marks an access key in menu text, so it is removed for the tree
                ' node caption.
                Dim aa As String = TestoMenu
                aa = aa.Replace("&", "")
                ParentTn = Treeview1.Nodes.Add(aa)
                Treeview1.BackColor = GBL_COLOR_PANELB
                Treeview1.ForeColor = VENDOR_COLOR_FC
                Treeview1.BorderStyle = BorderStyle.None
                Treeview1.Cursor = Cursors.Hand
            End If
            '
            I_Liv_Pre = 0
            I_Liv = 1
            '
            Menu.Text = TestoMenu
            '
            For I = 1 To UBound(DRATAVIO_Command)
                ' A Level of 0, or one that cannot be read, is treated as level 1.
                I_Liv_Val = 1
                Try
                    I_Liv_Val = DRATAVIO_Command(I).Level
                    If I_Liv_Val = 0 Then
                        I_Liv_Val = 1
                    End If
                Catch ex As Exception
                End Try
                '
                If I_Liv > I_Liv_Val Then
                    ' When the level drops, each submenu still open between the old level minus
                    ' one and the new level is attached to its parent. Level 1 submenus go
                    ' straight onto Menu and the root tree node.
                    For CompL As Integer = (I_Liv - 1) To I_Liv_Val Step -1
                        If CompL = 1 Then
                            Menu.MenuItems.Add(Mi(I_AddUltimo(CompL)))
                            ParentTn.Nodes.Add(Tn(I_AddUltimo(CompL)))
                            If ExpandNode Then ParentTn.Expand()
                        Else
                            Mi(I_AddUltimo(CompL - 1)).MenuItems.Add(Mi(I_AddUltimo(CompL)))
                            Tn(I_AddUltimo(CompL - 1)).Nodes.Add(Tn(I_AddUltimo(CompL)))
                        End If
                    Next CompL
                End If
                '
                If DRATAVIO_Command(I).Command = "MENU" Then
                    ' I_AddUltimo holds, for each level, the pool index of the last submenu opened
                    ' there. Later entries one level deeper attach to it.
                    I_Liv_Pre = I_Liv_Pre + 1
                    Mi(I_Liv_Pre).Text = DRATAVIO_Command(I).Description
                    Mi(I_Liv_Pre).MenuItems.Clear()
                    Tn(I_Liv_Pre).Text = DRATAVIO_Command(I).Description
                    Tn(I_Liv_Pre).Name = NomeAssembly & "." & DRATAVIO_Command(I).Command
                    Tn(I_Liv_Pre).Nodes.Clear()
                    I_AddUltimo(I_Liv_Val) = I_Liv_Pre
                Else

                    Dim tmpTn As New TreeNode(DRATAVIO_Command(I).Description)
                    tmpTn.Name = NomeAssembly & "." & DRATAVIO_Command(I).Command
                    ' Example: entries MENU A at level 1, x at level 2, then y at level 1 give A
                    ' holding x and then y beside A. x joins A at once, and A is attached when y
                    ' drops back to level 1.
                    If I_Liv_Val = 1 Then
                        Menu.MenuItems.Add(New MenuItem(DRATAVIO_Command(I).Description, ClassEventHandler))
                        ParentTn.Nodes.Add(tmpTn)
                        If ExpandNode Then ParentTn.Expand()
                    Else
                        Mi(CInt(I_AddUltimo(I_Liv_Val - 1))).MenuItems.Add(New MenuItem(DRATAVIO_Command(I).Description, ClassEventHandler))
                        Tn(CInt(I_AddUltimo(I_Liv_Val - 1))).Nodes.Add(tmpTn)
                    End If
                End If
                '
                If I = UBound(DRATAVIO_Command) And I_Liv_Val > 1 Then
                    For CompL As Integer = (I_Liv_Val - 1) To 1 Step -1
                        If CompL = 1 Then
                            Menu.MenuItems.Add(Mi(I_AddUltimo(CompL)))
                            ParentTn.Nodes.Add(Tn(I_AddUltimo(CompL)))
                            If ExpandNode Then ParentTn.Expand()
                        Else
                            Mi(I_AddUltimo(CompL - 1)).MenuItems.Add(Mi(I_AddUltimo(CompL)))
                            Tn(I_AddUltimo(CompL - 1)).Nodes.Add(Tn(I_AddUltimo(CompL)))
                        End If
                    Next CompL
                End If
                '
                I_Liv = I_Liv_Val
            Next I
        Catch ex As Exception
        End Try
        '
    End Sub
#End Region

End Module
