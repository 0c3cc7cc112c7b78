' Syncs time data with the TSheets REST API and stores the results in the local SQL database.
' SendTimeActivity maps a QuickBooks time entry to a TSheets user and job code and posts it as a
' timesheet. GetJobCodes and GetUsers page through records changed since the newest locally stored
' stamp. Every request first sets the process-wide TLS protocol and sends the decrypted bearer
' token, which UnencrpytedAccessToken reads from tblQboKeysEx each time it is used.
' SaveUnencryptedAccessToken encrypts and writes that token.
Imports System.Data.SqlClient
Imports System.Net

Imports System.Web

Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Imports MiroRia.Data
Imports SSSettings.Settings

Imports SSEncrypt.Encryption

Imports ObraVan.My
Imports ObraVan.QBConversion


Namespace MyTSheets
<HideModuleName()>
Public Module MyTSheetsModule

	Private mUnencrpytedAccessToken As String
	Public Const BaseApiUrl As String = "https://rest.tsheets.com/api/v1"

	Private Const BlankNoResponseJson As String = "{""blank"":""no response""}"

	Private crypt As New SSEncrypt.Encryption


	Public Function DateToTSheetsStr(ddate As Date) As String
		' Marking the value Local makes the "K" specifier emit the machine's UTC offset. For
		' example, 14:05:09 at -05:00 ends in "T14:05:09-05:00". An Unspecified kind would emit no
		' offset at all, and a Utc kind would emit "Z".
		ddate = Date.SpecifyKind(ddate, DateTimeKind.Local)
		Return ddate.ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ssK")
	End Function

	Public Function TSheetsStrToDate(dstr As String) As Date
		' Date.Parse uses the current culture, and it converts a string that carries an offset
		' into local time.
		Return Date.Parse(dstr)
	End Function


