' Generates a stored procedure that sets or clears reminder send dates for one job type, on job
' rows in tblCustomer and on their rows in tblJobCustomDates. @SendMethod selects either the email
' or the SMS columns and setup table. The job type's AutoSend setting decides whether dates are
' computed or cleared. Each of the four paths runs its two updates in one transaction, rolling
' back and re-raising on error.
Imports System.Text
Public Class uspUpdateSchedJobReminderDate
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As UpgradeDatabase.Database)
        MyBase.New("uspUpdateSchedJobReminderDate", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim pSql As New StringBuilder()
        ' pCheckVerision must parse as a System.Version. Below 1.0.173, Drop_Object is not called
        ' and an empty string is returned.
        If New Version(pCheckVerision) >= New Version("1.0.173") Then
            Drop_Object()
            pSql.AppendLine("/****** Object:  StoredProcedure " + TableName + "    Script Date: " + DateTime.Now.ToString + "   Version: " + pCheckVerision + " ******/")
            pSql.AppendLine("CREATE PROCEDURE [dbo].[uspUpdateSchedJobReminderDate](@SendMethod varchar(50), @JobType varchar(255))")
            pSql.AppendLine("AS")
            pSql.AppendLine("BEGIN")
            pSql.AppendLine("	declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            pSql.AppendLine("")
            ' The two method checks are independent ifs, and a @SendMethod matching neither string
            ' changes nothing.
            pSql.AppendLine("	if @SendMethod = 'Email'")
            pSql.AppendLine("	begin")
            ' Dates are computed only when AutoSend is -1. Any other value, or a missing setup row
            ' for the job type (the subquery yields null), takes the clearing branch. More than
            ' one setup row for the job type makes the scalar subquery raise an error.
            pSql.AppendLine("		if (select AutoSend from tblSetupEmailJobReminder where JobTypeRef = @JobType) = -1 ")
            pSql.AppendLine("		begin")
            pSql.AppendLine("			begin try")
            pSql.AppendLine("				begin transaction")
            pSql.AppendLine("					update tblCustomer ")
            ' The reminder date is the scheduled date plus the start time converted by
            ' dbo.fnTimeMinsToHrs, moved back DaysBeforeAutoSend days. For example, with
            ' DaysBeforeAutoSend set to 2, a job starting on a Friday gets a reminder at the same
            ' time on the Wednesday before.
            pSql.AppendLine("					set SchedJobReminderEmailDate = DATEADD(DAY, r.DaysBeforeAutoSend * -1, c.SchedDate + dbo.fnTimeMinsToHrs(c.SchedStart))")
            pSql.AppendLine("					from tblSetupEmailJobReminder r join tblCustomer c on c.CJobTypeRef = r.JobTypeRef ")
            ' Only jobs scheduled today or later are recalculated, and past jobs keep their stored
            ' value. CAST to date drops the time, so a job later today still qualifies.
            pSql.AppendLine("					where c.CJobTypeRef = @JobType and c.SchedDate >= CAST(GETDATE() AS DATE) and c.RecordType = 2 and c.CIsActive = -1 and c.CJobStatus = 1 and c.Deleted = 0;")
            pSql.AppendLine("					")
            pSql.AppendLine("					update tblJobCustomDates ")
            ' Custom dates use the same offset rule, applied to each CustomDate and CustomStart of
            ' the qualifying job, matched by CustomerId.
            pSql.AppendLine("					set SchedJobReminderEmailDate = DATEADD(DAY, r.DaysBeforeAutoSend * -1, d.CustomDate + dbo.fnTimeMinsToHrs(d.CustomStart))")
            pSql.AppendLine("					from tblSetupEmailJobReminder r join tblCustomer c on c.CJobTypeRef = r.JobTypeRef join")
            pSql.AppendLine("					  tblJobCustomDates d on d.CustomerId = c.CustomerId")
            pSql.AppendLine("					where c.CJobTypeRef = @JobType and d.CustomDate >= CAST(GETDATE() AS DATE) and c.RecordType = 2 and c.CIsActive = -1 and c.CJobStatus = 1 and c.Deleted = 0;")
            ' Committing both updates together means that if either one fails, neither change is
            ' kept.
            pSql.AppendLine("				commit transaction")
            pSql.AppendLine("			end try begin catch")
            ' The transaction is rolled back only if it is still open. The original message,
            ' severity and state are then raised again, so the caller sees the failure rather than
            ' a silent rollback.
            pSql.AppendLine("				if @@TRANCOUNT > 0 rollback transaction;")
            pSql.AppendLine("				select @ErrorMessage = ERROR_MESSAGE(), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            pSql.AppendLine("				raiserror(@ErrorMessage, @ErrorSeverity, @ErrorState);")
            pSql.AppendLine("			end catch")
            pSql.AppendLine("		end")
            pSql.AppendLine("		else")
            pSql.AppendLine("		begin")
            pSql.AppendLine("			begin try")
            pSql.AppendLine("				begin transaction")
            pSql.AppendLine("					update tblCustomer ")
            pSql.AppendLine("					set SchedJobReminderEmailDate = null")
            pSql.AppendLine("					from tblCustomer ")
            ' Clearing has no date filter, so past reminder dates of qualifying jobs are nulled
            ' too, while rows already null are skipped.
            pSql.AppendLine("					where CJobTypeRef = @JobType and SchedJobReminderEmailDate is not null and RecordType = 2 and CIsActive = -1 and CJobStatus = 1 and Deleted = 0;")
            pSql.AppendLine("					")
            pSql.AppendLine("					update tblJobCustomDates ")
            pSql.AppendLine("					set SchedJobReminderEmailDate = null")
            pSql.AppendLine("					from tblCustomer c join")
            pSql.AppendLine("					  tblJobCustomDates d on d.CustomerId = c.CustomerId")
            ' Custom dates are cleared for every qualifying job of this type, whatever the custom
            ' date is.
            pSql.AppendLine("					where c.CJobTypeRef = @JobType and d.SchedJobReminderEmailDate is not null and c.RecordType = 2 and c.CIsActive = -1 and c.CJobStatus = 1 and c.Deleted = 0;")
            pSql.AppendLine("				commit transaction")
            pSql.AppendLine("			end try begin catch")
            pSql.AppendLine("				if @@TRANCOUNT > 0 rollback transaction;")
            pSql.AppendLine("				select @ErrorMessage = ERROR_MESSAGE(), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            pSql.AppendLine("				raiserror(@ErrorMessage, @ErrorSeverity, @ErrorState);")
            pSql.AppendLine("			end catch")
            pSql.AppendLine("		end")
            pSql.AppendLine("	end")
            pSql.AppendLine("")
            pSql.AppendLine("	if @SendMethod = 'SMS'")
            pSql.AppendLine("	begin")
            ' The SMS branch mirrors the email branch. It reads AutoSend and DaysBeforeAutoSend
            ' from tblSetupMessageJobReminder and writes the SchedJobReminderMessageDate columns.
            pSql.AppendLine("		if (select AutoSend from tblSetupMessageJobReminder where JobTypeRef = @JobType) = -1 ")
            pSql.AppendLine("		begin")
            pSql.AppendLine("			begin try")
            pSql.AppendLine("				begin transaction")
            pSql.AppendLine("					update tblCustomer ")
            pSql.AppendLine("					set SchedJobReminderMessageDate = DATEADD(DAY, r.DaysBeforeAutoSend * -1, c.SchedDate + dbo.fnTimeMinsToHrs(c.SchedStart))")
            pSql.AppendLine("					from tblSetupMessageJobReminder r join tblCustomer c on c.CJobTypeRef = r.JobTypeRef ")
            pSql.AppendLine("					where c.CJobTypeRef = @JobType and c.SchedDate >= CAST(GETDATE() AS DATE) and c.RecordType = 2 and c.CIsActive = -1 and c.CJobStatus = 1 and c.Deleted = 0;")
            pSql.AppendLine("					")
            pSql.AppendLine("					update tblJobCustomDates ")
            pSql.AppendLine("					set SchedJobReminderMessageDate = DATEADD(DAY, r.DaysBeforeAutoSend * -1, d.CustomDate + dbo.fnTimeMinsToHrs(d.CustomStart))")
            pSql.AppendLine("					from tblSetupMessageJobReminder r join tblCustomer c on c.CJobTypeRef = r.JobTypeRef join")
            pSql.AppendLine("					  tblJobCustomDates d on d.CustomerId = c.CustomerId")
            pSql.AppendLine("					where c.CJobTypeRef = @JobType and d.CustomDate >= CAST(GETDATE() AS DATE) and c.RecordType = 2 and c.CIsActive = -1 and c.CJobStatus = 1 and c.Deleted = 0;")
            pSql.AppendLine("				commit transaction")
            pSql.AppendLine("			end try begin catch")
            pSql.AppendLine("				if @@TRANCOUNT > 0 rollback transaction;")
            pSql.AppendLine("				select @ErrorMessage = ERROR_MESSAGE(), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            pSql.AppendLine("				raiserror(@ErrorMessage, @ErrorSeverity, @ErrorState);")
            pSql.AppendLine("			end catch")
            pSql.AppendLine("		end")
            pSql.AppendLine("		else")
            pSql.AppendLine("		begin")
            pSql.AppendLine("			begin try")
            pSql.AppendLine("				begin transaction")
            pSql.AppendLine("					update tblCustomer ")
            pSql.AppendLine("					set SchedJobReminderMessageDate = null")
            pSql.AppendLine("					from tblCustomer ")
            ' As with email, clearing SMS dates ignores the schedule date and touches only rows
            ' that are not already null.
            pSql.AppendLine("					where CJobTypeRef = @JobType and SchedJobReminderMessageDate is not null and RecordType = 2 and CIsActive = -1 and CJobStatus = 1 and Deleted = 0;")
            pSql.AppendLine("					")
            pSql.AppendLine("					update tblJobCustomDates ")
            pSql.AppendLine("					set SchedJobReminderMessageDate = null")
            pSql.AppendLine("					from tblCustomer c join")
            pSql.AppendLine("					  tblJobCustomDates d on d.CustomerId = c.CustomerId")
            pSql.AppendLine("					where c.CJobTypeRef = @JobType and d.SchedJobReminderMessageDate is not null and c.RecordType = 2 and c.CIsActive = -1 and c.CJobStatus = 1 and c.Deleted = 0;")
            pSql.AppendLine("				commit transaction")
            pSql.AppendLine("			end try begin catch")
            pSql.AppendLine("				if @@TRANCOUNT > 0 rollback transaction;")
            pSql.AppendLine("				select @ErrorMessage = ERROR_MESSAGE(), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            pSql.AppendLine("				raiserror(@ErrorMessage, @ErrorSeverity, @ErrorState);")
            pSql.AppendLine("			end catch")
            pSql.AppendLine("		end")
            pSql.AppendLine("	end")
            pSql.AppendLine("END")

        End If
        Return pSql.ToString()
    End Function
End Class
