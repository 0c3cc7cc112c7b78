' Uploads unsent error-log and navigation-log rows to a web endpoint as a zip file, and deletes
' those rows locally once the server answers OK. Do_It_Now runs Send_Logs on a new thread. A
' shared flag claimed with Interlocked keeps a second upload from running at the same time. Each
' pass zips a company record plus up to 1000 rows of each log and keeps the Ids it included.
' Passes repeat while log rows were found and fewer than five uploads in a row have failed.
Imports MiroRia.Data

Namespace ObraVan.Help
    Public Class UploadLogs
        Private Shared m_RecordDelimiter() As Char = StringUtils.RecordDelimiter
        ''' <summary>
        ''' A single U+FFFE character, a Unicode noncharacter, is used to separate fields. Log text
        ''' is therefore unlikely to contain it.
        ''' </summary>
        Private Shared m_FieldDelimiter() As Char = {ChrW(&HFFFE)}
        ''' <summary>
        ''' Holds 0 when idle and 1 while Send_Logs runs. It is claimed with CompareExchange and
        ''' cleared in the Finally block.
        ''' </summary>
        Private Shared m_InProcess As Integer = 0

        ''' <summary>
        ''' This check only avoids starting a useless thread. Two callers can both see 0, so the
        ''' real guard is the CompareExchange in Send_Logs.
        ''' </summary>
        Public Shared Sub Do_It_Now()
            'send log changes to the SS Web Site (logs)
            If m_InProcess = 0 Then
                Dim tThread As New System.Threading.Thread(AddressOf send_Logs_Thread)
                tThread.Start()
            End If
        End Sub

        ''' <summary>
        ''' An unhandled exception on a thread would end the process, so every failure is swallowed
        ''' here.
        ''' </summary>
        Private Shared Sub send_Logs_Thread()
            Try
                Send_Logs()
            Catch
                ' The rows stay unsent and are picked up by a later upload.
            End Try
        End Sub

        Public Shared Sub Send_Logs()
            ' Nothing is done, and the flag is not touched, when the endpoint is unreachable.
            If My.Connection_Is_Available("http://www.uploads.example/SmartServiceTracking/UploadZipFile.ashx") Then
                ' Changes the culture of whichever thread calls Send_Logs, and the change stays
                ' after the call returns.
                set_Culture()
                Dim tErrorCount As Integer
                ' Atomically moves the flag from 0 to 1, and returns if another upload already
                ' holds it.
                If System.Threading.Interlocked.CompareExchange(m_InProcess, 1, 0) <> 0 Then Return
                Try
                    Dim tProceed As Boolean = True
                    ' Uses And, so both tests are evaluated. The zip is sent even when it holds
                    ' only company.dat. tProceed is then False and the loop ends after that pass.
                    While tProceed And tErrorCount < 5
                        tProceed = False
                        'using temp file as location for .zip file to upload.
                        'move error log items
                        Using tDatabase As Database = My.Get_Database()
                            Dim tOK As Boolean = False
                            Dim tErrorLogIds As New List(Of Guid)
                            Dim tNavLogIds As New List(Of Guid)
                            ' keepFiles is False, so the zip is deleted when this collection is
                            ' disposed at the end of the Using block.
                            Using tFiles As New System.CodeDom.Compiler.TempFileCollection(IO.Path.GetTempPath, False)
                                ' A fixed name in the temp folder, which the in-process flag keeps
                                ' from being written by two uploads in this process at once.
                                Dim tFileName As String = IO.Path.Combine(IO.Path.GetTempPath, "ssupload.zip")
                                tFiles.AddFile(tFileName, False)

                                tProceed = build_Zip_File(tDatabase, tFileName, tErrorLogIds, tNavLogIds)

                                'send the .zip file
                                Dim tWebClient As New System.Net.WebClient
                                Dim tResponseArray() As Byte = tWebClient.UploadFile("http://www.uploads.example/SmartServiceTracking/UploadZipFile.ashx", "POST", tFileName)
                                Dim tResponse As String = System.Text.Encoding.UTF8.GetString(tResponseArray)

                                'if 'OK' then delete all uploaded error log items
                                tOK = tResponse = "OK"
                            End Using

                            ' Deletes only the Ids gathered in this pass, so rows logged after the
                            ' query are kept for the next pass.
                            If tOK Then
                                Dim tSQL As String = String.Empty
                                ' Resetting here means the five-failure limit counts failures in a
                                ' row. For example, three failures and then a success bring the
                                ' count back to 0.
                                tErrorCount = 0

                                For Each tId As Guid In tErrorLogIds
                                    tSQL = "delete from tblError where Id = @id"
                                    Dim tParams As New List(Of KeyValuePair(Of String, Object))
                                    tParams.Add(New KeyValuePair(Of String, Object)("@id", tId))
                                    tDatabase.Execute_NonQuery(tSQL, tParams)
                                Next

                                For Each tId As Guid In tNavLogIds
                                    tSQL = "delete from tblNavLog where Id = @id"
                                    Dim tParams As New List(Of KeyValuePair(Of String, Object))
                                    tParams.Add(New KeyValuePair(Of String, Object)("@id", tId))
                                    tDatabase.Execute_NonQuery(tSQL, tParams)
                                Next

                            Else
                                ' The rows stay in the tables, so the next pass reads and sends
                                ' the same rows again.
                                tErrorCount += 1
                            End If

                        End Using
                        System.Threading.Thread.Sleep(100)
                    End While
                Finally
                    ' Runs even when UploadFile throws, so a failed upload does not block later
                    ' ones.
                    m_InProcess = 0
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Works on a clone of the current culture, so only this thread's formatting changes. With
        ''' these patterns, the "G" format writes timestamps as yyyy-MM-dd HH:mm:ss.
        ''' </summary>
        Private Shared Sub set_Culture()
            Dim tOldCulture As System.Globalization.CultureInfo = DirectCast(System.Threading.Thread.CurrentThread.CurrentCulture.Clone(), System.Globalization.CultureInfo)
            tOldCulture.DateTimeFormat.ShortDatePattern = "yyyy-MM-dd"
            tOldCulture.DateTimeFormat.DateSeparator = "-"
            tOldCulture.DateTimeFormat.LongTimePattern = "HH:mm:ss"
            System.Threading.Thread.CurrentThread.CurrentCulture = tOldCulture
        End Sub


        ''' <summary>
        ''' Returns True only when at least one log section was added. company.dat is written every
        ''' time.
        ''' </summary>
        Private Shared Function build_Zip_File(pDb As Database, pFileName As String, pErrorLogIds As List(Of Guid), pNavLogIds As List(Of Guid)) As Boolean
            build_Zip_File = False

            Dim tFileStream As New IO.FileStream(pFileName, IO.FileMode.Create, IO.FileAccess.ReadWrite)
            Dim tOutStream As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(tFileStream)

            Dim tEncoding As New System.Text.UTF8Encoding

            'write company info
            Dim tBuffer() As Byte = get_Company_Info(pDb, tEncoding)
            Dim tEntry As New ICSharpCode.SharpZipLib.Zip.ZipEntry("company.dat")
            tOutStream.PutNextEntry(tEntry)
            tOutStream.Write(tBuffer, 0, tBuffer.Length)

            'write log info
            tBuffer = get_Error_Log(pDb, tEncoding, pErrorLogIds)

            ' An empty log comes back as a one-byte buffer, so a length above 10 separates real
            ' records from nothing.
            If tBuffer.Length > 10 Then
                build_Zip_File = True
                tEntry = New ICSharpCode.SharpZipLib.Zip.ZipEntry("error.log")
                tOutStream.PutNextEntry(tEntry)

                tOutStream.Write(tBuffer, 0, tBuffer.Length)
            End If

            tBuffer = get_Navigation_Log(pDb, tEncoding, pNavLogIds)
            If tBuffer.Length > 10 Then
                build_Zip_File = True
                tEntry = New ICSharpCode.SharpZipLib.Zip.ZipEntry("navigation.log")
                tOutStream.PutNextEntry(tEntry)
                tOutStream.Write(tBuffer, 0, tBuffer.Length)
            End If

            'Flush and close the Output stream.
            tOutStream.Close()
        End Function

        Private Shared Function get_Company_Info(pDb As Database, pEnc As System.Text.UTF8Encoding) As Byte()
            ' A missing company name is replaced by placeholder text.
            Dim tCompanyName As String = pDb.Execute_Scalar("select SCompany from tblSetup")
            If tCompanyName Is Nothing Then
                tCompanyName = "Not specified in database"
            End If
            ' Comparing a Guid to Nothing tests for Guid.Empty. In that case a random Guid is
            ' sent, which differs on every upload.
            Dim tDbId As Guid = pDb.Execute_Scalar_Guid("select db_guid from USysInfo")
            If tDbId = Nothing Then
                tDbId = Guid.NewGuid
            End If

            Dim tSB As New System.Text.StringBuilder

            tSB.AppendRecord("CompanyName" & New String(m_FieldDelimiter) & tCompanyName)
            tSB.AppendRecord("DatabaseId" & New String(m_FieldDelimiter) & tDbId.ToString)
            ' An empty record ends the block.
            tSB.AppendRecord()

            Return pEnc.GetBytes(tSB.ToString)
        End Function

        Private Shared Function get_Error_Log(pDb As Database, pEnc As System.Text.UTF8Encoding, pErrorLogIds As List(Of Guid)) As Byte()
            Dim tSB As New System.Text.StringBuilder

            ' Takes the 1000 oldest unsent rows. A backlog of 2500 rows, for example, needs three
            ' passes of the upload loop.
            Using tDt As DataTable = pDb.Execute_DataTable("select top 1000 * from tblError where SentTimestamp is null order by ErrorTimestamp asc;")
                For Each tRow As DataRow In tDt.Rows
                    ' A null Id or ParentId turns into an empty string, and New Guid then throws a
                    ' FormatException that ends the upload.
                    Dim tId As Guid = New Guid(tRow("Id").ToString)
                    Dim tParentId As Guid = New Guid(tRow("ParentId").ToString)

                    ' Ids are collected as the rows are read, so after an OK exactly these rows
                    ' are deleted.
                    pErrorLogIds.Add(tId)

                    ' Twelve fields in this fixed order, with the timestamp formatted by "G" under
                    ' the culture set in Send_Logs.
                    tSB.AppendRecord(tId.ToString & New String(m_FieldDelimiter) &
                                     tParentId.ToString & New String(m_FieldDelimiter) &
                                     tRow("StackSequence").ToString & New String(m_FieldDelimiter) &
                                     tRow("Source").ToString & New String(m_FieldDelimiter) &
                                     tRow("ErrNumber").ToString & New String(m_FieldDelimiter) &
                                     tRow("ErrDescription").ToString & New String(m_FieldDelimiter) &
                                     tRow("CallStack").ToString & New String(m_FieldDelimiter) &
                                     tRow("WID").ToString & New String(m_FieldDelimiter) &
                                     tRow("UInitial").ToString & New String(m_FieldDelimiter) &
                                     tRow("ComputerName").ToString & New String(m_FieldDelimiter) &
                                     tRow("LogonUser").ToString & New String(m_FieldDelimiter) &
                                     CDate(tRow("ErrorTimestamp")).ToString("G"))
                Next
            End Using

            Dim tBuffer() As Byte
            If tSB.Length > 10 Then
                tSB.AppendRecord()
                tBuffer = pEnc.GetBytes(tSB.ToString)
            Else
                ' ReDim with bound 0 gives a one-element array, which build_Zip_File treats as
                ' empty.
                ReDim tBuffer(0)
            End If

            Return tBuffer
        End Function

        Private Shared Function get_Navigation_Log(pDb As Database, pEnc As System.Text.UTF8Encoding, pNavLogIds As List(Of Guid)) As Byte()
            Dim tSB As New System.Text.StringBuilder

            ' Follows the same pattern as the error log: oldest navigation rows first, nine fields
            ' each.
            Using tDt As DataTable = pDb.Execute_DataTable("select top 1000 * from tblNavLog where SentTimestamp is null order by NavigationTimestamp asc;")
                For Each tRow As DataRow In tDt.Rows
                    Dim tId As Guid = New Guid(tRow("Id").ToString)

                    pNavLogIds.Add(tId)

                    tSB.AppendRecord(tId.ToString & New String(m_FieldDelimiter) &
                                     tRow("CodeVersion").ToString & New String(m_FieldDelimiter) &
                                     tRow("ObjectName").ToString & New String(m_FieldDelimiter) &
                                     tRow("ObjectAction").ToString & New String(m_FieldDelimiter) &
                                     tRow("WID").ToString & New String(m_FieldDelimiter) &
                                     tRow("UInitial").ToString & New String(m_FieldDelimiter) &
                                     tRow("ComputerName").ToString & New String(m_FieldDelimiter) &
                                     tRow("LogonUser").ToString & New String(m_FieldDelimiter) &
                                     CDate(tRow("NavigationTimestamp")).ToString("G"))
                Next
            End Using

            Dim tBuffer() As Byte
            If tSB.Length > 10 Then
                tSB.AppendRecord()
                tBuffer = pEnc.GetBytes(tSB.ToString)
            Else
                ReDim tBuffer(0)
            End If

            Return tBuffer
        End Function

        ''' <summary>
        ''' Exposes the record delimiter so other code can split what these records produce.
        ''' </summary>
        Public Shared ReadOnly Property RecordDelimiter As Char()
            Get
                Return m_RecordDelimiter
            End Get
        End Property

    End Class
End Namespace
