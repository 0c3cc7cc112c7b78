' Stand-in for the MapPoint type library (MapPoint.Map and the Location, Route, Waypoints and FindResults it hands out),
' written from 008's MapPointUtilities. No map data: a location is the point it was made from, FindAddressResults finds
' nothing, and a route's Distance (miles) and TripTime (days, at 30 mph) are the straight-line lengths of its legs.

Public Class Map
    Private ReadOnly mRoute As New Route()

    Public Property Saved As Boolean

    Public ReadOnly Property ActiveRoute As Route
        Get
            Return mRoute
        End Get
    End Property

    Public Function GetLocation(latitude As Double, longitude As Double, Optional altitude As Double = 0) As Location
        Return New Location(latitude, longitude)
    End Function

    Public Function FindAddressResults(Optional street As Object = Nothing, Optional city As Object = Nothing, Optional otherCity As Object = Nothing,
                                       Optional region As Object = Nothing, Optional postalCode As Object = Nothing, Optional country As Object = Nothing) As FindResults
        Return New FindResults()
    End Function
End Class

Public Class Location
    Public Sub New(latitude As Double, longitude As Double)
        Me.Latitude = latitude
        Me.Longitude = longitude
    End Sub
    Public ReadOnly Property Latitude As Double
    Public ReadOnly Property Longitude As Double
End Class

Public Class FindResults
    Private ReadOnly mItems As New List(Of Location)
    Public ReadOnly Property Count As Integer
        Get
            Return mItems.Count
        End Get
    End Property
    ''' <summary>One-based, as the COM collection.</summary>
    Public Function Item(index As Object) As Location
        Return mItems(CInt(index) - 1)
    End Function
End Class

Public Class Waypoints
    Friend ReadOnly Items As New List(Of Location)
    Public Function Add(anchor As Object, Optional name As String = "") As Object
        Items.Add(DirectCast(anchor, Location))
        Return anchor
    End Function
    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property
End Class

Public Class Route
    Private ReadOnly mWaypoints As New Waypoints()
    Public ReadOnly Property Waypoints As Waypoints
        Get
            Return mWaypoints
        End Get
    End Property
    Public ReadOnly Property Distance As Double
    Public ReadOnly Property TripTime As Double

    Public Sub Clear()
        mWaypoints.Items.Clear()
        _Distance = 0
        _TripTime = 0
    End Sub

    Public Sub Calculate()
        Dim miles As Double = 0
        For i As Integer = 1 To mWaypoints.Items.Count - 1
            Dim a As Location = mWaypoints.Items(i - 1), b As Location = mWaypoints.Items(i)
            Dim r As Double = Math.PI / 180
            Dim h As Double = Math.Sin((b.Latitude - a.Latitude) * r / 2) ^ 2 + Math.Cos(a.Latitude * r) * Math.Cos(b.Latitude * r) * Math.Sin((b.Longitude - a.Longitude) * r / 2) ^ 2
            miles += 3958.8 * 2 * Math.Asin(Math.Min(1, Math.Sqrt(h)))
        Next
        _Distance = miles
        _TripTime = miles / 30 / 24
    End Sub
End Class
