' Wraps one location JObject and lazily answers two questions: whether the match has good
' confidence and, if so, which coordinates to use. Both answers are computed once and cached, and
' Coordinates stays Nothing unless GoodConfidence is True. To pick coordinates, it builds a
' BingGeoCodePointData for each geocode point and keeps those with coordinates that are display or
' route points. It then chooses one of them by a fixed preference.
Imports Newtonsoft.Json.Linq

Public Class BingLocationData
    Private mGoodConfidence As Boolean? = Nothing
    Private mJoLoc As JObject = Nothing
    Private mCoordinates As ObraVan.Utilities.GeoCoordinates = Nothing
    Private initializedCoordinates As Boolean = False
    ReadOnly Property GoodConfidence As Boolean
        Get
            ' The nullable field tells "not yet computed" apart from a computed False, so the JSON
            ' is checked only once.
            If Not mGoodConfidence.HasValue Then
                If mJoLoc Is Nothing Then
                    mGoodConfidence = False
                Else
                    mGoodConfidence = GetGoodConfidence(mJoLoc)
                End If
            End If
            Return mGoodConfidence.Value
        End Get
    End Property

    ReadOnly Property Coordinates As ObraVan.Utilities.GeoCoordinates
        Get
            ' The flag is set before the work, so a location with low confidence or no usable
            ' point is not checked again on later reads and keeps returning Nothing.
            If Not initializedCoordinates Then
                initializedCoordinates = True
                If GoodConfidence Then
                    ' Always passes True, so from here only the route-preferring branch runs.
                    mCoordinates = GetCoordinates(mJoLoc, True)
                End If
            End If
            Return mCoordinates
        End Get
    End Property

    Sub New(joLoc As JObject)
        If joLoc IsNot Nothing Then mJoLoc = joLoc
    End Sub

    Private Function GetCoordinates(jo As JObject, preferRoute As Boolean) As ObraVan.Utilities.GeoCoordinates
        If jo("geocodePoints") Is Nothing Then Return Nothing
        Dim joPoints As JArray = jo("geocodePoints")
        If joPoints Is Nothing OrElse joPoints.Count = 0 Then Return Nothing
        Dim pointData As New List(Of BingGeoCodePointData)
        For i As Integer = 0 To joPoints.Count - 1
            Dim bgcpd As New BingGeoCodePointData(joPoints(i))
            If bgcpd IsNot Nothing AndAlso bgcpd.HasCoordinates Then
                If bgcpd.IsDisplay OrElse bgcpd.IsRoute Then
                    pointData.Add(bgcpd)
                End If
            End If
        Next
        If pointData.Count = 0 Then Return Nothing
        ' Returns the first route point, or else the last point kept. Example: [display, route]
        ' gives the route point, and [display, display] gives the second display point.
        If preferRoute Then
            For Each ptd As BingGeoCodePointData In pointData
                If ptd.IsRoute Then
                    Return ptd.Coordinates
                End If
            Next
            Return pointData(pointData.Count - 1).Coordinates
        Else
            ' Tries the first point that is display but not route, then any display point, then
            ' the first point kept.
            For Each ptd As BingGeoCodePointData In pointData
                If ptd.IsDisplay And Not ptd.IsRoute Then
                    Return ptd.Coordinates
                End If
            Next
            For Each ptd As BingGeoCodePointData In pointData
                If ptd.IsDisplay Then
                    Return ptd.Coordinates
                End If
            Next
            Return pointData(0).Coordinates
        End If
    End Function
    Private Function GetGoodConfidence(jo As JObject) As Boolean
        Dim retVal As Boolean = False
        If jo("confidence") Is Nothing OrElse jo("matchCodes") Is Nothing Then Return False
        Dim confidence As String = jo("confidence").ToObject(GetType(String))
        Dim joMatchCodes As JArray = jo("matchCodes")
        ' Only confidence "High" with exactly one match code equal to "Good" qualifies, and both
        ' comparisons are case-sensitive. Two match codes fail even if one of them is "Good".
        If String.IsNullOrWhiteSpace(confidence) = False AndAlso confidence = "High" AndAlso joMatchCodes IsNot Nothing AndAlso joMatchCodes.Count = 1 Then
            Dim mc As String = joMatchCodes(0).ToObject(GetType(String))
            If String.IsNullOrWhiteSpace(mc) = False AndAlso mc = "Good" Then retVal = True
        End If
        Return retVal
    End Function
End Class
