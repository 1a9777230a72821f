''' <summary>
''' Tab-index group kinds; the only member, EditableControl, has the value 1.
''' </summary>
Public Enum TabIndexGroup_Type
    EditableControl = 1
End Enum
