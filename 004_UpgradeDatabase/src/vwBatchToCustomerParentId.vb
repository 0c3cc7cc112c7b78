''' <summary>
''' Defines a view giving, for each unposted history record chosen for batch invoicing, the customer
''' the invoice posts under. Bill type 4 records walk the customer ParentId chain to its top and
''' report that customer as ParentId. Bill type 1 records keep their own ParentId. The SQL is
''' produced only for version 1.0.153 or later.
''' </summary>
Public Class vwBatchToCustomerParentId
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwBatchToCustomerParentId", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        ' "1.0.152" skips the block and returns an empty string, and an invalid version string
        ' makes New Version throw.
        If New Version(pCheckVerision) >= New Version(1, 0, 153) Then
            Drop_Object()
            b.AppendLine("CREATE VIEW [dbo].[vwBatchToCustomerParentId]  AS")
            b.AppendLine("")
            b.AppendLine("--Batch invoice to top customer level, the ParentId is modified to be the top customer's CustomerId")
            b.AppendLine("--The actual history record's ParentId might be tied to a location, this view will get the top customer's CustomerId for posting the batch invoice")
            b.AppendLine("WITH CustomerList AS")
            ' Example: history H on location L, whose parent C has no ParentId, yields chain rows
            ' (L, C, H, 1) and (C, null, H, 2).
            b.AppendLine("   (SELECT c.CustomerId, c.ParentId, h.HistoryId, c.CFullName, ")
            b.AppendLine(vbTab & VbTab & "1 AS CustLevel")
            b.AppendLine(vbTab & "FROM tblCustomer AS c INNER JOIN ")
            b.AppendLine(vbTab & VbTab & "tblHistory AS h ON c.CustomerId = h.CustomerId ")
            b.AppendLine(vbTab & "WHERE (h.CJobBillTypePosted = 0) AND (h.CJobStatus = 4) AND (h.ScheduledEnd IS NOT NULL) AND (h.ScheduledStart IS NOT NULL) AND (h.CJobBillType = 4)")
            b.AppendLine("")
            b.AppendLine(vbTab & "UNION ALL")
            b.AppendLine("")
            b.AppendLine(vbTab & "SELECT j.CustomerId, j.ParentId, cl.HistoryId, j.CFullName, ")
            b.AppendLine(vbTab & VbTab & "cl.CustLevel + 1")
            b.AppendLine(vbTab & "FROM tblCustomer AS j INNER JOIN ")
            b.AppendLine(vbTab & VbTab & "CustomerList AS cl ON j.CustomerId = cl.ParentId)")
            b.AppendLine("SELECT h.HistoryId, h.CustomerId, cl.CustomerId AS ParentId, h.CJobBillType")
            b.AppendLine("FROM CustomerList AS cl INNER JOIN ")
            b.AppendLine(vbTab & "tblHistory AS h ON cl.HistoryId = h.HistoryId ")
            ' Keeps only the top of each chain, so H comes out with CustomerId L and ParentId C; a
            ' chain that never reaches a null ParentId yields no row for its history record.
            b.AppendLine("WHERE cl.ParentId IS NULL")
            b.AppendLine("")
            b.AppendLine("UNION ALL")
            b.AppendLine("")
            b.AppendLine("--Batch invoice to customer/location")
            b.AppendLine("SELECT HistoryId, CustomerId, ParentId, CJobBillType")
            b.AppendLine("FROM tblHistory")
            b.AppendLine("WHERE (CJobBillTypePosted = 0) AND (CJobStatus = 4) AND (ScheduledEnd IS NOT NULL) AND (ScheduledStart IS NOT NULL) AND (CJobBillType = 1)")
        End If
        Return b.ToString
    End Function
End Class
