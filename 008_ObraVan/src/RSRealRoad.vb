' Sends a list of named stops to a route-optimization web service over WCF and returns the
' optimized order in OutputLocations, plus driving legs in OutputLegs when legs are requested.
' Optimize drives the whole run: it resets the shared list fields, then calls Validate to check
' settings and names. When legs are wanted, Validate also sets aside stops whose coordinates match
' an earlier stop, and only the remaining stops go through OptimizeWithLegs or
' OptimizeWithoutLegs. After the client is closed, Reassemble puts each set-aside stop back after
' the stop it matched and adds a zero-length leg for it. The timeout and maximum message size are
' read once from user settings and cached in shared fields.
Imports System.ServiceModel
Imports System.ServiceModel.Security
Imports System.Web.Services
Imports ObraVan.RSRealRoadStopOpt
Imports ObraVan.ObraVan
Imports MiroRia
Imports SSSettings
Imports SSEncrypt
Imports ObraVan.MySmart

Public Class RSRealRoad
    Public InputLocations As New Generic.List(Of Location)
    Public OutputLocations As New Generic.List(Of Location)
    ''' <summary>
    ''' Keys are compared against location names in Reassemble to find the stops flagged
    ''' IsRouteStart and IsRouteEnd. When the service reports an error with legs requested, the
    ''' values are listed in the message.
    ''' </summary>
    Public BacStops As Generic.Dictionary(Of String, BingControlDataCode) = Nothing
    ''' <summary>
    ''' Locations actually sent to the service: every input location when legs are not requested,
    ''' otherwise only the first location for each distinct coordinate.
    ''' </summary>
    Private RealInputLocations As New Generic.List(Of Location)
    ''' <summary>
    ''' Each pair is (name of a set-aside location, name of the kept location whose coordinates it
    ''' matched), in input order.
    ''' </summary>
    Private SetAsideInputLocations As New Generic.List(Of Generic.KeyValuePair(Of String, String))
    ''' <summary>
    ''' Coordinates of each kept location, keyed by its name; Validate compares each later location
    ''' against these.
    ''' </summary>
    Private InputCords As New Generic.List(Of Generic.KeyValuePair(Of String, Utilities.GeoCoordinates))
    Public OutputLegs As New Generic.List(Of RouteLeg)
    ''' <summary>
    ''' Overwritten by every Optimize call with Validate's result, so the RoundTrip default never
    ''' reaches the service.
    ''' </summary>
    Public RouteType As RouteType = RouteType.RoundTrip
    Private OptimizeType As OptimizeType = OptimizeType.time
    Private bind As BasicHttpBinding
    Private suri As UriBuilder
    Private endPoint As EndpointAddress
    Private otClient As RouteSavvyRealRoadClient
    Private routeParam As RouteParameter
    ''' <summary>
    ''' Set by Optimize before Validate runs, because both Validate and Reassemble branch on it.
    ''' </summary>
    Private getRouteLegs As Boolean = False
    Public Const OnTerraResponseErrorMsg As String = "The web service is not responding.  Please try again.  If the problem persists, please contact customer support."

    Public Sub Optimize(getRouteLegs As Boolean)
        Me.OutputLocations.Clear()
        Me.OutputLegs.Clear()
        Me.InputCords.Clear()
        Me.RealInputLocations.Clear()
        Me.SetAsideInputLocations.Clear()
        ' Must be assigned before Validate, which only dedupes coordinates when legs are
        ' requested.
        Me.getRouteLegs = getRouteLegs

        ' Validate fills RealInputLocations, so it has to run before the start and end locations
        ' are read below.
        Me.RouteType = Me.Validate()

        Me.bind = New BasicHttpBinding()
        Me.bind.MaxReceivedMessageSize = OnTerraMaxReceiveMsgSize
        Me.suri = New UriBuilder(RSRealRoadUrl)
        Me.endPoint = New EndpointAddress(Me.suri.Uri)
        Me.otClient = New RouteSavvyRealRoadClient(bind, endPoint)
        Try
            ' The operation timeout comes from OnTerraTimeout, which is at least 60 seconds and
            ' defaults to 720.
            Me.otClient.InnerChannel.OperationTimeout = OnTerraTimeout
            Me.routeParam = New RouteParameter()

            'Set up parameter to call geoptimize
            Me.routeParam.AppId = RSKey
            ' Start and end are the first and last kept locations, so a set-aside duplicate is
            ' never named as an endpoint.
            Me.routeParam.StartLocation = Me.RealInputLocations(0).LocationName
            Me.routeParam.EndLocation = Me.RealInputLocations(Me.RealInputLocations.Count - 1).LocationName
            Me.routeParam.RouteType = Me.RouteType
            Me.routeParam.OptimizeType = Me.OptimizeType
            If getRouteLegs Then
                Me.OptimizeWithLegs()
            Else
                Me.OptimizeWithoutLegs()
            End If
        Finally
            ' A faulted WCF channel throws on Close, so it is aborted instead. A Close that fails
            ' for any other reason also falls back to Abort, so the client is always released.
            If Me.otClient.State = CommunicationState.Faulted Then
                Me.otClient.Abort()
            Else
                Try
                    Me.otClient.Close()
                Catch
                    Me.otClient.Abort()
                End Try
            End If
        End Try

        'Now "reassemble" input locations
        Me.Reassemble()

    End Sub

    <System.Diagnostics.Conditional("DEBUG")>
    Private Sub DumpOutputLegs()
    End Sub

    <System.Diagnostics.Conditional("DEBUG")>
    Private Sub DumpOutputLocations()
    End Sub

    <System.Diagnostics.Conditional("DEBUG")>
    Private Sub DumpRealInputLocations()
    End Sub

    <System.Diagnostics.Conditional("DEBUG")>
    Private Sub DumpSetAsideInputLocations()
    End Sub

    <System.Diagnostics.Conditional("DEBUG")>
    Private Sub DumpBacStops()
    End Sub

    <System.Diagnostics.Conditional("DEBUG")>
    Private Sub DumpInputLocations()
    End Sub

    <System.Diagnostics.Conditional("DEBUG")>
    Private Sub DumpMembers()
    End Sub

    Private Sub OptimizeWithLegs()
        Dim x As RouteOutputWithRouteDetails = Nothing
        Try
            ' Locations go over in RealInputLocations order, so the service sees only
            ' coordinate-unique stops.
            x = Me.otClient.GetStopOptWithRouteDetails(Me.RealInputLocations.ToArray(), Me.routeParam)
        Catch ex As Exception
            ' Timeouts, busy-server faults and web exceptions whose message mentions a timeout
            ' become an SSException carrying OnTerraResponseErrorMsg; every other exception is
            ' rethrown with its stack intact.
            If TypeOf ex Is TimeoutException OrElse TypeOf ex Is ServerTooBusyException OrElse (TypeOf ex Is System.Net.WebException AndAlso ex.Message.Contains("The operation has timed out")) Then
                Throw New SSException(OnTerraResponseErrorMsg)
            Else
                Throw
            End If
        End Try


        If x Is Nothing Then
            Throw New SSException("Null Optimization Response.")
        End If
        ' On a service error, every BacStops entry whose GCord has a non-negative longitude is
        ' listed, with its name, coordinates and multi-line address, under a banner line. If no
        ' entry qualifies, only the error code and message are reported.
        If x.ErrorCode <> RouteErrorCode.NoError Then

            Dim result As System.Text.StringBuilder = Nothing
            Dim found As Boolean = False
            If Me.BacStops IsNot Nothing Then
                For Each bacstop As BingControlDataCode In Me.BacStops.Values
                    If bacstop.GCord IsNot Nothing AndAlso bacstop.GCord.Longitude >= 0 Then
                        If Not found Then
                            found = True
                            result = New System.Text.StringBuilder(1024)
                            result.AppendFormat("Optimization error ({0}) {1}.  Stops with possible issues:", x.ErrorCode, x.OutputMessage)
                        End If
                        result.AppendLine()
                        result.AppendLine("************************************************************************")
                        result.Append(bacstop.CNameWithCords)
                        If bacstop.BCAddress IsNot Nothing Then
                            result.AppendLine()
                            result.Append(bacstop.BCAddress.FullAddressMultiLine)
                        End If
                    End If
                Next
            End If
            If found Then
                Throw New SSException(result.ToString)
            Else
                Throw New SSException(String.Format("Optimization error ({0}) {1}", x.ErrorCode, x.OutputMessage))
            End If
        End If

        ' Both arrays must be non-empty, because Reassemble indexes OutputLocations by name and
        ' OutputLegs by position.
        If x.OutputLocations Is Nothing OrElse x.OutputLocations.GetLength(0) = 0 Then
            Throw New SSException(String.Format("No optimization output locations.  Optimization message: {0}", x.OutputMessage))
        End If
        If x.RouteLegs Is Nothing OrElse x.RouteLegs.GetLength(0) = 0 Then
            Throw New SSException(String.Format("No optimization output route legs.  Optimization message: {0}", x.OutputMessage))
        End If

        ' OutputLocations and OutputLegs were cleared in Optimize, so they now hold exactly the
        ' service's response.
        Me.OutputLocations.AddRange(x.OutputLocations)
        Me.OutputLegs.AddRange(x.RouteLegs)

    End Sub

    Private Sub OptimizeWithoutLegs()
        Dim x As RouteOutput = Nothing
        Try
            ' With legs not requested, Validate set nothing aside, so this list is the full input
            ' and Reassemble has nothing to insert afterwards.
            x = Me.otClient.GetStopOpt(Me.RealInputLocations.ToArray(), Me.routeParam)
        Catch ex As Exception
            If TypeOf ex Is TimeoutException OrElse TypeOf ex Is ServerTooBusyException OrElse (TypeOf ex Is System.Net.WebException AndAlso ex.Message.Contains("The operation has timed out")) Then
                Throw New SSException(OnTerraResponseErrorMsg)
            Else
                Throw
            End If
        End Try

        If x Is Nothing Then
            Throw New Exception("Null Optimization Response.")
        End If
        ' Errors here are plain Exceptions with only the code and message; stops are not listed as
        ' they are in OptimizeWithLegs.
        If x.ErrorCode <> RouteErrorCode.NoError Then
            Throw New Exception(String.Format("Optimization error ({0}) {1}", x.ErrorCode, x.OutputMessage))
        End If

        If x.OutputLocations Is Nothing OrElse x.OutputLocations.GetLength(0) = 0 Then
            Throw New Exception(String.Format("No optimization output locations.  Optimization message: {0}", x.OutputMessage))
        End If

        Me.OutputLocations.AddRange(x.OutputLocations)

    End Sub

    ''' <summary>
    ''' Walks the set-aside pairs in input order and inserts each one into OutputLocations right
    ''' after the kept location it matched, copying that location's coordinates. When legs are
    ''' present, the leg leaving the matched location is rewired to leave the new one, and a
    ''' zero-distance leg is added between them.
    ''' </summary>
    Private Sub Reassemble()

        Dim startInserted As Boolean
        Dim startIndex As Integer = -1

        Dim startSetAside As New Generic.KeyValuePair(Of String, BingControlDataCode)
        Dim endSetAside As New Generic.KeyValuePair(Of String, BingControlDataCode)

        For Each slocPairs As Generic.KeyValuePair(Of String, String) In Me.SetAsideInputLocations
            ' j is the position of the kept location in the optimized order; a missing one means
            ' the response no longer contains a location that was sent.
            Dim j As Integer = Me.OutputLocations.FindIndex(Function(y As Location) y.LocationName = slocPairs.Value)
            If j < 0 Then
                Throw New Exception("Unexpected missing output location.")
            End If
            If Not startInserted Then
                'This can be further optimized, but probably not worth the effort
                startSetAside = (From bs In Me.BacStops Where bs.Value.IsRouteStart Select bs).FirstOrDefault
                endSetAside = (From bs In Me.BacStops Where bs.Value.IsRouteEnd Select bs).FirstOrDefault
                startInserted = True
            End If
            ' A set-aside location that is the route-end stop is not inserted. Its position only
            ' marks startIndex, which the rename after the loop checks.
            If startIndex = -1 AndAlso endSetAside.Value IsNot Nothing AndAlso slocPairs.Key = endSetAside.Key Then
                startIndex = j
            Else
                'Search for a previous insert
                Dim k As Integer = j
                ' Moves k past any directly following entries that carry the same kept name, so
                ' the insert lands after the last of them.
                While k < Me.OutputLocations.Count - 1
                    Dim loc As Location = Me.OutputLocations(k + 1)
                    If loc.LocationName = slocPairs.Value Then
                        k += 1
                    Else
                        Exit While
                    End If
                End While
                'k ia index of location right before the location to insert
                Dim newLoc As New Location With {.LocationName = slocPairs.Key, .Latitude = Me.OutputLocations(j).Latitude, .Longitude = Me.OutputLocations(j).Longitude}
                ' Example: output A,B,C and pair (D,B) give j=1 and k=1, because C is not B. D is
                ' inserted at index 2, giving A,B,D,C.
                Me.OutputLocations.Insert(k + 1, newLoc)
                If getRouteLegs Then
                    'Correct the ToCord of the route leg originally pointing to the matched (deduped) location
                    Dim l As RouteLeg = Me.OutputLegs.Item(k)
                    Me.OutputLegs.RemoveAt(k)
                    l.FromLocationName = newLoc.LocationName
                    l.FromLocationLatitude = newLoc.Latitude
                    l.FromLocationLongitude = newLoc.Longitude
                    If Me.OutputLocations.Count > k + 2 Then
                        l.ToLocationName = Me.OutputLocations(k + 2).LocationName
                        l.ToLocationLatitude = Me.OutputLocations(k + 2).Latitude
                        l.ToLocationLongitude = Me.OutputLocations(k + 2).Longitude
                    End If
                    Me.OutputLegs.Insert(k, l)
                    'Now, add a leg for newLoc to the matched (deduped) location
                    Dim newLeg As New RouteLeg With {.DriveDistance = 0, .DriveTime = 0}
                    newLeg.FromLocationName = Me.OutputLocations(k).LocationName
                    newLeg.FromLocationLatitude = Me.OutputLocations(k).Latitude
                    newLeg.FromLocationLongitude = Me.OutputLocations(k).Longitude
                    newLeg.ToLocationName = newLoc.LocationName
                    newLeg.ToLocationLatitude = newLoc.Latitude
                    newLeg.ToLocationLongitude = newLoc.Longitude
                    ' Inserting the zero-length B→D leg at k pushes the rewired leg to k+1, so the
                    ' legs read A→B, B→D, D→C and match the location order.
                    Me.OutputLegs.Insert(k, newLeg)
                End If
            End If
        Next

        ' A value other than -1 means the route-end stop was set aside. If the route then ends on
        ' the route-start stop, that last location is replaced by one named for the end stop with
        ' the same coordinates.
        If startIndex <> -1 Then
            Dim lastLoc As Location = Me.OutputLocations(Me.OutputLocations.Count - 1)
            If startSetAside.Value IsNot Nothing AndAlso startSetAside.Key = lastLoc.LocationName Then
                Me.OutputLocations.RemoveAt(Me.OutputLocations.Count - 1)
                Dim newLoc As New Location With {.LocationName = endSetAside.Key, .Latitude = lastLoc.Latitude, .Longitude = lastLoc.Longitude}
                ' Inserting at Count appends, so the renamed end takes the place of the removed
                ' last entry.
                Me.OutputLocations.Insert(Me.OutputLocations.Count, newLoc)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Pre-process and validate input locations
    ''' </summary>
    Private Function Validate() As RouteType

        ' The API key and service URL are checked before any location work, so a bad configuration
        ' fails without changing the lists.
        If String.IsNullOrWhiteSpace(RSKey) Then
            Throw New ArgumentException("Missing optimization API key.")
        End If
        If String.IsNullOrWhiteSpace(RSRealRoadUrl) Then
            Throw New ArgumentException("Missing optimization Service URL.")
        End If
        If Me.InputLocations.Count < 2 Then
            Throw New ArgumentOutOfRangeException("Optimization requires at least two locations.")
        End If

        Dim resultType As RouteType = RouteType.FixedStartFixedEnd
        Dim uniqueNames As New Generic.HashSet(Of String)
        For Each loc As Location In Me.InputLocations
            'Validation
            If String.IsNullOrWhiteSpace(loc.LocationName) OrElse Not uniqueNames.Add(loc.LocationName) Then
                Throw New ArgumentException("Location names must be unique.")
            End If

            Dim matched As Boolean = False
            Dim cordBits As New Utilities.GeoCoordinates With {.Latitude = CType(loc.Latitude, Decimal), .Longitude = CType(loc.Longitude, Decimal)}
            If Me.getRouteLegs Then
                For Each kv As Generic.KeyValuePair(Of String, Utilities.GeoCoordinates) In Me.InputCords
                    ' With legs requested, the location is compared against every kept location
                    ' using the Like operator. The first match sets it aside under that location's
                    ' name, and later kept locations are not checked.
                    If cordBits Like kv.Value Then
                        matched = True
                        Me.SetAsideInputLocations.Add(New Generic.KeyValuePair(Of String, String)(loc.LocationName, kv.Key))
                        ' A set-aside location named AdvancedRouting.EndName switches the route
                        ' type to RoundTrip; otherwise the result stays FixedStartFixedEnd.
                        If loc.LocationName = AdvancedRouting.EndName Then
                            'Force a round trip
                            'NOTE: The currently built version of MIS will not know how to handle a route type enum higher than "FixedStartFixedEndFixedFrequency",
                            'so aviod a higher value for now.
                            resultType = RouteType.RoundTrip
                        End If
                        Exit For
                    End If
                Next
            End If

            If Not matched Then
                'Not good to add for an origin or destination
                Me.InputCords.Add(New Generic.KeyValuePair(Of String, Utilities.GeoCoordinates)(loc.LocationName, cordBits))
                Me.RealInputLocations.Add(loc)
            End If

        Next

        ' Counted after deduplication: four inputs that share two distinct coordinates leave two
        ' kept locations and are rejected.
        If Me.getRouteLegs AndAlso Me.RealInputLocations.Count < 3 Then
            Throw New ArgumentOutOfRangeException("Optimization cannot include less than three unique geographical coordinate locations.")
        End If

        Return resultType

    End Function

    ''' <summary>
    ''' Parsed once and cached for the process. A value of "90" gives 90 seconds, while "30", a
    ''' blank value, a non-number or a settings failure all give 12×60 = 720 seconds.
    ''' </summary>
    Public Shared ReadOnly Property OnTerraTimeout As TimeSpan
        Get
            If Not RSRealRoad.mOnTerraTimeoutConfig.HasValue Then
                Try
                    Using usettings As New UserSettings
                        Dim secS As String = usettings.AppSetting("RouteOptimizationTimeoutSeconds")
                        Dim vOut As Integer
                        If Not String.IsNullOrWhiteSpace(secS) AndAlso Integer.TryParse(secS, vOut) AndAlso vOut >= 60 Then
                            RSRealRoad.mOnTerraTimeoutConfig = New TimeSpan(0, 0, vOut)
                        Else
                            RSRealRoad.mOnTerraTimeoutConfig = New TimeSpan(0, 0, 12 * 60)
                        End If
                    End Using
                Catch
                    RSRealRoad.mOnTerraTimeoutConfig = New TimeSpan(0, 0, 12 * 60)
                End Try
            End If
            Return RSRealRoad.mOnTerraTimeoutConfig.Value
        End Get
    End Property

    ''' <summary>
    ''' Cached on first use like OnTerraTimeout. Values below 65536, a blank setting, text that does
    ''' not parse or any settings exception all fall back to 2147483647 bytes.
    ''' </summary>
    Public Shared ReadOnly Property OnTerraMaxReceiveMsgSize As Long
        Get
            If Not RSRealRoad.mOnTerraMaxReceiveMsgSize.HasValue Then
                Try
                    Using usettings As New UserSettings
                        Dim secS As String = usettings.AppSetting("RouteOptimizationMaxReceiveMsgSize")
                        Dim vOut As Long
                        '65536 is the default max size (bytes), 2,147,483,647 is the max (maybe even higher)
                        If Not String.IsNullOrWhiteSpace(secS) AndAlso Long.TryParse(secS, vOut) AndAlso vOut >= 65536 Then
                            RSRealRoad.mOnTerraMaxReceiveMsgSize = vOut
                        Else
                            RSRealRoad.mOnTerraMaxReceiveMsgSize = 2147483647 '2 GB
                        End If
                    End Using
                Catch
                    RSRealRoad.mOnTerraMaxReceiveMsgSize = 2147483647 '2 GB
                End Try
            End If
            Return RSRealRoad.mOnTerraMaxReceiveMsgSize.Value
        End Get
    End Property
    ''' <summary>
    ''' Nothing means not yet read; once set, these values are never reloaded, so setting changes
    ''' need a new process.
    ''' </summary>
    Private Shared mOnTerraTimeoutConfig As TimeSpan? = Nothing
    Private Shared mOnTerraMaxReceiveMsgSize As Long? = Nothing

End Class
