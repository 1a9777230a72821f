''' <summary>
''' Permissions of one form. All flags start False in a new value.
''' </summary>
Public Structure FormPermit
    Dim FormName As String          'Nome della Form
    Dim FormMod As String           'MOdulo della form (Base, Commercale)
    Dim AllowEnter As Boolean       'Permesso di entrare.
    Dim Lettura As Boolean          'Permesso di vedere.
    Dim Scrittura As Boolean        'Permesso di modifcare.
    Dim Log As Boolean              'Vengono scritti i Log.
End Structure

''' <summary>
''' Chooses which FormPermit flag to check. The order matches the fields, with AllowEnter first.
''' </summary>
Public Enum FormPermit_Verify
    AllowEnter = 0
    Lettura = 1
    Scrittura = 2
    Log = 3
    'nomi usati dai chiamanti
    Write = Scrittura
    W = Scrittura
    FP_Write = Scrittura
    FormPermit_Write = Scrittura
    Modifica = Scrittura
    MODIFICARE = Scrittura
    Modify = Scrittura
    Varia = Scrittura
    Update = Scrittura
    Salva = Scrittura
    Aggiornamento = Scrittura
    ReadWrite = Scrittura
    CreateOrDelete = Scrittura
    Delete = Scrittura
    ExistModify = Scrittura
    CheckWriteRead = Scrittura
    NoPermitAdd = Scrittura
    FormPermit_Protect = Scrittura
    Visualizza = Lettura
    Sola_Visualizzazione = Lettura
    Rights_Limited = Lettura
    Execute = AllowEnter
    QuickBar = AllowEnter
    Verify_Permit = AllowEnter
    PermitionType = AllowEnter
End Enum
