' Builds the CREATE VIEW script for vwScheduledDates, which gathers scheduled dates for active,
' undeleted jobs (RecordType 2 or 12, CJobStatus 1, CIsActive -1) together with a user for each
' date. Four SELECTs joined by UNION ALL cover two date sources, the job's own SchedDate and its
' tblJobCustomDates entries. Each source is paired once with the directly named user and once with
' users from tblJobAssigns. Drop_Object runs first, and the text is returned unexecuted.
Imports System.Text
Imports BriveNia.Utils
Imports BriveNia.MiroRia

Public Class vwScheduledDates
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwScheduledDates", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lSql As New StringBuilder

        Drop_Object()

        lSql.AppendLine("CREATE VIEW [dbo].[vwScheduledDates] AS")
        ' Output column names come from this first SELECT, so custom dates from later branches
        ' also appear under SchedDate and UserId. 'Ready Now' marks the job's own date and
        ' 'Future' marks custom dates.
        lSql.AppendLine("SELECT c.SchedDate, u.UserId, 'Ready Now' AS Category, c.CClass, c.CTypeRef, c.CJobTypeRef, c.RecordType")
        lSql.AppendLine("FROM dbo.tblCustomer c INNER JOIN dbo.tblUser u ON c.SchedUserId = u.UserId")
        lSql.AppendLine("WHERE (NOT (c.SchedDate IS NULL)) AND (c.CJobStatus = 1) AND (c.RecordType = 2 OR c.RecordType = 12)")
        lSql.AppendLine("AND (c.Deleted = 0) AND (c.CIsActive = -1)")
        ' UNION ALL keeps duplicates, so a job whose scheduled user is also listed in
        ' tblJobAssigns yields two identical Ready Now rows.
        lSql.AppendLine("UNION ALL")
        lSql.AppendLine("SELECT d.CustomDate, d.CustomUserId, 'Future' AS Category, c.CClass, c.CTypeRef, c.CJobTypeRef, c.RecordType")
        lSql.AppendLine("FROM (dbo.tblCustomer c INNER JOIN tblJobCustomDates AS d ON c.CustomerId = d.CustomerId)")
        lSql.AppendLine("    INNER JOIN dbo.tblUser u ON d.CustomUserId = u.UserId")
        lSql.AppendLine("WHERE (NOT (d.CustomDate IS NULL)) AND (c.CJobStatus = 1) AND (c.RecordType = 2 OR c.RecordType = 12)")
        lSql.AppendLine("AND (c.Deleted = 0) AND (c.CIsActive = -1)")
        lSql.AppendLine("UNION ALL")
        lSql.AppendLine("SELECT c.SchedDate, a.UserId, 'Ready Now' AS Category, c.CClass, c.CTypeRef, c.CJobTypeRef, c.RecordType")
        lSql.AppendLine("FROM (dbo.tblCustomer c INNER JOIN tblJobAssigns AS a ON c.CustomerId = a.CustomerId)")
        lSql.AppendLine("    INNER JOIN dbo.tblUser u ON a.UserId = u.UserId")
        lSql.AppendLine("WHERE (NOT (c.SchedDate IS NULL)) AND (c.CJobStatus = 1) AND (c.RecordType = 2 OR c.RecordType = 12)")
        lSql.AppendLine("AND (c.Deleted = 0) AND (c.CIsActive = -1)")
        lSql.AppendLine("UNION ALL")
        ' This branch pairs every custom date with every assignment of the same job, reporting
        ' a.UserId. For example, 3 dates and 2 assigned users give up to 6 rows.
        lSql.AppendLine("SELECT d.CustomDate, a.UserId, 'Future' AS Category, c.CClass, c.CTypeRef, c.CJobTypeRef, c.RecordType")
        lSql.AppendLine("FROM ((dbo.tblCustomer c INNER JOIN tblJobCustomDates AS d ON c.CustomerId = d.CustomerId)")
        lSql.AppendLine("    INNER JOIN tblJobAssigns AS a ON c.CustomerId = a.CustomerId)")
        lSql.AppendLine("    INNER JOIN dbo.tblUser u ON d.CustomUserId = u.UserId")
        lSql.AppendLine("WHERE (NOT (d.CustomDate IS NULL)) AND (c.CJobStatus = 1) AND (c.RecordType = 2 OR c.RecordType = 12)")
        lSql.AppendLine("AND (c.Deleted = 0) AND (c.CIsActive = -1)")

        Return lSql.ToString

    End Function

End Class