#Region "TimeActivity"

	''' <summary>
	''' Receives one per-item status object from the timesheet POST response. The field names must
	''' match the JSON keys for ToObject to fill them.
	''' </summary>
	Private Class tsStatus
		Public _status_code As Integer
		Public _status_message As String = Nothing
		Public _status_extra As String = Nothing
	End Class


	Public Sub SendTimeActivity(iAdd As Interop.QBFC16.ITimeTrackingAdd, startTime As Date?, endTime As Date?)

		System.Net.ServicePointManager.SecurityProtocol = My.MyExtensions.TLSVersion

		Dim fullPath As String = iAdd.EntityRef.FullName.GetValue

		' An entry with no entity name cannot be matched to a TSheets user, so it is skipped
		' without an error.
		If String.IsNullOrWhiteSpace(fullPath) Then
			Exit Sub
		End If

		Dim custListId As String = Nothing
		Dim sqlUserId As Integer
		Dim sqlJobId As Integer
		If (iAdd.CustomerRef IsNot Nothing) Then
			QBIdToObject(iAdd.CustomerRef.ListID, custListId)
		End If
		Using cdata As MiroRia.Data.Database = My.MyExtensions.Get_Database()
			Using cmd As New SqlClient.SqlCommand
				' Of the rows that already have a TSheetId, the lowest NameType wins, and ties go
				' to the most recent TSheetDate.
				cmd.CommandText = "select top 1 TSheetId from dbo.tblQBNames where QBName = @name and TSheetId is not null order by NameType asc, TSheetDate desc;"
				cmd.Parameters.Add(New SqlClient.SqlParameter("@name", SqlDbType.NVarChar, 50)).Value = fullPath
				sqlUserId = cdata.Execute_Scalar_Integer_Fast(cmd)
				' Zero means no mapped user was found, and the entry is dropped silently rather
				' than raising an error.
				If sqlUserId = 0 Then
					Exit Sub
				End If
				' The job code stays 0 when the entry has no customer or no job is linked to it.
				' The query prefers the highest RecordType of 2 or less.
				If (Not String.IsNullOrWhiteSpace(custListId)) Then
					cmd.Parameters.Clear()
					cmd.CommandText = "select top 1 j.Id from dbo.tblTSheetJobs j join dbo.tblCustomer c on j.CustomerId = c.CustomerId where c.CListID = @listid and c.RecordType <= 2 order by c.RecordType desc, j.Active asc, j.LastModified desc;"
					cmd.Parameters.Add(New SqlClient.SqlParameter("@listid", SqlDbType.NVarChar, 50)).Value = custListId
					sqlJobId = cdata.Execute_Scalar_Integer_Fast(cmd)
				End If
			End Using
		End Using

		Dim ts As New TSheetTimesheetsData

		With ts.data(0)
			.jobcode_id = sqlJobId
			.user_id = sqlUserId
			QBStringToObject(iAdd.Notes, .notes)
			' With both times given, the entry is posted as a clocked "regular" timesheet.
			' Otherwise it becomes a "manual" one, built from the transaction date and the
			' duration.
			If startTime.HasValue AndAlso endTime.HasValue Then
				.type = "regular"
				.start = DateToTSheetsStr(startTime.Value)
				.end = DateToTSheetsStr(endTime.Value)
			Else
				.type = "manual"
				Dim dtEntered As Date = Nothing
				QBDateToObject(iAdd.TxnDate, dtEntered)
				.date = dtEntered.ToString("yyyy-MM-dd")
				Dim zhr As Short
				Dim zminutes As Int16
				Dim zseconds As Int16
				Dim zisNeg As Boolean
				iAdd.Duration.GetValue(zhr, zminutes, zseconds, zisNeg)
				Dim toAdd As New TimeSpan(zhr, zminutes, zseconds)
				If zisNeg Then
					' The sign flag is applied after the TimeSpan is built. For example, 1h 30m 0s
					' with the flag set gives -5400 seconds.
					toAdd = toAdd.Negate
				End If
				.duration = CInt(toAdd.TotalSeconds)
			End If
			Dim postLink As String = String.Format("{0}/timesheets", BaseApiUrl)
			Dim uri As New Uri(postLink, UriKind.Absolute)
			Dim r As JObject = Nothing
			Using client As New WebClient

				' The property queries the database and decrypts the token each time it is read,
				' and it throws if no token is stored.
				client.Headers.Add("Authorization", UnencrpytedAccessToken)

				Dim payload As String = JsonConvert.SerializeObject(ts)
				Dim retVal As String = client.UploadString(uri, payload)
				r = JObject.Parse(retVal)
			End Using

			Dim br As String = vbLf & " " & vbLf
			Dim message As String = Nothing
			Dim j As JToken = r("results")
			' Each property under results.timesheets is enumerated, and iterating a property
			' yields its value object.
			For Each j2 As JToken In j("timesheets")
				For Each j3 As JToken In j2
					Dim status As tsStatus = j3.ToObject(Of tsStatus)
					Dim sMsg As String = String.Empty
					Dim sEx As String = String.Empty
					If (status._status_message IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(status._status_message)) Then
						sMsg = String.Format(" {0}.", status._status_message)
					End If
					If (status._status_extra IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(status._status_extra)) Then
						' Sequences of LF, space, LF in the extra text are turned into platform
						' newlines for display.
						sEx = String.Format("  {0}.", status._status_extra.Replace(br, vbNewLine))
					End If
					Select Case status._status_code
						Case 200, 201
						Case Else
							' Every non-200/201 item overwrites message, so the thrown exception
							' describes the last failing item.
							message = String.Format("Posting QuickBooks Time Error: {3}, {0}{1}{2}", status._status_code.ToString, sMsg, sEx, fullPath)
					End Select
				Next
			Next
			If Not String.IsNullOrEmpty(message) Then
				Throw New SSException(message)
			End If

		End With


	End Sub


#End Region


