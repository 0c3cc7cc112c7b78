' Stand-in for the licensing web service (Licensing/Client.asmx, SOAP namespace http://ObdeVik.net/) of 005's
' SSEncrypt.ObdeVikClientRef.Client, which 008's ObraVanInfo reaches through the setting
' SSEncrypt_ObdeVikClientRef_Client. Listens on http://127.0.0.1:<port>/ and refuses every request: GetInfo,
' GetLicensing, GetLicensingEx, GetLicensingExA and GetHppPayments get the service's JSON result with ResultType
' "REFUSED" and the reason; GetMSIds (no JSON result) gets a SOAP fault. Each request is logged in <folder>/requests.log.
' Usage: mono LicensingService.exe <port> <folder>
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
        Console.WriteLine("Licensing service stand-in on 127.0.0.1:{0}, log in {1}", args(0), mFolder)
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
        File.AppendAllText(Path.Combine(mFolder, "requests.log"), String.Format("{0:o} {1} dbid={2}{3}", Date.UtcNow, op, arg("dbid"), vbLf))
        Const Reason As String = "This installation is not licensed."
        ' Only GetMSIds is told apart here. Any other operation name in the body gets the REFUSED
        ' result, even a name the service does not define. The SOAPAction header is never read,
        ' whereas an ASMX service routes on that header by default and answers an unknown action
        ' with a fault.
        If op = "GetMSIds" Then Throw New Exception(Reason)
        Return String.Format("{{""ResultType"":""REFUSED"",""ResultJson"":null,""ErrorMessage"":{0}}}", JsonString(Reason))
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
