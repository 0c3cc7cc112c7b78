' Wraps one itinerary item JObject with two separate checks, each computed on first read and
' cached. One checks for non-blank instruction text, the other for a maneuver point with
' coordinates. Instruction and ManeuverPoint each trigger their own check and return Nothing when
' it fails.
Imports Newtonsoft.Json.Linq

Public Class BingRouteLegItineraryData
    Private mJoItineraryItem As JObject = Nothing
    Private mIsValid As Boolean? = Nothing
    Private mHasCoordinates As Boolean? = Nothing
    Private mInstruction As String = Nothing
    Private mManeuverPoint As BingGeoCodePointData = Nothing
    ReadOnly Property ManeuverPoint As BingGeoCodePointData
        Get
            ' Calling HasCoordinates is what builds mManeuverPoint, so the field is Nothing before
            ' that.
            If Me.HasCoordinates = False Then Return Nothing
            Return mManeuverPoint
        End Get
    End Property
    ReadOnly Property HasCoordinates As Boolean
        Get
            If Not mHasCoordinates.HasValue Then mHasCoordinates = GetHasCoordinates()
            Return mHasCoordinates.Value
        End Get
    End Property
    ReadOnly Property IsValid As Boolean
        Get
            If Not mIsValid.HasValue Then mIsValid = GetIsValid()
            Return mIsValid.Value
        End Get
    End Property
    ReadOnly Property Instruction As String
        Get
            If Me.IsValid = False Then Return Nothing
            Return mInstruction
        End Get
    End Property
    Sub New(joItineraryItem As JObject)
        mJoItineraryItem = joItineraryItem
    End Sub
    Private Function GetHasCoordinates() As Boolean
        If mJoItineraryItem Is Nothing OrElse mJoItineraryItem("maneuverPoint") Is Nothing Then Return False
        mManeuverPoint = New BingGeoCodePointData(mJoItineraryItem("maneuverPoint"))
        ' The point object is kept even without coordinates, but ManeuverPoint hides it in that
        ' case.
        Return mManeuverPoint.HasCoordinates
    End Function
    Private Function GetIsValid() As Boolean
        If mJoItineraryItem Is Nothing OrElse mJoItineraryItem("instruction") Is Nothing Then Return False
        Dim joInstruction As JObject = mJoItineraryItem("instruction")
        If joInstruction Is Nothing OrElse joInstruction("text") Is Nothing Then Return False
        mInstruction = joInstruction("text").ToObject(GetType(String))
        ' Whitespace-only text counts as invalid. mInstruction still holds that text, but
        ' Instruction returns Nothing through the IsValid check.
        If String.IsNullOrWhiteSpace(mInstruction) Then Return False
        Return True
    End Function
End Class
