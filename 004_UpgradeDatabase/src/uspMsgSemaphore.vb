''' <summary>
''' Generates a stored procedure that lets several clients elect one holder per duty, using a guid
''' and timestamp pair per duty in USysInfo as a lease. A caller passes its own guid and a duty
''' type. It gets Result 1 when it already holds the lease or the holder's timestamp is older than
''' that duty's limit, and 0 otherwise. A holder must keep calling within the limit to keep the
''' duty. All reads and writes run in one serializable transaction, and any failure is rolled back
''' and re-raised.
''' </summary>
Public Class uspMsgSemaphore
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspMsgSemaphore", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim ret As New System.Text.StringBuilder
        ' Drop_Object is called only when the version qualifies; below 1.0.182 nothing is called
        ' and an empty string is returned.
        If New Version(pCheckVerision) >= New Version("1.0.182") Then
            Drop_Object()
            ret.AppendLine("create procedure dbo.uspMsgSemaphore (@id uniqueidentifier, @stype int) as")
            ret.AppendLine("begin")
            ret.AppendLine("--Statements cannot read data that has been modified but not yet committed by other transactions.")
            ret.AppendLine("--No other transactions can modify data that has been read by the current transaction until the current transaction completes.")
            ret.AppendLine("--This helps assure multiple clients will not assume duplicate duties but increases chances of multiple threads encountering deadlocks.")
            ret.AppendLine("--App methods that call this should implement deadlock detection and retry capability.")
            ret.AppendLine("SET TRANSACTION ISOLATION LEVEL SERIALIZABLE;")
            ret.AppendLine("")
            ' With row counts suppressed, the single Result row set is the only output the caller
            ' reads.
            ret.AppendLine("set nocount on;")
            ret.AppendLine("declare @currid uniqueidentifier, @currdate datetime, @now datetime, @limitSeconds integer;")
            ' @now is taken once, so the staleness test and the stored date use the same instant.
            ' Limits in seconds: type 4 gets 900, type 3 gets 1800, types 2 and 1 get 300, and any
            ' other value, including null, gets 60 and falls through to the messaging branch.
            ret.AppendLine("select @now = getdate(), @limitSeconds = case @stype when 4 then 900 when 3 then 1800 when 2 then 300 when 1 then 300 else 60 end;")
            ret.AppendLine("")
            ret.AppendLine("begin try")
            ret.AppendLine("    begin transaction")
            ret.AppendLine("")
            ret.AppendLine("    if @stype = 4 begin")
            ' TOP 1 without ORDER BY reads one arbitrary row, so this relies on USysInfo holding
            ' one row. A null guid is replaced by the caller's own, so the first caller after the
            ' column is cleared takes the lease at once. A null date becomes a 2001 date, which is
            ' stale under any limit.
            ret.AppendLine("        select top 1 @currid = IsNull(AutoBillSemaphoreGuid, @id), @currdate = IsNull(AutoBillSemaphoreDate, '2001-01-01') from dbo.USysInfo")
            ret.AppendLine("        if @currid = @id")
            ret.AppendLine("        begin")
            ret.AppendLine("            --@id is the designated client, update the date (and guid in case it was null) and return 1 for true")
            ' There is no WHERE clause, so every USysInfo row gets the new holder and time;
            ' calling at least once per limit period is what keeps the lease.
            ret.AppendLine("            update dbo.USysInfo set AutoBillSemaphoreGuid = @id, AutoBillSemaphoreDate = @now")
            ret.AppendLine("            select 1 Result")
            ret.AppendLine("        end")
            ' Example for type 2, with a limit of 300. The holder last stamped 10:00:00. A rival
            ' calling at 10:05:00 sees 300, which is not greater than 300, and gets 0. At 10:05:01
            ' it sees 301, takes over and gets 1. DATEDIFF counts second boundaries crossed, so
            ' fractions of a second are dropped.
            ret.AppendLine("        else if datediff(second, @currdate, @now) > @limitSeconds")
            ret.AppendLine("        begin")
            ret.AppendLine("            --@id not currently the designated client and the designated client has not called this within the seconds limit, transfer auto billing control to @id client")
            ret.AppendLine("            update dbo.USysInfo set AutoBillSemaphoreGuid = @id, AutoBillSemaphoreDate = @now")
            ret.AppendLine("            select 1 Result")
            ret.AppendLine("        end")
            ret.AppendLine("        else begin")
            ret.AppendLine("            --another client is currently the designated client for auto billing")
            ret.AppendLine("            select 0 Result")
            ret.AppendLine("        end")
            ' The type 3, 2 and 1 branches repeat the type 4 logic against their own guid and date
            ' columns; only the columns and the limit differ.
            ret.AppendLine("    end else if @stype = 3 begin")
            ret.AppendLine("        select top 1 @currid = IsNull(LicensingSemaphoreGuid, @id), @currdate = IsNull(LicensingSemaphoreDate, '2001-01-01') from dbo.USysInfo")
            ret.AppendLine("        if @currid = @id")
            ret.AppendLine("        begin")
            ret.AppendLine("            --@id is the designated client, update the date (and guid in case it was null) and return 1 for true")
            ret.AppendLine("            update dbo.USysInfo set LicensingSemaphoreGuid = @id, LicensingSemaphoreDate = @now")
            ret.AppendLine("            select 1 Result")
            ret.AppendLine("        end")
            ret.AppendLine("        else if datediff(second, @currdate, @now) > @limitSeconds")
            ret.AppendLine("        begin")
            ret.AppendLine("            --@id not currently the designated client and the designated client has not called this within the seconds limit, transfer licensing data download control to @id client")
            ret.AppendLine("            update dbo.USysInfo set LicensingSemaphoreGuid = @id, LicensingSemaphoreDate = @now")
            ret.AppendLine("            select 1 Result")
            ret.AppendLine("        end")
            ret.AppendLine("        else begin")
            ret.AppendLine("            --another client is currently the designated client for licensing data download")
            ret.AppendLine("            select 0 Result")
            ret.AppendLine("        end")
            ret.AppendLine("    end else if @stype = 2 begin")
            ret.AppendLine("        select top 1 @currid = IsNull(HppSemaphoreGuid, @id), @currdate = IsNull(HppSemaphoreDate, '2001-01-01') from dbo.USysInfo")
            ret.AppendLine("        if @currid = @id")
            ret.AppendLine("        begin")
            ret.AppendLine("            --@id is the designated client, update the date (and guid in case it was null) and return 1 for true")
            ret.AppendLine("            update dbo.USysInfo set HppSemaphoreGuid = @id, HppSemaphoreDate = @now")
            ret.AppendLine("            select 1 Result")
            ret.AppendLine("        end")
            ret.AppendLine("        else if datediff(second, @currdate, @now) > @limitSeconds")
            ret.AppendLine("        begin")
            ret.AppendLine("            --@id not currently the designated client and the designated client has not called this within the seconds limit, transfer Hpp payment download control to @id client")
            ret.AppendLine("            update dbo.USysInfo set HppSemaphoreGuid = @id, HppSemaphoreDate = @now")
            ret.AppendLine("            select 1 Result")
            ret.AppendLine("        end")
            ret.AppendLine("        else begin")
            ret.AppendLine("            --another client is currently the designated client for Hpp payment download")
            ret.AppendLine("            select 0 Result")
            ret.AppendLine("        end")
            ret.AppendLine("    end else if @stype = 1 begin")
            ret.AppendLine("        select top 1 @currid = IsNull(QboSemaphoreGuid, @id), @currdate = IsNull(QboSemaphoreDate, '2001-01-01') from dbo.USysInfo")
            ret.AppendLine("        if @currid = @id")
            ret.AppendLine("        begin")
            ret.AppendLine("            --@id is the designated client, update the date (and guid in case it was null) and return 1 for true")
            ret.AppendLine("            update dbo.USysInfo set QboSemaphoreGuid = @id, QboSemaphoreDate = @now")
            ret.AppendLine("            select 1 Result")
            ret.AppendLine("        end")
            ret.AppendLine("        else if datediff(second, @currdate, @now) > @limitSeconds")
            ret.AppendLine("        begin")
            ret.AppendLine("            --@id not currently the designated client and the designated client has not called this within the seconds limit, transfer qbo token control to @id client")
            ret.AppendLine("            update dbo.USysInfo set QboSemaphoreGuid = @id, QboSemaphoreDate = @now")
            ret.AppendLine("            select 1 Result")
            ret.AppendLine("        end")
            ret.AppendLine("        else begin")
            ret.AppendLine("            --another client is currently the designated client for qbo tokens")
            ret.AppendLine("            select 0 Result")
            ret.AppendLine("        end")
            ' This fallback serves every type other than 1 to 4, including null, because a null
            ' @stype fails each equality test above.
            ret.AppendLine("    end else begin")
            ret.AppendLine("        select top 1 @currid = IsNull(MsgSemaphoreGuid, @id), @currdate = IsNull(MsgSemaphoreDate, '2001-01-01') from dbo.USysInfo")
            ret.AppendLine("        if @currid = @id")
            ret.AppendLine("        begin")
            ret.AppendLine("            --@id is the designated client, update the date (and guid in case it was null) and return 1 for true")
            ret.AppendLine("            update dbo.USysInfo set MsgSemaphoreGuid = @id, MsgSemaphoreDate = @now")
            ret.AppendLine("            select 1 Result")
            ret.AppendLine("        end")
            ret.AppendLine("        else if datediff(second, @currdate, @now) > @limitSeconds")
            ret.AppendLine("        begin")
            ret.AppendLine("            --@id not currently the designated client and the designated client has not called this within the seconds limit, transfer messaging control to @id client")
            ret.AppendLine("            update dbo.USysInfo set MsgSemaphoreGuid = @id, MsgSemaphoreDate = @now")
            ret.AppendLine("            select 1 Result")
            ret.AppendLine("        end")
            ret.AppendLine("        else begin")
            ret.AppendLine("            --another client is currently the designated client for messaging")
            ret.AppendLine("            select 0 Result")
            ret.AppendLine("        end")
            ret.AppendLine("    end")
            ret.AppendLine("")
            ' The commit comes only after the Result row is selected, and the read locks taken
            ' under the serializable level are held until here.
            ret.AppendLine("    commit transaction")
            ret.AppendLine("end try begin catch")
            ' An error can leave the transaction open, so it is rolled back before the error is
            ' raised again and no locks stay held by the session.
            ret.AppendLine("    if @@TRANCOUNT > 0 rollback transaction")
            ret.AppendLine("    --See MS documentation for RAISERROR.  In our application, RAISERROR number is always 50000.")
            ret.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            ' The original error number goes into the message text because the re-raised error
            ' carries a generic number. Callers that detect deadlocks must therefore match the
            ' number inside the message.
            ret.AppendLine("    select @ErrorMessage = 'Original Error Number ' + cast(ERROR_NUMBER() as nvarchar(10)) + ' ' +  ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5))")
            ret.AppendLine("        , @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            ' Severity and state are passed through unchanged, so the client sees the same
            ' severity as the original failure.
            ret.AppendLine("    raiserror(@ErrorMessage, @ErrorSeverity, @ErrorState);")
            ret.AppendLine("end catch")
            ret.AppendLine("end")
        End If

        Return ret.ToString
    End Function
End Class
