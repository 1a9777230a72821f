Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class Scad_GetElencoRequestBody
        
        ''' <summary>
        ''' EmitDefaultValue false means a login left as Nothing is omitted from the message
        ''' entirely instead of being sent as a nil element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
        ''' <summary>
        ''' An empty string is still written, because only Nothing counts as the default for a
        ''' String.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Tipologia As String
        
        ''' <summary>
        ''' Without EmitDefaultValue false this Integer is always serialized, so an unset IDRifer
        ''' goes out as 0 rather than being left out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public IDRifer As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CodCli As String
        
        ''' <summary>
        ''' Date is a value type that is always emitted, so an unassigned DaData or AData is sent as
        ''' Date.MinValue.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
        Public DaData As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
        Public AData As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
        Public AnchePagate As Boolean
        
        ''' <summary>
        ''' Always emitted like the other value fields, so a MaxRows that was never set is sent as
        ''' 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public MaxRows As Integer
        
        ''' <summary>
        ''' Leaves the references Nothing, the Integer fields 0, the Boolean False and the dates at
        ''' Date.MinValue.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments map one to one onto the fields; the parameters shadow the field names, which
        ''' is why each assignment needs Me.
        ''' </summary>
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Tipologia As String, ByVal IDRifer As Integer, ByVal CodCli As String, ByVal DaData As Date, ByVal AData As Date, ByVal AnchePagate As Boolean, ByVal MaxRows As Integer)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.Tipologia = Tipologia
            Me.IDRifer = IDRifer
            Me.CodCli = CodCli
            Me.DaData = DaData
            Me.AData = AData
            Me.AnchePagate = AnchePagate
            Me.MaxRows = MaxRows
        End Sub
    End Class
    
    '''<summary>
    '''Container for the parameters to the WWW_GetPrice operation.
    '''</summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class WWW_GetPriceRequestBody
        
        ''' <summary>
        ''' Every field of this body is a reference with EmitDefaultValue false, so any field left
        ''' Nothing is simply absent from the request.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CodCli As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public CodArt As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Variante As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the four arguments as given, with no checks, so Nothing arguments produce the
        ''' omitted elements described above.
        ''' </summary>
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal CodCli As String, ByVal CodArt As String, ByVal Variante As String)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.CodCli = CodCli
            Me.CodArt = CodArt
            Me.Variante = Variante
        End Sub
    End Class
    
    '''<summary>
    '''Container for the parameters to the Utl_Users_GetUserCodeFromEmail operation.
    '''</summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class Utl_Users_GetUserCodeFromEmailRequestBody
        
        ''' <summary>
        ''' As in the price body, all four strings are left out of the message whenever they are
        ''' Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iDBName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public iPath As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SendTo As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public iculture As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies each argument straight into its field without validation.
        ''' </summary>
        Public Sub New(ByVal iDBName As String, ByVal iPath As String, ByVal SendTo As String, ByVal iculture As String)
            MyBase.New
            Me.iDBName = iDBName
            Me.iPath = iPath
            Me.SendTo = SendTo
            Me.iculture = iculture
        End Sub
    End Class
End Namespace
