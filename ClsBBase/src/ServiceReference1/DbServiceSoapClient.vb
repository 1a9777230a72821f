' Calls a remote SOAP service through WCF. DbServiceSoapClient inherits ClientBase(Of
' DbServiceSoap), which builds the channel from a binding and an endpoint, and it implements the
' DbServiceSoap contract. Every operation comes as a pair of methods. One takes a request message
' and forwards it unchanged to MyBase.Channel. The other takes plain arguments, copies them one to
' one into a new request Body, calls the first through the DbServiceSoap interface and returns the
' single result field of the response Body. Init_SetUser, Init_SetConnectionString and
' Init_SetConnectionString_2 return a LoginData, and most other wrappers take one as iLoginData,
' so that value is the state a caller carries between calls; the class itself keeps nothing beyond
' what ClientBase holds, and no exception is caught anywhere in it.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' Each instance owns one WCF channel and its communication state, inherited from ClientBase.
    ''' After a transport error or timeout that channel becomes faulted, and every later call on the
    ''' same instance throws CommunicationObjectFaultedException, so callers create a new client
    ''' instead of retrying on the old one. Close on a faulted client also throws, so a faulted
    ''' client is released with Abort. DebuggerStepThrough makes the debugger step over these
    ''' members rather than into them.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class DbServiceSoapClient
        Inherits System.ServiceModel.ClientBase(Of DbServiceSoap)
        Implements DbServiceSoap
        
        ''' <summary>
        ''' Reads the binding and the address from the application configuration. This succeeds only
        ''' when exactly one endpoint for the DbServiceSoap contract is configured; with none, or
        ''' with several, ClientBase throws InvalidOperationException.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Picks the configuration endpoint whose name equals endpointConfigurationName, so several
        ''' endpoints for the same contract can exist side by side. A name that matches none of them
        ''' makes ClientBase throw InvalidOperationException.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Takes the binding and behaviours from the named configuration endpoint but replaces its
        ''' address with remoteAddress. ClientBase turns that string into an EndpointAddress, so it
        ''' has to be an absolute URI, or construction fails.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Works like the string overload, except that the caller passes a ready EndpointAddress,
        ''' which can also carry an identity and headers for the endpoint.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Skips the configuration file entirely. Because the binding object is the only source of
        ''' timeouts, message-size quotas and security settings, those values have to be set on it
        ''' before it is passed in.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Message form of the licence check. It passes the whole request to MyBase.Channel, which
        ''' opens the client on first use, and returns the response message as received.
        ''' EditorBrowsable Advanced hides it from IntelliSense under default settings, which steers
        ''' callers to the flat overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN_VerifyPREMIUMLic(ByVal request As UTL_GN_VerifyPREMIUMLicRequest) As UTL_GN_VerifyPREMIUMLicResponse Implements DbServiceSoap.UTL_GN_VerifyPREMIUMLic
            Return MyBase.Channel.UTL_GN_VerifyPREMIUMLic(request)
        End Function
        
        ''' <summary>
        ''' Flat wrapper: each of its fifteen arguments goes into the field of the same name in a
        ''' new UTL_GN_VerifyPREMIUMLicRequestBody. Nearly all of them are Strings, so swapping two
        ''' of them still compiles and sends the values in the wrong fields. DataDir is a Date, a
        ''' value type, so it can never be Nothing; passing Nothing in VB yields Date.MinValue.
        ''' </summary>
        Public Function UTL_GN_VerifyPREMIUMLic(ByVal RagSoc As String, ByVal Indi As String, ByVal Com As String, ByVal PIVA As String, ByVal Settore As String, ByVal Tel As String, ByVal Fax As String, ByVal Email As String, ByVal Web As String, ByVal Version As String, ByVal DataDir As Date, ByVal CodID As String, ByVal PremiumKEY As String, ByVal Utente As String, ByVal CAMPO_LIBERO As String) As String
            Dim inValue As UTL_GN_VerifyPREMIUMLicRequest = New UTL_GN_VerifyPREMIUMLicRequest
            ' The request is created with its parameterless constructor, and Body is then assigned
            ' here explicitly, so the field assignments that follow write into this new body
            ' object.
            inValue.Body = New UTL_GN_VerifyPREMIUMLicRequestBody
            inValue.Body.RagSoc = RagSoc
            inValue.Body.Indi = Indi
            inValue.Body.Com = Com
            inValue.Body.PIVA = PIVA
            inValue.Body.Settore = Settore
            inValue.Body.Tel = Tel
            inValue.Body.Fax = Fax
            inValue.Body.Email = Email
            inValue.Body.Web = Web
            inValue.Body.Version = Version
            inValue.Body.DataDir = DataDir
            inValue.Body.CodID = CodID
            inValue.Body.PremiumKEY = PremiumKEY
            inValue.Body.Utente = Utente
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            ' The call goes through a cast to DbServiceSoap rather than a member name of this
            ' class. That way it always reaches whichever member carries Implements
            ' DbServiceSoap.UTL_GN_VerifyPREMIUMLic, whatever that member is called. Converting Me
            ' to an interface it implements is a widening conversion, so Option Strict accepts it.
            Dim retVal As UTL_GN_VerifyPREMIUMLicResponse = CType(Me,DbServiceSoap).UTL_GN_VerifyPREMIUMLic(inValue)
            ' Only the single result string of the response Body is handed back. If the response
            ' arrives with Body set to Nothing, this member access throws NullReferenceException
            ' instead of returning Nothing.
            Return retVal.Body.UTL_GN_VerifyPREMIUMLicResult
        End Function
        
        ''' <summary>
        ''' This member carries a ServiceReference1_DbServiceSoap_ prefix instead of the plain
        ''' operation name, but its Implements clause still binds it to
        ''' DbServiceSoap.UTL_GN_GetPremiumKey. Callers through the interface, and the flat wrapper
        ''' below, depend on that clause and not on the class-level name.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ServiceReference1_DbServiceSoap_UTL_GN_GetPremiumKey(ByVal request As UTL_GN_GetPremiumKeyRequest) As UTL_GN_GetPremiumKeyResponse Implements DbServiceSoap.UTL_GN_GetPremiumKey
            Return MyBase.Channel.UTL_GN_GetPremiumKey(request)
        End Function
        
        ''' <summary>
        ''' Sends only RagSocInput and returns the service's String result. No trimming and no empty
        ''' or Nothing check happens on either side of the call.
        ''' </summary>
        Public Function UTL_GN_GetPremiumKey(ByVal RagSocInput As String) As String
            Dim inValue As UTL_GN_GetPremiumKeyRequest = New UTL_GN_GetPremiumKeyRequest
            inValue.Body = New UTL_GN_GetPremiumKeyRequestBody
            inValue.Body.RagSocInput = RagSocInput
            Dim retVal As UTL_GN_GetPremiumKeyResponse = CType(Me,DbServiceSoap).UTL_GN_GetPremiumKey(inValue)
            Return retVal.Body.UTL_GN_GetPremiumKeyResult
        End Function
        
        ''' <summary>
        ''' Forwards the GetDate request message, whose body has no fields, and returns the full
        ''' response message for the flat overload below to unwrap.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_GetDate(ByVal request As UTL_GN5_GetDateRequest) As UTL_GN5_GetDateResponse Implements DbServiceSoap.UTL_GN5_GetDate
            Return MyBase.Channel.UTL_GN5_GetDate(request)
        End Function
        
        ''' <summary>
        ''' Takes no arguments but still builds an empty UTL_GN5_GetDateRequestBody, so a body is
        ''' always part of the request. The result comes back as a String, not a Date, and nothing
        ''' here parses it or applies a culture.
        ''' </summary>
        Public Function UTL_GN5_GetDate() As String
            Dim inValue As UTL_GN5_GetDateRequest = New UTL_GN5_GetDateRequest
            inValue.Body = New UTL_GN5_GetDateRequestBody
            Dim retVal As UTL_GN5_GetDateResponse = CType(Me,DbServiceSoap).UTL_GN5_GetDate(inValue)
            Return retVal.Body.UTL_GN5_GetDateResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_GN5_GetPPK; it hands the prepared request to MyBase.Channel without
        ''' reading any of its fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_GetPPK(ByVal request As UTL_GN5_GetPPKRequest) As UTL_GN5_GetPPKResponse Implements DbServiceSoap.UTL_GN5_GetPPK
            Return MyBase.Channel.UTL_GN5_GetPPK(request)
        End Function
        
        ''' <summary>
        ''' Copies six strings into the request body, CTRLVersion and CtrlKeyX6 among them. Those
        ''' two fields recur in every UTL_GN5_ wrapper that takes arguments, so whatever values a
        ''' caller supplies for them reach all of those operations alike.
        ''' </summary>
        Public Function UTL_GN5_GetPPK(ByVal RagSocInput As String, ByVal MotivoGetPPK As String, ByVal FunzioneInput As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As UTL_GN5_GetPPKRequest = New UTL_GN5_GetPPKRequest
            inValue.Body = New UTL_GN5_GetPPKRequestBody
            inValue.Body.RagSocInput = RagSocInput
            inValue.Body.MotivoGetPPK = MotivoGetPPK
            inValue.Body.FunzioneInput = FunzioneInput
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As UTL_GN5_GetPPKResponse = CType(Me,DbServiceSoap).UTL_GN5_GetPPK(inValue)
            Return retVal.Body.UTL_GN5_GetPPKResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_GN5_Start. No exception is caught here, so a FaultException from the
        ''' service, or a CommunicationException or TimeoutException from the transport, reaches the
        ''' caller of either overload.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_Start(ByVal request As UTL_GN5_StartRequest) As UTL_GN5_StartResponse Implements DbServiceSoap.UTL_GN5_Start
            Return MyBase.Channel.UTL_GN5_Start(request)
        End Function
        
        ''' <summary>
        ''' Takes twenty-seven String arguments, the longest list in the client, and copies each
        ''' into the body field of the same name. Every parameter shares one type, so the compiler
        ''' cannot catch transposed arguments; named arguments such as RagSoc:=value keep call sites
        ''' independent of position.
        ''' </summary>
        Public Function UTL_GN5_Start(ByVal RagSoc As String, ByVal Indi As String, ByVal Zip As String, ByVal Com As String, ByVal Prov As String, ByVal Stato As String, ByVal PIVA As String, ByVal CFIS As String, ByVal Tel As String, ByVal Fax As String, ByVal Email As String, ByVal Referente As String, ByVal Settore As String, ByVal DescrAtt As String, ByVal Dimensioni As String, ByVal Skype As String, ByVal Web As String, ByVal SedeLegale As String, ByVal NoteAz As String, ByVal Blob As String, ByVal CodID As String, ByVal PremiumKEY As String, ByVal Utente As String, ByVal DatiInst As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As UTL_GN5_StartRequest = New UTL_GN5_StartRequest
            inValue.Body = New UTL_GN5_StartRequestBody
            inValue.Body.RagSoc = RagSoc
            inValue.Body.Indi = Indi
            inValue.Body.Zip = Zip
            inValue.Body.Com = Com
            inValue.Body.Prov = Prov
            inValue.Body.Stato = Stato
            inValue.Body.PIVA = PIVA
            inValue.Body.CFIS = CFIS
            inValue.Body.Tel = Tel
            inValue.Body.Fax = Fax
            inValue.Body.Email = Email
            inValue.Body.Referente = Referente
            inValue.Body.Settore = Settore
            inValue.Body.DescrAtt = DescrAtt
            inValue.Body.Dimensioni = Dimensioni
            inValue.Body.Skype = Skype
            inValue.Body.Web = Web
            inValue.Body.SedeLegale = SedeLegale
            inValue.Body.NoteAz = NoteAz
            ' Blob is a String here, not a byte array, so any binary content has to be turned into
            ' text by the caller before this call.
            inValue.Body.Blob = Blob
            inValue.Body.CodID = CodID
            inValue.Body.PremiumKEY = PremiumKEY
            inValue.Body.Utente = Utente
            inValue.Body.DatiInst = DatiInst
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As UTL_GN5_StartResponse = CType(Me,DbServiceSoap).UTL_GN5_Start(inValue)
            Return retVal.Body.UTL_GN5_StartResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_GN5_VerifyAnag. EditorBrowsable changes only how IntelliSense lists
        ''' it, so the method stays public and callable.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_VerifyAnag(ByVal request As UTL_GN5_VerifyAnagRequest) As UTL_GN5_VerifyAnagResponse Implements DbServiceSoap.UTL_GN5_VerifyAnag
            Return MyBase.Channel.UTL_GN5_VerifyAnag(request)
        End Function
        
        ''' <summary>
        ''' Takes twenty-four strings: the UTL_GN5_Start list without CodID, PremiumKEY, Utente and
        ''' DatiInst, but with an extra Fonte. The service's String reply is returned unchanged.
        ''' </summary>
        Public Function UTL_GN5_VerifyAnag(ByVal RagSoc As String, ByVal Indi As String, ByVal Zip As String, ByVal Com As String, ByVal Prov As String, ByVal Stato As String, ByVal PIVA As String, ByVal CFIS As String, ByVal Tel As String, ByVal Fax As String, ByVal Email As String, ByVal Referente As String, ByVal Settore As String, ByVal DescrAtt As String, ByVal Dimensioni As String, ByVal Skype As String, ByVal Web As String, ByVal SedeLegale As String, ByVal NoteAz As String, ByVal Fonte As String, ByVal Blob As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As UTL_GN5_VerifyAnagRequest = New UTL_GN5_VerifyAnagRequest
            inValue.Body = New UTL_GN5_VerifyAnagRequestBody
            inValue.Body.RagSoc = RagSoc
            inValue.Body.Indi = Indi
            inValue.Body.Zip = Zip
            inValue.Body.Com = Com
            inValue.Body.Prov = Prov
            inValue.Body.Stato = Stato
            inValue.Body.PIVA = PIVA
            inValue.Body.CFIS = CFIS
            inValue.Body.Tel = Tel
            inValue.Body.Fax = Fax
            inValue.Body.Email = Email
            inValue.Body.Referente = Referente
            inValue.Body.Settore = Settore
            inValue.Body.DescrAtt = DescrAtt
            inValue.Body.Dimensioni = Dimensioni
            inValue.Body.Skype = Skype
            inValue.Body.Web = Web
            inValue.Body.SedeLegale = SedeLegale
            inValue.Body.NoteAz = NoteAz
            ' Fonte is the one field in this body that UTL_GN5_Start does not send. It sits
            ' between NoteAz and Blob in both the parameter list and the assignments.
            inValue.Body.Fonte = Fonte
            inValue.Body.Blob = Blob
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As UTL_GN5_VerifyAnagResponse = CType(Me,DbServiceSoap).UTL_GN5_VerifyAnag(inValue)
            Return retVal.Body.UTL_GN5_VerifyAnagResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_GN5_Error, which the flat overload below reaches through the
        ''' interface cast.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_Error(ByVal request As UTL_GN5_ErrorRequest) As UTL_GN5_ErrorResponse Implements DbServiceSoap.UTL_GN5_Error
            Return MyBase.Channel.UTL_GN5_Error(request)
        End Function
        
        ''' <summary>
        ''' Packs an error report in which Source, DescErr and DescErrPlus travel as separate
        ''' fields; the String reply is returned without interpretation. An exception raised by this
        ''' call itself is not caught, so a caller reporting an error from inside a Catch block
        ''' needs handling of its own around it.
        ''' </summary>
        Public Function UTL_GN5_Error(ByVal RagSoc As String, ByVal Source As String, ByVal DescErr As String, ByVal DescErrPlus As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As UTL_GN5_ErrorRequest = New UTL_GN5_ErrorRequest
            inValue.Body = New UTL_GN5_ErrorRequestBody
            inValue.Body.RagSoc = RagSoc
            inValue.Body.Source = Source
            inValue.Body.DescErr = DescErr
            inValue.Body.DescErrPlus = DescErrPlus
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As UTL_GN5_ErrorResponse = CType(Me,DbServiceSoap).UTL_GN5_Error(inValue)
            Return retVal.Body.UTL_GN5_ErrorResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_GN5_Log, passed straight to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_Log(ByVal request As UTL_GN5_LogRequest) As UTL_GN5_LogResponse Implements DbServiceSoap.UTL_GN5_Log
            Return MyBase.Channel.UTL_GN5_Log(request)
        End Function
        
        ''' <summary>
        ''' Same shape as UTL_GN5_Error, but with a single DescLog text in place of the two error
        ''' descriptions. The other five fields are filled the same way.
        ''' </summary>
        Public Function UTL_GN5_Log(ByVal RagSoc As String, ByVal Source As String, ByVal DescLog As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As UTL_GN5_LogRequest = New UTL_GN5_LogRequest
            inValue.Body = New UTL_GN5_LogRequestBody
            inValue.Body.RagSoc = RagSoc
            inValue.Body.Source = Source
            inValue.Body.DescLog = DescLog
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As UTL_GN5_LogResponse = CType(Me,DbServiceSoap).UTL_GN5_Log(inValue)
            Return retVal.Body.UTL_GN5_LogResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_GN5_WriteBinaryFile. The whole byte array travels inside one SOAP
        ''' message, so its size is limited by the message quotas configured for the binding on each
        ''' end.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_WriteBinaryFile(ByVal request As UTL_GN5_WriteBinaryFileRequest) As UTL_GN5_WriteBinaryFileResponse Implements DbServiceSoap.UTL_GN5_WriteBinaryFile
            Return MyBase.Channel.UTL_GN5_WriteBinaryFile(request)
        End Function
        
        ''' <summary>
        ''' Sends NomeFile and the bytes of bArray together in one request. Nothing here splits
        ''' large arrays, whereas UTL_UploadDatabase_UploadBlock carries one indexed block per call;
        ''' a Nothing bArray is put into the body as it is.
        ''' </summary>
        Public Function UTL_GN5_WriteBinaryFile(ByVal RagSoc As String, ByVal NomeFile As String, ByVal bArray() As Byte, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As UTL_GN5_WriteBinaryFileRequest = New UTL_GN5_WriteBinaryFileRequest
            inValue.Body = New UTL_GN5_WriteBinaryFileRequestBody
            inValue.Body.RagSoc = RagSoc
            inValue.Body.NomeFile = NomeFile
            inValue.Body.bArray = bArray
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As UTL_GN5_WriteBinaryFileResponse = CType(Me,DbServiceSoap).UTL_GN5_WriteBinaryFile(inValue)
            Return retVal.Body.UTL_GN5_WriteBinaryFileResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_GN5_WriteTextFile, forwarded unchanged to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_WriteTextFile(ByVal request As UTL_GN5_WriteTextFileRequest) As UTL_GN5_WriteTextFileResponse Implements DbServiceSoap.UTL_GN5_WriteTextFile
            Return MyBase.Channel.UTL_GN5_WriteTextFile(request)
        End Function
        
        ''' <summary>
        ''' Text counterpart of UTL_GN5_WriteBinaryFile: the content travels as the String StrInput,
        ''' so neither the caller nor this wrapper converts it to bytes.
        ''' </summary>
        Public Function UTL_GN5_WriteTextFile(ByVal RagSoc As String, ByVal NomeFile As String, ByVal StrInput As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As UTL_GN5_WriteTextFileRequest = New UTL_GN5_WriteTextFileRequest
            inValue.Body = New UTL_GN5_WriteTextFileRequestBody
            inValue.Body.RagSoc = RagSoc
            inValue.Body.NomeFile = NomeFile
            inValue.Body.StrInput = StrInput
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As UTL_GN5_WriteTextFileResponse = CType(Me,DbServiceSoap).UTL_GN5_WriteTextFile(inValue)
            Return retVal.Body.UTL_GN5_WriteTextFileResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_GN5_SERVICE_WriteFile.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_SERVICE_WriteFile(ByVal request As UTL_GN5_SERVICE_WriteFileRequest) As UTL_GN5_SERVICE_WriteFileResponse Implements DbServiceSoap.UTL_GN5_SERVICE_WriteFile
            Return MyBase.Channel.UTL_GN5_SERVICE_WriteFile(request)
        End Function
        
        ''' <summary>
        ''' Names its target with CodCli and PrefissoPKey, where the other UTL_GN5_ write wrappers
        ''' use RagSoc and NomeFile. The text itself again travels as StrInput.
        ''' </summary>
        Public Function UTL_GN5_SERVICE_WriteFile(ByVal CodCli As String, ByVal PrefissoPKey As String, ByVal StrInput As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As UTL_GN5_SERVICE_WriteFileRequest = New UTL_GN5_SERVICE_WriteFileRequest
            inValue.Body = New UTL_GN5_SERVICE_WriteFileRequestBody
            inValue.Body.CodCli = CodCli
            inValue.Body.PrefissoPKey = PrefissoPKey
            inValue.Body.StrInput = StrInput
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As UTL_GN5_SERVICE_WriteFileResponse = CType(Me,DbServiceSoap).UTL_GN5_SERVICE_WriteFile(inValue)
            Return retVal.Body.UTL_GN5_SERVICE_WriteFileResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_GN5_SERVICE_ReadFile.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_SERVICE_ReadFile(ByVal request As UTL_GN5_SERVICE_ReadFileRequest) As UTL_GN5_SERVICE_ReadFileResponse Implements DbServiceSoap.UTL_GN5_SERVICE_ReadFile
            Return MyBase.Channel.UTL_GN5_SERVICE_ReadFile(request)
        End Function
        
        ''' <summary>
        ''' Keyed by CodCli alone and sends no PrefissoPKey. The String result is returned as
        ''' received.
        ''' </summary>
        Public Function UTL_GN5_SERVICE_ReadFile(ByVal CodCli As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As UTL_GN5_SERVICE_ReadFileRequest = New UTL_GN5_SERVICE_ReadFileRequest
            inValue.Body = New UTL_GN5_SERVICE_ReadFileRequestBody
            inValue.Body.CodCli = CodCli
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As UTL_GN5_SERVICE_ReadFileResponse = CType(Me,DbServiceSoap).UTL_GN5_SERVICE_ReadFile(inValue)
            Return retVal.Body.UTL_GN5_SERVICE_ReadFileResult
        End Function
        
        ''' <summary>
        ''' Prefixed member that still implements DbServiceSoap.GetFile_Translator, so the interface
        ''' cast in the wrapper below lands here.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ServiceReference1_DbServiceSoap_GetFile_Translator(ByVal request As GetFile_TranslatorRequest) As GetFile_TranslatorResponse Implements DbServiceSoap.GetFile_Translator
            Return MyBase.Channel.GetFile_Translator(request)
        End Function
        
        ''' <summary>
        ''' Sends a Language string and returns the response's byte array directly. The array has to
        ''' fit within the binding's maxReceivedMessageSize; otherwise WCF throws a
        ''' CommunicationException before this method can return.
        ''' </summary>
        Public Function GetFile_Translator(ByVal Language As String) As Byte()
            Dim inValue As GetFile_TranslatorRequest = New GetFile_TranslatorRequest
            inValue.Body = New GetFile_TranslatorRequestBody
            inValue.Body.Language = Language
            Dim retVal As GetFile_TranslatorResponse = CType(Me,DbServiceSoap).GetFile_Translator(inValue)
            Return retVal.Body.GetFile_TranslatorResult
        End Function
        
        ''' <summary>
        ''' Message form of Init_GetAziende, taking a request whose body has no fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Init_GetAziende(ByVal request As Init_GetAziendeRequest) As Init_GetAziendeResponse Implements DbServiceSoap.Init_GetAziende
            Return MyBase.Channel.Init_GetAziende(request)
        End Function
        
        ''' <summary>
        ''' Builds an empty Init_GetAziendeRequestBody, the same pattern as UTL_GN5_GetDate, and
        ''' returns the response's ServiceString untouched. It asks for no LoginData.
        ''' </summary>
        Public Function Init_GetAziende() As ServiceString
            Dim inValue As Init_GetAziendeRequest = New Init_GetAziendeRequest
            inValue.Body = New Init_GetAziendeRequestBody
            Dim retVal As Init_GetAziendeResponse = CType(Me,DbServiceSoap).Init_GetAziende(inValue)
            Return retVal.Body.Init_GetAziendeResult
        End Function
        
        ''' <summary>
        ''' Message form of Init_SetUser.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Init_SetUser(ByVal request As Init_SetUserRequest) As Init_SetUserResponse Implements DbServiceSoap.Init_SetUser
            Return MyBase.Channel.Init_SetUser(request)
        End Function
        
        ''' <summary>
        ''' One of the three wrappers here that return a LoginData; the iLoginData parameters of
        ''' most other wrappers take that type. It sends database name, path, user, password and
        ''' culture. The password goes into the body as given, and how it is protected in transit
        ''' depends on the binding's security mode.
        ''' </summary>
        Public Function Init_SetUser(ByVal iDBName As String, ByVal iPath As String, ByVal iUser As String, ByVal iPassword As String, ByVal iCulture As String) As LoginData
            Dim inValue As Init_SetUserRequest = New Init_SetUserRequest
            inValue.Body = New Init_SetUserRequestBody
            inValue.Body.iDBName = iDBName
            inValue.Body.iPath = iPath
            inValue.Body.iUser = iUser
            inValue.Body.iPassword = iPassword
            inValue.Body.iCulture = iCulture
            Dim retVal As Init_SetUserResponse = CType(Me,DbServiceSoap).Init_SetUser(inValue)
            Return retVal.Body.Init_SetUserResult
        End Function
        
        ''' <summary>
        ''' Message form of Init_SetConnectionString.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Init_SetConnectionString(ByVal request As Init_SetConnectionStringRequest) As Init_SetConnectionStringResponse Implements DbServiceSoap.Init_SetConnectionString
            Return MyBase.Channel.Init_SetConnectionString(request)
        End Function
        
        ''' <summary>
        ''' Variant of Init_SetUser that sends one iConnString plus iCulture instead of separate
        ''' database, path and credential fields. It returns a LoginData the same way.
        ''' </summary>
        Public Function Init_SetConnectionString(ByVal iConnString As String, ByVal iCulture As String) As LoginData
            Dim inValue As Init_SetConnectionStringRequest = New Init_SetConnectionStringRequest
            inValue.Body = New Init_SetConnectionStringRequestBody
            inValue.Body.iConnString = iConnString
            inValue.Body.iCulture = iCulture
            Dim retVal As Init_SetConnectionStringResponse = CType(Me,DbServiceSoap).Init_SetConnectionString(inValue)
            Return retVal.Body.Init_SetConnectionStringResult
        End Function
        
        ''' <summary>
        ''' Message form of Init_SetConnectionString_2.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Init_SetConnectionString_2(ByVal request As Init_SetConnectionString_2Request) As Init_SetConnectionString_2Response Implements DbServiceSoap.Init_SetConnectionString_2
            Return MyBase.Channel.Init_SetConnectionString_2(request)
        End Function
        
        ''' <summary>
        ''' Sends both a connection string and the separate iDbName, iPath, iUser and iPassword
        ''' values that Init_SetUser uses. Both sets go into the body side by side, and this wrapper
        ''' does nothing to reconcile them.
        ''' </summary>
        Public Function Init_SetConnectionString_2(ByVal iConnString As String, ByVal iDbName As String, ByVal iPath As String, ByVal iUser As String, ByVal iPassword As String, ByVal iCulture As String) As LoginData
            Dim inValue As Init_SetConnectionString_2Request = New Init_SetConnectionString_2Request
            inValue.Body = New Init_SetConnectionString_2RequestBody
            inValue.Body.iConnString = iConnString
            inValue.Body.iDbName = iDbName
            inValue.Body.iPath = iPath
            inValue.Body.iUser = iUser
            inValue.Body.iPassword = iPassword
            inValue.Body.iCulture = iCulture
            Dim retVal As Init_SetConnectionString_2Response = CType(Me,DbServiceSoap).Init_SetConnectionString_2(inValue)
            Return retVal.Body.Init_SetConnectionString_2Result
        End Function
        
        ''' <summary>
        ''' Message form of Anag_GetListDataSetString.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Anag_GetListDataSetString(ByVal request As Anag_GetListDataSetStringRequest) As Anag_GetListDataSetStringResponse Implements DbServiceSoap.Anag_GetListDataSetString
            Return MyBase.Channel.Anag_GetListDataSetString(request)
        End Function
        
        ''' <summary>
        ''' Forwards iLoginData, a whereClause string and MaxRows. The clause text is copied
        ''' verbatim, with no quoting or escaping added, and MaxRows is not checked, so 0 or a
        ''' negative value reaches the service unchanged.
        ''' </summary>
        Public Function Anag_GetListDataSetString(ByVal iLoginData As LoginData, ByVal whereClause As String, ByVal MaxRows As Integer) As ServiceString
            Dim inValue As Anag_GetListDataSetStringRequest = New Anag_GetListDataSetStringRequest
            inValue.Body = New Anag_GetListDataSetStringRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.whereClause = whereClause
            inValue.Body.MaxRows = MaxRows
            Dim retVal As Anag_GetListDataSetStringResponse = CType(Me,DbServiceSoap).Anag_GetListDataSetString(inValue)
            Return retVal.Body.Anag_GetListDataSetStringResult
        End Function
        
        ''' <summary>
        ''' Message form of Anag_Read.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Anag_Read(ByVal request As Anag_ReadRequest) As Anag_ReadResponse Implements DbServiceSoap.Anag_Read
            Return MyBase.Channel.Anag_Read(request)
        End Function
        
        ''' <summary>
        ''' Reads by Codice and returns a ServiceClsAnag. Anag_Write and WWWClienti_Write take that
        ''' same type as ClsIn, so an object read here can be handed back to them without any
        ''' conversion.
        ''' </summary>
        Public Function Anag_Read(ByVal iLoginData As LoginData, ByVal Codice As String) As ServiceClsAnag
            Dim inValue As Anag_ReadRequest = New Anag_ReadRequest
            inValue.Body = New Anag_ReadRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Codice = Codice
            Dim retVal As Anag_ReadResponse = CType(Me,DbServiceSoap).Anag_Read(inValue)
            Return retVal.Body.Anag_ReadResult
        End Function
        
        ''' <summary>
        ''' Message form of Anag_Write, returning the response message whose Body holds a
        ''' ServiceString.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Anag_Write(ByVal request As Anag_WriteRequest) As Anag_WriteResponse Implements DbServiceSoap.Anag_Write
            Return MyBase.Channel.Anag_Write(request)
        End Function
        
        ''' <summary>
        ''' Sends a whole ServiceClsAnag as ClsIn together with iLoginData and returns a
        ''' ServiceString. Anag_Update, by contrast, takes only a Codice.
        ''' </summary>
        Public Function Anag_Write(ByVal iLoginData As LoginData, ByVal ClsIn As ServiceClsAnag) As ServiceString
            Dim inValue As Anag_WriteRequest = New Anag_WriteRequest
            inValue.Body = New Anag_WriteRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.ClsIn = ClsIn
            Dim retVal As Anag_WriteResponse = CType(Me,DbServiceSoap).Anag_Write(inValue)
            Return retVal.Body.Anag_WriteResult
        End Function
        
        ''' <summary>
        ''' Message form of Anag_Update.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Anag_Update(ByVal request As Anag_UpdateRequest) As Anag_UpdateResponse Implements DbServiceSoap.Anag_Update
            Return MyBase.Channel.Anag_Update(request)
        End Function
        
        ''' <summary>
        ''' Takes only iLoginData and a Codice string, with no record object, so none of the
        ''' record's fields are sent.
        ''' </summary>
        Public Function Anag_Update(ByVal iLoginData As LoginData, ByVal Codice As String) As ServiceString
            Dim inValue As Anag_UpdateRequest = New Anag_UpdateRequest
            inValue.Body = New Anag_UpdateRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Codice = Codice
            Dim retVal As Anag_UpdateResponse = CType(Me,DbServiceSoap).Anag_Update(inValue)
            Return retVal.Body.Anag_UpdateResult
        End Function
        
        ''' <summary>
        ''' Message form of Anag_Test.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Anag_Test(ByVal request As Anag_TestRequest) As Anag_TestResponse Implements DbServiceSoap.Anag_Test
            Return MyBase.Channel.Anag_Test(request)
        End Function
        
        ''' <summary>
        ''' Here and in Anag_Delete the code is named CodAnag, while Anag_Read and Anag_Update call
        ''' it Codice. Both are plain Strings, but they go into differently named body fields, which
        ''' matters when the message form is filled by hand.
        ''' </summary>
        Public Function Anag_Test(ByVal iLoginData As LoginData, ByVal CodAnag As String) As ServiceString
            Dim inValue As Anag_TestRequest = New Anag_TestRequest
            inValue.Body = New Anag_TestRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CodAnag = CodAnag
            Dim retVal As Anag_TestResponse = CType(Me,DbServiceSoap).Anag_Test(inValue)
            Return retVal.Body.Anag_TestResult
        End Function
        
        ''' <summary>
        ''' Message form of Anag_Delete.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Anag_Delete(ByVal request As Anag_DeleteRequest) As Anag_DeleteResponse Implements DbServiceSoap.Anag_Delete
            Return MyBase.Channel.Anag_Delete(request)
        End Function
        
        ''' <summary>
        ''' Deletes by CodAnag and returns a ServiceString. The wrapper neither confirms nor checks
        ''' the code, so an empty or Nothing CodAnag still goes out in the request.
        ''' </summary>
        Public Function Anag_Delete(ByVal iLoginData As LoginData, ByVal CodAnag As String) As ServiceString
            Dim inValue As Anag_DeleteRequest = New Anag_DeleteRequest
            inValue.Body = New Anag_DeleteRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CodAnag = CodAnag
            Dim retVal As Anag_DeleteResponse = CType(Me,DbServiceSoap).Anag_Delete(inValue)
            Return retVal.Body.Anag_DeleteResult
        End Function
        
        ''' <summary>
        ''' Message form of Anag_Print, returning the response message that carries the byte result.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Anag_Print(ByVal request As Anag_PrintRequest) As Anag_PrintResponse Implements DbServiceSoap.Anag_Print
            Return MyBase.Channel.Anag_Print(request)
        End Function
        
        ''' <summary>
        ''' Returns the response's byte array as it is. SaveFileOnServer is only forwarded as a
        ''' Boolean, and nothing here writes the bytes anywhere locally.
        ''' </summary>
        Public Function Anag_Print(ByVal iLoginData As LoginData, ByVal Codice As String, ByVal SaveFileOnServer As Boolean) As Byte()
            Dim inValue As Anag_PrintRequest = New Anag_PrintRequest
            inValue.Body = New Anag_PrintRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Codice = Codice
            inValue.Body.SaveFileOnServer = SaveFileOnServer
            Dim retVal As Anag_PrintResponse = CType(Me,DbServiceSoap).Anag_Print(inValue)
            Return retVal.Body.Anag_PrintResult
        End Function
        
        ''' <summary>
        ''' Message form of Maga_GetElencoArticoli.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Maga_GetElencoArticoli(ByVal request As Maga_GetElencoArticoliRequest) As Maga_GetElencoArticoliResponse Implements DbServiceSoap.Maga_GetElencoArticoli
            Return MyBase.Channel.Maga_GetElencoArticoli(request)
        End Function
        
        ''' <summary>
        ''' Nine values go into the request: the LoginData; the strings TipoElenco, Codice,
        ''' Descrizione, Famiglia, Categoria and CodCli; the GetDaDataOrdini date; and MaxRows.
        ''' GetDaDataOrdini is a Date, so it cannot be left out: passing Nothing sends
        ''' Date.MinValue.
        ''' </summary>
        Public Function Maga_GetElencoArticoli(ByVal iLoginData As LoginData, ByVal TipoElenco As String, ByVal Codice As String, ByVal Descrizione As String, ByVal Famiglia As String, ByVal Categoria As String, ByVal CodCli As String, ByVal GetDaDataOrdini As Date, ByVal MaxRows As Integer) As ServiceString
            Dim inValue As Maga_GetElencoArticoliRequest = New Maga_GetElencoArticoliRequest
            inValue.Body = New Maga_GetElencoArticoliRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.TipoElenco = TipoElenco
            inValue.Body.Codice = Codice
            inValue.Body.Descrizione = Descrizione
            inValue.Body.Famiglia = Famiglia
            inValue.Body.Categoria = Categoria
            inValue.Body.CodCli = CodCli
            inValue.Body.GetDaDataOrdini = GetDaDataOrdini
            inValue.Body.MaxRows = MaxRows
            Dim retVal As Maga_GetElencoArticoliResponse = CType(Me,DbServiceSoap).Maga_GetElencoArticoli(inValue)
            Return retVal.Body.Maga_GetElencoArticoliResult
        End Function
        
        ''' <summary>
        ''' Message form of Maga_Read.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Maga_Read(ByVal request As Maga_ReadRequest) As Maga_ReadResponse Implements DbServiceSoap.Maga_Read
            Return MyBase.Channel.Maga_Read(request)
        End Function
        
        ''' <summary>
        ''' The three Boolean flags LoadDetails, LoadPrices and LoadGiacenzeValore travel with the
        ''' code and are neither combined nor checked here. For example, False, False, False still
        ''' costs one round trip and returns whatever ServiceClsMaga comes back.
        ''' </summary>
        Public Function Maga_Read(ByVal iLoginData As LoginData, ByVal Codice As String, ByVal LoadDetails As Boolean, ByVal LoadPrices As Boolean, ByVal LoadGiacenzeValore As Boolean) As ServiceClsMaga
            Dim inValue As Maga_ReadRequest = New Maga_ReadRequest
            inValue.Body = New Maga_ReadRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Codice = Codice
            inValue.Body.LoadDetails = LoadDetails
            inValue.Body.LoadPrices = LoadPrices
            inValue.Body.LoadGiacenzeValore = LoadGiacenzeValore
            Dim retVal As Maga_ReadResponse = CType(Me,DbServiceSoap).Maga_Read(inValue)
            Return retVal.Body.Maga_ReadResult
        End Function
        
        ''' <summary>
        ''' Message form of Maga_Write.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Maga_Write(ByVal request As Maga_WriteRequest) As Maga_WriteResponse Implements DbServiceSoap.Maga_Write
            Return MyBase.Channel.Maga_Write(request)
        End Function
        
        ''' <summary>
        ''' Writes a ServiceClsMaga with the independent SaveDetails and SavePrices flags. The
        ''' client does not link these flags to the Load flags used in Maga_Read, so nothing here
        ''' stops an object read with LoadPrices False from being sent with SavePrices True.
        ''' </summary>
        Public Function Maga_Write(ByVal iLoginData As LoginData, ByVal ClsIn As ServiceClsMaga, ByVal SaveDetails As Boolean, ByVal SavePrices As Boolean) As ServiceString
            Dim inValue As Maga_WriteRequest = New Maga_WriteRequest
            inValue.Body = New Maga_WriteRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.ClsIn = ClsIn
            inValue.Body.SaveDetails = SaveDetails
            inValue.Body.SavePrices = SavePrices
            Dim retVal As Maga_WriteResponse = CType(Me,DbServiceSoap).Maga_Write(inValue)
            Return retVal.Body.Maga_WriteResult
        End Function
        
        ''' <summary>
        ''' Message form of Maga_Update.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Maga_Update(ByVal request As Maga_UpdateRequest) As Maga_UpdateResponse Implements DbServiceSoap.Maga_Update
            Return MyBase.Channel.Maga_Update(request)
        End Function
        
        ''' <summary>
        ''' Takes the same two flags as Maga_Write but names the article only by Codice and sends no
        ''' ServiceClsMaga.
        ''' </summary>
        Public Function Maga_Update(ByVal iLoginData As LoginData, ByVal Codice As String, ByVal SaveDetails As Boolean, ByVal SavePrices As Boolean) As ServiceString
            Dim inValue As Maga_UpdateRequest = New Maga_UpdateRequest
            inValue.Body = New Maga_UpdateRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Codice = Codice
            inValue.Body.SaveDetails = SaveDetails
            inValue.Body.SavePrices = SavePrices
            Dim retVal As Maga_UpdateResponse = CType(Me,DbServiceSoap).Maga_Update(inValue)
            Return retVal.Body.Maga_UpdateResult
        End Function
        
        ''' <summary>
        ''' Message form of Maga_Delete.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Maga_Delete(ByVal request As Maga_DeleteRequest) As Maga_DeleteResponse Implements DbServiceSoap.Maga_Delete
            Return MyBase.Channel.Maga_Delete(request)
        End Function
        
        ''' <summary>
        ''' Deletes by CodArt, the same name the article code has in WWW_GetPrice; Maga_Read and
        ''' Maga_Update call it Codice.
        ''' </summary>
        Public Function Maga_Delete(ByVal iLoginData As LoginData, ByVal CodArt As String) As ServiceString
            Dim inValue As Maga_DeleteRequest = New Maga_DeleteRequest
            inValue.Body = New Maga_DeleteRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CodArt = CodArt
            Dim retVal As Maga_DeleteResponse = CType(Me,DbServiceSoap).Maga_Delete(inValue)
            Return retVal.Body.Maga_DeleteResult
        End Function
        
        ''' <summary>
        ''' Message form of WWWClienti_Read.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function WWWClienti_Read(ByVal request As WWWClienti_ReadRequest) As WWWClienti_ReadResponse Implements DbServiceSoap.WWWClienti_Read
            Return MyBase.Channel.WWWClienti_Read(request)
        End Function
        
        ''' <summary>
        ''' Takes no LoginData, unlike the Anag_ wrappers. Instead iDBName, iPath and iCulture, the
        ''' same fields Init_SetUser sends, travel in the body alongside Codice, and the result is a
        ''' ServiceClsAnag.
        ''' </summary>
        Public Function WWWClienti_Read(ByVal iDBName As String, ByVal iPath As String, ByVal iCulture As String, ByVal Codice As String) As ServiceClsAnag
            Dim inValue As WWWClienti_ReadRequest = New WWWClienti_ReadRequest
            inValue.Body = New WWWClienti_ReadRequestBody
            inValue.Body.iDBName = iDBName
            inValue.Body.iPath = iPath
            inValue.Body.iCulture = iCulture
            inValue.Body.Codice = Codice
            Dim retVal As WWWClienti_ReadResponse = CType(Me,DbServiceSoap).WWWClienti_Read(inValue)
            Return retVal.Body.WWWClienti_ReadResult
        End Function
        
        ''' <summary>
        ''' Message form of WWWClienti_Write.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function WWWClienti_Write(ByVal request As WWWClienti_WriteRequest) As WWWClienti_WriteResponse Implements DbServiceSoap.WWWClienti_Write
            Return MyBase.Channel.WWWClienti_Write(request)
        End Function
        
        ''' <summary>
        ''' Write side of WWWClienti_Read: the same three connection fields plus a ServiceClsAnag as
        ''' ClsIn.
        ''' </summary>
        Public Function WWWClienti_Write(ByVal iDBName As String, ByVal iPath As String, ByVal iCulture As String, ByVal ClsIn As ServiceClsAnag) As ServiceString
            Dim inValue As WWWClienti_WriteRequest = New WWWClienti_WriteRequest
            inValue.Body = New WWWClienti_WriteRequestBody
            inValue.Body.iDBName = iDBName
            inValue.Body.iPath = iPath
            inValue.Body.iCulture = iCulture
            inValue.Body.ClsIn = ClsIn
            Dim retVal As WWWClienti_WriteResponse = CType(Me,DbServiceSoap).WWWClienti_Write(inValue)
            Return retVal.Body.WWWClienti_WriteResult
        End Function
        
        ''' <summary>
        ''' Message form of WWWECOMMERCE_Insert.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function WWWECOMMERCE_Insert(ByVal request As WWWECOMMERCE_InsertRequest) As WWWECOMMERCE_InsertResponse Implements DbServiceSoap.WWWECOMMERCE_Insert
            Return MyBase.Channel.WWWECOMMERCE_Insert(request)
        End Function
        
        ''' <summary>
        ''' Sends DataDoc, CodCli, CodPagam, the lines as one Righe string, and four amounts as
        ''' Double. A Double cannot hold most decimal fractions exactly; for example, 0.1 + 0.2
        ''' gives 0.30000000000000004. Any rounding has to happen before these values are passed in.
        ''' </summary>
        Public Function WWWECOMMERCE_Insert(ByVal iLoginData As LoginData, ByVal DataDoc As Date, ByVal CodCli As String, ByVal CodPagam As String, ByVal Righe As String, ByVal SpTrasp As Double, ByVal SpImb As Double, ByVal SpIncasso As Double, ByVal SpMontaggio As Double) As ServiceString
            Dim inValue As WWWECOMMERCE_InsertRequest = New WWWECOMMERCE_InsertRequest
            inValue.Body = New WWWECOMMERCE_InsertRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.DataDoc = DataDoc
            inValue.Body.CodCli = CodCli
            inValue.Body.CodPagam = CodPagam
            inValue.Body.Righe = Righe
            inValue.Body.SpTrasp = SpTrasp
            inValue.Body.SpImb = SpImb
            inValue.Body.SpIncasso = SpIncasso
            inValue.Body.SpMontaggio = SpMontaggio
            Dim retVal As WWWECOMMERCE_InsertResponse = CType(Me,DbServiceSoap).WWWECOMMERCE_Insert(inValue)
            Return retVal.Body.WWWECOMMERCE_InsertResult
        End Function
        
        ''' <summary>
        ''' Message form of Ordi_GetElenco.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Ordi_GetElenco(ByVal request As Ordi_GetElencoRequest) As Ordi_GetElencoResponse Implements DbServiceSoap.Ordi_GetElenco
            Return MyBase.Channel.Ordi_GetElenco(request)
        End Function
        
        ''' <summary>
        ''' Ten arguments. DaData and AData are Dates and always carry a value; SoloNonEvasi and
        ''' AncheECommerce are Booleans; MaxRows is an Integer. Nothing checks that DaData is not
        ''' after AData.
        ''' </summary>
        Public Function Ordi_GetElenco(ByVal iLoginData As LoginData, ByVal CodCli As String, ByVal DaData As Date, ByVal AData As Date, ByVal CodAge As String, ByVal Tipologia As String, ByVal AltriFiltri As String, ByVal SoloNonEvasi As Boolean, ByVal AncheECommerce As Boolean, ByVal MaxRows As Integer) As ServiceString
            Dim inValue As Ordi_GetElencoRequest = New Ordi_GetElencoRequest
            inValue.Body = New Ordi_GetElencoRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CodCli = CodCli
            inValue.Body.DaData = DaData
            inValue.Body.AData = AData
            inValue.Body.CodAge = CodAge
            inValue.Body.Tipologia = Tipologia
            inValue.Body.AltriFiltri = AltriFiltri
            inValue.Body.SoloNonEvasi = SoloNonEvasi
            inValue.Body.AncheECommerce = AncheECommerce
            inValue.Body.MaxRows = MaxRows
            Dim retVal As Ordi_GetElencoResponse = CType(Me,DbServiceSoap).Ordi_GetElenco(inValue)
            Return retVal.Body.Ordi_GetElencoResult
        End Function
        
        ''' <summary>
        ''' Message form of OrdC_GetListDataSetString.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function OrdC_GetListDataSetString(ByVal request As OrdC_GetListDataSetStringRequest) As OrdC_GetListDataSetStringResponse Implements DbServiceSoap.OrdC_GetListDataSetString
            Return MyBase.Channel.OrdC_GetListDataSetString(request)
        End Function
        
        ''' <summary>
        ''' A whereClause list like Anag_GetListDataSetString, with an extra AncheECommerce flag
        ''' between the clause and MaxRows. Fatt_GetListDataSetString puts AncheScadenze in that
        ''' same position.
        ''' </summary>
        Public Function OrdC_GetListDataSetString(ByVal iLoginData As LoginData, ByVal whereClause As String, ByVal AncheECommerce As Boolean, ByVal MaxRows As Integer) As ServiceString
            Dim inValue As OrdC_GetListDataSetStringRequest = New OrdC_GetListDataSetStringRequest
            inValue.Body = New OrdC_GetListDataSetStringRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.whereClause = whereClause
            inValue.Body.AncheECommerce = AncheECommerce
            inValue.Body.MaxRows = MaxRows
            Dim retVal As OrdC_GetListDataSetStringResponse = CType(Me,DbServiceSoap).OrdC_GetListDataSetString(inValue)
            Return retVal.Body.OrdC_GetListDataSetStringResult
        End Function
        
        ''' <summary>
        ''' Message form of Ordi_Read.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Ordi_Read(ByVal request As Ordi_ReadRequest) As Ordi_ReadResponse Implements DbServiceSoap.Ordi_Read
            Return MyBase.Channel.Ordi_Read(request)
        End Function
        
        ''' <summary>
        ''' Numero is a String here but a Long in Ordi_Update, so the same value 125 is written
        ''' "125" for this call and 125 for that one. Under Option Strict, passing one type where
        ''' the other is expected needs an explicit conversion.
        ''' </summary>
        Public Function Ordi_Read(ByVal iLoginData As LoginData, ByVal Numero As String, ByVal LoadDetails As Boolean) As ServiceClsOrdini
            Dim inValue As Ordi_ReadRequest = New Ordi_ReadRequest
            inValue.Body = New Ordi_ReadRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Numero = Numero
            inValue.Body.LoadDetails = LoadDetails
            Dim retVal As Ordi_ReadResponse = CType(Me,DbServiceSoap).Ordi_Read(inValue)
            Return retVal.Body.Ordi_ReadResult
        End Function
        
        ''' <summary>
        ''' Message form of Ordi_Write.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Ordi_Write(ByVal request As Ordi_WriteRequest) As Ordi_WriteResponse Implements DbServiceSoap.Ordi_Write
            Return MyBase.Channel.Ordi_Write(request)
        End Function
        
        ''' <summary>
        ''' Sends a ServiceClsOrdini as ClsIn with a single SaveDetails flag. Ordi_Read returns that
        ''' same type, so a read-edit-write cycle needs no conversion.
        ''' </summary>
        Public Function Ordi_Write(ByVal iLoginData As LoginData, ByVal ClsIn As ServiceClsOrdini, ByVal SaveDetails As Boolean) As ServiceString
            Dim inValue As Ordi_WriteRequest = New Ordi_WriteRequest
            inValue.Body = New Ordi_WriteRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.ClsIn = ClsIn
            inValue.Body.SaveDetails = SaveDetails
            Dim retVal As Ordi_WriteResponse = CType(Me,DbServiceSoap).Ordi_Write(inValue)
            Return retVal.Body.Ordi_WriteResult
        End Function
        
        ''' <summary>
        ''' Message form of Ordi_Update.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Ordi_Update(ByVal request As Ordi_UpdateRequest) As Ordi_UpdateResponse Implements DbServiceSoap.Ordi_Update
            Return MyBase.Channel.Ordi_Update(request)
        End Function
        
        ''' <summary>
        ''' Numero is a Long, so a String value needs CLng or CType first. For example, CLng("125")
        ''' gives 125, while a non-numeric string throws InvalidCastException before any request is
        ''' built.
        ''' </summary>
        Public Function Ordi_Update(ByVal iLoginData As LoginData, ByVal Numero As Long, ByVal SaveDetails As Boolean) As ServiceString
            Dim inValue As Ordi_UpdateRequest = New Ordi_UpdateRequest
            inValue.Body = New Ordi_UpdateRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Numero = Numero
            inValue.Body.SaveDetails = SaveDetails
            Dim retVal As Ordi_UpdateResponse = CType(Me,DbServiceSoap).Ordi_Update(inValue)
            Return retVal.Body.Ordi_UpdateResult
        End Function
        
        ''' <summary>
        ''' Message form of Ordi_Delete.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Ordi_Delete(ByVal request As Ordi_DeleteRequest) As Ordi_DeleteResponse Implements DbServiceSoap.Ordi_Delete
            Return MyBase.Channel.Ordi_Delete(request)
        End Function
        
        ''' <summary>
        ''' Deletes by Numero_PK, a String, the same field name Fatt_Delete uses; no numeric
        ''' conversion happens here.
        ''' </summary>
        Public Function Ordi_Delete(ByVal iLoginData As LoginData, ByVal Numero_PK As String) As ServiceString
            Dim inValue As Ordi_DeleteRequest = New Ordi_DeleteRequest
            inValue.Body = New Ordi_DeleteRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Numero_PK = Numero_PK
            Dim retVal As Ordi_DeleteResponse = CType(Me,DbServiceSoap).Ordi_Delete(inValue)
            Return retVal.Body.Ordi_DeleteResult
        End Function
        
        ''' <summary>
        ''' Message form of OrdC_Print.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function OrdC_Print(ByVal request As OrdC_PrintRequest) As OrdC_PrintResponse Implements DbServiceSoap.OrdC_Print
            Return MyBase.Channel.OrdC_Print(request)
        End Function
        
        ''' <summary>
        ''' Prints by NumInt, a Long, with the IsECommerce and SaveFileOnServer flags, and returns
        ''' the raw bytes. Nothing here writes them to disk or displays them.
        ''' </summary>
        Public Function OrdC_Print(ByVal iLoginData As LoginData, ByVal NumInt As Long, ByVal IsECommerce As Boolean, ByVal SaveFileOnServer As Boolean) As Byte()
            Dim inValue As OrdC_PrintRequest = New OrdC_PrintRequest
            inValue.Body = New OrdC_PrintRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NumInt = NumInt
            inValue.Body.IsECommerce = IsECommerce
            inValue.Body.SaveFileOnServer = SaveFileOnServer
            Dim retVal As OrdC_PrintResponse = CType(Me,DbServiceSoap).OrdC_Print(inValue)
            Return retVal.Body.OrdC_PrintResult
        End Function
        
        ''' <summary>
        ''' Message form of DDT_Update.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function DDT_Update(ByVal request As DDT_UpdateRequest) As DDT_UpdateResponse Implements DbServiceSoap.DDT_Update
            Return MyBase.Channel.DDT_Update(request)
        End Function
        
        ''' <summary>
        ''' Same shape as Ordi_Update and Fatt_Update: LoginData, Numero as a Long and SaveDetails,
        ''' returning a ServiceString.
        ''' </summary>
        Public Function DDT_Update(ByVal iLoginData As LoginData, ByVal Numero As Long, ByVal SaveDetails As Boolean) As ServiceString
            Dim inValue As DDT_UpdateRequest = New DDT_UpdateRequest
            inValue.Body = New DDT_UpdateRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Numero = Numero
            inValue.Body.SaveDetails = SaveDetails
            Dim retVal As DDT_UpdateResponse = CType(Me,DbServiceSoap).DDT_Update(inValue)
            Return retVal.Body.DDT_UpdateResult
        End Function
        
        ''' <summary>
        ''' Message form of DDT_Print.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function DDT_Print(ByVal request As DDT_PrintRequest) As DDT_PrintResponse Implements DbServiceSoap.DDT_Print
            Return MyBase.Channel.DDT_Print(request)
        End Function
        
        ''' <summary>
        ''' Returns the print bytes for NumInt. A response larger than the binding's
        ''' maxReceivedMessageSize fails with a CommunicationException, so large documents need that
        ''' quota raised in configuration or on the Binding passed to the constructor.
        ''' </summary>
        Public Function DDT_Print(ByVal iLoginData As LoginData, ByVal NumInt As Long, ByVal SaveFileOnServer As Boolean) As Byte()
            Dim inValue As DDT_PrintRequest = New DDT_PrintRequest
            inValue.Body = New DDT_PrintRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NumInt = NumInt
            inValue.Body.SaveFileOnServer = SaveFileOnServer
            Dim retVal As DDT_PrintResponse = CType(Me,DbServiceSoap).DDT_Print(inValue)
            Return retVal.Body.DDT_PrintResult
        End Function
        
        ''' <summary>
        ''' Message form of Fatt_GetListDataSetString.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Fatt_GetListDataSetString(ByVal request As Fatt_GetListDataSetStringRequest) As Fatt_GetListDataSetStringResponse Implements DbServiceSoap.Fatt_GetListDataSetString
            Return MyBase.Channel.Fatt_GetListDataSetString(request)
        End Function
        
        ''' <summary>
        ''' A whereClause list with the AncheScadenze flag in the position where
        ''' OrdC_GetListDataSetString has AncheECommerce. Because both are Booleans there, mixing up
        ''' the two methods still compiles.
        ''' </summary>
        Public Function Fatt_GetListDataSetString(ByVal iLoginData As LoginData, ByVal whereClause As String, ByVal AncheScadenze As Boolean, ByVal MaxRows As Integer) As ServiceString
            Dim inValue As Fatt_GetListDataSetStringRequest = New Fatt_GetListDataSetStringRequest
            inValue.Body = New Fatt_GetListDataSetStringRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.whereClause = whereClause
            inValue.Body.AncheScadenze = AncheScadenze
            inValue.Body.MaxRows = MaxRows
            Dim retVal As Fatt_GetListDataSetStringResponse = CType(Me,DbServiceSoap).Fatt_GetListDataSetString(inValue)
            Return retVal.Body.Fatt_GetListDataSetStringResult
        End Function
        
        ''' <summary>
        ''' Message form of Fatt_GetElenco.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Fatt_GetElenco(ByVal request As Fatt_GetElencoRequest) As Fatt_GetElencoResponse Implements DbServiceSoap.Fatt_GetElenco
            Return MyBase.Channel.Fatt_GetElenco(request)
        End Function
        
        ''' <summary>
        ''' Nine arguments: the Ordi_GetElenco list without SoloNonEvasi and AncheECommerce, but
        ''' with AncheScadenze. The date range travels as given.
        ''' </summary>
        Public Function Fatt_GetElenco(ByVal iLoginData As LoginData, ByVal CodCli As String, ByVal DaData As Date, ByVal AData As Date, ByVal CodAge As String, ByVal Tipologia As String, ByVal AltriFiltri As String, ByVal AncheScadenze As Boolean, ByVal MaxRows As Integer) As ServiceString
            Dim inValue As Fatt_GetElencoRequest = New Fatt_GetElencoRequest
            inValue.Body = New Fatt_GetElencoRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CodCli = CodCli
            inValue.Body.DaData = DaData
            inValue.Body.AData = AData
            inValue.Body.CodAge = CodAge
            inValue.Body.Tipologia = Tipologia
            inValue.Body.AltriFiltri = AltriFiltri
            inValue.Body.AncheScadenze = AncheScadenze
            inValue.Body.MaxRows = MaxRows
            Dim retVal As Fatt_GetElencoResponse = CType(Me,DbServiceSoap).Fatt_GetElenco(inValue)
            Return retVal.Body.Fatt_GetElencoResult
        End Function
        
        ''' <summary>
        ''' Message form of Fatt_Read.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Fatt_Read(ByVal request As Fatt_ReadRequest) As Fatt_ReadResponse Implements DbServiceSoap.Fatt_Read
            Return MyBase.Channel.Fatt_Read(request)
        End Function
        
        ''' <summary>
        ''' Same pattern as Ordi_Read, with Numero as a String plus LoadDetails, but returns a
        ''' ServiceClsFatture.
        ''' </summary>
        Public Function Fatt_Read(ByVal iLoginData As LoginData, ByVal Numero As String, ByVal LoadDetails As Boolean) As ServiceClsFatture
            Dim inValue As Fatt_ReadRequest = New Fatt_ReadRequest
            inValue.Body = New Fatt_ReadRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Numero = Numero
            inValue.Body.LoadDetails = LoadDetails
            Dim retVal As Fatt_ReadResponse = CType(Me,DbServiceSoap).Fatt_Read(inValue)
            Return retVal.Body.Fatt_ReadResult
        End Function
        
        ''' <summary>
        ''' Message form of Fatt_Write.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Fatt_Write(ByVal request As Fatt_WriteRequest) As Fatt_WriteResponse Implements DbServiceSoap.Fatt_Write
            Return MyBase.Channel.Fatt_Write(request)
        End Function
        
        ''' <summary>
        ''' Writes a ServiceClsFatture, the type Fatt_Read returns, together with SaveDetails. The
        ''' ServiceString reply is returned unchanged.
        ''' </summary>
        Public Function Fatt_Write(ByVal iLoginData As LoginData, ByVal ClsIn As ServiceClsFatture, ByVal SaveDetails As Boolean) As ServiceString
            Dim inValue As Fatt_WriteRequest = New Fatt_WriteRequest
            inValue.Body = New Fatt_WriteRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.ClsIn = ClsIn
            inValue.Body.SaveDetails = SaveDetails
            Dim retVal As Fatt_WriteResponse = CType(Me,DbServiceSoap).Fatt_Write(inValue)
            Return retVal.Body.Fatt_WriteResult
        End Function
        
        ''' <summary>
        ''' Message form of Fatt_Update.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Fatt_Update(ByVal request As Fatt_UpdateRequest) As Fatt_UpdateResponse Implements DbServiceSoap.Fatt_Update
            Return MyBase.Channel.Fatt_Update(request)
        End Function
        
        ''' <summary>
        ''' Numero is a Long here, as in Ordi_Update and DDT_Update, though Fatt_Read takes it as a
        ''' String.
        ''' </summary>
        Public Function Fatt_Update(ByVal iLoginData As LoginData, ByVal Numero As Long, ByVal SaveDetails As Boolean) As ServiceString
            Dim inValue As Fatt_UpdateRequest = New Fatt_UpdateRequest
            inValue.Body = New Fatt_UpdateRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Numero = Numero
            inValue.Body.SaveDetails = SaveDetails
            Dim retVal As Fatt_UpdateResponse = CType(Me,DbServiceSoap).Fatt_Update(inValue)
            Return retVal.Body.Fatt_UpdateResult
        End Function
        
        ''' <summary>
        ''' Message form of Fatt_Delete.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Fatt_Delete(ByVal request As Fatt_DeleteRequest) As Fatt_DeleteResponse Implements DbServiceSoap.Fatt_Delete
            Return MyBase.Channel.Fatt_Delete(request)
        End Function
        
        ''' <summary>
        ''' Numero_PK is a String, mirroring Ordi_Delete.
        ''' </summary>
        Public Function Fatt_Delete(ByVal iLoginData As LoginData, ByVal Numero_PK As String) As ServiceString
            Dim inValue As Fatt_DeleteRequest = New Fatt_DeleteRequest
            inValue.Body = New Fatt_DeleteRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Numero_PK = Numero_PK
            Dim retVal As Fatt_DeleteResponse = CType(Me,DbServiceSoap).Fatt_Delete(inValue)
            Return retVal.Body.Fatt_DeleteResult
        End Function
        
        ''' <summary>
        ''' Message form of Fatt_Print.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Fatt_Print(ByVal request As Fatt_PrintRequest) As Fatt_PrintResponse Implements DbServiceSoap.Fatt_Print
            Return MyBase.Channel.Fatt_Print(request)
        End Function
        
        ''' <summary>
        ''' Returns the print bytes for NumInt as received, so Nothing or an empty array passes
        ''' straight through to the caller.
        ''' </summary>
        Public Function Fatt_Print(ByVal iLoginData As LoginData, ByVal NumInt As Long, ByVal SaveFileOnServer As Boolean) As Byte()
            Dim inValue As Fatt_PrintRequest = New Fatt_PrintRequest
            inValue.Body = New Fatt_PrintRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NumInt = NumInt
            inValue.Body.SaveFileOnServer = SaveFileOnServer
            Dim retVal As Fatt_PrintResponse = CType(Me,DbServiceSoap).Fatt_Print(inValue)
            Return retVal.Body.Fatt_PrintResult
        End Function
        
        ''' <summary>
        ''' Message form of Scad_GetElenco.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Scad_GetElenco(ByVal request As Scad_GetElencoRequest) As Scad_GetElencoResponse Implements DbServiceSoap.Scad_GetElenco
            Return MyBase.Channel.Scad_GetElenco(request)
        End Function
        
        ''' <summary>
        ''' Eight fields go into the request. IDRifer is the only Integer filter besides MaxRows,
        ''' and Tipologia, CodCli, the two dates and AnchePagate are copied as they are.
        ''' </summary>
        Public Function Scad_GetElenco(ByVal iLoginData As LoginData, ByVal Tipologia As String, ByVal IDRifer As Integer, ByVal CodCli As String, ByVal DaData As Date, ByVal AData As Date, ByVal AnchePagate As Boolean, ByVal MaxRows As Integer) As ServiceString
            Dim inValue As Scad_GetElencoRequest = New Scad_GetElencoRequest
            inValue.Body = New Scad_GetElencoRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Tipologia = Tipologia
            inValue.Body.IDRifer = IDRifer
            inValue.Body.CodCli = CodCli
            inValue.Body.DaData = DaData
            inValue.Body.AData = AData
            inValue.Body.AnchePagate = AnchePagate
            inValue.Body.MaxRows = MaxRows
            Dim retVal As Scad_GetElencoResponse = CType(Me,DbServiceSoap).Scad_GetElenco(inValue)
            Return retVal.Body.Scad_GetElencoResult
        End Function
        
        ''' <summary>
        ''' Message form of WWW_GetPrice.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function WWW_GetPrice(ByVal request As WWW_GetPriceRequest) As WWW_GetPriceResponse Implements DbServiceSoap.WWW_GetPrice
            Return MyBase.Channel.WWW_GetPrice(request)
        End Function
        
        ''' <summary>
        ''' Asks for a price by CodCli, CodArt and Variante and returns a ServiceString rather than
        ''' a number, so any numeric parsing is left to the caller.
        ''' </summary>
        Public Function WWW_GetPrice(ByVal iLoginData As LoginData, ByVal CodCli As String, ByVal CodArt As String, ByVal Variante As String) As ServiceString
            Dim inValue As WWW_GetPriceRequest = New WWW_GetPriceRequest
            inValue.Body = New WWW_GetPriceRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CodCli = CodCli
            inValue.Body.CodArt = CodArt
            inValue.Body.Variante = Variante
            Dim retVal As WWW_GetPriceResponse = CType(Me,DbServiceSoap).WWW_GetPrice(inValue)
            Return retVal.Body.WWW_GetPriceResult
        End Function
        
        ''' <summary>
        ''' Message form of Utl_Users_GetUserCodeFromEmail.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Utl_Users_GetUserCodeFromEmail(ByVal request As Utl_Users_GetUserCodeFromEmailRequest) As Utl_Users_GetUserCodeFromEmailResponse Implements DbServiceSoap.Utl_Users_GetUserCodeFromEmail
            Return MyBase.Channel.Utl_Users_GetUserCodeFromEmail(request)
        End Function
        
        ''' <summary>
        ''' Takes no LoginData. Like WWWClienti_Read it sends iDBName and iPath, here with SendTo
        ''' and iculture. VB identifiers ignore case, so iculture and the iCulture of other wrappers
        ''' differ only in spelling.
        ''' </summary>
        Public Function Utl_Users_GetUserCodeFromEmail(ByVal iDBName As String, ByVal iPath As String, ByVal SendTo As String, ByVal iculture As String) As String
            Dim inValue As Utl_Users_GetUserCodeFromEmailRequest = New Utl_Users_GetUserCodeFromEmailRequest
            inValue.Body = New Utl_Users_GetUserCodeFromEmailRequestBody
            inValue.Body.iDBName = iDBName
            inValue.Body.iPath = iPath
            inValue.Body.SendTo = SendTo
            inValue.Body.iculture = iculture
            Dim retVal As Utl_Users_GetUserCodeFromEmailResponse = CType(Me,DbServiceSoap).Utl_Users_GetUserCodeFromEmail(inValue)
            Return retVal.Body.Utl_Users_GetUserCodeFromEmailResult
        End Function
        
        ''' <summary>
        ''' Message form of Utl_Users_RequestPassword.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Utl_Users_RequestPassword(ByVal request As Utl_Users_RequestPasswordRequest) As Utl_Users_RequestPasswordResponse Implements DbServiceSoap.Utl_Users_RequestPassword
            Return MyBase.Channel.Utl_Users_RequestPassword(request)
        End Function
        
        ''' <summary>
        ''' Sends the same four fields as Utl_Users_GetUserCodeFromEmail, in the same order, to a
        ''' different operation; the String reply is returned as it is.
        ''' </summary>
        Public Function Utl_Users_RequestPassword(ByVal iDBName As String, ByVal iPath As String, ByVal SendTo As String, ByVal iculture As String) As String
            Dim inValue As Utl_Users_RequestPasswordRequest = New Utl_Users_RequestPasswordRequest
            inValue.Body = New Utl_Users_RequestPasswordRequestBody
            inValue.Body.iDBName = iDBName
            inValue.Body.iPath = iPath
            inValue.Body.SendTo = SendTo
            inValue.Body.iculture = iculture
            Dim retVal As Utl_Users_RequestPasswordResponse = CType(Me,DbServiceSoap).Utl_Users_RequestPassword(inValue)
            Return retVal.Body.Utl_Users_RequestPasswordResult
        End Function
        
        ''' <summary>
        ''' Message form of Utl_Users_Change_Password.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Utl_Users_Change_Password(ByVal request As Utl_Users_Change_PasswordRequest) As Utl_Users_Change_PasswordResponse Implements DbServiceSoap.Utl_Users_Change_Password
            Return MyBase.Channel.Utl_Users_Change_Password(request)
        End Function
        
        ''' <summary>
        ''' Sends the old and new passwords with iLoginData. The client checks neither length nor
        ''' that the two differ.
        ''' </summary>
        Public Function Utl_Users_Change_Password(ByVal iLoginData As LoginData, ByVal OldPassword As String, ByVal NewPassword As String) As String
            Dim inValue As Utl_Users_Change_PasswordRequest = New Utl_Users_Change_PasswordRequest
            inValue.Body = New Utl_Users_Change_PasswordRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.OldPassword = OldPassword
            inValue.Body.NewPassword = NewPassword
            Dim retVal As Utl_Users_Change_PasswordResponse = CType(Me,DbServiceSoap).Utl_Users_Change_Password(inValue)
            Return retVal.Body.Utl_Users_Change_PasswordResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_GetTabella.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GetTabella(ByVal request As UTL_GetTabellaRequest) As UTL_GetTabellaResponse Implements DbServiceSoap.UTL_GetTabella
            Return MyBase.Channel.UTL_GetTabella(request)
        End Function
        
        ''' <summary>
        ''' Sends a table name plus the names of its code and description fields, all as plain
        ''' strings copied verbatim into the body.
        ''' </summary>
        Public Function UTL_GetTabella(ByVal iLoginData As LoginData, ByVal NomeTabella As String, ByVal CampoCodice As String, ByVal CampoDescrizione As String) As ServiceString
            Dim inValue As UTL_GetTabellaRequest = New UTL_GetTabellaRequest
            inValue.Body = New UTL_GetTabellaRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NomeTabella = NomeTabella
            inValue.Body.CampoCodice = CampoCodice
            inValue.Body.CampoDescrizione = CampoDescrizione
            Dim retVal As UTL_GetTabellaResponse = CType(Me,DbServiceSoap).UTL_GetTabella(inValue)
            Return retVal.Body.UTL_GetTabellaResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_SQLQuery.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_SQLQuery(ByVal request As UTL_SQLQueryRequest) As UTL_SQLQueryResponse Implements DbServiceSoap.UTL_SQLQuery
            Return MyBase.Channel.UTL_SQLQuery(request)
        End Function
        
        ''' <summary>
        ''' Sends CmdQuery as text with iLoginData and returns a ServiceString. The two _Compress
        ''' wrappers below take the same two arguments but call other operations.
        ''' </summary>
        Public Function UTL_SQLQuery(ByVal iLoginData As LoginData, ByVal CmdQuery As String) As ServiceString
            Dim inValue As UTL_SQLQueryRequest = New UTL_SQLQueryRequest
            inValue.Body = New UTL_SQLQueryRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CmdQuery = CmdQuery
            Dim retVal As UTL_SQLQueryResponse = CType(Me,DbServiceSoap).UTL_SQLQuery(inValue)
            Return retVal.Body.UTL_SQLQueryResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_SQLQuery_Compress.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_SQLQuery_Compress(ByVal request As UTL_SQLQuery_CompressRequest) As UTL_SQLQuery_CompressResponse Implements DbServiceSoap.UTL_SQLQuery_Compress
            Return MyBase.Channel.UTL_SQLQuery_Compress(request)
        End Function
        
        ''' <summary>
        ''' Same arguments as UTL_SQLQuery but a different operation. It returns a ServiceString and
        ''' does nothing to the result beyond returning it.
        ''' </summary>
        Public Function UTL_SQLQuery_Compress(ByVal iLoginData As LoginData, ByVal CmdQuery As String) As ServiceString
            Dim inValue As UTL_SQLQuery_CompressRequest = New UTL_SQLQuery_CompressRequest
            inValue.Body = New UTL_SQLQuery_CompressRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CmdQuery = CmdQuery
            Dim retVal As UTL_SQLQuery_CompressResponse = CType(Me,DbServiceSoap).UTL_SQLQuery_Compress(inValue)
            Return retVal.Body.UTL_SQLQuery_CompressResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_SQLQuery_CompressByteArray.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_SQLQuery_CompressByteArray(ByVal request As UTL_SQLQuery_CompressByteArrayRequest) As UTL_SQLQuery_CompressByteArrayResponse Implements DbServiceSoap.UTL_SQLQuery_CompressByteArray
            Return MyBase.Channel.UTL_SQLQuery_CompressByteArray(request)
        End Function
        
        ''' <summary>
        ''' Returns a Byte() instead of a ServiceString for the same query arguments; the bytes are
        ''' handed back unmodified.
        ''' </summary>
        Public Function UTL_SQLQuery_CompressByteArray(ByVal iLoginData As LoginData, ByVal CmdQuery As String) As Byte()
            Dim inValue As UTL_SQLQuery_CompressByteArrayRequest = New UTL_SQLQuery_CompressByteArrayRequest
            inValue.Body = New UTL_SQLQuery_CompressByteArrayRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CmdQuery = CmdQuery
            Dim retVal As UTL_SQLQuery_CompressByteArrayResponse = CType(Me,DbServiceSoap).UTL_SQLQuery_CompressByteArray(inValue)
            Return retVal.Body.UTL_SQLQuery_CompressByteArrayResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_SQLCommand.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_SQLCommand(ByVal request As UTL_SQLCommandRequest) As UTL_SQLCommandResponse Implements DbServiceSoap.UTL_SQLCommand
            Return MyBase.Channel.UTL_SQLCommand(request)
        End Function
        
        ''' <summary>
        ''' Sends one SQL_Command string and MaxRighe. MaxRighe is an Integer, so the largest row
        ''' limit a caller can pass is Int32.MaxValue, 2147483647.
        ''' </summary>
        Public Function UTL_SQLCommand(ByVal iLoginData As LoginData, ByVal SQL_Command As String, ByVal MaxRighe As Integer) As ServiceString
            Dim inValue As UTL_SQLCommandRequest = New UTL_SQLCommandRequest
            inValue.Body = New UTL_SQLCommandRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.SQL_Command = SQL_Command
            inValue.Body.MaxRighe = MaxRighe
            Dim retVal As UTL_SQLCommandResponse = CType(Me,DbServiceSoap).UTL_SQLCommand(inValue)
            Return retVal.Body.UTL_SQLCommandResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_SQLCommand_MultipleRows.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_SQLCommand_MultipleRows(ByVal request As UTL_SQLCommand_MultipleRowsRequest) As UTL_SQLCommand_MultipleRowsResponse Implements DbServiceSoap.UTL_SQLCommand_MultipleRows
            Return MyBase.Channel.UTL_SQLCommand_MultipleRows(request)
        End Function
        
        ''' <summary>
        ''' The field is SQL_Commands, still a single String, so nothing in this wrapper separates
        ''' or counts several commands inside it.
        ''' </summary>
        Public Function UTL_SQLCommand_MultipleRows(ByVal iLoginData As LoginData, ByVal SQL_Commands As String, ByVal MaxRighe As Integer) As ServiceString
            Dim inValue As UTL_SQLCommand_MultipleRowsRequest = New UTL_SQLCommand_MultipleRowsRequest
            inValue.Body = New UTL_SQLCommand_MultipleRowsRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.SQL_Commands = SQL_Commands
            inValue.Body.MaxRighe = MaxRighe
            Dim retVal As UTL_SQLCommand_MultipleRowsResponse = CType(Me,DbServiceSoap).UTL_SQLCommand_MultipleRows(inValue)
            Return retVal.Body.UTL_SQLCommand_MultipleRowsResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_DownloadFile.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_DownloadFile(ByVal request As UTL_DownloadFileRequest) As UTL_DownloadFileResponse Implements DbServiceSoap.UTL_DownloadFile
            Return MyBase.Channel.UTL_DownloadFile(request)
        End Function
        
        ''' <summary>
        ''' Downloads by SubPath and FileName, both sent unmodified, and returns the bytes. The
        ''' whole file arrives in one response message, bounded by the binding's receive quota.
        ''' </summary>
        Public Function UTL_DownloadFile(ByVal iLoginData As LoginData, ByVal SubPath As String, ByVal FileName As String) As Byte()
            Dim inValue As UTL_DownloadFileRequest = New UTL_DownloadFileRequest
            inValue.Body = New UTL_DownloadFileRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.SubPath = SubPath
            inValue.Body.FileName = FileName
            Dim retVal As UTL_DownloadFileResponse = CType(Me,DbServiceSoap).UTL_DownloadFile(inValue)
            Return retVal.Body.UTL_DownloadFileResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_UploadFile.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_UploadFile(ByVal request As UTL_UploadFileRequest) As UTL_UploadFileResponse Implements DbServiceSoap.UTL_UploadFile
            Return MyBase.Channel.UTL_UploadFile(request)
        End Function
        
        ''' <summary>
        ''' The parameter named Stream is a plain Byte(), not a System.IO.Stream, so the whole file
        ''' has to be in memory before the call; SubPath and FileName are sent as given.
        ''' </summary>
        Public Function UTL_UploadFile(ByVal iLoginData As LoginData, ByVal Stream() As Byte, ByVal SubPath As String, ByVal FileName As String) As ServiceString
            Dim inValue As UTL_UploadFileRequest = New UTL_UploadFileRequest
            inValue.Body = New UTL_UploadFileRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Stream = Stream
            inValue.Body.SubPath = SubPath
            inValue.Body.FileName = FileName
            Dim retVal As UTL_UploadFileResponse = CType(Me,DbServiceSoap).UTL_UploadFile(inValue)
            Return retVal.Body.UTL_UploadFileResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_UploadDatabase_UploadBlock.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_UploadDatabase_UploadBlock(ByVal request As UTL_UploadDatabase_UploadBlockRequest) As UTL_UploadDatabase_UploadBlockResponse Implements DbServiceSoap.UTL_UploadDatabase_UploadBlock
            Return MyBase.Channel.UTL_UploadDatabase_UploadBlock(request)
        End Function
        
        ''' <summary>
        ''' Sends one block with its index and AziendaName per call. A file split into three blocks
        ''' takes three calls, each with its own index and byte array, and the wrapper keeps no
        ''' count between calls, so ordering and completeness are up to the caller.
        ''' </summary>
        Public Function UTL_UploadDatabase_UploadBlock(ByVal iLoginData As LoginData, ByVal AziendaName As String, ByVal index As Integer, ByVal block() As Byte) As String
            Dim inValue As UTL_UploadDatabase_UploadBlockRequest = New UTL_UploadDatabase_UploadBlockRequest
            inValue.Body = New UTL_UploadDatabase_UploadBlockRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.AziendaName = AziendaName
            inValue.Body.index = index
            inValue.Body.block = block
            Dim retVal As UTL_UploadDatabase_UploadBlockResponse = CType(Me,DbServiceSoap).UTL_UploadDatabase_UploadBlock(inValue)
            Return retVal.Body.UTL_UploadDatabase_UploadBlockResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_UploadDatabase.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_UploadDatabase(ByVal request As UTL_UploadDatabaseRequest) As UTL_UploadDatabaseResponse Implements DbServiceSoap.UTL_UploadDatabase
            Return MyBase.Channel.UTL_UploadDatabase(request)
        End Function
        
        ''' <summary>
        ''' Sends AziendaName and a byte array with iLoginData. It returns a ServiceString, whereas
        ''' UTL_UploadDatabase_UploadBlock returns a plain String.
        ''' </summary>
        Public Function UTL_UploadDatabase(ByVal iLoginData As LoginData, ByVal NOT_USED() As Byte, ByVal AziendaName As String) As ServiceString
            Dim inValue As UTL_UploadDatabaseRequest = New UTL_UploadDatabaseRequest
            inValue.Body = New UTL_UploadDatabaseRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NOT_USED = NOT_USED
            inValue.Body.AziendaName = AziendaName
            Dim retVal As UTL_UploadDatabaseResponse = CType(Me,DbServiceSoap).UTL_UploadDatabase(inValue)
            Return retVal.Body.UTL_UploadDatabaseResult
        End Function
        
        ''' <summary>
        ''' Message form of TAB_GetRows.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function TAB_GetRows(ByVal request As TAB_GetRowsRequest) As TAB_GetRowsResponse Implements DbServiceSoap.TAB_GetRows
            Return MyBase.Channel.TAB_GetRows(request)
        End Function
        
        ''' <summary>
        ''' Sends only NomeTabella, without the code and description field names that UTL_GetTabella
        ''' takes.
        ''' </summary>
        Public Function TAB_GetRows(ByVal iLoginData As LoginData, ByVal NomeTabella As String) As ServiceString
            Dim inValue As TAB_GetRowsRequest = New TAB_GetRowsRequest
            inValue.Body = New TAB_GetRowsRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NomeTabella = NomeTabella
            Dim retVal As TAB_GetRowsResponse = CType(Me,DbServiceSoap).TAB_GetRows(inValue)
            Return retVal.Body.TAB_GetRowsResult
        End Function
        
        ''' <summary>
        ''' Prefixed member still bound to DbServiceSoap.UTL_CreaPDF through its Implements clause.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ServiceReference1_DbServiceSoap_UTL_CreaPDF(ByVal request As UTL_CreaPDFRequest) As UTL_CreaPDFResponse Implements DbServiceSoap.UTL_CreaPDF
            Return MyBase.Channel.UTL_CreaPDF(request)
        End Function
        
        ''' <summary>
        ''' Takes only ListaComandi, with no LoginData, and returns a ServiceByte.
        ''' UTL_CreaPDF_SuFile adds iLoginData and NomeFile to the same command list.
        ''' </summary>
        Public Function UTL_CreaPDF(ByVal ListaComandi As String) As ServiceByte
            Dim inValue As UTL_CreaPDFRequest = New UTL_CreaPDFRequest
            inValue.Body = New UTL_CreaPDFRequestBody
            inValue.Body.ListaComandi = ListaComandi
            Dim retVal As UTL_CreaPDFResponse = CType(Me,DbServiceSoap).UTL_CreaPDF(inValue)
            Return retVal.Body.UTL_CreaPDFResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_CreaPDF_SuFile.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_CreaPDF_SuFile(ByVal request As UTL_CreaPDF_SuFileRequest) As UTL_CreaPDF_SuFileResponse Implements DbServiceSoap.UTL_CreaPDF_SuFile
            Return MyBase.Channel.UTL_CreaPDF_SuFile(request)
        End Function
        
        ''' <summary>
        ''' Sends the same ListaComandi plus iLoginData and NomeFile, and still returns a
        ''' ServiceByte.
        ''' </summary>
        Public Function UTL_CreaPDF_SuFile(ByVal iLoginData As LoginData, ByVal ListaComandi As String, ByVal NomeFile As String) As ServiceByte
            Dim inValue As UTL_CreaPDF_SuFileRequest = New UTL_CreaPDF_SuFileRequest
            inValue.Body = New UTL_CreaPDF_SuFileRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.ListaComandi = ListaComandi
            inValue.Body.NomeFile = NomeFile
            Dim retVal As UTL_CreaPDF_SuFileResponse = CType(Me,DbServiceSoap).UTL_CreaPDF_SuFile(inValue)
            Return retVal.Body.UTL_CreaPDF_SuFileResult
        End Function
        
        ''' <summary>
        ''' Prefixed member bound to DbServiceSoap.Utl_GetLast_WORKING_MONITOR; the wrapper below
        ''' reaches it through the interface cast.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ServiceReference1_DbServiceSoap_Utl_GetLast_WORKING_MONITOR(ByVal request As Utl_GetLast_WORKING_MONITORRequest) As Utl_GetLast_WORKING_MONITORResponse Implements DbServiceSoap.Utl_GetLast_WORKING_MONITOR
            Return MyBase.Channel.Utl_GetLast_WORKING_MONITOR(request)
        End Function
        
        ''' <summary>
        ''' Sends iLoginData alone and returns the String result.
        ''' </summary>
        Public Function Utl_GetLast_WORKING_MONITOR(ByVal iLoginData As LoginData) As String
            Dim inValue As Utl_GetLast_WORKING_MONITORRequest = New Utl_GetLast_WORKING_MONITORRequest
            inValue.Body = New Utl_GetLast_WORKING_MONITORRequestBody
            inValue.Body.iLoginData = iLoginData
            Dim retVal As Utl_GetLast_WORKING_MONITORResponse = CType(Me,DbServiceSoap).Utl_GetLast_WORKING_MONITOR(inValue)
            Return retVal.Body.Utl_GetLast_WORKING_MONITORResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_EsportXML.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_EsportXML(ByVal request As UTL_EsportXMLRequest) As UTL_EsportXMLResponse Implements DbServiceSoap.UTL_EsportXML
            Return MyBase.Channel.UTL_EsportXML(request)
        End Function
        
        ''' <summary>
        ''' Sends NomeClasse, FromDate and the bZip flag with iLoginData and returns the bytes as
        ''' received. UTL_ImportXML has matching NomeClasse and bZip parameters.
        ''' </summary>
        Public Function UTL_EsportXML(ByVal iLoginData As LoginData, ByVal NomeClasse As String, ByVal FromDate As Date, ByVal bZip As Boolean) As Byte()
            Dim inValue As UTL_EsportXMLRequest = New UTL_EsportXMLRequest
            inValue.Body = New UTL_EsportXMLRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NomeClasse = NomeClasse
            inValue.Body.FromDate = FromDate
            inValue.Body.bZip = bZip
            Dim retVal As UTL_EsportXMLResponse = CType(Me,DbServiceSoap).UTL_EsportXML(inValue)
            Return retVal.Body.UTL_EsportXMLResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_ImportXML.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_ImportXML(ByVal request As UTL_ImportXMLRequest) As UTL_ImportXMLResponse Implements DbServiceSoap.UTL_ImportXML
            Return MyBase.Channel.UTL_ImportXML(request)
        End Function
        
        ''' <summary>
        ''' Sends Buffer with NomeClasse and the two Boolean flags bZip and
        ''' SaltaControlliValidazione. The String reply comes back unchanged.
        ''' </summary>
        Public Function UTL_ImportXML(ByVal iLoginData As LoginData, ByVal NomeClasse As String, ByVal Buffer() As Byte, ByVal bZip As Boolean, ByVal SaltaControlliValidazione As Boolean) As String
            Dim inValue As UTL_ImportXMLRequest = New UTL_ImportXMLRequest
            inValue.Body = New UTL_ImportXMLRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NomeClasse = NomeClasse
            inValue.Body.Buffer = Buffer
            inValue.Body.bZip = bZip
            inValue.Body.SaltaControlliValidazione = SaltaControlliValidazione
            Dim retVal As UTL_ImportXMLResponse = CType(Me,DbServiceSoap).UTL_ImportXML(inValue)
            Return retVal.Body.UTL_ImportXMLResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_GetConfigXML.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GetConfigXML(ByVal request As UTL_GetConfigXMLRequest) As UTL_GetConfigXMLResponse Implements DbServiceSoap.UTL_GetConfigXML
            Return MyBase.Channel.UTL_GetConfigXML(request)
        End Function
        
        ''' <summary>
        ''' Sends iLoginData together with a separate iDBName and iPath, and returns the response
        ''' bytes.
        ''' </summary>
        Public Function UTL_GetConfigXML(ByVal iLoginData As LoginData, ByVal iDBName As String, ByVal iPath As String) As Byte()
            Dim inValue As UTL_GetConfigXMLRequest = New UTL_GetConfigXMLRequest
            inValue.Body = New UTL_GetConfigXMLRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.iDBName = iDBName
            inValue.Body.iPath = iPath
            Dim retVal As UTL_GetConfigXMLResponse = CType(Me,DbServiceSoap).UTL_GetConfigXML(inValue)
            Return retVal.Body.UTL_GetConfigXMLResult
        End Function
        
        ''' <summary>
        ''' Prefixed member bound to DbServiceSoap.HelloWorld2.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ServiceReference1_DbServiceSoap_HelloWorld2(ByVal request As HelloWorld2Request) As HelloWorld2Response Implements DbServiceSoap.HelloWorld2
            Return MyBase.Channel.HelloWorld2(request)
        End Function
        
        ''' <summary>
        ''' Sends one messaggio string and returns the String result. It takes no LoginData, so it
        ''' is the simplest round trip here for checking that the binding and address reach the
        ''' service.
        ''' </summary>
        Public Function HelloWorld2(ByVal messaggio As String) As String
            Dim inValue As HelloWorld2Request = New HelloWorld2Request
            inValue.Body = New HelloWorld2RequestBody
            inValue.Body.messaggio = messaggio
            Dim retVal As HelloWorld2Response = CType(Me,DbServiceSoap).HelloWorld2(inValue)
            Return retVal.Body.HelloWorld2Result
        End Function
        
        ''' <summary>
        ''' Message form of HelloWorld.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function HelloWorld(ByVal request As HelloWorldRequest) As HelloWorldResponse Implements DbServiceSoap.HelloWorld
            Return MyBase.Channel.HelloWorld(request)
        End Function
        
        ''' <summary>
        ''' Sends messaggio, a StrTest, a Date and pippo, and returns the StrTest found in the
        ''' response Body.
        ''' </summary>
        Public Function HelloWorld(ByVal messaggio As String, ByVal stInput As StrTest, ByVal dt As Date, ByVal pippo As String) As StrTest
            Dim inValue As HelloWorldRequest = New HelloWorldRequest
            inValue.Body = New HelloWorldRequestBody
            inValue.Body.messaggio = messaggio
            inValue.Body.stInput = stInput
            inValue.Body.dt = dt
            inValue.Body.pippo = pippo
            Dim retVal As HelloWorldResponse = CType(Me,DbServiceSoap).HelloWorld(inValue)
            Return retVal.Body.HelloWorldResult
        End Function
        
        ''' <summary>
        ''' Message form of SendEMail.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SendEMail(ByVal request As SendEMailRequest) As SendEMailResponse Implements DbServiceSoap.SendEMail
            Return MyBase.Channel.SendEMail(request)
        End Function
        
        ''' <summary>
        ''' Inside this method the bare name Body is the String parameter, while inValue.Body is the
        ''' request's body object. The assignment inValue.Body.Body = Body therefore copies the
        ''' parameter into the body's own Body field, and renaming the parameter means updating that
        ''' assignment too.
        ''' </summary>
        Public Function SendEMail(ByVal SecurKey As String, ByVal SendFrom As String, ByVal SendTo As String, ByVal Subject As String, ByVal Body As String) As String
            Dim inValue As SendEMailRequest = New SendEMailRequest
            inValue.Body = New SendEMailRequestBody
            inValue.Body.SecurKey = SecurKey
            inValue.Body.SendFrom = SendFrom
            inValue.Body.SendTo = SendTo
            inValue.Body.Subject = Subject
            inValue.Body.Body = Body
            Dim retVal As SendEMailResponse = CType(Me,DbServiceSoap).SendEMail(inValue)
            Return retVal.Body.SendEMailResult
        End Function
        
        ''' <summary>
        ''' Message form of ScriviRichiestaInfo.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ScriviRichiestaInfo(ByVal request As ScriviRichiestaInfoRequest) As ScriviRichiestaInfoResponse Implements DbServiceSoap.ScriviRichiestaInfo
            Return MyBase.Channel.ScriviRichiestaInfo(request)
        End Function
        
        ''' <summary>
        ''' Sends a Note with iLoginData and returns the String result.
        ''' </summary>
        Public Function ScriviRichiestaInfo(ByVal iLoginData As LoginData, ByVal Note As String) As String
            Dim inValue As ScriviRichiestaInfoRequest = New ScriviRichiestaInfoRequest
            inValue.Body = New ScriviRichiestaInfoRequestBody
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Note = Note
            Dim retVal As ScriviRichiestaInfoResponse = CType(Me,DbServiceSoap).ScriviRichiestaInfo(inValue)
            Return retVal.Body.ScriviRichiestaInfoResult
        End Function
        
        ''' <summary>
        ''' Message form of UTL_GN_Register.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN_Register(ByVal request As UTL_GN_RegisterRequest) As UTL_GN_RegisterResponse Implements DbServiceSoap.UTL_GN_Register
            Return MyBase.Channel.UTL_GN_Register(request)
        End Function
        
        ''' <summary>
        ''' The only wrapper here that returns a Boolean. Its twelve arguments are the first eleven
        ''' of UTL_GN_VerifyPREMIUMLic followed by CIN, which takes the place of CodID, PremiumKEY,
        ''' Utente and CAMPO_LIBERO.
        ''' </summary>
        Public Function UTL_GN_Register(ByVal RagSoc As String, ByVal Indi As String, ByVal Com As String, ByVal PIVA As String, ByVal Settore As String, ByVal Tel As String, ByVal Fax As String, ByVal Email As String, ByVal Web As String, ByVal Version As String, ByVal DataDir As Date, ByVal CIN As String) As Boolean
            Dim inValue As UTL_GN_RegisterRequest = New UTL_GN_RegisterRequest
            inValue.Body = New UTL_GN_RegisterRequestBody
            inValue.Body.RagSoc = RagSoc
            inValue.Body.Indi = Indi
            inValue.Body.Com = Com
            inValue.Body.PIVA = PIVA
            inValue.Body.Settore = Settore
            inValue.Body.Tel = Tel
            inValue.Body.Fax = Fax
            inValue.Body.Email = Email
            inValue.Body.Web = Web
            inValue.Body.Version = Version
            inValue.Body.DataDir = DataDir
            inValue.Body.CIN = CIN
            Dim retVal As UTL_GN_RegisterResponse = CType(Me,DbServiceSoap).UTL_GN_Register(inValue)
            Return retVal.Body.UTL_GN_RegisterResult
        End Function
    End Class
End Namespace
