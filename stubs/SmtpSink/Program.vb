' Stand-in for an SMTP mail server (the host and port that the front end gives 008's CYLEREXEmail).
' Listens on 127.0.0.1:<port> and keeps each message it receives as <folder>/<time>-<n>.eml: the envelope as
' X-Envelope-From / X-Envelope-To header lines, then the MIME text as received (dot-unstuffed).
' Usage: mono SmtpSink.exe <port> <folder>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module Program

    Private mFolder As String
    Private mCount As Integer

    Sub Main(ByVal args As String())
        Dim port As Integer = Integer.Parse(args(0))
        mFolder = Path.GetFullPath(args(1))
        Directory.CreateDirectory(mFolder)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SMTP stand-in on 127.0.0.1:{0}, messages in {1}", port, mFolder)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(client))
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Try
            Using client
                Dim stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream, Encoding.UTF8)
                Dim writer As New StreamWriter(stream, New UTF8Encoding(False)) With {.NewLine = vbCrLf, .AutoFlush = True}
                Dim from As String = Nothing
                Dim rcpts As New List(Of String)
                writer.WriteLine("220 127.0.0.1 SMTP stand-in ready")
                Do
                    Dim line As String = reader.ReadLine()
                    If line Is Nothing Then Exit Do
                    Dim verb As String = line.Split(" "c)(0).ToUpperInvariant()
                    Select Case verb
                        Case "EHLO"
                            writer.WriteLine("250-127.0.0.1")
                            writer.WriteLine("250-8BITMIME")
                            writer.WriteLine("250 SMTPUTF8")
                        Case "HELO"
                            writer.WriteLine("250 127.0.0.1")
                        Case "MAIL"
                            from = AddressOf_(line)
                            rcpts.Clear()
                            writer.WriteLine("250 OK")
                        Case "RCPT"
                            If from Is Nothing Then
                                writer.WriteLine("503 MAIL first")
                            Else
                                ' Every recipient is taken with 250 and no check on the address,
                                ' where a real mail server refuses mailboxes it does not know.
                                rcpts.Add(AddressOf_(line))
                                writer.WriteLine("250 OK")
                            End If
                        Case "DATA"
                            If rcpts.Count = 0 Then
                                writer.WriteLine("554 no valid recipients")
                                Continue Do
                            End If
                            writer.WriteLine("354 end with <CRLF>.<CRLF>")
                            Dim sb As New StringBuilder
                            Do
                                Dim d As String = reader.ReadLine()
                                ' A connection that closes inside DATA ends the message here and
                                ' it is still saved, while a real server discards a message that
                                ' never got its closing dot.
                                If d Is Nothing OrElse d = "." Then Exit Do
                                If d.StartsWith("..") Then d = d.Substring(1)
                                sb.Append(d).Append(vbCrLf)
                            Loop
                            Save(from, rcpts, sb.ToString())
                            from = Nothing
                            rcpts.Clear()
                            writer.WriteLine("250 OK queued")
                        Case "RSET"
                            from = Nothing
                            rcpts.Clear()
                            writer.WriteLine("250 OK")
                        Case "NOOP"
                            writer.WriteLine("250 OK")
                        Case "QUIT"
                            writer.WriteLine("221 bye")
                            Exit Do
                        Case Else
                            writer.WriteLine("502 command not implemented")
                    End Select
                Loop
            End Using
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>The address between angle brackets of "MAIL FROM:&lt;a&gt;" / "RCPT TO:&lt;b&gt;".</summary>
    Private Function AddressOf_(ByVal line As String) As String
        Dim i As Integer = line.IndexOf("<"c)
        Dim j As Integer = line.IndexOf(">"c, Math.Max(i, 0))
        If i < 0 OrElse j < i Then Return line.Substring(line.IndexOf(":"c) + 1).Trim()
        Return line.Substring(i + 1, j - i - 1)
    End Function

    Private Sub Save(ByVal from As String, ByVal rcpts As List(Of String), ByVal mime As String)
        Dim n As Integer = Threading.Interlocked.Increment(mCount)
        Dim name As String = Path.Combine(mFolder, String.Format("{0:yyyyMMddHHmmssfff}-{1}.eml", Date.UtcNow, n))
        Dim sb As New StringBuilder
        ' The envelope goes in as X-Envelope lines and no Received trace header is added, which a
        ' real SMTP server puts on each message it accepts.
        sb.Append("X-Envelope-From: ").Append(from).Append(vbCrLf)
        sb.Append("X-Envelope-To: ").Append(String.Join(", ", rcpts)).Append(vbCrLf)
        sb.Append(mime)
        File.WriteAllText(name, sb.ToString(), New UTF8Encoding(False))
        Console.WriteLine("kept {0}", name)
    End Sub

End Module

