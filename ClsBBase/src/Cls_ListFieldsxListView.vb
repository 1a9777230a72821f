Imports System.Windows.Forms
''' <summary>
''' One ListView column: table field, shown text, width, alignment.
''' </summary>
Public Structure Cls_ListFieldsxListView
    Dim FieldName As String     'Valore Campo reale nella tabella
    Dim Description As String   'La descrizione (Valore Riga) inserito nel ListView
    Dim DimCol As Integer       'La larghezza della colonna
    Dim Allineamento As HorizontalAlignment
End Structure
