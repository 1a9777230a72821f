Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace ServiceReference1
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members, and EditorBrowsable Advanced
    ''' hides the type from IntelliSense under default editor settings; neither attribute affects
    ''' serialization.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class UTL_GN5_WriteBinaryFileRequestBody
        
        ''' <summary>
        ''' Order fixes where this element appears in the XML body, and EmitDefaultValue:=false
        ''' drops the element entirely when the field is Nothing, so a receiver sees a missing
        ''' element rather than a nil one.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSoc As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public NomeFile As String
        
        ''' <summary>
        ''' DataContractSerializer writes a Byte() as a base64 text element, so a 3-byte array
        ''' becomes a 4-character string on the wire; an unset array is omitted like the strings.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public bArray() As Byte
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CAMPO_LIBERO As String
        
        ''' <summary>
        ''' Changing any Order value or the field name changes the expected XML sequence or element
        ''' name and breaks compatibility with the service contract.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CTRLVersion As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public CtrlKeyX6 As String
        
        ''' <summary>
        ''' Leaves every field Nothing, so a body sent without further assignment serializes to an
        ''' empty element with no children.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assigns the caller's array reference rather than a copy, so later changes to that array
        ''' before the call is sent are included in the body.
        ''' </summary>
        Public Sub New(ByVal RagSoc As String, ByVal NomeFile As String, ByVal bArray() As Byte, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String)
            MyBase.New
            Me.RagSoc = RagSoc
            Me.NomeFile = NomeFile
            Me.bArray = bArray
            Me.CAMPO_LIBERO = CAMPO_LIBERO
            Me.CTRLVersion = CTRLVersion
            Me.CtrlKeyX6 = CtrlKeyX6
        End Sub
    End Class
    
    ''' <summary>
    ''' Mirrors the binary-file body but carries the content as a string in StrInput at Order 2
    ''' instead of a byte array.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class UTL_GN5_WriteTextFileRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSoc As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public NomeFile As String
        
        ''' <summary>
        ''' Sent as ordinary XML text, so characters such as &lt; or &amp; are escaped by the
        ''' serializer rather than by the caller.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public StrInput As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CAMPO_LIBERO As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CTRLVersion As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public CtrlKeyX6 As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments map one-to-one onto the fields of the same name; passing Nothing for any of
        ''' them omits that element from the request.
        ''' </summary>
        Public Sub New(ByVal RagSoc As String, ByVal NomeFile As String, ByVal StrInput As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String)
            MyBase.New
            Me.RagSoc = RagSoc
            Me.NomeFile = NomeFile
            Me.StrInput = StrInput
            Me.CAMPO_LIBERO = CAMPO_LIBERO
            Me.CTRLVersion = CTRLVersion
            Me.CtrlKeyX6 = CtrlKeyX6
        End Sub
    End Class
    
    ''' <summary>
    ''' Same six-slot layout as the text-file body, but the first two slots are CodCli and
    ''' PrefissoPKey instead of RagSoc and NomeFile.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class UTL_GN5_SERVICE_WriteFileRequestBody
        
        ''' <summary>
        ''' If CodCli is Nothing the body starts with PrefissoPKey, since omitted elements leave no
        ''' placeholder in the ordered sequence.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public CodCli As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public PrefissoPKey As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public StrInput As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CAMPO_LIBERO As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CTRLVersion As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public CtrlKeyX6 As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameter order matches the Order values 0 to 5, so positional calls line up with the
        ''' wire sequence.
        ''' </summary>
        Public Sub New(ByVal CodCli As String, ByVal PrefissoPKey As String, ByVal StrInput As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String)
            MyBase.New
            Me.CodCli = CodCli
            Me.PrefissoPKey = PrefissoPKey
            Me.StrInput = StrInput
            Me.CAMPO_LIBERO = CAMPO_LIBERO
            Me.CTRLVersion = CTRLVersion
            Me.CtrlKeyX6 = CtrlKeyX6
        End Sub
    End Class
    
    ''' <summary>
    ''' Has no payload field, so Order runs only 0 to 3; CAMPO_LIBERO is second here, unlike the
    ''' third or fourth position it takes in the write bodies.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class UTL_GN5_SERVICE_ReadFileRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public CodCli As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CAMPO_LIBERO As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public CTRLVersion As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CtrlKeyX6 As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Four arguments, assigned in the same order as the Order values they serialize under.
        ''' </summary>
        Public Sub New(ByVal CodCli As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String)
            MyBase.New
            Me.CodCli = CodCli
            Me.CAMPO_LIBERO = CAMPO_LIBERO
            Me.CTRLVersion = CTRLVersion
            Me.CtrlKeyX6 = CtrlKeyX6
        End Sub
    End Class
    
    ''' <summary>
    ''' Carries five strings with no file data; each is omitted when Nothing, for example a body
    ''' with only iUser and iPassword set produces exactly two child elements.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class Init_SetUserRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iDBName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public iPath As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public iUser As String
        
        ''' <summary>
        ''' Held and serialized as ordinary text like the other fields; the class applies no masking
        ''' or transformation.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public iPassword As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public iCulture As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assigns all five fields from the arguments without checks, so empty or Nothing values
        ''' pass through unchanged.
        ''' </summary>
        Public Sub New(ByVal iDBName As String, ByVal iPath As String, ByVal iUser As String, ByVal iPassword As String, ByVal iCulture As String)
            MyBase.New
            Me.iDBName = iDBName
            Me.iPath = iPath
            Me.iUser = iUser
            Me.iPassword = iPassword
            Me.iCulture = iCulture
        End Sub
    End Class
    
    ''' <summary>
    ''' Same fields as the set-user body plus iConnString in the first slot, which shifts every
    ''' other element one Order position later.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class Init_SetConnectionString_2RequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iConnString As String
        
        ''' <summary>
        ''' Spelled iDbName here but iDBName in the set-user body; element names follow the field
        ''' names exactly, so the two bodies are not interchangeable.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public iDbName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public iPath As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public iUser As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public iPassword As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public iCulture As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments map one-to-one to fields in Order sequence 0 to 5, with iConnString first.
        ''' </summary>
        Public Sub New(ByVal iConnString As String, ByVal iDbName As String, ByVal iPath As String, ByVal iUser As String, ByVal iPassword As String, ByVal iCulture As String)
            MyBase.New
            Me.iConnString = iConnString
            Me.iDbName = iDbName
            Me.iPath = iPath
            Me.iUser = iUser
            Me.iPassword = iPassword
            Me.iCulture = iCulture
        End Sub
    End Class
    
End Namespace
