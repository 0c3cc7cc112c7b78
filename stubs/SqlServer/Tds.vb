' Part of the SQL Server stand-in (see Program.vb): the TDS wire format, one TdsSession per TCP
' connection. Message types handled: 0x12 pre-login, 0x10 login7, 0x01 SQL batch, 0x03 RPC,
' 0x0E transaction manager, 0x07 bulk load, 0x06 attention.
Imports System.Net.Sockets

''' <summary>A column of a result, or the type of a parameter, by SQL Server type name.</summary>
Public Class ColumnInfo
    Public Name As String = ""
    ''' <summary>tinyint, smallint, int, bigint, bit, decimal, float, real, datetime, date, uniqueidentifier, varbinary, nvarchar.</summary>
    Public SqlType As String = "nvarchar"
    Public Precision As Byte = 18
    Public Scale As Byte = 0
    Public IsIdentity As Boolean
    ''' <summary>Browse information (SET NO_BROWSETABLE ON, for SqlCommandBuilder): base table and column, key.</summary>
    Public BaseTable As String
    Public BaseColumn As String
    Public IsKey As Boolean
    Public NotNull As Boolean
    Public Sub New()
    End Sub
    Public Sub New(name As String, sqlType As String)
        Me.Name = name
        Me.SqlType = sqlType
    End Sub
End Class

Public Class ResultSet
    Public Columns As New List(Of ColumnInfo)
    Public BrowseInfo As Boolean
    Public Rows As New List(Of Object())
End Class

''' <summary>What one statement gave back: rows (or Nothing) and a row count (-1 for none).</summary>
Public Class Outcome
    Public Result As ResultSet
    Public RowCount As Long = -1
End Class

Public Class SqlFailure
    Inherits Exception
    Public Number As Integer
    Public Sub New(msg As String, Optional number As Integer = 50000)
        MyBase.New(msg)
        Me.Number = number
    End Sub
End Class