#Region "Jobs"

	Private ReadOnly Property LastJobModified As String
		Get
			Using data As MiroRia.Data.Database = My.MyExtensions.Get_Database()
				' The fallback date keeps the first sync from sending an empty modified_since
				' filter.
				Using cmd As New SqlClient.SqlCommand("select IsNull(max(LastModified), '2001-01-01') from dbo.tblTSheetJobs")
					Dim dt As Date
					dt = data.Execute_Scalar_Date_Fast(cmd)
					If dt <> Nothing Then
						' One second is added so that records stamped exactly at the stored
						' maximum are not fetched again. For example, 10:15:30 becomes 10:15:31.
						dt = dt.AddSeconds(1)
						Return DateToTSheetsStr(dt)
					End If
					Return DateToTSheetsStr(New Date(2001, 1, 1))
				End Using
			End Using
		End Get
	End Property


	Public Function GetJobCodes(frm As Global.ObraVan.ObraVan.QuickBooks.frmQBSync) As Integer
		Dim nJobs As Integer = 0

		System.Net.ServicePointManager.SecurityProtocol = My.MyExtensions.TLSVersion

		Using client As New WebClient
			Using data As MiroRia.Data.Database = My.MyExtensions.Get_Database()
				' Upserts by Id. When the parent or name changes, CustomerId is nulled so the
				' customer link has to be made again.
				Using cmd As New SqlClient.SqlCommand("if exists(select * from dbo.tblTSheetJobs where Id = @id) " & _
	" update dbo.tblTSheetJobs set CustomerId = case when ParentId <> @pid or Name <> @name then null else CustomerId end " & _
	" , ParentId = @pid, Name = @name, Active = @act, LastModified = @date where Id = @id " & _
	" else insert dbo.tblTSheetJobs(Id, ParentId, Name, Active, LastModified) " & _
	" values(@id, @pid, @name, @act, @date);")
					' The parameters are created once and reassigned for each job before every
					' execution.
					Dim id As SqlClient.SqlParameter = cmd.Parameters.Add(New SqlParameter("@id", SqlDbType.Int))
					Dim pid As SqlClient.SqlParameter = cmd.Parameters.Add(New SqlParameter("@pid", SqlDbType.Int))
					Dim jobName As SqlClient.SqlParameter = cmd.Parameters.Add(New SqlParameter("@name", SqlDbType.NVarChar, 64))
					Dim act As SqlClient.SqlParameter = cmd.Parameters.Add(New SqlParameter("@act", SqlDbType.SmallInt))
					Dim modified As SqlClient.SqlParameter = cmd.Parameters.Add(New SqlParameter("@date", SqlDbType.DateTime))
					client.Headers.Add("Authorization", MyTSheetsModule.UnencrpytedAccessToken)
					client.QueryString.Add("supplemental_data", "no")
					client.QueryString.Add("customfields", "false")
					client.QueryString.Add("active", "both")
					' The cutoff is computed once, before paging begins, so rows saved during this
					' run do not shift it.
					client.QueryString.Add("modified_since", HttpUtility.UrlEncode(LastJobModified))
					Dim uri As New Uri(String.Format("{0}/jobcodes", BaseApiUrl), UriKind.Absolute)
					Dim pg As Integer = 1
					Dim maxPg As Integer = 20000
					' pg < maxPg avoids an infinite loop in case of unexpected API weirdness...
					Dim rv As JObject = JObject.Parse(BlankNoResponseJson)
					client.QueryString.Add("page", pg)
					' The loop stops on an empty body, a missing results.jobcodes, a false "more"
					' flag, or at 19999 pages.
					While pg < maxPg
						Dim cVal As String = client.DownloadString(uri)
						If String.IsNullOrWhiteSpace(cVal) Then
							Exit While
						End If
						rv = JObject.Parse(cVal)
						Dim jJobsArr As JToken = rv.SelectToken("results.jobcodes")
						If jJobsArr Is Nothing Then
							Exit While
						End If
						For Each j2 As JToken In jJobsArr
							For Each j3 As JToken In j2
								nJobs += 1
								Dim job As TSheetJob = JsonConvert.DeserializeObject(Of TSheetJob)(j3.ToString(Formatting.None))
								If (frm IsNot Nothing) Then
									frm.Set_Status(String.Format("Saving TSheet customer / job {0}:{2}{3}{1}", nJobs.ToString, job.name, vbNewLine, vbTab))
								End If
								id.Value = job.id
								pid.Value = job.parent_id
								jobName.Value = job.name
								act.Value = job.active.ToAccessBoolean
								modified.Value = job.LastModifiedAsDate
								data.Execute_NonQuery_Fast(cmd, False)
							Next
						Next
						If Not rv.SelectToken("more").SafeSimpleJTokenToObject(Of Boolean) Then
							Exit While
						End If
						pg += 1
						' Set replaces the page value; calling Add again would append a second
						' value to the same key.
						client.QueryString.Set("page", pg)
					End While
				End Using
			End Using
		End Using
		' The count covers every job processed, whether it was inserted or updated.
		Return nJobs
	End Function

#End Region


