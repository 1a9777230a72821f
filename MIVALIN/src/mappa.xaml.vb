' Shows a map centred on a point the caller supplies, looks up a typed address, and measures the
' straight distance from that point to a spot the user double-clicks. The caller fills Point and
' Credentials before the window loads. The Loaded handler applies the credentials and builds the
' mode list. It then centres on the stored coordinates, or, when both coordinates are zero and a
' name exists, runs the same search as the Go button. A search overwrites Point, so later
' distances are measured from the found place.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports Microsoft.Maps.MapControl.WPF

Public Class MapWindow

    ''' <summary>
    ''' Read when the window loads and used as the start of every distance line; replaced by each
    ''' search.
    ''' </summary>
    Public Point As New BingMaps_Point
    ''' <summary>
    ''' Must be set before the window is shown, because Loaded reads it only once.
    ''' </summary>
    Public Credentials As String

    Private Sub MAPPA_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MAPPA.Loaded
        GlobalF35.SetWindow(Me, [Global].APPLICATION_NAME, True, True)
        Me.WindowState = WindowState.Maximized

        'if specifying with an Application Id (not recommended for production)
        MyMap.CredentialsProvider = New ApplicationIdCredentialsProvider(Credentials)

        ' AerialMode(True) shows aerial imagery with labels, matching the first combo entry
        ' selected below.
        MyMap.Mode = New AerialMode(True)

        Me.ComboMode.Items.Clear()
        Me.ComboMode.Items.Add([Global].Traduci("Aerea") & " + " & [Global].Traduci("Mappa"))
        Me.ComboMode.Items.Add([Global].Traduci("Aerea"))
        Me.ComboMode.Items.Add([Global].Traduci("Mappa"))
        ' Setting the index here can raise SelectionChanged, which applies the same mode again.
        Me.ComboMode.SelectedIndex = 0


        Me.txtIndirizzo.Text = [Global].Conv(Me.Point.Name)

        ' Zero for both coordinates counts as no position: a point with only a name is looked up,
        ' while 0,0 with an empty name leaves the map at its default view.
        If [Global].Conv(Me.Point.Latitude, VariantType.Double) = 0 And [Global].Conv(Me.Point.Longitude, VariantType.Double) = 0 Then
            If [Global].Conv(Me.Point.Name) <> "" Then
                BtnGo_Click(Me, Nothing)
            End If
        Else
            Dim Loc As New Location
            Loc.Latitude = Me.Point.Latitude
            Loc.Longitude = Me.Point.Longitude
            ' Zoom level 18 gives a street-level view.
            MyMap.SetView(Loc, 18)
            MyPushPin.Location = Loc
        End If
    End Sub

    ''' <summary>
    ''' Disegno la Linea di Distanza 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MyMap_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles MyMap.MouseDoubleClick
        ' Clearing first leaves only the stored point's pin, the clicked pin and one line after
        ' each double-click.
        MyMap.Children.Clear()

        Dim Loc_POINT As New Location
        Loc_POINT.Latitude = Me.Point.Latitude
        Loc_POINT.Longitude = Me.Point.Longitude


        Dim mapPin As New Pushpin()
        mapPin.Location = Loc_POINT
        MyMap.Children.Add(mapPin)


        ' Marks the event handled so the map does not also apply its own double-click behaviour.
        e.Handled = True
        Dim mousePoint As System.Windows.Point = e.GetPosition(MyMap)

        ' Converts pixel coordinates inside the map to a geographic location at the current view.
        Dim mouseLocation As Location = Me.MyMap.ViewportPointToLocation(mousePoint)
        mapPin = New Pushpin()

        mapPin.Location = mouseLocation
        MyMap.Children.Add(mapPin)

        addDistanceLine(Loc_POINT, mouseLocation)

    End Sub

    ''' <summary>
    ''' Draws a line from the stored point to the clicked location and shows the distance between
    ''' them.
    ''' </summary>
    Private Sub addDistanceLine(ByVal Loc_POINT As Location, ByVal Loc1 As Location)
        Dim myPolygon As New MapPolygon()

        myPolygon.Fill = New SolidColorBrush(Colors.Blue)
        myPolygon.Stroke = New SolidColorBrush(Colors.Red)
        myPolygon.StrokeThickness = 5
        myPolygon.Opacity = .5

        myPolygon.Locations = New LocationCollection()

        ' Each end is added twice, so the polygon collapses to a segment whose red stroke shows
        ' the line.
        myPolygon.Locations.Add(Loc_POINT)
        myPolygon.Locations.Add(Loc_POINT)
        myPolygon.Locations.Add(Loc1)
        myPolygon.Locations.Add(Loc1)

        MyMap.Children.Add(myPolygon)

        Dim Bmps As New ClsBingMaps

        ' The "K" unit argument asks for the distance in kilometres, matching the label suffix.
        Dim dist As Double = Bmps.Points_Distance(Loc_POINT.Latitude, Loc_POINT.Longitude, Loc1.Latitude, Loc1.Longitude, "K"c)

        ' Arrotonda with 0.001 sets the precision shown; 0.001 km is one metre.
        LabelInfo.Text = [Global].Traduci("Distanza") + " : " + [Global].Conv([Global].Arrotonda(dist, 0.001)) + " KM"
    End Sub


    Private Sub txtIndirizzo_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtIndirizzo.KeyDown
        ' Enter runs the same search as the Go button.
        If e.Key = Key.Enter Then
            BtnGo_Click(Me, Nothing)
        End If
    End Sub

    Private Sub BtnGo_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnGo.Click

        ' Without a connection the search is skipped and Point keeps its previous value.
        If IsWebAvailable() = False Then
            Messaggio("Connessione Internet non disponibile")
            Exit Sub
        End If

        Dim Bmps As New ClsBingMaps
        ' Overwriting Point makes later distance lines start from the found place.
        Me.Point = Bmps.BingMaps_GeoFindPoint(Me.txtIndirizzo.Text)
        Dim Loc As New Location
        Loc.Latitude = Me.Point.Latitude
        Loc.Longitude = Me.Point.Longitude
        MyMap.SetView(Loc, 18)

        Dim mapPin As New Pushpin()
        mapPin.Location = Loc
        ' Removes earlier pins and distance lines before adding the new pin.
        MyMap.Children.Clear()
        MyMap.Children.Add(mapPin)
    End Sub

    Private Sub ComboMode_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboMode.SelectionChanged
        ' Indexes follow the order of the items added in the Loaded handler: aerial with labels,
        ' aerial only, road.
        Select Case Me.ComboMode.SelectedIndex
            Case 0
                MyMap.Mode = New AerialMode(True)
            Case 1
                MyMap.Mode = New AerialMode()
            Case 2
                MyMap.Mode = New RoadMode()
        End Select
    End Sub
End Class
