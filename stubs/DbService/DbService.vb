' Stand-in for the vendor's DB web service (dbservice.asmx), which cannot be had here.
' A console program that answers, on http://127.0.0.1:<port>/DbService.asmx, the SOAP 1.1/1.2
' operations that ClsB_Base's client (ServiceReference1.DbServiceSoapClient, used by DBFunct in
' "WS;SERVICE=..." mode) calls, doing the work on MariaDB through MySqlConnector:
'   Init_SetUser / Init_SetConnectionString_2  sign in to a database, answer a LoginData whose SecurKey names the session
'   UTL_SQLQuery                               rows of a query, as DataSet XML with its schema
'   UTL_SQLCommand                             runs a command, answers the rows changed
'   UTL_UploadFile / UTL_DownloadFile          stores / returns a file under <folder>/<SubPath>/<CompanyName>/
'   UTL_GN5_Error / UTL_GN5_Log                appends the report to <folder>/dbservice.log
'   UTL_EsportXML                              rows changed since FromDate of WWW_CLIENTI, or of WWW_TECOMM with their lines
'                                              WWW_DECOMM for WWW_ECOMMERCE, as DBClass.EsportaXML writes them (zipped as ImpExp.XML if asked)
'   UTL_ImportXML                              writes the rows of such XML (zipped if asked) into the tables it names, the lines
'                                              of a master replaced with it; no validation by the program's classes
'   UTL_UploadDatabase_UploadBlock / UTL_UploadDatabase  receives a database file in blocks as <folder>/<company>/<company>.MDB
'   Utl_GetLast_WORKING_MONITOR                what the last export or import on the session's database did
' Its licence and premium operations always refuse (no licence, no key, no registration); any
' other operation answers a SOAP fault.
' Start: mono DbService.exe [port, default 80] [MariaDB server, default "Server=127.0.0.1;Port=3306"] [folder, default <temp>/DbService]
Imports System.Collections.Concurrent
Imports System.Xml
Imports MySqlConnector

Public Module ServizioDB

    Private ReadOnly T As XNamespace = "http://tempuri.org/"
    Private MariaDB As String = "Server=127.0.0.1;Port=3306"
    Private Cartella As String = Path.Combine(Path.GetTempPath(), "DbService")
    ''' <summary>Sessions: SecurKey of the LoginData given out, and the connection string it stands for.</summary>
    Private ReadOnly Sessioni As New ConcurrentDictionary(Of String, String)
    ''' <summary>Working monitor: connection string of a database and what the last export or import on it did.</summary>
    Private ReadOnly Monitor As New ConcurrentDictionary(Of String, String)
    ''' <summary>Names UTL_EsportXML exports: master table, or master, lines table, lines' field and master's field that link them.</summary>
    Private ReadOnly Esportabili As New Dictionary(Of String, String()) From {{"WWW_CLIENTI", {"WWW_CLIENTI"}}, {"WWW_ECOMMERCE", {"WWW_TECOMM", "WWW_DECOMM", "DO_NUMERO", "TO_NUMERO"}}}

    Public Sub Main(ByVal Args As String())
        Dim Porta As Integer = If(Args.Length > 0, CInt(Args(0)), 80)
        If Args.Length > 1 Then MariaDB = Args(1)
        If Args.Length > 2 Then Cartella = Args(2)
        Directory.CreateDirectory(Cartella)
        Dim L As New HttpListener
        L.Prefixes.Add("http://127.0.0.1:" & Porta & "/")
        L.Start()
        Console.WriteLine("DbService on http://127.0.0.1:" & Porta & "/DbService.asmx")
        Do
            Dim C As HttpListenerContext = L.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Rispondi(C))
        Loop
    End Sub

    Private Sub Rispondi(ByVal C As HttpListenerContext)
        Dim S As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
        Dim Risposta As XElement
        Dim Stato As Integer = 200
        Try
            Dim Env As XElement = XElement.Load(C.Request.InputStream)
            S = Env.Name.Namespace
            Dim Op As XElement = Env.Element(S + "Body").Elements.First
            Risposta = New XElement(T + (Op.Name.LocalName & "Response"), Esegui(Op))
        Catch ex As Exception
            Stato = 500
            If S = "http://www.w3.org/2003/05/soap-envelope" Then
                Risposta = New XElement(S + "Fault", New XElement(S + "Code", New XElement(S + "Value", "s:Receiver")),
                                        New XElement(S + "Reason", New XElement(S + "Text", New XAttribute(XNamespace.Xml + "lang", "en"), ex.Message)))
            Else
                Risposta = New XElement(S + "Fault", New XElement("faultcode", "s:Server"), New XElement("faultstring", ex.Message))
            End If
        End Try
        Dim B As Byte() = Text.Encoding.UTF8.GetBytes(New XElement(S + "Envelope", New XAttribute(XNamespace.Xmlns + "s", S), New XElement(S + "Body", Risposta)).ToString(SaveOptions.DisableFormatting))
        C.Response.StatusCode = Stato
        C.Response.ContentType = If(S = "http://www.w3.org/2003/05/soap-envelope", "application/soap+xml; charset=utf-8", "text/xml; charset=utf-8")
        C.Response.ContentLength64 = B.Length
        C.Response.OutputStream.Write(B, 0, B.Length)
        C.Response.Close()
    End Sub

    Private Function Arg(ByVal Op As XElement, ByVal Nome As String) As String
        Dim E As XElement = If(Op Is Nothing, Nothing, Op.Element(T + Nome))
        Return If(E Is Nothing, "", E.Value)
    End Function

    ''' <summary>The result element of the operation: Nothing is left out, as the service's EmitDefaultValue:=false.</summary>
    Private Function Risultato(ByVal Op As XElement, ByVal Contenuto As Object) As XElement
        Return New XElement(T + (Op.Name.LocalName & "Result"), Contenuto)
    End Function

    Private Function Esegui(ByVal Op As XElement) As XElement
        Select Case Op.Name.LocalName
            Case "Init_SetUser"
                Return Accedi(Op, MariaDB & ";Database=" & Arg(Op, "iDBName") & ";User ID=" & Arg(Op, "iUser") & ";Password=" & Arg(Op, "iPassword"), Arg(Op, "iDBName"))
            Case "Init_SetConnectionString_2"
                ' The string as MySqlConnector reads it: an ODBC DRIVER/OPTION is dropped, a missing database or user taken from the other fields.
                Dim CSB As New MySqlConnectionStringBuilder
                For Each Parte As String In Arg(Op, "iConnString").Split(";"c)
                    Dim P As Integer = Parte.IndexOf("="c)
                    If P > 0 AndAlso Not {"DRIVER", "OPTION"}.Contains(UCase(Parte.Substring(0, P).Trim)) Then CSB(Parte.Substring(0, P).Trim) = Parte.Substring(P + 1).Trim
                Next
                If CSB.Database = "" Then CSB.Database = Arg(Op, "iDbName")
                If CSB.UserID = "" Then
                    CSB.UserID = Arg(Op, "iUser")
                    CSB.Password = Arg(Op, "iPassword")
                End If
                Return Accedi(Op, CSB.ConnectionString, If(Arg(Op, "iDbName") <> "", Arg(Op, "iDbName"), CSB.Database))
            Case "UTL_SQLQuery"
                Return Servizio(Op, Function(CN)
                                        Dim DS As New DataSet
                                        Dim DA As New MySqlDataAdapter(Arg(Op, "CmdQuery"), CN)
                                        DA.Fill(DS)
                                        Dim SW As New StringWriter
                                        DS.WriteXml(SW, XmlWriteMode.WriteSchema)
                                        Return SW.ToString
                                    End Function)
            Case "UTL_SQLCommand"
                Return Servizio(Op, Function(CN)
                                        Using TR As MySqlTransaction = CN.BeginTransaction
                                            Dim N As Integer = New MySqlCommand(Arg(Op, "SQL_Command"), CN, TR).ExecuteNonQuery()
                                            Dim Max As Integer = CInt(Val(Arg(Op, "MaxRighe")))
                                            If Max > -1 And N > Max Then Throw New Exception(N & " > " & Max)
                                            TR.Commit()
                                            Return N.ToString
                                        End Using
                                    End Function)
            Case "UTL_UploadFile"
                Return Servizio(Op, Function(CN)
                                        Dim F As String = FileDi(Op)
                                        Directory.CreateDirectory(Path.GetDirectoryName(F))
                                        File.WriteAllBytes(F, Convert.FromBase64String(Arg(Op, "Stream")))
                                        Return Path.GetFileName(F)
                                    End Function)
            Case "UTL_DownloadFile"
                ConnDi(Op)
                Dim F As String = FileDi(Op)
                If Not File.Exists(F) Then Return Risultato(Op, Nothing)
                Return Risultato(Op, Convert.ToBase64String(File.ReadAllBytes(F)))
            Case "UTL_GN5_Error", "UTL_GN5_Log"
                SyncLock Sessioni
                    File.AppendAllText(Path.Combine(Cartella, "dbservice.log"), Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & Op.Name.LocalName & vbTab &
                                       String.Join(vbTab, Op.Elements.Select(Function(E) E.Value)) & vbNewLine)
                End SyncLock
                Return Risultato(Op, "OK")
            Case "UTL_EsportXML"
                ' The file the client writes and imports; a failure answers "* Service Error * " and the reason.
                Dim B As Byte()
                Try
                    Dim Tabelle As String() = Nothing
                    If Not Esportabili.TryGetValue(Arg(Op, "NomeClasse"), Tabelle) Then Throw New Exception(Arg(Op, "NomeClasse") & " is not exported by this service")
                    Dim DS As New DataSet
                    Using CN As New MySqlConnection(ConnDi(Op))
                        CN.Open()
                        Dim DA As New MySqlDataAdapter("SELECT * FROM " & Tabelle(0) & " WHERE DATAULTMOD >= @Da", CN)
                        DA.SelectCommand.Parameters.AddWithValue("@Da", XmlConvert.ToDateTime(Arg(Op, "FromDate"), XmlDateTimeSerializationMode.Unspecified))
                        DA.Fill(DS, Tabelle(0))
                        If Tabelle.Length > 1 Then
                            DA.SelectCommand.CommandText = "SELECT * FROM " & Tabelle(1) & " WHERE " & Tabelle(2) & " IN (SELECT " & Tabelle(3) & " FROM " & Tabelle(0) & " WHERE DATAULTMOD >= @Da)"
                            DA.Fill(DS, Tabelle(1))
                            DS.Relations.Add("R_" & Tabelle(1), DS.Tables(0).Columns(Tabelle(3)), DS.Tables(1).Columns(Tabelle(2)))
                        End If
                    End Using
                    Dim MS As New MemoryStream
                    Dim W As New XmlTextWriter(MS, Nothing) With {.Formatting = Formatting.Indented}
                    W.WriteStartDocument(True)
                    DS.WriteXml(W, XmlWriteMode.WriteSchema)
                    W.Flush()
                    B = MS.ToArray
                    If XmlConvert.ToBoolean(Arg(Op, "bZip")) Then
                        MS = New MemoryStream
                        Using Z As New Compression.ZipArchive(MS, Compression.ZipArchiveMode.Create), E As Stream = Z.CreateEntry("ImpExp.XML").Open
                            E.Write(B, 0, B.Length)
                        End Using
                        B = MS.ToArray
                    End If
                    Annota(Op, String.Join(", ", DS.Tables.Cast(Of DataTable).Select(Function(D) D.TableName & " rows: " & D.Rows.Count)))
                Catch ex As Exception
                    B = Text.Encoding.UTF8.GetBytes("* Service Error * " & ex.Message)
                    Annota(Op, "* Service Error * " & ex.Message)
                End Try
                Return Risultato(Op, Convert.ToBase64String(B))
            Case "UTL_ImportXML"
                ' Rows as the client's own import saves them: a master row replaces the one of its key, and with it its lines.
                Try
                    Dim B As Byte() = Convert.FromBase64String(Arg(Op, "Buffer"))
                    If XmlConvert.ToBoolean(Arg(Op, "bZip")) Then
                        Using Z As New Compression.ZipArchive(New MemoryStream(B)), MS As New MemoryStream
                            Z.Entries(0).Open.CopyTo(MS)
                            B = MS.ToArray
                        End Using
                    End If
                    Dim DS As New DataSet
                    DS.ReadXml(New MemoryStream(B), XmlReadMode.ReadSchema)
                    Using CN As New MySqlConnection(ConnDi(Op))
                        CN.Open()
                        Using TR As MySqlTransaction = CN.BeginTransaction
                            For Each R As DataRelation In DS.Relations
                                For Each Riga As DataRow In R.ParentTable.Rows
                                    Dim C As New MySqlCommand("DELETE FROM `" & R.ChildTable.TableName.Replace("`", "``") & "` WHERE `" & R.ChildColumns(0).ColumnName.Replace("`", "``") & "` = @K", CN, TR)
                                    C.Parameters.AddWithValue("@K", Riga(R.ParentColumns(0)))
                                    C.ExecuteNonQuery()
                                Next
                            Next
                            For Each D As DataTable In DS.Tables
                                Dim C As New MySqlCommand("REPLACE INTO `" & D.TableName.Replace("`", "``") & "` (" & String.Join(", ", D.Columns.Cast(Of DataColumn).Select(Function(Col) "`" & Col.ColumnName.Replace("`", "``") & "`")) &
                                                          ") VALUES (" & String.Join(", ", Enumerable.Range(0, D.Columns.Count).Select(Function(I) "@P" & I)) & ")", CN, TR)
                                For Each Riga As DataRow In D.Rows
                                    C.Parameters.Clear()
                                    For I As Integer = 0 To D.Columns.Count - 1
                                        C.Parameters.AddWithValue("@P" & I, Riga(I))
                                    Next
                                    C.ExecuteNonQuery()
                                Next
                            Next
                            TR.Commit()
                        End Using
                    End Using
                    Annota(Op, String.Join(", ", DS.Tables.Cast(Of DataTable).Select(Function(D) D.TableName & " rows: " & D.Rows.Count)))
                    Return Risultato(Op, DS.Tables.Cast(Of DataTable).Sum(Function(D) D.Rows.Count))
                Catch ex As Exception
                    Annota(Op, "* Service Error * " & ex.Message)
                    Return Risultato(Op, "* Service Error * " & ex.Message)
                End Try
            Case "UTL_UploadDatabase_UploadBlock"
                ' Each block at its offset; the client goes on while the answer is "ok".
                Try
                    ConnDi(Op)
                    Using F As New FileStream(DatabaseDi(Op) & ".PART", If(CInt(Arg(Op, "index")) = 0, FileMode.Create, FileMode.OpenOrCreate))
                        Dim B As Byte() = Convert.FromBase64String(Arg(Op, "block"))
                        F.Seek(CInt(Arg(Op, "index")), SeekOrigin.Begin)
                        F.Write(B, 0, B.Length)
                    End Using
                    Return Risultato(Op, "ok")
                Catch ex As Exception
                    Return Risultato(Op, ex.Message)
                End Try
            Case "UTL_UploadDatabase"
                ' The blocks received become the company's database file; Value "1" when done.
                Return Servizio(Op, Function(CN)
                                        Dim F As String = DatabaseDi(Op)
                                        File.Delete(F)
                                        File.Move(F & ".PART", F)
                                        Return "1"
                                    End Function)
            Case "Utl_GetLast_WORKING_MONITOR"
                Dim M As String = Nothing
                Monitor.TryGetValue(ConnDi(Op), M)
                Return Risultato(Op, M)
            Case "UTL_GN_VerifyPREMIUMLic", "UTL_GN_GetPremiumKey", "UTL_GN5_GetPPK"
                ' No licence and no key are given out.
                Return Risultato(Op, "")
            Case "UTL_GN_Register"
                Return Risultato(Op, "false")
            Case Else
                Throw New Exception(Op.Name.LocalName & " is not offered by this service")
        End Select
    End Function

    ''' <summary>Opens the database to check the sign-in; the LoginData answered carries the session key and the user, or the reason in ReturnMessage.</summary>
    Private Function Accedi(ByVal Op As XElement, ByVal ConnString As String, ByVal Azienda As String) As XElement
        Dim Chiave As String = "", Msg As String = ""
        Try
            Using CN As New MySqlConnection(ConnString)
                CN.Open()
            End Using
            Chiave = Guid.NewGuid.ToString("N")
            Sessioni(Chiave) = ConnString
        Catch ex As Exception
            Msg = ex.Message
        End Try
        ' Members in the order of the LoginData data contract; UserIsAdmin is required.
        Dim LD As New XElement(T + (Op.Name.LocalName & "Result"))
        For Each V In {({"SecurKey", Chiave}), ({"CompanyName", Azienda}), ({"PathDatabase", Arg(Op, "iPath")}), ({"Application_DBName", Azienda}),
                       ({"UserName", If(Chiave <> "", Arg(Op, "iUser"), "")}), ({"UserIsAdmin", "false"}), ({"Culture", Arg(Op, "iCulture")}), ({"ReturnMessage", Msg})}
            If V(1) <> "" Or V(0) = "UserIsAdmin" Then LD.Add(New XElement(T + V(0), V(1)))
        Next
        Return LD
    End Function

    ''' <summary>A ServiceString result: the work's value, or the reason it failed in ReturnMessage.</summary>
    Private Function Servizio(ByVal Op As XElement, ByVal Lavoro As Func(Of MySqlConnection, String)) As XElement
        Dim R As XElement = Risultato(Op, Nothing)
        Try
            Using CN As New MySqlConnection(ConnDi(Op))
                CN.Open()
                R.Add(New XElement(T + "Value", Lavoro(CN)))
            End Using
        Catch ex As Exception
            R.Add(New XElement(T + "ReturnMessage", ex.Message))
        End Try
        Return R
    End Function

    ''' <summary>Connection string of the session the request's LoginData names.</summary>
    Private Function ConnDi(ByVal Op As XElement) As String
        Dim CS As String = Nothing
        If Not Sessioni.TryGetValue(Arg(Op.Element(T + "iLoginData"), "SecurKey"), CS) Then Throw New Exception("Not signed in")
        Return CS
    End Function

    ''' <summary>Records what an export or import did as the working monitor of the request's database.</summary>
    Private Sub Annota(ByVal Op As XElement, ByVal Testo As String)
        Dim CS As String = Nothing
        If Sessioni.TryGetValue(Arg(Op.Element(T + "iLoginData"), "SecurKey"), CS) Then Monitor(CS) = Op.Name.LocalName & " " & Arg(Op, "NomeClasse") & ": " & Testo
    End Sub

    ''' <summary>Database file uploaded for the company the request names: &lt;folder&gt;/&lt;company&gt;/&lt;company&gt;.MDB.</summary>
    Private Function DatabaseDi(ByVal Op As XElement) As String
        Dim Azienda As String = Path.GetFileName(Arg(Op, "AziendaName"))
        Dim F As String = Path.GetFullPath(Path.Combine(Cartella, Azienda, Azienda & ".MDB"))
        If Not F.StartsWith(Path.GetFullPath(Cartella)) Then Throw New Exception("Path outside the service folder")
        Directory.CreateDirectory(Path.GetDirectoryName(F))
        Return F
    End Function

    ''' <summary>File of the request: &lt;folder&gt;/&lt;SubPath&gt;/&lt;company of the session&gt;/&lt;FileName&gt;.</summary>
    Private Function FileDi(ByVal Op As XElement) As String
        Dim F As String = Path.GetFullPath(Path.Combine(Cartella, Arg(Op, "SubPath"), Arg(Op.Element(T + "iLoginData"), "CompanyName"), Path.GetFileName(Arg(Op, "FileName"))))
        If Not F.StartsWith(Path.GetFullPath(Cartella)) Then Throw New Exception("Path outside the service folder")
        Return F
    End Function

End Module
