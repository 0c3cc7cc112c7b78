' Stand-in for the survey web service that 008's Survey class (through ObraVanInfo.IsSurveyOn/SendSurveyResults)
' reaches at My.MyExtensions.SurveyURL. Listens on http://127.0.0.1:<port>/ (any path):
'   GET  ?ac=1&dbid=…   the survey state of the database as JSON: {"IsSurveyOn":true} until results came from it
'   POST ?ac=2&dbid=…   multipart form with the part "jstr" (the results JSON): kept as a line of
'                       <folder>/<dbid>.json; answers {"ResultType":"OK"}
' Usage: mono SurveyService.exe <port> <folder>
Imports System.IO
Imports System.Net
Imports System.Text

Module Program

    Private mFolder As String
    Private ReadOnly mLock As New Object

    Sub Main(ByVal args As String())
        mFolder = Path.GetFullPath(args(1))
        Directory.CreateDirectory(mFolder)
        Dim listener As New HttpListener
        listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", args(0)))
        listener.Start()
        Console.WriteLine("Survey stand-in on 127.0.0.1:{0}, results in {1}", args(0), mFolder)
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
                Select Case ctx.Request.QueryString("ac")
                    Case "1"
                        reply = String.Format("{{""IsSurveyOn"":{0}}}", If(File.Exists(results), "false", "true"))
                    Case "2"
                        Dim body As String = New StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd()
                        File.AppendAllText(results, FormPart(body, ctx.Request.ContentType, "jstr") & vbLf)
                        reply = "{""ResultType"":""OK""}"
                    Case Else
                        Throw New Exception("unknown ac")
                End Select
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

    ''' <summary>The content of the multipart/form-data part with the given name.</summary>
    Private Function FormPart(ByVal body As String, ByVal contentType As String, ByVal name As String) As String
        Dim boundary As String = "--" & contentType.Substring(contentType.IndexOf("boundary=") + 9).Trim(""""c)
        For Each part As String In body.Split(New String() {boundary}, StringSplitOptions.None)
            Dim i As Integer = part.IndexOf(vbCrLf & vbCrLf)
            If i > 0 AndAlso Text.RegularExpressions.Regex.IsMatch(part.Substring(0, i), "name=""?" & name & "(""|;|\s|$)") Then
                Return part.Substring(i + 4).TrimEnd(ControlChars.Cr, ControlChars.Lf)
            End If
        Next
        Throw New Exception("no part " & name)
    End Function

End Module
