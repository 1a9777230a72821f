Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.Serialization

Namespace ServiceReference1
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_UploadDatabase_UploadBlockRequestBody
        
        ''' <summary>
        ''' Order 0 puts login data first in the body; with EmitDefaultValue false a Nothing value
        ''' is dropped from the XML instead of being sent as nil.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public AziendaName As String
        
        ''' <summary>
        ''' With no EmitDefaultValue setting, index is always serialized, including the value 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public index As Integer
        
        ''' <summary>
        ''' Omitted only when Nothing; an empty array is not the default value, so it is still
        ''' emitted as an empty element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public block() As Byte
        
        ''' <summary>
        ''' Leaves every field at its type default (Nothing, 0 or False) for the serializer or
        ''' caller to fill in.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Me. is required on each assignment because the parameters share the field names and
        ''' shadow them.
        ''' </summary>
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal AziendaName As String, ByVal index As Integer, ByVal block() As Byte)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.AziendaName = AziendaName
            Me.index = index
            Me.block = block
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_EsportXMLRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public NomeClasse As String
        
        ''' <summary>
        ''' Date is a value type, so FromDate is always written; a field never assigned goes out as
        ''' DateTime.MinValue.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public FromDate As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public bZip As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal NomeClasse As String, ByVal FromDate As Date, ByVal bZip As Boolean)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.NomeClasse = NomeClasse
            Me.FromDate = FromDate
            Me.bZip = bZip
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_ImportXMLRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public NomeClasse As String
        
        ''' <summary>
        ''' As with block, Buffer is left out when Nothing but sent when it is an empty array.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Buffer() As Byte
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public bZip As Boolean
        
        ''' <summary>
        ''' Both Boolean flags are serialized even when False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
        Public SaltaControlliValidazione As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal NomeClasse As String, ByVal Buffer() As Byte, ByVal bZip As Boolean, ByVal SaltaControlliValidazione As Boolean)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.NomeClasse = NomeClasse
            Me.Buffer = Buffer
            Me.bZip = bZip
            Me.SaltaControlliValidazione = SaltaControlliValidazione
        End Sub
    End Class
    
End Namespace
