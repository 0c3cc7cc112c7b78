''' <summary>
''' Produces the script for the uspUserGCalAuth stored procedure, which lists the calendar
''' authorizations held for users, both current and archived. The procedure collects active setups
''' from tblUser into #tmp and removes archive rows that duplicate them. It then appends the
''' remaining archived setups with IsActiveSetup = 0, flags open events on those archived setups as
''' deleted, and returns #tmp ordered by CalendarId. Create_Table_Sql emits the procedure only for
''' checked version 1.0.88 or later; otherwise it returns an empty string without calling
''' Drop_Object.
''' </summary>
Public Class uspUserGCalAuth
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspUserGCalAuth", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If (New Version(pCheckVerision) >= New Version("1.0.88")) Then
            Me.Drop_Object()

            sb.AppendLine("CREATE procedure [dbo].[uspUserGCalAuth]")
            sb.AppendLine("as")
            sb.AppendLine("begin")
            sb.AppendLine("   set nocount on; ")
            sb.AppendLine("")
            sb.AppendLine("    --Get info with latest RefreshToken for users with active setups.")
            sb.AppendLine("    select u.UserId, u.UInitial, u.UIsActive, u.UDeleted, u.GCalEmail, u.CalendarId, u.CalendarName, 1 As IsActiveSetup")
            ' A token stored in tblGCalRefreshToken for the same GCalEmail takes precedence. The
            ' tblUser values are used only when no such row exists or its value is null, and the
            ' token and its date are chosen independently.
            sb.AppendLine("        , case when t.RefreshToken is null then u.RefreshToken else t.RefreshToken end As RefreshToken")
            sb.AppendLine("        , case when t.RefreshTokenDate is null then u.RefreshTokenDate else t.RefreshTokenDate end As RefreshTokenDate")
            sb.AppendLine("    into #tmp")
            sb.AppendLine("    from tblUser u left join tblGCalRefreshToken t on u.GCalEmail = t.GCalEmail")
            sb.AppendLine("    where u.GCalEmail is not null and u.CalendarId is not null")
            sb.AppendLine("")
            sb.AppendLine("    --Delete archived calendar authorizations that may have been reassigned back to the same user - they are redundant and do not need treated as if no longer authorized.")
            ' This deletes from the permanent tblUserCalAuthArchive table, not from #tmp, so a
            ' calendar reassigned back to the same user loses its archive row for good and appears
            ' only once, as an active setup.
            sb.AppendLine("    delete a")
            sb.AppendLine("    from #tmp p join tblUserCalAuthArchive a on p.UserId = a.UserId and p.CalendarId = a.CalendarId")
            sb.AppendLine("")
            sb.AppendLine("    --Get info with latest RefreshToken for users that have an archived authorization (deleted or replaced)")
            sb.AppendLine("    --tblUser setup may or may not be null but we're not using it here and the deleting of redundant archived setups above removes any intersection between the two sets.")
            sb.AppendLine("    insert #tmp (UserId, UInitial, UIsActive, UDeleted, GCalEmail, CalendarId, CalendarName, IsActiveSetup, RefreshToken, RefreshTokenDate)")
            sb.AppendLine("    select u.UserId, u.UInitial, u.UIsActive, u.UDeleted, a.GCalEmail, a.CalendarId, a.CalendarName, 0")
            sb.AppendLine("        , case when t.RefreshToken is null then a.RefreshToken else t.RefreshToken end As RefreshToken")
            sb.AppendLine("        , case when t.RefreshTokenDate is null then a.RefreshTokenDate else t.RefreshTokenDate end As RefreshTokenDate")
            sb.AppendLine("    from tblUserCalAuthArchive a join tblUser u on a.UserId = u.UserId left join tblGCalRefreshToken t on a.GCalEmail = t.GCalEmail")
            sb.AppendLine("")
            sb.AppendLine("    --#tmp records where IsActiveSetup = 0 are UserId/CalendarId combinations that are no longer in use - removed in CYLEREX.  Related event links where EventCompleted should be archived normally.")
            sb.AppendLine("    --All other event links for those removed UserId/CalendarId combinations should be processed as EventDeleted then the UserId/CalendarId setup removed.")
            ' Only open events are flagged; rows already completed or deleted keep their state.
            sb.AppendLine("    update g set EventDeleted = 1")
            sb.AppendLine("    from #tmp p join tblGCalEvents g on p.UserId = g.UserId and p.CalendarId = g.CalendarId and p.IsActiveSetup = 0")
            sb.AppendLine("    where g.EventCompleted = 0 and g.EventDeleted = 0")
            sb.AppendLine("")
            sb.AppendLine("    --Order by CalendarId may mean multiple records for a single user may not be processed in sequence.")
            sb.AppendLine("    --However, multiple records for a single CalendarId will be processed in sequence and this may facilitate a possible future enhancement of batching requests to each calendar.")
            ' Callers receive this result set first; a second, one-column result set follows only
            ' when the warning below applies.
            sb.AppendLine("    select * from #tmp order by CalendarId")
            sb.AppendLine("")
            ' The left join counts any event whose CalendarId is null or matches no CalendarId in
            ' #tmp. A count above zero adds the warning as an extra result set instead of raising
            ' an error.
            sb.AppendLine("    if (select count(1) from tblGCalEvents g with (nolock) left join #tmp p on g.CalendarId = p.CalendarId where g.CalendarId is null or p.CalendarId is null) > 0")
            sb.AppendLine("        select 'Event links exist for unknown calendars.'")
            sb.AppendLine("")
            sb.AppendLine("end")
        End If

        Return sb.ToString()
    End Function


End Class
