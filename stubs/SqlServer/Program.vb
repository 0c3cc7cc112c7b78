' Stand-in for Microsoft SQL Server and the SQL Server Browser service, for running the back end's
' database jobs on a machine without SQL Server. It speaks enough TDS over TCP for Mono's managed
' System.Data.SqlClient (pre-login without encryption, login, SQL batches, RPC calls, transaction
' requests, bulk load) and answers the Browser's instance look-up on UDP 1434. Each database is one
' SQLite file (Mono.Data.Sqlite); T-SQL is rewritten to SQLite's dialect before it runs.
'
' Usage: mono SqlServer.exe <port> <dataFolder> <logFile> [instanceName ...]
' Binds 127.0.0.1 only. Every batch and call received is written to the log file.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module Program

    Public Port As Integer = 14330
    Public DataFolder As String = "data"
    Public Instances As New List(Of String)
    Private m_Log As StreamWriter
    Private ReadOnly m_LogLock As New Object
    Private m_NextSpid As Integer = 51

    Public Function Main(args As String()) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: SqlServer.exe <port> <dataFolder> <logFile> [instanceName ...]")
            Return 2
        End If
        Port = Integer.Parse(args(0))
        DataFolder = Path.GetFullPath(args(1))
        Directory.CreateDirectory(DataFolder)
        Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(args(2))))
        m_Log = New StreamWriter(args(2), True, New UTF8Encoding(False))
        m_Log.AutoFlush = True
        For i As Integer = 3 To args.Length - 1
            Instances.Add(args(i))
        Next
        SqlFunctions.Register()
        Log(0, "start", "port " & Port & ", data " & DataFolder & ", instances " & String.Join(",", Instances))

        If Instances.Count > 0 Then
            Dim bt As New Thread(AddressOf Browser_Loop)
            bt.IsBackground = True
            bt.Start()
        End If
        Listen(IPAddress.Loopback)
        Return 0
    End Function

    Private Sub Listen(addr As IPAddress)
        Dim listener As New TcpListener(addr, Port)
        Try
            listener.Start()
        Catch ex As Exception
            Log(0, "start", "cannot listen on " & addr.ToString() & ":" & Port & ": " & ex.Message)
            Environment.Exit(1)
        End Try
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim spid As Integer = Interlocked.Increment(m_NextSpid)
            Dim t As New Thread(Sub() Call New TdsSession(client, spid).Run())
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    ''' <summary>SQL Server Browser: answers CLNT_UCAST_INST (0x04) and the list requests (0x02/0x03).</summary>
    Private Sub Browser_Loop()
        Dim udp As UdpClient
        Try
            udp = New UdpClient(New IPEndPoint(IPAddress.Loopback, 1434))
        Catch ex As Exception
            Log(0, "browser", "cannot bind UDP 127.0.0.1:1434: " & ex.Message)
            Return
        End Try
        Do
            Try
                Dim remote As New IPEndPoint(IPAddress.Any, 0)
                Dim req As Byte() = udp.Receive(remote)
                If req.Length = 0 Then Continue Do
                Dim answer As New StringBuilder
                Dim asked As String = ""
                If req(0) = 4 AndAlso req.Length > 1 Then
                    asked = Encoding.ASCII.GetString(req, 1, req.Length - 1).TrimEnd(ChrW(0))
                    For Each inst As String In Instances
                        If String.Equals(inst, asked, StringComparison.OrdinalIgnoreCase) Then answer.Append(Instance_Line(inst))
                    Next
                ElseIf req(0) = 2 OrElse req(0) = 3 Then
                    For Each inst As String In Instances
                        answer.Append(Instance_Line(inst))
                    Next
                End If
                Log(0, "browser", "request " & req(0) & " '" & asked & "' -> " & If(answer.Length = 0, "no answer", answer.ToString()))
                If answer.Length = 0 Then Continue Do
                Dim body As Byte() = Encoding.ASCII.GetBytes(answer.ToString())
                Dim resp(body.Length + 2) As Byte
                resp(0) = 5
                resp(1) = CByte(body.Length And &HFF)
                resp(2) = CByte((body.Length >> 8) And &HFF)
                Array.Copy(body, 0, resp, 3, body.Length)
                udp.Send(resp, resp.Length, remote)
            Catch ex As Exception
                Log(0, "browser", "error: " & ex.Message)
            End Try
        Loop
    End Sub

    Private Function Instance_Line(inst As String) As String
        Return "ServerName;" & Environment.MachineName.ToUpperInvariant() & ";InstanceName;" & inst.ToUpperInvariant() &
            ";IsClustered;No;Version;15.0.2000.5;tcp;" & Port & ";;"
    End Function

    Public Sub Log(spid As Integer, kind As String, text As String)
        SyncLock m_LogLock
            m_Log.WriteLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " [" & spid & "] " & kind & ": " & text)
        End SyncLock
    End Sub

End Module
