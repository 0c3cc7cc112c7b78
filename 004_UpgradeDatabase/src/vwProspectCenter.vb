' Builds, for checked versions of 1.0.177 or later, the CREATE VIEW script for a prospect listing
' over non-deleted customer records. One branch returns RecordType 12 rows labelled 'Prospect
' Job', with schedule, exception and money columns. A UNION ALL adds RecordType 10 and 11 rows
' labelled 'Prospect' and 'Prospect Location', with those columns NULL. Every row also carries a
' ConvertText hint, built from its Converted flag and its parent's ConvertedToId, and a
' pipe-delimited SearchField.
Imports System.Text
Public Class vwProspectCenter
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwProspectCenter", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim vSql As New StringBuilder
        ' An older checked version yields an empty string, and Drop_Object is not called. Version
        ' compares each part as a number, so 1.0.99 is below 1.0.177 and 1.0.1770 is above it.
        If New Version(pCheckVerision) >= New Version("1.0.177") Then ' Added some fields
            Drop_Object()

            vSql.AppendLine("CREATE VIEW [dbo].[vwProspectCenter] AS")
            vSql.AppendLine("SELECT j.CustomerId, j.ParentId, j.CName, c.CName AS CustomerName, j.CFullName, j.RecordType, 'Prospect Job' AS RecordTypeText, ")
            vSql.AppendLine("       j.CSAddr1, j.CSAddr2, j.CSAddr3, j.CSAddr4, j.CSCity, j.CSState, j.CSPostalCode, ")
            vSql.AppendLine("       j.CJobTypeRef, u.UInitial, ")
            vSql.AppendLine("       j.SchedDate, dbo.fnFormatTimeToDateTime(j.SchedStart) as StartTime, dbo.fnFormatTimeToDateTime(j.SchedEnd) as EndTime, ")
            ' JobTotal is NULL when vwJobTotals has no row or either Total or SalesTaxAmount is
            ' NULL. PaymentTotal is NULL for jobs with no qualifying payments in
            ' vwJobPaymentTotals.
            vSql.AppendLine("       j.CompletedDate, e.JobException, p.PaymentTotal, t.Total + t.SalesTaxAmount AS JobTotal, ")
            ' Same address assembly as vwPendingForQB. Non-empty address lines end with ', ' plus
            ' CR LF, the city with ', ', and the state with a space. So Addr1 'A', City 'B', State
            ' 'C', Postal 'D' gives 'A, ' CRLF 'B, C D'.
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
            vSql.AppendLine("       ISNULL(CAST(j.CSPostalCode AS NVARCHAR(max)), '') AS SAddress,")
            vSql.AppendLine("       j.CJobStatus, j.CSalesRepRef, ")
            vSql.AppendLine("       j.CIsActive, j.Converted, ")
            ' WHEN clauses are tried in order, so Converted -1 wins whatever the parent's state.
            ' With Converted 0, the text depends on whether the parent (c, via ParentId) has a
            ' ConvertedToId. A job whose ParentId matches no record also gets 'Convert Prospect
            ' first', since the LEFT JOIN leaves c.ConvertedToId NULL. A Converted value other
            ' than -1 or 0 gives NULL.
            vSql.AppendLine("       CASE ")
            vSql.AppendLine("            WHEN j.Converted = -1 THEN char(13) + char(10) + 'Already Converted' ")
            vSql.AppendLine("            WHEN j.Converted = 0 and c.ConvertedToId IS NULL THEN char(13) + char(10) + 'Convert Prospect first' ")
            vSql.AppendLine("            WHEN j.Converted = 0 and c.ConvertedToId IS NOT NULL THEN char(13) + char(10) + 'Convert to Customer Job' ")
            vSql.AppendLine("       END AS ConvertText, ")
            vSql.AppendLine("       j.CCreateDateTime, j.CCreateUser, ")
            ' SearchField wraps each of the name, company, billing and shipping address, phone,
            ' contact, account, PO, invoice and e-mail fields in '|' delimiters. COALESCE turns
            ' each NULL into an empty string, because a single NULL operand would make the whole
            ' concatenation NULL. Example: CName 'X', CCompanyName NULL, CLastName 'Y' starts
            ' '|X||Y|'. The delimiters let a pattern such as '%|X|%' match a whole field value.
            vSql.AppendLine("       CAST('|' + COALESCE (j.CName, '') + '|' + COALESCE (j.CCompanyName, '') + '|' + COALESCE (j.CLastName, '') + '|' + COALESCE (j.CBAddr1, '') ")
            vSql.AppendLine("       + '|' + COALESCE (j.CBAddr2, '') + '|' + COALESCE (j.CBAddr3, '') + '|' + COALESCE (j.CBAddr4, '') + '|' + COALESCE (j.CBCity, '') ")
            vSql.AppendLine("       + '|' + COALESCE (j.CBState, '') + '|' + COALESCE (j.CBPostalCode, '') + '|' + COALESCE (j.CSAddr1, '') + '|' + COALESCE (j.CSAddr2, '') ")
            vSql.AppendLine("       + '|' + COALESCE (j.CSAddr3, '') + '|' + COALESCE (j.CSAddr4, '') + '|' + COALESCE (j.CSCity, '') + '|' + COALESCE (j.CSState, '') ")
            vSql.AppendLine("       + '|' + COALESCE (j.CSPostalCode, '')  + '|' + COALESCE (j.CPhone, '') + '|' + COALESCE (j.CAltPhone, '') + '|' + COALESCE (j.CContact, '') ")
            vSql.AppendLine("       + '|' + COALESCE (j.CAltContact, '') + '|' + COALESCE (j.CAccountNumber, '') + '|' + COALESCE (j.CJobPO, '') + '|' + COALESCE (j.CJobCustPO, '') + '|' + COALESCE (j.CJobInvoice, '') ")
            vSql.AppendLine("       + '|' + COALESCE (j.CEMail, '') + '|' + COALESCE (j.CSEMail, '') + '|' AS NVARCHAR(MAX)) AS SearchField ")
            vSql.AppendLine("FROM tblCustomer AS j LEFT OUTER JOIN")
            ' vwJobTotals, vwJobPaymentTotals and dbo.fnFormatTimeToDateTime must exist before
            ' this CREATE VIEW runs.
            vSql.AppendLine("       vwJobTotals AS t ON j.CustomerId = t.CustomerId LEFT OUTER JOIN")
            vSql.AppendLine("       vwJobPaymentTotals AS p ON j.CustomerId = p.CustomerId LEFT OUTER JOIN")
            vSql.AppendLine("       tblSetupJobException AS e ON j.JobExceptionId = e.Id LEFT OUTER JOIN")
            vSql.AppendLine("       tblCustomer AS c ON j.ParentId = c.CustomerId LEFT OUTER JOIN")
            vSql.AppendLine("       tblUser AS u ON j.SchedUserId = u.UserId")
            ' Only Deleted is filtered here, so inactive and already converted prospect jobs still
            ' appear.
            vSql.AppendLine("WHERE (j.RecordType = 12) AND (j.Deleted = 0)")
            vSql.AppendLine("UNION All")
            ' This branch must keep the first branch's column count and order, since UNION ALL
            ' pairs columns by position; NULLs fill the job-only columns.
            vSql.AppendLine("SELECT j.CustomerId, j.ParentId, j.CName, c.CName AS CustomerName, j.CFullName, j.RecordType, ")
            vSql.AppendLine("       CASE ")
            vSql.AppendLine("            WHEN j.RecordType = 10 THEN 'Prospect'")
            vSql.AppendLine("            WHEN j.RecordType = 11 THEN 'Prospect Location'")
            vSql.AppendLine("       END AS RecordTypeText, ")
            vSql.AppendLine("       j.CSAddr1, j.CSAddr2, j.CSAddr3, j.CSAddr4, j.CSCity, j.CSState, j.CSPostalCode, ")
            vSql.AppendLine("       j.CJobTypeRef, Null AS UInitial, ")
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
            vSql.AppendLine("       ISNULL(CAST(j.CSPostalCode AS NVARCHAR(max)), '') AS SAddress,")
            vSql.AppendLine("       j.CJobStatus, j.CSalesRepRef, ")
            vSql.AppendLine("       j.CIsActive, j.Converted, ")
            ' A prospect (10) with Converted 0 is offered conversion to a customer. A prospect
            ' location (11) with Converted 0 needs its parent converted first, which is checked
            ' through the parent's ConvertedToId. Converted -1 is tested first, so it overrides
            ' both.
            vSql.AppendLine("       CASE ")
            vSql.AppendLine("            WHEN j.Converted = -1 THEN char(13) + char(10) + 'Already Converted' ")
            vSql.AppendLine("            WHEN j.RecordType = 10 and j.Converted = 0 THEN char(13) + char(10) + 'Convert to Customer' ")
            vSql.AppendLine("            WHEN j.RecordType = 11 and j.Converted = 0 and c.ConvertedToId IS NULL THEN char(13) + char(10) + 'Convert Prospect first' ")
            vSql.AppendLine("            WHEN j.RecordType = 11 and j.Converted = 0 and c.ConvertedToId IS NOT NULL THEN 'Convert to Customer Location' ")
            vSql.AppendLine("       END AS ConvertText, ")
            vSql.AppendLine("       j.CCreateDateTime, j.CCreateUser, ")
            ' This is the same pipe-delimited SearchField as in the first branch, so a search
            ' treats both branches alike.
            vSql.AppendLine("       CAST('|' + COALESCE (j.CName, '') + '|' + COALESCE (j.CCompanyName, '') + '|' + COALESCE (j.CLastName, '') + '|' + COALESCE (j.CBAddr1, '') ")
            vSql.AppendLine("       + '|' + COALESCE (j.CBAddr2, '') + '|' + COALESCE (j.CBAddr3, '') + '|' + COALESCE (j.CBAddr4, '') + '|' + COALESCE (j.CBCity, '') ")
            vSql.AppendLine("       + '|' + COALESCE (j.CBState, '') + '|' + COALESCE (j.CBPostalCode, '') + '|' + COALESCE (j.CSAddr1, '') + '|' + COALESCE (j.CSAddr2, '') ")
            vSql.AppendLine("       + '|' + COALESCE (j.CSAddr3, '') + '|' + COALESCE (j.CSAddr4, '') + '|' + COALESCE (j.CSCity, '') + '|' + COALESCE (j.CSState, '') ")
            vSql.AppendLine("       + '|' + COALESCE (j.CSPostalCode, '')  + '|' + COALESCE (j.CPhone, '') + '|' + COALESCE (j.CAltPhone, '') + '|' + COALESCE (j.CContact, '') ")
            vSql.AppendLine("       + '|' + COALESCE (j.CAltContact, '') + '|' + COALESCE (j.CAccountNumber, '') + '|' + COALESCE (j.CJobPO, '') + '|' + COALESCE (j.CJobCustPO, '') + '|' + COALESCE (j.CJobInvoice, '') ")
            vSql.AppendLine("       + '|' + COALESCE (j.CEMail, '') + '|' + COALESCE (j.CSEMail, '') + '|' AS NVARCHAR(MAX)) AS SearchField ")
            vSql.AppendLine("FROM tblCustomer AS j LEFT OUTER JOIN")
            ' Only the parent self-join is needed here, because the money and schedule columns are
            ' NULL.
            vSql.AppendLine("       tblCustomer AS c ON j.ParentId = c.CustomerId ")
            vSql.AppendLine("WHERE ((j.RecordType = 10) OR (j.RecordType = 11)) AND (j.Deleted = 0)")
        End If

        Return vSql.ToString
    End Function

End Class
