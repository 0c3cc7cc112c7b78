' Builds, for checked versions of 1.0.161 or later, the CREATE VIEW script for records that are
' flagged PendingForQB, active and not deleted. A UNION ALL stacks two branches. The first holds
' RecordType 2 rows labelled 'Job', with schedule, exception and money columns. The second holds
' RecordType 0 or 1 rows labelled 'Customer' or 'Location', with those columns NULL.
Imports System.Text
Public Class vwPendingForQB
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwPendingForQB", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim vSql As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.161") Then ' Pending for QB
            Drop_Object()

            vSql.AppendLine("CREATE VIEW [dbo].[vwPendingForQB] AS")
            vSql.AppendLine("SELECT j.CustomerId, j.ParentId, j.CName, c.CName AS CustomerName, j.CFullName, j.RecordType, 'Job' AS RecordTypeText, ")
            vSql.AppendLine("       j.CSAddr1, j.CSAddr2, j.CSAddr3, j.CSAddr4, j.CSCity, j.CSState, j.CSPostalCode, ")
            vSql.AppendLine("       j.CJobTypeRef, u.UInitial, ")
            vSql.AppendLine("       j.SchedDate, dbo.fnFormatTimeToDateTime(j.SchedStart) as StartTime, dbo.fnFormatTimeToDateTime(j.SchedEnd) as EndTime, ")
            ' JobTotal adds SalesTaxAmount to Total from vwJobTotals, so it is NULL when there is
            ' no vwJobTotals row or either part is NULL. PaymentTotal is likewise NULL when
            ' vwJobPaymentTotals has no row for the job.
            vSql.AppendLine("       j.CompletedDate, e.JobException, p.PaymentTotal, t.Total + t.SalesTaxAmount AS JobTotal, ")
            ' SAddress builds a multi-line address. Each non-empty address line is followed by ',
            ' ' and CR LF, the city by ', ' and the state by a space, then comes the postal code.
            ' Empty or NULL parts add nothing. Example: Addr1 'A', Addr2 NULL, City 'B', State
            ' 'C', Postal 'D' gives 'A, ' CRLF 'B, C D'. CAST to NVARCHAR(max) keeps the long
            ' concatenation from truncating.
            vSql.AppendLine("       ISNULL(CAST(j.CSAddr1 AS NVARCHAR(max)), '') +")
            vSql.AppendLine("       CASE WHEN j.CSAddr1 <> '' and j.CSAddr1 is not null THEN ', ' + CHAR(13) + CHAR(10) ELSE '' END +")
            vSql.AppendLine("       ISNULL(CAST(j.CSAddr2 AS NVARCHAR(max)), '') +")
            vSql.AppendLine("       CASE WHEN j.CSAddr2 <> '' and j.CSAddr2 is not null THEN ', ' + CHAR(13) + CHAR(10) ELSE '' END +")
            vSql.AppendLine("       ISNULL(CAST(j.CSAddr3 AS NVARCHAR(max)), '') +")
            vSql.AppendLine("       CASE WHEN j.CSAddr3 <> '' and j.CSAddr3 is not null THEN ', ' + CHAR(13) + CHAR(10) ELSE '' END +")
            vSql.AppendLine("       ISNULL(CAST(j.CSAddr4 AS NVARCHAR(max)), '') +")
            vSql.AppendLine("       CASE WHEN j.CSAddr4 <> '' and j.CSAddr4 is not null THEN ', ' + CHAR(13) + CHAR(10) ELSE '' END +")
            vSql.AppendLine("       ISNULL(CAST(j.CSCity AS NVARCHAR(max)), '') +")
            vSql.AppendLine("       CASE WHEN j.CSCity <> '' and j.CSCity is not null THEN ', ' ELSE '' END +")
            vSql.AppendLine("       ISNULL(CAST(j.CSState AS NVARCHAR(max)), '') +")
            vSql.AppendLine("       CASE WHEN j.CSState <> '' and j.CSState is not null THEN ' ' ELSE '' END +")
            vSql.AppendLine("       ISNULL(CAST(j.CSPostalCode AS NVARCHAR(max)), '') AS SAddress")
            vSql.AppendLine("FROM tblCustomer AS j LEFT OUTER JOIN")
            ' vwJobTotals, vwJobPaymentTotals and dbo.fnFormatTimeToDateTime must exist before
            ' this CREATE VIEW runs.
            vSql.AppendLine("       vwJobTotals AS t ON j.CustomerId = t.CustomerId LEFT OUTER JOIN")
            vSql.AppendLine("       vwJobPaymentTotals AS p ON j.CustomerId = p.CustomerId LEFT OUTER JOIN")
            vSql.AppendLine("       tblSetupJobException AS e ON j.JobExceptionId = e.Id LEFT OUTER JOIN")
            ' The self-join on ParentId supplies the parent's CName as CustomerName; a record
            ' without a parent gets NULL.
            vSql.AppendLine("       tblCustomer AS c ON j.ParentId = c.CustomerId LEFT OUTER JOIN")
            vSql.AppendLine("       tblUser AS u ON j.SchedUserId = u.UserId")
            ' Flags are compared exactly against -1 and 0, so any other stored value excludes the
            ' row.
            vSql.AppendLine("WHERE (j.RecordType = 2) AND (j.PendingForQB = -1) AND (j.CIsActive = -1) AND (j.Deleted = 0)")
            vSql.AppendLine("UNION All")
            vSql.AppendLine("SELECT j.CustomerId, j.ParentId, j.CName, c.CName AS CustomerName, j.CFullName, j.RecordType, ")
            ' The CASE has no ELSE, but the WHERE below limits this branch to RecordType 0 and 1,
            ' so RecordTypeText is always set.
            vSql.AppendLine("       CASE ")
            vSql.AppendLine("            WHEN j.RecordType = 0 THEN 'Customer'")
            vSql.AppendLine("            WHEN j.RecordType = 1 THEN 'Location'")
            vSql.AppendLine("       END AS RecordTypeText, ")
            vSql.AppendLine("       j.CSAddr1, j.CSAddr2, j.CSAddr3, j.CSAddr4, j.CSCity, j.CSState, j.CSPostalCode, ")
            vSql.AppendLine("       j.CJobTypeRef, Null AS UInitial, ")
            ' NULLs stand in for the job-only columns so this branch matches the first column for
            ' column; UNION ALL pairs columns by position.
            vSql.AppendLine("       Null AS SchedDate, Null AS StartTime, Null AS EndTime, ")
            vSql.AppendLine("       Null AS CompletedDate, Null AS JobException, Null AS PaymentTotal, Null AS JobTotal,")
            vSql.AppendLine("       ISNULL(CAST(j.CSAddr1 AS NVARCHAR(max)), '') +")
            vSql.AppendLine("       CASE WHEN j.CSAddr1 <> '' and j.CSAddr1 is not null THEN ', ' + CHAR(13) + CHAR(10) ELSE '' END +")
            vSql.AppendLine("       ISNULL(CAST(j.CSAddr2 AS NVARCHAR(max)), '') +")
            vSql.AppendLine("       CASE WHEN j.CSAddr2 <> '' and j.CSAddr2 is not null THEN ', ' + CHAR(13) + CHAR(10) ELSE '' END +")
            vSql.AppendLine("       ISNULL(CAST(j.CSAddr3 AS NVARCHAR(max)), '') +")
            vSql.AppendLine("       CASE WHEN j.CSAddr3 <> '' and j.CSAddr3 is not null THEN ', ' + CHAR(13) + CHAR(10) ELSE '' END +")
            vSql.AppendLine("       ISNULL(CAST(j.CSAddr4 AS NVARCHAR(max)), '') +")
            vSql.AppendLine("       CASE WHEN j.CSAddr4 <> '' and j.CSAddr4 is not null THEN ', ' + CHAR(13) + CHAR(10) ELSE '' END +")
            vSql.AppendLine("       ISNULL(CAST(j.CSCity AS NVARCHAR(max)), '') +")
            vSql.AppendLine("       CASE WHEN j.CSCity <> '' and j.CSCity is not null THEN ', ' ELSE '' END +")
            vSql.AppendLine("       ISNULL(CAST(j.CSState AS NVARCHAR(max)), '') +")
            vSql.AppendLine("       CASE WHEN j.CSState <> '' and j.CSState is not null THEN ' ' ELSE '' END +")
            vSql.AppendLine("       ISNULL(CAST(j.CSPostalCode AS NVARCHAR(max)), '') AS SAddress")
            vSql.AppendLine("FROM tblCustomer AS j LEFT OUTER JOIN")
            vSql.AppendLine("       tblCustomer AS c ON j.ParentId = c.CustomerId ")
            ' This branch needs no totals joins because its money columns are NULL.
            vSql.AppendLine("WHERE ((j.RecordType = 0) OR (j.RecordType = 1)) AND (j.PendingForQB = -1) AND (j.CIsActive = -1) AND (j.Deleted = 0)")
        End If

        Return vSql.ToString
    End Function

End Class
