' Declares the client-side WCF service contract that a proxy uses to call a SOAP web service, with
' one interface method per remote operation. Each method takes a single request object and returns
' a single response object, so every call is a synchronous round trip that blocks until the reply
' arrives or the channel throws. The contract's configuration name ties the interface to an
' endpoint entry in the application configuration. Each operation's Action string is what the
' server uses to route the incoming message. Nothing here declares a session, a transaction flow
' or a required order between calls, so any sequencing between operations lives outside this
' contract.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' GeneratedCodeAttribute marks the interface as tool output, so regenerating the service
    ''' reference rewrites it and hand edits here do not survive. ConfigurationName must equal the
    ''' contract attribute of the client endpoint element in configuration, because ClientBase and
    ''' ChannelFactory look the endpoint up by this string rather than by the interface name.
    ''' Renaming the interface alone leaves this string intact. Editing the string without updating
    ''' the configuration makes endpoint lookup fail when the proxy is built.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="ServiceReference1.DbServiceSoap")>  _
    Public Interface DbServiceSoap
        
        ''' <summary>
        ''' Every operation below follows the same pattern. Action is the SOAP action sent with the
        ''' request and matched by the server's dispatcher. The method name can change freely, but a
        ''' changed Action string no longer reaches the intended server operation. ReplyAction '*'
        ''' leaves the action of the reply message unconstrained. WCF refuses to load a contract in
        ''' which two operations share an Action, and every Action here is distinct. A fault raised
        ''' by the server reaches the caller as a FaultException, while transport problems arrive as
        ''' CommunicationException or TimeoutException.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN_GetPremiumKey", ReplyAction:="*")>  _
        Function UTL_GN_GetPremiumKey(ByVal request As LormeTo.ServiceReference1.UTL_GN_GetPremiumKeyRequest) As  _
            LormeTo.ServiceReference1.UTL_GN_GetPremiumKeyResponse
        
        ''' <summary>
        ''' UTL_GN5_GetDate has its own Action and its own request and response types, separate from
        ''' the UTL_GN_ operation above. Switching a caller from one to the other therefore means
        ''' building a different request object, not just calling a different method.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_GetDate", ReplyAction:="*")>  _
        Function UTL_GN5_GetDate(ByVal request As LormeTo.ServiceReference1.UTL_GN5_GetDateRequest) As LormeTo.ServiceReference1.UTL_GN5_GetDateResponse
        
        ''' <summary>
        ''' Arguments and results travel as members of the request and response objects, not as
        ''' separate method parameters. Adding or removing a value means changing those message
        ''' types, and the server must agree on the new shape.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_GetPPK", ReplyAction:="*")>  _
        Function UTL_GN5_GetPPK(ByVal request As LormeTo.ServiceReference1.UTL_GN5_GetPPKRequest) As LormeTo.ServiceReference1.UTL_GN5_GetPPKResponse
        
        ''' <summary>
        ''' No Begin/End or Task-returning variant is declared for this operation or any other in
        ''' the interface. Calling it on a UI thread freezes that thread for the whole round trip.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_Start", ReplyAction:="*")>  _
        Function UTL_GN5_Start(ByVal request As LormeTo.ServiceReference1.UTL_GN5_StartRequest) As LormeTo.ServiceReference1.UTL_GN5_StartResponse
        
        ''' <summary>
        ''' Action matching is an exact string comparison. The casing and underscores in this Action
        ''' must be kept as they are, even where they differ from the naming used in the calling
        ''' code.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_VerifyAnag", ReplyAction:="*")>  _
        Function UTL_GN5_VerifyAnag(ByVal request As LormeTo.ServiceReference1.UTL_GN5_VerifyAnagRequest) As  _
            LormeTo.ServiceReference1.UTL_GN5_VerifyAnagResponse
        
        ''' <summary>
        ''' UTL_GN5_Error and UTL_GN5_Log are request–reply operations, because IsOneWay is left at
        ''' its default of False. The caller waits for their responses, and a failure in either
        ''' throws like any other call instead of being dropped silently.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_Error", ReplyAction:="*")>  _
        Function UTL_GN5_Error(ByVal request As LormeTo.ServiceReference1.UTL_GN5_ErrorRequest) As LormeTo.ServiceReference1.UTL_GN5_ErrorResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_Log", ReplyAction:="*")>  _
        Function UTL_GN5_Log(ByVal request As LormeTo.ServiceReference1.UTL_GN5_LogRequest) As LormeTo.ServiceReference1.UTL_GN5_LogResponse
        
        ''' <summary>
        ''' UTL_GN5_WriteBinaryFile, UTL_GN5_WriteTextFile and the two UTL_GN5_SERVICE_ operations
        ''' each carry their own message types. Whatever their requests and responses hold travels
        ''' inside the SOAP body, so large payloads count against the message size quotas of the
        ''' configured binding.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_WriteBinaryFile", ReplyAction:="*")>  _
        Function UTL_GN5_WriteBinaryFile(ByVal request As LormeTo.ServiceReference1.UTL_GN5_WriteBinaryFileRequest) As  _
            LormeTo.ServiceReference1.UTL_GN5_WriteBinaryFileResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_WriteTextFile", ReplyAction:="*")>  _
        Function UTL_GN5_WriteTextFile(ByVal request As LormeTo.ServiceReference1.UTL_GN5_WriteTextFileRequest) As  _
            LormeTo.ServiceReference1.UTL_GN5_WriteTextFileResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_SERVICE_WriteFile", ReplyAction:="*")>  _
        Function UTL_GN5_SERVICE_WriteFile(ByVal request As LormeTo.ServiceReference1.UTL_GN5_SERVICE_WriteFileRequest) As  _
            LormeTo.ServiceReference1.UTL_GN5_SERVICE_WriteFileResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_SERVICE_ReadFile", ReplyAction:="*")>  _
        Function UTL_GN5_SERVICE_ReadFile(ByVal request As LormeTo.ServiceReference1.UTL_GN5_SERVICE_ReadFileRequest) As  _
            LormeTo.ServiceReference1.UTL_GN5_SERVICE_ReadFileResponse
        
        ''' <summary>
        ''' Operation names here follow no single prefix or casing scheme. WCF uses the Action for
        ''' dispatch and the method name only for the proxy member, so callers must look up each
        ''' operation by its exact name.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetFile_Translator", ReplyAction:="*")>  _
        Function GetFile_Translator(ByVal request As LormeTo.ServiceReference1.GetFile_TranslatorRequest) As  _
            LormeTo.ServiceReference1.GetFile_TranslatorResponse
        
        ''' <summary>
        ''' The Init_ operations carry no initiating, terminating or session settings. The runtime
        ''' does not force callers to invoke them before other operations, and any need to do so is
        ''' not enforced by this interface.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Init_GetAziende", ReplyAction:="*")>  _
        Function Init_GetAziende(ByVal request As LormeTo.ServiceReference1.Init_GetAziendeRequest) As  _
            LormeTo.ServiceReference1.Init_GetAziendeResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Init_SetUser", ReplyAction:="*")>  _
        Function Init_SetUser(ByVal request As LormeTo.ServiceReference1.Init_SetUserRequest) As LormeTo.ServiceReference1.Init_SetUserResponse
        
        ''' <summary>
        ''' Init_SetConnectionString and Init_SetConnectionString_2 are two unrelated operations as
        ''' far as WCF is concerned. The suffix is part of both the method name and the Action, so a
        ''' caller must pick the one whose Action the server expects.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Init_SetConnectionString", ReplyAction:="*")>  _
        Function Init_SetConnectionString(ByVal request As LormeTo.ServiceReference1.Init_SetConnectionStringRequest) As  _
            LormeTo.ServiceReference1.Init_SetConnectionStringResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Init_SetConnectionString_2", ReplyAction:="*")>  _
        Function Init_SetConnectionString_2(ByVal request As LormeTo.ServiceReference1.Init_SetConnectionString_2Request) As  _
            LormeTo.ServiceReference1.Init_SetConnectionString_2Response
        
        ''' <summary>
        ''' Anag_GetListDataSetString opens the Anag_ operations, which comprise a list call plus
        ''' Read, Write, Update, Test, Delete and Print. Each is an independent request with no
        ''' transaction flow declared. A Write that succeeds followed by an Update that fails is
        ''' therefore not undone by anything in this contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Anag_GetListDataSetString", ReplyAction:="*")>  _
        Function Anag_GetListDataSetString(ByVal request As LormeTo.ServiceReference1.Anag_GetListDataSetStringRequest) As  _
            LormeTo.ServiceReference1.Anag_GetListDataSetStringResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Anag_Read", ReplyAction:="*")>  _
        Function Anag_Read(ByVal request As LormeTo.ServiceReference1.Anag_ReadRequest) As LormeTo.ServiceReference1.Anag_ReadResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Anag_Write", ReplyAction:="*")>  _
        Function Anag_Write(ByVal request As LormeTo.ServiceReference1.Anag_WriteRequest) As LormeTo.ServiceReference1.Anag_WriteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Anag_Update", ReplyAction:="*")>  _
        Function Anag_Update(ByVal request As LormeTo.ServiceReference1.Anag_UpdateRequest) As LormeTo.ServiceReference1.Anag_UpdateResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Anag_Test", ReplyAction:="*")>  _
        Function Anag_Test(ByVal request As LormeTo.ServiceReference1.Anag_TestRequest) As LormeTo.ServiceReference1.Anag_TestResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Anag_Delete", ReplyAction:="*")>  _
        Function Anag_Delete(ByVal request As LormeTo.ServiceReference1.Anag_DeleteRequest) As LormeTo.ServiceReference1.Anag_DeleteResponse
        
        ''' <summary>
        ''' Anag_Print is the only Print operation before the Ord group. Its response type is
        ''' distinct from every other Print operation's, so results from different Print calls
        ''' cannot be handled interchangeably.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Anag_Print", ReplyAction:="*")>  _
        Function Anag_Print(ByVal request As LormeTo.ServiceReference1.Anag_PrintRequest) As LormeTo.ServiceReference1.Anag_PrintResponse
        
        ''' <summary>
        ''' The Maga_ operations repeat the list, Read, Write, Update and Delete shape of the Anag_
        ''' group but have no Test or Print counterparts. Code written generically over these groups
        ''' must not assume every group has the same set of calls.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Maga_GetElencoArticoli", ReplyAction:="*")>  _
        Function Maga_GetElencoArticoli(ByVal request As LormeTo.ServiceReference1.Maga_GetElencoArticoliRequest) As  _
            LormeTo.ServiceReference1.Maga_GetElencoArticoliResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Maga_Read", ReplyAction:="*")>  _
        Function Maga_Read(ByVal request As LormeTo.ServiceReference1.Maga_ReadRequest) As LormeTo.ServiceReference1.Maga_ReadResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Maga_Write", ReplyAction:="*")>  _
        Function Maga_Write(ByVal request As LormeTo.ServiceReference1.Maga_WriteRequest) As LormeTo.ServiceReference1.Maga_WriteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Maga_Update", ReplyAction:="*")>  _
        Function Maga_Update(ByVal request As LormeTo.ServiceReference1.Maga_UpdateRequest) As LormeTo.ServiceReference1.Maga_UpdateResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Maga_Delete", ReplyAction:="*")>  _
        Function Maga_Delete(ByVal request As LormeTo.ServiceReference1.Maga_DeleteRequest) As LormeTo.ServiceReference1.Maga_DeleteResponse
        
        ''' <summary>
        ''' WWWClienti_Read, WWWClienti_Write and WWWECOMMERCE_Insert below each have their own
        ''' request and response types. Nothing in the contract links their results, so a Read made
        ''' after a Write is a separate round trip with no shared state on the client side.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/WWWClienti_Read", ReplyAction:="*")>  _
        Function WWWClienti_Read(ByVal request As LormeTo.ServiceReference1.WWWClienti_ReadRequest) As LormeTo.ServiceReference1.WWWClienti_ReadResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/WWWClienti_Write", ReplyAction:="*")>  _
        Function WWWClienti_Write(ByVal request As LormeTo.ServiceReference1.WWWClienti_WriteRequest) As LormeTo.ServiceReference1.WWWClienti_WriteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/WWWECOMMERCE_Insert", ReplyAction:="*")>  _
        Function WWWECOMMERCE_Insert(ByVal request As LormeTo.ServiceReference1.WWWECOMMERCE_InsertRequest) As  _
            LormeTo.ServiceReference1.WWWECOMMERCE_InsertResponse
        
        ''' <summary>
        ''' Ordi_GetElenco and OrdC_GetListDataSetString use different prefixes even though they sit
        ''' next to each other. The Actions repeat those spellings exactly, and a mismatched letter
        ''' or case sends the request to an Action the server does not recognise.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Ordi_GetElenco", ReplyAction:="*")>  _
        Function Ordi_GetElenco(ByVal request As LormeTo.ServiceReference1.Ordi_GetElencoRequest) As LormeTo.ServiceReference1.Ordi_GetElencoResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/OrdC_GetListDataSetString", ReplyAction:="*")>  _
        Function OrdC_GetListDataSetString(ByVal request As LormeTo.ServiceReference1.OrdC_GetListDataSetStringRequest) As  _
            LormeTo.ServiceReference1.OrdC_GetListDataSetStringResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Ordi_Read", ReplyAction:="*")>  _
        Function Ordi_Read(ByVal request As LormeTo.ServiceReference1.Ordi_ReadRequest) As LormeTo.ServiceReference1.Ordi_ReadResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Ordi_Write", ReplyAction:="*")>  _
        Function Ordi_Write(ByVal request As LormeTo.ServiceReference1.Ordi_WriteRequest) As LormeTo.ServiceReference1.Ordi_WriteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Ordi_Update", ReplyAction:="*")>  _
        Function Ordi_Update(ByVal request As LormeTo.ServiceReference1.Ordi_UpdateRequest) As LormeTo.ServiceReference1.Ordi_UpdateResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Ordi_Delete", ReplyAction:="*")>  _
        Function Ordi_Delete(ByVal request As LormeTo.ServiceReference1.Ordi_DeleteRequest) As LormeTo.ServiceReference1.Ordi_DeleteResponse
        
        ''' <summary>
        ''' OrdC_Print uses the OrdC_ prefix, while the Read, Write, Update and Delete operations
        ''' above use Ordi_. The prefix in each Action must be matched as written.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/OrdC_Print", ReplyAction:="*")>  _
        Function OrdC_Print(ByVal request As LormeTo.ServiceReference1.OrdC_PrintRequest) As LormeTo.ServiceReference1.OrdC_PrintResponse
        
        ''' <summary>
        ''' Only Update and Print exist for the DDT_ prefix; this contract has no DDT_ list, Read,
        ''' Write or Delete operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/DDT_Update", ReplyAction:="*")>  _
        Function DDT_Update(ByVal request As LormeTo.ServiceReference1.DDT_UpdateRequest) As LormeTo.ServiceReference1.DDT_UpdateResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/DDT_Print", ReplyAction:="*")>  _
        Function DDT_Print(ByVal request As LormeTo.ServiceReference1.DDT_PrintRequest) As LormeTo.ServiceReference1.DDT_PrintResponse
        
        ''' <summary>
        ''' The Fatt_ group is the only one with both a GetListDataSetString call and a GetElenco
        ''' call alongside Read, Write, Update, Delete and Print. The two list calls use different
        ''' message types and cannot stand in for each other.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fatt_GetListDataSetString", ReplyAction:="*")>  _
        Function Fatt_GetListDataSetString(ByVal request As LormeTo.ServiceReference1.Fatt_GetListDataSetStringRequest) As  _
            LormeTo.ServiceReference1.Fatt_GetListDataSetStringResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fatt_GetElenco", ReplyAction:="*")>  _
        Function Fatt_GetElenco(ByVal request As LormeTo.ServiceReference1.Fatt_GetElencoRequest) As  _
            LormeTo.ServiceReference1.Fatt_GetElencoResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fatt_Read", ReplyAction:="*")>  _
        Function Fatt_Read(ByVal request As LormeTo.ServiceReference1.Fatt_ReadRequest) As LormeTo.ServiceReference1.Fatt_ReadResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fatt_Write", ReplyAction:="*")>  _
        Function Fatt_Write(ByVal request As LormeTo.ServiceReference1.Fatt_WriteRequest) As LormeTo.ServiceReference1.Fatt_WriteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fatt_Update", ReplyAction:="*")>  _
        Function Fatt_Update(ByVal request As LormeTo.ServiceReference1.Fatt_UpdateRequest) As LormeTo.ServiceReference1.Fatt_UpdateResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fatt_Delete", ReplyAction:="*")>  _
        Function Fatt_Delete(ByVal request As LormeTo.ServiceReference1.Fatt_DeleteRequest) As LormeTo.ServiceReference1.Fatt_DeleteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fatt_Print", ReplyAction:="*")>  _
        Function Fatt_Print(ByVal request As LormeTo.ServiceReference1.Fatt_PrintRequest) As LormeTo.ServiceReference1.Fatt_PrintResponse
        
        ''' <summary>
        ''' Scad_GetElenco is the sole Scad_ operation, and WWW_GetPrice after it is the sole WWW_
        ''' operation. Neither has a matching write call in this interface.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Scad_GetElenco", ReplyAction:="*")>  _
        Function Scad_GetElenco(ByVal request As LormeTo.ServiceReference1.Scad_GetElencoRequest) As  _
            LormeTo.ServiceReference1.Scad_GetElencoResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/WWW_GetPrice", ReplyAction:="*")>  _
        Function WWW_GetPrice(ByVal request As LormeTo.ServiceReference1.WWW_GetPriceRequest) As LormeTo.ServiceReference1.WWW_GetPriceResponse
        
        ''' <summary>
        ''' The Utl_Users_ operations use the prefix casing Utl_, while most utility operations use
        ''' UTL_. The Action strings keep each casing exactly, so the two cannot be normalised on
        ''' the client side alone.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Utl_Users_GetUserCodeFromEmail", ReplyAction:="*")>  _
        Function Utl_Users_GetUserCodeFromEmail(ByVal request As LormeTo.ServiceReference1.Utl_Users_GetUserCodeFromEmailRequest) As  _
            LormeTo.ServiceReference1.Utl_Users_GetUserCodeFromEmailResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Utl_Users_RequestPassword", ReplyAction:="*")>  _
        Function Utl_Users_RequestPassword(ByVal request As LormeTo.ServiceReference1.Utl_Users_RequestPasswordRequest) As  _
            LormeTo.ServiceReference1.Utl_Users_RequestPasswordResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Utl_Users_Change_Password", ReplyAction:="*")>  _
        Function Utl_Users_Change_Password(ByVal request As LormeTo.ServiceReference1.Utl_Users_Change_PasswordRequest) As  _
            LormeTo.ServiceReference1.Utl_Users_Change_PasswordResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GetTabella", ReplyAction:="*")>  _
        Function UTL_GetTabella(ByVal request As LormeTo.ServiceReference1.UTL_GetTabellaRequest) As LormeTo.ServiceReference1.UTL_GetTabellaResponse
        
        ''' <summary>
        ''' UTL_SQLQuery, UTL_SQLQuery_Compress and UTL_SQLQuery_CompressByteArray are three
        ''' separate operations with separate message types. Moving a caller from one to another
        ''' changes both the request it builds and the way it reads the response.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_SQLQuery", ReplyAction:="*")>  _
        Function UTL_SQLQuery(ByVal request As LormeTo.ServiceReference1.UTL_SQLQueryRequest) As LormeTo.ServiceReference1.UTL_SQLQueryResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_SQLQuery_Compress", ReplyAction:="*")>  _
        Function UTL_SQLQuery_Compress(ByVal request As LormeTo.ServiceReference1.UTL_SQLQuery_CompressRequest) As  _
            LormeTo.ServiceReference1.UTL_SQLQuery_CompressResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_SQLQuery_CompressByteArray", ReplyAction:="*")>  _
        Function UTL_SQLQuery_CompressByteArray(ByVal request As LormeTo.ServiceReference1.UTL_SQLQuery_CompressByteArrayRequest) As  _
            LormeTo.ServiceReference1.UTL_SQLQuery_CompressByteArrayResponse
        
        ''' <summary>
        ''' UTL_SQLCommand has its own request and response types and is not an overload of the
        ''' UTL_SQLQuery operations. SOAP operations cannot be overloaded, so each name and Action
        ''' stands alone.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_SQLCommand", ReplyAction:="*")>  _
        Function UTL_SQLCommand(ByVal request As LormeTo.ServiceReference1.UTL_SQLCommandRequest) As LormeTo.ServiceReference1.UTL_SQLCommandResponse
        
        ''' <summary>
        ''' UTL_DownloadFile and UTL_UploadFile are independent request–reply calls. Each transfer
        ''' is a single round trip, bounded by the timeouts and size quotas of the configured
        ''' binding.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_DownloadFile", ReplyAction:="*")>  _
        Function UTL_DownloadFile(ByVal request As LormeTo.ServiceReference1.UTL_DownloadFileRequest) As LormeTo.ServiceReference1.UTL_DownloadFileResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_UploadFile", ReplyAction:="*")>  _
        Function UTL_UploadFile(ByVal request As LormeTo.ServiceReference1.UTL_UploadFileRequest) As LormeTo.ServiceReference1.UTL_UploadFileResponse
        
        ''' <summary>
        ''' UTL_UploadDatabase_UploadBlock and UTL_UploadDatabase are independent operations.
        ''' SessionMode is left at its default, so this contract does not require successive calls
        ''' to reach the same session or server instance.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_UploadDatabase_UploadBlock", ReplyAction:="*")>  _
        Function UTL_UploadDatabase_UploadBlock(ByVal request As LormeTo.ServiceReference1.UTL_UploadDatabase_UploadBlockRequest) As  _
            LormeTo.ServiceReference1.UTL_UploadDatabase_UploadBlockResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_UploadDatabase", ReplyAction:="*")>  _
        Function UTL_UploadDatabase(ByVal request As LormeTo.ServiceReference1.UTL_UploadDatabaseRequest) As  _
            LormeTo.ServiceReference1.UTL_UploadDatabaseResponse
        
        ''' <summary>
        ''' TAB_GetRows, like UTL_GetTabella above, returns its data only through its response
        ''' object.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/TAB_GetRows", ReplyAction:="*")>  _
        Function TAB_GetRows(ByVal request As LormeTo.ServiceReference1.TAB_GetRowsRequest) As LormeTo.ServiceReference1.TAB_GetRowsResponse
        
        ''' <summary>
        ''' UTL_CreaPDF and UTL_CreaPDF_SuFile are distinct operations with distinct Actions and
        ''' message types. Choosing between them changes what the caller sends and reads back.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_CreaPDF", ReplyAction:="*")>  _
        Function UTL_CreaPDF(ByVal request As LormeTo.ServiceReference1.UTL_CreaPDFRequest) As LormeTo.ServiceReference1.UTL_CreaPDFResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_CreaPDF_SuFile", ReplyAction:="*")>  _
        Function UTL_CreaPDF_SuFile(ByVal request As LormeTo.ServiceReference1.UTL_CreaPDF_SuFileRequest) As  _
            LormeTo.ServiceReference1.UTL_CreaPDF_SuFileResponse
        
        ''' <summary>
        ''' The mixed casing in Utl_GetLast_WORKING_MONITOR is part of its Action and has to be
        ''' reproduced exactly.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Utl_GetLast_WORKING_MONITOR", ReplyAction:="*")>  _
        Function Utl_GetLast_WORKING_MONITOR(ByVal request As LormeTo.ServiceReference1.Utl_GetLast_WORKING_MONITORRequest) As  _
            LormeTo.ServiceReference1.Utl_GetLast_WORKING_MONITORResponse
        
        ''' <summary>
        ''' UTL_EsportXML and UTL_ImportXML are spelled as they stand. Renaming either method
        ''' changes only the proxy member, whereas altering its Action string cuts it off from the
        ''' server operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_EsportXML", ReplyAction:="*")>  _
        Function UTL_EsportXML(ByVal request As LormeTo.ServiceReference1.UTL_EsportXMLRequest) As LormeTo.ServiceReference1.UTL_EsportXMLResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_ImportXML", ReplyAction:="*")>  _
        Function UTL_ImportXML(ByVal request As LormeTo.ServiceReference1.UTL_ImportXMLRequest) As LormeTo.ServiceReference1.UTL_ImportXMLResponse
        
        ''' <summary>
        ''' UTL_GetConfigXML returns its result through its response object like every other
        ''' operation here.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GetConfigXML", ReplyAction:="*")>  _
        Function UTL_GetConfigXML(ByVal request As LormeTo.ServiceReference1.UTL_GetConfigXMLRequest) As LormeTo.ServiceReference1.UTL_GetConfigXMLResponse
        
        ''' <summary>
        ''' HelloWorld2 is declared before HelloWorld, but declaration order has no effect because
        ''' each request is routed by its Action alone.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/HelloWorld2", ReplyAction:="*")>  _
        Function HelloWorld2(ByVal request As LormeTo.ServiceReference1.HelloWorld2Request) As LormeTo.ServiceReference1.HelloWorld2Response
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/HelloWorld", ReplyAction:="*")>  _
        Function HelloWorld(ByVal request As LormeTo.ServiceReference1.HelloWorldRequest) As LormeTo.ServiceReference1.HelloWorldResponse
        
        ''' <summary>
        ''' SendEMail and ScriviRichiestaInfo are ordinary request–reply operations. The caller
        ''' blocks until the server answers or a fault or timeout is thrown.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SendEMail", ReplyAction:="*")>  _
        Function SendEMail(ByVal request As LormeTo.ServiceReference1.SendEMailRequest) As LormeTo.ServiceReference1.SendEMailResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ScriviRichiestaInfo", ReplyAction:="*")>  _
        Function ScriviRichiestaInfo(ByVal request As LormeTo.ServiceReference1.ScriviRichiestaInfoRequest) As  _
            LormeTo.ServiceReference1.ScriviRichiestaInfoResponse
        
        ''' <summary>
        ''' UTL_GN_Register and UTL_GN_VerifyPREMIUMLic share a prefix with UTL_GN_GetPremiumKey at
        ''' the top, but the interface groups nothing. A new operation needs a new method here with
        ''' an Action not used by any other, or the contract will fail to load.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN_Register", ReplyAction:="*")>  _
        Function UTL_GN_Register(ByVal request As LormeTo.ServiceReference1.UTL_GN_RegisterRequest) As LormeTo.ServiceReference1.UTL_GN_RegisterResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN_VerifyPREMIUMLic", ReplyAction:="*")>  _
        Function UTL_GN_VerifyPREMIUMLic(ByVal request As LormeTo.ServiceReference1.UTL_GN_VerifyPREMIUMLicRequest) As  _
            LormeTo.ServiceReference1.UTL_GN_VerifyPREMIUMLicResponse
    End Interface
    
End Namespace
