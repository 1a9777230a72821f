''' <summary>The longest text a bound field takes (BindControl's MaxLength; Stringa: no limit), as the address window names it.</summary>
Public Enum FieldType As Integer
    Stringa = 0
    Stringa2 = 2
    Stringa5 = 5
    Stringa10 = 10
    Stringa15 = 15
    Stringa20 = 20
    Stringa30 = 30
    Stringa90 = 90
End Enum
