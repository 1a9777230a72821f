' Declares the two selectable encryption modes as a data contract, so the choice can travel
' through service serialization.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.ServiceModel
Imports System.Runtime.Serialization

#Region "Encryption Class"

<DataContract()>
Public Enum CryptMode
    <EnumMember()> Rfc2898
    <EnumMember()> CryptoService
End Enum
#End Region
