''' <summary>
''' Kinds of web user control, numbered 0 to 3.
''' </summary>
Public Enum UserControl_Type
    WEB_Vari = 0
    WEB_DataOra = 1
    WEB_Informazioni = 2
    WEB_CodDescr = 3
End Enum
