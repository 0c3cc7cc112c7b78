' Stand-in for the SMS web service (ClientMessage.asmx, SOAP namespace http://ObdeVik.net/) that 008's ObraVanInfo
' reaches through the setting ObraVan_localhost_SendMessage. Listens on http://127.0.0.1:<port>/ and answers the
' SOAP 1.1 document/literal calls of the ClientMessageRef.ClientMessage proxy:
'   RegistrationProfile(dbid, jstr)   keeps the business profile of the database; "OK"
'   SendMsg(dbid, msgid, jstr)        keeps the message (<folder>/<msgid>.xml); a JSON result with its new Sid
'   GetMsg(dbid, utcDateOrNewer)      gives back, as a JSON array, the messages of dbid received since that time
'   IsAuthorized(Ex)/IsEnabled/IsCampaignValid(dbid)   "True" once a profile of dbid was received, else "False"
'   IsPaid(dbid)                      "False": no SMS plan can be paid for here
' Usage: mono SmsService.exe <port> <folder>
Imports System.IO
Imports System.Net
Imports System.Text

Module Program

    Private ReadOnly Ns As XNamespace = "http://ObdeVik.net/"
    Private ReadOnly SoapNs As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private mFolder As String
    Private ReadOnly mLock As New Object

    Sub Main(ByVal args As String())
        mFolder = Path.GetFullPath(args(1))
        Directory.CreateDirectory(mFolder)
        Dim listener As New HttpListener
        listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", args(0)))
        listener.Start()
        Console.WriteLine("SMS service stand-in on 127.0.0.1:{0}, messages in {1}", args(0), mFolder)
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(ctx))
        Loop
    End Sub

    Private Sub Serve(ByVal ctx As HttpListenerContext)
        Dim status As Integer = 200
        Dim reply As XElement
        Try
            Dim op As XElement = XDocument.Load(ctx.Request.InputStream).Root.Element(SoapNs + "Body").Elements().First()
            Dim arg As Func(Of String, String) = Function(n) CStr(op.Element(Ns + n))
            Dim result As String
            SyncLock mLock
                result = Answer(op.Name.LocalName, arg)
            End SyncLock
            Console.WriteLine("{0} -> {1}", op.Name.LocalName, result)
            reply = New XElement(Ns + (op.Name.LocalName & "Response"), New XElement(Ns + (op.Name.LocalName & "Result"), result))
        Catch ex As Exception
            status = 500
            reply = New XElement(SoapNs + "Fault", New XElement("faultcode", "soap:Server"), New XElement("faultstring", ex.Message))
        End Try
        Dim env As New XElement(SoapNs + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", SoapNs), New XElement(SoapNs + "Body", reply))
        Dim bytes As Byte() = New UTF8Encoding(False).GetBytes("<?xml version=""1.0"" encoding=""utf-8""?>" & env.ToString(SaveOptions.DisableFormatting))
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "text/xml; charset=utf-8"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

    Private Function Answer(ByVal op As String, ByVal arg As Func(Of String, String)) As String
        Dim dbid As Guid = Guid.Parse(arg("dbid"))
        Dim profile As String = Path.Combine(mFolder, "profile-" & dbid.ToString() & ".json")
        Select Case op
            Case "RegistrationProfile"
                If String.IsNullOrWhiteSpace(arg("jstr")) Then Throw New Exception("The business profile is empty.")
                File.WriteAllText(profile, arg("jstr"))
                Return "OK"
            Case "SendMsg"
                Dim sid As String = "SM" & Guid.NewGuid().ToString("N")
                Dim msg As New XElement("Message", New XAttribute("dbid", dbid), New XAttribute("msgid", Guid.Parse(arg("msgid"))),
                                        New XAttribute("sid", sid), New XAttribute("received", Date.UtcNow.ToString("o")), arg("jstr"))
                msg.Save(Path.Combine(mFolder, arg("msgid") & ".xml"))
                Return String.Format("{{""ResultType"":""OK"",""ResultJson"":{{""Sid"":""{0}"",""Status"":""queued""}},""ErrorMessage"":null}}", sid)
            Case "GetMsg"
                Dim since As Date = System.Xml.XmlConvert.ToDateTime(arg("utcDateOrNewer"), System.Xml.XmlDateTimeSerializationMode.Utc)
                Dim items = From f In Directory.GetFiles(mFolder, "*.xml")
                            Let m = XElement.Load(f)
                            Where CType(m.Attribute("dbid"), Guid) = dbid AndAlso CType(m.Attribute("received"), Date).ToUniversalTime() >= since
                            Order By CType(m.Attribute("received"), Date)
                            Select String.Format("{{""Id"":""{0}"",""Sid"":""{1}"",""DateSent"":""{2}"",""Json"":{3}}}", CStr(m.Attribute("msgid")), CStr(m.Attribute("sid")), CStr(m.Attribute("received")), JsonString(m.Value))
                Return "[" & String.Join(",", items) & "]"
            Case "IsAuthorized", "IsAuthorizedEx", "IsEnabled", "IsCampaignValid"
                Return File.Exists(profile).ToString()
            Case "IsPaid"
                Return False.ToString()
        End Select
        Throw New Exception("Unknown operation " & op)
    End Function

    Private Function JsonString(ByVal s As String) As String
        Dim sb As New StringBuilder("""")
        For Each c As Char In s
            Select Case c
                Case """"c, "\"c : sb.Append("\"c).Append(c)
                Case Is < " "c : sb.AppendFormat("\u{0:x4}", AscW(c))
                Case Else : sb.Append(c)
            End Select
        Next
        Return sb.Append("""").ToString()
    End Function

End Module
