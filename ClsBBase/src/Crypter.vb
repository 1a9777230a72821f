Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
''' <summary>
''' Wraps one symmetric algorithm chosen at construction; Encrypt and Decrypt both use its current
''' Key and IV, so text round-trips only when both sides build the key the same way.
''' </summary>
Public Class Crypter

    Private __CryptoSvc As SymmetricAlgorithm

    Private _CryptoMode As CryptMode

    ''' <summary>
    ''' Builds VB source lines that recreate the current Key and IV byte by byte, e.g. a 2-byte key
    ''' {7, 9} gives "Dim bKey(1) As Byte", "bKey(0) = 7", "bKey(1) = 9"; UBound is the last index,
    ''' so each Dim size is length minus one.
    ''' </summary>
    Private Function GeneraVB_Chiavi() As String

        Dim bKey0() As Byte = __CryptoSvc.Key
        Dim bIV() As Byte = __CryptoSvc.IV

        Dim strPCKey As String = "Dim bKey(" & UBound(bKey0) & ") As Byte" & vbCrLf
        Dim strPCIV As String = "Dim bIV(" & UBound(bIV) & ") As Byte" & vbCrLf

        Dim i As Integer
        For i = 0 To UBound(bKey0)
            strPCKey = strPCKey & "bKey(" & i & ") = " & bKey0(i) & vbCrLf
        Next

        For i = 0 To UBound(bIV)
            strPCIV = strPCIV & "bIV(" & i & ") = " & bIV(i) & vbCrLf
        Next

        Return (strPCKey & strPCIV)

    End Function

    ''' <summary>
    ''' The algorithm is created first because SetKey and the byte-array assignments are checked
    ''' against it; any mode other than Rijndael, DES or TripleDES, including the default
    ''' CryptoService, gets RC2.
    ''' </summary>
    Public Sub New(ByVal Key As String, Optional ByVal CryptoMode As CryptMode = CryptMode.CryptoService, Optional ByVal bIN_Key() As Byte = Nothing, Optional ByVal bIN_IV() As Byte = Nothing)
        Try
            _CryptoMode = CryptoMode
            Select Case _CryptoMode
                Case CryptMode.Rijndael
                    __CryptoSvc = New RijndaelManaged()
                Case CryptMode.DES
                    __CryptoSvc = New DESCryptoServiceProvider()
                Case CryptMode.TripleDES
                    __CryptoSvc = New TripleDESCryptoServiceProvider()
                Case Else
                    __CryptoSvc = New RC2CryptoServiceProvider()
            End Select

            ' A non-empty passphrase takes priority over any supplied byte arrays.
            If Key <> "" Then
                SetKey(Key)
            Else
                ' Without a passphrase and both arrays, the randomly generated key and IV are
                ' reported as code in a developer error, since data encrypted with them could not
                ' be decrypted later.
                If IsNothing(bIN_Key) Or IsNothing(bIN_IV) Then
                    Dim strToWrite As String = GeneraVB_Chiavi()
                    Dim strMsg As String = "Devono essere usate chiavi conosciute altrimenti il valore non potra essere decriptato. " & _
                        "Inserire il seguente codice prima di eseguire la chiamata. " & vbCrLf & strToWrite & vbCrLf
                    Dim Ex As New Errore
                    Ex.UnExpectedError(ErrInt.Developer, strMsg, Nothing, False, False)
                Else
                    __CryptoSvc.Key = bIN_Key
                    __CryptoSvc.IV = bIN_IV
                End If
            End If
        Catch ex As Exception
            ' Any failure during construction, such as a key array of invalid length, is reported
            ' here instead of propagating.
            Dim strMsg As String = "Non e' possibile usare la classe crypter" & vbCrLf
            Dim Er As New Errore
            Er.UnExpectedError(ErrInt.NoValidate, strMsg, Nothing, True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Derives key and IV deterministically from the passphrase's 20-byte SHA1 hash, so the same
    ''' string always gives the same key and IV.
    ''' </summary>
    Private Sub SetKey(ByVal theKey As String)
        Dim encoding As New ASCIIEncoding()
        Dim key() As Byte = encoding.GetBytes(theKey)
        ' Get secure string hash (20 bytes)
        Dim hash As SHA1 = New SHA1CryptoServiceProvider()
        Dim secure() As Byte = hash.ComputeHash(key)
        ' If total key length is less than what is contained
        '  in the secure string, reduce the length
        Dim total As Integer = secure.Length * 8
        ' Starts at 160 bits and drops a byte at a time to the largest accepted size, e.g.
        ' TripleDES, RC2 and Rijndael stop at 128 bits (16 bytes) and DES at 64.
        Do Until __CryptoSvc.ValidKeySize(total)
            total -= 8
        Loop
        ' Converts bits back to bytes; total is always a multiple of 8 here.
        total = total / 8
        ' Set Key from the first bytes of the hash
        Dim secureIV(total - 1) As Byte
        Array.Copy(secure, 0, secureIV, 0, total)
        __CryptoSvc.Key = secureIV
        ' Set IV from the last bytes of the hash, reversed
        total = __CryptoSvc.IV.Length
        Dim secureRK(total - 1) As Byte
        ' The IV is the last IV-length hash bytes, reversed; for Rijndael's 16-byte IV that is
        ' bytes 4 to 19, overlapping key bytes 0 to 15.
        Array.Copy(secure, secure.Length - total, secureRK, 0, total)
        Array.Reverse(secureRK)
        __CryptoSvc.IV = secureRK
    End Sub

    ''' <summary>
    ''' Any exception returns the fixed failure marker rather than throwing, so callers must compare
    ''' the result against it.
    ''' </summary>
    Public Function Encrypt(ByVal Source As String) As String
        Try
            Dim toEncrypt() As Byte
            Dim encoding As UTF8Encoding = New UTF8Encoding()
            toEncrypt = encoding.GetBytes(Source)
            Dim outputStream As MemoryStream = New MemoryStream()
            Dim csEncrypt As CryptoStream = New CryptoStream(outputStream, __CryptoSvc.CreateEncryptor(__CryptoSvc.Key, __CryptoSvc.IV), CryptoStreamMode.Write)
            csEncrypt.Write(toEncrypt, 0, toEncrypt.Length)
            ' Writes the padded final block; without it the end of the ciphertext would be
            ' missing.
            csEncrypt.FlushFinalBlock()
            ' GetBuffer can return a larger array than was written, so only Length bytes are
            ' encoded.
            Dim bOut() As Byte = outputStream.GetBuffer()
            Dim length As Integer = CInt(outputStream.Length)
            Return Convert.ToBase64String(bOut, 0, length)
        Catch e As Exception
            Dim s1 As String = Source
            Return "*_*_* FAILED *_*_*"

        End Try

    End Function

    ''' <summary>
    ''' A bad Base64 string, wrong key or bad padding all produce the same failure marker.
    ''' </summary>
    Public Function Decrypt(ByVal EncSource As String) As String

        Try

            Dim toDecrypt() As Byte = Convert.FromBase64String(EncSource)

            Using ms As MemoryStream = New MemoryStream(toDecrypt, 0, toDecrypt.Length)
                Using decryptor As ICryptoTransform = __CryptoSvc.CreateDecryptor(__CryptoSvc.Key, __CryptoSvc.IV)
                    Using csDecrypt As CryptoStream = New CryptoStream(ms, decryptor, CryptoStreamMode.Read)

                        ' StreamReader defaults to UTF-8, matching the encoding Encrypt used.
                        Using sr As StreamReader = New StreamReader(csDecrypt)

                            Return sr.ReadToEnd
                        End Using
                    End Using
                End Using
            End Using

        Catch e As Exception
            Dim s1 As String = EncSource
            Return "*_*_* FAILED *_*_*"

        End Try

    End Function

End Class
