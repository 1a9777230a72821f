''' <summary>
''' Groups a field name and value with a background brush, three background colors, a foreground
''' brush and bold and italic flags, as plain public fields with no behavior.
''' </summary>
Public Structure WPF_ListView_Trigger
    Public FieldName As String
    Public Value As Object
    Public BackColor As System.Windows.Media.SolidColorBrush
    Public BackColor1 As System.Windows.Media.Color
    Public BackColor2 As System.Windows.Media.Color
    Public BackColor3 As System.Windows.Media.Color
    Public ForeColor As System.Windows.Media.SolidColorBrush
    Public FontBold As Boolean
    Public FontItalic As Boolean
End Structure
