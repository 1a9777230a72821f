''' <summary>
''' Value types pairing a task with a weight, and text with font settings.
''' </summary>
Public Structure OFFICE_PROJECT_TaskJob
    Public Task As String
    Public Weight As Single
End Structure
Public Structure OFFICE_Paragraph
    Public Text As String
    Public FontName As String
    Public FontSize As Single
End Structure
