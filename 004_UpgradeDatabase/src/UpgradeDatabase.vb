''' <summary>
''' Three TableBase subclasses each mark themselves as procedures and, from Create_Table_Sql, return
''' the T-SQL text of a stored procedure once the checked version reaches a threshold, calling
''' Drop_Object first; below the threshold they call nothing and return an empty string. The two
''' reminder procedures share one shape. Each reads an optional client time-zone offset and fills a
''' table variable with due reminders taken from customer rows and from custom-date rows. It then
''' returns two result sets: the distinct reminder setups used, followed by the recipient rows. The
''' third procedure empties a caller-named table and refills it from dbo.uspGetBatchInvoices through
''' dynamic SQL.
''' </summary>
Public Class uspReminderEmailNeeded
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspReminderEmailNeeded", pSource, pTarget)
        IsProc = True
    End Sub
    ''' <summary>
    ''' Returns the full create script, or an empty string when pCheckVerision is below 1.0.173; a
    ''' string System.Version cannot parse makes its constructor throw before anything else runs.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim lRetStr As New System.Text.StringBuilder
        ' System.Version compares numerically part by part, so "1.0.99" fails against 1.0.173 even
        ' though it sorts after it as text, while "1.0.180" passes.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.173") Then
            ' Drop_Object sits inside the gate, so it runs only when a script is going to be
            ' returned.
            Drop_Object()
            lRetStr.AppendLine("create procedure dbo.uspReminderEmailNeeded as")
            lRetStr.AppendLine("/*")
            lRetStr.AppendLine("In scenarios where SQL Server engine is in a different timezone than Smart Service clients, configure USysInfo.ClientTimeZoneOffset.")
            lRetStr.AppendLine("e.g. update dbo.USysInfo set ClientTimeZoneOffset = -300;")
            lRetStr.AppendLine("The sample shown above is the offset for Eastern Standard Time offset '-05:00' in minutes.  Central Standard Time would be -360.")
            lRetStr.AppendLine("Do not enter offset for Savings Time.  The implementation here automatically adjusts the Standard Time offset for Daylight Savings Time when appropriate.")
            lRetStr.AppendLine("*/")
            lRetStr.AppendLine("set nocount on;")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("declare @systime datetime, @tzoffset integer;")
            ' With no USysInfo row or a null offset, @tzoffset stays null and all times are
            ' compared with server local time; without an order by, top 1 takes an arbitrary row
            ' when several exist.
            lRetStr.AppendLine("select top 1 @tzoffset = ClientTimeZoneOffset from dbo.USysInfo;")
            ' Any configured offset, including 0, switches "now" to UTC, and every stored time
            ' below is then passed through dbo.fnTimeToUTC with that offset before comparing.
            lRetStr.AppendLine("if @tzoffset is null set @systime = getdate(); else set @systime = getutcdate();")
            lRetStr.AppendLine("")
            ' The unique key means a customer whose CJobTypeRef matches two reminder setups
            ' produces a duplicate key and fails the insert, while a job row and its custom-date
            ' rows coexist because IsCustomDate differs.
            lRetStr.AppendLine("declare @ids table(CustomerId uniqueidentifier, CustomDateId uniqueidentifier, IsCustomDate bit, SetupId uniqueidentifier, CSEmail nvarchar(255), unique nonclustered (IsCustomDate, CustomerId, CustomDateId))")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("insert @ids(CustomerId, CustomDateId, IsCustomDate, SetupId, CSEmail)")
            ' Job-level rows carry a null CustomDateId and IsCustomDate 0, and the address travels
            ' with the row into the final result set.
            lRetStr.AppendLine("select c.CustomerId, null, 0, r.Id, c.CSEmail")
            lRetStr.AppendLine("from dbo.tblCustomer c join dbo.tblSetupEmailJobReminder r on c.CJobTypeRef = r.JobTypeRef")
            lRetStr.AppendLine("    --cross apply to validate basic email setup requirements.")
            ' The cross apply yields one row when any tblSetupEmail row has a non-empty SMTP host
            ' and user name, and none otherwise, so an unconfigured mailer leaves this insert
            ' empty; its column is never read.
            lRetStr.AppendLine("    cross apply (select top 1 1 IsValid from dbo.tblSetupEmail where len(SMTPHost) > 0 and len(SMTPUserName) > 0) s")
            ' len ignores trailing blanks and returns null for null, so a CSEmail that is null or
            ' only spaces is excluded.
            lRetStr.AppendLine("where c.Deleted = 0 and CIsActive <> 0 and c.RecordType = 2 and c.CJobStatus = 1 and c.SchedDate is not null and len(c.CSEmail) > 0")
            ' ReminderEmailed = 0 keeps sent reminders out; nothing in this procedure sets it, so
            ' a row keeps qualifying on every run until it changes.
            lRetStr.AppendLine("and c.SchedJobReminderEmailDate is not null and c.ReminderEmailed = 0")
            lRetStr.AppendLine("and r.AutoSend <> 0 and len(r.MsgBody) > 0")
            lRetStr.AppendLine("--SchedJobReminderEmailDate must have passed and sched start must still be in the future.")
            ' Each case yields 1 or 0 and is compared with 1, choosing per row between the local
            ' and the UTC comparison depending on whether the offset is configured.
            lRetStr.AppendLine("and case when @tzoffset is null then")
            lRetStr.AppendLine("        case when c.SchedJobReminderEmailDate < @systime then 1 else 0 end")
            lRetStr.AppendLine("    else")
            lRetStr.AppendLine("        case when dbo.fnTimeToUTC(c.SchedJobReminderEmailDate, @tzoffset) < @systime then 1 else 0 end")
            lRetStr.AppendLine("    end = 1")
            lRetStr.AppendLine("and case when @tzoffset is null then")
            ' datediff(day, 0, SchedDate) is the whole-day count from the base date, dropping any
            ' time part; dateadd then adds SchedStart minutes, so SchedStart 540 gives 09:00 on
            ' the scheduled day, and jobs whose start has passed drop out.
            lRetStr.AppendLine("        case when dateadd(minute, c.SchedStart, datediff(day, 0, c.SchedDate)) > @systime then 1 else 0 end")
            lRetStr.AppendLine("    else")
            lRetStr.AppendLine("        case when dbo.fnTimeToUTC(dateadd(minute, c.SchedStart, datediff(day, 0, c.SchedDate)), @tzoffset) > @systime then 1 else 0 end")
            lRetStr.AppendLine("    end = 1")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("insert @ids(CustomerId, CustomDateId, IsCustomDate, SetupId, CSEmail)")
            lRetStr.AppendLine("select c.CustomerId, cd.Id, 1, r.Id, c.CSEmail")
            ' Custom-date rows use tblJobCustomDates' own reminder date, sent flag and start time,
            ' so c.SchedDate is not required; each custom date yields its own row keyed by cd.Id.
            lRetStr.AppendLine("from dbo.tblCustomer c join dbo.tblJobCustomDates cd on c.CustomerId = cd.CustomerId join dbo.tblSetupEmailJobReminder r on c.CJobTypeRef = r.JobTypeRef")
            lRetStr.AppendLine("    cross apply (select top 1 1 IsValid from dbo.tblSetupEmail where len(SMTPHost) > 0 and len(SMTPUserName) > 0) s")
            lRetStr.AppendLine("where c.Deleted = 0 and CIsActive <> 0 and c.RecordType = 2 and c.CJobStatus = 1 and len(c.CSEmail) > 0")
            lRetStr.AppendLine("and cd.SchedJobReminderEmailDate is not null and cd.ReminderEmailed = 0")
            lRetStr.AppendLine("and r.AutoSend <> 0 and len(r.MsgBody) > 0")
            lRetStr.AppendLine("and case when @tzoffset is null then")
            lRetStr.AppendLine("        case when cd.SchedJobReminderEmailDate < @systime then 1 else 0 end")
            lRetStr.AppendLine("    else")
            lRetStr.AppendLine("        case when dbo.fnTimeToUTC(cd.SchedJobReminderEmailDate, @tzoffset) < @systime then 1 else 0 end")
            lRetStr.AppendLine("    end = 1")
            lRetStr.AppendLine("and case when @tzoffset is null then")
            ' CustomStart is added to the day of CustomDate the same way SchedStart is added to
            ' SchedDate.
            lRetStr.AppendLine("        case when dateadd(minute, cd.CustomStart, datediff(day, 0, cd.CustomDate)) > @systime then 1 else 0 end")
            lRetStr.AppendLine("    else")
            lRetStr.AppendLine("        case when dbo.fnTimeToUTC(dateadd(minute, cd.CustomStart, datediff(day, 0, cd.CustomDate)), @tzoffset) > @systime then 1 else 0 end")
            lRetStr.AppendLine("    end = 1")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("select r.Id, r.JobTypeRef, r.MsgBody, r.MsgSubject, r.SignatureLogo")
            ' First result set: each reminder setup referenced by at least one queued row, once,
            ' through grouping on SetupId; it is empty when nothing qualified.
            lRetStr.AppendLine("from (select SetupId from @ids group by SetupId) ids join dbo.tblSetupEmailJobReminder r on ids.SetupId = r.Id")
            lRetStr.AppendLine("")
            ' Second result set: the recipient rows, whose SetupId links back to the first set,
            ' returned after it.
            lRetStr.AppendLine("select CustomerId, CustomDateId, IsCustomDate, SetupId, CSEmail from @ids;")
            lRetStr.AppendLine("")
        End If
        Return lRetStr.ToString
    End Function
End Class
''' <summary>
''' Builds the text-message counterpart of uspReminderEmailNeeded under the same 1.0.173 gate,
''' differing only in the checks noted below.
''' </summary>
Public Class uspReminderSMSNeeded
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspReminderSMSNeeded", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim lRetStr As New System.Text.StringBuilder
        If New System.Version(pCheckVerision) >= New System.Version("1.0.173") Then
            Drop_Object()
            lRetStr.AppendLine("create procedure dbo.uspReminderSMSNeeded as")
            lRetStr.AppendLine("/*")
            lRetStr.AppendLine("In scenarios where SQL Server engine is in a different timezone than Smart Service clients, configure USysInfo.ClientTimeZoneOffset.")
            lRetStr.AppendLine("e.g. update dbo.USysInfo set ClientTimeZoneOffset = -300;")
            lRetStr.AppendLine("The sample shown above is the offset for Eastern Standard Time offset '-05:00' in minutes.  Central Standard Time would be -360.")
            lRetStr.AppendLine("Do not enter offset for Savings Time.  The implementation here automatically adjusts the Standard Time offset for Daylight Savings Time when appropriate.")
            lRetStr.AppendLine("*/")
            lRetStr.AppendLine("set nocount on;")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("declare @systime datetime, @tzoffset integer;")
            lRetStr.AppendLine("select top 1 @tzoffset = ClientTimeZoneOffset from dbo.USysInfo;")
            lRetStr.AppendLine("if @tzoffset is null set @systime = getdate(); else set @systime = getutcdate();")
            lRetStr.AppendLine("")
            ' SMSNumber is char(14), so shorter numbers come back space-padded in the result set.
            lRetStr.AppendLine("declare @ids table(CustomerId uniqueidentifier, CustomDateId uniqueidentifier, IsCustomDate bit, SetupId uniqueidentifier, SMSNumber char(14), unique nonclustered (IsCustomDate, CustomerId, CustomDateId))")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("insert @ids(CustomerId, CustomDateId, IsCustomDate, SetupId, SMSNumber)")
            lRetStr.AppendLine("select c.CustomerId, null, 0, r.Id, c.SMSNumber")
            ' Setups come from tblSetupMessageJobReminder, and there is no mailer-configuration
            ' cross apply on this path.
            lRetStr.AppendLine("from dbo.tblCustomer c join dbo.tblSetupMessageJobReminder r on c.CJobTypeRef = r.JobTypeRef")
            lRetStr.AppendLine("where c.Deleted = 0 and CIsActive <> 0 and c.RecordType = 2 and c.CJobStatus = 1 and c.SchedDate is not null")
            ' A customer qualifies only when opted in and dbo.fnSmsPhoneFormat(SMSNumber, 1)
            ' returns non-blank text; the raw SMSNumber, not the formatted value, is stored.
            lRetStr.AppendLine("and c.SMSOptedIn <> 0 and len(dbo.fnSmsPhoneFormat(c.SMSNumber, 1)) > 0")
            ' The message-specific reminder date and ReminderMessaged flag replace the email
            ' columns, so email and SMS reminders are tracked independently.
            lRetStr.AppendLine("and c.SchedJobReminderMessageDate is not null and c.ReminderMessaged = 0")
            lRetStr.AppendLine("and r.AutoSend <> 0 and len(r.MsgBody) > 0")
            lRetStr.AppendLine("--SchedJobReminderMessageDate must have passed and sched start must still be in the future.")
            lRetStr.AppendLine("and case when @tzoffset is null then")
            lRetStr.AppendLine("        case when c.SchedJobReminderMessageDate < @systime then 1 else 0 end")
            lRetStr.AppendLine("    else")
            lRetStr.AppendLine("        case when dbo.fnTimeToUTC(c.SchedJobReminderMessageDate, @tzoffset) < @systime then 1 else 0 end")
            lRetStr.AppendLine("    end = 1")
            lRetStr.AppendLine("and case when @tzoffset is null then")
            lRetStr.AppendLine("        case when dateadd(minute, c.SchedStart, datediff(day, 0, c.SchedDate)) > @systime then 1 else 0 end")
            lRetStr.AppendLine("    else")
            lRetStr.AppendLine("        case when dbo.fnTimeToUTC(dateadd(minute, c.SchedStart, datediff(day, 0, c.SchedDate)), @tzoffset) > @systime then 1 else 0 end")
            lRetStr.AppendLine("    end = 1")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("insert @ids(CustomerId, CustomDateId, IsCustomDate, SetupId, SMSNumber)")
            lRetStr.AppendLine("select c.CustomerId, cd.Id, 1, r.Id, c.SMSNumber")
            lRetStr.AppendLine("from dbo.tblCustomer c join dbo.tblJobCustomDates cd on c.CustomerId = cd.CustomerId join dbo.tblSetupMessageJobReminder r on c.CJobTypeRef = r.JobTypeRef")
            ' As with email custom dates, c.SchedDate is not checked here.
            lRetStr.AppendLine("where c.Deleted = 0 and CIsActive <> 0 and c.RecordType = 2 and c.CJobStatus = 1")
            lRetStr.AppendLine("and c.SMSOptedIn <> 0 and len(dbo.fnSmsPhoneFormat(c.SMSNumber, 1)) > 0")
            lRetStr.AppendLine("and cd.SchedJobReminderMessageDate is not null and cd.ReminderMessaged = 0")
            lRetStr.AppendLine("and r.AutoSend <> 0 and len(r.MsgBody) > 0")
            lRetStr.AppendLine("and case when @tzoffset is null then")
            lRetStr.AppendLine("        case when cd.SchedJobReminderMessageDate < @systime then 1 else 0 end")
            lRetStr.AppendLine("    else")
            lRetStr.AppendLine("        case when dbo.fnTimeToUTC(cd.SchedJobReminderMessageDate, @tzoffset) < @systime then 1 else 0 end")
            lRetStr.AppendLine("    end = 1")
            lRetStr.AppendLine("and case when @tzoffset is null then")
            lRetStr.AppendLine("        case when dateadd(minute, cd.CustomStart, datediff(day, 0, cd.CustomDate)) > @systime then 1 else 0 end")
            lRetStr.AppendLine("    else")
            lRetStr.AppendLine("        case when dbo.fnTimeToUTC(dateadd(minute, cd.CustomStart, datediff(day, 0, cd.CustomDate)), @tzoffset) > @systime then 1 else 0 end")
            lRetStr.AppendLine("    end = 1")
            lRetStr.AppendLine("")
            ' The SMS setup result set carries only Id, JobTypeRef and MsgBody, with no subject or
            ' logo.
            lRetStr.AppendLine("select r.Id, r.JobTypeRef, r.MsgBody")
            lRetStr.AppendLine("from (select SetupId from @ids group by SetupId) ids join dbo.tblSetupMessageJobReminder r on ids.SetupId = r.Id")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("select CustomerId, CustomDateId, IsCustomDate, SetupId, SMSNumber from @ids;")
            lRetStr.AppendLine("")
        End If
        Return lRetStr.ToString
    End Function
End Class
''' <summary>
''' Builds a procedure that clears a caller-named table and refills it with the output of
''' dbo.uspGetBatchInvoices, passing the filter arguments as literals inside dynamic SQL.
''' </summary>
Public Class usptmpPostBatchWorkOrdersGetRecord
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("usptmpPostBatchWorkOrdersGetRecord", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim lRetStr As New System.Text.StringBuilder
        ' Gated at 1.0.185, a later threshold than the reminder procedures.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.185") Then
            Drop_Object()
            lRetStr.AppendLine("CREATE procedure [dbo].[usptmpPostBatchWorkOrdersGetRecord](@tmpTable nvarchar(1024), @CJobTypeRef nvarchar(255), @Recurrence nvarchar(255), @FirstJob datetime, @LastJob datetime, @SearchFor nvarchar(255), @ViewPosted int) as")
            lRetStr.AppendLine("begin try")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("set nocount on; ")
            lRetStr.AppendLine("declare @script nvarchar(max), @crlf nvarchar(2), @tbl nvarchar(1024)")
            lRetStr.AppendLine("select @crlf = CHAR(13) + CHAR(10)")
            lRetStr.AppendLine("")
            ' parsename splits up to four dot-separated parts and quotename brackets each one:
            ' 'dbo.Batch' becomes [dbo].[Batch], 'Batch' becomes [Batch], and 'db..Batch' keeps
            ' the empty schema as [db]..[Batch] through the case branch.
            lRetStr.AppendLine("select @tbl = isnull(quotename(parsename(@tmpTable, 3)) + N'.', N'')")
            lRetStr.AppendLine("	+ isnull(quotename(parsename(@tmpTable, 2)) + N'.', case when parsename(@tmpTable, 3) is not null then N'.' else N'' end)")
            lRetStr.AppendLine("	+ quotename(parsename(@tmpTable, 1))")
            ' @tbl becomes null when parsename rejects the string or yields no final part, and a
            ' name with a server part is refused; raiserror at severity 16 inside the try block
            ' jumps to the catch.
            lRetStr.AppendLine("if @tbl is null or parsename(@tmpTable, 4) is not null")
            lRetStr.AppendLine("	  raiserror (N'Invalid table name.', 16, 1);")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("set @script = ")
            ' Every row of the target is deleted first; the delete and the later insert run as
            ' separate statements with no transaction here, so a failing insert leaves the table
            ' empty.
            lRetStr.AppendLine("	  N'DELETE FROM ' + @tbl")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("exec sp_executesql @script")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("set @script = ")
            lRetStr.AppendLine("	  N'INSERT INTO ' + @tbl + @crlf")
            ' Insert-exec maps columns by position, so this list must match the number and order
            ' of columns that dbo.uspGetBatchInvoices returns.
            lRetStr.AppendLine("	+ N'  (CustomerID, BatchInvoiceId, CFullName, CPreferredSendMethod, FirstJob, LastJob, CJobBillType, TotalWithTax, Total, CountOf, TaxableAmount, NonTaxableAmount, SalesTaxPercent, SalesTaxAmount, TaxableDiscountPortion, NonTaxableDiscountPortion, TaxableGross, NonTaxableGross, CJobTypeRef, Recurrence, PaymentTotal, TxnNumber, TxnDate, CEMail) ' + @crlf")
            lRetStr.AppendLine("set @script = @script + ")
            ' String arguments are embedded as literals with single quotes doubled. A null
            ' string argument is passed as NULL.
            lRetStr.AppendLine("	  N'EXEC dbo.uspGetBatchInvoices ' + isnull(N'''' + replace(@CJobTypeRef, N'''', N'''''') + N'''', N'NULL') + N', ' + isnull(N'''' + replace(@Recurrence, N'''', N'''''') + N'''', N'NULL') + N', ' + @crlf")
            lRetStr.AppendLine("if @FirstJob IS NULL ")
            lRetStr.AppendLine("	  set @script = @script + N'NULL, ' + @crlf")
            lRetStr.AppendLine("else")
            ' Style 1 renders the date as mm/dd/yy, so the time part is dropped and the year has
            ' two digits; null dates are passed as NULL.
            lRetStr.AppendLine("	  set @script = @script + N'''' + convert(varchar, @FirstJob, 1) + ''', ' + @crlf")
            lRetStr.AppendLine("if @LastJob IS NULL ")
            lRetStr.AppendLine("	  set @script = @script + N'NULL, ' + @crlf")
            lRetStr.AppendLine("else")
            lRetStr.AppendLine("	  set @script = @script + N'''' + convert(varchar, @LastJob, 1) + ''', ' + @crlf")
            lRetStr.AppendLine("set @script = @script + isnull(N'''' + replace(@SearchFor, N'''', N'''''') + N'''', N'NULL') + N', ' + @crlf")
            ' @ViewPosted is embedded unquoted as a number; because concatenation with null yields
            ' null, a null @ViewPosted makes the whole @script null.
            lRetStr.AppendLine("set @script = @script + convert(varchar, @ViewPosted, 1) + @crlf")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("exec sp_executesql @script")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("end try begin catch")
            lRetStr.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            ' The caught message gets ' Line ' plus the error line appended and is re-raised with
            ' its original severity and state.
            lRetStr.AppendLine("    select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            lRetStr.AppendLine("    raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            lRetStr.AppendLine("end catch")
        End If
        Return lRetStr.ToString
    End Function
End Class
