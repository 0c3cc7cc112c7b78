''' <summary>
''' Defines one class per SQL Server scalar function; each class passes the function name and the
''' source and target databases to the Updates.TableBase constructor, sets IsFunc, and overrides
''' Create_Table_Sql to return that function's CREATE FUNCTION script as text. Create_Table_Sql
''' calls Drop_Object before it builds the text, so calling it has a side effect. Several classes
''' first compare pCheckVerision with a minimum Version and, when it is lower, skip both Drop_Object
''' and the script. fnNextRecurDate and fnNextRecurDateEx read a customer's schedule from
''' tblCustomer and hand off by recurrence code to fnNextWeekDay, fnNextWeeklyDate or
''' fnNextMonthlyDate. Classes whose functions are used by other objects name those objects in
''' DependentFunctions or DependentViews.
''' </summary>
Public Class fnJobValue
    Inherits Updates.TableBase
    ''' <summary>
    ''' ByRef is kept on both database parameters to match the base constructor; the name passed
    ''' here is also what TableName returns for the script header.
    ''' </summary>
    Public Sub New(ByRef pSource As SSSQL.Database, ByRef pTarget As SSSQL.Database)
        MyBase.New("fnJobValue", pSource, pTarget)
        IsFunc = True
    End Sub

    ''' <summary>
    ''' Returns a function that sums a customer's job item amounts, counting only rows whose
    ''' JItemPrintOnWO is non-zero; a customer with no such rows gets 0 rather than NULL.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder
        ' Runs before any text is built and is not guarded by a version check, so every call to
        ' this method reaches Drop_Object.
        Drop_Object()

        ' The header comment embeds DateTime.Now in the current culture's format plus the version
        ' string, so two runs for the same version produce different script text.
        sql.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        sql.AppendLine("create function dbo.fnJobValue (@CustomerId uniqueidentifier)")
        sql.AppendLine("returns decimal(18,4)")
        sql.AppendLine("as")
        sql.AppendLine("begin")
        sql.AppendLine("    -- Declare the return variable here")
        sql.AppendLine("    DECLARE @returnval decimal(18,4)")
        sql.AppendLine("")
        sql.AppendLine("    select @returnval = sum(JItemAmount)")
        sql.AppendLine("    from tblJobItem")
        sql.AppendLine("    where CustomerId = @CustomerId and JItemPrintOnWO <> 0")
        sql.AppendLine("")
        ' SUM over zero matching rows yields NULL, so this line turns "no items" into 0.
        sql.AppendLine("    if (@returnval is null) set @returnval = 0")
        sql.AppendLine("")
        sql.AppendLine("    -- Return the result of the function")
        sql.AppendLine("    RETURN @returnval")
        sql.AppendLine("")
        sql.AppendLine("end")

        Return sql.ToString
    End Function

End Class

