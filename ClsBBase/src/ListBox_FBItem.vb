''' <summary>
''' Value and display text for one list-box item.
''' </summary>
Public Structure ListBox_FBItem
    Dim Value As String
    Dim Text As String
End Structure
