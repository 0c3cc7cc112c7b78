''' <summary>
''' Builds the script for a stored procedure that decides which fleet devices need their reminders
''' re-sent and stages those reminders in raldaVia_Reminders. Create_Table_Sql drops the existing
''' procedure and returns the script only from version 1.0.182. The script computes a due-date
''' window, purges failed and orphaned staging rows, and returns devices whose reminder permission
''' was revoked. It then walks each permitted device, compares the reminders it should have against
''' what is staged, and stages additions, changes and removals. A second result set lists the staged
''' devices with the check that triggered each.
''' </summary>
Public Class uspiFleetRemindersRefresh
    Inherits TableBase

    ''' <summary>
    ''' Passes the procedure name and both databases to the base class, then flags the object as a
    ''' procedure.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspiFleetRemindersRefresh", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        ' Version compares numerically part by part, and below 1.0.182 nothing is dropped or
        ' appended.
        If New Version(pCheckVerision) >= New Version("1.0.182") Then
            Drop_Object()
            sb.AppendLine("create procedure dbo.uspiFleetRemindersRefresh as") '1.0.182

            sb.AppendLine("/* trgCorrespondenceReminders on tblCorrespondence will update IsChanged in raldaVia_Reminders.  NT Service will update DoUpload in raldaVia_Reminders.")
            sb.AppendLine("This procedure is the primary manager of data in table raldaVia_Reminders.  It will determine when that data needs refreshed for each device.")
            sb.AppendLine("Reminders (correspondences with XType in 1, 2) for a device will be sent in partial sets as new ones are added or existing ones are updated or deleted.")
            sb.AppendLine("Add/updates are one kind of set and deletes are the other kind of set.")
            sb.AppendLine("NT Service will call uspiFleetRemindersForDevice for each device to upload what is needed.")
            sb.AppendLine("")
            sb.AppendLine("Here are some of the concepts in more detail:")
            sb.AppendLine("1. Existing code that removes devices will also remove data from raldaVia_Reminders for those devices and the web app server will do likewise.")
            sb.AppendLine("2. This procedure will first clean raldaVia_Reminders by deleting all records with DoUpload = 1 which indicates a prior upload failed for some reason and those records should be refreshed.")
            sb.AppendLine("3. This procedure will loop all active devices that do not have permission but do have related records in raldaVia_Reminders.  This indicates they had permission but it was revoked.")
            sb.AppendLine("    a. This procedure will return a recordset of these devices always, even when it is empty.")
            sb.AppendLine("    b. This procedure will not clean those related records, that will be left up to NT after it has successfully notified the web app to do the same and received a success response from the web app.")
            sb.AppendLine("4. This procedure will loop active devices that do have permission to determine if their collection of reminders needs refreshed/uploaded to the web app.")
            sb.AppendLine("    For each active device with permission:")
            sb.AppendLine("    a. Build a complete collection of reminders (correspondences in 1, 2) that should be on the device complete with all the data that should go in raldaVia_Reminders.")
            sb.AppendLine("        This includes implementing the scheduled time window, XComplete value, reminder assignment, and job assignment criteria for selecting the records.")
            sb.AppendLine("    b. If CorrespondenceIds exist in the new collection that do not exist in raldaVia_Reminders (new ones), or vice versa (deleted ones), refresh raldaVia_Reminders records for this device.")
            sb.AppendLine("    c. If the collections of CorrespondenceIds are equal but RowVer values have changed and IsChanged = 1, refresh raldaVia_Reminders records for this device.")
            sb.AppendLine("       Note that RowVer changes on update statement whether any value changed or not.  Also, there are some column value updates we don't care about.")
            sb.AppendLine("    d. See if this device has never had a reminder list uploaded and needs an empty one to establish the database schema on the device.")
            sb.AppendLine("    e. None of the prior conditions indicated this device needs reminders refreshed - continue to the next loop iteration.")
            sb.AppendLine("")
            sb.AppendLine("Choose is 1-based, select where r.XType in (1, 2):")
            sb.AppendLine("    Choose([XType],'Phone Call','Reminder','Letter/Post Card','Picture','Text Message','Attachment','QA Survey','Fax','','E-Mail')")
            sb.AppendLine("*/")

            sb.AppendLine("begin")
            sb.AppendLine("")
            sb.AppendLine("set nocount on;")
            sb.AppendLine("")
            sb.AppendLine("--Determine scheduling window the same as uspiFleetJobsNew; just don't optionally update raldaVia_Settings MinSendDate.")
            sb.AppendLine("declare @minFromDate datetime, @fromdate datetime, @todate datetime;")
            sb.AppendLine("declare @now datetime; set @now = getdate();")
            sb.AppendLine("set @minFromDate = (select top 1 MinSendDate from dbo.raldaVia_Settings);")
            sb.AppendLine("if @minFromDate is null")
            sb.AppendLine("begin")
            ' With no settings row or a null MinSendDate, the lower bound defaults to midnight
            ' today. datediff(day, 0, @now) counts whole days since the datetime base, and
            ' assigning that count to a datetime gives today's date with no time.
            sb.AppendLine("    set @minFromDate = datediff(day, 0, @now);")
            sb.AppendLine("    --update dbo.raldaVia_Settings set MinSendDate = @minFromDate;")
            sb.AppendLine("end")
            sb.AppendLine("")
            ' This is the same day arithmetic shifted by 60: the count of days since day 60 of the
            ' base equals today's count minus 60, so @fromdate is midnight 60 days ago. It is
            ' raised to @minFromDate when that is later, so a MinSendDate 10 days ago wins over
            ' the 60-day default.
            sb.AppendLine("set @fromdate = datediff(day, 60, @now);")
            sb.AppendLine("if @fromdate < @minFromDate set @fromdate = @minFromDate;")
            sb.AppendLine("")
            ' Example: NumberOfDays = 7 and now is day D at 10:30 gives D+6 at midnight. Adding
            ' 86399 seconds, one short of a full day, makes it D+6 23:59:59, so BETWEEN covers the
            ' whole last day. With no raldaVia_Settings row, @todate stays null and the BETWEEN
            ' filters select no reminders.
            sb.AppendLine("select top 1 @todate = dateadd(day, (NumberOfDays - 1), datediff(day, 0, @now)) from dbo.raldaVia_Settings;")
            ' This keeps the window from inverting. If MinSendDate lies three days ahead and
            ' NumberOfDays is 1, @todate would be today, so it is moved to the @fromdate day and
            ' the window covers that single day.
            sb.AppendLine("if (@todate < @fromdate) set @todate = @fromdate;")
            sb.AppendLine("set @todate = dateadd(second, 86399, @todate);")
            sb.AppendLine("")
            sb.AppendLine("--Add/Update raldaVia_Reminders that failed to send are considered possibly obsolete and will be recreated - delete them.  Ones flagged as deleted exist only in raldaVia_Reminders - keep until successful.")
            ' These rows vanish from raldaVia_Reminders, so the device's reminders that still
            ' qualify look new to the step 1 check below and are staged again in this same run.
            sb.AppendLine("delete dbo.raldaVia_Reminders where DoUpload = 1 and IsDeleted = 0;")
            sb.AppendLine("")
            sb.AppendLine("--Assure raldaVia_Reminders orphaned by deleted devices have been cleaned up.")
            ' A left join with a null match finds staging rows whose DeviceId no longer exists in
            ' tbliFleetDeviceSetup.
            sb.AppendLine("delete r from dbo.raldaVia_Reminders r left join dbo.tbliFleetDeviceSetup s on r.DeviceId = s.Id where s.Id is null;")
            sb.AppendLine("")
            sb.AppendLine("--Get all active devices that do not have permission but do have related records in raldaVia_Reminders (permission was revoked) and return the results to NT Service.")
            sb.AppendLine("--NT should pass this to the web app and then delete related raldaVia_Reminders records upon success.")
            ' This result set is returned before the device list at the end, so a reader gets the
            ' revoked devices first.
            sb.AppendLine("select s.Id, s.HandsetNumber")
            sb.AppendLine("from dbo.tbliFleetDeviceSetup s")
            sb.AppendLine("where exists(select * from dbo.tblUser where raldaViaDevice = s.Id and UDeleted = 0 and UIsActive <> 0 and raldaViaEnabledPhoneCallsReminders = 0)")
            sb.AppendLine("    and exists(select * from dbo.raldaVia_Reminders where DeviceId = s.Id)")
            sb.AppendLine("")
            sb.AppendLine("--Collect active devices with reminder permission.")
            sb.AppendLine("declare @act table(id uniqueidentifier, hn nvarchar(255), usr int);")
            sb.AppendLine("insert @act(id, hn, usr)")
            sb.AppendLine("select s.Id, s.HandsetNumber, u.UserId")
            sb.AppendLine("from dbo.tbliFleetDeviceSetup s")
            ' Cross apply drops devices with no active, permitted user. Top 1 keeps one row per
            ' device even when several users qualify, and supplies the single UserId used for
            ' direct assignment.
            sb.AppendLine("cross apply (select top 1 UserId from dbo.tblUser where raldaViaDevice = s.Id and UDeleted = 0 and UIsActive <> 0 and raldaViaEnabledPhoneCallsReminders <> 0) u")
            sb.AppendLine("")
            sb.AppendLine("--Additional main loop variables.")
            sb.AppendLine("declare @id uniqueidentifier, @hn nvarchar(255), @usr int, @step int;")
            sb.AppendLine("declare @u table(DeviceId uniqueidentifier, HandsetNumber nvarchar(255), Step int);")
            sb.AppendLine("declare @rem table(DeviceId uniqueidentifier, CorrespondenceId uniqueidentifier, RowVer binary(8))")
            sb.AppendLine("")
            sb.AppendLine("--The main loop.  Build a collection of devices for which NT will upload reminder updates, and stage the actual reminder data in raldaVia_Reminders.")
            ' Each device is read and then deleted from @act, so every device is processed once
            ' and the loop ends when the table is empty.
            sb.AppendLine("while exists(select * from @act)")
            sb.AppendLine("begin")
            sb.AppendLine("    select top 1 @id = id, @hn = hn, @usr = usr from @act;")
            sb.AppendLine("    delete @act where id = @id;")
            sb.AppendLine("")
            sb.AppendLine("    --Clean up from the last iteration.")
            ' @rem holds only the current device's expected reminders, and clearing it here stops
            ' one device's list from leaking into the next comparison.
            sb.AppendLine("    delete @rem;")
            sb.AppendLine("")
            sb.AppendLine("    --Reminders assigned directly to the device user.")
            sb.AppendLine("    insert @rem(DeviceId, CorrespondenceId, RowVer)")
            sb.AppendLine("    select @id, Id, RowVer")
            sb.AppendLine("    from dbo.tblCorrespondence")
            ' BETWEEN is inclusive at both ends, which is why @todate was pushed to 23:59:59 of
            ' its last day.
            sb.AppendLine("    where XAssignedTo = @usr and XType in (1, 2) and XComplete = 0 and XDueDate BETWEEN @fromdate AND @todate")
            sb.AppendLine("")
            sb.AppendLine("    --Reminders not assigned directly to the device user but are assigned to an active job the user is on.")
            sb.AppendLine("    --Note that active jobs fall off the devices after 60 days old on the web app server but not locally in raldaVia_Jobs.")
            sb.AppendLine("    --Therefore, this filters by two criteria:")
            sb.AppendLine("    -- 1. The job is active on the device in raldaVia_Jobs, whether it has been successfully sent to the web app server yet or not.")
            sb.AppendLine("    -- 2. The reminder scheduling is in the scheduled time window.")
            sb.AppendLine("    insert @rem(DeviceId, CorrespondenceId, RowVer)")
            ' The left join to @rem with a null check skips reminders already added as direct
            ' assignments. DISTINCT collapses the duplicates that arise when a customer has
            ' several active jobs on this handset.
            sb.AppendLine("    select DISTINCT @id, c.Id, c.RowVer")
            sb.AppendLine("    from dbo.tblCorrespondence c join dbo.raldaVia_Jobs j on c.CustomerId = j.CustomerId left join @rem r on r.DeviceId = @id and r.CorrespondenceId = c.Id")
            sb.AppendLine("    where c.XAssignedTo <> @usr and c.XType in (1, 2) and c.XComplete = 0 and c.XDueDate between @fromdate and @todate and j.HandsetNumber = @hn and j.ToBeRemoved = 0 and r.DeviceId is null")
            sb.AppendLine("")
            sb.AppendLine("    --Comparisons between what should be on the device and what may have changed.")
            ' The checks run in order, and the first true one sets @step and jumps to staging, so
            ' a device with both new and changed reminders is reported as step 1.
            sb.AppendLine("    if exists(select * from @rem r left join dbo.raldaVia_Reminders c on r.CorrespondenceId = c.CorrespondenceId and c.DeviceId = @id where c.CorrespondenceId is null) begin set @step = 1; goto dorefresh; end --reminders added")
            ' A RowVer difference alone is not enough: IsChanged must also be set, so updates that
            ' leave it at 0 cause no refresh.
            sb.AppendLine("    if exists(select * from @rem r join dbo.raldaVia_Reminders c on r.CorrespondenceId = c.CorrespondenceId and c.DeviceId = @id where r.RowVer <> c.RowVer and c.IsChanged <> 0) begin set @step = 2; goto dorefresh; end --reminders changed")
            ' Rows flagged IsDeleted stay in raldaVia_Reminders and are not in @rem, so this check
            ' keeps firing for the device until NT deletes them.
            sb.AppendLine("    if exists(select * from dbo.raldaVia_Reminders r left join @rem c on r.CorrespondenceId = c.CorrespondenceId where r.DeviceId = @id and c.CorrespondenceId is null) begin set @step = 3; goto dorefresh; end --reminders removed - deleted, unassigned, or aged")
            ' A device with no reminders and ReminderListUploaded = 0 is still listed here, with
            ' nothing staged for it.
            sb.AppendLine("    if exists(select * from dbo.tbliFleetDeviceSetup where Id = @id and ReminderListUploaded = 0) begin set @step = 4; goto dorefresh; end --reminder schema never uploaded")
            sb.AppendLine("")
            ' continue jumps back to the while test and skips the staging block, which is reached
            ' only through goto.
            sb.AppendLine("    continue;")
            sb.AppendLine("")
            sb.AppendLine("dorefresh:")
            ' @u gets one row per refreshed device, holding the step of the first check that
            ' matched.
            sb.AppendLine("    insert @u(DeviceId, HandsetNumber, Step) values(@id, @hn, @step);")
            sb.AppendLine("")
            sb.AppendLine("    --reminders changed, NT will set DoUpload = 0 after upload success")
            sb.AppendLine("    --The join back to tblCorrespondence RowVer is to confirm the reminder wasn't changed asynchronously while this procedure was running.")
            ' The three staging statements that follow run whatever @step is, so a device flagged
            ' for additions also gets its changes and removals staged.
            sb.AppendLine("    update c set RowVer = r.RowVer, IsChanged = 0, DoUpload = 1")
            sb.AppendLine("    from @rem r join dbo.raldaVia_Reminders c on r.CorrespondenceId = c.CorrespondenceId and c.DeviceId = @id join dbo.tblCorrespondence d on r.CorrespondenceId = d.Id")
            ' If tblCorrespondence.RowVer moved on since @rem was built, the row keeps IsChanged
            ' set and its old RowVer, so the step 2 check catches it on a later run.
            sb.AppendLine("    where r.RowVer <> c.RowVer and c.IsChanged <> 0 and r.RowVer = d.RowVer")
            sb.AppendLine("")
            sb.AppendLine("    --reminders added, NT will set DoUpload = 0 after upload success")
            sb.AppendLine("    insert dbo.raldaVia_Reminders (DeviceId, CorrespondenceId, RowVer, DoUpload)")
            sb.AppendLine("    select r.DeviceId, r.CorrespondenceId, r.RowVer, 1")
            ' This uses the same left-join test as the step 1 check, so the reminders that check
            ' found are the ones inserted.
            sb.AppendLine("    from @rem r left join dbo.raldaVia_Reminders c on r.CorrespondenceId = c.CorrespondenceId and c.DeviceId = @id where c.CorrespondenceId is null")
            sb.AppendLine("")
            sb.AppendLine("    --reminders removed, NT will delete these raldaVia_Reminders records after upload success")
            sb.AppendLine("    update r set IsDeleted = 1, DoUpload = 1")
            ' Rows already flagged IsDeleted are flagged again. Rows inserted just above are in
            ' @rem, so they are never marked.
            sb.AppendLine("    from dbo.raldaVia_Reminders r left join @rem c on r.CorrespondenceId = c.CorrespondenceId where r.DeviceId = @id and c.CorrespondenceId is null")
            sb.AppendLine("")
            sb.AppendLine("end --while exists(select * from @act)")
            sb.AppendLine("")
            sb.AppendLine("--Updated reminder data in raldaVia_Reminders is staged.  Return the collection of affected devices, if any, to NT Service.")
            sb.AppendLine("--NT will call uspiFleetRemindersForDevice for each one to build data for upload to the web app server.")
            ' This is selected after the loop, so the second result set lists every staged device
            ' at once and is returned even when no device needed a refresh.
            sb.AppendLine("select DeviceId, HandsetNumber, Step from @u;")
            sb.AppendLine("")
            sb.AppendLine("end")
        End If
        Return sb.ToString
    End Function

End Class