''' <summary>
''' Builds the function that steps a date forward to its next monthly-style occurrence, using
''' recurrence codes 4 to 8 and 10.
''' </summary>
Public Class fnNextMonthlyDate
    Inherits Updates.TableBase
    Public Sub New(ByRef pSource As SSSQL.Database, ByRef pTarget As SSSQL.Database)
        MyBase.New("fnNextMonthlyDate", pSource, pTarget)
        ' fnNextRecurDate's script calls this function, so it is listed here as a dependent.
        DependentFunctions.Add("fnNextRecurDate")
        IsFunc = True
    End Sub

    ''' <summary>
    ''' pCheckVerision must parse as System.Version, otherwise the constructor throws. Below 1.0.182
    ''' nothing is appended and an empty string is returned; for example 1.0.99 &lt; 1.0.182 because
    ''' the build parts compare as 99 &lt; 182.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.182") Then
            Drop_Object()
            sql.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            sql.AppendLine("create function dbo.fnNextMonthlyDate (@thisdate datetime, @recur int, @opt1 int, @opt2 nvarchar(255))")
            sql.AppendLine("returns datetime")
            sql.AppendLine("as")
            sql.AppendLine("begin")
            sql.AppendLine("    declare @date datetime")
            sql.AppendLine("    declare @months int")
            sql.AppendLine("    declare @idx int")
            sql.AppendLine("    declare @m int")
            sql.AppendLine("")
            sql.AppendLine("    -- initialize")
            sql.AppendLine("    set @date = null")
            sql.AppendLine("")
            sql.AppendLine("    -- months between")
            ' Recurrence code to month step: 4→1, 5→2, 6→3, 7→6, 8→12, 10→4. Any other code leaves
            ' @months NULL, so each dateadd that uses it returns NULL.
            sql.AppendLine("    if (@recur = 4) set @months = 1")
            sql.AppendLine("    else if (@recur = 5) set @months = 2")
            sql.AppendLine("    else if (@recur = 6) set @months = 3")
            sql.AppendLine("    else if (@recur = 7) set @months = 6")
            sql.AppendLine("    else if (@recur = 8) set @months = 12")
            sql.AppendLine("    else if (@recur = 10) set @months = 4")
            sql.AppendLine("")
            sql.AppendLine("    -- now what?")
            ' @opt1 = 1 means a fixed day of the month. @opt2 holds either "dom" or "dom:month",
            ' and the month part is used only for the annual code 8.
            sql.AppendLine("    if (@opt1 = 1) begin")
            sql.AppendLine("        -- day x of every month")
            sql.AppendLine("        ")
            sql.AppendLine("        -- add the correct number of months")
            sql.AppendLine("" & vbTab & vbTab & "   set @date = dateadd(month, @months, @thisdate)")
            sql.AppendLine("")
            sql.AppendLine("        declare @dom int /* day of month */")
            sql.AppendLine("        ")
            ' Worked example: @opt2 = '15:3' gives @idx 3, @dom 15 and @m 3. '20' gives @idx 0 and
            ' @dom 20. ':5' has its colon in position 1, so @dom falls back to 1.
            sql.AppendLine("        set @idx = charindex(':',@opt2)")
            sql.AppendLine("        if (@idx = 0)")
            sql.AppendLine("            set @dom = cast(@opt2 as int)")
            sql.AppendLine("        else if (@idx > 1) begin")
            sql.AppendLine("            set @dom = cast(substring(@opt2, 1, @idx - 1) as int)")
            sql.AppendLine("            set @m = cast(right(@opt2, len(@opt2) - @idx) as int)")
            sql.AppendLine("        end")
            sql.AppendLine("        else")
            sql.AppendLine("            set @dom = 1")
            sql.AppendLine("")
            ' The annual case uses the parsed month @m and ignores the month reached by adding 12.
            ' If @opt2 had no colon, @m is still NULL when it is passed to fnDateSerial.
            sql.AppendLine("        if (@recur = 8)")
            sql.AppendLine("            -- annually on day and month selected")
            sql.AppendLine("            set @date = dbo.fnDateSerial(year(@date), @m, @dom)")
            sql.AppendLine("        else")
            sql.AppendLine("            -- go to the correct day of the month")
            sql.AppendLine("            set @date = dbo.fnDateSerial(year(@date), month(@date), @dom)")
            sql.AppendLine("")
            sql.AppendLine("    end")
            ' @opt1 = 2 means the Nth weekday of the month. The first character of @opt2 is the
            ' week code and the second is the weekday number as DATEPART(weekday) reports it. An
            ' optional ":month" suffix fills @m.
            sql.AppendLine("    else if (@opt1 = 2) begin")
            sql.AppendLine("        -- the x(th) y of every month")
            sql.AppendLine("")
            sql.AppendLine("        declare @wom int /* week of month */")
            sql.AppendLine("        declare @dow int /* day of week */")
            sql.AppendLine("        ")
            sql.AppendLine("        set @idx = charindex(':',@opt2)")
            sql.AppendLine("        ")
            sql.AppendLine("        -- get month selected")
            sql.AppendLine("        if (@idx > 1)")
            sql.AppendLine("            set @m = cast(right(@opt2, len(@opt2) - @idx) as int)")
            sql.AppendLine("")
            ' Only single characters are read, so week codes are 1 to 7 and weekdays 1 to 7. A
            ' non-digit in either position makes the cast fail.
            sql.AppendLine("        set @wom = cast(substring(@opt2, 1, 1) as int)")
            sql.AppendLine("        set @dow = cast(substring(@opt2, 2, 1) as int)")
            sql.AppendLine("        ")
            sql.AppendLine(vbTab & vbTab & "-- (1st and 3rd) and (2nd and 4th)")
            ' Week code 5 pairs the 1st and 3rd occurrences and code 6 pairs the 2nd and 4th,
            ' because @wom-5 shifts the start by 0 or 1 week. These codes ignore @m.
            sql.AppendLine(vbTab & vbTab & "if @wom = 5 or @wom = 6 begin")
            sql.AppendLine("         set @date = @thisdate")
            sql.AppendLine(vbTab & vbTab & "    -- get day one and day two to compare")
            sql.AppendLine(vbTab & vbTab & vbTab & "declare @dayone datetime")
            sql.AppendLine(vbTab & vbTab & vbTab & "declare @daytwo datetime")
            ' Starts at day 1 of @thisdate's month, or one week later for code 6, then walks
            ' forward at most six days to the first matching weekday.
            sql.AppendLine(vbTab & vbTab & vbTab & "set @dayone = dateadd(week, @wom-5, dbo.fnDateSerial(year(@thisdate), month(@thisdate), 1))")
            sql.AppendLine(vbTab & vbTab & vbTab & "while (datepart(weekday, @dayone) <> @dow) begin -- go to the correct day of week")
            sql.AppendLine(vbTab & vbTab & vbTab & "   set @dayone = dateadd(day, 1, @dayone)")
            sql.AppendLine(vbTab & vbTab & vbTab & "end")
            ' The second occurrence of the pair is always exactly two weeks after the first, for
            ' example the 1st and 3rd Tuesday.
            sql.AppendLine(vbTab & vbTab & vbTab & "set @daytwo = dateadd(week, 2, @dayone)")
            sql.AppendLine("")
            sql.AppendLine(vbTab & vbTab & vbTab & "-- Check day one and day two")
            ' Takes the earlier of the two dates in this month that is still after @thisdate. If
            ' both have passed, it falls through to the next period.
            sql.AppendLine(vbTab & vbTab & vbTab & "if @thisdate < @dayone begin")
            sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "set @date = @dayone")
            sql.AppendLine(vbTab & vbTab & vbTab & "end")
            sql.AppendLine(vbTab & vbTab & vbTab & "else if @thisdate < @daytwo begin")
            sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "set @date = @daytwo")
            sql.AppendLine(vbTab & vbTab & vbTab & "end ")
            ' Moves @months ahead and returns the first date of the pair in that month, not the
            ' second.
            sql.AppendLine(vbTab & vbTab & vbTab & "else begin")
            sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "-- add the correct number of months")
            sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "set @date = dateadd(month, @months, @thisdate)")
            sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "-- go to the first day of the month")
            sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "set @date = dbo.fnDateSerial(year(@date), month(@date), 1)")
            sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "-- go to the correct week")
            sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "set @date = dateadd(week, @wom-5, @date)")
            sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "-- go to the correct day of week")
            sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "while (datepart(weekday, @date) <> @dow) begin")
            sql.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & "set @date = dateadd(day, 1, @date)")
            sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "end")
            sql.AppendLine(vbTab & vbTab & vbTab & "end ")
            sql.AppendLine(vbTab & vbTab & "end ")
            sql.AppendLine("        else begin")
            sql.AppendLine("")
            sql.AppendLine("            -- add the correct number of months")
            ' Week codes 1 to 4 and 7 step ahead by @months first and then locate the occurrence
            ' inside the resulting month.
            sql.AppendLine("" & vbTab & vbTab & "       set @date = dateadd(month, @months, @thisdate)")
            sql.AppendLine("")
            sql.AppendLine("            if (@recur = 8) ")
            sql.AppendLine("                -- annually, go to the first day of the month selected")
            sql.AppendLine("                set @date = dbo.fnDateSerial(year(@date), @m, 1)")
            sql.AppendLine("            else")
            sql.AppendLine("                -- go to the first day of the month")
            sql.AppendLine("                set @date = dbo.fnDateSerial(year(@date), month(@date), 1)")
            sql.AppendLine("")
            sql.AppendLine("            -- go to the correct week")
            ' For codes 1 to 4, adding @wom-1 weeks to day 1 and then walking forward gives the
            ' Nth occurrence. For example, code 2 walks from day 8, so the first match is the
            ' second occurrence in the month.
            sql.AppendLine("" & vbTab & vbTab & vbTab & "   if @wom <> 7 begin")
            sql.AppendLine("" & vbTab & vbTab & vbTab & "       set @date = dateadd(week, @wom-1, @date)")
            sql.AppendLine("" & vbTab & vbTab & vbTab & "   end ")
            sql.AppendLine("" & vbTab & vbTab & vbTab & "   -- last x of the month")
            sql.AppendLine("" & vbTab & vbTab & vbTab & "   else begin ")
            sql.AppendLine("" & vbTab & vbTab & vbTab & "       -- go to the last day of the month")
            ' Code 7 means the last occurrence, so it starts from the month's final day: one month
            ' ahead, then one day back.
            sql.AppendLine("" & vbTab & vbTab & vbTab & "       set @date = dateadd(day, -1, dateadd(month, 1,@date))")
            sql.AppendLine("" & vbTab & vbTab & vbTab & "   end ")
            sql.AppendLine("")
            sql.AppendLine("            -- go to the correct day of week")
            sql.AppendLine("" & vbTab & vbTab & vbTab & "   if @wom <> 7 begin")
            sql.AppendLine("" & vbTab & vbTab & vbTab & vbTab & "   while (datepart(weekday, @date) <> @dow) begin")
            sql.AppendLine("" & vbTab & vbTab & vbTab & vbTab & "       set @date = dateadd(day, 1, @date)")
            sql.AppendLine("" & vbTab & vbTab & vbTab & vbTab & "   end")
            sql.AppendLine("" & vbTab & vbTab & vbTab & "   end ")
            sql.AppendLine("" & vbTab & vbTab & vbTab & "   -- last x of the month")
            sql.AppendLine("" & vbTab & vbTab & vbTab & "   else begin")
            ' Walking backward from the last day finds the final matching weekday within at most
            ' six steps.
            sql.AppendLine("" & vbTab & vbTab & vbTab & vbTab & "   while (datepart(weekday, @date) <> @dow) begin")
            sql.AppendLine("" & vbTab & vbTab & vbTab & vbTab & "       set @date = dateadd(day, -1, @date)")
            sql.AppendLine("" & vbTab & vbTab & vbTab & vbTab & "   end")
            sql.AppendLine("" & vbTab & vbTab & vbTab & "   end")
            sql.AppendLine("        end")
            sql.AppendLine("    end")
            sql.AppendLine("")
            sql.AppendLine("    -- return")
            sql.AppendLine("    return @date")
            sql.AppendLine("end")
        End If
        ' For versions below the threshold this returns an empty script and Drop_Object has not
        ' been called.
        Return sql.ToString
    End Function

