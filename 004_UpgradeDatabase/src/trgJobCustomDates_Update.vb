''' <summary>
''' Generates the CREATE script for an update trigger on tblJobCustomDates that reacts when a custom
''' job date is rescheduled. The trigger reads two settings once, copies every updated Id from
''' deleted into a table variable, and handles the rows one at a time. For each Id it compares old
''' and new values. When the date, start or user changed, it either repoints device job and calendar
''' records to tblCustomer or flags them for removal, and it resets posted time flags and reminder
''' dates. It then marks related calendar events as modified or deleted.
''' </summary>
Public Class trgJobCustomDates_Update
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        ' Kept identical to the trigger name in the CREATE TRIGGER text below.
        MyBase.New("trgJobCustomDates_Update", pSource, pTarget)

        IsTrigger = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        ' Versions below 1.0.194 generate nothing; for example, 1.0.193 returns an empty string
        ' without calling Drop_Object.
        If New Version(pCheckVerision) >= New Version("1.0.194") Then
            Drop_Object()
            sb.AppendLine("Create TRIGGER [dbo].[trgJobCustomDates_Update]")
            sb.AppendLine("    ON  [dbo].[tblJobCustomDates]")
            ' FOR UPDATE is an AFTER trigger, so the inserted and deleted pseudo-tables hold the
            ' new and old values of every updated row.
            sb.AppendLine("    For UPDATE")
            sb.AppendLine("AS ")
            sb.AppendLine("BEGIN")
            sb.AppendLine("set nocount on;")
            sb.AppendLine("")
            sb.AppendLine("--Insert/delete/update statements that don't insert/delete/update any records because of criteria still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
            sb.AppendLine("if not exists(select * from inserted) and not exists(select * from deleted) return;")
            sb.AppendLine("")
            sb.AppendLine("declare @CustomDate datetime")
            sb.AppendLine("declare @CustomStart smallint")
            sb.AppendLine("declare @Customerid uniqueidentifier")
            sb.AppendLine("declare @id uniqueidentifier")
            sb.AppendLine("declare @t table(id uniqueidentifier)")
            sb.AppendLine("declare @CustomUserId int")
            sb.AppendLine("declare @eventId uniqueidentifier")
            sb.AppendLine("")
            sb.AppendLine("declare @limitResends bit;")
            ' If raldaVia_Settings has no row, @limitResends stays NULL. Then "@limitResends = 0" is
            ' unknown, and the removal below depends only on the other two tests.
            sb.AppendLine("select top 1 @limitResends = IsNull(LimitJobResends, 0) from raldaVia_Settings;")
            sb.AppendLine("")
            sb.AppendLine("declare @reminderDateOnly smallint;")
            sb.AppendLine("declare @resetReminder bit;")
            ' If tblSetup2 has no row, @reminderDateOnly stays NULL, so the '<> 0' test further
            ' down is unknown and the date-and-start branch is used.
            sb.AppendLine("select top 1 @reminderDateOnly = JobReminderTriggerOnDateOnly from tblSetup2;")
            sb.AppendLine("set @resetReminder = 0")
            sb.AppendLine("")
            ' Only Ids from deleted drive the loop; an update that changes the Id itself leaves no
            ' matching inserted row, so every comparison join below finds nothing and the row is
            ' treated as changed.
            sb.AppendLine("insert @t (id) select Id from deleted")
            sb.AppendLine("while exists(select * from @t)")
            sb.AppendLine("begin")
            sb.AppendLine("")
            ' Each pass takes one Id and removes it from @t, so the loop runs once per updated row
            ' and ends when @t is empty; @resetReminder is cleared so one row's result does not
            ' carry over to the next.
            sb.AppendLine("select top 1 @id = id from @t")
            sb.AppendLine("delete @t where id = @id ")
            sb.AppendLine("set @resetReminder = 0")
            sb.AppendLine("")
            sb.AppendLine("--GCal jobs are considered modified when job user, job date, job start, or job end are changed.")
            ' The equality tests are false or unknown when either side is NULL, so a row with NULL
            ' in any compared column counts as changed even if the value did not move.
            sb.AppendLine("if not exists(select * from deleted d join inserted i on d.Id = i.Id ")
            sb.AppendLine("    where d.Id = @id and i.CustomDate = d.CustomDate and d.CustomStart = i.CustomStart and d.CustomEnd = i.CustomEnd and d.CustomUserId = i.CustomUserId)")
            sb.AppendLine("begin")
            sb.AppendLine("")
            sb.AppendLine("--raldaVia jobs are not considered modified when only job end changed.")
            sb.AppendLine("--Code further below determines when a base job has been posted complete and a custom job is being moved into the base job.")
            sb.AppendLine("--In that scenario, both raldaVia job records and GCal job are patched up to point to the correct table without resending them.")
            sb.AppendLine("--That criteria will remain the same for both as it has been and will remain inside the next loop accordingly.")
            ' This inner test leaves out CustomEnd, so a change to only the end time skips the
            ' device job handling, the time flag reset and the reminder logic, and reaches only
            ' the calendar event update further down.
            sb.AppendLine("if not exists(select * from deleted d join inserted i on d.Id = i.Id ")
            sb.AppendLine("    where d.Id = @id and i.CustomDate = d.CustomDate and d.CustomStart = i.CustomStart and d.CustomUserId = i.CustomUserId)")
            sb.AppendLine("begin")
            sb.AppendLine("    --If uspRescheduleRecurringService just copied the times to tblCustomer and zeroed this record out and gave it the new @maxdate, then we want to point the related raldaVia_Jobs record (if it exists) to tblCustomer.")
            sb.AppendLine("    --Therefore, if tblCustomer has a record that matches deleted CustomerId, SchedDate, SchedStart and SchedUserId, then we'll presume uspRescheduleRecurringService fired this trigger and we will repoint the raldaVia_Jobs record.")
            sb.AppendLine("    --If tblCustomer doesn't have a record that matches deleted CustomerId, SchedDate, SchedStart and SchedUserId, then we'll presume something else fired this trigger and flag raldaVia_Jobs records ToBeRemoved appropriately.")
            sb.AppendLine("")
            ' The old values are used because the match against tblCustomer looks for the row that
            ' the old schedule was copied to.
            sb.AppendLine("    select @Customerid = CustomerId, @CustomDate = CustomDate, @CustomStart = CustomStart, @CustomUserId = CustomUserId from deleted where Id = @id ")
            sb.AppendLine("    if exists (select * from tblCustomer where CustomerId = @Customerid and SchedDate = @CustomDate and SchedStart = @CustomStart and SchedUserId = @CustomUserId)")
            sb.AppendLine("    begin")
            sb.AppendLine("        --Patch the appropriate record (UI shouldn't allow more than one) to point to the tblCustomer record this tblJobCustomDates record's values were just moved to so we don't resend the job to the device.")
            ' Only live device job rows are repointed; rows already flagged for removal keep
            ' pointing at this Id.
            sb.AppendLine("        update raldaVia_Jobs set CreateTable = 'tblCustomer', CreateID = @Customerid where CreateID = @id and Toberemoved = 0")
            sb.AppendLine("")
            sb.AppendLine("        --Likewise for tblGCalEvents where SSEventType = 3, the only case where tblJobCustomDates.Id is in SSRefId.  EventCompleted cannot be set for tblJobCustomDates events by definition.")
            sb.AppendLine("        update tblGCalEvents set SSEventType = 1, SSRefId = @Customerid where SSRefId = @id and EventDeleted = 0")
            sb.AppendLine("")
            sb.AppendLine("        --Patch any additional employee job records based on this tblJobCustomDates record's values with CreateTable 'AssignCustomDates' to be associated")
            sb.AppendLine("        --with CreateTable 'tblJobAssigns' so it isn't hidden from vwiFleet_WorkForceDetail.  It's CreateId is already the correct Id from tblJobAssigns.")
            sb.AppendLine("        update raldaVia_Jobs set CreateTable = 'tblJobAssigns', CustomDateId = null where CustomerId = @Customerid and ToBeRemoved = 0 and CreateTable = 'AssignCustomDates' and CustomDateId = @id;")
            sb.AppendLine("")
            sb.AppendLine("        --Likewise for tblGCalEvents, a record with SSEventType = 4 (tblJobAssigns for custom dates) should now be SSEventType = 2 (tblJobAssigns for tblCustomer).")
            sb.AppendLine("        --It's current SSRefId = tblJobAssigns.Id is good to go.  Because SSEventType = 4 has tblJobCustomDates.Id, there should be only 1 where EventDeleted = 0 but select top 1 as added precaution.")
            ' @eventId is cleared first because a SELECT that matches no row leaves the variable
            ' unchanged; without the reset, a value from an earlier Id in the loop could be
            ' updated again.
            sb.AppendLine("        set @eventId = null")
            sb.AppendLine("        select top 1 @eventId = Id from tblGCalEvents where SSRefId2 = @id and EventDeleted = 0")
            sb.AppendLine("        if @eventId is not null")
            sb.AppendLine("            update tblGCalEvents set SSEventType = 2, SSRefId2 = null where Id = @eventId")
            sb.AppendLine("    end")
            sb.AppendLine("    else begin")
            sb.AppendLine("        --If limit resends setting is on and scheduled user didn't change and the job has been started but not finished, then don't remove the job from the device regardless of the new scheduling.")
            ' The IF guards only the single UPDATE that follows. The job stays on the device only
            ' when all three conditions fail: the setting is on, the user is unchanged, and an
            ' open time stamp with event id 4 exists for this custom date. For example, with
            ' LimitJobResends = 1, the same user and a stamp with StartTime set but EndTime null,
            ' nothing is flagged.
            sb.AppendLine("        if @limitResends = 0")
            sb.AppendLine("            or not exists(select * from deleted d join inserted i on d.Id = i.Id where d.Id = @id and d.CustomUserId = i.CustomUserId)")
            sb.AppendLine("            or not exists(select * from dbo.tblTimeStamps where CustomDateId = @id and TimeStampEventId = 4 and StartTime is not null and EndTime is null)")
            ' Both device jobs created from this row and additional employee jobs that reference
            ' it through CustomDateId are flagged.
            sb.AppendLine("        update raldaVia_jobs set ToBeRemoved = 1 where ToBeRemoved = 0 and (CreateID = @id or CustomDateId = @id)")
            sb.AppendLine("    end")
            sb.AppendLine("")
            sb.AppendLine("    --Reset time stamp posted flag when custom date has been rescheduled, only when schedule date or scheduled employee have been changed.")
            ' Unlike the outer tests, a change to the start time alone does not reset the posted
            ' flags; only a change of date or user does.
            sb.AppendLine("    if not exists(select 1 from deleted d join inserted i on d.Id = i.Id ")
            sb.AppendLine("        where d.Id = @id and i.CustomDate = d.CustomDate and d.CustomUserId = i.CustomUserId)")
            sb.AppendLine("    begin")
            ' Each flag is cleared by its own statement with a '<> 0' filter, so flags already at
            ' zero are not rewritten.
            sb.AppendLine("            update tblJobCustomDates set TmTravelPosted = 0 where Id = @id and TmTravelPosted <> 0")
            sb.AppendLine("            update tblJobCustomDates set TmJobPosted = 0 where Id = @id and TmJobPosted <> 0")
            sb.AppendLine("            update tblJobCustomDates set TmOtherPosted = 0 where Id = @id and TmOtherPosted <> 0")
            sb.AppendLine("    end")
            sb.AppendLine("")
            sb.AppendLine("    --Set schedule job reminder email date, only when custom date has been changed.")
            ' With the date-only setting, a change to the start time alone does not reset the
            ' reminder; otherwise a change of either date or start does. The end time never takes
            ' part in this decision.
            sb.AppendLine("    if @reminderDateOnly <> 0 begin")
            sb.AppendLine("        if not exists(select 1 from deleted d join inserted i on d.Id = i.Id ")
            sb.AppendLine("            where d.Id = @id and i.CustomDate = d.CustomDate)")
            sb.AppendLine("            set @resetReminder = 1")
            sb.AppendLine("    --Set schedule job reminder email date, only when custom date, custom start time have been changed.")
            sb.AppendLine("    end else if not exists(select 1 from deleted d join inserted i on d.Id = i.Id ")
            sb.AppendLine("            where d.Id = @id and i.CustomDate = d.CustomDate and d.CustomStart = i.CustomStart) begin")
            sb.AppendLine("            set @resetReminder = 1")
            sb.AppendLine("    end")
            sb.AppendLine("            ")
            sb.AppendLine("    --Set schedule job reminder email date.")
            sb.AppendLine("    if @resetReminder = 1")
            sb.AppendLine("    begin")
            sb.AppendLine("        --Job reminder email template")
            ' If no active job row with RecordType 2 and CJobStatus 1 joins to a setup row, the
            ' subquery yields NULL, the '<> 0' test is unknown, and the ELSE branch clears the
            ' reminder date.
            sb.AppendLine("        if (select r.AutoSend ")
            sb.AppendLine("            from tblSetupEmailJobReminder r join tblCustomer c on c.CJobTypeRef = r.JobTypeRef join")
            sb.AppendLine("                    tblJobCustomDates d on d.CustomerId = c.CustomerId")
            sb.AppendLine("            where d.Id = @id and c.RecordType = 2 and c.CIsActive = -1 and c.CJobStatus = 1 and c.Deleted = 0) <> 0")
            sb.AppendLine("        begin")
            sb.AppendLine("            --When job type for job reminder template is set to auto send, set the SchedJobReminderEmailDate and reset reminder to be emailed.")
            sb.AppendLine("            update tblJobCustomDates ")
            ' The reminder date is set DaysBeforeAutoSend days earlier than the custom date plus
            ' the value fnTimeMinsToHrs returns for CustomStart; for example, with
            ' DaysBeforeAutoSend = 2 it lands two days before that moment.
            sb.AppendLine("            set SchedJobReminderEmailDate = DATEADD(DAY, r.DaysBeforeAutoSend * -1, d.CustomDate + dbo.fnTimeMinsToHrs(d.CustomStart))")
            sb.AppendLine("            from tblSetupEmailJobReminder r join tblCustomer c on c.CJobTypeRef = r.JobTypeRef join")
            sb.AppendLine("                    tblJobCustomDates d on d.CustomerId = c.CustomerId")
            sb.AppendLine("            where d.Id = @id and")
            ' The '<>' test is unknown when the stored date is NULL, so the explicit IS NULL check
            ' is needed to fill an empty date; rows that already hold the computed date are left
            ' alone.
            sb.AppendLine("                    (d.SchedJobReminderEmailDate <> DATEADD(DAY, r.DaysBeforeAutoSend * -1, d.CustomDate + dbo.fnTimeMinsToHrs(d.CustomStart)) or")
            sb.AppendLine("                    d.SchedJobReminderEmailDate is null)")
            sb.AppendLine("")
            ' This update and the date update above filter only on the join and the Id, not on the
            ' customer status that the IF tested.
            sb.AppendLine("            update tblJobCustomDates ")
            sb.AppendLine("            set ReminderEmailed = 0")
            sb.AppendLine("            from tblSetupEmailJobReminder r join tblCustomer c on c.CJobTypeRef = r.JobTypeRef join")
            sb.AppendLine("                    tblJobCustomDates d on d.CustomerId = c.CustomerId")
            sb.AppendLine("            where d.Id = @id and d.ReminderEmailed <> 0")
            sb.AppendLine("        end")
            sb.AppendLine("        else")
            sb.AppendLine("        begin")
            sb.AppendLine("            --If reminder email template job type is not set to auto send, set SchedJobReminderEmailDate to null.")
            ' Reached when AutoSend is 0 or when no qualifying row exists; ReminderEmailed is left
            ' as it is.
            sb.AppendLine("            update tblJobCustomDates ")
            sb.AppendLine("            set SchedJobReminderEmailDate = null")
            sb.AppendLine("            from tblJobCustomDates")
            sb.AppendLine("            where Id = @id and SchedJobReminderEmailDate is not null")
            sb.AppendLine("        end")
            sb.AppendLine("")
            sb.AppendLine("        --Job reminder message template")
            ' The message reminder repeats the email steps against tblSetupMessageJobReminder and
            ' the Message columns, and it is decided independently of the email result.
            sb.AppendLine("        if (select r.AutoSend ")
            sb.AppendLine("            from tblSetupMessageJobReminder r join tblCustomer c on c.CJobTypeRef = r.JobTypeRef join")
            sb.AppendLine("                    tblJobCustomDates d on d.CustomerId = c.CustomerId")
            sb.AppendLine("            where d.Id = @id and c.RecordType = 2 and c.CIsActive = -1 and c.CJobStatus = 1 and c.Deleted = 0) <> 0")
            sb.AppendLine("        begin")
            sb.AppendLine("            --When job type for job reminder message template is set to auto send, set the SchedJobReminderMessageDate and reset reminder to be messaged.")
            sb.AppendLine("            update tblJobCustomDates ")
            sb.AppendLine("            set SchedJobReminderMessageDate = DATEADD(DAY, r.DaysBeforeAutoSend * -1, d.CustomDate + dbo.fnTimeMinsToHrs(d.CustomStart))")
            sb.AppendLine("            from tblSetupMessageJobReminder r join tblCustomer c on c.CJobTypeRef = r.JobTypeRef join")
            sb.AppendLine("                    tblJobCustomDates d on d.CustomerId = c.CustomerId")
            sb.AppendLine("            where d.Id = @id and")
            sb.AppendLine("                    (d.SchedJobReminderMessageDate <> DATEADD(DAY, r.DaysBeforeAutoSend * -1, d.CustomDate + dbo.fnTimeMinsToHrs(d.CustomStart)) or")
            sb.AppendLine("                    d.SchedJobReminderMessageDate is null)")
            sb.AppendLine("")
            sb.AppendLine("            update tblJobCustomDates ")
            sb.AppendLine("            set ReminderMessaged = 0")
            sb.AppendLine("            from tblSetupMessageJobReminder r join tblCustomer c on c.CJobTypeRef = r.JobTypeRef join")
            sb.AppendLine("                    tblJobCustomDates d on d.CustomerId = c.CustomerId")
            sb.AppendLine("            where d.Id = @id and d.ReminderMessaged <> 0")
            sb.AppendLine("        end")
            sb.AppendLine("        else")
            sb.AppendLine("        begin")
            sb.AppendLine("            --If reminder message template job type is not set to auto send, set SchedJobReminderMessageDate to null.")
            sb.AppendLine("            update tblJobCustomDates ")
            sb.AppendLine("            set SchedJobReminderMessageDate = null")
            sb.AppendLine("            from tblJobCustomDates")
            sb.AppendLine("            where Id = @id and SchedJobReminderMessageDate is not null")
            sb.AppendLine("        end")
            sb.AppendLine("    end")
            sb.AppendLine("")
            sb.AppendLine("end --loop of raldaVia modified jobs")
            sb.AppendLine("")
            sb.AppendLine("    --Events derived from custom dates records may be related to either the custom date user or additional employees.  See uspGCalEventsNew.")
            sb.AppendLine("    --If date/start/end changed but assigned user did not change, update related events.  If the user changed, delete them.  EventCompleted should not be set for tblJobCustomDates events by definition.")
            ' Runs for every Id that passed the outer test, including changes to CustomEnd only.
            ' Only events not yet flagged are touched, and both SSRefId and SSRefId2 are matched.
            ' Events repointed above now carry the customer Id in SSRefId or have SSRefId2
            ' cleared, so they no longer match here.
            sb.AppendLine("    if exists(select 1 from deleted d join inserted i on d.Id = i.Id and d.Id = @id and d.CustomUserId = i.CustomUserId)")
            sb.AppendLine("        update tblGCalEvents set EventModified = 1 where EventDeleted = 0 and EventModified = 0 and (SSRefId = @id or SSRefId2 = @id)")
            sb.AppendLine("    else")
            sb.AppendLine("        update tblGCalEvents set EventDeleted = 1 where EventDeleted = 0 and (SSRefId = @id or SSRefId2 = @id)")
            sb.AppendLine("")
            sb.AppendLine("end --loop of GCal modified jobs")
            sb.AppendLine("end --loop of Ids in temp table @t")
            sb.AppendLine("")
            sb.AppendLine("END; --trigger end")

        End If

        Return sb.ToString

    End Function

End Class
