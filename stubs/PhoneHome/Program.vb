' Stand-in for the installation-info ("phone-home") web service cylerex.ashx that 008's CYLEREXWebServicesExchange
' (through ObraVanInfo.BasicWebServicesExchange) posts to; the code takes its address from USysInfo.LicenseValidationUrl.
' Listens on http://127.0.0.1:<port>/ (any path):
'   POST ?ac=1&dbid=…   the installation's JSON: kept as <folder>/<dbid>.json; answers the service's result with the
'                       news page address (on this stand-in) and its id: {"ResultType":"OK","ResultJson":{"NewsUrl":…,"NewsUrlGuid":…}}
'   any other ac        the licence part: refused, {"ResultType":"REFUSED","ErrorMessage":…}
' Usage: mono PhoneHome.exe <port> <folder>
Imports System.IO
Imports System.Net
Imports System.Text

Module Program

    Private mFolder As String
    Private ReadOnly mLock As New Object
    Private ReadOnly NewsId As Guid = Guid.NewGuid()

    Sub Main(ByVal args As String())
        mFolder = Path.GetFullPath(args(1))
        Directory.CreateDirectory(mFolder)
        Dim listener As New HttpListener
        listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", args(0)))
        listener.Start()
        Console.WriteLine("Phone-home stand-in on 127.0.0.1:{0}, uploads in {1}", args(0), mFolder)
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(ctx))
        Loop
    End Sub

    Private Sub Serve(ByVal ctx As HttpListenerContext)
        Dim status As Integer = 200
        Dim reply As String
        Try
            Dim dbid As Guid = Guid.Parse(ctx.Request.QueryString("dbid"))
            Dim results As String = Path.Combine(mFolder, dbid.ToString() & ".json")
            SyncLock mLock
                If ctx.Request.QueryString("ac") = "1" Then
                    Dim body As String = New StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd()
                    If Not body.TrimStart().StartsWith("{") Then Throw New Exception("The installation info is not JSON.")
                    File.WriteAllText(results, body)
                    Dim news As String = String.Format("http://127.0.0.1:{0}/news", ctx.Request.Url.Port)
                    reply = String.Format("{{""ResultType"":""OK"",""ResultJson"":{{""NewsUrl"":""{0}"",""NewsUrlGuid"":""{1}""}},""ErrorMessage"":null}}", news, NewsId)
                Else
                    reply = "{""ResultType"":""REFUSED"",""ResultJson"":null,""ErrorMessage"":""This installation is not licensed.""}"
                End If
            End SyncLock
        Catch ex As Exception
            status = 400
            reply = String.Format("{{""ResultType"":""ERROR"",""ErrorMessage"":""{0}""}}", ex.Message.Replace("""", "'"))
        End Try
        Console.WriteLine("{0} {1} -> {2}", ctx.Request.HttpMethod, ctx.Request.Url.Query, reply)
        Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(reply)
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "application/json; charset=utf-8"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

End Module
