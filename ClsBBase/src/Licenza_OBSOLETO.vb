' Reads and writes a line-based license file in which each line holds one encrypted value at a
' fixed index. The constructor builds the Crypter and picks the file, falling back to the first
' file that List finds. Read decrypts each line, checks the name and version against the running
' application, and copies the other values into global settings. Write does the reverse from the
' same globals. The index constants tie both directions to one layout, so a change to one side
' must be mirrored in the other.
Imports System.IO

Imports System.IO.Compression
Imports System.Xml
Public Class Licenza_OBSOLETO
    'INTERNAL

    Public Lic_FileName As String
    ''' <summary>
    ''' Files found by List. Element 0 becomes the license file when the constructor gets no name.
    ''' </summary>
    Public ListLic() As String
    ''' <summary>
    ''' Working buffer of encrypted lines, addressed by the index constants below. It is declared 0
    ''' to 20 and is replaced by the file contents in Read.
    ''' </summary>
    Private EleVar(20) As String

    Private Crypt As Crypter


    ''' <summary>
    ''' Line indexes shared by Read and Write. Index 0 is the header slot, and indexes 7 to 10 and
    ''' anything past 19 are never mapped to a setting.
    ''' </summary>
    Private Const N_APPLICATION_NAME As Integer = 1
    Private Const n_APPLICATION_VERSION As Integer = 2
    Private Const n_APPLICATION_CODIDENT As Integer = 3
    Private Const n_APPLICATION_OPTIONAL_MODULE As Integer = 4
    Private Const n_APPLICATION_OPTIONAL_FUNCTION As Integer = 5
    Private Const n_APPLICATION_DBCONNSTRING As Integer = 6
    'BASE
    Private Const n_COMPANY_NAME As Integer = 11
    Private Const n_COMPANY_ADDRESS As Integer = 12
    Private Const n_COMPANY_CITY As Integer = 13
    Private Const n_COMPANY_EMAIL As Integer = 14
    Private Const n_COMPANY_SITE As Integer = 15
    Private Const n_COMPANY_PIVA As Integer = 16
    Private Const n_COMPANY_TEL As Integer = 17
    Private Const n_COMPANY_FAX As Integer = 18
    Private Const n_COMPANY_LOGO As Integer = 19

    '***************************#FILE STRUCTURE#*******************************
    '
    'BASE
    '   #FILEHEADER_CHECK#
    '   Nr.	Var
    '   0   Crypt("FILEHEADER_CHECK")

    '   #VALID_FOR#
    '   1   Crypt(APPLICATION_NAME)
    '   2   Crypt(APPLICATION_VERSION)
    '   3   Crypt(APPLICATION_CODIDENT)
    '   4   Crypt(APPLICATION_OPTIONAL_MODULE)
    '   5   Crypt(APPLICATION_OPTIONAL_FUNCTION)

    '   #APPLICATION#
    '   6   Crypt(APPLICATION_DBCONNSTRING)

    '   #COMPANY#
    '   11  Crypt(COMPANY_NAME)
    '   12  Crypt(COMPANY_ADDRESS)
    '   13  Crypt(COMPANY_CITY)
    '   14  Crypt(COMPANY_EMAIL)
    '   15  Crypt(COMPANY_SITE)
    '   16  Crypt(COMPANY_PIVA)
    '   17  Crypt(COMPANY_TEL)
    '   18  Crypt(COMPANY_FAX)
    '   19  Crypt(COMPANY_LOGO)

    '***************************************************************************
    Public Sub New(ByVal KEY As String, Optional ByVal FileName As String = "")

        ' Read and Write both go through this one instance, so the same key and mode serve both
        ' encryption and decryption.
        Crypt = New Crypter(KEY, CryptMode.CryptoService)

        ' List runs first so ListLic is available for the fallback. If ListLic is Nothing,
        ' Lic_FileName stays empty.
        List()
        If FileName = "" Then
            If Not IsNothing(ListLic) Then
                FileName = ListLic(0)
            End If
        End If
        Lic_FileName = FileName

    End Sub

    Public Function Read() As Boolean
        Try

            ' An optional sidecar named after the license file plus .CONFIG.XML is published
            ' through APPLICATION_CONFIG. Without it, the setting is cleared.
            If IOExist(Lic_FileName & ".CONFIG.XML") Then
                APPLICATION_CONFIG = Lic_FileName & ".CONFIG.XML"
            Else
                APPLICATION_CONFIG = ""
            End If


            HAVE_INIZIALIZE_Start = False
            HAVE_INIZIALIZE_Finish = False
            'VARIABILI GLOBALI NON INIZIALIZZATE
            SetBase()
            ' The loop bound comes from the number of lines in the file, not from the declared
            ' size of EleVar.
            EleVar = IO.IOReadTextFile(Lic_FileName)
            Dim Esito As Boolean = True

            For i As Integer = 0 To UBound(EleVar)


                Dim Buffer As String
                Buffer = EleVar(i)
                ' Empty lines are skipped, which is how blank values saved by Write leave the
                ' matching globals untouched.
                If Buffer <> "" Then

                    Buffer = Conv(Crypt.Decrypt(EleVar(i)), VariantType.String)

                    ' A failed line does not stop the loop: Esito is cleared and reading goes on,
                    ' so every faulty line gets its own message. The marker text itself still
                    ' reaches the Select below.
                    If (Buffer = "*_*_* FAILED *_*_*") Then
                        Dim Er As New Errore
                        Er.UnExpectedError(ErrInt.NoVerify, "File licenza " + Conv(Lic_FileName, VariantType.String) + " non riconosciuto. L'elemento " + CStr(i) + " non e' stato interpretato correttamente." + vbCrLf)
                        Esito = False
                    End If

                    ' The index chooses the destination. Indexes 1 and 2 are checks only and never
                    ' overwrite the application globals.
                    Select Case i


                        Case N_APPLICATION_NAME
                            If UCase(APPLICATION_NAME) <> UCase(Buffer) Then
                                Dim Er As New Errore
                                Er.UnExpectedError(ErrInt.NoVerify, "File licenza " + Conv(Lic_FileName, VariantType.String) + " non valido per l'applicazione (App.Name " + Buffer + ")" + vbCrLf)
                                Esito = False
                            End If

                        Case n_APPLICATION_VERSION
                            ' Compares the first three characters as integers. An application
                            ' version starting 105 against a license starting 104 gives 105 > 104
                            ' and rejects the file; an equal or higher license value passes.
                            If Conv(Left(UCase(APPLICATION_VERSION), 3), VariantType.Integer) > Conv(Left(UCase(Buffer), 3), VariantType.Integer) Then
                                Dim Er As New Errore
                                Er.UnExpectedError(ErrInt.NoVerify, "File licenza " + Conv(Lic_FileName, VariantType.String) + " non valido per l'applicazione (App.Version " + Buffer + ")" + vbCrLf)
                                Esito = False
                            End If
                            'VALID_FOR
                        Case n_APPLICATION_CODIDENT
                            APPLICATION_CODIDENT = Buffer

                        Case n_APPLICATION_OPTIONAL_MODULE
                            APPLICATION_OPTIONAL_MODULE = Buffer

                        Case n_APPLICATION_OPTIONAL_FUNCTION
                            APPLICATION_OPTIONAL_FUNCTION = Buffer

                            'APPLICATION
                        Case n_APPLICATION_DBCONNSTRING
                            APPLICATION_DBCONNSTRING = Buffer


                            'COMPANY
                        Case n_COMPANY_NAME
                            COMPANY_NAME = Buffer

                        Case n_COMPANY_ADDRESS
                            COMPANY_ADDRESS = Buffer

                        Case n_COMPANY_CITY
                            COMPANY_CITY = Buffer

                        Case n_COMPANY_EMAIL
                            COMPANY_EMAIL = Buffer

                        Case n_COMPANY_SITE
                            COMPANY_SITE = Buffer

                        Case n_COMPANY_PIVA
                            COMPANY_PIVA = Buffer

                        Case n_COMPANY_TEL
                            COMPANY_TEL = Buffer

                        Case n_COMPANY_FAX
                            COMPANY_FAX = Buffer

                        Case n_COMPANY_LOGO
                            COMPANY_LOGO = Buffer

                    End Select

                End If

            Next i
            ' True only if no line failed the decryption, name or version checks.
            Return Esito
        Catch ex As Exception
            Dim Er As New Errore
            ' Any exception, such as an unreadable file, is reported and turned into False.
            Er.UnExpectedError(ErrInt.IO_InputNotRead, "Formato File licenza " + Conv(Lic_FileName, VariantType.String) + " non valido" + vbCrLf, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the encrypted lines from the current globals and saves them, together with a
    ''' decrypted copy in a file ending .CHIARO.
    ''' </summary>
    Public Sub Write()
        Dim i As Integer
        Dim DECRIP() As String
        ' Clearing first leaves index 0 and the unmapped indexes empty in the saved file.
        For i = 0 To UBound(EleVar)
            EleVar(i) = ""
        Next i

        EleVar(N_APPLICATION_NAME) = CripNoBlank(APPLICATION_NAME)
        EleVar(n_APPLICATION_VERSION) = CripNoBlank(APPLICATION_VERSION)
        EleVar(n_APPLICATION_CODIDENT) = CripNoBlank(APPLICATION_CODIDENT)
        EleVar(n_APPLICATION_OPTIONAL_MODULE) = CripNoBlank(APPLICATION_OPTIONAL_MODULE)
        EleVar(n_APPLICATION_OPTIONAL_FUNCTION) = CripNoBlank(APPLICATION_OPTIONAL_FUNCTION)
        'APPLICATION
        EleVar(n_APPLICATION_DBCONNSTRING) = CripNoBlank(APPLICATION_DBCONNSTRING)

        'COMPANY
        EleVar(n_COMPANY_NAME) = CripNoBlank(GetCOMPANY_NAME)
        ' Company values come through the Get accessors, except the logo, which is read directly.
        EleVar(n_COMPANY_ADDRESS) = CripNoBlank(GetCOMPANY_ADDRESS)
        EleVar(n_COMPANY_CITY) = CripNoBlank(GetCOMPANY_CITY)
        EleVar(n_COMPANY_EMAIL) = CripNoBlank(GetCOMPANY_EMAIL)
        EleVar(n_COMPANY_SITE) = CripNoBlank(GetCOMPANY_SITE)
        EleVar(n_COMPANY_PIVA) = CripNoBlank(GetCOMPANY_PIVA)
        EleVar(n_COMPANY_TEL) = CripNoBlank(GetCOMPANY_TEL)
        EleVar(n_COMPANY_FAX) = CripNoBlank(GetCOMPANY_FAX)
        EleVar(n_COMPANY_LOGO) = CripNoBlank(COMPANY_LOGO)

        'SALVA VERSIONE DECRYPT
        ReDim DECRIP(20)
        ' Each encrypted value is decrypted again. A slot that yields the failure marker is
        ' blanked in both arrays, so only values that round-trip are saved.
        For i = 0 To UBound(EleVar)
            DECRIP(i) = ""
            If EleVar(i) <> "" Then DECRIP(i) = Conv(Crypt.Decrypt(EleVar(i)), VariantType.String)
            If DECRIP(i) = "*_*_* FAILED *_*_*" Then
                EleVar(i) = ""
                DECRIP(i) = ""
            End If
        Next i

        Dim Resp As Boolean
        Resp = IOWriteTextFile(Lic_FileName, EleVar)
        Resp = IOWriteTextFile(Lic_FileName + ".CHIARO", DECRIP)
    End Sub

    ''' <summary>
    ''' An input that Conv turns into an empty string stays empty instead of being encrypted, so its
    ''' line is empty and Read skips it.
    ''' </summary>
    Private Function CripNoBlank(ByVal Instr As String) As String
        If Conv(Instr, VariantType.String) = "" Then
            CripNoBlank = ""
        Else
            CripNoBlank = Crypt.Encrypt(Instr)
        End If
    End Function


    Private Sub List()
        ' Fills ListLic with the files in APPLICATION_PATH that match the LIC filter.
        ListLic = IO.IOGetFileList(APPLICATION_PATH, "LIC")
    End Sub


End Class
