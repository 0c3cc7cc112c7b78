' Computes driving legs between geocoded stops by sending their coordinates as waypoints to a
' Routes query, parsing the first resource into RouteData and turning each valid leg into miles
' and minutes. PopulateBingListDrivingResults splits a long stop list into batches of at most 25
' waypoints, routes each batch through GetResults and writes leg results back onto the stops.
' GetResults replaces RouteData and clears the cached itinerary, so ItineraryInstructions,
' RouteCoordinates and RouteRoadMapUrlGet reflect only the most recent request. Each read of
' RouteDrivingResults or the default Item indexer sends a new request.
Imports ObraVan.ObraVan.Utilities

Public Class BingRoute

    Public Function PopulateBingListDrivingResults(ByVal stops As BingControlDataCodeList, _
                                                   Optional ByVal routePath As List(Of GeoCoordinates) = Nothing, _
                                                   Optional ByVal sessionKey As String = Nothing) As Boolean


        If stops Is Nothing OrElse stops.Count < 2 Then
            Throw New Exception("You must have at least two stops to route.")
        End If

        ' Stops are taken 24 at a time, and each batch after the first also starts with the last
        ' stop of the previous batch, so the legs chain across batches. With 50 stops,
        ' collectionEnd = Floor(49/24) = 2. Batch 0 routes stops 0–23, batch 1 routes stops 23–47
        ' (25 waypoints) and batch 2 routes stops 47–49.
        Dim collectionEnd As Integer = CInt(Math.Floor((stops.Count - 1) / 24))
        Dim idx As Integer
        For collection As Integer = 0 To collectionEnd
            Me.WayPoints.Clear()
            Dim pickIdx As Integer = 0
            Do
                idx = (collection * 24) + pickIdx
                If idx >= stops.Count Then
                    Exit Do
                End If
                If pickIdx = 0 AndAlso collection > 0 Then
                    Me.AddWayPoint(stops(idx - 1).GCord)
                End If
                Me.AddWayPoint(stops(idx).GCord)
                pickIdx += 1
            Loop While pickIdx <= 23

            Dim legResults As List(Of DrivingResults) = Me.RouteDrivingResults(sessionKey)
            ' There must be one result per leg. GetDrivingResults drops invalid legs, so a single
            ' invalid leg also triggers this exception.
            If legResults Is Nothing OrElse legResults.Count = 0 OrElse legResults.Count <> Me.WayPoints.Count - 1 Then
                Throw New Exception("Unexpected results from Bing Route.")
            End If

            ' The path of each batch is appended in order. The current flag is set only when the
            ' caller passed a path list and the response held a path.
            If routePath IsNot Nothing AndAlso Me.RouteData.RoutePath IsNot Nothing Then
                routePath.AddRange(Me.RouteData.RoutePath.LineCoordinates)
                stops.DrivingResultsAreCurrent = True
            End If

            ' Each leg result goes to the stop it arrives at. In batch 0, leg k goes to stop k+1;
            ' in later batches it goes to stop collection*24+k. With 50 stops, leg 23→24 lands on
            ' stop 24, and stop 0 never gets a leg.
            For idx2 As Integer = 0 To legResults.Count - 1
                idx = (collection * 24) + idx2
                idx += IIf(collection = 0, 1, 0)
                stops(idx).DrivingMinutes = legResults(idx2).DrivingMinutes
                stops(idx).DrivingMiles = legResults(idx2).DrivingMiles
            Next

        Next

        Return True
    End Function

    Private mItineraryInstructions As List(Of String) = Nothing
    ''' <summary>
    ''' The list is built from RouteData on first read and cached. Reading before any request caches
    ''' an empty list, which lasts until GetResults resets the cache.
    ''' </summary>
    Public ReadOnly Property ItineraryInstructions() As List(Of String)
        Get
            If mItineraryInstructions Is Nothing Then
                mItineraryInstructions = GetItineraryInstructions()
            End If
            Return mItineraryInstructions
        End Get
    End Property

    Public DistanceUnits As String = Nothing
    Public RouteAttributes As String = Nothing
    Private mWayPoints As List(Of GeoCoordinates) = Nothing
    Public ReadOnly Property WayPoints() As List(Of GeoCoordinates)
        Get
            If mWayPoints Is Nothing Then
                mWayPoints = New List(Of GeoCoordinates)
            End If
            Return mWayPoints
        End Get
    End Property

    ''' <summary>
    ''' Each read calls the service again through GetResults. It returns Nothing when the request
    ''' yields no usable data or no valid legs.
    ''' </summary>
    Public ReadOnly Property RouteDrivingResults(Optional sessionKey As String = Nothing) As List(Of DrivingResults)
        Get
            Return GetDrivingResults(sessionKey)
        End Get
    End Property

    ''' <summary>
    ''' The leg results, as callers index the route: route(sessionKey).
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal sessionKey As String) As List(Of DrivingResults)
        Get
            Return GetDrivingResults(sessionKey)
        End Get
    End Property

    Public Sub AddWayPoint(ByVal gcord As GeoCoordinates)
        Me.WayPoints.Add(gcord)
    End Sub
    Public Sub AddWayPoint(ByVal latitude As Decimal, ByVal longitude As Decimal)
        Dim gcord As GeoCoordinates = New GeoCoordinates With {.Latitude = latitude, .Longitude = longitude}
        Me.WayPoints.Add(gcord)
    End Sub

    ''' <summary>
    ''' Keeps waypoints 0 to idx. For example, with 5 waypoints, RemoveAfter(1) leaves the first
    ''' two; an idx at or past the last index removes nothing.
    ''' </summary>
    Public Sub RemoveAfter(ByVal idx As Integer)
        For i As Integer = WayPoints.Count - 1 To idx + 1 Step -1
            WayPoints.RemoveAt(i)
        Next
    End Sub

    Public RouteData As BingRouteData = Nothing

    Public Sub New(ByVal distanceUnits As String, routeAttributes As String)
        Me.DistanceUnits = distanceUnits
        Me.RouteAttributes = routeAttributes
    End Sub

    ''' <summary>
    ''' Only valid legs are converted, so the list can be shorter than WayPoints.Count − 1. An empty
    ''' result comes back as Nothing, not as an empty list.
    ''' </summary>
    Private Function GetDrivingResults(Optional sessionKey As String = Nothing) As List(Of DrivingResults)
        If Not GetResults(sessionKey) Then
            Return Nothing
        End If
        If Me.RouteData.RouteLegs Is Nothing OrElse Me.RouteData.RouteLegs.Count = 0 Then
            Return Nothing
        End If
        Dim rList As New List(Of DrivingResults)
        For Each rLeg As BingRouteLegData In Me.RouteData.RouteLegs
            If rLeg.IsValid Then
                rList.Add(New DrivingResults With {.DrivingMiles = rLeg.TravelMiles, .DrivingMinutes = rLeg.TravelMinutes})
            End If
        Next
        If rList.Count > 0 Then
            Return rList
        End If
        Return Nothing
    End Function

    Public Function GetResults(Optional sessionKey As String = Nothing) As Boolean
        ' The limit of 2–25 waypoints matches the batch size in PopulateBingListDrivingResults: 24
        ' new stops plus one carried over.
        If Me.WayPoints.Count < 2 OrElse Me.WayPoints.Count > 25 Then
            Throw New ArgumentOutOfRangeException("A route requires at least two waypoints and not more than 25.")
        End If
        Using wc As System.Net.WebClient = New System.Net.WebClient
            ' Both are cleared before the request, so a thrown error or an invalid response leaves
            ' no stale route or itinerary behind.
            Me.RouteData = Nothing
            mItineraryInstructions = Nothing
            Dim reqStr As String = Me.RouteUrl(sessionKey)
            Dim uri As System.Uri = New System.Uri(reqStr, UriKind.Absolute)
            Dim response As String = Nothing

            Dim lbr As BingCommonResponseData
            Try
                Try
                    response = wc.DownloadString(uri)
                Catch ex As System.Net.WebException
                    If Not String.IsNullOrWhiteSpace(sessionKey) AndAlso ex.Message.Contains("(401) Unauthorized") Then
                        reqStr = reqStr.Replace(sessionKey, MyBing.BingKey)
                        uri = New System.Uri(reqStr, UriKind.Absolute)
                        response = wc.DownloadString(uri)
                    Else
                        Throw
                    End If
                End Try
            Catch ex As Exception
                Dim msg As String = Nothing
                Try
                    Dim sb As New System.Text.StringBuilder(2048)
                    Dim i As Integer = 0
                    ' The error message lists only waypoints with longitude zero or above,
                    ' numbered from 1 in WayPoints order. Any failure while building this text is
                    ' swallowed, so the original message is still raised.
                    For Each wp As GeoCoordinates In Me.WayPoints
                        i += 1
                        If wp.Longitude >= 0 Then
                            If sb.Length > 0 Then
                                sb.Append(" | ")
                            End If
                            sb.AppendFormat("wp.{0} = {1}", i.ToString, wp.ToString)
                        End If
                    Next
                    If sb.Length > 0 Then
                        sb.Insert(0, String.Format("{1}{0}Map waypoints with possible issues: ", vbCrLf, ex.Message))
                        msg = sb.ToString
                    End If
                Catch
                End Try
                If Not String.IsNullOrWhiteSpace(msg) Then
                    Throw New SSException(msg)
                Else
                    Throw New SSException(ex.Message)
                End If
            End Try
            lbr = New BingCommonResponseData(response)
            If Not lbr.IsValid OrElse Not lbr.IsValidFirstResourceObject Then
                Return False
            End If

            Me.RouteData = New BingRouteData(lbr.FirstResourceObject)
            Return True

        End Using
    End Function

    Private Function GetItineraryInstructions() As List(Of String)
        Dim iList As List(Of String) = New List(Of String)
        If Me.RouteData Is Nothing OrElse Me.RouteData.RouteLegs.Count = 0 Then
            Return iList
        End If
        For Each rLeg As BingRouteLegData In Me.RouteData.RouteLegs
            If Not rLeg.IsValid OrElse rLeg.ItineraryItems.Count = 0 Then
                Continue For
            End If
            For Each rIt As BingRouteLegItineraryData In rLeg.ItineraryItems
                If Not rIt.IsValid OrElse String.IsNullOrWhiteSpace(rIt.Instruction) Then
                    Continue For
                End If
                iList.Add(rIt.Instruction)
            Next
        Next
        Return iList
    End Function

    Public Function RouteCoordinates() As List(Of GeoCoordinates)
        Dim gList As List(Of GeoCoordinates) = New List(Of GeoCoordinates)
        If Me.RouteData Is Nothing OrElse Me.RouteData.RouteLegs.Count = 0 Then
            Return gList
        End If
        Dim rlList As New List(Of BingRouteLegData)
        For Each rlData As BingRouteLegData In Me.RouteData.RouteLegs
            If rlData.IsValidDeep Then
                rlList.Add(rlData)
            End If
        Next
        If rlList.Count = 0 Then
            Return gList
        End If
        ' For n valid legs there are n+1 points: the actual start of each leg plus the actual end
        ' of the last one. Legs that fail IsValidDeep are left out.
        For i As Integer = 0 To rlList.Count - 1
            gList.Add(rlList(i).ActualStart.Coordinates)
            If i = rlList.Count - 1 Then
                gList.Add(rlList(i).ActualEnd.Coordinates)
            End If
        Next
        Return gList
    End Function

    Public Function RouteRoadMapUrlGet(wPixels As Integer, hPixels As Integer) As String
        If Me.RouteData Is Nothing OrElse Me.RouteData.RouteLegs.Count = 0 Then
            Return Nothing
        End If
        Dim rlList As New List(Of BingRouteLegData)
        For Each rlData As BingRouteLegData In Me.RouteData.RouteLegs
            If rlData.IsValidDeep Then
                rlList.Add(rlData)
            End If
        Next
        If rlList.Count = 0 Then
            Return Nothing
        End If
        ' More than 25 valid legs throws before the map URL is built from the legs' start points
        ' and the last end.
        If rlList.Count > 25 Then
            Throw New ArgumentOutOfRangeException("Route map cannot contain more than 25 waypoints.")
        End If
        Dim gList As New List(Of GeoCoordinates)
        For i As Integer = 0 To rlList.Count - 1
            gList.Add(rlList(i).ActualStart.Coordinates)
            If i = rlList.Count - 1 Then
                gList.Add(rlList(i).ActualEnd.Coordinates)
            End If
        Next
        Return MyBing.RouteRoadMapUrl(gList, wPixels, hPixels)
    End Function


    Private Function RouteUrl(Optional sessionKey As String = Nothing) As String
        ' The capacity is only a size hint; the builder grows if the waypoints need more room.
        Dim sb As New System.Text.StringBuilder(Me.WayPoints.Count * 43) 'Avg. bytes per waypoint element.
        Dim wp As Integer = 0
        For Each gcord As GeoCoordinates In Me.WayPoints
            wp += 1
            If sb.Length > 0 Then
                sb.Append("&")
            End If
            ' Invariant culture keeps the decimal separator a period on any locale, giving for
            ' example "wp.1=47.61,-122.33". The comma separates latitude from longitude.
            sb.AppendFormat("wp.{0}={1},{2}", wp.ToString, gcord.Latitude.ToString(System.Globalization.CultureInfo.InvariantCulture), gcord.Longitude.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Dim raPart As String
        If String.IsNullOrWhiteSpace(Me.RouteAttributes) Then
            raPart = String.Empty
        Else
            raPart = String.Format("&ra={0}", Me.RouteAttributes)
        End If

        ' du is always sent, even when DistanceUnits is Nothing, while ra is left out when
        ' RouteAttributes is blank.
        Dim duPart As String = String.Format("&du={0}", Me.DistanceUnits)
        Dim key As String = String.Format("&key={0}", IIf(String.IsNullOrWhiteSpace(sessionKey), MyBing.BingKey, sessionKey))
        ' The whole URL, key included, is escaped once here. The location query instead escapes
        ' each value as it is added.
        Return System.Uri.EscapeUriString(String.Format("{0}{1}{2}{3}{4}", MyBing.BingRestUrl & "/Routes?", sb.ToString, raPart, duPart, key))

    End Function

End Class
