' Wraps one route leg JObject. The first read of IsValid checks for travelDistance,
' travelDuration, actualStart and actualEnd, then parses all four together and caches the result.
' Sub-legs and itinerary items are built into lists on first access, and a missing array gives an
' empty list. Properties that depend on validation return Nothing or -1 for an invalid leg, and
' IsValidDeep also requires both endpoints to carry coordinates.
Imports Newtonsoft.Json.Linq

Public Class BingRouteLegData
    Private mJoRouteLeg As JObject = Nothing
    Private mIsValid As Boolean? = Nothing
    ''' <summary>
    ''' Assigning Nothing to these value types gives 0. The real values are set only by GetIsValid,
    ''' which runs through the IsValid check in TravelMiles and TravelMinutes.
    ''' </summary>
    Private mTravelMiles As Decimal = Nothing
    Private mTravelMinutes As Integer = Nothing

    Private mActualStart As BingGeoCodePointData = Nothing
    Private mActualEnd As BingGeoCodePointData = Nothing

    Private mItineraryItems As List(Of BingRouteLegItineraryData) = Nothing
    Private mRouteSubLegs As List(Of BingRouteSubLegData) = Nothing
    ReadOnly Property RouteSubLegs As List(Of BingRouteSubLegData)
        Get
            If mRouteSubLegs Is Nothing Then
                mRouteSubLegs = GetRouteSubLegs()
            End If
            Return mRouteSubLegs
        End Get
    End Property
    Private Function GetRouteSubLegs() As List(Of BingRouteSubLegData)
        Dim retVal As New List(Of BingRouteSubLegData)
        If mJoRouteLeg Is Nothing OrElse mJoRouteLeg("routeSubLegs") Is Nothing Then Return retVal
        Dim joRouteSubLegs As JArray = mJoRouteLeg("routeSubLegs")
        If joRouteSubLegs Is Nothing OrElse joRouteSubLegs.Count = 0 Then Return retVal
        For Each joRouteSubLeg As JObject In joRouteSubLegs
            retVal.Add(New BingRouteSubLegData(joRouteSubLeg))
        Next
        Return retVal
    End Function

    ReadOnly Property ItineraryItems As List(Of BingRouteLegItineraryData)
        Get
            If mItineraryItems Is Nothing Then
                mItineraryItems = GetItineraryItems()
            End If
            Return mItineraryItems
        End Get
    End Property

    ''' <summary>
    ''' Reading IsValid is what fills mActualStart, so the field is Nothing until validation has
    ''' run.
    ''' </summary>
    ReadOnly Property ActualStart As BingGeoCodePointData
        Get
            If Me.IsValid = False Then Return Nothing
            Return mActualStart
        End Get
    End Property
    ReadOnly Property ActualEnd As BingGeoCodePointData
        Get
            If Me.IsValid = False Then Return Nothing
            Return mActualEnd
        End Get
    End Property

    ReadOnly Property IsValidDeep As Boolean
        Get
            ' IsValid is evaluated first and AndAlso short-circuits, so the endpoint fields are
            ' filled before they are tested.
            Return Me.IsValid AndAlso mActualStart IsNot Nothing AndAlso mActualEnd IsNot Nothing AndAlso mActualStart.HasCoordinates AndAlso mActualEnd.HasCoordinates
        End Get
    End Property

    ReadOnly Property IsValid As Boolean
        Get
            If Not mIsValid.HasValue Then mIsValid = GetIsValid()
            Return mIsValid.Value
        End Get
    End Property
    ReadOnly Property TravelMiles As Decimal
        Get
            ' -1 marks an invalid leg, so callers adding distances or times must check for it
            ' first.
            If Me.IsValid = False Then Return -1
            Return mTravelMiles
        End Get
    End Property
    ReadOnly Property TravelMinutes As Integer
        Get
            If Me.IsValid = False Then Return -1
            Return mTravelMinutes
        End Get
    End Property

    Sub New(joRouteLeg As JObject)
        mJoRouteLeg = joRouteLeg
    End Sub

    Private Function GetItineraryItems() As List(Of BingRouteLegItineraryData)
        Dim retVal As New List(Of BingRouteLegItineraryData)
        If mJoRouteLeg Is Nothing OrElse mJoRouteLeg("itineraryItems") Is Nothing Then Return retVal
        Dim joItinItems As JArray = mJoRouteLeg("itineraryItems")
        If joItinItems Is Nothing OrElse joItinItems.Count = 0 Then Return retVal
        For Each joItinItem As JObject In joItinItems
            retVal.Add(New BingRouteLegItineraryData(joItinItem))
        Next
        Return retVal
    End Function

    Private Function GetIsValid() As Boolean
        If mJoRouteLeg Is Nothing OrElse mJoRouteLeg("travelDistance") Is Nothing OrElse mJoRouteLeg("travelDuration") Is Nothing Then Return False
        If mJoRouteLeg("actualStart") Is Nothing OrElse mJoRouteLeg("actualEnd") Is Nothing Then Return False
        ' travelDistance is stored without any unit conversion.
        mTravelMiles = mJoRouteLeg("travelDistance").ToObject(GetType(Double))
        ' The duration is divided by 60 as a Double and then narrowed to Integer with banker's
        ' rounding. Example: 150 becomes 2.5 and then 2, while 210 becomes 3.5 and then 4.
        mTravelMinutes = mJoRouteLeg("travelDuration").ToObject(GetType(Double)) / 60
        mActualStart = New BingGeoCodePointData(mJoRouteLeg("actualStart"))
        mActualEnd = New BingGeoCodePointData(mJoRouteLeg("actualEnd"))
        Return True
    End Function
End Class
