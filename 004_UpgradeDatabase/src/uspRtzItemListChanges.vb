''' <summary>
''' Generates a procedure that condenses unprocessed list-item change entries in tblRtzSync into
''' work for a consumer. Pending removals are collected. Add/update entries made obsolete by a
''' removal or by a newer entry for the same item are deleted, and only the surviving entries get
''' ProcessPending = 1. It returns two result sets: the removed ItemIds, then the current
''' tblItemList data for each item still to add or update.
''' </summary>
Public Class uspRtzItemListChanges
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspRtzItemListChanges", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim ret As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.110") Then
            Drop_Object()
            ret.AppendLine("CREATE PROCEDURE [dbo].[uspRtzItemListChanges] AS")
            ret.AppendLine("BEGIN")
            ret.AppendLine("    set nocount on;")
            ret.AppendLine("    declare @removeIds table(LogId uniqueidentifier, ItemId uniqueidentifier)")
            ret.AppendLine("    declare @addIds table(LogId uniqueidentifier, ItemId uniqueidentifier)")
            ret.AppendLine("")
            ' Removal entries without an ItemId are ignored here and stay unflagged.
            ret.AppendLine("    insert @removeIds(LogId, ItemId) select Id, ItemId from dbo.tblRtzSync where ItemType = 'list item' and ChangeType = 'remove' and ItemId is not null and RecordProcessed is null")
            ret.AppendLine("")
            ret.AppendLine("    --There may be obsolete add/update entries for items that were later deleted, remove the obsolete add/update entries.")
            ' This runs before @addIds is built, so an item with a pending remove never appears in
            ' the add/update set. The match is on ItemId alone, not ItemType.
            ret.AppendLine("    delete s from @removeIds r join dbo.tblRtzSync s on r.ItemId = s.ItemId where r.LogId <> s.Id and s.ChangeType <> 'remove' and s.RecordProcessed is null")
            ret.AppendLine("")
            ret.AppendLine("    --only one update record per ItemId is needed, get the most recent add/update entry for each item - group by ItemId then get top 1 matching ItemId and Max(RecordAdded)")
            ret.AppendLine("    insert @addIds(LogId, ItemId)")
            ret.AppendLine("    select o.Id, o.ItemId from")
            ret.AppendLine("    (")
            ret.AppendLine("        select r.ItemId, max(RecordAdded) MaxRecordAdded")
            ret.AppendLine("        from dbo.tblRtzSync r")
            ret.AppendLine("        where r.ItemType = 'list item' and r.ChangeType <> 'remove' and r.ItemId is not null and r.RecordProcessed is null")
            ret.AppendLine("        group by r.ItemId")
            ret.AppendLine("    ) i")
            ' Example: item X with unprocessed entries stamped 10:00 and 10:05 keeps only the
            ' 10:05 entry. If two entries share the latest stamp, TOP 1 without ORDER BY picks one
            ' of them.
            ret.AppendLine("    cross apply")
            ret.AppendLine("    (")
            ret.AppendLine("        select top 1 s.Id, s.ItemId")
            ret.AppendLine("        from dbo.tblRtzSync s")
            ret.AppendLine("        where s.ItemId = i.ItemId and s.RecordAdded = i.MaxRecordAdded and s.ChangeType <> 'remove' and s.RecordProcessed is null")
            ret.AppendLine("    ) o")
            ret.AppendLine("")
            ret.AppendLine("    --delete redundant add/update entries for the items")
            ret.AppendLine("    delete s from @addIds a join dbo.tblRtzSync s on a.ItemId = s.ItemId where a.LogId <> s.Id and s.ChangeType <> 'remove' and s.RecordProcessed is null")
            ret.AppendLine("")
            ret.AppendLine("    --clear orphaned process pending flags, then set process pending flags to help NT expedite clean up")
            ' Every unprocessed list-item flag is cleared first, so flags left from an earlier run
            ' are dropped and only the entries chosen in this run end up pending.
            ret.AppendLine("    update dbo.tblRtzSync set ProcessPending = 0 where RecordProcessed is null and ItemType = 'list item' and ProcessPending <> 0")
            ret.AppendLine("    update s set ProcessPending = 1 from @removeIds r join dbo.tblRtzSync s on r.LogId = s.Id")
            ret.AppendLine("    update s set ProcessPending = 1 from @addIds a join dbo.tblRtzSync s on a.LogId = s.Id")
            ret.AppendLine("")
            ret.AppendLine("    --values for NT to process")
            ret.AppendLine("    select ItemId from @removeIds")
            ret.AppendLine("    select i.Id, FullName, i.[Desc], i.Price, i.SalesTaxCodeRef, i.ListType, i.DiscountPercent, i.GroupItem, i.GroupItemQty, i.GroupItemOrder, i.PrintItemInGroup, i.OnHand, i.PurchaseCost, i.PurchaseDesc")
            ' The inner joins drop any chosen entry whose item no longer exists in tblItemList,
            ' although that entry is still flagged pending above.
            ret.AppendLine("        from @addIds a join dbo.tblRtzSync s on a.LogId = s.Id join dbo.tblItemList i on a.ItemId = i.Id")
            ret.AppendLine("END")
        End If
        Return ret.ToString
    End Function
End Class
