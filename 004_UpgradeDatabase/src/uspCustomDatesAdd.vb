''' <summary>
''' Generates, behind a version gate, the T-SQL for a procedure that rebuilds a customer's extra
''' scheduled dates from a recurrence pattern. The procedure reads the customer's schedule date and
''' start, fills a table variable with dates for a daily, weekly, monthly-by-weekday or
''' monthly-by-day pattern, then stamps email and message reminder dates when the job type's
''' reminder setup auto-sends. It then optionally clears the customer's old custom dates, drops
''' dates the validity function rejects, and copies the rest into tblJobCustomDates with the
''' customer's times, user and colour. Finally it returns how many dates it added.
''' </summary>
Public Class uspCustomDatesAdd
    Inherits TableBase

    ''' <summary>
    ''' Marks the object as a stored procedure for the base class; no dependents are registered.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspCustomDatesAdd", pSource, pTarget)
        IsProc = True
    End Sub

    ''' <summary>
    ''' Returns an empty string when the target version is below 1.0.173; otherwise it drops the
    ''' existing procedure and returns the full create script.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        ' Version compares each numeric part, so "1.0.99" is below "1.0.173" even though it sorts
        ' higher as text; a malformed string makes the Version constructor throw.
        If New Version(pCheckVerision) >= New Version("1.0.173") Then
            ' The drop runs while the text is built, before the script is executed, and only when
            ' the gate passes.
            Drop_Object()

            ' The header comment stamps the current time and the version, so two builds never
            ' produce identical text.
            sb.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            sb.AppendLine("create procedure [dbo].[uspCustomDatesAdd]")
            sb.AppendLine("(")
            sb.AppendLine("    @CustomerId uniqueidentifier,")
            sb.AppendLine("    @PatternType int,")
            sb.AppendLine("    @Days nvarchar(7),")
            sb.AppendLine("    @Week int,")
            sb.AppendLine("    @Month int,")
            sb.AppendLine("    @Interval int,")
            sb.AppendLine("    @DayOfWeekOrMonth int,")
            sb.AppendLine("    @RemoveOld int")
            sb.AppendLine(")")
            sb.AppendLine("as")
            sb.AppendLine("begin")
            sb.AppendLine("")
            sb.AppendLine("    set nocount on;")
            sb.AppendLine("")
            sb.AppendLine("    -- @CustomerId        - id in tblCustomer")
            sb.AppendLine("    -- @PatternType       - see 'Pattern Types' below")
            sb.AppendLine("    -- @Days              - days of week, ex. '1234567'")
            sb.AppendLine("    -- @Week              - see 'Week Numbers' below")
            sb.AppendLine("    -- @Month             - month the patter starts (use SchedDate if zero)")
            sb.AppendLine("    -- @Interval          - weeks or months between ocurrences")
            sb.AppendLine("    -- @DayOfWeekOrMonth  - 'Day of Week' or 'Day of Month', as needed")
            sb.AppendLine("    -- @RemoveOld         - 0 to not remove old records")
            sb.AppendLine("")
            sb.AppendLine("    -- pattern starting point")
            sb.AppendLine("    declare @jobSchedDate datetime")
            sb.AppendLine("    declare @jobSchedStart smallint")
            ' If no customer row matches, the select assigns nothing and @jobSchedDate stays NULL,
            ' which the following check turns into an error return.
            sb.AppendLine("    select @jobSchedDate = SchedDate, @jobSchedStart = SchedStart  from tblCustomer where CustomerId = @CustomerId")
            sb.AppendLine("")
            sb.AppendLine("    -- make sure the date is valid, if not, return an error")
            ' Severity 15 reports the error but does not end the procedure, so a return follows it
            ' and existing dates are left in place.
            sb.AppendLine("    if (@jobSchedDate is null) begin raiserror(N'The job has no Schedule Date', 15, 1); return; end")
            sb.AppendLine("")
            sb.AppendLine("    -- set the month")
            ' Replaces only the month, keeping year and day; a zero or negative @Month leaves the
            ' schedule date unchanged.
            sb.AppendLine("    if (@Month > 0) set @jobSchedDate = dbo.fnDateSerial(year(@jobSchedDate), @Month, day(@jobSchedDate))")
            sb.AppendLine("")
            sb.AppendLine("    -- start the pattern")
            sb.AppendLine("    declare @currentDate datetime")
            ' @currentDate is the loop cursor, while @jobSchedDate stays fixed as the lower bound
            ' that every monthly insert compares against.
            sb.AppendLine("    set @currentDate = @jobSchedDate")
            sb.AppendLine("")
            sb.AppendLine("    -- set end date")
            sb.AppendLine("    declare @endDate datetime")
            sb.AppendLine("    -- if recurring daily with interval of 365 days or more, end date should be schedule date + interval + 1")
            ' A daily interval of a year or more would never step inside a one-year window, so the
            ' end moves to one day past the first step; with @Interval 400 the end is start plus
            ' 401 days, and exactly one step, start plus 400, falls before it.
            sb.AppendLine("    if (@PatternType = 1) and (@Interval >= 365)")
            sb.AppendLine("	       set @endDate = dateadd(day, @Interval + 1, @jobSchedDate)")
            sb.AppendLine("    else -- end after 1 year")
            sb.AppendLine("	       set @endDate = dateadd(year, 1, @jobSchedDate)")
            sb.AppendLine("")
            sb.AppendLine("    /** Pattern Types **")
            sb.AppendLine("    *    1 = Daily")
            sb.AppendLine("    *    2 = Weekly")
            sb.AppendLine("    *    3 = Monthly")
            sb.AppendLine("    *    4 = Monthly_Fixed")
            sb.AppendLine("    */")
            sb.AppendLine("")
            sb.AppendLine("    /** Week Numbers**")
            sb.AppendLine("    *    1 = First")
            sb.AppendLine("    *    2 = Second")
            sb.AppendLine("    *    3 = Third")
            sb.AppendLine("    *    4 = Forth")
            sb.AppendLine("    *    5 = First and Third")
            sb.AppendLine("    *    6 = Second and Forth")
            sb.AppendLine("    *    7 = Last")
            sb.AppendLine("    */")
            sb.AppendLine("")
            sb.AppendLine("    -- temp table for the dates")
            ' The primary key on SchedDate makes a second insert of the same date fail instead of
            ' storing it twice.
            sb.AppendLine("    declare @dates table(SchedDate datetime, SchedJobReminderEmailDate datetime, SchedJobReminderMessageDate datetime, primary key (SchedDate))")
            sb.AppendLine("")
            sb.AppendLine("    declare @pos int")
            sb.AppendLine("    declare @next int")
            sb.AppendLine("")
            sb.AppendLine("    -- Bug 1188, 4 DEC 2012, Sam Carter: Does not generate the first custom date if selected as (1st and 3rd) and (2nd and 4th) of the month ")
            ' The monthly loop below always advances @Interval months before it picks dates, so
            ' the later half of a twice-a-month pattern in the starting month would be skipped;
            ' this pass adds that one date. It runs for any pattern type whenever @Week is 5 or 6.
            sb.AppendLine("    if ((@Week = 5) or (@Week = 6)) begin")
            sb.AppendLine("	       declare @checkDate datetime")
            sb.AppendLine("		   -- goto first of the month")
            sb.AppendLine("		   set @checkDate = dbo.fnDateSerial(year(@jobSchedDate), month(@jobSchedDate), 1)")
            sb.AppendLine("		   -- find the correct day of the week")
            ' Steps forward from the 1st, at most six days, to the first day whose weekday number
            ' equals @DayOfWeekOrMonth, which must be 1 to 7 for the loop to stop.
            sb.AppendLine("		   while (datepart(weekday, @checkDate) <> @DayOfWeekOrMonth)")
            sb.AppendLine("             set @checkDate = dateadd(day, 1, @checkDate)")
            sb.AppendLine("        -- advance 14 or 24 days")
            sb.AppendLine("        if @Week = 5 begin")
            ' From the first matching weekday, 14 days gives the third occurrence for
            ' first-and-third, and 21 days gives the fourth for second-and-fourth.
            sb.AppendLine("			   set @checkDate = dateadd(day, 14, @checkDate)")
            sb.AppendLine("		   end")
            sb.AppendLine("		   else if @Week = 6 begin")
            sb.AppendLine("			   set @checkDate = dateadd(day, 21, @checkDate)")
            sb.AppendLine("		   end")
            sb.AppendLine("		   -- insert custom date")
            ' Only a date strictly after the schedule date is added, and it is not checked against
            ' @endDate.
            sb.AppendLine("        if @jobSchedDate < @checkDate begin")
            sb.AppendLine("			   insert into @dates (SchedDate) values (@checkDate)")
            sb.AppendLine("		   end ")
            sb.AppendLine("    end")
            sb.AppendLine("")
            sb.AppendLine("    -- loop through the dates, adding to temp table")
            ' Each branch moves @currentDate forward, and the loop ends once the cursor reaches
            ' @endDate.
            sb.AppendLine("    while (@currentDate < @endDate) begin")
            sb.AppendLine("")
            sb.AppendLine("        if (@PatternType = 0) begin")
            ' Pattern 0 jumps the cursor to the end, so the loop exits with only the pre-pass
            ' date, if any, stored.
            sb.AppendLine("            set @currentDate = @endDate")
            sb.AppendLine("        end")
            sb.AppendLine("        else if (@PatternType = 1) begin -- daily pattern")
            sb.AppendLine("")
            ' The cursor moves @Interval days per pass, and a date is kept only when its weekday
            ' digit appears in @Days; with @Interval 2 and @Days '23456', every second day is kept
            ' when it falls Monday to Friday under the default DATEFIRST of 7.
            sb.AppendLine("            set @currentDate = dateadd(day, @Interval, @currentDate)")
            sb.AppendLine("")
            sb.AppendLine("            -- if this weekday is in the list of weekdays, add to the table")
            ' datepart(weekday) gives 1 to 7, and cast to one character it is searched for in
            ' @Days, so @Days lists the allowed weekdays as digits in any order.
            sb.AppendLine("            if (@currentDate < @endDate) and (charindex(cast(datepart(weekday, @currentDate) as char(1)), @Days) > 0)")
            sb.AppendLine("                insert into @dates (SchedDate) values (@currentDate)")
            sb.AppendLine("")
            sb.AppendLine("        end")
            sb.AppendLine("        else if (@PatternType = 2) begin -- weekly pattern")
            sb.AppendLine("")
            sb.AppendLine("            -- if this is the last day of the week, skip @Interval weeks")
            sb.AppendLine("            if (datepart(weekday, @currentDate) = 7)")
            ' The weekly branch walks one day at a time and, after Saturday (weekday 7 under the
            ' default DATEFIRST), jumps 1 + (@Interval - 1) * 7 days; with @Interval 2 that is 8
            ' days, landing on the Sunday after a skipped week, while @Interval 1 is just the next
            ' day.
            sb.AppendLine("                set @currentDate = dateadd(day, 1 + (@Interval-1) * 7, @currentDate)")
            sb.AppendLine("")
            sb.AppendLine("            -- otherwise just add one day")
            sb.AppendLine("            else set @currentDate = dateadd(day, 1, @currentDate)")
            sb.AppendLine("")
            sb.AppendLine("            -- if this weekday is in the list of weekdays, add to the table")
            sb.AppendLine("            if (@currentDate < @endDate) and (charindex(cast(datepart(weekday, @currentDate) as char(1)), @Days) > 0)")
            sb.AppendLine("                insert into @dates (SchedDate) values (@currentDate)")
            sb.AppendLine("")
            sb.AppendLine("        end")
            sb.AppendLine("        else if (@PatternType = 3) begin -- monthly pattern")
            sb.AppendLine("")
            sb.AppendLine("            -- Bug 358, Alex Morgan, 13 JAN 2011: Annual recurrence not adding additional dates after March")
            ' The monthly branches reset @endDate on every pass, replacing the one-year end set
            ' above. For a yearly interval it becomes 23 months after the schedule date, so the
            ' +12 month date fits and +24 does not; otherwise it is 13 months.
            sb.AppendLine("            if (@Interval = 12) begin")
            sb.AppendLine("                -- Bug 1551 18 SEP 2012 JDS: If current schedule is next year don't see any recurrence.")
            sb.AppendLine("                set @endDate = dateadd(month, 23, @jobSchedDate)")
            sb.AppendLine("                -- set @endDate = dateadd(month, 23, getdate())")
            sb.AppendLine("            end")
            sb.AppendLine("            else begin")
            sb.AppendLine("                -- Bug 123, Alex Morgan, 10 SEP 2010: Annual recurrence not adding additional dates correctly")
            sb.AppendLine("                set @endDate = dateadd(month, 13, @jobSchedDate)")
            sb.AppendLine("            end")
            sb.AppendLine("")
            sb.AppendLine("            -- advance the @Interval number of months")
            ' Jumps to day 1 of the month @Interval months on; the month number passed may exceed
            ' 12, and carrying it into the next year is left to fnDateSerial.
            sb.AppendLine("            set @currentDate = dbo.fnDateSerial(year(@currentDate), month(@currentDate) + @Interval, 1)")
            sb.AppendLine("")
            sb.AppendLine("            if (@Week = 7) -- last week of the month")
            sb.AppendLine("                -- Bug 4005, Sam Carter, 13 JAN 2016: Last week of the month is not populating dates correctly")
            sb.AppendLine("                -- go to the first day of the last week")
            sb.AppendLine("                -- set @currentDate = dbo.fnDateSerial(year(@currentDate), month(@currentDate) + 1, -7)")
            sb.AppendLine("                -- go to the last day of the month")
            ' The month arithmetic gives midnight on the first of the next month, and one second
            ' earlier is 23:59:59 on the last day of the cursor's month, which fnDateOnly then
            ' receives.
            sb.AppendLine("                set @currentDate = dbo.fnDateOnly(dateadd(s,-1,dateadd(mm, datediff(m,0,@currentDate)+1,0)))")
            sb.AppendLine("")
            sb.AppendLine("            else if (@Week = 5) -- first and third")
            sb.AppendLine("                -- go to the first day of the first week")
            ' Day 1 lets the weekday search find the first occurrence, and the +14 step further
            ' down yields the third.
            sb.AppendLine("                set @currentDate = dbo.fnDateSerial(year(@currentDate), month(@currentDate), 1)")
            sb.AppendLine("")
            sb.AppendLine("            else if (@Week = 6) -- second and forth")
            sb.AppendLine("                -- go to the first day of the second week")
            ' Day 8 starts the second week, so the search finds the second occurrence and the +14
            ' step yields the fourth.
            sb.AppendLine("                set @currentDate = dbo.fnDateSerial(year(@currentDate), month(@currentDate), 8)")
            sb.AppendLine("")
            sb.AppendLine("            else -- weeks one to four")
            sb.AppendLine("                -- go to the first day of the selected week")
            ' Week n starts at day 1 + (n - 1) * 7; for week 3 that is the 15th, and the 15th to
            ' the 21st hold exactly one of each weekday, so the search lands on the third
            ' occurrence.
            sb.AppendLine("                set @currentDate = dbo.fnDateSerial(year(@currentDate), month(@currentDate), 1 + ((@Week - 1) * 7))")
            sb.AppendLine("")
            sb.AppendLine("            -- find the correct day of the week")
            ' Walks forward up to six days, or backward from the month's last day for week 7,
            ' until the weekday matches; walking backward gives the last such weekday of the
            ' month.
            sb.AppendLine("            while (datepart(weekday, @currentDate) <> @DayOfWeekOrMonth)")
            sb.AppendLine("                -- Bug 4005, Sam Carter, 13 JAN 2016: Last week of the month is not populating dates correctly")
            sb.AppendLine("                -- Look backwards if it's set to last week of month")
            sb.AppendLine("                if (@Week = 7) begin -- last week of the month")
            sb.AppendLine("                    set @currentDate = dateadd(day, -1, @currentDate)")
            sb.AppendLine("                end")
            sb.AppendLine("                else begin")
            sb.AppendLine("                    set @currentDate = dateadd(day, 1, @currentDate)")
            sb.AppendLine("                end")
            sb.AppendLine("")
            sb.AppendLine("            -- add to the temp table")
            ' Both bounds are strict, so a date equal to the schedule date or to @endDate is not
            ' stored.
            sb.AppendLine("            if ((@currentDate > @jobSchedDate) and (@currentDate < @endDate))")
            sb.AppendLine("                insert into @dates (SchedDate) values (@currentDate)")
            sb.AppendLine("")
            sb.AppendLine("            -- for twice-a-month patterns")
            sb.AppendLine("            if ((@Week = 5) or (@Week = 6)) begin")
            sb.AppendLine("")
            sb.AppendLine("                -- advance 14 days")
            ' A first occurrence (day 1 to 7) plus 14 falls on day 15 to 21, and a second (day 8
            ' to 14) falls on day 22 to 28, so the result is always the third or fourth occurrence
            ' in the same month.
            sb.AppendLine("                set @currentDate = dateadd(day, 14, @currentDate)")
            sb.AppendLine("")
            sb.AppendLine("                -- add to the temp table")
            sb.AppendLine("                if ((@currentDate > @jobSchedDate) and (@currentDate < @endDate))")
            sb.AppendLine("                    insert into @dates (SchedDate) values (@currentDate)")
            sb.AppendLine("            end")
            sb.AppendLine("        end")
            sb.AppendLine("        else if (@PatternType = 4) begin -- monthly fixed pattern")
            sb.AppendLine("")
            sb.AppendLine("            -- Bug 358, Alex Morgan, 13 JAN 2011: Annual recurrence not adding additional dates after March")
            sb.AppendLine("            if (@Interval = 12) begin")
            sb.AppendLine("                -- Bug 1551 18 SEP 2012 JDS: If current schedule is next year don't see any recurrence.")
            sb.AppendLine("                set @endDate = dateadd(month, 23, @jobSchedDate)")
            sb.AppendLine("                -- set @endDate = dateadd(month, 23, getdate())")
            sb.AppendLine("            end")
            sb.AppendLine("            else begin")
            sb.AppendLine("                -- Bug 123, Alex Morgan, 10 SEP 2010: Annual recurrence not adding additional dates correctly")
            sb.AppendLine("                set @endDate = dateadd(month, 13, @jobSchedDate)")
            sb.AppendLine("            end")
            sb.AppendLine("")
            sb.AppendLine("            -- advance the @Interval number of months")
            sb.AppendLine("            set @currentDate = dbo.fnDateSerial(year(@currentDate), month(@currentDate) + @Interval, 1)")
            sb.AppendLine("")
            sb.AppendLine("            -- are there enough days in this month")
            ' When the requested day is larger than the day the month-end expression yields, that
            ' month-end date is used instead of counting past it into the next month.
            sb.AppendLine("            if (day(dbo.fnDateSerial(year(@currentDate), month(@currentDate) + 1, 0)) < @DayOfWeekOrMonth)")
            sb.AppendLine("                -- if not, set to the last day of the month")
            sb.AppendLine("                set @currentDate = dbo.fnDateSerial(year(@currentDate), month(@currentDate) + 1, 0)")
            sb.AppendLine("")
            sb.AppendLine("            else")
            sb.AppendLine("                -- if so, go to the selected day of the month")
            ' Adds @DayOfWeekOrMonth - 1 days to the day-1 cursor, so a request for the 15th adds
            ' 14 days.
            sb.AppendLine("                set @currentDate = dateadd(day, @DayOfWeekOrMonth - 1, @currentDate)")
            sb.AppendLine("")
            sb.AppendLine("            -- add to the temp table")
            sb.AppendLine("            if ((@currentDate > @jobSchedDate) and (@currentDate < @endDate))")
            sb.AppendLine("                insert into @dates (SchedDate) values (@currentDate)")
            sb.AppendLine("")
            sb.AppendLine("        end")
            sb.AppendLine("    end")
            sb.AppendLine("")
            sb.AppendLine("    -- calculate SchedJobReminderEmailDate if job reminder job type template is set to auto send")
            ' The check passes only for a job record (RecordType 2) that is active, has status 1
            ' and is not deleted. With no matching setup row, the subquery gives NULL, the
            ' comparison is not true and no email dates are set; more than one row raises a
            ' subquery error.
            sb.AppendLine("	if (select r.AutoSend ")
            sb.AppendLine("		from tblSetupEmailJobReminder r join tblCustomer c on c.CJobTypeRef = r.JobTypeRef")
            sb.AppendLine("		where c.CustomerId = @CustomerId and c.RecordType = 2 and c.CIsActive = -1 and c.CJobStatus = 1 and c.Deleted = 0) <> 0")
            sb.AppendLine("	begin")
            sb.AppendLine("		declare @DaysBeforeAutoSendEmail tinyint")
            sb.AppendLine("		")
            sb.AppendLine("		select @DaysBeforeAutoSendEmail = DaysBeforeAutoSend ")
            sb.AppendLine("		from tblSetupEmailJobReminder r join tblCustomer c on c.CJobTypeRef = r.JobTypeRef")
            sb.AppendLine("		where c.CustomerId = @CustomerId")
            sb.AppendLine("		")
            sb.AppendLine("		update @dates")
            ' Each reminder is the date plus the value fnTimeMinsToHrs returns for @jobSchedStart,
            ' moved back DaysBeforeAutoSend days; with 2, it lands two days before that sum.
            sb.AppendLine("		set SchedJobReminderEmailDate = DATEADD(DAY, @DaysBeforeAutoSendEmail * -1, SchedDate + dbo.fnTimeMinsToHrs(@jobSchedStart))")
            sb.AppendLine("	end")
            sb.AppendLine("")
            sb.AppendLine("    -- calculate SchedJobReminderMessageDate if job reminder job type template is set to auto send")
            ' The message reminder is decided separately by the same rules against
            ' tblSetupMessageJobReminder, so a date may carry either reminder, both or none.
            sb.AppendLine("	if (select r.AutoSend ")
            sb.AppendLine("		from tblSetupMessageJobReminder r join tblCustomer c on c.CJobTypeRef = r.JobTypeRef")
            sb.AppendLine("		where c.CustomerId = @CustomerId and c.RecordType = 2 and c.CIsActive = -1 and c.CJobStatus = 1 and c.Deleted = 0) <> 0")
            sb.AppendLine("	begin")
            sb.AppendLine("		declare @DaysBeforeAutoSendMessage tinyint")
            sb.AppendLine("		")
            sb.AppendLine("		select @DaysBeforeAutoSendMessage = DaysBeforeAutoSend ")
            sb.AppendLine("		from tblSetupMessageJobReminder r join tblCustomer c on c.CJobTypeRef = r.JobTypeRef")
            sb.AppendLine("		where c.CustomerId = @CustomerId")
            sb.AppendLine("		")
            sb.AppendLine("		update @dates")
            sb.AppendLine("		set SchedJobReminderMessageDate = DATEADD(DAY, @DaysBeforeAutoSendMessage * -1, SchedDate + dbo.fnTimeMinsToHrs(@jobSchedStart))")
            sb.AppendLine("	end")
            sb.AppendLine("")
            sb.AppendLine("    -- make changes to the real data tables")
            sb.AppendLine("    -- remove old dates")
            ' Unless @RemoveOld is 0, every existing custom date for the customer is removed, even
            ' when no new dates survive.
            sb.AppendLine("    if (isnull(@RemoveOld, 1) <> 0) delete from tblJobCustomDates where CustomerId = @CustomerId")
            ' Runs after the old rows are removed and before the insert. A date for which
            ' fnIsAdditionalDateValid returns a value other than 1 is dropped and not counted; a
            ' NULL result compares as unknown, so such a date is kept.
            sb.AppendLine("    delete @dates where dbo.fnIsAdditionalDateValid(@CustomerId, SchedDate) <> 1")
            sb.AppendLine("")
            sb.AppendLine("    -- insert new dates")
            ' Each surviving date is paired through the cross join with each tblCustomer row
            ' having @CustomerId, copying that row's start, end, user and colour.
            sb.AppendLine("    if ((select count(*) from @dates) > 0) begin")
            sb.AppendLine("")
            sb.AppendLine("        insert into tblJobCustomDates (CustomerId, CustomDate, CustomStart, CustomEnd, CustomUserId, SchedColor, SchedJobReminderEmailDate, SchedJobReminderMessageDate)")
            sb.AppendLine("        select c.CustomerId, d.SchedDate, c.SchedStart, c.SchedEnd, c.SchedUserId, c.SchedColor, d.SchedJobReminderEmailDate, d.SchedJobReminderMessageDate")
            sb.AppendLine("        from @dates as d, tblCustomer as c")
            sb.AppendLine("        where c.CustomerId = @CustomerId")
            sb.AppendLine("")
            sb.AppendLine("    end")
            sb.AppendLine("")
            sb.AppendLine("    -- return the number of dates added")
            ' With nocount on, this one-row result is the procedure's output on the normal path;
            ' its count covers only dates that survived validation.
            sb.AppendLine("    select count(*) as DatesAdded from @dates")
            sb.AppendLine("")
            sb.AppendLine("end")
        End If
        ' Below the version gate, this is an empty string and no drop has taken place.
        Return sb.ToString
    End Function
End Class
