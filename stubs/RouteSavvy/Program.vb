' Stand-in for the RouteSavvy route optimiser WCF services that 008 calls (RSRealRoad: RouteSavvyRealRoad.svc
' GetStopOpt / GetStopOptWithRouteDetails; RSBasic: onterrastopopt.svc GetStopOpt), SOAP 1.1 over plain HTTP
' (BasicHttpBinding). The code takes their addresses from the user settings "RSRealRoadUrl" and "RSUrl" and the key
' from "RSKey" (encrypted).
' Listens on http://127.0.0.1:<port>/ (any path). For the AppId given on its command line it orders the stops by
' nearest neighbour from StartLocation (straight-line distance): RoundTrip ends back at the start,
' FixedStartFixedEnd keeps EndLocation last, the other route types end at the last stop reached; it answers the
' ordered locations and, for GetStopOptWithRouteDetails, one leg per pair of consecutive stops (miles, and the drive
' time in seconds at 30 mph). Any other AppId gets ErrorCode 1.
' Usage: mono RouteSavvy.exe <port> <app id>
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml.Linq

Module Program

    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private mAppId As String
    Private ReadOnly SoapNs As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly TempNs As XNamespace = "http://tempuri.org/"
    Private ReadOnly DataNs As XNamespace = "http://schemas.datacontract.org/2004/07/OnTerraStopOpt"
    Private ReadOnly XsiNs As XNamespace = "http://www.w3.org/2001/XMLSchema-instance"

    Private Class Stop1
        Public Name, Lat, Lon As String
        Public Visit As Integer
        Public ReadOnly Property Y As Double
            Get
                Return Double.Parse(Lat, Inv)
            End Get
        End Property
        Public ReadOnly Property X As Double
            Get
                Return Double.Parse(Lon, Inv)
            End Get
        End Property
    End Class

    Sub Main(ByVal args As String())
        mAppId = args(1)
        Dim listener As New HttpListener
        listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", args(0)))
        listener.Start()
        Console.WriteLine("RouteSavvy stand-in on 127.0.0.1:{0}", args(0))
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(ctx))
        Loop
    End Sub

    Private Sub Serve(ByVal ctx As HttpListenerContext)
        Dim status As Integer = 200
        Dim reply As XElement
        Try
            Dim req = XDocument.Load(ctx.Request.InputStream)
            Dim op = req.Root.Elements().First(Function(e) e.Name.LocalName = "Body").Elements().First()
            Dim withLegs As Boolean = op.Name.LocalName = "GetStopOptWithRouteDetails"
            If op.Name.LocalName <> "GetStopOpt" AndAlso Not withLegs Then Throw New NotSupportedException(op.Name.LocalName)
            Dim stops = Child(op, "Locations").Elements().Select(Function(l) New Stop1 With {
                .Name = Val1(l, "LocationName"), .Lat = Val1(l, "Latitude"), .Lon = Val1(l, "Longitude"),
                .Visit = CInt(If(Val1(l, "VisitDurationInMinutes"), "0"))}).ToList()
            Dim p = Child(op, "Parameters")
            reply = New XElement(DataNs + "x", New XAttribute(XNamespace.Xmlns + "a", DataNs), New XAttribute(XNamespace.Xmlns + "i", XsiNs))
            If Val1(p, "AppId") <> mAppId Then
                reply.Add(New XElement(DataNs + "ErrorCode", 1), New XElement(DataNs + "OutputLocations"),
                          New XElement(DataNs + "OutputMessage", "Invalid AppId."))
            Else
                Dim order = Optimize(stops, Val1(p, "StartLocation"), Val1(p, "EndLocation"), If(Val1(p, "RouteType"), "RoundTrip"))
                reply.Add(New XElement(DataNs + "ErrorCode", 0),
                          New XElement(DataNs + "OutputLocations", order.Select(Function(s) New XElement(DataNs + "Location",
                              New XElement(DataNs + "Latitude", s.Lat), New XElement(DataNs + "LocationName", s.Name),
                              New XElement(DataNs + "Longitude", s.Lon), New XElement(DataNs + "VisitDurationInMinutes", s.Visit)))),
                          New XElement(DataNs + "OutputMessage", String.Format("{0} stops ordered.", order.Count)))
                If withLegs Then
                    Dim legs As New XElement(DataNs + "RouteLegs")
                    For i = 0 To order.Count - 2
                        Dim a = order(i), b = order(i + 1)
                        Dim mi = Miles(a, b)
                        legs.Add(New XElement(DataNs + "RouteLeg",
                            New XElement(DataNs + "DriveDistance", Math.Round(mi, 2).ToString(Inv)),
                            New XElement(DataNs + "DriveTime", Math.Round(mi / 30 * 3600).ToString(Inv)),
                            New XElement(DataNs + "FromLocationLatitude", a.Lat), New XElement(DataNs + "FromLocationLongitude", a.Lon),
                            New XElement(DataNs + "FromLocationName", a.Name), New XElement(DataNs + "LegId", (i + 1).ToString()),
                            New XElement(DataNs + "ToLocationLatitude", b.Lat), New XElement(DataNs + "ToLocationLongitude", b.Lon),
                            New XElement(DataNs + "ToLocationName", b.Name)))
                    Next
                    reply.Add(legs)
                End If
            End If
            reply.Name = TempNs + (op.Name.LocalName & "Result")
            reply = New XElement(TempNs + (op.Name.LocalName & "Response"), reply)
        Catch ex As Exception
            status = 500
            reply = New XElement(SoapNs + "Fault", New XElement("faultcode", "s:Client"), New XElement("faultstring", ex.Message))
        End Try
        Dim env = New XElement(SoapNs + "Envelope", New XAttribute(XNamespace.Xmlns + "s", SoapNs), New XElement(SoapNs + "Body", reply))
        Dim body = Encoding.UTF8.GetBytes(env.ToString(SaveOptions.DisableFormatting))
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "text/xml; charset=utf-8"
        ctx.Response.ContentLength64 = body.Length
        ctx.Response.OutputStream.Write(body, 0, body.Length)
        ctx.Response.Close()
    End Sub

    Private Function Child(e As XElement, name As String) As XElement
        Return e.Elements().First(Function(c) c.Name.LocalName = name)
    End Function

    Private Function Val1(e As XElement, name As String) As String
        Dim c = e.Elements().FirstOrDefault(Function(x) x.Name.LocalName = name)
        Return If(c Is Nothing OrElse c.Attribute(XsiNs + "nil") IsNot Nothing, Nothing, c.Value)
    End Function

    Private Function Miles(a As Stop1, b As Stop1) As Double
        Dim r = Math.PI / 180
        Dim h = Math.Sin((b.Y - a.Y) * r / 2) ^ 2 + Math.Cos(a.Y * r) * Math.Cos(b.Y * r) * Math.Sin((b.X - a.X) * r / 2) ^ 2
        Return 3958.8 * 2 * Math.Asin(Math.Min(1, Math.Sqrt(h)))
    End Function

    ''' <summary>Nearest neighbour from the start over the stops left; the end stop is held back for FixedStartFixedEnd.</summary>
    Private Function Optimize(stops As List(Of Stop1), startName As String, endName As String, routeType As String) As List(Of Stop1)
        Dim start = If(stops.FirstOrDefault(Function(s) s.Name = startName), stops(0))
        Dim left = stops.Where(Function(s) s IsNot start).ToList()
        Dim fixedEnd As Stop1 = Nothing
        If routeType = "FixedStartFixedEnd" OrElse routeType = "FarthestStartFixedEnd" Then
            fixedEnd = left.FirstOrDefault(Function(s) s.Name = endName)
            If fixedEnd IsNot Nothing Then left.Remove(fixedEnd)
        End If
        Dim order As New List(Of Stop1) From {start}
        While left.Count > 0
            Dim here = order(order.Count - 1)
            Dim nearest = left.OrderBy(Function(s) Miles(here, s)).First()
            order.Add(nearest)
            left.Remove(nearest)
        End While
        If fixedEnd IsNot Nothing Then order.Add(fixedEnd)
        If routeType = "RoundTrip" Then order.Add(start)
        Return order
    End Function

End Module
