' Gathers this client's local changes and sends them to the sync server, then applies what the
' server sends back. Send_Request is the entry point. It writes a login file and one delimited
' text file per table with changes, picks the attachments that are new or changed since they were
' last recorded, zips and encrypts it all, and posts it as a multipart body. A reply of ten bytes
' or more is unpacked by DownloadedFiles, then its tables and attachments are applied. Only after
' that does it record the attachments that were sent, clear the IsNew flags and the change log,
' and stamp the last sync time. m_SentAttachments is the state that links the gathering step to
' the step after the reply.
Imports System.CodeDom.Compiler
Imports ICSharpCode.SharpZipLib.Zip
Imports MiroRia.Data
Imports SSEncrypt
Imports SSSettings

Public Class ClientRequest
    ''' <summary>
    ''' Zero means the name and password came from the constructor; get_User_Info reads them from
    ''' tblUser only when this is above zero.
    ''' </summary>
    Private m_UserId As Integer = 0
    Private m_UserName As String = String.Empty
    Private m_UserPwd As String = String.Empty
    Private m_ForceSetup As Boolean
    Private m_ForceJobs As Boolean
    Private m_ConnectionString As String
    Private m_MdeFolder As String
    Protected m_DownloadedFiles As DownloadedFiles
    ''' <summary>
    ''' The attachments put in the upload (customer CListID and file), recorded in
    ''' offline_Attachments only once the server's reply has been applied.
    ''' </summary>
    Private m_SentAttachments As New List(Of KeyValuePair(Of String, IO.FileInfo))
    ''' <summary>
    ''' Built once from UploadedFile's delimiter characters for the login file; do_Table and
    ''' write_Table build the same strings inline, so all files share one field and record format.
    ''' </summary>
    Private m_RecordDelim As String = New String(UploadedFile.RecordDelimiter)
    Private m_FieldDelim As String = New String(UploadedFile.FieldDelimiter)
    ''' <summary>
    ''' Sent both in the Content-Type header and around the body in create_Request, so the two must
    ''' stay the same.
    ''' </summary>
    Private m_Boundary As String = "19640322------------------------19891105"
    ''' <summary>
    ''' Leaves the user name and password empty; they are looked up by id when the request is built.
    ''' </summary>
    Public Sub New(ByVal pUserId As Integer, ByVal pForceSetup As Boolean, ByVal pForceJobs As Boolean, ByVal pMdeFolder As String)
        m_UserId = pUserId
        m_ForceSetup = pForceSetup
        m_ForceJobs = pForceJobs
        m_MdeFolder = pMdeFolder
        Dim sqlBuilder As New SqlClient.SqlConnectionStringBuilder
        sqlBuilder.DataSource = My.Computer.Name & "\cylaren"
        sqlBuilder.InitialCatalog = "SSOfflineFleet"
        sqlBuilder.UserID = "sa"
        sqlBuilder.Password = "YOUR_SA_PASSWORD"
        m_ConnectionString = sqlBuilder.ConnectionString
    End Sub
    ''' <summary>
    ''' m_UserId stays 0 here, so get_User_Info sends these values as given and does no lookup.
    ''' </summary>
    Public Sub New(ByVal pUserName As String, ByVal pUserPwd As String, ByVal pForceSetup As Boolean, ByVal pForceJobs As Boolean, ByVal pMdeFolder As String)
        m_UserName = pUserName
        m_UserPwd = pUserPwd
        m_ForceSetup = pForceSetup
        m_ForceJobs = pForceJobs
        m_MdeFolder = pMdeFolder
        Dim sqlBuilder As New SqlClient.SqlConnectionStringBuilder
        sqlBuilder.DataSource = My.Computer.Name & "\cylaren"
        sqlBuilder.InitialCatalog = "SSOfflineFleet"
        sqlBuilder.UserID = "sa"
        sqlBuilder.Password = "YOUR_SA_PASSWORD"
        m_ConnectionString = sqlBuilder.ConnectionString
    End Sub
    Public Sub Send_Request()
        ' Every file added below is registered with keepFile False, so the single Delete call
        ' removes all of them, the zip included.
        Dim temp_files As New TempFileCollection(IO.Path.GetTempPath())
        Dim lstDataFiles As New List(Of String)
        Dim lstAttachments As New List(Of String)

        '// Create the userlogin file
        lstDataFiles.Add(get_User_Info(temp_files))
        '// Get all data for requester
        lstDataFiles.AddRange(get_Changed_Data(temp_files))
        ' A file listed here and recorded after a sync is not picked again later unless its size
        ' or write time changes.
        lstAttachments = get_Changed_Attachments()

        '// Zip the data and attachment files then encrypt the zip file
        Dim zipFile As String = My.MyExtensions.Get_Temp_FileName(temp_files.TempDir, "CylaRenFleet", ".zip")
        ' Registered before it is written so the Delete below also removes it.
        temp_files.AddFile(zipFile, False)
        Dim fsDataZip As IO.FileStream = IO.File.Create(zipFile)
        Dim zos As New ZipOutputStream(fsDataZip)
        ' Keeps attachment entry names as written ("CListID\file"): SharpZipLib 1.3 and later
        ' would turn the backslash into "/".
        zos.NameTransform = Nothing
        ' Data files go in first, then attachments. Entry names separate them, not their order.
        zip_Data_Tables(lstDataFiles, zos)
        zip_Attachments(lstAttachments, zos)
        ' Finish writes the zip's central directory; without it create_Request would read an
        ' incomplete archive.
        zos.Finish()
        zos.Close()
        fsDataZip.Close()

        ' The request bytes are held in memory, so the temp files can be deleted before the
        ' upload.
        Dim bytes() As Byte = create_Request(zipFile)

        temp_files.Delete()

        '// Send the request
        Dim req As New Net.WebClient
        req.Headers.Add("Content-Type", "multipart/form-data; boundary=" & m_Boundary)
        Dim addr As String
        Dim setting As New UserSettings
        ' The server address comes from the user's settings on each call, so a changed setting
        ' takes effect on the next sync.
        addr = setting.AppSetting("SyncServerUrl")
        Dim reply() As Byte = req.UploadData(addr, "POST", bytes)
        ' A reply of 1 to 9 bytes is read as an ASCII message and only logged, and none of the
        ' steps after the reply run. A 5-byte reply is logged, and a 10-byte reply is decrypted as
        ' data. An empty reply does nothing, so the same changes are gathered again on the next
        ' run.
        If reply.Length > 0 And reply.Length < 10 Then
            '// Probably a message from the server
            Try
                Dim msg As String = System.Text.ASCIIEncoding.ASCII.GetString(reply)
                EventLog.Log_This_Error("Message from the server: " & msg)
            Catch ex As Exception

            End Try
        ElseIf reply.Length > 0 Then
            '// Can process these files

            '// First load them in to memory
            m_DownloadedFiles = New DownloadedFiles(reply)

            '// Now process them
            Using db As New Database(DataObject.DATABASE_TYPE.SqlSvr2005, m_ConnectionString)
                ' Tables are applied before attachments because update_Attachment_List inserts by
                ' selecting from tblCorrespondence joined to tblCustomer, and rows that have not
                ' yet arrived would give nothing to insert.
                process_Data_Tables(db, m_DownloadedFiles)
                process_Attachments(db, m_DownloadedFiles)

                Dim AppAttachmentFolder = IO.Path.Combine(m_MdeFolder, "Attachments")
                ' Points ImagesDir at this machine's Attachments folder; rows that already hold
                ' that path are left untouched.
                Dim sql As String = "update tblSetup set ImagesDir = @dir where ImagesDir <> @dir;"
                Dim params As New List(Of KeyValuePair(Of String, Object))
                params.Add(New KeyValuePair(Of String, Object)("@dir", AppAttachmentFolder))
                db.Execute_NonQuery(sql, params)
                ' These steps run only after the reply has been applied. If processing or the
                ' upload fails, the change log, IsNew flags and attachment list are kept, so the
                ' same changes and files are gathered again next time.
                For Each sent As KeyValuePair(Of String, IO.FileInfo) In m_SentAttachments
                    ' Stores each sent file's size and write time, so get_Changed_Attachments
                    ' skips it until one of them changes.
                    Me.update_Attachment_List(db, sent.Key, sent.Value)
                Next
                set_IsNew(db)
                sql = "delete from USysChangedRecords"
                db.Execute_NonQuery(sql)
                ' Keeps tblLastSync at a single row: it is inserted on the first sync and updated
                ' after that.
                sql = "if ((select count(*) from tblLastSync) = 0) insert into tblLastSync (LastSync) values (getdate())" _
                        & " else update tblLastSync set LastSync = getdate()"
                db.Execute_NonQuery(sql)
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Writes a UTF-8 file of key/value records: uid, pwd, forcesetup and forcejobs. Each key and
    ''' value are split by the field delimiter, and records by the record delimiter, with none after
    ''' the last. The name is encrypted with EncryptEx key 1 and the password with key 2. The flags
    ''' become "1" or "0".
    ''' </summary>
    Private Function get_User_Info(ByVal pTempFiles As TempFileCollection) As String
        Dim enc As New Encryption
        If m_UserId > 0 Then
            Using db As New Database(DataObject.DATABASE_TYPE.SqlSvr2005, m_ConnectionString)
                Dim sql As String = "select UInitial, UPassword from tblUser where UserId = " & m_UserId
                Using tbl As DataTable = db.Execute_DataTable(sql)
                    ' With zero rows or more than one, the name and password stay as they were,
                    ' which for the id constructor means empty strings are sent.
                    If tbl.Rows.Count = 1 Then
                        m_UserName = tbl.Rows(0)("UInitial").ToString
                        m_UserPwd = enc.Decrypt(tbl.Rows(0)("UPassword").ToString)
                    End If
                End Using
            End Using
        End If
        Dim userinfo As String = "uid" & m_FieldDelim & enc.EncryptEx(m_UserName, 1) _
                & m_RecordDelim & "pwd" & m_FieldDelim & enc.EncryptEx(m_UserPwd, 2) _
                & m_RecordDelim & "forcesetup" & m_FieldDelim & IIf(m_ForceSetup, "1", "0") _
                & m_RecordDelim & "forcejobs" & m_FieldDelim & IIf(m_ForceJobs, "1", "0")
        Dim file_bytes() As Byte = Text.Encoding.UTF8.GetBytes(userinfo)
        Dim filename As String = My.MyExtensions.Get_Temp_FileName(pTempFiles.TempDir, "userlogin", ".txt")
        Dim fs As IO.FileStream = IO.File.Open(filename, IO.FileMode.Create)
        fs.Write(file_bytes, 0, file_bytes.Length)
        fs.Flush()
        fs.Close()
        ' The temp name begins with "userlogin", which zip_Data_Tables uses to name this entry
        ' "userlogin.txt".
        pTempFiles.AddFile(filename, False)
        Return filename
    End Function
    ''' <summary>
    ''' Reads the whole zip, encrypts it with the shared UploadKey, and frames it as one multipart
    ''' part named "uploadedfile". The part is the boundary line, two header lines, a blank line,
    ''' the bytes, a newline and the closing boundary. The three pieces are copied end to end into
    ''' one array. With a 150-byte header, a 1000-byte body and a 46-byte footer, the array is 1196
    ''' bytes, the body starts at 150 and the footer at 1150.
    ''' </summary>
    Private Function create_Request(ByVal pZipFileName As String) As Byte()
        Dim fs As IO.FileStream = IO.File.Open(pZipFileName, IO.FileMode.Open)
        ' VB declares the upper bound, so Length - 1 gives an array of exactly Length bytes.
        Dim file_bytes(CInt(fs.Length - 1)) As Byte
        fs.Read(file_bytes, 0, CInt(fs.Length))
        fs.Close()

        file_bytes = (New Encryption).EncryptEx(file_bytes, DownloadedFiles.UploadKey)

        Dim hdr As New Text.StringBuilder
        Dim ftr As New Text.StringBuilder

        hdr.AppendLine("--" & m_Boundary)
        hdr.AppendLine("Content-Disposition: form-data; name=""uploadedfile""; filename=""/uploadedfile.zip""")
        hdr.AppendLine("Content-Type: image/jpeg")
        hdr.AppendLine()

        ftr.AppendLine()
        ftr.AppendLine("--" & m_Boundary & "--")

        Dim offset As Integer = 0
        Dim header() As Byte = Text.ASCIIEncoding.ASCII.GetBytes(hdr.ToString())
        Dim footer() As Byte = Text.ASCIIEncoding.ASCII.GetBytes(ftr.ToString())
        Dim req_bytes(header.Length + file_bytes.Length + footer.Length - 1) As Byte
        Array.Copy(header, 0, req_bytes, offset, header.Length)
        offset += header.Length
        Array.Copy(file_bytes, 0, req_bytes, offset, file_bytes.Length)
        offset += file_bytes.Length
        Array.Copy(footer, 0, req_bytes, offset, footer.Length)

        Return req_bytes
    End Function
    ''' <summary>
    ''' Names each zip entry after its file. A name starting "userlogin" becomes "userlogin.txt",
    ''' one starting "attachments_" becomes "attachments_list.txt", and every other file becomes
    ''' "datatable_NNN_" plus its temp name. NNN is a three-digit counter that only table files
    ''' advance, so the first table is "datatable_000_…" and the third is "datatable_002_…". Right
    ''' keeps the last three digits, so 12 becomes "012".
    ''' </summary>
    Private Sub zip_Data_Tables(ByVal pDataFiles As List(Of String), ByVal pZos As ZipOutputStream)
        Dim idx As Integer = 0
        For Each data_file As String In pDataFiles
            Dim fs As New IO.FileStream(data_file, IO.FileMode.Open)
            Dim fileBytes(CInt(fs.Length - 1)) As Byte
            fs.Read(fileBytes, 0, CInt(fs.Length))
            fs.Close()

            Dim fi As New IO.FileInfo(data_file)
            Dim ze As ZipEntry
            If fi.Name.StartsWith("userlogin") Then
                ze = New ZipEntry("userlogin.txt")
            ElseIf fi.Name.StartsWith("attachments_") Then
                ze = New ZipEntry("attachments_list.txt")
            Else
                ze = New ZipEntry("datatable_" & Right("000" & idx.ToString, 3) & "_" & fi.Name)
                idx += 1
            End If
            ze.CompressionMethod = CompressionMethod.Deflated
            ' Size is the uncompressed length of the file being written.
            ze.Size = fileBytes.Length
            ze.DateTime = Date.Now
            pZos.PutNextEntry(ze)
            pZos.Write(fileBytes, 0, fileBytes.Length)
        Next
    End Sub
    ''' <summary>
    ''' Each item is a path relative to the Attachments folder, "CListID\file", and is used
    ''' unchanged as the entry name so the customer folder travels with the file.
    ''' </summary>
    Private Sub zip_Attachments(ByVal pAttachments As List(Of String), ByVal pZos As ZipOutputStream)
        For Each att As String In pAttachments
            Dim AppAttachmentFolder = IO.Path.Combine(m_MdeFolder, "Attachments")
            Dim fs As New IO.FileStream(System.IO.Path.Combine(AppAttachmentFolder, att), IO.FileMode.Open)

            Dim fileBytes(CInt(fs.Length - 1)) As Byte
            fs.Read(fileBytes, 0, CInt(fs.Length))
            fs.Close()

            Dim ze As New ZipEntry(att)
            ze.CompressionMethod = CompressionMethod.Deflated
            ze.Size = fileBytes.Length
            ze.DateTime = Date.Now
            pZos.PutNextEntry(ze)
            pZos.Write(fileBytes, 0, fileBytes.Length)
        Next
    End Sub

    ''' <summary>
    ''' Calls do_Table for each uploadable table in a fixed order. That order sets the datatable
    ''' index in the zip, and tables with no changes add no file, so the indexes stay consecutive.
    ''' </summary>
    Private Function get_Changed_Data(ByVal pTempFiles As TempFileCollection) As List(Of String)
        Dim lst As New List(Of String)
        Using db As New Database(DataObject.DATABASE_TYPE.SqlSvr2005, m_ConnectionString)
            '// Get the changes to each uploadable table and write them to the temp directory
            Me.do_Table("tblCustomer", "CustomerId", pTempFiles, lst)
            Me.do_Table("tblAssetUsage", "Id", pTempFiles, lst)
            Me.do_Table("tblCorrespondence", "Id", pTempFiles, lst)
            Me.do_Table("tblJobAssigns", "Id", pTempFiles, lst)
            Me.do_Table("tblJobCustomDates", "Id", pTempFiles, lst)
            Me.do_Table("tblJobItem", "Id", pTempFiles, lst)
            Me.do_Table("tblEquipment", "Id", pTempFiles, lst)
            Me.do_Table("tblJobCommission", "Id", pTempFiles, lst)
            Me.do_Table("tblAuditLog", "Id", pTempFiles, lst)
            Me.do_Table("tblCorrespondenceQASurveyQuestions", "Id", pTempFiles, lst)
            Me.do_Table("tblTimeTracking", "Id", pTempFiles, lst)
        End Using

        Return lst
    End Function
    ''' <summary>
    ''' Same table list as get_Changed_Data, cleared only after a reply has been applied.
    ''' </summary>
    Private Sub set_IsNew(ByVal pDb As Database)
        set_This_IsNew(pDb, "tblCustomer")
        set_This_IsNew(pDb, "tblAssetUsage")
        set_This_IsNew(pDb, "tblCorrespondence")
        set_This_IsNew(pDb, "tblJobAssigns")
        set_This_IsNew(pDb, "tblJobCustomDates")
        set_This_IsNew(pDb, "tblJobItem")
        set_This_IsNew(pDb, "tblEquipment")
        set_This_IsNew(pDb, "tblJobCommission")
        set_This_IsNew(pDb, "tblAuditLog")
        set_This_IsNew(pDb, "tblCorrespondenceQASurveyQuestions")
        set_This_IsNew(pDb, "tblTimeTracking")
    End Sub

    Private Sub set_This_IsNew(ByVal pDb As Database, ByVal pTableName As String)
        If My.MyExtensions.Field_Exists(pDb, pTableName, "IsNew") Then
            ' Tables without an IsNew column are skipped by the check above; the update touches
            ' only rows whose flag is not already 0.
            pDb.Execute_NonQuery("if ((select count(*) from [" & pTableName & "]) > 0) update [" & pTableName & "] set [IsNew] = 0 where [IsNew] <> 0;")
        End If
    End Sub

    ''' <summary>
    ''' Takes each tblCorrespondence row with an XFileName whose file exists at
    ''' Attachments\CListID\XFileName. It compares the file with the offline_Attachments row for
    ''' that AttachmentId. The file is included when there is no single matching row, or when its
    ''' write time differs by a whole second or more, or its size differs. A 2048-byte file recorded
    ''' as 2048 bytes with the same time is skipped; at 2050 bytes it is sent. Each included file is
    ''' also added to m_SentAttachments.
    ''' </summary>
    Private Function get_Changed_Attachments() As List(Of String)
        Dim lst As New List(Of String)
        '// Determine which attachments need to be uploaded
        Dim fldr As String = System.IO.Path.Combine(m_MdeFolder, "Attachments")

        If IO.Directory.Exists(fldr) Then
            Dim sql As New Text.StringBuilder
            sql.AppendLine("select p.ID as AttachmentId, c.CustomerId, c.CListID, p.XFileName")
            sql.AppendLine("from tblCorrespondence as p inner join tblCustomer as c on p.CustomerId = c.CustomerId")
            sql.AppendLine("where p.XFileName is not null")

            Using db As New Database(DataObject.DATABASE_TYPE.SqlSvr2005, m_ConnectionString)
                Using tbl As DataTable = db.Execute_DataTable(sql.ToString)
                    For Each row As DataRow In tbl.Rows()
                        ' Names containing a NUL character are skipped before any path is built
                        ' from them.
                        If Not row("XFileName").ToString.Contains(Chr(0)) Then
                            Dim ClistId As String = row("CListID").ToString
                            Dim folder As String = IO.Path.Combine(fldr, ClistId)
                            If IO.Directory.Exists(folder) Then
                                folder = IO.Path.Combine(folder, CStr(row("XFileName")))
                                If IO.File.Exists(folder) Then
                                    Dim include As Boolean = False
                                    sql = New Text.StringBuilder
                                    sql.AppendLine("select * from offline_Attachments")
                                    sql.AppendLine("where AttachmentId = @id")
                                    Dim params As New List(Of KeyValuePair(Of String, Object))
                                    params.Add(New KeyValuePair(Of String, Object)("@id", row("AttachmentId")))
                                    Using rs As DataTable = db.Execute_DataTable(sql.ToString, params)
                                        ' Two or more recorded rows count the same as none, so the
                                        ' file is included.
                                        If rs.Rows.Count = 1 Then
                                            Dim fi As New IO.FileInfo(folder)
                                            ' DateDiff in seconds ignores sub-second differences
                                            ' between the file time and the stored time.
                                            If Not (DateDiff(DateInterval.Second, fi.LastWriteTime, CDate(rs.Rows(0)("FileModDate"))) = 0 _
                                                    AndAlso fi.Length = CLng(rs.Rows(0)("FileSize"))) Then
                                                include = True
                                            End If
                                        Else
                                            include = True
                                        End If
                                    End Using
                                    If include Then
                                        ' The backslash form matches the zip entry name and the
                                        ' first-backslash split in process_Attachments.
                                        lst.Add(ClistId & "\" & row("XFileName").ToString)
                                        Dim fi As New IO.FileInfo(folder)
                                        m_SentAttachments.Add(New KeyValuePair(Of String, IO.FileInfo)(ClistId, fi))
                                    End If
                                End If
                            End If
                        End If
                    Next
                End Using
            End Using
        End If

        Return lst
    End Function

    ''' <summary>
    ''' Runs uspGetOfflineChanges for one table and writes its two result sets into one UTF-8 file.
    ''' The file starts with a header record, followed by every row of the first set and then every
    ''' row of the second. The header is "Action", then the values in columns 1 and 2 of the first
    ''' row, then the names of columns 3 onward. No file is made when both sets are empty.
    ''' </summary>
    Private Sub do_Table(ByVal pTableName As String, ByVal pIdFieldName As String, ByVal pTempFiles As TempFileCollection, ByVal pFileList As List(Of String))
        Using db As New Database(DataObject.DATABASE_TYPE.SqlSvr2005, m_ConnectionString)
            Using ds As DataSet = db.Execute_DataSet("execute dbo.uspGetOfflineChanges '" & pTableName & "', '" & pIdFieldName & "'")
                If ds.Tables(0).Rows.Count > 0 Or ds.Tables(1).Rows.Count > 0 Then
                    Dim filename As String = My.MyExtensions.Get_Temp_FileName(pTempFiles.TempDir, pTableName, ".txt")
                    Dim fs As IO.FileStream = IO.File.Open(filename, IO.FileMode.Create, IO.FileAccess.Write)
                    Dim str As String = String.Empty
                    Dim byts() As Byte

                    '// Set up the column header row
                    str = "Action"
                    ' These two header names are data values taken from the first row, not column
                    ' names.
                    str &= New String(UploadedFile.FieldDelimiter) & ds.Tables(0).Rows(0)(1).ToString
                    str &= New String(UploadedFile.FieldDelimiter) & ds.Tables(0).Rows(0)(2).ToString
                    For idx As Integer = 3 To ds.Tables(0).Columns.Count - 1
                        str &= New String(UploadedFile.FieldDelimiter) & ds.Tables(0).Columns(idx).ColumnName
                    Next
                    str &= New String(UploadedFile.RecordDelimiter)
                    byts = Text.Encoding.UTF8.GetBytes(str)
                    fs.Write(byts, 0, byts.Length)

                    ' Both result sets go under the same header, so they are written with the same
                    ' column order.
                    Me.write_Table(ds.Tables(0), fs)
                    Me.write_Table(ds.Tables(1), fs)

                    fs.Flush()
                    fs.Close()
                    pTempFiles.AddFile(filename, False)
                    pFileList.Add(filename)
                End If
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Writes each row as its fields joined by the field delimiter and ended by the record
    ''' delimiter. DBNull becomes "NULL". A byte array becomes "bin0x" followed by two uppercase hex
    ''' digits per byte, so {10, 255} gives "bin0x0AFF". Any other value uses ToString.
    ''' </summary>
    Private Sub write_Table(ByVal pTbl As DataTable, ByVal pFs As IO.FileStream)
        Dim str As String = String.Empty
        For Each row As DataRow In pTbl.Rows
            Dim byts() As Byte
            str = String.Empty
            For idx As Integer = 0 To pTbl.Columns.Count - 1
                Dim field_val As String
                If IsDBNull(row(idx)) Then
                    field_val = "NULL"
                ElseIf row(idx).GetType.FullName = "System.Byte[]" Then
                    field_val = "bin0x"
                    Dim f() As Byte = CType(row(idx), Byte())
                    For i As Integer = 0 To f.Length - 1
                        field_val = field_val & Right("00" & Hex(f(i)), 2)
                    Next
                Else
                    field_val = row(idx).ToString
                End If
                If str = String.Empty Then
                    str = field_val
                Else
                    str &= New String(UploadedFile.FieldDelimiter) & field_val
                End If
            Next
            str &= New String(UploadedFile.RecordDelimiter)
            byts = Text.Encoding.UTF8.GetBytes(str)
            pFs.Write(byts, 0, byts.Length)
        Next
    End Sub

    ''' <summary>
    ''' Applies the downloaded tables in the sorted order of their entry names; the zero-padded
    ''' index keeps "datatable_002" before "datatable_010". The flag is True only for the four
    ''' tables named below.
    ''' </summary>
    Private Sub process_Data_Tables(ByVal pDb As Database, ByVal pFiles As DownloadedFiles)
        For Each de As KeyValuePair(Of String, DownloadedDataFile) In pFiles.DataTables
            Dim iden_ins As Boolean
            Select Case de.Value.TableName
                Case "tblUser", "tblSetup", "tblSetup2", "tblQASurveyQuestions"
                    iden_ins = True
                Case Else
                    iden_ins = False
            End Select
            de.Value.Process_Table(pDb, iden_ins)
        Next
    End Sub
    ''' <summary>
    ''' Writes each downloaded attachment to Attachments\CListID\file, creating folders as needed,
    ''' and records its size and time. The key is split at its first backslash; a key with no
    ''' backslash makes Substring throw.
    ''' </summary>
    Private Sub process_Attachments(ByVal pDb As Database, ByVal pFiles As DownloadedFiles)
        If pFiles.Attachments.Count > 0 Then
            Dim fldrName = IO.Path.Combine(m_MdeFolder, "Attachments")

            If Not IO.Directory.Exists(fldrName) Then
                IO.Directory.CreateDirectory(fldrName)
            End If
            ' Checked again so a creation that silently failed stops the sync here.
            If Not IO.Directory.Exists(fldrName) Then
                Throw New Exception("Not able to create a directory for the downloaded attachments.")
            End If

            For Each fl As KeyValuePair(Of String, DownloadedFile) In pFiles.Attachments
                Dim fn As String = fl.Key
                Dim CListID As String = fn.Substring(0, fn.IndexOf("\"))
                Dim clientfldr As String = IO.Path.Combine(fldrName, CListID)
                fn = IO.Path.Combine(fldrName, fn)
                ' An entry is skipped if its full path leaves either folder. "..\x\f" resolves
                ' outside Attachments, and "C1\..\..\f" resolves outside C1.
                If Not (is_Inside_Folder(fldrName, clientfldr) AndAlso is_Inside_Folder(clientfldr, fn)) Then
                    Continue For
                End If
                If Not IO.Directory.Exists(clientfldr) Then
                    IO.Directory.CreateDirectory(clientfldr)
                End If
                Dim b() As Byte = fl.Value.Contents
                ' FileMode.Create overwrites an existing file of the same name.
                Dim fs As New IO.FileStream(fn, IO.FileMode.Create)
                fs.Write(b, 0, b.Length)
                fs.Close()

                Dim fi As New IO.FileInfo(fn)
                ' Recorded with the written file's size and time, so get_Changed_Attachments will
                ' not send it back next time unless it is edited.
                Me.update_Attachment_List(pDb, CListID, fi)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The separator is appended so that a sibling with a longer name does not match. Base
    ''' C:\A\Attachments does not contain C:\A\AttachmentsX\f. Matching ignores case.
    ''' </summary>
    Private Function is_Inside_Folder(ByVal pBase As String, ByVal pPath As String) As Boolean
        Dim basePath As String = IO.Path.GetFullPath(pBase)
        If Not basePath.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then
            basePath &= IO.Path.DirectorySeparatorChar
        End If
        Return IO.Path.GetFullPath(pPath).StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Finds records by customer CListID and file name. If there are none, it inserts one per
    ''' matching tblCorrespondence row, with OfflineUserId 0. Otherwise it updates size and time on
    ''' all matches. If no tblCorrespondence row matches, the insert adds nothing.
    ''' </summary>
    Private Sub update_Attachment_List(ByVal pDb As Database, ByVal pCListID As String, ByVal pFI As IO.FileInfo)
        Dim sql As New Text.StringBuilder
        sql.AppendLine("select count(*)")
        sql.AppendLine("from offline_Attachments as a inner join tblCustomer as c on a.CustomerId = c.CustomerId")
        sql.AppendLine("where c.CListID = @id and a.XFileName = @fn")
        Dim params As New List(Of KeyValuePair(Of String, Object))
        params.Add(New KeyValuePair(Of String, Object)("@id", pCListID))
        params.Add(New KeyValuePair(Of String, Object)("@fn", pFI.Name))

        Using rs As DataTable = pDb.Execute_DataTable(sql.ToString, params)
            If rs.Rows.Count = 0 OrElse CType(rs.Rows(0)(0), Integer) = 0 Then
                '// Insert needed
                sql = New Text.StringBuilder
                sql.AppendLine("insert into offline_Attachments (OfflineUserId, CustomerId, AttachmentId, XFileName, FileSize, FileModDate)")
                sql.AppendLine("select 0, c.CustomerId, p.Id, p.XFileName, @sz, @dt")
                sql.AppendLine("from tblCorrespondence as p inner join tblCustomer as c on p.CustomerId = c.CustomerId")
                sql.AppendLine("where c.CListID = @id and p.XFileName = @fn")
            Else
                '// Update needed
                sql = New Text.StringBuilder
                sql.AppendLine("update offline_Attachments set FileSize = @sz, FileModDate = @dt")
                sql.AppendLine("where CustomerId in (select CustomerId from tblCustomer where CListID = @id)")
                sql.AppendLine("  and XFileName = @fn")
            End If
            ' A new list is built because both statements need @sz and @dt as well as @id and @fn.
            params = New List(Of KeyValuePair(Of String, Object))
            params.Add(New KeyValuePair(Of String, Object)("@sz", pFI.Length))
            params.Add(New KeyValuePair(Of String, Object)("@dt", pFI.LastWriteTime))
            params.Add(New KeyValuePair(Of String, Object)("@id", pCListID))
            params.Add(New KeyValuePair(Of String, Object)("@fn", pFI.Name))

            pDb.Execute_NonQuery(sql.ToString, params)
        End Using

    End Sub
End Class
