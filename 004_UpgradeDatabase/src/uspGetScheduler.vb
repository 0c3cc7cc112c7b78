''' <summary>
''' Generates the T-SQL script that creates the uspGetScheduler stored procedure, passing the
''' procedure name and both Database objects to TableBase and flagging the object as a procedure.
''' Create_Table_Sql returns the full create script only when the supplied version is at least
''' 1.0.192, and an empty string otherwise. The generated procedure gathers calendar events of
''' several kinds into a table variable and copies a filtered set into a temporary table. A chain of
''' updates then adds colors, texts, totals and link flags, and the rows come back ordered by user
''' name and start time. Every event kind shares one positional column layout, so each insert
''' depends on the exact column order of the declared tables.
''' </summary>
Public Class uspGetScheduler
    Inherits TableBase

    ''' <summary>
    ''' Both Database arguments and the fixed object name go straight to the TableBase constructor.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetScheduler", pSource, pTarget)
        ' Set after MyBase.New has run, so this is the value in effect once construction finishes.
        IsProc = True
    End Sub

    ''' <summary>
    ''' Builds the procedure text line by line; pCheckVerision is used both for the version gate and
    ''' as the version written into the script's header comment.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        ' One builder collects every line, and AppendLine ends each with a newline so the SQL
        ' statements stay separate.
        Dim S As New System.Text.StringBuilder
        ' Version compares each numeric part rather than the text, so "1.0.200" and "1.0.1000"
        ' pass while "1.0.191" does not; a string that is not a valid version makes the Version
        ' constructor throw before anything is built.
        If New Version(pCheckVerision) >= New Version("1.0.192") Then
            ' Drop_Object is invoked only when the version gate passes, and before any script text
            ' is appended.
            Drop_Object()
            ' The header embeds DateTime.Now in the current culture's format, so calls made at
            ' different times produce different text even for the same version.
            S.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & DateTime.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
            ' Every parameter has a default, so callers may omit any of them; a null @startDate or
            ' @endDate makes every date comparison below unknown, so no date-filtered rows
            ' qualify.
            S.AppendLine("create procedure dbo.uspGetScheduler(@startDate datetime = null, @endDate datetime = null, @techString nvarchar(max) = null, @assetsString nvarchar(max) = null, @colorByTimestamp smallint = 0)")
            S.AppendLine("As")
            ' These three flags are read once from the setup table and then decide which history,
            ' job-total and history-total blocks run.
            S.AppendLine("declare @includeHistory smallint")
            S.AppendLine("declare @showHistoryBy smallint")
            S.AppendLine("declare @includeJobTotal smallint")
            ' Every event kind is written here first; the columns must keep the same order and
            ' types as #temp further down, because rows are inserted without column lists and
            ' later copied with select *.
            S.AppendLine("declare @temp table(")
            S.AppendLine("    CustomerID uniqueidentifier null,")
            S.AppendLine("    EventID uniqueidentifier not null,")
            S.AppendLine("    UFullName nvarchar(255) null,")
            S.AppendLine("    SchedUser nvarchar(255) null,")
            S.AppendLine("    SchedStart datetime null,")
            S.AppendLine("    SchedEnd datetime null,")
            S.AppendLine("    Total decimal(38, 4) null,")
            S.AppendLine("    CountOf bigint null,")
            S.AppendLine("    TaxableAmount decimal(38, 4) null, ")
            S.AppendLine("    NonTaxableAmount decimal(38, 4) null,")
            S.AppendLine("    Duration int null,")
            S.AppendLine("    SchedUserId int null,")
            S.AppendLine("    SchedCallAhead smallint null,")
            S.AppendLine("    SchedConfirmed smallint null,")
            S.AppendLine("    SchedColor int null,")
            S.AppendLine("    SchedColorCategory nvarchar(255) null,")
            S.AppendLine("    CListID nvarchar(50) null,")
            S.AppendLine("    RecordType tinyint null,")
            S.AppendLine("    CSPostalCode nvarchar(30) null,")
            S.AppendLine("    CFullName nvarchar(4000) null,")
            S.AppendLine("    CName nvarchar(4000) null,")
            S.AppendLine("    CPhone nvarchar(30) null,")
            S.AppendLine("    CSCity nvarchar(255) null,")
            S.AppendLine("    SchedRecur smallint null,")
            S.AppendLine("    JobType int not null,")
            S.AppendLine("    CClass nvarchar(255) null,")
            S.AppendLine("    CTypeRef nvarchar(255) null,")
            S.AppendLine("    CJobTypeRef nvarchar(255) null,")
            S.AppendLine("    CLocation nvarchar(50) null,")
            S.AppendLine("    CSState nvarchar(255) null,")
            S.AppendLine("    CMapCode nvarchar(50) null,")
            S.AppendLine("    [Subject] nvarchar(max) null,")
            S.AppendLine("    Location nvarchar(max) null,")
            S.AppendLine("    Body nvarchar(Max) null,")
            S.AppendLine("    Locked int not null,")
            S.AppendLine("    AssetID uniqueidentifier null,")
            S.AppendLine("    Linked smallint null,")
            ' Filled only by the color-by-timestamp step near the end; every insert puts null
            ' here.
            S.AppendLine("    TimeStampValue nvarchar(50)")
            S.AppendLine(")")
            S.AppendLine("")
            S.AppendLine("--Event Types (JobType field) None=0, Job=1, AdditionalEmpoyee=2, CustomDate=3, AdditionalCustomDate=4, History=5, Reminder=6, PhoneCall=7, AssetUsage=8, AssetUsageCustomDate=9, ProspectJob=10")
            S.AppendLine("--Show history by (ShowHistoryBy field) By timestamp = 0, By schedule date and time = 1")
            S.AppendLine("")
            ' Stops each insert and update from sending a row-count message, so the caller sees
            ' only the final result set.
            S.AppendLine("set nocount on")
            ' Converting through style 101 text and back to datetime drops the time of day, so an
            ' input of 14:30 becomes midnight of the same day; the same happens to @endDate on the
            ' next line.
            S.AppendLine("set @startDate = convert(varchar(20), @startDate, 101)")
            S.AppendLine("set @endDate = convert(varchar(20), @endDate, 101)")
            ' top 1 without an order takes whichever row the engine returns first; if the setup
            ' table is empty, all three flags stay null, so no block that tests them runs.
            S.AppendLine("select top 1 @includeHistory = ShowHistory, @showHistoryBy = ShowHistoryBy, @includeJobTotal = ShowSummaryJobTotal from dbo.tblSetupScheduler")
            S.AppendLine("")
            ' When an asset list is given, only the two asset event kinds are collected and every
            ' other kind, history included, is skipped; the technician filter below still applies
            ' to these rows if @techString is also given.
            S.AppendLine("if @assetsString is not null")
            S.AppendLine("begin")
            S.AppendLine("    --AssetUsage")
            S.AppendLine("    insert into @temp ")
            ' EventID is the asset-usage row Id while CustomerID still identifies the job;
            ' SchedUser holds the user's initials.
            S.AppendLine("    select c.CustomerID, au.Id EventID, u.UFullName, u.UInitial SchedUser")
            ' dateadd with n adds minutes, so SchedStart and SchedEnd are minute offsets into
            ' SchedDate; with 540 and 600 the event runs 09:00 to 10:00 and Duration below is 60.
            S.AppendLine("        , dateadd(n, c.SchedStart, c.SchedDate) SchedStart")
            S.AppendLine("        , dateadd(n, c.SchedEnd, c.SchedDate) SchedEnd")
            ' The four money and count columns start at 0 and are only replaced later when job
            ' totals are enabled.
            S.AppendLine("        , 0 Total, 0 Countof, 0 TaxableAmount, 0 NonTaxableAmount  ")
            S.AppendLine("        , (c.SchedEnd - c.SchedStart) Duration")
            ' The bare null fills SchedColorCategory, which the final color-category update sets.
            S.AppendLine("        , c.SchedUserId, c.SchedCallAhead, c.SchedConfirmed, c.SchedColor, null, c.CListID, c.RecordType, c.CSPostalCode, c.CFullName, c.CName")
            S.AppendLine("        , c.CPhone, c.CSCity, c.SchedRecur, 8 JobType, c.CClass, c.CTypeRef, c.CJobTypeRef, c.CLocation, c.CSState, c.CMapCode")
            S.AppendLine("        , Null [Subject], Null Location, Null Body")
            ' The trailing 0 and Null fill Linked and TimeStampValue, which the link-flag and
            ' timestamp-color steps may change later.
            S.AppendLine("        , 0 Locked, au.AssetID, 0, Null ")
            ' One row is produced per asset-usage record of a job, so a job with three assets
            ' yields three rows sharing its CustomerID.
            S.AppendLine("    from tblCustomer c join tblUser u on u.UserId = c.SchedUserId join tblAssetUsage au on au.CustomerId = c.CustomerId ")
            ' Only customers with RecordType 2, Deleted 0 and CIsActive -1 whose SchedDate lies
            ' between the truncated bounds are kept.
            S.AppendLine("    where Deleted = 0 and CIsActive = -1 and SchedDate >= @startDate and SchedDate <= @endDate and RecordType = 2 and c.CIsActive = -1")
            S.AppendLine("")
            S.AppendLine("    --AssetUsageCustomDate")
            S.AppendLine("    insert into @temp ")
            ' Each custom date of a job is paired with every asset-usage row of the same customer,
            ' so two custom dates and two assets give four rows.
            S.AppendLine("    select c.CustomerID, j.ID EventID, u.UFullName, u.UInitial SchedUser")
            S.AppendLine("        , dateadd(n, j.CustomStart, j.CustomDate) SchedStart")
            S.AppendLine("        , dateadd(n, j.CustomEnd, j.CustomDate) SchedEnd")
            S.AppendLine("        , 0 Total, 0 Countof, 0 TaxableAmount, 0 NonTaxableAmount  ")
            S.AppendLine("        , (j.CustomEnd - j.CustomStart) Duration")
            ' User and color come from the custom-date row here, not from the customer row.
            S.AppendLine("        , j.CustomUserId SchedUserId, c.SchedCallAhead, c.SchedConfirmed, j.SchedColor, null, c.CListID, c.RecordType, c.CSPostalCode, c.CFullName, c.CName")
            S.AppendLine("        , c.CPhone, c.CSCity, c.SchedRecur, 9 JobType, c.CClass, c.CTypeRef, c.CJobTypeRef, c.CLocation, c.CSState, c.CMapCode")
            S.AppendLine("        , Null [Subject], Null Location, Null Body")
            S.AppendLine("        , 0 Locked, au.AssetID, 0, Null")
            S.AppendLine("    from tblCustomer c join dbo.tblJobCustomDates j on c.CustomerId = j.CustomerId join tblUser u on u.UserId = j.CustomUserId join tblAssetUsage au on au.CustomerId = c.CustomerId ")
            ' Unlike the AssetUsage block, no RecordType filter applies to these rows.
            S.AppendLine("    where Deleted = 0 and CIsActive = -1 and j.CustomDate >= @startDate and j.CustomDate <= @endDate")
            ' Without an asset list, reminders, phone calls, jobs, prospects, custom dates,
            ' history and additional-employee events are all collected.
            S.AppendLine("end else begin")
            S.AppendLine("    --Reminder, PhoneCall ")
            S.AppendLine("    insert into @temp ")
            S.AppendLine("    select c.CustomerID, h.Id EventID, u.UFullName, u.UInitial SchedUser")
            ' XDueTime and XDueEnd are minute offsets added to xDueDate, the same way job start
            ' and end are built.
            S.AppendLine("        , dateadd(n, h.XDueTime, h.xDueDate) SchedStart")
            S.AppendLine("        , dateadd(n, h.XDueEnd, h.xDueDate) SchedEnd")
            S.AppendLine("        , 0 Total, 0 Countof, 0 TaxableAmount, 0 NonTaxableAmount  ")
            S.AppendLine("        , h.XDueEnd - h.XDueTime Duration")
            S.AppendLine("        , u.UserId SchedUserId, c.SchedCallAhead, c.SchedConfirmed, c.SchedColor, null, c.CListID, c.RecordType, c.CSPostalCode, c.CFullName, c.CName")
            ' Per the JobType legend, XType 1 becomes PhoneCall (7) and XType 2, the only other
            ' value the where clause lets through, becomes Reminder (6).
            S.AppendLine("        , c.CPhone, c.CSCity, c.SchedRecur, case when h.Xtype = 1 then 7 else 6 end JobType, c.CClass, c.CTypeRef, c.CJobTypeRef, c.CLocation, c.CSState, c.CMapCode")
            ' The correspondence description is stored as Body; the later schedule-body update
            ' skips types 6 and 7 so this text is kept.
            S.AppendLine("        , Null [Subject], Null Location, h.XDescription Body")
            S.AppendLine("        , 0 Locked, null, 0, Null ")
            ' Left joins keep correspondence that has no matching customer or assignee; such rows
            ' carry null customer fields and a null SchedUserId, which the technician filter can
            ' never match.
            S.AppendLine("    from dbo.tblCorrespondence h left join tblCustomer c on c.CustomerId = h.CustomerId left join tblUser u on u.UserId = h.XAssignedTo ")
            ' The "or is null" tests let those unmatched rows through, because Deleted = 0 alone
            ' is not true for null; only items with XComplete 0 are shown.
            S.AppendLine("    where (Deleted = 0 or Deleted is null) and (CIsActive = -1 or CIsActive is null) and h.XDueDate >= @startDate and h.XDueDate <= @endDate and h.XType in (1, 2) and h.XComplete = 0")
            S.AppendLine("")
            S.AppendLine("    --Job")
            S.AppendLine("    insert into @temp ")
            ' A job's EventID is its CustomerId, so both columns hold the same value and later
            ' color and body lookups for jobs key on CustomerID.
            S.AppendLine("    select c.CustomerID, c.CustomerId EventID, u.UFullName, u.UInitial SchedUser")
            S.AppendLine("        , dateadd(n, c.SchedStart, c.SchedDate) SchedStart")
            S.AppendLine("        , dateadd(n, c.SchedEnd, c.SchedDate) SchedEnd")
            S.AppendLine("        , 0 Total, 0 Countof, 0 TaxableAmount, 0 NonTaxableAmount ")
            S.AppendLine("        , (c.SchedEnd - c.SchedStart) Duration")
            S.AppendLine("        , c.SchedUserId, c.SchedCallAhead, c.SchedConfirmed, c.SchedColor, null, c.CListID, c.RecordType, c.CSPostalCode, c.CFullName, c.CName")
            S.AppendLine("        , c.CPhone, c.CSCity, c.SchedRecur, 1 JobType, c.CClass, c.CTypeRef, c.CJobTypeRef, c.CLocation, c.CSState, c.CMapCode")
            S.AppendLine("        , Null [Subject], Null Location, Null Body")
            S.AppendLine("        , 0 Locked, null, 0, Null")
            S.AppendLine("    from tblCustomer c join tblUser u on u.UserId = c.SchedUserId ")
            ' Jobs are RecordType 2 customers scheduled inside the range whose SchedUserId matches
            ' an existing user through the inner join.
            S.AppendLine("    where Deleted = 0 and CIsActive = -1 and SchedDate >= @startDate and SchedDate <= @endDate and RecordType = 2 and c.CIsActive = -1")
            S.AppendLine("")
            S.AppendLine("    --Prospect")
            S.AppendLine("    insert into @temp ")
            ' Prospect rows are built exactly like job rows but come from RecordType 12 and are
            ' tagged JobType 10.
            S.AppendLine("    select c.CustomerID, c.CustomerId EventID, u.UFullName, u.UInitial SchedUser")
            S.AppendLine("        , dateadd(n, c.SchedStart, c.SchedDate) SchedStart")
            S.AppendLine("        , dateadd(n, c.SchedEnd, c.SchedDate) SchedEnd")
            S.AppendLine("        , 0 Total, 0 Countof, 0 TaxableAmount, 0 NonTaxableAmount ")
            S.AppendLine("        , (c.SchedEnd - c.SchedStart) Duration")
            S.AppendLine("        , c.SchedUserId, c.SchedCallAhead, c.SchedConfirmed, c.SchedColor, null, c.CListID, c.RecordType, c.CSPostalCode, c.CFullName, c.CName")
            S.AppendLine("        , c.CPhone, c.CSCity, c.SchedRecur, 10 JobType, c.CClass, c.CTypeRef, c.CJobTypeRef, c.CLocation, c.CSState, c.CMapCode")
            S.AppendLine("        , Null [Subject], Null Location, Null Body")
            S.AppendLine("        , 0 Locked, null, 0, Null")
            S.AppendLine("	from tblCustomer c join tblUser u on u.UserId = c.SchedUserId ")
            S.AppendLine("    where Deleted = 0 and CIsActive = -1 and SchedDate >= @startDate and SchedDate <= @endDate and RecordType = 12")
            S.AppendLine("")
            S.AppendLine("    --CustomDate")
            S.AppendLine("    insert into @temp ")
            ' CustomDate rows use the custom-date ID as EventID, which is why the timestamp-color
            ' step matches types 3 and 4 on EventID instead of CustomerID.
            S.AppendLine("    select c.CustomerID, j.ID EventID, u.UFullName, u.UInitial SchedUser")
            S.AppendLine("        , dateadd(n, j.CustomStart, j.CustomDate) SchedStart")
            S.AppendLine("        , dateadd(n, j.CustomEnd, j.CustomDate) SchedEnd")
            S.AppendLine("        , 0 Total, 0 Countof, 0 TaxableAmount, 0 NonTaxableAmount ")
            S.AppendLine("        , (j.CustomEnd - j.CustomStart) Duration")
            S.AppendLine("        , j.CustomUserId SchedUserId, c.SchedCallAhead, c.SchedConfirmed, j.SchedColor, null, c.CListID, c.RecordType, c.CSPostalCode, c.CFullName, c.CName")
            S.AppendLine("        , c.CPhone, c.CSCity, c.SchedRecur, 3 JobType, c.CClass, c.CTypeRef, c.CJobTypeRef, c.CLocation, c.CSState, c.CMapCode")
            S.AppendLine("        , Null [Subject], Null Location, Null Body")
            S.AppendLine("        , 0 Locked, null, 0, Null")
            S.AppendLine("    from tblCustomer c join dbo.tblJobCustomDates j on c.CustomerId = j.CustomerId join tblUser u on u.UserId = j.CustomUserId ")
            S.AppendLine("    where Deleted = 0 and CIsActive = -1 and j.CustomDate >= @startDate and j.CustomDate <= @endDate")
            S.AppendLine("")
            S.AppendLine("    --Get History Records By Timestamp")
            ' Runs only when the setup flags are -1 and 0; with ShowHistoryBy 1 the scheduled-time
            ' block below runs instead, and any other combination adds no history.
            S.AppendLine("    if @includeHistory = -1 and @showHistoryBy = 0")
            S.AppendLine("    begin")
            S.AppendLine("        --Get History Records By Timestamp")
            S.AppendLine("        insert into @temp ")
            ' This half keeps history entries that have a qualifying timestamp and takes times,
            ' user and duration from it; the where clause drops the rest, so each case expression
            ' takes its timestamp branch.
            S.AppendLine("        select c.CustomerID, h.HistoryId EventID")
            S.AppendLine("            , case when ca.HistoryId is not null then ca.UFullName else u.UFullName end UFullName")
            S.AppendLine("            , case when ca.HistoryId is not null then ca.UInitial else u.UInitial end SchedUser")
            S.AppendLine("            , case when ca.HistoryId is not null then ca.StartTime else h.ScheduledStart end SchedStart")
            S.AppendLine("            , case when ca.HistoryId is not null then ca.EndTime else h.ScheduledEnd end SchedEnd")
            S.AppendLine("            , 0 Total, 0 Countof, 0 TaxableAmount, 0 NonTaxableAmount ")
            S.AppendLine("            , case when ca.HistoryId is not null then datediff(minute, ca.StartTime, ca.EndTime) else datediff(minute, h.ScheduledStart, h.ScheduledEnd) end Duration")
            S.AppendLine("            , case when ca.HistoryId is not null then ca.EmployeeId else u.UserId end SchedUserId")
            S.AppendLine("            , c.SchedCallAhead, c.SchedConfirmed, c.SchedColor, null, c.CListID, c.RecordType, c.CSPostalCode, c.CFullName, c.CName")
            S.AppendLine("            , c.CPhone, c.CSCity, c.SchedRecur, 5 JobType, c.CClass, c.CTypeRef, c.CJobTypeRef, c.CLocation, c.CSState, c.CMapCode")
            S.AppendLine("            , Null [Subject], Null Location, Null Body")
            S.AppendLine("            , -1 Locked, null, 0, null")
            S.AppendLine("        from dbo.tblCustomer c join dbo.tblHistory h on c.CustomerId = h.CustomerId ")
            ' The apply finds timestamps with TimestampEventId 4 recorded by the completing user;
            ' an EndTime exactly at midnight is moved back one second, so a 22:00 start ending at
            ' midnight stays a same-day entry and datediff gives 119 minutes.
            S.AppendLine("            outer apply (select HistoryId, EmployeeId, UInitial, UFullName, StartTime, case when cast(datediff(day, 0, EndTime) as datetime) = EndTime then dateadd(second, -1, EndTime) else EndTime end as EndTime from dbo.tblTimestamps where HistoryId = h.HistoryId and TimestampEventId = 4 and UInitial = h.CompleteUser")
            ' datediff(day, 0, x) is the whole-day count from the base date, so this keeps only
            ' timestamps whose start and adjusted end fall on the same day.
            S.AppendLine("                and datediff(day, 0, StartTime) = datediff(day, 0, case when cast(datediff(day, 0, EndTime) as datetime) = EndTime then dateadd(second, -1, EndTime) else EndTime end)")
            ' Comparing that day count with the datetime bounds turns the count back into a
            ' midnight date, so only timestamps starting on a day inside the range qualify.
            S.AppendLine("                and EndTime >= StartTime and datediff(day, 0, StartTime) >= @startDate and datediff(day, 0, StartTime) <= @endDate) ca")
            S.AppendLine("            left join dbo.tblUser u on h.CompleteUser = u.UInitial")
            ' Each qualifying timestamp yields its own row, so a history entry with two same-day
            ' timestamps appears twice.
            S.AppendLine("        where ca.HistoryId is not null ")
            S.AppendLine("        UNION ALL --is faster than UNION when the two sets are known to be distinct")
            ' This half covers entries with no qualifying timestamp and uses the scheduled start
            ' and end; since both halves test the same apply conditions, an entry shows either its
            ' timestamps or its schedule, never both.
            S.AppendLine("        select c.CustomerID, h.HistoryId EventID")
            S.AppendLine("            , u.UFullName")
            S.AppendLine("            , u.UInitial SchedUser")
            S.AppendLine("            , h.ScheduledStart SchedStart")
            S.AppendLine("            , h.ScheduledEnd SchedEnd")
            S.AppendLine("            , 0 Total, 0 Countof, 0 TaxableAmount, 0 NonTaxableAmount ")
            S.AppendLine("            , datediff(minute, h.ScheduledStart, h.ScheduledEnd) Duration")
            S.AppendLine("            , u.UserId SchedUserId")
            S.AppendLine("            , c.SchedCallAhead, c.SchedConfirmed, c.SchedColor, null, c.CListID, c.RecordType, c.CSPostalCode, c.CFullName, c.CName")
            S.AppendLine("            , c.CPhone, c.CSCity, c.SchedRecur, 5 JobType, c.CClass, c.CTypeRef, c.CJobTypeRef, c.CLocation, c.CSState, c.CMapCode")
            S.AppendLine("            , Null [Subject], Null Location, Null Body")
            S.AppendLine("            , -1 Locked, null, 0, null")
            ' The inner join to tblUser here, unlike the left join in the first half, drops
            ' entries whose CompleteUser matches no user.
            S.AppendLine("        from dbo.tblCustomer c join dbo.tblHistory h on c.CustomerId = h.CustomerId join dbo.tblUser u on h.CompleteUser = u.UInitial ")
            S.AppendLine("            outer apply (select 1 Id from dbo.tblTimestamps where HistoryId = h.HistoryId and TimestampEventId = 4 and UInitial = h.CompleteUser")
            S.AppendLine("                and datediff(day, 0, StartTime) = datediff(day, 0, case when cast(datediff(day, 0, EndTime) as datetime) = EndTime then dateadd(second, -1, EndTime) else EndTime end)")
            S.AppendLine("                and EndTime >= StartTime and datediff(day, 0, StartTime) >= @startDate and datediff(day, 0, StartTime) <= @endDate) ca")
            ' The schedule must lie on one day, end no earlier than it starts and start inside the
            ' range; schedules spanning several days are left out.
            S.AppendLine("        where ca.Id is null and datediff(day, 0, h.ScheduledStart) = datediff(day, 0, h.ScheduledEnd) and h.ScheduledEnd >= h.ScheduledStart and datediff(day, 0, h.ScheduledStart) >= @startDate and datediff(day, 0, h.ScheduledStart) <= @endDate")
            S.AppendLine("")
            S.AppendLine("        --Get History Assigned Records By Timestamp")
            S.AppendLine("        insert into @temp ")
            ' Same two-part pattern, but for each user listed in tblHistoryAssigns, so one history
            ' entry can appear once per assigned user.
            S.AppendLine("        select c.CustomerID, h.HistoryId EventID")
            S.AppendLine("            , case when ca.HistoryId is not null then ca.UFullName else u.UFullName end UFullName")
            S.AppendLine("            , case when ca.HistoryId is not null then ca.UInitial else u.UInitial end SchedUser")
            S.AppendLine("            , case when ca.HistoryId is not null then ca.StartTime else h.ScheduledStart end SchedStart")
            S.AppendLine("            , case when ca.HistoryId is not null then ca.EndTime else h.ScheduledEnd end SchedEnd")
            S.AppendLine("            , 0 Total, 0 Countof, 0 TaxableAmount, 0 NonTaxableAmount ")
            S.AppendLine("            , case when ca.HistoryId is not null then datediff(minute, ca.StartTime, ca.EndTime) else datediff(minute, h.ScheduledStart, h.ScheduledEnd) end Duration")
            S.AppendLine("            , case when ca.HistoryId is not null then ca.EmployeeId else u.UserId end SchedUserId")
            S.AppendLine("            , c.SchedCallAhead, c.SchedConfirmed, c.SchedColor, null, c.CListID, c.RecordType, c.CSPostalCode, c.CFullName, c.CName")
            S.AppendLine("            , c.CPhone, c.CSCity, c.SchedRecur, 5 JobType, c.CClass, c.CTypeRef, c.CJobTypeRef, c.CLocation, c.CSState, c.CMapCode")
            S.AppendLine("            , Null [Subject], Null Location, Null Body")
            S.AppendLine("            , -1 Locked, null, 0, null")
            S.AppendLine("        from dbo.tblCustomer c join dbo.tblHistory h on c.CustomerId = h.CustomerId join dbo.tblHistoryAssigns ha on ha.HistoryId = h.HistoryId ")
            ' Timestamps are matched to the assigned user's initials rather than to the completing
            ' user.
            S.AppendLine("            outer apply (select HistoryId, EmployeeId, UInitial, UFullName, StartTime, case when cast(datediff(day, 0, EndTime) as datetime) = EndTime then dateadd(second, -1, EndTime) else EndTime end as EndTime from dbo.tblTimestamps where HistoryId = h.HistoryId and TimestampEventId = 4 and UInitial = ha.SchedUser")
            S.AppendLine("                and datediff(day, 0, StartTime) = datediff(day, 0, case when cast(datediff(day, 0, EndTime) as datetime) = EndTime then dateadd(second, -1, EndTime) else EndTime end)")
            S.AppendLine("                and EndTime >= StartTime and datediff(day, 0, StartTime) >= @startDate and datediff(day, 0, StartTime) <= @endDate) ca")
            S.AppendLine("            left join dbo.tblUser u on ha.SchedUser = u.UInitial")
            S.AppendLine("        where ca.HistoryId is not null ")
            S.AppendLine("        UNION ALL --is faster than UNION when the two sets are known to be distinct")
            S.AppendLine("        select c.CustomerID, h.HistoryId EventID")
            S.AppendLine("            , u.UFullName")
            S.AppendLine("            , u.UInitial SchedUser")
            S.AppendLine("            , h.ScheduledStart SchedStart")
            S.AppendLine("            , h.ScheduledEnd SchedEnd")
            S.AppendLine("            , 0 Total, 0 Countof, 0 TaxableAmount, 0 NonTaxableAmount ")
            S.AppendLine("            , datediff(minute, h.ScheduledStart, h.ScheduledEnd) Duration")
            S.AppendLine("            , u.UserId SchedUserId")
            S.AppendLine("            , c.SchedCallAhead, c.SchedConfirmed, c.SchedColor, null, c.CListID, c.RecordType, c.CSPostalCode, c.CFullName, c.CName")
            S.AppendLine("            , c.CPhone, c.CSCity, c.SchedRecur, 5 JobType, c.CClass, c.CTypeRef, c.CJobTypeRef, c.CLocation, c.CSState, c.CMapCode")
            S.AppendLine("            , Null [Subject], Null Location, Null Body")
            S.AppendLine("            , -1 Locked, null, 0, null")
            S.AppendLine("        from dbo.tblCustomer c join dbo.tblHistory h on c.CustomerId = h.CustomerId join dbo.tblHistoryAssigns ha on ha.HistoryId = h.HistoryId join dbo.tblUser u on ha.SchedUser = u.UInitial ")
            S.AppendLine("            outer apply (select 1 Id from dbo.tblTimestamps where HistoryId = h.HistoryId and TimestampEventId = 4 and UInitial = ha.SchedUser")
            S.AppendLine("                and datediff(day, 0, StartTime) = datediff(day, 0, case when cast(datediff(day, 0, EndTime) as datetime) = EndTime then dateadd(second, -1, EndTime) else EndTime end)")
            S.AppendLine("                and EndTime >= StartTime and datediff(day, 0, StartTime) >= @startDate and datediff(day, 0, StartTime) <= @endDate) ca")
            S.AppendLine("        where ca.Id is null and datediff(day, 0, h.ScheduledStart) = datediff(day, 0, h.ScheduledEnd) and h.ScheduledEnd >= h.ScheduledStart and datediff(day, 0, h.ScheduledStart) >= @startDate and datediff(day, 0, h.ScheduledStart) <= @endDate")
            S.AppendLine("")
            S.AppendLine("    end")
            S.AppendLine("    ")
            S.AppendLine("	--Get History Records By Scheduled Date And Time")
            ' Shows history only at its scheduled times, ignoring timestamps, first for the
            ' completing user and then for each assigned user.
            S.AppendLine("    if @includeHistory = -1 and @showHistoryBy = 1")
            S.AppendLine("    begin")
            S.AppendLine("         --Get History Records By Scheduled Date And Time")
            S.AppendLine("        insert into @temp ")
            S.AppendLine("        select c.CustomerID, h.HistoryId EventID")
            S.AppendLine("            , u.UFullName")
            S.AppendLine("            , u.UInitial SchedUser")
            S.AppendLine("            , h.ScheduledStart SchedStart")
            S.AppendLine("            , h.ScheduledEnd SchedEnd")
            S.AppendLine("            , 0 Total, 0 Countof, 0 TaxableAmount, 0 NonTaxableAmount ")
            S.AppendLine("            , datediff(minute, h.ScheduledStart, h.ScheduledEnd) Duration")
            S.AppendLine("            , u.UserId SchedUserId")
            S.AppendLine("            , c.SchedCallAhead, c.SchedConfirmed, c.SchedColor, null, c.CListID, c.RecordType, c.CSPostalCode, c.CFullName, c.CName")
            S.AppendLine("            , c.CPhone, c.CSCity, c.SchedRecur, 5 JobType, c.CClass, c.CTypeRef, c.CJobTypeRef, c.CLocation, c.CSState, c.CMapCode")
            S.AppendLine("            , Null [Subject], Null Location, Null Body")
            S.AppendLine("            , -1 Locked, null, 0, null")
            S.AppendLine("        from dbo.tblCustomer c join dbo.tblHistory h on c.CustomerId = h.CustomerId ")
            ' The left join keeps entries whose completing user matches no user, with null user
            ' fields; the assigned-user insert below uses an inner join instead.
            S.AppendLine("            left join dbo.tblUser u on h.CompleteUser = u.UInitial")
            S.AppendLine("        where datediff(day, 0, h.ScheduledStart) = datediff(day, 0, h.ScheduledEnd) and h.ScheduledEnd >= h.ScheduledStart and datediff(day, 0, h.ScheduledStart) >= @startDate and datediff(day, 0, h.ScheduledStart) <= @endDate")
            S.AppendLine("")
            S.AppendLine("        --Get History Assigned Records  By Scheduled Date And Time")
            S.AppendLine("        insert into @temp ")
            S.AppendLine("        select c.CustomerID, h.HistoryId EventID")
            S.AppendLine("            , u.UFullName")
            S.AppendLine("            , u.UInitial SchedUser")
            S.AppendLine("            , h.ScheduledStart SchedStart")
            S.AppendLine("            , h.ScheduledEnd SchedEnd")
            S.AppendLine("            , 0 Total, 0 Countof, 0 TaxableAmount, 0 NonTaxableAmount ")
            S.AppendLine("            , datediff(minute, h.ScheduledStart, h.ScheduledEnd) Duration")
            S.AppendLine("            , u.UserId SchedUserId")
            S.AppendLine("            , c.SchedCallAhead, c.SchedConfirmed, c.SchedColor, null, c.CListID, c.RecordType, c.CSPostalCode, c.CFullName, c.CName")
            S.AppendLine("            , c.CPhone, c.CSCity, c.SchedRecur, 5 JobType, c.CClass, c.CTypeRef, c.CJobTypeRef, c.CLocation, c.CSState, c.CMapCode")
            S.AppendLine("            , Null [Subject], Null Location, Null Body")
            S.AppendLine("            , -1 Locked, null, 0, null")
            S.AppendLine("        from dbo.tblCustomer c join dbo.tblHistory h on c.CustomerId = h.CustomerId join dbo.tblHistoryAssigns ha on ha.HistoryId = h.HistoryId join dbo.tblUser u on ha.SchedUser = u.UInitial ")
            S.AppendLine("        where datediff(day, 0, h.ScheduledStart) = datediff(day, 0, h.ScheduledEnd) and h.ScheduledEnd >= h.ScheduledStart and datediff(day, 0, h.ScheduledStart) >= @startDate and datediff(day, 0, h.ScheduledStart) <= @endDate")
            S.AppendLine("")
            S.AppendLine("    end")
            S.AppendLine("")
            ' One row per user in tblJobAssigns for each scheduled job; these JobType 2 rows are
            ' written with Locked -1, like history.
            S.AppendLine("    --AdditionalEmpoyee")
            S.AppendLine("    insert into @temp")
            S.AppendLine("    select c.CustomerID, c.CustomerId EventID, u.UFullName, u.UInitial SchedUser")
            S.AppendLine("        , dateadd(n, c.SchedStart, c.SchedDate) SchedStart")
            S.AppendLine("        , dateadd(n, c.SchedEnd, c.SchedDate) SchedEnd")
            S.AppendLine("        , 0 Total, 0 Countof, 0 TaxableAmount, 0 NonTaxableAmount ")
            S.AppendLine("        , (c.SchedEnd - c.SchedStart) Duration")
            S.AppendLine("        , a.UserId SchedUserid, c.SchedCallAhead, c.SchedConfirmed, c.SchedColor, null, c.CListID, c.RecordType, c.CSPostalCode, c.CFullName, c.CName")
            S.AppendLine("        , c.CPhone, c.CSCity, c.SchedRecur, 2 JobType, c.CClass, c.CTypeRef, c.CJobTypeRef, c.CLocation, c.CSState, c.CMapCode")
            S.AppendLine("        , Null [Subject], Null Location, Null Body")
            S.AppendLine("        , -1 Locked, null, 0, Null")
            S.AppendLine("    from tblCustomer c join dbo.tblJobAssigns a on a.CustomerId = c.Customerid join tblUser u on u.UserId = a.UserId ")
            ' No RecordType filter applies, so assignments on customers of any record type inside
            ' the range are included.
            S.AppendLine("    where Deleted = 0 and CIsActive = -1 and SchedDate >= @startDate and SchedDate <= @endDate")
            S.AppendLine("")
            S.AppendLine("    --AdditionalCustomDate")
            S.AppendLine("    insert into @temp ")
            ' Each custom date is combined with each job assignment of the same customer, giving
            ' one row per pair.
            S.AppendLine("    select c.CustomerID, j.ID EventID, u.UFullName, u.UInitial SchedUser")
            S.AppendLine("        , dateadd(n, j.CustomStart, j.CustomDate) SchedStart")
            S.AppendLine("        , dateadd(n, j.CustomEnd, j.CustomDate) SchedEnd")
            S.AppendLine("        , 0 Total, 0 Countof, 0 TaxableAmount, 0 NonTaxableAmount ")
            S.AppendLine("        , (j.CustomEnd - j.CustomStart) Duration")
            S.AppendLine("        , a.UserId SchedUserId, c.SchedCallAhead, c.SchedConfirmed, j.SchedColor, null, c.CListID, c.RecordType, c.CSPostalCode, c.CFullName, c.CName")
            S.AppendLine("        , c.CPhone, c.CSCity, c.SchedRecur, 4 JobType, c.CClass, c.CTypeRef, c.CJobTypeRef, c.CLocation, c.CSState, c.CMapCode")
            S.AppendLine("        , Null [Subject], Null Location, Null Body")
            S.AppendLine("        , -1 Locked, null, 0, Null")
            S.AppendLine("    from tblCustomer c join dbo.tblJobCustomDates j on c.CustomerId = j.CustomerId join dbo.tblJobAssigns a on a.CustomerId = c.Customerid join tblUser u on u.UserId = a.UserId ")
            S.AppendLine("    where Deleted = 0 and CIsActive = -1 and j.CustomDate >= @startDate and j.CustomDate <= @endDate")
            S.AppendLine("")
            S.AppendLine("end --if @assetsString is not null else part")
            S.AppendLine("")
            ' Must match @temp column for column, because rows move across with insert ... select
            ' * and no column list.
            S.AppendLine("create table #temp(")
            S.AppendLine("    CustomerID uniqueidentifier null,")
            S.AppendLine("    EventID uniqueidentifier not null,")
            S.AppendLine("    UFullName nvarchar(255) null,")
            S.AppendLine("    SchedUser nvarchar(255) null,")
            S.AppendLine("    SchedStart datetime null,")
            S.AppendLine("    SchedEnd datetime null,")
            S.AppendLine("    Total decimal(38, 4) null,")
            S.AppendLine("    CountOf bigint null,")
            S.AppendLine("    TaxableAmount decimal(38, 4) null, ")
            S.AppendLine("    NonTaxableAmount decimal(38, 4) null,")
            S.AppendLine("    Duration int null,")
            S.AppendLine("    SchedUserId int null,")
            S.AppendLine("    SchedCallAhead smallint null,")
            S.AppendLine("    SchedConfirmed smallint null,")
            S.AppendLine("    SchedColor int null,")
            S.AppendLine("    SchedColorCategory nvarchar(255) null,")
            S.AppendLine("    CListID nvarchar(50) null,")
            S.AppendLine("    RecordType tinyint null,")
            S.AppendLine("    CSPostalCode nvarchar(30) null,")
            S.AppendLine("    CFullName nvarchar(4000) null,")
            S.AppendLine("    CName nvarchar(4000) null,")
            S.AppendLine("    CPhone nvarchar(30) null,")
            S.AppendLine("    CSCity nvarchar(255) null,")
            S.AppendLine("    SchedRecur smallint null,")
            S.AppendLine("    JobType int not null,")
            S.AppendLine("    CClass nvarchar(255) null,")
            S.AppendLine("    CTypeRef nvarchar(255) null,")
            S.AppendLine("    CJobTypeRef nvarchar(255) null,")
            S.AppendLine("    CLocation nvarchar(50) null,")
            S.AppendLine("    CSState nvarchar(255) null,")
            S.AppendLine("    CMapCode nvarchar(50) null,")
            S.AppendLine("    [Subject] nvarchar(max) null,")
            S.AppendLine("    Location nvarchar(max) null,")
            S.AppendLine("    Body nvarchar(Max) null,")
            S.AppendLine("    Locked int not null,")
            S.AppendLine("    AssetID uniqueidentifier null,")
            S.AppendLine("    Linked smallint null,")
            S.AppendLine("    TimeStampValue nvarchar(50)")
            S.AppendLine(")")
            S.AppendLine("")
            ' The technician list takes precedence: when both lists are given, the asset rows
            ' collected above are filtered by user id here and the asset filter is skipped.
            S.AppendLine("if @techString is not null")
            S.AppendLine("begin")
            S.AppendLine("    declare @t table(id int)")
            ' Each comma-separated item returned in txt_value is converted to int, so a
            ' non-numeric item raises a conversion error.
            S.AppendLine("    insert into @t select convert(int, txt_value) from dbo.fnParseText2Table(@techString, ',')")
            ' Rows with a null SchedUserId, such as correspondence without an assignee, never pass
            ' this filter.
            S.AppendLine("    insert into #temp select * from @temp where SchedUserId in (select id from @t)")
            S.AppendLine("    ")
            ' Every row whose CListID also appears on an additional-employee row (JobType 2) in
            ' the filtered set is flagged, the JobType 2 rows included, so a job and its helper
            ' both get Linked -1; a null CListID never matches.
            S.AppendLine("    update #temp set Linked = -1 where CListID in (select a.ClistID from #temp a join #temp b on a.CListID = b.CListID where b.JobType in (2))")
            S.AppendLine("end")
            S.AppendLine("else if @assetsString is not null")
            S.AppendLine("begin")
            S.AppendLine("    declare @a table(id uniqueidentifier)")
            ' Asset items are converted to uniqueidentifier, so each one must be valid GUID text.
            S.AppendLine("    insert into @a select convert(uniqueidentifier, txt_value) from dbo.fnParseText2Table(@assetsString, ',')")
            S.AppendLine("    insert into #temp select * from @temp where AssetID in (select id from @a) ")
            S.AppendLine("    ")
            ' Counts rows per CListID in the filtered set; a CListID with two or more rows, such
            ' as a job using two listed assets, marks all its rows Linked -1, while a single row
            ' keeps 0.
            S.AppendLine("    select ClistID, count(*) [counter] into #temp2 from #temp group by CListID")
            S.AppendLine("    update #temp set Linked = -1 where CListID in (select CListID from #temp2 where [counter] >1)")
            S.AppendLine("end")
            S.AppendLine("else")
            ' Without either list every collected row is copied unfiltered; the final select
            ' orders the output again.
            S.AppendLine("    insert into #temp select * from @temp order by UFullName, SchedStart")
            S.AppendLine("    ")
            ' Indexes the columns the later update joins filter and match on, CustomerID and
            ' EventID together with JobType.
            S.AppendLine("create index ix_temp on #temp (CustomerID, EventID, JobType)")
            S.AppendLine("")
            S.AppendLine("--Get timestamp color value")
            ' Timestamp colors are looked up only for a non-zero @colorByTimestamp; history rows
            ' (JobType 5) never receive one.
            S.AppendLine("if @colorByTimestamp <> 0")
            S.AppendLine("begin")
            S.AppendLine("	if @assetsString is not null")
            S.AppendLine("	begin")
            S.AppendLine("		--AssetUsage, AssetUsageCustomDate")
            S.AppendLine("		update #temp")
            S.AppendLine("		set TimeStampValue = v.TimeStampValue")
            ' Asset rows match the color view on CustomerID and on the row's user.
            S.AppendLine("		from #temp t join dbo.vwTimestampColorValue v on t.CustomerID = v.Eventid and t.SchedUserId = v.EmployeeId ")
            S.AppendLine("		where (t.JobType = 8) or (t.JobType = 9)")
            S.AppendLine("	end else begin")
            S.AppendLine("		--Reminder, PhoneCall, Job, Prospect, AdditionalEmployee ")
            S.AppendLine("		update #temp")
            S.AppendLine("		set TimeStampValue = v.TimeStampValue")
            ' These kinds match on CustomerID, which for jobs equals EventID; reminder and
            ' phone-call rows therefore match on their customer, not on the correspondence item.
            S.AppendLine("		from #temp t join dbo.vwTimestampColorValue v on t.CustomerID = v.Eventid and t.SchedUserId = v.EmployeeId ")
            S.AppendLine("		where (t.JobType = 6) or (t.JobType = 7) or (t.JobType = 1) or (t.JobType = 10) or (t.JobType = 2)")
            S.AppendLine("		")
            S.AppendLine("		--CustomDate, AdditionalCustomDate")
            S.AppendLine("		update #temp")
            S.AppendLine("		set TimeStampValue = v.TimeStampValue")
            ' Custom-date rows match on EventID, which holds the custom-date row ID.
            S.AppendLine("		from #temp t join dbo.vwTimestampColorValue v on t.EventID = v.Eventid and t.SchedUserId = v.EmployeeId ")
            S.AppendLine("		where (t.JobType = 3) or (t.JobType = 4)")
            S.AppendLine("	end")
            S.AppendLine("end")
            S.AppendLine("")
            S.AppendLine("--Get schedule body ")
            S.AppendLine("update #temp")
            S.AppendLine("set [Subject] = v.[Subject], Location = v.Location, Body = v.Body")
            ' An update through an inner join leaves rows without a vwSchedBody match untouched,
            ' so their Subject, Location and Body stay null.
            S.AppendLine("from #temp t join vwSchedBody v on t.CustomerId = v.Customerid")
            ' Types 5, 6 and 7 are excluded: history takes its text from the history view below,
            ' and reminders and phone calls keep the Body copied from their description.
            S.AppendLine("where t.JobType not in (5, 6, 7)")
            S.AppendLine("")
            S.AppendLine("--Get schedule subject and location for reminder and phone call")
            S.AppendLine("--Schedule body is populated already for reminder and phone call")
            S.AppendLine("update #temp")
            S.AppendLine("set [Subject] = v.[Subject], Location = v.Location")
            S.AppendLine("from #temp t join vwSchedBody v on t.CustomerId = v.Customerid")
            S.AppendLine("where (t.JobType = 6) or (t.JobType = 7)")
            S.AppendLine("")
            S.AppendLine("--Get schedule body for history")
            S.AppendLine("if @includeHistory = -1")
            S.AppendLine("begin")
            S.AppendLine("    update #temp")
            S.AppendLine("	set [Subject] = v.[Subject], Location = v.Location, Body = v.Body")
            ' History rows are matched by EventID, which holds the HistoryId.
            S.AppendLine("	from #temp t join vwSchedBodyHistory v on t.EventID = v.HistoryId")
            S.AppendLine("	where t.JobType = 5")
            S.AppendLine("end")
            S.AppendLine("--Get and update job total")
            S.AppendLine("if @includeJobTotal = -1")
            S.AppendLine("begin")
            S.AppendLine("    ")
            S.AppendLine("    --Get job total ")
            S.AppendLine("    update #temp")
            S.AppendLine("    set Total = jt.Total, Countof = jt.Countof, TaxableAmount = jt.TaxableAmount, NonTaxableAmount = jt.NonTaxableAmount")
            ' Because of the left join, rows with no vwJobTotals match get null totals, replacing
            ' the zeros written at insert time.
            S.AppendLine("    from #temp t left join dbo.vwJobTotals jt on t.CustomerId = jt.Customerid")
            S.AppendLine("    where t.JobType not in (5, 6, 7)")
            S.AppendLine("    ")
            S.AppendLine("    --Get job total for reminder and phone call")
            ' Reminder and phone-call rows receive their customer's job totals through the same
            ' customer match.
            S.AppendLine("    update #temp")
            S.AppendLine("    set Total = jt.Total, Countof = jt.Countof, TaxableAmount = jt.TaxableAmount, NonTaxableAmount = jt.NonTaxableAmount")
            S.AppendLine("    from #temp t left join dbo.vwJobTotals jt on t.CustomerId = jt.Customerid")
            S.AppendLine("    where (t.JobType = 6) or (t.JobType = 7)")
            S.AppendLine("    ")
            S.AppendLine("    --Get job total for history")
            S.AppendLine("    if @includeHistory = -1")
            S.AppendLine("    begin")
            S.AppendLine("        update #temp")
            ' History totals come per history entry, and the view's BigCount is stored in Countof.
            S.AppendLine("    	set Total = jt.Total, Countof = jt.BigCount, TaxableAmount = jt.TaxableAmount, NonTaxableAmount = jt.NonTaxableAmount")
            S.AppendLine("    	from #temp t left join dbo.vwGetHistoryItemTotals jt on t.EventID = jt.HistoryId")
            S.AppendLine("    	where t.JobType = 5")
            S.AppendLine("    end")
            S.AppendLine("end")
            S.AppendLine("")
            S.AppendLine("--Get schedule color categories for custom color")
            S.AppendLine("update #temp")
            S.AppendLine("set SchedColorCategory = s.ColorKey")
            ' Only color rows of ColorType 0 are considered; a row whose SchedColor matches none
            ' keeps a null SchedColorCategory.
            S.AppendLine("from #temp t inner join tblSetupSchedulerColor s ON t.SchedColor = s.ColorValue")
            S.AppendLine("where s.ColorType = 0")
            S.AppendLine("")
            ' The caller gets one result set in this order, with every event kind mixed together
            ' and told apart by JobType.
            S.AppendLine("select * from #temp order by UFullName, SchedStart ")
            ' This return status is separate from the result set above.
            S.AppendLine("return 0")
        End If
        ' Returns the built script, or an empty string when the version was below 1.0.192 and
        ' nothing was appended.
        Create_Table_Sql = S.ToString
    End Function

End Class
