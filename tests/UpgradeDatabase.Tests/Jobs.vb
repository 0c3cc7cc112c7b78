Imports System.IO
Imports System.Reflection
Imports UpgradeDatabase

''' <summary>
''' The jobs of 004 as the front end starts them (CreateObject by ProgId, the members it calls), on
''' the SQL Server stand-in (stubs/SqlServer), each on its own database.
''' </summary>
Public Class Jobs

    ''' <summary>The stand-in's address as serve.sh starts it; any login is accepted there.</summary>
    Friend Shared ReadOnly Server As String = If(Environment.GetEnvironmentVariable("SQLSERVER_STANDIN"), "127.0.0.1,14330")

    ''' <summary>
    ''' Scans the Database assembly for the type whose ProgId attribute matches and builds it with
    ''' its parameterless constructor; First throws if no type carries that ProgId.
    ''' </summary>
    Friend Shared Function Create(progId As String) As Object
        Dim t = GetType(Database).Assembly.GetTypes().First(
            Function(x) x.GetCustomAttributes(GetType(Runtime.InteropServices.ProgIdAttribute), False).
                Cast(Of Runtime.InteropServices.ProgIdAttribute)().Any(Function(a) a.Value = progId))
        Return Activator.CreateInstance(t)
    End Function

    ''' <summary>A new empty database on the stand-in, and the CylaRen.Database pointed at it.</summary>
    Friend Shared Function New_Database(name As String) As Database
        ' As the front end does: server and login only, so the drop and create run from master.
        Dim db As Database = CType(Create("CylaRen.Database"), Database)
        db.ServerName = Server
        db.UserName = "sa"
        db.Password = "test"
        db.New_Sql_Server_Database(name)
        ' DatabaseName is set only after the create, so every later call on this object runs
        ' against the new database.
        db.DatabaseName = name
        Return db
    End Function

    Friend Shared Function Blank_Database(name As String, withData As Boolean) As Database
        Dim db = New_Database(name)
        ' Reached late-bound as Object, so TargetDb and Create_Blank_Database resolve at run time;
        ' TargetDb is set before the create call, which uses it.
        Dim conv As Object = Create("SmartService.NewDatabase")
        conv.TargetDb = db
        ' True asks for the demo rows, such as the DEMO user; the call reports success as a
        ' Boolean.
        Assert.True(conv.Create_Blank_Database(withData))
        Return db
    End Function

    ''' <summary>
    ''' The ODBC string that the version check and the utility take, built from the same server and
    ''' this database's name.
    ''' </summary>
    Friend Shared Function Odbc(db As Database) As String
        Return String.Format("DRIVER=SQL Server;SERVER={0};DATABASE={1};UID=sa;PWD=test", Server, db.DatabaseName)
    End Function

    <Fact>
    Public Sub Create_Blank_Database_makes_the_schema_stamps_the_version_and_adds_the_demo_user()
        ' One column, view, function, procedure and trigger are probed as samples of the schema,
        ' and the version stamp must read the current version.
        Dim db = Blank_Database("ud_blank", True)
        Assert.True(db.Field_Exists("tblTimeStamps", "SplitId"))
        Assert.True(db.View_Exists("vwTimestampTotal"))
        Assert.True(db.Function_Exists("fnFormatCurrency"))
        Assert.True(db.Stored_Procedure_Exists("uspBackupNow"))
        Assert.True(db.Trigger_Exists("trgCustomerObsoleteTimeFields"))
        Using dt = db.Execute_DataTable("select db_version, MinSS, Converted132 from USysInfo")
            Assert.Equal("1.0.207", dt.Rows(0)("db_version").ToString)
            Assert.Equal("10.99", dt.Rows(0)("MinSS").ToString)
        End Using
        Assert.Equal(1, db.Execute_Scalar_Integer("select count(*) from tblUser where UInitial = 'DEMO'"))
        ' Seven timestamp event rows come with the schema itself.
        Assert.Equal(7, db.Execute_Scalar_Integer("select count(*) from tblTimeStampEvents"))
        ' The calendar's procedures answer on it: its employees by id and by initials, and a day's job whose date is written as text.
        Dim demo = db.Execute_Scalar_Integer("select UserId from tblUser where UInitial = 'DEMO'")
        Assert.Equal("DEMO", db.Execute_DataTable("exec uspSchedEmployee @Techs = '" & demo & "'").Rows(0)("UInitial").ToString)
        Assert.Equal(demo, CInt(db.Execute_DataTable("exec uspSchedEmployee @EmployeeName = 'DEMO'").Rows(0)("UserId")))
        ' SchedStart 540 minutes gives the 9:00 checked below; the expected Subject is the
        ' customer name with a trailing dash.
        db.Execute_Sql("insert tblCustomer (CName, CIsActive, RecordType, CJobStatus, SchedUserId, SchedDate, SchedStart, SchedEnd) values ('Adams', -1, 2, 1, " & demo & ", '2026-12-14', 540, 600)")
        Using dt = db.Execute_DataTable("exec uspGetScheduler @StartDate = '12/14/2026', @EndDate = '12/14/2026', @TechString = '" & demo & "'")
            Dim job = dt.Select("CName = 'Adams'").Single()
            Assert.Equal(#2026-12-14 09:00#, CDate(job("SchedStart")))
            Assert.Equal("Adams-", job("Subject").ToString)
        End Using
    End Sub

    <Fact>
    Public Sub Check_If_Up_To_Date_runs_each_pending_step_from_an_older_stamp_and_stamps_the_current_version()
        ' Built without demo data, then taken back below to an older state, so the upgrade has
        ' steps to run.
        Dim db = Blank_Database("ud_upgrade", False)
        ' The database as step 127 left it: no Converted132, no timestamp tables and none of the 129-133 objects yet, a job's
        ' times still in its Tm fields. (SQLite drops a column only when it can read every view: two report views go first.)
        db.Execute_Sql("drop view vwReportScheduleAdditionalEmployees; drop view vwReportAudits; alter table USysInfo drop constraint DF_USysInfo_Converted132; alter table USysInfo drop column Converted132")
        db.Execute_Sql("drop view vwTimestampTotal; drop table tblTimeStamps; drop table tblTimeStampEvents; drop view vwCorrespondence; drop function fnTimeMinsToHrs")
        db.Execute_Sql("update USysInfo set db_version = '1.0.127'")
        ' Identity insert lets the test choose UserId 2, which the job row below names as
        ' SchedUserId.
        db.Execute_Sql("set identity_insert tblUser on; insert tblUser (UserId, UInitial, UIsActive, UFullName) values (2, 'JD', -1, 'John Doe'); set identity_insert tblUser off")
        ' The Tm fields hold only a time of day on a placeholder date while SchedDate holds the
        ' day, so the conversion must join them into 9:00 to 11:15 on the job's day.
        db.Execute_Sql("insert tblCustomer (CName, CIsActive, RecordType, SchedUserId, SchedDate, TmJobStart, TmJobEnd, TmJobDesc) values ('Adams', -1, 2, 2, '2026-12-14', '1899-12-30 09:00', '1899-12-30 11:15', 'Roof')")
        ' Filters on two fields, fld1 on Job Start and fld2 on Job Status, so the test can tell
        ' which one the conversion clears.
        db.Execute_Sql("insert tblReportLayout (rptName, fld1, fltr1, fld2, fltr2) values ('Hours', 'Job Start', '([Job Start] > 1)', 'Job Status', '([Job Status] = ''Done'')')")
        ' The upgrade raises two message boxes; the answerer presses OK on each so the call can
        ' finish without a user.
        Using boxes As New MessageBoxAnswerer
            Assert.Equal(IDatabase.VERSION_CHECK_RESULT.Updated, db.Check_If_Up_To_Date(Odbc(db), 0))
            Assert.Equal(2, boxes.Count)
        End Using
        Assert.Equal("1.0.207", db.Execute_DataTable("select db_version from USysInfo").Rows(0)(0).ToString)
        ' The dropped event table comes back with its seven rows.
        Assert.Equal(7, db.Execute_Scalar_Integer("select count(*) from tblTimeStampEvents"))
        Assert.True(db.Field_Exists("tblTimeStamps", "RegularMins"))
        Assert.True(db.View_Exists("vwCorrespondence"))
        Assert.True(db.Function_Exists("fnTimeMinsToHrs"))
        ' Step 134 (uspConvert132) moved the job's times to a stamp on its day.
        Using dt = db.Execute_DataTable("select StartTime, EndTime from tblTimeStamps where TimeStampEventId = 4 and [Description] = 'Roof'")
            Assert.Equal(#2026-12-14 09:00#, CDate(dt.Rows(0)("StartTime")))
            Assert.Equal(#2026-12-14 11:15#, CDate(dt.Rows(0)("EndTime")))
        End Using
        ' ... and cleared the filter on the old field with its field, but not the other one.
        Using dt = db.Execute_DataTable("select fld1, fltr1, fltr2 from tblReportLayout where rptName = 'Hours'")
            Assert.True(dt.Rows(0).IsNull("fld1") AndAlso dt.Rows(0).IsNull("fltr1"))
            Assert.Equal("([Job Status] = 'Done')", dt.Rows(0)("fltr2").ToString)
        End Using
        ' The flag column dropped above is back and reads 1 once the conversion has run.
        Assert.Equal(1, db.Execute_Scalar_Integer("select Converted132 from USysInfo"))
    End Sub

    <Fact>
    Public Sub Check_If_Up_To_Date_returns_at_once_on_a_current_database_and_overrides_a_newer_one()
        Dim db = New_Database("ud_current")
        ' A USysInfo with only id and db_version is enough for the check on a current database.
        db.Execute_Sql("create table USysInfo (id nvarchar(255) not null, db_version nvarchar(50) not null); insert USysInfo values ('1', '1.0.207')")
        Using boxes As New MessageBoxAnswerer
            ' A matching version returns OK at once, and no message box comes up.
            Assert.Equal(IDatabase.VERSION_CHECK_RESULT.OK, db.Check_If_Up_To_Date(Odbc(db), 0))
            Assert.Equal(0, boxes.Count)
            ' 1.0.1000 is newer than 1.0.207 by number, though not as text.
            db.Execute_Sql("update USysInfo set db_version = '1.0.1000'")
            ' Compared part by part as numbers, 1000 > 207 in the last part, so the stored version
            ' counts as newer; one box comes up and the result is Override, with the stamp left as
            ' it was.
            Assert.Equal(IDatabase.VERSION_CHECK_RESULT.Override, db.Check_If_Up_To_Date(Odbc(db), 0))
            Assert.Equal(1, boxes.Count)
        End Using
        Assert.Equal("1.0.1000", db.Execute_DataTable("select db_version from USysInfo").Rows(0)(0).ToString)
    End Sub

    <Fact>
    Public Sub New_Sql_Server_Database_replaces_an_existing_database()
        Dim db = New_Database("ud_new")
        db.Execute_Sql("create table tblOld (Id int)")
        ' A second New_Database with the same name drops and recreates it; the first object still
        ' names that database, so its checks see the new, empty one.
        New_Database("ud_new")
        Assert.True(db.Database_Exists("ud_new"))
        Assert.False(db.Table_Exists("tblOld"))
    End Sub

    <Fact>
    Public Sub New_Fleet_Db_creates_the_blank_offline_database_on_the_local_instance()
        ' New_Fleet_Db sets ServerName and DatabaseName by itself: the expected server is this
        ' machine's name with a fixed instance name.
        Dim db As Object = Create("CylaRen.Database")
        db.New_Fleet_Db(True)
        Assert.Equal(My.Computer.Name & "\cylaren", db.ServerName)
        Assert.Equal("SSOfflineFleet", db.DatabaseName)
        Assert.Equal("1.0.207", db.Execute_DataTable("select db_version from USysInfo").Rows(0)(0).ToString)
    End Sub

    <Fact>
    Public Sub Insert_Default_Reports_adds_the_stock_report_layouts()
        Dim db = New_Database("ud_reports")
        ' Only the report layout table is created, from its own create-table SQL at the current
        ' version, so the defaults are inserted into an otherwise empty database.
        db.Execute_Sql(New tblReportLayout(Nothing, db).Create_Table_Sql(Conversion.CurrentDbVersion))
        Dim conv As Object = Create("SmartService.NewDatabase")
        conv.TargetDb = db
        Assert.True(conv.Insert_Default_Reports())
        Assert.True(db.Execute_Scalar_Integer("select count(*) from tblReportLayout") > 0)
        ' A stock "=" criterion and its stored filter name the same value.
        Assert.Equal(0, db.Execute_Scalar_Integer("select count(*) from tblReportLayout where fld1Op = '=' and replace(fltr1, ' ', '') <> replace('([' + fld1 + ']=''' + fld1Val1 + ''')', ' ', '')"))
    End Sub

    <Fact>
    Public Sub RunUtility_CleanRaldaVia74_removes_posted_queue_rows_and_activity_blobs()
        Dim db = New_Database("ud_clean")
        ' Two queue rows, one posted and one not, and two activity rows, one holding data and one
        ' null.
        db.Execute_Sql("create table raldaVia_Queue (Id int, PostedDate datetime null)")
        db.Execute_Sql("create table raldaVia_Activity (Id int, ActivityData varbinary(max) null)")
        db.Execute_Sql("insert raldaVia_Queue values (1, getdate()); insert raldaVia_Queue values (2, null)")
        db.Execute_Sql("insert raldaVia_Activity values (1, 0x0102); insert raldaVia_Activity values (2, null)")
        Dim utility As Object = Create("CylaRen.Database")
        ' Run through a second object that has only the ODBC string, so the utility opens its own
        ' connection to the database.
        utility.RunUtility("CleanRaldaVia74", Odbc(db), 0)
        ' Only the posted queue row is deleted; both activity rows stay, with their data cleared
        ' to null.
        Assert.Equal(1, db.Execute_Scalar_Integer("select count(*) from raldaVia_Queue"))
        Assert.Equal(0, db.Execute_Scalar_Integer("select count(*) from raldaVia_Queue where PostedDate is not null"))
        Assert.Equal(2, db.Execute_Scalar_Integer("select count(*) from raldaVia_Activity"))
        Assert.Equal(0, db.Execute_Scalar_Integer("select count(*) from raldaVia_Activity where ActivityData is not null"))
    End Sub

    <Fact>
    Public Sub OleObjectExtraction_writes_an_embedded_document_and_marks_its_row()
        Dim db = New_Database("ud_ole")
        db.Execute_Sql("create table tblCorrespondence (XCounter int, XFileName nvarchar(255) null, Exported smallint null)")
        db.Execute_Sql("insert tblCorrespondence (XCounter) values (7)")
        ' An embedded WordPad object: the 20-byte OLE header, its name and class, then the document.
        Dim name = Text.Encoding.ASCII.GetBytes("Letter" & Chr(0))
        Dim cls = Text.Encoding.ASCII.GetBytes("WordPad.Document.1" & Chr(0))
        Dim blob As New MemoryStream
        Dim w As New BinaryWriter(blob)
        ' Field sizes add up to 2+2+4+2+2+2+2+4 = 20 bytes, and the name offset 20 and class
        ' offset 20 + name length point just past the header and just past the name.
        w.Write(CShort(&H1C15)) : w.Write(CShort(20)) : w.Write(2) : w.Write(CShort(name.Length)) : w.Write(CShort(cls.Length))
        w.Write(CShort(20)) : w.Write(CShort(20 + name.Length)) : w.Write(0)
        ' New Byte(40) is 41 zero bytes between the class and the document; the text after the
        ' RTF's closing brace must not reach the file.
        w.Write(name) : w.Write(cls) : w.Write(New Byte(40) {}) : w.Write(Text.Encoding.ASCII.GetBytes("{\rtf1 {\b Hello}}trailing"))
        Dim table As New DataTable
        ' Columns as the extraction reads them: an empty file name, counter 7, a list id naming
        ' the subfolder, and the blob as bytes.
        For Each col In {"XFileName", "XCounter", "CListId"}
            table.Columns.Add(col)
        Next
        table.Columns.Add("XPicture", GetType(Byte()))
        table.Rows.Add(DBNull.Value, "7", "C1", blob.ToArray)
        Dim folder = Path.Combine(Path.GetTempPath(), "ud_ole_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Call New OleObjectExtraction(db, table, folder).Do_It()
        ' The file goes in a folder named by CListId and is named from the object name and
        ' counter, so Letter and 7 give Letter 7.rtf, holding the RTF up to its closing brace.
        Assert.Equal("{\rtf1 {\b Hello}}", File.ReadAllText(Path.Combine(folder, "C1", "Letter 7.rtf")))
        ' The tblCorrespondence row with counter 7 gets the new file name and Exported set to 1.
        Assert.Equal("Letter 7.rtf", db.Execute_DataTable("select XFileName from tblCorrespondence where Exported = 1").Rows(0)(0).ToString)
    End Sub

End Class

''' <summary>
''' Answers every message box that comes up while it lives by pressing its first button (OK), as
''' the user at the screen would, and counts them.
''' </summary>
Friend Class MessageBoxAnswerer
    Implements IDisposable

    ''' <summary>
    ''' The number of boxes answered, read by the test after the call under test returns.
    ''' </summary>
    Public Count As Integer
    ''' <summary>
    ''' A Windows Forms timer ticks through the UI message loop, so it still fires while a modal box
    ''' runs its own loop on the same thread.
    ''' </summary>
    Private ReadOnly m_Timer As New Timer With {.Interval = 100}

    Public Sub New()
        AddHandler m_Timer.Tick, AddressOf Answer
        m_Timer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        ' Boxes are found by their form's type name and copied to a list first, since clicking
        ' closes a form and changes OpenForms during the loop.
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
            ' The first Button among the form's controls is taken as OK; a box without one is
            ' skipped and not counted.
            Dim ok = f.Controls.OfType(Of Button)().FirstOrDefault()
            If ok IsNot Nothing Then
                Count += 1
                ok.PerformClick()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the timer stops the ticks, so boxes that come up after the Using block are
        ' left for the user.
        m_Timer.Dispose()
    End Sub
End Class
