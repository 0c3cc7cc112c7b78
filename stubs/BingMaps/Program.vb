' Stand-in for the Bing Maps REST services that 008 calls (BingLocation, BingRoute, MyBing's static map addresses);
' the code takes their address from the user setting "BingRestUrl" and the key from "BingKey" (encrypted).
' Listens on http://127.0.0.1:<port>/ and answers, for the key given on its command line only (else 401):
'   /REST/v1/Locations?addressLine=&locality=&adminDistrict=&postalCode=&key=   geocoding from the address table
'   /REST/v1/Routes?wp.1=lat,lon&wp.2=…&du=mi|km&ra=routePath,excludeItinerary   legs with straight-line distances
'                                                                                and times (30 mph) between waypoints
'   /REST/v1/Imagery/Map/…?mapSize=w,h                                          a blank PNG of the asked size
' and, for 008's SSAddressCertify (user settings GoogleGeocodeUrl/GoogleGeocodeKey and USPSVerifyUrl/USPSUserId), the
' address lookups it certifies with, from the same table and key:
'   /maps/api/geocode/json?address=street, city, state zip&key=                Google's geocoding answer
'   /ShippingAPI.dll?API=Verify&XML=<AddressValidateRequest USERID=…>…         USPS's address verification answer
' Usage: mono BingMaps.exe <port> <key> <address table .tsv>
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text

