' Stand-in for the fleet sync server that 006's FleetClient (ClientRequest.Send_Request) posts to at
' the user setting SyncServerUrl. It takes the multipart upload, decrypts it with key 3 (SSEncrypt),
' unzips it, checks the userlogin.txt user against a users file, keeps the uploaded table rows and
' attachments in memory, and answers with a short text when the login is refused, or else with a zip
' encrypted with key 4 holding the rows and attachments that other users uploaded since this user's
' last sync (all of them on forcesetup or forcejobs), an empty zip when there are none.
'
' Usage: mono SyncServer.exe <port> <usersFile>   (users file: one "name<TAB>password" a line)
' Binds 127.0.0.1 only; every request is logged on standard output.
Imports System.Net
Imports ICSharpCode.SharpZipLib.Zip
Imports FleetClient
Imports SSEncrypt

Public Module Program

    ''' <summary>A kept row or attachment: who sent it and when (a running number).</summary>
    Private Class Item
        Public Seq As Integer
        Public User As String
        Public Table As String
        Public IdField As String
        Public Columns As String()
        Public Values As String()
        Public Contents As Byte()
    End Class

    Private ReadOnly m_Rows As New Dictionary(Of String, Item)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly m_Attachments As New Dictionary(Of String, Item)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly m_LastSeq As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    Private m_Seq As Integer = 0
    Private m_UsersFile As String
    Private ReadOnly m_RecordDelim As String = New String(UploadedFile.RecordDelimiter)
    Private ReadOnly m_FieldDelim As String = New String(UploadedFile.FieldDelimiter)

    Public Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SyncServer.exe <port> <usersFile>")
            Return 2
        End If
        m_UsersFile = Path.GetFullPath(args(1))
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & Integer.Parse(args(0)) & "/")
        listener.Start()
        Log("listening on " & args(0))
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                Handle(ctx)
                ctx.Response.Close()
            Catch ex As Exception
                Log("error: " & ex.ToString())
                Try
                    ctx.Response.StatusCode = 500
                    ctx.Response.Close()
                Catch
                End Try
            End Try
        Loop
    End Function

    Private Sub Log(pText As String)
        Console.WriteLine(Date.Now.ToString("s") & " " & pText)
    End Sub

    Private Sub Handle(ctx As HttpListenerContext)
        If ctx.Request.HttpMethod <> "POST" Then Return ' a GET answers empty (start-up check)
        Dim body As Byte()
        Using ms As New MemoryStream()
            ctx.Request.InputStream.CopyTo(ms)
            body = ms.ToArray()
        End Using
        Dim files As UploadedFiles = Read_Upload(Get_Part(body, ctx.Request.ContentType))
        Dim reply As Byte() = New Byte() {}
        SyncLock m_Rows
            If files.UserInfo Is Nothing OrElse Not Login_Ok(files.UserInfo) Then
                reply = Encoding.ASCII.GetBytes("BADLOGIN")
                Log("refused login " & If(files.UserInfo Is Nothing, "(none)", files.UserInfo.UserName))
            Else
                Dim user As String = files.UserInfo.UserName
                Dim force As Boolean = files.UserInfo.ForceSetup <> 0 OrElse files.UserInfo.ForceJobs <> 0
                Dim since As Integer = If(force OrElse Not m_LastSeq.ContainsKey(user), 0, m_LastSeq(user))
                Dim kept As Integer = Keep(files, user)
                reply = Build_Reply(user, since)
                m_LastSeq(user) = m_Seq
                Log("sync " & user & ": kept " & kept & ", sent " & reply.Length & " bytes")
            End If
        End SyncLock
        ctx.Response.ContentLength64 = reply.Length
        ctx.Response.OutputStream.Write(reply, 0, reply.Length)
    End Sub

    ''' <summary>
    ''' The body of the "uploadedfile" part: after the part headers' blank line, up to the line
    ''' break before the closing boundary. The client ends its lines with the platform's newline,
    ''' which its first boundary line shows; the body's own last byte may be a CR.
    ''' </summary>
    Private Function Get_Part(pBody As Byte(), pContentType As String) As Byte()
        Dim boundary As String = "--" & pContentType.Substring(pContentType.IndexOf("boundary=") + 9).Trim(""""c)
        Dim text As String = Encoding.GetEncoding(28591).GetString(pBody) ' one char a byte
        Dim start As Integer = text.IndexOf(boundary)
        Dim eol As String = If(text(start + boundary.Length) = vbCr, vbCrLf, vbLf)
        Dim hdrEnd As Integer = text.IndexOf(eol & eol, start) + 2 * eol.Length
        Dim partEnd As Integer = text.LastIndexOf(eol & boundary & "--")
        Dim part(partEnd - hdrEnd - 1) As Byte
        Array.Copy(pBody, hdrEnd, part, 0, part.Length)
        Return part
    End Function

    Private Function Read_Upload(pEncrypted As Byte()) As UploadedFiles
        Dim files As New UploadedFiles
        Dim zip As Byte() = (New Encryption).DecryptEx(pEncrypted, DownloadedFiles.UploadKey)
        Using zis As New ZipInputStream(New MemoryStream(zip))
            Dim entry As ZipEntry = zis.GetNextEntry()
            While entry IsNot Nothing
                Dim contents As Byte()
                Using ms As New MemoryStream()
                    zis.CopyTo(ms)
                    contents = ms.ToArray()
                End Using
                Dim f As New UploadedFile(entry.Name)
                Select Case f.FileType
                    Case UploadedFile.FileTypeEnum.LoginInfo
                        files.UserInfo = New UserLoginFile(entry.Name)
                        files.UserInfo.Contents = contents
                    Case UploadedFile.FileTypeEnum.DataTable
                        f.Contents = contents
                        files.DataTables.Add(f)
                    Case UploadedFile.FileTypeEnum.Attachment
                        f.Contents = contents
                        files.Attachments.Add(f)
                End Select
                entry = zis.GetNextEntry()
            End While
        End Using
        Return files
    End Function

    Private Function Login_Ok(pLogin As UserLoginFile) As Boolean
        For Each line As String In File.ReadAllLines(m_UsersFile)
            Dim f As String() = line.Split(ControlChars.Tab)
            If f.Length = 2 AndAlso f(0) = pLogin.UserName AndAlso f(1) = pLogin.Password Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Table files: header Action, key column, table name, the table's columns; rows in the same
    ''' order. Action D rows hold the key in field 3 and remove the kept row.
    ''' </summary>
    Private Function Keep(pFiles As UploadedFiles, pUser As String) As Integer
        Dim n As Integer = 0
        For Each f As UploadedFile In pFiles.DataTables
            Dim names As String() = f.FieldNames
            Dim table As String = names(2)
            Dim keyIdx As Integer = Array.FindIndex(names, 3, Function(c) String.Equals(c, f.IdFieldName, StringComparison.OrdinalIgnoreCase))
            For i As Integer = 1 To f.Records.Length - 1
                Dim values As String() = f.Records(i).Split(UploadedFile.FieldDelimiter)
                If values(0) = "D" Then
                    m_Rows.Remove(table & "|" & values(3))
                Else
                    m_Seq += 1
                    m_Rows(table & "|" & values(keyIdx)) = New Item With {.Seq = m_Seq, .User = pUser, .Table = table,
                        .IdField = f.IdFieldName, .Columns = names.Skip(3).ToArray(), .Values = values.Skip(3).ToArray()}
                End If
                n += 1
            Next
        Next
        For Each f As UploadedFile In pFiles.Attachments
            m_Seq += 1
            m_Attachments(f.Name) = New Item With {.Seq = m_Seq, .User = pUser, .Contents = f.Contents}
            n += 1
        Next
        Return n
    End Function

    ''' <summary>
    ''' What other users sent after pSince, as the client's DownloadedFiles reads it: one
    ''' "datatable_NNN_table.txt" a table and column list (header table name, key column, columns;
    ''' rows with two leading fields the client skips), and attachments named "CListID\file".
    ''' </summary>
    Private Function Build_Reply(pUser As String, pSince As Integer) As Byte()
        Dim rows = m_Rows.Values.Where(Function(r) r.Seq > pSince AndAlso r.User <> pUser).OrderBy(Function(r) r.Seq).ToList()
        Dim atts = m_Attachments.Where(Function(a) a.Value.Seq > pSince AndAlso a.Value.User <> pUser).ToList()
        Using ms As New MemoryStream()
            Using zos As New ZipOutputStream(ms)
                zos.NameTransform = Nothing ' keep "CListID\file" as the client splits it
                zos.IsStreamOwner = False
                Dim idx As Integer = 0
                For Each grp In rows.GroupBy(Function(r) r.Table & "|" & String.Join(m_FieldDelim, r.Columns))
                    Dim first As Item = grp.First()
                    Dim sb As New StringBuilder()
                    sb.Append(first.Table & m_FieldDelim & first.IdField & m_FieldDelim & String.Join(m_FieldDelim, first.Columns) & m_RecordDelim)
                    For Each r As Item In grp
                        sb.Append("U" & m_FieldDelim & r.IdField & m_FieldDelim & String.Join(m_FieldDelim, r.Values) & m_RecordDelim)
                    Next
                    Add_Entry(zos, "datatable_" & idx.ToString("000") & "_" & first.Table & ".txt", Encoding.UTF8.GetBytes(sb.ToString()))
                    idx += 1
                Next
                For Each a In atts
                    Add_Entry(zos, a.Key, a.Value.Contents)
                Next
            End Using
            Return (New Encryption).EncryptEx(ms.ToArray(), DownloadedFiles.DownloadKey)
        End Using
    End Function

    Private Sub Add_Entry(pZos As ZipOutputStream, pName As String, pBytes As Byte())
        pZos.PutNextEntry(New ZipEntry(pName) With {.Size = pBytes.Length, .DateTime = Date.Now})
        pZos.Write(pBytes, 0, pBytes.Length)
    End Sub

End Module
