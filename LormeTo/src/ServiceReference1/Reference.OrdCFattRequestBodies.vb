' Defines three message bodies that each carry a login object and the parameters of one service
' operation through WCF data-contract serialization, all in the same contract namespace. On each
' field, the Order value fixes where its element sits in the serialized body. Reference-type
' fields marked EmitDefaultValue false are left out when Nothing, while value-type fields are
' always written. Callers either pass every value to the full constructor or create an empty body
' with the parameterless one and set the public fields.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' Body for a print request. Its element order 0 to 3 is set by the Order values, so a new
    ''' member needs its own Order value, not just a place at the end of the class.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class OrdC_PrintRequestBody
        
        ''' <summary>
        ''' With EmitDefaultValue false, a Nothing iLoginData is left out of the message entirely
        ''' instead of being written as a nil element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As Global.ClsB_Base.ServiceReference1.LoginData
        
        ''' <summary>
        ''' NumInt, IsECommerce and SaveFileOnServer are value types without EmitDefaultValue false,
        ''' so they are always serialized, even when 0 or False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public NumInt As Long
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public IsECommerce As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public SaveFileOnServer As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies each argument into the field of the same name without checking it, so a Nothing
        ''' login is accepted here and only dropped at serialization.
        ''' </summary>
        Public Sub New(ByVal iLoginData As Global.ClsB_Base.ServiceReference1.LoginData, ByVal NumInt As Long, ByVal IsECommerce As Boolean, ByVal SaveFileOnServer As Boolean)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.NumInt = NumInt
            Me.IsECommerce = IsECommerce
            Me.SaveFileOnServer = SaveFileOnServer
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class Fatt_GetListDataSetStringRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As Global.ClsB_Base.ServiceReference1.LoginData
        
        ''' <summary>
        ''' When whereClause is Nothing it is left out of the message; any other text is passed
        ''' through as it is.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public whereClause As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public AncheScadenze As Boolean
        
        ''' <summary>
        ''' MaxRows is always sent, so an unset body sends 0 and the service decides what that
        ''' means.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public MaxRows As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal iLoginData As Global.ClsB_Base.ServiceReference1.LoginData, ByVal whereClause As String, ByVal AncheScadenze As Boolean, ByVal MaxRows As Integer)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.whereClause = whereClause
            Me.AncheScadenze = AncheScadenze
            Me.MaxRows = MaxRows
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class Fatt_GetElencoRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As Global.ClsB_Base.ServiceReference1.LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CodCli As String
        
        ''' <summary>
        ''' DaData and AData are Date value types, so they are always sent; a body that never sets
        ''' them sends the default Date value instead of leaving them out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public DaData As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public AData As Date
        
        ''' <summary>
        ''' CodAge, Tipologia and AltriFiltri, like CodCli, are left out of the message when
        ''' Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CodAge As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Tipologia As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public AltriFiltri As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public AncheScadenze As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
        Public MaxRows As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments are positional and follow Order 0 to 8; several neighbouring ones are String,
        ''' so swapping two of them still compiles and silently sends the wrong filter.
        ''' </summary>
        Public Sub New(ByVal iLoginData As Global.ClsB_Base.ServiceReference1.LoginData, ByVal CodCli As String, ByVal DaData As Date, ByVal AData As Date, ByVal CodAge As String, ByVal Tipologia As String, ByVal AltriFiltri As String, ByVal AncheScadenze As Boolean, ByVal MaxRows As Integer)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.CodCli = CodCli
            Me.DaData = DaData
            Me.AData = AData
            Me.CodAge = CodAge
            Me.Tipologia = Tipologia
            Me.AltriFiltri = AltriFiltri
            Me.AncheScadenze = AncheScadenze
            Me.MaxRows = MaxRows
        End Sub
    End Class
    
End Namespace
