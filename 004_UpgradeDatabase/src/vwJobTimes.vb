' Builds the CREATE VIEW script for vwJobTimes from version 1.0.134 onward and returns an empty
' string below it. The view joins time stamps to the jobs they belong to through four unioned
' queries: the customer schedule for the scheduled user and for assigned users, and custom dates
' for their own user and for assigned users. Eventid holds a CustomerId in the first two branches
' and a tblJobCustomDates Id in the last two.
Imports System.Text

Public Class vwJobTimes
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwJobTimes", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim l_sb As New StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.134") Then

            Drop_Object()

            l_sb.AppendLine("CREATE view [dbo].[vwJobTimes] as")
            l_sb.AppendLine("Select c.Customerid Eventid, c.SchedDate, c.SchedEnd, c.SchedStart, t.EmployeeId, t.StartTime, t.EndTime, t.[Description], t.TimeStampEventId")
            l_sb.AppendLine("from dbo.tblCustomer c join dbo.tblTimestamps t on c.CustomerId = t.CustomerId and c.SchedUserId = t.EmployeeId")
            ' Only TimeStampEventId 4, 5 and 6 are kept. IsNull(StartTime, EndTime) is not null
            ' keeps a row when either time is set and drops only rows where both are NULL.
            l_sb.AppendLine("where t.TimeStampEventId in (4, 5, 6) and IsNull(t.StartTime, t.EndTime) is not null")
            l_sb.AppendLine("union ")
            l_sb.AppendLine("Select c.Customerid Eventid, c.SchedDate, c.SchedEnd, c.SchedStart, t.EmployeeId, t.StartTime, t.EndTime, t.[Description], t.TimeStampEventId")
            l_sb.AppendLine("from dbo.tblCustomer c join dbo.tblJobAssigns a on c.CustomerId = a.CustomerId join dbo.tblTimestamps t on c.CustomerId = t.CustomerId and a.UserId = t.EmployeeId")
            l_sb.AppendLine("where t.TimeStampEventId in (4, 5, 6) and IsNull(t.StartTime, t.EndTime) is not null")
            l_sb.AppendLine("union ")
            ' Column names come from the first SELECT, so CustomDate, CustomEnd and CustomStart
            ' appear as SchedDate, SchedEnd and SchedStart.
            l_sb.AppendLine("Select c.id Eventid, c.CustomDate, c.CustomEnd, c.CustomStart, t.EmployeeId, t.StartTime, t.EndTime, t.[Description], t.TimeStampEventId")
            l_sb.AppendLine("from dbo.tblJobCustomDates c join dbo.tblTimestamps t on c.Id = t.CustomDateId and c.CustomUserId = t.EmployeeId")
            l_sb.AppendLine("where t.TimeStampEventId in (4, 5, 6) and IsNull(t.StartTime, t.EndTime) is not null")
            l_sb.AppendLine("union ")
            l_sb.AppendLine("Select c.id Eventid, c.CustomDate, c.CustomEnd, c.CustomStart, t.EmployeeId, t.StartTime, t.EndTime, t.[Description], t.TimeStampEventId")
            l_sb.AppendLine("from dbo.tblJobCustomDates c join dbo.tblJobAssigns a on c.CustomerId = a.CustomerId join dbo.tblTimestamps t on c.Id = t.CustomDateId and a.UserId = t.EmployeeId")
            l_sb.AppendLine("where t.TimeStampEventId in (4, 5, 6) and IsNull(t.StartTime, t.EndTime) is not null")

        End If

        Return l_sb.ToString()
    End Function
End Class
