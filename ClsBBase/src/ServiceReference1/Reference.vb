' Defines three data contracts for exchange with a web service: ServiceString with a value and a
' return message, LoginData with a set of strings plus one Boolean, and ServiceClsAnag with a
' larger record that also nests other contract types. Each class pairs private backing fields with
' public properties carrying DataMember attributes, whose Order values fix the element sequence
' and whose IsRequired and EmitDefaultValue flags decide which elements must or may appear. Every
' setter stores a changed value and then raises PropertyChanged through a per-class helper. An
' extension-data bag keeps elements the contract does not declare, so they survive a
' receive-modify-send round trip. Each class ends with a ReturnMessage member.
Namespace ServiceReference1
    
    ''' <summary>
    ''' Neither member is required, so a message lacking either element still deserializes and
    ''' simply leaves that property Nothing.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ServiceString", [Namespace]:="http://tempuri.org/")>  _
    Public Class ServiceString
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized keeps formatter-based serialization from writing this bag; the data
        ''' contract serializer fills it through the ExtensionData property with any elements it
        ''' does not recognise, and writes them back out when the same instance is serialized again.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets formatter-based deserialization accept a stream without this field,
        ''' leaving it Nothing instead of failing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ValueField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReturnMessageField As String
        
        ''' <summary>
        ''' Hidden from property grids because it holds raw unrecognised content rather than a value
        ''' meant for editing.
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
        ''' With no Order, Value is written before every ordered member; EmitDefaultValue false
        ''' drops the element entirely when Value is Nothing instead of writing a nil element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Value() As String
            Get
                Return Me.ValueField
            End Get
            Set
                ' Comparison is by reference, so assigning an equal string held in a different
                ' instance still stores it and raises PropertyChanged, while reassigning the same
                ' instance, or Nothing over Nothing, does nothing.
                If (Object.ReferenceEquals(Me.ValueField, value) <> true) Then
                    Me.ValueField = value
                    Me.RaisePropertyChanged("Value")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order 1 places ReturnMessage after Value; like Value, it is left out of the message when
        ''' Nothing.
        ''' </summary>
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
        
        ''' <summary>
        ''' Visual Basic backs this event with a hidden PropertyChangedEvent field, which
        ''' RaisePropertyChanged reads directly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Called by every setter after the field is updated, so handlers that read the property
        ''' back see the new value.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Copying the delegate to a local first means a handler removed on another thread
            ' between the Nothing test and the call cannot turn the invocation into a
            ' null-reference call.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            ' With no subscribers the delegate is Nothing and the change passes silently.
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<summary>
    '''Namespace classe LoginData. Comprende tutti i dati per farne il login
    '''</summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="LoginData", [Namespace]:="http://tempuri.org/")>  _
    Public Class LoginData
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' LoginData keeps the same extension-data bag as ServiceString, so elements from a sender
        ''' with a wider contract are carried back unchanged.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' SecurKey is passed through as an opaque string; nothing in this class checks or
        ''' transforms it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SecurKeyField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CompanyNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PathDatabaseField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Application_ConfigField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Application_DBNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Application_DBConnStringField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UserNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UserProfileField As String
        
        ''' <summary>
        ''' Unlike the string fields, this Boolean has no OptionalField, so a formatter-based stream
        ''' that lacks it fails to deserialize rather than defaulting to False.
        ''' </summary>
        Private UserIsAdminField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CultureField As String
        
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
        ''' SecurKey has no Order and so leads the element sequence; the other members follow in
        ''' Order 1 through 10, ending with ReturnMessage.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property SecurKey() As String
            Get
                Return Me.SecurKeyField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SecurKeyField, value) <> true) Then
                    Me.SecurKeyField = value
                    Me.RaisePropertyChanged("SecurKey")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property CompanyName() As String
            Get
                Return Me.CompanyNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CompanyNameField, value) <> true) Then
                    Me.CompanyNameField = value
                    Me.RaisePropertyChanged("CompanyName")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' PathDatabase and the three Application_ members are plain strings carried as received;
        ''' no validation or parsing happens here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property PathDatabase() As String
            Get
                Return Me.PathDatabaseField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PathDatabaseField, value) <> true) Then
                    Me.PathDatabaseField = value
                    Me.RaisePropertyChanged("PathDatabase")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property Application_Config() As String
            Get
                Return Me.Application_ConfigField
            End Get
            Set
                If (Object.ReferenceEquals(Me.Application_ConfigField, value) <> true) Then
                    Me.Application_ConfigField = value
                    Me.RaisePropertyChanged("Application_Config")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property Application_DBName() As String
            Get
                Return Me.Application_DBNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.Application_DBNameField, value) <> true) Then
                    Me.Application_DBNameField = value
                    Me.RaisePropertyChanged("Application_DBName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Property Application_DBConnString() As String
            Get
                Return Me.Application_DBConnStringField
            End Get
            Set
                If (Object.ReferenceEquals(Me.Application_DBConnStringField, value) <> true) Then
                    Me.Application_DBConnStringField = value
                    Me.RaisePropertyChanged("Application_DBConnString")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public Property UserName() As String
            Get
                Return Me.UserNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.UserNameField, value) <> true) Then
                    Me.UserNameField = value
                    Me.RaisePropertyChanged("UserName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public Property UserProfile() As String
            Get
                Return Me.UserProfileField
            End Get
            Set
                If (Object.ReferenceEquals(Me.UserProfileField, value) <> true) Then
                    Me.UserProfileField = value
                    Me.RaisePropertyChanged("UserProfile")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired without EmitDefaultValue false means False is still written as an element,
        ''' and a message that lacks UserIsAdmin is rejected on deserialization instead of
        ''' defaulting to False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=8)>  _
        Public Property UserIsAdmin() As Boolean
            Get
                Return Me.UserIsAdminField
            End Get
            Set
                ' Equals compares the Boolean by value, so assigning the current value raises no
                ' event, unlike the reference test used by the string setters.
                If (Me.UserIsAdminField.Equals(value) <> true) Then
                    Me.UserIsAdminField = value
                    Me.RaisePropertyChanged("UserIsAdmin")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Culture stays text here; no conversion to a culture object happens in this class.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public Property Culture() As String
            Get
                Return Me.CultureField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CultureField, value) <> true) Then
                    Me.CultureField = value
                    Me.RaisePropertyChanged("Culture")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order 10 makes ReturnMessage the last element, after Culture.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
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
        ''' Each setter passes its own name as a literal string, so renaming a property also needs
        ''' that string changed or bound consumers will listen for a name that never arrives.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<summary>
    '''Namespace ServiceClsAnag. Classe di servizio x la gestione della compilazione dell'anagrafica
    '''</summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ServiceClsAnag", [Namespace]:="http://tempuri.org/")>  _
    Public Class ServiceClsAnag
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Members without Order, Codice and DatiAnag, are written first in alphabetical order,
        ''' then Order 2 through 22; no member uses Order 1, so Cellulare directly follows DatiAnag.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CodiceField As String
        
        ''' <summary>
        ''' DatiAnagField and the other fields without OptionalField (BancaAPP, DatiAnagSL, PercIVA,
        ''' Cliente, Fornitore, LISTINO, LISTPREF, Jolly) must be present in a formatter-based
        ''' stream or deserialization fails.
        ''' </summary>
        Private DatiAnagField As Global_DatiAnag
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CellulareField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CodFiscaleField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PartitaIVAField As String
        
        Private BancaAPPField As Global_ContiCorrente
        
        Private DatiAnagSLField As Global_DatiAnag
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PagamField As String
        
        ''' <summary>
        ''' PercIVAField is stored as a Single with no scaling or rounding applied in this class.
        ''' </summary>
        Private PercIVAField As Single
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EsenzField As String
        
        Private ClienteField As Boolean
        
        Private FornitoreField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ZonaField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AgenteField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SubAgenteField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FilialeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VALUTAField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VettoreField As String
        
        ''' <summary>
        ''' LISTINOField is an Integer, so an unset value reads as 0.
        ''' </summary>
        Private LISTINOField As Integer
        
        Private LISTPREFField As Boolean
        
        Private JollyField As GEA_Jolly
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NOTEField As String
        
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Codice() As String
            Get
                Return Me.CodiceField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CodiceField, value) <> true) Then
                    Me.CodiceField = value
                    Me.RaisePropertyChanged("Codice")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired together with EmitDefaultValue false makes DatiAnag mandatory in both
        ''' directions: the data contract serializer throws when asked to write it as Nothing and
        ''' rejects a message that omits it, so set it before sending.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false)>  _
        Public Property DatiAnag() As Global_DatiAnag
            Get
                Return Me.DatiAnagField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DatiAnagField, value) <> true) Then
                    Me.DatiAnagField = value
                    Me.RaisePropertyChanged("DatiAnag")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property Cellulare() As String
            Get
                Return Me.CellulareField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CellulareField, value) <> true) Then
                    Me.CellulareField = value
                    Me.RaisePropertyChanged("Cellulare")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property CodFiscale() As String
            Get
                Return Me.CodFiscaleField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CodFiscaleField, value) <> true) Then
                    Me.CodFiscaleField = value
                    Me.RaisePropertyChanged("CodFiscale")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property PartitaIVA() As String
            Get
                Return Me.PartitaIVAField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PartitaIVAField, value) <> true) Then
                    Me.PartitaIVAField = value
                    Me.RaisePropertyChanged("PartitaIVA")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' BancaAPP follows the same required, non-Nothing rule as DatiAnag, at Order 5.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=5)>  _
        Public Property BancaAPP() As Global_ContiCorrente
            Get
                Return Me.BancaAPPField
            End Get
            Set
                If (Object.ReferenceEquals(Me.BancaAPPField, value) <> true) Then
                    Me.BancaAPPField = value
                    Me.RaisePropertyChanged("BancaAPP")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' DatiAnagSL has the same type and the same required, non-Nothing rule as DatiAnag, but is
        ''' a separate member at Order 6.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=6)>  _
        Public Property DatiAnagSL() As Global_DatiAnag
            Get
                Return Me.DatiAnagSLField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DatiAnagSLField, value) <> true) Then
                    Me.DatiAnagSLField = value
                    Me.RaisePropertyChanged("DatiAnagSL")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public Property Pagam() As String
            Get
                Return Me.PagamField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PagamField, value) <> true) Then
                    Me.PagamField = value
                    Me.RaisePropertyChanged("Pagam")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Required and always written, so 0 is sent explicitly; Single.Equals treats NaN as equal
        ''' to NaN, so assigning NaN twice raises the event once.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=8)>  _
        Public Property PercIVA() As Single
            Get
                Return Me.PercIVAField
            End Get
            Set
                If (Me.PercIVAField.Equals(value) <> true) Then
                    Me.PercIVAField = value
                    Me.RaisePropertyChanged("PercIVA")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public Property Esenz() As String
            Get
                Return Me.EsenzField
            End Get
            Set
                If (Object.ReferenceEquals(Me.EsenzField, value) <> true) Then
                    Me.EsenzField = value
                    Me.RaisePropertyChanged("Esenz")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Cliente and Fornitore are independent required flags; nothing here stops both being True
        ''' or both False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=10)>  _
        Public Property Cliente() As Boolean
            Get
                Return Me.ClienteField
            End Get
            Set
                If (Me.ClienteField.Equals(value) <> true) Then
                    Me.ClienteField = value
                    Me.RaisePropertyChanged("Cliente")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=11)>  _
        Public Property Fornitore() As Boolean
            Get
                Return Me.FornitoreField
            End Get
            Set
                If (Me.FornitoreField.Equals(value) <> true) Then
                    Me.FornitoreField = value
                    Me.RaisePropertyChanged("Fornitore")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Zona through Vettore are optional strings at Orders 12 to 17, each dropped from the
        ''' message when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=12)>  _
        Public Property Zona() As String
            Get
                Return Me.ZonaField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ZonaField, value) <> true) Then
                    Me.ZonaField = value
                    Me.RaisePropertyChanged("Zona")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=13)>  _
        Public Property Agente() As String
            Get
                Return Me.AgenteField
            End Get
            Set
                If (Object.ReferenceEquals(Me.AgenteField, value) <> true) Then
                    Me.AgenteField = value
                    Me.RaisePropertyChanged("Agente")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=14)>  _
        Public Property SubAgente() As String
            Get
                Return Me.SubAgenteField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SubAgenteField, value) <> true) Then
                    Me.SubAgenteField = value
                    Me.RaisePropertyChanged("SubAgente")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=15)>  _
        Public Property Filiale() As String
            Get
                Return Me.FilialeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FilialeField, value) <> true) Then
                    Me.FilialeField = value
                    Me.RaisePropertyChanged("Filiale")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=16)>  _
        Public Property VALUTA() As String
            Get
                Return Me.VALUTAField
            End Get
            Set
                If (Object.ReferenceEquals(Me.VALUTAField, value) <> true) Then
                    Me.VALUTAField = value
                    Me.RaisePropertyChanged("VALUTA")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=17)>  _
        Public Property Vettore() As String
            Get
                Return Me.VettoreField
            End Get
            Set
                If (Object.ReferenceEquals(Me.VettoreField, value) <> true) Then
                    Me.VettoreField = value
                    Me.RaisePropertyChanged("Vettore")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Required Integer: 0 is written rather than omitted, and a message without LISTINO fails
        ''' to deserialize.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=18)>  _
        Public Property LISTINO() As Integer
            Get
                Return Me.LISTINOField
            End Get
            Set
                If (Me.LISTINOField.Equals(value) <> true) Then
                    Me.LISTINOField = value
                    Me.RaisePropertyChanged("LISTINO")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Required flag, written even when False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=19)>  _
        Public Property LISTPREF() As Boolean
            Get
                Return Me.LISTPREFField
            End Get
            Set
                If (Me.LISTPREFField.Equals(value) <> true) Then
                    Me.LISTPREFField = value
                    Me.RaisePropertyChanged("LISTPREF")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Jolly carries the same required, non-Nothing rule as DatiAnag, so it must be assigned
        ''' before the object is serialized.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=20)>  _
        Public Property Jolly() As GEA_Jolly
            Get
                Return Me.JollyField
            End Get
            Set
                If (Object.ReferenceEquals(Me.JollyField, value) <> true) Then
                    Me.JollyField = value
                    Me.RaisePropertyChanged("Jolly")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' NOTE is optional and omitted when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=21)>  _
        Public Property NOTE() As String
            Get
                Return Me.NOTEField
            End Get
            Set
                If (Object.ReferenceEquals(Me.NOTEField, value) <> true) Then
                    Me.NOTEField = value
                    Me.RaisePropertyChanged("NOTE")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order 22 puts ReturnMessage after NOTE as the final element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=22)>  _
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
        ''' DataMember sits on the properties, so deserialization goes through these setters and
        ''' calls this helper, though a freshly created instance has no subscribers at that point.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
End Namespace
