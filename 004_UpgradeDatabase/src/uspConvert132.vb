''' <summary>
''' Builds the one-time procedure that step 134 runs while USysInfo.Converted132 is 0. It moves the
''' travel, job and other times kept in the obsolete Tm fields of tblCustomer, tblJobCustomDates
''' and tblHistory, and the non Lunch/Break rows of tblJobAdditionalTime, into tblTimeStamps, turns
''' the report layouts' old time columns into the new totals through fnConvertReportValue, and
''' sets Converted132. Step 134 drops it and fnConvertReportValue afterwards.
''' </summary>
Public Class uspConvert132
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspConvert132", pSource, pTarget)
        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim pStr As New System.Text.StringBuilder

        ' Below 1.0.132 nothing is dropped and an empty string is returned.
        If New Version(pCheckVerision) >= New Version("1.0.132") Then
            Drop_Object()

            pStr.AppendLine("CREATE PROCEDURE [dbo].[uspConvert132] AS")
            pStr.AppendLine("BEGIN")
            pStr.AppendLine("begin try")
            pStr.AppendLine("set nocount on;")
            pStr.AppendLine("if (select top 1 Converted132 from dbo.USysInfo) = 1 return;")
            pStr.AppendLine("begin transaction;")
            ' Each source row gives up to three stamps: travel (5), job (4) and other (6). A time
            ' of day is put on the row's own date, as uspPatch135 does: fnDateOnly(date) plus the
            ' time part of the stamp.
            pStr.AppendLine("insert dbo.tblTimeStamps(EmployeeId, CustomerId, CustomDateId, HistoryId, TimeStampEventId, StartTime, EndTime, PostedDate, UInitial, UFullName, [Description], PayrollItem, ServiceItem)")
            pStr.AppendLine("select u.UserId, s.CustomerId, s.CustomDateId, s.HistoryId, t.EventId")
            pStr.AppendLine("    , case when t.TmStart is not null then dbo.fnDateOnly(s.WorkDate) + (t.TmStart - dbo.fnDateOnly(t.TmStart)) end")
            pStr.AppendLine("    , case when t.TmEnd is not null then dbo.fnDateOnly(s.WorkDate) + (t.TmEnd - dbo.fnDateOnly(t.TmEnd)) end")
            pStr.AppendLine("    , case when t.TmPosted <> 0 then s.WorkDate end")
            pStr.AppendLine("    , u.UInitial, u.UFullName, t.TmDesc, t.PayrollItem, t.ServiceItem")
            pStr.AppendLine("from (")
            pStr.AppendLine("    select c.CustomerId, cast(null as uniqueidentifier) CustomDateId, cast(null as uniqueidentifier) HistoryId, c.SchedUserId UserId, c.SchedDate WorkDate")
            pStr.AppendLine("        , c.TmTravelStart, c.TmTravelEnd, c.TmTravelDesc, c.TmTravelPosted, c.TmJobStart, c.TmJobEnd, c.TmJobDesc, c.TmJobPosted, c.TmOtherStart, c.TmOtherEnd, c.TmOtherDesc, c.TmOtherPosted")
            pStr.AppendLine("    from dbo.tblCustomer c where c.SchedDate is not null")
            pStr.AppendLine("    union all")
            pStr.AppendLine("    select d.CustomerId, d.Id, null, d.CustomUserId, d.CustomDate")
            pStr.AppendLine("        , d.TmTravelStart, d.TmTravelEnd, d.TmTravelDesc, d.TmTravelPosted, d.TmJobStart, d.TmJobEnd, d.TmJobDesc, d.TmJobPosted, d.TmOtherStart, d.TmOtherEnd, d.TmOtherDesc, d.TmOtherPosted")
            pStr.AppendLine("    from dbo.tblJobCustomDates d")
            ' A completed job is kept as history, so its times count as posted on the completion
            ' date. CompleteUser holds the user's initials.
            pStr.AppendLine("    union all")
            pStr.AppendLine("    select h.CustomerId, null, h.HistoryId, hu.UserId, h.CompleteDate")
            pStr.AppendLine("        , h.TmTravelStart, h.TmTravelEnd, h.TmTravelDesc, 1, h.TmJobStart, h.TmJobEnd, h.TmJobDesc, 1, h.TmOtherStart, h.TmOtherEnd, h.TmOtherDesc, 1")
            pStr.AppendLine("    from dbo.tblHistory h join dbo.tblUser hu on hu.UInitial = h.CompleteUser where h.CompleteDate is not null")
            pStr.AppendLine(") s join dbo.tblUser u on s.UserId = u.UserId")
            pStr.AppendLine("cross apply (values (5, s.TmTravelStart, s.TmTravelEnd, s.TmTravelDesc, s.TmTravelPosted, u.TravelPayrollItem, u.TravelServiceItem)")
            pStr.AppendLine("    , (4, s.TmJobStart, s.TmJobEnd, s.TmJobDesc, s.TmJobPosted, u.ProductionPayrollItem, u.ProductionServiceItem)")
            pStr.AppendLine("    , (6, s.TmOtherStart, s.TmOtherEnd, s.TmOtherDesc, s.TmOtherPosted, u.OtherPayrollItem, u.OtherServiceItem)")
            pStr.AppendLine(") t(EventId, TmStart, TmEnd, TmDesc, TmPosted, PayrollItem, ServiceItem)")
            pStr.AppendLine("where s.WorkDate is not null and IsNull(t.TmStart, t.TmEnd) is not null;")
            pStr.AppendLine("")
            ' Lunch and Break rows are left for uspPatch135.
            pStr.AppendLine("insert dbo.tblTimeStamps(EmployeeId, CustomerId, TimeStampEventId, StartTime, EndTime, PostedDate, UInitial, UFullName, [Description], PayrollItem, ServiceItem)")
            pStr.AppendLine("select u.UserId, t.CustomerId, case t.AddTmType when 'Travel' then 5 when 'Production' then 4 else 6 end")
            pStr.AppendLine("    , case when t.AddTmStart is not null then dbo.fnDateOnly(t.AddTmDate) + (t.AddTmStart - dbo.fnDateOnly(t.AddTmStart)) end")
            pStr.AppendLine("    , case when t.AddTmEnd is not null then dbo.fnDateOnly(t.AddTmDate) + (t.AddTmEnd - dbo.fnDateOnly(t.AddTmEnd)) end")
            pStr.AppendLine("    , case when t.TimePosted <> 0 then t.AddTmDate end")
            pStr.AppendLine("    , u.UInitial, u.UFullName, t.AddTmDesc, t.AddTmPayrollItem, t.AddTmServiceItem")
            pStr.AppendLine("from dbo.tblJobAdditionalTime t join dbo.tblUser u on t.CustomUserId = u.UserId")
            pStr.AppendLine("where t.AddTmDate is not null and IsNull(t.AddTmStart, t.AddTmEnd) is not null and t.AddTmType not in ('Lunch', 'Break');")
            pStr.AppendLine("")
            ' Report columns, groups and sorts move from the start/end/description fields to the
            ' time totals; a filter that names an obsolete field is cleared with its field.
            Dim sets As New List(Of String)
            For lField As Integer = 1 To 13
                sets.Add(String.Format("cmbField{0} = dbo.fnConvertReportValue(cmbField{0}, 0)", lField))
            Next
            For lField As Integer = 1 To 4
                sets.Add(String.Format("cmbGroup{0} = dbo.fnConvertReportValue(cmbGroup{0}, 0)", lField))
                sets.Add(String.Format("cmbSort{0} = dbo.fnConvertReportValue(cmbSort{0}, 0)", lField))
                sets.Add(String.Format("fld{0} = case when fltr{0} is not null and dbo.fnConvertReportValue(fltr{0}, 1) is null then null else fld{0} end", lField))
                sets.Add(String.Format("fltr{0} = dbo.fnConvertReportValue(fltr{0}, 1)", lField))
            Next
            pStr.AppendLine("update dbo.tblReportLayout set " & String.Join(", ", sets) & ";")
            pStr.AppendLine("")
            pStr.AppendLine("update dbo.USysInfo set Converted132 = 1;")
            pStr.AppendLine("commit transaction;")
            pStr.AppendLine("end try begin catch")
            pStr.AppendLine("declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            pStr.AppendLine("select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            pStr.AppendLine("if @@trancount > 0 rollback transaction;")
            pStr.AppendLine("raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            pStr.AppendLine("end catch")
            pStr.AppendLine("END")
        End If

        Return pStr.ToString
    End Function

End Class
