' Defines five request-body data contracts whose plain String fields the WCF
' DataContractSerializer turns into XML elements for a SOAP call. A caller fills an instance in
' one of two ways: field by field after the parameterless constructor, or all at once through the
' full constructor. The serializer then writes the fields in ascending Order under the namespace
' set on each class. Every member sets EmitDefaultValue to false, so any field still Nothing is
' left out of the message. Every class ends with the same three fields, CAMPO_LIBERO, CTRLVersion
' and CtrlKeyX6, in its highest three Order slots, so these travel with each request whatever its
' other content.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members rather than into them.
    ''' EditorBrowsable Advanced lets editors hide the type from default completion lists.
    ''' DataContract qualifies every element with the namespace given here, so changing it renames
    ''' all elements as the receiving side sees them.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class UTL_GN5_GetPPKRequestBody
        
        ''' <summary>
        ''' The serializer emits members in ascending Order, so RagSocInput is written first and
        ''' CtrlKeyX6, at Order 5, last. Renumbering reorders the XML even if no field is renamed.
        ''' With EmitDefaultValue false, a Nothing value leaves this element out entirely instead of
        ''' writing it as nil.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSocInput As String
        
        ''' <summary>
        ''' MotivoGetPPK and FunzioneInput fill slots 1 and 2, between RagSocInput and the shared
        ''' trailing fields; no other class in this file has them.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public MotivoGetPPK As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public FunzioneInput As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CAMPO_LIBERO As String
        
        ''' <summary>
        ''' CTRLVersion and CtrlKeyX6 keep their names in every class here, but not their Order
        ''' numbers. CtrlKeyX6 is Order 5 in this class and 26 in UTL_GN5_StartRequestBody, so
        ''' shared code can set them by name but must not assume a slot.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CTRLVersion As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public CtrlKeyX6 As String
        
        ''' <summary>
        ''' Leaves all six fields Nothing; any field not assigned afterwards is simply omitted from
        ''' the serialized body.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameters follow the Order sequence, so the first argument lands at Order 0 and the
        ''' sixth at Order 5. Because all six are String, swapping two arguments still compiles and
        ''' sends each value under the wrong element.
        ''' </summary>
        Public Sub New(ByVal RagSocInput As String, ByVal MotivoGetPPK As String, ByVal FunzioneInput As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String)
            MyBase.New
            ' Me. is required because each parameter shares its field's name; without it the line
            ' would assign the parameter to itself and the field would stay Nothing.
            Me.RagSocInput = RagSocInput
            Me.MotivoGetPPK = MotivoGetPPK
            Me.FunzioneInput = FunzioneInput
            Me.CAMPO_LIBERO = CAMPO_LIBERO
            Me.CTRLVersion = CTRLVersion
            Me.CtrlKeyX6 = CtrlKeyX6
        End Sub
    End Class
    
    ''' <summary>
    ''' Carries 27 fields, Order 0 through 26. The first 19, RagSoc through NoteAz, match
    ''' UTL_GN5_VerifyAnagRequestBody name for name and slot for slot, so those can be copied across
    ''' one to one.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class UTL_GN5_StartRequestBody
        
        ''' <summary>
        ''' RagSoc heads the field list in four of the five classes; UTL_GN5_GetPPKRequestBody uses
        ''' RagSocInput instead, so code that sets it by name must handle that class separately.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSoc As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Indi As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Zip As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Com As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Prov As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Stato As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public PIVA As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public CFIS As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public Tel As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public Fax As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public Email As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public Referente As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=12)>  _
        Public Settore As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=13)>  _
        Public DescrAtt As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=14)>  _
        Public Dimensioni As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=15)>  _
        Public Skype As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=16)>  _
        Public Web As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=17)>  _
        Public SedeLegale As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=18)>  _
        Public NoteAz As String
        
        ''' <summary>
        ''' Blob is Order 19 here but 20 in UTL_GN5_VerifyAnagRequestBody, where Fonte takes slot
        ''' 19. Values moved between the two classes must therefore be matched by field name, not by
        ''' position.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=19)>  _
        Public Blob As String
        
        ''' <summary>
        ''' CodID, PremiumKEY, Utente and DatiInst, at Order 20 to 23, appear only in this class.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=20)>  _
        Public CodID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=21)>  _
        Public PremiumKEY As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=22)>  _
        Public Utente As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=23)>  _
        Public DatiInst As String
        
        ''' <summary>
        ''' The shared trailing fields start at Order 24 here, right after DatiInst. A new member
        ''' given a higher Order would be written after CtrlKeyX6 instead of before the trailing
        ''' group.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=24)>  _
        Public CAMPO_LIBERO As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=25)>  _
        Public CTRLVersion As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=26)>  _
        Public CtrlKeyX6 As String
        
        ''' <summary>
        ''' Starts with every field Nothing, which suits filling only the fields a given call needs,
        ''' since untouched ones never appear in the XML.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Takes all 27 values in Order sequence. With this many String parameters, a call that
        ''' swaps, for example, Blob and CodID compiles silently, so named arguments are the way to
        ''' keep long calls correct.
        ''' </summary>
        Public Sub New(ByVal RagSoc As String, ByVal Indi As String, ByVal Zip As String, ByVal Com As String, ByVal Prov As String, ByVal Stato As String, ByVal PIVA As String, ByVal CFIS As String, ByVal Tel As String, ByVal Fax As String, ByVal Email As String, ByVal Referente As String, ByVal Settore As String, ByVal DescrAtt As String, ByVal Dimensioni As String, ByVal Skype As String, ByVal Web As String, ByVal SedeLegale As String, ByVal NoteAz As String, ByVal Blob As String, ByVal CodID As String, ByVal PremiumKEY As String, ByVal Utente As String, ByVal DatiInst As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String)
            MyBase.New
            ' Each line copies one parameter into its same-named field, qualified with Me. because
            ' the parameter shadows the field.
            Me.RagSoc = RagSoc
            Me.Indi = Indi
            Me.Zip = Zip
            Me.Com = Com
            Me.Prov = Prov
            Me.Stato = Stato
            Me.PIVA = PIVA
            Me.CFIS = CFIS
            Me.Tel = Tel
            Me.Fax = Fax
            Me.Email = Email
            Me.Referente = Referente
            Me.Settore = Settore
            Me.DescrAtt = DescrAtt
            Me.Dimensioni = Dimensioni
            Me.Skype = Skype
            Me.Web = Web
            Me.SedeLegale = SedeLegale
            Me.NoteAz = NoteAz
            Me.Blob = Blob
            Me.CodID = CodID
            Me.PremiumKEY = PremiumKEY
            Me.Utente = Utente
            Me.DatiInst = DatiInst
            Me.CAMPO_LIBERO = CAMPO_LIBERO
            Me.CTRLVersion = CTRLVersion
            Me.CtrlKeyX6 = CtrlKeyX6
        End Sub
    End Class
    
    ''' <summary>
    ''' Same layout as UTL_GN5_StartRequestBody up to NoteAz at Order 18, then Fonte, Blob and the
    ''' three shared trailing fields. That makes 24 fields in total, Order 0 through 23.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class UTL_GN5_VerifyAnagRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSoc As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Indi As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Zip As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Com As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Prov As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Stato As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public PIVA As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public CFIS As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public Tel As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public Fax As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public Email As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public Referente As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=12)>  _
        Public Settore As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=13)>  _
        Public DescrAtt As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=14)>  _
        Public Dimensioni As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=15)>  _
        Public Skype As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=16)>  _
        Public Web As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=17)>  _
        Public SedeLegale As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=18)>  _
        Public NoteAz As String
        
        ''' <summary>
        ''' Fonte at Order 19 is the one member this class has and UTL_GN5_StartRequestBody lacks.
        ''' It pushes Blob to 20 and CAMPO_LIBERO, CTRLVersion and CtrlKeyX6 to 21, 22 and 23.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=19)>  _
        Public Fonte As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=20)>  _
        Public Blob As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=21)>  _
        Public CAMPO_LIBERO As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=22)>  _
        Public CTRLVersion As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=23)>  _
        Public CtrlKeyX6 As String
        
        ''' <summary>
        ''' Leaves all 24 fields Nothing, so each one a caller skips is dropped from the request.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameter sequence follows Order, with Fonte inserted before Blob. The 20th argument is
        ''' therefore Fonte here but Blob in the UTL_GN5_StartRequestBody constructor, so an
        ''' argument list written for one will not line up with the other.
        ''' </summary>
        Public Sub New(ByVal RagSoc As String, ByVal Indi As String, ByVal Zip As String, ByVal Com As String, ByVal Prov As String, ByVal Stato As String, ByVal PIVA As String, ByVal CFIS As String, ByVal Tel As String, ByVal Fax As String, ByVal Email As String, ByVal Referente As String, ByVal Settore As String, ByVal DescrAtt As String, ByVal Dimensioni As String, ByVal Skype As String, ByVal Web As String, ByVal SedeLegale As String, ByVal NoteAz As String, ByVal Fonte As String, ByVal Blob As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String)
            MyBase.New
            Me.RagSoc = RagSoc
            Me.Indi = Indi
            Me.Zip = Zip
            Me.Com = Com
            Me.Prov = Prov
            Me.Stato = Stato
            Me.PIVA = PIVA
            Me.CFIS = CFIS
            Me.Tel = Tel
            Me.Fax = Fax
            Me.Email = Email
            Me.Referente = Referente
            Me.Settore = Settore
            Me.DescrAtt = DescrAtt
            Me.Dimensioni = Dimensioni
            Me.Skype = Skype
            Me.Web = Web
            Me.SedeLegale = SedeLegale
            Me.NoteAz = NoteAz
            ' Fonte is assigned before Blob, mirroring their Order values 19 and 20.
            Me.Fonte = Fonte
            Me.Blob = Blob
            Me.CAMPO_LIBERO = CAMPO_LIBERO
            Me.CTRLVersion = CTRLVersion
            Me.CtrlKeyX6 = CtrlKeyX6
        End Sub
    End Class
    
    ''' <summary>
    ''' Holds RagSoc first, then Source, DescErr and DescErrPlus, then the shared trailing fields at
    ''' Order 4 to 6, seven fields in all.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class UTL_GN5_ErrorRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSoc As String
        
        ''' <summary>
        ''' RagSoc and Source keep the same names and slots, 0 and 1, as in UTL_GN5_LogRequestBody,
        ''' so the two bodies differ only from Order 2 on.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Source As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public DescErr As String
        
        ''' <summary>
        ''' DescErrPlus at Order 3 puts the shared trailing fields one slot later than in the log
        ''' body: CAMPO_LIBERO is 4 here and 3 there.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public DescErrPlus As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CAMPO_LIBERO As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public CTRLVersion As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public CtrlKeyX6 As String
        
        ''' <summary>
        ''' Leaves all seven fields Nothing; unset ones are omitted when serialized.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments map positionally to Order 0 through 6, so DescErr and DescErrPlus, both
        ''' String, can be swapped by mistake without any compile error.
        ''' </summary>
        Public Sub New(ByVal RagSoc As String, ByVal Source As String, ByVal DescErr As String, ByVal DescErrPlus As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String)
            MyBase.New
            Me.RagSoc = RagSoc
            Me.Source = Source
            Me.DescErr = DescErr
            Me.DescErrPlus = DescErrPlus
            Me.CAMPO_LIBERO = CAMPO_LIBERO
            Me.CTRLVersion = CTRLVersion
            Me.CtrlKeyX6 = CtrlKeyX6
        End Sub
    End Class
    
    ''' <summary>
    ''' Holds six fields, Order 0 to 5, with a single DescLog at Order 2 where the error body has
    ''' DescErr and DescErrPlus.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class UTL_GN5_LogRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSoc As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Source As String
        
        ''' <summary>
        ''' DescLog at Order 2 is the only member that separates this layout from
        ''' UTL_GN5_GetPPKRequestBody's count of six. Its neighbours RagSoc and Source differ in
        ''' name from that class's fields, so the two cannot be copied across by position.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public DescLog As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CAMPO_LIBERO As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CTRLVersion As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public CtrlKeyX6 As String
        
        ''' <summary>
        ''' Leaves all six fields Nothing; any still unset at send time are left out of the XML.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameters follow Order 0 through 5, so the last three arguments always fill the shared
        ''' trailing fields.
        ''' </summary>
        Public Sub New(ByVal RagSoc As String, ByVal Source As String, ByVal DescLog As String, ByVal CAMPO_LIBERO As String, ByVal CTRLVersion As String, ByVal CtrlKeyX6 As String)
            MyBase.New
            Me.RagSoc = RagSoc
            Me.Source = Source
            Me.DescLog = DescLog
            Me.CAMPO_LIBERO = CAMPO_LIBERO
            Me.CTRLVersion = CTRLVersion
            ' Like every constructor in this file, this one assigns CtrlKeyX6 last, matching its
            ' place as the highest Order in its class.
            Me.CtrlKeyX6 = CtrlKeyX6
        End Sub
    End Class
    
End Namespace
