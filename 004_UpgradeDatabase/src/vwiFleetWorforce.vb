''' <summary>
''' Defines, for versions 1.0.175 and later, one row per raldaVia_WorkForce day for users with a
''' raldaViaDevice. Null totals show as 0, and missing clock times show as 'None'. A tblTimestamps
''' event 1 matches the day of its StartTime, or the day of its EndTime unless that EndTime falls
''' exactly at midnight. Several matching timestamps yield several rows for the same day.
''' </summary>
Public Class vwiFleetWorforce
    Inherits TableBase
#Region "Constructors"
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwiFleetWorforce", pSource, pTarget)
        IsView = True
    End Sub
#End Region

#Region "Functions"
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.175") Then
            Drop_Object()

            sb.AppendLine("CREATE view [dbo].[vwiFleetWorforce]")
            sb.AppendLine("as")
            sb.AppendLine("select f.id, u.UInitial, f.ActivityTimestamp, f.ActivityTimestamp as ActivityDate,")
            sb.AppendLine("    case when t.StartTime is null then 'None' else dbo.fnTimeOnly(t.StartTime) end ClockInStartDay,")
            sb.AppendLine("    case when t.EndTime is null then 'None' else dbo.fnTimeOnly(t.EndTime) end ClockOutEndDay,")
            sb.AppendLine("    case when f.GPSCount IS null then 0 else f.GPSCount End as GPSCount,")
            sb.AppendLine("    case when f.StartingMileage IS null then 0 else f.StartingMileage End as StartingMileage,")
            sb.AppendLine("    case when f.EndingMileage IS null then 0 else f.EndingMileage End as EndingMileage,")
            sb.AppendLine("    case when f.FuelPrice IS null then 0 else f.FuelPrice End as FuelPrice,")
            sb.AppendLine("    case when f.FuelGallon IS null then 0 else f.FuelGallon End as FuelGallon")
            sb.AppendLine("from dbo.tblUser u join dbo.raldaVia_WorkForce f on u.UserId = f.UserId left join dbo.tblTimestamps t on u.UserId = t.EmployeeId and t.TimeStampEventId = 1")
            sb.AppendLine("    and (  ( datediff(day, 0, f.ActivityTimestamp) = datediff(day, 0, t.StartTime) )")
            sb.AppendLine("        or ( datediff(day, 0, f.ActivityTimestamp) = datediff(day, 0, t.EndTime) and cast(datediff(day, 0, t.EndTime) as datetime) <>  t.EndTime )  )")
            sb.AppendLine("where u.raldaViaDevice is not null")
        End If
        Return sb.ToString
    End Function
#End Region

End Class
