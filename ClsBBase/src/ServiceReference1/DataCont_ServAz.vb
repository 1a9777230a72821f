' Defines the data shapes the data contract serializer reads and writes for a service: four
' contract classes with change notification and extension data, and two request-body classes for
' two operations. In the four contract classes, each setter compares the new value with the stored
' one and only on a change stores it and calls RaisePropertyChanged with the property's name.
' Strings, byte arrays and StrTest2 are compared by reference; Long, Date and Integer are compared
' with Equals. The DataMember settings Order and IsRequired fix the element sequence and which
' members must be present on input, and EmitDefaultValue false leaves a Nothing member out of the
' output. StrTest nests a StrTest2 through st4, while the request bodies are plain public fields
' filled by their constructors.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' GEA_RiferimentoDDT holds two optional strings and two required value members; because Num
    ''' and Data are marked IsRequired, deserializing a payload that lacks either one fails instead
    ''' of leaving zero or the default Date in place.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GEA_RiferimentoDDT", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class GEA_RiferimentoDDT
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Receives elements from incoming data that match no member here, so they are kept and
        ''' written back out when the same object is serialized again; NonSerialized excludes it
        ''' from classic Serializable runtime serialization.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets Serializable-style deserialization accept a stream that lacks this
        ''' field; Num and Data below carry no such mark.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TipoField As String
        
        Private NumField As Long
        
        Private DataField As Date
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TipoBolExtField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' With no Order set, Tipo is written before the ordered members Num (1), Data (2) and
        ''' TipoBolExt (3); when it is Nothing, EmitDefaultValue false leaves it out entirely.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Tipo() As String
            Get
                Return Me.TipoField
            End Get
            Set
                ' ReferenceEquals tests identity, not content: assigning a different String
                ' instance with the same text still counts as a change and raises PropertyChanged,
                ' while assigning Nothing when already Nothing raises nothing.
                If (Object.ReferenceEquals(Me.TipoField, value) <> true) Then
                    Me.TipoField = value
                    Me.RaisePropertyChanged("Tipo")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
        Public Property Num() As Long
            Get
                Return Me.NumField
            End Get
            Set
                ' Long.Equals compares values, so setting Num to 42 when it already holds 42
                ' stores nothing and raises no event.
                If (Me.NumField.Equals(value) <> true) Then
                    Me.NumField = value
                    Me.RaisePropertyChanged("Num")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)>  _
        Public Property Data() As Date
            Get
                Return Me.DataField
            End Get
            Set
                ' Date.Equals compares ticks only, so assigning a date with the same ticks but a
                ' different Kind is treated as unchanged and the stored Kind stays as it was.
                If (Me.DataField.Equals(value) <> true) Then
                    Me.DataField = value
                    Me.RaisePropertyChanged("Data")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order 3 places TipoBolExt after Data on the wire; it is optional and omitted when
        ''' Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property TipoBolExt() As String
            Get
                Return Me.TipoBolExtField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TipoBolExtField, value) <> true) Then
                    Me.TipoBolExtField = value
                    Me.RaisePropertyChanged("TipoBolExt")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Raised by each setter only after the field has been updated, so handlers reading the
        ''' property see the new value.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Copies the event's delegate into a local before the Nothing test, so a handler removed
        ''' on another thread between the test and the call cannot cause invocation of Nothing; with
        ''' no subscribers the call does nothing.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    ''' <summary>
    ''' ServiceByte pairs a byte payload with a message string; both members are optional and
    ''' dropped from output when Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ServiceByte", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class ServiceByte
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ValueField() As Byte
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReturnMessageField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Value has no Order, so it precedes ReturnMessage (Order 1); the setter compares array
        ''' references, so writing bytes into the current array never raises an event, while
        ''' assigning a new array with identical contents does.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Value() As Byte()
            Get
                Return Me.ValueField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ValueField, value) <> true) Then
                    Me.ValueField = value
                    Me.RaisePropertyChanged("Value")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property ReturnMessage() As String
            Get
                Return Me.ReturnMessageField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ReturnMessageField, value) <> true) Then
                    Me.ReturnMessageField = value
                    Me.RaisePropertyChanged("ReturnMessage")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Same copy-then-invoke pattern as in GEA_RiferimentoDDT; the Value and ReturnMessage
        ''' setters call it only after storing a changed value.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    ''' <summary>
    ''' StrTest has two required Integer members (st3, st5) and three optional reference members;
    ''' none sets Order, so the serializer writes them alphabetically as st1, st2, st3, st4, st5.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="StrTest", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class StrTest
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private st1Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private st2Field As String
        
        Private st3Field As Integer
        
        ''' <summary>
        ''' Holds a nested StrTest2 as given, by reference; changes made inside that object raise
        ''' only its own PropertyChanged, never StrTest's.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private st4Field As StrTest2
        
        Private st5Field As Integer
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property st1() As String
            Get
                Return Me.st1Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.st1Field, value) <> true) Then
                    Me.st1Field = value
                    Me.RaisePropertyChanged("st1")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property st2() As String
            Get
                Return Me.st2Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.st2Field, value) <> true) Then
                    Me.st2Field = value
                    Me.RaisePropertyChanged("st2")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired without EmitDefaultValue false means st3 is always written, including when it
        ''' is 0, and must be present when reading.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property st3() As Integer
            Get
                Return Me.st3Field
            End Get
            Set
                If (Me.st3Field.Equals(value) <> true) Then
                    Me.st3Field = value
                    Me.RaisePropertyChanged("st3")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property st4() As StrTest2
            Get
                Return Me.st4Field
            End Get
            Set
                ' Only replacing the nested StrTest2 with a different instance, or Nothing, counts
                ' as a change here; editing its st1 or st2 does not.
                If (Object.ReferenceEquals(Me.st4Field, value) <> true) Then
                    Me.st4Field = value
                    Me.RaisePropertyChanged("st4")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' st5 follows the same rule as st3: always emitted, even as 0, and required on input.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property st5() As Integer
            Get
                Return Me.st5Field
            End Get
            Set
                If (Me.st5Field.Equals(value) <> true) Then
                    Me.st5Field = value
                    Me.RaisePropertyChanged("st5")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Same copy-then-invoke pattern as in GEA_RiferimentoDDT; a property name passed here
        ''' matches a property of this class only because each setter supplies its own name.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    ''' <summary>
    ''' StrTest2 has member names identical to StrTest's st1 and st2 but is a separate contract
    ''' named StrTest2, so the two types are not interchangeable on the wire.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="StrTest2", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class StrTest2
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private st1Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private st2Field As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property st1() As String
            Get
                Return Me.st1Field
            End Get
            Set
                ' Reference comparison, so a distinct but equal string still raises
                ' PropertyChanged for st1.
                If (Object.ReferenceEquals(Me.st1Field, value) <> true) Then
                    Me.st1Field = value
                    Me.RaisePropertyChanged("st1")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property st2() As String
            Get
                Return Me.st2Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.st2Field, value) <> true) Then
                    Me.st2Field = value
                    Me.RaisePropertyChanged("st2")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Same copy-then-invoke pattern as in GEA_RiferimentoDDT, called only by this class's two
        ''' setters.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    ''' <summary>
    ''' Request body for one operation: public fields with no change notification and no extension
    ''' data, hidden from default editor completion by EditorBrowsable Advanced; Orders 0 to 14 fix
    ''' the element sequence on the wire.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN_VerifyPREMIUMLicRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSoc As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Indi As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Com As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public PIVA As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Settore As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Tel As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public Fax As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public Email As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public Web As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public Version As String
        
        ''' <summary>
        ''' DataDir is the one member without EmitDefaultValue false; as a Date it can never be
        ''' Nothing, so it is always written, even when left at the default Date value.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
        Public DataDir As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public CodID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=12)>  _
        Public PremiumKEY As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=13)>  _
        Public Utente As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=14)>  _
        Public CAMPO_LIBERO As String
        
        ''' <summary>
        ''' Leaves every String field as Nothing, so all of them are omitted on serialization, and
        ''' DataDir at the default Date, which is still sent.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies each argument into the field of the same name; the parameters follow the Order
        ''' values 0 to 14, and since fourteen of them are String, swapping two compiles without
        ''' error but sends each value under the other element's name.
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
            Me.DataDir = DataDir
            Me.CodID = CodID
            Me.PremiumKEY = PremiumKEY
            Me.Utente = Utente
            Me.CAMPO_LIBERO = CAMPO_LIBERO
        End Sub
    End Class
    
    ''' <summary>
    ''' Request body for a second operation: six String fields with Orders 0 to 5, each omitted from
    ''' the message when Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_GetPPKRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSocInput As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public MotivoGetPPK As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public FunzioneInput As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CAMPO_LIBERO As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CTRLVersion As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public CtrlKeyX6 As String
        
        ''' <summary>
        ''' Leaves all six fields as Nothing, which serializes to a body with no child elements.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assigns each argument to its same-named field in Order sequence; all six parameters are
        ''' String, so the compiler cannot catch arguments passed in the wrong position.
        ''' </summary>
        Public Sub New(ByVal RagSocInput As String, ByVal MotivoGetPPK As String, ByVal FunzioneInput As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String)
            MyBase.New
            Me.RagSocInput = RagSocInput
            Me.MotivoGetPPK = MotivoGetPPK
            Me.FunzioneInput = FunzioneInput
            Me.CAMPO_LIBERO = CAMPO_LIBERO
            Me.CTRLVersion = CTRLVersion
            Me.CtrlKeyX6 = CtrlKeyX6
        End Sub
    End Class
End Namespace
