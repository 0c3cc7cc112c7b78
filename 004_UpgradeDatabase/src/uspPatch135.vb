''' <summary>
''' Produces T-SQL creating a run-once procedure that copies lunch and break entries from
''' dbo.tblJobAdditionalTime into dbo.tblTimestamps. The constructor hands the name and both
''' databases to TableBase and sets IsProc. Create_Table_Sql then returns the script only for
''' qualifying versions.
''' </summary>
Public Class uspPatch135
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("uspPatch135", pSource, pTarget)

        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim pStr As New System.Text.StringBuilder

        ' Version compares component by component as numbers, so "1.0.140" matches and "1.0.99"
        ' does not; a version that does not match gets an empty string back.
        Select Case New Version(pCheckVerision)
            Case >= New Version("1.0.135")

                Drop_Object()

                pStr.AppendLine("CREATE PROCEDURE [dbo].[uspPatch135] AS")
                pStr.AppendLine("BEGIN")
                pStr.AppendLine("")
                pStr.AppendLine("begin try")
                pStr.AppendLine("set nocount on;")
                ' Patch135 is set only after the insert succeeds, so any later run returns here
                ' and does nothing.
                pStr.AppendLine("if (select top 1 Patch135 from dbo.USysInfo) = 1 return;")
                pStr.AppendLine("")
                ' The trigger stays off during the insert and is turned back on in both the
                ' success path and the error path.
                pStr.AppendLine("disable trigger dbo.trgTimestamps_InsertUpdate on dbo.tblTimeStamps;")
                pStr.AppendLine("insert dbo.tblTimestamps(EmployeeId, CustomerId, [Description], UInitial, UFullName, PayrollItem, ServiceItem")
                pStr.AppendLine("    , StartTime")
                pStr.AppendLine("    , EndTime")
                pStr.AppendLine("    , PostedDate")
                pStr.AppendLine("    , TimeStampEventId)")
                pStr.AppendLine("select u.UserId, t.CustomerId, t.AddTmDesc, u.UInitial, u.UFullName, t.AddTmPayrollItem, t.AddTmServiceItem")
                ' Adds midnight of AddTmDate to AddTmStart with its date part removed, so a start
                ' of 12:30 on any day becomes 12:30 on AddTmDate; CombinedEnd is built the same
                ' way from AddTmEnd.
                pStr.AppendLine("    , case when t.AddTmStart is not null then cast(datediff(day, 0, t.AddTmDate) as datetime) + dateadd(day, -datediff(day, 0, t.AddTmStart), t.AddTmStart) else null end CombinedStart")
                pStr.AppendLine("    , case when t.AddTmEnd is not null then cast(datediff(day, 0, t.AddTmDate) as datetime) + dateadd(day, -datediff(day, 0, t.AddTmEnd), t.AddTmEnd) else null end CombinedEnd")
                pStr.AppendLine("    , case when t.TimePosted <> 0 then t.AddTmDate else null end PostedDate")
                ' The where clause admits only 'Lunch' and 'Break', so this case never yields
                ' null.
                pStr.AppendLine("    , case t.AddTmType when 'Lunch' then 2 when 'Break' then 3 end TimeEventId")
                pStr.AppendLine("from dbo.tblJobAdditionalTime t join dbo.tblUser u on t.CustomUserId = u.UserId")
                pStr.AppendLine("where t.AddTmDate is not null and IsNull(t.AddTmStart, t.AddTmEnd) is not null and t.AddTmType in ('Lunch', 'Break')")
                ' An existing lunch or break stamp for that employee on that day skips every
                ' source row for the day. The stamp is dated by StartTime, or by EndTime when
                ' StartTime is null.
                pStr.AppendLine("    and not exists(select * from dbo.tblTimestamps where EmployeeId = u.UserId and TimeStampEventId in (2, 3) and datediff(day, 0, t.AddTmDate) = datediff(day, 0, IsNull(StartTime, EndTime)));")
                pStr.AppendLine("")
                pStr.AppendLine("update dbo.USysInfo set Patch135 = 1")
                pStr.AppendLine("")
                pStr.AppendLine(";enable trigger dbo.trgTimestamps_InsertUpdate on dbo.tblTimeStamps;")
                pStr.AppendLine("")
                pStr.AppendLine("end try begin catch")
                pStr.AppendLine("declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
                pStr.AppendLine("select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
                ' Re-enabling has its own try so that its failure cannot hide the original error,
                ' which is then raised again with its severity and state.
                pStr.AppendLine("begin try ; enable trigger dbo.trgTimestamps_InsertUpdate on dbo.tblTimeStamps; end try begin catch end catch")
                pStr.AppendLine("raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
                pStr.AppendLine("end catch")
                pStr.AppendLine("")
                pStr.AppendLine("END")


        End Select

        Return pStr.ToString
    End Function

End Class
