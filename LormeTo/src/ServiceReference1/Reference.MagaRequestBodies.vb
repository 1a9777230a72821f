' Defines two serializable request bodies for a WCF client: one carries list filters and one
' carries a single-item read. Each class is only public fields with no logic. Callers either set
' the fields after the parameterless constructor or pass every value to the full constructor, and
' the serializer writes the fields in their Order values.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' The contract name and namespace, not the class name, fix the XML element the service
    ''' expects. Renaming the class is harmless, but changing these attribute values breaks the wire
    ''' format.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Maga_GetElencoArticoliRequestBody", [Namespace]:="http://tempuri.org/")>  _
    Public Class Maga_GetElencoArticoliRequestBody
        
        ''' <summary>
        ''' EmitDefaultValue false means a Nothing value here is left out of the message rather than
        ''' sent empty. The same holds for each string field below.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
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
        ''' The value-type members from Order 7 on have no EmitDefaultValue setting, so they are
        ''' always sent. An unset MaxRows goes out as 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public GetDaDataOrdini As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
        Public MaxRows As Integer
        
        ''' <summary>
        ''' Lets callers build the body field by field, with every field starting at Nothing or 0.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies each argument into the field of the same name without checks, so Nothing strings
        ''' pass through and are then omitted on serialization.
        ''' </summary>
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal TipoElenco As String, ByVal Codice As String, ByVal Descrizione As String, ByVal Famiglia As String, ByVal Categoria As String, ByVal CodCli As String, ByVal GetDaDataOrdini As Date, ByVal MaxRows As Integer)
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
    
    ''' <summary>
    ''' Follows the same pattern: a Nothing login object or Codice is omitted from the message,
    ''' while the three Boolean flags follow in fixed order.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Maga_ReadRequestBody", [Namespace]:="http://tempuri.org/")>  _
    Public Class Maga_ReadRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Codice As String
        
        ''' <summary>
        ''' The Boolean flags are sent even when False, so the service always receives an explicit
        ''' value for each one.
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
        ''' Me qualifies each field because the parameters share their names.
        ''' </summary>
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Codice As String, ByVal LoadDetails As Boolean, ByVal LoadPrices As Boolean, ByVal LoadGiacenzeValore As Boolean)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.Codice = Codice
            Me.LoadDetails = LoadDetails
            Me.LoadPrices = LoadPrices
            Me.LoadGiacenzeValore = LoadGiacenzeValore
        End Sub
    End Class
    
End Namespace
