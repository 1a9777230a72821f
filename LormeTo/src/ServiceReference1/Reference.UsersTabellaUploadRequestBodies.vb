' Three request bodies for remote service calls are defined here, each a data contract whose four
' public fields are serialized in a fixed order as the body of one service message. A caller
' builds a body either with the empty constructor and then sets the fields, or with the
' four-argument constructor that fills every field at once. The serializer uses the empty
' constructor to create an instance when it reads a message. Two of the bodies carry a LoginData
' object from ClsB_Base alongside their own values, and the upload body also carries raw bytes.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' The contract namespace on this attribute, together with the member names and Order values,
    ''' must match what the service expects, or the fields will not be matched up when the message
    ''' is read.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Utl_Users_RequestPasswordRequestBody
        
        Inherits Object
        
        ''' <summary>
        ''' With EmitDefaultValue false, a field left as Nothing is omitted from the message instead
        ''' of being written as an empty element, and Order 0 places it first.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iDBName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public iPath As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SendTo As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public iculture As String
        
        ''' <summary>
        ''' The serializer needs this constructor to create an instance before it fills in the
        ''' fields.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The parameters map one to one, by name, onto the fields of the same name, and Me is
        ''' needed because each parameter shadows its field.
        ''' </summary>
        Public Sub New(ByVal iDBName As String, ByVal iPath As String, ByVal SendTo As String, ByVal iculture As String)
            MyBase.New
            Me.iDBName = iDBName
            Me.iPath = iPath
            Me.SendTo = SendTo
            Me.iculture = iculture
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GetTabellaRequestBody
        
        Inherits Object
        
        ''' <summary>
        ''' This value is serialized as a nested contract, so its own members must be serializable
        ''' too, and leaving it as Nothing drops the element entirely.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public NomeTabella As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public CampoCodice As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CampoDescrizione As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal NomeTabella As String, ByVal CampoCodice As String, ByVal CampoDescrizione As String)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.NomeTabella = NomeTabella
            Me.CampoCodice = CampoCodice
            Me.CampoDescrizione = CampoDescrizione
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_UploadFileRequestBody
        
        Inherits Object
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
        ''' <summary>
        ''' Byte arrays are written base64-encoded inside the message, so the whole file is held in
        ''' memory and the message grows by about a third. An empty array is still sent; only
        ''' Nothing is omitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Stream() As Byte
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SubPath As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public FileName As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The array is stored by reference, not copied, so changes the caller makes to it before
        ''' the call is sent show up in the message.
        ''' </summary>
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Stream() As Byte, ByVal SubPath As String, ByVal FileName As String)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.Stream = Stream
            Me.SubPath = SubPath
            Me.FileName = FileName
        End Sub
    End Class
    
End Namespace
