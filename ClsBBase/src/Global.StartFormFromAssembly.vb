' Shared helpers for several jobs: filling list controls with fixed or database-driven choices,
' merging and extracting e-mail addresses, loading an add-in DLL from the application folder and
' calling into it, mapping language codes, describing the Windows version, and building data
' folder paths. The two assembly functions share one resolution sequence: the name gets an
' extension, Custom_Class.DLL may fall back to other DLLs, the DLL is loaded, and a class named
' after the file is created as iBF_AddInModule. The folder helpers all root under
' APPLICATION_DBPATH and create the folder before returning it.
Imports System.IO
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports ClsB_Base.DB
Imports ClsB_Base.Connection
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports System.Web.UI.WebControls

Partial Public Module [Global]

#Region "GBL_USERPROFILE"


    ''' <summary>
    ''' The list starts with a blank entry, and each protocol name serves as both text and value, so
    ''' code reading the selection must compare against these exact strings.
    ''' </summary>
    Public Sub SetComboBox_EmailSecurityProtocol(ByVal CB As Object)
        SetComboBox_AddValue(CB, "", "")
        SetComboBox_AddValue(CB, "SSL", "SSL")
        SetComboBox_AddValue(CB, "SSL 3.0", "SSL 3.0")
        SetComboBox_AddValue(CB, "TLS 1.0", "TLS 1.0")
        SetComboBox_AddValue(CB, "TLS 1.1", "TLS 1.1")
        SetComboBox_AddValue(CB, "TLS 1.2", "TLS 1.2")
        SetComboBox_AddValue(CB, "Aruba TLS 1.2", "Aruba TLS 1.2")
    End Sub


    ''' <summary>
    ''' The list is cleared and loaded from AN_PROFILO of AN_PROFILOUTENTI. The admin, user and
    ''' guest profiles are then appended if the table rows lack them, so they appear even when the
    ''' table is empty.
    ''' </summary>
    Public Sub SetComboBox_Profilo(ByVal CB As Object)

        CB.items.clear()
        SetComboBox_Table(CB, "AN_PROFILOUTENTI", "AN_PROFILO", "", False, False, Nothing, 0, Nothing, "", "", Nothing, True)
        Dim bAdmin As Boolean = False
        Dim bUser As Boolean = False
        Dim bGUest As Boolean = False
        Try
            For Each R In CB.Items
                Try
                    ' An item that is not a ListItem throws on this cast and is skipped by the
                    ' inner Catch, so it counts as none of the three profiles.
                    Dim Item As ListItem = R
                    If Item.Text = GBL_USERPROFILE_ADMIN Then bAdmin = True
                    If Item.Text = GBL_USERPROFILE_USER Then bUser = True
                    If Item.Text = GBL_USERPROFILE_GUEST Then bGUest = True
                Catch ex As Exception

                End Try
            Next
            ' Missing profiles are appended after the table rows, in admin, user, guest order.
            If bAdmin = False Then CB.Items.Add(GBL_USERPROFILE_ADMIN)
            If bUser = False Then CB.Items.Add(GBL_USERPROFILE_USER)
            If bGUest = False Then CB.Items.Add(GBL_USERPROFILE_GUEST)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Unlike SetComboBox_Profilo, the list is fixed rather than read from the database. It has no
    ''' user or guest entry, and each constant serves as both text and value.
    ''' </summary>
    Public Sub SetComboBox_Profilo_UserWeb(ByVal CB As Object)

        CB.items.clear()
        CB.Items.Add(New ListItem(GBL_USERPROFILE_ADMIN, GBL_USERPROFILE_ADMIN))
        CB.Items.Add(New ListItem(GBL_USERPROFILE_SELLER, GBL_USERPROFILE_SELLER))
        CB.Items.Add(New ListItem(GBL_USERPROFILE_CUSTOMER, GBL_USERPROFILE_CUSTOMER))

        CB.Items.Add(New ListItem(GBL_USERPROFILE_EMPLOYEE, GBL_USERPROFILE_EMPLOYEE))
    End Sub


#End Region
#Region " EMAIL Funzioni"




    Public Function MergeIndirizziEMail _
        (ByVal Lista1 As String, ByVal Lista2 As String, Optional ByVal bScartaIndPEC As Boolean = False) As String
        'semplice concatenamento del contenuto del campo memo
        'per impedire inserimento degli stessi indirizzi
        MergeIndirizziEMail = Lista2
        Dim n As Integer
        'inserimento indirizzi email su 20 colonne
        For n = 1 To 20
            Dim Ema As String
            ' Only positions 1 to 20 of Lista1 are read through CampoMemoRigaColonna with ";" as
            ' separator, so any address past the twentieth is ignored.
            Ema = CStr(Conv(CampoMemoRigaColonna(Lista1, 1, n, ";"), vbString, ""))
            ' Entries that fail ControllaEmail are blanked and skipped.
            If ControllaEmail(Ema) = False Then Ema = ""
            If Ema <> "" Then
                ' When the result is still empty, the first valid address goes in, unless it is a
                ' PEC address and bScartaIndPEC is set.
                If MergeIndirizziEMail = "" Then
                    If Not (bScartaIndPEC AndAlso ControllaEmail_IsPEC(Ema)) Then MergeIndirizziEMail = Ema
                Else
                    ' The duplicate test compares whole addresses between ";" separators, so an
                    ' address contained inside one already present is still added.
                    If InStr(Replace(";" & MergeIndirizziEMail & ";", " ", ""), ";" & Ema & ";") > 0 Then
                        'do not insert same mail address
                    Else
                        If bScartaIndPEC Then
                            If ControllaEmail_IsPEC(Ema) Then
                                Ema = ""
                            End If
                        End If
                        If Ema <> "" Then MergeIndirizziEMail = MergeIndirizziEMail & ";" & Ema
                    End If
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Nothing happens when FileInput does not exist. Otherwise every address found on every line
    ''' is collected in file order, duplicates included, and written to FileOutput in one call.
    ''' </summary>
    Public Sub GetListaIndirizziEMailFromTXT(ByVal FileInput As String, Optional ByVal FileOutput As String = "")
        If IOExist(FileInput) Then
            Dim Stream As System.IO.FileStream
            Dim Output As System.IO.StreamReader

            Stream = IOGetStream(FileInput, IOMode.Input, False)
            Output = New System.IO.StreamReader(Stream)

            Dim ColInd As New ArrayList
            ColInd.Clear()
            Dim Len1, Len2 As Long
            Do
                Dim Line As String
                Line = Output.ReadLine

                ' ReadLine gives Nothing only at end of file; an empty line comes back as "" and
                ' is processed like any other.
                If Line Is Nothing Then Exit Do

                Dim nCampo As Integer
                nCampo = 1
                Do
                    Dim Email As String

                    ' nCampo asks for the 1st, 2nd, … address on the same line. The first empty
                    ' result ends that line, and the count restarts at 1 for the next.
                    Email = GetEmailFromString(Line, nCampo)
                    If Email <> "" Then
                        ColInd.Add(Email)
                        nCampo = nCampo + 1
                    Else
                        Exit Do
                    End If
                Loop
            Loop
            Output.Close()
            Stream.Close()

            ' The list is written after both readers are closed; an input with no addresses still
            ' passes an empty list.
            IOWriteTextFile(FileOutput, ColInd, False, False)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Close is called late-bound on any object. An exception from an object without Close, or from
    ''' Close itself, is swallowed, so this call does not throw.
    ''' </summary>
    Public Sub CloseObject(ByVal Obj As Object)
        Try
            If Obj IsNot Nothing Then Obj.Close()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Failures show a message and return "" instead of throwing. A name counts as having an
    ''' extension when its last four characters hold a ".": "Foo" becomes "Foo.DLL", while "Foo.exe"
    ''' and "Foo.ab" stay unchanged.
    ''' </summary>
    Public Function StartFormFromAssembly(ByVal AssemblyName As String, ByVal FormName As String, Optional ByVal Parameters As String = "") As String
        If InStr(Right(AssemblyName, 4), ".") = 0 Then AssemblyName = AssemblyName & ".DLL"
        Dim AssemblyPath As String = GetAPPLICATION_PATH() & "\" & AssemblyName
        Dim [Assembly] As System.Reflection.Assembly

        'flessibilitŕ uso del pannello Chiamate
        If AssemblyName = "Custom_Class.DLL" Then
            ' Custom_Class.DLL falls back first to GEACustom_Class.DLL, then to DORLEZO_Class.DLL.
            ' If none of the three exists the function returns "" without any message.
            If IOExist(AssemblyPath) = False Then
                AssemblyName = "GEACustom_Class.DLL"
                AssemblyPath = APPLICATION_PATH & "\" & AssemblyName
            End If

            If IOExist(AssemblyPath) = False Then
                AssemblyName = "DORLEZO_Class.DLL"
                AssemblyPath = APPLICATION_PATH & "\" & AssemblyName
            End If

            If IOExist(AssemblyPath) = False Then
                'item assembly non previsto da aggiornamento
                Return ""
            End If

        End If

        Try
            [Assembly] = LoadAssembly(AssemblyPath)
            Dim ClassName As String = IOFileProperty_NameWithoutExt(AssemblyPath)
            If UCase(IOFileProperty_NameWithoutExt(AssemblyPath)) = "ALRINO" Then
                ClassName = "AlriNo.DRATAVIO_AlriNo"
            Else
                ClassName = ClassName & "." & ClassName
            End If
            ' GetType returns Nothing for an unknown class, and CreateInstance then throws. A
            ' class that does not implement iBF_AddInModule fails the cast. Both cases end in the
            ' Catch below.
            Dim [CType] As Type = [Assembly].GetType(ClassName)
            Dim AddInModule As iBF_AddInModule = Activator.CreateInstance([CType])
            Return Conv(AddInModule.StartForm(FormName, Parameters, Nothing), vbString, "")

        Catch ex As Exception
            'A questo punto ALRINO e LICMANAGER non esistono piů
            If UCase(APPLICATION_NAME_VERSION) = "START" Then
                ' In the START edition any failure shows the "not available" message in place of
                ' the generic one.
                Messaggio("Funzione non disponibile nella versione START", "", True, False, False)
                Return ""
            End If

            ' The generic message includes the DLL path, pointing to an outdated file as a
            ' possible cause.
            Messaggio("Operazione non consentita in questo contesto" & vbCrLf & AssemblyPath & " potrebbe non essere aggiornato.", "", True, False, False)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Uses the same name resolution, fallback and error handling as StartFormFromAssembly, but
    ''' calls DoSomething with ActionName and ActionObject. The path here is built only from
    ''' APPLICATION_PATH.
    ''' </summary>
    Public Function DoSomethingFromAssembly(ByVal AssemblyName As String, ByVal ActionName As String, Optional ByVal ActionObject As Object = Nothing) As String
        If InStr(Right(AssemblyName, 4), ".") = 0 Then AssemblyName = AssemblyName & ".DLL"
        Dim AssemblyPath As String = APPLICATION_PATH & "\" & AssemblyName
        Dim [Assembly] As System.Reflection.Assembly

        'flessibilitŕ uso del pannello Chiamate
        If AssemblyName = "Custom_Class.DLL" Then
            If IOExist(AssemblyPath) = False Then
                AssemblyName = "GEACustom_Class.DLL"
                AssemblyPath = APPLICATION_PATH & "\" & AssemblyName
            End If

            If IOExist(AssemblyPath) = False Then
                AssemblyName = "DORLEZO_Class.DLL"
                AssemblyPath = APPLICATION_PATH & "\" & AssemblyName
            End If

            If IOExist(AssemblyPath) = False Then
                'item assembly non previsto da aggiornamento
                Return ""
            End If

        End If

        Try
            [Assembly] = LoadAssembly(AssemblyPath)
            Dim ClassName As String = IOFileProperty_NameWithoutExt(AssemblyPath)
            ' Unlike StartFormFromAssembly, there is no ALRINO special case here.
            ClassName = ClassName & "." & ClassName
            Dim [CType] As Type = [Assembly].GetType(ClassName)
            Dim AddInModule As iBF_AddInModule = Activator.CreateInstance([CType])
            Return Conv(AddInModule.DoSomething(ActionName, ActionObject, Nothing), vbString, "")

        Catch ex As Exception
            'A questo punto ALRINO e LICMANAGER non esistono piů
            If UCase(APPLICATION_NAME_VERSION) = "START" Then
                Messaggio("Funzione non disponibile nella versione START", "", True, False, False)
                Return ""
            End If

            Messaggio("Operazione non consentita in questo contesto" & vbCrLf & AssemblyPath & " potrebbe non essere aggiornato.", "", True, False, False)
            Return ""
        End Try
    End Function


#Region "Language"
    ''' <summary>
    ''' The input is matched after UCase, so "es" and "ES" both give Spanish. Anything not listed,
    ''' such as "EN" or "PT", falls to English.
    ''' </summary>
    Public Function Conv_StringLanguage2GlobalLanguage _
        (ByVal StringLanguage As String) As GlobalLanguage
        Select Case UCase(StringLanguage)
            Case "I", "ITA", "IT", "ITALIAN", "ITALIANO"
                Return GlobalLanguage.Italian
            Case "F", "FRA", "FR", "FRANCAIS", "FRANÇAIS", "FRANCH"
                Return GlobalLanguage.Franch
            Case "D", "DEU", "DE", "DEUTSCH", "GERMAN"
                Return GlobalLanguage.German
            Case "S", "ESP", "SP", "ES", "ESPANOL", "ESPAÑOL", "SPANISH"
                Return GlobalLanguage.Spanish
            Case "P", "POR", "PORTUGUÊS", "PORTUGUESE"
                Return GlobalLanguage.Portuguese
            Case "GR", "GRE", "GREEK"
                Return GlobalLanguage.Greek
            Case Else
                Return GlobalLanguage.English
        End Select
    End Function

#End Region

#Region "Windows Version"
    ''' <summary>
    ''' The result starts from My.Computer.Info name and version. When the registry holds a
    ''' ProductName it becomes "ProductName (CurrentVersion) (ReleaseID)", plus the build in
    ''' brackets when AncheBuild is set. Any exception returns whatever text was built so far,
    ''' possibly "".
    ''' </summary>
    Public Function GetWindowsVersion(ByVal AncheBuild As Boolean) As String
        Dim Msg As String = ""

        Try

            Dim ver As String = UCase(Conv(System.Environment.OSVersion.ToString(), vbString, ""))
            Dim CSDVersion As String = UCase(Conv(System.Environment.OSVersion.VersionString, vbString, ""))
            Dim Name As String = UCase(Conv(My.Computer.Info.OSFullName, vbString, ""))
            Dim Version As String = UCase(Conv(My.Computer.Info.OSVersion, vbString, ""))
            Dim Platform As String = UCase(Conv(My.Computer.Info.OSPlatform, vbString, ""))

            Msg = Name & " (" & Version & ")"

            Dim regKey As String
            Dim CurrentVersion, ProductName, ReleaseID, BuildLabEx As String
            regKey = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion"
            ' Registry.GetValue with a default of Nothing yields Nothing for a missing key or
            ' value. Each such value then goes through Conv with an empty default, so e.g. a
            ' missing ReleaseID gives "X (6.3) ()".
            CurrentVersion = My.Computer.Registry.GetValue(regKey, "CurrentVersion", Nothing)
            ProductName = My.Computer.Registry.GetValue(regKey, "ProductName", Nothing)
            ReleaseID = My.Computer.Registry.GetValue(regKey, "ReleaseID", Nothing)
            BuildLabEx = My.Computer.Registry.GetValue(regKey, "BuildLabEx", Nothing)
            'delivered as reg_sz

            If Conv(ProductName, vbString, "") <> "" Then
                Msg = Conv(ProductName, vbString, "") + " (" + Conv(CurrentVersion, vbString, "") + ") (" + Conv(ReleaseID, vbString, "") + ")"

                If AncheBuild Then
                    Msg = Msg + " (" + Conv(BuildLabEx, vbString, "") + ")"
                End If


            End If
        Catch ex As Exception

        End Try
        Return Msg
    End Function
#End Region

#Region "Cartelle Archivio"


    ''' <summary>
    ''' Gives APPLICATION_DBPATH\Archivio, or Archivio\SUBFOLDER when SUBFOLDER is non-empty, e.g.
    ''' "Fatture" gives "…\Archivio\Fatture". IOPathCreate runs on every call, so the caller always
    ''' gets a folder ready to write to.
    ''' </summary>
    Public Function GetPath_Archivio(Optional ByVal SUBFOLDER As String = "") As String
        Dim Path As String
        Path = APPLICATION_DBPATH & "\Archivio"

        If Conv(SUBFOLDER, vbString, "") <> "" Then Path = Path + "\" + Conv(SUBFOLDER, vbString, "")
        IOPathCreate(Path)
        Return Path
    End Function

    ''' <summary>
    ''' Same pattern as GetPath_Archivio, rooted at the Log folder.
    ''' </summary>
    Public Function GetPath_Log(Optional ByVal SUBFOLDER As String = "") As String
        'Path FOLDER principale di registrazione LOG di sistema
        Dim Path As String
        Path = APPLICATION_DBPATH & "\Log"
        If Conv(SUBFOLDER, vbString, "") <> "" Then Path = Path + "\" + Conv(SUBFOLDER, vbString, "")

        IOPathCreate(Path)
        Return Path
    End Function

    ''' <summary>
    ''' Same pattern, rooted at the Export folder.
    ''' </summary>
    Public Function GetPath_Export(Optional ByVal SUBFOLDER As String = "") As String
        Dim Path As String
        Path = APPLICATION_DBPATH & "\Export"

        If Conv(SUBFOLDER, vbString, "") <> "" Then Path = Path + "\" + Conv(SUBFOLDER, vbString, "")
        IOPathCreate(Path)
        Return Path
    End Function

    ''' <summary>
    ''' Same pattern, rooted at the Temp folder under APPLICATION_DBPATH rather than the system temp
    ''' folder.
    ''' </summary>
    Public Function GetPath_Temp(Optional ByVal SUBFOLDER As String = "") As String
        Dim Path As String
        Path = APPLICATION_DBPATH & "\Temp"

        If Conv(SUBFOLDER, vbString, "") <> "" Then Path = Path + "\" + Conv(SUBFOLDER, vbString, "")
        IOPathCreate(Path)
        Return Path
    End Function

#End Region


End Module