End Class

''' <summary>
''' Builds the function that gives a customer's next scheduled date after tblCustomer.SchedDate,
''' chosen by SchedRecur and its two option columns.
''' </summary>
Public Class fnNextRecurDate
    Inherits Updates.TableBase
    Public Sub New(ByRef pSource As SSSQL.Database, ByRef pTarget As SSSQL.Database)
        MyBase.New("fnNextRecurDate", pSource, pTarget)
        IsFunc = True
    End Sub

    ''' <summary>
    ''' Drop_Object runs unconditionally here, with no version check.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        Drop_Object()
        sql.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        sql.AppendLine("create function dbo.fnNextRecurDate (@custid uniqueidentifier) returns datetime")
        sql.AppendLine("as")
        sql.AppendLine("begin")
        sql.AppendLine("")
        sql.AppendLine("    declare @returnval datetime")
        sql.AppendLine("")
        sql.AppendLine("    declare @scheddate datetime")
        sql.AppendLine("    declare @recur int")
        sql.AppendLine("    declare @opt1 int")
        sql.AppendLine("    declare @opt2 nvarchar(255)")
        sql.AppendLine("")
        sql.AppendLine("    declare @i int")
        sql.AppendLine("")
        ' If no customer matches @custid, every variable stays NULL, none of the branches below
        ' match, and the function returns NULL.
        sql.AppendLine("    select @scheddate = SchedDate, @recur = SchedRecur, @opt1 = SchedRecurOpt1, @opt2 = SchedRecurOpt2")
        sql.AppendLine("    from tblCustomer")
        sql.AppendLine("    where CustomerId = @custid")
        sql.AppendLine("")
        ' Code 0 returns NULL. Code 9 and any code not listed below also fall through and leave
        ' @returnval NULL.
        sql.AppendLine("    if (@recur = 0) begin")
        sql.AppendLine("        -- non recurring")
        sql.AppendLine("        set @returnval = null")
        sql.AppendLine("    end")
        ' For daily recurrence, @opt1 = 1 reads @opt2 as a day count. Any other @opt1 moves to the
        ' next weekday.
        sql.AppendLine("    else if (@recur = 1) begin")
        sql.AppendLine("        -- daily")
        sql.AppendLine("        if (@opt1 = 1) begin")
        sql.AppendLine("            -- every x days")
        sql.AppendLine("            set @returnval = dateadd(day, cast(@opt2 as int), @scheddate)")
        sql.AppendLine("        end")
        sql.AppendLine("        else begin")
        sql.AppendLine("            -- every weekday")
        sql.AppendLine("            set @returnval = dbo.fnNextWeekDay(@scheddate)")
        sql.AppendLine("        end")
        sql.AppendLine("    end")
        sql.AppendLine("    else if ((@recur = 2) or (@recur = 3)) begin")
        sql.AppendLine("        -- weekly, biweekly")
        sql.AppendLine("        set @returnval = dbo.fnNextWeeklyDate(@scheddate, @recur, @opt1, @opt2)")
        sql.AppendLine("    end")
        sql.AppendLine("    else if ((@recur = 4) or (@recur = 5) or (@recur = 6) or (@recur = 7) or (@recur = 8) or (@recur = 10)) begin")
        sql.AppendLine("        -- monthly, bimonthly, quarterly, semiannual, annual, triannual")
        sql.AppendLine("        set @returnval = dbo.fnNextMonthlyDate(@scheddate, @recur, @opt1, @opt2)")
        sql.AppendLine("    end")
        sql.AppendLine("")
        sql.AppendLine("    return @returnval")
        sql.AppendLine("")
        sql.AppendLine("end")

        Return sql.ToString
    End Function

