''' <summary>
''' Defines a view totalling the quantity of inventory items (ListType 1 or 6) already allocated to
''' jobs, unposted batched history records and contracts. Each source appears twice, once keyed by
''' Site:Bin and once by Site alone, so the outer GROUP BY returns one total per item per bin and
''' one per item per site. Every branch applies the same date cutoff read from
''' tblSetup2.InventoryAllocatedFrom. The SQL is produced only for version 1.0.201 or later.
''' </summary>
Public Class vwItemAllocated
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwItemAllocated", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version(1, 0, 201) Then
            Drop_Object()
            b.AppendLine("CREATE VIEW [dbo].[vwItemAllocated] AS")
            b.AppendLine("SELECT ItemRef, Bin, SUM(Allocated) as Allocated")
            b.AppendLine("FROM (")
            b.AppendLine("    -- Job Items")
            ' The bin key joins JItemSite and JItemBin with a colon, so site East with bin A3
            ' becomes East:A3, which differs from the plain site key East of the site-only branch.
            b.AppendLine("    SELECT tblJobItem.JItemRef AS ItemRef, tblJobItem.JItemSite + ':' + tblJobItem.JItemBin AS Bin, SUM(tblJobItem.JItemQuantity) AS Allocated")
            b.AppendLine("    FROM tblJobItem INNER JOIN")
            b.AppendLine("        tblCustomer ON tblJobItem.CustomerId = tblCustomer.CustomerId INNER JOIN")
            b.AppendLine("        tblItemList ON tblJobItem.JItemRef = tblItemList.FullName")
            ' Job lines count only for customer records with RecordType 2, CIsActive -1,
            ' CJobStatus 1 and Deleted 0, and only for items with JItemPrintOnWO -1.
            b.AppendLine("    WHERE (tblCustomer.RecordType = 2) AND (tblCustomer.CIsActive = - 1) AND (tblCustomer.CJobStatus = 1) AND (tblCustomer.Deleted = 0) AND")
            b.AppendLine("        (tblItemList.ListType = 1 OR tblItemList.ListType = 6) AND (tblJobItem.JItemPrintOnWO = - 1) AND")
            ' Site and bin must both be non-empty here, so a line with a site but no bin adds only
            ' to the site total from the next branch.
            b.AppendLine("        (tblJobItem.JItemSite IS NOT NULL) AND (tblJobItem.JItemSite <> N'') AND")
            b.AppendLine("        (tblJobItem.JItemBin IS NOT NULL) AND (tblJobItem.JItemBin <> N'') AND")
            ' InventoryAllocatedFrom -1 removes the date limit; any other value N allows dates up
            ' to today plus N days, so 7 covers the coming week and 0 reaches only today. The
            ' subquery must yield one row: more than one raises an error, and none gives NULL,
            ' which excludes every row.
            b.AppendLine("        (tblCustomer.SchedDate <= (CASE WHEN (SELECT InventoryAllocatedFrom FROM tblSetup2) = -1 THEN '12/31/9999' ELSE DATEADD(DAY, (SELECT InventoryAllocatedFrom FROM tblSetup2), CONVERT(date, GETDATE())) END))")
            b.AppendLine("    GROUP BY tblJobItem.JItemRef, tblJobItem.JItemSite + ':' + tblJobItem.JItemBin")
            b.AppendLine("")
            b.AppendLine("    UNION ALL")
            b.AppendLine("")
            ' Same filter as the bin branch but without the bin test, so each line counts toward
            ' its site total once.
            b.AppendLine("    SELECT tblJobItem.JItemRef AS ItemRef, tblJobItem.JItemSite AS Bin, SUM(tblJobItem.JItemQuantity) AS Allocated")
            b.AppendLine("    FROM tblJobItem INNER JOIN")
            b.AppendLine("        tblCustomer ON tblJobItem.CustomerId = tblCustomer.CustomerId INNER JOIN")
            b.AppendLine("        tblItemList ON tblJobItem.JItemRef = tblItemList.FullName")
            b.AppendLine("    WHERE (tblCustomer.RecordType = 2) AND (tblCustomer.CIsActive = - 1) AND (tblCustomer.CJobStatus = 1) AND (tblCustomer.Deleted = 0) AND")
            b.AppendLine("        (tblItemList.ListType = 1 OR tblItemList.ListType = 6) AND (tblJobItem.JItemPrintOnWO = - 1) AND")
            b.AppendLine("        (tblJobItem.JItemSite IS NOT NULL) AND (tblJobItem.JItemSite <> N'') AND")
            b.AppendLine("        (tblCustomer.SchedDate <= (CASE WHEN (SELECT InventoryAllocatedFrom FROM tblSetup2) = -1 THEN '12/31/9999' ELSE DATEADD(DAY, (SELECT InventoryAllocatedFrom FROM tblSetup2), CONVERT(date, GETDATE())) END))")
            b.AppendLine("    GROUP BY tblJobItem.JItemRef, tblJobItem.JItemSite")
            b.AppendLine("")
            b.AppendLine("    UNION ALL")
            b.AppendLine("")
            b.AppendLine("    -- Batched job items")
            b.AppendLine("    SELECT tblHistoryItem.JItemRef AS ItemRef, tblHistoryItem.JItemSite + ':' + tblHistoryItem.JItemBin AS Bin, SUM(tblHistoryItem.JItemQuantity) AS Allocated")
            b.AppendLine("    FROM tblHistoryItem INNER JOIN")
            b.AppendLine("        tblHistory ON tblHistoryItem.HistoryId = tblHistory.HistoryId INNER JOIN")
            b.AppendLine("        tblItemList ON tblHistoryItem.JItemRef = tblItemList.FullName")
            ' Batched history lines count while CJobBillType is 1, 3 or 4 and CJobBillTypePosted
            ' is 0, and the cutoff is compared against ScheduledStart.
            b.AppendLine("    WHERE (tblHistory.CJobBillType IN (1, 3, 4)) AND (tblHistory.CJobBillTypePosted = 0) AND")
            b.AppendLine("        (tblItemList.ListType = 1 OR tblItemList.ListType = 6) AND")
            b.AppendLine("        (tblHistoryItem.JItemSite IS NOT NULL) AND (tblHistoryItem.JItemSite <> N'') AND")
            ' Here the bin only has to be non-null, so an empty bin gives a key such as East: with
            ' a trailing colon.
            b.AppendLine("        (tblHistoryItem.JItemBin IS NOT NULL) AND")
            b.AppendLine("        (tblHistory.ScheduledStart <= (CASE WHEN (SELECT InventoryAllocatedFrom FROM tblSetup2) = -1 THEN '12/31/9999' ELSE DATEADD(DAY, (SELECT InventoryAllocatedFrom FROM tblSetup2), CONVERT(date, GETDATE())) END))")
            b.AppendLine("    GROUP BY tblHistoryItem.JItemRef, tblHistoryItem.JItemSite + ':' + tblHistoryItem.JItemBin")
            b.AppendLine("")
            b.AppendLine("    UNION ALL")
            b.AppendLine("")
            b.AppendLine("    SELECT tblHistoryItem.JItemRef AS ItemRef, tblHistoryItem.JItemSite AS Bin, SUM(tblHistoryItem.JItemQuantity) AS Allocated")
            b.AppendLine("    FROM tblHistoryItem INNER JOIN")
            b.AppendLine("        tblHistory ON tblHistoryItem.HistoryId = tblHistory.HistoryId INNER JOIN")
            b.AppendLine("        tblItemList ON tblHistoryItem.JItemRef = tblItemList.FullName")
            b.AppendLine("    WHERE (tblHistory.CJobBillType IN (1, 3, 4)) AND (tblHistory.CJobBillTypePosted = 0) AND")
            b.AppendLine("        (tblItemList.ListType = 1 OR tblItemList.ListType = 6) AND")
            b.AppendLine("        (tblHistoryItem.JItemSite IS NOT NULL) AND (tblHistoryItem.JItemSite <> N'') AND")
            b.AppendLine("        (tblHistoryItem.JItemBin IS NOT NULL) AND")
            b.AppendLine("        (tblHistory.ScheduledStart <= (CASE WHEN (SELECT InventoryAllocatedFrom FROM tblSetup2) = -1 THEN '12/31/9999' ELSE DATEADD(DAY, (SELECT InventoryAllocatedFrom FROM tblSetup2), CONVERT(date, GETDATE())) END))")
            b.AppendLine("    GROUP BY tblHistoryItem.JItemRef, tblHistoryItem.JItemSite")
            b.AppendLine("")
            b.AppendLine("    UNION ALL")
            b.AppendLine("")
            b.AppendLine("    -- Service agreement items")
            b.AppendLine("    SELECT tblContractItem.JItemRef AS ItemRef, tblContractItem.JItemSite + ':' + tblContractItem.JItemBin AS Bin, SUM(tblContractItem.JItemQuantity) AS Allocated")
            b.AppendLine("    FROM tblContractItem INNER JOIN")
            b.AppendLine("        tblContract ON tblContractItem.ContractId = tblContract.Id INNER JOIN")
            b.AppendLine("        tblItemList ON tblContractItem.JItemRef = tblItemList.FullName")
            ' Contract lines count for Status 0, a NextBillDate within the cutoff and a
            ' ContractExpiry after today, so a contract expiring today is already excluded.
            b.AppendLine("    WHERE (tblContract.Status = 0) AND")
            b.AppendLine("        (tblItemList.ListType = 1 OR tblItemList.ListType = 6) AND")
            ' There is no bin test in this branch. With the default CONCAT_NULL_YIELDS_NULL
            ' setting, a null JItemBin makes the whole key NULL, and such lines gather under a
            ' NULL Bin in the outer grouping.
            b.AppendLine("        (tblContractItem.JItemSite IS NOT NULL) AND (tblContractItem.JItemSite <> N'') AND")
            b.AppendLine("        (tblContract.NextBillDate <= (CASE WHEN (SELECT InventoryAllocatedFrom FROM tblSetup2) = -1 THEN '12/31/9999' ELSE DATEADD(DAY, (SELECT InventoryAllocatedFrom FROM tblSetup2), CONVERT(date, GETDATE())) END)) AND")
            b.AppendLine("        (tblContract.ContractExpiry > CAST(GETDATE() AS DATE))")
            b.AppendLine("    GROUP BY tblContractItem.JItemRef, tblContractItem.JItemSite + ':' + tblContractItem.JItemBin")
            b.AppendLine("")
            b.AppendLine("    UNION ALL")
            b.AppendLine("")
            b.AppendLine("    SELECT tblContractItem.JItemRef AS ItemRef, tblContractItem.JItemSite AS Bin, SUM(tblContractItem.JItemQuantity) AS Allocated")
            b.AppendLine("    FROM tblContractItem INNER JOIN")
            b.AppendLine("        tblContract ON tblContractItem.ContractId = tblContract.Id INNER JOIN")
            b.AppendLine("        tblItemList ON tblContractItem.JItemRef = tblItemList.FullName")
            b.AppendLine("    WHERE (tblContract.Status = 0) AND")
            b.AppendLine("        (tblItemList.ListType = 1 OR tblItemList.ListType = 6) AND")
            b.AppendLine("        (tblContractItem.JItemSite IS NOT NULL) AND (tblContractItem.JItemSite <> N'') AND")
            b.AppendLine("        (tblContract.NextBillDate <= (CASE WHEN (SELECT InventoryAllocatedFrom FROM tblSetup2) = -1 THEN '12/31/9999' ELSE DATEADD(DAY, (SELECT InventoryAllocatedFrom FROM tblSetup2), CONVERT(date, GETDATE())) END)) AND")
            b.AppendLine("        (tblContract.ContractExpiry > CAST(GETDATE() AS DATE))")
            b.AppendLine("    GROUP BY tblContractItem.JItemRef, tblContractItem.JItemSite")
            b.AppendLine("")
            ' The branches are already grouped, and the outer GROUP BY merges job, history and
            ' contract totals that share an item and key. For example, 2 from jobs and 3 from
            ' contracts for East:A3 give Allocated 5.
            b.AppendLine(") as CombinedResults")
            b.AppendLine("GROUP BY ItemRef, Bin")
        End If
        Return b.ToString
    End Function
End Class
