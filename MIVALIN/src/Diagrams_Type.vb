''' <summary>
''' Kinds of diagram, stored as integers starting at one.
''' </summary>
Public Enum Diagrams_Type As Integer
    FilledBarGraph = 1
    PieChart = 2
    HorizontalBarSample_Percent = 3
    HorizontalBarSample_Stacked = 4
    LineGraphBand = 5

End Enum
