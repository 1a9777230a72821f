''' <summary>
''' Reached by ClsB_Base.Reflection (BingMaps_MostraMappa, BingMaps_MostraMappa_Coordinate); MapWindow
''' uses it to find an address and to measure distances.
''' </summary>
Public Class ClsBingMaps
    ''' <summary>Bing Maps key, handed to the map and to the geocoding service.</summary>
    Public Credentials As String = ""

    Public Sub MostraMappa(ByVal IndirizzoTesto As String)
        MostraMappa_Coordinate(IndirizzoTesto, 0, 0)
    End Sub

    Public Sub MostraMappa_Coordinate(ByVal IndirizzoTesto As String, ByVal Latitude As Double, ByVal Longitude As Double)
        Dim W As New MapWindow
        W.Point.Name = IndirizzoTesto
        W.Point.Latitude = Latitude
        W.Point.Longitude = Longitude
        W.Credentials = Credentials
        W.Show()
    End Sub

    ''' <summary>
    ''' Asks the Bing Maps Locations service for the address; a point at 0,0 when nothing is found.
    ''' </summary>
    Public Function BingMaps_GeoFindPoint(ByVal Indirizzo As String) As BingMaps_Point
        Dim P As New BingMaps_Point
        P.Name = Indirizzo
        Try
            Dim Url As String = "http://dev.virtualearth.net/REST/v1/Locations?o=xml&q=" & Uri.EscapeDataString(Indirizzo) & "&key=" & Uri.EscapeDataString(Credentials)
            Dim Doc As XDocument = XDocument.Load(Url)
            Dim Pt As XElement = Doc.Descendants().First(Function(x) x.Name.LocalName = "Point")
            P.Latitude = Val(Pt.Elements().First(Function(x) x.Name.LocalName = "Latitude").Value)
            P.Longitude = Val(Pt.Elements().First(Function(x) x.Name.LocalName = "Longitude").Value)
        Catch ex As Exception

        End Try
        Return P
    End Function

    ''' <summary>
    ''' Great-circle distance; Unit "K" kilometres, "N" nautical miles, any other statute miles.
    ''' </summary>
    Public Function Points_Distance(ByVal Lat1 As Double, ByVal Lon1 As Double, ByVal Lat2 As Double, ByVal Lon2 As Double, ByVal Unit As Char) As Double
        Dim R As Double = Math.PI / 180
        Dim Cos As Double = Math.Sin(Lat1 * R) * Math.Sin(Lat2 * R) + Math.Cos(Lat1 * R) * Math.Cos(Lat2 * R) * Math.Cos((Lon1 - Lon2) * R)
        Dim Miglia As Double = Math.Acos(Math.Min(1, Cos)) / R * 60 * 1.1515
        Select Case Unit
            Case "K"c
                Return Miglia * 1.609344
            Case "N"c
                Return Miglia * 0.8684
        End Select
        Return Miglia
    End Function

End Class
