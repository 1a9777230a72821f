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
End Enum
