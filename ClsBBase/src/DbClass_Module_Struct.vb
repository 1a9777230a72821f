''' <summary>
''' Describes how one field is laid out on a printed page: its kind, page, start and end
''' coordinates, length, line count and spacing, font, colour and header styling.
''' </summary>
Public Enum DbClass_Module_Struct_Type
    Text = 0
    Image = 1
    Barcode = 2
    'nomi usati dai chiamanti
    PrintFieldText = Text
    PrintFieldImage = Image
    ''' <summary>
    ''' ImageUniqueFieldInPrintSection equals Image (1), so by value it cannot be told apart from
    ''' PrintFieldImage.
    ''' </summary>
    ImageUniqueFieldInPrintSection = Image
End Enum

Public Structure DbClass_Module_Struct
    Dim FieldName As String
    Dim DescFieldName As String
    Dim Type As DbClass_Module_Struct_Type
    Dim Page As Integer
    Dim POSX_IN As Single
    Dim POSY_IN As Single
    Dim POSX_END As Single
    Dim POSY_END As Single
    Dim Length As Integer
    Dim Lines As Integer
    Dim Interlinea As Single
    Dim PrintLine As Boolean
    Dim Bold As Boolean
    Dim FontName As String
    Dim FontSize As Single
    Dim PrintHeader As Boolean
    Dim Header_Bold As Boolean
    Dim Header_FontName As String
    Dim Header_FontSize As Single
    Dim Header_Color As String
    Dim Color As String
    Dim ViewZero As Boolean
End Structure
