''' <summary>
''' Writes text log entries per company; the constructor picks the entry kind and target file and,
''' when given a message, writes it at once. Error kinds go to a daily ErrorLog file, other kinds to
''' a daily InfoLog file, and user entries to Users.txt, which keeps one latest line per user. The
''' constructor and both write methods do nothing in web projects and web services. WriteLog writes
''' non-error entries only when APPLICATION_LOG_ENABLED is set.
''' </summary>
Public Class Log
    ''' <summary>
    ''' Seven base kinds. The named aliases below share their values, so Select Case on LT treats
    ''' each alias exactly like its base kind; for example, Tempi behaves as LTDebug.
    ''' </summary>
    Public Enum LogType
        LTUser
        LTError
        LTUnexpectedError
        LTManagedInternalError
        LTMessage
        LTInfo
        LTDebug
        'nomi usati dai chiamanti
        ERR = LTError
        Errore = LTError
        UserEvent = LTUser
        Info = LTInfo
        Generale = LTInfo
        GeneraleGea = LTInfo
        Generico = LTInfo
        NonDefinito = LTInfo
        Primary = LTInfo
        Report = LTInfo
        Stampa = LTInfo
        Usage = LTInfo
        System_Event = LTInfo
        SYSTEM = LTInfo
        Tutto = LTInfo
        Corrispettivi = LTInfo
        CCRLine = LTInfo
        MODIFICA_IN_ANAGRAFICA = LTInfo
        DEBUG_OPERAZIONI_INTERNE = LTDebug
        TRACE = LTDebug
        Verbose_only = LTDebug
        LProgrammazione = LTDebug
        Tempi = LTDebug
    End Enum
    Public FileLog As String
    Public LT As LogType
    Public Msg As String


    Private IsError As Boolean
    Public Sub New(Optional ByVal P_Msg As String = "", Optional ByVal P_LT As LogType = LogType.LTInfo, Optional ByVal P_FileLog As String = "", Optional ByVal P_Data As Date = #1/1/1900#, Optional ByVal P_Company_Name As String = "")
        IsError = False
        If IsWebProject() Then Exit Sub
        If IsWebService() Then Exit Sub

        ' The default date is below the threshold, so leaving out P_Data logs under today's date.
        If P_Data < #1/1/2000# Then P_Data = Now.Date
        GBL_WORKING_MONITOR += "         Log.Vb Starting" + vbCrLf

        ' Without a company name (empty or "___"), the constructor returns before setting Msg, LT
        ' or FileLog, so nothing is written.
        If P_Company_Name = "" Then
            P_Company_Name = GetCOMPANY_NAME()
            If P_Company_Name = "" Or P_Company_Name = "___" Then
                Exit Sub
            End If
        End If
        Msg = P_Msg
        LT = P_LT


        ' IsError is what lets WriteLog skip the logging-enabled check for error kinds.
        Select Case LT
            Case LogType.LTUnexpectedError, LogType.LTError, LogType.LTManagedInternalError
                IsError = True
        End Select
        FileLog = P_FileLog
        ' Only when no file is given is the folder <log path>\<company> created, with the path
        ' first passed through IOValidName. A file name is then chosen by kind, and ConvD_AAAAMMGG
        ' puts the date into the daily names.
        If FileLog = "" Then
            Dim ProviderPath As String
            ProviderPath = GetPath_Log() & "\" & P_Company_Name
            ProviderPath = IOValidName(ProviderPath)
            IOCreateDirectory(ProviderPath)
            Select Case LT
                Case LogType.LTUser
                    FileLog = ProviderPath & "\Users.txt"
                Case LogType.LTError, LogType.LTUnexpectedError, LogType.LTManagedInternalError
                    FileLog = ProviderPath & "\ErrorLog_" & ConvD_AAAAMMGG(P_Data) & ".txt"
                    IsError = True
                Case Else
                    FileLog = ProviderPath & "\InfoLog_" & ConvD_AAAAMMGG(P_Data) & ".txt"
            End Select
        End If

        ' User entries go straight to WriteLog_Users and so bypass the enabled check in WriteLog.
        If Msg <> "" Then
            Select Case LT
                Case LogType.LTUser
                    GBL_WORKING_MONITOR += "         Log.Vb WriteLog_Users" + vbCrLf
                    WriteLog_Users()
                Case Else
                    GBL_WORKING_MONITOR += "         Log.Vb WriteLog" + vbCrLf
                    WriteLog()
            End Select
        End If

        GBL_WORKING_MONITOR += "         Log.Vb Closing" + vbCrLf
    End Sub


    Public Function GetFileName() As String
        Return FileLog
    End Function

    ''' <summary>
    ''' Returns the whole file with each line followed by CRLF.
    ''' </summary>
    Public Function ReadLog() As String
        Dim riga As String
        Dim listaCartelle() As String
        Dim i As Integer
        riga = ""
        listaCartelle = IOReadTextFile(FileLog)
        For i = 0 To UBound(listaCartelle)
            riga = riga + listaCartelle(i) + vbCrLf
        Next i
        ReadLog = riga
    End Function
    ''' <summary>
    ''' Rewrites the user file. Lines whose first 15 characters match the current user's fixed-width
    ''' name are dropped and a fresh line is appended, so each user keeps only the latest entry.
    ''' </summary>
    Public Sub WriteLog_Users(Optional ByVal P_Msg As String = "")
        If IsWebProject() Then Exit Sub
        If IsWebService() Then Exit Sub


        Try
            If P_Msg <> "" Then Msg = P_Msg

            Dim ALFileContent As New ArrayList
            ALFileContent.Clear()

            Dim listaLinee() As String
            listaLinee = IOReadTextFile(FileLog)


            For I = 0 To UBound(listaLinee)
                ' The comparison ignores case and looks only at the 15-character name field at the
                ' start of each line.
                If UCase(Mid(listaLinee(I), 1, 15)) <> UCase(ConvSSFixedLength(GBLUSER_NAME, 15, False)) Then
                    ALFileContent.Add(listaLinee(I))
                End If
            Next

            ' With an empty message, the current user's line is only removed.
            If Conv(Msg) <> "" Then

                Dim StrWriteLine As String
                StrWriteLine = ConvSSFixedLength(GBLUSER_NAME, 15, False) & " " & Now & " " & Msg
                ALFileContent.Add(StrWriteLine)
            End If

            'Scrivi
            Dim Result As Boolean
            ' Any failure while reading or rewriting the file is ignored.
            Result = IOWriteTextFile(FileLog, ALFileContent)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub WriteLog(Optional ByVal P_Msg As String = "")

        If IsWebProject() Then Exit Sub
        If IsWebService() Then Exit Sub

        'SE SONO IN ERRORE LO SCRIVO AL MOMENTO SENZA AVVISO
        If Not APPLICATION_LOG_ENABLED And Not IsError Then
            Exit Sub
        End If

        Try
            If P_Msg <> "" Then Msg = P_Msg

            Dim TYPELOG As String = "??"
            ' LTUser is redirected to WriteLog_Users; every other kind gets a label for the TP
            ' field.
            Select Case LT
                Case LogType.LTUser
                    WriteLog_Users(Msg)
                    Exit Sub
                Case LogType.LTError
                    TYPELOG = "ERROR"
                Case LogType.LTUnexpectedError
                    TYPELOG = "ERROR_UNX"
                Case LogType.LTManagedInternalError
                    TYPELOG = "ERROR_MNG"
                Case LogType.LTMessage
                    TYPELOG = "MESSAGE"
                Case LogType.LTInfo
                    TYPELOG = "INFO"
                Case LogType.LTDebug
                    TYPELOG = "DEBUG"
            End Select

            Dim StrWriteLine As String
            ' Errors become a block: a header with kind, time with milliseconds and user, then the
            ' message, then a separator line. Other kinds are one line, with the message right
            ' after the user field.
            Select Case LT
                Case LogType.LTError, LogType.LTUnexpectedError, LogType.LTManagedInternalError
                    StrWriteLine = "TP:" + ConvSSFixedLength(TYPELOG, 10, False) & "TM:" & Now & "." & ConvNSConZero(Now.Millisecond, 3) & " UN:" & ConvSSFixedLength(GBLUSER_NAME, 15, False) & vbCrLf
                    StrWriteLine = StrWriteLine + Msg & vbCrLf
                    StrWriteLine = StrWriteLine & "----------------------------------------------" & vbCrLf
                Case Else
                    StrWriteLine = "TP:" + ConvSSFixedLength(TYPELOG, 10, False) & "TM:" & Now & "." & ConvNSConZero(Now.Millisecond, 3) & " UN:" & ConvSSFixedLength(GBLUSER_NAME, 15, False) & Msg
            End Select

            Dim Resp As Boolean

            ' Entries are appended to the file, and exceptions here are swallowed so the caller is
            ' not interrupted.
            Resp = IOWriteTextFile_Append(FileLog, StrWriteLine)
        Catch ex As Exception

        End Try

    End Sub
End Class
