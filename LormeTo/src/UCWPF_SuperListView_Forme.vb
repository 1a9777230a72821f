Imports System.Runtime.CompilerServices
Imports System.Windows.Media
Imports ClsB_BaseUC

''' <summary>
''' The argument forms in which the entities call the super list view: a row trigger given as field,
''' value, background colour (then text colour, bold, italic), and a column whose data type is taken
''' from its table. They build what UCWPF_SuperListView's own members take.
''' </summary>
Public Module UCWPF_SuperListView_Forme

    <Extension()>
    Public Sub AddRowDataTrigger(ByVal LV As UCWPF_SuperListView, ByVal FieldName As String, ByVal Value As Object, ByVal BackColor As Color, Optional ByVal ForeColor As Object = Nothing, Optional ByVal FontBold As Object = Nothing, Optional ByVal FontItalic As Object = Nothing, Optional ByVal NOT_USED As Object = Nothing)
        Dim T As New WPF_ListView_Trigger
        T.FieldName = FieldName
        T.Value = Value
        T.BackColor = New SolidColorBrush(BackColor)
        If ForeColor IsNot Nothing Then T.ForeColor = New SolidColorBrush(CType(ForeColor, Color))
        T.FontBold = Conv(FontBold, VariantType.Boolean, "")
        T.FontItalic = Conv(FontItalic, VariantType.Boolean, "")
        LV.AddRowDataTrigger(T)
    End Sub

    <Extension()>
    Public Sub AddColumn(ByVal LV As UCWPF_SuperListView, ByVal FieldName As String, ByVal Width As Integer, ByVal Caption As String)
        LV.AddColumn(FieldName, Width, Caption, Nothing)
    End Sub

End Module
