' Generates the script for a procedure that purges old data in batches. It removes activity rows
' older than a configured number of years, GPS and location rows left without an activity, and
' audit log rows older than their configured age. It also removes event log rows older than 30
' days. Retention settings come from the first row of tblSetup2. The script, and the Drop_Object
' call, are produced only for version 1.0.151 or later; earlier versions get an empty string.
Imports SSDBTypes
Imports System.Text
Public Class uspDailyMaintenance
	Inherits UpgradeDatabase.TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspDailyMaintenance", pSource, pTarget)
		Me.IsProc = True
	End Sub
	Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
		Dim newTable = New StringBuilder
		If New System.Version(pCheckVerision) >= New System.Version("1.0.151") Then
			Drop_Object()
			newTable.AppendLine("create procedure dbo.uspDailyMaintenance as")
			newTable.AppendLine("begin")
			newTable.AppendLine("")
			newTable.AppendLine("set nocount on;")
			newTable.AppendLine("declare @gpsYears smallint, @auditYears smallint, @topn smallint;")
			newTable.AppendLine("declare @now datetime, @odate datetime;")
			newTable.AppendLine("declare @delay char(12);")
			newTable.AppendLine("")
			newTable.AppendLine("--zero means keep forever")
			' Both ages start at 0 so that an empty tblSetup2 leaves them at 0. In that case the
			' top-1 select assigns nothing, and both purges are skipped.
			newTable.AppendLine("select @gpsYears = 0, @auditYears = 0, @now = getdate();")
			newTable.AppendLine("select top 1 @gpsYears = YearsToKeepiFleetActivity, @auditYears = YearsToKeepAuditLog from dbo.tblSetup2")
			newTable.AppendLine("")
			newTable.AppendLine("--This batch is launched once in a background thread on Smart Service client startup.")
			newTable.AppendLine("--Deleting larger chunks of records is faster but smaller chunks are more forgiving and help assure transactions are completed and progress is made in stressed environments.")
			newTable.AppendLine("--The WAITFORs are a small amount of deference to other processes in stressed environments.")
			' Rows are deleted 10000 at a time in separate transactions, with a 250 ms wait after
			' each batch.
			newTable.AppendLine("select @topn = 10000, @delay = '00:00:00.250'")
			newTable.AppendLine("")
			newTable.AppendLine("if @gpsYears > 0")
			newTable.AppendLine("begin")
			' The cutoff is the current time minus the whole number of years. With @gpsYears = 2,
			' any activity stamped more than two years before @now qualifies.
			newTable.AppendLine("    select @odate = dateadd(year, -@gpsYears, @now);")
			newTable.AppendLine("")
			' The existence check reads with nolock, but the delete itself is transactional. The
			' loop ends once no row older than the cutoff is found.
			newTable.AppendLine("    while exists(select 1 from dbo.raldaVia_Activity with(nolock) where ActivityTimestamp < @odate)")
			newTable.AppendLine("    begin")
			newTable.AppendLine("        begin transaction;")
			newTable.AppendLine("        delete top (@topn) from dbo.raldaVia_Activity where ActivityTimestamp < @odate;")
			newTable.AppendLine("        commit transaction;")
			newTable.AppendLine("        WAITFOR DELAY @delay;")
			newTable.AppendLine("    end")
			newTable.AppendLine("")
			' This runs after the activity purge, so the left join with a.Id null catches GPS rows
			' whose activity was just removed. It also catches rows whose activity was already
			' missing. It runs only when @gpsYears > 0.
			newTable.AppendLine("    while exists(select 1 from dbo.raldaVia_WorkForceGPS f left join dbo.raldaVia_Activity a on f.ActivityID = a.Id where a.Id is null)")
			newTable.AppendLine("    begin")
			newTable.AppendLine("        begin transaction;")
			newTable.AppendLine("        delete top (@topn) f from dbo.raldaVia_WorkForceGPS f left join dbo.raldaVia_Activity a on f.ActivityID = a.Id where a.Id is null")
			newTable.AppendLine("        commit transaction;")
			newTable.AppendLine("        WAITFOR DELAY @delay;")
			newTable.AppendLine("    end")
			newTable.AppendLine("")
			' Location rows get the same orphan sweep, keyed on the same ActivityID link.
			newTable.AppendLine("    while exists(select 1 from dbo.raldaVia_WorkForceLocation f left join dbo.raldaVia_Activity a on f.ActivityID = a.Id where a.Id is null)")
			newTable.AppendLine("    begin")
			newTable.AppendLine("        begin transaction;")
			newTable.AppendLine("        delete top (@topn) f from dbo.raldaVia_WorkForceLocation f left join dbo.raldaVia_Activity a on f.ActivityID = a.Id where a.Id is null")
			newTable.AppendLine("        commit transaction;")
			newTable.AppendLine("        WAITFOR DELAY @delay;")
			newTable.AppendLine("    end")
			newTable.AppendLine("end")
			newTable.AppendLine("")
			newTable.AppendLine("if @auditYears > 0")
			newTable.AppendLine("begin")
			' The audit cutoff uses its own year count but the same @now, so both purges measure
			' from one instant.
			newTable.AppendLine("    select @odate = dateadd(year, -@auditYears, @now);")
			newTable.AppendLine("")
			newTable.AppendLine("    while exists(select 1 from dbo.tblAuditLog with(nolock) where AuditTimestamp < @odate)")
			newTable.AppendLine("    begin")
			newTable.AppendLine("        begin transaction;")
			newTable.AppendLine("        delete top (@topn) from dbo.tblAuditLog where AuditTimestamp < @odate;")
			newTable.AppendLine("        commit transaction;")
			newTable.AppendLine("        WAITFOR DELAY @delay;")
			newTable.AppendLine("    end")
			newTable.AppendLine("end")
			newTable.AppendLine("")
			' The event log is trimmed on every run, regardless of the retention settings.
			' datediff(day) counts calendar-day boundaries, so a row becomes eligible on the 31st
			' day boundary after it was created.
			newTable.AppendLine("delete dbo.tblEventLog where datediff(day, RecordCreated, @now) > 30;")
			newTable.AppendLine("")
			newTable.AppendLine("end")
		End If
		Return newTable.ToString
	End Function
End Class
