''' <summary>
''' Builds the script that recreates dbo.uspiFleetJobsNew, which queues jobs in raldaVia_Jobs and
''' returns the next unsent batch with its related data.
''' </summary>
Public Class uspiFleetJobsNew
    Inherits TableBase


    ''' <summary>
    ''' Passes the fixed name "uspiFleetJobsNew" and both databases to the base constructor, then
    ''' sets IsProc. Because IsProc is assigned after MyBase.New returns, the base constructor still
    ''' sees its earlier value.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspiFleetJobsNew", pSource, pTarget)
        Me.IsProc = True
    End Sub

    ''' <summary>
    ''' Returns the full CREATE PROCEDURE text when pCheckVerision is at least 1.0.180, and an empty
    ''' string otherwise. The text holds no GO separators. SQL Server requires CREATE PROCEDURE to
    ''' be the first statement in its batch, so the caller must run the string as a batch of its
    ''' own.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New Text.StringBuilder

        ' System.Version compares part by part as numbers, so "1.0.99" counts as lower than
        ' "1.0.180", and "1.1" counts as higher. "1.0" counts as lower, because its missing build
        ' part compares as -1. A string that cannot be parsed as a version, such as "1", throws
        ' here before anything is built.
        If New Version(pCheckVerision) >= New Version("1.0.180") Then

            ' Drop_Object is called only on this branch. Below 1.0.180, nothing is dropped and
            ' nothing is built.
            Drop_Object()

            sb.AppendLine("create procedure dbo.uspiFleetJobsNew as")
            sb.AppendLine("begin")
            ' Turning nocount on suppresses row-count messages from the many inserts, deletes and
            ' loops. The caller then sees only the result sets the final selects return.
            sb.AppendLine("    set nocount on;")
            sb.AppendLine("")
            sb.AppendLine("    --Ease transition to resending active jobs up to 60 days old by not resending jobs older than the first date this proc version was ran.")
            sb.AppendLine("    declare @minFromDate datetime; declare @fromdate datetime; declare @todate datetime;")
            sb.AppendLine("    set @minFromDate = (select top 1 MinSendDate from dbo.raldaVia_Settings)")
            ' MinSendDate is written once, as today's midnight, and later runs reuse it. If
            ' raldaVia_Settings has no row, the update changes nothing, so every run starts from
            ' today.
            sb.AppendLine("    if @minFromDate IS NULL")
            sb.AppendLine("    begin")
            ' DateDiff(Day, 0, GetDate()) gives a whole day count from day 0. Assigning that count
            ' to a datetime turns it back into today at 00:00. For example, a run at 14:30 stores
            ' that day's midnight.
            sb.AppendLine("        set @minFromDate = DateDiff(Day, 0, GetDate())")
            sb.AppendLine("        Update dbo.raldaVia_Settings set MinSendDate = @minFromDate")
            sb.AppendLine("    end")
            sb.AppendLine("    ")
            ' DateDiff(Day, 60, GetDate()) is today's day count minus 60. Read back as a datetime,
            ' it is midnight 60 days ago.
            sb.AppendLine("    set @fromdate = DateDiff(Day, 60, GetDate())")
            ' The window never starts before the first run date. For example, if MinSendDate was
            ' set 10 days ago, @fromdate moves from today-60 to today-10. Once 60 days have passed
            ' since MinSendDate, this clamp no longer changes anything.
            sb.AppendLine("    if @fromdate < @minFromDate set @fromdate = @minFromDate")
            sb.AppendLine("    ")
            ' NumberOfDays counts today as day one. A value of 1 gives today at midnight, and a
            ' value of 7 gives six days ahead. If raldaVia_Settings has no row, or NumberOfDays is
            ' NULL, @todate stays NULL. Every BETWEEN below then fails, and nothing new is queued.
            sb.AppendLine("    select top 1 @todate = DateAdd(Day, ([NumberOfDays] - 1), DateDiff(Day, 0, GetDate())) from dbo.raldaVia_Settings")
            ' A small or negative NumberOfDays can put @todate before @fromdate. For example,
            ' NumberOfDays 0 on the first run gives yesterday, and @todate is raised to today. The
            ' window is always at least one day long.
            sb.AppendLine("    if (@todate < @fromdate) set @todate = @fromdate")
            ' Adding 86399 seconds moves @todate to 23:59:59 on its last day. BETWEEN then
            ' includes jobs at any time of that day, not only at midnight.
            sb.AppendLine("    set @todate = DateAdd(Second, 86399, @todate)")
            sb.AppendLine("")
            ' Only rows with ToBeRemoved = 0 go into this snapshot of queued jobs. A job flagged
            ' for removal therefore does not block the same job from being queued again.
            sb.AppendLine("    select Id, CustomerId, HandsetNumber, SchedDate, SchedStart, CreateTable, CreateId, CustomDateId into #temFleet from dbo.raldaVia_Jobs where ToBeRemoved = 0")
            ' @tmp gathers the candidate jobs for one insert batch. CustomDateId is filled only by
            ' the AssignCustomDates pass further down.
            sb.AppendLine("    declare @tmp table ( CustomerId uniqueidentifier, HandsetNumber nvarchar(255), SchedDate datetime, SchedStart smallint, schedEnd smallint, CreateID uniqueidentifier, CreateTable nvarchar(50), CPriceLevel nvarchar(50), JobExceptionId uniqueidentifier, CustomDateId uniqueidentifier )")
            sb.AppendLine("")
            ' The first pass takes each customer's own scheduled user. CreateID is the CustomerId
            ' itself, tagged 'tblCustomer'.
            sb.AppendLine("    insert @tmp (CustomerId, HandsetNumber, SchedDate, SchedStart, schedEnd, CreateID, CreateTable, CPriceLevel, JobExceptionId)")
            sb.AppendLine("    select c.CustomerId, d.HandsetNumber, c.SchedDate, c.SchedStart, c.schedEnd, c.CustomerId, 'tblCustomer', c.CPriceLevel, c.JobExceptionId")
            ' All of these joins are inner joins. A customer whose user has no raldaVia device is
            ' skipped, and so is a customer whose ParentId has no tblCustomer row.
            sb.AppendLine("    from dbo.tblCustomer c JOIN dbo.tblUser u on c.SchedUserId = u.UserId JOIN dbo.tbliFleetDeviceSetup d on u.raldaViaDevice = d.Id JOIN dbo.tblCustomer parent on c.ParentId = parent.CustomerId")
            ' A job already counts as queued only when customer, handset, date and start time all
            ' match an active raldaVia_Jobs row. A job whose date or start time changed fails this
            ' match and is picked up again.
            sb.AppendLine("        LEFT JOIN #temFleet f on c.CustomerId = f.CustomerId AND d.HandsetNumber = f.HandsetNumber AND c.SchedDate = f.SchedDate AND c.SchedStart = f.SchedStart")
            ' Every pass repeats the same status filter: active, not deleted, CJobStatus 1,
            ' RecordType 2 or 12, and upload-ready. Only the date column checked against the
            ' window changes.
            sb.AppendLine("    where f.Id IS NULL AND c.CIsActive <> 0 AND c.Deleted = 0 AND c.CJobStatus = 1 AND c.RecordType IN (2, 12) AND c.UploadReady <> 0 AND c.SchedDate BETWEEN @fromdate AND @todate")
            sb.AppendLine("")
            ' The second pass takes users linked through tblJobAssigns. CreateID is the
            ' assignment's Id, tagged 'tblJobAssigns'.
            sb.AppendLine("    insert @tmp (CustomerId, HandsetNumber, SchedDate, SchedStart, schedEnd, CreateID, CreateTable, CPriceLevel, JobExceptionId)")
            sb.AppendLine("    select c.CustomerId, d.HandsetNumber, c.SchedDate, c.SchedStart, c.schedEnd, ja.Id, 'tblJobAssigns', c.CPriceLevel, c.JobExceptionId")
            sb.AppendLine("    from dbo.tblCustomer c JOIN dbo.tblJobAssigns ja on c.CustomerId = ja.CustomerId JOIN dbo.tblUser u on ja.UserId = u.UserId JOIN dbo.tbliFleetDeviceSetup d on u.raldaViaDevice = d.Id JOIN dbo.tblCustomer parent on c.ParentId = parent.CustomerId")
            sb.AppendLine("        LEFT JOIN #temFleet f on c.CustomerId = f.CustomerId AND d.HandsetNumber = f.HandsetNumber AND c.SchedDate = f.SchedDate AND c.SchedStart = f.SchedStart")
            ' This join against @tmp skips a candidate that the first pass already added for the
            ' same customer, handset, date and start time. A scheduled user who is also assigned
            ' on the same device therefore yields one row, not two.
            sb.AppendLine("        LEFT JOIN @tmp t on c.CustomerId = t.CustomerId AND d.HandsetNumber = t.HandsetNumber AND c.SchedDate = t.SchedDate AND c.SchedStart = t.SchedStart")
            sb.AppendLine("    where f.Id IS NULL AND t.CustomerId IS NULL AND c.CIsActive <> 0 AND c.Deleted = 0 AND c.CJobStatus = 1 AND c.RecordType IN (2, 12) AND c.UploadReady <> 0 AND c.SchedDate BETWEEN @fromdate AND @todate")
            sb.AppendLine("")
            sb.AppendLine("    --For CreateTable in ('tblCustomer', 'tblJobAssigns'), there should never be more than one active raldaVia_Jobs instance per CreateId value for any reason.")
            sb.AppendLine("    --uspiFleetJobsCheckResend may have unset some ToBeRemoved flags that were set because scheduling date/time changed and code above inserted them into @tmp because the scheduling match wasn't found.")
            sb.AppendLine("    --Do not add what would be duplicate job instances in @tmp.")
            ' This delete runs after both passes, so it covers candidates from each. For example,
            ' customer X has an active job at 9:00 that is moved to 10:00. The first pass adds X
            ' because the times differ, and this delete drops it again because X/'tblCustomer' is
            ' still active.
            sb.AppendLine("    delete t")
            sb.AppendLine("    from @tmp t join #temFleet f on t.CreateId = f.CreateId and t.CreateTable = f.CreateTable")
            sb.AppendLine("")
            sb.AppendLine("    insert dbo.raldaVia_Jobs (CustomerId, ParentId, HandsetNumber, SchedDate, SchedStart, SchedEnd, CJobTypeRef,")
            sb.AppendLine("        CSAddr1, CSAddr2, CSAddr3, CSCity, CSState, CSPostalCode, TotalValue, JobInstructions, CreateID, CreateTable, CPriceLevel, JobExceptionId)")
            ' Only ten rows go in per call. The rest are dropped with @tmp below but still have no
            ' match in raldaVia_Jobs, so a later call finds them again.
            sb.AppendLine("    select top 10 c.CustomerId, c.ParentId, t.HandsetNumber, t.SchedDate, t.SchedStart, t.SchedEnd, IsNull(c.CJobTypeRef, ''),")
            ' NULL address and job-type values become empty strings.
            sb.AppendLine("        IsNull(c.CSAddr1, ''), IsNull(c.CSAddr2, ''), IsNull(c.CSAddr3, ''), IsNull(c.CSCity, ''), IsNull(c.CSState, ''), IsNull(c.CSPostalCode, ''),")
            ' Casting the instructions to nvarchar(1000) cuts longer text to its first 1000
            ' characters. TotalValue is taken from dbo.fnJobValue for each customer.
            sb.AppendLine("        dbo.fnJobValue(c.CustomerId) TotalValue, IsNull(Cast(c.CJobInstructions as nvarchar(1000)), ''), t.CreateID, t.CreateTable, t.CPriceLevel, t.JobExceptionId")
            ' Inserted rows take their customer fields from tblCustomer and their scheduling
            ' fields from @tmp. No ORDER BY is given, so which ten candidates are chosen is not
            ' fixed.
            sb.AppendLine("    from dbo.tblCustomer c JOIN @tmp t on c.CustomerId = t.CustomerId")
            sb.AppendLine("")
            ' #temFleet is reloaded after the first insert so the custom-date passes also see the
            ' rows just added. @tmp is emptied so the next insert holds only custom-date
            ' candidates.
            sb.AppendLine("    delete #temFleet")
            sb.AppendLine("    insert #temFleet(Id, CustomerId, HandsetNumber, SchedDate, SchedStart, CreateTable, CreateId, CustomDateId) ")
            sb.AppendLine("    select Id, CustomerId, HandsetNumber, SchedDate, SchedStart, CreateTable, CreateId, CustomDateId from dbo.raldaVia_Jobs where ToBeRemoved = 0")
            sb.AppendLine("    delete @tmp")
            sb.AppendLine("")
            sb.AppendLine("    insert @tmp (CustomerId, HandsetNumber, SchedDate, SchedStart, schedEnd, CreateID, CreateTable, CPriceLevel, JobExceptionId, CustomDateId)")
            ' The AssignCustomDates pass builds one row per pair of job assignment and custom date
            ' for the customer. CreateID is the assignment Id, and CustomDateId is the custom
            ' date's Id. Date and times come from tblJobCustomDates. DISTINCT drops exact
            ' duplicates produced by the joins.
            sb.AppendLine("    select distinct c.CustomerId, d.HandsetNumber, cu.CustomDate, cu.CustomStart, cu.CustomEnd, ja.Id, 'AssignCustomDates', c.CPriceLevel, cu.JobExceptionId, cu.Id")
            sb.AppendLine("    from dbo.tblCustomer c JOIN dbo.tblJobAssigns ja on c.CustomerId = ja.CustomerId JOIN dbo.tblUser u on ja.UserId = u.UserId JOIN dbo.tbliFleetDeviceSetup d on u.raldaViaDevice = d.Id JOIN dbo.tblJobCustomDates cu on c.CustomerId = cu.CustomerId")
            sb.AppendLine("        LEFT JOIN #temFleet f on c.CustomerId = f.CustomerId AND d.HandsetNumber = f.HandsetNumber AND cu.CustomDate = f.SchedDate AND cu.CustomStart = f.SchedStart")
            sb.AppendLine("    where f.Id IS NULL AND c.CIsActive <> 0 AND c.Deleted = 0 AND c.CJobStatus = 1 AND c.RecordType IN (2, 12) AND c.UploadReady <> 0 AND cu.CustomDate BETWEEN @fromdate AND @todate")
            ' This EXISTS check keeps the same rule as the parent joins in the other passes: the
            ' customer's ParentId must point to an existing tblCustomer row.
            sb.AppendLine("        AND EXISTS(select * from dbo.tblCustomer where CustomerId = c.ParentId)")
            sb.AppendLine("")
            sb.AppendLine("    insert @tmp (CustomerId, HandsetNumber, SchedDate, SchedStart, schedEnd, CreateID, CreateTable, CPriceLevel, JobExceptionId)")
            ' The tblJobCustomDates pass uses each custom date's own CustomUserId, with CreateID
            ' set to the custom date's Id. CustomDateId is left NULL for these rows.
            sb.AppendLine("    select distinct c.CustomerId, d.HandsetNumber, cu.CustomDate, cu.CustomStart, cu.CustomEnd, cu.Id, 'tblJobCustomDates', c.CPriceLevel, cu.JobExceptionId")
            sb.AppendLine("    from dbo.tblCustomer c JOIN dbo.tblJobCustomDates cu on c.CustomerId = cu.CustomerId JOIN dbo.tblUser u on cu.CustomUserId = u.UserId JOIN dbo.tbliFleetDeviceSetup d on u.raldaViaDevice = d.Id JOIN dbo.tblCustomer parent on c.ParentId = parent.CustomerId")
            sb.AppendLine("        LEFT JOIN #temFleet f on c.CustomerId = f.CustomerId AND d.HandsetNumber = f.HandsetNumber AND cu.CustomDate = f.SchedDate AND cu.CustomStart = f.SchedStart")
            ' A row is skipped when the AssignCustomDates pass already produced the same customer,
            ' handset, date and start time.
            sb.AppendLine("        LEFT JOIN @tmp t on c.CustomerId = t.CustomerId AND d.HandsetNumber = t.HandsetNumber AND cu.CustomDate = t.SchedDate AND cu.CustomStart = t.SchedStart")
            sb.AppendLine("    where f.Id IS NULL AND t.CustomerId IS NULL AND c.CIsActive <> 0 AND c.Deleted = 0 AND c.CJobStatus = 1 AND c.RecordType IN (2, 12) AND c.UploadReady <> 0 AND cu.CustomDate BETWEEN @fromdate AND @todate")
            sb.AppendLine("")
            sb.AppendLine("    --For CreateTable = 'tblJobCustomDates', there should never be more than one active raldaVia_Jobs instance per CreateId value for any reason.")
            ' The CreateTable filter is needed because @tmp now holds two kinds of rows. A match
            ' on CreateId alone must drop only the tblJobCustomDates rows.
            sb.AppendLine("    delete t")
            sb.AppendLine("    from @tmp t join #temFleet f on t.CreateId = f.CreateId and t.CreateTable = f.CreateTable")
            sb.AppendLine("    where t.CreateTable = 'tblJobCustomDates'")
            sb.AppendLine("")
            sb.AppendLine("    --For CreateTable = 'AssignCustomDates', there should never be more than one active raldaVia_Jobs instance per CreateId:CustomDateId combination.")
            sb.AppendLine("    --There may well be multiple records for the same CreateId but different CustomDateId values from tblJobCustomDates.")
            sb.AppendLine("    --There may also be multiple records for the same CustomDateId but different CreateId values from tblJobAssigns.")
            ' This check matches on three columns, so an assignment can keep one active job for
            ' each of its custom dates.
            sb.AppendLine("    delete t")
            sb.AppendLine("    from @tmp t join #temFleet f on t.CreateId = f.CreateId and t.CreateTable = f.CreateTable and t.CustomDateId = f.CustomDateId")
            sb.AppendLine("    where t.CreateTable = 'AssignCustomDates'")
            sb.AppendLine("")
            sb.AppendLine("    insert dbo.raldaVia_Jobs (CustomerId, ParentId, HandsetNumber, SchedDate, SchedStart, SchedEnd, CJobTypeRef,")
            sb.AppendLine("        CSAddr1, CSAddr2, CSAddr3, CSCity, CSState, CSPostalCode, TotalValue, JobInstructions, CreateID, CreateTable, CPriceLevel, JobExceptionId, CustomDateId)")
            ' This second insert also takes at most ten rows. One call can therefore add up to
            ' twenty rows to raldaVia_Jobs.
            sb.AppendLine("    select top 10 c.CustomerId, c.ParentId, t.HandsetNumber, t.SchedDate, t.SchedStart, t.SchedEnd, IsNull(c.CJobTypeRef, ''),")
            sb.AppendLine("        IsNull(c.CSAddr1, ''), IsNull(c.CSAddr2, ''), IsNull(c.CSAddr3, ''), IsNull(c.CSCity, ''), IsNull(c.CSState, ''), IsNull(c.CSPostalCode, ''),")
            sb.AppendLine("        dbo.fnJobValue(c.CustomerId) TotalValue, IsNull(Cast(c.CJobInstructions as nvarchar(1000)), ''), t.CreateID, t.CreateTable, t.CPriceLevel, t.JobExceptionId, t.CustomDateId")
            sb.AppendLine("    from dbo.tblCustomer c JOIN @tmp t on c.CustomerId = t.CustomerId")
            sb.AppendLine("")
            sb.AppendLine("    drop table #temFleet")
            sb.AppendLine("    delete @tmp")
            sb.AppendLine("")
            ' The batch is the ten earliest unsent active jobs, ordered by date, then start, then
            ' end. It can include jobs queued by earlier calls, not only those added above. Every
            ' result set below is keyed from #temJob.
            sb.AppendLine("    select top 10 Id, CustomerId, ParentId, HandsetNumber, CreateId into #temJob ")
            sb.AppendLine("    from dbo.raldaVia_Jobs where SentTimestamp IS NULL AND ToBeRemoved = 0 order by SchedDate, SchedStart, SchedEnd")
            sb.AppendLine("")
            sb.AppendLine("    -- Return the J records unioned with the P records")
            ' #temCustomer keeps distinct pairs of handset and parent. A parent whose jobs sit on
            ' two handsets appears twice and gets one parent row per handset.
            sb.AppendLine("    select distinct tj.HandsetNumber, tj.ParentId into #temCustomer from #temJob tj")
            ' The first of thirteen result sets, all returned in a fixed order. A reader must take
            ' them by position, so adding, removing or moving one shifts every later one.
            sb.AppendLine("    select f.HandsetNumber, f.ID, c.CustomerId, c.ParentId, c.CListID, c.CEditSequence, c.Converted, c.CConvertedCListID, c.ConvertedToId,")
            sb.AppendLine("        c.CStatus, c.CName, c.CIsActive, c.CClass, c.CCompanyName, c.CSalutation, c.CFirstName, c.CMiddleName, c.CLastName,")
            sb.AppendLine("        c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode, c.CBCountry,")
            sb.AppendLine("        c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode, c.CSCountry,")
            sb.AppendLine("        c.CPhone, c.CAltPhone, c.CFax, c.CEMail, c.CSEmail, c.CContact, c.CAltContact, c.CTypeRef, c.CTermsRef, c.CSalesRepRef,")
            sb.AppendLine("        c.CSalesTaxCodeRef, c.CItemSalesTaxRef, c.CResaleNumber, c.CCreditLimit, c.CNote, c.CJobStatus, c.CJobStartDate,")
            sb.AppendLine("        c.CJobProjEndDate, c.CJobEndDate, c.CJobPO, c.CJobDesc, c.CJobTypeRef, c.CJobInvoice, c.CJobInstructions,")
            ' SchedUserId here is the UserId from tbliFleetDSArchive for the job's handset, not
            ' the customer's own value. Style 101 sends SchedDate as mm/dd/yyyy text.
            sb.AppendLine("        c.CTargetPest, c.CMktgAllow, c.MarketingId, i.UserId SchedUserId, Convert(varchar(15), f.SchedDate, 101) SchedDate, f.SchedStart, f.SchedEnd,")
            sb.AppendLine("        c.SchedRecur, c.SchedRecurOpt1, c.SchedRecurOpt2, c.SchedRecurDesc, c.GlobalTaxCalc,")
            sb.AppendLine("        c.SchedCallAhead, c.SchedConfirmed, c.SchedWaitingList, c.SchedWaitingListInst, c.SchedColor,")
            sb.AppendLine("        c.CUDF1, c.CUDF2, c.CUDF3, c.CUDF4, c.CUDF5, c.CUDF6, c.CUDF7, c.CUDF8, c.CUDF9, c.CUDF10, c.CUDF11, c.CUDF12,")
            sb.AppendLine("        c.JUDF1, c.JUDF2, c.JUDF3, c.JUDF4, c.JUDF5, c.JUDF6, c.JUDF7, c.JUDF8, c.JUDF9, c.JUDF10, c.JUDF11, c.JUDF12,")
            sb.AppendLine("        c.CCreateDateTime, c.CCreateUser, c.CJobBillType, c.CWebLogin, c.CWebPwd, c.RecordType, c.CFullName,")
            sb.AppendLine("        c.TmTravelStart, c.TmTravelEnd, c.TmTravelMins, c.TmJobStart, c.TmJobEnd, c.TmJobMins,")
            sb.AppendLine("        c.TmOtherStart, c.TmOtherEnd, c.TmOtherMins, c.TmOtherDesc, c.CARAccount, c.CAlertColor, c.CAlertMessage,")
            sb.AppendLine("        c.CLocation, c.CMapCode, c.CSignature, c.CPriceLevel, f.CreateTable, f.JobExceptionId, c.CJobCustPO,")
            sb.AppendLine("        c.CLatitude, c.CLongitude, c.SMSNumber, c.SMSOptedIn, c.COpenBalance, c.raldaViaAlertColor, c.raldaViaAlertMessage, c.raldaViaNote, c.PendingForQB, ")
            sb.AppendLine("        p2.ParentId ParentId2, p3.ParentId ParentId3, p4.ParentId ParentId4")
            ' The inner join to tbliFleetDSArchive drops a job whose handset has no archive row. A
            ' handset with several archive rows repeats the job once per row.
            sb.AppendLine("    from #temJob tj JOIN dbo.raldaVia_Jobs f on tj.Id = f.Id JOIN dbo.tblCustomer c on f.CustomerId = c.CustomerId JOIN dbo.tbliFleetDSArchive i on f.HandsetNumber = i.HandsetNumber")
            ' These three OUTER APPLY lookups climb the parent chain one level each. A missing
            ' level gives NULL for that ParentId and all higher ones, and the row is still kept.
            sb.AppendLine("    outer apply (select top 1 ParentId from dbo.tblCustomer where CustomerId = c.ParentId) p2")
            sb.AppendLine("    outer apply (select top 1 ParentId from dbo.tblCustomer where CustomerId = p2.ParentId) p3")
            sb.AppendLine("    outer apply (select top 1 ParentId from dbo.tblCustomer where CustomerId = p3.ParentId) p4")
            ' UNION ALL matches columns by position. Both halves must list the same number of
            ' columns in the same order, so a column added to one half needs its twin at the same
            ' place in the other.
            sb.AppendLine("    union ALL")
            ' Parent rows have no raldaVia_Jobs row. They get a fresh NewId on every call, a NULL
            ' SchedDate and CreateTable 'tblCustomer'.
            sb.AppendLine("    select f.HandsetNumber, NewId() ID, c.CustomerId, c.ParentId, c.CListID, c.CEditSequence, c.Converted, c.CConvertedCListID, c.ConvertedToId,")
            sb.AppendLine("        c.CStatus, c.CName, c.CIsActive, c.CClass, c.CCompanyName, c.CSalutation, c.CFirstName, c.CMiddleName, c.CLastName,")
            sb.AppendLine("        c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode, c.CBCountry,")
            sb.AppendLine("        c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode, c.CSCountry,")
            sb.AppendLine("        c.CPhone, c.CAltPhone, c.CFax, c.CEMail, c.CSEmail, c.CContact, c.CAltContact, c.CTypeRef, c.CTermsRef, c.CSalesRepRef,")
            sb.AppendLine("        c.CSalesTaxCodeRef, c.CItemSalesTaxRef, c.CResaleNumber, c.CCreditLimit, c.CNote, c.CJobStatus, c.CJobStartDate,")
            sb.AppendLine("        c.CJobProjEndDate, c.CJobEndDate, c.CJobPO, c.CJobDesc, c.CJobTypeRef, c.CJobInvoice, c.CJobInstructions,")
            sb.AppendLine("        c.CTargetPest, c.CMktgAllow, c.MarketingId, c.SchedUserId, NULL SchedDate, c.SchedStart, c.SchedEnd,")
            sb.AppendLine("        c.SchedRecur, c.SchedRecurOpt1, c.SchedRecurOpt2, c.SchedRecurDesc, c.GlobalTaxCalc,")
            sb.AppendLine("        c.SchedCallAhead, c.SchedConfirmed, c.SchedWaitingList, c.SchedWaitingListInst, c.SchedColor,")
            sb.AppendLine("        c.CUDF1, c.CUDF2, c.CUDF3, c.CUDF4, c.CUDF5, c.CUDF6, c.CUDF7, c.CUDF8, c.CUDF9, c.CUDF10, c.CUDF11, c.CUDF12,")
            sb.AppendLine("        c.JUDF1, c.JUDF2, c.JUDF3, c.JUDF4, c.JUDF5, c.JUDF6, c.JUDF7, c.JUDF8, c.JUDF9, c.JUDF10, c.JUDF11, c.JUDF12,")
            sb.AppendLine("        c.CCreateDateTime, c.CCreateUser, c.CJobBillType, c.CWebLogin, c.CWebPwd, c.RecordType, c.CFullName,")
            sb.AppendLine("        c.TmTravelStart, c.TmTravelEnd, c.TmTravelMins, c.TmJobStart, c.TmJobEnd, c.TmJobMins,")
            sb.AppendLine("        c.TmOtherStart, c.TmOtherEnd, c.TmOtherMins, c.TmOtherDesc, c.CARAccount, c.CAlertColor, c.CAlertMessage,")
            ' In this half, CreateTable is the literal 'tblCustomer' rather than a value from
            ' raldaVia_Jobs.
            sb.AppendLine("        c.CLocation, c.CMapCode, c.CSignature, c.CPriceLevel, 'tblCustomer', c.JobExceptionId, c.CJobCustPO,")
            sb.AppendLine("        c.CLatitude, c.CLongitude, c.SMSNumber, c.SMSOptedIn, c.COpenBalance, c.raldaViaAlertColor, c.raldaViaAlertMessage, c.raldaViaNote, c.PendingForQB,")
            sb.AppendLine("        p2.ParentId ParentId2, p3.ParentId ParentId3, p4.ParentId ParentId4")
            ' The customer rows selected here are the parents of the batch's jobs, found through
            ' #temCustomer.
            sb.AppendLine("    from dbo.tblCustomer c JOIN #temCustomer f on c.CustomerId = f.ParentId")
            sb.AppendLine("    outer apply (select top 1 ParentId from dbo.tblCustomer where CustomerId = c.ParentId) p2")
            sb.AppendLine("    outer apply (select top 1 ParentId from dbo.tblCustomer where CustomerId = p2.ParentId) p3")
            sb.AppendLine("    outer apply (select top 1 ParentId from dbo.tblCustomer where CustomerId = p3.ParentId) p4")
            sb.AppendLine("")
            sb.AppendLine("    declare @id uniqueidentifier; declare @Historyid uniqueidentifier; declare @historyItems varchar(8000); declare @number int;")
            sb.AppendLine("    ")
            ' The second result set holds job items for each distinct customer in the batch.
            sb.AppendLine("    select ji.Id, ji.CustomerId, ji.JItemRef, ji.JItemDesc, ji.JItemQuantity, ji.JItemRate, ji.JItemAmount,")
            sb.AppendLine("        ji.JItemSalesTaxCode, ji.JItemSortOrder, ji.JItemPrintOnWO, ji.JItemOneTime, ji.JItemClass,")
            sb.AppendLine("        ji.JItemUDF1, ji.JItemUDF2, ji.JItemUDF3, ji.JItemUDF4, ji.JItemUDF5, ji.JItemUDF6,")
            sb.AppendLine("        ji.JItemUDF7, ji.JItemUDF8, ji.JItemUDF9, ji.JItemUDF10, ji.JItemUDF11, ji.JItemUDF12,")
            sb.AppendLine("        ji.JItemChecklistCompleted, ji.JItemGroup, ji.JItemGroupPrint, ji.JItemGroupType, ji.JItemSite, ji.JItemCost, ji.JItemTotalCost, ji.JItemBin")
            sb.AppendLine("    from dbo.tblJobItem ji JOIN (select distinct CustomerID from #temJob) f on ji.CustomerId = f.CustomerId")
            sb.AppendLine("")
            ' #temp11 collects every history row of the batch's parents. DISTINCT removes the
            ' repeats caused by several jobs sharing one parent.
            sb.AppendLine("    select distinct h.CompleteDate, h.HistoryID, h.ParentId into #temp11 ")
            sb.AppendLine("    from #temJob tj JOIN dbo.tblHistory h on tj.ParentId = h.ParentId")
            sb.AppendLine("    order by h.ParentId, h.CompleteDate desc")
            sb.AppendLine("    ")
            ' Max_History caps how many history records each parent sends.
            sb.AppendLine("    select top 1 @number = Max_History from dbo.raldaVia_Settings ")
            ' The condition 1 = 2 is never true. It creates an empty #temp1 with the HistoryID
            ' column type copied from tblHistory.
            sb.AppendLine("    select distinct HistoryID into #temp1 from dbo.tblHistory where (1 = 2)")
            ' Each loop pass takes one parent, copies its @number newest HistoryIds, then deletes
            ' all of that parent's rows. The loop ends when #temp11 is empty. For example, with
            ' Max_History 3, a parent with five histories keeps its three latest.
            sb.AppendLine("    while EXISTS(select * from #temp11)")
            sb.AppendLine("    begin")
            sb.AppendLine("        select top 1 @id = ParentID from #temp11 order by ParentId, CompleteDate desc")
            sb.AppendLine("        insert #temp1 select top (@number) Historyid from #temp11 where ParentId = @id order by CompleteDate desc")
            sb.AppendLine("        delete from #temp11 where ParentId = @id")
            sb.AppendLine("    end ")
            sb.AppendLine("    drop table #temp11")
            sb.AppendLine("")
            ' HistoryItems and ServicedHistory start as empty varchar(8000) values so the loops
            ' below can append to them. TotalProductionTime adds up the durations of timestamps
            ' with TimeStampEventId 4 and passes the minute total to dbo.fnTimeMinsToHrs. With no
            ' such timestamps, the total is 0.
            sb.AppendLine("    select h.HistoryId, h.CustomerId, h.ParentID, h.CListID, h.CName, h.CJobStatus, h.CJobDesc, h.CJobTypeRef, h.CJobInstructions, h.CompleteUser")
            sb.AppendLine("        , dbo.fnFormatDate(h.CompleteDate) CompleteDate")
            sb.AppendLine("        , dbo.fnFormatDate(h.CompleteStart) CompleteStart")
            sb.AppendLine("        , dbo.fnFormatDate(h.CompleteEnd) CompleteEnd")
            sb.AppendLine("        , Convert(varchar(8000), '' ) HistoryItems")
            sb.AppendLine("        , (select dbo.fnTimeMinsToHrs(IsNull(sum(dbo.fnTimeDurationInMinutes(StartTime, EndTime)), 0)) from dbo.tblTimeStamps where HistoryId = h.HistoryId and TimeStampEventId = 4) TotalProductionTime")
            sb.AppendLine("        , Convert(varchar(8000), '' ) ServicedHistory")
            sb.AppendLine("    into #TemHistory")
            sb.AppendLine("    from dbo.tblHistory h ")
            sb.AppendLine("    where HistoryId IN (select HistoryId from #temp1)")
            sb.AppendLine("")
            sb.AppendLine("    select i.id")
            sb.AppendLine("        , i.HistoryId")
            ' Each history item becomes one text line: ref, description, quantity, rate and
            ' amount, separated by char(8). A NULL ref becomes '(blank)', and fnReplaceChar10 is
            ' applied to the description.
            sb.AppendLine("        , IsNull(i.JItemRef, '(blank)') + char(8) + ")
            sb.AppendLine("            case when i.JItemDesc IS NULL then '' else dbo.fnReplaceChar10(Convert(varchar(8000), i.JItemDesc)) end + char(8) + ")
            sb.AppendLine("            Convert(varchar(25), i.JItemQuantity) + char(8) + ")
            sb.AppendLine("            Convert(varchar(25), i.JItemRate) + char(8) +")
            sb.AppendLine("            Convert(varchar(25), i.JItemAmount)")
            sb.AppendLine("            as HistoryItems")
            sb.AppendLine("        , i.JItemSortOrder")
            sb.AppendLine("    into #histItems")
            sb.AppendLine("    from #temp1 t JOIN dbo.tblHistoryItem i on t.HistoryId = i.HistoryId")
            sb.AppendLine("    order by i.HistoryId, i.JItemSortOrder")
            sb.AppendLine("")
            ' Lines are appended in HistoryId and sort order, each ending with char(10). Each row
            ' is then deleted by its id, which ends the loop. For example, items A then B give
            ' "A…" + char(10) + "B…" + char(10).
            sb.AppendLine("    while EXISTS(select * from #histItems)")
            sb.AppendLine("    begin")
            sb.AppendLine("        select top 1 @id = id, @Historyid = Historyid, @HistoryItems = HistoryItems from #histItems order by HistoryId, JItemSortOrder")
            sb.AppendLine("        Update #TemHistory set HistoryItems = HistoryItems + @HistoryItems + char(10) where Historyid = @Historyid")
            sb.AppendLine("        delete #histItems where id = @id")
            sb.AppendLine("    end")
            sb.AppendLine("    drop table #histItems")
            sb.AppendLine("")
            sb.AppendLine("    select s.Id, s.HistoryId")
            ' Each serviced-equipment line holds the item, model, type, group name and note,
            ' separated by char(8). An empty or NULL item becomes '(blank)'. The left joins keep
            ' equipment that has no type or group, writing empty strings for those fields.
            sb.AppendLine("        , cast(  ( case when len(IsNull(e.EItem, '')) = 0 then '(blank)' else e.EItem end + char(8)")
            sb.AppendLine("          + IsNull(e.EModel, '') + char(8)")
            sb.AppendLine("          + IsNull(et.Type, '') + char(8)")
            sb.AppendLine("          + IsNull(g.FullName, '') + char(8)")
            sb.AppendLine("          + case when s.Note IS NULL then '' else dbo.fnReplaceChar10(convert(varchar(8000), s.Note)) end ) as varchar(8000)  )")
            sb.AppendLine("        as ServicedHistory")
            sb.AppendLine("    into #service")
            sb.AppendLine("    from #temp1 t join dbo.tblHistory h on t.HistoryId = h.HistoryId join dbo.tblHistoryEquipmentServiced s on h.HistoryId = s.HistoryId join dbo.tblEquipment e on s.EquipmentId = e.Id")
            sb.AppendLine("        left join dbo.tblSetupEquipmentType et on e.ETypeId = et.Id left join vwEquipmentGroup g on e.EGroupId = g.Id")
            sb.AppendLine("    order by h.HistoryId, e.EItem")
            sb.AppendLine("")
            sb.AppendLine("    while exists(select * from #service)")
            sb.AppendLine("    begin")
            ' This loop appends lines the same way, into ServicedHistory, and deletes each row by
            ' its Id. It reuses @id, @Historyid and @HistoryItems from the item loop.
            sb.AppendLine("        select top 1 @id = Id, @Historyid = Historyid, @HistoryItems = ServicedHistory from #service order by HistoryId")
            sb.AppendLine("        update #TemHistory set ServicedHistory = ServicedHistory + @HistoryItems + char(10) where Historyid = @Historyid")
            sb.AppendLine("        delete #service where Id = @id")
            sb.AppendLine("    end")
            sb.AppendLine("    drop table #service")
            sb.AppendLine("")
            ' The third result set holds the histories with their built text, ordered by CName.
            sb.AppendLine("    select * from #TemHistory order by CName")
            sb.AppendLine("    drop table #TemHistory")
            sb.AppendLine("    drop table #temp1")
            sb.AppendLine("")
            ' The fourth result set lists the active equipment of the batch's parents, with dates
            ' passed through dbo.fnFormatDate.
            sb.AppendLine("    select e.Id, e.CustomerId, e.EItem, e.EDescription, e.ELocation, e.EModel, e.ESerial")
            sb.AppendLine("        , dbo.fnFormatDate(e.EInstallDate) EInstallDate, dbo.fnFormatDate(e.EWarrantyExpires) EWarrantyExpires")
            sb.AppendLine("        , e.EStatus, e.ENotes, e.EUDF1, e.EUDF2, e.EUDF3, e.EUDF4, e.EUDF5, e.EUDF6, e.EUDF7, e.EUDF8, e.EUDF9, e.EUDF10, e.EUDF11, e.EUDF12, e.EQuantity, e.ERate")
            sb.AppendLine("        , dbo.fnFormatDate(e.ELastServiceDate) ELastServiceDate, dbo.fnFormatDate(e.ENextServiceDate) ENextServiceDate")
            sb.AppendLine("        , ETypeId, EGroupId")
            sb.AppendLine("    from dbo.tblEquipment e JOIN (select distinct ParentID from #temJob) f on e.Customerid = f.ParentID where e.Inactive = 0")
            sb.AppendLine("")
            ' The fifth result set lists asset usage for the batch's job customers.
            sb.AppendLine("    select au.Id, au.CustomerId, au.AssetID, au.ULocation, au.UNotes, au.UServiced")
            sb.AppendLine("        , au.AUUDF1, au.AUUDF2, au.AUUDF3, au.AUUDF4, au.AUUDF5, au.AUUDF6, au.AUUDF7, au.AUUDF8, au.AUUDF9, au.AUUDF10, au.AUUDF11, au.AUUDF12")
            sb.AppendLine("    from dbo.tblAssetUsage au JOIN (select distinct CustomerID from #temJob) f on au.CustomerId = f.CustomerId")
            sb.AppendLine("")
            ' The sixth and seventh result sets hold the price breaks and their absolute rates for
            ' the parent customers.
            sb.AppendLine("    select p.PriceBreakId, p.CustomerId, p.ItemRef, p.PBType, p.Quantity, p.BaseRate, p.AdditionalRate from (select distinct ParentId from #temCustomer) t JOIN dbo.tblPriceBreak p on t.ParentId = p.CustomerId")
            sb.AppendLine("    select a.PriceBreakId, p.CustomerId, a.Quantity, a.AbsoluteRate from (select distinct ParentId from #temCustomer) t JOIN dbo.tblPriceBreak p on t.ParentId = p.CustomerId JOIN dbo.tblPriceBreakAbsolute a on p.PriceBreakId = a.PriceBreakId")
            sb.AppendLine("")
            ' A user scheduled on the customer, or on a custom date listed in CreateId, gets
            ' IsAssignedEmployee 1. A user from tblJobAssigns gets 0. UNION removes only exact
            ' duplicates, so a user who is both assigned and scheduled appears once with 1 and
            ' once with 0. Inactive, deleted and non-positive UserIds are left out.
            sb.AppendLine("    select distinct * from")
            sb.AppendLine("    (select c.CustomerId, c.SchedUserId UserId, 1 IsAssignedEmployee")
            sb.AppendLine("    from dbo.tblCustomer c join (select distinct CreateId from #temJob) f on c.CustomerId = f.CreateId")
            sb.AppendLine("    join dbo.tblUser u on c.SchedUserId = u.UserId where u.UIsActive <> 0 and u.UDeleted = 0 and u.UserId > 0")
            sb.AppendLine("    union")
            sb.AppendLine("    select c.CustomerId, c.CustomUserId UserId, 1 IsAssignedEmployee")
            sb.AppendLine("    from dbo.tblJobCustomDates c join (select distinct CreateId from #temJob) f on c.Id = f.CreateId")
            sb.AppendLine("    join dbo.tblUser u on c.CustomUserId = u.UserId where u.UIsActive <> 0 and u.UDeleted = 0 and u.UserId > 0")
            sb.AppendLine("    union")
            sb.AppendLine("    select c.CustomerId, c.UserId, 0 IsAssignedEmployee")
            sb.AppendLine("    from dbo.tblJobAssigns c join (select distinct CustomerID from #temJob) f on c.CustomerId = f.CustomerID")
            sb.AppendLine("    join dbo.tblUser u on c.UserId = u.UserId where u.UIsActive <> 0 and u.UDeleted = 0 and u.UserId > 0) a")
            sb.AppendLine("")
            ' The ninth result set returns all payment rows for the batch's job customers.
            sb.AppendLine("    select p.* from (select distinct CustomerId from #temJob) f join dbo.tblPayment p on f.CustomerId = p.CustomerId")
            sb.AppendLine("")
            ' The recursive CTE starts at each parent and climbs ParentId links until a ParentId
            ' matches no customer. Under the default recursion limit of 100, a deeper chain or a
            ' ParentId loop stops the statement with an error.
            sb.AppendLine("    ;with cte as (")
            sb.AppendLine("        select CustomerId, ParentId from dbo.tblCustomer where CustomerId in (select distinct ParentId from #temCustomer)")
            sb.AppendLine("        union all")
            sb.AppendLine("        select p.CustomerId, p.ParentId from dbo.tblCustomer p join cte c on p.CustomerId = c.ParentId")
            sb.AppendLine("    )")
            sb.AppendLine("")
            ' The Ids are collected as distinct values first. A payment profile on an ancestor
            ' shared by several parents then comes back only once.
            sb.AppendLine("    select distinct p.Id into #temPids from cte c join dbo.tblPaymentProfile p on c.CustomerId = p.CustomerId")
            sb.AppendLine("    select p.* from #temPids t join dbo.tblPaymentProfile p on t.Id = p.Id")
            sb.AppendLine("    drop table #temPids")
            sb.AppendLine("")
            ' The eleventh result set lists attachments of the parents' active equipment.
            sb.AppendLine("    select e.CustomerId, a.Id, a.EquipmentId, a.Type, a.Description, a.FileName")
            sb.AppendLine("    from dbo.tblEquipment e JOIN (select distinct ParentID from #temJob) f on e.Customerid = f.ParentID")
            sb.AppendLine("        join dbo.tblEquipmentAttachment a on e.Id = a.EquipmentId")
            sb.AppendLine("    where e.Inactive = 0")
            sb.AppendLine("")
            ' Equipment groups are keyed by parent, while equipment-serviced rows are keyed by job
            ' customer.
            sb.AppendLine("    select e.* from dbo.tblEquipmentGroup e join (select distinct ParentID from #temJob) f on e.Customerid = f.ParentID")
            sb.AppendLine("    select e.* from dbo.tblEquipmentServiced e join (select distinct CustomerId from #temJob) f on e.Customerid = f.CustomerId")
            sb.AppendLine("")
            sb.AppendLine("    drop table #temCustomer")
            sb.AppendLine("    drop table #temJob")
            sb.AppendLine("end")

        End If

        ' Below version 1.0.180, the StringBuilder was never written to, so an empty string is
        ' returned.
        Return sb.ToString

    End Function


End Class
