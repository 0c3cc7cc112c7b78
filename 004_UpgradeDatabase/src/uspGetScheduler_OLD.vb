' Builds the CREATE script for the uspGetScheduler_OLD stored procedure. The procedure collects
' schedule entries for a date range into a table variable and returns them filtered by technician,
' by asset, or not at all. The constructor registers the object name with the source and target
' databases. Create_Table_Sql writes the script only when the given version is at least 1.0.106,
' and it calls Drop_Object first. Inside the procedure, each kind of entry comes from its own
' SELECT tagged with a JobType code, and a final section picks one filter and sets the row order.
Imports SSSQL
Imports SSMsgBox

Public Class uspGetScheduler_OLD
    Inherits TableBase

    ''' <summary>
    ''' Passes the fixed object name and both database references to TableBase, then sets IsProc to
    ''' True after the base constructor has run.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetScheduler_OLD", pSource, pTarget)
        Me.IsProc = True
    End Sub
    ''' <summary>
    ''' Returns the full procedure script, or an empty string when the version is below 1.0.106,
    ''' because then the StringBuilder is never written to.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        ' System.Version compares each part as a number, so "1.0.99" is below "1.0.106" and
        ' "1.0.110" is above it. A string that is not a valid version makes the Version
        ' constructor throw before anything is built.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.106") Then
            ' Runs only inside the version gate, and always before any script text is produced.
            Drop_Object()
            ' The header embeds Date.Now and the passed version, so two runs never produce
            ' identical text.
            b.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
            ' The four parameters default to null. A non-null @AssetsString switches the rows that
            ' are gathered. A non-null @TechString takes precedence over @AssetsString when the
            ' result is filtered.
            b.AppendLine("CREATE Procedure [dbo].[uspGetScheduler_OLD](@StartDate DateTime = null,@EndDate DateTime = null,@TechString nvarchar(max)=null,@AssetsString nvarchar(max)=null)")
            b.AppendLine("As")
            b.AppendLine("Declare @IncludeHistory Smallint")
            ' Every INSERT below has no column list, so each SELECT must return its columns in
            ' exactly this order and type. Adding or moving a column here means editing every
            ' SELECT to match.
            b.AppendLine("declare @Temp TABLE(")
            b.AppendLine("	[CustomerID] [uniqueidentifier] NULL,")
            b.AppendLine("	[EventID] [uniqueidentifier] NOT NULL,")
            b.AppendLine("	[UFullName] [nvarchar](50) NULL,")
            b.AppendLine("	[SchedUser] [nvarchar](50) NULL,")
            b.AppendLine("	[SchedStart] [datetime] NULL,")
            b.AppendLine("	[SchedEnd] [datetime] NULL,")
            b.AppendLine("	[Total] [decimal](38,4) null,")
            b.AppendLine("	[CountOf] [bigint] null,")
            b.AppendLine("	[TaxableAmount] [decimal](38,4) null, ")
            b.AppendLine("	[NonTaxableAmount] [decimal](38,4) null,")
            b.AppendLine("	[Duration] [int] NULL,")
            b.AppendLine("	[SchedUserId] [int] NULL,")
            b.AppendLine("	[SchedCallAhead] [smallint] NULL,")
            b.AppendLine("	[SchedConfirmed] [smallint] NULL,")
            b.AppendLine("	[SchedColor] [int] NULL,")
            b.AppendLine("	[CListID] [nvarchar](50) NULL,")
            b.AppendLine("	[RecordType] [tinyint] NULL,")
            b.AppendLine("	[CSPostalCode] [nvarchar](13) NULL,")
            b.AppendLine("	[CFullName] [nvarchar](4000) NULL,")
            b.AppendLine("	[CName] [nvarchar](4000) NULL,")
            b.AppendLine("	[CPhone] [nvarchar](21) NULL,")
            b.AppendLine("	[CSCity] [nvarchar](31) NULL,")
            b.AppendLine("	[SchedRecur] [smallint] NULL,")
            b.AppendLine("	[JobType] [int] NOT NULL,")
            b.AppendLine("	[CClass] [nvarchar](255) NULL,")
            b.AppendLine("	[CTypeRef] [nvarchar](255) NULL,")
            b.AppendLine("	[CJobTypeRef] [nvarchar](255) NULL,")
            b.AppendLine("	[CLocation] [nvarchar](50) NULL,")
            b.AppendLine("	[CSState] [nvarchar](21) NULL,")
            b.AppendLine("	[CMapCode] [nvarchar](50) NULL,")
            b.AppendLine("	[Subject] [nvarchar](max) NULL,")
            b.AppendLine("	[Location] [nvarchar](max) NULL,")
            b.AppendLine("	[Body] [nvarchar](Max) NULL,")
            b.AppendLine("	[Locked] [int] NOT NULL,")
            b.AppendLine("	[AssetID] [uniqueidentifier] NULL,")
            ' Every SELECT inserts 0 here. Only the final filtering section sets it to -1.
            b.AppendLine("	[Linked] [smallint] NULL,") 'for grouping
            ' Receives fnTimeColor for scheduled rows and null for history rows.
            b.AppendLine("	[TimeStampValue] nvarchar(50))")
            b.AppendLine("")
            b.AppendLine("set nocount on")
            ' Style 101 renders only the date part, so assigning it back to a datetime drops the
            ' time. A value at 14:30 becomes midnight of the same day, so the range compares whole
            ' days.
            b.AppendLine("set @StartDate   = CONVERT(varchar(20),@StartDate,101)")
            b.AppendLine("set @EndDate = CONVERT(varchar(20),@EndDate,101)")
            ' If tblSetupScheduler has no rows, @IncludeHistory stays null and the history block
            ' is skipped.
            b.AppendLine("Select top 1 @IncludeHistory = ShowHistory 	from dbo.tblSetupScheduler")
            b.AppendLine("")
            ' In asset mode only asset usage rows (JobType 8 and 9) are gathered, and these are
            ' the only rows that carry an AssetID.
            b.AppendLine("if @AssetsString is not null")
            b.AppendLine("begin")
            b.AppendLine("--AssetUsage")
            b.AppendLine("	insert into @temp ")
            ' SchedStart and SchedEnd are minute offsets added to SchedDate. For example, 480 and
            ' 540 give 08:00 to 09:00, and Duration is 540 - 480 = 60.
            b.AppendLine("		Select c.CustomerID,au.Id  as EventID,u.UFullName,u.UInitial as SchedUser,DateAdd(n,c.SchedStart ,c.SchedDate) as SchedStart,DateAdd(n,c.SchedEnd ,c.SchedDate) as SchedEnd,jt.Total,jt.Countof,jt.TaxableAmount,jt.NonTaxableAmount,(c.SchedEnd-c.SchedStart) as Duration,c.SchedUserId,c.SchedCallAhead,c.SchedConfirmed ,c.SchedColor,c.CListID ,c.RecordType   ")
            ' JobType 8 marks asset usage on the customer's own schedule. Locked is 0 and AssetID
            ' comes from tblAssetUsage.
            b.AppendLine("		,c.CSPostalCode,c.CFullName,c.CName,c.CPhone,c.CSCity ,c.SchedRecur, 8 as JobType,c.CClass,c.CTypeRef,c.CJobTypeRef,c.CLocation,c.CSState,c.CMapCode, v.Subject,v.Location,v.Body,0 as Locked,au.AssetID,0,[dbo].[fnTimeColor](c.CustomerID)")
            b.AppendLine("		from tblCustomer c join tblUser u on u.UserId = c.SchedUserId join vwSchedBody v on c.CustomerId = v.Customerid join tblAssetUsage au on au.CustomerId = c.CustomerId left join dbo.vwJobTotals jt on c.CustomerId = jt.Customerid")
            b.AppendLine("		Where Deleted = 0 and CIsActive=-1 and  SchedDate >= @StartDate and SchedDate <= @EndDate and RecordType = 2 and c.CIsActive = -1")
            b.AppendLine("--AssetUsageCustomDate")
            b.AppendLine("	insert into @temp ")
            ' Custom-date rows take their EventID, user, times and colour from tblJobCustomDates
            ' instead of the customer row. They are tagged JobType 9 and still carry the asset's
            ' AssetID.
            b.AppendLine("		Select c.CustomerID, j.ID as EventID,u.UFullName,u.UInitial as SchedUser,DateAdd(n,j.CustomStart  ,j.CustomDate) as SchedStart,DateAdd(n,j.CustomEnd  ,j.CustomDate) as SchedEnd,jt.Total,jt.Countof,jt.TaxableAmount,jt.NonTaxableAmount,(j.CustomEnd-j.CustomStart) as Duration,j.CustomUserId as SchedUserId,c.SchedCallAhead,c.SchedConfirmed ,j.SchedColor,c.CListID ,c.RecordType   ")
            b.AppendLine("		,c.CSPostalCode,c.CFullName,c.CName,c.CPhone,c.CSCity ,c.SchedRecur, 9 as JobType,c.CClass,c.CTypeRef,c.CJobTypeRef,c.CLocation,c.CSState,c.CMapCode, v.Subject,v.Location,v.Body,0 as Locked,au.AssetID,0,[dbo].[fnTimeColor](c.CustomerID)")
            b.AppendLine("		from tblCustomer c  join dbo.tblJobCustomDates j on c.CustomerId = j.CustomerId join tblUser u on u.UserId = j.CustomUserId join vwSchedBody v on c.CustomerId = v.Customerid join tblAssetUsage au on au.CustomerId = c.CustomerId  left join dbo.vwJobTotals jt on c.CustomerId = jt.Customerid")
            b.AppendLine("		Where Deleted = 0 and CIsActive=-1 and j.CustomDate >= @StartDate and j.CustomDate <= @EndDate")

            b.AppendLine("end")
            b.AppendLine("else")
            b.AppendLine("begin")
            b.AppendLine("--Reminder,PhoneCall ")
            b.AppendLine("	insert into @temp ")
            ' The row is assigned to h.XAssignedTo, and its times are minute offsets on XDueDate,
            ' just like the customer schedule.
            b.AppendLine("		Select c.CustomerID,h.Id as EventID,u.UFullName,u.UInitial as SchedUser,DateAdd(n,h.XDueTime,h.xDueDate) as SchedStart,DateAdd(n,h.XDueEnd ,h.xDueDate) as SchedEnd,jt.Total,jt.Countof,jt.TaxableAmount,jt.NonTaxableAmount,h.XDueEnd-h.XDueTime   as Duration,u.UserId  as SchedUserId,c.SchedCallAhead,c.SchedConfirmed ,c.SchedColor,c.CListID ,c.RecordType   ")
            ' Correspondence with XType 1 becomes JobType 7 and XType 2 becomes JobType 6. The
            ' description replaces the view's Body.
            b.AppendLine("		,c.CSPostalCode ,c.CFullName ,c.CName,c.CPhone,c.CSCity  ,c.SchedRecur, case when h.Xtype = 1 then 7 else 6 end  as JobType,c.CClass,c.CTypeRef,c.CJobTypeRef,c.CLocation,c.CSState,c.CMapCode, v.Subject,v.Location,h.XDescription as Body,0 as Locked,null,0,[dbo].[fnTimeColor](c.CustomerID) ")
            ' Left joins keep correspondence that has no customer, user or view row, leaving those
            ' columns null.
            b.AppendLine("		from dbo.tblCorrespondence h left join tblCustomer c on c.CustomerId = h.CustomerId left join tblUser u on u.UserId = h.XAssignedTo left join vwSchedBody v on c.CustomerId = v.Customerid left join dbo.vwJobTotals jt on c.CustomerId = jt.Customerid")
            ' The null tests let customer-less rows pass. Only incomplete correspondence of types
            ' 1 and 2 due in the range is taken.
            b.AppendLine("		Where (Deleted = 0 or Deleted is null) and (CIsActive=-1 or CIsActive is null) and h.XDueDate >= @StartDate and h.XDueDate <= @EndDate and h.XType in (1,2) and h.XComplete = 0")
            b.AppendLine("")
            b.AppendLine("--Job")
            b.AppendLine("	insert into @temp ")
            ' Regular jobs (RecordType 2, JobType 1) use the CustomerId itself as EventID, so one
            ' customer yields one job row.
            b.AppendLine("		Select c.CustomerID,c.CustomerId  as EventID,u.UFullName,u.UInitial as SchedUser,DateAdd(n,c.SchedStart ,c.SchedDate) as SchedStart,DateAdd(n,c.SchedEnd ,c.SchedDate) as SchedEnd,jt.Total,jt.Countof,jt.TaxableAmount,jt.NonTaxableAmount,(c.SchedEnd-c.SchedStart) as Duration,c.SchedUserId,c.SchedCallAhead,c.SchedConfirmed ,c.SchedColor,c.CListID ,c.RecordType   ")
            b.AppendLine("		,c.CSPostalCode,c.CFullName,c.CName,c.CPhone,c.CSCity ,c.SchedRecur, 1 as JobType,c.CClass,c.CTypeRef,c.CJobTypeRef,c.CLocation,c.CSState,c.CMapCode, v.Subject,v.Location,v.Body,0 as Locked,null,0,[dbo].[fnTimeColor](c.CustomerID)")
            b.AppendLine("		from tblCustomer c join tblUser u on u.UserId = c.SchedUserId join vwSchedBody v on c.CustomerId = v.Customerid left join dbo.vwJobTotals jt on c.CustomerId = jt.Customerid")
            b.AppendLine("		Where Deleted = 0 and CIsActive=-1  and  SchedDate >= @StartDate and SchedDate <= @EndDate and RecordType = 2 and c.CIsActive = -1")
            b.AppendLine("--Prospect")
            b.AppendLine("	insert into @temp ")
            b.AppendLine("		Select c.CustomerID,c.CustomerId  as EventID,u.UFullName,u.UInitial as SchedUser,DateAdd(n,c.SchedStart ,c.SchedDate) as SchedStart,DateAdd(n,c.SchedEnd ,c.SchedDate) as SchedEnd,jt.Total,jt.Countof,jt.TaxableAmount,jt.NonTaxableAmount,(c.SchedEnd-c.SchedStart) as Duration,c.SchedUserId,c.SchedCallAhead,c.SchedConfirmed ,c.SchedColor,c.CListID ,c.RecordType   ")
            ' Prospects are read from the same customer table but with RecordType 12, and they are
            ' tagged JobType 10.
            b.AppendLine("		,c.CSPostalCode,c.CFullName,c.CName,c.CPhone,c.CSCity ,c.SchedRecur, 10 as JobType,c.CClass,c.CTypeRef,c.CJobTypeRef,c.CLocation,c.CSState,c.CMapCode, v.Subject,v.Location,v.Body,0 as Locked,null,0,[dbo].[fnTimeColor](c.CustomerID)")
            b.AppendLine("		from tblCustomer c join tblUser u on u.UserId = c.SchedUserId join vwSchedBody v on c.CustomerId = v.Customerid left join dbo.vwJobTotals jt on c.CustomerId = jt.Customerid")
            b.AppendLine("		Where Deleted = 0 and CIsActive=-1 and  SchedDate >= @StartDate and SchedDate <= @EndDate and RecordType = 12")
            b.AppendLine("")

            b.AppendLine("--CustomDate")
            b.AppendLine("	insert into @temp ")
            b.AppendLine("		Select c.CustomerID, j.ID as EventID,u.UFullName,u.UInitial as SchedUser,DateAdd(n,j.CustomStart  ,j.CustomDate) as SchedStart,DateAdd(n,j.CustomEnd  ,j.CustomDate) as SchedEnd,jt.Total,jt.Countof,jt.TaxableAmount,jt.NonTaxableAmount ,(j.CustomEnd-j.CustomStart) as Duration,j.CustomUserId as SchedUserId,c.SchedCallAhead,c.SchedConfirmed ,j.SchedColor,c.CListID ,c.RecordType   ")
            ' JobType 3. Unlike the job rows, the time colour here is keyed on the custom-date ID
            ' rather than the customer.
            b.AppendLine("		,c.CSPostalCode,c.CFullName,c.CName,c.CPhone,c.CSCity ,c.SchedRecur, 3 as JobType,c.CClass,c.CTypeRef,c.CJobTypeRef,c.CLocation,c.CSState,c.CMapCode, v.Subject,v.Location,v.Body,0 as Locked,null,0,[dbo].[fnTimeColor](j.ID)")
            b.AppendLine("		from tblCustomer c  join dbo.tblJobCustomDates j on c.CustomerId = j.CustomerId join tblUser u on u.UserId = j.CustomUserId join vwSchedBody v on c.CustomerId = v.Customerid left join dbo.vwJobTotals jt on c.CustomerId = jt.Customerid")
            b.AppendLine("		Where Deleted = 0 and CIsActive=-1  and j.CustomDate >= @StartDate and j.CustomDate <= @EndDate")
            b.AppendLine("-- Get History Records")
            ' History rows are added only when the setup value is exactly -1.
            b.AppendLine("	if @IncludeHistory = -1")
            b.AppendLine("	begin")
            b.AppendLine("		insert into @temp ")
            ' Completed date (style 101) and time (style 108, hh:mi:ss) are joined as text and
            ' converted back to a datetime. Duration is the minute difference between the
            ' completion times.
            b.AppendLine("			Select c.CustomerID,h.HistoryId   as EventID,h.CompleteUser as UFullName,h.CompleteUser as SchedUser,Convert(datetime,Convert(varchar(20),h.CompleteDate,101)+ ' '+Convert(varchar(20),h.CompleteStart,108)) as SchedStart,Convert(datetime,Convert(varchar(20),h.CompleteDate,101)+ ' '+Convert(varchar(20),h.CompleteEnd,108))  as SchedEnd,jt.Total,jt.Countof,jt.TaxableAmount,jt.NonTaxableAmount ,DATEDIFF(n,h.CompleteStart,h.CompleteEnd) as Duration,us.UserId,c.SchedCallAhead,c.SchedConfirmed ,c.SchedColor,c.CListID ,c.RecordType   ")
            ' JobType 5 with Locked -1 and a null TimeStampValue, so these rows are marked
            ' differently from the editable entries.
            b.AppendLine("			,c.CSPostalCode,c.CFullName,c.CName,c.CPhone,c.CSCity ,c.SchedRecur, 5 as JobType,c.CClass,c.CTypeRef,c.CJobTypeRef,c.CLocation,c.CSState,c.CMapCode, v.Subject,v.Location,v.Body,-1 as Locked,null,0,null")
            ' The user is matched by initials, not by ID. A CompleteUser with no matching UInitial
            ' drops the row, and duplicate initials duplicate it.
            b.AppendLine("			from tblCustomer c  join dbo.tblHistory h on c.CustomerId = h.CustomerId  join dbo.tblUser us on us.UInitial = h.CompleteUser  join vwSchedBody v on c.CustomerId = v.Customerid left join dbo.vwJobTotals jt on c.CustomerId = jt.Customerid")
            b.AppendLine("			Where Deleted = 0  and h.CompleteDate >= @StartDate and h.CompleteDate <= @EndDate")

            b.AppendLine("		--Get History Assigned")
            b.AppendLine("		insert into @temp ")
            ' This is the same shape as the completed-history insert, but it adds one row per
            ' tblHistoryAssigns entry, shown under the assigned user's initials.
            b.AppendLine("			Select c.CustomerID,h.HistoryId   as EventID,ha.SchedUser as UFullName,ha.SchedUser as SchedUser,Convert(datetime,Convert(varchar(20),h.CompleteDate,101)+ ' '+Convert(varchar(20),h.CompleteStart,108)) as SchedStart,Convert(datetime,Convert(varchar(20),h.CompleteDate,101)+ ' '+Convert(varchar(20),h.CompleteEnd,108))  as SchedEnd,jt.Total,jt.Countof,jt.TaxableAmount,jt.NonTaxableAmount ,DATEDIFF(n,h.CompleteStart,h.CompleteEnd) as Duration,us.UserId ,c.SchedCallAhead,c.SchedConfirmed ,c.SchedColor,c.CListID ,c.RecordType   ")
            b.AppendLine("			,c.CSPostalCode,c.CFullName,c.CName,c.CPhone,c.CSCity ,c.SchedRecur, 5 as JobType,c.CClass,c.CTypeRef,c.CJobTypeRef,c.CLocation,c.CSState,c.CMapCode, v.Subject,v.Location,v.Body,-1 as Locked,null,0,null")
            b.AppendLine("			from tblCustomer c  join dbo.tblHistory h on c.CustomerId = h.CustomerId join dbo.tblHistoryAssigns ha on ha.HistoryId = h.HistoryId  join dbo.tblUser us on us.UInitial = ha.SchedUser  join vwSchedBody v on c.CustomerId = v.Customerid left join dbo.vwJobTotals jt on c.CustomerId = jt.Customerid")
            b.AppendLine("			Where Deleted = 0  and h.CompleteDate >= @StartDate and h.CompleteDate <= @EndDate")
            ' This update has no WHERE clause, so it recomputes Duration for every row already in
            ' @temp, not only the history rows. A row whose end is before its start gets a
            ' negative value.
            b.AppendLine("	        update @temp set  Duration = DATEDIFF(n,SchedStart,SchedEnd)")
            b.AppendLine("	end")
            b.AppendLine("--AdditionalEmpoyee")
            b.AppendLine("	insert into @temp")
            ' Each user in tblJobAssigns gets a copy of the job, tagged JobType 2 with Locked -1.
            ' EventID is still the CustomerId, so it repeats the main job row's EventID.
            b.AppendLine("		Select c.CustomerID,c.CustomerId  as EventID,u.UFullName,u.UInitial as SchedUser,DateAdd(n,c.SchedStart ,c.SchedDate) as SchedStart,DateAdd(n,c.SchedEnd ,c.SchedDate) as SchedEnd,jt.Total,jt.Countof,jt.TaxableAmount,jt.NonTaxableAmount ,(c.SchedEnd-c.SchedStart) as Duration,a.UserId as SchedUserid ,c.SchedCallAhead,c.SchedConfirmed ,c.SchedColor,c.CListID ,c.RecordType   ")
            b.AppendLine("		,c.CSPostalCode,c.CFullName,c.CName,c.CPhone,c.CSCity ,c.SchedRecur, 2 as JobType,c.CClass,c.CTypeRef,c.CJobTypeRef,c.CLocation,c.CSState,c.CMapCode, v.Subject,v.Location,v.Body,-1 as Locked,null,0,[dbo].[fnTimeColor](c.CustomerID)")
            b.AppendLine("		from tblCustomer c  join  dbo.tblJobAssigns a on a.CustomerId = c.Customerid join tblUser u on u.UserId = a.UserId join vwSchedBody v on c.CustomerId = v.Customerid left join dbo.vwJobTotals jt on c.CustomerId = jt.Customerid")
            b.AppendLine("		Where Deleted = 0  and CIsActive=-1  and SchedDate >= @StartDate and SchedDate <= @EndDate")
            b.AppendLine("--AdditionalCustomDate")
            b.AppendLine("	insert into @temp ")
            ' JobType 4 repeats each custom date for every assigned user. EventID comes from the
            ' assignment row, and the times come from the custom date.
            b.AppendLine("		Select c.CustomerID, a.ID as EventID,u.UFullName,u.UInitial as SchedUser,DateAdd(n,j.CustomStart  ,j.CustomDate) as SchedStart,DateAdd(n,j.CustomEnd  ,j.CustomDate) as SchedEnd,jt.Total,jt.Countof,jt.TaxableAmount,jt.NonTaxableAmount,(j.CustomEnd-j.CustomStart) as Duration,a.UserId as SchedUserId,c.SchedCallAhead,c.SchedConfirmed ,j.SchedColor,c.CListID ,c.RecordType   ")
            b.AppendLine("		,c.CSPostalCode,c.CFullName,c.CName,c.CPhone,c.CSCity ,c.SchedRecur, 4 as JobType,c.CClass,c.CTypeRef,c.CJobTypeRef,c.CLocation,c.CSState,c.CMapCode, v.Subject,v.Location,v.Body,-1 as Locked,null,0,[dbo].[fnTimeColor](a.ID)")
            b.AppendLine("		from tblCustomer c  join dbo.tblJobCustomDates j on c.CustomerId = j.CustomerId  join dbo.tblJobAssigns a on a.CustomerId = c.Customerid join tblUser u on u.UserId = a.UserId join vwSchedBody v on c.CustomerId = v.Customerid left join dbo.vwJobTotals jt on c.CustomerId = jt.Customerid")
            b.AppendLine("		Where Deleted = 0 and CIsActive=-1  and j.CustomDate >= @StartDate and j.CustomDate <= @EndDate")
            b.AppendLine("end")
            b.AppendLine("")
            ' The technician filter is checked first. When both strings are given, asset rows are
            ' filtered by SchedUserId, not by AssetID.
            b.AppendLine("if @TechString is not null")
            b.AppendLine("begin")
            b.AppendLine("	Declare @T Table(id int)")
            ' The list is split on commas, and each element must convert to int or the procedure
            ' raises a conversion error.
            b.AppendLine("	insert into @T Select convert(int,txt_value) from dbo.fnParseText2Table(@TechString,',')")
            ' SELECT INTO creates #temp with @temp's columns, holding only the rows whose
            ' SchedUserId is in the list.
            b.AppendLine("	Select * into #temp from @temp where SchedUserId in (Select ID from @T)")
            ' A CListID gets Linked -1 on all its rows when any filtered row with that CListID is
            ' an additional-employee copy (JobType 2), including that copy itself.
            b.AppendLine("	Update #temp set Linked = -1 where CListID in (Select a.ClistID from #temp a join #temp b on a.CListID = b.CListID where b.JobType in (2))")
            b.AppendLine("	Select * from #temp ")
            b.AppendLine("	order by UFullName , SchedStart ")
            b.AppendLine("end")
            b.AppendLine("else if @AssetsString is not null")
            b.AppendLine("begin")
            b.AppendLine("		Declare @A Table(id uniqueidentifier)")
            ' Each comma-separated element must convert to uniqueidentifier.
            b.AppendLine("		insert into @A Select convert(uniqueidentifier,txt_value) from dbo.fnParseText2Table(@AssetsString,',')")
            b.AppendLine("		Select * into #temp2 from @temp where AssetID in (Select ID from @A) ")
            b.AppendLine("		Select ClistID, COUNT(*) as [counter] into #temp3 from #temp2 group by CListID")
            ' For example, with three rows for one CListID and one row for another, only the first
            ' CListID's rows become Linked -1. A CListID with a single row stays 0.
            b.AppendLine("		Update #temp2 set Linked = -1 where CListID in (Select CListID from #temp3 where [counter] >1)")
            b.AppendLine("		Select * from #temp2")
            ' The asset view is ordered by asset, whereas the other two outputs are ordered by
            ' user name.
            b.AppendLine("		order by AssetID  , SchedStart")
            b.AppendLine("end")
            b.AppendLine("else")
            ' With no filter, every gathered row is returned and Linked stays 0 on all of them.
            b.AppendLine("	Select * from @temp order by UFullName , SchedStart")

            ' The procedure returns 0 on every path that reaches this point.
            b.AppendLine("return 0")
        End If
        Return b.ToString
    End Function

End Class
