' Collects file, folder, settings, web-transfer and format-conversion helpers, and most of them
' report failure as False, an empty or Nothing result, or a numeric code instead of throwing.
' Settings live in the shared XMLConfSet_Array: XMLDeserialize fills it from an XML file,
' XMLConfSet_Element reads entries from it (falling back to AppSettings) or appends new ones, and
' XMLSerialize writes it back, so a load is expected before reads and appends, and a save after
' them. Readers and writers open files through IOGetStream, which creates missing folders for
' output and truncates unless appending. Folder copy and synchronisation walk trees with
' DirectoryInfo and build destination paths by replacing the source folder text, handing each file
' to IOFileCopy and each removal to IOKill or IOPathDelete. Web helpers either fetch with
' WebClient or push a file into the current HttpContext response, and conversion helpers launch
' external executables and read back what they write.
Imports System.IO 'Serve per StreamWriter , StreamReader , FileStream
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports System.Diagnostics
Imports System.Net
Imports System.Xml
Imports System.Text
Imports System.Web

Public Module IO
    'verificato

    Public XMLConfSet_Array() As XMLConfSet
    ''' <summary>
    ''' Shared position in XMLConfSet_Array: -1 means nothing appended yet, Output calls
    ''' pre-increment it before growing the array, and Input lookups reuse it as their loop counter,
    ''' leaving it at the matched slot or one past the last slot.
    ''' </summary>
    Public XMLConfSet_Index As Integer = -1
    ''' <summary>
    ''' Input copies a stored value into FieldObject and Output appends FieldObject's value as a new
    ''' entry. FieldObject must not be Nothing, because its runtime type is read in both modes; a
    ''' Nothing value raises inside the Try and the function returns 1.
    ''' </summary>
    Public Function XMLConfSet_Element(ByVal TIPO As GlobalIOMode, ByVal FIELDNAME As String, ByRef FieldObject As Object) As Integer
        Try
            ' With no array loaded only Input goes on, since it can still reach AppSettings;
            ' Output, or any other mode, returns the default 0 without storing anything.
            If XMLConfSet_Array Is Nothing And TIPO <> GlobalIOMode.Input Then Exit Function
            Dim Ris As XMLConfSet
            '*****************************
            If TIPO = GlobalIOMode.Input Then
                ' Starts from a fresh record so that, when neither the array nor AppSettings has
                ' the name, the name check further down fails and FieldObject stays untouched.
                Ris = New XMLConfSet
                '****************************
                If XMLConfSet_Array IsNot Nothing Then
                    ' Linear scan with a case-insensitive name match; the first match wins, so
                    ' later duplicates of the same name are never read.
                    Dim UpperBound As Integer = UBound(XMLConfSet_Array)
                    XMLConfSet_Index = 0
                    Do While XMLConfSet_Index <= UpperBound
                        If UCase(XMLConfSet_Array(XMLConfSet_Index).FieldName) = UCase(FIELDNAME) Then
                            Ris = XMLConfSet_Array(XMLConfSet_Index)
                            Exit Do
                        End If
                        XMLConfSet_Index = XMLConfSet_Index + 1
                    Loop
                End If
                '****************************
                If UCase(Ris.FieldName) <> UCase(FIELDNAME) Then
                    ' Fallback to the application's appSettings section, used only when the shared
                    ' array has no entry with this name.
                    Dim oRet As Object = Nothing
                    oRet = System.Configuration.ConfigurationManager.AppSettings.Item(FIELDNAME)
                    If oRet IsNot Nothing Then
                        ' Stored upper-cased so the comparison that follows passes for the
                        ' AppSettings value too.
                        Ris.FieldName = UCase(FIELDNAME)
                        Ris.Fieldvalue = oRet
                    End If
                End If
                '***************
                If UCase(Ris.FieldName) = UCase(FIELDNAME) Then
                    ' The conversion is chosen from the type of the value FieldObject already
                    ' holds, so callers preset it: a Color variable holding any colour receives
                    ' Color.FromName("Red") for a stored "Red", while any other type is simply
                    ' replaced by the stored object.
                    Select Case FieldObject.GetType.ToString
                        Case "System.Drawing.Color"
                            FieldObject = System.Drawing.Color.FromName(Ris.Fieldvalue)
                        Case Else
                            FieldObject = Ris.Fieldvalue
                    End Select
                    ' Found values leave with the default 0, and a missing name also reaches the
                    ' final Return 0, so the code does not tell found from not found; only a
                    ' change in FieldObject does.
                    Exit Function
                End If
            ElseIf TIPO = GlobalIOMode.Output Then
                ' Appending grows the array by one slot per call; after XMLDeserialize or
                ' XMLSerialize has made a one-slot array with the index still at -1, the first
                ' Output moves to 0 and fills that existing slot instead of adding a second one.
                XMLConfSet_Index = XMLConfSet_Index + 1
                ReDim Preserve XMLConfSet_Array(XMLConfSet_Index)
                Ris.FieldName = FIELDNAME
                Select Case FieldObject.GetType.ToString
                    Case "System.Drawing.Color"
                        ' Color.ToString gives text such as "Color [Red]"; removing the wrapper
                        ' leaves "Red", which is the form the Input branch hands to
                        ' Color.FromName.
                        Dim sTemp As String = FieldObject.ToString
                        sTemp = Replace(sTemp, "Color [", "")
                        sTemp = Replace(sTemp, "]", "")
                        Ris.Fieldvalue = sTemp
                    Case Else
                        Ris.Fieldvalue = FieldObject
                End Select
                XMLConfSet_Array(XMLConfSet_Index) = Ris
            End If
            '*****************************
            Return 0
            '******************************
        Catch ex As Exception
            ' Any exception, including a Nothing FieldObject, becomes 1; the caller gets no
            ' detail.
            Return 1
        End Try
    End Function
#Region "Xls"
#Region "Xml"
    ''' <summary>
    ''' Reads an XmlSerializer file into oXML, or into the shared settings array when oXML is
    ''' omitted, and returns True only when the stream opened and deserialisation succeeded.
    ''' </summary>
    Public Function XMLDeserialize(ByVal FileName As String, Optional ByRef oXML() As XMLConfSet = Nothing) As Boolean

        ' A missing file resets the shared array to one empty slot and also points oXML at it,
        ' even when the caller passed its own array, then logs and returns False.
        If IOExist(FileName) = False Then
            ReDim XMLConfSet_Array(0)
            oXML = XMLConfSet_Array
            Dim log1 As Log
            log1 = New Log("Global.XMLDeserialize : " & FileName & ", " & Traduci("File non trovato"), Log.LogType.LTInfo)
            Return False
        End If
        '*******************
        Dim bDefault As Boolean = False
        ' With no target given, a one-slot shared array supplies the type XMLConfSet() to the
        ' serializer, and bDefault records that the result must be copied back into the shared
        ' array.
        If oXML Is Nothing Then
            ReDim XMLConfSet_Array(0)
            oXML = XMLConfSet_Array
            bDefault = True
        End If
        '*********************************************
        Dim oS As FileStream = Nothing
        Dim expI As Exception = Nothing
        '*********************************************
        Dim iTest As Integer = 0
