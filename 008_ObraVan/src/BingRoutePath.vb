' Wraps a route path JObject and, on first access, turns its line coordinates into a list of
' GeoCoordinates, which is then cached.
Imports Newtonsoft.Json.Linq

Public Class BingRoutePath
    Private mJoRoutePath As JObject = Nothing
    Private mLineCoordinates As List(Of ObraVan.Utilities.GeoCoordinates) = Nothing
    ReadOnly Property LineCoordinates As List(Of ObraVan.Utilities.GeoCoordinates)
        Get
            If mLineCoordinates Is Nothing Then
                mLineCoordinates = GetLineCoordinates()
            End If
            Return mLineCoordinates
        End Get
    End Property

    Sub New(joRoutePath As JObject)
        mJoRoutePath = joRoutePath
    End Sub
    Private Function GetLineCoordinates() As List(Of ObraVan.Utilities.GeoCoordinates)
        Dim retval As New List(Of ObraVan.Utilities.GeoCoordinates)

        ' A missing line or coordinates element gives an empty list, never Nothing.
        If mJoRoutePath Is Nothing OrElse mJoRoutePath("line") Is Nothing OrElse mJoRoutePath("line")("coordinates") Is Nothing Then Return retval
        Dim coords As JArray = mJoRoutePath("line")("coordinates")
        If coords Is Nothing OrElse coords.Count = 0 Then Return retval
        For Each coord As JArray In coords
            Dim gc As New ObraVan.Utilities.GeoCoordinates
            ' Each entry is read as [latitude, longitude]. Example: [47.6, -122.3] gives Latitude
            ' 47.6 and Longitude -122.3, and an entry with fewer than two values throws.
            gc.Latitude = coord(0).ToObject(GetType(Double))
            gc.Longitude = coord(1).ToObject(GetType(Double))
            retval.Add(gc)
        Next

        Return retval
    End Function

End Class
