' Defines three data-contract classes, Global_DatiAnag, Global_ContiCorrente and GEA_Jolly, that
' carry flat sets of string values (plus one Long) through DataContractSerializer and through
' formatter-based serialization. Each property setter compares the new value with the stored one
' and, only when they differ, stores it and calls its class's RaisePropertyChanged, which fires
' the INotifyPropertyChanged event for any listeners. The DataMember attributes fix each element's
' name, whether it is written when unset, and its position on the wire. The ExtensionData property
' holds elements the contract does not declare, so a read followed by a write keeps them. The
' three classes share no state, and Option Strict and Option Explicit require declared variables
' and explicit narrowing conversions throughout.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' The DataContract name and namespace fix the XML element names, so renaming the .NET class
    ''' does not change the wire format. Serializable also allows formatter-based serialization,
    ''' which writes the private fields rather than the properties. DebuggerStepThrough makes the
    ''' debugger step over these members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Global_DatiAnag", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class Global_DatiAnag
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized keeps this holder out of formatter-based serialization. It stays Nothing
        ''' until DataContractSerializer reads elements it does not recognise and stores them here.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets formatter-based deserialization accept a stream that lacks this
        ''' field; the field is then left as Nothing instead of causing a failure. The same holds
        ''' for every string field below.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RagSocField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RagSoc2Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IndiField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Indi2Field As String
        
        ''' <summary>
        ''' This field has no OptionalField attribute, so a formatter stream without it fails to
        ''' deserialize. A new instance holds 0.
        ''' </summary>
        Private CAPField As Long
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ZipField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ComField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ProvField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NazField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TelefonoField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FaxField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CellField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EMailField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private WebField As String
        
        ''' <summary>
        ''' Browsable(false) hides this property from property grids. DataContractSerializer fills
        ''' it on read and writes its contents back on write. Setting it to Nothing drops any
        ''' preserved unknown elements from the next write.
        ''' </summary>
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
        ''' RagSoc and RagSoc2 have no Order, so the serializer writes them first, sorted by name,
        ''' before the ordered members. The resulting wire order is RagSoc, RagSoc2, Indi(2),
        ''' Indi2(3), CAP(4), Zip(5) and so on up to Web(13). EmitDefaultValue:=false means a
        ''' Nothing value is not written at all, and a missing element reads back as Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property RagSoc() As String
            Get
                Return Me.RagSocField
            End Get
            Set
                ' ReferenceEquals compares object identity, not text. Assigning a different String
                ' instance with the same characters still stores it and raises PropertyChanged.
                ' Assigning the same instance, or Nothing over Nothing, does nothing. Every string
                ' setter in this file follows this rule.
                If (Object.ReferenceEquals(Me.RagSocField, value) <> true) Then
                    Me.RagSocField = value
                    Me.RaisePropertyChanged("RagSoc")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property RagSoc2() As String
            Get
                Return Me.RagSoc2Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.RagSoc2Field, value) <> true) Then
                    Me.RagSoc2Field = value
                    Me.RaisePropertyChanged("RagSoc2")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order:=2 puts Indi directly after the two unordered members. Changing any Order value
        ''' changes the element sequence that other parties reading this contract expect.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property Indi() As String
            Get
                Return Me.IndiField
            End Get
            Set
                If (Object.ReferenceEquals(Me.IndiField, value) <> true) Then
                    Me.IndiField = value
                    Me.RaisePropertyChanged("Indi")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property Indi2() As String
            Get
                Return Me.Indi2Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.Indi2Field, value) <> true) Then
                    Me.Indi2Field = value
                    Me.RaisePropertyChanged("Indi2")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired:=true makes DataContractSerializer throw when the element is missing from
        ''' incoming data. Because EmitDefaultValue is left at its default, CAP is always written,
        ''' including when it is 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)>  _
        Public Property CAP() As Long
            Get
                Return Me.CAPField
            End Get
            Set
                ' A Long is compared by value here, unlike the string properties. Setting 0 on a
                ' fresh instance therefore raises no event, because the field already holds 0.
                If (Me.CAPField.Equals(value) <> true) Then
                    Me.CAPField = value
                    Me.RaisePropertyChanged("CAP")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Zip is a String that sits next to the Long CAP. Each one is set, serialized and notified
        ''' on its own, and nothing keeps the two in step.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Property Zip() As String
            Get
                Return Me.ZipField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ZipField, value) <> true) Then
                    Me.ZipField = value
                    Me.RaisePropertyChanged("Zip")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public Property Com() As String
            Get
                Return Me.ComField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ComField, value) <> true) Then
                    Me.ComField = value
                    Me.RaisePropertyChanged("Com")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public Property Prov() As String
            Get
                Return Me.ProvField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ProvField, value) <> true) Then
                    Me.ProvField = value
                    Me.RaisePropertyChanged("Prov")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public Property Naz() As String
            Get
                Return Me.NazField
            End Get
            Set
                If (Object.ReferenceEquals(Me.NazField, value) <> true) Then
                    Me.NazField = value
                    Me.RaisePropertyChanged("Naz")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public Property Telefono() As String
            Get
                Return Me.TelefonoField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TelefonoField, value) <> true) Then
                    Me.TelefonoField = value
                    Me.RaisePropertyChanged("Telefono")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public Property Fax() As String
            Get
                Return Me.FaxField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FaxField, value) <> true) Then
                    Me.FaxField = value
                    Me.RaisePropertyChanged("Fax")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public Property Cell() As String
            Get
                Return Me.CellField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CellField, value) <> true) Then
                    Me.CellField = value
                    Me.RaisePropertyChanged("Cell")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=12)>  _
        Public Property EMail() As String
            Get
                Return Me.EMailField
            End Get
            Set
                If (Object.ReferenceEquals(Me.EMailField, value) <> true) Then
                    Me.EMailField = value
                    Me.RaisePropertyChanged("EMail")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=13)>  _
        Public Property Web() As String
            Get
                Return Me.WebField
            End Get
            Set
                If (Object.ReferenceEquals(Me.WebField, value) <> true) Then
                    Me.WebField = value
                    Me.RaisePropertyChanged("Web")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Listeners attached here receive one notification per effective property change. The
        ''' event is never raised for ExtensionData, whose setter assigns directly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' In VB, RaiseEvent does nothing when no handler is attached. When handlers are attached,
        ''' they run synchronously on the caller's thread after the field has been updated, so a
        ''' handler that reads the property sees the new value. The name passed in must match the
        ''' property name exactly, or bindings keyed on that name will not refresh.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Global_ContiCorrente follows the same pattern as Global_DatiAnag: a data contract made only
    ''' of optional string members, with change notification on each setter.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Global_ContiCorrente", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class Global_ContiCorrente
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' None of this class's DataMembers sets IsRequired, so any subset of elements can be
        ''' missing on read; the missing ones stay Nothing. A fully empty instance serializes to an
        ''' element with no children.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private BancaField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SportelloField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IBANField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private BICField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AbiField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CabField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NumCCField As String
        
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
        ''' Banca and Sportello carry no Order, so they are written first in name order, Banca then
        ''' Sportello. After them come IBAN(2), BIC(3), Abi(4), Cab(5) and NumCC(6).
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Banca() As String
            Get
                Return Me.BancaField
            End Get
            Set
                If (Object.ReferenceEquals(Me.BancaField, value) <> true) Then
                    Me.BancaField = value
                    Me.RaisePropertyChanged("Banca")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Sportello() As String
            Get
                Return Me.SportelloField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SportelloField, value) <> true) Then
                    Me.SportelloField = value
                    Me.RaisePropertyChanged("Sportello")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IBAN is stored as received, with no format check. Whatever text the caller assigns, it
        ''' is written unchanged when it is not Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property IBAN() As String
            Get
                Return Me.IBANField
            End Get
            Set
                If (Object.ReferenceEquals(Me.IBANField, value) <> true) Then
                    Me.IBANField = value
                    Me.RaisePropertyChanged("IBAN")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property BIC() As String
            Get
                Return Me.BICField
            End Get
            Set
                If (Object.ReferenceEquals(Me.BICField, value) <> true) Then
                    Me.BICField = value
                    Me.RaisePropertyChanged("BIC")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Abi and Cab are independent strings next to IBAN. Setting one does not update or
        ''' validate the others.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property Abi() As String
            Get
                Return Me.AbiField
            End Get
            Set
                If (Object.ReferenceEquals(Me.AbiField, value) <> true) Then
                    Me.AbiField = value
                    Me.RaisePropertyChanged("Abi")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Property Cab() As String
            Get
                Return Me.CabField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CabField, value) <> true) Then
                    Me.CabField = value
                    Me.RaisePropertyChanged("Cab")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' NumCC has the highest Order in this class, so it is always the last element written.
        ''' Adding a member with Order above 6 places the new member after it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public Property NumCC() As String
            Get
                Return Me.NumCCField
            End Get
            Set
                If (Object.ReferenceEquals(Me.NumCCField, value) <> true) Then
                    Me.NumCCField = value
                    Me.RaisePropertyChanged("NumCC")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' This event works the same way as Global_DatiAnag's: it fires once per effective change,
        ''' and never for ExtensionData.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' RaisePropertyChanged is Protected, so a derived class can raise notifications for its
        ''' own properties through the same event.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' GEA_Jolly holds ten independent optional string slots named J1 through J10. Like the other
    ''' classes, it uses identity-based change checks and an ExtensionData holder for
    ''' round-tripping.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GEA_Jolly", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class GEA_Jolly
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' This holder works exactly like the other classes' holders: it is excluded from formatter
        ''' serialization and filled only by DataContractSerializer.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private J1Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private J2Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private J3Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private J4Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private J5Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private J6Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private J7Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private J8Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private J9Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private J10Field As String
        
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
        ''' J1 through J9 have no Order and are written first, sorted by name, and ordinal sorting
        ''' keeps them in the sequence J1, J2, ..., J9. Each is omitted when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property J1() As String
            Get
                Return Me.J1Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.J1Field, value) <> true) Then
                    Me.J1Field = value
                    Me.RaisePropertyChanged("J1")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property J2() As String
            Get
                Return Me.J2Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.J2Field, value) <> true) Then
                    Me.J2Field = value
                    Me.RaisePropertyChanged("J2")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property J3() As String
            Get
                Return Me.J3Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.J3Field, value) <> true) Then
                    Me.J3Field = value
                    Me.RaisePropertyChanged("J3")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property J4() As String
            Get
                Return Me.J4Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.J4Field, value) <> true) Then
                    Me.J4Field = value
                    Me.RaisePropertyChanged("J4")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property J5() As String
            Get
                Return Me.J5Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.J5Field, value) <> true) Then
                    Me.J5Field = value
                    Me.RaisePropertyChanged("J5")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property J6() As String
            Get
                Return Me.J6Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.J6Field, value) <> true) Then
                    Me.J6Field = value
                    Me.RaisePropertyChanged("J6")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property J7() As String
            Get
                Return Me.J7Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.J7Field, value) <> true) Then
                    Me.J7Field = value
                    Me.RaisePropertyChanged("J7")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property J8() As String
            Get
                Return Me.J8Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.J8Field, value) <> true) Then
                    Me.J8Field = value
                    Me.RaisePropertyChanged("J8")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property J9() As String
            Get
                Return Me.J9Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.J9Field, value) <> true) Then
                    Me.J9Field = value
                    Me.RaisePropertyChanged("J9")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order:=9 makes J10 the last element, after the nine unordered members. Without it, name
        ''' sorting would put J10 between J1 and J2, which would change the element sequence on the
        ''' wire.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public Property J10() As String
            Get
                Return Me.J10Field
            End Get
            Set
                ' J10 keeps the same identity-based check as the other slots. Reassigning the same
                ' instance raises no notification.
                If (Object.ReferenceEquals(Me.J10Field, value) <> true) Then
                    Me.J10Field = value
                    Me.RaisePropertyChanged("J10")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Each GEA_Jolly instance has its own PropertyChanged event. A handler attached to one
        ''' instance does not hear changes on another instance or on the other two classes.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' The property name argument is passed through as given. Handlers can tell the ten slots
        ''' apart only by the exact strings "J1" through "J10".
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