Module Program

    Private Class Place
        Public AddressLine, Locality, AdminDistrict, PostalCode As String
        Public Latitude, Longitude As Double
    End Class

    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private mKey As String
    Private ReadOnly mPlaces As New List(Of Place)

    Sub Main(ByVal args As String())
        mKey = args(1)
        For Each line In File.ReadAllLines(args(2))
            If line.StartsWith("#") OrElse line.Trim() = "" Then Continue For
            Dim f = line.Split(ControlChars.Tab)
            mPlaces.Add(New Place With {.AddressLine = f(0), .Locality = f(1), .AdminDistrict = f(2), .PostalCode = f(3),
                        .Latitude = Double.Parse(f(4), Inv), .Longitude = Double.Parse(f(5), Inv)})
        Next
        Dim listener As New HttpListener
        listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", args(0)))
        listener.Start()
        Console.WriteLine("Bing Maps stand-in on 127.0.0.1:{0}, {1} addresses", args(0), mPlaces.Count)
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(ctx))
        Loop
    End Sub

    Private Sub Serve(ByVal ctx As HttpListenerContext)
        Dim q = ctx.Request.QueryString
        Dim path As String = ctx.Request.Url.AbsolutePath.ToLowerInvariant()
        Try
            If path.EndsWith("/shippingapi.dll") Then
                Reply(ctx, 200, "text/xml", Encoding.UTF8.GetBytes(UspsVerify(q("XML"))))
            ElseIf path.EndsWith("/maps/api/geocode/json") Then
                Reply(ctx, 200, "application/json", Encoding.UTF8.GetBytes(GoogleGeocode(q)))
            ElseIf q("key") <> mKey Then
                Reply(ctx, 401, "application/json", Encoding.UTF8.GetBytes(Envelope(401, Nothing)))
            ElseIf path.Contains("/imagery/map/") Then
                Reply(ctx, 200, "image/png", BlankPng(q("mapSize")))
            ElseIf path.EndsWith("/locations") Then
                Reply(ctx, 200, "application/json", Encoding.UTF8.GetBytes(Envelope(200, Locate(q))))
            ElseIf path.EndsWith("/routes") OrElse path.Contains("/routes/") Then
                Reply(ctx, 200, "application/json", Encoding.UTF8.GetBytes(Envelope(200, Route(q))))
            Else
                Reply(ctx, 404, "text/plain", Encoding.UTF8.GetBytes("not found"))
            End If
        Catch ex As Exception
            Reply(ctx, 400, "application/json", Encoding.UTF8.GetBytes(Envelope(400, Nothing)))
        End Try
    End Sub

    Private Sub Reply(ctx As HttpListenerContext, status As Integer, type As String, body As Byte())
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = type
        ctx.Response.ContentLength64 = body.Length
        ctx.Response.OutputStream.Write(body, 0, body.Length)
        ctx.Response.Close()
    End Sub

    ''' <summary>The response frame: statusCode and one resource set holding the resources (none when Nothing).</summary>
    Private Function Envelope(status As Integer, resources As List(Of String)) As String
        Dim res = If(resources, New List(Of String))
        Return String.Format("{{""statusCode"":{0},""resourceSets"":[{{""estimatedTotal"":{1},""resources"":[{2}]}}]}}",
                             status, res.Count, String.Join(",", res))
    End Function

    Private Function Norm(s As String) As String
        Return String.Join(" ", If(s, "").ToLowerInvariant().Replace(".", "").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
    End Function

    Private Function Zip5(s As String) As String
        Dim z = Norm(s)
        Return If(z.Length > 5, z.Substring(0, 5), z)
    End Function

    Private Function Locate(q As Specialized.NameValueCollection) As List(Of String)
        Dim found As New List(Of String)
        Dim addr = Norm(q("addressLine")), zip = Zip5(q("postalCode"))
        Dim p As Place = Nothing, confidence As String = "High", matchCode As String = "Good"
        If addr = "" Then
            p = mPlaces.FirstOrDefault(Function(x) x.PostalCode = zip)
        Else
            p = mPlaces.FirstOrDefault(Function(x) Norm(x.AddressLine) = addr AndAlso (zip = "" OrElse x.PostalCode = zip) AndAlso
                                           (Norm(q("locality")) = "" OrElse Norm(x.Locality) = Norm(q("locality"))))
            If p Is Nothing Then
                p = mPlaces.FirstOrDefault(Function(x) x.PostalCode = zip)
                confidence = "Medium" : matchCode = "UpHierarchy"
            End If
        End If
        If p IsNot Nothing Then
            found.Add(String.Format(Inv, "{{""name"":""{0}, {1}, {2} {3}"",""point"":{{""type"":""Point"",""coordinates"":[{4},{5}]}}," &
                """geocodePoints"":[{{""type"":""Point"",""coordinates"":[{4},{5}],""calculationMethod"":""Rooftop"",""usageTypes"":[""Display"",""Route""]}}]," &
                """confidence"":""{6}"",""matchCodes"":[""{7}""]}}", p.AddressLine, p.Locality, p.AdminDistrict, p.PostalCode,
                p.Latitude, p.Longitude, confidence, matchCode))
        End If
        Return found
    End Function

    ''' <summary>The table's row for a street line and a ZIP code (first five digits), or Nothing.</summary>
    Private Function Find(street As String, zip As String) As Place
        Return mPlaces.FirstOrDefault(Function(x) Norm(x.AddressLine) = Norm(street) AndAlso x.PostalCode = Zip5(zip))
    End Function

    Private Function GoogleGeocode(q As Specialized.NameValueCollection) As String
        If q("key") <> mKey Then Return "{""status"":""REQUEST_DENIED"",""error_message"":""The provided API key is invalid."",""results"":[]}"
        Dim parts = If(q("address"), "").Split(","c).Select(Function(s) s.Trim()).ToArray()
        Dim zip = parts.Last().Split(" "c).Last()
        Dim p = Find(parts(0), zip)
        If p Is Nothing Then Return "{""status"":""ZERO_RESULTS"",""results"":[]}"
        Dim number = p.AddressLine.Split(" "c)(0), route = p.AddressLine.Substring(number.Length).Trim()
        ' Each address component here carries only short_name, whereas Google's geocoding answer
        ' gives every component both a long_name and a short_name, so a caller that reads
        ' long_name finds nothing in this stub.
        Return String.Format(Inv, "{{""status"":""OK"",""results"":[{{""formatted_address"":""{0}, {1}, {2} {3}, USA"",""address_components"":[" &
            "{{""short_name"":""{4}"",""types"":[""street_number""]}},{{""short_name"":""{5}"",""types"":[""route""]}},{{""short_name"":""{1}"",""types"":[""locality"",""political""]}}," &
            "{{""short_name"":""{2}"",""types"":[""administrative_area_level_1"",""political""]}},{{""short_name"":""{3}"",""types"":[""postal_code""]}},{{""short_name"":""US"",""types"":[""country"",""political""]}}]," &
            """geometry"":{{""location"":{{""lat"":{6},""lng"":{7}}}}}}}]}}", p.AddressLine, p.Locality, p.AdminDistrict, p.PostalCode, number, route, p.Latitude, p.Longitude)
    End Function

    Private Function UspsVerify(xml As String) As String
        Dim req = XElement.Parse(xml)
        If CStr(req.Attribute("USERID")) <> mKey Then Return "<Error><Number>80040B1A</Number><Description>Authorization failure.</Description></Error>"
        Dim a = req.Element("Address")
        Dim p = Find(CStr(a.Element("Address2")), CStr(a.Element("Zip5")))
        If p Is Nothing Then Return "<AddressValidateResponse><Address ID=""0""><Error><Description>Address Not Found.</Description></Error></Address></AddressValidateResponse>"
        ' Zip4 is always 0001 in this stub, whereas USPS's address verification answers with the
        ' real ZIP+4 of the address it matched.
        Return New XElement("AddressValidateResponse", New XElement("Address", New XAttribute("ID", "0"),
            New XElement("Address2", p.AddressLine.ToUpperInvariant()), New XElement("City", p.Locality.ToUpperInvariant()),
            New XElement("State", p.AdminDistrict), New XElement("Zip5", p.PostalCode), New XElement("Zip4", "0001"))).ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>Great-circle distance in miles.</summary>
    Private Function Miles(lat1 As Double, lon1 As Double, lat2 As Double, lon2 As Double) As Double
        Dim r = Math.PI / 180
        Dim a = Math.Sin((lat2 - lat1) * r / 2) ^ 2 + Math.Cos(lat1 * r) * Math.Cos(lat2 * r) * Math.Sin((lon2 - lon1) * r / 2) ^ 2
        Return 3958.8 * 2 * Math.Asin(Math.Min(1, Math.Sqrt(a)))
    End Function

    Private Function Route(q As Specialized.NameValueCollection) As List(Of String)
        Dim pts As New List(Of Double())
        For i = 0 To 25
            Dim wp = If(q("wp." & i), q("waypoint." & i))
            If wp Is Nothing Then Continue For
            Dim c = wp.Split(","c)
            pts.Add(New Double() {Double.Parse(c(0), Inv), Double.Parse(c(1), Inv)})
        Next
        If pts.Count < 2 Then Throw New ArgumentException("A route needs two waypoints.")
        ' When du is absent, this stub reports the route in miles, whereas Bing's Routes service
        ' defaults to kilometers when no distance unit is given.
        Dim km As Boolean = String.Equals(q("du"), "km", StringComparison.OrdinalIgnoreCase)
        Dim ra As String = If(q("ra"), "")
        Dim legs As New List(Of String)
        Dim total As Double = 0, totalSec As Double = 0
        For i = 0 To pts.Count - 2
            Dim mi = Miles(pts(i)(0), pts(i)(1), pts(i + 1)(0), pts(i + 1)(1))
            Dim sec = Math.Round(mi / 30 * 3600)
            Dim dist = Math.Round(If(km, mi * 1.609344, mi), 3)
            total += dist : totalSec += sec
            Dim items = If(ra.Contains("excludeItinerary"), "",
                String.Format(Inv, ",""itineraryItems"":[{{""instruction"":{{""text"":""Drive to waypoint {0}""}},""maneuverPoint"":{{""type"":""Point"",""coordinates"":[{1},{2}]}}}}]", i + 2, pts(i + 1)(0), pts(i + 1)(1)))
            legs.Add(String.Format(Inv, "{{""travelDistance"":{0},""travelDuration"":{1},""actualStart"":{{""type"":""Point"",""coordinates"":[{2},{3}]}},""actualEnd"":{{""type"":""Point"",""coordinates"":[{4},{5}]}}{6}}}",
                dist, sec, pts(i)(0), pts(i)(1), pts(i + 1)(0), pts(i + 1)(1), items))
        Next
        Dim path As String = ""
        If ra.Contains("routePath") Then
            path = String.Format(",""routePath"":{{""line"":{{""type"":""LineString"",""coordinates"":[{0}]}}}}",
                String.Join(",", pts.Select(Function(p) String.Format(Inv, "[{0},{1}]", p(0), p(1)))))
        End If
        Return New List(Of String) From {String.Format(Inv, "{{""distanceUnit"":""{0}"",""durationUnit"":""Second"",""travelDistance"":{1},""travelDuration"":{2},""routeLegs"":[{3}]{4}}}",
            If(km, "Kilometer", "Mile"), total, totalSec, String.Join(",", legs), path)}
    End Function

    Private Function BlankPng(mapSize As String) As Byte()
        Dim w = 350, h = 350
        If Not String.IsNullOrEmpty(mapSize) Then
            Dim s = mapSize.Split(","c)
            w = Math.Max(1, Math.Min(2000, Integer.Parse(s(0)))) : h = Math.Max(1, Math.Min(2000, Integer.Parse(s(1))))
        End If
        Using bmp As New Drawing.Bitmap(w, h), g = Drawing.Graphics.FromImage(bmp), ms As New MemoryStream
            g.Clear(Drawing.Color.FromArgb(229, 227, 223))
            bmp.Save(ms, Drawing.Imaging.ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

End Module
