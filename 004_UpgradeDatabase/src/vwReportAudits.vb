''' <summary>
''' Generates a reporting view over vwAuditLog that gives every audit entry of fifteen record types
''' a readable parent name and record name, plus a separate time-of-day column. Each UNION ALL
''' branch filters the log on one ARecordType literal. It then LEFT JOINs from the audited record id
''' to the table holding that kind of record, and on to its owning customer, contract, history or
''' location. The script is produced only when the checked version is at least 1.0.201. Otherwise
''' Drop_Object is not called and an empty string is returned.
''' </summary>
Public Class vwReportAudits
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportAudits", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim result As New Text.StringBuilder

        ' Version compares component by component as numbers, so "1.0.30" is below "1.0.201" and
        ' yields no script; a string that is not a valid version makes the constructor throw.
        If New Version(pCheckVerision) >= New Version("1.0.201") Then
            Drop_Object()
            ' Unlike the function scripts, no header comment or SET lines are emitted, so the view
            ' text begins directly with CREATE VIEW.
            result.AppendLine("Create VIEW [dbo].[vwReportAudits] AS")

            ' All fifteen branches must select nine columns of matching types in the same order,
            ' because UNION ALL pairs them by position and takes its column names from this first
            ' branch; a new column has to be added to every branch.
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], c.CName [Record Parent], c.CName [Record Name], a.ARecordType [Record Type]")
            result.AppendLine("    , a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            ' datediff(day, 0, ts) counts whole days since 1900-01-01, and subtracting them leaves
            ' the time on 1900-01-01. The string converts to a datetime two days before that, so
            ' adding it moves the result to 1899-12-30: 2024-03-15 14:30 becomes 1899-12-30 14:30.
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            ' The LEFT JOIN keeps an audit entry whose customer row is gone, with null Record
            ' Parent and Record Name.
            result.AppendLine("FROM dbo.vwAuditLog a LEFT JOIN dbo.tblCustomer c ON a.ARecordID = c.CListID")
            ' Entries are picked by exact ARecordType text; a type not named in any WHERE here
            ' never appears in the view.
            result.AppendLine("WHERE a.ARecordType = 'Customer'")
            result.AppendLine("UNION ALL")
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], c.CName [Record Parent], j.JItemRef [Record Name], a.ARecordType [Record Type]")
            result.AppendLine("    , a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            ' Job items reach their customer through tblJobItem.CustomerId; if the item is
            ' missing, both joined names are null.
            result.AppendLine("FROM dbo.vwAuditLog a LEFT JOIN dbo.tblJobItem j ON a.ARecordID = j.Id LEFT JOIN dbo.tblCustomer c ON j.CustomerId = c.CustomerId")
            result.AppendLine("WHERE a.ARecordType = 'Job Item'")
            result.AppendLine("UNION ALL")
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], l.InventoryLocationName [Record Parent], i.InventoryName [Record Name]")
            result.AppendLine("    , a.ARecordType [Record Type], a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            ' Inventory rows take their location's name as parent, joined through
            ' InventoryLocationID.
            result.AppendLine("FROM dbo.vwAuditLog a LEFT JOIN dbo.tblInventory i ON a.ARecordID = i.InventoryID LEFT JOIN dbo.tblInventoryLocation l ON i.InventoryLocationID = l.InventoryLocationID")
            result.AppendLine("WHERE a.ARecordType = 'Inventory'")
            result.AppendLine("UNION ALL")
            ' For an inventory location, the location name fills both parent and record name.
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], l.InventoryLocationName [Record Parent], l.InventoryLocationName [Record Name]")
            result.AppendLine("    , a.ARecordType [Record Type], a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            result.AppendLine("FROM dbo.vwAuditLog a LEFT JOIN dbo.tblInventoryLocation l ON a.ARecordID = l.InventoryLocationID")
            result.AppendLine("WHERE a.ARecordType = 'Inventory Location'")
            result.AppendLine("UNION ALL")
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], l.InventoryLocationName [Record Parent], r.RestockItemRef [Record Name]")
            result.AppendLine("    , a.ARecordType [Record Type], a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            ' Restock points join to their location through RestockLocationID.
            result.AppendLine("FROM dbo.vwAuditLog a LEFT JOIN dbo.tblInventoryRestock r ON a.ARecordID = r.RestockID LEFT JOIN dbo.tblInventoryLocation l ON r.RestockLocationID = l.InventoryLocationID")
            result.AppendLine("WHERE a.ARecordType = 'Inventory Restock Point'")
            result.AppendLine("UNION ALL")
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], c.CName [Record Parent], t.ContractName [Record Name]")
            result.AppendLine("    , a.ARecordType [Record Type], a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            result.AppendLine("FROM dbo.vwAuditLog a LEFT JOIN dbo.tblContract t ON a.ARecordID = t.Id LEFT JOIN dbo.tblCustomer c ON t.CustomerId = c.CustomerId")
            result.AppendLine("WHERE a.ARecordType = 'Contract'")
            result.AppendLine("UNION ALL")
            ' Contract items use the contract name as parent, not the customer, and take the item
            ' name from JItemRef.
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], t.ContractName [Record Parent], i.JItemRef [Record Name]")
            result.AppendLine("    , a.ARecordType [Record Type], a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            result.AppendLine("FROM dbo.vwAuditLog a LEFT JOIN dbo.tblContractItem i ON a.ARecordID = i.Id LEFT JOIN dbo.tblContract t ON i.ContractId = t.Id ")
            result.AppendLine("WHERE a.ARecordType = 'Contract Item'")
            result.AppendLine("UNION ALL")
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], c.CName [Record Parent], t.ContractName [Record Name]")
            result.AppendLine("    , a.ARecordType [Record Type], a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            result.AppendLine("FROM dbo.vwAuditLog a LEFT JOIN dbo.tblContractHistory t ON a.ARecordID = t.Id LEFT JOIN dbo.tblCustomer c ON t.CustomerId = c.CustomerId")
            result.AppendLine("WHERE a.ARecordType = 'Contract History'")
            result.AppendLine("UNION ALL")
            ' Same shape as Contract Item, but through the history tables linked by
            ' ContractHistoryId.
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], t.ContractName [Record Parent], i.JItemRef [Record Name]")
            result.AppendLine("    , a.ARecordType [Record Type], a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            result.AppendLine("FROM dbo.vwAuditLog a LEFT JOIN dbo.tblContractHistoryItem i ON a.ARecordID = i.Id LEFT JOIN dbo.tblContractHistory t ON i.ContractHistoryId = t.Id ")
            result.AppendLine("WHERE a.ARecordType = 'Contract History Item'")
            result.AppendLine("UNION ALL")
            ' Here t.CName is the history row's own CName column, while c.CName is the customer's.
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], c.CName [Record Parent], t.CName [Record Name]")
            result.AppendLine("    , a.ARecordType [Record Type], a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            ' History entries match tblHistory on its HistoryId key, and reach the customer
            ' through the history's CustomerId.
            result.AppendLine("FROM dbo.vwAuditLog a LEFT JOIN dbo.tblHistory t ON a.ARecordID = t.HistoryId LEFT JOIN dbo.tblCustomer c ON t.CustomerId = c.CustomerId")
            result.AppendLine("WHERE a.ARecordType = 'History'")
            result.AppendLine("UNION ALL")
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], t.CName [Record Parent], i.JItemRef [Record Name]")
            result.AppendLine("    , a.ARecordType [Record Type], a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            result.AppendLine("FROM dbo.vwAuditLog a LEFT JOIN dbo.tblHistoryItem i ON a.ARecordID = i.Id LEFT JOIN dbo.tblHistory t ON i.HistoryId = t.HistoryId ")
            result.AppendLine("WHERE a.ARecordType = 'History Item'")
            result.AppendLine("UNION ALL")
            ' Batch invoices show the customer's CName as parent and its CFullName as record name;
            ' the invoice table supplies only the customer link.
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], c.CName [Record Parent], c.CFullName [Record Name]")
            result.AppendLine("    , a.ARecordType [Record Type], a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            result.AppendLine("FROM dbo.vwAuditLog a LEFT JOIN dbo.tblBatchInvoice b ON a.ARecordID = b.BatchInvoiceId LEFT JOIN dbo.tblCustomer c ON b.CustomerId = c.CustomerId")
            result.AppendLine("WHERE a.ARecordType = 'Batch Invoice'")
            result.AppendLine("UNION ALL")
            ' Equipment rows name the item by EItem and reach the customer through
            ' tblEquipment.CustomerId.
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], c.CName [Record Parent], e.EItem [Record Name]")
            result.AppendLine("    , a.ARecordType [Record Type], a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            result.AppendLine("FROM dbo.vwAuditLog a LEFT JOIN dbo.tblEquipment e ON a.ARecordID = e.Id LEFT JOIN dbo.tblCustomer c ON e.CustomerId = c.CustomerId")
            result.AppendLine("WHERE a.ARecordType = 'Equipment'")
            result.AppendLine("UNION ALL")
            ' A timestamp may reach a customer three ways, and COALESCE takes them in order: the
            ' direct CustomerId match, then the custom date's customer, then the history's. A row
            ' with only HistoryId set therefore shows the history's customer.
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], COALESCE(j.CName, c.CName, ch.CName) [Record Parent], t.UInitial [Record Name]")
            result.AppendLine("    , a.ARecordType [Record Type], a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            result.AppendLine("FROM dbo.vwAuditLog a")
            result.AppendLine("    LEFT JOIN dbo.tblTimeStamps t ON a.ARecordID = t.Id")
            result.AppendLine("    LEFT JOIN dbo.tblCustomer j ON t.CustomerId = j.CustomerId")
            ' The parenthesised INNER JOIN pairs each custom date with its customer before the
            ' LEFT JOIN, so a date without a matching customer gives null for c instead of
            ' removing the audit entry.
            result.AppendLine("    LEFT JOIN (dbo.tblJobCustomDates d INNER JOIN dbo.tblCustomer c ON c.CustomerId = d.CustomerId) ON t.CustomDateId = d.Id")
            result.AppendLine("    LEFT JOIN (dbo.tblHistory h INNER JOIN dbo.tblCustomer ch ON ch.CustomerId = h.CustomerId) ON t.HistoryId = h.HistoryId")
            result.AppendLine("WHERE a.ARecordType = 'Timestamp'")
            result.AppendLine("UNION ALL")
            ' The record name comes from fnCorrespondenceTypeToString, so that function must exist
            ' in the target before this view is created.
            result.AppendLine("SELECT a.AuditTimestamp [Audit Date], a.ALogin [Modified By], c.CName [Record Parent], dbo.fnCorrespondenceTypeToString(e.XType) [Record Name]")
            result.AppendLine("    , a.ARecordType [Record Type], a.ARecordField [Record Field], a.AOldValue [Old Value], a.ANewValue [New Value]")
            result.AppendLine("    ,  '1899-12-30' + dateadd(day, -datediff(day, 0, a.AuditTimestamp), a.AuditTimestamp) [Audit Time]")
            result.AppendLine("FROM dbo.vwAuditLog a LEFT JOIN dbo.tblCorrespondence e ON a.ARecordID = e.Id LEFT JOIN dbo.tblCustomer c ON e.CustomerId = c.CustomerId")
            result.AppendLine("WHERE a.ARecordType = 'Correspondence'")

        End If

        ' When the version check fails, the builder is untouched and the empty string is returned.
        Return result.ToString
    End Function
End Class
