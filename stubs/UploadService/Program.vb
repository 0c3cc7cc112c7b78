' Stand-in for the log upload service (http://www.uploads.example/SmartServiceTracking/UploadZipFile.ashx) that 008's
' UploadFiles / Help.UploadLogs posts its zip of company info, error log and navigation log to. The code names that
' address itself, so a client reaches this program as its HTTP proxy (http_proxy, or WebRequest.DefaultWebProxy);
' plain requests to it work as well.
'   POST .../UploadZipFile.ashx (multipart/form-data, one file)   keeps the file as <folder>/<n>.zip; answers "OK"
'   GET  /received/count                                          how many files were received
'   GET  /received/<n>, /received/last                            the n-th (from 1) / the last file received (404 when none)
'   GET  anything else                                            200 (the code checks that the address answers)
' Usage: mono UploadService.exe <port> <folder>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module Program

    Private mFolder As String
    Private mCount As Integer = 0
    Private ReadOnly mLock As New Object

    Sub Main(ByVal args As String())
        mFolder = Path.GetFullPath(args(1))
        Directory.CreateDirectory(mFolder)
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("Upload service stand-in on 127.0.0.1:{0}, files in {1}", args(0), mFolder)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(client))
        Loop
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
            Dim method As String = lines(0).Split(" "c)(0)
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
            Dim status As String = "200 OK", contentType As String = "text/plain", reply As Byte()
            Try
                If method = "POST" AndAlso path.EndsWith("/UploadZipFile.ashx", StringComparison.OrdinalIgnoreCase) Then
                    Dim file As Byte() = FilePart(body, headers("content-type"))
                    SyncLock mLock
                        mCount += 1
                        IO.File.WriteAllBytes(IO.Path.Combine(mFolder, mCount & ".zip"), file)
                    End SyncLock
                    Console.WriteLine("received {0} bytes", file.Length)
                    reply = Encoding.UTF8.GetBytes("OK")
                ElseIf path = "/received/count" Then
                    SyncLock mLock
                        reply = Encoding.UTF8.GetBytes(mCount.ToString())
                    End SyncLock
                ElseIf path.StartsWith("/received/") Then
                    SyncLock mLock
                        Dim n As Integer = If(path = "/received/last", mCount, CInt(Val(path.Substring(10))))
                        If n < 1 OrElse n > mCount Then
                            status = "404 Not Found"
                            reply = Encoding.UTF8.GetBytes("nothing received")
                        Else
                            contentType = "application/zip"
                            reply = IO.File.ReadAllBytes(IO.Path.Combine(mFolder, n & ".zip"))
                        End If
                    End SyncLock
                Else
                    reply = Encoding.UTF8.GetBytes("UploadService stand-in")
                End If
            Catch ex As Exception
                status = "500 Internal Server Error"
                reply = Encoding.UTF8.GetBytes(ex.Message)
            End Try
            WriteRaw(stream, String.Format("HTTP/1.1 {0}{1}Content-Type: {2}{1}Content-Length: {3}{1}Connection: close{1}{1}", status, vbCrLf, contentType, reply.Length))
            stream.Write(reply, 0, reply.Length)
        End Using
    End Sub

    Private Sub WriteRaw(ByVal stream As Stream, ByVal text As String)
        Dim b As Byte() = Encoding.ASCII.GetBytes(text)
        stream.Write(b, 0, b.Length)
    End Sub

    ''' <summary>The content of the first part of a multipart/form-data body.</summary>
    Private Function FilePart(ByVal body As Byte(), ByVal contentType As String) As Byte()
        Dim boundary As String = contentType.Substring(contentType.IndexOf("boundary=", StringComparison.OrdinalIgnoreCase) + 9).Trim(""""c)
        Dim text As String = Encoding.GetEncoding(28591).GetString(body)
        Dim partStart As Integer = text.IndexOf("--" & boundary, StringComparison.Ordinal)
        If partStart < 0 Then Throw New Exception("No multipart boundary in the request.")
        Dim dataStart As Integer = text.IndexOf(vbCrLf & vbCrLf, partStart, StringComparison.Ordinal) + 4
        Dim dataEnd As Integer = text.IndexOf(vbCrLf & "--" & boundary, dataStart, StringComparison.Ordinal)
        Dim result(dataEnd - dataStart - 1) As Byte
        Array.Copy(body, dataStart, result, 0, result.Length)
        Return result
    End Function

End Module
