' Defines three WCF data contracts: ServiceClsMaga, a record that nests two GEA_Prezzi values, a
' GEA_Jolly value and arrays of Maga_DistintaBase and Maga_CicliLavorazione, plus the GEA_Prezzi
' and Maga_DistintaBase classes. Each class keeps its data in private backing fields. Each class
' exposes those fields through properties whose DataMember attributes fix the element names, order
' and whether an element is required. Setters raise PropertyChanged only when the assigned value
' differs from the stored one. Elements from the service that no property matches are kept in
' ExtensionData, so they survive a read-modify-send round trip. Option Strict On forbids implicit
' narrowing, so assigning a Double to a Single property such as IVA needs an explicit CSng.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' The service matches on the contract name and namespace given in DataContractAttribute, not
    ''' on the class name. Renaming the class in code is harmless, but changing these attribute
    ''' values breaks the exchange. DebuggerStepThrough makes the debugger step over these
    ''' accessors. Serializable lets formatter-based serializers copy the private fields directly,
    ''' which bypasses the setters and their change notifications. The data contract serializer
    ''' instead fills the object through the DataMember property setters.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ServiceClsMaga", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class ServiceClsMaga
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds incoming elements that no DataMember here matches, so they can be written back out
        ''' unchanged. NonSerialized excludes it when the object goes through a formatter rather
        ''' than the data contract serializer, so the unmatched elements are lost on that path.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets a formatter read an older stream that lacks this field, leaving it
        ''' Nothing. Fields below without the attribute, including every numeric field and the
        ''' GEA_Jolly and GEA_Prezzi fields, are not marked as tolerated when missing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CodiceField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DesAggField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CodBarField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FamigliaField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CategField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UnMis1Field As String
        
        ''' <summary>
        ''' IVA is a Single, so it keeps only about seven significant digits. For example, 22.1
        ''' stored here reads back as 22.1000003814697 when widened to Double.
        ''' </summary>
        Private IVAField As Single
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EsenzField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FornField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TipoArtField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TipoImballoField As String
        
        ''' <summary>
        ''' LOTTOMIN, PESOUNIT, QTAMIN_FATTURABILE and GIACMIN share the Single precision of IVA,
        ''' unlike the Double members further down.
        ''' </summary>
        Private LOTTOMINField As Single
        
        Private PESOUNITField As Single
        
        Private QTAMIN_FATTURABILEField As Single
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RepartoField As String
        
        Private GIACMINField As Single
        
        ''' <summary>
        ''' GG_PRODUZIONE is the only Integer member. A fractional value must be converted
        ''' explicitly under Option Strict, and CInt rounds half to even, so 2.5 becomes 2 and 3.5
        ''' becomes 4.
        ''' </summary>
        Private GG_PRODUZIONEField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UbicazioneField As String
        
        Private JollyField As GEA_Jolly
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NOTEField As String
        
        ''' <summary>
        ''' Costo is Double while the earlier numeric members are Single. An expression such as IVA
        ''' * Costo is therefore Double, and storing it into a Single property needs CSng.
        ''' </summary>
        Private CostoField As Double
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private aDistintaBasesField() As Maga_DistintaBase
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private aCicliLavorazionesField() As Maga_CicliLavorazione
        
        ''' <summary>
        ''' PrezzoAcquisto and PrezzoVendita are separate GEA_Prezzi objects, each with its own
        ''' PropertyChanged event. Edits made inside them do not raise this object's event.
        ''' </summary>
        Private PrezzoAcquistoField As GEA_Prezzi
        
        Private PrezzoVenditaField As GEA_Prezzi
        
        ''' <summary>
        ''' QtaDispo, QtaCar, QtaScar and Valore are independent Doubles. Nothing in this class
        ''' derives one from another, so keeping them consistent is up to whoever fills them.
        ''' </summary>
        Private QtaDispoField As Double
        
        Private QtaCarField As Double
        
        Private QtaScarField As Double
        
        Private ValoreField As Double
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReturnMessageField As String
        
        ''' <summary>
        ''' Browsable(false) hides this property from designers and property grids. Its setter has
        ''' no change check and raises no PropertyChanged, unlike the data properties.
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
        ''' Codice and Descri carry no Order, so the data contract serializer writes them first,
        ''' alphabetically, ahead of the members numbered 2 to 30. The element sequence is therefore
        ''' Codice, Descri, DesAgg, CodBar and so on up to ReturnMessage. The reader expects that
        ''' same sequence. An element out of place is treated as unknown and goes to ExtensionData,
        ''' or causes a failure if its member is required. EmitDefaultValue false omits the element
        ''' while the value is Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Codice() As String
            Get
                Return Me.CodiceField
            End Get
            Set
                ' Strings are compared by reference, not by content. Codice = "A" twice raises the
                ' event once, because the literal is interned and both assignments pass the same
                ' instance. Following it with New String("A"c, 1) raises again even though the
                ' text is equal. Assigning Nothing over Nothing raises nothing.
                If (Object.ReferenceEquals(Me.CodiceField, value) <> true) Then
                    Me.CodiceField = value
                    ' The field is updated before the event fires, so a handler that reads Codice
                    ' sees the new value.
                    Me.RaisePropertyChanged("Codice")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Descri() As String
            Get
                Return Me.DescriField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DescriField, value) <> true) Then
                    Me.DescriField = value
                    Me.RaisePropertyChanged("Descri")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property DesAgg() As String
            Get
                Return Me.DesAggField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DesAggField, value) <> true) Then
                    Me.DesAggField = value
                    Me.RaisePropertyChanged("DesAgg")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property CodBar() As String
            Get
                Return Me.CodBarField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CodBarField, value) <> true) Then
                    Me.CodBarField = value
                    Me.RaisePropertyChanged("CodBar")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property Famiglia() As String
            Get
                Return Me.FamigliaField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FamigliaField, value) <> true) Then
                    Me.FamigliaField = value
                    Me.RaisePropertyChanged("Famiglia")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Property Categ() As String
            Get
                Return Me.CategField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CategField, value) <> true) Then
                    Me.CategField = value
                    Me.RaisePropertyChanged("Categ")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public Property UnMis1() As String
            Get
                Return Me.UnMis1Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.UnMis1Field, value) <> true) Then
                    Me.UnMis1Field = value
                    Me.RaisePropertyChanged("UnMis1")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired makes deserialization throw when the IVA element is absent. EmitDefaultValue
        ''' keeps its default of true, so 0 is still written and every message produced from this
        ''' class carries IVA.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=7)>  _
        Public Property IVA() As Single
            Get
                Return Me.IVAField
            End Get
            Set
                ' Numeric members compare with Equals. Setting IVA from 22 to 22 raises nothing,
                ' while 22 to 22.5 raises once. Single.Equals treats NaN as equal to NaN and 0 as
                ' equal to negative zero, so those reassignments are silent.
                If (Me.IVAField.Equals(value) <> true) Then
                    Me.IVAField = value
                    Me.RaisePropertyChanged("IVA")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public Property Forn() As String
            Get
                Return Me.FornField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FornField, value) <> true) Then
                    Me.FornField = value
                    Me.RaisePropertyChanged("Forn")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public Property TipoArt() As String
            Get
                Return Me.TipoArtField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TipoArtField, value) <> true) Then
                    Me.TipoArtField = value
                    Me.RaisePropertyChanged("TipoArt")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public Property TipoImballo() As String
            Get
                Return Me.TipoImballoField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TipoImballoField, value) <> true) Then
                    Me.TipoImballoField = value
                    Me.RaisePropertyChanged("TipoImballo")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=12)>  _
        Public Property LOTTOMIN() As Single
            Get
                Return Me.LOTTOMINField
            End Get
            Set
                If (Me.LOTTOMINField.Equals(value) <> true) Then
                    Me.LOTTOMINField = value
                    Me.RaisePropertyChanged("LOTTOMIN")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=13)>  _
        Public Property PESOUNIT() As Single
            Get
                Return Me.PESOUNITField
            End Get
            Set
                If (Me.PESOUNITField.Equals(value) <> true) Then
                    Me.PESOUNITField = value
                    Me.RaisePropertyChanged("PESOUNIT")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=14)>  _
        Public Property QTAMIN_FATTURABILE() As Single
            Get
                Return Me.QTAMIN_FATTURABILEField
            End Get
            Set
                If (Me.QTAMIN_FATTURABILEField.Equals(value) <> true) Then
                    Me.QTAMIN_FATTURABILEField = value
                    Me.RaisePropertyChanged("QTAMIN_FATTURABILE")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=15)>  _
        Public Property Reparto() As String
            Get
                Return Me.RepartoField
            End Get
            Set
                If (Object.ReferenceEquals(Me.RepartoField, value) <> true) Then
                    Me.RepartoField = value
                    Me.RaisePropertyChanged("Reparto")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=16)>  _
        Public Property GIACMIN() As Single
            Get
                Return Me.GIACMINField
            End Get
            Set
                If (Me.GIACMINField.Equals(value) <> true) Then
                    Me.GIACMINField = value
                    Me.RaisePropertyChanged("GIACMIN")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=17)>  _
        Public Property GG_PRODUZIONE() As Integer
            Get
                Return Me.GG_PRODUZIONEField
            End Get
            Set
                If (Me.GG_PRODUZIONEField.Equals(value) <> true) Then
                    Me.GG_PRODUZIONEField = value
                    Me.RaisePropertyChanged("GG_PRODUZIONE")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=18)>  _
        Public Property Ubicazione() As String
            Get
                Return Me.UbicazioneField
            End Get
            Set
                If (Object.ReferenceEquals(Me.UbicazioneField, value) <> true) Then
                    Me.UbicazioneField = value
                    Me.RaisePropertyChanged("Ubicazione")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired together with EmitDefaultValue false means the serializer throws when writing
        ''' while Jolly holds its default value. Jolly must therefore be assigned before this object
        ''' is sent. When reading, a missing Jolly element is also an error.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=19)>  _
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=20)>  _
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
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=21)>  _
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
        
        ''' <summary>
        ''' A Nothing array is omitted and reads back as Nothing. An empty array is written as an
        ''' empty element and reads back as a zero-length array, so the two cases stay
        ''' distinguishable.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=22)>  _
        Public Property aDistintaBases() As Maga_DistintaBase()
            Get
                Return Me.aDistintaBasesField
            End Get
            Set
                ' Only a different array instance raises PropertyChanged. The getter hands out
                ' this same array, so changing an element in place alters the object without any
                ' notification.
                If (Object.ReferenceEquals(Me.aDistintaBasesField, value) <> true) Then
                    Me.aDistintaBasesField = value
                    Me.RaisePropertyChanged("aDistintaBases")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=23)>  _
        Public Property aCicliLavoraziones() As Maga_CicliLavorazione()
            Get
                Return Me.aCicliLavorazionesField
            End Get
            Set
                If (Object.ReferenceEquals(Me.aCicliLavorazionesField, value) <> true) Then
                    Me.aCicliLavorazionesField = value
                    Me.RaisePropertyChanged("aCicliLavoraziones")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Same rule as Jolly: PrezzoAcquisto and PrezzoVendita must each be a GEA_Prezzi instance,
        ''' not Nothing, when this object is serialized. Both elements must also be present when it
        ''' is read.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=24)>  _
        Public Property PrezzoAcquisto() As GEA_Prezzi
            Get
                Return Me.PrezzoAcquistoField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PrezzoAcquistoField, value) <> true) Then
                    Me.PrezzoAcquistoField = value
                    Me.RaisePropertyChanged("PrezzoAcquisto")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=25)>  _
        Public Property PrezzoVendita() As GEA_Prezzi
            Get
                Return Me.PrezzoVenditaField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PrezzoVenditaField, value) <> true) Then
                    Me.PrezzoVenditaField = value
                    Me.RaisePropertyChanged("PrezzoVendita")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Double members use Double.Equals, with the same NaN and zero behaviour as the Single
        ''' ones.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=26)>  _
        Public Property QtaDispo() As Double
            Get
                Return Me.QtaDispoField
            End Get
            Set
                If (Me.QtaDispoField.Equals(value) <> true) Then
                    Me.QtaDispoField = value
                    Me.RaisePropertyChanged("QtaDispo")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=27)>  _
        Public Property QtaCar() As Double
            Get
                Return Me.QtaCarField
            End Get
            Set
                If (Me.QtaCarField.Equals(value) <> true) Then
                    Me.QtaCarField = value
                    Me.RaisePropertyChanged("QtaCar")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=28)>  _
        Public Property QtaScar() As Double
            Get
                Return Me.QtaScarField
            End Get
            Set
                If (Me.QtaScarField.Equals(value) <> true) Then
                    Me.QtaScarField = value
                    Me.RaisePropertyChanged("QtaScar")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=29)>  _
        Public Property Valore() As Double
            Get
                Return Me.ValoreField
            End Get
            Set
                If (Me.ValoreField.Equals(value) <> true) Then
                    Me.ValoreField = value
                    Me.RaisePropertyChanged("Valore")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' ReturnMessage is the last element, at Order 30, and is omitted while Nothing. A reader
        ''' therefore sees Nothing both when the sender left it unset and when no element was sent
        ''' at all.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=30)>  _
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
        ''' VB backs this event with a hidden field named PropertyChangedEvent, which
        ''' RaisePropertyChanged reads directly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' The property name arrives as a literal string from each setter. Renaming a property
        ''' without updating that string leaves listeners watching the old name. The method is
        ''' Protected so a derived class can signal its own properties the same way.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The delegate is copied to a local before the null test. A handler removed on another
            ' thread between the test and the call therefore cannot turn the call into a null
            ' reference.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                ' Handlers run synchronously on the setter's thread, before the setter returns. An
                ' exception thrown by a handler propagates out of the property assignment after
                ' the field has already changed.
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<summary>
    '''Entità preso dallo WCF service
    '''</summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GEA_Prezzi", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class GEA_Prezzi
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' GEA_Prezzi follows the same pattern as ServiceClsMaga: contract namespace,
        ''' extension-data round trip and change notification. Its PropertyChanged is its own, and
        ''' the owning ServiceClsMaga does not forward it.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private PrezzoField As Double
        
        Private Sc1Field As Single
        
        Private Sc2Field As Single
        
        Private Sc3Field As Single
        
        ''' <summary>
        ''' ProvvAg and ProvvSub are Single while ImpProvvAg and ImpProvvSub are Double. Nothing in
        ''' this class computes one from another.
        ''' </summary>
        Private ProvvAgField As Single
        
        Private ImpProvvAgField As Double
        
        Private ProvvSubField As Single
        
        Private ImpProvvSubField As Double
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DesAggField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NoteField As String
        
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
        ''' Prezzo, Sc1, Sc2 and Sc3 have no Order, so they are written first, alphabetically in
        ''' exactly that sequence. They are followed by ProvvAg at Order 4 through Note at Order 9.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Prezzo() As Double
            Get
                Return Me.PrezzoField
            End Get
            Set
                ' Reassigning the same amount is silent. For example, 10.5 then 10.5 raises
                ' nothing, while 10.5 then 11 raises once.
                If (Me.PrezzoField.Equals(value) <> true) Then
                    Me.PrezzoField = value
                    Me.RaisePropertyChanged("Prezzo")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Sc1() As Single
            Get
                Return Me.Sc1Field
            End Get
            Set
                If (Me.Sc1Field.Equals(value) <> true) Then
                    Me.Sc1Field = value
                    Me.RaisePropertyChanged("Sc1")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Sc2() As Single
            Get
                Return Me.Sc2Field
            End Get
            Set
                If (Me.Sc2Field.Equals(value) <> true) Then
                    Me.Sc2Field = value
                    Me.RaisePropertyChanged("Sc2")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Sc3() As Single
            Get
                Return Me.Sc3Field
            End Get
            Set
                If (Me.Sc3Field.Equals(value) <> true) Then
                    Me.Sc3Field = value
                    Me.RaisePropertyChanged("Sc3")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Numbering starts at 4 so these members follow the four unnumbered ones. Gaps in Order
        ''' values are allowed, because only their relative order counts.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)>  _
        Public Property ProvvAg() As Single
            Get
                Return Me.ProvvAgField
            End Get
            Set
                If (Me.ProvvAgField.Equals(value) <> true) Then
                    Me.ProvvAgField = value
                    Me.RaisePropertyChanged("ProvvAg")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=5)>  _
        Public Property ImpProvvAg() As Double
            Get
                Return Me.ImpProvvAgField
            End Get
            Set
                If (Me.ImpProvvAgField.Equals(value) <> true) Then
                    Me.ImpProvvAgField = value
                    Me.RaisePropertyChanged("ImpProvvAg")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=6)>  _
        Public Property ProvvSub() As Single
            Get
                Return Me.ProvvSubField
            End Get
            Set
                If (Me.ProvvSubField.Equals(value) <> true) Then
                    Me.ProvvSubField = value
                    Me.RaisePropertyChanged("ProvvSub")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=7)>  _
        Public Property ImpProvvSub() As Double
            Get
                Return Me.ImpProvvSubField
            End Get
            Set
                If (Me.ImpProvvSubField.Equals(value) <> true) Then
                    Me.ImpProvvSubField = value
                    Me.RaisePropertyChanged("ImpProvvSub")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' DesAgg and Note are the only optional members here. All eight numeric members are
        ''' required, so a GEA_Prezzi element lacking any of them fails to deserialize.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public Property DesAgg() As String
            Get
                Return Me.DesAggField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DesAggField, value) <> true) Then
                    Me.DesAggField = value
                    Me.RaisePropertyChanged("DesAgg")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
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
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Same delegate-copy pattern as in ServiceClsMaga, for the same reason.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<summary>
    '''Entità preso dallo WCF service
    '''</summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Maga_DistintaBase", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class Maga_DistintaBase
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Maga_DistintaBase is the element type of ServiceClsMaga.aDistintaBases. Each array
        ''' element is an independent object with its own PropertyChanged, which the owning record
        ''' does not observe.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' CodFiglio is a plain string. Nothing in this class checks it against a ServiceClsMaga
        ''' Codice or any other value.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CodFiglioField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NoteField As String
        
        Private QtaField As Single
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PosDisField As String
        
        Private NoMovMagCompField As Boolean
        
        ''' <summary>
        ''' Same store for unmatched elements as in the other two classes, hidden from designers and
        ''' set without notification.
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
        ''' CodFiglio, Descri, Note and Qta have no Order, so they are written alphabetically in
        ''' exactly that sequence. PosDis at Order 4 and NoMovMagComp at Order 5 follow them.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property CodFiglio() As String
            Get
                Return Me.CodFiglioField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CodFiglioField, value) <> true) Then
                    Me.CodFiglioField = value
                    Me.RaisePropertyChanged("CodFiglio")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Descri() As String
            Get
                Return Me.DescriField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DescriField, value) <> true) Then
                    Me.DescriField = value
                    Me.RaisePropertyChanged("Descri")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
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
        
        ''' <summary>
        ''' Qta and NoMovMagComp are the only required members of this class. The four string
        ''' members are optional and are omitted while Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Qta() As Single
            Get
                Return Me.QtaField
            End Get
            Set
                If (Me.QtaField.Equals(value) <> true) Then
                    Me.QtaField = value
                    Me.RaisePropertyChanged("Qta")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property PosDis() As String
            Get
                Return Me.PosDisField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PosDisField, value) <> true) Then
                    Me.PosDisField = value
                    Me.RaisePropertyChanged("PosDis")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' A required Boolean with the default EmitDefaultValue is always written, False included.
        ''' Readers can therefore tell False apart from a missing element, which fails
        ''' deserialization.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=5)>  _
        Public Property NoMovMagComp() As Boolean
            Get
                Return Me.NoMovMagCompField
            End Get
            Set
                ' Boolean.Equals means only a real flip, from False to True or back, raises
                ' PropertyChanged.
                If (Me.NoMovMagCompField.Equals(value) <> true) Then
                    Me.NoMovMagCompField = value
                    Me.RaisePropertyChanged("NoMovMagComp")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Each element of aDistintaBases raises its own event, so a listener must subscribe to
        ''' every element to follow edits made to them.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
End Namespace
