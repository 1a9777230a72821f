Imports ClsB_Base.ServiceReference1

''' <summary>
''' The database reached through the DbService web service ("WS;SERVICE=url;TIPODB=A|S;NOMEDB=..;
''' USER=..;PASSWORD=..;CONNECTIONSTRING=..|") and the reports sent to the central service.
''' </summary>
Partial Public Module DBFunct

    ''' <summary>
    ''' Service client shared by every web-service call in this module; GetServizioDatabase creates
    ''' it on first use and then always hands back the same instance.
    ''' </summary>
    Public WS_ServizioDatabase As DbServiceSoapClient = Nothing
    ''' <summary>
    ''' Sign-in result kept for the life of the process once GetLoginDataService has obtained it;
    ''' nothing here clears it, so a later change of connection string keeps the first sign-in.
    ''' </summary>
    Public WS_LoginDataService As LoginData = Nothing

    ''' <summary>
    ''' Address of the central service that receives error and log reports
    ''' (APPLICATION_TRACEERROR_GNDBSERVICE); this machine unless set.
    ''' </summary>
    Public GNDBSERVICE_URL As String = "http://127.0.0.1/DbService.asmx"

    ''' <summary>
    ''' Builds a client for any service address. An address starting with HTTPS gets transport
    ''' security. The receive limit is raised to Integer.MaxValue so that large DataSet XML or
    ''' downloaded files are not rejected by the binding's default size limit.
    ''' </summary>
    Private Function NuovoClient(ByVal Url As String) As DbServiceSoapClient
        Dim B As New System.ServiceModel.BasicHttpBinding
        If UCase(Url).StartsWith("HTTPS") Then B.Security.Mode = System.ServiceModel.BasicHttpSecurityMode.Transport
        B.MaxReceivedMessageSize = Integer.MaxValue
        Return New DbServiceSoapClient(B, New System.ServiceModel.EndpointAddress(Url))
    End Function

    Public Function GetServizioDatabase() As DbServiceSoapClient
        ' The SERVICE value of the connection string is read only on this first call; later
        ' changes to it are not seen.
        If WS_ServizioDatabase Is Nothing Then WS_ServizioDatabase = NuovoClient(WS_GetValueFromConnectionString("SERVICE"))
        Return WS_ServizioDatabase
    End Function

    ''' <summary>
    ''' Signs in to the service once; Nothing when not working through the web service.
    ''' </summary>
    Public Function GetLoginDataService() As LoginData
        If Not WS_IsWebService() Then Return Nothing
        If WS_LoginDataService Is Nothing Then
            Dim CS As String = FindBasicConnectionString()
            ' CONNECTIONSTRING is cut out by hand, up to the first "|", because its value contains
            ' ";" of its own. WS_GetValueFromConnectionString splits on ";" and would return only
            ' "Data Source=x" from "CONNECTIONSTRING=Data Source=x;Initial Catalog=y|".
            Dim P As Integer = InStr(UCase(CS), "CONNECTIONSTRING=")
            If P > 0 Then
                Dim Inner As String = Mid(CS, P + Len("CONNECTIONSTRING="))
                If InStr(Inner, "|") > 0 Then Inner = Left(Inner, InStr(Inner, "|") - 1)
                WS_LoginDataService = GetServizioDatabase().Init_SetConnectionString_2(Inner, WS_GetValueFromConnectionString("NOMEDB"), "", WS_GetValueFromConnectionString("USER"), WS_GetValueFromConnectionString("PASSWORD"), GBLPERS_CULTURE)
            Else
                ' With no inner connection string, the sign-in uses only the database name, user
                ' and password.
                WS_LoginDataService = GetServizioDatabase().Init_SetUser(WS_GetValueFromConnectionString("NOMEDB"), "", WS_GetValueFromConnectionString("USER"), WS_GetValueFromConnectionString("PASSWORD"), GBLPERS_CULTURE)
            End If
        End If
        Return WS_LoginDataService
    End Function

    ''' <summary>
    ''' Rows of the query, read from the DataSet XML the service returns.
    ''' </summary>
    Public Function WS_ExecuteSelect(ByVal SQL As String) As DataSet
        Dim DS As New DataSet
        Try
            ' The service reports a failure as text in ReturnMessage rather than as a fault.
            ' Turning it into an exception sends it down the same reporting path as a transport
            ' error.
            Dim R As ServiceString = GetServizioDatabase().UTL_SQLQuery(GetLoginDataService(), SQL)
            If Conv(R.ReturnMessage, VariantType.String, "") <> "" Then Throw New Exception(R.ReturnMessage)
            ' ReadSchema takes the column types from the XML itself, so values keep their types
            ' instead of all becoming strings.
            DS.ReadXml(New System.IO.StringReader(R.Value), XmlReadMode.ReadSchema)
        Catch ex As Exception
            Dim Err As New Errore
            ' After the report, the DataSet is returned with no tables, so callers see no rows
            ' rather than an exception.
            Err.ManagedInternalError("", "DBFunct.WS_ExecuteSelect", ErrInt.DbSelectFailed, "Query failed : " & SQL & CRLF & CRLF & ex.Message, Nothing, True)
        End Try
        Return DS
    End Function

    Private Function WS_ExecuteSQL(ByVal SQL As String, ByVal ErrorMsg As String, ByVal bSelect As Boolean, ByRef RowCount As Integer, ByVal MaxRighe As Long, ByVal bTracciaErrori As Boolean, ByVal bMostraMessaggio As Boolean) As Integer
        Try
            If bSelect Then
                Dim DS As DataSet = WS_ExecuteSelect(SQL)
                ' When the query failed and the DataSet has no tables, RowCount keeps the value
                ' the caller passed in.
                If DS.Tables.Count > 0 Then RowCount = DS.Tables(0).Rows.Count
                Return ErrInt.NoErr
            End If
            ' CInt raises an overflow for a MaxRighe beyond the Integer range; the Catch below
            ' then turns that into an error code.
            Dim R As ServiceString = GetServizioDatabase().UTL_SQLCommand(GetLoginDataService(), SQL, CInt(MaxRighe))
            If Conv(R.ReturnMessage, VariantType.String, "") <> "" Then Throw New Exception(R.ReturnMessage)
            ' The changed-row count arrives as text; anything that is not a number gives 0.
            RowCount = Conv(R.Value, VariantType.Integer, 0)
            Return ErrInt.NoErr
        Catch ex As Exception
            ' The code comes from the first word of the SQL: "update T set ..." gives
            ' DbUpdateFailed, and an unknown first word gives DbCommandFailed.
            Dim Esito As Integer = ExecuteSQL_CodiceErrore(SQL)
            If bTracciaErrori Then
                Dim Err As New Errore
                Err.ManagedInternalError("", "DBFunct.ExecuteSQL", Esito, Trim(ErrorMsg & " Query failed : ") & " " & SQL & CRLF & CRLF & ex.Message, Nothing, True)
            End If
            If bMostraMessaggio Then ExecuteSQL_MostraMessaggio(Esito, ErrorMsg, SQL)
            Return Esito
        End Try
    End Function

    ''' <summary>
    ''' Sends an error report to the central service; a failure to send is ignored.
    ''' </summary>
    Public Sub GNWebService_WriteError(ByVal Source As String, ByVal DescErr As String, Optional ByVal DescErrPlus As String = "")
        Try
            ' A fresh client is made on GNDBSERVICE_URL, not on the database service, so reports
            ' are sent even when the database is not reached through the web service.
            NuovoClient(GNDBSERVICE_URL).UTL_GN5_Error(GetCOMPANY_NAME(), Source, DescErr, DescErrPlus, "", APPLICATION_VERSION, "")
        Catch ex As Exception
        End Try
    End Sub

    Public Sub GNWebService_WriteLog(ByVal Source As String, ByVal DescLog As String)
        Try
            ' As with errors, a failure to send the log is swallowed so that logging never raises.
            NuovoClient(GNDBSERVICE_URL).UTL_GN5_Log(GetCOMPANY_NAME(), Source, DescLog, "", APPLICATION_VERSION, "")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Sends a file to the company's public files on the service; 0 when sent.</summary>
    Public Function WS_UTL_UploadFile_AppDeskTop(ByVal NF As String, ByVal NomeFile As String, ByVal NomeDB As String) As Long
        Try
            ' The whole file is read into memory and stored in the "public" folder under NomeFile.
            ' A missing file or any returned message gives 1.
            Dim R As ServiceString = GetServizioDatabase().UTL_UploadFile(GetLoginDataService(), System.IO.File.ReadAllBytes(NF), "public", NomeFile)
            If Conv(R.ReturnMessage, VariantType.String, "") <> "" Then Return 1
            Return 0
        Catch ex As Exception
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Downloads the database file NomeDB from the service into FileDest: 0 when done, 1 when not.
    ''' </summary>
    Public Function WS_UTL_DownloadFile(ByVal NomeDB As String, ByVal FileDest As String, Optional ByVal NOT_USED As Boolean = False) As Long
        Try
            ' An empty folder name is sent with NomeDB as the file name. WriteAllBytes replaces
            ' FileDest if it already exists.
            Dim B As Byte() = GetServizioDatabase().UTL_DownloadFile(GetLoginDataService(), "", NomeDB)
            If B Is Nothing Then Return 1
            System.IO.File.WriteAllBytes(FileDest, B)
            Return 0
        Catch ex As Exception
            Return 1
        End Try
    End Function

End Module