''' <summary>A parameter as read from an RPC request.</summary>
Public Class RpcParam
    Public Name As String
    Public IsOutput As Boolean
    Public Type As ColumnInfo
    Public Value As Object
End Class

Public Class TdsSession
    Private ReadOnly m_Client As TcpClient
    Private ReadOnly m_Stream As NetworkStream
    Private ReadOnly m_Spid As Integer
    Private m_PacketSize As Integer = 4096
    Private ReadOnly m_Sql As SqlSession
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly Ansi As Encoding = Get_Ansi()

    Private Shared Function Get_Ansi() As Encoding
        Try
            Return Encoding.GetEncoding(1252)
        Catch ex As Exception
            Return Encoding.GetEncoding(28591)
        End Try
    End Function

    Public Sub New(client As TcpClient, spid As Integer)
        m_Client = client
        m_Stream = client.GetStream()
        m_Spid = spid
        m_Sql = New SqlSession(spid)
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim payload As Byte() = Read_Message(type)
                If payload Is Nothing Then Exit Do
                Select Case type
                    Case &H12 : Handle_PreLogin(payload)
                    Case &H10 : Handle_Login(payload)
                    Case &H1 : Handle_Batch(payload)
                    Case &H3 : Handle_Rpc(payload)
                    Case &HE : Handle_Transaction(payload)
                    Case &H7 : Handle_BulkLoad(payload)
                    ' Attention is answered at once with an acknowledging DONE. Each request runs
                    ' to its end before the next message is read, so nothing is left to cancel.
                    ' SQL Server instead stops the request that is running.
                    Case &H6
                        Dim w As New BinaryWriter(New MemoryStream)
                        Write_Done(w, &HFD, &H20, 0, 0)
                        Send(w)
                    Case Else
                        Program.Log(m_Spid, "unknown", "message type " & type)
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Program.Log(m_Spid, "session error", ex.ToString())
        Finally
            m_Sql.Close()
            m_Client.Close()
        End Try
    End Sub

    ' ---------------------------------------------------------------- packets

    Private Function Read_Exact(n As Integer) As Byte()
        Dim buf(n - 1) As Byte
        Dim got As Integer = 0
        While got < n
            Dim r As Integer = m_Stream.Read(buf, got, n - got)
            If r <= 0 Then Return Nothing
            got += r
        End While
        Return buf
    End Function

    Private Function Read_Message(ByRef type As Byte) As Byte()
        Dim ms As New MemoryStream
        Do
            Dim h As Byte() = Read_Exact(8)
            If h Is Nothing Then Return Nothing
            type = h(0)
            ' RESETCONNECTION / RESETCONNECTIONSKIPTRAN: a pooled connection taken again
            If ms.Length = 0 AndAlso (h(1) And &H18) <> 0 Then m_Sql.Reset_Connection()
            Dim len As Integer = (CInt(h(2)) << 8) Or h(3)
            Dim body As Byte() = Read_Exact(len - 8)
            If body Is Nothing Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (h(1) And 1) = 1 Then Exit Do
        Loop
        Return ms.ToArray()
    End Function

    Private Sub Send(w As BinaryWriter)
        Dim data As Byte() = CType(w.BaseStream, MemoryStream).ToArray()
        Dim max As Integer = m_PacketSize - 8
        Dim pos As Integer = 0
        Dim id As Byte = 1
        Do
            Dim n As Integer = Math.Min(max, data.Length - pos)
            Dim last As Boolean = pos + n >= data.Length
            Dim pkt(n + 7) As Byte
            pkt(0) = 4
            pkt(1) = If(last, CByte(1), CByte(0))
            pkt(2) = CByte(((n + 8) >> 8) And &HFF)
            pkt(3) = CByte((n + 8) And &HFF)
            pkt(4) = CByte((m_Spid >> 8) And &HFF)
            pkt(5) = CByte(m_Spid And &HFF)
            pkt(6) = id
            Array.Copy(data, pos, pkt, 8, n)
            m_Stream.Write(pkt, 0, pkt.Length)
            pos += n
            id = CByte((id + 1) And &HFF)
            If last Then Exit Do
        Loop
        m_Stream.Flush()
    End Sub

    ' ---------------------------------------------------------------- pre-login and login

    Private Sub Handle_PreLogin(payload As Byte())
        ' VERSION, ENCRYPTION = not supported, INSTOPT = 0, MARS = 0
        Dim opts As New List(Of KeyValuePair(Of Byte, Byte()))
        opts.Add(New KeyValuePair(Of Byte, Byte())(0, New Byte() {15, 0, &H7, &HD0, 0, 0}))
        opts.Add(New KeyValuePair(Of Byte, Byte())(1, New Byte() {2}))
        opts.Add(New KeyValuePair(Of Byte, Byte())(2, New Byte() {0}))
        opts.Add(New KeyValuePair(Of Byte, Byte())(4, New Byte() {0}))
        Dim w As New BinaryWriter(New MemoryStream)
        Dim offset As Integer = opts.Count * 5 + 1
        For Each o In opts
            w.Write(o.Key)
            w.Write(CByte(offset >> 8)) : w.Write(CByte(offset And &HFF))
            w.Write(CByte(o.Value.Length >> 8)) : w.Write(CByte(o.Value.Length And &HFF))
            offset += o.Value.Length
        Next
        w.Write(CByte(&HFF))
        For Each o In opts
            w.Write(o.Value)
        Next
        Send(w)
    End Sub

    Private Shared Function Login_String(p As Byte(), at As Integer) As String
        Dim off As Integer = BitConverter.ToUInt16(p, at)
        Dim len As Integer = BitConverter.ToUInt16(p, at + 2)
        If len = 0 OrElse off + len * 2 > p.Length Then Return ""
        Return Encoding.Unicode.GetString(p, off, len * 2)
    End Function

    Private Sub Handle_Login(p As Byte())
        Dim requested As Integer = BitConverter.ToInt32(p, 8)
        If requested >= 512 AndAlso requested <= 32767 Then m_PacketSize = requested
        Dim user As String = Login_String(p, 40)
        Dim app As String = Login_String(p, 48)
        Dim server As String = Login_String(p, 52)
        Dim db As String = Login_String(p, 68)
        Dim sspiLen As Integer = BitConverter.ToUInt16(p, 80)
        If db.Length = 0 Then db = "master"
        ' Credentials are never checked: the password is not read, and an integrated login is
        ' accepted without any SSPI exchange. SQL Server rejects a bad login with error 18456.
        Program.Log(m_Spid, "login", "user '" & user & "'" & If(sspiLen > 0, " (integrated)", "") & ", app '" & app & "', server '" & server & "', database '" & db & "'")

        Dim w As New BinaryWriter(New MemoryStream)
        Try
            m_Sql.Login_Database(db)
        Catch ex As SqlFailure
            Write_Error(w, 4060, "Cannot open database """ & db & """ requested by the login. The login failed.")
            Write_Done(w, &HFD, 2, 0, 0)
            Send(w)
            Program.Log(m_Spid, "login", "failed: " & ex.Message)
            Return
        End Try
        Write_EnvChange_String(w, 1, m_Sql.Database, "master")
        ' The language is always reported as us_english, and the language field of the login
        ' record is not read. SQL Server applies the language the login asks for.
        Write_EnvChange_String(w, 2, "us_english", "")
        ' collation
        w.Write(CByte(&HE3)) : w.Write(CUShort(3 + Collation.Length)) : w.Write(CByte(7))
        w.Write(CByte(Collation.Length)) : w.Write(Collation) : w.Write(CByte(0))
        ' LOGINACK
        Dim prog As String = "Microsoft SQL Server"
        w.Write(CByte(&HAD)) : w.Write(CUShort(1 + 4 + 1 + prog.Length * 2 + 4))
        w.Write(CByte(1))
        w.Write(New Byte() {&H74, 0, 0, &H4})
        Write_BVarChar(w, prog)
        w.Write(New Byte() {15, 0, 7, &HD0})
        Write_EnvChange_String(w, 4, m_PacketSize.ToString(), "4096")
        Write_Done(w, &HFD, 0, 0, 0)
        Send(w)
    End Sub

    ' ---------------------------------------------------------------- requests

    Private Shared Function Skip_AllHeaders(p As Byte()) As Integer
        If p.Length < 4 Then Return 0
        Dim total As Integer = BitConverter.ToInt32(p, 0)
        ' ALL_HEADERS is present from TDS 7.2 on; its length covers itself.
        If total >= 4 AndAlso total <= p.Length AndAlso total < 64 Then Return total
        Return 0
    End Function

    Private Sub Handle_Batch(p As Byte())
        Dim start As Integer = Skip_AllHeaders(p)
        Dim text As String = Encoding.Unicode.GetString(p, start, p.Length - start)
        Dim w As New BinaryWriter(New MemoryStream)
        Dim outs As New List(Of Outcome)
        Dim failure As Exception = Nothing
        Dim dbBefore As String = m_Sql.Database
        Try
            m_Sql.Execute_Batch(text, Nothing, outs, "batch")
        Catch ex As Exception
            failure = ex
        End Try
        If Not String.Equals(dbBefore, m_Sql.Database, StringComparison.OrdinalIgnoreCase) Then Write_EnvChange_String(w, 1, m_Sql.Database, dbBefore)
        Write_Outcomes(w, outs, &HFD, failure Is Nothing)
        If failure IsNot Nothing Then
            Write_Failure(w, failure)
            Write_Done(w, &HFD, 2, 0, 0)
        End If
        Send(w)
    End Sub

    Private Sub Write_Failure(w As BinaryWriter, failure As Exception)
        Dim num As Integer = 50000
        If TypeOf failure Is SqlFailure Then num = CType(failure, SqlFailure).Number
        Write_Error(w, num, failure.Message)
    End Sub

    ''' <summary>Writes result sets and done tokens; the last one is final when pFinal.</summary>
    Private Sub Write_Outcomes(w As BinaryWriter, outs As List(Of Outcome), doneToken As Byte, pFinal As Boolean)
        If outs.Count = 0 AndAlso pFinal AndAlso doneToken = &HFD Then
            Write_Done(w, &HFD, 0, 0, 0)
            Return
        End If
        For i As Integer = 0 To outs.Count - 1
            Dim o As Outcome = outs(i)
            Dim cmd As Integer = 0
            If o.Result IsNot Nothing Then
                Write_ColMetadata(w, o.Result.Columns)
                If o.Result.BrowseInfo Then Write_Browse_Info(w, o.Result.Columns)
                For Each row As Object() In o.Result.Rows
                    w.Write(CByte(&HD1))
                    For c As Integer = 0 To o.Result.Columns.Count - 1
                        Write_Value(w, o.Result.Columns(c), row(c))
                    Next
                Next
                cmd = &HC1
            End If
            Dim status As Integer = 0
            If o.RowCount >= 0 Then status = status Or &H10
            If i < outs.Count - 1 OrElse Not pFinal OrElse doneToken <> &HFD Then status = status Or 1
            Write_Done(w, doneToken, status, cmd, Math.Max(0, o.RowCount))
        Next
    End Sub

    Private Sub Handle_Rpc(p As Byte())
        Dim r As New BinaryReader(New MemoryStream(p))
        r.BaseStream.Position = Skip_AllHeaders(p)
        Dim w As New BinaryWriter(New MemoryStream)
        Do While r.BaseStream.Position < p.Length
            Dim nameLen As Integer = r.ReadUInt16()
            Dim procName As String
            If nameLen = &HFFFF Then
                Dim procId As Integer = r.ReadUInt16()
                procName = Proc_Name(procId)
            Else
                procName = Encoding.Unicode.GetString(r.ReadBytes(nameLen * 2))
            End If
            r.ReadUInt16() ' option flags
            Dim pars As New List(Of RpcParam)
            Do While r.BaseStream.Position < p.Length
                Dim b As Byte = p(CInt(r.BaseStream.Position))
                If b = &H80 OrElse b = &HFF Then
                    r.ReadByte()
                    Exit Do
                End If
                Dim prm As New RpcParam
                prm.Name = Read_BVarChar(r)
                Dim status As Byte = r.ReadByte()
                prm.IsOutput = (status And 1) = 1
                Dim ti As TypeInfo = Read_TypeInfo(r, False)
                prm.Type = ti.Column
                prm.Value = Read_Value(r, ti)
                pars.Add(prm)
            Loop
            Dim last As Boolean = r.BaseStream.Position >= p.Length
            Dim outs As New List(Of Outcome)
            Dim failure As Exception = Nothing
            Dim dbBefore As String = m_Sql.Database
            Dim returnStatus As Integer = 0
            Try
                returnStatus = m_Sql.Execute_Rpc(procName, pars, outs)
            Catch ex As Exception
                failure = ex
            End Try
            If Not String.Equals(dbBefore, m_Sql.Database, StringComparison.OrdinalIgnoreCase) Then Write_EnvChange_String(w, 1, m_Sql.Database, dbBefore)
            Write_Outcomes(w, outs, &HFF, False)
            If failure IsNot Nothing Then
                Write_Failure(w, failure)
                Write_Done(w, &HFE, 2 Or If(last, 0, 1), 0, 0)
            Else
                w.Write(CByte(&H79)) : w.Write(returnStatus)
                Dim ordinal As Integer = 0
                For Each prm In pars
                    If prm.IsOutput Then Write_ReturnValue(w, ordinal, prm)
                    ordinal += 1
                Next
                Write_Done(w, &HFE, If(last, 0, 1), &HE0, 0)
            End If
        Loop
        Send(w)
    End Sub

    Private Shared Function Proc_Name(id As Integer) As String
        Select Case id
            Case 1 : Return "sp_cursor"
            Case 10 : Return "sp_executesql"
            Case 11 : Return "sp_prepare"
            Case 12 : Return "sp_execute"
            Case 13 : Return "sp_prepexec"
            Case 15 : Return "sp_unprepare"
            ' The other procedure ids that SQL Server defines, most of the cursor procedures among
            ' them, get a made-up name here instead of being mapped to their system procedure.
            Case Else : Return "sp_proc" & id
        End Select
    End Function

    Private Sub Handle_Transaction(p As Byte())
        Dim r As New BinaryReader(New MemoryStream(p))
        r.BaseStream.Position = Skip_AllHeaders(p)
        Dim req As Integer = r.ReadUInt16()
        Dim w As New BinaryWriter(New MemoryStream)
        Try
            Select Case req
                Case 5 ' begin
                    m_Sql.Begin_Transaction("TM begin")
                    w.Write(CByte(&HE3)) : w.Write(CUShort(1 + 1 + 8 + 1)) : w.Write(CByte(8))
                    w.Write(CByte(8)) : w.Write(CLng(m_Spid) * 1000 + m_Sql.TransactionNumber) : w.Write(CByte(0))
                Case 7, 8 ' commit, rollback
                    If req = 7 Then m_Sql.Commit_Transaction("TM commit") Else m_Sql.Rollback_Transaction("TM rollback")
                    w.Write(CByte(&HE3)) : w.Write(CUShort(1 + 1 + 1 + 8)) : w.Write(CByte(If(req = 7, 9, 10)))
                    w.Write(CByte(0)) : w.Write(CByte(8)) : w.Write(CLng(m_Spid) * 1000 + m_Sql.TransactionNumber)
                ' Other transaction manager requests, such as a savepoint or a DTC request, get a
                ' plain DONE and change nothing. SQL Server acts on them.
                Case Else
                    Program.Log(m_Spid, "transaction", "request " & req & " answered as done")
            End Select
            Write_Done(w, &HFD, 0, 0, 0)
        Catch ex As Exception
            Write_Failure(w, ex)
            Write_Done(w, &HFD, 2, 0, 0)
        End Try
        Send(w)
    End Sub

    Private Sub Handle_BulkLoad(p As Byte())
        Dim r As New BinaryReader(New MemoryStream(p))
        Dim cols As New List(Of TypeInfo)
        Dim rows As New List(Of Object())
        Dim w As New BinaryWriter(New MemoryStream)
        Try
            Do While r.BaseStream.Position < p.Length
                Dim tok As Byte = r.ReadByte()
                Select Case tok
                    Case &H81
                        Dim n As Integer = r.ReadUInt16()
                        For i As Integer = 1 To n
                            r.ReadUInt32() ' user type
                            Dim flags As Integer = r.ReadUInt16()
                            Dim ti As TypeInfo = Read_TypeInfo(r, True)
                            ti.Column.Name = Read_BVarChar(r)
                            cols.Add(ti)
                        Next
                    Case &HD1
                        Dim row(cols.Count - 1) As Object
                        For i As Integer = 0 To cols.Count - 1
                            row(i) = Read_Value(r, cols(i))
                        Next
                        rows.Add(row)
                    Case &HFD
                        r.ReadBytes(12)
                    Case Else
                        Throw New SqlFailure("Unexpected token " & tok & " in bulk load data.")
                End Select
            Loop
            Dim count As Integer = m_Sql.Bulk_Insert(cols.Select(Function(c) c.Column).ToList(), rows)
            Write_Done(w, &HFD, &H10, 0, count)
        Catch ex As Exception
            Program.Log(m_Spid, "bulk load", "error: " & ex.Message)
            Write_Failure(w, ex)
            Write_Done(w, &HFD, 2, 0, 0)
        End Try
        Send(w)
    End Sub

    ' ---------------------------------------------------------------- tokens

    Private Shared Sub Write_BVarChar(w As BinaryWriter, s As String)
        If s Is Nothing Then s = ""
        w.Write(CByte(s.Length))
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Shared Function Read_BVarChar(r As BinaryReader) As String
        Dim n As Integer = r.ReadByte()
        Return Encoding.Unicode.GetString(r.ReadBytes(n * 2))
    End Function

    Private Shared Sub Write_EnvChange_String(w As BinaryWriter, type As Byte, newValue As String, oldValue As String)
        w.Write(CByte(&HE3))
        w.Write(CUShort(1 + 1 + newValue.Length * 2 + 1 + oldValue.Length * 2))
        w.Write(type)
        Write_BVarChar(w, newValue)
        Write_BVarChar(w, oldValue)
    End Sub

    Private Shared Sub Write_Done(w As BinaryWriter, token As Byte, status As Integer, curCmd As Integer, count As Long)
        w.Write(token)
        w.Write(CUShort(status))
        w.Write(CUShort(curCmd))
        w.Write(count)
    End Sub

    Private Sub Write_Error(w As BinaryWriter, number As Integer, msg As String)
        If msg.Length > 4000 Then msg = msg.Substring(0, 4000)
        Dim server As String = "STANDIN"
        w.Write(CByte(&HAA))
        w.Write(CUShort(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + server.Length * 2 + 1 + 4))
        w.Write(number)
        w.Write(CByte(1))
        w.Write(CByte(16))
        w.Write(CUShort(msg.Length))
        w.Write(Encoding.Unicode.GetBytes(msg))
        Write_BVarChar(w, server)
        Write_BVarChar(w, "")
        w.Write(1)
    End Sub

    Private Shared Sub Write_ColMetadata(w As BinaryWriter, cols As List(Of ColumnInfo))
        w.Write(CByte(&H81))
        w.Write(CUShort(cols.Count))
        For Each c As ColumnInfo In cols
            w.Write(CUInt(0))
            w.Write(CUShort(If(c.IsIdentity, &H10, 0) Or If(c.NotNull, &H8, &H9)))
            Write_TypeInfo(w, c)
            Write_BVarChar(w, c.Name)
        Next
    End Sub

    ''' <summary>TABNAME and COLINFO tokens: which table and column each result column comes from, and the keys.</summary>
    Private Shared Sub Write_Browse_Info(w As BinaryWriter, cols As List(Of ColumnInfo))
        Dim tables As New List(Of String)
        For Each c In cols
            If c.BaseTable IsNot Nothing AndAlso Not tables.Contains(c.BaseTable, StringComparer.OrdinalIgnoreCase) Then tables.Add(c.BaseTable)
        Next
        Dim tn As New BinaryWriter(New MemoryStream)
        For Each t In tables
            tn.Write(CByte(2))
            tn.Write(CUShort(3)) : tn.Write(Encoding.Unicode.GetBytes("dbo"))
            tn.Write(CUShort(t.Length)) : tn.Write(Encoding.Unicode.GetBytes(t))
        Next
        Dim tnb As Byte() = CType(tn.BaseStream, MemoryStream).ToArray()
        w.Write(CByte(&HA4)) : w.Write(CUShort(tnb.Length)) : w.Write(tnb)
        Dim ci As New BinaryWriter(New MemoryStream)
        For k As Integer = 0 To cols.Count - 1
            Dim c As ColumnInfo = cols(k)
            Dim tableNum As Integer = If(c.BaseTable Is Nothing, 0, tables.FindIndex(Function(x) String.Equals(x, c.BaseTable, StringComparison.OrdinalIgnoreCase)) + 1)
            Dim different As Boolean = c.BaseColumn IsNot Nothing AndAlso Not String.Equals(c.BaseColumn, c.Name, StringComparison.Ordinal)
            Dim status As Integer = If(tableNum = 0, &H4, 0) Or If(c.IsKey, &H8, 0) Or If(different, &H20, 0)
            ci.Write(CByte(k + 1)) : ci.Write(CByte(tableNum)) : ci.Write(CByte(status))
            If different Then Write_BVarChar(ci, c.BaseColumn)
        Next
        Dim cib As Byte() = CType(ci.BaseStream, MemoryStream).ToArray()
        w.Write(CByte(&HA5)) : w.Write(CUShort(cib.Length)) : w.Write(cib)
    End Sub

    Private Sub Write_ReturnValue(w As BinaryWriter, ordinal As Integer, prm As RpcParam)
        w.Write(CByte(&HAC))
        w.Write(CUShort(ordinal))
        Write_BVarChar(w, prm.Name)
        w.Write(CByte(1))
        w.Write(CUInt(0))
        w.Write(CUShort(&H9))
        Write_TypeInfo(w, prm.Type)
        Write_Value(w, prm.Type, prm.Value)
    End Sub

    Private Shared Sub Write_TypeInfo(w As BinaryWriter, c As ColumnInfo)
        Select Case c.SqlType
            Case "tinyint" : w.Write(CByte(&H26)) : w.Write(CByte(1))
            Case "smallint" : w.Write(CByte(&H26)) : w.Write(CByte(2))
            Case "int" : w.Write(CByte(&H26)) : w.Write(CByte(4))
            Case "bigint" : w.Write(CByte(&H26)) : w.Write(CByte(8))
            Case "bit" : w.Write(CByte(&H68)) : w.Write(CByte(1))
            ' Decimal always goes out with length 17, whatever the precision. SQL Server sends 5,
            ' 9, 13 or 17 bytes according to the precision.
            Case "decimal" : w.Write(CByte(&H6A)) : w.Write(CByte(17)) : w.Write(c.Precision) : w.Write(c.Scale)
            Case "float" : w.Write(CByte(&H6D)) : w.Write(CByte(8))
            Case "real" : w.Write(CByte(&H6D)) : w.Write(CByte(4))
            Case "datetime" : w.Write(CByte(&H6F)) : w.Write(CByte(8))
            Case "date" : w.Write(CByte(&H28))
            Case "uniqueidentifier" : w.Write(CByte(&H24)) : w.Write(CByte(16))
            Case "varbinary" : w.Write(CByte(&HA5)) : w.Write(CUShort(&HFFFF))
            ' A key column is never nvarchar(max) in SQL Server (SqlCommandBuilder passes over long columns).
            Case Else : w.Write(CByte(&HE7)) : w.Write(If(c.IsKey, CUShort(8000), CUShort(&HFFFF))) : w.Write(Collation)
        End Select
    End Sub

    Private Shared ReadOnly Base1900 As New DateTime(1900, 1, 1)

    Private Shared Sub Write_Value(w As BinaryWriter, c As ColumnInfo, v As Object)
        Dim isNull As Boolean = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case c.SqlType
            Case "tinyint", "smallint", "int", "bigint"
                If isNull Then w.Write(CByte(0)) : Return
                Dim l As Long = Values.To_Long(v)
                Select Case c.SqlType
                    Case "tinyint" : w.Write(CByte(1)) : w.Write(CByte(l And &HFF))
                    Case "smallint" : w.Write(CByte(2)) : w.Write(CShort(l))
                    Case "int" : w.Write(CByte(4)) : w.Write(CInt(l))
                    Case Else : w.Write(CByte(8)) : w.Write(l)
                End Select
            Case "bit"
                If isNull Then w.Write(CByte(0)) : Return
                w.Write(CByte(1)) : w.Write(If(Values.To_Bool(v), CByte(1), CByte(0)))
            Case "decimal"
                If isNull Then w.Write(CByte(0)) : Return
                Dim d As Decimal = Math.Round(Values.To_Decimal(v), c.Scale, MidpointRounding.AwayFromZero)
                Dim scaled As Decimal = Decimal.Truncate(d * CDec(Math.Pow(10, c.Scale)))
                Dim bits As Integer() = Decimal.GetBits(Math.Abs(scaled))
                w.Write(CByte(17))
                w.Write(If(scaled < 0, CByte(0), CByte(1)))
                w.Write(bits(0)) : w.Write(bits(1)) : w.Write(bits(2)) : w.Write(0)
            Case "float"
                If isNull Then w.Write(CByte(0)) : Return
                w.Write(CByte(8)) : w.Write(Values.To_Double(v))
            Case "real"
                If isNull Then w.Write(CByte(0)) : Return
                w.Write(CByte(4)) : w.Write(CSng(Values.To_Double(v)))
            Case "datetime"
                If isNull Then w.Write(CByte(0)) : Return
                Dim dt As DateTime = Values.To_Date(v)
                Dim days As Integer = CInt(Math.Floor((dt.Date - Base1900).TotalDays))
                Dim ticks As Long = CLng(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3))
                If ticks >= 25920000 Then ticks = 25919999
                w.Write(CByte(8)) : w.Write(days) : w.Write(CUInt(ticks))
            Case "date"
                If isNull Then w.Write(CByte(0)) : Return
                Dim days As Integer = CInt((Values.To_Date(v).Date - DateTime.MinValue).TotalDays)
                w.Write(CByte(3)) : w.Write(CByte(days And &HFF)) : w.Write(CByte((days >> 8) And &HFF)) : w.Write(CByte((days >> 16) And &HFF))
            Case "uniqueidentifier"
                If isNull Then w.Write(CByte(0)) : Return
                w.Write(CByte(16)) : w.Write(Values.To_Guid(v).ToByteArray())
            Case "varbinary"
                If isNull Then w.Write(ULong.MaxValue) : Return
                Write_Plp(w, Values.To_Bytes(v))
            Case Else
                If c.IsKey Then
                    If isNull Then w.Write(CUShort(&HFFFF)) : Return
                    Dim text As Byte() = Encoding.Unicode.GetBytes(Values.To_Text(v))
                    w.Write(CUShort(text.Length)) : w.Write(text)
                    Return
                End If
                If isNull Then w.Write(ULong.MaxValue) : Return
                Write_Plp(w, Encoding.Unicode.GetBytes(Values.To_Text(v)))
        End Select
    End Sub

    Private Shared Sub Write_Plp(w As BinaryWriter, data As Byte())
        w.Write(CULng(data.Length))
        If data.Length > 0 Then
            w.Write(CUInt(data.Length))
            w.Write(data)
        End If
        w.Write(CUInt(0))
    End Sub

    ' ---------------------------------------------------------------- reading types and values

    Public Class TypeInfo
        Public TdsType As Byte
        Public MaxLen As Integer
        Public Plp As Boolean
        Public Column As New ColumnInfo
        Public IsText As Boolean
    End Class

    Private Shared Function Read_TypeInfo(r As BinaryReader, inMetadata As Boolean) As TypeInfo
        Dim ti As New TypeInfo
        ti.TdsType = r.ReadByte()
        Dim c As ColumnInfo = ti.Column
        Select Case ti.TdsType
            Case &H30 : ti.MaxLen = 1 : c.SqlType = "tinyint"
            Case &H32 : ti.MaxLen = 1 : c.SqlType = "bit"
            Case &H34 : ti.MaxLen = 2 : c.SqlType = "smallint"
            Case &H38 : ti.MaxLen = 4 : c.SqlType = "int"
            Case &H7F : ti.MaxLen = 8 : c.SqlType = "bigint"
            Case &H3A : ti.MaxLen = 4 : c.SqlType = "datetime"
            Case &H3D : ti.MaxLen = 8 : c.SqlType = "datetime"
            Case &H3B : ti.MaxLen = 4 : c.SqlType = "real"
            Case &H3E : ti.MaxLen = 8 : c.SqlType = "float"
            Case &H3C : ti.MaxLen = 8 : c.SqlType = "decimal" : c.Precision = 19 : c.Scale = 4
            Case &H7A : ti.MaxLen = 4 : c.SqlType = "decimal" : c.Precision = 10 : c.Scale = 4
            Case &H1F : ti.MaxLen = 0
            Case &H26
                ti.MaxLen = r.ReadByte()
                c.SqlType = If(ti.MaxLen = 1, "tinyint", If(ti.MaxLen = 2, "smallint", If(ti.MaxLen = 4, "int", "bigint")))
            Case &H68 : ti.MaxLen = r.ReadByte() : c.SqlType = "bit"
            Case &H6D : ti.MaxLen = r.ReadByte() : c.SqlType = If(ti.MaxLen = 4, "real", "float")
            Case &H6E : ti.MaxLen = r.ReadByte() : c.SqlType = "decimal" : c.Precision = 19 : c.Scale = 4
            Case &H6F : ti.MaxLen = r.ReadByte() : c.SqlType = "datetime"
            Case &H24 : ti.MaxLen = r.ReadByte() : c.SqlType = "uniqueidentifier"
            Case &H6A, &H6C, &H37, &H3F
                ti.MaxLen = r.ReadByte() : c.Precision = r.ReadByte() : c.Scale = r.ReadByte() : c.SqlType = "decimal"
            Case &H28 : c.SqlType = "date"
            Case &H29, &H2A, &H2B : c.Scale = r.ReadByte() : c.SqlType = If(ti.TdsType = &H29, "nvarchar", "datetime")
            Case &H2F, &H27, &H2D, &H25
                ti.MaxLen = r.ReadByte() : c.SqlType = If(ti.TdsType = &H2F OrElse ti.TdsType = &H27, "nvarchar", "varbinary")
            Case &HA5, &HAD
                ti.MaxLen = r.ReadUInt16() : ti.Plp = ti.MaxLen = &HFFFF : c.SqlType = "varbinary"
            Case &HA7, &HAF, &HE7, &HEF
                ti.MaxLen = r.ReadUInt16() : ti.Plp = ti.MaxLen = &HFFFF : c.SqlType = "nvarchar"
                r.ReadBytes(5)
            Case &H22, &H23, &H63
                ti.MaxLen = r.ReadInt32() : ti.IsText = inMetadata
                c.SqlType = If(ti.TdsType = &H22, "varbinary", "nvarchar")
                If ti.TdsType <> &H22 Then r.ReadBytes(5)
                If inMetadata Then
                    Dim parts As Integer = r.ReadByte()
                    For i As Integer = 1 To parts
                        r.ReadBytes(r.ReadUInt16() * 2)
                    Next
                End If
            Case &HF1
                ti.Plp = True : c.SqlType = "nvarchar"
                If r.ReadByte() = 1 Then
                    Read_BVarChar(r) : Read_BVarChar(r) : r.ReadBytes(r.ReadUInt16() * 2)
                End If
            ' Any type not listed, such as sql_variant, a table-valued parameter or a CLR user
            ' type, fails the whole request here. SQL Server accepts these.
            Case Else
                Throw New SqlFailure("The stand-in does not read TDS type 0x" & Hex(ti.TdsType) & ".")
        End Select
        Return ti
    End Function

    Private Shared Function Read_Plp(r As BinaryReader) As Byte()
        Dim total As ULong = r.ReadUInt64()
        If total = ULong.MaxValue Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim n As UInteger = r.ReadUInt32()
            If n = 0 Then Exit Do
            Dim b As Byte() = r.ReadBytes(CInt(n))
            ms.Write(b, 0, b.Length)
        Loop
        Return ms.ToArray()
    End Function

    Private Shared Function Read_Value(r As BinaryReader, ti As TypeInfo) As Object
        Dim t As Byte = ti.TdsType
        Dim len As Integer
        Dim data As Byte()
        ' fixed-length types carry no length
        Select Case t
            Case &H30, &H32, &H34, &H38, &H7F, &H3A, &H3D, &H3B, &H3E, &H3C, &H7A
                len = ti.MaxLen
            Case &H1F
                Return DBNull.Value
            Case &H22, &H23, &H63
                If Not ti.IsText Then
                    len = r.ReadInt32()
                    If len = -1 Then Return DBNull.Value
                    Return Decode_Bytes(t, r.ReadBytes(len), ti)
                End If
                Dim ptrLen As Integer = r.ReadByte()
                If ptrLen = 0 Then Return DBNull.Value
                r.ReadBytes(ptrLen + 8)
                len = r.ReadInt32()
            Case &HA5, &HAD, &HA7, &HAF, &HE7, &HEF, &HF1
                If ti.Plp Then
                    data = Read_Plp(r)
                    If data Is Nothing Then Return DBNull.Value
                    Return Decode_Bytes(t, data, ti)
                End If
                len = r.ReadUInt16()
                If len = &HFFFF Then Return DBNull.Value
                Return Decode_Bytes(t, r.ReadBytes(len), ti)
            Case Else
                len = r.ReadByte()
                If len = 0 AndAlso t <> &H2F AndAlso t <> &H27 AndAlso t <> &H2D AndAlso t <> &H25 Then Return DBNull.Value
        End Select
        data = r.ReadBytes(len)
        Select Case t
            Case &H30 : Return data(0)
            Case &H32, &H68 : Return data(0) <> 0
            Case &H34 : Return BitConverter.ToInt16(data, 0)
            Case &H38 : Return BitConverter.ToInt32(data, 0)
            Case &H7F : Return BitConverter.ToInt64(data, 0)
            Case &H26
                Select Case len
                    Case 1 : Return data(0)
                    Case 2 : Return BitConverter.ToInt16(data, 0)
                    Case 4 : Return BitConverter.ToInt32(data, 0)
                    Case Else : Return BitConverter.ToInt64(data, 0)
                End Select
            Case &H3B : Return CDbl(BitConverter.ToSingle(data, 0))
            Case &H3E : Return BitConverter.ToDouble(data, 0)
            Case &H6D : Return If(len = 4, CDbl(BitConverter.ToSingle(data, 0)), BitConverter.ToDouble(data, 0))
            Case &H3C, &H7A, &H6E
                If len = 4 Then Return CDec(BitConverter.ToInt32(data, 0)) / 10000D
                Dim v As Long = (CLng(BitConverter.ToInt32(data, 0)) << 32) Or BitConverter.ToUInt32(data, 4)
                Return CDec(v) / 10000D
            Case &H3A, &H3D, &H6F
                If len = 4 Then Return Base1900.AddDays(BitConverter.ToUInt16(data, 0)).AddMinutes(BitConverter.ToUInt16(data, 2))
                Return Base1900.AddDays(BitConverter.ToInt32(data, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(data, 4) / 0.3))
            Case &H24 : Return New Guid(data)
            Case &H6A, &H6C, &H37, &H3F
                Dim lo As Integer = If(len > 4, BitConverter.ToInt32(data, 1), 0)
                Dim mid As Integer = If(len > 8, BitConverter.ToInt32(data, 5), 0)
                Dim hi As Integer = If(len > 12, BitConverter.ToInt32(data, 9), 0)
                Return New Decimal(lo, mid, hi, data(0) = 0, ti.Column.Scale)
            Case &H28 : Return DateTime.MinValue.AddDays(data(0) Or (CInt(data(1)) << 8) Or (CInt(data(2)) << 16))
            Case &H29, &H2A, &H2B
                Dim tlen As Integer = If(ti.Column.Scale <= 2, 3, If(ti.Column.Scale <= 4, 4, 5))
                Dim units As Long = 0
                For i As Integer = tlen - 1 To 0 Step -1
                    units = (units << 8) Or data(i)
                Next
                Dim time As TimeSpan = TimeSpan.FromTicks(units * CLng(Math.Pow(10, 7 - ti.Column.Scale)))
                If t = &H29 Then Return time.ToString()
                Dim days As Integer = data(tlen) Or (CInt(data(tlen + 1)) << 8) Or (CInt(data(tlen + 2)) << 16)
                Dim d As DateTime = DateTime.MinValue.AddDays(days).Add(time)
                If t = &H2B Then d = d.AddMinutes(BitConverter.ToInt16(data, tlen + 3))
                Return d
            Case Else
                Return Decode_Bytes(t, data, ti)
        End Select
    End Function

    Private Shared Function Decode_Bytes(t As Byte, data As Byte(), ti As TypeInfo) As Object
        Select Case t
            Case &HE7, &HEF, &H63, &HF1 : Return Encoding.Unicode.GetString(data)
            Case &HA7, &HAF, &H23, &H2F, &H27 : Return Ansi.GetString(data)
            Case Else : Return data
        End Select
    End Function

End Class
