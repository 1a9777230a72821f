' Defines the request bodies a service client sends, one class per operation, each holding that
' operation's parameters as public fields marked for data contract serialization. A caller fills a
' body either with the parameterless constructor and field assignments, or with the full
' constructor, which copies every argument into the field of the same name. The serializer then
' writes the fields in the sequence set by each Order value. Reference-typed fields are left out
' of the message when Nothing, while Boolean, Date, Double and Integer fields are always written.
' No class shares state with another or checks its inputs.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.Serialization

Namespace ServiceReference1
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Partial Public Class Maga_WriteRequestBody
        
        ''' <summary>
        ''' EmitDefaultValue false means a Nothing login reference is dropped from the message
        ''' rather than sent as an explicit nil element, and Order zero makes it the first element
        ''' written.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
        ''' <summary>
        ''' Also omitted when Nothing, so a body without ClsIn goes out with only the login and the
        ''' two flags.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public ClsIn As ClsB_Base.ServiceReference1.ServiceClsMaga
        
        ''' <summary>
        ''' No EmitDefaultValue setting here, so False is serialized like True and the service
        ''' always receives an explicit value for this flag.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public SaveDetails As Boolean
        
        ''' <summary>
        ''' Written even when False, as the element after SaveDetails, because its Order is 3.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public SavePrices As Boolean
        
        ''' <summary>
        ''' Lets callers build the body one field at a time. Unset references stay Nothing and are
        ''' skipped on the wire, while unset flags stay False and are still sent.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Me. is required on each assignment because every parameter shadows the field of the same
        ''' name; without it the parameter would be assigned to itself and the field would stay at
        ''' its default.
        ''' </summary>
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal ClsIn As ClsB_Base.ServiceReference1.ServiceClsMaga, ByVal SaveDetails As Boolean, ByVal SavePrices As Boolean)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.ClsIn = ClsIn
            Me.SaveDetails = SaveDetails
            Me.SavePrices = SavePrices
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Partial Public Class Maga_UpdateRequestBody
        
        ''' <summary>
        ''' Same login handling as in Maga_WriteRequestBody: absent from the message when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
        ''' <summary>
        ''' A Nothing Codice is left out entirely, so the service sees the element as missing rather
        ''' than present with no text.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Codice As String
        
        ''' <summary>
        ''' Always serialized, so a caller that never sets it still sends False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public SaveDetails As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public SavePrices As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The argument order matches the Order values 0 to 3, so the constructor's signature lists
        ''' the fields in the order they appear on the wire.
        ''' </summary>
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal Codice As String, ByVal SaveDetails As Boolean, ByVal SavePrices As Boolean)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.Codice = Codice
            Me.SaveDetails = SaveDetails
            Me.SavePrices = SavePrices
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Partial Public Class WWWClienti_ReadRequestBody
        
        ''' <summary>
        ''' All four string fields in this body skip emission when Nothing, so any subset of them
        ''' can be absent from the message.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iDBName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public iPath As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public iCulture As String
        
        ''' <summary>
        ''' Written last because its Order is 3, after the three connection strings that come before
        ''' it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Codice As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies the four strings unchanged. Nothing here trims, checks or replaces a Nothing
        ''' value, so a missing argument simply becomes an omitted element.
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
    Partial Public Class WWWClienti_WriteRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iDBName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public iPath As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public iCulture As String
        
        ''' <summary>
        ''' A Nothing ClsIn is dropped from the message, leaving only whichever of the three strings
        ''' are set.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public ClsIn As ClsB_Base.ServiceReference1.ServiceClsAnag
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Each Me. assignment targets the field because the parameter of the same name would
        ''' otherwise shadow it.
        ''' </summary>
        Public Sub New(ByVal iDBName As String, ByVal iPath As String, ByVal iCulture As String, ByVal ClsIn As ClsB_Base.ServiceReference1.ServiceClsAnag)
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
    Partial Public Class WWWECOMMERCE_InsertRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
        ''' <summary>
        ''' Date is a value type without EmitDefaultValue false, so it is always written. A body
        ''' built with the parameterless constructor that never sets DataDoc sends Date.MinValue.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public DataDoc As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public CodCli As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CodPagam As String
        
        ''' <summary>
        ''' Omitted when Nothing, like CodCli and CodPagam. Its contents are passed through as one
        ''' opaque string.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Righe As String
        
        ''' <summary>
        ''' The four charge fields are always serialized. For example, setting only SpTrasp to 12.5
        ''' after the parameterless constructor still sends SpImb, SpIncasso and SpMontaggio as 0.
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
        ''' The nine arguments follow the Order sequence 0 to 8, so the constructor's parameter
        ''' order is the same as the element order in the message.
        ''' </summary>
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal DataDoc As Date, ByVal CodCli As String, ByVal CodPagam As String, ByVal Righe As String, ByVal SpTrasp As Double, ByVal SpImb As Double, ByVal SpIncasso As Double, ByVal SpMontaggio As Double)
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
    Partial Public Class Ordi_GetElencoRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CodCli As String
        
        ''' <summary>
        ''' Both date bounds are always written, so an unset DaData or AData goes out as
        ''' Date.MinValue rather than being left out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public DaData As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public AData As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CodAge As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Tipologia As String
        
        ''' <summary>
        ''' Omitted when Nothing. The string is sent exactly as the caller supplied it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public AltriFiltri As String
        
        ''' <summary>
        ''' This flag and AncheECommerce are always sent, so False reaches the service explicitly
        ''' instead of being implied by absence.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public SoloNonEvasi As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
        Public AncheECommerce As Boolean
        
        ''' <summary>
        ''' An Integer is always serialized, so a MaxRows of 0 is sent as 0. How the service reads
        ''' that value is not decided here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=9)>  _
        Public MaxRows As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies all ten arguments as given. Nothing checks that DaData is not later than AData,
        ''' or that MaxRows is positive.
        ''' </summary>
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal CodCli As String, ByVal DaData As Date, ByVal AData As Date, ByVal CodAge As String, ByVal Tipologia As String, ByVal AltriFiltri As String, ByVal SoloNonEvasi As Boolean, ByVal AncheECommerce As Boolean, ByVal MaxRows As Integer)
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
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Partial Public Class OrdC_GetListDataSetStringRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As ClsB_Base.ServiceReference1.LoginData
        
        ''' <summary>
        ''' A Nothing whereClause is left out of the message. Any other value is passed through
        ''' unchanged as a single string.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public whereClause As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public AncheECommerce As Boolean
        
        ''' <summary>
        ''' Always written, like the MaxRows field of Ordi_GetElencoRequestBody, so leaving it unset
        ''' sends 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public MaxRows As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Fills the four fields in the same order as their Order values. This is the only way,
        ''' besides direct field assignment, to populate this body.
        ''' </summary>
        Public Sub New(ByVal iLoginData As ClsB_Base.ServiceReference1.LoginData, ByVal whereClause As String, ByVal AncheECommerce As Boolean, ByVal MaxRows As Integer)
            MyBase.New
            Me.iLoginData = iLoginData
            Me.whereClause = whereClause
            Me.AncheECommerce = AncheECommerce
            Me.MaxRows = MaxRows
        End Sub
    End Class
End Namespace
