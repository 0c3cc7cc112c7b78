' Builds the T-SQL script that recreates dbo.uspiFleetJobsCheckResend. It returns the script only
' when the checked version is at least 1.0.158, and calls Drop_Object first. The procedure first
' repairs legacy raldaVia_Jobs rows. If LimitJobResends is on, it gathers removal-flagged jobs
' into @rem, narrows them to jobs that have production timestamps, and builds in #temFleet the
' active jobs plus those that would be newly sent. Only @rem rows that reappear there survive, and
' those rows get ToBeRemoved cleared. @ids is reused as scratch space between the two timestamp
' passes.
Imports SSSettings.Utility
Imports System.Text
Public Class uspiFleetJobsCheckResend
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspiFleetJobsCheckResend", pSource, pTarget)
        IsProc = True
    End Sub

    ''' <summary>
    ''' The gate matches uspHotlineNewJob's: below 1.0.158 the result is an empty string, and a
    ''' malformed version string makes New Version throw.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.158") Then
            Drop_Object()
            ' @justLegacy = 1 runs only the legacy CustomDateId repair, suppresses its error and
            ' returns 0.
            sb.AppendLine("create procedure dbo.uspiFleetJobsCheckResend(@justLegacy bit = 0) as")
            sb.AppendLine("set nocount on;")
            sb.AppendLine("/*")
            sb.AppendLine("The purpose of this procedure is:")
            sb.AppendLine("1. Run before uspiFleetJobsToRemove and uspiFleetJobsNew.")
            sb.AppendLine("2. Populate legacy 'AssignCustomDates' job records with CustomDateId values so modified uspiFleetJobsNew will treat them properly.")
            sb.AppendLine("3. Identify jobs that would be removed and have production timestamps associated with them.")
            sb.AppendLine("4. Identify jobs that would be sent.")
            sb.AppendLine("5. Identify matching jobs between items 3 and 4 above.  These are active jobs getting resent after work on the job has begun.")
            sb.AppendLine("6. Reset the ToBeRemoved flag on the matching records so they don't get resent.")
            sb.AppendLine("Note that a job with production timestamps flagged to be removed will still be removed if it would not otherwise be resent.")
            sb.AppendLine("Note that changing the assigned device/user will still cause the job to be removed from the old device and sent to the new device regardless of production timestamps.")
            sb.AppendLine("*/")
            sb.AppendLine("")
            sb.AppendLine("--Updating legacy 'AssignCustomDates' records needs done independently of LimitJobResends setting.  Run always instead of only during update database because of unpredictable update scenarios.")
            sb.AppendLine("if exists(select * from dbo.raldaVia_Jobs where ToBeRemoved = 0 and CreateTable = 'AssignCustomDates' and CustomDateId is null)")
            sb.AppendLine("begin")
            ' Matches each legacy row to a custom date by customer, scheduled date and start time,
            ' and copies that date's Id into CustomDateId.
            sb.AppendLine("    update j set CustomDateId = cu.Id")
            sb.AppendLine("    from dbo.raldaVia_Jobs j join dbo.tblJobCustomDates cu on j.CustomerId = cu.CustomerId and j.SchedDate = cu.CustomDate and j.SchedStart = cu.CustomStart")
            sb.AppendLine("    where j.ToBeRemoved = 0 and j.CreateTable = 'AssignCustomDates' and j.CustomDateId is null")
            sb.AppendLine("")
            sb.AppendLine("    --If any were unable to find a match by customer/date/start, then they are effectively orphaned.  Flag them to be removed so they can be resent with CustomDateId value.  Then throw an error so the issue is logged.")
            sb.AppendLine("    if exists(select * from dbo.raldaVia_Jobs where ToBeRemoved = 0 and CreateTable = 'AssignCustomDates' and CustomDateId is null)")
            sb.AppendLine("    begin")
            ' The flag is set before the error is raised. Nothing here wraps the update in a
            ' transaction, so it stays in place even when the call then returns -1.
            sb.AppendLine("        update raldaVia_Jobs set ToBeRemoved = 1 where ToBeRemoved = 0 and CreateTable = 'AssignCustomDates' and CustomDateId is null;")
            sb.AppendLine("        if @justLegacy = 0")
            sb.AppendLine("        begin")
            sb.AppendLine("            RaisError('uspiFleetJobsCheckResend unable to update some legacy AssignCustomDates jobs with CustomDateId.  They were flagged to be removed and may possibly be resent.', 16, 1);")
            sb.AppendLine("            return -1;  --else this procedure would continue")
            sb.AppendLine("        end")
            sb.AppendLine("    end")
            sb.AppendLine("end")
            sb.AppendLine("")
            sb.AppendLine("if @justLegacy = 1 return 0;")
            sb.AppendLine("")
            sb.AppendLine("--This is the setting in raldaVia Setup that controls this behavior.")
            ' An empty raldaVia_Settings makes the subquery null, so the comparison is not true and
            ' the procedure continues.
            sb.AppendLine("if (select top 1 IsNull(LimitJobResends, 0) from dbo.raldaVia_Settings) = 0 return 0;")
            sb.AppendLine("")
            sb.AppendLine("--Identify jobs that would be removed, the same as uspiFleetJobsToRemove will do, into a temp table (ToBeRemoved or TBR records).")
            sb.AppendLine("--Ignore jobs with a ForceResend flag - the user indicated resend the job regardless of other factors.")
            ' @rem holds the candidates for keeping. Rows are deleted as they are ruled out, and
            ' whatever survives has its flag cleared at the end.
            sb.AppendLine("declare @rem table(Id uniqueidentifier, CreateId uniqueidentifier, CreateTable nvarchar(50), CustomDateId uniqueidentifier, HandsetNumber nvarchar(255))")
            sb.AppendLine("insert @rem(Id, CreateId, CreateTable, CustomDateId, HandsetNumber)")
            sb.AppendLine("select Id, CreateId, CreateTable, CustomDateId, HandsetNumber from dbo.raldaVia_Jobs")
            ' Only rows flagged for removal, whose removal has not yet been sent and that the user
            ' did not force to resend, are considered.
            sb.AppendLine("where ToBeRemoved = 1 and SentRemovedTimestamp is null and IsNull(ForceResend, 0) = 0")
            sb.AppendLine("")
            sb.AppendLine("if (select count(*) from @rem) = 0 return 0;")
            sb.AppendLine("")
            sb.AppendLine("--The CustomerIds that don't have production timestamps yet for 'tblCustomer' and 'tblJobAssigns' should not have their TBR flag reset.")
            sb.AppendLine("--Identify them and remove them from the @rem table.")
            sb.AppendLine("declare @ids table(Id uniqueidentifier);")
            sb.AppendLine("insert @ids(Id)")
            sb.AppendLine("select r.CreateId")
            ' The left join with 't.Id is null' keeps base jobs that have no tblTimeStamps row of
            ' event 4 for their customer. Those jobs are then dropped from @rem, so they will be
            ' removed as usual.
            sb.AppendLine("from @rem r left join dbo.tblTimeStamps t on r.CreateId = t.CustomerId and t.TimeStampEventId = 4")
            sb.AppendLine("where r.CreateTable = 'tblCustomer' and t.Id is null")
            sb.AppendLine("")
            sb.AppendLine("delete r")
            sb.AppendLine("from @rem r join @ids i on r.CreateId = i.Id")
            sb.AppendLine("where r.CreateTable = 'tblCustomer'")
            sb.AppendLine("")
            sb.AppendLine("--Additional employees don't send back timestamps, but if we're not resending the base job, neither do we want to resend it to additional employees.")
            sb.AppendLine("delete r")
            ' Assignment rows are tied to the base job through tblJobAssigns.CustomerId. An
            ' assignment is therefore dropped whenever its job was dropped above, even though the
            ' assignment has no timestamps of its own.
            sb.AppendLine("from @rem r join dbo.tblJobAssigns a on r.CreateId = a.Id join @ids i on a.CustomerId = i.Id")
            sb.AppendLine("where r.CreateTable = 'tblJobAssigns'")
            sb.AppendLine("")
            ' @ids is emptied so the second pass starts from nothing. Otherwise customer ids would
            ' mix with custom-date ids.
            sb.AppendLine("delete @ids")
            sb.AppendLine("")
            sb.AppendLine("--The tblJobCustomDates Ids that don't have production timestamps yet for 'tblJobCustomDates' and 'AssignCustomDates' should not have their TBR flag reset.")
            sb.AppendLine("--Identify them and remove them from the @rem table.")
            sb.AppendLine("insert @ids(Id)")
            sb.AppendLine("select r.CreateId")
            ' Uses the same test as for base jobs, but keys it on the custom-date Id through
            ' tblTimeStamps.CustomDateId.
            sb.AppendLine("from @rem r left join dbo.tblTimeStamps t on r.CreateId = t.CustomDateId and t.TimeStampEventId = 4")
            sb.AppendLine("where r.CreateTable = 'tblJobCustomDates' and t.Id is null")
            sb.AppendLine("")
            sb.AppendLine("delete r")
            sb.AppendLine("from @rem r join @ids i on r.CreateId = i.Id")
            sb.AppendLine("where r.CreateTable = 'tblJobCustomDates'")
            sb.AppendLine("")
            sb.AppendLine("--Additional employees don't send back timestamps, but if we're not resending the custom date job, neither do we want to resend it to additional employees.")
            sb.AppendLine("delete r")
            ' AssignCustomDates rows carry the custom-date Id in CustomDateId rather than
            ' CreateId, so they are matched on that column.
            sb.AppendLine("from @rem r join @ids i on r.CustomDateId = i.Id")
            sb.AppendLine("where r.CreateTable = 'AssignCustomDates'")
            sb.AppendLine("")
            sb.AppendLine("delete @ids")
            ' If every candidate lacked timestamps, nothing needs keeping, and the procedure
            ' returns before #temFleet exists.
            sb.AppendLine("if (select count(*) from @rem) = 0 return 0;")
            sb.AppendLine("")
            sb.AppendLine("--Identify jobs that would be sent, the same as uspiFleetJobsNew will do, into temp table #temFleet.")
            sb.AppendLine("declare @minFromDate datetime, @fromdate datetime, @todate datetime;")
            ' A missing MinSendDate is set to today at midnight and saved, so later runs keep the
            ' same lower bound.
            sb.AppendLine("set @minFromDate = (select top 1 MinSendDate from dbo.raldaVia_Settings)")
            sb.AppendLine("if @minFromDate is null")
            sb.AppendLine("begin")
            ' datediff(day, 0, getdate()) counts whole days since the datetime base date.
            ' Assigning it to a datetime gives today at midnight.
            sb.AppendLine("    set @minFromDate = datediff(day, 0, getdate())")
            sb.AppendLine("    update dbo.raldaVia_Settings set MinSendDate = @minFromDate")
            sb.AppendLine("end")
            sb.AppendLine("")
            ' The same conversion gives the date 60 days before today at midnight. It is raised to
            ' @minFromDate if that date is later.
            sb.AppendLine("set @fromdate = datediff(day, 60, getdate())")
            sb.AppendLine("if @fromdate < @minFromDate set @fromdate = @minFromDate")
            sb.AppendLine("")
            ' Example: NumberOfDays 7 gives six days after today at midnight. Adding 86399 seconds
            ' moves that to 23:59:59 on the same day, so BETWEEN includes the whole last day. With
            ' no settings row or a null NumberOfDays, @todate stays null and the BETWEEN filters
            ' below match nothing.
            sb.AppendLine("select top 1 @todate = dateadd(day, ([NumberOfDays] - 1), datediff(day, 0, getdate())) from dbo.raldaVia_Settings")
            sb.AppendLine("if (@todate < @fromdate) set @todate = @fromdate")
            sb.AppendLine("set @todate = dateadd(second, 86399, @todate)")
            sb.AppendLine("")
            sb.AppendLine("--get basic data about active job records into #temFleet")
            ' #temFleet starts as the currently active jobs. New candidates are appended to it, so
            ' later steps see both.
            sb.AppendLine("select CustomerId, HandsetNumber, CreateID, CreateTable, SchedDate, SchedStart, CustomDateId into #temFleet from dbo.raldaVia_Jobs where ToBeRemoved = 0")
            sb.AppendLine("declare @tmp table ( CustomerId uniqueidentifier, HandsetNumber nvarchar(255), SchedDate datetime, SchedStart smallint, CreateID uniqueidentifier, CreateTable nvarchar(50), CustomDateId uniqueidentifier )")
            sb.AppendLine("")
            sb.AppendLine("--insert basic data into @tmp for 'tblCustomer' jobs that need to be added")
            sb.AppendLine("insert @tmp (CustomerId, HandsetNumber, SchedDate, SchedStart, CreateID, CreateTable)")
            sb.AppendLine("select c.CustomerId, d.HandsetNumber, c.SchedDate, c.SchedStart, c.CustomerId, 'tblCustomer'")
            ' The inner join to parent skips jobs whose parent row is missing. RecordType 2 and 12
            ' are the job and estimate values that uspHotlineNewJob inserts.
            sb.AppendLine("from dbo.tblCustomer c JOIN dbo.tblUser u on c.SchedUserId = u.UserId JOIN dbo.tbliFleetDeviceSetup d on u.raldaViaDevice = d.Id JOIN dbo.tblCustomer parent on c.ParentId = parent.CustomerId")
            ' The left join with f.CustomerId IS NULL keeps only schedules that are not already
            ' active on the same device at the same date and start.
            sb.AppendLine("    LEFT JOIN #temFleet f on c.CustomerId = f.CustomerId AND d.HandsetNumber = f.HandsetNumber AND c.SchedDate = f.SchedDate AND c.SchedStart = f.SchedStart")
            sb.AppendLine("where f.CustomerId IS NULL AND c.CIsActive <> 0 AND c.Deleted = 0 AND c.CJobStatus = 1 AND c.RecordType IN (2, 12) AND c.UploadReady <> 0 AND c.SchedDate BETWEEN @fromdate AND @todate")
            sb.AppendLine("")
            sb.AppendLine("--insert basic data into @tmp for 'tblJobAssigns' jobs that need to be added")
            sb.AppendLine("insert @tmp (CustomerId, HandsetNumber, SchedDate, SchedStart, CreateID, CreateTable)")
            sb.AppendLine("select c.CustomerId, d.HandsetNumber, c.SchedDate, c.SchedStart, ja.Id, 'tblJobAssigns'")
            sb.AppendLine("from dbo.tblCustomer c JOIN dbo.tblJobAssigns ja on c.CustomerId = ja.CustomerId JOIN dbo.tblUser u on ja.UserId = u.UserId JOIN dbo.tbliFleetDeviceSetup d on u.raldaViaDevice = d.Id JOIN dbo.tblCustomer parent on c.ParentId = parent.CustomerId")
            sb.AppendLine("    LEFT JOIN #temFleet f on c.CustomerId = f.CustomerId AND d.HandsetNumber = f.HandsetNumber AND c.SchedDate = f.SchedDate AND c.SchedStart = f.SchedStart")
            ' The extra left join on @tmp skips an assignment whose device, date and start already
            ' have the scheduled user's row, so each device gets one entry.
            sb.AppendLine("    LEFT JOIN @tmp t on c.CustomerId = t.CustomerId AND d.HandsetNumber = t.HandsetNumber AND c.SchedDate = t.SchedDate AND c.SchedStart = t.SchedStart")
            sb.AppendLine("where f.CustomerId IS NULL AND t.CustomerId IS NULL AND c.CIsActive <> 0 AND c.Deleted = 0 AND c.CJobStatus = 1 AND c.RecordType IN (2, 12) AND c.UploadReady <> 0 AND c.SchedDate BETWEEN @fromdate AND @todate")
            sb.AppendLine("")
            sb.AppendLine("delete t")
            ' Drops candidates whose CreateId and CreateTable already appear among the active rows
            ' under a different device, date or start. Only new source records are appended.
            sb.AppendLine("from @tmp t join #temFleet f on t.CreateId = f.CreateId and t.CreateTable = f.CreateTable")
            sb.AppendLine("")
            sb.AppendLine("--Instead of inserting into raldaVia_Jobs, then emptying #temFleet and reloading from raldaVia_Jobs, we will insert directly into #temFleet and proceed.")
            sb.AppendLine("insert #temFleet(CustomerId, HandsetNumber, CreateID, CreateTable, SchedDate, SchedStart)")
            sb.AppendLine("select CustomerId, HandsetNumber, CreateID, CreateTable, SchedDate, SchedStart from @tmp")
            sb.AppendLine("")
            sb.AppendLine("delete @tmp")
            sb.AppendLine("")
            sb.AppendLine("insert @tmp (CustomerId, HandsetNumber, SchedDate, SchedStart, CreateID, CreateTable, CustomDateId)")
            ' Each assignment is paired with every custom date of its job, and DISTINCT removes
            ' duplicate rows from the join. Here the parent check uses EXISTS instead of a join.
            sb.AppendLine("select distinct c.CustomerId, d.HandsetNumber, cu.CustomDate, cu.CustomStart, ja.Id, 'AssignCustomDates', cu.Id")
            sb.AppendLine("from dbo.tblCustomer c JOIN dbo.tblJobAssigns ja on c.CustomerId = ja.CustomerId JOIN dbo.tblUser u on ja.UserId = u.UserId JOIN dbo.tbliFleetDeviceSetup d on u.raldaViaDevice = d.Id JOIN dbo.tblJobCustomDates cu on c.CustomerId = cu.CustomerId")
            sb.AppendLine("    LEFT JOIN #temFleet f on c.CustomerId = f.CustomerId AND d.HandsetNumber = f.HandsetNumber AND cu.CustomDate = f.SchedDate AND cu.CustomStart = f.SchedStart")
            sb.AppendLine("where f.CustomerId IS NULL AND c.CIsActive <> 0 AND c.Deleted = 0 AND c.CJobStatus = 1 AND c.RecordType IN (2, 12) AND c.UploadReady <> 0 AND cu.CustomDate BETWEEN @fromdate AND @todate")
            sb.AppendLine("    AND EXISTS(select * from dbo.tblCustomer where CustomerId = c.ParentId)")
            sb.AppendLine("")
            sb.AppendLine("insert @tmp (CustomerId, HandsetNumber, SchedDate, SchedStart, CreateID, CreateTable)")
            ' These rows are built after the assignment rows. A custom date whose device, date and
            ' start already have an AssignCustomDates row is therefore skipped by the @tmp join.
            sb.AppendLine("select distinct c.CustomerId, d.HandsetNumber, cu.CustomDate, cu.CustomStart, cu.Id, 'tblJobCustomDates'")
            sb.AppendLine("from dbo.tblCustomer c JOIN dbo.tblJobCustomDates cu on c.CustomerId = cu.CustomerId JOIN dbo.tblUser u on cu.CustomUserId = u.UserId JOIN dbo.tbliFleetDeviceSetup d on u.raldaViaDevice = d.Id JOIN dbo.tblCustomer parent on c.ParentId = parent.CustomerId")
            sb.AppendLine("    LEFT JOIN #temFleet f on c.CustomerId = f.CustomerId AND d.HandsetNumber = f.HandsetNumber AND cu.CustomDate = f.SchedDate AND cu.CustomStart = f.SchedStart")
            sb.AppendLine("    LEFT JOIN @tmp t on c.CustomerId = t.CustomerId AND d.HandsetNumber = t.HandsetNumber AND cu.CustomDate = t.SchedDate AND cu.CustomStart = t.SchedStart")
            sb.AppendLine("where f.CustomerId IS NULL AND t.CustomerId IS NULL AND c.CIsActive <> 0 AND c.Deleted = 0 AND c.CJobStatus = 1 AND c.RecordType IN (2, 12) AND c.UploadReady <> 0 AND cu.CustomDate BETWEEN @fromdate AND @todate")
            sb.AppendLine("")
            sb.AppendLine("delete t")
            sb.AppendLine("from @tmp t join #temFleet f on t.CreateId = f.CreateId and t.CreateTable = f.CreateTable")
            sb.AppendLine("where t.CreateTable = 'tblJobCustomDates'")
            sb.AppendLine("")
            sb.AppendLine("delete t")
            ' One assignment Id appears once per custom date. AssignCustomDates rows therefore
            ' also need a matching CustomDateId before they count as already active.
            sb.AppendLine("from @tmp t join #temFleet f on t.CreateId = f.CreateId and t.CreateTable = f.CreateTable and t.CustomDateId = f.CustomDateId")
            sb.AppendLine("where t.CreateTable = 'AssignCustomDates'")
            sb.AppendLine("")
            sb.AppendLine("insert #temFleet(CustomerId, HandsetNumber, CreateID, CreateTable, SchedDate, SchedStart, CustomDateId)")
            sb.AppendLine("select CustomerId, HandsetNumber, CreateID, CreateTable, SchedDate, SchedStart, CustomDateId from @tmp")
            sb.AppendLine("")
            sb.AppendLine("delete @tmp")
            sb.AppendLine("")
            sb.AppendLine("--Any remaining TBR records in @rem that don't have a match in #temFleet are not jobs getting resent.  Delete them.")
            sb.AppendLine("delete r")
            ' A @rem row survives only if #temFleet has the same source record, table, custom date
            ' and device. Since null = null is not true, IsNull maps a null CustomDateId on both
            ' sides to one fixed value so rows without a custom date still compare equal.
            sb.AppendLine("from @rem r left join #temFleet t on r.CreateId = t.CreateId and r.CreateTable = t.CreateTable and IsNull(r.CustomDateId, '00000000-0000-0000-0000-000000000000') = IsNull(t.CustomDateId, '00000000-0000-0000-0000-000000000000') and r.HandsetNumber = t.HandsetNumber")
            sb.AppendLine("where t.CreateId is null")
            sb.AppendLine("")
            sb.AppendLine("--Now all remaining records in @rem are jobs with active production timestamps that would be removed and resent.  Reset the TBR flag so that doesn't happen.")
            ' Clears the flag only on the raldaVia_Jobs rows whose Id is still in @rem.
            sb.AppendLine("update j set ToBeRemoved = 0")
            sb.AppendLine("from @rem r join raldaVia_Jobs j on r.Id = j.Id")
            sb.AppendLine("")
            ' Every earlier return comes before #temFleet is created, so this is the only place it
            ' needs dropping.
            sb.AppendLine("drop table #temFleet")
            sb.AppendLine("return 0;")
        End If
        ' Returns the script text, or an empty string when the version is below 1.0.158.
        Return sb.ToString
    End Function

End Class
