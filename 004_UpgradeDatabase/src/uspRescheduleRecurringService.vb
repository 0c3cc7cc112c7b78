' Builds the T-SQL for uspRescheduleRecurringService, which moves a tblCustomer job to its next
' occurrence after a service. @next chooses the path. 'None' only sets the job status. 'Custom'
' consumes the earliest tblJobCustomDates row. Any other value is treated as a date string: it
' either sets SchedDate directly, or consumes the earliest custom date and rolls the pattern
' forward with dbo.fnNextRecurDateEx. Shared cleanup then runs in a fixed order, and the optional
' scheduler removal comes last so it overrides any rescheduling above. Create_Table_Sql emits the
' text only for version 1.0.187 or later.
Imports System.Text
Public Class uspRescheduleRecurringService
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspRescheduleRecurringService", pSource, pTarget)
		Me.IsProc = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim strSql As New StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.187") Then
			Drop_Object()
			strSql.AppendLine("create procedure [dbo].[uspRescheduleRecurringService](")
			strSql.AppendLine("    @histid uniqueidentifier,")
			strSql.AppendLine("    @custid uniqueidentifier,")
			strSql.AppendLine("    @next nvarchar(25),")
			strSql.AppendLine("    @jobstatus smallint,")
			strSql.AppendLine("    @removefromscheduler smallint")
			strSql.AppendLine(") as begin")
			strSql.AppendLine("set nocount on;")
			strSql.AppendLine("")
			' This flags the customer's raldaVia_Jobs rows created from tblCustomer or
			' tblJobAssigns whose SentRemovedTimestamp is null. The final condition skips rows
			' that already have both ToBeRemoved and ForceResend set, so a rerun leaves them
			' untouched.
			strSql.AppendLine("update dbo.raldaVia_Jobs set ToBeRemoved = 1, ForceResend = 1")
			strSql.AppendLine("where CustomerId = @custid and SentRemovedTimestamp is null and CreateTable in ('tblCustomer', 'tblJobAssigns') and (ToBeRemoved = 0 or IsNull(ForceResend, 0) = 0)")
			strSql.AppendLine("")
			strSql.AppendLine("declare @nextdate datetime")
			strSql.AppendLine("declare @nextid uniqueidentifier")
			' This is a sentinel date compared with the fnNextRecurDateEx result below. A match
			' means the consumed custom date row is deleted instead of reused.
			strSql.AppendLine("declare @deleteFlag datetime; set @deleteFlag = '1901-02-03';")
			strSql.AppendLine("")
			strSql.AppendLine("if (@next = 'None')")
			' Status 6 is stored as 4 and every other status is stored as given, so 6 becomes 4
			' and 2 stays 2. The completion date and user are cleared.
			strSql.AppendLine("    update dbo.tblCustomer set CJobStatus = case @jobstatus when 6 then 4 else @jobstatus end, CompletedDate = null, CompletedBy = 0 where CustomerId = @custid;")
			strSql.AppendLine("else if (@next = 'Custom') begin")
			strSql.AppendLine("    select @nextdate = min(CustomDate) from dbo.tblJobCustomDates where CustomerId = @custid;")
			strSql.AppendLine("")
			' When no custom dates remain, status 2 or 4 is written as given and 6 is written as
			' 4. Any other status leaves the customer row unchanged.
			strSql.AppendLine("    if (@nextdate is null) begin")
			strSql.AppendLine("        -- no more dates")
			strSql.AppendLine("        if ((@jobstatus = 2) or (@jobstatus = 4))")
			strSql.AppendLine("            update dbo.tblCustomer set CJobStatus = @jobstatus, CompletedDate = null, CompletedBy = 0 where CustomerId = @custid;")
			strSql.AppendLine("        if (@jobstatus = 6)")
			strSql.AppendLine("            update dbo.tblCustomer set CJobStatus = 4, CompletedDate = null, CompletedBy = 0 where CustomerId = @custid;")
			strSql.AppendLine("    end else begin")
			' TOP 1 picks a single row when two custom dates share the earliest date.
			strSql.AppendLine("        select top 1 @nextid = Id from dbo.tblJobCustomDates where CustomerId = @custid and CustomDate = @nextdate;")
			strSql.AppendLine("")
			strSql.AppendLine("        update dbo.tblCustomer")
			strSql.AppendLine("        set SchedDate = j.CustomDate,")
			strSql.AppendLine("            SchedStart = j.CustomStart,")
			strSql.AppendLine("            SchedEnd = j.CustomEnd,")
			strSql.AppendLine("            SchedUserId = j.CustomUserId,")
			strSql.AppendLine("            SchedColor = j.SchedColor,")
			strSql.AppendLine("            JobExceptionId = j.JobExceptionId,")
			strSql.AppendLine("            SchedJobReminderEmailDate = j.SchedJobReminderEmailDate,")
			strSql.AppendLine("            SchedJobReminderMessageDate = j.SchedJobReminderMessageDate,")
			strSql.AppendLine("            CompletedDate = j.CompletedDate,")
			strSql.AppendLine("            CompletedBy = j.CompletedBy,")
			' The job status is overwritten only when @jobstatus is 2; otherwise the existing
			' CJobStatus is kept.
			strSql.AppendLine("            CJobStatus = case @jobstatus when 2 then @jobstatus else c.CJobStatus end")
			strSql.AppendLine("        from dbo.tblCustomer as c join dbo.tblJobCustomDates as j on c.CustomerId = j.CustomerId")
			strSql.AppendLine("        where j.Id = @nextid;")
			strSql.AppendLine("")
			strSql.AppendLine("        --Trigger in tblCustomer will update ReminderEmailed and ReminderMessaged when SchedDate and SchedStart has been updated.")
			strSql.AppendLine("        --Update the actual ReminderEmailed and ReminderMessaged from tblJobCustomDates after the trigger has been ran.")
			strSql.AppendLine("        update dbo.tblCustomer")
			strSql.AppendLine("        set ReminderEmailed = j.ReminderEmailed, ReminderMessaged = j.ReminderMessaged")
			strSql.AppendLine("        from dbo.tblCustomer as c join dbo.tblJobCustomDates as j on c.CustomerId = j.CustomerId")
			strSql.AppendLine("        where j.Id = @nextid;")
			strSql.AppendLine("")
			' Timestamps and pending raldaVia_Jobs entries tied to the consumed custom date are
			' moved onto the customer itself before that row is deleted, so nothing keeps pointing
			' at the deleted Id.
			strSql.AppendLine("        update dbo.tblTimeStamps set CustomDateId = null, CustomerId = @custid where CustomDateId = @nextid;")
			strSql.AppendLine("        update dbo.raldaVia_Jobs set CreateTable = 'tblCustomer', CreateID = @custid where CreateID = @nextid and Toberemoved = 0;")
			strSql.AppendLine("        delete dbo.tblJobCustomDates where Id = @nextid;")
			strSql.AppendLine("    end")
			strSql.AppendLine("end else begin")
			strSql.AppendLine("    select @nextdate = min(CustomDate) from dbo.tblJobCustomDates where CustomerId = @custid;")
			strSql.AppendLine("")
			strSql.AppendLine("    if (@nextdate is null)")
			strSql.AppendLine("        -- old recurrence type")
			' The cast parses @next under the session's date settings, and text that is not a date
			' makes the statement fail.
			strSql.AppendLine("        update dbo.tblCustomer set SchedDate = cast(@next as datetime), CompletedDate = null, CompletedBy = 0 where CustomerId = @custid;")
			strSql.AppendLine("    else begin")
			strSql.AppendLine("        select top 1 @nextid = Id from dbo.tblJobCustomDates where CustomerId = @custid and CustomDate = @nextdate;")
			strSql.AppendLine("")
			strSql.AppendLine("        update dbo.tblCustomer")
			strSql.AppendLine("        set SchedDate = j.CustomDate,")
			strSql.AppendLine("            SchedStart = j.CustomStart,")
			strSql.AppendLine("            SchedEnd = j.CustomEnd,")
			strSql.AppendLine("            SchedUserId = j.CustomUserId,")
			strSql.AppendLine("            SchedColor = j.SchedColor,")
			strSql.AppendLine("            JobExceptionId = j.JobExceptionId,")
			strSql.AppendLine("            SchedJobReminderEmailDate = j.SchedJobReminderEmailDate,")
			strSql.AppendLine("            SchedJobReminderMessageDate = j.SchedJobReminderMessageDate,")
			strSql.AppendLine("            CompletedDate = j.CompletedDate,")
			strSql.AppendLine("            CompletedBy = j.CompletedBy,")
			strSql.AppendLine("            CJobStatus = case @jobstatus when 2 then @jobstatus else c.CJobStatus end")
			strSql.AppendLine("        from dbo.tblCustomer as c join dbo.tblJobCustomDates as j on c.CustomerId = j.CustomerId")
			strSql.AppendLine("        where j.Id = @nextid;")
			strSql.AppendLine("")
			strSql.AppendLine("        --Trigger in tblCustomer will update ReminderEmailed and ReminderMessaged when SchedDate and SchedStart has been updated.")
			strSql.AppendLine("        --Update the actual ReminderEmailed and ReminderMessaged from tblJobCustomDates after the trigger has been ran.")
			strSql.AppendLine("        update dbo.tblCustomer")
			strSql.AppendLine("        set ReminderEmailed = j.ReminderEmailed, ReminderMessaged = j.ReminderMessaged")
			strSql.AppendLine("        from dbo.tblCustomer as c join dbo.tblJobCustomDates as j on c.CustomerId = j.CustomerId")
			strSql.AppendLine("        where j.Id = @nextid;")
			strSql.AppendLine("")
			strSql.AppendLine("        update dbo.tblTimeStamps set CustomDateId = null, CustomerId = @custid where CustomDateId = @nextid;")
			strSql.AppendLine("")
			strSql.AppendLine("        -- end of current pattern")
			strSql.AppendLine("        declare @maxdate datetime")
			' The consumed row still holds its date at this point, so the max is the last date of
			' the pattern. With a single custom date, the min and max are that same row.
			strSql.AppendLine("        select @maxdate = max(CustomDate) from dbo.tblJobCustomDates where CustomerId = @custid;")
			strSql.AppendLine("")
			strSql.AppendLine("        -- increment custom dates")
			' The next date is computed from the last date, and the consumed row is then recycled,
			' which keeps the number of custom date rows constant. For example, with days 1, 8 and
			' 15, day 1 is copied to the customer; if the function returns day 22, that row
			' becomes day 22, leaving 8, 15 and 22.
			strSql.AppendLine("        set @maxdate = dbo.fnNextRecurDateEx(@custid, @maxdate)")
			strSql.AppendLine("")
			strSql.AppendLine("        if @maxdate = @deleteFlag begin")
			strSql.AppendLine("            update dbo.raldaVia_Jobs set CreateTable = 'tblCustomer', CreateID = @custid where CreateID = @nextid and Toberemoved = 0;")
			strSql.AppendLine("            delete dbo.tblJobCustomDates where Id = @nextid;")
			' If the function returns null, neither branch runs, and the consumed row keeps its
			' old date and fields.
			strSql.AppendLine("        end else if (@maxdate is not null) begin")
			strSql.AppendLine("            -- get the CustomUserId from the last custom date record to use for the new custom date record")
			strSql.AppendLine("            declare @userid int")
			' The user is taken from the latest-dated row. It is read before the update below
			' changes the consumed row's date.
			strSql.AppendLine("            select top(1) @userid = CustomUserId from tblJobCustomDates where CustomerId = @custid order by CustomDate desc")
			' Reminder, completion and exception fields are reset so the recycled date starts with
			' no history.
			strSql.AppendLine("            update dbo.tblJobCustomDates set CustomUserId = @userid, CustomDate = @maxdate, ReminderEmailed = 0, SchedJobReminderEmailDate = null, ")
			strSql.AppendLine("                   ReminderMessaged = 0, SchedJobReminderMessageDate = null, CompletedDate = null, CompletedBy = 0, JobExceptionId = null where Id = @nextid;")
			strSql.AppendLine("        end")
			strSql.AppendLine("    end")
			strSql.AppendLine("end")
			strSql.AppendLine("")
			' Every path except 'None' marks the schedule as unconfirmed, including the date path
			' that found no custom dates.
			strSql.AppendLine("if (@next <> 'None')")
			strSql.AppendLine("    update dbo.tblCustomer set SchedConfirmed = 0 where CustomerId = @custid;")
			strSql.AppendLine("")
			strSql.AppendLine("-- mark one time items as not active")
			strSql.AppendLine("update dbo.tblJobItem set JItemPrintOnWO = 0 where CustomerId = @custid and JItemOneTime <> 0;")
			strSql.AppendLine("")
			strSql.AppendLine("-- mark one time job commission as not active")
			strSql.AppendLine("update dbo.tblJobCommission set CActive = 0 where CustomerId = @custid and COneTime <> 0;")
			strSql.AppendLine("")
			strSql.AppendLine("-- option to remove job from scheduler if job has been cancelled")
			' This runs after every branch above. A nonzero flag therefore discards the custom
			' dates and assignments just rescheduled, and resets the customer to non-recurring
			' with no scheduled date.
			strSql.AppendLine("if (@removefromscheduler <> 0) begin")
			strSql.AppendLine("    delete from dbo.tblJobCustomDates where CustomerId = @custid;")
			strSql.AppendLine("    delete from dbo.tblJobAssigns where CustomerId = @custid;")
			strSql.AppendLine("")
			strSql.AppendLine("    update dbo.tblCustomer set SchedDate = null, SchedStart = 0, SchedEnd = 0, SchedUserId = 0,")
			strSql.AppendLine("        SchedRecur = 0, SchedRecurOpt1 = 0, SchedRecurOpt2 = null, SchedRecurDesc = 'Non recurring',")
			strSql.AppendLine("        CompletedDate = null, CompletedBy = 0")
			strSql.AppendLine("    where CustomerId = @custid;")
			strSql.AppendLine("")
			strSql.AppendLine("end")
			strSql.AppendLine("")
			strSql.AppendLine("-- reset serviced field to no for asset usage")
			' Only rows marked -1 are reset to 0; other UServiced values stay as they are.
			strSql.AppendLine("update dbo.tblAssetUsage set UServiced = 0 where UServiced = -1 and CustomerId = @custid;")
			strSql.AppendLine("")
			strSql.AppendLine("end")

		End If

		Return strSql.ToString()
	End Function

End Class
