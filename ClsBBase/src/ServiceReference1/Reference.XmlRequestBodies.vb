' Defines three message bodies that a service client serializes with the data-contract serializer
' into the namespace declared on each class. Each body pairs a parameterless constructor with one
' that fills every field. The Order values fix the sequence of elements on the wire. Reference
' members marked EmitDefaultValue false are left out when Nothing. Date and Boolean members are
' always written.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class UTL_EsportXMLRequestBody
        
        ''' <summary>
        ''' Elements go out as iLoginData, NomeClasse, FromDate and then bZip. If iLoginData is
        ''' Nothing, its element is omitted entirely rather than sent as nil.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public NomeClasse As String
        
        ''' <summary>
        ''' FromDate has no EmitDefaultValue setting, so it is always serialized, even when left at
        ''' the default Date value.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public FromDate As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public bZip As Boolean
        
        ''' <summary>
        ''' This constructor leaves every member at its default, so the reference members are
        ''' Nothing and will be dropped from the message unless set.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Each argument is copied into the field of the same name without any checks.
        ''' </summary>
        Public Sub New(ByVal iLoginData As LoginData, ByVal NomeClasse As String, ByVal FromDate As Date, ByVal bZip As Boolean)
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
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class UTL_ImportXMLRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public NomeClasse As String
        
        ''' <summary>
        ''' Buffer goes out as a single base64 element. An empty array is still written, because
        ''' only Nothing counts as the default here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Buffer() As Byte
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public bZip As Boolean
        
        ''' <summary>
        ''' SaltaControlliValidazione is the fifth element, after bZip, and as a Boolean it is sent
        ''' even when False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
        Public SaltaControlliValidazione As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The argument order matches the wire order, so a call reads in the same sequence as the
        ''' serialized body.
        ''' </summary>
        Public Sub New(ByVal iLoginData As LoginData, ByVal NomeClasse As String, ByVal Buffer() As Byte, ByVal bZip As Boolean, ByVal SaltaControlliValidazione As Boolean)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.NomeClasse = NomeClasse
            Me.Buffer = Buffer
            Me.bZip = bZip
            Me.SaltaControlliValidazione = SaltaControlliValidazione
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class HelloWorldRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public messaggio As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public stInput As StrTest
        
        ''' <summary>
        ''' Of the four members only dt is guaranteed to appear in the message. messaggio, stInput
        ''' and pippo disappear when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public dt As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public pippo As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Passing Nothing for stInput or pippo produces a body without those elements.
        ''' </summary>
        Public Sub New(ByVal messaggio As String, ByVal stInput As StrTest, ByVal dt As Date, ByVal pippo As String)
            MyBase.New
            Me.messaggio = messaggio
            Me.stInput = stInput
            Me.dt = dt
            Me.pippo = pippo
        End Sub
    End Class
End Namespace
