''' <summary>
''' Lists four encryption modes, coded 0 to 3, for choosing an algorithm.
''' </summary>
Public Enum CryptMode
    CryptoService = 0
    Rijndael = 1
    DES = 2
    TripleDES = 3
End Enum
