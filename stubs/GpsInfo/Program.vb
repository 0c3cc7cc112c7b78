' Stand-in for the NetworkCar GPS web service (GpsInfo, SOAP rpc/literal, namespace http://www.networkcar.com) that
' 008's NetworkFleet reaches through its proxy com.networkcar.www.GpsInfo (URL from the setting
' ObraVan_com_networkcar_www_GpsInfo; a client that goes through this program as its HTTP proxy reaches it too).
' It answers from the vehicle positions it is given:
'   POST /positions   body: CSV lines  username,password,VIN,VehicleName,VehicleLabel,Latitude,Longitude,Speed,
'                     Ignition,Odometer,MilesTraveled,TimeStampUTC(ISO 8601)   - replaces the positions; "OK"
'   SOAP getFleetGpsInfo(username, password)       every vehicle of that account (Vehicle.FleetGpsFixReply)
'   SOAP getGpsInfo(username, password, vin)       one vehicle of that account (Vehicle.GpsFixReply)
' An unknown account or VIN is answered with a Result that carries the error.
' Usage: mono GpsInfo.exe <port> [positions.csv]
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module Program

    Private ReadOnly Ns As XNamespace = "http://www.networkcar.com"
    Private ReadOnly SoapNs As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private mPositions As New List(Of String())
    Private ReadOnly mLock As New Object

    Sub Main(ByVal args As String())
        If args.Length > 1 Then SetPositions(File.ReadAllText(args(1)))
        ' Listens on the loopback address only, so unlike the hosted NetworkCar service this
        ' answers only clients on the same machine.
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("GPS service stand-in on 127.0.0.1:{0}", args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(client))
        Loop
    End Sub

    Private Sub SetPositions(ByVal csv As String)
        Dim rows = csv.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(l) l.TrimEnd(ChrW(13)).Split(","c)).Where(Function(f) f.Length >= 12).ToList()
        SyncLock mLock
            mPositions = rows
        End SyncLock
    End Sub

    ''' <summary>One HTTP/1.1 request per connection: origin-form or absolute-form target, Content-Length body.</summary>
    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim head As New StringBuilder
            Do Until head.Length >= 4 AndAlso head.ToString(head.Length - 4, 4) = vbCrLf & vbCrLf
                Dim b As Integer = stream.ReadByte()
                If b < 0 Then Return
                head.Append(ChrW(b))
            Loop
            Dim lines As String() = head.ToString().Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim target As String = lines(0).Split(" "c)(1)
            Dim headers = lines.Skip(1).Select(Function(l) l.Split({":"c}, 2)).ToDictionary(Function(p) p(0).Trim().ToLowerInvariant(), Function(p) p(1).Trim())
            If headers.ContainsKey("expect") Then WriteRaw(stream, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
            Dim length As Integer = If(headers.ContainsKey("content-length"), Integer.Parse(headers("content-length")), 0)
            Dim body(length - 1) As Byte
            Dim read As Integer = 0
            While read < length
                Dim n As Integer = stream.Read(body, read, length - read)
                If n <= 0 Then Exit While
                read += n
            End While
            Dim path As String = If(target.StartsWith("http", StringComparison.OrdinalIgnoreCase), New Uri(target).AbsolutePath, target)
            Dim status As String = "200 OK", contentType As String = "text/xml; charset=utf-8", reply As String
            Try
                If path.EndsWith("/positions", StringComparison.OrdinalIgnoreCase) Then
                    SetPositions(Encoding.UTF8.GetString(body))
                    contentType = "text/plain"
                    reply = "OK"
                ElseIf length = 0 Then
                    contentType = "text/plain"
                    reply = "GpsInfo stand-in"
                Else
                    reply = Soap(XDocument.Parse(Encoding.UTF8.GetString(body)))
                End If
            Catch ex As Exception
                status = "500 Internal Server Error"
                reply = New XElement(SoapNs + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", SoapNs),
                            New XElement(SoapNs + "Body", New XElement(SoapNs + "Fault", New XElement("faultcode", "soap:Server"), New XElement("faultstring", ex.Message)))).ToString()
            End Try
            Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(reply)
            WriteRaw(stream, String.Format("HTTP/1.1 {0}{1}Content-Type: {2}{1}Content-Length: {3}{1}Connection: close{1}{1}", status, vbCrLf, contentType, bytes.Length))
            stream.Write(bytes, 0, bytes.Length)
        End Using
    End Sub

    Private Sub WriteRaw(ByVal stream As Stream, ByVal text As String)
        Dim b As Byte() = Encoding.ASCII.GetBytes(text)
        stream.Write(b, 0, b.Length)
    End Sub

    Private Function Soap(ByVal request As XDocument) As String
        Dim op As XElement = request.Root.Element(SoapNs + "Body").Elements().First()
        Dim arg As Func(Of String, String) = Function(n) CStr(op.Elements().FirstOrDefault(Function(e) e.Name.LocalName = n))
        Dim answer As XElement
        Select Case op.Name.LocalName
            Case "getFleetGpsInfo"
                answer = FleetReply(arg("username"), arg("password"))
            Case "getGpsInfo"
                answer = VehicleReply(arg("username"), arg("password"), arg("vin"))
            Case Else
                Throw New Exception("Operation not supported by this stand-in: " & op.Name.LocalName)
        End Select
        Console.WriteLine("{0}({1})", op.Name.LocalName, arg("username"))
        Return New XElement(SoapNs + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", SoapNs),
                   New XElement(SoapNs + "Body", New XElement(Ns + (op.Name.LocalName & "Response"), New XAttribute(XNamespace.Xmlns + "ns", Ns),
                       New XElement("return", answer.ToString(SaveOptions.DisableFormatting))))).ToString(SaveOptions.DisableFormatting)
    End Function

    Private Function AccountRows(ByVal user As String, ByVal password As String) As List(Of String())
        SyncLock mLock
            Return mPositions.Where(Function(f) f(0) = user AndAlso f(1) = password).ToList()
        End SyncLock
    End Function

    Private Function ResultElement(ByVal errorCode As Integer, ByVal message As String) As XElement
        If errorCode = 0 Then Return New XElement("Result", New XElement("ErrorCount", 0))
        Return New XElement("Result", New XElement("ErrorCount", 1),
                   New XElement("Error", New XElement("ErrorCode", errorCode), New XElement("ErrorMessage", message)))
    End Function

    ''' <summary>The location fields of one position row, as NetworkFleet's VehicleLocation reads them.</summary>
    Private Function LocationFields(ByVal f As String()) As XElement()
        Dim utc As Date = Date.Parse(f(11), CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal)
        Return {New XElement("VehicleName", f(3)), New XElement("VehicleLabel", f(4)), New XElement("VIN", f(2)),
                New XElement("Year", utc.Year), New XElement("Month", utc.Month), New XElement("Day", utc.Day),
                New XElement("Hour", utc.Hour), New XElement("Minute", utc.Minute), New XElement("Second", utc.Second),
                New XElement("AgeMinutes", Math.Round((Date.UtcNow - utc).TotalMinutes, 1).ToString(CultureInfo.InvariantCulture)),
                New XElement("Latitude", f(5)), New XElement("Longitude", f(6)), New XElement("MilesTraveled", f(10)),
                New XElement("Ignition", f(8)), New XElement("Speed", f(7)), New XElement("SpeedUnits", "mph"),
                New XElement("SpeedType", "GPS"), New XElement("Odometer", f(9))}
    End Function

    Private Function FleetReply(ByVal user As String, ByVal password As String) As XElement
        Dim rows = AccountRows(user, password)
        Dim reply As New XElement("Vehicle", New XAttribute("action", "FleetGpsFixReply"))
        ' An account exists here only through its position rows, so correct credentials with no
        ' rows get the same error 101 as a wrong password.
        If rows.Count = 0 Then
            reply.Add(ResultElement(101, "Invalid user name or password."))
        Else
            reply.Add(ResultElement(0, Nothing), New XElement("VehicleLocationList", rows.Select(Function(f) New XElement("VehicleLocation", LocationFields(f)))))
        End If
        reply.Add(New XElement("Version", "1.0"))
        Return reply
    End Function

    Private Function VehicleReply(ByVal user As String, ByVal password As String, ByVal vin As String) As XElement
        Dim rows = AccountRows(user, password)
        Dim reply As New XElement("Vehicle", New XAttribute("action", "GpsFixReply"))
        Dim row = rows.FirstOrDefault(Function(f) f(2) = vin)
        If rows.Count = 0 Then
            reply.Add(ResultElement(101, "Invalid user name or password."))
        ElseIf row Is Nothing Then
            reply.Add(ResultElement(102, "Unknown VIN: " & vin))
        Else
            reply.Add(ResultElement(0, Nothing), LocationFields(row))
        End If
        reply.Add(New XElement("Version", "1.0"))
        Return reply
    End Function

End Module
