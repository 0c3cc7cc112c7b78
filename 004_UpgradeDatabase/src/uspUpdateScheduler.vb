' Builds the script for a stored procedure that moves a scheduled item to a new date and time span
' and, for some kinds, a new technician or asset, choosing the table to change by @JobType. For
' customer-based kinds it reads the old schedule first and writes an audit row for each field that
' changed. The constructor registers the object name and both databases with TableBase and sets
' IsProc. Create_Table_Sql calls Drop_Object and returns the script only from version 1.0.181 on,
' otherwise an empty string.
Imports SSSettings.Common

Public Class uspUpdateScheduler
    Inherits TableBase


    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspUpdateScheduler", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim strSql As New Text.StringBuilder

        ' System.Version compares part by part, so "1.0.200" passes and "1.0.99" does not; a
        ' string that is not a version, or Nothing, throws before Drop_Object is reached.
        If New Version(pCheckVerision) >= New Version("1.0.181") Then
            Drop_Object()
            ' The header carries the current date and time, so the returned text differs on every
            ' call even for the same version.
            strSql.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            ' Every parameter except @EventID has a default, so a caller may pass only the id;
            ' with the default @JobType of 0 no branch below matches, and missing dates leave the
            ' computed times NULL.
            strSql.AppendLine("CREATE procedure [dbo].[uspUpdateScheduler](@EventID uniqueidentifier,@JobType int = 0,@StartDate DateTime = null,@EndDate DateTime = null,@TechID int=null,@LoginUser nvarchar(max) = null,@AssetsID uniqueidentifier = null,@OtherID uniqueidentifier = null)")
            strSql.AppendLine("as")
            strSql.AppendLine("begin")
            strSql.AppendLine("	declare @StartTime smallint,@EndTime smallint,@Schedule DateTime")
            strSql.AppendLine("	declare @OldStartTime smallint,@OldEndTime smallint,@OldSchedule DateTime,@oldUserID int")
            strSql.AppendLine("	declare @CListID nvarchar(50),@CustomerID uniqueidentifier")
            strSql.AppendLine("	declare @WOGenInvoice smallint")
            strSql.AppendLine("")
            ' Start and end become minutes past the start of the day, held in smallints; if
            ' fnDateOnly yields that day's midnight, 09:30 gives 570 and 17:00 gives 1020, and a
            ' NULL date gives NULL.
            strSql.AppendLine("	Set @StartTime = DATEDIFF(mi,dbo.fnDateOnly(@StartDate),@StartDate);")
            strSql.AppendLine("	Set @EndTime = DATEDIFF(mi,dbo.fnDateOnly(@EndDate),@EndDate);")
            strSql.AppendLine("	set @Schedule = dbo.fnDateOnly(@StartDate);")
            strSql.AppendLine("")
            ' Kinds 1 and 10 treat @EventID as a tblCustomer CustomerId; the old values are read
            ' first because the audit rows below compare against them.
            strSql.AppendLine("	if @JobType = 1 or @JobType = 10 --Job = 1, --ProspectJob = 10")
            strSql.AppendLine("	Begin ")
            strSql.AppendLine("	-- Get the old data for aduiting")
            strSql.AppendLine("		Select @ClistID = ClistID,@OldStartTime = [SchedStart],@OldEndTime = [SchedEnd],@OldSchedule = [SchedDate] ,@oldUserID = [SchedUserID]")
            strSql.AppendLine("			from tblCustomer")
            strSql.AppendLine("			Where CustomerId = @EventID;")
            strSql.AppendLine("		-- Check to see if Tech needs to be updated	")
            ' Only when a technician is passed is SchedUserId changed and audited; if the old user
            ' is NULL the inequality test is unknown and no audit row is written.
            strSql.AppendLine("		if @TechID is not null")
            strSql.AppendLine("		Begin")
            strSql.AppendLine("			Update tblCustomer set SchedDate = @Schedule ,SchedStart = @StartTime,SchedEnd = @EndTime,SchedUserId = @TechID")
            strSql.AppendLine("				Where CustomerId = @EventID;")
            strSql.AppendLine("			-- Update Aduit log	")
            strSql.AppendLine("			if not @TechID = @oldUserID ")
            strSql.AppendLine("				INSERT INTO [tblAuditLog] ([ALogin],[ARecordType],[ARecordID],[ARecordField],[AOldValue],[ANewValue]) ")
            strSql.AppendLine("					VALUES( @LoginUser, 'Customer', @ClistID,'SchedUserID', convert(nvarchar(20),@oldUserID) , convert(nvarchar(20),@TechID))")
            strSql.AppendLine("	        ")
            strSql.AppendLine("		end")
            ' Without BEGIN this ELSE covers only the next UPDATE, so the three audit checks and
            ' the invoice step after it run in both branches.
            strSql.AppendLine("		else")
            strSql.AppendLine("			Update tblCustomer set SchedDate = dbo.fnDateOnly(@StartDate),SchedStart = @StartTime,SchedEnd = @EndTime")
            strSql.AppendLine("				Where CustomerId = @EventID ")
            strSql.AppendLine("			if not @StartTime = @OldStartTime ")
            strSql.AppendLine("				INSERT INTO [tblAuditLog] ([ALogin],[ARecordType],[ARecordID],[ARecordField],[AOldValue],[ANewValue]) ")
            strSql.AppendLine("					VALUES( @LoginUser, 'Customer', @ClistID,'SchedStart', convert(nvarchar(20),@OldStartTime) , convert(nvarchar(20),@StartTime))")
            strSql.AppendLine("			if not @EndTime = @OldEndTime ")
            strSql.AppendLine("				INSERT INTO [tblAuditLog] ([ALogin],[ARecordType],[ARecordID],[ARecordField],[AOldValue],[ANewValue]) ")
            strSql.AppendLine("					VALUES( @LoginUser, 'Customer', @ClistID,'SchedEnd', convert(nvarchar(20),@OldEndTime) , convert(nvarchar(20),@EndTime))	")
            strSql.AppendLine("			if not @Schedule = @OldSchedule  ")
            strSql.AppendLine("				INSERT INTO [tblAuditLog] ([ALogin],[ARecordType],[ARecordID],[ARecordField],[AOldValue],[ANewValue]) ")
            strSql.AppendLine("					VALUES( @LoginUser, 'Customer', @ClistID,'SchedDate', convert(nvarchar(20),@OldSchedule) , convert(nvarchar(20),@Schedule))	")
            ' TOP 1 without ORDER BY reads whichever setup row SQL Server returns first; the
            ' ISNULL test below turns a missing row or a NULL flag into no invoice step.
            strSql.AppendLine("			select top 1 @WOGenInvoice = WOGenInvoice from dbo.tblSetup ")
            strSql.AppendLine("			if IsNull(@WOGenInvoice, 0) <> 0 ")
            ' The called procedure is only resolved when this line runs, so this procedure can be
            ' created before it exists but fails at call time if it is still absent.
            strSql.AppendLine("				exec dbo.uspGenerateInvoiceNumber @EventID, @Schedule ")
            strSql.AppendLine("	End")
            ' Kind 2 treats @EventID as a tblJobAssigns Id; it reassigns that row and reschedules
            ' the customer it belongs to, auditing only the schedule fields.
            strSql.AppendLine("	else if @JobType = 2--AdditionalEmpoyee = 2,")
            strSql.AppendLine("	Begin")
            strSql.AppendLine("	-- Get the old data for aduiting	")
            strSql.AppendLine("		Select @Customerid = tblCustomer.CustomerId, @ClistID = tblCustomer.[ClistID],@OldStartTime = tblCustomer.[SchedStart],@OldEndTime = tblCustomer.[SchedEnd],@OldSchedule = tblCustomer.[SchedDate],@oldUserID = tblJobAssigns.[UserId]")
            strSql.AppendLine("			from tblCustomer join tblJobAssigns on tblCustomer.CustomerId =  tblJobAssigns.CustomerID")
            strSql.AppendLine("			Where tblJobAssigns.Id = @EventID;")
            ' UserId is set even when @TechID was not passed, so calling without a technician
            ' leaves the assignment NULL.
            strSql.AppendLine("		Update tblJobAssigns SET UserId = @TechID ")
            strSql.AppendLine("			Where ID = @EventID")
            strSql.AppendLine("		Update tblCustomer set SchedDate = dbo.fnDateOnly(@StartDate),SchedStart = @StartTime,SchedEnd = @EndTime")
            strSql.AppendLine("			Where CustomerId = @CustomerID")
            strSql.AppendLine("		if not @StartTime = @OldStartTime ")
            strSql.AppendLine("			INSERT INTO [tblAuditLog] ([ALogin],[ARecordType],[ARecordID],[ARecordField],[AOldValue],[ANewValue]) ")
            strSql.AppendLine("				VALUES( @LoginUser, 'Customer', @ClistID,'SchedStart', convert(nvarchar(20),@OldStartTime) , convert(nvarchar(20),@StartTime))")
            strSql.AppendLine("		if not @EndTime = @OldEndTime ")
            strSql.AppendLine("			INSERT INTO [tblAuditLog] ([ALogin],[ARecordType],[ARecordID],[ARecordField],[AOldValue],[ANewValue]) ")
            strSql.AppendLine("				VALUES( @LoginUser, 'Customer', @ClistID,'SchedEnd', convert(nvarchar(20),@OldEndTime) , convert(nvarchar(20),@EndTime))	")
            strSql.AppendLine("		if not @Schedule = @OldSchedule  ")
            strSql.AppendLine("			INSERT INTO [tblAuditLog] ([ALogin],[ARecordType],[ARecordID],[ARecordField],[AOldValue],[ANewValue]) ")
            strSql.AppendLine("				VALUES( @LoginUser, 'Customer', @ClistID,'SchedDate', convert(nvarchar(20),@OldSchedule) , convert(nvarchar(20),@Schedule))")
            strSql.AppendLine("	End")
            ' Kind 3 treats @EventID as a tblJobCustomDates id and sets the date, times and user
            ' in one step without auditing.
            strSql.AppendLine("	else if @JobType = 3 --CustomDate = 3,")
            strSql.AppendLine("	Begin")
            strSql.AppendLine("			Update tblJobCustomDates SET CustomDate = @Schedule, CustomStart = @StartTime,CustomEnd = @EndTime, CustomUserId = @TechID ")
            strSql.AppendLine("				Where  id = @EventID ")
            strSql.AppendLine("	End")
            ' Kinds 4 and 5, and any kind not tested here, change nothing.
            strSql.AppendLine("	--AdditionalCustomDate = 4, do nothing")
            strSql.AppendLine("	--History = 5, do nothing")
            ' Kinds 6 and 7 treat @EventID as a tblCorrespondence Id and move its due date, times
            ' and assignee.
            strSql.AppendLine("	else if @JobType = 6 or @JobType = 7 --Reminder = 6,--PhoneCall = 7,")
            strSql.AppendLine("	begin")
            strSql.AppendLine("	 UPDATE tblCorrespondence SET XDueDate = @Schedule, XDueTime = @StartTime , XDueEnd = @EndTime, XAssignedTo = @TechID")
            strSql.AppendLine("        WHERE Id =  @EventID")
            strSql.AppendLine("	end")
            strSql.AppendLine("")
            ' Kind 8 treats @EventID as a tblAssetUsage Id, reschedules and audits the linked
            ' customer, and swaps the asset only when @AssetsID is given.
            strSql.AppendLine("	else if @JobType = 8 --AssetUsage = 8,")
            strSql.AppendLine("	begin")
            strSql.AppendLine("		Select @Customerid = tblCustomer.CustomerId, @ClistID = tblCustomer.[ClistID],@OldStartTime = tblCustomer.[SchedStart],@OldEndTime = tblCustomer.[SchedEnd],@OldSchedule = tblCustomer.[SchedDate]")
            strSql.AppendLine("			from tblCustomer join tblAssetUsage on tblCustomer.CustomerId =  tblAssetUsage.CustomerID")
            strSql.AppendLine("			Where tblAssetUsage.Id = @EventID;")
            strSql.AppendLine("			Update tblCustomer set SchedDate = dbo.fnDateOnly(@StartDate),SchedStart = @StartTime,SchedEnd = @EndTime")
            strSql.AppendLine("			Where CustomerId = @CustomerID")
            strSql.AppendLine("		if not @StartTime = @OldStartTime ")
            strSql.AppendLine("			INSERT INTO [tblAuditLog] ([ALogin],[ARecordType],[ARecordID],[ARecordField],[AOldValue],[ANewValue]) ")
            strSql.AppendLine("				VALUES( @LoginUser, 'Customer', @ClistID,'SchedStart', convert(nvarchar(20),@OldStartTime) , convert(nvarchar(20),@StartTime))")
            strSql.AppendLine("		if not @EndTime = @OldEndTime ")
            strSql.AppendLine("			INSERT INTO [tblAuditLog] ([ALogin],[ARecordType],[ARecordID],[ARecordField],[AOldValue],[ANewValue]) ")
            strSql.AppendLine("				VALUES( @LoginUser, 'Customer', @ClistID,'SchedEnd', convert(nvarchar(20),@OldEndTime) , convert(nvarchar(20),@EndTime))	")
            strSql.AppendLine("		if not @Schedule = @OldSchedule  ")
            strSql.AppendLine("			INSERT INTO [tblAuditLog] ([ALogin],[ARecordType],[ARecordID],[ARecordField],[AOldValue],[ANewValue]) ")
            strSql.AppendLine("				VALUES( @LoginUser, 'Customer', @ClistID,'SchedDate', convert(nvarchar(20),@OldSchedule) , convert(nvarchar(20),@Schedule))	 	")
            strSql.AppendLine("		if @AssetsID is not null")
            strSql.AppendLine("				UPDATE tblAssetUsage SET AssetId = @AssetsID ")
            strSql.AppendLine("					WHERE Id = @EventID")
            strSql.AppendLine("	End")
            ' Kind 9 uses two ids: @OtherID picks the tblJobCustomDates row to move and @EventID
            ' the tblAssetUsage row whose asset may change; no user is set.
            strSql.AppendLine("	else if @JobType = 9 --AssetUsageCustomDate = 9,")
            strSql.AppendLine("	begin")
            strSql.AppendLine("		Update tblJobCustomDates SET CustomDate = @Schedule, CustomStart = @StartTime,CustomEnd = @EndTime")
            strSql.AppendLine("				Where  id = @OtherID")
            strSql.AppendLine("		if @AssetsID is not null")
            strSql.AppendLine("				UPDATE tblAssetUsage SET AssetId = @AssetsID ")
            strSql.AppendLine("					WHERE Id = @EventID")
            strSql.AppendLine("	End")
            strSql.AppendLine("end")
        End If
        Return (strSql.ToString)
    End Function


End Class
