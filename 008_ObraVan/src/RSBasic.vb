Imports System.ServiceModel

''' <summary>
''' Wraps basic usage of the RouteSavvy Optimizer 3.1
''' for round trips only.
''' Like this :
'''  Dim rb As New ObraVan.RSBasic()
'''  rb.InputLocations = loclist
'''  rb.Optimize
'''  rb.OutputLocations
''' </summary>
''' <remarks></remarks>
Public Class RSBasic
    ''' <summary>
    ''' Must contain at least two locations.
    ''' </summary>
    ''' <remarks></remarks>
    Public InputLocations As New List(Of OTStopOpt.Location)()

    ''' <summary>
    ''' Output locations from the optimizer.
    ''' </summary>
    ''' <remarks></remarks>
    Public OutputLocations As New List(Of OTStopOpt.Location)()

    Private RouteType As OTStopOpt.RouteType = OTStopOpt.RouteType.RoundTrip

    ''' <summary>
    ''' Executes the optimization.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Optimize()
        OutputLocations.Clear()
        Validate()

        Dim binding As New System.ServiceModel.BasicHttpBinding()

        Dim urib As New System.UriBuilder(MySmart.MySmart.RSUrl)
        Dim endp As New System.ServiceModel.EndpointAddress(urib.Uri)
        Dim dispatch As New OTStopOpt.OnTerraStopOptClient(binding, endp)
        'To deal with especially long lists
        dispatch.InnerChannel.OperationTimeout = RSRealRoad.OnTerraTimeout
        Dim rp As OTStopOpt.RouteParameter = New OTStopOpt.RouteParameter()
        With rp
            .AppId = MySmart.MySmart.RSKey
            .StartLocation = InputLocations(0).LocationName
            .EndLocation = InputLocations(0).LocationName
            .RouteType = RouteType
        End With

        Dim resp As OTStopOpt.RouteOutput = Nothing
        Try
            resp = dispatch.GetStopOpt(InputLocations.ToArray(), rp)
        Catch ex As Exception
            'If a timeout occurs when calling web services then the return object will remain
            'null. Rather than fail on a timeout, throw a special exception that the WS is
            'not responding so that the calling code can deal with it in an appropiate way
            If (TypeOf ex Is TimeoutException OrElse TypeOf ex Is ServerTooBusyException OrElse
                (TypeOf ex Is System.Net.WebException AndAlso ex.Message.Contains("The operation has timed out"))) Then

                Throw New SSException("The web service is not responding.  Please try again.  If the problem persists, please contact customer support.")
            Else
                'Always throw exceptions back to caller
                Throw
            End If
        End Try

        If (resp Is Nothing) Then
            Throw New Exception("Null Optimization Response.")
        ElseIf (resp.ErrorCode <> 0) Then
            Throw New Exception(String.Format("Optimization error ({0}) {1}", resp.ErrorCode, resp.OutputMessage))
        ElseIf (resp.OutputLocations Is Nothing OrElse resp.OutputLocations.GetLength(0) = 0) Then
            Throw New Exception(String.Format("No optimization output locations.  Optimization message: {0}", resp.OutputMessage))
        Else
            OutputLocations.AddRange(resp.OutputLocations)
        End If
    End Sub

    Private Sub Validate()
        If (String.IsNullOrWhiteSpace(MySmart.MySmart.RSKey)) Then
            Throw New ArgumentException("Missing optimization API key.")
        End If
        If (String.IsNullOrWhiteSpace(MySmart.MySmart.RSUrl)) Then
            Throw New ArgumentException("Missing optimization Service URL.")
        End If
        If (InputLocations.Count < 2) Then
            Throw New ArgumentOutOfRangeException("Optimization requires at least two locations.")
        End If

        Dim locNamesTbl As New HashSet(Of String)()
        For Each loc As OTStopOpt.Location In InputLocations
            If (String.IsNullOrWhiteSpace(loc.LocationName) OrElse Not (locNamesTbl.Add(loc.LocationName))) Then
                Throw New ArgumentException("Location names must be unique.")
            End If
        Next
    End Sub

End Class
