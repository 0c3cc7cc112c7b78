Imports Newtonsoft.Json.Linq
Imports ObraVan.ObraVan.Utilities

''' <summary>
''' Holds the subset of Bing Geocoding reponse info that most often is of interest.
''' </summary>
''' <remarks></remarks>
Public Class BingGeoCodePointData

    ''' <summary>
    ''' The Bing point type. Values "Address", "Parcel", "RuralRoute", "Street", "District", "Locality", "Postcode1", "AdminDivision1", "AdminDivision2", "CountryRegion"
    ''' This list is fragmented and should not be relied upon for application logic.
    ''' </summary>
    ''' <remarks></remarks>
    Public PointType As String = Nothing

    ''' <summary>
    ''' The calculation method values can be any of : Interpolation, InterpolationOffset, Parcel, Rooftop
    ''' </summary>
    ''' <remarks></remarks>
    Public CalculationMethod As String = Nothing

    ''' <summary>
    ''' True if the usage types contain "Display".
    ''' </summary>
    ''' <remarks></remarks>
    Public IsDisplay As Boolean = False

    ''' <summary>
    ''' True of the usage types contain "Route"
    ''' </summary>
    ''' <remarks></remarks>
    Public IsRoute As Boolean = False

    ''' <summary>
    ''' True if the Bing geocode point coordinates were retrieved without error.
    ''' </summary>
    ''' <remarks></remarks>
    Public HasCoordinates As Boolean = False

    ''' <summary>
    ''' Lat & Long
    ''' </summary>
    ''' <remarks></remarks>
    Public Coordinates As GeoCoordinates = Nothing

    Public Sub New(jo As Newtonsoft.Json.Linq.JObject)
        If (jo IsNot Nothing) Then
            If (jo("type") IsNot Nothing) Then
                PointType = jo("type").ToObject(GetType(String))
            End If
            If (jo("calculationMethod") IsNot Nothing) Then
                CalculationMethod = jo("calculationMethod").ToObject(GetType(String))
            End If
            If (jo("usageTypes") IsNot Nothing) Then
                Dim ja As Newtonsoft.Json.Linq.JArray = jo("usageTypes")
                If (ja IsNot Nothing) Then
                    For k As Integer = 0 To ja.Count - 1
                        Dim ut As String = ja(k).ToObject(GetType(String))
                        If Not (String.IsNullOrWhiteSpace(ut)) Then
                            If (ut = "Display") Then
                                IsDisplay = True
                            ElseIf (ut = "Route") Then
                                IsRoute = True
                            End If
                        End If
                    Next
                End If
            End If
            If (jo("coordinates") IsNot Nothing) Then
                Dim cd As Newtonsoft.Json.Linq.JArray = jo("coordinates")
                If (cd IsNot Nothing AndAlso cd.Count = 2) Then
                    Coordinates = New GeoCoordinates()
                    Coordinates.Latitude = cd(0).ToObject(GetType(Double))
                    Coordinates.Longitude = cd(1).ToObject(GetType(Double))
                    HasCoordinates = True
                End If
            End If
        End If
    End Sub

End Class
