' Declares four data-contract classes that carry data across a service boundary.
' OrdiniCliente_Riga holds a Documenti_Riga_Testata in DatiTestata, alongside a Documenti_Riga,
' several GEA_Quantita values, dates, a Long and a Single; GEA_Numero_Esterno and GEA_IVA are
' standalone contracts in the same XML namespace. Each class keeps its values in private backing
' fields and exposes them through properties marked for DataContractSerializer. A setter raises
' INotifyPropertyChanged only when it decides the stored value has changed. Each class also keeps
' an ExtensionDataObject, so elements it does not declare survive a read-then-write round trip,
' and required reference members must be assigned before an instance is serialized.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' Serializable lets formatters that honor that attribute handle the type, while DataContract
    ''' makes DataContractSerializer use only the DataMember properties. Name fixes the XML element
    ''' name no matter what the class is called. DebuggerStepThrough makes the debugger step over
    ''' these accessors.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="OrdiniCliente_Riga", [Namespace]:="http://tempuri.org/")>  _
    Public Class OrdiniCliente_Riga
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized keeps the unknown-element bag out of formatter-based serialization of the
        ''' Serializable form; DataContractSerializer fills and writes it through ExtensionData
        ''' instead.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Until a setter or the deserializer assigns them, reference-type backing fields are
        ''' Nothing, and value-type fields are zero or Date.MinValue.
        ''' </summary>
        Private DatiTestataField As Documenti_Riga_Testata
        
        Private ProdottoField As Documenti_Riga
        
        Private QtaConsField As GEA_Quantita
        
        Private QtaRimField As GEA_Quantita
        
        Private QtaLanField As GEA_Quantita
        
        Private QtaImpField As GEA_Quantita
        
        Private QtaProField As GEA_Quantita
        
        ''' <summary>
        ''' Long backing field; it is zero on a new instance and is serialized even then.
        ''' </summary>
        Private NumPPField As Long
        
        Private Qta_UnMis1Field As GEA_Quantita
        
        Private QtaCons_UnMis1Field As GEA_Quantita
        
        ''' <summary>
        ''' OptionalField lets a formatter stream that lacks this field still load, leaving it
        ''' Nothing. It does not affect the data contract, where the matching member is already
        ''' non-required.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Lotto1Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Lotto2Field As String
        
        ''' <summary>
        ''' Date fields default to Date.MinValue. Their DataMembers are required and still emit
        ''' default values, so an unset date is written out as that minimum value.
        ''' </summary>
        Private DataPConsField As Date
        
        Private DataRConsField As Date
        
        Private DataLanProdField As Date
        
        Private DataPProdField As Date
        
        Private DataEvasioneField As Date
        
        ''' <summary>
        ''' Single backing field; no range check is applied anywhere in the class.
        ''' </summary>
        Private TempoInstField As Single
        
        ''' <summary>
        ''' Browsable(false) hides the bag from property grids. DataContractSerializer stores here
        ''' any incoming elements this contract does not declare and writes them back on output, so
        ''' extra data from a newer peer is kept when the object is passed on. Its setter raises no
        ''' change notification.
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
        ''' This member and the next three have no Order, so they are written before all ordered
        ''' members, sorted alphabetically: DatiTestata, Prodotto, QtaCons, QtaRim, then QtaLan at
        ''' Order 4 onward. IsRequired with EmitDefaultValue false makes serialization throw a
        ''' SerializationException while the value is Nothing. Reading throws if the element is
        ''' absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false)>  _
        Public Property DatiTestata() As Documenti_Riga_Testata
            Get
                Return Me.DatiTestataField
            End Get
            Set
                ' Reference comparison means assigning the same instance again is silent, while a
                ' different instance, even one with identical contents, raises PropertyChanged.
                ' Changes made inside the held object raise nothing here. Raising after the
                ' assignment lets handlers read the new value.
                If (Object.ReferenceEquals(Me.DatiTestataField, value) <> true) Then
                    Me.DatiTestataField = value
                    Me.RaisePropertyChanged("DatiTestata")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false)>  _
        Public Property Prodotto() As Documenti_Riga
            Get
                Return Me.ProdottoField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ProdottoField, value) <> true) Then
                    Me.ProdottoField = value
                    Me.RaisePropertyChanged("Prodotto")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Same rules as DatiTestata: must be non-Nothing when written, must be present when read,
        ''' and is compared by reference in the setter.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false)>  _
        Public Property QtaCons() As GEA_Quantita
            Get
                Return Me.QtaConsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.QtaConsField, value) <> true) Then
                    Me.QtaConsField = value
                    Me.RaisePropertyChanged("QtaCons")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false)>  _
        Public Property QtaRim() As GEA_Quantita
            Get
                Return Me.QtaRimField
            End Get
            Set
                If (Object.ReferenceEquals(Me.QtaRimField, value) <> true) Then
                    Me.QtaRimField = value
                    Me.RaisePropertyChanged("QtaRim")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Orders 4 through 17 follow the four unordered members. A new member without Order would
        ''' be placed among those first four alphabetically, and members sharing an Order value are
        ''' sorted alphabetically. Changing these numbers changes the element order on the wire,
        ''' which the peer's schema must match.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=4)>  _
        Public Property QtaLan() As GEA_Quantita
            Get
                Return Me.QtaLanField
            End Get
            Set
                If (Object.ReferenceEquals(Me.QtaLanField, value) <> true) Then
                    Me.QtaLanField = value
                    Me.RaisePropertyChanged("QtaLan")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=5)>  _
        Public Property QtaImp() As GEA_Quantita
            Get
                Return Me.QtaImpField
            End Get
            Set
                If (Object.ReferenceEquals(Me.QtaImpField, value) <> true) Then
                    Me.QtaImpField = value
                    Me.RaisePropertyChanged("QtaImp")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=6)>  _
        Public Property QtaPro() As GEA_Quantita
            Get
                Return Me.QtaProField
            End Get
            Set
                If (Object.ReferenceEquals(Me.QtaProField, value) <> true) Then
                    Me.QtaProField = value
                    Me.RaisePropertyChanged("QtaPro")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Value-type member without EmitDefaultValue, so zero is still written and the element is
        ''' always present.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=7)>  _
        Public Property NumPP() As Long
            Get
                Return Me.NumPPField
            End Get
            Set
                ' Long.Equals compares numeric value: setting 5 and then 5 again raises
                ' PropertyChanged once.
                If (Me.NumPPField.Equals(value) <> true) Then
                    Me.NumPPField = value
                    Me.RaisePropertyChanged("NumPP")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=8)>  _
        Public Property Qta_UnMis1() As GEA_Quantita
            Get
                Return Me.Qta_UnMis1Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.Qta_UnMis1Field, value) <> true) Then
                    Me.Qta_UnMis1Field = value
                    Me.RaisePropertyChanged("Qta_UnMis1")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=9)>  _
        Public Property QtaCons_UnMis1() As GEA_Quantita
            Get
                Return Me.QtaCons_UnMis1Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.QtaCons_UnMis1Field, value) <> true) Then
                    Me.QtaCons_UnMis1Field = value
                    Me.RaisePropertyChanged("QtaCons_UnMis1")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Without IsRequired this element may be missing from incoming XML, which leaves the field
        ''' Nothing. With EmitDefaultValue false, a Nothing value is omitted on output rather than
        ''' written as nil.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public Property Lotto1() As String
            Get
                Return Me.Lotto1Field
            End Get
            Set
                ' For strings, ReferenceEquals compares instances, not text. Setting "A" and then
                ' a separately built string that also reads "A" raises PropertyChanged twice,
                ' while reassigning the same instance does not.
                If (Object.ReferenceEquals(Me.Lotto1Field, value) <> true) Then
                    Me.Lotto1Field = value
                    Me.RaisePropertyChanged("Lotto1")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public Property Lotto2() As String
            Get
                Return Me.Lotto2Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.Lotto2Field, value) <> true) Then
                    Me.Lotto2Field = value
                    Me.RaisePropertyChanged("Lotto2")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=12)>  _
        Public Property DataPCons() As Date
            Get
                Return Me.DataPConsField
            End Get
            Set
                ' DateTime.Equals compares ticks only. A value that differs only in Kind, such as
                ' Local versus Utc with the same ticks, counts as unchanged, so the field keeps
                ' its old Kind and nothing is raised.
                If (Me.DataPConsField.Equals(value) <> true) Then
                    Me.DataPConsField = value
                    Me.RaisePropertyChanged("DataPCons")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=13)>  _
        Public Property DataRCons() As Date
            Get
                Return Me.DataRConsField
            End Get
            Set
                If (Me.DataRConsField.Equals(value) <> true) Then
                    Me.DataRConsField = value
                    Me.RaisePropertyChanged("DataRCons")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=14)>  _
        Public Property DataLanProd() As Date
            Get
                Return Me.DataLanProdField
            End Get
            Set
                If (Me.DataLanProdField.Equals(value) <> true) Then
                    Me.DataLanProdField = value
                    Me.RaisePropertyChanged("DataLanProd")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=15)>  _
        Public Property DataPProd() As Date
            Get
                Return Me.DataPProdField
            End Get
            Set
                If (Me.DataPProdField.Equals(value) <> true) Then
                    Me.DataPProdField = value
                    Me.RaisePropertyChanged("DataPProd")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=16)>  _
        Public Property DataEvasione() As Date
            Get
                Return Me.DataEvasioneField
            End Get
            Set
                If (Me.DataEvasioneField.Equals(value) <> true) Then
                    Me.DataEvasioneField = value
                    Me.RaisePropertyChanged("DataEvasione")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Single-precision member, serialized as an XML float; it is required and written even
        ''' when zero.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=17)>  _
        Public Property TempoInst() As Single
            Get
                Return Me.TempoInstField
            End Get
            Set
                ' Single.Equals treats NaN as equal to NaN, so assigning NaN repeatedly raises
                ' only the first time; the = operator would report NaN as different every time.
                If (Me.TempoInstField.Equals(value) <> true) Then
                    Me.TempoInstField = value
                    Me.RaisePropertyChanged("TempoInst")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Declaring an event makes VB create a hidden PropertyChangedEvent delegate field, which
        ''' RaisePropertyChanged reads directly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected so derived classes can raise notifications for their own properties. Each
        ''' setter passes its property name as a string literal, so renaming a property means
        ''' updating that string too.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Copying the delegate into a local before testing it means a handler removed on
            ' another thread between the check and the call cannot leave a Nothing to invoke.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            ' With no subscribers the delegate field is Nothing and nothing is raised; the setter
            ' has already stored the value either way.
            If (Not (propertyChanged) Is Nothing) Then
                ' Handlers run synchronously on the setter's thread, in subscription order. An
                ' exception from one propagates out of the setter after the field has already
                ' changed.
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Separate contract following the same pattern. Serie has no Order and is written first, then
    ''' Numero, Ext, Data and Anno at Orders 1 to 4.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GEA_Numero_Esterno", [Namespace]:="http://tempuri.org/")>  _
    Public Class GEA_Numero_Esterno
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Optional string field; it stays Nothing when a formatter stream lacks it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SerieField As String
        
        ''' <summary>
        ''' Integer backing field; zero until assigned, and written even when zero.
        ''' </summary>
        Private NumeroField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ExtField As String
        
        Private DataField As Date
        
        Private AnnoField As Integer
        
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
        ''' Not required: a missing element leaves Nothing, and a Nothing value is left out on
        ''' write.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Serie() As String
            Get
                Return Me.SerieField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SerieField, value) <> true) Then
                    Me.SerieField = value
                    Me.RaisePropertyChanged("Serie")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Required value type: a payload without this element fails to deserialize, and zero is
        ''' written explicitly.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
        Public Property Numero() As Integer
            Get
                Return Me.NumeroField
            End Get
            Set
                If (Me.NumeroField.Equals(value) <> true) Then
                    Me.NumeroField = value
                    Me.RaisePropertyChanged("Numero")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property Ext() As String
            Get
                Return Me.ExtField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ExtField, value) <> true) Then
                    Me.ExtField = value
                    Me.RaisePropertyChanged("Ext")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Required Date, written even when it holds Date.MinValue; the ticks-only Equals
        ''' comparison applies to its setter as well.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=3)>  _
        Public Property Data() As Date
            Get
                Return Me.DataField
            End Get
            Set
                If (Me.DataField.Equals(value) <> true) Then
                    Me.DataField = value
                    Me.RaisePropertyChanged("Data")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Accepts any Integer, including zero and negatives, and notifies on every real change.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)>  _
        Public Property Anno() As Integer
            Get
                Return Me.AnnoField
            End Get
            Set
                If (Me.AnnoField.Equals(value) <> true) Then
                    Me.AnnoField = value
                    Me.RaisePropertyChanged("Anno")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Same copy-then-invoke pattern as in OrdiniCliente_Riga, so a concurrent unsubscribe
            ' cannot cause a call on Nothing.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Contract whose first member, PercIVA, has no Order and is therefore written before
    ''' PercINDED, Esenz, Esenz_Desc and Omaggio at Orders 1 to 4.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GEA_IVA", [Namespace]:="http://tempuri.org/")>  _
    Public Class GEA_IVA
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Both Single fields store whatever the caller sets, unchecked.
        ''' </summary>
        Private PercIVAField As Single
        
        Private PercINDEDField As Single
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EsenzField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Esenz_DescField As String
        
        Private OmaggioField As Boolean
        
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
        ''' Required: an incoming message without this element fails, and 0 is still written out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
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
        
        ''' <summary>
        ''' Same NaN-equals-NaN comparison as the other Single setters, so repeated NaN raises once.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
        Public Property PercINDED() As Single
            Get
                Return Me.PercINDEDField
            End Get
            Set
                If (Me.PercINDEDField.Equals(value) <> true) Then
                    Me.PercINDEDField = value
                    Me.RaisePropertyChanged("PercINDED")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Optional string pair: Nothing is omitted when writing, and a missing element leaves
        ''' Nothing when reading.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property Esenz_Desc() As String
            Get
                Return Me.Esenz_DescField
            End Get
            Set
                If (Object.ReferenceEquals(Me.Esenz_DescField, value) <> true) Then
                    Me.Esenz_DescField = value
                    Me.RaisePropertyChanged("Esenz_Desc")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Boolean.Equals makes setting the same flag again silent. False is still written, because
        ''' EmitDefaultValue keeps its default of true here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)>  _
        Public Property Omaggio() As Boolean
            Get
                Return Me.OmaggioField
            End Get
            Set
                If (Me.OmaggioField.Equals(value) <> true) Then
                    Me.OmaggioField = value
                    Me.RaisePropertyChanged("Omaggio")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The local copy lets handlers unsubscribe during or between notifications without a
            ' null call.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Contract held by OrdiniCliente_Riga.DatiTestata. Its three unordered members come first,
    ''' alphabetically as CliSped, CliSped_Desc, NumDoc, followed by DataDoc (Order 3) and VsRif
    ''' (Order 4).
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Documenti_Riga_Testata", [Namespace]:="http://tempuri.org/")>  _
    Public Class Documenti_Riga_Testata
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CliSpedField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CliSped_DescField As String
        
        ''' <summary>
        ''' Long field; zero until assigned and serialized even when zero.
        ''' </summary>
        Private NumDocField As Long
        
        Private DataDocField As Date
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VsRifField As String
        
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
        ''' Not required and omitted when Nothing; as with the other strings, the setter compares
        ''' instances, not text.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property CliSped() As String
            Get
                Return Me.CliSpedField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CliSpedField, value) <> true) Then
                    Me.CliSpedField = value
                    Me.RaisePropertyChanged("CliSped")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property CliSped_Desc() As String
            Get
                Return Me.CliSped_DescField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CliSped_DescField, value) <> true) Then
                    Me.CliSped_DescField = value
                    Me.RaisePropertyChanged("CliSped_Desc")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Having no Order, NumDoc is written before DataDoc even though DataDoc's Order is 3,
        ''' because unordered members precede ordered ones.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property NumDoc() As Long
            Get
                Return Me.NumDocField
            End Get
            Set
                If (Me.NumDocField.Equals(value) <> true) Then
                    Me.NumDocField = value
                    Me.RaisePropertyChanged("NumDoc")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order 3 with no member at 1 or 2 is valid; only the relative order matters.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=3)>  _
        Public Property DataDoc() As Date
            Get
                Return Me.DataDocField
            End Get
            Set
                If (Me.DataDocField.Equals(value) <> true) Then
                    Me.DataDocField = value
                    Me.RaisePropertyChanged("DataDoc")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Last element on the wire; left out entirely when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property VsRif() As String
            Get
                Return Me.VsRifField
            End Get
            Set
                If (Object.ReferenceEquals(Me.VsRifField, value) <> true) Then
                    Me.VsRifField = value
                    Me.RaisePropertyChanged("VsRif")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Same notification path as the other classes: the field already holds the new value when
        ''' handlers run, and nothing happens without subscribers.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

End Namespace
