''' <summary>
''' Numeric error codes grouped by range: 1–11 general, 99 developer, 101–103 file input and output,
''' 201–271 database, 901–943 streams, zip files and directories, 1101–1105 data grid, and 1201–1203
''' communication. Many aliases share the value Generic (1), so a check for WARNING also matches
''' Errore, UnExpectedError and every other Generic alias. Errore_UnManagedOption offers two
''' options, Retry and Ignore.
''' </summary>
Public Enum ErrInt
    NoErr = 0
    Generic = 1
    err_Shared = Generic
    'nomi usati dai chiamanti
    NO_ERR = NoErr
    Err = Generic
    Errore = Generic
    WARNING = Generic
    NotSpecifiedError = Generic
    UnExpectedError = Generic
    ERR_EXPECTED = Generic
    ERR_SOFTWARE_ERROR = Generic
    ERR_DDTGIARICHIESTO_FATTURATO = Generic
    DbObjectNotAvailable = Generic
    NoVerify = 2
    NoValidate = 3
    NoConfSetting = 4
    NoWebPageSetting = 5
    NoPrinter = 6
    NoPrinterPDF = 7
    NoOpenForm = 8
    NoTranslate = 9
    NoCast = 10
    NoPermission = 11

    Developer = 99

    IO_InputNotFound = 101
    IO_OutputNotWrite = 102
    IO_InputNotRead = 103

    DbConnectionFailed = 201
    DbConnectionNotOpen = 202
    DbTableNotOpen = 203
    DbFieldNotFind = 204
    DbConnectionNotClose = 205

    DbCommandFailed = 210
    DbSelectFailed = 211
    DbInsertFailed = 212
    DbUpdateFailed = 213
    DbDeleteFailed = 214
    DbSelectDetailsFailed = 221
    DbInsertDetailsFailed = 222
    DbUpdateDetailsFailed = 223
    DbDeleteDetailsFailed = 224
    DbUpdatePropertyDetailsFailed = 225
    ''' <summary>
    ''' SaveDB is DbUpdateFailed (213), not a separate code.
    ''' </summary>
    SaveDB = DbUpdateFailed

    ModifyDBNotAllowed = 261

    DbTransactionNotAllowed = 271
    DbTransactionInsertFailed = 272
    ''' <summary>
    ''' RollBack shares 272 with DbTransactionInsertFailed.
    ''' </summary>
    RollBack = DbTransactionInsertFailed

    Stream_Generico = 901
    Stream_NoRead = 902
    Stream_Nowrite = 903

    ZipFile_NotFound = 932
    ZipFile_NotCreate = 933
    ZipFile_AlreadyExist = 934

    Directory_NotFound = 942
    Directory_NotCreate = 943

    DataGrid_Generico = 1101
    DataGrid_NoWriteMaster = 1102
    DataGrid_NoMasterTable = 1103
    DataGrid_NoMasterWhere = 1104
    DataGrid_NoOrderBy = 1105
    WpfLoadGridError = DataGrid_Generico

    Comm_Generic = 1201
    Comm_MailNotSend = 1202
    Comm_SMSNotSend = 1203
End Enum

Public Enum Errore_UnManagedOption
    Retry = 1
    Ignore = 2
End Enum