' Retry loop driven by GoTo: each failed open waits and jumps back here, and the tenth pass
' reports the last exception without trying again, so at most nine opens are attempted.
Re_Igs:
        iTest = iTest + 1
        If iTest = 10 Then
            Dim sMsgerr1 As String = "Global.XMLDeserialize : Fallita IOGetStream " & FileName
            '**********************************
            Dim oErrore As New Errore
            oErrore.UnExpectedError(ErrInt.NoConfSetting, sMsgerr1, expI, True)
            Return False
            '**********************************
        Else
            Try
                ' IOGetStream returns Nothing instead of throwing when the file is absent, so that
                ' case skips the retries and is handled by the Nothing check below.
                oS = IOGetStream(FileName, IOMode.Input)
                Dim log As Log
                log = New Log("Global.XMLDeserialize : IOGetStream su " & FileName & " eseguito al " & iTest & "' tentativo.")
            Catch Eccex As Exception
                Wait(1)
                expI = Eccex
                GoTo Re_Igs
            End Try
        End If
        '*********************************************
        If oS Is Nothing Then
            Dim log As Log
            log = New Log("Global.XMLDeserialize : Non caricato Stream di " & FileName)
            XMLDeserialize = False
        Else
            '**************
            Dim x As New System.Xml.Serialization.XmlSerializer(oXML.GetType)
            Try
                oXML = x.Deserialize(oS)
            Catch ecc As Exception
                ' The stream is closed here before reporting, because the Finally block does
                ' nothing.
                oS.Close()
                Dim sMsgerr1 As String = "Global.XMLDeserialize : Fallita Deserialize " & FileName
                '**********************************
                Dim oErrore As New Errore
                oErrore.UnExpectedError(ErrInt.NoConfSetting, sMsgerr1, ecc, True)
                Return False
                '**********************************
            Finally
                '************************
            End Try
            oS.Close()
            ' Only the default path writes back to shared state; a caller-supplied array is
            ' returned through the ByRef parameter alone.
            If bDefault = True Then
                XMLConfSet_Array = oXML
            End If
            '**************
            XMLDeserialize = True
        End If
    End Function
    ''' <summary>
    ''' Writes oXML, or the shared settings array when oXML is omitted, as XML; on failure the error
    ''' is logged and shown as a message rather than thrown.
    ''' </summary>
    Public Sub XMLSerialize(ByVal FileName As String, Optional ByVal oXML As Object = Nothing)
        If oXML Is Nothing Then
            ' Guarantees a non-Nothing array so the serializer has a type; with nothing loaded, a
            ' single empty entry is written.
            If XMLConfSet_Array Is Nothing Then ReDim XMLConfSet_Array(0)
            oXML = XMLConfSet_Array
        End If
        '********************
        Dim oS As FileStream = Nothing
        Try
            ' Output mode creates the folder and truncates an existing file, so a failed Serialize
            ' can leave a partly written file.
            oS = IOGetStream(FileName, IOMode.Output)
            If oS Is Nothing Then Exit Sub
            '************
            Dim y As New System.Xml.Serialization.XmlSerializer(oXML.GetType)
            y.Serialize(oS, oXML)
            oS.Close()
        Catch ex As Exception
            If oS IsNot Nothing Then oS.Close()
            Dim sMsgerr2 As String = "Impostazioni non salvate. Verificare i permessi di scrittura su " & FileName
            '**********************************
            Dim oErrore As New Errore
            oErrore.UnExpectedError(ErrInt.NoConfSetting, sMsgerr2)
            '**********************************
            Messaggio(sMsgerr2, "", True)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' The result starts as True and becomes False only when the file's read-only attribute is set;
    ''' exceptions are swallowed and leave True.
    ''' </summary>
    Public Function IOIsWriteable(ByVal filename As String) As Boolean
        '************
        ' test the file attributes         
        ' this is all that is requared    
        ' for a file to be read only     
        '        
        'While those methods are true, you will still get access denied
        '*******
        IOIsWriteable = True
        Try
            Dim fileProperties As String
            fileProperties = IOFileProperty_Path(filename)
            Dim fi As New System.IO.FileInfo(filename)
            If fi.IsReadOnly Then Return False
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Removes * ? " &lt; &gt; and | but keeps \, / and :, so full paths keep their separators; for
    ''' example "re*p?ort.txt" becomes "report.txt".
    ''' </summary>
    Public Function IOValidName(ByVal NameInput As String) As String
        NameInput = NameInput.Replace("*", "")
        NameInput = NameInput.Replace("?", "")
        NameInput = NameInput.Replace("""", "")
        NameInput = NameInput.Replace("<", "")
        NameInput = NameInput.Replace(">", "")
        NameInput = NameInput.Replace("|", "")
        Return NameInput
    End Function
    ''' <summary>
    ''' The destination folder is created first, so copying into a folder that does not exist yet
    ''' succeeds; any copy error, including an existing target when Overwrite is False, gives False.
    ''' </summary>
    Public Function IOFileCopy(ByVal FileNameSource As String, ByVal FileNameDestination As String, Optional ByVal Overwrite As Boolean = True) As Boolean
        Dim PathDest As String = IOFileProperty_Path(FileNameDestination) 'prendo il path completo da filename
        IOPathCreate(PathDest) 'creo il path se non esiste
        '**************
        Dim fi As System.IO.FileInfo
        fi = New System.IO.FileInfo(FileNameSource)
        Try
            fi.CopyTo(FileNameDestination, Overwrite)
            IOFileCopy = True
        Catch ex As Exception
            IOFileCopy = False
        End Try
    End Function
    ''' <summary>
    ''' Copies every file in CartellaOrig matching BloccoNomi to CartellaDest, keeping names; a bare
    ''' extension such as "txt" becomes "*.txt" inside IOGetFileList.
    ''' </summary>
    Public Sub IOFileCopy_Multipli(ByVal CartellaOrig As String, ByVal CartellaDest As String, ByVal BloccoNomi As String)
        Try
            Dim sTempV() As String
            sTempV = IOGetFileList(CartellaOrig, BloccoNomi)
            If sTempV Is Nothing Then Exit Sub
            '*************
            Dim Cnt As Integer
            For Cnt = 0 To UBound(sTempV)
                Dim ToCopy1 As String = sTempV(Cnt)
                Dim ToCopy2 As String = sTempV(Cnt)
                ' The destination is made by text replacement, so CartellaOrig must be written
                ' exactly as it appears in the full names that IOGetFileList returns, including
                ' case.
                ToCopy2 = ToCopy2.Replace(CartellaOrig, CartellaDest)
                ' The result of each copy is ignored, so one failing file does not stop the rest.
                IOFileCopy(ToCopy1, ToCopy2)
            Next
        Catch ex As Exception
            Dim xxxx As String = ""
        End Try
        '***************************************************
    End Sub
    ''' <summary>
    ''' Moves the file after creating the destination folder; MoveTo does not overwrite, so an
    ''' existing target makes the result False.
    ''' </summary>
    Public Function IOFileRename(ByVal FileNameSource As String, ByVal FileNameDestination As String) As Boolean
        Dim PathDest As String = IOFileProperty_Path(FileNameDestination) 'prendo il path completo da filename
        IOPathCreate(PathDest) 'creo il path se non esiste
        '**************
        Dim fi As System.IO.FileInfo
        fi = New System.IO.FileInfo(FileNameSource)
        Try
            fi.MoveTo(FileNameDestination)
            IOFileRename = True
        Catch ex As Exception
            IOFileRename = False
        End Try
    End Function
    ' The WPF box stands apart, so that IOKill runs where WPF is missing.
    Private Function IOKill_Conferma(ByVal sMsg As String) As Object
        ' The default button is the second one, so pressing Enter answers No.
        Return Wpf_MessageBox(sMsg, Traduci("Elimina files"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2)
    End Function
    ''' <summary>
    ''' Returns 0 when the call ends normally, whether or not anything was deleted, and 101 on any
    ''' exception. A name containing "*" is treated as a wildcard delete and may prompt; plain names
    ''' are deleted without a prompt.
    ''' </summary>
    Public Function IOKill(ByVal FileName As String, Optional ByVal ChiediConfermaDeleteMoltiFiles As Boolean = True, Optional ByVal SpostaNelCestino As Boolean = False) As Long
        Try
            If InStr(FileName, "*") > 0 Then 'deve ' deletare più files
                Dim bKill As Boolean = True
                If ChiediConfermaDeleteMoltiFiles = True Then
                    ' Web projects never prompt, so a wildcard delete there runs unconfirmed even
                    ' when confirmation is requested.
                    If IsWebProject() Then
                    Else
                        Dim sMsg As String
                        sMsg = Traduci("Stanno per essere eliminati i files") & " " & FileName & vbCrLf
                        If Not SpostaNelCestino Then
                            sMsg = sMsg & Traduci("Dopo la cancellazione non saranno disponibili neppure nel Cestino di Windows") & vbCrLf
                        End If
                        sMsg = sMsg & Traduci("Si vuole procedere ?") & vbCrLf
                        If IOKill_Conferma(sMsg) = System.Windows.Forms.DialogResult.No Then bKill = False
                    End If
                End If
                If bKill Then
                    If SpostaNelCestino Then
                        '******************
                        'deve ' deletare più files
                        Dim sPath, sFile As String
                        sFile = FileName
                        ' Strips everything up to each backslash in turn to keep the last segment:
                        ' "C:\tmp\*.log" leaves sFile "*.log", and the Replace below leaves sPath
                        ' "C:\tmp".
                        Do
                            Dim Index1 As Integer = InStr(sFile, "\")
                            If Index1 = 0 Then Exit Do
                            sFile = Mid(sFile, Index1 + 1)
                        Loop
                        sPath = FileName
                        sPath = sPath.Replace("\" & sFile, "")
                        Dim oList As Collection = IOGetFileListC(sPath, sFile)
                        Dim sFileX As Object
                        For Each sFileX In oList
                            ' Each match goes to the Recycle Bin one by one, showing only error
                            ' dialogs.
                            My.Computer.FileSystem.DeleteFile(sFileX, FileIO.UIOption.OnlyErrorDialogs, _
                                     FileIO.RecycleOption.SendToRecycleBin)
                        Next
                    Else
                        ' Kill accepts the wildcard itself and removes every match permanently.
                        Kill(FileName)
                    End If
                Else
                    ' A declined prompt leaves through here with the default 0, the same value as
                    ' a successful delete.
                    Exit Function
                End If

            Else
                ' A missing single file is not an error: nothing happens and 0 is returned.
                If IOExist(FileName) Then 'lascio un file
                    If SpostaNelCestino Then
                        My.Computer.FileSystem.DeleteFile(FileName, FileIO.UIOption.OnlyErrorDialogs,
                                 FileIO.RecycleOption.SendToRecycleBin)
                    Else
                        Kill(FileName)
                    End If
                End If
            End If
            Return 0
        Catch ex As Exception
            Return 101
        End Try
    End Function
    ''' <summary>
    ''' Allocates exactly Length bytes and fills them with ReadByte from the stream's current
    ''' position, so the stream is expected to be at position 0; an empty stream gives an empty
    ''' array, and a stream that cannot be read gives an array of zeros.
    ''' </summary>
    Public Function IOGetBufferFromStream(ByVal Stream As System.IO.FileStream) As Byte()
        Dim T() As Byte
        Dim Cnt As Long
        ReDim T(Stream.Length - 1)
        If Stream.CanRead Then
            For Cnt = 0 To Stream.Length - 1
                T(Cnt) = Stream.ReadByte
            Next
        End If
        Return T
    End Function
    Public IOPath_FindLastFileModified_ElencoFile() As String
    ''' <summary>
    ''' Returns the full path of the newest matching file by last-write time under Folder, recursing
    ''' into subfolders. LastDate is ByRef and carries the running maximum through the recursion,
    ''' starting at 1/1/1990, so files written before that date never win; ElencoFile, when passed
    ''' non-Nothing, receives every matching path.
    ''' </summary>
    Public Function IOPath_FindLastFileModified(ByVal Folder As String, Optional ByVal FileName As String = "*.*", Optional ByVal FindInSubFolder As Boolean = True, Optional ByRef LastDate As DateTime = #1/1/1990#, Optional ByRef ElencoFile() As String = Nothing, Optional ByVal bIsSubFolder As Boolean = False) As String
        IOPath_FindLastFileModified = ""
        Dim nuovofile As String = ""
        Dim LastFile As String = ""
        Dim dDate As DateTime
        If bIsSubFolder = False Then ReDim Preserve IOPath_FindLastFileModified_ElencoFile(0)
        '***********************
        Dim Nome As String = Dir(Folder & "\" & FileName)
        Do
            If Nome = "" Then Exit Do
            '*******
            nuovofile = Folder & "\" & Nome
            If ElencoFile IsNot Nothing Then
                Dim vbound As Integer = UBound(ElencoFile) + 1
                ReDim Preserve ElencoFile(vbound)
                ElencoFile(vbound) = nuovofile
            End If
            '******
            dDate = IOFileProperty_DateLastWrite(Conv(nuovofile, VariantType.String, ""))
            ' Strictly greater, so on equal times the first file found stays the answer.
            If dDate > LastDate Then
                LastDate = dDate
                LastFile = nuovofile
            End If
            '************
            Nome = Dir()
            IOPath_FindLastFileModified = True
        Loop
        '*****************************************************************************************
        If FindInSubFolder Then
            Dim FolderTrovato As String = ""
            Dim Collection1 As New Collection
            ClearCollection(Collection1)
            Collection1 = IOGetDirListC(Folder)
            For Each FolderTrovato In Collection1
                Dim sTemp1 As String = ""
                ' A subfolder returns a path only when it holds something newer than the running
                ' LastDate: a root file written in 2020 and a subfolder file written in 2021 make
                ' the subfolder's path the result.
                sTemp1 = IOPath_FindLastFileModified(FolderTrovato, FileName, True, LastDate, ElencoFile, True)
                If sTemp1 <> "" Then
                    LastFile = sTemp1
                End If
            Next
        End If
        Return LastFile

    End Function
    ''' <summary>
    ''' Appends each match as a full path followed by CRLF to ListFindFolder and returns True when
    ''' any match exists at any depth; with none, the function keeps its default False.
    ''' </summary>
    Public Function IOFileFindInFolder(ByVal Folder As String, ByVal FileName As String, Optional ByRef ListFindFolder As String = "", Optional ByVal FindInSubFolder As Boolean = True) As Boolean
        Dim trovato As String = ""
        '***********************
        Dim Nome As String = Dir(Folder & "\" & FileName)
        Do
            If Nome = "" Then Exit Do
            ListFindFolder = ListFindFolder & Folder & "\" & Nome & vbCrLf
            Nome = Dir()
            IOFileFindInFolder = True
        Loop
        '*****************************************************************************************
        If FindInSubFolder Then
            Dim FolderTrovato As String = ""
            Dim Collection1 As New Collection
            ClearCollection(Collection1)
            Collection1 = IOGetDirListC(Folder)
            For Each FolderTrovato In Collection1
                ' The recursive call leaves FindInSubFolder at its default True, so every nested
                ' level is searched.
                If IOFileFindInFolder(FolderTrovato, FileName, ListFindFolder) Then IOFileFindInFolder = True
            Next
        End If
    End Function
    ''' <summary>
    ''' Mode 1 opens an existing file read-only and returns Nothing when it is missing; mode 2
    ''' creates the folder, then appends or creates and truncates; any other mode returns Nothing.
    ''' The caller owns the returned stream and must close it.
    ''' </summary>
    Public Function IOGetStream(ByVal FileName As String, Optional ByVal TIPO As IOMode = 1, Optional ByVal bAPPEND As Boolean = False) As System.IO.FileStream
        'tipo manda il file in letura
        '******
        'Iomode.input = 1
        'Iomode.output = 2
        '******
        'ATTENZIONE : per creare un FileStream in WRITE ,
        'IL FILE DEVE gia' ESSERE STATO CREATO!!!!!
        '******
        IOGetStream = Nothing
        Select Case UCase(TIPO)
            Case 1 'input
                If IOExist(FileName) = False Then Return Nothing 'il file deve esistere
                IOGetStream = New System.IO.FileStream(FileName, FileMode.Open, FileAccess.Read)
            Case 2 'ouput
                IOPathCreate(IOFileProperty_Path(FileName))  'crea il path del file nel caso non esista
                If bAPPEND Then
                    IOGetStream = New System.IO.FileStream(FileName, System.IO.FileMode.Append)
                Else
                    IOGetStream = New System.IO.FileStream(FileName, System.IO.FileMode.Create)
                End If
        End Select
    End Function
    Public Function IOExist(ByVal FileName As String) As Boolean
        ' An empty or Nothing name counts as not existing.
        If Conv(FileName, VariantType.String, "") = "" Then
            IOExist = False
        Else
            ' A leading dot resolves the name against APPLICATION_PATH: ".\conf.xml" becomes
            ' APPLICATION_PATH & "\conf.xml", and "..\a" becomes APPLICATION_PATH & "\" & "..\a".
            ' The resolved name is used only for this check, so callers that then open FileName
            ' use their own unresolved text.
            If Mid(FileName, 1, 1) = "." Then
                If Mid(FileName, 2, 1) = "." Then
                    FileName = APPLICATION_PATH & Mid(FileName, 3, 1) & FileName
                Else
                    FileName = APPLICATION_PATH & Mid(FileName, 2)
                End If
            End If
            '*************************
            GBL_WORKING_MONITOR = GBL_WORKING_MONITOR & "IOExist - " & FileName & vbCrLf
            Try
                Dim fi As System.IO.FileInfo
                fi = New System.IO.FileInfo(FileName)
                If fi.Exists Then
                    Return True
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function
    ''' <summary>
    ''' Empty names give False; the DirectoryInfo constructor is not inside a Try, so a path with
    ''' invalid characters throws to the caller.
    ''' </summary>
    Public Function IOPathExist(ByVal PathName As String) As Boolean
        If Conv(PathName, VariantType.String, "") = "" Then
            Return False
        Else
            Dim di1 As System.IO.DirectoryInfo
            di1 = New System.IO.DirectoryInfo(PathName)
            If di1.Exists Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Copies the URL's bytes one at a time into FileName, which IOGetStream creates, or truncates
    ''' if it already exists, along with its folder; returns False on any failure, leaving whatever
    ''' was written so far.
    ''' </summary>
    Public Function IOCopyFileFromWeb(ByVal URL As String, ByVal FileName As String) As Boolean
        Try
            Dim WC As New WebClient
            Dim otream As Stream = WC.OpenRead(URL)
            Dim oBinRead As New BinaryReader(otream)
            Dim oImage As System.IO.FileStream = IOGetStream(FileName, IOMode.Output)
            Dim oBinwrite As New BinaryWriter(oImage)
            Do
                Try
                    ' The end of the stream ends the copy; other errors close the file and fail it.
                    Dim inByte As Byte = oBinRead.ReadByte
                    oBinwrite.Write(inByte)
                Catch ecc As EndOfStreamException
                    Exit Do
                Catch
                    oBinwrite.Close()
                    Throw
                End Try
            Loop
            '*****************
            oBinRead.Close()
            otream.Close()
            oBinwrite.Close()
            oImage.Close()
            '*************************
            IOCopyFileFromWeb = True
        Catch ex As Exception
            IOCopyFileFromWeb = False
        End Try
    End Function
    ''' <summary>
    ''' Starts with a one-element array holding 0, so a failed or empty download returns that single
    ''' zero byte; otherwise bytes overwrite from index 0 and the array grows by one slot per byte.
    ''' </summary>
    Public Function IOReadFileFromWeb_ArrayList(ByVal URL As String) As Byte()
        Dim oByteArray(0) As Byte
        Try
            Dim WC As New WebClient
            Dim otream As Stream = WC.OpenRead(URL)
            Dim oBinRead As New BinaryReader(otream)
            Dim counter As Integer = -1
            Do
                Try
                    Dim inByte As Byte = oBinRead.ReadByte
                    counter = counter + 1
                    ReDim Preserve oByteArray(counter)
                    oByteArray(counter) = inByte
                Catch ecc As Exception
                    Exit Do
                End Try
            Loop
            '*****************
            oBinRead.Close()
            otream.Close()
            '*************************
        Catch ex As Exception
        End Try
        '****************
        Return oByteArray
        '*******************
    End Function
    Public Function IOReadBinaryFile(ByVal FileName As String) As String()
        Dim Lista1 As ArrayList = IOReadBinaryFile_ArrayList(FileName)
        IOReadBinaryFile = ConvArrayList2Array(Lista1)
    End Function
    ''' <summary>
    ''' Splits the raw bytes into lines on CR (13) and drops LF (10), turning each other byte into
    ''' one character with Chr, so no text decoding is applied. "ab\r\ncd" gives "ab" and "cd"; a
    ''' trailing "\r\n" adds no empty last line, and a final line without a newline is still
    ''' returned.
    ''' </summary>
    Public Function IOReadBinaryFile_ArrayList(ByVal FileName As String) As ArrayList
        Dim V1 As New ArrayList
        Dim Stringa As String
        Dim X As Long
        If IOExist(FileName) Then
            Stringa = ""
            Dim fs As New BinaryReader(File.Open(FileName, FileMode.Open))
            Try
                Do
                    Stringa = ""
                    Dim FineFor As Boolean = False
                    Do 'Leggi la riga
                        Dim xxxx As Byte
                        Dim Valore As Integer
                        Try
                            xxxx = fs.ReadByte
                        Catch ex As Exception
                            FineFor = True
                            Exit Do
                        End Try
                        ' Turns the byte into text and back into its number, 0 to 255, which the
                        ' tests below compare with 13 and 10.
                        Valore = StrConv(xxxx, VbStrConv.None)
                        If Valore = 13 Then
                            Exit Do
                        Else
                            If Valore = 10 Then 'A capo
                            Else
                                Dim xxx As String
                                xxx = Chr(Valore)
                                Stringa = Stringa & xxx
                            End If
                        End If
                    Loop
                    ' At end of file an empty pending line is dropped; a non-empty one is added
                    ' first and then the loop ends.
                    If FineFor = True And Stringa = "" Then Exit Do 'sono arrivato alla fine e non ci sono piu  stringhe da ggiungere
                    V1.Add(Stringa)
                    X = X + 1
                    If FineFor = True Then Exit Do
                Loop
            Catch ex As Exception
                Dim xxxxx As String = ""
            End Try
            fs.Close()
        End If
        Return V1
    End Function
    ''' <summary>
    ''' With ReadchrSpec the byte-level reader is used instead. Otherwise StreamReader detects a
    ''' byte-order mark or assumes UTF-8, and ReadLine splits on CR, LF or CRLF; a missing file
    ''' gives an empty list.
    ''' </summary>
    Public Function IOReadTextFile_ArrayList(ByVal FileName As String, Optional ByVal ReadchrSpec As Boolean = False) As ArrayList
        If ReadchrSpec Then Return IOReadBinaryFile_ArrayList(FileName)
        '********************************
        Dim V1 As New ArrayList
        Dim X As Long
        If IOExist(FileName) Then
            Dim fs As FileStream = IOGetStream(FileName, IOMode.Input)
            '*********************
            Dim StreamReader1 As StreamReader
            StreamReader1 = New StreamReader(fs)
            Do
                Dim Stringa As String
                Stringa = StreamReader1.ReadLine
                If Stringa Is Nothing Then Exit Do
                V1.Add(Stringa)
                X = X + 1
            Loop
            StreamReader1.Close()
            fs.Close()
        End If
        Return V1
    End Function
    Public Function IOReadTextFile(ByVal FileName As String, Optional ByVal ReadchrSpec As Boolean = False) As String()
        Dim Lista1 As ArrayList = IOReadTextFile_ArrayList(FileName, ReadchrSpec)
        IOReadTextFile = ConvArrayList2Array(Lista1)
    End Function
    ''' <summary>
    ''' Rewrites a data-link file as UTF-16 little-endian text with three lines: the section header,
    ''' the comment line and the connection string. An existing file is first copied to FileName
    ''' &amp; ".SAV", which is used to restore it if writing fails and is left in place afterwards.
    ''' </summary>
    Public Sub IOWriteFileUdl(ByVal FileName As String, ByVal ConnectionString As String)
        'Metodo prescelto 29/3/2007
        Dim FileNameSave As String = FileName & ".SAV"
        If IOExist(FileName) = True Then
            'FILE.SAVE E' IDENTITICO ALL'UDL
            IOFileCopy(FileName, FileNameSave)
        End If
        '*****************
        Dim bw As BinaryWriter = Nothing
        Try
            Dim x, y As Long
            Dim Stringa1(2) As String
            Stringa1(0) = "[oledb]"
            Stringa1(1) = "; Everything after this line is an OLE DB initstring"
            Stringa1(2) = ConnectionString
            bw = New BinaryWriter(File.Open(FileName, FileMode.Create))
            '  Writing to file
            Dim UnicodeSpec0, UnicodeSpec1(0), UnicodeSpec2(0), UnicodeSpec3(0), UnicodeSpec4(0) As Byte
            UnicodeSpec0 = 0
            UnicodeSpec1(0) = 13
            UnicodeSpec2(0) = 10
            UnicodeSpec3(0) = 255
            UnicodeSpec4(0) = 254
            ' Bytes 255 then 254 form the UTF-16 little-endian byte-order mark.
            bw.Write(UnicodeSpec3(0))
            bw.Write(UnicodeSpec4(0))
            For x = 0 To 2
                For y = 1 To Len(Stringa1(x))
                    Dim s1 As String = Mid(Stringa1(x), y, 1)
                    ' Each character is written as its Asc code in the low byte followed by a zero
                    ' high byte, which matches UTF-16LE for ASCII text.
                    Dim FromStr1 As Byte = Asc(s1)
                    bw.Write(FromStr1)
                    bw.Write(UnicodeSpec0)
                Next
                ' CR and LF are each written as two bytes after every line, the last one included.
                bw.Write(UnicodeSpec1(0))
                bw.Write(UnicodeSpec0)
                bw.Write(UnicodeSpec2(0))
                bw.Write(UnicodeSpec0)
            Next
            bw.Close()
        Catch
            If bw IsNot Nothing Then bw.Close()
            ' Restoring needs the backup made at the start; when no earlier file existed, the
            ' partly written file stays.
            If IOExist(FileNameSave) = True Then
                IOFileCopy(FileNameSave, FileName)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Returns 0 after writing every byte, or Stream_Nowrite when Arr is Nothing or anything fails;
    ''' an empty array still creates or truncates the file, since the loop runs from 0 to -1.
    ''' </summary>
    Public Function IOWriteBinaryFile(ByVal FileName As String, ByVal Arr() As Byte, Optional ByVal bAPPEND As Boolean = False) As Integer
        Try
            '***************
            If Arr Is Nothing Then Return ErrInt.Stream_Nowrite
            '**************
            Dim x As Long
            Dim fs As FileStream = IOGetStream(FileName, IOMode.Output, bAPPEND)
            Dim bw As BinaryWriter
            bw = New BinaryWriter(fs)
            Dim mU As Long = UBound(Arr)
            For x = 0 To mU
                bw.Write(Arr(x))
            Next
            bw.Close()
            fs.Close()
            Return 0
        Catch
            Return ErrInt.Stream_Nowrite
        End Try

    End Function
    ''' <summary>
    ''' Converts the list and uses the array overload, so both forms behave the same.
    ''' </summary>
    Public Function IOWriteTextFile(ByVal FileName As String, ByVal Arr As ArrayList, Optional ByVal bAPPEND As Boolean = False, Optional ByVal CreateFileOnBrowser As Boolean = False) As Integer
        Dim V1() As String = ConvArrayList2Array(Arr)
        Return IOWriteTextFile(FileName, V1, bAPPEND, CreateFileOnBrowser)
    End Function
    ''' <summary>
    ''' Writes one line per element, or with CreateFileOnBrowser sends the text as a download in the
    ''' current HTTP response instead of touching the disk. Returns 0 or Stream_Nowrite.
    ''' </summary>
    Public Function IOWriteTextFile(ByVal FileName As String, ByVal Arr() As String, Optional ByVal bAPPEND As Boolean = False, Optional ByVal CreateFileOnBrowser As Boolean = False) As Integer
        Try
            If CreateFileOnBrowser Then
                '**********************
                Dim s As String = ConvStringArrayToString(Arr)
                Dim b() As Byte = ConvStringToByteArray(s)
                ' Default download name, kept when no last path segment can be taken from
                ' FileName.
                Dim NomeFile As String = "File1.TXT"
                Try
                    NomeFile = IOPathGetLastNode(FileName)
                Catch ex As Exception
                End Try
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=" & NomeFile)
                HttpContext.Current.Response.AddHeader("Content-Length", b.Length.ToString())
                HttpContext.Current.Response.ContentType = "application/octet-stream"

                HttpContext.Current.Response.BinaryWrite(b)
                HttpContext.Current.Response.End()
            Else
                '***************
                Dim x As Long
                Dim fs As FileStream = IOGetStream(FileName, IOMode.Output, bAPPEND)
                ' StreamWriter over the stream writes UTF-8 without a byte-order mark, and
                ' WriteLine ends every line, the last one included, with a newline.
                Dim bw As New StreamWriter(fs)
                Dim mU As Long = UBound(Arr)
                For x = 0 To mU
                    bw.WriteLine(Arr(x))
                Next
                bw.Close()
                fs.Close()
            End If
            Return 0
        Catch
            Return ErrInt.Stream_Nowrite
        End Try
    End Function
    ''' <summary>
    ''' FileMode.Append creates the file when missing, but unlike IOGetStream this does not create
    ''' the folder, so a missing folder gives Stream_Nowrite.
    ''' </summary>
    Public Function IOWriteTextFile_Append(ByVal FileName As String, ByVal Stringa As String) As Integer
        Try
            Dim x As Long = 0
            Dim fs As FileStream = New System.IO.FileStream(FileName, FileMode.Append)
            Dim StreamWriter1 As StreamWriter
            StreamWriter1 = New StreamWriter(fs)
            StreamWriter1.WriteLine(Stringa)
            StreamWriter1.Close()
            fs.Close()
            Return 0
        Catch ex As Exception
            Return ErrInt.Stream_Nowrite
        End Try
    End Function
#End Region
#Region "File Service"
    ''' <summary>
    ''' The property getters below all go through IOFileProperties, which returns "" for any error;
    ''' for "C:\d\report.tar.gz" they give "C:\d", "report.tar.gz", "report.tar" and "gz".
    ''' </summary>
    Public Function IOFileProperty_Path(ByVal FileName As String) As String
        IOFileProperty_Path = IOFileProperties(Conv(FileName, VariantType.String, ""), ClsB_Base.IOFileProperties.Dir)
    End Function
    Public Function IOFileProperty_Name(ByVal FileName As String) As String
        IOFileProperty_Name = IOFileProperties(Conv(FileName, VariantType.String, ""), ClsB_Base.IOFileProperties.File)
    End Function
    Public Function IOFileProperty_NameWithoutExt(ByVal FileName As String) As String
        IOFileProperty_NameWithoutExt = IOFileProperties(Conv(FileName, VariantType.String, ""), ClsB_Base.IOFileProperties.Name)
    End Function
    Public Function IOFileProperty_Extension(ByVal FileName As String) As String
        ' When FileInfo finds no extension, the text after the last dot of the whole name is used
        ' instead: "folder.v2\readme" gives "v2\readme", and "readme" with no dot comes back
        ' whole.
        IOFileProperty_Extension = IOFileProperties(Conv(FileName, VariantType.String, ""), ClsB_Base.IOFileProperties.Ext)
        Try
            If Conv(IOFileProperty_Extension, VariantType.String, "") = "" Then
                IOFileProperty_Extension = IOPathGetLastNode(FileName, ".")
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' A missing file makes IOFileProperties return "", and converting "" to Long throws here, so
    ''' the result is 0.
    ''' </summary>
    Public Function IOFileProperty_Length(ByVal FileName As String) As Long
        Try
            IOFileProperty_Length = IOFileProperties(Conv(FileName, VariantType.String, ""), ClsB_Base.IOFileProperties.Len)
        Catch ex As Exception
            IOFileProperty_Length = 0
        End Try

    End Function
    Public Function IOFileProperty_DateCreation(ByVal FileName As String) As DateTime
        ' Dates pass through text on their way back, so they keep only the precision of the
        ' default date string, whole seconds; comparisons made with these values ignore fractions
        ' of a second.
        IOFileProperty_DateCreation = Conv(IOFileProperties(Conv(FileName, VariantType.String, ""), _
                                                         ClsB_Base.IOFileProperties.CreationTime), VariantType.Date, "")
    End Function
    Public Function IOFileProperty_DateLastWrite(ByVal FileName As String) As DateTime
        IOFileProperty_DateLastWrite = Conv(IOFileProperties(Conv(FileName, VariantType.String, ""), _
                                                         ClsB_Base.IOFileProperties.LastWriteTime), VariantType.Date, "")
    End Function
    Public Function IOFileProperty_DateLastAccess(ByVal FileName As String) As DateTime
        IOFileProperty_DateLastAccess = Conv(IOFileProperties(Conv(FileName, VariantType.String, ""), _
                                                         ClsB_Base.IOFileProperties.LastAccessTime), VariantType.Date, "")
    End Function
    Public Function IOFileProperty_Attributes(ByVal FileName As String) As String
        IOFileProperty_Attributes = Conv(IOFileProperties(Conv(FileName, VariantType.String, ""), _
                                                         ClsB_Base.IOFileProperties.Attributes), VariantType.String, "")
    End Function
    ''' <summary>
    ''' The setters below each return True after the property is assigned and False on any error,
    ''' such as a missing file or no access.
    ''' </summary>
    Public Function IOFileProperty_DateCreation_Set(ByVal FileName As String, ByVal dCreation As DateTime) As Boolean
        Try
            Dim fi As System.IO.FileInfo
            fi = New System.IO.FileInfo(FileName)
            fi.CreationTime = dCreation
            IOFileProperty_DateCreation_Set = True
        Catch ex As Exception
            IOFileProperty_DateCreation_Set = False
        End Try
    End Function
    Public Function IOFileProperty_DateLastWrite_Set(ByVal FileName As String, ByVal dLastWrite As DateTime) As Boolean
        Try
            Dim fi As System.IO.FileInfo
            fi = New System.IO.FileInfo(FileName)
            fi.LastWriteTime = dLastWrite
            IOFileProperty_DateLastWrite_Set = True
        Catch ex As Exception
            IOFileProperty_DateLastWrite_Set = False
        End Try
    End Function
    Public Function IOFileProperty_DateLastAccess_Set(ByVal FileName As String, ByVal dLastAccess As DateTime) As Boolean
        Try
            Dim fi As System.IO.FileInfo
            fi = New System.IO.FileInfo(FileName)
            fi.LastAccessTime = dLastAccess
            IOFileProperty_DateLastAccess_Set = True
        Catch ex As Exception
            IOFileProperty_DateLastAccess_Set = False
        End Try
    End Function
    Public Function IOFileProperty_Attributes_Set(ByVal FileName As String, ByVal iAttrib As FileAttribute) As Boolean
        Try
            Dim fi As System.IO.FileInfo
            fi = New System.IO.FileInfo(FileName)
            fi.Attributes = iAttrib
            IOFileProperty_Attributes_Set = True
        Catch ex As Exception
            IOFileProperty_Attributes_Set = False
        End Try
    End Function
    ''' <summary>
    ''' GetVersionInfo throws for a missing file, and FileVersion is Nothing when the file has no
    ''' version resource.
    ''' </summary>
    Public Function IOFileProperties_FileVersion(ByVal FileName As String) As String
        Dim myFileVersionInfo As FileVersionInfo = _
         System.Diagnostics.FileVersionInfo.GetVersionInfo(FileName)
        Return myFileVersionInfo.FileVersion
    End Function
    ''' <summary>
    ''' Every requested property comes back as text, numbers and dates included, and any error or
    ''' unlisted P gives "".
    ''' </summary>
    Private Function IOFileProperties(ByVal FileName As String, ByVal P As ClsB_Base.IOFileProperties) As String
        Try
            Dim fi As System.IO.FileInfo
            fi = New System.IO.FileInfo(FileName)
            Select Case P
                Case ClsB_Base.IOFileProperties.Dir
                    Return fi.DirectoryName
                Case ClsB_Base.IOFileProperties.File
                    Return fi.Name
                Case ClsB_Base.IOFileProperties.Name
                    ' Cuts the extension's length from the end of the name: "a.b.txt" (7
                    ' characters) minus ".txt" (4) leaves "a.b".
                    Return Mid(fi.Name, 1, Len(fi.Name) - Len(fi.Extension))
                Case ClsB_Base.IOFileProperties.Ext
                    ' Drops the leading dot that FileInfo.Extension includes.
                    Return Mid(fi.Extension, 2)
                Case ClsB_Base.IOFileProperties.Len
                    Return fi.Length
                Case ClsB_Base.IOFileProperties.CreationTime
                    Return fi.CreationTime
                Case ClsB_Base.IOFileProperties.LastWriteTime
                    Return fi.LastWriteTime
                Case ClsB_Base.IOFileProperties.LastAccessTime
                    Return fi.LastAccessTime
                Case ClsB_Base.IOFileProperties.Attributes
                    Return fi.Attributes.ToString
            End Select
        Catch ex As Exception
        End Try
        Return ""
    End Function
    Public Function IOPathProperty_WebPathHome(Optional ByVal Url As String = "", Optional ByVal Host As String = "") As String
        IOPathProperty_WebPathHome = ""
        Try
            If Host = "" Then Host = Web_GetHost()
            If Url = "" Then Url = Web_GetPageUrl()
            '***************
            Dim Index1 As Integer
            ' InStr returns 0 when the host is not in the URL, so the scan then starts just after
            ' position Len(Host) + 1 from the beginning.
            Dim Index2 As Integer = InStr(Url, Host) + Len(Host) + 1
            For Index1 = Index2 To Len(Url)
                If Mid(Url, Index1, 1) = "/" Then
                    Index2 = Index1
                    Exit For
                End If
            Next
            Dim sPath As String = Mid(Url, 1, Index2 - 1)
            IOPathProperty_WebPathHome = sPath
        Catch ex As Exception

        End Try
    End Function
    Public Function IOPathProperty_WebPath(Optional ByVal Url As String = "") As String
        IOPathProperty_WebPath = ""
        Try
            If Url = "" Then Url = Web_GetPageUrl()
            '***************
            Dim Index1 As Integer
            For Index1 = Len(Url) To 1 Step -1
                If Mid(Url, Index1, 1) = "/" Then
                    IOPathProperty_WebPath = Mid(Url, 1, Index1 - 1)
                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try
    End Function
    Public Function IOPathProperty_Path(ByVal Path As String) As String
        IOPathProperty_Path = IOPathProperties(Path, ClsB_Base.IOFileProperties.Dir)
    End Function
    Public Function IOPathProperty_Name(ByVal Path As String) As String
        IOPathProperty_Name = IOPathProperties(Path, ClsB_Base.IOFileProperties.File)
    End Function
    Public Function IOPathProperty_NameWithoutExt(ByVal Path As String) As String
        IOPathProperty_NameWithoutExt = IOPathProperties(Path, ClsB_Base.IOFileProperties.Name)
    End Function
    Public Function IOPathProperty_Extension(ByVal Path As String) As String
        IOPathProperty_Extension = IOPathProperties(Path, ClsB_Base.IOFileProperties.Ext)
    End Function
    Public Function IOPathroperty_DateCreation(ByVal Path As String) As DateTime
        IOPathroperty_DateCreation = Conv(IOPathProperties(Path, ClsB_Base.IOFileProperties.CreationTime), VariantType.Date)
    End Function
    Public Function IOPathProperty_Attributes(ByVal Path As String) As String
        IOPathProperty_Attributes = Conv(IOPathProperties(Path, ClsB_Base.IOFileProperties.Attributes), VariantType.String)
    End Function
    Public Function IOPathProperty_DateLastAccess(ByVal Path As String) As DateTime
        IOPathProperty_DateLastAccess = Conv(IOPathProperties(Path, ClsB_Base.IOFileProperties.LastAccessTime), VariantType.Date)
    End Function
    Public Function IOPathProperty_DateLastWrite(ByVal Path As String) As DateTime
        IOPathProperty_DateLastWrite = Conv(IOFileProperties(Path, ClsB_Base.IOFileProperties.LastWriteTime), VariantType.Date)
    End Function
    ''' <summary>
    ''' The DirectoryInfo is built outside the Try, so an invalid path throws to the caller. Only
    ''' the listed properties are handled; any other P, Dir included, returns "".
    ''' </summary>
    Private Function IOPathProperties(ByVal Path As String, ByVal P As ClsB_Base.IOFileProperties) As String
        Dim di As System.IO.DirectoryInfo
        di = New System.IO.DirectoryInfo(Path)
        Try
            Select Case P
                Case ClsB_Base.IOFileProperties.File
                    Return di.Name
                Case ClsB_Base.IOFileProperties.Name
                    Return Mid(di.Name, 1, Len(di.Name) - Len(di.Extension))
                Case ClsB_Base.IOFileProperties.Ext
                    Return Mid(di.Extension, 2)
                Case ClsB_Base.IOFileProperties.CreationTime
                    Return di.CreationTime
                Case ClsB_Base.IOFileProperties.LastWriteTime
                    Return di.LastWriteTime
                Case ClsB_Base.IOFileProperties.LastAccessTime
                    Return di.LastAccessTime
                Case ClsB_Base.IOFileProperties.Attributes
                    Return di.Attributes.ToString
            End Select
        Catch ex As Exception
        End Try
        Return ""
    End Function
#End Region
#Region "Path Service"
    ''' <summary>
    ''' The directory and file list functions return full paths, as an array (Nothing when empty) or
    ''' as a Collection (empty when nothing matches).
    ''' </summary>
    Public Function IOGetDirList(ByVal FolderName As String, Optional ByVal Pattern As String = "") As String()
        IOGetDirList = IOGetList(FolderName, ClsB_Base.IOFileProperties.Dir, Pattern)
    End Function

    Public Function IOGetDirListC(ByVal FolderName As String, Optional ByVal Pattern As String = "") As Collection
        IOGetDirListC = IOGetListC(FolderName, ClsB_Base.IOFileProperties.Dir, Pattern)
    End Function

    Public Function IOGetFileList(ByVal FolderName As String, Optional ByVal Pattern As String = "") As String()
        ' Only this function turns a bare extension into a pattern: "txt" becomes "*.txt", while
        ' "a*" keeps its form because the check looks only for a dot.
        If Pattern <> "" And InStr(Pattern, ".") = 0 Then Pattern = "*." & Pattern
        IOGetFileList = IOGetList(FolderName, ClsB_Base.IOFileProperties.File, Pattern)
    End Function

    Public Function IOGetFileListC(ByVal FolderName As String, Optional ByVal Pattern As String = "") As Collection
        IOGetFileListC = IOGetListC(FolderName, ClsB_Base.IOFileProperties.File, Pattern)
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty array, when nothing matches or the folder cannot be read, so
    ''' callers must test for Nothing before taking UBound.
    ''' </summary>
    Private Function IOGetList(ByVal FolderName As String, ByVal P As ClsB_Base.IOFileProperties, Optional ByVal Pattern As String = "") As String()
        Dim Lista() As String = Nothing
        Try
            ' An empty pattern means every entry, and a pattern starting with a dot is widened:
            ' ".log" becomes "*.log".
            If Pattern = "" Then
                Pattern = "*.*"
            Else
                If InStr(Pattern, ".") = 1 Then
                    Pattern = "*" & Pattern
                End If
            End If
            Dim odi As New DirectoryInfo(FolderName)
            Dim cnt As Integer = 0
            Select Case P
                Case ClsB_Base.IOFileProperties.Dir
                    Dim directories() As System.IO.DirectoryInfo = odi.GetDirectories(Pattern)
                    Dim direct As System.IO.DirectoryInfo
                    For Each direct In directories
                        ' Keeps a folder only when its attributes are exactly Directory, so a
                        ' folder with any other flag set, such as hidden or read-only, is left out
                        ' of the list.
                        If direct.Attributes = System.IO.FileAttributes.Directory Then ' XP ok
                            ReDim Preserve Lista(cnt)
                            Lista(cnt) = direct.FullName
                            cnt = cnt + 1
                        End If
                    Next
                Case ClsB_Base.IOFileProperties.File
                    Dim filesystem As System.IO.FileSystemInfo
                    Dim filesystems() As System.IO.FileSystemInfo = odi.GetFileSystemInfos(Pattern)
                    For Each filesystem In filesystems
                        ' Keeps every entry whose Directory bit is clear, whatever other
                        ' attributes it has.
                        If (filesystem.Attributes And System.IO.FileAttributes.Directory) <> System.IO.FileAttributes.Directory Then
                            ReDim Preserve Lista(cnt)
                            Lista(cnt) = filesystem.FullName
                            cnt = cnt + 1
                        End If
                    Next
            End Select
        Catch ex As Exception
            Dim xxxx As String = ""
        End Try
        Return Lista
    End Function
    ''' <summary>
    ''' Wraps the array result in a Collection with no keys, so nothing matching gives an empty
    ''' Collection instead of Nothing.
    ''' </summary>
    Private Function IOGetListC(ByVal FolderName As String, ByVal P As ClsB_Base.IOFileProperties, Optional ByVal Pattern As String = "") As Collection
        IOGetListC = New Collection
        IOGetListC.Clear()
        Dim arr() As String = IOGetList(FolderName, P, Pattern)
        If arr IsNot Nothing Then
            Dim sTemp As String
            For Each sTemp In arr
                IOGetListC.Add(sTemp, Nothing, Nothing, Nothing)
            Next
        End If
    End Function

    ''' <summary>
    ''' Returns 0 when the folder is missing, when the user declines and after a delete, and 101 on
    ''' any exception. Web projects skip the prompt, and the non-recycle path removes the folder
    ''' with all its contents.
    ''' </summary>
    Public Function IOPathDelete(ByVal Directory As String, Optional ByVal bConfirm As Boolean = True, Optional ByVal SpostaNelCestino As Boolean = False) As Long
        Try
            If IOPathExist(Directory) = False Then Return 0
            Dim bKill As Boolean = True
            If bConfirm = True Then
                If IsWebProject() Then
                Else
                    Dim sMsg As String
                    sMsg = Traduci("Sta per essere eliminata la cartella") & " " & Directory & vbCrLf
                    sMsg = sMsg & Traduci("Si vuole procedere ?") & vbCrLf
                    If IOKill_Conferma(sMsg) = System.Windows.Forms.DialogResult.No Then bKill = False
                End If
            End If
            If bKill Then
                If SpostaNelCestino Then
                    My.Computer.FileSystem.DeleteDirectory(Directory, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Else
                    Dim di As New System.IO.DirectoryInfo(Directory)
                    If di.Exists Then di.Delete(True)
                End If
            End If
            Return 0
        Catch ex As Exception
            Return 101
        End Try
    End Function
    ''' <summary>
    ''' Mirrors a source tree into a destination: subfolders are handled first, depth-first, then
    ''' files written at or after DateLastModified are copied over whatever is at the destination,
    ''' and finally destination entries with no source counterpart are removed. Returns True on
    ''' completion and False on the first failed copy or removal; a missing source leaves the
    ''' default False.
    ''' </summary>
    Public Function IOPathSincronicity(ByVal PathNameSource As String, ByVal PathNameDestination As String, ByVal DateLastModified As DateTime, Optional ByVal Extension As String = "") As Boolean
        Try
            If IOPathExist(PathNameSource) Then
                Form.DoEvents()

                '**************
                If Extension <> "" And Left(Extension, 1) <> "." Then Extension = "." & Extension
                '****************
                Dim C1 As New Collection
                Dim dirNOSrc As New System.IO.DirectoryInfo(PathNameSource)
                Dim X As Integer = 0
                Dim diSub As System.IO.DirectoryInfo
                For Each diSub In dirNOSrc.GetDirectories
                    ' Destination paths are made by replacing the source folder text, so
                    ' PathNameSource must match the case and form of the returned full names.
                    Dim NewIOPathDest As String = diSub.FullName.Replace(PathNameSource, PathNameDestination)
                    If IOPathSincronicity(diSub.FullName, NewIOPathDest, DateLastModified, Extension) = False Then Return False
                Next
                Dim fisub As System.IO.FileInfo
                For Each fisub In dirNOSrc.GetFiles
                    If Extension = "" Or UCase(Extension) = UCase(fisub.Extension) Then
                        Dim NewIOFileNameDest As String = fisub.FullName.Replace(PathNameSource, PathNameDestination)
                        ' Only the source file's date is compared with the threshold; the
                        ' destination copy's date plays no part.
                        If IOFileProperty_DateLastWrite(fisub.FullName) >= DateLastModified Then
                            If IOFileCopy(fisub.FullName, NewIOFileNameDest) = False Then Return False
                        End If
                    End If
                Next
                '**********************+
                'elimino dalla destinazione quello che non esiste più nella sorgente
                '*********************

                Dim dirNODest As New System.IO.DirectoryInfo(PathNameDestination)
                Try
                    Dim disub1 As System.IO.DirectoryInfo
                    For Each disub1 In dirNODest.GetDirectories
                        Dim NewIOPathDest As String = disub1.FullName.Replace(PathNameDestination, PathNameSource)
                        If IOPathExist(NewIOPathDest) = False Then
                            ' IOPathDelete returns 0 on success and 101 on error, and If treats
                            ' any non-zero Long as True, so only a failed removal stops the sync.
                            ' The prompt is switched off here.
                            If IOPathDelete(disub1.FullName, False) Then Return False
                        End If
                    Next
                    Dim fisub1 As System.IO.FileInfo
                    ' Removal of destination files respects the same extension filter, while
                    ' unmatched destination folders are removed whatever their contents.
                    For Each fisub1 In dirNODest.GetFiles
                        If Extension = "" Or UCase(Extension) = UCase(fisub1.Extension) Then
                            Dim NewIOFileNameDest As String = fisub1.FullName.Replace(PathNameDestination, PathNameSource)
                            If IOExist(NewIOFileNameDest) = False Then
                                ' IOKill returns 0 on success and 101 on error, so as above only a
                                ' failure returns False; a plain file name never prompts.
                                If IOKill(fisub1.FullName) Then Return False
                            End If
                        End If
                    Next
                Catch
                End Try


                '**********************
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Copies a tree, optionally restricted to one extension, and returns False on the first failed
    ''' file copy or when the source folder is missing.
    ''' </summary>
    Public Function IOPathCopy(ByVal PathNameSource As String, ByVal PathNameDestination As String, Optional ByVal ClearDestDir As Boolean = False, Optional ByVal Extension As String = "") As Boolean
        Try
            If IOPathExist(PathNameSource) Then
                ' IOPathDelete is called with its default confirmation, so on the desktop the user
                ' is asked before the destination is cleared; recursive calls pass False, so only
                ' the top level is cleared.
                If ClearDestDir = True Then IOPathDelete(PathNameDestination)
                IOPathCreate(PathNameDestination)
                '**************
                If Extension <> "" And Left(Extension, 1) <> "." Then Extension = "." & Extension
                '****************
                Dim C1 As New Collection
                Dim dirNOSrc As New System.IO.DirectoryInfo(PathNameSource)
                Dim X As Integer = 0
                Dim diSub As System.IO.DirectoryInfo
                For Each diSub In dirNOSrc.GetDirectories
                    Dim NewIOPathDest As String = diSub.FullName.Replace(PathNameSource, PathNameDestination)
                    If IOPathCopy(diSub.FullName, NewIOPathDest, False, Extension) = False Then Return False
                Next
                Dim fisub As System.IO.FileInfo
                For Each fisub In dirNOSrc.GetFiles
                    If Extension = "" Or UCase(Extension) = UCase(fisub.Extension) Then
                        Dim NewIOFileNameDest As String = fisub.FullName.Replace(PathNameSource, PathNameDestination)
                        If IOFileCopy(fisub.FullName, NewIOFileNameDest) = False Then Return False
                    End If
                Next
                '********************
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' DirectoryInfo.MoveTo fails when the destination exists or lies on another volume, and any
    ''' failure gives False.
    ''' </summary>
    Public Function IOPathRename(ByVal PathNameSource As String, ByVal PathNameDestination As String) As Boolean
        Dim di As System.IO.DirectoryInfo
        di = New System.IO.DirectoryInfo(PathNameSource)
        Try
            di.MoveTo(PathNameDestination)
            IOPathRename = True
        Catch ex As Exception
            IOPathRename = False
        End Try
    End Function
    ''' <summary>
    ''' Converts the Boolean result to a number: CLng(True) is -1 and CLng(False) is 0.
    ''' </summary>
    Public Function IOPathCreate(ByVal Directory As String) As Long
        Return CLng(IOCreateDirectory(Directory))
    End Function
    ''' <summary>
    ''' Create also builds any missing parent folders; an existing folder counts as success.
    ''' </summary>
    Public Function IOCreateDirectory(ByVal Directory As String) As Boolean
        Try
            Dim di As New System.IO.DirectoryInfo(Directory)
            If di.Exists Then Return True
            di.Create()
            '*******************
            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Scans backwards for the separator and returns what follows it: "C:\a\b.txt" gives "b.txt",
    ''' "C:\a\" gives "", and text with no separator comes back whole. ChrBar is compared one
    ''' character at a time, so a longer separator never matches.
    ''' </summary>
    Public Function IOPathGetLastNode(ByVal PathComplete As String, Optional ByVal ChrBar As String = "\") As String
        Try
            Dim i As Integer = 0
            For i = Len(PathComplete) To 1 Step -1
                If Mid(PathComplete, i, 1) = ChrBar Then
                    Exit For
                End If
            Next
            If i = 0 Then Return PathComplete
            IOPathGetLastNode = Mid(PathComplete, i + 1)
        Catch ex As Exception
            IOPathGetLastNode = PathComplete
        End Try
    End Function
#End Region
#Region "Web"
    ''' <summary>
    ''' Posts the file with WebClient.UploadFile and returns True once the server has answered; the
    ''' response text is not examined.
    ''' </summary>
    Public Function WebUploadFile(ByVal uriString As String, ByVal fileName As String) As Boolean
        Try
            Dim myWebClient As New WebClient()

            ' Upload the file specified by the fileName path to uriString
            ' using the POST method.
            Dim responseArray As Byte() = myWebClient.UploadFile(uriString, "POST", fileName)
            Dim ascii As Encoding = Encoding.ASCII
            Dim returnValue As String = ascii.GetString(responseArray)
            WebUploadFile = True
        Catch ex As Exception
            WebUploadFile = False
        End Try
    End Function
    ''' <summary>
    ''' The splash window is always created and closed, but shown only when Msg is not empty;
    ''' DoEvents lets it paint before the blocking download, which overwrites an existing fileName.
    ''' </summary>
    Public Function WebDownloadFile(ByVal uriString As String, ByVal fileName As String, Optional ByVal Msg As String = "") As Boolean
        Try
            Dim S As InfoSplashScreen
            S = New InfoSplashScreen(Msg, "", 0, 0)
            If Msg <> "" Then S.Show()
            DoEvents()
            '*******************
            Try
                Dim myWebClient As New WebClient()
                ' Download the Web resource and save it into the current filesystem folder.
                myWebClient.DownloadFile(uriString, fileName)
            Catch ex As Exception
                S.Close()
                Return False
            End Try
            '******************
            S.Close()
            WebDownloadFile = True
        Catch ex As Exception
            WebDownloadFile = False
        End Try
    End Function
    ''' <summary>
    ''' Asks for headers only, with HEAD, and returns the reported length, which WebResponse gives
    ''' as -1 when the server sends none; any error gives 0.
    ''' </summary>
    Public Function WebDownloadFile_GetDownloadSize(ByVal URL As String) As Long
        Try
            Dim wr As WebRequest = Nothing
            Dim destinationSize As Long = 0

            ' Retrieve the contents of the source URL
            wr = WebRequest.Create(URL)
            wr.Method = "HEAD"

            Using res As WebResponse = wr.GetResponse()
                destinationSize = res.ContentLength
                Return destinationSize
            End Using
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Streams a server-side file to the browser as an attachment and ends the response; a missing
    ''' file writes a short text message instead. Expires = -1 stops the browser from caching the
    ''' reply.
    ''' </summary>
    Public Sub WebDownloadFileFromWeb(ByVal fileName As String)
        Dim Response As System.Web.HttpResponse = System.Web.HttpContext.Current.Response
        Dim Server As System.Web.HttpServerUtility = System.Web.HttpContext.Current.Server
        Response.Expires = -1

        Dim fi As New System.IO.FileInfo(fileName)
        If (fi.Exists) Then
            '* Get rid of old response content
            Response.Clear()

            '* Stream content to browser
            Response.AddHeader("Content-Disposition", "attachment; filename=" & fi.Name)
            Response.AddHeader("Content-Length", fi.Length.ToString())
            Response.ContentType = "application/octet-stream"
            Response.WriteFile(fileName)
            Response.End()
        Else
            Response.Write(Traduci("Non è stato possibile scaricare") & " " & fileName)
        End If
    End Sub
    Public Sub WebLoadPageFromStream(Optional ByVal S As System.IO.FileStream = Nothing, Optional ByVal FileName As String = "", Optional ByVal TypeStream As String = "")
        ClsB_Base.Form.WebLoadPageFromStream(S, FileName, TypeStream)
    End Sub
    ''' <summary>
    ''' Sends a file with a MIME type taken from the registry entry for its extension, falling back
    ''' to application/octet-stream; a missing file ends the response with status 404.
    ''' </summary>
    Public Sub WebDownloadFileFromWeb(ByVal Filename As String, ByVal AsAttachment As Boolean)
        Dim Response As HttpResponse = HttpContext.Current.Response
        Dim file As New System.IO.FileInfo(Filename)
        If Not file.Exists Then
            Response.StatusCode = 404
            Response.End()
            Exit Sub
        End If

        Dim reg As Microsoft.Win32.RegistryKey
        reg = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(file.Extension)
        Dim contentType As String = "application/octet-stream"
        If reg IsNot Nothing Then contentType = reg.GetValue("Content Type", "application/octet-stream") : reg.Close()
        Response.ContentType = contentType
        ' Without the Content-Disposition header the browser may show the file inline instead of
        ' saving it.
        If AsAttachment Then
            Response.AppendHeader("Content-Disposition", String.Format("Attachment; filename=""{0}""", file.Name))
        End If
        Response.WriteFile(file.FullName)
        Response.End()
    End Sub
    Public Sub WebDownloadFileFromWeb_WebForm(ByVal fileName As String, Optional ByVal ContentType As String = "")
        WebDownloadFromWeb("", fileName, ContentType)
    End Sub