End Class

Public Class fnNextRecurDateEx
    Inherits Updates.TableBase
    Public Sub New(ByRef pSource As SSSQL.Database, ByRef pTarget As SSSQL.Database)
        MyBase.New("fnNextRecurDateEx", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        ' Below version 1.0.125 no script is produced and Drop_Object is not called.
        If New Version(pCheckVerision) >= New Version("1.0.125") Then
            Drop_Object()
            sql.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            sql.AppendLine("create function dbo.fnNextRecurDateEx (@custid uniqueidentifier, @thisdate datetime) returns datetime")
            sql.AppendLine("as begin")
            sql.AppendLine("    declare @returnval datetime, @scheddate datetime, @jobSchedDate datetime, @endDate datetime, @deleteFlag datetime")
            sql.AppendLine("    declare @recur int, @opt1 int, @i int, @isValid int, @sanity int")
            sql.AppendLine("    declare @opt2 nvarchar(255)")
            ' This fixed date is returned instead of a real date on every path that ends without
            ' an accepted date.
            sql.AppendLine("    set @deleteFlag = '1901-02-03'")
            sql.AppendLine("")
            sql.AppendLine("    select @scheddate = @thisdate, @recur = SchedRecur, @opt1 = SchedRecurOpt1, @opt2 = SchedRecurOpt2, @jobSchedDate = SchedDate")
            sql.AppendLine("    from tblCustomer where CustomerId = @custid")
            sql.AppendLine("")
            sql.AppendLine("    if (@recur = 0) return null -- non recurring")
            ' datediff(day, 0, x) drops the time as a whole day count, and dateadd then adds one
            ' year. For example, a SchedDate of 2024-03-10 14:30 gives @endDate 2025-03-10 00:00,
            ' which bounds the search below.
            sql.AppendLine("    if @jobSchedDate is not null set @endDate = dateadd(year, 1, datediff(day, 0, @jobSchedDate)) -- also assure @jobSchedDate has no time component")
            sql.AppendLine("")
            sql.AppendLine("    --If @jobSchedDate is null, cannot determine when to stop seeking into the future to get beyond excluded date ranges.")
            sql.AppendLine("    --Therefore, if @jobSchedDate is null, try one time to get a valid date then stop.")
            sql.AppendLine("    set @isValid = 3 -- default assumption is we're in an excluded date range until proven otherwise")
            sql.AppendLine("    set @sanity = 0")
            ' @sanity caps the search at 367 passes, counting 0 through 366, so a pattern that
            ' never yields an accepted date cannot loop forever.
            sql.AppendLine("    while @isValid = 3 and @sanity <= 366 begin")
            sql.AppendLine("        set @sanity = @sanity + 1")
            sql.AppendLine("        if (@recur = 1) begin")
            sql.AppendLine("            -- daily")
            ' Unlike fnNextRecurDate, @opt1 = 3 is treated the same as 1, and only other values
            ' move to the next weekday.
            sql.AppendLine("            if (@opt1 = 1) or (@opt1 = 3) begin")
            sql.AppendLine("                -- every x days or every x days without additional dates")
            sql.AppendLine("                set @returnval = dateadd(day, cast(@opt2 as int), @scheddate)")
            sql.AppendLine("            end")
            sql.AppendLine("            else begin")
            sql.AppendLine("                -- every weekday, @opt1 = 2")
            sql.AppendLine("                set @returnval = dbo.fnNextWeekDay(@scheddate)")
            sql.AppendLine("            end")
            sql.AppendLine("        end")
            sql.AppendLine("        else if ((@recur = 2) or (@recur = 3)) begin")
            sql.AppendLine("            -- weekly, biweekly")
            sql.AppendLine("            set @returnval = dbo.fnNextWeeklyDate(@scheddate, @recur, @opt1, @opt2)")
            sql.AppendLine("        end")
            sql.AppendLine("        else if ((@recur = 4) or (@recur = 5) or (@recur = 6) or (@recur = 7) or (@recur = 8) or (@recur = 10)) begin")
            sql.AppendLine("            -- monthly, bimonthly, quarterly, semiannual, annual, triannual")
            sql.AppendLine("            set @returnval = dbo.fnNextMonthlyDate(@scheddate, @recur, @opt1, @opt2)")
            sql.AppendLine("        end")
            sql.AppendLine("")
            ' Each pass continues from the last candidate, so passes walk forward one occurrence
            ' at a time.
            sql.AppendLine("        set @scheddate = @returnval -- increment @scheddate for the next potential loop")
            sql.AppendLine("")
            ' Only the result 3 keeps the loop going. 1 returns the date, 2 returns the flag, and
            ' any other value ends the loop and reaches the flag return after it.
            sql.AppendLine("        set @isValid = dbo.fnIsAdditionalDateValid(@custid, @returnval)")
            ' The day count is converted back through the datetime return type, so the caller gets
            ' the date at midnight.
            sql.AppendLine("        if @isValid = 1 return datediff(day, 0, @returnval)")
            sql.AppendLine("        if @isValid = 2 return @deleteFlag -- past the end date")
            ' Without a SchedDate there is no @endDate to stop at, so only one candidate is tried.
            sql.AppendLine("        if @jobSchedDate is null return @deleteFlag -- tried one time unsuccessfully, stop")
            ' Compares the candidate's date part with SchedDate plus one year, so candidates are
            ' never searched beyond that window.
            sql.AppendLine("        if cast(datediff(day, 0, @returnval) as datetime) > @endDate return @deleteFlag")
            sql.AppendLine("    end")
            sql.AppendLine("")
            ' Reached when the loop ends on the sanity cap or on a validity code other than 1, 2
            ' or 3.
            sql.AppendLine("    if @isValid <> 1 return @deleteFlag")
            sql.AppendLine("    return datediff(day, 0, @returnval)")
            sql.AppendLine("end")
        End If

        Return sql.ToString
    End Function
End Class

Public Class fnNextWeekDay
    Inherits Updates.TableBase
    Public Sub New(ByRef pSource As SSSQL.Database, ByRef pTarget As SSSQL.Database)
        MyBase.New("fnNextWeekDay", pSource, pTarget)
        ' fnNextRecurDate's script calls this function, so it is listed as a dependent.
        DependentFunctions.Add("fnNextRecurDate")
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        Drop_Object()

        sql.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        sql.AppendLine("create function dbo.fnNextWeekDay (@thisdate datetime) returns datetime")
        sql.AppendLine("as")
        sql.AppendLine("begin")
        sql.AppendLine("")
        sql.AppendLine("    declare @date datetime")
        sql.AppendLine("    declare @dow int")
        sql.AppendLine("    declare @days int")
        sql.AppendLine("")
        sql.AppendLine("    -- initialize")
        sql.AppendLine("    set @date = null")
        sql.AppendLine("")
        sql.AppendLine("    -- how many days to add")
        ' DATEPART(weekday) depends on the session's DATEFIRST. With the default 7, 6 is Friday
        ' and 7 is Saturday.
        sql.AppendLine("   set @dow = datepart(weekday, @thisdate)")
        sql.AppendLine("")
        ' With default DATEFIRST, Friday adds 3 days and Saturday adds 2, both landing on Monday.
        ' Every other day adds 1, so Sunday goes to Monday and Monday to Tuesday.
        sql.AppendLine("    if (@dow = 6) set @days = 3")
        sql.AppendLine("    else if (@dow = 7) set @days = 2")
        sql.AppendLine("    else set @days = 1")
        sql.AppendLine("")
        sql.AppendLine("    -- get next date")
        sql.AppendLine("    set @date = dateadd(day, @days, @thisdate)")
        sql.AppendLine("")
        sql.AppendLine("    -- return")
        sql.AppendLine("    return @date")
        sql.AppendLine("")
        sql.AppendLine("end")

        Return sql.ToString
    End Function
End Class

Public Class fnNextWeeklyDate
    Inherits Updates.TableBase
    Public Sub New(ByRef pSource As SSSQL.Database, ByRef pTarget As SSSQL.Database)
        MyBase.New("fnNextWeeklyDate", pSource, pTarget)
        DependentFunctions.Add("fnNextRecurDate")
        IsFunc = True
    End Sub

    ''' <summary>
    ''' Drop_Object runs unconditionally before the script is built.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        Drop_Object()

        sql.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        sql.AppendLine("create function dbo.fnNextWeeklyDate (@thisdate datetime, @recur int, @opt1 int, @opt2 nvarchar(255))")
        sql.AppendLine("returns datetime")
        sql.AppendLine("as")
        sql.AppendLine("begin")
        sql.AppendLine("")
        sql.AppendLine("    declare @date datetime")
        sql.AppendLine("")
        sql.AppendLine("    -- initialize")
        sql.AppendLine("    set @date = null")
        sql.AppendLine("")
        ' An all-zero mask or a mask that is not exactly seven characters returns NULL, which also
        ' keeps the loop below from running forever.
        sql.AppendLine("    if (@opt2 = '0000000') begin")
        sql.AppendLine("        -- no days of week selected")
        sql.AppendLine("        set @date = null")
        sql.AppendLine("    end")
        sql.AppendLine("    else if (len(@opt2) <> 7) begin")
        sql.AppendLine("        -- bogus data in pattern")
        sql.AppendLine("        set @date = null")
        sql.AppendLine("    end")
        sql.AppendLine("    else begin")
        sql.AppendLine("        -- go to the next selected day")
        sql.AppendLine("        set @date = dateadd(day, 1, @thisdate)")
        sql.AppendLine("")
        sql.AppendLine("        -- loop until...")
        ' Any character other than '0' counts as a selected day. Starting one day after @thisdate
        ' means a day matching @thisdate's own weekday is found only after a full week.
        sql.AppendLine("        while (substring(@opt2, datepart(weekday, @date), 1) = '0') begin")
        sql.AppendLine("            set @date = dateadd(day, 1, @date)")
        sql.AppendLine("        end")
        sql.AppendLine("    end")
        sql.AppendLine("")
        sql.AppendLine("    -- add weeks")
        ' For example, from a Monday with only Monday selected, the loop gives the next Monday 7
        ' days later, and biweekly adds 7 more for 14. If Thursday is also selected, Thursday is
        ' returned with no extra week.
        sql.AppendLine("    if (@recur = 3) begin")
        sql.AppendLine("        -- biweekly")
        sql.AppendLine("        -- add one more week if same day of week")
        ' The extra week applies only when the result lands on the same weekday as the start.
        ' Biweekly patterns with several days therefore step within the week.
        sql.AppendLine("        if (datepart(weekday, @date) = datepart(weekday, @thisdate)) begin")
        sql.AppendLine("            if (datediff(day, @thisdate, @date) < 14) set @date = dateadd(day, 7, @date)")
        sql.AppendLine("")
        sql.AppendLine("        end")
        sql.AppendLine("    end")
        sql.AppendLine("")
        sql.AppendLine("    -- return")
        sql.AppendLine("    return @date")
        sql.AppendLine("")
        sql.AppendLine("end")

        Return sql.ToString
    End Function
End Class

''' <summary>
''' Builds the function that maps an item list-type code to its display text.
''' </summary>
Public Class fnQbItemTypeText
    Inherits Updates.TableBase
    Public Sub New(ByRef pSource As SSSQL.Database, ByRef pTarget As SSSQL.Database)
        MyBase.New("fnQbItemTypeText", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        ' Below version 1.0.156 nothing is emitted. Unlike the other scripts here, this one has no
        ' header comment line.
        If New Version(pCheckVerision) >= New Version("1.0.156") Then
            Drop_Object()
            sql.AppendLine("CREATE FUNCTION  dbo.fnQbItemTypeText (@ListType smallint) returns nvarchar(25) AS")
            sql.AppendLine("BEGIN")
            ' Codes 0 to 10 have labels. Any other value, including NULL, returns 'Unknown'.
            sql.AppendLine("    return (case @ListType when 0 then 'Service'")
            sql.AppendLine("        when 1 then 'Inventory Part'")
            sql.AppendLine("        when 2 then 'Noninventory Part'")
            sql.AppendLine("        when 3 then 'Discount'")
            sql.AppendLine("        when 4 then 'Group'")
            sql.AppendLine("        when 5 then 'Other Charge'")
            sql.AppendLine("        when 6 then 'Inventory Assembly'")
            sql.AppendLine("        when 7 then 'Payment'")
            sql.AppendLine("        when 8 then 'Payroll Item'")
            sql.AppendLine("        when 9 then 'Price Level'")
            sql.AppendLine("        when 10 then 'Inventory Site'")
            sql.AppendLine("        else 'Unknown' end)")
            sql.AppendLine("END")
        End If
        Return sql.ToString
    End Function

End Class

''' <summary>
''' Builds the function that turns a SchedRecur code into a label, using the same codes the
''' next-date functions dispatch on.
''' </summary>
Public Class fnRecurToString
    Inherits Updates.TableBase
    Public Sub New(ByRef pSource As SSSQL.Database, ByRef pTarget As SSSQL.Database)
        MyBase.New("fnRecurToString", pSource, pTarget)
        ' Four views use this function and are registered as its dependents.
        DependentViews.Add("vwMarketingData")
        DependentViews.Add("vwReportScheduleAdditionalDates")
        DependentViews.Add("vwReportScheduleAdditionalEmployees")
        DependentViews.Add("vwReportHistoryAssigns")
        IsFunc = True
    End Sub

    ''' <summary>
    ''' Drop_Object runs unconditionally before the script is built.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        Drop_Object()

        sql.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        sql.AppendLine("CREATE FUNCTION [dbo].[fnRecurToString] (@recur int)")
        sql.AppendLine("RETURNS nvarchar(25)")
        sql.AppendLine("AS")
        sql.AppendLine("BEGIN")
        sql.AppendLine("    return (case @recur when 1 then 'Daily'")
        sql.AppendLine("        when 2 then 'Weekly'")
        sql.AppendLine("        when 3 then 'Bi-Weekly'")
        sql.AppendLine("        when 4 then 'Monthly'")
        sql.AppendLine("        when 5 then 'Bi-Monthly'")
        sql.AppendLine("        when 6 then 'Quarterly'")
        sql.AppendLine("        when 7 then 'Semi-Annually'")
        sql.AppendLine("        when 8 then 'Annually'")
        sql.AppendLine("        when 9 then 'Custom Dates'")
        sql.AppendLine("        when 10 then 'Tri-Annually'")
        ' Code 0, NULL and any unlisted code all return 'Non Recurring'.
        sql.AppendLine("        else 'Non Recurring' end)")
        sql.AppendLine("END")

        Return sql.ToString
    End Function

End Class

''' <summary>
''' Builds the function that returns the current server date with the time removed.
''' </summary>
Public Class fnToday
    Inherits Updates.TableBase
    Public Sub New(ByRef pSource As SSSQL.Database, ByRef pTarget As SSSQL.Database)
        MyBase.New("fnToday", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        Drop_Object()

        sql.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        sql.AppendLine("create function dbo.fnToday () returns datetime")
        sql.AppendLine("as")
        sql.AppendLine("begin")
        ' CONVERT style 102 formats only the date part as yyyy.mm.dd, so casting that text back
        ' gives midnight of the current day.
        sql.AppendLine("    return cast(convert(varchar, getdate(), 102) as datetime)")
        sql.AppendLine("end")

        Return sql.ToString
    End Function
End Class
