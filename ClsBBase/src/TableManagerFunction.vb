' Bundles a table manager's settings: table, filter, sort order, auto-increment field, grid
' columns, database link, XML file and custom forms.
Imports System.Windows.Forms

Public Structure TableManagerFunction
    Dim Description As String
    Dim TableName As String
    Dim TableWhere As String
    Dim TableOrder As String    'Ordinamento delle Tabelle
    Dim FieldAutoIncr As String
    Dim AListFields() As FieldDataGrid
    Dim DbClassLnk As DBClass
    Dim XMLFile As String
    Dim PersForm As System.Windows.Forms.Form
    Dim PersFormWpf As Object
End Structure
