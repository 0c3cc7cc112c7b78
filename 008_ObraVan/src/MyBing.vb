Imports SSEncrypt

''' <summary>
''' Helpers for working with BingMaps
''' </summary>
''' <remarks></remarks>
<HideModuleName>
Public Module MyBing


    'Useful for debugging. Calls to the stack dump will use this depth.
    Private mStackDumpDepth As Integer? = Nothing
    ''' <summary>
    ''' Increase if you need to dump deeper stack traces.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MyStackDumpDepth As Integer
        Get
            If Not (mStackDumpDepth.HasValue) Then
                Using sets As New SSSettings.UserSettings()
                    Dim ks As String = sets.AppSetting("MyBingStackDumpDepth")
                    If Not (String.IsNullOrWhiteSpace(ks)) Then
                        Dim ls As Integer = 0
                        If (Integer.TryParse(ks, ls)) Then
                            mStackDumpDepth = ls
                        End If
                    End If
                End Using
                If Not (mStackDumpDepth.HasValue) Then
                    mStackDumpDepth = 1
                End If
            End If
            Return mStackDumpDepth
        End Get
    End Property

    ''' <summary>
    ''' MS BingKey
    ''' </summary>
    ''' <remarks></remarks>
    Private mBingKey As String = Nothing

    ''' <summary>
    ''' Flag that tell you if you already read the BingKey from the database
    ''' </summary>
    ''' <remarks></remarks>
    Private mBingKeyRead As Boolean = False


    ''' <summary>
    ''' Get only property for BingKey
    ''' </summary>
    ''' <value>BingKey string</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BingKey As String
        Get
            If Not mBingKeyRead Then
                Dim crypt As New Encryption()
                Using sets As New SSSettings.UserSettings()
                    Dim es As String = sets.AppSetting("BingKey")
                    If Not (String.IsNullOrWhiteSpace(es)) Then
                        mBingKey = crypt.Decrypt(es)
                        mBingKeyRead = True
                        Return mBingKey
                    End If
                End Using
                Using dba As MiroRia.Data.Database = My.MyExtensions.Get_Database()
                    Dim fs As String = dba.Execute_Scalar_String("select top 1 db_bingservicekey from dbo.USysInfo")
                    If Not (String.IsNullOrWhiteSpace(fs)) Then
                        mBingKey = crypt.Decrypt(fs)
                        mBingKeyRead = True
                        Return mBingKey
                    End If
                End Using
                mBingKey = crypt.Decrypt("")
                mBingKeyRead = True
            End If
            Return mBingKey
        End Get
    End Property


    Private mBingRestUrl As String = Nothing

    ''' <summary>
    ''' Base address of the Bing Maps REST services: the user setting BingRestUrl, else Bing's own.
    ''' </summary>
    Public ReadOnly Property BingRestUrl As String
        Get
            If mBingRestUrl Is Nothing Then
                Using sets As New SSSettings.UserSettings()
                    mBingRestUrl = sets.AppSetting("BingRestUrl")
                End Using
                If String.IsNullOrWhiteSpace(mBingRestUrl) Then mBingRestUrl = "http://dev.virtualearth.net/REST/v1"
                mBingRestUrl = mBingRestUrl.TrimEnd("/"c)
            End If
            Return mBingRestUrl
        End Get
    End Property

    Private NAGeoCoord = New ObraVan.Utilities.GeoCoordinates() _
    With {.Latitude = 54.722439D, .Longitude = -91.32962D}

    Public Function CustomerGeocode(pCustomerId As Guid, byZipOnly As Boolean, Optional sessionKey As String = Nothing) As ObraVan.Utilities.GeoCoordinates
        Static temp As ObraVan.DataClasses.Customer = Nothing
        Return CustomerGeocode(pCustomerId, temp, byZipOnly, sessionKey)
    End Function

    ''' <summary>
    ''' Returns Geocode for a customer.
    ''' If null then geo coordinate data could not be obtained.
    ''' </summary>
    ''' <param name="pCustomerId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CustomerGeocode(pCustomerId As Guid, ByRef custOut As ObraVan.DataClasses.Customer, byZipOnly As Boolean, Optional sessionKey As String = Nothing) As ObraVan.Utilities.GeoCoordinates
        Dim gc As ObraVan.Utilities.GeoCoordinates = Nothing
        custOut = New ObraVan.DataClasses.Customer(pCustomerId)
        If (custOut.GeoData.Longitude = 0 Or byZipOnly) Then
            'Get Geo Code from Bing
            'First try zip code
            If (custOut.CLongitude <> 0) Then
                custOut.GeoData.Longitude = custOut.CLongitude
                custOut.GeoData.Latitude = custOut.CLatitude
                custOut.GeoData.Save(My.MyExtensions.Get_DataObject())
                gc = New ObraVan.Utilities.GeoCoordinates() With {.Longitude = custOut.CLongitude, .Latitude = custOut.CLatitude}
            Else


                Dim l As New BingLocation(New BingCustomerAddress(custOut.ServiceAddress), byZipOnly)
                gc = l.Coordinates(sessionKey)

                If (gc IsNot Nothing AndAlso Not byZipOnly) Then
                    custOut.GeoData.Longitude = gc.Longitude
                    custOut.GeoData.Latitude = gc.Latitude
                    custOut.GeoData.Save(My.MyExtensions.Get_DataObject())
                End If

            End If
        Else
            gc = New ObraVan.Utilities.GeoCoordinates()
            gc.Longitude = custOut.GeoData.Longitude
            gc.Latitude = custOut.GeoData.Latitude
        End If
        Return gc
    End Function

    ''' <summary>
    ''' Returns North America's center point as a Geocode
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NorthAmericaCenterPoint As ObraVan.Utilities.GeoCoordinates
        Get
            Return NAGeoCoord
        End Get
    End Property

    ''' <summary>
    ''' Returns a Bing Maps Static Imagery REST API URL to display
    ''' a map centered on a position given in the centerpoint coordinates
    ''' zoom factor goes from 1 to 19.
    ''' </summary>
    ''' <param name="gcord"></param>
    ''' <param name="zoom"></param>
    ''' <param name="wPixels"></param>
    ''' <param name="hPixels"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CenterPointRoadMapUrl(gcord As ObraVan.Utilities.GeoCoordinates, zoom As Integer, wPixels As Integer, hPixels As Integer) As String
        Return System.Uri.EscapeUriString(String.Format("{0}/{1},{2}/{3}?mapSize={4},{5}&key={6}", _
                MyBing.BingRestUrl & "/Imagery/Map/Road", _
                gcord.Latitude.ToString(System.Globalization.CultureInfo.InvariantCulture), gcord.Longitude.ToString(System.Globalization.CultureInfo.InvariantCulture), _
                zoom.ToString(), wPixels.ToString(), hPixels.ToString(), BingKey))
    End Function

    ''' <summary>
    ''' Returns a URL for displaying a roadmap of a given size with the points on the list as pushpins.
    ''' There must be at least onre and no more that 18 pushpins.
    ''' </summary>
    ''' <param name="gcords"></param>
    ''' <param name="wPixels"></param>
    ''' <param name="hPixels"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PushPinRoadMapUrlGet(gcords As List(Of ObraVan.Utilities.GeoCoordinates), wPixels As Integer, hPixels As Integer) As String
        If (gcords Is Nothing OrElse gcords.Count = 0 OrElse gcords.Count > 18) Then
            Throw New ArgumentException("Invalid list of coordinates.")
        End If
        Dim ppcoords As New System.Text.StringBuilder(gcords.Count * 41)
        For Each gc As ObraVan.Utilities.GeoCoordinates In gcords
            If (ppcoords.Length > 0) Then
                ppcoords.Append("&")
            End If
            ppcoords.AppendFormat("pp={0},{1}", gc.Latitude.ToString(System.Globalization.CultureInfo.InvariantCulture), gc.Longitude.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return System.Uri.EscapeUriString(String.Format("{0}?{1}&mapSize={2},{3}&key={4}", _
                                     MyBing.BingRestUrl & "/Imagery/Map/Road", _
                                     ppcoords.ToString(), wPixels.ToString(), hPixels.ToString(), BingKey))
    End Function

    ''' <summary>
    ''' Returns a URL for using the road map api to show
    ''' the map with a route of a given size.  The route can have between 2 to 25 waypoints.
    ''' </summary>
    ''' <param name="gcords"></param>
    ''' <param name="wPixels"></param>
    ''' <param name="hPixels"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RouteRoadMapUrl(gcords As List(Of ObraVan.Utilities.GeoCoordinates), wPixels As Integer, hPixels As Integer) As String
        If (gcords Is Nothing OrElse gcords.Count < 2 OrElse gcords.Count > 25) Then
            Throw New ArgumentException("Invalid list of route waypoints.")
        End If
        Dim rwayp As New System.Text.StringBuilder(gcords.Count * 43)
        Dim i As Integer = 0
        For Each gc As ObraVan.Utilities.GeoCoordinates In gcords
            i += 1
            If (rwayp.Length > 0) Then
                rwayp.Append("&")
            End If
            rwayp.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "wp.{0}={1},{2}", _
                        i, _
                        gc.Latitude, _
                        gc.Longitude)
        Next

        Return System.Uri.EscapeUriString(String.Format("{0}?{1}&mapSize={2},{3}&key={4}", _
                MyBing.BingRestUrl & "/Imagery/Map/Road/Routes/Driving", _
                rwayp.ToString(), wPixels, hPixels, BingKey))
    End Function
End Module
