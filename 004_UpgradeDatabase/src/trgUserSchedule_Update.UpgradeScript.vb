''' <summary>
''' Generates the update trigger on tblUser. The trigger first rejects any handset already held
''' by another user. It then, for each updated user, flags raldaVia jobs and archives handset
''' assignments and calendar credentials.
''' </summary>
Public Class trgUserSchedule_Update
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgUserSchedule_Update", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim mScript As New System.Text.StringBuilder
        ' The script is generated only for version 1.0.158 and later. For example, "1.0.157"
        ' leaves the builder empty, while "1.0.158" or "2.0" produce the full trigger. Drop_Object
        ' is called only on the generating path.
        If (Version.Parse(pCheckVerision) >= Version.Parse("1.0.158")) Then
            Drop_Object()
            mScript.AppendLine("Create TRIGGER [dbo].[trgUserSchedule_Update]")
            mScript.AppendLine("    ON  [dbo].[tblUser]")
            mScript.AppendLine("    For UPDATE")
            mScript.AppendLine("AS ")
            mScript.AppendLine("BEGIN")
            mScript.AppendLine("")
            mScript.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
            mScript.AppendLine("    if not exists(select * from inserted) and not exists(select * from deleted) return;")
            mScript.AppendLine("")
            mScript.AppendLine("    --JQD: I believe RollBack rolls back all the changes that fired this trigger and changes made in the trigger prior to RollBack but would not roll back any subsequent changes made in this trigger.")
            mScript.AppendLine("    --The original would RollBack if one of the inserted raldaViaDevice matched an existing assignment to another user.")
            mScript.AppendLine("    --It would do this after optionally setting some raldaViaDevice to null so RollBack would undo that.")
            mScript.AppendLine("    --It would also continue on and flag jobs to be removed in spite of the RollBack which could cause jobs to be removed/resent even though all related changes were rolled back.")
            mScript.AppendLine("    ")
            mScript.AppendLine("    --This seems to imply that if RollBack is initiated, then there will be no changes that require flagging any jobs to be removed or any need to set an raldaViaDevice = null.")
            mScript.AppendLine("    --I will loop all changed records.  If any one of them assigns a handset number already in use, I will RollBack and return.")
            mScript.AppendLine("    --If none of them assign a handset number already in use, I will loop all changed records again to check for inactivated users and raldaVia jobs that need flagged to be removed.")
            mScript.AppendLine("    ")
            mScript.AppendLine("    set nocount on;")
            mScript.AppendLine("    declare @handsetNumber nvarchar(255)")
            mScript.AppendLine("    declare @raldaViaDevice uniqueidentifier")
            mScript.AppendLine("    declare @id int")
            mScript.AppendLine("    declare @t table(id int)")
            mScript.AppendLine("    declare @calId nvarchar(512)")
            mScript.AppendLine("    declare @calEMail nvarchar(255)")
            mScript.AppendLine("    declare @date datetime")
            mScript.AppendLine("")
            ' UPDATE() is true for every row of the statement when raldaViaDevice appears in the
            ' SET list, even if no value actually changed. When it is false, the duplicate check
            ' is skipped entirely.
            mScript.AppendLine("    if update(raldaViaDevice) --raldaViaDevice was included in the update statement")
            mScript.AppendLine("    begin")
            mScript.AppendLine("        insert @t(id) select UserId from deleted")
            mScript.AppendLine("        while exists(select 1 from @t)")
            mScript.AppendLine("        begin")
            mScript.AppendLine("            select top 1 @id = id from @t")
            mScript.AppendLine("            delete @t where id = @id")
            mScript.AppendLine("            ")
            mScript.AppendLine("            set @raldaViaDevice = (select raldaViaDevice from inserted where UserId = @id)")
            ' By trigger time tblUser already holds the new values, so the row being checked would
            ' match itself; UserId <> @id excludes it. Example: user 2 holds device D and user 1
            ' is set to D. tblUser then has two rows with D, user 2 matches, and the statement is
            ' rejected. If one statement sets both users to D, each matches the other and the
            ' whole statement is rejected.
            mScript.AppendLine("            if @raldaViaDevice is not null and exists(select 1 from tblUser where UserId <> @id and raldaViaDevice = @raldaViaDevice)")
            mScript.AppendLine("            begin")
            mScript.AppendLine("                RAISERROR (N'The Handset number is already in use', 14, 1)")
            mScript.AppendLine("                ")
            mScript.AppendLine("                --this should roll back everything and should not require removing raldaVia jobs or messing with GCal events")
            ' The return ends the trigger before the second pass, so no user in the statement gets
            ' any job flagging, device clearing, archiving or calendar handling, and the setup
            ' change at the end is not logged.
            mScript.AppendLine("                RollBack")
            mScript.AppendLine("                return")
            mScript.AppendLine("            end")
            mScript.AppendLine("        end")
            mScript.AppendLine("    end")
            mScript.AppendLine("")
            mScript.AppendLine("    delete from @t")
            ' The second pass covers every updated user, whether or not raldaViaDevice was in
            ' the update statement.
            mScript.AppendLine("    insert @t(id) select UserId from deleted")
            ' This second walk is a separate queue pass over the same updated user ids. It runs
            ' only after every row has passed the duplicate-handset check.
            mScript.AppendLine("    while exists(select 1 from @t)")
            mScript.AppendLine("    begin")
            mScript.AppendLine("        select top 1 @id = id from @t")
            mScript.AppendLine("        delete @t where id = @id")
            mScript.AppendLine("")
            ' This checks the new row state: an inactive user who still has a device. A user who
            ' was already inactive and keeps a device also lands here whenever any column of that
            ' row is updated.
            mScript.AppendLine("        if exists(select 1 from inserted where UserId = @id and UIsActive = 0 and raldaViaDevice is not null)")
            mScript.AppendLine("        begin")
            mScript.AppendLine("            --do not allow inactive user to be assigned a device, this could require removing raldaVia jobs")
            ' This runs even when the update did not touch raldaViaDevice, and reactivating the
            ' user later does not restore the device.
            mScript.AppendLine("            update tblUser set raldaViaDevice = null where Userid = @id")
            mScript.AppendLine("            ")
            mScript.AppendLine("            --Unlike the test a little below, this test does not require that raldaViaDevice changed.  Likely UIsActive changed.")
            ' This tests only the old row. If the user held device D before the update, D's jobs
            ' are flagged, whether the update deactivated the user or assigned D to an already
            ' inactive user.
            mScript.AppendLine("            if exists(select 1 from inserted i join deleted d on i.UserId = d.UserId and d.UserId = @id and d.raldaViaDevice is not null)")
            mScript.AppendLine("            begin")
            mScript.AppendLine("                --This should be the record we just set raldaViaDevice = null above.")
            ' SET with a subquery assigns null when the join finds no row, so a value left over
            ' from an earlier user never carries into this one. A device id with no
            ' tbliFleetDeviceSetup row therefore flags nothing.
            mScript.AppendLine("                set @handsetNumber = (select top 1 s.HandSetNumber from deleted d join tbliFleetDeviceSetup s on s.id = d.raldaViaDevice where d.UserId = @id)")
            mScript.AppendLine("                if @handsetNumber is not null")
            mScript.AppendLine("                    update raldaVia_jobs set ToBeRemoved = 1 where HandsetNumber = @handsetNumber and ToBeRemoved = 0")
            mScript.AppendLine("            end")
            mScript.AppendLine("        end")
            ' Because of the else, the device-change handling below runs only for users who did
            ' not hit the inactive-with-device branch above.
            mScript.AppendLine("        else if update(raldaViaDevice) --raldaViaDevice was included in the update statement")
            mScript.AppendLine("        begin")
            ' Example: the old device is D and the new device is E. D's handset jobs are flagged,
            ' and the new handset is handled in the archive step that follows.
            mScript.AppendLine("            if exists(select 1 from inserted i join deleted d on i.UserId = d.UserId and d.UserId = @id and d.raldaViaDevice is not null and d.raldaViaDevice <> isnull(i.raldaViaDevice, '00000000-0000-0000-0000-000000000000'))")
            mScript.AppendLine("            begin")
            mScript.AppendLine("                --The raldaViaDevice changed FROM a non-null value to something different.")
            mScript.AppendLine("                set @handsetNumber = (select top 1 s.HandSetNumber from deleted d join tbliFleetDeviceSetup s on s.id = d.raldaViaDevice where d.UserId = @id)")
            mScript.AppendLine("                if @handsetNumber is not null")
            mScript.AppendLine("                    update raldaVia_jobs set ToBeRemoved = 1 where HandsetNumber = @handsetNumber and ToBeRemoved = 0")
            mScript.AppendLine("            end")
            mScript.AppendLine("")
            mScript.AppendLine("            --Add handset assignment archive for improved raldaVia activity processing.")
            ' SELECT @var = ... leaves the variable unchanged when no row matches, unlike SET @var
            ' = (subquery). The explicit reset keeps the previous user's device from being
            ' archived under this user.
            mScript.AppendLine("            set @raldaViaDevice = null")
            mScript.AppendLine("            select @raldaViaDevice = i.raldaViaDevice from inserted i join deleted d on i.UserId = d.UserId and d.UserId = @id and i.raldaViaDevice is not null and i.raldaViaDevice <> isnull(d.raldaViaDevice, '00000000-0000-0000-0000-000000000000')")
            mScript.AppendLine("            if @raldaViaDevice is not null")
            mScript.AppendLine("            begin")
            mScript.AppendLine("                --raldaViaDevice changed TO a non-null value from something different.")
            mScript.AppendLine("                set @handsetNumber = (select top 1 s.HandSetNumber from inserted i join tbliFleetDeviceSetup s on s.id = i.raldaViaDevice where i.UserId = @id)")
            mScript.AppendLine("                if @handsetNumber is not null")
            mScript.AppendLine("                    if exists(select 1 from tbliFleetDSArchive where HandsetNumber = @handsetNumber)")
            ' tbliFleetDSArchive keeps one row per HandsetNumber that points at the latest user.
            ' Example: handset H is archived for user 1; when user 2 is given H, the same row is
            ' moved to user 2 rather than adding a second row.
            mScript.AppendLine("                        update tbliFleetDSArchive set UserId = @id where HandsetNumber = @handsetNumber")
            mScript.AppendLine("                    else")
            mScript.AppendLine("                        insert tbliFleetDSArchive(HandsetNumber, UserId) values(@handsetNumber, @id)")
            mScript.AppendLine("            end")
            mScript.AppendLine("        end")
            mScript.AppendLine("")
            mScript.AppendLine("        --GCal considerations")
            ' This matches only a transition, active to inactive or not deleted to deleted, for a
            ' user who still has a CalendarId. Re-saving a user who is already inactive does not
            ' fire it again.
            mScript.AppendLine("        if exists(select 1 from inserted i join deleted d on i.UserId = d.UserId and i.UserId = @id and i.CalendarId is not null and ((d.UIsActive <> 0 and i.UIsActive = 0) or (d.UDeleted = 0 and i.UDeleted <> 0)))")
            mScript.AppendLine("        begin")
            mScript.AppendLine("            --A user with a calendar was just inactivated or deleted, delete all active events for this user.  Leave ones that are completed alone.  Ignore the modified flag.")
            ' This marks the user's open events on every calendar, not only the current
            ' CalendarId, and leaves completed events untouched.
            mScript.AppendLine("            update tblGCalEvents set EventDeleted = 1 where EventDeleted = 0 and EventCompleted = 0 and UserId = @id")
            mScript.AppendLine("")
            mScript.AppendLine("            --Archive the calendar credentials, then free up GCI license consumption.")
            ' The calendar id comes from the new row, but the archived values come from the
            ' deleted rows, so the stored credentials are the ones held before this statement.
            mScript.AppendLine("            set @calId = (select CalendarId from inserted where UserId = @id)")
            mScript.AppendLine("            if exists(select 1 from tblUserCalAuthArchive where UserId = @id and CalendarId = @calId)")
            mScript.AppendLine("                update a set GCalEmail = d.GCalEmail, RefreshToken = d.RefreshToken, CalendarName = d.CalendarName, RefreshTokenDate = d.RefreshTokenDate")
            mScript.AppendLine("                from deleted d join tblUserCalAuthArchive a on d.UserId = a.UserId and d.CalendarId = a.CalendarId and d.UserId = @id and d.CalendarId = @calId")
            mScript.AppendLine("            else")
            mScript.AppendLine("                insert tblUserCalAuthArchive (UserId, GCalEmail, RefreshToken, CalendarId, CalendarName, RefreshTokenDate)")
            mScript.AppendLine("                select UserId, GCalEmail, RefreshToken, CalendarId, CalendarName, RefreshTokenDate")
            mScript.AppendLine("                from deleted where UserId = @id")
            mScript.AppendLine("")
            ' The inserted table still shows the statement's own values, not this clearing. The
            ' CalendarId comparison further down is therefore unaffected by it.
            mScript.AppendLine("            update tblUser SET GCalEMail = null, RefreshToken = null, CalendarId = null, CalendarName = null, RefreshTokenDate = null where UserId = @id")
            mScript.AppendLine("        end")
            mScript.AppendLine("        else")
            mScript.AppendLine("        begin")
            mScript.AppendLine("            --The next two changes may occur on the same record update in which case we want both updates performed.")
            ' These two checks are independent ifs, not if/else, so one update that changes both
            ' CalendarId and RefreshToken performs both actions.
            mScript.AppendLine("            if exists(select 1 from inserted i join deleted d on i.UserId = d.UserId and d.UserId = @id and d.CalendarId is not null and d.CalendarId <> isnull(i.CalendarId, ''))")
            mScript.AppendLine("            begin")
            mScript.AppendLine("                --CalendarId changed from a non-null value to something different.")
            mScript.AppendLine("                set @calId = (select CalendarId from deleted where UserId = @id)")
            ' Unlike the inactivation branch, only events on the old calendar are marked deleted.
            ' Example: moving from calendar A to B marks A's open events and leaves any B events
            ' alone.
            mScript.AppendLine("                update tblGCalEvents set EventDeleted = 1 where EventDeleted = 0 and EventCompleted = 0 and UserId = @id and CalendarId = @calId")
            mScript.AppendLine("            end")
            mScript.AppendLine("            ")
            mScript.AppendLine("            if exists(select 1 from inserted i join deleted d on i.UserId = d.UserId and d.UserId = @id and i.RefreshToken is not null and i.RefreshToken <> isnull(d.RefreshToken, ''))")
            mScript.AppendLine("            begin")
            mScript.AppendLine("                --RefreshToken changed to a non-null value from something different and other inserted calendar setup is presumed to not be null.  ")
            mScript.AppendLine("                --Let NT Service use the most recent RefreshToken available for a given GCalEmail account in case they have multiple calendars/users under one account.")
            ' The date is taken once so that the user row and the per-email token row get the same
            ' timestamp.
            mScript.AppendLine("                set @date = getdate()")
            mScript.AppendLine("                update tblUser set RefreshTokenDate = @date where UserId = @id")
            mScript.AppendLine("                ")
            mScript.AppendLine("                set @calEMail = (select GCalEmail from inserted where UserId = @id)")
            mScript.AppendLine("                if exists(select 1 from tblGCalRefreshToken where GCalEmail = @calEmail)")
            ' tblGCalRefreshToken holds one row per GCalEmail, and the latest token written wins.
            ' Example: two users share one account; whichever of them gets a new token last
            ' overwrites that account's row and date.
            mScript.AppendLine("                    update g set RefreshToken = i.RefreshToken, RefreshTokenDate = @date")
            mScript.AppendLine("                    from inserted i join tblGCalRefreshToken g on i.GCalEmail = g.GCalEmail and i.UserId = @id")
            mScript.AppendLine("                 else")
            mScript.AppendLine("                    insert tblGCalRefreshToken (GCalEmail, RefreshToken, RefreshTokenDate)")
            mScript.AppendLine("                    select GCalEmail, RefreshToken, @date")
            mScript.AppendLine("                    from inserted where UserId = @id")
            mScript.AppendLine("            end")
            mScript.AppendLine("        end")
            mScript.AppendLine("")
            mScript.AppendLine("        --GCal Auth Archive considerations.  This condition is not expected to coincide with a user getting inactivated/deleted, we archive the credentials there too before clearing them out of the tblUser record.")
            mScript.AppendLine("        --If a valid authorization changed CalendarId to something else, then active events on the existing calendar are considered no longer valid and should be removed.  Capture the old setup values to the archive for removal purposes.")
            mScript.AppendLine("        --Changes to RefreshToken or RefreshTokenDate by themselves are not enough to warrant performing this action.  I believe CalendarId is unique Google-wide.")
            ' The archive step runs only when all four old credential columns were filled and
            ' CalendarId changed. SET with a subquery gives null when nothing matches, so @calId
            ' from earlier in this iteration does not trigger an archive.
            mScript.AppendLine("        set @calId = (select d.CalendarId from inserted i join deleted d on i.UserId = d.UserId and d.UserId = @id and d.GCalEmail is not null and d.RefreshToken is not null and d.CalendarId is not null and d.RefreshTokenDate is not null")
            mScript.AppendLine("                where d.CalendarId <> isnull(i.CalendarId, 'isnull'))")
            mScript.AppendLine("        if @calId is not null")
            mScript.AppendLine("        begin")
            ' The archive is keyed by user and calendar, so re-archiving the same pair overwrites
            ' the stored credentials instead of adding a duplicate row.
            mScript.AppendLine("            if exists(select 1 from tblUserCalAuthArchive where UserId = @id and CalendarId = @calId)")
            mScript.AppendLine("                update a set GCalEmail = d.GCalEmail, RefreshToken = d.RefreshToken, CalendarName = d.CalendarName, RefreshTokenDate = d.RefreshTokenDate")
            mScript.AppendLine("                from deleted d join tblUserCalAuthArchive a on d.UserId = a.UserId and d.CalendarId = a.CalendarId and d.UserId = @id and d.CalendarId = @calId")
            mScript.AppendLine("            else")
            mScript.AppendLine("                insert tblUserCalAuthArchive (UserId, GCalEmail, RefreshToken, CalendarId, CalendarName, RefreshTokenDate)")
            mScript.AppendLine("                select UserId, GCalEmail, RefreshToken, CalendarId, CalendarName, RefreshTokenDate")
            mScript.AppendLine("                from deleted where UserId = @id")
            mScript.AppendLine("        end")
            mScript.AppendLine("    end --while exists(select 1 from @t)")
            mScript.AppendLine("")
            mScript.AppendLine("    --Set the flag in raldaVia_SetupChanges to transfer the User data to the raldaVia Server on the next client sync Cycle.")
            ' This runs once per statement after the loop, whatever changed, and is skipped only
            ' by the rollback path above. The device trigger calls the same procedure with the
            ' same argument.
            mScript.AppendLine("    exec uspiFleetLogSetupChange 13")
            mScript.AppendLine("END")
        End If

        ' The method returns an empty string when the version is below the threshold, and the full
        ' trigger text otherwise.
        Return mScript.ToString

    End Function

End Class
