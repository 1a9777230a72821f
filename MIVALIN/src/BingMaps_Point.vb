''' <summary>
''' Named place with latitude and longitude, used to position map pins.
''' </summary>
Public Structure BingMaps_Point
    Public Name As String
    Public Latitude As Double
    Public Longitude As Double
End Structure
