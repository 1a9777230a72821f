Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Documenti_Riga", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class Documenti_Riga
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Product row of a document, nested in FattureCliente_Riga.Prodotto. This field is not
        ''' written by formatter-based serialization because of NonSerialized. The
        ''' DataContractSerializer fills it with any incoming elements this contract does not
        ''' declare and writes them back out on the next serialization.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets formatter-based deserialization of this Serializable type accept a
        ''' stream that lacks this string field and leave it Nothing. The data-contract rules on the
        ''' matching property are separate from this.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ArtField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VarField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescrArtField As String
        
        ''' <summary>
        ''' Unlike the string fields, this field and the other non-string fields below carry no
        ''' OptionalField mark. Formatter-based deserialization therefore expects them to be present
        ''' in the stream.
        ''' </summary>
        Private QtaField As GEA_Quantita
        
        Private PreField As GEA_Prezzi
        
        Private ImportoField As Double
        
        Private Importo_InEuroField As Double
        
        Private ImpProvv_SegnalatoreField As Double
        
        Private IvaField As GEA_IVA
        
        Private TotaleIVA_Add1CentField As Boolean
        
        Private TotaleIVA_ForzataField As Double
        
        Private TotContrConaiField As Double
        
        Private ImpConaiField As Double
        
        Private JollyField As GEA_Jolly
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MatrField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ContropartitaField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Contropartita_DescField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Articoli_AccessoriField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NoteField As String
        
        Private StNoteCodaField As Boolean
        
        ''' <summary>
        ''' Browsable(false) keeps this bookkeeping property out of property grids and designers.
        ''' The setter raises no PropertyChanged, unlike every data property.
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
        ''' With no Order given, Art and Var are written before all ordered members, alphabetically
        ''' between themselves, so Art precedes Var. Because of EmitDefaultValue false, a Nothing
        ''' value produces no element at all.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Art() As String
            Get
                Return Me.ArtField
            End Get
            Set
                ' Strings are compared by reference, not by content. Assigning a different String
                ' instance with equal text still stores it and raises PropertyChanged.
                ' Re-assigning the very same instance does nothing.
                If (Object.ReferenceEquals(Me.ArtField, value) <> true) Then
                    Me.ArtField = value
                    Me.RaisePropertyChanged("Art")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Var() As String
            Get
                Return Me.VarField
            End Get
            Set
                If (Object.ReferenceEquals(Me.VarField, value) <> true) Then
                    Me.VarField = value
                    Me.RaisePropertyChanged("Var")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order 2 places DescrArt right after the unordered Art and Var. Gaps in the Order
        ''' numbers, such as the absence of 1, only affect sequence, not validity.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property DescrArt() As String
            Get
                Return Me.DescrArtField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DescrArtField, value) <> true) Then
                    Me.DescrArtField = value
                    Me.RaisePropertyChanged("DescrArt")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired combined with EmitDefaultValue false means Qta must not be Nothing when
        ''' serialized, or the serializer throws instead of silently dropping it. On reading, a
        ''' missing element also fails. The same holds for Pre, Iva and Jolly.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=3)>  _
        Public Property Qta() As GEA_Quantita
            Get
                Return Me.QtaField
            End Get
            Set
                If (Object.ReferenceEquals(Me.QtaField, value) <> true) Then
                    Me.QtaField = value
                    Me.RaisePropertyChanged("Qta")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=4)>  _
        Public Property Pre() As GEA_Prezzi
            Get
                Return Me.PreField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PreField, value) <> true) Then
                    Me.PreField = value
                    Me.RaisePropertyChanged("Pre")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Value-type members marked IsRequired without EmitDefaultValue are always written, even
        ''' when they are 0. An incoming message that omits one of them fails deserialization.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=5)>  _
        Public Property Importo() As Double
            Get
                Return Me.ImportoField
            End Get
            Set
                ' Double.Equals treats NaN as equal to NaN and 0.0 as equal to -0.0. Setting NaN
                ' twice, or switching from 0.0 to -0.0, therefore raises no PropertyChanged, and
                ' the second case does not even store the new sign.
                If (Me.ImportoField.Equals(value) <> true) Then
                    Me.ImportoField = value
                    Me.RaisePropertyChanged("Importo")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=6)>  _
        Public Property Importo_InEuro() As Double
            Get
                Return Me.Importo_InEuroField
            End Get
            Set
                If (Me.Importo_InEuroField.Equals(value) <> true) Then
                    Me.Importo_InEuroField = value
                    Me.RaisePropertyChanged("Importo_InEuro")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=7)>  _
        Public Property ImpProvv_Segnalatore() As Double
            Get
                Return Me.ImpProvv_SegnalatoreField
            End Get
            Set
                If (Me.ImpProvv_SegnalatoreField.Equals(value) <> true) Then
                    Me.ImpProvv_SegnalatoreField = value
                    Me.RaisePropertyChanged("ImpProvv_Segnalatore")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=8)>  _
        Public Property Iva() As GEA_IVA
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
        ''' Always written as true or false because it is required and has no EmitDefaultValue
        ''' false. A false value is still sent explicitly.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=9)>  _
        Public Property TotaleIVA_Add1Cent() As Boolean
            Get
                Return Me.TotaleIVA_Add1CentField
            End Get
            Set
                If (Me.TotaleIVA_Add1CentField.Equals(value) <> true) Then
                    Me.TotaleIVA_Add1CentField = value
                    Me.RaisePropertyChanged("TotaleIVA_Add1Cent")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Same contract as the other required Doubles: always emitted, and 0 is a real value on
        ''' the wire rather than an absent one.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=10)>  _
        Public Property TotaleIVA_Forzata() As Double
            Get
                Return Me.TotaleIVA_ForzataField
            End Get
            Set
                If (Me.TotaleIVA_ForzataField.Equals(value) <> true) Then
                    Me.TotaleIVA_ForzataField = value
                    Me.RaisePropertyChanged("TotaleIVA_Forzata")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=11)>  _
        Public Property TotContrConai() As Double
            Get
                Return Me.TotContrConaiField
            End Get
            Set
                If (Me.TotContrConaiField.Equals(value) <> true) Then
                    Me.TotContrConaiField = value
                    Me.RaisePropertyChanged("TotContrConai")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=12)>  _
        Public Property ImpConai() As Double
            Get
                Return Me.ImpConaiField
            End Get
            Set
                If (Me.ImpConaiField.Equals(value) <> true) Then
                    Me.ImpConaiField = value
                    Me.RaisePropertyChanged("ImpConai")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Last required reference member of this row. Serializing a row whose Jolly is still
        ''' Nothing throws.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=13)>  _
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
        ''' From Matr through Note, the strings are optional both ways. Nothing is omitted on write,
        ''' and an absent element leaves the property Nothing on read rather than raising an error.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=14)>  _
        Public Property Matr() As String
            Get
                Return Me.MatrField
            End Get
            Set
                If (Object.ReferenceEquals(Me.MatrField, value) <> true) Then
                    Me.MatrField = value
                    Me.RaisePropertyChanged("Matr")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=15)>  _
        Public Property Contropartita() As String
            Get
                Return Me.ContropartitaField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ContropartitaField, value) <> true) Then
                    Me.ContropartitaField = value
                    Me.RaisePropertyChanged("Contropartita")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=16)>  _
        Public Property Contropartita_Desc() As String
            Get
                Return Me.Contropartita_DescField
            End Get
            Set
                If (Object.ReferenceEquals(Me.Contropartita_DescField, value) <> true) Then
                    Me.Contropartita_DescField = value
                    Me.RaisePropertyChanged("Contropartita_Desc")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=17)>  _
        Public Property Articoli_Accessori() As String
            Get
                Return Me.Articoli_AccessoriField
            End Get
            Set
                If (Object.ReferenceEquals(Me.Articoli_AccessoriField, value) <> true) Then
                    Me.Articoli_AccessoriField = value
                    Me.RaisePropertyChanged("Articoli_Accessori")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=18)>  _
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
        ''' Highest Order in this class, so StNoteCoda is the final element of a serialized row. As
        ''' a required Boolean, it is always present.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=19)>  _
        Public Property StNoteCoda() As Boolean
            Get
                Return Me.StNoteCodaField
            End Get
            Set
                If (Me.StNoteCodaField.Equals(value) <> true) Then
                    Me.StNoteCodaField = value
                    Me.RaisePropertyChanged("StNoteCoda")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Each property setter below raises this event only after the backing field has been
        ''' updated, so handlers that read the property see the new value.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected so that derived or partial code can raise notifications with the same naming.
        ''' RaiseEvent is a no-op when no handler is attached, so no null check is needed.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GEA_Quantita", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class GEA_Quantita
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Quantity block of a product row, reached through Documenti_Riga.Qta. It holds a unit
        ''' string, a numeric quantity and a text form of the quantity, with the same ExtensionData
        ''' round-trip handling as the other classes.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UnMisField As String
        
        ''' <summary>
        ''' Single keeps about 7 significant digits. For example, 16777217 cannot be represented and
        ''' is stored as 16777216, so large or very precise quantities lose digits here.
        ''' </summary>
        Private QtaField As Single
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Qta_TCField As String
        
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
        ''' UnMis has no Order, so it is written before Qta (Order 1) and Qta_TC (Order 2).
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property UnMis() As String
            Get
                Return Me.UnMisField
            End Get
            Set
                If (Object.ReferenceEquals(Me.UnMisField, value) <> true) Then
                    Me.UnMisField = value
                    Me.RaisePropertyChanged("UnMis")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
        Public Property Qta() As Single
            Get
                Return Me.QtaField
            End Get
            Set
                ' Single.Equals follows the same rules as Double.Equals: NaN equals NaN and 0
                ' equals -0, so these assignments raise no event.
                If (Me.QtaField.Equals(value) <> true) Then
                    Me.QtaField = value
                    Me.RaisePropertyChanged("Qta")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Kept as a separate optional string next to the numeric Qta. The two values are
        ''' independent fields, and setting one never updates the other.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property Qta_TC() As String
            Get
                Return Me.Qta_TCField
            End Get
            Set
                If (Object.ReferenceEquals(Me.Qta_TCField, value) <> true) Then
                    Me.Qta_TCField = value
                    Me.RaisePropertyChanged("Qta_TC")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ServiceClsFatture", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class ServiceClsFatture
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Outer invoice object exchanged with the service. Every member is optional on the wire,
        ''' so a message with none of them still deserializes, with every property left Nothing.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NumeroField As String
        
        ''' <summary>
        ''' Unlike Prodotto in FattureCliente_Riga, this nested object is optional. When Nothing it
        ''' is simply left out rather than causing a serialization error.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DatiDocField As ServiceClsDOcumenti
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MagazField As String
        
        ''' <summary>
        ''' A Nothing array is omitted from the XML. An empty array is written as an empty element
        ''' and read back as a zero-length array, so the two cases stay distinguishable for callers.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private aRigheField() As FattureCliente_Riga
        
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property DatiDoc() As ServiceClsDOcumenti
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property Magaz() As String
            Get
                Return Me.MagazField
            End Get
            Set
                If (Object.ReferenceEquals(Me.MagazField, value) <> true) Then
                    Me.MagazField = value
                    Me.RaisePropertyChanged("Magaz")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property aRighe() As FattureCliente_Riga()
            Get
                Return Me.aRigheField
            End Get
            Set
                ' Only replacing the whole array raises PropertyChanged. Writing into an element,
                ' such as aRighe(0) = x, changes the contents without any notification.
                If (Object.ReferenceEquals(Me.aRigheField, value) <> true) Then
                    Me.aRigheField = value
                    Me.RaisePropertyChanged("aRighe")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Optional string written last (Order 4). Nothing produces no element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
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
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="FattureCliente_Riga", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class FattureCliente_Riga
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' One invoice line inside ServiceClsFatture.aRighe. It pairs a Documenti_Riga_Testata
        ''' header in DatiTestata with a Documenti_Riga product row in Prodotto, plus lot, reference
        ''' and order fields.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Together with ProdottoField, this field has no OptionalField mark, so formatter-based
        ''' deserialization expects both to be present.
        ''' </summary>
        Private DatiTestataField As Documenti_Riga_Testata
        
        Private ProdottoField As Documenti_Riga
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Lotto1Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Lotto2Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DipendenteField As String
        
        Private NonStampaPrezzoField As Boolean
        
        Private RifBolField As GEA_RiferimentoDDT
        
        Private RifRicFiscField As Single
        
        Private NumOrdField As Long
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Utility_ArticoloMagazField As String
        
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
        ''' DatiTestata and Prodotto have no Order, so they are written first, in alphabetical
        ''' order. Both are required and both have EmitDefaultValue false, so each must be
        ''' non-Nothing before serialization or the serializer throws.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false)>  _
        Public Property DatiTestata() As Documenti_Riga_Testata
            Get
                Return Me.DatiTestataField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DatiTestataField, value) <> true) Then
                    Me.DatiTestataField = value
                    Me.RaisePropertyChanged("DatiTestata")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The nested row brings its own required members with it. Serializing a line succeeds only
        ''' if Prodotto.Qta, Pre, Iva and Jolly are also set.
        ''' </summary>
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
        ''' Lotto1 and Lotto2 are independent optional strings. Either can be Nothing without
        ''' affecting the other.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property Lotto1() As String
            Get
                Return Me.Lotto1Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.Lotto1Field, value) <> true) Then
                    Me.Lotto1Field = value
                    Me.RaisePropertyChanged("Lotto1")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property Dipendente() As String
            Get
                Return Me.DipendenteField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DipendenteField, value) <> true) Then
                    Me.DipendenteField = value
                    Me.RaisePropertyChanged("Dipendente")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Required Boolean, so false is still written explicitly and an incoming message must
        ''' include it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=5)>  _
        Public Property NonStampaPrezzo() As Boolean
            Get
                Return Me.NonStampaPrezzoField
            End Get
            Set
                If (Me.NonStampaPrezzoField.Equals(value) <> true) Then
                    Me.NonStampaPrezzoField = value
                    Me.RaisePropertyChanged("NonStampaPrezzo")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Required reference with EmitDefaultValue false: a Nothing RifBol makes serialization of
        ''' the whole line fail.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, EmitDefaultValue:=false, Order:=6)>  _
        Public Property RifBol() As GEA_RiferimentoDDT
            Get
                Return Me.RifBolField
            End Get
            Set
                If (Object.ReferenceEquals(Me.RifBolField, value) <> true) Then
                    Me.RifBolField = value
                    Me.RaisePropertyChanged("RifBol")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Stored as Single, so only about 7 significant digits survive. Whole numbers above
        ''' 16777216 can change when stored, for example 16777217 becomes 16777216.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=7)>  _
        Public Property RifRicFisc() As Single
            Get
                Return Me.RifRicFiscField
            End Get
            Set
                If (Me.RifRicFiscField.Equals(value) <> true) Then
                    Me.RifRicFiscField = value
                    Me.RaisePropertyChanged("RifRicFisc")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Long holds 64-bit whole numbers. As a required member, 0 is still written and the
        ''' element must be present on read.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=8)>  _
        Public Property NumOrd() As Long
            Get
                Return Me.NumOrdField
            End Get
            Set
                If (Me.NumOrdField.Equals(value) <> true) Then
                    Me.NumOrdField = value
                    Me.RaisePropertyChanged("NumOrd")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Final optional member (Order 9). Nothing is omitted from the XML.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public Property Utility_ArticoloMagaz() As String
            Get
                Return Me.Utility_ArticoloMagazField
            End Get
            Set
                If (Object.ReferenceEquals(Me.Utility_ArticoloMagazField, value) <> true) Then
                    Me.Utility_ArticoloMagazField = value
                    Me.RaisePropertyChanged("Utility_ArticoloMagaz")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Raised from RaisePropertyChanged below with the exact property name, which binding code
        ''' can match against the public member names.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Builds a new PropertyChangedEventArgs on each change. Nothing is raised when there are
        ''' no subscribers.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
