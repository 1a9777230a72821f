' Defines two serializable request bodies: one carries login data with a file's bytes and its
' target sub-path and name, the other carries login data with one numbered byte block and a name.
' Each class is filled either field by field after the empty constructor or all at once by the
' four-argument one, then serialized with its members in the order given by each Order value.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Runtime.Serialization
Imports System.ServiceModel


Namespace ServiceReference1
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class UTL_UploadFileRequestBody
        
        ''' <summary>
        ''' Order values fix the element sequence in the serialized message, so changing them
        ''' changes the wire format. With EmitDefaultValue false, a member left Nothing is left out
        ''' of the message rather than written as empty.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Stream() As Byte
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SubPath As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public FileName As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal iLoginData As LoginData, ByVal Stream() As Byte, ByVal SubPath As String, ByVal FileName As String)
            MyBase.New
            Me.iLoginData = iLoginData
            ' The array reference is stored as passed, not copied, so later changes to the
            ' caller's array show up here until the body is serialized.
            Me.Stream = Stream
            Me.SubPath = SubPath
            Me.FileName = FileName
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class UTL_UploadDatabase_UploadBlockRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public AziendaName As String
        
        ''' <summary>
        ''' Unlike every other member here, index has no EmitDefaultValue setting, so it is always
        ''' written, including when it is 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public index As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public block() As Byte
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal iLoginData As LoginData, ByVal AziendaName As String, ByVal index As Integer, ByVal block() As Byte)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.AziendaName = AziendaName
            Me.index = index
            Me.block = block
        End Sub
    End Class
End Namespace
