' Defines the serialized bodies of two service requests: one carries the filter fields for a list
' call, and the other carries a code and three load flags for a read call. Each class is a data
' contract in the namespace set on its attribute. Its public fields are written in the sequence
' fixed by their Order values, not by declaration order. Callers either fill the fields after the
' parameterless constructor or set them all at once through the full constructor.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Partial Public Class Maga_GetElencoArticoliRequestBody
        
        ''' <summary>
        ''' EmitDefaultValue false means a login or string field that is Nothing is left out of the
        ''' serialized body entirely. The string fields below follow the same rule.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public TipoElenco As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Codice As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Descrizione As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Famiglia As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Categoria As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public CodCli As String
        
        ''' <summary>
        ''' This date has no EmitDefaultValue false, so it is always written. If it is left unset,
        ''' it goes out as Date.MinValue rather than being omitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public GetDaDataOrdini As Date
        
        ''' <summary>
        ''' This field is also always emitted, so leaving it unset sends 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
        Public MaxRows As Integer
        
        ''' <summary>
        ''' Leaves every field at its default: Nothing for the login and strings, Date.MinValue for
        ''' the date, and 0 for the row count.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assigns every field in one call. The parameters share the fields' names, so each
        ''' assignment is qualified with Me to reach the field.
        ''' </summary>
        Public Sub New(ByVal iLoginData As LoginData, ByVal TipoElenco As String, ByVal Codice As String, ByVal Descrizione As String, ByVal Famiglia As String, ByVal Categoria As String, ByVal CodCli As String, ByVal GetDaDataOrdini As Date, ByVal MaxRows As Integer)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.TipoElenco = TipoElenco
            Me.Codice = Codice
            Me.Descrizione = Descrizione
            Me.Famiglia = Famiglia
            Me.Categoria = Categoria
            Me.CodCli = CodCli
            Me.GetDaDataOrdini = GetDaDataOrdini
            Me.MaxRows = MaxRows
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Partial Public Class Maga_ReadRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Codice As String
        
        ''' <summary>
        ''' The three Boolean flags are always serialized, so a flag that was never set is sent
        ''' explicitly as False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public LoadDetails As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public LoadPrices As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
        Public LoadGiacenzeValore As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assigns all five fields in one call. Passing Nothing for the login or code drops that
        ''' element from the message.
        ''' </summary>
        Public Sub New(ByVal iLoginData As LoginData, ByVal Codice As String, ByVal LoadDetails As Boolean, ByVal LoadPrices As Boolean, ByVal LoadGiacenzeValore As Boolean)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.Codice = Codice
            Me.LoadDetails = LoadDetails
            Me.LoadPrices = LoadPrices
            Me.LoadGiacenzeValore = LoadGiacenzeValore
        End Sub
    End Class
    
End Namespace
