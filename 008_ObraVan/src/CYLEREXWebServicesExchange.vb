' Reports details about the current database, machine and company to a remote web handler, and
' stores what the handler sends back. The constructor runs Initialize, which fills the Shared
' fields from SQL Server. InfoJson serializes those fields once and caches the text.
' BasicServicesExchange posts that text and passes the reply to UpdateBasicUrls, which writes the
' returned news link into tblSetup. UpdateLicense takes a separate reply carrying a key and stores
' the key encrypted in USysInfo; both reply paths pass through CheckResultForError, so a reply
' that isn't OK throws before any table is written.
Imports Newtonsoft.JSON
Imports Newtonsoft.JSON.Linq

Public Class CYLEREXWebServicesExchange

    ''' <summary>
    ''' Json.NET fills these public fields by name; a missing NewsUrlGuid stays Nothing instead of
    ''' becoming an empty Guid.
    ''' </summary>
    Private Class ResultDetails
        Public NewsUrl As String
        Public NewsUrlGuid As Guid?
    End Class

    Private Class BasicResult
        Public ResultType As String
        Public ResultJson As ResultDetails
        Public ErrorMessage As String
    End Class

    Private Class RSKey
        Public RouteSavvyKey As String
    End Class

    ''' <summary>
    ''' Mirrors BasicResult, but its ResultJson carries only the key that UpdateLicense stores.
    ''' </summary>
    Private Class LicenseResult
        Public ResultType As String
        Public ResultJson As RSKey
        Public ErrorMessage As String
    End Class

    Private ValidationDate As Date = Nothing

    ''' <summary>
    ''' These fields belong to the class, not to an instance, so each New refreshes them through
    ''' Initialize and every instance sees the latest values.
    ''' </summary>
    Public Shared BasicURL As String = "https://webservices.example/cylerex.ashx"
    Public Shared DbId As Guid = Nothing
    Public Shared DbBrokerGuid As Guid = Nothing
    Public Shared DBVersion As String = Nothing
    Public Shared DbCreateDate As Date = Nothing
    Public Shared DBName As String = Nothing
    Public Shared DBSqlServiceName As String = Nothing
    Public Shared MachineName As String = Nothing
    Public Shared CYLEREXVersion As String = Nothing
    Public Shared MyInfoJson As String = Nothing
    Public Shared CompanyName As String = Nothing
    Public Shared IPAddresses As String = Nothing
    Public Shared RealmId As String = Nothing
    Public Shared SWorkstations As Integer = 0
    Public Shared ExtraInfo As CYLEREXInfoUploadExtra = Nothing
    Public Shared MyJObject As JObject = Nothing

    ''' <summary>
    ''' Loading starts at construction, so a reachable database is needed; Initialize's first query
    ''' isn't inside a Try, so its errors propagate out of New.
    ''' </summary>
    Public Sub New(version As String)
        CYLEREXVersion = version
        Initialize()
    End Sub

    Public Sub BasicServicesExchange()
        ThreadProcController.Initialize()
        ' DbId is a Guid, so Nothing here means Guid.Empty; a NULL or unread db_guid fails this
        ' check.
        If DbId = Nothing Then
            Throw New Exception("Invalid Database Id")
        End If
        If String.IsNullOrWhiteSpace(CompanyName) Then
            Throw New Exception("Invalid Company Name")
        End If
        ' Produces BasicURL followed by ?ac=1&dbid= and the Guid in its default hyphenated form;
        ' CompanyName travels only inside the JSON body.
        Dim urlstr = String.Format("{0}?ac=1&dbid={1}", BasicURL, DbId.ToString())
        ' InfoJson returns an empty string when building fails, and then nothing is posted and no
        ' error is raised.
        If Not String.IsNullOrWhiteSpace(InfoJson) Then
            Using client As Net.WebClient = New Net.WebClient()
                ' UploadString posts the JSON as the body; network or HTTP errors reach the
                ' caller, and only a received reply goes on to UpdateBasicUrls.
                Dim response As String = client.UploadString(urlstr, InfoJson)
                UpdateBasicUrls(response)
            End Using
        End If
    End Sub

    Public Sub UpdateLicense(jstr As String)
        Using ezDb = Get_Database()
            Dim licres = JsonConvert.DeserializeObject(Of LicenseResult)(jstr)
            CheckResultForError(licres.ResultType, licres.ErrorMessage)
            ' A reply without a key only stamps the validation date and keeps the key already
            ' stored; neither update has a WHERE clause, so each applies to every USysInfo row.
            If String.IsNullOrWhiteSpace(licres.ResultJson?.RouteSavvyKey) Then
                ezDb.Execute_NonQuery("update dbo.USysInfo set VersionValidationDate = getdate()")
                Return
            End If
            Dim enc As New SSEncrypt.Encryption
            ' The key is encrypted through SSEncrypt and bound as a parameter instead of being
            ' placed in the SQL text.
            Dim encStr As String = enc.Encrypt(licres.ResultJson?.RouteSavvyKey)
            Using cmd As New SqlClient.SqlCommand("update dbo.USysInfo set VersionValidationDate = getdate(), db_routesavvykey = @key")
                cmd.Parameters.Add(New SqlClient.SqlParameter("@key", SqlDbType.NVarChar, 255)).Value = encStr
                ezDb.Execute_NonQuery(cmd)
            End Using
        End Using
    End Sub

    Private Sub UpdateBasicUrls(jstr As String)
        Dim bres = JsonConvert.DeserializeObject(Of BasicResult)(jstr)
        CheckResultForError(bres.ResultType, bres.ErrorMessage)
        Using ezDb = Get_Database()
            ' IsNull makes NULL and empty equal on both sides: a stored NULL NewsUrl and an
            ' incoming blank one both become N'', so they match and nothing is written. A
            ' difference in either column rewrites both columns.
            Using cmd As New SqlClient.SqlCommand("if not exists( select * from dbo.tblSetup
where IsNull(NewsUrl, N'') = IsNull(@url, N'') and IsNull(NewsUrlGuid, '00000000-0000-0000-0000-000000000000') = IsNull(@id, '00000000-0000-0000-0000-000000000000') )
update dbo.tblSetup set NewsUrl = @url, NewsUrlGuid = @id;")
                Dim prmUrl = cmd.Parameters.Add(New SqlClient.SqlParameter("@url", SqlDbType.NVarChar, 4000))
                ' Blank or missing URLs are saved as NULL, which the comparison above treats as an
                ' empty string.
                If Not String.IsNullOrWhiteSpace(bres.ResultJson.NewsUrl) Then
                    prmUrl.Value = bres.ResultJson.NewsUrl
                Else
                    prmUrl.Value = DBNull.Value
                End If
                Dim prmId = cmd.Parameters.Add(New SqlClient.SqlParameter("@id", SqlDbType.UniqueIdentifier))
                If bres.ResultJson.NewsUrlGuid.HasValue() Then
                    prmId.Value = bres.ResultJson.NewsUrlGuid.Value
                Else
                    prmId.Value = DBNull.Value
                End If
                ezDb.Execute_NonQuery(cmd)
            End Using
        End Using
    End Sub

    Private Sub CheckResultForError(resultType As String, errMsg As String)
        ' The comparison ignores case, so "ok" passes; a null, blank or any other ResultType
        ' throws, using the server's message when there is one.
        If String.IsNullOrWhiteSpace(resultType) OrElse String.Compare("OK", resultType, True) <> 0 Then
            If String.IsNullOrWhiteSpace(errMsg) Then
                Throw New Exception("Unexpected result.")
            Else
                Throw New Exception(errMsg)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A NULL column leaves its field's earlier value in place, so values from a previous call can
    ''' survive.
    ''' </summary>
    Public Sub Initialize()
        Using ezDb = Get_Database()
            ' TOP 1 over a cross join with no ORDER BY: when either table has several rows, the
            ' row that is read isn't fixed.
            Using rdr = ezDb.Execute_DataReader("select top 1 u.db_guid, u.db_version, s.SCompany, u.VersionValidationDate from dbo.USysInfo u, dbo.tblSetup s;", CommandBehavior.Default)
                If rdr.Read Then
                    If Not rdr.IsDBNull(0) Then
                        DbId = rdr.GetGuid(0)
                    End If
                    If Not rdr.IsDBNull(1) Then
                        DBVersion = rdr.GetString(1)
                    End If
                    If Not rdr.IsDBNull(2) Then
                        CompanyName = rdr.GetString(2)
                    End If
                    If Not rdr.IsDBNull(3) Then
                        ValidationDate = rdr.GetDateTime(3)
                    End If
                End If
            End Using
            ' Any failure here is swallowed, leaving the broker Guid, create date, names,
            ' MachineName and IPAddresses at their previous values.
            Try
                Using rdr = ezDb.Execute_DataReader("select service_broker_guid, create_date, DB_NAME(), @@servername from sys.databases where name = DB_NAME();", CommandBehavior.Default)
                    If rdr.Read Then
                        If Not rdr.IsDBNull(0) Then
                            DbBrokerGuid = rdr.GetGuid(0)
                        End If
                        If Not rdr.IsDBNull(1) Then
                            DbCreateDate = rdr.GetDateTime(1)
                        End If
                        If Not rdr.IsDBNull(2) Then
                            DBName = rdr.GetString(2)
                        End If
                        If Not rdr.IsDBNull(3) Then
                            DBSqlServiceName = rdr.GetString(3)
                        End If
                    End If
                    MachineName = Environment.MachineName
                    IPAddresses = ClientIpAddresses()
                End Using
            Catch ex As Exception
            End Try
            Try
                ' The outer apply keeps the row when tblQboKeysEx is empty, giving a NULL RealmId.
                ' Columns are read by position, so the select list must stay in step with the
                ' reads below.
                Using rdr = ezDb.Execute_DataReader("select top 1 q.RealmId, s.SWorkstations, u.Id, u.db_inventorykey, u.db_projmgrkey, u.db_get_leads_guid, u.db_serviceagreementkey, t.QBCompanyName, s.SQBUSorCA, s.SCompany, s.SAddress1, s.SAddress2, s.SCity, s.SState, s.SZip, s.SPhone1, s.SPhone2, s.SEMail, s.SWebSite from dbo.USysInfo u, dbo.tblSetup s, dbo.tblSetup2 t outer apply (select top 1 RealmId from dbo.tblQboKeysEx) q", CommandBehavior.Default)
                    If rdr.Read() Then
                        If Not rdr.IsDBNull(0) Then
                            RealmId = rdr.GetString(0)
                        End If
                        ' SWorkstations and Id are read without a NULL check; a NULL in either
                        ' throws, the Catch below absorbs it and ExtraInfo keeps its previous
                        ' value.
                        SWorkstations = rdr.GetInt32(1)
                        Dim extra As New CYLEREXInfoUploadExtra
                        extra.Id = rdr.GetString(2)
                        If Not rdr.IsDBNull(3) Then
                            extra.InventoryKey = rdr.GetString(3)
                        End If
                        If Not rdr.IsDBNull(4) Then
                            extra.PJMgrKey = rdr.GetString(4)
                        End If
                        If Not rdr.IsDBNull(5) Then
                            extra.SmartLeadsKey = rdr.GetGuid(5)
                        End If
                        If Not rdr.IsDBNull(6) Then
                            extra.ServAgreeKey = rdr.GetString(6)
                        End If
                        If Not rdr.IsDBNull(7) Then
                            extra.QBCoName = rdr.GetString(7)
                        End If
                        If Not rdr.IsDBNull(8) Then
                            extra.QBUSorCA = rdr.GetString(8)
                        End If
                        If Not rdr.IsDBNull(9) Then
                            extra.SCompany = rdr.GetString(9)
                        End If
                        If Not rdr.IsDBNull(10) Then
                            extra.SAddr1 = rdr.GetString(10)
                        End If
                        If Not rdr.IsDBNull(11) Then
                            extra.SAddr2 = rdr.GetString(11)
                        End If
                        If Not rdr.IsDBNull(12) Then
                            extra.SCity = rdr.GetString(12)
                        End If
                        If Not rdr.IsDBNull(13) Then
                            extra.SState = rdr.GetString(13)
                        End If
                        If Not rdr.IsDBNull(14) Then
                            extra.SZip = rdr.GetString(14)
                        End If
                        If Not rdr.IsDBNull(15) Then
                            extra.SPhone1 = rdr.GetString(15)
                        End If
                        If Not rdr.IsDBNull(16) Then
                            extra.SPhone2 = rdr.GetString(16)
                        End If
                        If Not rdr.IsDBNull(17) Then
                            extra.SEmail = rdr.GetString(17)
                        End If
                        If Not rdr.IsDBNull(18) Then
                            extra.SWebsite = rdr.GetString(18)
                        End If
                        ' Assigned only after every column is read, so a failure partway never
                        ' publishes a half-filled object.
                        ExtraInfo = extra
                    End If
                End Using
            Catch ex As Exception
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Any exception returns an empty string; if it happens before serialization, MyInfoJson stays
    ''' blank and the next call rebuilds it. While the cache holds text, later changes to the fields
    ''' don't alter what is uploaded.
    ''' </summary>
    Public Function InfoJson() As String
        Try
            If String.IsNullOrWhiteSpace(MyInfoJson) Then
                Dim sxInfoUpload As New CYLEREXInfoUpload
                sxInfoUpload.DbBrokerGuid = DbBrokerGuid
                sxInfoUpload.DBVersion = DBVersion
                sxInfoUpload.CYLEREXVersion = CYLEREXVersion
                sxInfoUpload.DbCreateDate = DbCreateDate
                sxInfoUpload.DBName = DBName
                sxInfoUpload.DBSqlServiceName = DBSqlServiceName
                sxInfoUpload.MachineName = MachineName
                sxInfoUpload.CompanyName = CompanyName
                sxInfoUpload.IPAddresses = IPAddresses
                sxInfoUpload.IsQBO = MyQbo.MyQboModule.IsQBOnline
                sxInfoUpload.RealmId = RealmId
                ' A failure reading this key leaves the property at its default, and the rest of
                ' the upload still goes out.
                Try
                    sxInfoUpload.SmartRoutesKey = MySmart.MySmart.SmartRoutesKey
                Catch ex As Exception
                End Try
                sxInfoUpload.SWorkstations = SWorkstations
                sxInfoUpload.ExtraInfo = ExtraInfo

                MyInfoJson = JsonConvert.SerializeObject(sxInfoUpload, Formatting.None)

                MyJObject = JObject.Parse(MyInfoJson)
            End If

            Return MyInfoJson
        Catch ex As Exception
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Joins the local host's addresses from Dns.GetHostEntry with comma and space, so two
    ''' addresses give "first, second"; a failure or an empty list returns an empty string.
    ''' </summary>
    Public Function ClientIpAddresses() As String
        Dim resultStr As String = String.Empty
        Try
            ' Get a list of all network interfaces (usually one per network card, dialup and VPN connection) 
            Dim iplist As Net.IPHostEntry = Net.Dns.GetHostEntry(String.Empty)
            If Not iplist Is Nothing Then
                Dim addresses() As Net.IPAddress = iplist.AddressList
                If Not addresses Is Nothing AndAlso addresses.Count > 0 Then
                    Dim sb As New Text.StringBuilder
                    For Each item As Net.IPAddress In addresses
                        If sb.Length > 0 Then sb.Append(", ")
                        sb.Append(item.ToString())
                    Next
                    If sb.Length > 0 Then
                        resultStr = sb.ToString()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        Return resultStr
    End Function

End Class
