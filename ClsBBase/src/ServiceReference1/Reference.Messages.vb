' Message contracts of the DbService operations (request/response wrappers and the bodies the
' client fills), in the form the service-reference tooling writes them.
Namespace ServiceReference1

    ''' <summary>
    ''' Request envelope for UTL_GN_VerifyPREMIUMLic. With IsWrapped false, no element is written
    ''' for this class itself. The SOAP body holds only the element produced from the Body field, so
    ''' the wire shape depends solely on that member's Name and namespace and on the body type's
    ''' data contract. Every request and response class below follows this same two-layer pattern.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN_VerifyPREMIUMLicRequest
        ''' <summary>
        ''' The XML element name comes from Name, not from the VB field name. Renaming the field is
        ''' harmless, but changing Name or Namespace stops the element from matching the operation
        ''' element the other side expects.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN_VerifyPREMIUMLic", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN_VerifyPREMIUMLicRequestBody
        ''' <summary>
        ''' Leaves Body as Nothing, so the instance is only a complete message once Body is
        ''' assigned, either directly or through the other constructor.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Keeps a reference to the caller's body object rather than a copy, so changes made to
        ''' that object before the call goes out still end up in the message.
        ''' </summary>
        Public Sub New(ByVal Body As UTL_GN_VerifyPREMIUMLicRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope. On receipt Body is filled from the UTL_GN_VerifyPREMIUMLicResponse element,
    ''' and callers read the outcome through Body.UTL_GN_VerifyPREMIUMLicResult.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN_VerifyPREMIUMLicResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN_VerifyPREMIUMLicResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN_VerifyPREMIUMLicResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN_VerifyPREMIUMLicResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Holds the single string result of UTL_GN_VerifyPREMIUMLic. The DataMember sets no Name, so
    ''' the field name itself is the XML element name; renaming the field changes the wire format
    ''' and replies would no longer populate it.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN_VerifyPREMIUMLicResponseBody
        ''' <summary>
        ''' With EmitDefaultValue false, a Nothing value is left out of the XML entirely, and an
        ''' absent element leaves the field Nothing on read. An absent result and a Nothing result
        ''' therefore look identical to the caller.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GN_VerifyPREMIUMLicResult As String
    End Class

    ''' <summary>
    ''' Input for UTL_GN_GetPremiumKey: one string named RagSocInput. Its element name differs from
    ''' the RagSoc member used by the UTL_GN5 bodies, so values cannot move between the two kinds of
    ''' body by matching names.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN_GetPremiumKeyRequestBody
        ''' <summary>
        ''' Written only when not Nothing; as the sole member at Order 0 it is the only child of the
        ''' UTL_GN_GetPremiumKey element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSocInput As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_GN_GetPremiumKey. As with every envelope
    ''' here, the parameterless constructor leaves Body Nothing.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN_GetPremiumKeyRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN_GetPremiumKey", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN_GetPremiumKeyRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN_GetPremiumKeyRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope; the key text arrives in Body.UTL_GN_GetPremiumKeyResult once the
    ''' UTL_GN_GetPremiumKeyResponse element is read.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN_GetPremiumKeyResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN_GetPremiumKeyResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN_GetPremiumKeyResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN_GetPremiumKeyResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Single-string result holder. If the reply omits the element, UTL_GN_GetPremiumKeyResult
    ''' stays Nothing, so code that uses it directly has to allow for Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN_GetPremiumKeyResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GN_GetPremiumKeyResult As String
    End Class

    ''' <summary>
    ''' Data contract with no members, because UTL_GN5_GetDate takes no input. An instance
    ''' serializes as an empty UTL_GN5_GetDate element, and that element alone names the operation
    ''' in the message.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_GetDateRequestBody
    End Class

    ''' <summary>
    ''' Because the body type has no members, New UTL_GN5_GetDateRequest(New
    ''' UTL_GN5_GetDateRequestBody()) is a complete request.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_GetDateRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_GetDate", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_GetDateRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_GetDateRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope. The date comes back as text in Body.UTL_GN5_GetDateResult rather than as a
    ''' Date value, so any conversion, together with its format and culture rules, falls to the
    ''' caller.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_GetDateResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_GetDateResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_GetDateResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_GetDateResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The result is declared String; parsing it into a Date is left to whoever reads it, and a
    ''' missing element leaves it Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_GetDateResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GN5_GetDateResult As String
    End Class

    ''' <summary>
    ''' Request envelope for UTL_GN5_GetPPK; only the element name UTL_GN5_GetPPK ties this class
    ''' and its body to that operation.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_GetPPKRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_GetPPK", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_GetPPKRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_GetPPKRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope read from the UTL_GN5_GetPPKResponse element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_GetPPKResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_GetPPKResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_GetPPKResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_GetPPKResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' One string result; when the element is absent it remains Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_GetPPKResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GN5_GetPPKResult As String
    End Class

    ''' <summary>
    ''' Input for UTL_GN5_Start: 27 string members at Order 0 through 26. The data contract
    ''' serializer writes and expects elements in Order sequence, so inserting a member or
    ''' renumbering one changes the element order on the wire. The other side would then skip or
    ''' misplace the values that follow.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_StartRequestBody
        ''' <summary>
        ''' Every member is a String with EmitDefaultValue false. A member left Nothing is simply
        ''' not written, so a caller needs to set only the fields it has values for, and the rest
        ''' travel as missing elements.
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
        ''' Blob is a String, not a Byte array, so binary content has to be encoded as text before
        ''' it is placed here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=19)>  _
        Public Blob As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=20)>  _
        Public CodID As String
        ''' <summary>
        ''' PremiumKEY sits at Order 21, after CodID. The UTL_GN5_VerifyAnag body has neither
        ''' member, which is one reason its later Order numbers differ from this class.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=21)>  _
        Public PremiumKEY As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=22)>  _
        Public Utente As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=23)>  _
        Public DatiInst As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=24)>  _
        Public CAMPO_LIBERO As String
        ''' <summary>
        ''' CAMPO_LIBERO, CTRLVersion and CtrlKeyX6 close this body. They also close the Error, Log,
        ''' WriteBinaryFile, WriteTextFile, SERVICE_WriteFile, SERVICE_ReadFile and VerifyAnag
        ''' bodies, always as the last three members but at different Order numbers.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=25)>  _
        Public CTRLVersion As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=26)>  _
        Public CtrlKeyX6 As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_GN5_Start; the 27-member body above is its
    ''' entire payload.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_StartRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_Start", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_StartRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_StartRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for UTL_GN5_Start, filled from the UTL_GN5_StartResponse element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_StartResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_StartResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_StartResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_StartResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The reply carries a single string. As with the other results here, Nothing and an absent
    ''' element cannot be told apart.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_StartResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GN5_StartResult As String
    End Class

    ''' <summary>
    ''' Input for UTL_GN5_VerifyAnag. Its first 19 members (Order 0 through 18) match
    ''' UTL_GN5_StartRequestBody name for name, but from Order 19 it diverges. Fonte is inserted and
    ''' CodID, PremiumKEY, Utente and DatiInst are absent, so Blob is Order 20 here versus 19 there.
    ''' Copy values between the two classes by field name, never by position.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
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
        ''' Fonte exists only in this body; UTL_GN5_StartRequestBody has nothing at the matching
        ''' position.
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
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_GN5_VerifyAnag.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_VerifyAnagRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_VerifyAnag", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_VerifyAnagRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_VerifyAnagRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for UTL_GN5_VerifyAnag.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_VerifyAnagResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_VerifyAnagResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_VerifyAnagResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_VerifyAnagResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' One string result, Nothing when the reply leaves the element out.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_VerifyAnagResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GN5_VerifyAnagResult As String
    End Class

    ''' <summary>
    ''' Input for UTL_GN5_Error: seven strings at Order 0 to 6. RagSoc and Source come first, then
    ''' the two description fields, then the three trailing members shared with the other UTL_GN5
    ''' bodies.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_ErrorRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSoc As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Source As String
        ''' <summary>
        ''' DescErr and DescErrPlus are separate elements, so text split across them stays split on
        ''' the wire, and either one can be left Nothing to omit it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public DescErr As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public DescErrPlus As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CAMPO_LIBERO As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public CTRLVersion As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public CtrlKeyX6 As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_GN5_Error.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_ErrorRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_Error", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_ErrorRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_ErrorRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for UTL_GN5_Error.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_ErrorResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_ErrorResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_ErrorResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_ErrorResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Single string result; Nothing when absent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_ErrorResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GN5_ErrorResult As String
    End Class

    ''' <summary>
    ''' Input for UTL_GN5_Log. It has the same layout as the Error body except that a single DescLog
    ''' takes the place of DescErr and DescErrPlus. Every member after it therefore sits one Order
    ''' lower; for example, CAMPO_LIBERO is 3 here and 4 there.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_LogRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSoc As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Source As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public DescLog As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CAMPO_LIBERO As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CTRLVersion As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public CtrlKeyX6 As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_GN5_Log.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_LogRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_Log", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_LogRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_LogRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for UTL_GN5_Log.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_LogResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_LogResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_LogResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_LogResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Single string result; Nothing when absent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_LogResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GN5_LogResult As String
    End Class

    ''' <summary>
    ''' Input for UTL_GN5_WriteBinaryFile, the only body in the UTL_GN5 group that carries raw
    ''' bytes; RagSoc and NomeFile precede them.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_WriteBinaryFileRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSoc As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public NomeFile As String
        ''' <summary>
        ''' The data contract serializer writes a Byte array as one base64 text element, so the
        ''' message grows by about four characters for every three bytes of content. For example, a
        ''' 3,000-byte file becomes 4,000 characters. A Nothing array is omitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public bArray As Byte()
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CAMPO_LIBERO As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CTRLVersion As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public CtrlKeyX6 As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_GN5_WriteBinaryFile.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_WriteBinaryFileRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_WriteBinaryFile", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_WriteBinaryFileRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_WriteBinaryFileRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for UTL_GN5_WriteBinaryFile.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_WriteBinaryFileResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_WriteBinaryFileResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_WriteBinaryFileResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_WriteBinaryFileResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The outcome is a string, not a count of bytes written; Nothing when absent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_WriteBinaryFileResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GN5_WriteBinaryFileResult As String
    End Class

    ''' <summary>
    ''' Input for UTL_GN5_WriteTextFile. It has the same layout as the binary-file body, with
    ''' StrInput, a String, in place of bArray at Order 2, so the content travels as ordinary XML
    ''' text instead of base64.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_WriteTextFileRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RagSoc As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public NomeFile As String
        ''' <summary>
        ''' Characters such as &lt; and &amp; in StrInput are escaped by the XML writer and restored
        ''' on reading, so callers pass the text unescaped.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public StrInput As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CAMPO_LIBERO As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CTRLVersion As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public CtrlKeyX6 As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_GN5_WriteTextFile.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_WriteTextFileRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_WriteTextFile", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_WriteTextFileRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_WriteTextFileRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for UTL_GN5_WriteTextFile.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_WriteTextFileResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_WriteTextFileResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_WriteTextFileResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_WriteTextFileResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Single string result; Nothing when absent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_WriteTextFileResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GN5_WriteTextFileResult As String
    End Class

    ''' <summary>
    ''' Input for UTL_GN5_SERVICE_WriteFile. It names the target by CodCli and PrefissoPKey instead
    ''' of the RagSoc and NomeFile pair used by UTL_GN5_WriteTextFile. It keeps StrInput at Order 2
    ''' and the three trailing members at 3 to 5.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_SERVICE_WriteFileRequestBody
        ''' <summary>
        ''' CodCli is also the first member of UTL_GN5_SERVICE_ReadFileRequestBody, so the same
        ''' value can drive both file operations.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public CodCli As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public PrefissoPKey As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public StrInput As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CAMPO_LIBERO As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CTRLVersion As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public CtrlKeyX6 As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_GN5_SERVICE_WriteFile.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_SERVICE_WriteFileRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_SERVICE_WriteFile", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_SERVICE_WriteFileRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_SERVICE_WriteFileRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for UTL_GN5_SERVICE_WriteFile.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_SERVICE_WriteFileResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_SERVICE_WriteFileResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_SERVICE_WriteFileResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_SERVICE_WriteFileResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Single string result; Nothing when absent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_SERVICE_WriteFileResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GN5_SERVICE_WriteFileResult As String
    End Class

    ''' <summary>
    ''' Input for UTL_GN5_SERVICE_ReadFile: CodCli plus the three trailing members, which therefore
    ''' take Orders 1 to 3 here.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_SERVICE_ReadFileRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public CodCli As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CAMPO_LIBERO As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public CTRLVersion As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public CtrlKeyX6 As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_GN5_SERVICE_ReadFile.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_SERVICE_ReadFileRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_SERVICE_ReadFile", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_SERVICE_ReadFileRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_SERVICE_ReadFileRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for UTL_GN5_SERVICE_ReadFile.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN5_SERVICE_ReadFileResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN5_SERVICE_ReadFileResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN5_SERVICE_ReadFileResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN5_SERVICE_ReadFileResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The file content arrives as a single string in UTL_GN5_SERVICE_ReadFileResult; this reply
    ''' has no byte-array form, unlike the binary write above.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN5_SERVICE_ReadFileResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GN5_SERVICE_ReadFileResult As String
    End Class

    ''' <summary>
    ''' Input for GetFile_Translator: only Language, the single element inside GetFile_Translator.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class GetFile_TranslatorRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Language As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named GetFile_Translator.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetFile_TranslatorRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetFile_Translator", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As GetFile_TranslatorRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetFile_TranslatorRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for GetFile_Translator.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetFile_TranslatorResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetFile_TranslatorResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As GetFile_TranslatorResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetFile_TranslatorResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Unlike the neighbouring replies, this result is a Byte array, decoded from base64 by the
    ''' serializer; Nothing means the element was absent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class GetFile_TranslatorResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetFile_TranslatorResult As Byte()
    End Class

    ''' <summary>
    ''' Empty input contract for Init_GetAziende. It serializes as an empty element that still names
    ''' the operation.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Init_GetAziendeRequestBody
    End Class

    ''' <summary>
    ''' Request envelope for Init_GetAziende; pass a new empty body so the operation element is
    ''' present.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Init_GetAziendeRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Init_GetAziende", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Init_GetAziendeRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Init_GetAziendeRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for Init_GetAziende.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Init_GetAziendeResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Init_GetAziendeResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Init_GetAziendeResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Init_GetAziendeResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The result is a ServiceString, the same type returned by Anag_Write, Maga_Write, the list
    ''' operations and the SQL query operations, so one reading routine can serve all of them.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Init_GetAziendeResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Init_GetAziendeResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Init_SetUser: five strings at Order 0 to 4, ending with iCulture. It is the only
    ''' Init body without an iConnString member.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Init_SetUserRequestBody
        ''' <summary>
        ''' Note the casing. Here the member is iDBName, while Init_SetConnectionString_2 spells it
        ''' iDbName. XML element names follow these spellings exactly and are case-sensitive, so the
        ''' two fields are not interchangeable on the wire.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iDBName As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public iPath As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public iUser As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public iPassword As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public iCulture As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Init_SetUser.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Init_SetUserRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Init_SetUser", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Init_SetUserRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Init_SetUserRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for Init_SetUser.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Init_SetUserResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Init_SetUserResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Init_SetUserResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Init_SetUserResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The reply returns a LoginData, the same type that most data operations in this file take as
    ''' iLoginData at Order 0. A value obtained from any of the three Init operations can therefore
    ''' be placed directly into those request bodies.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Init_SetUserResponseBody
        ''' <summary>
        ''' If the reply lacks this element, the field stays Nothing. Passing that Nothing on as
        ''' iLoginData then drops the element from the next request, because of EmitDefaultValue
        ''' false.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Init_SetUserResult As LoginData
    End Class

    ''' <summary>
    ''' Input for Init_SetConnectionString: a full connection string plus iCulture, in place of the
    ''' separate database, path and user fields of Init_SetUser.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Init_SetConnectionStringRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iConnString As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public iCulture As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Init_SetConnectionString.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Init_SetConnectionStringRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Init_SetConnectionString", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Init_SetConnectionStringRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Init_SetConnectionStringRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for Init_SetConnectionString.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Init_SetConnectionStringResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Init_SetConnectionStringResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Init_SetConnectionStringResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Init_SetConnectionStringResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Returns the same LoginData type as Init_SetUser, so later calls do not depend on which Init
    ''' operation produced it.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Init_SetConnectionStringResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Init_SetConnectionStringResult As LoginData
    End Class

    ''' <summary>
    ''' Input for Init_SetConnectionString_2: the union of the other two Init bodies. iConnString
    ''' comes first and iCulture last, with the database, path, user and password fields of
    ''' Init_SetUser in between at Orders 1 to 4.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Init_SetConnectionString_2RequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iConnString As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public iDbName As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public iPath As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public iUser As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public iPassword As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public iCulture As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Init_SetConnectionString_2.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Init_SetConnectionString_2Request
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Init_SetConnectionString_2", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Init_SetConnectionString_2RequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Init_SetConnectionString_2RequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for Init_SetConnectionString_2.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Init_SetConnectionString_2Response
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Init_SetConnectionString_2Response", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Init_SetConnectionString_2ResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Init_SetConnectionString_2ResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Third Init result of type LoginData, read exactly like the other two.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Init_SetConnectionString_2ResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Init_SetConnectionString_2Result As LoginData
    End Class

    ''' <summary>
    ''' Input for Anag_GetListDataSetString: the LoginData, a whereClause string and a row limit.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Anag_GetListDataSetStringRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        ''' <summary>
        ''' whereClause travels as plain element text, escaped only as XML requires.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public whereClause As String
        ''' <summary>
        ''' MaxRows is an Integer with EmitDefaultValue false, so a value of 0 is not written at all
        ''' and arrives only as a missing element. Any non-zero value, such as 50, is written.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public MaxRows As Integer
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Anag_GetListDataSetString.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Anag_GetListDataSetStringRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Anag_GetListDataSetString", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Anag_GetListDataSetStringRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Anag_GetListDataSetStringRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for Anag_GetListDataSetString.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Anag_GetListDataSetStringResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Anag_GetListDataSetStringResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Anag_GetListDataSetStringResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Anag_GetListDataSetStringResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The list comes back inside a ServiceString rather than as a typed collection.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Anag_GetListDataSetStringResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Anag_GetListDataSetStringResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Anag_Read: LoginData plus Codice as a String.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Anag_ReadRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Codice As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Anag_Read.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Anag_ReadRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Anag_Read", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Anag_ReadRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Anag_ReadRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for Anag_Read.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Anag_ReadResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Anag_ReadResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Anag_ReadResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Anag_ReadResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The reply carries a ServiceClsAnag. Anag_Write takes the same type as ClsIn and
    ''' WWWClienti_Read returns it, so an object read here can be sent back through Anag_Write
    ''' without conversion.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Anag_ReadResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Anag_ReadResult As ServiceClsAnag
    End Class

    ''' <summary>
    ''' Input for Anag_Write: LoginData plus the whole ServiceClsAnag object as ClsIn. The nested
    ''' object is serialized through its own data contract inside the ClsIn element.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Anag_WriteRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public ClsIn As ServiceClsAnag
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Anag_Write.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Anag_WriteRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Anag_Write", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Anag_WriteRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Anag_WriteRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for Anag_Write.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Anag_WriteResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Anag_WriteResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Anag_WriteResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Anag_WriteResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Outcome as a ServiceString.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Anag_WriteResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Anag_WriteResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Anag_Update. It names the record by Codice, a String, just as Anag_Read does; only
    ''' the code is sent, not a ServiceClsAnag.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Anag_UpdateRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Codice As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Anag_Update.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Anag_UpdateRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Anag_Update", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Anag_UpdateRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Anag_UpdateRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for Anag_Update.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Anag_UpdateResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Anag_UpdateResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Anag_UpdateResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Anag_UpdateResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Anag_UpdateResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Anag_UpdateResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Anag_Test. Unlike Read and Update it names its key CodAnag, so the element name
    ''' differs even though the value is a String in each case.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Anag_TestRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CodAnag As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Anag_Test.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Anag_TestRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Anag_Test", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Anag_TestRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Anag_TestRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Anag_TestResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Anag_TestResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Anag_TestResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Anag_TestResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Anag_TestResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Anag_TestResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Anag_Delete, keyed by CodAnag like Anag_Test rather than by Codice.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Anag_DeleteRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CodAnag As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Anag_Delete.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Anag_DeleteRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Anag_Delete", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Anag_DeleteRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Anag_DeleteRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Anag_DeleteResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Anag_DeleteResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Anag_DeleteResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Anag_DeleteResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Anag_DeleteResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Anag_DeleteResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Anag_Print: LoginData, Codice and a SaveFileOnServer flag.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Anag_PrintRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Codice As String
        ''' <summary>
        ''' Boolean with EmitDefaultValue false: False is never written, so only True appears on the
        ''' wire and the receiver sees False as a missing element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SaveFileOnServer As Boolean
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Anag_Print.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Anag_PrintRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Anag_Print", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Anag_PrintRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Anag_PrintRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for Anag_Print.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Anag_PrintResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Anag_PrintResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Anag_PrintResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Anag_PrintResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Anag_PrintResponseBody
        ''' <summary>
        ''' The printed output comes back as a Byte array decoded from base64; Nothing means the
        ''' reply omitted the element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Anag_PrintResult As Byte()
    End Class

    ''' <summary>
    ''' Request envelope for Maga_GetElencoArticoli. Its reply is a ServiceString, not the
    ''' ServiceClsMaga object that Maga_Read returns.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Maga_GetElencoArticoliRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Maga_GetElencoArticoli", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Maga_GetElencoArticoliRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Maga_GetElencoArticoliRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for Maga_GetElencoArticoli.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Maga_GetElencoArticoliResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Maga_GetElencoArticoliResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Maga_GetElencoArticoliResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Maga_GetElencoArticoliResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Maga_GetElencoArticoliResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Maga_GetElencoArticoliResult As ServiceString
    End Class

    ''' <summary>
    ''' Request envelope for Maga_Read; its reply type, ServiceClsMaga, is also the ClsIn of
    ''' Maga_Write.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Maga_ReadRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Maga_Read", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Maga_ReadRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Maga_ReadRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for Maga_Read.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Maga_ReadResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Maga_ReadResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Maga_ReadResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Maga_ReadResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Maga_ReadResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Maga_ReadResult As ServiceClsMaga
    End Class

    ''' <summary>
    ''' Input for Maga_Write: LoginData, the ServiceClsMaga in ClsIn, and two Boolean switches,
    ''' SaveDetails and SavePrices.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Maga_WriteRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public ClsIn As ServiceClsMaga
        ''' <summary>
        ''' Both switches are omitted when False. For example, setting SaveDetails True and leaving
        ''' SavePrices False sends only the SaveDetails element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SaveDetails As Boolean
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public SavePrices As Boolean
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Maga_Write.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Maga_WriteRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Maga_Write", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Maga_WriteRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Maga_WriteRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for Maga_Write.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Maga_WriteResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Maga_WriteResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Maga_WriteResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Maga_WriteResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Maga_WriteResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Maga_WriteResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Maga_Update. It carries the same two switches as Maga_Write at Orders 2 and 3, but
    ''' names the item by Codice, a String, instead of sending a full ServiceClsMaga.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Maga_UpdateRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Codice As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SaveDetails As Boolean
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public SavePrices As Boolean
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Maga_Update.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Maga_UpdateRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Maga_Update", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Maga_UpdateRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Maga_UpdateRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Maga_UpdateResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Maga_UpdateResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Maga_UpdateResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Maga_UpdateResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Maga_UpdateResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Maga_UpdateResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Maga_Delete, keyed by CodArt rather than the Codice used by Maga_Update.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Maga_DeleteRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CodArt As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Maga_Delete.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Maga_DeleteRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Maga_Delete", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Maga_DeleteRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Maga_DeleteRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Maga_DeleteResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Maga_DeleteResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Maga_DeleteResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Maga_DeleteResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Maga_DeleteResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Maga_DeleteResult As ServiceString
    End Class

    ''' <summary>
    ''' Request envelope for WWWClienti_Read. Its reply type matches that of Anag_Read,
    ''' ServiceClsAnag, so the same handling code can consume both.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class WWWClienti_ReadRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="WWWClienti_Read", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As WWWClienti_ReadRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As WWWClienti_ReadRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply envelope for WWWClienti_Read.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class WWWClienti_ReadResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="WWWClienti_ReadResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As WWWClienti_ReadResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As WWWClienti_ReadResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WWWClienti_ReadResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public WWWClienti_ReadResult As ServiceClsAnag
    End Class

    ''' <summary>
    ''' Request envelope for WWWClienti_Write; it answers with a ServiceString, like Anag_Write.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class WWWClienti_WriteRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="WWWClienti_Write", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As WWWClienti_WriteRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As WWWClienti_WriteRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class WWWClienti_WriteResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="WWWClienti_WriteResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As WWWClienti_WriteResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As WWWClienti_WriteResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WWWClienti_WriteResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public WWWClienti_WriteResult As ServiceString
    End Class

    ''' <summary>
    ''' Request envelope for WWWECOMMERCE_Insert, answered with a ServiceString.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class WWWECOMMERCE_InsertRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="WWWECOMMERCE_Insert", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As WWWECOMMERCE_InsertRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As WWWECOMMERCE_InsertRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class WWWECOMMERCE_InsertResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="WWWECOMMERCE_InsertResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As WWWECOMMERCE_InsertResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As WWWECOMMERCE_InsertResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WWWECOMMERCE_InsertResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public WWWECOMMERCE_InsertResult As ServiceString
    End Class

    ''' <summary>
    ''' Request envelope for Ordi_GetElenco, answered with a ServiceString.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Ordi_GetElencoRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Ordi_GetElenco", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Ordi_GetElencoRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Ordi_GetElencoRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Ordi_GetElencoResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Ordi_GetElencoResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Ordi_GetElencoResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Ordi_GetElencoResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Ordi_GetElencoResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Ordi_GetElencoResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for OrdC_GetListDataSetString. It has the same first two members as the Anag list
    ''' body, then AncheECommerce at Order 2, which pushes MaxRows to Order 3.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class OrdC_GetListDataSetStringRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public whereClause As String
        ''' <summary>
        ''' False is omitted, so only a True AncheECommerce is visible in the message.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public AncheECommerce As Boolean
        ''' <summary>
        ''' A MaxRows of 0 is dropped from the message, just as in the Anag list request.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public MaxRows As Integer
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named OrdC_GetListDataSetString.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class OrdC_GetListDataSetStringRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="OrdC_GetListDataSetString", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As OrdC_GetListDataSetStringRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As OrdC_GetListDataSetStringRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class OrdC_GetListDataSetStringResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="OrdC_GetListDataSetStringResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As OrdC_GetListDataSetStringResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As OrdC_GetListDataSetStringResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class OrdC_GetListDataSetStringResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public OrdC_GetListDataSetStringResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Ordi_Read: LoginData, Numero as a String, and LoadDetails.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Ordi_ReadRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        ''' <summary>
        ''' Numero is a String here, while Ordi_Update takes Numero as a Long. A caller moving
        ''' between the two must convert, for example the text 125 to the Long 125.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Numero As String
        ''' <summary>
        ''' LoadDetails False is not sent; only True travels.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public LoadDetails As Boolean
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Ordi_Read.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Ordi_ReadRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Ordi_Read", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Ordi_ReadRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Ordi_ReadRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Ordi_ReadResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Ordi_ReadResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Ordi_ReadResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Ordi_ReadResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The reply object is a ServiceClsOrdini, the same type Ordi_Write expects as ClsIn.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Ordi_ReadResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Ordi_ReadResult As ServiceClsOrdini
    End Class

    ''' <summary>
    ''' Input for Ordi_Write: LoginData, the ServiceClsOrdini in ClsIn, and SaveDetails. Unlike
    ''' Maga_Write there is no SavePrices switch.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Ordi_WriteRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public ClsIn As ServiceClsOrdini
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SaveDetails As Boolean
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Ordi_Write.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Ordi_WriteRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Ordi_Write", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Ordi_WriteRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Ordi_WriteRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Ordi_WriteResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Ordi_WriteResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Ordi_WriteResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Ordi_WriteResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Ordi_WriteResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Ordi_WriteResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Ordi_Update, keyed by a Long Numero with a SaveDetails switch.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Ordi_UpdateRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        ''' <summary>
        ''' Long with EmitDefaultValue false: a Numero of 0 is omitted, so on the wire it cannot be
        ''' distinguished from not setting it. Any non-zero value is written.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Numero As Long
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SaveDetails As Boolean
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Ordi_Update.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Ordi_UpdateRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Ordi_Update", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Ordi_UpdateRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Ordi_UpdateRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Ordi_UpdateResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Ordi_UpdateResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Ordi_UpdateResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Ordi_UpdateResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Ordi_UpdateResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Ordi_UpdateResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Ordi_Delete, keyed by Numero_PK as a String. This is a third key shape in the
    ''' order group, after the String Numero of Ordi_Read and the Long Numero of Ordi_Update.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Ordi_DeleteRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Numero_PK As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Ordi_Delete.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Ordi_DeleteRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Ordi_Delete", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Ordi_DeleteRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Ordi_DeleteRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Ordi_DeleteResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Ordi_DeleteResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Ordi_DeleteResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Ordi_DeleteResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Ordi_DeleteResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Ordi_DeleteResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for OrdC_Print: LoginData, the Long NumInt, IsECommerce and SaveFileOnServer.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class OrdC_PrintRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        ''' <summary>
        ''' A NumInt of 0 is omitted, like any other default Long in these contracts.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public NumInt As Long
        ''' <summary>
        ''' IsECommerce and SaveFileOnServer are both dropped when False. A request with both False
        ''' carries only iLoginData and, if non-zero, NumInt.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public IsECommerce As Boolean
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public SaveFileOnServer As Boolean
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named OrdC_Print.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class OrdC_PrintRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="OrdC_Print", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As OrdC_PrintRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As OrdC_PrintRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class OrdC_PrintResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="OrdC_PrintResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As OrdC_PrintResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As OrdC_PrintResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class OrdC_PrintResponseBody
        ''' <summary>
        ''' The print arrives as a Byte array; Nothing when the element is absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public OrdC_PrintResult As Byte()
    End Class

    ''' <summary>
    ''' Input for DDT_Update, with the same three members and types as Ordi_Update: LoginData, a
    ''' Long Numero and SaveDetails.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class DDT_UpdateRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Numero As Long
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SaveDetails As Boolean
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named DDT_Update.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class DDT_UpdateRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DDT_Update", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As DDT_UpdateRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As DDT_UpdateRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class DDT_UpdateResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DDT_UpdateResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As DDT_UpdateResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As DDT_UpdateResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class DDT_UpdateResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public DDT_UpdateResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for DDT_Print. It is like OrdC_Print without IsECommerce, so SaveFileOnServer moves to
    ''' Order 2.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class DDT_PrintRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public NumInt As Long
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SaveFileOnServer As Boolean
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named DDT_Print.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class DDT_PrintRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DDT_Print", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As DDT_PrintRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As DDT_PrintRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class DDT_PrintResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DDT_PrintResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As DDT_PrintResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As DDT_PrintResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class DDT_PrintResponseBody
        ''' <summary>
        ''' Printed output as bytes, decoded from base64.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public DDT_PrintResult As Byte()
    End Class

    ''' <summary>
    ''' Input for Fatt_GetListDataSetString: LoginData, whereClause, AncheScadenze and MaxRows. It
    ''' mirrors the OrdC list body, with AncheScadenze in the Order 2 slot.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Fatt_GetListDataSetStringRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public whereClause As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public AncheScadenze As Boolean
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public MaxRows As Integer
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Fatt_GetListDataSetString.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Fatt_GetListDataSetStringRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Fatt_GetListDataSetString", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Fatt_GetListDataSetStringRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Fatt_GetListDataSetStringRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Fatt_GetListDataSetStringResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Fatt_GetListDataSetStringResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Fatt_GetListDataSetStringResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Fatt_GetListDataSetStringResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Fatt_GetListDataSetStringResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Fatt_GetListDataSetStringResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Fatt_GetElenco: nine members, the most of any list request here. It combines text
    ''' filters and a date range with the same AncheScadenze and MaxRows pair, here at Orders 7 and
    ''' 8.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Fatt_GetElencoRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CodCli As String
        ''' <summary>
        ''' DaData and AData are Date values with EmitDefaultValue false. An unset Date, equal to
        ''' Date.MinValue, is not written, so leaving one bound unset sends only the other.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public DaData As Date
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public AData As Date
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public CodAge As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Tipologia As String
        ''' <summary>
        ''' AltriFiltri is a free string sent as plain text alongside the typed filters.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public AltriFiltri As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public AncheScadenze As Boolean
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public MaxRows As Integer
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Fatt_GetElenco.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Fatt_GetElencoRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Fatt_GetElenco", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Fatt_GetElencoRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Fatt_GetElencoRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Fatt_GetElencoResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Fatt_GetElencoResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Fatt_GetElencoResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Fatt_GetElencoResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Fatt_GetElencoResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Fatt_GetElencoResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Fatt_Read, with the same shape as Ordi_Read: a String Numero and LoadDetails.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Fatt_ReadRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Numero As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public LoadDetails As Boolean
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Fatt_Read.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Fatt_ReadRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Fatt_Read", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Fatt_ReadRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Fatt_ReadRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Fatt_ReadResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Fatt_ReadResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Fatt_ReadResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Fatt_ReadResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The reply is a ServiceClsFatture, matching the ClsIn of Fatt_Write.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Fatt_ReadResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Fatt_ReadResult As ServiceClsFatture
    End Class

    ''' <summary>
    ''' Input for Fatt_Write, with the same shape as Ordi_Write but a ServiceClsFatture in ClsIn.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Fatt_WriteRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public ClsIn As ServiceClsFatture
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SaveDetails As Boolean
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Fatt_Write.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Fatt_WriteRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Fatt_Write", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Fatt_WriteRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Fatt_WriteRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Fatt_WriteResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Fatt_WriteResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Fatt_WriteResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Fatt_WriteResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Fatt_WriteResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Fatt_WriteResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Fatt_Update: again a Long Numero, where 0 is omitted, plus SaveDetails.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Fatt_UpdateRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Numero As Long
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SaveDetails As Boolean
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Fatt_Update.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Fatt_UpdateRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Fatt_Update", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Fatt_UpdateRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Fatt_UpdateRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Fatt_UpdateResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Fatt_UpdateResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Fatt_UpdateResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Fatt_UpdateResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Fatt_UpdateResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Fatt_UpdateResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Fatt_Delete, keyed by the String Numero_PK as in Ordi_Delete.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Fatt_DeleteRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Numero_PK As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Fatt_Delete.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Fatt_DeleteRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Fatt_Delete", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Fatt_DeleteRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Fatt_DeleteRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Fatt_DeleteResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Fatt_DeleteResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Fatt_DeleteResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Fatt_DeleteResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Fatt_DeleteResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Fatt_DeleteResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for Fatt_Print, with the same three members as DDT_Print.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Fatt_PrintRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public NumInt As Long
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SaveFileOnServer As Boolean
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Fatt_Print.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Fatt_PrintRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Fatt_Print", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Fatt_PrintRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Fatt_PrintRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Fatt_PrintResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Fatt_PrintResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Fatt_PrintResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Fatt_PrintResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Fatt_PrintResponseBody
        ''' <summary>
        ''' Printed output as bytes; Nothing when absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Fatt_PrintResult As Byte()
    End Class

    ''' <summary>
    ''' Request envelope for Scad_GetElenco, answered with a ServiceString.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Scad_GetElencoRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Scad_GetElenco", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Scad_GetElencoRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Scad_GetElencoRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Scad_GetElencoResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Scad_GetElencoResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Scad_GetElencoResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Scad_GetElencoResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Scad_GetElencoResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Scad_GetElencoResult As ServiceString
    End Class

    ''' <summary>
    ''' Request envelope for WWW_GetPrice. The reply is a ServiceString, not a numeric type, so any
    ''' number inside it has to be extracted by the caller.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class WWW_GetPriceRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="WWW_GetPrice", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As WWW_GetPriceRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As WWW_GetPriceRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class WWW_GetPriceResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="WWW_GetPriceResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As WWW_GetPriceResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As WWW_GetPriceResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WWW_GetPriceResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public WWW_GetPriceResult As ServiceString
    End Class

    ''' <summary>
    ''' Request envelope for Utl_Users_GetUserCodeFromEmail; the reply is a plain String rather than
    ''' a ServiceString.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Utl_Users_GetUserCodeFromEmailRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Utl_Users_GetUserCodeFromEmail", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Utl_Users_GetUserCodeFromEmailRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Utl_Users_GetUserCodeFromEmailRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Utl_Users_GetUserCodeFromEmailResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Utl_Users_GetUserCodeFromEmailResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Utl_Users_GetUserCodeFromEmailResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Utl_Users_GetUserCodeFromEmailResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Utl_Users_GetUserCodeFromEmailResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Utl_Users_GetUserCodeFromEmailResult As String
    End Class

    ''' <summary>
    ''' Request envelope for Utl_Users_RequestPassword; the reply is a plain String.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Utl_Users_RequestPasswordRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Utl_Users_RequestPassword", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Utl_Users_RequestPasswordRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Utl_Users_RequestPasswordRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Utl_Users_RequestPasswordResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Utl_Users_RequestPasswordResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Utl_Users_RequestPasswordResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Utl_Users_RequestPasswordResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Utl_Users_RequestPasswordResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Utl_Users_RequestPasswordResult As String
    End Class

    ''' <summary>
    ''' Input for Utl_Users_Change_Password: LoginData followed by OldPassword and NewPassword at
    ''' Orders 1 and 2.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Utl_Users_Change_PasswordRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public OldPassword As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public NewPassword As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named Utl_Users_Change_Password.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Utl_Users_Change_PasswordRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Utl_Users_Change_Password", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Utl_Users_Change_PasswordRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Utl_Users_Change_PasswordRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Utl_Users_Change_PasswordResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Utl_Users_Change_PasswordResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Utl_Users_Change_PasswordResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Utl_Users_Change_PasswordResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Utl_Users_Change_PasswordResponseBody
        ''' <summary>
        ''' Outcome as a plain String; Nothing when absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Utl_Users_Change_PasswordResult As String
    End Class

    ''' <summary>
    ''' Request envelope for UTL_GetTabella, answered with a ServiceString.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GetTabellaRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GetTabella", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GetTabellaRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GetTabellaRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GetTabellaResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GetTabellaResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GetTabellaResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GetTabellaResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GetTabellaResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GetTabellaResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for UTL_SQLQuery: LoginData and the CmdQuery text.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_SQLQueryRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        ''' <summary>
        ''' CmdQuery is sent verbatim as element text. The same two-member shape is reused by the
        ''' Compress and CompressByteArray variants.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CmdQuery As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_SQLQuery.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_SQLQueryRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_SQLQuery", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_SQLQueryRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_SQLQueryRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_SQLQueryResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_SQLQueryResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_SQLQueryResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_SQLQueryResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_SQLQueryResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_SQLQueryResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for UTL_SQLQuery_Compress, with members identical to UTL_SQLQuery; only the operation
    ''' and reply element names differ.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_SQLQuery_CompressRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CmdQuery As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_SQLQuery_CompressRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_SQLQuery_Compress", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_SQLQuery_CompressRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_SQLQuery_CompressRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_SQLQuery_CompressResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_SQLQuery_CompressResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_SQLQuery_CompressResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_SQLQuery_CompressResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_SQLQuery_CompressResponseBody
        ''' <summary>
        ''' Same reply type as UTL_SQLQuery, so on the wire the two differ only by element names.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_SQLQuery_CompressResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for UTL_SQLQuery_CompressByteArray, the third body with the LoginData and CmdQuery
    ''' pair.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_SQLQuery_CompressByteArrayRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public CmdQuery As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_SQLQuery_CompressByteArrayRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_SQLQuery_CompressByteArray", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_SQLQuery_CompressByteArrayRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_SQLQuery_CompressByteArrayRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_SQLQuery_CompressByteArrayResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_SQLQuery_CompressByteArrayResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_SQLQuery_CompressByteArrayResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_SQLQuery_CompressByteArrayResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_SQLQuery_CompressByteArrayResponseBody
        ''' <summary>
        ''' This variant returns a Byte array, base64-encoded on the wire, instead of a
        ''' ServiceString.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_SQLQuery_CompressByteArrayResult As Byte()
    End Class

    ''' <summary>
    ''' Input for UTL_SQLCommand: LoginData, the command text SQL_Command and a MaxRighe limit.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_SQLCommandRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public SQL_Command As String
        ''' <summary>
        ''' A MaxRighe of 0 is omitted, as with MaxRows elsewhere.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public MaxRighe As Integer
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_SQLCommandRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_SQLCommand", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_SQLCommandRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_SQLCommandRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_SQLCommandResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_SQLCommandResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_SQLCommandResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_SQLCommandResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_SQLCommandResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_SQLCommandResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for UTL_SQLCommand_MultipleRows. Its text member is SQL_Commands, plural, so it does
    ''' not share an element name with the SQL_Command of UTL_SQLCommand.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_SQLCommand_MultipleRowsRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public SQL_Commands As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public MaxRighe As Integer
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_SQLCommand_MultipleRows.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_SQLCommand_MultipleRowsRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_SQLCommand_MultipleRows", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_SQLCommand_MultipleRowsRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_SQLCommand_MultipleRowsRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_SQLCommand_MultipleRowsResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_SQLCommand_MultipleRowsResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_SQLCommand_MultipleRowsResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_SQLCommand_MultipleRowsResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_SQLCommand_MultipleRowsResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_SQLCommand_MultipleRowsResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for UTL_DownloadFile: LoginData, SubPath and FileName as separate strings, which this
    ''' contract does not combine.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_DownloadFileRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public SubPath As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public FileName As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_DownloadFile.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_DownloadFileRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_DownloadFile", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_DownloadFileRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_DownloadFileRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_DownloadFileResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_DownloadFileResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_DownloadFileResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_DownloadFileResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_DownloadFileResponseBody
        ''' <summary>
        ''' File content as a Byte array. A reply without the element leaves it Nothing, which is a
        ''' different case from an array of length zero.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_DownloadFileResult As Byte()
    End Class

    ''' <summary>
    ''' Request envelope for UTL_UploadFile, answered with a ServiceString.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_UploadFileRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_UploadFile", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_UploadFileRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_UploadFileRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_UploadFileResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_UploadFileResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_UploadFileResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_UploadFileResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_UploadFileResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_UploadFileResult As ServiceString
    End Class

    ''' <summary>
    ''' Request envelope for UTL_UploadDatabase_UploadBlock. It is answered with a plain String
    ''' rather than the ServiceString of UTL_UploadDatabase.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_UploadDatabase_UploadBlockRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_UploadDatabase_UploadBlock", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_UploadDatabase_UploadBlockRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_UploadDatabase_UploadBlockRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_UploadDatabase_UploadBlockResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_UploadDatabase_UploadBlockResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_UploadDatabase_UploadBlockResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_UploadDatabase_UploadBlockResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_UploadDatabase_UploadBlockResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_UploadDatabase_UploadBlockResult As String
    End Class

    ''' <summary>
    ''' Input for UTL_UploadDatabase: LoginData, a Byte array at Order 1, and AziendaName.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_UploadDatabaseRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        ''' <summary>
        ''' Left Nothing, NOT_USED is not written at all, so the message then carries only
        ''' iLoginData and AziendaName.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public NOT_USED As Byte()
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public AziendaName As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_UploadDatabase.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_UploadDatabaseRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_UploadDatabase", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_UploadDatabaseRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_UploadDatabaseRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_UploadDatabaseResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_UploadDatabaseResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_UploadDatabaseResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_UploadDatabaseResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_UploadDatabaseResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_UploadDatabaseResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for TAB_GetRows: LoginData and NomeTabella.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class TAB_GetRowsRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public NomeTabella As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named TAB_GetRows.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class TAB_GetRowsRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="TAB_GetRows", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As TAB_GetRowsRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As TAB_GetRowsRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class TAB_GetRowsResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="TAB_GetRowsResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As TAB_GetRowsResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As TAB_GetRowsResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class TAB_GetRowsResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public TAB_GetRowsResult As ServiceString
    End Class

    ''' <summary>
    ''' Input for UTL_CreaPDF: only ListaComandi, with no LoginData, unlike UTL_CreaPDF_SuFile.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_CreaPDFRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public ListaComandi As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_CreaPDF.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_CreaPDFRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_CreaPDF", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_CreaPDFRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_CreaPDFRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_CreaPDFResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_CreaPDFResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_CreaPDFResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_CreaPDFResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_CreaPDFResponseBody
        ''' <summary>
        ''' The reply type is ServiceByte, which in this file appears only in the two CreaPDF
        ''' operations.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_CreaPDFResult As ServiceByte
    End Class

    ''' <summary>
    ''' Input for UTL_CreaPDF_SuFile: the same ListaComandi, plus LoginData first and NomeFile last.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_CreaPDF_SuFileRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public ListaComandi As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public NomeFile As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_CreaPDF_SuFile.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_CreaPDF_SuFileRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_CreaPDF_SuFile", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_CreaPDF_SuFileRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_CreaPDF_SuFileRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_CreaPDF_SuFileResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_CreaPDF_SuFileResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_CreaPDF_SuFileResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_CreaPDF_SuFileResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_CreaPDF_SuFileResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_CreaPDF_SuFileResult As ServiceByte
    End Class

    ''' <summary>
    ''' Input for Utl_GetLast_WORKING_MONITOR: LoginData alone.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Utl_GetLast_WORKING_MONITORRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Utl_GetLast_WORKING_MONITORRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Utl_GetLast_WORKING_MONITOR", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Utl_GetLast_WORKING_MONITORRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Utl_GetLast_WORKING_MONITORRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class Utl_GetLast_WORKING_MONITORResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Utl_GetLast_WORKING_MONITORResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As Utl_GetLast_WORKING_MONITORResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As Utl_GetLast_WORKING_MONITORResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Utl_GetLast_WORKING_MONITORResponseBody
        ''' <summary>
        ''' Result as a plain String; Nothing when absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Utl_GetLast_WORKING_MONITORResult As String
    End Class

    ''' <summary>
    ''' Request envelope for UTL_EsportXML; its reply is a Byte array.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_EsportXMLRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_EsportXML", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_EsportXMLRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_EsportXMLRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_EsportXMLResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_EsportXMLResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_EsportXMLResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_EsportXMLResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_EsportXMLResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_EsportXMLResult As Byte()
    End Class

    ''' <summary>
    ''' Request envelope for UTL_ImportXML; its reply is a plain String.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_ImportXMLRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_ImportXML", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_ImportXMLRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_ImportXMLRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_ImportXMLResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_ImportXMLResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_ImportXMLResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_ImportXMLResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_ImportXMLResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_ImportXMLResult As String
    End Class

    ''' <summary>
    ''' Input for UTL_GetConfigXML: LoginData plus iDBName and iPath, spelled exactly as in
    ''' Init_SetUser.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GetConfigXMLRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public iDBName As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public iPath As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GetConfigXMLRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GetConfigXML", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GetConfigXMLRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GetConfigXMLRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GetConfigXMLResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GetConfigXMLResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GetConfigXMLResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GetConfigXMLResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GetConfigXMLResponseBody
        ''' <summary>
        ''' Result as a Byte array, decoded from base64.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GetConfigXMLResult As Byte()
    End Class

    ''' <summary>
    ''' Input for HelloWorld2: one string, messaggio.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class HelloWorld2RequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public messaggio As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class HelloWorld2Request
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="HelloWorld2", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As HelloWorld2RequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As HelloWorld2RequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class HelloWorld2Response
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="HelloWorld2Response", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As HelloWorld2ResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As HelloWorld2ResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class HelloWorld2ResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public HelloWorld2Result As String
    End Class

    ''' <summary>
    ''' Request envelope for HelloWorld. The reply's HelloWorldResult is a StrTest, the only use of
    ''' that type in this file.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class HelloWorldRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="HelloWorld", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As HelloWorldRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As HelloWorldRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class HelloWorldResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="HelloWorldResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As HelloWorldResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As HelloWorldResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class HelloWorldResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public HelloWorldResult As StrTest
    End Class

    ''' <summary>
    ''' Input for SendEMail: five strings, with SecurKey first.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class SendEMailRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public SecurKey As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public SendFrom As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public SendTo As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Subject As String
        ''' <summary>
        ''' This member is named Body, so together with the wrapper's own Body field the mail text
        ''' is reached as request.Body.Body. The two are unrelated fields that share a name.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Body As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named SendEMail.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class SendEMailRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SendEMail", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As SendEMailRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As SendEMailRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class SendEMailResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SendEMailResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As SendEMailResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As SendEMailResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class SendEMailResponseBody
        ''' <summary>
        ''' Outcome as a plain String; Nothing when absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public SendEMailResult As String
    End Class

    ''' <summary>
    ''' Input for ScriviRichiestaInfo: LoginData and Note.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class ScriviRichiestaInfoRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public iLoginData As LoginData
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Note As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named ScriviRichiestaInfo.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class ScriviRichiestaInfoRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ScriviRichiestaInfo", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As ScriviRichiestaInfoRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As ScriviRichiestaInfoRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class ScriviRichiestaInfoResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ScriviRichiestaInfoResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As ScriviRichiestaInfoResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As ScriviRichiestaInfoResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class ScriviRichiestaInfoResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public ScriviRichiestaInfoResult As String
    End Class

    ''' <summary>
    ''' Input for UTL_GN_Register: twelve members, mostly strings, with a Date at Order 10. It lacks
    ''' Zip, Prov and the trailing CAMPO_LIBERO, CTRLVersion and CtrlKeyX6 found in the UTL_GN5
    ''' bodies.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN_RegisterRequestBody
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
        ''' A DataDir left at Date.MinValue is omitted from the message.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public DataDir As Date
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public CIN As String
    End Class

    ''' <summary>
    ''' Request envelope whose body element is named UTL_GN_Register.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN_RegisterRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN_Register", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN_RegisterRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN_RegisterRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UTL_GN_RegisterResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UTL_GN_RegisterResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UTL_GN_RegisterResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UTL_GN_RegisterResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UTL_GN_RegisterResponseBody
        ''' <summary>
        ''' The only Boolean result in this file. With EmitDefaultValue false a False result is
        ''' never written, and a missing element leaves the field False, so a False reply and a
        ''' reply without the element look the same to the caller.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UTL_GN_RegisterResult As Boolean
    End Class

End Namespace
