' Carries the formatting of a spreadsheet cell or range: value, bold, border, row height, column
' width, colours and grid visibility. It also holds an old/new string pair for replacing text in a
' word-processing document.
Imports System

Public Structure OFFICE_Excel_Cells
    Dim Value As String
    Dim Bold As Boolean
    Dim Border As Boolean
    Dim Height As Single        'Altezza di una riga
    Dim Width As Single         'Larghezza della colonna
    Dim BackColor As System.Drawing.Color
    Dim ForeColor As System.Drawing.Color
    Dim Range As String
    Dim Range_GridHide As Boolean
    Dim Range_GridColor As System.Drawing.Color
End Structure

Public Structure OFFICE_WORD_ReplaceText
    Dim OldString As String
    Dim NewString As String
End Structure