#Region "Users"

	''' <summary>
	''' Users are only collected and returned, not saved. The cutoff comes from the newest
	''' TSheetDate in the named table.
	''' </summary>
	Public Function GetUsers(forTableName As String) As List(Of TSheetUser)

		System.Net.ServicePointManager.SecurityProtocol = My.MyExtensions.TLSVersion

		Using client As New WebClient
			client.Headers.Add("Authorization", MyTSheetsModule.UnencrpytedAccessToken)
			client.QueryString.Add("supplemental_data", "no")
			client.QueryString.Add("modified_since", HttpUtility.UrlEncode(LastUserModified(forTableName)))
			Dim uri As New Uri(String.Format("{0}/users", BaseApiUrl), UriKind.Absolute)
			Dim pg As Integer = 1
			Dim maxPg As Integer = 10000
			' pg < maxPg avoids an infinite loop in case of unexpected API weirdness...
			Dim users As New List(Of TSheetUser)(50)
			Dim rv As JObject = JObject.Parse(BlankNoResponseJson)
			client.QueryString.Add("page", pg)
			While pg < maxPg
				Dim cVal As String = client.DownloadString(uri)
				If String.IsNullOrWhiteSpace(cVal) Then
					Exit While
				End If
				rv = JObject.Parse(cVal)
				Dim jUsersArr As JToken = rv.SelectToken("results.users")
				If jUsersArr Is Nothing Then
					Exit While
				End If
				For Each j2 As JToken In jUsersArr
					For Each j3 As JToken In j2
						Dim user As TSheetUser = JsonConvert.DeserializeObject(Of TSheetUser)(j3.ToString(Formatting.None))
						users.Add(user)
					Next
				Next
				If Not rv.SelectToken("more").SafeSimpleJTokenToObject(Of Boolean) Then
					Exit While
				End If
				pg += 1
				client.QueryString.Set("page", pg)
			End While
			If users.Count = 0 Then
				' Callers get Nothing rather than an empty list when no users changed.
				Return Nothing
			End If
			Return users
		End Using
	End Function

	Private ReadOnly Property LastUserModified(tblName As String) As String
		Get
			Using data As MiroRia.Data.Database = My.MyExtensions.Get_Database()
				' A null name becomes empty, and any "]" is doubled so the name stays within one
				' bracketed identifier.
				Using cmd As New SqlClient.SqlCommand("select IsNull(max(TSheetDate), '2001-01-01') from dbo.[" & If(tblName, String.Empty).Replace("]", "]]") & "]")
					Dim dt As Date
					dt = data.Execute_Scalar_Date_Fast(cmd)
					If dt <> Nothing Then
						dt = dt.AddSeconds(1)
						Return DateToTSheetsStr(dt)
					End If
					Return DateToTSheetsStr(New Date(2001, 1, 1))
				End Using
			End Using
		End Get
	End Property

#End Region


#Region "AccessToken"

	Public ReadOnly Property UnencrpytedAccessToken As String
		Get
			Using data As MiroRia.Data.Database = My.MyExtensions.Get_Database()
				' Only the first row is read. A blank value throws, and the result is returned
				' ready for use as an Authorization header value.
				Using cmd As New SqlClient.SqlCommand("select top 1 TSheetAccessToken from dbo.tblQboKeysEx;")
					Dim encryptedToken As String
					encryptedToken = data.Execute_Scalar_String_Fast(cmd)
					If String.IsNullOrWhiteSpace(encryptedToken) Then
						Throw New Exception("No QuickBooks Time API application Access Token has been applied.")
					End If
					Return String.Format("Bearer {0}", crypt.Decrypt(encryptedToken))
				End Using
			End Using
		End Get
	End Property

	Public Sub SaveUnencryptedAccessToken(expires As Date?, unencryptedToken As String)
		Using data As MiroRia.Data.Database = My.MyExtensions.Get_Database()
			' There is no WHERE clause, so every row in tblQboKeysEx is updated; if the table is
			' empty, nothing is saved.
			Using cmd As New SqlClient.SqlCommand("update dbo.tblQboKeysEx set TSheetExpires = @date, TSheetAccessToken = @token;")
				Dim sqlDate As SqlClient.SqlParameter = cmd.Parameters.Add(New SqlParameter("@date", SqlDbType.DateTime))
				If expires.HasValue Then
					sqlDate.Value = expires.Value
				Else
					sqlDate.Value = DBNull.Value
				End If
				Dim sqlToken As SqlClient.SqlParameter = cmd.Parameters.Add(New SqlParameter("@token", SqlDbType.NVarChar, 4000))
				' A blank token is stored as NULL, and the token getter then throws until a new
				' token is saved.
				If String.IsNullOrWhiteSpace(unencryptedToken) Then
					sqlToken.Value = DBNull.Value
				Else
					sqlToken.Value = crypt.Encrypt(unencryptedToken)
				End If
				data.Execute_NonQuery_Fast(cmd, False)
			End Using
		End Using
	End Sub


#End Region


End Module
End Namespace
