' Wraps a route sub-leg JObject. The first read of IsValid parses startWaypoint and endWaypoint
' into BingGeoCodePointData and caches the result. The sub-leg is valid only when both waypoints
' exist and both have coordinates.
Imports Newtonsoft.Json.Linq

Public Class BingRouteSubLegData
    Private mJoRouteSubLeg As JObject = Nothing
    Private mIsValid As Boolean? = Nothing

    Private mStartPoint As BingGeoCodePointData = Nothing
    Private mEndPoint As BingGeoCodePointData = Nothing

    ReadOnly Property StartPoint As BingGeoCodePointData
        Get
            ' Reading IsValid is what fills the point fields, which stay Nothing until then.
            If Me.IsValid = False Then Return Nothing
            Return mStartPoint
        End Get
    End Property
    ReadOnly Property EndPoint As BingGeoCodePointData
        Get
            If Me.IsValid = False Then Return Nothing
            Return mEndPoint
        End Get
    End Property
    ReadOnly Property IsValid As Boolean
        Get
            If Not mIsValid.HasValue Then mIsValid = GetIsValid()
            Return mIsValid.Value
        End Get
    End Property

    Private Function GetIsValid() As Boolean
        If mJoRouteSubLeg Is Nothing OrElse mJoRouteSubLeg("startWaypoint") Is Nothing OrElse mJoRouteSubLeg("endWaypoint") Is Nothing Then Return False

        mStartPoint = New BingGeoCodePointData(mJoRouteSubLeg("startWaypoint"))
        mEndPoint = New BingGeoCodePointData(mJoRouteSubLeg("endWaypoint"))
        ' If either waypoint lacks coordinates, both point objects remain assigned, but StartPoint
        ' and EndPoint both return Nothing.
        If mStartPoint.HasCoordinates = False OrElse mEndPoint.HasCoordinates = False Then Return False

        Return True
    End Function

    Sub New(joRouteSubLeg As JObject)
        mJoRouteSubLeg = joRouteSubLeg
    End Sub
End Class
