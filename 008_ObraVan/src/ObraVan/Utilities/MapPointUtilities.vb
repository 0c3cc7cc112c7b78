' Helpers around one shared MapPoint map for three jobs: geocoding customers and addresses,
' looking up a location by coordinates, and finding the driving distance and time between two
' locations. The Map property creates the map on first use. Every method then reuses it, including
' its single active route. Customer geocoding saves any coordinates it finds onto the customer's
' GeoData, so later calls read them directly.
Namespace ObraVan.Utilities
    Public Class MapPointUtilities

#Region "Declarations"

        Private Shared m_Map As MapPoint.Map = Nothing

#End Region 'Declarations

#Region "Public Methods"

        ''' <summary>
        ''' Private because every member is Shared.
        ''' </summary>
        Private Sub New()

        End Sub

        Public Shared Function Get_Customer_Geocode(ByVal pCustomerId As Guid) As ObraVan.Utilities.GeoCoordinates
            Dim vGeoCoordinates As ObraVan.Utilities.GeoCoordinates = Nothing

            Dim vCustomer As New DataClasses.Customer(pCustomerId)

            ' Sources are tried in order: stored GeoData, then the customer's
            ' CLongitude/CLatitude, then a map lookup of the service address; each step tests only
            ' longitude for zero, and the result is Nothing when none yields coordinates.
            If vCustomer.GeoData.Longitude = 0 Then
                If vCustomer.CLongitude <> 0 Then
                    vCustomer.GeoData.Longitude = vCustomer.CLongitude
                    vCustomer.GeoData.Latitude = vCustomer.CLatitude
                    vCustomer.GeoData.Save(My.MyExtensions.Get_DataObject)

                    vGeoCoordinates = New ObraVan.Utilities.GeoCoordinates
                    vGeoCoordinates.Longitude = vCustomer.CLongitude
                    vGeoCoordinates.Latitude = vCustomer.CLatitude
                Else
                    Dim vLocation As MapPoint.Location = Get_Location(vCustomer.ServiceAddress)

                    If Not vLocation Is Nothing Then
                        vCustomer.GeoData.Longitude = CDec(vLocation.Longitude)
                        vCustomer.GeoData.Latitude = CDec(vLocation.Latitude)
                        vCustomer.GeoData.Save(My.MyExtensions.Get_DataObject)

                        vGeoCoordinates = New ObraVan.Utilities.GeoCoordinates
                        vGeoCoordinates.Longitude = CDec(vLocation.Longitude)
                        vGeoCoordinates.Latitude = CDec(vLocation.Latitude)
                    End If
                End If
            Else
                vGeoCoordinates = New ObraVan.Utilities.GeoCoordinates
                vGeoCoordinates.Longitude = vCustomer.GeoData.Longitude
                vGeoCoordinates.Latitude = vCustomer.GeoData.Latitude
            End If

            Return vGeoCoordinates
        End Function

        Public Shared Function Get_Location(ByVal pAddress As DataClasses.CustomerAddress) As MapPoint.Location
            Return Get_Location(Map, pAddress)
        End Function

        ''' <summary>
        ''' The map's first match for the address, or Nothing when it finds none.
        ''' </summary>
        Private Shared Function Get_Location(ByVal pMap As MapPoint.Map, ByVal pAddress As DataClasses.CustomerAddress) As MapPoint.Location
            ' The third argument is left out; the results collection is 1-based, so Item(1) is the
            ' first match.
            Dim vResults As MapPoint.FindResults = pMap.FindAddressResults(pAddress.AddressLine, pAddress.City, , pAddress.State, pAddress.PostalCode, pAddress.MappointCountry)
            If vResults.Count = 0 Then Return Nothing
            Return vResults.Item(1)
        End Function

        Public Shared Function Get_Location(ByVal pLatitude As Decimal, _
                                            ByVal pLongitude As Decimal) As MapPoint.Location

            Return Map.GetLocation(CDbl(pLatitude), CDbl(pLongitude))
        End Function

        Public Shared Function Get_DrivingResults(ByVal pFromLocation As MapPoint.Location, _
                                                  ByVal pToLocation As MapPoint.Location) As DrivingResults
            Dim vDrivingResults As New DrivingResults()

            Dim vRoute As MapPoint.Route = Map.ActiveRoute
            ' The active route is shared, so clearing it keeps waypoints from an earlier call out
            ' of this route.
            vRoute.Clear()

            Dim vWaypointCollection As MapPoint.Waypoints = vRoute.Waypoints
            vWaypointCollection.Add(pFromLocation, String.Empty)
            vWaypointCollection.Add(pToLocation, String.Empty)

            ' After Calculate, Distance and TripTime hold the route's totals; a TripTime of 0.5
            ' divided by the constant below comes to 720 after CInt rounds.
            vRoute.Calculate()

            vDrivingResults.DrivingMiles = CDec(vRoute.Distance)

            'mappoint calculates trip time in days, so need to do a little conversion here
            vDrivingResults.DrivingMinutes = CInt((vRoute.TripTime) / 0.00069444446125999093)

            Map.Saved = True
            Map.Saved = True
            Map.Saved = True

            Return vDrivingResults
        End Function

#End Region

#Region "Public Properties"

        Public Shared ReadOnly Property Map() As MapPoint.Map
            Get
                If m_Map Is Nothing Then
                    ' Created late-bound by ProgId on first access and then held in the Shared
                    ' field for the life of the process.
                    m_Map = CreateObject("MapPoint.Map")
                End If

                Return m_Map
            End Get
        End Property

#End Region

    End Class
End Namespace
