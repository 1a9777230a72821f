' Declares the SOAP service contract through which the program calls a remote database web
' service. Each operation is one interface method that sends a single request object and returns a
' single response object, both typed in the ServiceReference1 namespace. The server picks the
' operation from the Action string on each method, not from the VB method name, and any reply
' action is accepted. Calls go through a proxy built over this interface; the contract itself
' holds no state and declares no order between operations. Option Strict is on here, so unlike the
' late-bound Object calls in the Global module, every member access must resolve at compile time.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' ConfigurationName is the name a client endpoint in the application's configuration must use
    ''' as its contract to get its address and binding. Renaming the interface or the namespace
    ''' leaves that lookup working because the string is fixed here, while changing the string means
    ''' changing the configuration to match. A proxy can come from ChannelFactory(Of DbServiceSoap)
    ''' or a ClientBase(Of DbServiceSoap) subclass.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="ServiceReference1.DbServiceSoap")>  _
    Public Interface DbServiceSoap
        
        ''' <summary>
        ''' Every operation here has the same shape. Action is the SOAP action sent with the
        ''' request, and the server dispatches on it, so it must equal the server's action for that
        ''' operation exactly or the call is refused. ReplyAction "*" lets the response carry any
        ''' action. The VB method name can be changed freely, since the wire call follows Action
        ''' alone.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN_GetPremiumKey", ReplyAction:="*")>  _
        Function UTL_GN_GetPremiumKey(ByVal request As UTL_GN_GetPremiumKeyRequest) As  _
            UTL_GN_GetPremiumKeyResponse
        
        ''' <summary>
        ''' Each method takes one object, so changing what an operation sends means changing that
        ''' request type rather than this signature, and callers build the request object before the
        ''' call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_GetDate", ReplyAction:="*")>  _
        Function UTL_GN5_GetDate(ByVal request As UTL_GN5_GetDateRequest) As UTL_GN5_GetDateResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_GetPPK", ReplyAction:="*")>  _
        Function UTL_GN5_GetPPK(ByVal request As UTL_GN5_GetPPKRequest) As UTL_GN5_GetPPKResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_Start", ReplyAction:="*")>  _
        Function UTL_GN5_Start(ByVal request As UTL_GN5_StartRequest) As UTL_GN5_StartResponse
        
        ''' <summary>
        ''' All operations are synchronous: the return types are plain response objects, with no
        ''' Begin/End pair or Task variant, so the calling thread waits until the response, a fault
        ''' or the binding's timeout.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_VerifyAnag", ReplyAction:="*")>  _
        Function UTL_GN5_VerifyAnag(ByVal request As UTL_GN5_VerifyAnagRequest) As  _
            UTL_GN5_VerifyAnagResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_Error", ReplyAction:="*")>  _
        Function UTL_GN5_Error(ByVal request As UTL_GN5_ErrorRequest) As UTL_GN5_ErrorResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_Log", ReplyAction:="*")>  _
        Function UTL_GN5_Log(ByVal request As UTL_GN5_LogRequest) As UTL_GN5_LogResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_WriteBinaryFile", ReplyAction:="*")>  _
        Function UTL_GN5_WriteBinaryFile(ByVal request As UTL_GN5_WriteBinaryFileRequest) As  _
            UTL_GN5_WriteBinaryFileResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_WriteTextFile", ReplyAction:="*")>  _
        Function UTL_GN5_WriteTextFile(ByVal request As UTL_GN5_WriteTextFileRequest) As  _
            UTL_GN5_WriteTextFileResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_SERVICE_WriteFile", ReplyAction:="*")>  _
        Function UTL_GN5_SERVICE_WriteFile(ByVal request As UTL_GN5_SERVICE_WriteFileRequest) As  _
            UTL_GN5_SERVICE_WriteFileResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN5_SERVICE_ReadFile", ReplyAction:="*")>  _
        Function UTL_GN5_SERVICE_ReadFile(ByVal request As UTL_GN5_SERVICE_ReadFileRequest) As  _
            UTL_GN5_SERVICE_ReadFileResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetFile_Translator", ReplyAction:="*")>  _
        Function GetFile_Translator(ByVal request As GetFile_TranslatorRequest) As  _
            GetFile_TranslatorResponse
        
        ''' <summary>
        ''' The Init_ operations are separate operations, each with its own Action; the contract
        ''' does not require one of them to be called before the others, so any sequence the server
        ''' expects is not enforced here.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Init_GetAziende", ReplyAction:="*")>  _
        Function Init_GetAziende(ByVal request As Init_GetAziendeRequest) As  _
            Init_GetAziendeResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Init_SetUser", ReplyAction:="*")>  _
        Function Init_SetUser(ByVal request As Init_SetUserRequest) As Init_SetUserResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Init_SetConnectionString", ReplyAction:="*")>  _
        Function Init_SetConnectionString(ByVal request As Init_SetConnectionStringRequest) As  _
            Init_SetConnectionStringResponse
        
        ''' <summary>
        ''' Init_SetConnectionString_2 is not an overload of Init_SetConnectionString but an
        ''' operation of its own, with its own request, response and Action. WCF needs distinct
        ''' operation names within one contract, which the suffix provides.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Init_SetConnectionString_2", ReplyAction:="*")>  _
        Function Init_SetConnectionString_2(ByVal request As Init_SetConnectionString_2Request) As  _
            Init_SetConnectionString_2Response
        
        ''' <summary>
        ''' Anag_, Maga_, Ordi_ and Fatt_ each declare Read, Write, Update and Delete operations,
        ''' but sharing the suffix does not make them share types: each pairs with its own request
        ''' and response classes, so a change to one group's messages leaves the others untouched.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Anag_GetListDataSetString", ReplyAction:="*")>  _
        Function Anag_GetListDataSetString(ByVal request As Anag_GetListDataSetStringRequest) As  _
            Anag_GetListDataSetStringResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Anag_Read", ReplyAction:="*")>  _
        Function Anag_Read(ByVal request As Anag_ReadRequest) As Anag_ReadResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Anag_Write", ReplyAction:="*")>  _
        Function Anag_Write(ByVal request As Anag_WriteRequest) As Anag_WriteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Anag_Update", ReplyAction:="*")>  _
        Function Anag_Update(ByVal request As Anag_UpdateRequest) As Anag_UpdateResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Anag_Test", ReplyAction:="*")>  _
        Function Anag_Test(ByVal request As Anag_TestRequest) As Anag_TestResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Anag_Delete", ReplyAction:="*")>  _
        Function Anag_Delete(ByVal request As Anag_DeleteRequest) As Anag_DeleteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Anag_Print", ReplyAction:="*")>  _
        Function Anag_Print(ByVal request As Anag_PrintRequest) As Anag_PrintResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Maga_GetElencoArticoli", ReplyAction:="*")>  _
        Function Maga_GetElencoArticoli(ByVal request As Maga_GetElencoArticoliRequest) As  _
            Maga_GetElencoArticoliResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Maga_Read", ReplyAction:="*")>  _
        Function Maga_Read(ByVal request As Maga_ReadRequest) As Maga_ReadResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Maga_Write", ReplyAction:="*")>  _
        Function Maga_Write(ByVal request As Maga_WriteRequest) As Maga_WriteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Maga_Update", ReplyAction:="*")>  _
        Function Maga_Update(ByVal request As Maga_UpdateRequest) As Maga_UpdateResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Maga_Delete", ReplyAction:="*")>  _
        Function Maga_Delete(ByVal request As Maga_DeleteRequest) As Maga_DeleteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/WWWClienti_Read", ReplyAction:="*")>  _
        Function WWWClienti_Read(ByVal request As WWWClienti_ReadRequest) As WWWClienti_ReadResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/WWWClienti_Write", ReplyAction:="*")>  _
        Function WWWClienti_Write(ByVal request As WWWClienti_WriteRequest) As WWWClienti_WriteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/WWWECOMMERCE_Insert", ReplyAction:="*")>  _
        Function WWWECOMMERCE_Insert(ByVal request As WWWECOMMERCE_InsertRequest) As  _
            WWWECOMMERCE_InsertResponse
        
        ''' <summary>
        ''' Ordi_ and OrdC_ are different prefixes within the same group of names; the Action
        ''' strings keep each exactly, and swapping one for the other would send the call to another
        ''' operation or to none.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Ordi_GetElenco", ReplyAction:="*")>  _
        Function Ordi_GetElenco(ByVal request As Ordi_GetElencoRequest) As Ordi_GetElencoResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/OrdC_GetListDataSetString", ReplyAction:="*")>  _
        Function OrdC_GetListDataSetString(ByVal request As OrdC_GetListDataSetStringRequest) As  _
            OrdC_GetListDataSetStringResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Ordi_Read", ReplyAction:="*")>  _
        Function Ordi_Read(ByVal request As Ordi_ReadRequest) As Ordi_ReadResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Ordi_Write", ReplyAction:="*")>  _
        Function Ordi_Write(ByVal request As Ordi_WriteRequest) As Ordi_WriteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Ordi_Update", ReplyAction:="*")>  _
        Function Ordi_Update(ByVal request As Ordi_UpdateRequest) As Ordi_UpdateResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Ordi_Delete", ReplyAction:="*")>  _
        Function Ordi_Delete(ByVal request As Ordi_DeleteRequest) As Ordi_DeleteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/OrdC_Print", ReplyAction:="*")>  _
        Function OrdC_Print(ByVal request As OrdC_PrintRequest) As OrdC_PrintResponse
        
        ''' <summary>
        ''' DDT_ declares only Update and Print here, so there is no DDT read or delete operation to
        ''' call through this contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/DDT_Update", ReplyAction:="*")>  _
        Function DDT_Update(ByVal request As DDT_UpdateRequest) As DDT_UpdateResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/DDT_Print", ReplyAction:="*")>  _
        Function DDT_Print(ByVal request As DDT_PrintRequest) As DDT_PrintResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fatt_GetListDataSetString", ReplyAction:="*")>  _
        Function Fatt_GetListDataSetString(ByVal request As Fatt_GetListDataSetStringRequest) As  _
            Fatt_GetListDataSetStringResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fatt_GetElenco", ReplyAction:="*")>  _
        Function Fatt_GetElenco(ByVal request As Fatt_GetElencoRequest) As  _
            Fatt_GetElencoResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fatt_Read", ReplyAction:="*")>  _
        Function Fatt_Read(ByVal request As Fatt_ReadRequest) As Fatt_ReadResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fatt_Write", ReplyAction:="*")>  _
        Function Fatt_Write(ByVal request As Fatt_WriteRequest) As Fatt_WriteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fatt_Update", ReplyAction:="*")>  _
        Function Fatt_Update(ByVal request As Fatt_UpdateRequest) As Fatt_UpdateResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fatt_Delete", ReplyAction:="*")>  _
        Function Fatt_Delete(ByVal request As Fatt_DeleteRequest) As Fatt_DeleteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fatt_Print", ReplyAction:="*")>  _
        Function Fatt_Print(ByVal request As Fatt_PrintRequest) As Fatt_PrintResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Scad_GetElenco", ReplyAction:="*")>  _
        Function Scad_GetElenco(ByVal request As Scad_GetElencoRequest) As  _
            Scad_GetElencoResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/WWW_GetPrice", ReplyAction:="*")>  _
        Function WWW_GetPrice(ByVal request As WWW_GetPriceRequest) As WWW_GetPriceResponse
        
        ''' <summary>
        ''' Action strings are compared exactly, so the mixed casing of the Utl_ and UTL_ prefixes
        ''' in these names must be kept as written.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Utl_Users_GetUserCodeFromEmail", ReplyAction:="*")>  _
        Function Utl_Users_GetUserCodeFromEmail(ByVal request As Utl_Users_GetUserCodeFromEmailRequest) As  _
            Utl_Users_GetUserCodeFromEmailResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Utl_Users_RequestPassword", ReplyAction:="*")>  _
        Function Utl_Users_RequestPassword(ByVal request As Utl_Users_RequestPasswordRequest) As  _
            Utl_Users_RequestPasswordResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Utl_Users_Change_Password", ReplyAction:="*")>  _
        Function Utl_Users_Change_Password(ByVal request As Utl_Users_Change_PasswordRequest) As  _
            Utl_Users_Change_PasswordResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GetTabella", ReplyAction:="*")>  _
        Function UTL_GetTabella(ByVal request As UTL_GetTabellaRequest) As UTL_GetTabellaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_SQLQuery", ReplyAction:="*")>  _
        Function UTL_SQLQuery(ByVal request As UTL_SQLQueryRequest) As UTL_SQLQueryResponse
        
        ''' <summary>
        ''' UTL_SQLQuery, UTL_SQLQuery_Compress and UTL_SQLQuery_CompressByteArray each have their
        ''' own request, response and Action, so the server treats them as three independent
        ''' operations, and the caller chooses among them.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_SQLQuery_Compress", ReplyAction:="*")>  _
        Function UTL_SQLQuery_Compress(ByVal request As UTL_SQLQuery_CompressRequest) As  _
            UTL_SQLQuery_CompressResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_SQLQuery_CompressByteArray", ReplyAction:="*")>  _
        Function UTL_SQLQuery_CompressByteArray(ByVal request As UTL_SQLQuery_CompressByteArrayRequest) As  _
            UTL_SQLQuery_CompressByteArrayResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_SQLCommand", ReplyAction:="*")>  _
        Function UTL_SQLCommand(ByVal request As UTL_SQLCommandRequest) As UTL_SQLCommandResponse
        
        ''' <summary>
        ''' UTL_SQLCommand_MultipleRows follows the same single request, single response pattern as
        ''' UTL_SQLCommand, with its own distinct Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_SQLCommand_MultipleRows", ReplyAction:="*")>  _
        Function UTL_SQLCommand_MultipleRows(ByVal request As UTL_SQLCommand_MultipleRowsRequest) As UTL_SQLCommand_MultipleRowsResponse

        ''' <summary>
        ''' A file transfer, like every call here, is carried in one request or response message, so
        ''' its size is bounded by the binding's message size limits and the whole transfer blocks
        ''' the calling thread.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_DownloadFile", ReplyAction:="*")>  _
        Function UTL_DownloadFile(ByVal request As UTL_DownloadFileRequest) As UTL_DownloadFileResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_UploadFile", ReplyAction:="*")>  _
        Function UTL_UploadFile(ByVal request As UTL_UploadFileRequest) As UTL_UploadFileResponse
        
        ''' <summary>
        ''' UTL_UploadDatabase_UploadBlock and UTL_UploadDatabase are declared independently;
        ''' nothing in the contract links them, so any order or block sequence the server expects
        ''' rests with the caller.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_UploadDatabase_UploadBlock", ReplyAction:="*")>  _
        Function UTL_UploadDatabase_UploadBlock(ByVal request As UTL_UploadDatabase_UploadBlockRequest) As  _
            UTL_UploadDatabase_UploadBlockResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_UploadDatabase", ReplyAction:="*")>  _
        Function UTL_UploadDatabase(ByVal request As UTL_UploadDatabaseRequest) As  _
            UTL_UploadDatabaseResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/TAB_GetRows", ReplyAction:="*")>  _
        Function TAB_GetRows(ByVal request As TAB_GetRowsRequest) As TAB_GetRowsResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_CreaPDF", ReplyAction:="*")>  _
        Function UTL_CreaPDF(ByVal request As UTL_CreaPDFRequest) As UTL_CreaPDFResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_CreaPDF_SuFile", ReplyAction:="*")>  _
        Function UTL_CreaPDF_SuFile(ByVal request As UTL_CreaPDF_SuFileRequest) As  _
            UTL_CreaPDF_SuFileResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Utl_GetLast_WORKING_MONITOR", ReplyAction:="*")>  _
        Function Utl_GetLast_WORKING_MONITOR(ByVal request As Utl_GetLast_WORKING_MONITORRequest) As  _
            Utl_GetLast_WORKING_MONITORResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_EsportXML", ReplyAction:="*")>  _
        Function UTL_EsportXML(ByVal request As UTL_EsportXMLRequest) As UTL_EsportXMLResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_ImportXML", ReplyAction:="*")>  _
        Function UTL_ImportXML(ByVal request As UTL_ImportXMLRequest) As UTL_ImportXMLResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GetConfigXML", ReplyAction:="*")>  _
        Function UTL_GetConfigXML(ByVal request As UTL_GetConfigXMLRequest) As UTL_GetConfigXMLResponse
        
        ''' <summary>
        ''' Declaration order has no effect on the wire; HelloWorld2 before HelloWorld changes
        ''' nothing, since each request is matched by its Action alone.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/HelloWorld2", ReplyAction:="*")>  _
        Function HelloWorld2(ByVal request As HelloWorld2Request) As HelloWorld2Response
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/HelloWorld", ReplyAction:="*")>  _
        Function HelloWorld(ByVal request As HelloWorldRequest) As HelloWorldResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SendEMail", ReplyAction:="*")>  _
        Function SendEMail(ByVal request As SendEMailRequest) As SendEMailResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ScriviRichiestaInfo", ReplyAction:="*")>  _
        Function ScriviRichiestaInfo(ByVal request As ScriviRichiestaInfoRequest) As  _
            ScriviRichiestaInfoResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN_Register", ReplyAction:="*")>  _
        Function UTL_GN_Register(ByVal request As UTL_GN_RegisterRequest) As UTL_GN_RegisterResponse
        
        ''' <summary>
        ''' To add an operation, add a method here with an OperationContract attribute whose Action
        ''' matches the server's, plus its request and response types; a method without the
        ''' attribute is not part of the contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UTL_GN_VerifyPREMIUMLic", ReplyAction:="*")>  _
        Function UTL_GN_VerifyPREMIUMLic(ByVal request As UTL_GN_VerifyPREMIUMLicRequest) As  _
            UTL_GN_VerifyPREMIUMLicResponse
    End Interface
    
End Namespace