#End Region
#Region "Funzioni Avanzate"
    ''' <summary>
    ''' Names whose second and third characters are ":\" count as absolute and are returned as
    ''' given; any other name, including a UNC path, is joined to the web root or to
    ''' APPLICATION_PATH. On the desktop "conf\a.xml" becomes APPLICATION_PATH &amp; "\conf\a.xml".
    ''' </summary>
    Public Function IO_GetFileName_AppPath(ByVal FileIn As String) As String
        IO_GetFileName_AppPath = FileIn
        If Mid(FileIn, 2, 2) <> ":\" Then
            If IsWebProject() Then
                Dim req As System.Web.HttpRequest = System.Web.HttpContext.Current.Request
                Dim server As System.Web.HttpServerUtility = System.Web.HttpContext.Current.Server
                IO_GetFileName_AppPath = server.MapPath("~") & FileIn
            Else
                IO_GetFileName_AppPath = APPLICATION_PATH & "\" & FileIn
            End If
        End If
    End Function
    ''' <summary>
    ''' Only a leading ".\" is expanded: ".\conf\a.xml" with "C:\app" gives "C:\app\conf\a.xml";
    ''' other names are returned unchanged.
    ''' </summary>
    Public Function IOFileRel2Abs(ByVal FileIn As String, ByVal PathOrig As String) As String
        IOFileRel2Abs = FileIn
        Try
            If Mid(FileIn, 1, 2) = ".\" Then
                IOFileRel2Abs = PathOrig & Mid(FileIn, 2)
            End If
        Catch
        End Try
    End Function
    ''' <summary>
    ''' The reverse of IOFileRel2Abs: each case-sensitive occurrence of PathOrig becomes ".", so
    ''' "C:\app\conf\a.xml" with "C:\app" gives ".\conf\a.xml".
    ''' </summary>
    Public Function IOFileAbs2Rel(ByVal FileIn As String, ByVal PathOrig As String) As String
        IOFileAbs2Rel = FileIn
        Try
            IOFileAbs2Rel = FileIn.Replace(PathOrig, ".")
        Catch
        End Try
    End Function

#End Region
#Region "Funzioni Conversione"
    ''' <summary>
    ''' Returns the PDF's text as lines, or Nothing when the PDF or the text-extraction executable
    ''' in APPLICATION_PATH is missing. The text is written beside the PDF as FileName &amp; ".txt",
    ''' so "a.pdf" produces "a.pdf.txt", which stays on disk.
    ''' </summary>
    Public Function IOReadPDF(ByVal FileName As String) As String()
        If Not IOExist(FileName) Then
            Return Nothing
        End If
        ' PDFTOTEXT.EXE /c "MYFILE.PDF" "MYFILE.TXT"
        Dim TEXTFileName As String = FileName & ".txt"
        Dim WorkingDir As String = APPLICATION_PATH
        Dim PDftotext As String = APPLICATION_PATH & "\pdftotext.exe"
        If Not IOExist(PDftotext) Then
            Return Nothing
        End If
        Dim p As New System.Diagnostics.Process
        p.StartInfo.UseShellExecute = False
        p.StartInfo.RedirectStandardOutput = True
        p.StartInfo.RedirectStandardError = True
        p.StartInfo.CreateNoWindow = True
        p.StartInfo.FileName = PDftotext

        'enc <Encoding name>
        'Output text encoding(Latin1, ASCII7, Symbol, ZapfDingbats or UTF-8; default: Latin1)

        'eol < unix | dos | mac >

        'Output end - of - line convention(default is "unix")
        'Argument(s): FileName.pdf[textFileName.txt]
        'Example: PDFTOTEXT.EXE / c "MYFILE.PDF" "MYFILE.TXT"

        p.StartInfo.Arguments = "-enc UTF-8 -eol dos " & Chr(34) & FileName & Chr(34) & " " & Chr(34) & TEXTFileName & Chr(34)
        p.StartInfo.WorkingDirectory = WorkingDir & "\"
        p.Start()
        ' Waits for the tool to finish so the text file is complete before it is read.
        p.WaitForExit()

        Return IOReadTextFile(TEXTFileName)
    End Function

    ''' <summary>
    ''' Rewrites the file without lines that begin with "&lt;?xml" in the first column; an indented
    ''' declaration is kept, and the rewrite goes through IOWriteTextFile, which truncates the file
    ''' and writes UTF-8.
    ''' </summary>
    Public Sub XMLOmitXmlDeclaration(ByVal FileName As String)
        If Not IOExist(FileName) Then
            Exit Sub
        End If
        '**************
        Dim St1 As String = ""
        Dim V1 As ArrayList
        V1 = IOReadTextFile_ArrayList(FileName)
        Dim V2 As New ArrayList
        For Each St1 In V1
            If Mid(St1, 1, 5) = "<?xml" Then
            Else
                V2.Add(St1)
            End If
        Next
        '*********************
        IOWriteTextFile(FileName, V2)
    End Sub
    ''' <summary>
    ''' Returns one string per XML node, rebuilt as text: elements appear as "&lt;name&gt;" without
    ''' attributes, whitespace-only nodes are skipped, and node types not handled below add an empty
    ''' entry. A read error closes the reader and propagates.
    ''' </summary>
    Public Function IOReadXML(ByVal FileName As String) As String()
        Dim stringa() As String = Nothing
        '**************************
        Dim r As XmlTextReader = Nothing
        Dim cnt As Integer
        Try
            r = New XmlTextReader(FileName)
            ' With no resolver, external DTDs and entities are not fetched.
            r.XmlResolver = Nothing
            r.WhitespaceHandling = WhitespaceHandling.None
            While r.Read
                Dim s As String = ""
                Select Case r.NodeType
                    Case XmlNodeType.Element
                        s = String.Format("<{0}>", r.Name)
                    Case XmlNodeType.Text
                        s = r.Value
                    Case XmlNodeType.CDATA
                        s = String.Format("<![CDATA[{0}]]>", r.Value)
                    Case XmlNodeType.ProcessingInstruction
                        s = String.Format("<?{0} {1}?>", r.Name, r.Value)
                    Case XmlNodeType.Comment
                        s = String.Format("<!--{0}-->", r.Value)
                    Case XmlNodeType.XmlDeclaration
                        ' The declaration is always rebuilt as version 1.0, whatever its encoding
                        ' or standalone attributes say.
                        s = String.Format("<?xml version='1.0'?>")
                    Case XmlNodeType.Document
                    Case XmlNodeType.DocumentType
                        s = String.Format("<!DOCTYPE {0} [{1}]", r.Name, r.Value)
                    Case XmlNodeType.EntityReference
                        s = String.Format(r.Name)
                    Case XmlNodeType.EndElement
                        s = String.Format("</{0}>", r.Name)
                End Select
                ReDim Preserve stringa(cnt)
                stringa(cnt) = s
                cnt = cnt + 1
            End While
        Finally
            If r IsNot Nothing Then r.Close()
        End Try
        '****************************
        Return stringa
    End Function
    ''' <summary>
    ''' Turns XML records into tab-separated lines written by IOWriteTextFile. Each Tabella element
    ''' writes out the values gathered before it, so row 0 holds what preceded the first record and
    ''' each record is written when the next one starts or after reading ends. For
    ''' &lt;R&gt;&lt;T&gt;&lt;A&gt;1&lt;/A&gt;&lt;B&gt;2&lt;/B&gt;&lt;/T&gt;&lt;T&gt;&lt;A&gt;3&lt;/A&gt;&lt;/T&gt;&lt;/R&gt;
    ''' the rows are a single tab (from the "R" placeholder), "1", tab, "2", tab, and "3", tab.
    ''' </summary>
    Public Sub IOXMLToXLS(ByVal FileName As String, ByVal FileXLS As String, ByVal Tabella As String, Optional ByVal Elementi() As String = Nothing)
        Dim stringa() As String = Nothing
        Dim r As XmlTextReader = Nothing
        Dim Indice As Integer = -1
        Dim NomeCampo As String = ""
        Dim ValoreCampo As String = ""
        Dim ValoriRiga As String = ""
        Dim COL1 As Collection
        COL1 = New Collection
        Try
            r = New XmlTextReader(FileName)
            r.XmlResolver = Nothing
            r.WhitespaceHandling = WhitespaceHandling.None
            ClearCollection(COL1)
            While r.Read
                Select Case r.NodeType
                    Case XmlNodeType.Element
                        NomeCampo = r.Name
                        If Tabella = r.Name Then   'è una nuova riga
                            Indice = Indice + 1
                            ReDim Preserve stringa(Indice)
                            ValoriRiga = ""
                            Try
                                Dim sTemp1 As String
                                If Elementi Is Nothing Then
                                    Try
                                        Dim Elemento As Object
                                        For Each Elemento In COL1
                                            sTemp1 = Elemento
                                            ValoriRiga = ValoriRiga & sTemp1 & vbTab
                                        Next
                                    Catch ev As Exception
                                    End Try
                                Else
                                    Try
                                        Dim NomeElem As String
                                        For Each NomeElem In Elementi
                                            ' With Elementi, columns follow its order and are
                                            ' looked up by element name; a name missing from the
                                            ' record raises, and the empty Catch leaves the row
                                            ' cut short at that column.
                                            ValoriRiga = ValoriRiga & COL1(NomeElem) & vbTab
                                        Next
                                    Catch ec As Exception
                                    End Try
                                End If

                            Catch ex As Exception
                            End Try
                            stringa(Indice) = ValoriRiga
                            ClearCollection(COL1)

                        Else
                            ' Every non-record element gets an empty placeholder under its name,
                            ' so elements without text still produce an empty column.
                            COL1.Add("", NomeCampo)
                        End If
                    Case XmlNodeType.Text
                        ValoreCampo = r.Value
                        '******************
                        Try
                            ' The placeholder is removed and re-added with the text, which moves
                            ' that name to the end of the Collection; without Elementi, columns
                            ' therefore follow the order in which the text values are read.
                            COL1.Remove(NomeCampo)
                        Catch eccex As Exception

                        End Try
                        COL1.Add(ValoreCampo, NomeCampo)
                        '*******************
                    Case XmlNodeType.EndElement
                End Select
            End While
        Finally
            If r IsNot Nothing Then r.Close()
        End Try
        '**********
        Indice = Indice + 1
        ReDim Preserve stringa(Indice)
        ValoriRiga = ""
        If Elementi Is Nothing Then
            Try
                Dim sTemp1 As String
                Dim Elemento As Object
                For Each Elemento In COL1
                    sTemp1 = Elemento
                    ValoriRiga = ValoriRiga & sTemp1 & vbTab
                Next
            Catch ec As Exception
            End Try
        Else
            Try
                Dim NomeElem As String
                For Each NomeElem In Elementi
                    ValoriRiga = ValoriRiga & COL1(NomeElem) & vbTab
                Next
            Catch ec As Exception
            End Try
        End If

        stringa(Indice) = ValoriRiga
        IOWriteTextFile(FileXLS, stringa)
    End Sub
    ''' <summary>
    ''' Prints the document through the external converter and, when NomeFileOut is given, waits and
    ''' copies the PDF it expects in APPLICATION_PATH &amp; "\PDFCreator_Temp" to NomeFileOut.
    ''' Returns 0, or IO_OutputNotWrite when the expected PDF is absent or anything fails.
    ''' </summary>
    Public Function IoConv_DocToPDF(ByVal NomeFile As String, Optional ByVal NomeFileOut As String = "") As Long
        Try
            Dim Stringa1 As String = "pdfcreator.exe"
            Dim Stringa2 As String = "/NoStart /PF" & Chr(34) & NomeFile & Chr(34)
            '******************

            ExecuteWinCmd(Stringa1, Stringa2, True, True)
            '*******************
            If NomeFileOut <> "" Then
                Dim xx As String = APPLICATION_PATH & "\PDFCreator_Temp"
                If xx = "N:\RepSoftware\ArkaNET\bin\PDFCreator_Temp" Then
                    xx = "L:\CED\ArkaNET2\bin\PDFCreator_Temp"
                End If
                IOCreateDirectory(xx)

                ' The expected output name is the source name without its extension plus ".PDF":
                ' "C:\d\offer.doc" is looked for as "offer.PDF" in that folder.
                Dim NomeFileTemp As String = xx & "\" & IOFileProperty_NameWithoutExt(NomeFile) & ".PDF"
                ' A fixed pause gives the converter time to write its file before the existence
                ' check.
                Wait(6)
                If IOExist(NomeFileTemp) = False Then
                    Dim sMsg As String = NomeFileOut & ", " & Traduci("File non trovato") & vbCrLf
                    '********************************************************************************************
                    sMsg = sMsg & "Verificare se : " & vbCrLf
                    sMsg = sMsg & vbCrLf
                    sMsg = sMsg & "1) PdfCreator è la stampante predefinita" & vbCrLf
                    sMsg = sMsg & "2) PdfCreator.exe è presente nella cartella dell'applicazione" & vbCrLf
                    sMsg = sMsg & "3) PdfCreator ha settato queste opzioni " & vbCrLf
                    sMsg = sMsg & "  - Aprire PDFCreator, Options, Autosave e Spuntare 'Autosave'" & vbCrLf
                    sMsg = sMsg & "  - Settare NomeFile = <Title>" & vbCrLf
                    sMsg = sMsg & "  - Settare Cartella " & xx & vbCrLf
                    Messaggio(sMsg)
                    Return ErrInt.IO_OutputNotWrite
                End If
                IOFileCopy(NomeFileTemp, NomeFileOut)
            End If
            Return 0
        Catch ex As Exception
            Return ErrInt.IO_OutputNotWrite
        End Try
    End Function
    ''' <summary>
    ''' Passes input and output names to the converter; 0 only means no exception was raised while
    ''' launching it.
    ''' </summary>
    Public Function IoConv_JpegToPDF(ByVal NomeFileIn As String, ByVal NomeFileOut As String) As Long
        Try
            Dim Stringa1 As String = " /IF" & Chr(34) & NomeFileIn & Chr(34) & " /OF" & Chr(34) & NomeFileOut & Chr(34)
            ExecuteWinCmd("pdfcreator.exe", Stringa1, True, True)
            Return 0
        Catch ex As Exception
            Return ErrInt.IO_OutputNotWrite
        End Try
    End Function
    ''' <summary>
    ''' Prints an existing file through the shell handler registered for its type, either to a
    ''' printer picked in a dialog (PrintTo with the quoted printer name) or to the default printer
    ''' (print). Cancelling the dialog or passing a missing file does nothing, and errors are shown
    ''' as a message.
    ''' </summary>
    Public Sub PrintFile(ByVal NomeFile As String, Optional ByVal AskPrinter As Boolean = True)
        Try
            If IOExist(NomeFile) Then
                Dim sPrinterName As String = ""
                If AskPrinter Then
                    Dim S1 As New System.Windows.Forms.PrintDialog
                    If (S1.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                        sPrinterName = S1.PrinterSettings.PrinterName.ToString
                        sPrinterName = Chr(34) & sPrinterName & Chr(34)
                    Else
                        Exit Sub
                    End If
                End If
                '************* gira in modo traspartente
                Dim startInfo As New System.Diagnostics.ProcessStartInfo
                startInfo.UseShellExecute = True
                If AskPrinter Then
                    startInfo.Arguments = sPrinterName
                    startInfo.Verb = "PrintTo"
                Else
                    startInfo.Verb = "print"
                End If
                startInfo.WindowStyle = ProcessWindowStyle.Hidden
                startInfo.FileName = NomeFile
                ' Shell execution lets the file's associated program do the printing, so file
                ' types without a print handler fail into the Catch.
                Process.Start(startInfo)

            End If
        Catch ex As Exception
            Dim sMsg1 As String = "Operazione fallita" & vbCrLf
            sMsg1 = sMsg1 & NomeFile & vbCrLf
            sMsg1 = sMsg1 & ex.Message
            Messaggio(sMsg1)
        End Try
    End Sub
#End Region

End Module
