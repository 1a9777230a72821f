' Defines the request-body data contracts that the service client serializes for five operations.
' Each class is a plain field bag with an XML namespace, and its DataMember Order values fix the
' element sequence on the wire. Reference fields are marked EmitDefaultValue false, so they are
' dropped from the message when Nothing. Value-type fields lack that flag, so they are always
' written, even at their defaults. Each class has an empty constructor and a full constructor that
' copies every argument into the field of the same name.
Namespace ServiceReference1
    
    ''' <summary>
    ''' The DataContract namespace applies to every member element, so it has to match the namespace
    ''' the service expects for these bodies.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Scad_GetElencoRequestBody
        
        ''' <summary>
        ''' When iLoginData is Nothing the element is left out entirely rather than sent as nil, so
        ''' the service sees it as absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Tipologia As String
        
        ''' <summary>
        ''' IDRifer has no EmitDefaultValue flag, so a value of 0 is still serialized as an element
        ''' holding 0 and never omitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public IDRifer As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CodCli As String
        
        ''' <summary>
        ''' DaData and AData are always emitted. If a caller leaves them unset they carry
        ''' Date.MinValue, which the service receives as a real date, not as a missing one.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
        Public DaData As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
        Public AData As Date
        
        ''' <summary>
        ''' AnchePagate is always written, so False is sent explicitly rather than dropped.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
        Public AnchePagate As Boolean
        
        ''' <summary>
        ''' MaxRows is always serialized, so a value of 0 is transmitted as 0. Any meaning the
        ''' service gives to 0 is decided on its side.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public MaxRows As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The parameters follow the same sequence as the Order values 0 to 7. Swapping two
        ''' arguments of the same type, such as DaData and AData, compiles silently but sends the
        ''' values in each other's elements.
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
    
    ''' <summary>
    ''' All four members are reference types with EmitDefaultValue false, so a body built with the
    ''' empty constructor serializes with no child elements.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WWW_GetPriceRequestBody
        
        ''' <summary>
        ''' Order 0 places the login data first, ahead of CodCli, CodArt and Variante.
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
        ''' CodCli, CodArt and Variante are all strings, so positional mix-ups are not caught by the
        ''' compiler. Passing Nothing for Variante omits that element.
        ''' </summary>
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal CodCli As String, ByVal CodArt As String, ByVal Variante As String)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.CodCli = CodCli
            Me.CodArt = CodArt
            Me.Variante = Variante
        End Sub
    End Class
    
    ''' <summary>
    ''' This body carries no LoginData. It sends iDBName and iPath as plain strings instead, in
    ''' front of SendTo and iculture.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Utl_Users_GetUserCodeFromEmailRequestBody
        
        ''' <summary>
        ''' Each string here is dropped from the message when Nothing, so an unset iDBName reaches
        ''' the service as a missing element.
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
        
        Public Sub New(ByVal iDBName As String, ByVal iPath As String, ByVal SendTo As String, ByVal iculture As String)
            MyBase.New
            Me.iDBName = iDBName
            Me.iPath = iPath
            Me.SendTo = SendTo
            Me.iculture = iculture
        End Sub
    End Class
    
    ''' <summary>
    ''' The members, order and constructor here match the GetUserCodeFromEmail body exactly. Even
    ''' so, the two are separate types, so each operation serializes under its own contract name.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Utl_Users_RequestPasswordRequestBody
        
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
        
        Public Sub New(ByVal iDBName As String, ByVal iPath As String, ByVal SendTo As String, ByVal iculture As String)
            MyBase.New
            Me.iDBName = iDBName
            Me.iPath = iPath
            Me.SendTo = SendTo
            Me.iculture = iculture
        End Sub
    End Class
    
    ''' <summary>
    ''' This body pairs the login data with three strings. Those strings name a table and two of its
    ''' fields for the service to read.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GetTabellaRequestBody
        
        ''' <summary>
        ''' The login data is serialized first, at Order 0, and is omitted when Nothing, just as in
        ''' the other bodies.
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
        
        ''' <summary>
        ''' NomeTabella, CampoCodice and CampoDescrizione are assigned in the order of their Order
        ''' values 1 to 3. Any Nothing argument leaves its element out of the request.
        ''' </summary>
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal NomeTabella As String, ByVal CampoCodice As String, ByVal CampoDescrizione As String)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.NomeTabella = NomeTabella
            Me.CampoCodice = CampoCodice
            Me.CampoDescrizione = CampoDescrizione
        End Sub
    End Class
End Namespace
