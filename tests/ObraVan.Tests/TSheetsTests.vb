Imports System.IO
Imports System.Net
Imports ObraVan.MyTSheets

' MyTSheetsModule on the SQL Server stand-in. Its service is a fixed https address (rest.tsheets.com) that can't be
' reached here: requests to it are answered by the test with TSheets JSON it makes, at the WebRequest layer, so the
' module's own requests, parsing and SQL run.
Public Class TSheetsTests

    ''' <summary>
    ''' When the environment variable is set, it overrides the default server address.
    ''' </summary>
    Private Shared ReadOnly Server As String = If(Environment.GetEnvironmentVariable("SQLSERVER_STANDIN"), "127.0.0.1,14330")
    Private ReadOnly mConnection As String

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own database, an empty
    ''' request log and reply queue, and a stored access token.
    ''' </summary>
    Public Sub New()
        ' Registering the prefix makes WebRequest.Create for that service's address return a
        ' TSheetsRequest instead of going to the network.
        WebRequest.RegisterPrefix("https://rest.tsheets.com/", New TSheetsRequest)
        ' Requests and Replies are Shared, so they have to be cleared here; otherwise entries left
        ' by an earlier test would be read by the next one.
        TSheetsRequest.Requests.Clear()
        TSheetsRequest.Replies.Clear()
        Dim name As String = "TSheets" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Using master As New MiroRia.Data.Database(MiroRia.Data.DataObject.DATABASE_TYPE.SQL, String.Format("Data Source={0};Initial Catalog=master;User ID=sa;Password=test", Server))
            master.Execute_NonQuery("create database " & name)
        End Using
        mConnection = String.Format("Data Source={0};Initial Catalog={1};User ID=sa;Password=test", Server, name)
        Using db As New MiroRia.Data.Database(MiroRia.Data.DataObject.DATABASE_TYPE.SQL, mConnection)
            ' These are the tables the module uses: a key row with Id 1, the jobs table that
            ' GetJobCodes fills, and a names table.
            db.Execute_NonQuery("create table dbo.tblQboKeysEx (Id int not null, TSheetAccessToken nvarchar(4000) null, TSheetExpires datetime null)")
            db.Execute_NonQuery("insert into dbo.tblQboKeysEx (Id) values (1)")
            db.Execute_NonQuery("create table dbo.tblTSheetJobs (Id int not null, ParentId int not null, Name nvarchar(64) not null, Active smallint not null, LastModified datetime not null, CustomerId uniqueidentifier null)")
            db.Execute_NonQuery("create table dbo.tblQBNames (QBName nvarchar(50) null, NameType int not null, TSheetId int null, TSheetDate datetime null)")
            ' TSheetDate on this row is the newest stored change that GetUsers builds
            ' modified_since from. The QBName and TSheetId 7 link the employee name to the user id
            ' that SendTimeActivity posts.
            db.Execute_NonQuery("insert into dbo.tblQBNames (QBName, NameType, TSheetId, TSheetDate) values ('Ann Smith', 1, 7, '2026-11-30 08:00:00')")
        End Using
        ' The module takes its connection from this shared setting, so it has to be set before any
        ' module call, including the token save below.
        Global.ObraVan.My.MyExtensions.ConnectionString = mConnection
        MyTSheetsModule.SaveUnencryptedAccessToken(Nothing, "tok-123")
    End Sub

    <Fact>
    Public Sub GetJobCodes_PagesLandInTheJobsTable()
        ' Two pages are queued in the order they will be requested. The first has more true, so
        ' the module must ask again, and the second ends the paging.
        TSheetsRequest.Replies.Enqueue("{""results"":{""jobcodes"":{""11"":{""id"":11,""parent_id"":0,""name"":""Acme Plumbing"",""active"":true,""last_modified"":""2026-12-01T10:00:00+00:00""}}},""more"":true}")
        TSheetsRequest.Replies.Enqueue("{""results"":{""jobcodes"":{""12"":{""id"":12,""parent_id"":11,""name"":""Boiler job"",""active"":false,""last_modified"":""2026-12-02T10:00:00+00:00""}}},""more"":false}")

        ' The count returned is the total across both pages, one job code each.
        Assert.Equal(2, MyTSheetsModule.GetJobCodes(Nothing))

        Assert.Equal({"GET https://rest.tsheets.com/api/v1/jobcodes", "GET https://rest.tsheets.com/api/v1/jobcodes"}, TSheetsRequest.Requests.Select(Function(r) r.Method & " " & r.RequestUri.GetLeftPart(UriPartial.Path)))
        ' The second request carries page=2, which shows the module moves to the next page instead
        ' of repeating the first.
        Assert.Contains("page=2", TSheetsRequest.Requests(1).RequestUri.Query)
        Using db As New MiroRia.Data.Database(MiroRia.Data.DataObject.DATABASE_TYPE.SQL, mConnection)
            Using rdr = db.Execute_DataReader("select Id, ParentId, Name, Active, LastModified from dbo.tblTSheetJobs order by Id")
                Assert.True(rdr.Read())
                ' Active true is stored as -1 and false as 0. A parent_id of 0 marks a top-level
                ' job, while job 12 points to 11.
                Assert.Equal({11, 0, -1}, {Convert.ToInt32(rdr(0)), Convert.ToInt32(rdr(1)), Convert.ToInt32(rdr(3))})
                Assert.Equal("Acme Plumbing", rdr(2))
                ' The timestamp with its offset is stored converted to local time, so the expected
                ' value goes through the same conversion.
                Assert.Equal(New DateTimeOffset(2026, 12, 1, 10, 0, 0, TimeSpan.Zero).LocalDateTime, rdr.GetDateTime(4))
                Assert.True(rdr.Read())
                Assert.Equal({12, 11, 0}, {Convert.ToInt32(rdr(0)), Convert.ToInt32(rdr(1)), Convert.ToInt32(rdr(3))})
                Assert.False(rdr.Read())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub GetUsers_AsksForChangesSinceTheNewestStoredAndParsesThem()
        ' Only one page is queued, with more false, so exactly one request is expected.
        TSheetsRequest.Replies.Enqueue("{""results"":{""users"":{""7"":{""id"":7,""first_name"":""Ann"",""last_name"":""Smith"",""display_name"":"""",""last_modified"":""2026-12-03T09:30:00+00:00""}}},""more"":false}")

        Dim users As List(Of TSheetUser) = MyTSheetsModule.GetUsers("tblQBNames")

        Assert.Equal(7, users.Single().id)
        Assert.Equal("Smith", users.Single().last_name)
        Assert.Equal(New DateTimeOffset(2026, 12, 3, 9, 30, 0, TimeSpan.Zero).LocalDateTime, users.Single().LastModifiedAsDate)
        Dim since As String = Web.HttpUtility.ParseQueryString(TSheetsRequest.Requests.Single().RequestUri.Query)("modified_since")
        ' The module's own DateToTSheetsStr formats the expected value: the stored newest date
        ' plus one second. Because of that extra second, the stored instant itself falls outside
        ' the range asked for.
        Assert.Equal(MyTSheetsModule.DateToTSheetsStr(New Date(2026, 11, 30, 8, 0, 1)), since)
    End Sub

    <Fact>
    Public Sub SendTimeActivity_PostsTheTimesheet_AndAFailedStatusThrows()
        ' The start and end are passed separately, so this object carries only the employee name
        ' and the notes.
        Dim add As New Interop.QBFC16.TimeTrackingAdd
        add.EntityRef.FullName.SetValue("Ann Smith")
        add.Notes.SetValue("Replaced the valve")
        Dim start As New Date(2026, 12, 4, 8, 0, 0)
        ' A 200 status in the per-item result counts as success, so this call returns without
        ' throwing.
        TSheetsRequest.Replies.Enqueue("{""results"":{""timesheets"":{""1"":{""_status_code"":200,""_status_message"":""Created"",""id"":501}}}}")

        MyTSheetsModule.SendTimeActivity(add, start, start.AddHours(2))

        ' DateParseHandling.None keeps end as a raw string, so it can be compared exactly with the
        ' output of DateToTSheetsStr.
        Dim posted = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Newtonsoft.Json.Linq.JObject)(TSheetsRequest.Requests.Single().Body, New Newtonsoft.Json.JsonSerializerSettings With {.DateParseHandling = Newtonsoft.Json.DateParseHandling.None})
        Assert.Equal("POST https://rest.tsheets.com/api/v1/timesheets", TSheetsRequest.Requests.Single().Method & " " & TSheetsRequest.Requests.Single().RequestUri.ToString())
        ' The user id 7 comes from the names row that matches the employee name.
        Assert.Equal(7, CInt(posted("data")(0)("user_id")))
        Assert.Equal("regular", CStr(posted("data")(0)("type")))
        Assert.Equal(MyTSheetsModule.DateToTSheetsStr(start.AddHours(2)), CStr(posted("data")(0)("end")))
        Assert.Equal("Replaced the valve", CStr(posted("data")(0)("notes")))
        ' The timesheet is sent with a start and an end rather than a duration.
        Assert.Null(posted("data")(0)("duration"))

        ' The same call with a 417 item status must throw, and its message joins the name, code,
        ' status message and extra text.
        TSheetsRequest.Replies.Enqueue("{""results"":{""timesheets"":{""1"":{""_status_code"":417,""_status_message"":""Expectation Failed"",""_status_extra"":""Overlapping timesheet""}}}}")
        Dim ex = Assert.Throws(Of Global.ObraVan.SSException)(Sub() MyTSheetsModule.SendTimeActivity(add, start, start.AddHours(2)))
        Assert.Equal("Posting QuickBooks Time Error: Ann Smith, 417 Expectation Failed.  Overlapping timesheet.", ex.Message)
    End Sub

    ''' <summary>
    ''' Answers the requests made to the TSheets address with the next reply queued, and keeps each request.
    ''' </summary>
    Private Class TSheetsRequest
        Inherits WebRequest
        Implements IWebRequestCreate

        ''' <summary>
        ''' These are Shared so the test can queue replies and read requests made by the module's
        ''' own instances. GetResponse takes one reply per call, so if too few are queued, Dequeue
        ''' throws.
        ''' </summary>
        Public Shared ReadOnly Replies As New Queue(Of String)
        Public Shared ReadOnly Requests As New List(Of TSheetsRequest)
        Private mUri As Uri
        Private ReadOnly mBody As New MemoryStream

        ''' <summary>
        ''' WebRequest.Create calls this for each request, and each call gets a new instance with
        ''' its own body buffer.
        ''' </summary>
        Public Function Create(ByVal uri As Uri) As WebRequest Implements IWebRequestCreate.Create
            Return New TSheetsRequest With {.mUri = uri}
        End Function

        Public Overrides ReadOnly Property RequestUri As Uri
            Get
                Return mUri
            End Get
        End Property

        ''' <summary>
        ''' Overriding these gives the module properties it can set, where the base WebRequest
        ''' members would throw NotImplementedException.
        ''' </summary>
        Public Overrides Property Method As String = "GET"
        Public Overrides Property Headers As WebHeaderCollection = New WebHeaderCollection
        Public Overrides Property ContentType As String
        Public Overrides Property ContentLength As Long
        Public Overrides Property Credentials As ICredentials
        Public Overrides Property Proxy As IWebProxy

        ''' <summary>
        ''' ToArray reads the whole buffer whatever the stream's position, and it still works after
        ''' the module has written and closed the stream.
        ''' </summary>
        Public ReadOnly Property Body As String
            Get
                Return Text.Encoding.UTF8.GetString(mBody.ToArray())
            End Get
        End Property

        Public Overrides Function GetRequestStream() As Stream
            Return mBody
        End Function

        ''' <summary>
        ''' A request is logged only when its response is asked for, so Requests holds, in order,
        ''' just the calls that got an answer.
        ''' </summary>
        Public Overrides Function GetResponse() As WebResponse
            Requests.Add(Me)
            Return New Reply(Replies.Dequeue())
        End Function

        Private Class Reply
            Inherits WebResponse
            Private ReadOnly mBytes As Byte()
            Public Sub New(ByVal json As String)
                mBytes = Text.Encoding.UTF8.GetBytes(json)
            End Sub
            Public Overrides Function GetResponseStream() As Stream
                ' Each call returns a new stream, so the reply can be read from the start every
                ' time.
                Return New MemoryStream(mBytes)
            End Function
            ''' <summary>
            ''' The setter ignores its value, and the length reported is always the reply's byte
            ''' count.
            ''' </summary>
            Public Overrides Property ContentLength As Long
                Get
                    Return mBytes.Length
                End Get
                Set(value As Long)
                End Set
            End Property
            Public Overrides ReadOnly Property Headers As WebHeaderCollection = New WebHeaderCollection
        End Class
    End Class

End Class
