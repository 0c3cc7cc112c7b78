' Wraps one route JObject and, on first access, builds its route path and its list of legs,
' caching each. A missing routePath gives a Nothing RoutePath that is still cached. Missing or
' empty routeLegs give an empty list rather than Nothing.
Imports Newtonsoft.Json.Linq

Public Class BingRouteData
    Private mRoutePath As BingRoutePath = Nothing
    ReadOnly Property RoutePath As BingRoutePath
        Get
            ' A separate loaded flag is needed because Nothing is a valid cached result here.
            ' RouteLegs can test for Nothing instead, since GetRouteLegs always returns a list.
            If mRoutePathLoaded = False Then
                mRoutePath = GetRoutePath()
                mRoutePathLoaded = True
            End If
            Return mRoutePath
        End Get
    End Property
    Private mRoutePathLoaded As Boolean = False

    Private mJoRoute As JObject = Nothing

    Private mRouteLegs As List(Of BingRouteLegData) = Nothing
    ReadOnly Property RouteLegs As List(Of BingRouteLegData)
        Get
            If mRouteLegs Is Nothing Then
                mRouteLegs = GetRouteLegs()
            End If
            Return mRouteLegs
        End Get
    End Property

    Sub New(joRoute As JObject)
        mJoRoute = joRoute
    End Sub
    Private Function GetRoutePath() As BingRoutePath
        If mJoRoute Is Nothing OrElse mJoRoute("routePath") Is Nothing Then Return Nothing
        Dim joRoutePath As JObject = mJoRoute("routePath")
        If joRoutePath Is Nothing Then Return Nothing
        Return New BingRoutePath(joRoutePath)
    End Function
    Private Function GetRouteLegs() As List(Of BingRouteLegData)
        Dim retVal As New List(Of BingRouteLegData)
        If mJoRoute Is Nothing OrElse mJoRoute("routeLegs") Is Nothing Then Return retVal
        Dim joRouteLegs As JArray = mJoRoute("routeLegs")
        If joRouteLegs Is Nothing OrElse joRouteLegs.Count = 0 Then Return retVal
        ' Legs are added in array order, so a list index matches the leg's position in the route.
        For Each joRouteLeg As JObject In joRouteLegs
            retVal.Add(New BingRouteLegData(joRouteLeg))
        Next
        Return retVal
    End Function
End Class
