' Wraps the DbServiceSoap SOAP contract in a client built on WCF's ClientBase, so callers can
' invoke each remote operation with plain arguments instead of message objects. Every operation
' appears as a pair of members. One takes a request message, implements the interface member and
' hands the message to MyBase.Channel. The other builds that request with a fresh Body, copies
' each argument into it, calls the interface member through a cast of Me, and returns the single
' result field of the response Body. No argument is checked or changed on the way, so empty
' strings, Nothing, zero limits and default dates reach the service as given, and channel
' exceptions propagate unchanged; many data calls take the LoginData type that the three Init_Set
' calls return.
Namespace ServiceReference1
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class DbServiceSoapClient
        Inherits System.ServiceModel.ClientBase(Of LormeTo.ServiceReference1.DbServiceSoap)
        Implements LormeTo.ServiceReference1.DbServiceSoap
        
        ''' <summary>
        ''' Uses the endpoint that ClientBase finds in the application configuration for the
        ''' DbServiceSoap contract. Because no name is given, construction throws if the
        ''' configuration holds no endpoint for that contract or more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Picks the client endpoint element whose name equals endpointConfigurationName and takes
        ''' its binding, behaviors and address from configuration. A name that is not present makes
        ''' the constructor throw, so a misspelled name is caught here rather than on the first
        ''' call.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Keeps the binding and behaviors of the named configuration endpoint but swaps its
        ''' address for remoteAddress. ClientBase turns the string into an EndpointAddress, so a
        ''' string that is not a valid absolute URI fails during construction.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, but the caller hands in a ready EndpointAddress. Besides
        ''' the URI, that object can also carry an identity and address headers, which a bare string
        ''' cannot express.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client wholly from code. Binding and address both come from the arguments and
        ''' no configuration endpoint is read, so this is the constructor that works when the host
        ''' has no matching configuration section.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Implements the contract member UTL_GN_GetPremiumKey under a different public name. The
        ''' convenience overload further down reaches it only through the interface cast, so
        ''' dropping or retargeting this Implements clause would break that overload. The Advanced
        ''' browsable state keeps it out of the default IntelliSense list for code in other
        ''' projects.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ServiceReference1_DbServiceSoap_UTL_GN_GetPremiumKey(ByVal request As LormeTo.ServiceReference1.UTL_GN_GetPremiumKeyRequest) As LormeTo.ServiceReference1.UTL_GN_GetPremiumKeyResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GN_GetPremiumKey
            ' MyBase.Channel yields the channel that ClientBase creates and opens on first use.
            ' Once that channel has faulted, this call and every later one on the same client
            ' instance throw, so a caller recovering from a fault needs a new DbServiceSoapClient.
            Return MyBase.Channel.UTL_GN_GetPremiumKey(request)
        End Function
        
        ''' <summary>
        ''' Takes the single RagSocInput string and returns the service's string result, keeping the
        ''' request and response wrapper types out of the caller's code.
        ''' </summary>
        Public Function UTL_GN_GetPremiumKey(ByVal RagSocInput As String) As String
            ' Each call allocates its own request and Body, so no message state is shared between
            ' calls, or between threads that use the same client instance, through this method.
            Dim inValue As LormeTo.ServiceReference1.UTL_GN_GetPremiumKeyRequest = New LormeTo.ServiceReference1.UTL_GN_GetPremiumKeyRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_GN_GetPremiumKeyRequestBody()
            inValue.Body.RagSocInput = RagSocInput
            ' The cast to DbServiceSoap is how the call finds the member that implements the
            ' contract, which here is ServiceReference1_DbServiceSoap_UTL_GN_GetPremiumKey. No
            ' public member named UTL_GN_GetPremiumKey accepts a request object, so calling by
            ' that name without the cast would not compile.
            Dim retVal As LormeTo.ServiceReference1.UTL_GN_GetPremiumKeyResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GN_GetPremiumKey(inValue)
            ' The result is read from retVal.Body with no Nothing check on Body, so this line
            ' relies on every response message carrying a Body.
            Return retVal.Body.UTL_GN_GetPremiumKeyResult
        End Function
        
        ''' <summary>
        ''' Unlike the premium-key pair, this interface member keeps the contract's own name. It
        ''' sits beside the parameterless UTL_GN5_GetDate overload, and the compiler tells the two
        ''' apart by the request argument alone.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_GetDate(ByVal request As LormeTo.ServiceReference1.UTL_GN5_GetDateRequest) As LormeTo.ServiceReference1.UTL_GN5_GetDateResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GN5_GetDate
            ' Nothing in this class catches exceptions, so a FaultException sent by the service, a
            ' TimeoutException or a CommunicationException surfaces here unchanged and travels on
            ' through the convenience overload to its caller.
            Return MyBase.Channel.UTL_GN5_GetDate(request)
        End Function
        
        ''' <summary>
        ''' Sends a request whose Body carries no fields and returns the service's string as
        ''' received. No conversion to Date happens here, so callers that need a Date must parse the
        ''' text themselves and deal with its format.
        ''' </summary>
        Public Function UTL_GN5_GetDate() As String
            Dim inValue As LormeTo.ServiceReference1.UTL_GN5_GetDateRequest = New LormeTo.ServiceReference1.UTL_GN5_GetDateRequest()
            ' An empty Body is still assigned, so the request object has the same shape as every
            ' other request this class sends, even though there is nothing to copy into it.
            inValue.Body = New LormeTo.ServiceReference1.UTL_GN5_GetDateRequestBody()
            Dim retVal As LormeTo.ServiceReference1.UTL_GN5_GetDateResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GN5_GetDate(inValue)
            Return retVal.Body.UTL_GN5_GetDateResult
        End Function
        
        ''' <summary>
        ''' Implements the contract member for the PPK request. The six-argument overload below
        ''' reaches it through the interface, so callers holding a prepared UTL_GN5_GetPPKRequest
        ''' can use this member directly instead.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_GetPPK(ByVal request As LormeTo.ServiceReference1.UTL_GN5_GetPPKRequest) As LormeTo.ServiceReference1.UTL_GN5_GetPPKResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GN5_GetPPK
            Return MyBase.Channel.UTL_GN5_GetPPK(request)
        End Function
        
        ''' <summary>
        ''' Copies six strings and returns the service's string unchanged. The last three,
        ''' CAMPO_LIBERO, CTRLVersion and CtrlKeyX6, close the argument list of every UTL_GN5
        ''' operation except UTL_GN5_GetDate, so a shared change to that trio touches all of those
        ''' overloads.
        ''' </summary>
        Public Function UTL_GN5_GetPPK(ByVal RagSocInput As String, ByVal MotivoGetPPK As String, ByVal FunzioneInput As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As LormeTo.ServiceReference1.UTL_GN5_GetPPKRequest = New LormeTo.ServiceReference1.UTL_GN5_GetPPKRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_GN5_GetPPKRequestBody()
            ' Assignments follow the parameter list one to one. A field added to the request body
            ' needs both a new parameter and a new assignment here, or the request goes out
            ' without a value set for it.
            inValue.Body.RagSocInput = RagSocInput
            inValue.Body.MotivoGetPPK = MotivoGetPPK
            inValue.Body.FunzioneInput = FunzioneInput
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            ' Dispatches through the interface exactly as the other overloads do. Because this
            ' member and the request member share a name, the cast is what guarantees the request
            ' overload, and not this string overload, is the one called.
            Dim retVal As LormeTo.ServiceReference1.UTL_GN5_GetPPKResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GN5_GetPPK(inValue)
            Return retVal.Body.UTL_GN5_GetPPKResult
        End Function
        
        ''' <summary>
        ''' Implements UTL_GN5_Start for callers that build UTL_GN5_StartRequest themselves. That is
        ''' often easier for this operation, whose convenience overload needs 27 separate strings.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_Start(ByVal request As LormeTo.ServiceReference1.UTL_GN5_StartRequest) As LormeTo.ServiceReference1.UTL_GN5_StartResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GN5_Start
            Return MyBase.Channel.UTL_GN5_Start(request)
        End Function
        
        ''' <summary>
        ''' Carries 27 String arguments. Since all are strings and positional, two swapped values
        ''' still compile and are simply sent under the wrong field names, so call sites are easier
        ''' to check when they use named arguments.
        ''' </summary>
        Public Function UTL_GN5_Start(ByVal RagSoc As String, ByVal Indi As String, ByVal Zip As String, ByVal Com As String, ByVal Prov As String, ByVal Stato As String, ByVal PIVA As String, ByVal CFIS As String, ByVal Tel As String, ByVal Fax As String, ByVal Email As String, ByVal Referente As String, ByVal Settore As String, ByVal DescrAtt As String, ByVal Dimensioni As String, ByVal Skype As String, ByVal Web As String, ByVal SedeLegale As String, ByVal NoteAz As String, ByVal Blob As String, ByVal CodID As String, ByVal PremiumKEY As String, ByVal Utente As String, ByVal DatiInst As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As LormeTo.ServiceReference1.UTL_GN5_StartRequest = New LormeTo.ServiceReference1.UTL_GN5_StartRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_GN5_StartRequestBody()
            ' The first 19 assignments, from RagSoc to NoteAz, are the same fields in the same
            ' order as in UTL_GN5_VerifyAnag. A change to either list needs a matching look at the
            ' other.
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
            ' Blob is declared as a String here, not as a byte array, so any binary content must
            ' already be turned into text by the caller before this call.
            inValue.Body.Blob = Blob
            ' CodID, PremiumKEY and Utente also appear in UTL_GN_VerifyPREMIUMLic, whereas
            ' DatiInst appears only in this operation.
            inValue.Body.CodID = CodID
            inValue.Body.PremiumKEY = PremiumKEY
            inValue.Body.Utente = Utente
            inValue.Body.DatiInst = DatiInst
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            ' The result string is returned without inspection. Whether it reports success or an
            ' error is left entirely to the caller to read.
            Dim retVal As LormeTo.ServiceReference1.UTL_GN5_StartResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GN5_Start(inValue)
            Return retVal.Body.UTL_GN5_StartResult
        End Function
        
        ''' <summary>
        ''' Implements UTL_GN5_VerifyAnag for callers that already hold a UTL_GN5_VerifyAnagRequest.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_VerifyAnag(ByVal request As LormeTo.ServiceReference1.UTL_GN5_VerifyAnagRequest) As LormeTo.ServiceReference1.UTL_GN5_VerifyAnagResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GN5_VerifyAnag
            Return MyBase.Channel.UTL_GN5_VerifyAnag(request)
        End Function
        
        ''' <summary>
        ''' Takes 24 strings. It shares its first 19 with UTL_GN5_Start, then adds Fonte before Blob
        ''' and drops CodID, PremiumKEY, Utente and DatiInst. The two argument lists therefore
        ''' cannot be reused for each other without changes.
        ''' </summary>
        Public Function UTL_GN5_VerifyAnag(ByVal RagSoc As String, ByVal Indi As String, ByVal Zip As String, ByVal Com As String, ByVal Prov As String, ByVal Stato As String, ByVal PIVA As String, ByVal CFIS As String, ByVal Tel As String, ByVal Fax As String, ByVal Email As String, ByVal Referente As String, ByVal Settore As String, ByVal DescrAtt As String, ByVal Dimensioni As String, ByVal Skype As String, ByVal Web As String, ByVal SedeLegale As String, ByVal NoteAz As String, ByVal Fonte As String, ByVal Blob As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As LormeTo.ServiceReference1.UTL_GN5_VerifyAnagRequest = New LormeTo.ServiceReference1.UTL_GN5_VerifyAnagRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_GN5_VerifyAnagRequestBody()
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
            ' Fonte is the one field this operation sends that UTL_GN5_Start does not. It is
            ' placed before Blob, so positional callers porting a Start call must insert it at
            ' this spot.
            inValue.Body.Fonte = Fonte
            inValue.Body.Blob = Blob
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            ' As with every overload here, a service-side rejection of the record only shows up as
            ' the returned string or as a thrown fault, never as a local check.
            Dim retVal As LormeTo.ServiceReference1.UTL_GN5_VerifyAnagResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GN5_VerifyAnag(inValue)
            Return retVal.Body.UTL_GN5_VerifyAnagResult
        End Function
        
        ''' <summary>
        ''' Implements UTL_GN5_Error for callers that prepare the request themselves.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_Error(ByVal request As LormeTo.ServiceReference1.UTL_GN5_ErrorRequest) As LormeTo.ServiceReference1.UTL_GN5_ErrorResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GN5_Error
            Return MyBase.Channel.UTL_GN5_Error(request)
        End Function
        
        ''' <summary>
        ''' Sends four descriptive strings plus the shared trio and returns the service's string.
        ''' The call goes over the network like any other, so calling it from inside a Catch block
        ''' can raise a second exception there.
        ''' </summary>
        Public Function UTL_GN5_Error(ByVal RagSoc As String, ByVal Source As String, ByVal DescErr As String, ByVal DescErrPlus As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As LormeTo.ServiceReference1.UTL_GN5_ErrorRequest = New LormeTo.ServiceReference1.UTL_GN5_ErrorRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_GN5_ErrorRequestBody()
            inValue.Body.RagSoc = RagSoc
            ' Source and DescErr are also the first fields after RagSoc in UTL_GN5_Log, apart from
            ' DescErr being named DescLog there, which keeps the two report calls close in shape.
            inValue.Body.Source = Source
            inValue.Body.DescErr = DescErr
            ' DescErrPlus is the one field that has no counterpart in UTL_GN5_Log.
            inValue.Body.DescErrPlus = DescErrPlus
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As LormeTo.ServiceReference1.UTL_GN5_ErrorResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GN5_Error(inValue)
            Return retVal.Body.UTL_GN5_ErrorResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_Log(ByVal request As LormeTo.ServiceReference1.UTL_GN5_LogRequest) As LormeTo.ServiceReference1.UTL_GN5_LogResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GN5_Log
            Return MyBase.Channel.UTL_GN5_Log(request)
        End Function
        
        ''' <summary>
        ''' Same shape as UTL_GN5_Error without DescErrPlus and with DescLog in place of DescErr.
        ''' Six strings go out and one string comes back.
        ''' </summary>
        Public Function UTL_GN5_Log(ByVal RagSoc As String, ByVal Source As String, ByVal DescLog As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As LormeTo.ServiceReference1.UTL_GN5_LogRequest = New LormeTo.ServiceReference1.UTL_GN5_LogRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_GN5_LogRequestBody()
            inValue.Body.RagSoc = RagSoc
            inValue.Body.Source = Source
            inValue.Body.DescLog = DescLog
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As LormeTo.ServiceReference1.UTL_GN5_LogResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GN5_Log(inValue)
            Return retVal.Body.UTL_GN5_LogResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_WriteBinaryFile(ByVal request As LormeTo.ServiceReference1.UTL_GN5_WriteBinaryFileRequest) As LormeTo.ServiceReference1.UTL_GN5_WriteBinaryFileResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GN5_WriteBinaryFile
            Return MyBase.Channel.UTL_GN5_WriteBinaryFile(request)
        End Function
        
        ''' <summary>
        ''' The only UTL_GN5 operation that carries a Byte array. A Nothing or empty bArray is not
        ''' rejected here and reaches the service as given.
        ''' </summary>
        Public Function UTL_GN5_WriteBinaryFile(ByVal RagSoc As String, ByVal NomeFile As String, ByVal bArray() As Byte, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As LormeTo.ServiceReference1.UTL_GN5_WriteBinaryFileRequest = New LormeTo.ServiceReference1.UTL_GN5_WriteBinaryFileRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_GN5_WriteBinaryFileRequestBody()
            inValue.Body.RagSoc = RagSoc
            ' NomeFile is sent as plain text alongside the bytes, and nothing here checks it for
            ' path characters or length.
            inValue.Body.NomeFile = NomeFile
            inValue.Body.bArray = bArray
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As LormeTo.ServiceReference1.UTL_GN5_WriteBinaryFileResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GN5_WriteBinaryFile(inValue)
            Return retVal.Body.UTL_GN5_WriteBinaryFileResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_WriteTextFile(ByVal request As LormeTo.ServiceReference1.UTL_GN5_WriteTextFileRequest) As LormeTo.ServiceReference1.UTL_GN5_WriteTextFileResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GN5_WriteTextFile
            Return MyBase.Channel.UTL_GN5_WriteTextFile(request)
        End Function
        
        ''' <summary>
        ''' Text counterpart of UTL_GN5_WriteBinaryFile. The argument list is the same except that
        ''' StrInput, a String, takes the place of the byte array.
        ''' </summary>
        Public Function UTL_GN5_WriteTextFile(ByVal RagSoc As String, ByVal NomeFile As String, ByVal StrInput As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As LormeTo.ServiceReference1.UTL_GN5_WriteTextFileRequest = New LormeTo.ServiceReference1.UTL_GN5_WriteTextFileRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_GN5_WriteTextFileRequestBody()
            inValue.Body.RagSoc = RagSoc
            inValue.Body.NomeFile = NomeFile
            inValue.Body.StrInput = StrInput
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As LormeTo.ServiceReference1.UTL_GN5_WriteTextFileResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GN5_WriteTextFile(inValue)
            Return retVal.Body.UTL_GN5_WriteTextFileResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_SERVICE_WriteFile(ByVal request As LormeTo.ServiceReference1.UTL_GN5_SERVICE_WriteFileRequest) As LormeTo.ServiceReference1.UTL_GN5_SERVICE_WriteFileResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GN5_SERVICE_WriteFile
            Return MyBase.Channel.UTL_GN5_SERVICE_WriteFile(request)
        End Function
        
        ''' <summary>
        ''' Names its target by CodCli and PrefissoPKey instead of by RagSoc and a file name, which
        ''' is how it differs from the two UTL_GN5_Write calls. StrInput and the trio are sent as
        ''' given.
        ''' </summary>
        Public Function UTL_GN5_SERVICE_WriteFile(ByVal CodCli As String, ByVal PrefissoPKey As String, ByVal StrInput As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As LormeTo.ServiceReference1.UTL_GN5_SERVICE_WriteFileRequest = New LormeTo.ServiceReference1.UTL_GN5_SERVICE_WriteFileRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_GN5_SERVICE_WriteFileRequestBody()
            inValue.Body.CodCli = CodCli
            inValue.Body.PrefissoPKey = PrefissoPKey
            inValue.Body.StrInput = StrInput
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As LormeTo.ServiceReference1.UTL_GN5_SERVICE_WriteFileResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GN5_SERVICE_WriteFile(inValue)
            Return retVal.Body.UTL_GN5_SERVICE_WriteFileResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN5_SERVICE_ReadFile(ByVal request As LormeTo.ServiceReference1.UTL_GN5_SERVICE_ReadFileRequest) As LormeTo.ServiceReference1.UTL_GN5_SERVICE_ReadFileResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GN5_SERVICE_ReadFile
            Return MyBase.Channel.UTL_GN5_SERVICE_ReadFile(request)
        End Function
        
        ''' <summary>
        ''' Read side keyed by CodCli alone plus the trio. No PrefissoPKey travels in this request,
        ''' so nothing here mirrors the prefix passed to UTL_GN5_SERVICE_WriteFile.
        ''' </summary>
        Public Function UTL_GN5_SERVICE_ReadFile(ByVal CodCli As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String) As String
            Dim inValue As LormeTo.ServiceReference1.UTL_GN5_SERVICE_ReadFileRequest = New LormeTo.ServiceReference1.UTL_GN5_SERVICE_ReadFileRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_GN5_SERVICE_ReadFileRequestBody()
            inValue.Body.CodCli = CodCli
            inValue.Body.CAMPO_LIBERO = CAMPO_LIBERO
            inValue.Body.CTRLVersion = CTRLVersion
            inValue.Body.CtrlKeyX6 = CtrlKeyX6
            Dim retVal As LormeTo.ServiceReference1.UTL_GN5_SERVICE_ReadFileResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GN5_SERVICE_ReadFile(inValue)
            Return retVal.Body.UTL_GN5_SERVICE_ReadFileResult
        End Function
        
        ''' <summary>
        ''' Renamed implementation of GetFile_Translator. As with the other renamed members, the
        ''' one-argument overload below reaches it only through the interface cast.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ServiceReference1_DbServiceSoap_GetFile_Translator(ByVal request As LormeTo.ServiceReference1.GetFile_TranslatorRequest) As LormeTo.ServiceReference1.GetFile_TranslatorResponse Implements LormeTo.ServiceReference1.DbServiceSoap.GetFile_Translator
            Return MyBase.Channel.GetFile_Translator(request)
        End Function
        
        ''' <summary>
        ''' Returns the raw bytes sent back for the Language string. They are handed back as
        ''' received, with no decoding or saving in this class.
        ''' </summary>
        Public Function GetFile_Translator(ByVal Language As String) As Byte()
            Dim inValue As LormeTo.ServiceReference1.GetFile_TranslatorRequest = New LormeTo.ServiceReference1.GetFile_TranslatorRequest()
            inValue.Body = New LormeTo.ServiceReference1.GetFile_TranslatorRequestBody()
            inValue.Body.Language = Language
            Dim retVal As LormeTo.ServiceReference1.GetFile_TranslatorResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).GetFile_Translator(inValue)
            Return retVal.Body.GetFile_TranslatorResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Init_GetAziende(ByVal request As LormeTo.ServiceReference1.Init_GetAziendeRequest) As LormeTo.ServiceReference1.Init_GetAziendeResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Init_GetAziende
            Return MyBase.Channel.Init_GetAziende(request)
        End Function
        
        ''' <summary>
        ''' Needs no LoginData and no arguments, so its signature lets it run before any Init_Set
        ''' call. The result comes back as a ServiceString, a type from the
        ''' ClsB_Base.ServiceReference1 namespace, and any parsing of it is left to the caller.
        ''' </summary>
        Public Function Init_GetAziende() As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Init_GetAziendeRequest = New LormeTo.ServiceReference1.Init_GetAziendeRequest()
            inValue.Body = New LormeTo.ServiceReference1.Init_GetAziendeRequestBody()
            ' Request wrappers come from LormeTo.ServiceReference1 while the result types come
            ' from ClsB_Base.ServiceReference1, so both sets of types must describe the same
            ' message for the result to deserialize.
            Dim retVal As LormeTo.ServiceReference1.Init_GetAziendeResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Init_GetAziende(inValue)
            Return retVal.Body.Init_GetAziendeResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Init_SetUser(ByVal request As LormeTo.ServiceReference1.Init_SetUserRequest) As LormeTo.ServiceReference1.Init_SetUserResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Init_SetUser
            Return MyBase.Channel.Init_SetUser(request)
        End Function
        
        ''' <summary>
        ''' Sends database name, path, user, password and culture and returns a LoginData. That type
        ''' is what the later data calls in this class expect as iLoginData, which is how the result
        ''' of this call flows into them.
        ''' </summary>
        Public Function Init_SetUser(ByVal iDBName As String, ByVal iPath As String, ByVal iUser As String, ByVal iPassword As String, ByVal iCulture As String) As ClsB_Base.ServiceReference1.LoginData
            Dim inValue As LormeTo.ServiceReference1.Init_SetUserRequest = New LormeTo.ServiceReference1.Init_SetUserRequest()
            inValue.Body = New LormeTo.ServiceReference1.Init_SetUserRequestBody()
            inValue.Body.iDBName = iDBName
            inValue.Body.iPath = iPath
            inValue.Body.iUser = iUser
            inValue.Body.iPassword = iPassword
            ' iCulture is a plain string and is not checked here against any culture list, so an
            ' unknown name reaches the service unchanged.
            inValue.Body.iCulture = iCulture
            Dim retVal As LormeTo.ServiceReference1.Init_SetUserResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Init_SetUser(inValue)
            Return retVal.Body.Init_SetUserResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Init_SetConnectionString(ByVal request As LormeTo.ServiceReference1.Init_SetConnectionStringRequest) As LormeTo.ServiceReference1.Init_SetConnectionStringResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Init_SetConnectionString
            Return MyBase.Channel.Init_SetConnectionString(request)
        End Function
        
        ''' <summary>
        ''' Alternative to Init_SetUser. It passes one complete connection string plus culture
        ''' instead of separate database, path, user and password fields, and returns the same
        ''' LoginData type.
        ''' </summary>
        Public Function Init_SetConnectionString(ByVal iConnString As String, ByVal iCulture As String) As ClsB_Base.ServiceReference1.LoginData
            Dim inValue As LormeTo.ServiceReference1.Init_SetConnectionStringRequest = New LormeTo.ServiceReference1.Init_SetConnectionStringRequest()
            inValue.Body = New LormeTo.ServiceReference1.Init_SetConnectionStringRequestBody()
            inValue.Body.iConnString = iConnString
            inValue.Body.iCulture = iCulture
            Dim retVal As LormeTo.ServiceReference1.Init_SetConnectionStringResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Init_SetConnectionString(inValue)
            Return retVal.Body.Init_SetConnectionStringResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Init_SetConnectionString_2(ByVal request As LormeTo.ServiceReference1.Init_SetConnectionString_2Request) As LormeTo.ServiceReference1.Init_SetConnectionString_2Response Implements LormeTo.ServiceReference1.DbServiceSoap.Init_SetConnectionString_2
            Return MyBase.Channel.Init_SetConnectionString_2(request)
        End Function
        
        ''' <summary>
        ''' Sends a connection string together with database name, path, user, password and culture,
        ''' six strings in all, and returns a LoginData just as the other two Init_Set calls do.
        ''' </summary>
        Public Function Init_SetConnectionString_2(ByVal iConnString As String, ByVal iDbName As String, ByVal iPath As String, ByVal iUser As String, ByVal iPassword As String, ByVal iCulture As String) As ClsB_Base.ServiceReference1.LoginData
            Dim inValue As LormeTo.ServiceReference1.Init_SetConnectionString_2Request = New LormeTo.ServiceReference1.Init_SetConnectionString_2Request()
            inValue.Body = New LormeTo.ServiceReference1.Init_SetConnectionString_2RequestBody()
            inValue.Body.iConnString = iConnString
            inValue.Body.iDbName = iDbName
            inValue.Body.iPath = iPath
            inValue.Body.iUser = iUser
            inValue.Body.iPassword = iPassword
            inValue.Body.iCulture = iCulture
            Dim retVal As LormeTo.ServiceReference1.Init_SetConnectionString_2Response = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Init_SetConnectionString_2(inValue)
            Return retVal.Body.Init_SetConnectionString_2Result
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Anag_GetListDataSetString(ByVal request As LormeTo.ServiceReference1.Anag_GetListDataSetStringRequest) As LormeTo.ServiceReference1.Anag_GetListDataSetStringResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Anag_GetListDataSetString
            Return MyBase.Channel.Anag_GetListDataSetString(request)
        End Function
        
        ''' <summary>
        ''' whereClause goes out as raw text and MaxRows as an Integer, with no local checks on
        ''' either. A MaxRows of 0 or a negative value is forwarded exactly as given.
        ''' </summary>
        Public Function Anag_GetListDataSetString(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal whereClause As String, ByVal MaxRows As Integer) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Anag_GetListDataSetStringRequest = New LormeTo.ServiceReference1.Anag_GetListDataSetStringRequest()
            inValue.Body = New LormeTo.ServiceReference1.Anag_GetListDataSetStringRequestBody()
            ' iLoginData is sent as the object the caller holds. This class keeps no login state
            ' of its own, so each data call must be handed one.
            inValue.Body.iLoginData = iLoginData
            inValue.Body.whereClause = whereClause
            inValue.Body.MaxRows = MaxRows
            Dim retVal As LormeTo.ServiceReference1.Anag_GetListDataSetStringResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Anag_GetListDataSetString(inValue)
            Return retVal.Body.Anag_GetListDataSetStringResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Anag_Read(ByVal request As LormeTo.ServiceReference1.Anag_ReadRequest) As LormeTo.ServiceReference1.Anag_ReadResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Anag_Read
            Return MyBase.Channel.Anag_Read(request)
        End Function
        
        ''' <summary>
        ''' Looks up one record by the Codice string and returns a ServiceClsAnag. That same type is
        ''' what Anag_Write and WWWClienti_Write accept as ClsIn, so a record read here has the
        ''' right type to be sent back.
        ''' </summary>
        Public Function Anag_Read(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Codice As String) As ClsB_Base.ServiceReference1.ServiceClsAnag
            Dim inValue As LormeTo.ServiceReference1.Anag_ReadRequest = New LormeTo.ServiceReference1.Anag_ReadRequest()
            inValue.Body = New LormeTo.ServiceReference1.Anag_ReadRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Codice = Codice
            Dim retVal As LormeTo.ServiceReference1.Anag_ReadResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Anag_Read(inValue)
            Return retVal.Body.Anag_ReadResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Anag_Write(ByVal request As LormeTo.ServiceReference1.Anag_WriteRequest) As LormeTo.ServiceReference1.Anag_WriteResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Anag_Write
            Return MyBase.Channel.Anag_Write(request)
        End Function
        
        ''' <summary>
        ''' Sends a whole ServiceClsAnag object and returns a ServiceString. Whether the record was
        ''' created or rejected is reported only through that result or through a fault.
        ''' </summary>
        Public Function Anag_Write(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal ClsIn As ClsB_Base.ServiceReference1.ServiceClsAnag) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Anag_WriteRequest = New LormeTo.ServiceReference1.Anag_WriteRequest()
            inValue.Body = New LormeTo.ServiceReference1.Anag_WriteRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.ClsIn = ClsIn
            Dim retVal As LormeTo.ServiceReference1.Anag_WriteResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Anag_Write(inValue)
            Return retVal.Body.Anag_WriteResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Anag_Update(ByVal request As LormeTo.ServiceReference1.Anag_UpdateRequest) As LormeTo.ServiceReference1.Anag_UpdateResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Anag_Update
            Return MyBase.Channel.Anag_Update(request)
        End Function
        
        ''' <summary>
        ''' Unlike Anag_Write, this passes only a Codice and no record object, so the request itself
        ''' carries no field values to store.
        ''' </summary>
        Public Function Anag_Update(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Codice As String) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Anag_UpdateRequest = New LormeTo.ServiceReference1.Anag_UpdateRequest()
            inValue.Body = New LormeTo.ServiceReference1.Anag_UpdateRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Codice = Codice
            Dim retVal As LormeTo.ServiceReference1.Anag_UpdateResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Anag_Update(inValue)
            Return retVal.Body.Anag_UpdateResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Anag_Test(ByVal request As LormeTo.ServiceReference1.Anag_TestRequest) As LormeTo.ServiceReference1.Anag_TestResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Anag_Test
            Return MyBase.Channel.Anag_Test(request)
        End Function
        
        ''' <summary>
        ''' The key parameter is named CodAnag here, as in Anag_Delete, while Anag_Read and
        ''' Anag_Update call it Codice. The names must match the request body fields, not each
        ''' other.
        ''' </summary>
        Public Function Anag_Test(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal CodAnag As String) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Anag_TestRequest = New LormeTo.ServiceReference1.Anag_TestRequest()
            inValue.Body = New LormeTo.ServiceReference1.Anag_TestRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CodAnag = CodAnag
            Dim retVal As LormeTo.ServiceReference1.Anag_TestResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Anag_Test(inValue)
            Return retVal.Body.Anag_TestResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Anag_Delete(ByVal request As LormeTo.ServiceReference1.Anag_DeleteRequest) As LormeTo.ServiceReference1.Anag_DeleteResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Anag_Delete
            Return MyBase.Channel.Anag_Delete(request)
        End Function
        
        ''' <summary>
        ''' Sends the CodAnag key and returns the service's ServiceString. No confirmation step
        ''' exists on this side, so the request goes out as soon as the method is called.
        ''' </summary>
        Public Function Anag_Delete(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal CodAnag As String) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Anag_DeleteRequest = New LormeTo.ServiceReference1.Anag_DeleteRequest()
            inValue.Body = New LormeTo.ServiceReference1.Anag_DeleteRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CodAnag = CodAnag
            Dim retVal As LormeTo.ServiceReference1.Anag_DeleteResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Anag_Delete(inValue)
            Return retVal.Body.Anag_DeleteResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Anag_Print(ByVal request As LormeTo.ServiceReference1.Anag_PrintRequest) As LormeTo.ServiceReference1.Anag_PrintResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Anag_Print
            Return MyBase.Channel.Anag_Print(request)
        End Function
        
        ''' <summary>
        ''' Returns a Byte array rather than a ServiceString. SaveFileOnServer is a Boolean flag
        ''' forwarded as given, and the bytes come back whichever value it has, exactly as the
        ''' service sends them.
        ''' </summary>
        Public Function Anag_Print(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Codice As String, ByVal SaveFileOnServer As Boolean) As Byte()
            Dim inValue As LormeTo.ServiceReference1.Anag_PrintRequest = New LormeTo.ServiceReference1.Anag_PrintRequest()
            inValue.Body = New LormeTo.ServiceReference1.Anag_PrintRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Codice = Codice
            inValue.Body.SaveFileOnServer = SaveFileOnServer
            Dim retVal As LormeTo.ServiceReference1.Anag_PrintResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Anag_Print(inValue)
            Return retVal.Body.Anag_PrintResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Maga_GetElencoArticoli(ByVal request As LormeTo.ServiceReference1.Maga_GetElencoArticoliRequest) As LormeTo.ServiceReference1.Maga_GetElencoArticoliResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Maga_GetElencoArticoli
            Return MyBase.Channel.Maga_GetElencoArticoli(request)
        End Function
        
        ''' <summary>
        ''' Takes nine arguments, among them GetDaDataOrdini as a Date. Date is a value type, so a
        ''' caller with no date to give still sends one, Date's default value, rather than leaving
        ''' the field out.
        ''' </summary>
        Public Function Maga_GetElencoArticoli(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal TipoElenco As String, ByVal Codice As String, ByVal Descrizione As String, ByVal Famiglia As String, ByVal Categoria As String, ByVal CodCli As String, ByVal GetDaDataOrdini As Date, ByVal MaxRows As Integer) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Maga_GetElencoArticoliRequest = New LormeTo.ServiceReference1.Maga_GetElencoArticoliRequest()
            inValue.Body = New LormeTo.ServiceReference1.Maga_GetElencoArticoliRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.TipoElenco = TipoElenco
            inValue.Body.Codice = Codice
            inValue.Body.Descrizione = Descrizione
            inValue.Body.Famiglia = Famiglia
            inValue.Body.Categoria = Categoria
            inValue.Body.CodCli = CodCli
            inValue.Body.GetDaDataOrdini = GetDaDataOrdini
            ' MaxRows is forwarded unchanged, as in the other listing calls, so any capping of the
            ' row count happens on the service side.
            inValue.Body.MaxRows = MaxRows
            Dim retVal As LormeTo.ServiceReference1.Maga_GetElencoArticoliResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Maga_GetElencoArticoli(inValue)
            Return retVal.Body.Maga_GetElencoArticoliResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Maga_Read(ByVal request As LormeTo.ServiceReference1.Maga_ReadRequest) As LormeTo.ServiceReference1.Maga_ReadResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Maga_Read
            Return MyBase.Channel.Maga_Read(request)
        End Function
        
        ''' <summary>
        ''' Three Boolean flags, LoadDetails, LoadPrices and LoadGiacenzeValore, travel with the
        ''' Codice. A False flag is still sent as a value, so every request states all three
        ''' explicitly.
        ''' </summary>
        Public Function Maga_Read(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Codice As String, ByVal LoadDetails As Boolean, ByVal LoadPrices As Boolean, ByVal LoadGiacenzeValore As Boolean) As ClsB_Base.ServiceReference1.ServiceClsMaga
            Dim inValue As LormeTo.ServiceReference1.Maga_ReadRequest = New LormeTo.ServiceReference1.Maga_ReadRequest()
            inValue.Body = New LormeTo.ServiceReference1.Maga_ReadRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Codice = Codice
            inValue.Body.LoadDetails = LoadDetails
            inValue.Body.LoadPrices = LoadPrices
            inValue.Body.LoadGiacenzeValore = LoadGiacenzeValore
            Dim retVal As LormeTo.ServiceReference1.Maga_ReadResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Maga_Read(inValue)
            Return retVal.Body.Maga_ReadResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Maga_Write(ByVal request As LormeTo.ServiceReference1.Maga_WriteRequest) As LormeTo.ServiceReference1.Maga_WriteResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Maga_Write
            Return MyBase.Channel.Maga_Write(request)
        End Function
        
        ''' <summary>
        ''' SaveDetails and SavePrices match two of the three load flags of Maga_Read.
        ''' LoadGiacenzeValore has no save counterpart in this signature.
        ''' </summary>
        Public Function Maga_Write(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal ClsIn As ClsB_Base.ServiceReference1.ServiceClsMaga, ByVal SaveDetails As Boolean, ByVal SavePrices As Boolean) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Maga_WriteRequest = New LormeTo.ServiceReference1.Maga_WriteRequest()
            inValue.Body = New LormeTo.ServiceReference1.Maga_WriteRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.ClsIn = ClsIn
            inValue.Body.SaveDetails = SaveDetails
            inValue.Body.SavePrices = SavePrices
            Dim retVal As LormeTo.ServiceReference1.Maga_WriteResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Maga_Write(inValue)
            Return retVal.Body.Maga_WriteResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Maga_Update(ByVal request As LormeTo.ServiceReference1.Maga_UpdateRequest) As LormeTo.ServiceReference1.Maga_UpdateResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Maga_Update
            Return MyBase.Channel.Maga_Update(request)
        End Function
        
        ''' <summary>
        ''' Passes the Codice and the same two save flags as Maga_Write, but no ServiceClsMaga
        ''' object.
        ''' </summary>
        Public Function Maga_Update(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Codice As String, ByVal SaveDetails As Boolean, ByVal SavePrices As Boolean) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Maga_UpdateRequest = New LormeTo.ServiceReference1.Maga_UpdateRequest()
            inValue.Body = New LormeTo.ServiceReference1.Maga_UpdateRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Codice = Codice
            inValue.Body.SaveDetails = SaveDetails
            inValue.Body.SavePrices = SavePrices
            Dim retVal As LormeTo.ServiceReference1.Maga_UpdateResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Maga_Update(inValue)
            Return retVal.Body.Maga_UpdateResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Maga_Delete(ByVal request As LormeTo.ServiceReference1.Maga_DeleteRequest) As LormeTo.ServiceReference1.Maga_DeleteResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Maga_Delete
            Return MyBase.Channel.Maga_Delete(request)
        End Function
        
        ''' <summary>
        ''' Keyed by CodArt, a String, and returns a ServiceString.
        ''' </summary>
        Public Function Maga_Delete(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal CodArt As String) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Maga_DeleteRequest = New LormeTo.ServiceReference1.Maga_DeleteRequest()
            inValue.Body = New LormeTo.ServiceReference1.Maga_DeleteRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CodArt = CodArt
            Dim retVal As LormeTo.ServiceReference1.Maga_DeleteResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Maga_Delete(inValue)
            Return retVal.Body.Maga_DeleteResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function WWWClienti_Read(ByVal request As LormeTo.ServiceReference1.WWWClienti_ReadRequest) As LormeTo.ServiceReference1.WWWClienti_ReadResponse Implements LormeTo.ServiceReference1.DbServiceSoap.WWWClienti_Read
            Return MyBase.Channel.WWWClienti_Read(request)
        End Function
        
        ''' <summary>
        ''' Identifies the database by iDBName and iPath instead of a LoginData, and unlike
        ''' Init_SetUser takes no user or password. It returns the same ServiceClsAnag type as
        ''' Anag_Read.
        ''' </summary>
        Public Function WWWClienti_Read(ByVal iDBName As String, ByVal iPath As String, ByVal iCulture As String, ByVal Codice As String) As ClsB_Base.ServiceReference1.ServiceClsAnag
            Dim inValue As LormeTo.ServiceReference1.WWWClienti_ReadRequest = New LormeTo.ServiceReference1.WWWClienti_ReadRequest()
            inValue.Body = New LormeTo.ServiceReference1.WWWClienti_ReadRequestBody()
            inValue.Body.iDBName = iDBName
            inValue.Body.iPath = iPath
            inValue.Body.iCulture = iCulture
            inValue.Body.Codice = Codice
            Dim retVal As LormeTo.ServiceReference1.WWWClienti_ReadResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).WWWClienti_Read(inValue)
            Return retVal.Body.WWWClienti_ReadResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function WWWClienti_Write(ByVal request As LormeTo.ServiceReference1.WWWClienti_WriteRequest) As LormeTo.ServiceReference1.WWWClienti_WriteResponse Implements LormeTo.ServiceReference1.DbServiceSoap.WWWClienti_Write
            Return MyBase.Channel.WWWClienti_Write(request)
        End Function
        
        ''' <summary>
        ''' Write counterpart of WWWClienti_Read. It takes the same database name, path and culture
        ''' strings plus a ServiceClsAnag.
        ''' </summary>
        Public Function WWWClienti_Write(ByVal iDBName As String, ByVal iPath As String, ByVal iCulture As String, ByVal ClsIn As ClsB_Base.ServiceReference1.ServiceClsAnag) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.WWWClienti_WriteRequest = New LormeTo.ServiceReference1.WWWClienti_WriteRequest()
            inValue.Body = New LormeTo.ServiceReference1.WWWClienti_WriteRequestBody()
            inValue.Body.iDBName = iDBName
            inValue.Body.iPath = iPath
            inValue.Body.iCulture = iCulture
            inValue.Body.ClsIn = ClsIn
            Dim retVal As LormeTo.ServiceReference1.WWWClienti_WriteResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).WWWClienti_Write(inValue)
            Return retVal.Body.WWWClienti_WriteResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function WWWECOMMERCE_Insert(ByVal request As LormeTo.ServiceReference1.WWWECOMMERCE_InsertRequest) As LormeTo.ServiceReference1.WWWECOMMERCE_InsertResponse Implements LormeTo.ServiceReference1.DbServiceSoap.WWWECOMMERCE_Insert
            Return MyBase.Channel.WWWECOMMERCE_Insert(request)
        End Function
        
        ''' <summary>
        ''' Righe is a single String, so all document rows travel in one text value whose layout
        ''' this class does not check. The four charges are Double, which holds binary fractions, so
        ''' an amount such as 0.10 is stored only approximately.
        ''' </summary>
        Public Function WWWECOMMERCE_Insert(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal DataDoc As Date, ByVal CodCli As String, ByVal CodPagam As String, ByVal Righe As String, ByVal SpTrasp As Double, ByVal SpImb As Double, ByVal SpIncasso As Double, ByVal SpMontaggio As Double) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.WWWECOMMERCE_InsertRequest = New LormeTo.ServiceReference1.WWWECOMMERCE_InsertRequest()
            inValue.Body = New LormeTo.ServiceReference1.WWWECOMMERCE_InsertRequestBody()
            inValue.Body.iLoginData = iLoginData
            ' DataDoc is a value-type Date and is always sent, even when the caller leaves it at
            ' its default.
            inValue.Body.DataDoc = DataDoc
            inValue.Body.CodCli = CodCli
            inValue.Body.CodPagam = CodPagam
            inValue.Body.Righe = Righe
            inValue.Body.SpTrasp = SpTrasp
            inValue.Body.SpImb = SpImb
            inValue.Body.SpIncasso = SpIncasso
            inValue.Body.SpMontaggio = SpMontaggio
            Dim retVal As LormeTo.ServiceReference1.WWWECOMMERCE_InsertResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).WWWECOMMERCE_Insert(inValue)
            Return retVal.Body.WWWECOMMERCE_InsertResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Ordi_GetElenco(ByVal request As LormeTo.ServiceReference1.Ordi_GetElencoRequest) As LormeTo.ServiceReference1.Ordi_GetElencoResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Ordi_GetElenco
            Return MyBase.Channel.Ordi_GetElenco(request)
        End Function
        
        ''' <summary>
        ''' DaData and AData bound the date range as two Dates. Nothing here checks that DaData is
        ''' earlier than AData, so a reversed pair reaches the service as given.
        ''' </summary>
        Public Function Ordi_GetElenco(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal CodCli As String, ByVal DaData As Date, ByVal AData As Date, ByVal CodAge As String, ByVal Tipologia As String, ByVal AltriFiltri As String, ByVal SoloNonEvasi As Boolean, ByVal AncheECommerce As Boolean, ByVal MaxRows As Integer) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Ordi_GetElencoRequest = New LormeTo.ServiceReference1.Ordi_GetElencoRequest()
            inValue.Body = New LormeTo.ServiceReference1.Ordi_GetElencoRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CodCli = CodCli
            inValue.Body.DaData = DaData
            inValue.Body.AData = AData
            inValue.Body.CodAge = CodAge
            inValue.Body.Tipologia = Tipologia
            inValue.Body.AltriFiltri = AltriFiltri
            ' SoloNonEvasi and AncheECommerce are separate flags, so all four combinations of True
            ' and False can be sent.
            inValue.Body.SoloNonEvasi = SoloNonEvasi
            inValue.Body.AncheECommerce = AncheECommerce
            inValue.Body.MaxRows = MaxRows
            Dim retVal As LormeTo.ServiceReference1.Ordi_GetElencoResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Ordi_GetElenco(inValue)
            Return retVal.Body.Ordi_GetElencoResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function OrdC_GetListDataSetString(ByVal request As LormeTo.ServiceReference1.OrdC_GetListDataSetStringRequest) As LormeTo.ServiceReference1.OrdC_GetListDataSetStringResponse Implements LormeTo.ServiceReference1.DbServiceSoap.OrdC_GetListDataSetString
            Return MyBase.Channel.OrdC_GetListDataSetString(request)
        End Function
        
        ''' <summary>
        ''' Same shape as Anag_GetListDataSetString plus the AncheECommerce flag between whereClause
        ''' and MaxRows.
        ''' </summary>
        Public Function OrdC_GetListDataSetString(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal whereClause As String, ByVal AncheECommerce As Boolean, ByVal MaxRows As Integer) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.OrdC_GetListDataSetStringRequest = New LormeTo.ServiceReference1.OrdC_GetListDataSetStringRequest()
            inValue.Body = New LormeTo.ServiceReference1.OrdC_GetListDataSetStringRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.whereClause = whereClause
            inValue.Body.AncheECommerce = AncheECommerce
            inValue.Body.MaxRows = MaxRows
            Dim retVal As LormeTo.ServiceReference1.OrdC_GetListDataSetStringResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).OrdC_GetListDataSetString(inValue)
            Return retVal.Body.OrdC_GetListDataSetStringResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Ordi_Read(ByVal request As LormeTo.ServiceReference1.Ordi_ReadRequest) As LormeTo.ServiceReference1.Ordi_ReadResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Ordi_Read
            Return MyBase.Channel.Ordi_Read(request)
        End Function
        
        ''' <summary>
        ''' Numero is a String here, while Ordi_Update takes Numero as Long. A number obtained as
        ''' text must be converted before an update, and text such as 12A would fail in CLng on the
        ''' caller's side.
        ''' </summary>
        Public Function Ordi_Read(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Numero As String, ByVal LoadDetails As Boolean) As ClsB_Base.ServiceReference1.ServiceClsOrdini
            Dim inValue As LormeTo.ServiceReference1.Ordi_ReadRequest = New LormeTo.ServiceReference1.Ordi_ReadRequest()
            inValue.Body = New LormeTo.ServiceReference1.Ordi_ReadRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Numero = Numero
            inValue.Body.LoadDetails = LoadDetails
            Dim retVal As LormeTo.ServiceReference1.Ordi_ReadResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Ordi_Read(inValue)
            Return retVal.Body.Ordi_ReadResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Ordi_Write(ByVal request As LormeTo.ServiceReference1.Ordi_WriteRequest) As LormeTo.ServiceReference1.Ordi_WriteResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Ordi_Write
            Return MyBase.Channel.Ordi_Write(request)
        End Function
        
        ''' <summary>
        ''' Sends a ServiceClsOrdini, the type Ordi_Read returns, together with the SaveDetails
        ''' flag.
        ''' </summary>
        Public Function Ordi_Write(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal ClsIn As ClsB_Base.ServiceReference1.ServiceClsOrdini, ByVal SaveDetails As Boolean) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Ordi_WriteRequest = New LormeTo.ServiceReference1.Ordi_WriteRequest()
            inValue.Body = New LormeTo.ServiceReference1.Ordi_WriteRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.ClsIn = ClsIn
            inValue.Body.SaveDetails = SaveDetails
            Dim retVal As LormeTo.ServiceReference1.Ordi_WriteResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Ordi_Write(inValue)
            Return retVal.Body.Ordi_WriteResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Ordi_Update(ByVal request As LormeTo.ServiceReference1.Ordi_UpdateRequest) As LormeTo.ServiceReference1.Ordi_UpdateResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Ordi_Update
            Return MyBase.Channel.Ordi_Update(request)
        End Function
        
        ''' <summary>
        ''' Takes Numero as Long plus SaveDetails. A value of 0 or a negative number is not rejected
        ''' here.
        ''' </summary>
        Public Function Ordi_Update(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Numero As Long, ByVal SaveDetails As Boolean) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Ordi_UpdateRequest = New LormeTo.ServiceReference1.Ordi_UpdateRequest()
            inValue.Body = New LormeTo.ServiceReference1.Ordi_UpdateRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Numero = Numero
            inValue.Body.SaveDetails = SaveDetails
            Dim retVal As LormeTo.ServiceReference1.Ordi_UpdateResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Ordi_Update(inValue)
            Return retVal.Body.Ordi_UpdateResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Ordi_Delete(ByVal request As LormeTo.ServiceReference1.Ordi_DeleteRequest) As LormeTo.ServiceReference1.Ordi_DeleteResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Ordi_Delete
            Return MyBase.Channel.Ordi_Delete(request)
        End Function
        
        ''' <summary>
        ''' The key here is the String Numero_PK, a third type and name for an order reference
        ''' besides Ordi_Read's String Numero and Ordi_Update's Long Numero.
        ''' </summary>
        Public Function Ordi_Delete(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Numero_PK As String) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Ordi_DeleteRequest = New LormeTo.ServiceReference1.Ordi_DeleteRequest()
            inValue.Body = New LormeTo.ServiceReference1.Ordi_DeleteRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Numero_PK = Numero_PK
            Dim retVal As LormeTo.ServiceReference1.Ordi_DeleteResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Ordi_Delete(inValue)
            Return retVal.Body.Ordi_DeleteResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function OrdC_Print(ByVal request As LormeTo.ServiceReference1.OrdC_PrintRequest) As LormeTo.ServiceReference1.OrdC_PrintResponse Implements LormeTo.ServiceReference1.DbServiceSoap.OrdC_Print
            Return MyBase.Channel.OrdC_Print(request)
        End Function
        
        ''' <summary>
        ''' Uses NumInt as Long and IsECommerce to choose what to print, and returns bytes exactly
        ''' as the service sends them. SaveFileOnServer is forwarded as given.
        ''' </summary>
        Public Function OrdC_Print(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal NumInt As Long, ByVal IsECommerce As Boolean, ByVal SaveFileOnServer As Boolean) As Byte()
            Dim inValue As LormeTo.ServiceReference1.OrdC_PrintRequest = New LormeTo.ServiceReference1.OrdC_PrintRequest()
            inValue.Body = New LormeTo.ServiceReference1.OrdC_PrintRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NumInt = NumInt
            inValue.Body.IsECommerce = IsECommerce
            inValue.Body.SaveFileOnServer = SaveFileOnServer
            Dim retVal As LormeTo.ServiceReference1.OrdC_PrintResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).OrdC_Print(inValue)
            Return retVal.Body.OrdC_PrintResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function DDT_Update(ByVal request As LormeTo.ServiceReference1.DDT_UpdateRequest) As LormeTo.ServiceReference1.DDT_UpdateResponse Implements LormeTo.ServiceReference1.DbServiceSoap.DDT_Update
            Return MyBase.Channel.DDT_Update(request)
        End Function
        
        ''' <summary>
        ''' Same argument list as Ordi_Update and Fatt_Update: LoginData, a Long Numero and
        ''' SaveDetails.
        ''' </summary>
        Public Function DDT_Update(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Numero As Long, ByVal SaveDetails As Boolean) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.DDT_UpdateRequest = New LormeTo.ServiceReference1.DDT_UpdateRequest()
            inValue.Body = New LormeTo.ServiceReference1.DDT_UpdateRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Numero = Numero
            inValue.Body.SaveDetails = SaveDetails
            Dim retVal As LormeTo.ServiceReference1.DDT_UpdateResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).DDT_Update(inValue)
            Return retVal.Body.DDT_UpdateResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function DDT_Print(ByVal request As LormeTo.ServiceReference1.DDT_PrintRequest) As LormeTo.ServiceReference1.DDT_PrintResponse Implements LormeTo.ServiceReference1.DbServiceSoap.DDT_Print
            Return MyBase.Channel.DDT_Print(request)
        End Function
        
        ''' <summary>
        ''' Same as Fatt_Print in shape: LoginData, a Long NumInt and SaveFileOnServer, with a Byte
        ''' array back.
        ''' </summary>
        Public Function DDT_Print(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal NumInt As Long, ByVal SaveFileOnServer As Boolean) As Byte()
            Dim inValue As LormeTo.ServiceReference1.DDT_PrintRequest = New LormeTo.ServiceReference1.DDT_PrintRequest()
            inValue.Body = New LormeTo.ServiceReference1.DDT_PrintRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NumInt = NumInt
            inValue.Body.SaveFileOnServer = SaveFileOnServer
            Dim retVal As LormeTo.ServiceReference1.DDT_PrintResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).DDT_Print(inValue)
            Return retVal.Body.DDT_PrintResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Fatt_GetListDataSetString(ByVal request As LormeTo.ServiceReference1.Fatt_GetListDataSetStringRequest) As LormeTo.ServiceReference1.Fatt_GetListDataSetStringResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Fatt_GetListDataSetString
            Return MyBase.Channel.Fatt_GetListDataSetString(request)
        End Function
        
        ''' <summary>
        ''' Follows the whereClause listing pattern with AncheScadenze as the extra flag, the same
        ''' flag that Fatt_GetElenco sends.
        ''' </summary>
        Public Function Fatt_GetListDataSetString(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal whereClause As String, ByVal AncheScadenze As Boolean, ByVal MaxRows As Integer) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Fatt_GetListDataSetStringRequest = New LormeTo.ServiceReference1.Fatt_GetListDataSetStringRequest()
            inValue.Body = New LormeTo.ServiceReference1.Fatt_GetListDataSetStringRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.whereClause = whereClause
            inValue.Body.AncheScadenze = AncheScadenze
            inValue.Body.MaxRows = MaxRows
            Dim retVal As LormeTo.ServiceReference1.Fatt_GetListDataSetStringResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Fatt_GetListDataSetString(inValue)
            Return retVal.Body.Fatt_GetListDataSetStringResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Fatt_GetElenco(ByVal request As LormeTo.ServiceReference1.Fatt_GetElencoRequest) As LormeTo.ServiceReference1.Fatt_GetElencoResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Fatt_GetElenco
            Return MyBase.Channel.Fatt_GetElenco(request)
        End Function
        
        ''' <summary>
        ''' Matches Ordi_GetElenco up to AltriFiltri, then replaces SoloNonEvasi and AncheECommerce
        ''' with AncheScadenze before MaxRows. Positional calls copied from the order listing
        ''' therefore need editing.
        ''' </summary>
        Public Function Fatt_GetElenco(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal CodCli As String, ByVal DaData As Date, ByVal AData As Date, ByVal CodAge As String, ByVal Tipologia As String, ByVal AltriFiltri As String, ByVal AncheScadenze As Boolean, ByVal MaxRows As Integer) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Fatt_GetElencoRequest = New LormeTo.ServiceReference1.Fatt_GetElencoRequest()
            inValue.Body = New LormeTo.ServiceReference1.Fatt_GetElencoRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CodCli = CodCli
            inValue.Body.DaData = DaData
            inValue.Body.AData = AData
            inValue.Body.CodAge = CodAge
            inValue.Body.Tipologia = Tipologia
            inValue.Body.AltriFiltri = AltriFiltri
            inValue.Body.AncheScadenze = AncheScadenze
            inValue.Body.MaxRows = MaxRows
            Dim retVal As LormeTo.ServiceReference1.Fatt_GetElencoResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Fatt_GetElenco(inValue)
            Return retVal.Body.Fatt_GetElencoResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Fatt_Read(ByVal request As LormeTo.ServiceReference1.Fatt_ReadRequest) As LormeTo.ServiceReference1.Fatt_ReadResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Fatt_Read
            Return MyBase.Channel.Fatt_Read(request)
        End Function
        
        ''' <summary>
        ''' Returns a ServiceClsFatture for a String Numero, with LoadDetails controlling the
        ''' request in the same way as in Ordi_Read.
        ''' </summary>
        Public Function Fatt_Read(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Numero As String, ByVal LoadDetails As Boolean) As ClsB_Base.ServiceReference1.ServiceClsFatture
            Dim inValue As LormeTo.ServiceReference1.Fatt_ReadRequest = New LormeTo.ServiceReference1.Fatt_ReadRequest()
            inValue.Body = New LormeTo.ServiceReference1.Fatt_ReadRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Numero = Numero
            inValue.Body.LoadDetails = LoadDetails
            Dim retVal As LormeTo.ServiceReference1.Fatt_ReadResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Fatt_Read(inValue)
            Return retVal.Body.Fatt_ReadResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Fatt_Write(ByVal request As LormeTo.ServiceReference1.Fatt_WriteRequest) As LormeTo.ServiceReference1.Fatt_WriteResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Fatt_Write
            Return MyBase.Channel.Fatt_Write(request)
        End Function
        
        ''' <summary>
        ''' Sends the ServiceClsFatture object with SaveDetails. It is the invoice counterpart of
        ''' Ordi_Write.
        ''' </summary>
        Public Function Fatt_Write(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal ClsIn As ClsB_Base.ServiceReference1.ServiceClsFatture, ByVal SaveDetails As Boolean) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Fatt_WriteRequest = New LormeTo.ServiceReference1.Fatt_WriteRequest()
            inValue.Body = New LormeTo.ServiceReference1.Fatt_WriteRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.ClsIn = ClsIn
            inValue.Body.SaveDetails = SaveDetails
            Dim retVal As LormeTo.ServiceReference1.Fatt_WriteResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Fatt_Write(inValue)
            Return retVal.Body.Fatt_WriteResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Fatt_Update(ByVal request As LormeTo.ServiceReference1.Fatt_UpdateRequest) As LormeTo.ServiceReference1.Fatt_UpdateResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Fatt_Update
            Return MyBase.Channel.Fatt_Update(request)
        End Function
        
        ''' <summary>
        ''' Takes a Long Numero, while Fatt_Read takes a String, which is the same split as in the
        ''' order calls.
        ''' </summary>
        Public Function Fatt_Update(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Numero As Long, ByVal SaveDetails As Boolean) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Fatt_UpdateRequest = New LormeTo.ServiceReference1.Fatt_UpdateRequest()
            inValue.Body = New LormeTo.ServiceReference1.Fatt_UpdateRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Numero = Numero
            inValue.Body.SaveDetails = SaveDetails
            Dim retVal As LormeTo.ServiceReference1.Fatt_UpdateResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Fatt_Update(inValue)
            Return retVal.Body.Fatt_UpdateResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Fatt_Delete(ByVal request As LormeTo.ServiceReference1.Fatt_DeleteRequest) As LormeTo.ServiceReference1.Fatt_DeleteResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Fatt_Delete
            Return MyBase.Channel.Fatt_Delete(request)
        End Function
        
        ''' <summary>
        ''' Keyed by the String Numero_PK, as Ordi_Delete is.
        ''' </summary>
        Public Function Fatt_Delete(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Numero_PK As String) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Fatt_DeleteRequest = New LormeTo.ServiceReference1.Fatt_DeleteRequest()
            inValue.Body = New LormeTo.ServiceReference1.Fatt_DeleteRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Numero_PK = Numero_PK
            Dim retVal As LormeTo.ServiceReference1.Fatt_DeleteResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Fatt_Delete(inValue)
            Return retVal.Body.Fatt_DeleteResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Fatt_Print(ByVal request As LormeTo.ServiceReference1.Fatt_PrintRequest) As LormeTo.ServiceReference1.Fatt_PrintResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Fatt_Print
            Return MyBase.Channel.Fatt_Print(request)
        End Function
        
        ''' <summary>
        ''' Returns the bytes sent back for NumInt, a Long. SaveFileOnServer is only forwarded.
        ''' </summary>
        Public Function Fatt_Print(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal NumInt As Long, ByVal SaveFileOnServer As Boolean) As Byte()
            Dim inValue As LormeTo.ServiceReference1.Fatt_PrintRequest = New LormeTo.ServiceReference1.Fatt_PrintRequest()
            inValue.Body = New LormeTo.ServiceReference1.Fatt_PrintRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NumInt = NumInt
            inValue.Body.SaveFileOnServer = SaveFileOnServer
            Dim retVal As LormeTo.ServiceReference1.Fatt_PrintResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Fatt_Print(inValue)
            Return retVal.Body.Fatt_PrintResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Scad_GetElenco(ByVal request As LormeTo.ServiceReference1.Scad_GetElencoRequest) As LormeTo.ServiceReference1.Scad_GetElencoResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Scad_GetElenco
            Return MyBase.Channel.Scad_GetElenco(request)
        End Function
        
        ''' <summary>
        ''' IDRifer is an Integer and is always sent, so 0 goes out as a real value rather than as
        ''' an absent filter. The date range and the AnchePagate flag are forwarded unchecked.
        ''' </summary>
        Public Function Scad_GetElenco(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Tipologia As String, ByVal IDRifer As Integer, ByVal CodCli As String, ByVal DaData As Date, ByVal AData As Date, ByVal AnchePagate As Boolean, ByVal MaxRows As Integer) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.Scad_GetElencoRequest = New LormeTo.ServiceReference1.Scad_GetElencoRequest()
            inValue.Body = New LormeTo.ServiceReference1.Scad_GetElencoRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Tipologia = Tipologia
            inValue.Body.IDRifer = IDRifer
            inValue.Body.CodCli = CodCli
            inValue.Body.DaData = DaData
            inValue.Body.AData = AData
            inValue.Body.AnchePagate = AnchePagate
            inValue.Body.MaxRows = MaxRows
            Dim retVal As LormeTo.ServiceReference1.Scad_GetElencoResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Scad_GetElenco(inValue)
            Return retVal.Body.Scad_GetElencoResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function WWW_GetPrice(ByVal request As LormeTo.ServiceReference1.WWW_GetPriceRequest) As LormeTo.ServiceReference1.WWW_GetPriceResponse Implements LormeTo.ServiceReference1.DbServiceSoap.WWW_GetPrice
            Return MyBase.Channel.WWW_GetPrice(request)
        End Function
        
        ''' <summary>
        ''' Sends CodCli, CodArt and Variante with the LoginData and returns the result as a
        ''' ServiceString. Any price inside it must be read out by the caller.
        ''' </summary>
        Public Function WWW_GetPrice(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal CodCli As String, ByVal CodArt As String, ByVal Variante As String) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.WWW_GetPriceRequest = New LormeTo.ServiceReference1.WWW_GetPriceRequest()
            inValue.Body = New LormeTo.ServiceReference1.WWW_GetPriceRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CodCli = CodCli
            inValue.Body.CodArt = CodArt
            inValue.Body.Variante = Variante
            Dim retVal As LormeTo.ServiceReference1.WWW_GetPriceResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).WWW_GetPrice(inValue)
            Return retVal.Body.WWW_GetPriceResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Utl_Users_GetUserCodeFromEmail(ByVal request As LormeTo.ServiceReference1.Utl_Users_GetUserCodeFromEmailRequest) As LormeTo.ServiceReference1.Utl_Users_GetUserCodeFromEmailResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Utl_Users_GetUserCodeFromEmail
            Return MyBase.Channel.Utl_Users_GetUserCodeFromEmail(request)
        End Function
        
        ''' <summary>
        ''' Like WWWClienti_Read, it uses iDBName and iPath instead of a LoginData. The culture
        ''' parameter is spelled iculture here, matching the request body field of that name.
        ''' </summary>
        Public Function Utl_Users_GetUserCodeFromEmail(ByVal iDBName As String, ByVal iPath As String, ByVal SendTo As String, ByVal iculture As String) As String
            Dim inValue As LormeTo.ServiceReference1.Utl_Users_GetUserCodeFromEmailRequest = New LormeTo.ServiceReference1.Utl_Users_GetUserCodeFromEmailRequest()
            inValue.Body = New LormeTo.ServiceReference1.Utl_Users_GetUserCodeFromEmailRequestBody()
            inValue.Body.iDBName = iDBName
            inValue.Body.iPath = iPath
            inValue.Body.SendTo = SendTo
            inValue.Body.iculture = iculture
            Dim retVal As LormeTo.ServiceReference1.Utl_Users_GetUserCodeFromEmailResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Utl_Users_GetUserCodeFromEmail(inValue)
            Return retVal.Body.Utl_Users_GetUserCodeFromEmailResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Utl_Users_RequestPassword(ByVal request As LormeTo.ServiceReference1.Utl_Users_RequestPasswordRequest) As LormeTo.ServiceReference1.Utl_Users_RequestPasswordResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Utl_Users_RequestPassword
            Return MyBase.Channel.Utl_Users_RequestPassword(request)
        End Function
        
        ''' <summary>
        ''' Has exactly the same parameter list as Utl_Users_GetUserCodeFromEmail, so a call aimed
        ''' at one compiles just as well against the other. The method name alone decides which
        ''' operation runs.
        ''' </summary>
        Public Function Utl_Users_RequestPassword(ByVal iDBName As String, ByVal iPath As String, ByVal SendTo As String, ByVal iculture As String) As String
            Dim inValue As LormeTo.ServiceReference1.Utl_Users_RequestPasswordRequest = New LormeTo.ServiceReference1.Utl_Users_RequestPasswordRequest()
            inValue.Body = New LormeTo.ServiceReference1.Utl_Users_RequestPasswordRequestBody()
            inValue.Body.iDBName = iDBName
            inValue.Body.iPath = iPath
            inValue.Body.SendTo = SendTo
            inValue.Body.iculture = iculture
            Dim retVal As LormeTo.ServiceReference1.Utl_Users_RequestPasswordResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Utl_Users_RequestPassword(inValue)
            Return retVal.Body.Utl_Users_RequestPasswordResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Utl_Users_Change_Password(ByVal request As LormeTo.ServiceReference1.Utl_Users_Change_PasswordRequest) As LormeTo.ServiceReference1.Utl_Users_Change_PasswordResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Utl_Users_Change_Password
            Return MyBase.Channel.Utl_Users_Change_Password(request)
        End Function
        
        ''' <summary>
        ''' Needs a LoginData plus the old and new passwords and returns a plain String. Nothing
        ''' here compares the two passwords or checks either one.
        ''' </summary>
        Public Function Utl_Users_Change_Password(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal OldPassword As String, ByVal NewPassword As String) As String
            Dim inValue As LormeTo.ServiceReference1.Utl_Users_Change_PasswordRequest = New LormeTo.ServiceReference1.Utl_Users_Change_PasswordRequest()
            inValue.Body = New LormeTo.ServiceReference1.Utl_Users_Change_PasswordRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.OldPassword = OldPassword
            inValue.Body.NewPassword = NewPassword
            Dim retVal As LormeTo.ServiceReference1.Utl_Users_Change_PasswordResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Utl_Users_Change_Password(inValue)
            Return retVal.Body.Utl_Users_Change_PasswordResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GetTabella(ByVal request As LormeTo.ServiceReference1.UTL_GetTabellaRequest) As LormeTo.ServiceReference1.UTL_GetTabellaResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GetTabella
            Return MyBase.Channel.UTL_GetTabella(request)
        End Function
        
        ''' <summary>
        ''' Sends a table name and two field names as strings and returns a ServiceString. Which
        ''' names are accepted is decided on the service side.
        ''' </summary>
        Public Function UTL_GetTabella(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal NomeTabella As String, ByVal CampoCodice As String, ByVal CampoDescrizione As String) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.UTL_GetTabellaRequest = New LormeTo.ServiceReference1.UTL_GetTabellaRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_GetTabellaRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NomeTabella = NomeTabella
            inValue.Body.CampoCodice = CampoCodice
            inValue.Body.CampoDescrizione = CampoDescrizione
            Dim retVal As LormeTo.ServiceReference1.UTL_GetTabellaResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GetTabella(inValue)
            Return retVal.Body.UTL_GetTabellaResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_SQLQuery(ByVal request As LormeTo.ServiceReference1.UTL_SQLQueryRequest) As LormeTo.ServiceReference1.UTL_SQLQueryResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_SQLQuery
            Return MyBase.Channel.UTL_SQLQuery(request)
        End Function
        
        ''' <summary>
        ''' CmdQuery is sent as the caller wrote it. This is the plain form of three query calls
        ''' that take the same arguments and differ only in how the result is returned.
        ''' </summary>
        Public Function UTL_SQLQuery(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal CmdQuery As String) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.UTL_SQLQueryRequest = New LormeTo.ServiceReference1.UTL_SQLQueryRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_SQLQueryRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CmdQuery = CmdQuery
            Dim retVal As LormeTo.ServiceReference1.UTL_SQLQueryResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_SQLQuery(inValue)
            Return retVal.Body.UTL_SQLQueryResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_SQLQuery_Compress(ByVal request As LormeTo.ServiceReference1.UTL_SQLQuery_CompressRequest) As LormeTo.ServiceReference1.UTL_SQLQuery_CompressResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_SQLQuery_Compress
            Return MyBase.Channel.UTL_SQLQuery_Compress(request)
        End Function
        
        ''' <summary>
        ''' Same arguments and the same ServiceString result type as UTL_SQLQuery. The difference is
        ''' only in the operation called, and nothing in this class decompresses the result.
        ''' </summary>
        Public Function UTL_SQLQuery_Compress(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal CmdQuery As String) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.UTL_SQLQuery_CompressRequest = New LormeTo.ServiceReference1.UTL_SQLQuery_CompressRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_SQLQuery_CompressRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CmdQuery = CmdQuery
            Dim retVal As LormeTo.ServiceReference1.UTL_SQLQuery_CompressResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_SQLQuery_Compress(inValue)
            Return retVal.Body.UTL_SQLQuery_CompressResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_SQLQuery_CompressByteArray(ByVal request As LormeTo.ServiceReference1.UTL_SQLQuery_CompressByteArrayRequest) As LormeTo.ServiceReference1.UTL_SQLQuery_CompressByteArrayResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_SQLQuery_CompressByteArray
            Return MyBase.Channel.UTL_SQLQuery_CompressByteArray(request)
        End Function
        
        ''' <summary>
        ''' Same arguments as UTL_SQLQuery but returns a Byte array, so the caller receives the raw
        ''' bytes and handles any unpacking itself.
        ''' </summary>
        Public Function UTL_SQLQuery_CompressByteArray(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal CmdQuery As String) As Byte()
            Dim inValue As LormeTo.ServiceReference1.UTL_SQLQuery_CompressByteArrayRequest = New LormeTo.ServiceReference1.UTL_SQLQuery_CompressByteArrayRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_SQLQuery_CompressByteArrayRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.CmdQuery = CmdQuery
            Dim retVal As LormeTo.ServiceReference1.UTL_SQLQuery_CompressByteArrayResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_SQLQuery_CompressByteArray(inValue)
            Return retVal.Body.UTL_SQLQuery_CompressByteArrayResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_SQLCommand(ByVal request As LormeTo.ServiceReference1.UTL_SQLCommandRequest) As LormeTo.ServiceReference1.UTL_SQLCommandResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_SQLCommand
            Return MyBase.Channel.UTL_SQLCommand(request)
        End Function
        
        ''' <summary>
        ''' Takes the command text and MaxRighe, which is the row cap named in another language than
        ''' the MaxRows of the listing calls. Both are forwarded unchanged.
        ''' </summary>
        Public Function UTL_SQLCommand(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal SQL_Command As String, ByVal MaxRighe As Integer) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.UTL_SQLCommandRequest = New LormeTo.ServiceReference1.UTL_SQLCommandRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_SQLCommandRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.SQL_Command = SQL_Command
            inValue.Body.MaxRighe = MaxRighe
            Dim retVal As LormeTo.ServiceReference1.UTL_SQLCommandResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_SQLCommand(inValue)
            Return retVal.Body.UTL_SQLCommandResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_DownloadFile(ByVal request As LormeTo.ServiceReference1.UTL_DownloadFileRequest) As LormeTo.ServiceReference1.UTL_DownloadFileResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_DownloadFile
            Return MyBase.Channel.UTL_DownloadFile(request)
        End Function
        
        ''' <summary>
        ''' SubPath and FileName are separate strings that go out unchanged. The whole file comes
        ''' back as one Byte array, so its full size is held in memory at once.
        ''' </summary>
        Public Function UTL_DownloadFile(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal SubPath As String, ByVal FileName As String) As Byte()
            Dim inValue As LormeTo.ServiceReference1.UTL_DownloadFileRequest = New LormeTo.ServiceReference1.UTL_DownloadFileRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_DownloadFileRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.SubPath = SubPath
            inValue.Body.FileName = FileName
            Dim retVal As LormeTo.ServiceReference1.UTL_DownloadFileResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_DownloadFile(inValue)
            Return retVal.Body.UTL_DownloadFileResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_UploadFile(ByVal request As LormeTo.ServiceReference1.UTL_UploadFileRequest) As LormeTo.ServiceReference1.UTL_UploadFileResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_UploadFile
            Return MyBase.Channel.UTL_UploadFile(request)
        End Function
        
        ''' <summary>
        ''' The parameter named Stream is a Byte array, not a System.IO.Stream, so the whole file
        ''' must be loaded into memory before the call.
        ''' </summary>
        Public Function UTL_UploadFile(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Stream() As Byte, ByVal SubPath As String, ByVal FileName As String) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.UTL_UploadFileRequest = New LormeTo.ServiceReference1.UTL_UploadFileRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_UploadFileRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Stream = Stream
            inValue.Body.SubPath = SubPath
            inValue.Body.FileName = FileName
            Dim retVal As LormeTo.ServiceReference1.UTL_UploadFileResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_UploadFile(inValue)
            Return retVal.Body.UTL_UploadFileResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_UploadDatabase_UploadBlock(ByVal request As LormeTo.ServiceReference1.UTL_UploadDatabase_UploadBlockRequest) As LormeTo.ServiceReference1.UTL_UploadDatabase_UploadBlockResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_UploadDatabase_UploadBlock
            Return MyBase.Channel.UTL_UploadDatabase_UploadBlock(request)
        End Function
        
        ''' <summary>
        ''' Sends one block with its Integer index and returns a plain String. Each call is an
        ''' independent request, so splitting the data, numbering the blocks and sending them in the
        ''' needed order are left to the caller.
        ''' </summary>
        Public Function UTL_UploadDatabase_UploadBlock(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal AziendaName As String, ByVal index As Integer, ByVal block() As Byte) As String
            Dim inValue As LormeTo.ServiceReference1.UTL_UploadDatabase_UploadBlockRequest = New LormeTo.ServiceReference1.UTL_UploadDatabase_UploadBlockRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_UploadDatabase_UploadBlockRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.AziendaName = AziendaName
            inValue.Body.index = index
            inValue.Body.block = block
            Dim retVal As LormeTo.ServiceReference1.UTL_UploadDatabase_UploadBlockResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_UploadDatabase_UploadBlock(inValue)
            Return retVal.Body.UTL_UploadDatabase_UploadBlockResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_UploadDatabase(ByVal request As LormeTo.ServiceReference1.UTL_UploadDatabaseRequest) As LormeTo.ServiceReference1.UTL_UploadDatabaseResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_UploadDatabase
            Return MyBase.Channel.UTL_UploadDatabase(request)
        End Function
        
        ''' <summary>
        ''' Whatever array is passed as NOT_USED is still placed in the Body and sent. AziendaName
        ''' and the LoginData go with it, and the result comes back as a ServiceString.
        ''' </summary>
        Public Function UTL_UploadDatabase(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal NOT_USED() As Byte, ByVal AziendaName As String) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.UTL_UploadDatabaseRequest = New LormeTo.ServiceReference1.UTL_UploadDatabaseRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_UploadDatabaseRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NOT_USED = NOT_USED
            inValue.Body.AziendaName = AziendaName
            Dim retVal As LormeTo.ServiceReference1.UTL_UploadDatabaseResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_UploadDatabase(inValue)
            Return retVal.Body.UTL_UploadDatabaseResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function TAB_GetRows(ByVal request As LormeTo.ServiceReference1.TAB_GetRowsRequest) As LormeTo.ServiceReference1.TAB_GetRowsResponse Implements LormeTo.ServiceReference1.DbServiceSoap.TAB_GetRows
            Return MyBase.Channel.TAB_GetRows(request)
        End Function
        
        ''' <summary>
        ''' Needs only a table name beside the LoginData, unlike UTL_GetTabella, which also names
        ''' the code and description fields.
        ''' </summary>
        Public Function TAB_GetRows(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal NomeTabella As String) As ClsB_Base.ServiceReference1.ServiceString
            Dim inValue As LormeTo.ServiceReference1.TAB_GetRowsRequest = New LormeTo.ServiceReference1.TAB_GetRowsRequest()
            inValue.Body = New LormeTo.ServiceReference1.TAB_GetRowsRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NomeTabella = NomeTabella
            Dim retVal As LormeTo.ServiceReference1.TAB_GetRowsResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).TAB_GetRows(inValue)
            Return retVal.Body.TAB_GetRowsResult
        End Function
        
        ''' <summary>
        ''' Renamed implementation of UTL_CreaPDF. The one-argument overload reaches it through the
        ''' interface cast.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ServiceReference1_DbServiceSoap_UTL_CreaPDF(ByVal request As LormeTo.ServiceReference1.UTL_CreaPDFRequest) As LormeTo.ServiceReference1.UTL_CreaPDFResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_CreaPDF
            Return MyBase.Channel.UTL_CreaPDF(request)
        End Function
        
        ''' <summary>
        ''' Needs no LoginData: the command list string is the only input. The result is a
        ''' ServiceByte, not a bare Byte array like the print calls return.
        ''' </summary>
        Public Function UTL_CreaPDF(ByVal ListaComandi As String) As ClsB_Base.ServiceReference1.ServiceByte
            Dim inValue As LormeTo.ServiceReference1.UTL_CreaPDFRequest = New LormeTo.ServiceReference1.UTL_CreaPDFRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_CreaPDFRequestBody()
            inValue.Body.ListaComandi = ListaComandi
            Dim retVal As LormeTo.ServiceReference1.UTL_CreaPDFResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_CreaPDF(inValue)
            Return retVal.Body.UTL_CreaPDFResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_CreaPDF_SuFile(ByVal request As LormeTo.ServiceReference1.UTL_CreaPDF_SuFileRequest) As LormeTo.ServiceReference1.UTL_CreaPDF_SuFileResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_CreaPDF_SuFile
            Return MyBase.Channel.UTL_CreaPDF_SuFile(request)
        End Function
        
        ''' <summary>
        ''' Adds a LoginData and NomeFile to the UTL_CreaPDF inputs and returns the same ServiceByte
        ''' type.
        ''' </summary>
        Public Function UTL_CreaPDF_SuFile(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal ListaComandi As String, ByVal NomeFile As String) As ClsB_Base.ServiceReference1.ServiceByte
            Dim inValue As LormeTo.ServiceReference1.UTL_CreaPDF_SuFileRequest = New LormeTo.ServiceReference1.UTL_CreaPDF_SuFileRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_CreaPDF_SuFileRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.ListaComandi = ListaComandi
            inValue.Body.NomeFile = NomeFile
            Dim retVal As LormeTo.ServiceReference1.UTL_CreaPDF_SuFileResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_CreaPDF_SuFile(inValue)
            Return retVal.Body.UTL_CreaPDF_SuFileResult
        End Function
        
        ''' <summary>
        ''' Renamed implementation of Utl_GetLast_WORKING_MONITOR, reached from the overload below
        ''' only through the interface cast.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ServiceReference1_DbServiceSoap_Utl_GetLast_WORKING_MONITOR(ByVal request As LormeTo.ServiceReference1.Utl_GetLast_WORKING_MONITORRequest) As LormeTo.ServiceReference1.Utl_GetLast_WORKING_MONITORResponse Implements LormeTo.ServiceReference1.DbServiceSoap.Utl_GetLast_WORKING_MONITOR
            Return MyBase.Channel.Utl_GetLast_WORKING_MONITOR(request)
        End Function
        
        ''' <summary>
        ''' Takes nothing but the LoginData and returns a plain String.
        ''' </summary>
        Public Function Utl_GetLast_WORKING_MONITOR(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData) As String
            Dim inValue As LormeTo.ServiceReference1.Utl_GetLast_WORKING_MONITORRequest = New LormeTo.ServiceReference1.Utl_GetLast_WORKING_MONITORRequest()
            inValue.Body = New LormeTo.ServiceReference1.Utl_GetLast_WORKING_MONITORRequestBody()
            inValue.Body.iLoginData = iLoginData
            Dim retVal As LormeTo.ServiceReference1.Utl_GetLast_WORKING_MONITORResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).Utl_GetLast_WORKING_MONITOR(inValue)
            Return retVal.Body.Utl_GetLast_WORKING_MONITORResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_EsportXML(ByVal request As LormeTo.ServiceReference1.UTL_EsportXMLRequest) As LormeTo.ServiceReference1.UTL_EsportXMLResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_EsportXML
            Return MyBase.Channel.UTL_EsportXML(request)
        End Function
        
        ''' <summary>
        ''' Returns bytes for the class named in NomeClasse starting at FromDate. bZip is only
        ''' forwarded, so nothing here unzips the result.
        ''' </summary>
        Public Function UTL_EsportXML(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal NomeClasse As String, ByVal FromDate As Date, ByVal bZip As Boolean) As Byte()
            Dim inValue As LormeTo.ServiceReference1.UTL_EsportXMLRequest = New LormeTo.ServiceReference1.UTL_EsportXMLRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_EsportXMLRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NomeClasse = NomeClasse
            inValue.Body.FromDate = FromDate
            inValue.Body.bZip = bZip
            Dim retVal As LormeTo.ServiceReference1.UTL_EsportXMLResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_EsportXML(inValue)
            Return retVal.Body.UTL_EsportXMLResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_ImportXML(ByVal request As LormeTo.ServiceReference1.UTL_ImportXMLRequest) As LormeTo.ServiceReference1.UTL_ImportXMLResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_ImportXML
            Return MyBase.Channel.UTL_ImportXML(request)
        End Function
        
        ''' <summary>
        ''' Mirrors UTL_EsportXML: NomeClasse and bZip match, and Buffer carries the bytes. The bZip
        ''' value sent should describe how Buffer was actually packed, since nothing here checks it,
        ''' and SaltaControlliValidazione is forwarded as given.
        ''' </summary>
        Public Function UTL_ImportXML(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal NomeClasse As String, ByVal Buffer() As Byte, ByVal bZip As Boolean, ByVal SaltaControlliValidazione As Boolean) As String
            Dim inValue As LormeTo.ServiceReference1.UTL_ImportXMLRequest = New LormeTo.ServiceReference1.UTL_ImportXMLRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_ImportXMLRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.NomeClasse = NomeClasse
            inValue.Body.Buffer = Buffer
            inValue.Body.bZip = bZip
            inValue.Body.SaltaControlliValidazione = SaltaControlliValidazione
            Dim retVal As LormeTo.ServiceReference1.UTL_ImportXMLResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_ImportXML(inValue)
            Return retVal.Body.UTL_ImportXMLResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GetConfigXML(ByVal request As LormeTo.ServiceReference1.UTL_GetConfigXMLRequest) As LormeTo.ServiceReference1.UTL_GetConfigXMLResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GetConfigXML
            Return MyBase.Channel.UTL_GetConfigXML(request)
        End Function
        
        ''' <summary>
        ''' Unusual in taking both a LoginData and separate iDBName and iPath strings. It returns
        ''' the bytes as received.
        ''' </summary>
        Public Function UTL_GetConfigXML(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal iDBName As String, ByVal iPath As String) As Byte()
            Dim inValue As LormeTo.ServiceReference1.UTL_GetConfigXMLRequest = New LormeTo.ServiceReference1.UTL_GetConfigXMLRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_GetConfigXMLRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.iDBName = iDBName
            inValue.Body.iPath = iPath
            Dim retVal As LormeTo.ServiceReference1.UTL_GetConfigXMLResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GetConfigXML(inValue)
            Return retVal.Body.UTL_GetConfigXMLResult
        End Function
        
        ''' <summary>
        ''' Renamed implementation of HelloWorld2, reached from the string overload through the
        ''' interface cast.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ServiceReference1_DbServiceSoap_HelloWorld2(ByVal request As LormeTo.ServiceReference1.HelloWorld2Request) As LormeTo.ServiceReference1.HelloWorld2Response Implements LormeTo.ServiceReference1.DbServiceSoap.HelloWorld2
            Return MyBase.Channel.HelloWorld2(request)
        End Function
        
        ''' <summary>
        ''' Sends one string and returns one string, which makes it the smallest round trip in this
        ''' class.
        ''' </summary>
        Public Function HelloWorld2(ByVal messaggio As String) As String
            Dim inValue As LormeTo.ServiceReference1.HelloWorld2Request = New LormeTo.ServiceReference1.HelloWorld2Request()
            inValue.Body = New LormeTo.ServiceReference1.HelloWorld2RequestBody()
            inValue.Body.messaggio = messaggio
            Dim retVal As LormeTo.ServiceReference1.HelloWorld2Response = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).HelloWorld2(inValue)
            Return retVal.Body.HelloWorld2Result
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function HelloWorld(ByVal request As LormeTo.ServiceReference1.HelloWorldRequest) As LormeTo.ServiceReference1.HelloWorldResponse Implements LormeTo.ServiceReference1.DbServiceSoap.HelloWorld
            Return MyBase.Channel.HelloWorld(request)
        End Function
        
        ''' <summary>
        ''' Sends a string, a StrTest, a Date and one more string, and returns a StrTest. dt, being
        ''' a Date, is always sent.
        ''' </summary>
        Public Function HelloWorld(ByVal messaggio As String, ByVal stInput As ClsB_Base.ServiceReference1.StrTest, ByVal dt As Date, ByVal pippo As String) As ClsB_Base.ServiceReference1.StrTest
            Dim inValue As LormeTo.ServiceReference1.HelloWorldRequest = New LormeTo.ServiceReference1.HelloWorldRequest()
            inValue.Body = New LormeTo.ServiceReference1.HelloWorldRequestBody()
            inValue.Body.messaggio = messaggio
            inValue.Body.stInput = stInput
            inValue.Body.dt = dt
            inValue.Body.pippo = pippo
            Dim retVal As LormeTo.ServiceReference1.HelloWorldResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).HelloWorld(inValue)
            Return retVal.Body.HelloWorldResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SendEMail(ByVal request As LormeTo.ServiceReference1.SendEMailRequest) As LormeTo.ServiceReference1.SendEMailResponse Implements LormeTo.ServiceReference1.DbServiceSoap.SendEMail
            Return MyBase.Channel.SendEMail(request)
        End Function
        
        ''' <summary>
        ''' Needs no LoginData. SecurKey is passed as a plain string with the sender, recipient,
        ''' subject and body, and the service's string result is returned unchanged.
        ''' </summary>
        Public Function SendEMail(ByVal SecurKey As String, ByVal SendFrom As String, ByVal SendTo As String, ByVal Subject As String, ByVal Body As String) As String
            Dim inValue As LormeTo.ServiceReference1.SendEMailRequest = New LormeTo.ServiceReference1.SendEMailRequest()
            inValue.Body = New LormeTo.ServiceReference1.SendEMailRequestBody()
            inValue.Body.SecurKey = SecurKey
            inValue.Body.SendFrom = SendFrom
            inValue.Body.SendTo = SendTo
            inValue.Body.Subject = Subject
            ' Body on the right is the String parameter, while inValue.Body is the request's
            ' message body. Member access keeps the two apart, so only this line has to be checked
            ' if the parameter is renamed.
            inValue.Body.Body = Body
            Dim retVal As LormeTo.ServiceReference1.SendEMailResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).SendEMail(inValue)
            Return retVal.Body.SendEMailResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ScriviRichiestaInfo(ByVal request As LormeTo.ServiceReference1.ScriviRichiestaInfoRequest) As LormeTo.ServiceReference1.ScriviRichiestaInfoResponse Implements LormeTo.ServiceReference1.DbServiceSoap.ScriviRichiestaInfo
            Return MyBase.Channel.ScriviRichiestaInfo(request)
        End Function
        
        ''' <summary>
        ''' Sends a single Note string with the LoginData and returns a plain String.
        ''' </summary>
        Public Function ScriviRichiestaInfo(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Note As String) As String
            Dim inValue As LormeTo.ServiceReference1.ScriviRichiestaInfoRequest = New LormeTo.ServiceReference1.ScriviRichiestaInfoRequest()
            inValue.Body = New LormeTo.ServiceReference1.ScriviRichiestaInfoRequestBody()
            inValue.Body.iLoginData = iLoginData
            inValue.Body.Note = Note
            Dim retVal As LormeTo.ServiceReference1.ScriviRichiestaInfoResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).ScriviRichiestaInfo(inValue)
            Return retVal.Body.ScriviRichiestaInfoResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN_Register(ByVal request As LormeTo.ServiceReference1.UTL_GN_RegisterRequest) As LormeTo.ServiceReference1.UTL_GN_RegisterResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GN_Register
            Return MyBase.Channel.UTL_GN_Register(request)
        End Function
        
        ''' <summary>
        ''' The only operation in this class returning a Boolean. Its twelve arguments include
        ''' DataDir as a Date, which is always sent, and CIN, which UTL_GN_VerifyPREMIUMLic does not
        ''' take.
        ''' </summary>
        Public Function UTL_GN_Register(ByVal RagSoc As String, ByVal Indi As String, ByVal Com As String, ByVal PIVA As String, ByVal Settore As String, ByVal Tel As String, ByVal Fax As String, ByVal Email As String, ByVal Web As String, ByVal Version As String, ByVal DataDir As Date, ByVal CIN As String) As Boolean
            Dim inValue As LormeTo.ServiceReference1.UTL_GN_RegisterRequest = New LormeTo.ServiceReference1.UTL_GN_RegisterRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_GN_RegisterRequestBody()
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
            Dim retVal As LormeTo.ServiceReference1.UTL_GN_RegisterResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GN_Register(inValue)
            Return retVal.Body.UTL_GN_RegisterResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UTL_GN_VerifyPREMIUMLic(ByVal request As LormeTo.ServiceReference1.UTL_GN_VerifyPREMIUMLicRequest) As LormeTo.ServiceReference1.UTL_GN_VerifyPREMIUMLicResponse Implements LormeTo.ServiceReference1.DbServiceSoap.UTL_GN_VerifyPREMIUMLic
            Return MyBase.Channel.UTL_GN_VerifyPREMIUMLic(request)
        End Function
        
        ''' <summary>
        ''' Shares its first eleven arguments, RagSoc through DataDir, in the same order with
        ''' UTL_GN_Register. It then takes CodID, PremiumKEY, Utente and CAMPO_LIBERO instead of
        ''' CIN, and has no CTRLVersion or CtrlKeyX6, unlike the UTL_GN5 calls.
        ''' </summary>
        Public Function UTL_GN_VerifyPREMIUMLic(ByVal RagSoc As String, ByVal Indi As String, ByVal Com As String, ByVal PIVA As String, ByVal Settore As String, ByVal Tel As String, ByVal Fax As String, ByVal Email As String, ByVal Web As String, ByVal Version As String, ByVal DataDir As Date, ByVal CodID As String, ByVal PremiumKEY As String, ByVal Utente As String, ByVal CAMPO_LIBERO As String) As String
            Dim inValue As LormeTo.ServiceReference1.UTL_GN_VerifyPREMIUMLicRequest = New LormeTo.ServiceReference1.UTL_GN_VerifyPREMIUMLicRequest()
            inValue.Body = New LormeTo.ServiceReference1.UTL_GN_VerifyPREMIUMLicRequestBody()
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
            Dim retVal As LormeTo.ServiceReference1.UTL_GN_VerifyPREMIUMLicResponse = CType(Me,LormeTo.ServiceReference1.DbServiceSoap).UTL_GN_VerifyPREMIUMLic(inValue)
            ' Returns the service's string as received, so any license verdict inside it must be
            ' read by the caller.
            Return retVal.Body.UTL_GN_VerifyPREMIUMLicResult
        End Function
    End Class
End Namespace
