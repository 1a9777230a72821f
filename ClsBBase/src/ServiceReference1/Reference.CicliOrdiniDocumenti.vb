' Declares three data contracts whose properties DataContractSerializer reads and writes, with
' member names, required flags and element order fixed by their DataMember attributes.
' ServiceClsOrdini embeds a ServiceClsDOcumenti through DatiDoc and an array of OrdiniCliente_Riga
' through aRighe, so serializing an order also walks into both; Maga_CicliLavorazione stands
' alone. All three classes follow the same pattern. Each data member has a private backing field,
' and its setter stores a new value and calls RaisePropertyChanged only when that value differs.
' An ExtensionData slot keeps XML members the contract does not declare, so they survive a
' read-then-write round trip. No state is shared between instances, and no call order is required,
' except that members marked both IsRequired and EmitDefaultValue False must be non-null before
' serializing.
Namespace ServiceReference1
    
    ''' <summary>
    ''' Nine members. Variante and Variante_Desc carry no Order, so DataContractSerializer writes
    ''' them first, alphabetically, then CDL, CDL_Desc, TipoCalc, TLav, Costo, PPROD_Terzista and
    ''' ggProdCiclo by ascending Order 2 to 8; the unused Order 1 changes nothing because only
    ''' relative order counts. DebuggerStepThrough makes the debugger step over these accessors.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Maga_CicliLavorazione", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class Maga_CicliLavorazione
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds incoming XML members this contract does not declare; DataContractSerializer fills
        ''' and re-emits it through ExtensionData, while NonSerialized keeps it out of
        ''' formatter-based serialization driven by the Serializable mark.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets formatter-based deserialization accept a stream lacking this field
        ''' and leave it Nothing; fields without the mark, like the value types below, are expected
        ''' to be present.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VarianteField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Variante_DescField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CDLField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CDL_DescField As String
        
        Private TipoCalcField As Integer
        
        ''' <summary>
        ''' Single, unlike Costo's Double, so a Double converted into it loses precision: 0.1 is
        ''' stored as about 0.100000001.
        ''' </summary>
        Private TLavField As Single
        
        Private CostoField As Double
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PPROD_TerzistaField As String
        
        Private ggProdCicloField As Integer
        
        ''' <summary>
        ''' Browsable(False) hides this plumbing from property grids and designers; unlike the data
        ''' members, its setter raises no PropertyChanged.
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
        ''' EmitDefaultValue False leaves a Nothing value out of the XML entirely, so a reader sees
        ''' the member as absent rather than nil.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Variante() As String
            Get
                Return Me.VarianteField
            End Get
            Set
                ' The check is on reference identity, not text: a different String instance with
                ' equal text, such as one built by concatenation, is still stored and raises
                ' PropertyChanged, while reassigning the same instance, or Nothing over Nothing,
                ' does nothing.
                If (Object.ReferenceEquals(Me.VarianteField, value) <> true) Then
                    Me.VarianteField = value
                    Me.RaisePropertyChanged("Variante")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Variante_Desc() As String
            Get
                Return Me.Variante_DescField
            End Get
            Set
                If (Object.ReferenceEquals(Me.Variante_DescField, value) <> true) Then
                    Me.Variante_DescField = value
                    Me.RaisePropertyChanged("Variante_Desc")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order 2 puts CDL after both unordered Variante members; DataContractSerializer reads
        ''' members in sequence, so changing these Order values changes which XML layout
        ''' deserializes correctly.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property CDL() As String
            Get
                Return Me.CDLField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CDLField, value) <> true) Then
                    Me.CDLField = value
                    Me.RaisePropertyChanged("CDL")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property CDL_Desc() As String
            Get
                Return Me.CDL_DescField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CDL_DescField, value) <> true) Then
                    Me.CDL_DescField = value
                    Me.RaisePropertyChanged("CDL_Desc")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired True makes deserialization throw a SerializationException when TipoCalc is
        ''' missing instead of leaving 0, and because EmitDefaultValue keeps its default, 0 is still
        ''' written when serializing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)>  _
        Public Property TipoCalc() As Integer
            Get
                Return Me.TipoCalcField
            End Get
            Set
                ' Integer comparison is by value: setting 5 over 5 raises nothing, setting 5 over
                ' 0 raises PropertyChanged("TipoCalc") once.
                If (Me.TipoCalcField.Equals(value) <> true) Then
                    Me.TipoCalcField = value
                    Me.RaisePropertyChanged("TipoCalc")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=5)>  _
        Public Property TLav() As Single
            Get
                Return Me.TLavField
            End Get
            Set
                ' Single.Equals treats NaN as equal to NaN and 0 as equal to -0, so writing NaN
                ' twice raises one event, and writing -0 over 0 neither stores -0 nor raises.
                If (Me.TLavField.Equals(value) <> true) Then
                    Me.TLavField = value
                    Me.RaisePropertyChanged("TLav")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Mixing this Double with the Single TLav widens TLav first, so TLav 0.1 times Costo 10
        ''' gives about 1.00000001, not exactly 1.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=6)>  _
        Public Property Costo() As Double
            Get
                Return Me.CostoField
            End Get
            Set
                If (Me.CostoField.Equals(value) <> true) Then
                    Me.CostoField = value
                    Me.RaisePropertyChanged("Costo")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public Property PPROD_Terzista() As String
            Get
                Return Me.PPROD_TerzistaField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PPROD_TerzistaField, value) <> true) Then
                    Me.PPROD_TerzistaField = value
                    Me.RaisePropertyChanged("PPROD_Terzista")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Last element (Order 8) and required, so a message lacking it fails deserialization even
        ''' when every earlier member is present.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=8)>  _
        Public Property ggProdCiclo() As Integer
            Get
                Return Me.ggProdCicloField
            End Get
            Set
                If (Me.ggProdCicloField.Equals(value) <> true) Then
                    Me.ggProdCicloField = value
                    Me.RaisePropertyChanged("ggProdCiclo")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' VB's RaiseEvent does nothing when no handler is attached, so setters work on objects
        ''' nobody observes.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' The name passed must match the property name exactly, since binding code matches changes
        ''' by that string; Protected lets derived classes report their own members through the same
        ''' event.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Handlers run synchronously on the setter's thread after the field is assigned, so a
            ' handler reading the property sees the new value.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' XML order is the unordered Numero first, then DatiDoc, DataCons, VsRif, Stato, Evaso, aRighe
    ''' and ReturnMessage at Order 1 to 7; serializing an order also serializes its DatiDoc document
    ''' and each element of aRighe.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ServiceClsOrdini", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class ServiceClsOrdini
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NumeroField As String
        
        ''' <summary>
        ''' Holds a reference; editing fields inside the held document raises that document's own
        ''' PropertyChanged, not this order's DatiDoc event.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DatiDocField As ClsB_Base.ServiceReference1.ServiceClsDOcumenti
        
        ''' <summary>
        ''' DataCons is a required value type: a missing element fails deserialization, and an unset
        ''' value is written as Date.MinValue.
        ''' </summary>
        Private DataConsField As Date
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VsRifField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StatoField As String
        
        Private EvasoField As Boolean
        
        ''' <summary>
        ''' Nothing and an empty array differ on the wire: EmitDefaultValue False omits only
        ''' Nothing, while an empty array is written as an empty element.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private aRigheField() As OrdiniCliente_Riga
        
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
        Public Property Numero() As String
            Get
                Return Me.NumeroField
            End Get
            Set
                If (Object.ReferenceEquals(Me.NumeroField, value) <> true) Then
                    Me.NumeroField = value
                    Me.RaisePropertyChanged("Numero")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order 1 places the nested document right after Numero, with the document's own members
        ''' inside it in their own order.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property DatiDoc() As ClsB_Base.ServiceReference1.ServiceClsDOcumenti
            Get
                Return Me.DatiDocField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DatiDocField, value) <> true) Then
                    Me.DatiDocField = value
                    Me.RaisePropertyChanged("DatiDoc")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)>  _
        Public Property DataCons() As Date
            Get
                Return Me.DataConsField
            End Get
            Set
                ' DateTime equality compares ticks only, ignoring Kind: assigning the same instant
                ' as Utc over a Local value raises nothing and keeps the old Kind, which then
                ' decides how the serializer writes the time zone offset.
                If (Me.DataConsField.Equals(value) <> true) Then
                    Me.DataConsField = value
                    Me.RaisePropertyChanged("DataCons")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property Stato() As String
            Get
                Return Me.StatoField
            End Get
            Set
                If (Object.ReferenceEquals(Me.StatoField, value) <> true) Then
                    Me.StatoField = value
                    Me.RaisePropertyChanged("Stato")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Required Boolean: a missing element is an error, and False is still written when
        ''' serializing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=5)>  _
        Public Property Evaso() As Boolean
            Get
                Return Me.EvasoField
            End Get
            Set
                If (Me.EvasoField.Equals(value) <> true) Then
                    Me.EvasoField = value
                    Me.RaisePropertyChanged("Evaso")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public Property aRighe() As OrdiniCliente_Riga()
            Get
                Return Me.aRigheField
            End Get
            Set
                ' Identity check on the array: a new array with identical rows raises
                ' PropertyChanged, while aRighe(0) = x changes an element in place and raises
                ' nothing for this order.
                If (Object.ReferenceEquals(Me.aRigheField, value) <> true) Then
                    Me.aRigheField = value
                    Me.RaisePropertyChanged("aRighe")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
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
        ''' Each class has its own event and RaisePropertyChanged, so there is no common base and no
        ''' shared subscriber list between the three contracts.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Eighteen members: TipoDocumento, the only one without Order, comes first, then Stato through
    ''' ElencoIVA at Order 1 to 17. It is the type of ServiceClsOrdini.DatiDoc and can also be
    ''' serialized on its own.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ServiceClsDOcumenti", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class ServiceClsDOcumenti
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TipoDocumentoField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StatoField As String
        
        ''' <summary>
        ''' Num_Es and Iva are reference fields without OptionalField, so formatter-based
        ''' deserialization expects them, matching the IsRequired mark on their properties.
        ''' </summary>
        Private Num_EsField As ClsB_Base.ServiceReference1.GEA_Numero_Esterno
        
        Private DataDocField As Date
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CliForFatField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CliForDestField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NoteField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ValutaField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PagamField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AgenteField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SubAgenteField As String
        
        Private IvaField As ClsB_Base.ServiceReference1.GEA_IVA
        
        Private TotImponField As Double
        
        Private TotIVAField As Double
        
        Private TotEsenzioniField As Double
        
        Private TotFatField As Double
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ElencoScadenzeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ElencoIVAField As String
        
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
        Public Property TipoDocumento() As String
            Get
                Return Me.TipoDocumentoField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TipoDocumentoField, value) <> true) Then
                    Me.TipoDocumentoField = value
                    Me.RaisePropertyChanged("TipoDocumento")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property Stato() As String
            Get
                Return Me.StatoField
            End Get
            Set
                If (Object.ReferenceEquals(Me.StatoField, value) <> true) Then
                    Me.StatoField = value
                    Me.RaisePropertyChanged("Stato")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired True with EmitDefaultValue False: when Num_Es is Nothing the serializer may
        ''' neither omit it nor write a default, so it throws a SerializationException; set Num_Es
        ''' before serializing. Reading XML without it also throws.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=2)>  _
        Public Property Num_Es() As ClsB_Base.ServiceReference1.GEA_Numero_Esterno
            Get
                Return Me.Num_EsField
            End Get
            Set
                ' Identity comparison, so assigning a second object with the same contents still
                ' raises PropertyChanged.
                If (Object.ReferenceEquals(Me.Num_EsField, value) <> true) Then
                    Me.Num_EsField = value
                    Me.RaisePropertyChanged("Num_Es")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Same Kind-blind comparison as DataCons: a value with equal ticks but another Kind is
        ''' discarded.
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property CliForFat() As String
            Get
                Return Me.CliForFatField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CliForFatField, value) <> true) Then
                    Me.CliForFatField = value
                    Me.RaisePropertyChanged("CliForFat")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Property CliForDest() As String
            Get
                Return Me.CliForDestField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CliForDestField, value) <> true) Then
                    Me.CliForDestField = value
                    Me.RaisePropertyChanged("CliForDest")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public Property Note() As String
            Get
                Return Me.NoteField
            End Get
            Set
                If (Object.ReferenceEquals(Me.NoteField, value) <> true) Then
                    Me.NoteField = value
                    Me.RaisePropertyChanged("Note")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public Property Valuta() As String
            Get
                Return Me.ValutaField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ValutaField, value) <> true) Then
                    Me.ValutaField = value
                    Me.RaisePropertyChanged("Valuta")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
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
        
        ''' <summary>
        ''' Same required-and-not-emitted rule as Num_Es: a Nothing Iva makes serialization of this
        ''' document throw, and so of any ServiceClsOrdini whose DatiDoc holds it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=11)>  _
        Public Property Iva() As ClsB_Base.ServiceReference1.GEA_IVA
            Get
                Return Me.IvaField
            End Get
            Set
                If (Object.ReferenceEquals(Me.IvaField, value) <> true) Then
                    Me.IvaField = value
                    Me.RaisePropertyChanged("Iva")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Totals are stored independently; no setter recomputes TotFat from TotImpon, TotIVA or
        ''' TotEsenzioni, so callers keep them consistent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=12)>  _
        Public Property TotImpon() As Double
            Get
                Return Me.TotImponField
            End Get
            Set
                ' Replacing 0 with -0, or NaN with NaN, raises nothing; any other numeric change
                ' raises PropertyChanged("TotImpon").
                If (Me.TotImponField.Equals(value) <> true) Then
                    Me.TotImponField = value
                    Me.RaisePropertyChanged("TotImpon")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=13)>  _
        Public Property TotIVA() As Double
            Get
                Return Me.TotIVAField
            End Get
            Set
                If (Me.TotIVAField.Equals(value) <> true) Then
                    Me.TotIVAField = value
                    Me.RaisePropertyChanged("TotIVA")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=14)>  _
        Public Property TotEsenzioni() As Double
            Get
                Return Me.TotEsenzioniField
            End Get
            Set
                If (Me.TotEsenzioniField.Equals(value) <> true) Then
                    Me.TotEsenzioniField = value
                    Me.RaisePropertyChanged("TotEsenzioni")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=15)>  _
        Public Property TotFat() As Double
            Get
                Return Me.TotFatField
            End Get
            Set
                If (Me.TotFatField.Equals(value) <> true) Then
                    Me.TotFatField = value
                    Me.RaisePropertyChanged("TotFat")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Plain optional string, omitted when Nothing; any structure inside it is not checked
        ''' here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=16)>  _
        Public Property ElencoScadenze() As String
            Get
                Return Me.ElencoScadenzeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ElencoScadenzeField, value) <> true) Then
                    Me.ElencoScadenzeField = value
                    Me.RaisePropertyChanged("ElencoScadenze")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Final element (Order 17) of the document contract.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=17)>  _
        Public Property ElencoIVA() As String
            Get
                Return Me.ElencoIVAField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ElencoIVAField, value) <> true) Then
                    Me.ElencoIVAField = value
                    Me.RaisePropertyChanged("ElencoIVA")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' The event argument carries only the property name, so handlers read the property again
        ''' to get the new value.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
