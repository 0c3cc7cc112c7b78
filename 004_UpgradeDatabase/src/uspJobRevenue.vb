Public Class uspJobRevenue
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspJobRevenue", pSource, pTarget)
        IsProc = True
    End Sub

    ''' <summary>
    ''' Builds the whole procedure as one string with one AppendLine per script line, so the SQL
    ''' comments after the create line become part of the stored procedure body.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sReturn = New System.Text.StringBuilder

        ' Versions compare numerically field by field, so "1.0.99" is below "1.0.149" and yields
        ' an empty script with no Drop_Object call, while "1.0.150" passes; a string that Version
        ' cannot parse throws before anything is built.
        If New Version(pCheckVerision) >= New Version("1.0.149") Then
            ' Drop_Object runs only when the version gate passes, and before any script text is
            ' built.
            Drop_Object()

            ' The header embeds Now, so the generated text differs on every run even for the same
            ' version.
            sReturn.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Now.ToString & "   Version: " & pCheckVerision & " ******/")

            'Returns tactical job data or strategic estimate data for the given date range and departments

            sReturn.AppendLine("create procedure dbo.uspJobRevenue(@showEstimates bit, @startDate datetime, @endDate datetime, @returnType nvarchar(255), @depts nvarchar(max)) as")

            'Notes to developers:
            sReturn.AppendLine("--Data date range is @startDate inclusively to @endDate exclusively: [@startDate, @endDate) i.e. @startDate <= data date < @endDate.")
            sReturn.AppendLine("--Choose is 1-based: Choose(rs('CJobStatus') + 1, 'Pending', 'Active', 'Cancelled', 'Financial Hold', 'Completed', 'Not Awarded', 'Skipped', 'Pending Renewal', 'Awarded')")
            sReturn.AppendLine("--For tblItemList ListType: Enum QB_ITEM_TYPE Service_Item = 0, Inventory_Part = 1, NonInventory_Part = 2, Discount_Type = 3, Group_Type = 4, OtherCharge_Type = 5, Inventory_Assembly = 6, Payment_Type = 7")
            sReturn.AppendLine("--Form date options: 'Today';'Yesterday';'This week';'Last week';'This month';'Last month'")

            ' nocount stops row-count messages from reaching the caller ahead of the result set;
            ' read uncommitted lets every query in the procedure read rows that other transactions
            ' have not committed, without waiting on their locks.
            sReturn.AppendLine("set nocount on;")
            sReturn.AppendLine("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;")
            sReturn.AppendLine("")
            ' @now is captured once, so every past-due test in one call compares against the same
            ' instant.
            sReturn.AppendLine("declare @now datetime; set @now = getdate();")
            ' Users whose UFullName is null or empty are reported under this label, and because
            ' the outer queries regroup by name, all such users merge into one 'N/A' row;
            ' nvarchar(3) holds exactly these three characters.
            sReturn.AppendLine("declare @blankName nvarchar(3); set @blankName = 'N/A';")

            sReturn.AppendLine("")
            ' Only 'jobs' and 'estimates' match a block; any other @returnType value returns no
            ' result set.
            sReturn.AppendLine("if @returnType = 'jobs'")
            sReturn.AppendLine("begin")

            sReturn.AppendLine("    --This full query returns data for jobs scheduled but not completed separately from completed jobs.  The form/report will probably want to add them together for total of jobs scheduled within the time period.")
            ' The isnull defaults are needed because the full outer join leaves the cmp columns
            ' null for a user with only open jobs and the sch columns null for a user with only
            ' completed jobs; money columns are rounded to two places after defaulting.
            sReturn.AppendLine("    select isnull(sch.PastDue, 0) PastDueCount, isnull(cmp.CompCount, 0) CompCount, round(isnull(cmp.CompSum, 0), 2) CompSum, round(isnull(cmp.CompPmt, 0), 2) CompPmt")
            ' UFullName takes whichever side matched, since either side may be null after the full
            ' outer join.
            sReturn.AppendLine("        , isnull(sch.SchedCount, 0) SchedCount, round(isnull(sch.SchedSum, 0), 2) SchedSum, isnull(cmp.UFullName, sch.UFullName) UFullName")
            sReturn.AppendLine("    from ( --This parenthesis begins the completed query 'cmp' that is joined to jobs not completed query 'sch'.")

            sReturn.AppendLine("")
            sReturn.AppendLine("    --This query is the aggregate of the three different kinds of completed jobs grouped by UFullName.")
            ' Each union member yields one row per user id; summing here merges those rows, and
            ' any users sharing a display name, into one row per name.
            sReturn.AppendLine("    select sum(Count1) CompCount, sum(Sum1) CompSum, sum(Pmt1) CompPmt, UFullName ")
            sReturn.AppendLine("    from ( --This parenthesis begins the union query 'un1'.")
            sReturn.AppendLine("")

            sReturn.AppendLine("    --Completed jobs part 1 of 3: History jobs that were scheduled within the desired time range.")
            ' Pmt1 adds payment-type item amounts to the negated tblPayment total; each sum is
            ' wrapped in isnull because a sum over jobs that all lack that kind is null, e.g.
            ' items 50 and no payments give 50 + 0 = 50 instead of null.
            sReturn.AppendLine("    select count(*) Count1, sum(item.Sum1) Sum1, isnull(sum(pmt.Pmt1), 0) + isnull(sum(payment.Pmt1), 0) Pmt1")
            ' The name is looked up from the grouped u.UserId in a correlated subquery, which lets
            ' it sit in the select list while the group by stays on the id alone.
            sReturn.AppendLine("        , (select case when len(isnull(UFullName, '')) = 0 then @blankName else UFullName end from dbo.tblUser where UserId = u.UserId) UFullName")
            ' History rows are matched to users by the initials in CompleteUser, not by user id,
            ' so a history row whose initials match no UInitial is dropped.
            sReturn.AppendLine("    from dbo.tblHistory h join dbo.tblUser u on h.CompleteUser = u.UInitial")
            sReturn.AppendLine("    outer apply (")
            sReturn.AppendLine("        --Joins to tblItemList should assume item names may have changed in QB and no matching record exists.  If no match, assume it's not a payment.")
            ' The left join plus isnull(list.ListType, 0) treats an item whose name has no
            ' tblItemList match as a non-payment; a null JItemGroupType counts as 'GroupSub', and
            ' items of any other group type are left out.
            sReturn.AppendLine("        select sum(item.JItemAmount) Sum1 from dbo.tblHistoryItem item left join dbo.tblItemList list on item.JItemRef = list.FullName")
            sReturn.AppendLine("        where item.HistoryId = h.HistoryId and isnull(item.JItemGroupType, 'GroupSub') = 'GroupSub' and isnull(list.ListType, 0) <> 7")
            sReturn.AppendLine("    ) item")
            sReturn.AppendLine("    outer apply (")
            ' This apply uses an inner join, so only items whose name is found in tblItemList with
            ' ListType 7, Payment_Type in the enum note above, count as payments.
            sReturn.AppendLine("        select sum(item.JItemAmount) Pmt1 from dbo.tblHistoryItem item join dbo.tblItemList list on item.JItemRef = list.FullName")
            sReturn.AppendLine("        where item.HistoryId = h.HistoryId and list.ListType = 7")
            sReturn.AppendLine("    ) pmt")
            sReturn.AppendLine("    outer apply (")
            ' The payment sum is multiplied by -1 before it is added into Pmt1, e.g. PmtAmount
            ' rows of -20 and -10 contribute 30.
            sReturn.AppendLine("        select sum(p.PmtAmount) * -1 Pmt1 from dbo.tblPayment p")
            sReturn.AppendLine("        where p.HistoryId = h.HistoryId")
            sReturn.AppendLine("    ) payment")
            ' CJobStatus 4 is the fifth entry in the 1-based Choose list above, 'Completed', so
            ' only completed history rows scheduled in the range are counted.
            sReturn.AppendLine("    where h.ScheduledStart >= @startDate and h.ScheduledStart < @endDate and h.CJobStatus = 4")

            ' This department filter is repeated in every branch. '(All)' passes every user, and
            ' '(blank)' passes only users whose UDepartment is null; an empty string does not
            ' count. Any other value is used as a LIKE pattern, so 'Serv%' matches 'Service', and
            ' a null department never matches a pattern.
            sReturn.AppendLine("    and (select case ")
            sReturn.AppendLine("            when @depts = '(All)' then 1 ")
            sReturn.AppendLine("            when @depts = '(blank)' then case when u.UDepartment is null then 1 else 0 end")
            sReturn.AppendLine("            else case when u.UDepartment like @depts then 1 else 0 end")
            sReturn.AppendLine("        end) = 1")

            ' Grouping by user id gives one row per user for this part; the outer query then
            ' merges the parts by name.
            sReturn.AppendLine("    group by u.UserId")
            sReturn.AppendLine("")
            sReturn.AppendLine("    union all")
            sReturn.AppendLine("")

            sReturn.AppendLine("    --Completed jobs part 2 of 3: Current jobs for base job employees that are active and scheduled within the desired time range and have one or more completed timestamps.")
            sReturn.AppendLine("    select count(*) Count1, sum(item.Sum1) Sum1, isnull(sum(pmt.Pmt1), 0) + isnull(sum(payment.Pmt1), 0) Pmt1")
            sReturn.AppendLine("        , (select case when len(isnull(UFullName, '')) = 0 then @blankName else UFullName end from dbo.tblUser where UserId = u.UserId) UFullName")
            ' Base jobs are credited to the user in SchedUserId.
            sReturn.AppendLine("    from dbo.tblCustomer c join dbo.tblUser u on c.SchedUserId = u.UserId")
            ' cross apply drops jobs with no finished timestamp, and top 1 keeps a job that has,
            ' say, three finished timestamps counted once.
            sReturn.AppendLine("    cross apply (select top 1 Id from dbo.tblTimestamps where CustomerId = c.CustomerId and EndTime is not null) t")
            sReturn.AppendLine("    outer apply (")
            sReturn.AppendLine("        select sum(item.JItemAmount) Sum1 from dbo.tblJobItem item left join dbo.tblItemList list on item.JItemRef = list.FullName")
            ' For current jobs only items with JItemPrintOnWO equal to -1 are summed; history
            ' items are not filtered this way.
            sReturn.AppendLine("        where item.CustomerId = c.CustomerId and item.JItemPrintOnWO = -1 and isnull(item.JItemGroupType, 'GroupSub') = 'GroupSub' and isnull(list.ListType, 0) <> 7")
            sReturn.AppendLine("    ) item")
            sReturn.AppendLine("    outer apply (")
            sReturn.AppendLine("        select sum(item.JItemAmount) Pmt1 from dbo.tblJobItem item join dbo.tblItemList list on item.JItemRef = list.FullName")
            sReturn.AppendLine("        where item.CustomerId = c.CustomerId and item.JItemPrintOnWO = -1 and list.ListType = 7")
            sReturn.AppendLine("    ) pmt")
            sReturn.AppendLine("    outer apply (")
            sReturn.AppendLine("        select sum(p.PmtAmount) * -1 Pmt1 from dbo.tblPayment p")
            ' Current-job payments are counted only while HistoryId is null, and only where
            ' CCReqType is 'auth' with CCRespstat 'A', or where CardConnect is 0.
            sReturn.AppendLine("        where p.CustomerId = c.CustomerId and p.HistoryId is null and ((p.CCReqType = 'auth' and p.CCRespstat = 'A') or (p.CardConnect = 0))")
            sReturn.AppendLine("    ) payment")
            ' CJobStatus 1 is 'Active' in the Choose list, so these current jobs count as
            ' completed through their finished timestamps, not their status; the range is tested
            ' on SchedDate.
            sReturn.AppendLine("    where c.SchedDate >= @startDate and c.SchedDate < @endDate and c.CJobStatus = 1 and c.RecordType = 2 and c.CIsActive <> 0 and c.Deleted = 0")

            sReturn.AppendLine("    and (select case ")
            sReturn.AppendLine("            when @depts = '(All)' then 1 ")
            sReturn.AppendLine("            when @depts = '(blank)' then case when u.UDepartment is null then 1 else 0 end")
            sReturn.AppendLine("            else case when u.UDepartment like @depts then 1 else 0 end")
            sReturn.AppendLine("        end) = 1")

            sReturn.AppendLine("    group by u.UserId")
            sReturn.AppendLine("")
            sReturn.AppendLine("    union all")
            sReturn.AppendLine("")


            sReturn.AppendLine("    --Completed jobs part 3 of 3: Current jobs for custom date job employees that are active and scheduled within the desired time range and have one or more completed timestamps.")
            sReturn.AppendLine("    select count(*) Count1, sum(item.Sum1) Sum1, isnull(sum(pmt.Pmt1), 0) + isnull(sum(payment.Pmt1), 0) Pmt1")
            sReturn.AppendLine("        , (select case when len(isnull(UFullName, '')) = 0 then @blankName else UFullName end from dbo.tblUser where UserId = u.UserId) UFullName")
            ' Custom-date jobs are credited to CustomUserId, and each matching tblJobCustomDates
            ' row is a row of its own, so a job with two custom dates in the range counts twice
            ' and carries its whole item total both times.
            sReturn.AppendLine("    from dbo.tblCustomer c join dbo.tblJobCustomDates cu on c.CustomerId = cu.CustomerId join dbo.tblUser u on cu.CustomUserId = u.UserId")
            ' Finished timestamps are matched by CustomDateId here, so each custom date needs its
            ' own finished timestamp.
            sReturn.AppendLine("    cross apply (select top 1 Id from dbo.tblTimestamps where CustomDateId = cu.Id and EndTime is not null) t")
            sReturn.AppendLine("    outer apply (")
            sReturn.AppendLine("        select sum(item.JItemAmount) Sum1 from dbo.tblJobItem item left join dbo.tblItemList list on item.JItemRef = list.FullName")
            sReturn.AppendLine("        where item.CustomerId = c.CustomerId and item.JItemPrintOnWO = -1 and isnull(item.JItemGroupType, 'GroupSub') = 'GroupSub' and isnull(list.ListType, 0) <> 7")
            sReturn.AppendLine("    ) item")
            sReturn.AppendLine("    outer apply (")
            sReturn.AppendLine("        select sum(item.JItemAmount) Pmt1 from dbo.tblJobItem item join dbo.tblItemList list on item.JItemRef = list.FullName")
            sReturn.AppendLine("        where item.CustomerId = c.CustomerId and item.JItemPrintOnWO = -1 and list.ListType = 7")
            sReturn.AppendLine("    ) pmt")
            sReturn.AppendLine("    outer apply (")
            sReturn.AppendLine("        select sum(p.PmtAmount) * -1 Pmt1 from dbo.tblPayment p")
            sReturn.AppendLine("        where p.CustomerId = c.CustomerId and p.HistoryId is null and ((p.CCReqType = 'auth' and p.CCRespstat = 'A') or (p.CardConnect = 0))")
            sReturn.AppendLine("    ) payment")
            ' The date range is applied to CustomDate instead of the job's SchedDate.
            sReturn.AppendLine("    where cu.CustomDate >= @startDate and cu.CustomDate < @endDate and c.CJobStatus = 1 and c.RecordType = 2 and c.CIsActive <> 0 and c.Deleted = 0")

            sReturn.AppendLine("    and (select case ")
            sReturn.AppendLine("            when @depts = '(All)' then 1 ")
            sReturn.AppendLine("            when @depts = '(blank)' then case when u.UDepartment is null then 1 else 0 end")
            sReturn.AppendLine("            else case when u.UDepartment like @depts then 1 else 0 end")
            sReturn.AppendLine("        end) = 1")

            sReturn.AppendLine("    group by u.UserId")
            sReturn.AppendLine("")
            ' Regrouping un1 by name produces the cmp side: one row per display name.
            sReturn.AppendLine("    ) un1 group by UFullName")
            sReturn.AppendLine("")
            ' Matching is by display name, so different users who share one name combine into a
            ' single output row.
            sReturn.AppendLine("    ) cmp full outer join --Get the complete set of records for both completed job summaries and jobs not completed summaries.")
            sReturn.AppendLine("")
            sReturn.AppendLine("    ( --This parenthesis begins the jobs not completed query 'sch' that is joined to jobs completed query 'cmp'.")

            sReturn.AppendLine("    --This query is the aggregate of the two different kinds of jobs not completed grouped by UFullName.")
            ' PastDue adds up the per-job late flags, each 0 or 1, from both parts.
            sReturn.AppendLine("    select sum(Count1) SchedCount, sum(Sum1) SchedSum, sum(Late1) PastDue, UFullName ")
            sReturn.AppendLine("    from ( --this parenthesis begins the union query 'un2'")
            sReturn.AppendLine("")
            sReturn.AppendLine("    --Jobs not completed part 1 of 2: Current jobs for base job employees that are active and scheduled within the desired time range and do not have a completed timestamp.")
            sReturn.AppendLine("    --If SchedEnd is earlier than now, it is considered past due.")
            sReturn.AppendLine("    select count(*) Count1, sum(item.Sum1) Sum1, sum(late.Late1) Late1")
            sReturn.AppendLine("        , (select case when len(isnull(UFullName, '')) = 0 then @blankName else UFullName end from dbo.tblUser where UserId = u.UserId) UFullName")
            ' The outer apply looks for one finished timestamp, so a job with none comes through
            ' once with EndTime null.
            sReturn.AppendLine("    from dbo.tblCustomer c join dbo.tblUser u on c.SchedUserId = u.UserId outer apply (select top 1 EndTime from dbo.tblTimestamps where CustomerId = c.CustomerId and EndTime is not null) t")
            sReturn.AppendLine("    outer apply (")
            sReturn.AppendLine("        select sum(item.JItemAmount) Sum1 from dbo.tblJobItem item left join dbo.tblItemList list on item.JItemRef = list.FullName")
            sReturn.AppendLine("        where item.CustomerId = c.CustomerId and item.JItemPrintOnWO = -1 and isnull(item.JItemGroupType, 'GroupSub') = 'GroupSub' and isnull(list.ListType, 0) <> 7")
            sReturn.AppendLine("    ) item")
            sReturn.AppendLine("    outer apply (")
            ' SchedEnd is added as minutes to SchedDate to get the end time: with SchedDate at
            ' midnight and SchedEnd 600, the job ends at 10:00 and is late once @now passes that.
            ' The lookup is keyed on one CustomerId, so it yields 0 or 1.
            sReturn.AppendLine("        select count(*) Late1 from dbo.tblCustomer where CustomerId = c.CustomerId and dateadd(minute, SchedEnd, SchedDate) < @now")
            sReturn.AppendLine("    ) late")
            ' t.EndTime is null keeps only jobs for which the outer apply found no finished
            ' timestamp, the complement of completed part 2, so an active job in range lands on
            ' one side only.
            sReturn.AppendLine("    where c.SchedDate >= @startDate and c.SchedDate < @endDate and t.EndTime is null and c.CJobStatus = 1 and c.RecordType = 2 and c.CIsActive <> 0 and c.Deleted = 0")

            sReturn.AppendLine("    and (select case ")
            sReturn.AppendLine("            when @depts = '(All)' then 1 ")
            sReturn.AppendLine("            when @depts = '(blank)' then case when u.UDepartment is null then 1 else 0 end")
            sReturn.AppendLine("            else case when u.UDepartment like @depts then 1 else 0 end")
            sReturn.AppendLine("        end) = 1")

            sReturn.AppendLine("    group by u.UserId")
            sReturn.AppendLine("")
            sReturn.AppendLine("    union all")
            sReturn.AppendLine("")

            sReturn.AppendLine("    --Jobs not completed part 2 of 2: Current jobs for custom date job employees that are active and scheduled within the desired time range and do not have a completed timestamp.")
            sReturn.AppendLine("    --If CustomEnd is earlier than now, it is considered past due.")
            sReturn.AppendLine("    select count(*) Count1, sum(item.Sum1) Sum1, sum(late.Late1) Late1")
            sReturn.AppendLine("        , (select case when len(isnull(UFullName, '')) = 0 then @blankName else UFullName end from dbo.tblUser where UserId = u.UserId) UFullName")
            ' Same shape as the previous part, but the finished-timestamp check is made per custom
            ' date Id.
            sReturn.AppendLine("    from dbo.tblCustomer c join dbo.tblJobCustomDates cu on c.CustomerId = cu.CustomerId join dbo.tblUser u on cu.CustomUserId = u.UserId outer apply (select top 1 EndTime from dbo.tblTimestamps where CustomDateId = cu.Id and EndTime is not null) t")
            sReturn.AppendLine("    outer apply (")
            sReturn.AppendLine("        select sum(item.JItemAmount) Sum1 from dbo.tblJobItem item left join dbo.tblItemList list on item.JItemRef = list.FullName")
            sReturn.AppendLine("        where item.CustomerId = c.CustomerId and item.JItemPrintOnWO = -1 and isnull(item.JItemGroupType, 'GroupSub') = 'GroupSub' and isnull(list.ListType, 0) <> 7")
            sReturn.AppendLine("    ) item")
            sReturn.AppendLine("    outer apply (")
            ' CustomEnd is added as minutes to CustomDate, and the lookup is keyed on one custom
            ' date Id, so it yields 0 or 1.
            sReturn.AppendLine("        select count(*) Late1 from dbo.tblJobCustomDates where Id = cu.Id and dateadd(minute, CustomEnd, CustomDate) < @now")
            sReturn.AppendLine("    ) late")
            sReturn.AppendLine("    where cu.CustomDate >= @startDate and cu.CustomDate < @endDate and t.EndTime is null and c.CJobStatus = 1 and c.RecordType = 2 and c.CIsActive <> 0 and c.Deleted = 0")

            sReturn.AppendLine("    and (select case ")
            sReturn.AppendLine("            when @depts = '(All)' then 1 ")
            sReturn.AppendLine("            when @depts = '(blank)' then case when u.UDepartment is null then 1 else 0 end")
            sReturn.AppendLine("            else case when u.UDepartment like @depts then 1 else 0 end")
            sReturn.AppendLine("        end) = 1")

            sReturn.AppendLine("    group by u.UserId")
            sReturn.AppendLine("")
            sReturn.AppendLine("    ) un2 group by UFullName")
            sReturn.AppendLine("")
            ' Both sides carry names after the @blankName substitution, so the 'N/A' rows of the
            ' two sides meet in this join.
            sReturn.AppendLine("    ) sch on cmp.UFullName = sch.UFullName")
            sReturn.AppendLine("")
            ' return 0 exits before the estimates test is evaluated.
            sReturn.AppendLine("    return 0")
            sReturn.AppendLine("end")
            sReturn.AppendLine("")


            ' Estimates use no timestamps and no payments: a record counts as awarded by its
            ' status alone.
            sReturn.AppendLine("if @returnType = 'estimates'")
            sReturn.AppendLine("begin")

            ' Same defaulting and rounding as the jobs block, without payment columns.
            sReturn.AppendLine("    select isnull(sch.PastDue, 0) PastDueCount, isnull(award.AwardCount, 0) AwardCount, round(isnull(award.AwardSum, 0), 2) AwardSum")
            sReturn.AppendLine("        , isnull(sch.SchedCount, 0) SchedCount, round(isnull(sch.SchedSum, 0), 2) SchedSum, isnull(award.UFullName, sch.UFullName) UFullName")
            sReturn.AppendLine("    from (")
            sReturn.AppendLine("")
            sReturn.AppendLine("    select sum(Count1) AwardCount, sum(Sum1) AwardSum, UFullName ")
            sReturn.AppendLine("    from (")
            sReturn.AppendLine("")
            sReturn.AppendLine("    --awarded estimates for base job employees")
            sReturn.AppendLine("    select count(*) Count1, sum(item.Sum1) Sum1")
            sReturn.AppendLine("        , (select case when len(isnull(UFullName, '')) = 0 then @blankName else UFullName end from dbo.tblUser where UserId = u.UserId) UFullName")
            sReturn.AppendLine("    from dbo.tblCustomer c join dbo.tblUser u on c.SchedUserId = u.UserId")
            sReturn.AppendLine("    outer apply (")
            sReturn.AppendLine("        select sum(item.JItemAmount) Sum1 from dbo.tblJobItem item left join dbo.tblItemList list on item.JItemRef = list.FullName")
            sReturn.AppendLine("        where item.CustomerId = c.CustomerId and item.JItemPrintOnWO = -1 and isnull(item.JItemGroupType, 'GroupSub') = 'GroupSub' and isnull(list.ListType, 0) <> 7")
            sReturn.AppendLine("    ) item")
            ' CJobStatus 8 is 'Awarded' in the Choose list; RecordType is 12 here, where the jobs
            ' block uses 2.
            sReturn.AppendLine("    where c.SchedDate >= @startDate and c.SchedDate < @endDate and c.CJobStatus = 8 and c.RecordType = 12 and c.CIsActive <> 0 and c.Deleted = 0")

            sReturn.AppendLine("    and (select case ")
            sReturn.AppendLine("            when @depts = '(All)' then 1 ")
            sReturn.AppendLine("            when @depts = '(blank)' then case when u.UDepartment is null then 1 else 0 end")
            sReturn.AppendLine("            else case when u.UDepartment like @depts then 1 else 0 end")
            sReturn.AppendLine("        end) = 1")

            sReturn.AppendLine("    group by u.UserId")
            sReturn.AppendLine("")
            sReturn.AppendLine("    union all")
            sReturn.AppendLine("")

            sReturn.AppendLine("    --awarded estimates for custom date job employees")
            sReturn.AppendLine("    select count(*) Count1, sum(item.Sum1) Sum1")
            sReturn.AppendLine("        , (select case when len(isnull(UFullName, '')) = 0 then @blankName else UFullName end from dbo.tblUser where UserId = u.UserId) UFullName")
            ' As with custom-date jobs, each custom date row in range counts separately and
            ' carries the estimate's full item total.
            sReturn.AppendLine("    from dbo.tblCustomer c join dbo.tblJobCustomDates cu on c.CustomerId = cu.CustomerId join dbo.tblUser u on cu.CustomUserId = u.UserId")
            sReturn.AppendLine("    outer apply (")
            sReturn.AppendLine("        select sum(item.JItemAmount) Sum1 from dbo.tblJobItem item left join dbo.tblItemList list on item.JItemRef = list.FullName")
            sReturn.AppendLine("        where item.CustomerId = c.CustomerId and item.JItemPrintOnWO = -1 and isnull(item.JItemGroupType, 'GroupSub') = 'GroupSub' and isnull(list.ListType, 0) <> 7")
            sReturn.AppendLine("    ) item")
            sReturn.AppendLine("    where cu.CustomDate >= @startDate and cu.CustomDate < @endDate and c.CJobStatus = 8 and c.RecordType = 12 and c.CIsActive <> 0 and c.Deleted = 0")

            sReturn.AppendLine("    and (select case ")
            sReturn.AppendLine("            when @depts = '(All)' then 1 ")
            sReturn.AppendLine("            when @depts = '(blank)' then case when u.UDepartment is null then 1 else 0 end")
            sReturn.AppendLine("            else case when u.UDepartment like @depts then 1 else 0 end")
            sReturn.AppendLine("        end) = 1")

            sReturn.AppendLine("    group by u.UserId")
            sReturn.AppendLine("")
            sReturn.AppendLine("    ) un1 group by UFullName")
            sReturn.AppendLine("")
            ' The full outer join pairs awarded and open estimates per display name, so a user
            ' with only one kind still appears.
            sReturn.AppendLine("    ) award full outer join")
            sReturn.AppendLine("")
            sReturn.AppendLine("    (")
            sReturn.AppendLine("    select sum(Count1) SchedCount, sum(Sum1) SchedSum, sum(Late1) PastDue, UFullName ")
            sReturn.AppendLine("    from (")
            sReturn.AppendLine("")
            sReturn.AppendLine("    --active estimates, not awarded, for base job employees")
            sReturn.AppendLine("    select count(*) Count1, sum(item.Sum1) Sum1, sum(late.Late1) Late1")
            sReturn.AppendLine("        , (select case when len(isnull(UFullName, '')) = 0 then @blankName else UFullName end from dbo.tblUser where UserId = u.UserId) UFullName")
            sReturn.AppendLine("    from dbo.tblCustomer c join dbo.tblUser u on c.SchedUserId = u.UserId")
            sReturn.AppendLine("    outer apply (")
            sReturn.AppendLine("        select sum(item.JItemAmount) Sum1 from dbo.tblJobItem item left join dbo.tblItemList list on item.JItemRef = list.FullName")
            sReturn.AppendLine("        where item.CustomerId = c.CustomerId and item.JItemPrintOnWO = -1 and isnull(item.JItemGroupType, 'GroupSub') = 'GroupSub' and isnull(list.ListType, 0) <> 7")
            sReturn.AppendLine("    ) item")
            sReturn.AppendLine("    outer apply (")
            ' Same minutes-after-SchedDate late test as the open-jobs part, yielding 0 or 1 per
            ' estimate.
            sReturn.AppendLine("        select count(*) Late1 from dbo.tblCustomer where CustomerId = c.CustomerId and dateadd(minute, SchedEnd, SchedDate) < @now")
            sReturn.AppendLine("    ) late")
            ' Unlike the open-jobs parts, there is no timestamp test, so every active RecordType
            ' 12 record in range counts as scheduled.
            sReturn.AppendLine("    where c.SchedDate >= @startDate and c.SchedDate < @endDate and c.CJobStatus = 1 and c.RecordType = 12 and c.CIsActive <> 0 and c.Deleted = 0")

            sReturn.AppendLine("    and (select case ")
            sReturn.AppendLine("            when @depts = '(All)' then 1 ")
            sReturn.AppendLine("            when @depts = '(blank)' then case when u.UDepartment is null then 1 else 0 end")
            sReturn.AppendLine("            else case when u.UDepartment like @depts then 1 else 0 end")
            sReturn.AppendLine("        end) = 1")

            sReturn.AppendLine("    group by u.UserId")
            sReturn.AppendLine("")
            sReturn.AppendLine("    union all")
            sReturn.AppendLine("")

            sReturn.AppendLine("    --active estimates, not awarded, for custom date job employees")
            sReturn.AppendLine("    select count(*) Count1, sum(item.Sum1) Sum1, sum(late.Late1) Late1")
            sReturn.AppendLine("        , (select case when len(isnull(UFullName, '')) = 0 then @blankName else UFullName end from dbo.tblUser where UserId = u.UserId) UFullName")
            sReturn.AppendLine("    from dbo.tblCustomer c join dbo.tblJobCustomDates cu on c.CustomerId = cu.CustomerId join dbo.tblUser u on cu.CustomUserId = u.UserId")
            sReturn.AppendLine("    outer apply (")
            sReturn.AppendLine("        select sum(item.JItemAmount) Sum1 from dbo.tblJobItem item left join dbo.tblItemList list on item.JItemRef = list.FullName")
            sReturn.AppendLine("        where item.CustomerId = c.CustomerId and item.JItemPrintOnWO = -1 and isnull(item.JItemGroupType, 'GroupSub') = 'GroupSub' and isnull(list.ListType, 0) <> 7")
            sReturn.AppendLine("    ) item")
            sReturn.AppendLine("    outer apply (")
            sReturn.AppendLine("        select count(*) Late1 from dbo.tblJobCustomDates where Id = cu.Id and dateadd(minute, CustomEnd, CustomDate) < @now")
            sReturn.AppendLine("    ) late")
            sReturn.AppendLine("    where cu.CustomDate >= @startDate and cu.CustomDate < @endDate and c.CJobStatus = 1 and c.RecordType = 12 and c.CIsActive <> 0 and c.Deleted = 0")

            sReturn.AppendLine("    and (select case ")
            sReturn.AppendLine("            when @depts = '(All)' then 1 ")
            sReturn.AppendLine("            when @depts = '(blank)' then case when u.UDepartment is null then 1 else 0 end")
            sReturn.AppendLine("            else case when u.UDepartment like @depts then 1 else 0 end")
            sReturn.AppendLine("        end) = 1")

            sReturn.AppendLine("    group by u.UserId")
            sReturn.AppendLine("")
            sReturn.AppendLine("    ) un2 group by UFullName")
            sReturn.AppendLine("")
            ' The join on display name lines up the award and sch sides, with isnull filling the
            ' side that did not match.
            sReturn.AppendLine("    ) sch on award.UFullName = sch.UFullName")
            sReturn.AppendLine("")
            sReturn.AppendLine("    return 0")
            sReturn.AppendLine("end")

        End If


        ' The string is empty when the version is below 1.0.149.
        Return sReturn.ToString

    End Function

End Class
