''' <summary>
''' Codes naming file properties, from directory to attributes, plus an input/output mode.
''' </summary>
Friend Enum IOFileProperties
    Dir = 1
    File = 2
    Name = 3
    Ext = 4
    Len = 5
    CreationTime = 6
    LastWriteTime = 7
    LastAccessTime = 8
    Attributes = 9
End Enum

Public Enum IOMode
    Input = 1
    Output = 2
End Enum
