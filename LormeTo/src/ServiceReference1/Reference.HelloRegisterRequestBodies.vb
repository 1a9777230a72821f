' Holds the request bodies that a WCF client serializes for three service operations: HelloWorld,
' UTL_GN_Register and UTL_GN_VerifyPREMIUMLic. Each class is a data contract whose public fields
' become XML elements in the order given by their DataMember Order values. String fields are
' marked EmitDefaultValue:=false, so any left as Nothing are dropped from the message. The Date
' fields lack that flag, so they are always written. Each class is either filled field by field
' after the parameterless constructor or built in one call through the constructor whose
' parameters follow the same Order sequence.
Option Strict On
Option Explicit On

Imports System

Namespace ServiceReference1
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="HelloWorldRequestBody", [Namespace]:="http://tempuri.org/")>  _
    Public Class HelloWorldRequestBody
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public messaggio As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public stInput As ClsB_Base.ServiceReference1.StrTest
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public dt As Date
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public pippo As String
        
        ''' <summary>
        ''' Creates an empty body for callers that set the public fields afterwards; until they are
        ''' assigned, the strings are Nothing and are left out of the message, while dt stays at
        ''' Date.MinValue and is still written.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The parameters follow the wire order (Order 0 to 3), so a positional call such as New(m,
        ''' s, d, p) produces elements in the same sequence as the arguments.
        ''' </summary>
        Public Sub New(ByVal messaggio As String, ByVal stInput As ClsB_Base.ServiceReference1.StrTest, ByVal dt As Date, ByVal pippo As String)
            MyBase.New
            ' The Me qualifier is required because each parameter shadows the field of the same
            ' name; without it the value would be assigned back to the parameter and the field
            ' would stay at its default.
            Me.messaggio = messaggio
            Me.stInput = stInput
            ' dt is the only member serialized even at its default value, because its DataMember
            ' omits EmitDefaultValue:=false; an unset date still reaches the service as
            ' Date.MinValue.
            Me.dt = dt
            Me.pippo = pippo
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="UTL_GN_RegisterRequestBody", [Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN_RegisterRequestBody
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSoc As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Indi As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Com As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public PIVA As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Settore As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Tel As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public Fax As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public Email As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public Web As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public Version As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
        Public DataDir As Date
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public CIN As String
        
        ''' <summary>
        ''' Lets a caller build the registration body incrementally; any of the eleven string fields
        ''' never assigned stays Nothing and is omitted from the message, but DataDir is always
        ''' emitted.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The twelve parameters map one to one onto Order 0 to 11, so argument position equals
        ''' element position; swapping two string arguments is not caught by the compiler and
        ''' silently sends each value under the other element name.
        ''' </summary>
        Public Sub New(ByVal RagSoc As String, ByVal Indi As String, ByVal Com As String, ByVal PIVA As String, ByVal Settore As String, ByVal Tel As String, ByVal Fax As String, ByVal Email As String, ByVal Web As String, ByVal Version As String, ByVal DataDir As Date, ByVal CIN As String)
            MyBase.New
            Me.RagSoc = RagSoc
            Me.Indi = Indi
            Me.Com = Com
            Me.PIVA = PIVA
            Me.Settore = Settore
            Me.Tel = Tel
            Me.Fax = Fax
            Me.Email = Email
            Me.Web = Web
            Me.Version = Version
            ' DataDir is the only value-type member here and, with no EmitDefaultValue:=false, it
            ' is written at Order 10 even when left at Date.MinValue.
            Me.DataDir = DataDir
            ' CIN is the final element (Order 11) and is omitted entirely when Nothing is passed.
            Me.CIN = CIN
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="UTL_GN_VerifyPREMIUMLicRequestBody", [Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN_VerifyPREMIUMLicRequestBody
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSoc As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Indi As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Com As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public PIVA As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Settore As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Tel As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public Fax As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public Email As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public Web As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public Version As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
        Public DataDir As Date
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public CodID As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=12)>  _
        Public PremiumKEY As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=13)>  _
        Public Utente As String
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=14)>  _
        Public CAMPO_LIBERO As String
        
        ''' <summary>
        ''' Empty body for incremental filling; this contract shares its first eleven members (Order
        ''' 0 to 10) with UTL_GN_RegisterRequestBody, and from Order 11 onward it carries CodID,
        ''' PremiumKEY, Utente and CAMPO_LIBERO instead of CIN.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The fifteen parameters follow Order 0 to 14 exactly, so callers already building the
        ''' registration body can reuse its first eleven arguments in the same positions and then
        ''' append the four extra values.
        ''' </summary>
        Public Sub New(ByVal RagSoc As String, ByVal Indi As String, ByVal Com As String, ByVal PIVA As String, ByVal Settore As String, ByVal Tel As String, ByVal Fax As String, ByVal Email As String, ByVal Web As String, ByVal Version As String, ByVal DataDir As Date, ByVal CodID As String, ByVal PremiumKEY As String, ByVal Utente As String, ByVal CAMPO_LIBERO As String)
            MyBase.New
            Me.RagSoc = RagSoc
            Me.Indi = Indi
            Me.Com = Com
            Me.PIVA = PIVA
            Me.Settore = Settore
            Me.Tel = Tel
            Me.Fax = Fax
            Me.Email = Email
            Me.Web = Web
            Me.Version = Version
            ' As in the other bodies, DataDir is written at Order 10 regardless of its value,
            ' while the surrounding strings disappear from the message when Nothing.
            Me.DataDir = DataDir
            ' CodID takes Order 11, the slot that CIN occupies in the registration body, so the
            ' two contracts diverge from this element on.
            Me.CodID = CodID
            Me.PremiumKEY = PremiumKEY
            Me.Utente = Utente
            ' CAMPO_LIBERO closes the sequence at Order 14; like the other strings, passing
            ' Nothing omits the element rather than sending an empty one.
            Me.CAMPO_LIBERO = CAMPO_LIBERO
        End Sub
    End Class
    
End Namespace
