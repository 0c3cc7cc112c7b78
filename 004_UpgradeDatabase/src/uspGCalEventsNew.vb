''' <summary>
''' Produces the script for the uspGCalEventsNew stored procedure, which keeps tblGCalEvents in step
''' with scheduled jobs and correspondence. The procedure works in four stages over one date window:
''' it computes the window, purges finished or failing rows, inserts an open row for each qualifying
''' source record or pair across event types 1 to 5, and then flags rows whose source date has
''' fallen before the window as completed or deleted. The class sets IsProc, and Create_Table_Sql
''' emits the procedure only when the checked version is at least 1.0.142.
''' </summary>
Public Class uspGCalEventsNew
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGCalEventsNew", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        ' Version compares each component as a number, so "1.0.99" ranks below "1.0.142" and
        ' yields an empty script, whereas an ordinal string comparison would rank it higher; a
        ' string that does not parse as a version throws.
        If (New Version(pCheckVerision) >= New Version("1.0.142")) Then
            ' Drop_Object is called only on this branch; below the threshold the method has no
            ' side effect and returns an empty string.
            Me.Drop_Object()

            sb.AppendLine("CREATE PROCEDURE [dbo].[uspGCalEventsNew] AS")
            sb.AppendLine("BEGIN")
            sb.AppendLine("SET NOCOUNT ON;")
            sb.AppendLine("declare @eventType integer")
            sb.AppendLine("declare @startDate datetime, @endDate datetime")
            ' DATEDIFF counts whole days from day 60 of the datetime base to today. Assigning that
            ' integer to a datetime turns it back into midnight sixty days before today, which is
            ' the start of the window.
            sb.AppendLine("set @startDate = datediff(Day, 60, GetDate())")
            ' With gCalNumOfDays = 7 the end is midnight six days after today, and adding 86399
            ' seconds moves it to 23:59:59 that day, so the window covers today plus six more
            ' days. If tblSetup2 has no rows, @endDate stays null, the BETWEEN tests below match
            ' nothing and no events are inserted.
            sb.AppendLine("SELECT TOP 1 @endDate = DATEADD(DAY, (gCalNumOfDays - 1), datediff(Day, 0, GetDate())) FROM dbo.tblSetup2")
            ' A strongly negative gCalNumOfDays, such as -100, would put the end before the start;
            ' the clamp then reduces the window to the single start day.
            sb.AppendLine("IF (@endDate < @startDate) SET @endDate = @startDate")
            sb.AppendLine("SET @endDate = DATEADD(SECOND, 86399, @endDate)")
            sb.AppendLine("")
            sb.AppendLine("--Do some cleanup.")
            ' Rows that never received a GCEventId but are already flagged deleted or completed
            ' are removed outright.
            sb.AppendLine("delete dbo.tblGCalEvents where GCEventId is null and (EventDeleted = 1 or EventCompleted = 1)")
            ' Flagged rows whose RecordModified is more than 120 day boundaries old are purged.
            sb.AppendLine("delete dbo.tblGCalEvents where datediff(day, RecordModified, getdate()) > 120 and (EventCompleted <> 0 or EventDeleted <> 0 or EventModified<> 0)")
            sb.AppendLine("")
            sb.AppendLine("--ErrorCount is incremented only for certain specific error conditions.")
            ' Purging rows with 12 or more errors lets the not-exists checks below create a fresh
            ' open row for the same source record if it still qualifies.
            sb.AppendLine("delete dbo.tblGCalEvents where ErrorCount >= 12")
            sb.AppendLine("")
            sb.AppendLine("--SSEventType = 1 for tblCustomer jobs for the base job assigned employee SchedUserId.")
            sb.AppendLine("--For a current event (not completed or deleted) there should be at most one record in tblGCalEvents for a given job record and SSEventType = 1, it's for the current date/time and the current SchedUserId.")
            ' Each insert supplies only the identifying columns. Its not-exists test on open rows
            ' (neither completed nor deleted) stops repeated runs from adding a second open row
            ' for the same source.
            sb.AppendLine("set @eventType = 1")
            sb.AppendLine("insert into dbo.tblGCalEvents(SSRefId, SSEventType, UserId, CalendarId)")
            sb.AppendLine("select c.CustomerId, @eventType, c.SchedUserId, u.CalendarId")
            sb.AppendLine("    from dbo.tblCustomer c join dbo.tblUser u on c.SchedUserId = u.UserId")
            sb.AppendLine("where c.CIsActive <> 0")
            ' This job filter is repeated in the type 1, 2, 3 and 4 inserts, so any change to
            ' which jobs qualify must be made in all four.
            sb.AppendLine("  and c.RecordType in (2, 12)")
            sb.AppendLine("  and c.Deleted = 0")
            sb.AppendLine("  and c.CJobStatus in (1, 4)")
            sb.AppendLine("  and c.UploadReady <> 0")
            ' Types 1 and 2 test the job's SchedDate against the window, while types 3 and 4 test
            ' the custom date's CustomDate.
            sb.AppendLine("  and c.SchedDate between @startDate and @endDate")
            sb.AppendLine("  and u.UIsActive <> 0")
            sb.AppendLine("  and u.RefreshToken is not null")
            sb.AppendLine("  and u.CalendarId is not null")
            sb.AppendLine("  and not exists(select * from dbo.tblGCalEvents where SSRefId = c.CustomerId and SSEventType = @eventType and EventCompleted = 0 and EventDeleted = 0)")
            sb.AppendLine("")
            sb.AppendLine("--SSEventType = 2 for tblCustomer jobs for Additional Employees via tblJobAssigns.")
            sb.AppendLine("--For a current event (not completed or deleted) there should be at most one record in tblGCalEvents for a given tblJobAssigns record and SSEventType = 2, it's for the current date/time and the tblJobAssigns UserId.")
            sb.AppendLine("set @eventType = 2")
            sb.AppendLine("insert into dbo.tblGCalEvents(SSRefId, SSEventType, UserId, CalendarId)")
            ' Type 2 rows reference the tblJobAssigns Id, so each additional employee on a job
            ' gets a separate open row.
            sb.AppendLine("select ja.Id, @eventType, ja.UserId, u.CalendarId")
            sb.AppendLine("    from (dbo.tblCustomer c join dbo.tblJobAssigns ja on c.CustomerId = ja.CustomerId) join dbo.tblUser u on ja.UserId = u.UserId")
            sb.AppendLine("where c.CIsActive <> 0")
            sb.AppendLine("  and c.RecordType in (2, 12)")
            sb.AppendLine("  and c.Deleted = 0")
            sb.AppendLine("  and c.CJobStatus in (1, 4)")
            sb.AppendLine("  and c.UploadReady <> 0")
            sb.AppendLine("  and c.SchedDate between @startDate and @endDate")
            sb.AppendLine("  and u.UIsActive <> 0")
            sb.AppendLine("  and u.RefreshToken is not null")
            sb.AppendLine("  and u.CalendarId is not null")
            sb.AppendLine("  and not exists(select * from dbo.tblGCalEvents where SSRefId = ja.Id and SSEventType = @eventType and EventCompleted = 0 and EventDeleted = 0)")
            sb.AppendLine("")
            sb.AppendLine("--SSEventType = 3 for tblCustomer job for Additional Dates via tblJobCustomDtes.")
            sb.AppendLine("--For a current event (not completed or deleted) there should be at most one record in tblGCalEvents for a given tblJobCustomDates record and SSEventType = 3, it's for the tblJobCustomDates date/time and the tblJobCustomDates UserId.")
            sb.AppendLine("--Do not forget posting complete calls uspRescheduleRecurringService which modifies tblJobCustomDates records to a new date one year in the future.  Do not modify the event to that future date when it's not in the time window and the base job was posted complete.")
            sb.AppendLine("set @eventType = 3")
            sb.AppendLine("insert into dbo.tblGCalEvents(SSRefId, SSEventType, UserId, CalendarId)")
            ' Type 3 rows reference the tblJobCustomDates Id and give the event to that record's
            ' CustomUserId, not to the job's SchedUserId.
            sb.AppendLine("select cd.Id, @eventType, cd.CustomUserId, u.CalendarId")
            sb.AppendLine("    from (dbo.tblCustomer c join dbo.tblJobCustomDates cd on c.CustomerId = cd.CustomerId) join dbo.tblUser u on cd.CustomUserId = u.UserId")
            sb.AppendLine("where c.CIsActive <> 0")
            sb.AppendLine("  and c.RecordType in (2, 12)")
            sb.AppendLine("  and c.Deleted = 0")
            sb.AppendLine("  and c.CJobStatus in (1, 4)")
            sb.AppendLine("  and c.UploadReady <> 0")
            sb.AppendLine("  and cd.CustomDate between @startDate and @endDate")
            sb.AppendLine("  and u.UIsActive <> 0")
            sb.AppendLine("  and u.RefreshToken is not null")
            sb.AppendLine("  and u.CalendarId is not null")
            sb.AppendLine("  and not exists(select * from dbo.tblGCalEvents where SSRefId = cd.Id and SSEventType = @eventType and EventCompleted = 0 and EventDeleted = 0)")
            sb.AppendLine("")
            sb.AppendLine("--SSEventType = 4 for tblCustomer jobs for Additional Employees via tblJobCustomDates.  This will currently emulate uspiFleetJobsNew where multiple tblJobCustomDates records with redundant start date/time values cause redundant entries for the Additional Employee.")
            sb.AppendLine("--For a current event (not completed or deleted) there should be at most one record in tblGCalEvents for a given tblJobCustomDates record and SSEventType = 4, it's for the tblJobCustomDates date/time and the tblJobAssigns UserId.")
            sb.AppendLine("--Do not forget posting complete calls uspRescheduleRecurringService which modifies tblJobCustomDates records to a new date one year in the future.  Do not modify the event to that future date when it's not in the time window and the base job was posted complete.")
            sb.AppendLine("set @eventType = 4")
            sb.AppendLine("insert into dbo.tblGCalEvents(SSRefId, SSEventType, UserId, SSRefId2, CalendarId)")
            sb.AppendLine("select ja.Id, @eventType, ja.UserId, cd.Id, u.CalendarId")
            ' Custom dates and job assigns are joined only through CustomerId, so a job with 2
            ' in-window custom dates and 3 assigns yields 6 rows, each identified by an assign Id
            ' plus a custom date Id.
            sb.AppendLine("    from ((dbo.tblCustomer c join dbo.tblJobCustomDates cd on c.CustomerId = cd.CustomerId) join dbo.tblJobAssigns ja on cd.CustomerId = ja.CustomerId) join dbo.tblUser u on ja.UserId = u.UserId")
            sb.AppendLine("where c.CIsActive <> 0")
            sb.AppendLine("  and c.RecordType in (2, 12)")
            sb.AppendLine("  and c.Deleted = 0")
            sb.AppendLine("  and c.CJobStatus in (1, 4)")
            sb.AppendLine("  and c.UploadReady <> 0")
            sb.AppendLine("  and cd.CustomDate between @startDate and @endDate")
            sb.AppendLine("  and u.UIsActive <> 0")
            sb.AppendLine("  and u.RefreshToken is not null")
            sb.AppendLine("  and u.CalendarId is not null")
            ' Type 4 is identified by two keys, so its duplicate check requires both SSRefId and
            ' SSRefId2 to match.
            sb.AppendLine("  and not exists(select * from dbo.tblGCalEvents where SSRefId = ja.Id and SSRefId2 = cd.Id and SSEventType = @eventType and EventCompleted = 0 and EventDeleted = 0)")
            sb.AppendLine("")
            sb.AppendLine("--SSEventType = 5 for correspondence.")
            sb.AppendLine("set @eventType = 5")
            sb.AppendLine("insert into dbo.tblGCalEvents(SSRefId, SSEventType, UserId, CalendarId)")
            sb.AppendLine("select r.Id, @eventType, r.XAssignedTo, u.CalendarId")
            sb.AppendLine("    from dbo.tblCorrespondence r join dbo.tblUser u on r.XAssignedTo = u.UserId")
            ' Correspondence qualifies by XType 1 or 2 and an XDueDate inside the window, with the
            ' same RefreshToken and CalendarId requirements on the assigned user.
            sb.AppendLine("where r.XType in (1, 2)")
            sb.AppendLine("   and r.XDueDate between @startDate and @endDate")
            sb.AppendLine("   and u.RefreshToken is not null")
            sb.AppendLine("   and u.CalendarId is not null")
            sb.AppendLine("   and not exists(select * from dbo.tblGCalEvents where SSRefId = r.Id and SSEventType = @eventType and EventCompleted = 0 and EventDeleted = 0)")
            sb.AppendLine("")
            sb.AppendLine("--Flag events to be deleted/orphaned whose scheduled time is more than 60 days ago, what our start date is.  ")
            sb.AppendLine("--VBA code sets EventCompleted (orphaned) for jobs posted complete and no longer managed as events regardless of their scheduled date.")
            sb.AppendLine("--EventDeleted means delete from calendar and tblGCalEvents.  EventModified means upload changes.  ")
            sb.AppendLine("--EventCompleted means orphan the event without uploading any changes because the changes may be for the next job occurence, not the occurence that was posted complete.")
            sb.AppendLine("--EventCompleted does NOT refer to the CJobStatus value of 4 - Completed per se.  It means the job was POSTED complete AND is therefore no longer a managed event so this event needs to be orphaned.")
            sb.AppendLine("--If it's a correspondence, it means the correspondence has a value of Complete AND has fallen outside our managed date range and likewise needs to be orphaned.")
            sb.AppendLine("--This means an event record flagged as EventCompleted is going to be orphaned and that record deleted on the next sync cycle and event creation criteria should not be recreating it here.")
            sb.AppendLine("--   - g.EventCompleted <> 0 is a necessary condition and should not be cyclical even though we are adding jobs/correspondences that have a completed status - ones we're adding aren't ready to be orphaned yet.")
            sb.AppendLine("--Correspondences that fall outside our managed date range and are not Complete are deleted from the calendar.")
            sb.AppendLine("--Jobs that fall outside our managed date range and are not Complete are deleted from the calendar.")
            sb.AppendLine("")
            sb.AppendLine("--For SSEventType = 1")
            ' For a job with CJobStatus 4, only EventCompleted is set to 1; for any other status,
            ' only EventDeleted is set, and the other flag keeps its value.
            sb.AppendLine("update g set EventCompleted = case when c.CJobStatus = 4 then 1 else g.EventCompleted end")
            sb.AppendLine("    , EventDeleted = case when c.CJobStatus <> 4 then 1 else g.EventDeleted end")
            sb.AppendLine("from dbo.tblGCalEvents g join dbo.tblCustomer c on g.SSRefId = c.CustomerId and g.SSEventType = 1 ")
            sb.AppendLine("where c.SchedDate < @startDate and g.EventDeleted = 0 and (")
            ' This condition skips rows that would not change. A status-4 job whose event already
            ' has EventCompleted = 1 fails both tests, so repeated runs leave it alone, while a
            ' past status-2 job whose row is not yet deleted matches through the second test.
            sb.AppendLine("    g.EventCompleted <> case when c.CJobStatus = 4 then 1 else g.EventCompleted end")
            sb.AppendLine("    or c.CJobStatus <> 4)")
            sb.AppendLine("")
            sb.AppendLine("--For SSEventType = 2, note the SSRefId2 is null requirement else would also pick up event type 4 whose actual date is in tblJobCustomDates")
            sb.AppendLine("update g set EventCompleted = case when c.CJobStatus = 4 then 1 else g.EventCompleted end")
            sb.AppendLine("    , EventDeleted = case when c.CJobStatus <> 4 then 1 else g.EventDeleted end")
            sb.AppendLine("from dbo.tblGCalEvents g join dbo.tblJobAssigns ja on g.SSRefId = ja.Id and SSRefId2 is null and g.SSEventType = 2 join dbo.tblCustomer c on ja.CustomerId = c.CustomerId")
            ' Type 2 rows take their cutoff from the parent job's SchedDate, which is reached
            ' through the assign's CustomerId.
            sb.AppendLine("where c.SchedDate < @startDate and g.EventDeleted = 0 and (")
            sb.AppendLine("    g.EventCompleted <> case when c.CJobStatus = 4 then 1 else g.EventCompleted end")
            sb.AppendLine("    or c.CJobStatus <> 4)")
            sb.AppendLine("")
            sb.AppendLine("--For SSEventType = 3, virtual jobs existing via custom dates should not be complete by definition.")
            ' Rows of types 3 and 4 are only ever flagged deleted here, never completed, once
            ' their custom date falls before the window start.
            sb.AppendLine("update g set EventDeleted = 1")
            sb.AppendLine("from dbo.tblGCalEvents g join dbo.tblJobCustomDates cd on g.SSRefId = cd.Id and g.SSEventType = 3")
            sb.AppendLine("where cd.CustomDate < @startDate and g.EventDeleted = 0")
            sb.AppendLine("")
            sb.AppendLine("--For SSEventType = 4, virtual jobs existing via custom dates should not be complete by definition.")
            sb.AppendLine("update g set EventDeleted = 1")
            ' This join has no SSEventType filter. Among the inserts in this procedure only type 4
            ' fills SSRefId2, so the join reaches type 4 rows through their custom date.
            sb.AppendLine("from dbo.tblGCalEvents g join dbo.tblJobCustomDates cd on g.SSRefId2 = cd.Id")
            sb.AppendLine("where cd.CustomDate < @startDate and g.EventDeleted = 0")
            sb.AppendLine("")
            sb.AppendLine("--For SSEventType = 5")
            ' Correspondence with a nonzero XComplete is flagged EventCompleted and any other is
            ' flagged EventDeleted, using the same skip-if-unchanged test as the job updates.
            sb.AppendLine("update g set EventCompleted = case when r.XComplete <> 0 then 1 else g.EventCompleted end")
            sb.AppendLine("    , EventDeleted = case when r.XComplete = 0 then 1 else g.EventDeleted end")
            sb.AppendLine("from dbo.tblGCalEvents g join dbo.tblCorrespondence r on g.SSRefId = r.Id and g.SSEventType = 5")
            sb.AppendLine("where r.XDueDate < @startDate and g.EventDeleted = 0 and (")
            sb.AppendLine("    g.EventCompleted <> case when r.XComplete <> 0 then 1 else g.EventCompleted end")
            sb.AppendLine("    or r.XComplete = 0)")
            sb.AppendLine("END")
        End If

        Return sb.ToString()
    End Function

End Class
