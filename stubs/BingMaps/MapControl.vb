' Stand-in for the Bing Maps WPF control (Microsoft.Maps.MapControl.WPF), a map renderer that the
' registry does not serve. It draws no tiles: the map is a canvas that holds its children, keeps
' the view set by SetView and turns viewport points into locations with the Web Mercator
' projection the control uses (256-pixel tiles). Only the members MIVALIN's MapWindow uses are here.
Imports System.Windows.Markup

<ContentProperty("Children")>
Public Class Map
    Inherits ContentControl

    Private ReadOnly Surface As New Canvas
    Public CredentialsProvider As CredentialsProvider
    Public Mode As MapMode
    Public Center As New Location
    Public ZoomLevel As Double = 1

    Public Sub New()
        Content = Surface
        ClipToBounds = True
    End Sub

    Public ReadOnly Property Children As UIElementCollection
        Get
            Return Surface.Children
        End Get
    End Property

    Public Sub SetView(ByVal Center As Location, ByVal ZoomLevel As Double)
        Me.Center = Center
        Me.ZoomLevel = ZoomLevel
    End Sub

    Public Function ViewportPointToLocation(ByVal ViewportPoint As Point) As Location
        Dim Size As Double = 256 * Math.Pow(2, ZoomLevel)
        Dim SinLat As Double = Math.Sin(Center.Latitude * Math.PI / 180)
        Dim X As Double = (Center.Longitude + 180) / 360 * Size + ViewportPoint.X - ActualWidth / 2
        Dim Y As Double = (0.5 - Math.Log((1 + SinLat) / (1 - SinLat)) / (4 * Math.PI)) * Size + ViewportPoint.Y - ActualHeight / 2
        Dim Loc As New Location
        Loc.Longitude = X / Size * 360 - 180
        Loc.Latitude = 90 - 360 * Math.Atan(Math.Exp((Y / Size - 0.5) * 2 * Math.PI)) / Math.PI
        Return Loc
    End Function
End Class

Public Class Location
    Public Property Latitude As Double
    Public Property Longitude As Double
End Class

Public Class LocationCollection
    Inherits System.Collections.ObjectModel.Collection(Of Location)
End Class

Public Class Pushpin
    Inherits ContentControl
    Public Property Location As Location
End Class

Public Class MapPolygon
    Inherits Shape
    Public Property Locations As LocationCollection

    Protected Overrides ReadOnly Property DefiningGeometry As Geometry
        Get
            Return Geometry.Empty
        End Get
    End Property
End Class

Public MustInherit Class CredentialsProvider
End Class

Public Class ApplicationIdCredentialsProvider
    Inherits CredentialsProvider
    Public ReadOnly ApplicationId As String

    Public Sub New(ByVal ApplicationId As String)
        Me.ApplicationId = ApplicationId
    End Sub
End Class

Public MustInherit Class MapMode
End Class

Public Class AerialMode
    Inherits MapMode
    Public ReadOnly Labels As Boolean

    Public Sub New(Optional ByVal Labels As Boolean = False)
        Me.Labels = Labels
    End Sub
End Class

Public Class RoadMode
    Inherits MapMode
End Class
