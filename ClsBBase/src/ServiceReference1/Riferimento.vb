' Defines four serializable request-body types that carry the parameters of service operations.
' Two take a database name, path and culture plus either a string key or a ServiceClsAnag object.
' The other two take a LoginData plus document or order-filter values. Each type has an empty
' constructor for filling fields one by one, and a constructor that copies every argument into the
' matching public field. The DataMember Order values fix the sequence of XML elements, so
' renumbering or reordering members changes the message shape the service receives.
Option Strict Off
Option Explicit On

Imports System.Runtime.Serialization

Namespace ServiceReference1
    
    ''' <summary>
    ''' DataContractSerializer matches elements by namespace and name. If this namespace differs
    ''' from the one the other side expects, members are not bound and stay at their defaults.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class WWWClienti_ReadRequestBody
        
        ''' <summary>
        ''' With EmitDefaultValue set to false, a string left as Nothing is omitted from the message
        ''' entirely instead of being sent as a nil element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iDBName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public iPath As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public iCulture As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Codice As String
        
        ''' <summary>
        ''' The empty constructor leaves every field at its default, so a body sent without
        ''' assignments carries no string elements at all.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments are stored as given, with no validation. Any argument passed as Nothing simply
        ''' drops its element from the message.
        ''' </summary>
        Public Sub New(ByVal iDBName As String, ByVal iPath As String, ByVal iCulture As String, ByVal Codice As String)
            MyBase.New
            Me.iDBName = iDBName
            Me.iPath = iPath
            Me.iCulture = iCulture
            Me.Codice = Codice
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class WWWClienti_WriteRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iDBName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public iPath As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public iCulture As String
        
        ''' <summary>
        ''' This member is a nested contract object. When it is Nothing it is skipped; otherwise its
        ''' own members are serialized inside this element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public ClsIn As ServiceClsAnag
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameters follow the same order as the DataMember Order values, so a positional call
        ''' lines up with the wire sequence.
        ''' </summary>
        Public Sub New(ByVal iDBName As String, ByVal iPath As String, ByVal iCulture As String, ByVal ClsIn As ServiceClsAnag)
            MyBase.New
            Me.iDBName = iDBName
            Me.iPath = iPath
            Me.iCulture = iCulture
            Me.ClsIn = ClsIn
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class WWWECOMMERCE_InsertRequestBody
        
        ''' <summary>
        ''' The login object is omitted when Nothing, like the string members; the scalar members
        ''' below are not.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        
        ''' <summary>
        ''' This member lacks EmitDefaultValue:=false, so it is always written. An unassigned Date
        ''' goes out as its type default rather than being left out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public DataDoc As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public CodCli As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CodPagam As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Righe As String
        
        ''' <summary>
        ''' The four charge members are always sent. An unset charge travels as 0, so the receiver
        ''' cannot tell an omitted charge from an explicit zero.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
        Public SpTrasp As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
        Public SpImb As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public SpIncasso As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
        Public SpMontaggio As Double
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Every argument, including the Double charges, is assigned directly. Passing 0 for a
        ''' charge produces the same message as never setting it.
        ''' </summary>
        Public Sub New(ByVal iLoginData As LoginData, ByVal DataDoc As Date, ByVal CodCli As String, ByVal CodPagam As String, ByVal Righe As String, ByVal SpTrasp As Double, ByVal SpImb As Double, ByVal SpIncasso As Double, ByVal SpMontaggio As Double)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.DataDoc = DataDoc
            Me.CodCli = CodCli
            Me.CodPagam = CodPagam
            Me.Righe = Righe
            Me.SpTrasp = SpTrasp
            Me.SpImb = SpImb
            Me.SpIncasso = SpIncasso
            Me.SpMontaggio = SpMontaggio
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class Ordi_GetElencoRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CodCli As String
        
        ''' <summary>
        ''' Both Date bounds are always emitted, so a caller that sets only one still sends the
        ''' other at its default value.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public DaData As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public AData As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CodAge As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Tipologia As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public AltriFiltri As String
        
        ''' <summary>
        ''' Boolean flags are always written. A flag never assigned is sent as False, not left out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public SoloNonEvasi As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
        Public AncheECommerce As Boolean
        
        ''' <summary>
        ''' MaxRows is always sent; an instance built with the empty constructor sends 0 here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=9)>  _
        Public MaxRows As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assignments mirror the member order, from the login data through to MaxRows, matching
        ''' Order 0 to 9.
        ''' </summary>
        Public Sub New(ByVal iLoginData As LoginData, ByVal CodCli As String, ByVal DaData As Date, ByVal AData As Date, ByVal CodAge As String, ByVal Tipologia As String, ByVal AltriFiltri As String, ByVal SoloNonEvasi As Boolean, ByVal AncheECommerce As Boolean, ByVal MaxRows As Integer)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.CodCli = CodCli
            Me.DaData = DaData
            Me.AData = AData
            Me.CodAge = CodAge
            Me.Tipologia = Tipologia
            Me.AltriFiltri = AltriFiltri
            Me.SoloNonEvasi = SoloNonEvasi
            Me.AncheECommerce = AncheECommerce
            Me.MaxRows = MaxRows
        End Sub
    End Class
End Namespace
