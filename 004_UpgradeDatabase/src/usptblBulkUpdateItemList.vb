' Generates, for versions 1.0.190 and later, a procedure that merges the staging table
' tblBulkUpdateItemList into tblItemList and leaves staging empty. Rows pair up on four keys:
' FullName, ListType, GroupItem and GroupItemOrder, with text compared case-sensitively. The steps
' follow a fixed order: normalize discounts, prune item rows missing from staging, default group
' quantities, drop unchanged and inactive staging rows, update matches, insert the rest, then
' relink group names. Each step works on whatever staging rows the earlier steps left behind.
Imports ObraVan.clsHelper

Public Class usptblBulkUpdateItemList
    Inherits TableBase
#Region "Constructors"
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("usptblBulkUpdateItemList", pSource, pTarget)
        IsProc = True
    End Sub
#End Region

#Region "Functions"

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        ' Below 1.0.190, nothing is dropped and an empty string is returned.
        If (New Version(pCheckVerision) >= New Version("1.0.190")) Then
            Drop_Object()
            sb.AppendLine("Create procedure usptblBulkUpdateItemList as")
            sb.AppendLine("begin")
            sb.AppendLine("")
            sb.AppendLine("--update Discounts to appropriate prices and decimal values for our use")
            sb.AppendLine("update dbo.tblBulkUpdateItemList")
            ' Discount rows turn negative: Price 5 becomes -5 and DiscountPercent 10 becomes -0.1.
            ' Zero, negative and null values all become 0. This runs first, so the unchanged-row
            ' comparison below sees the stored form.
            sb.AppendLine("set Price = case when Price > 0 then Price * -1 else 0 end, DiscountPercent  = case when DiscountPercent > 0 then DiscountPercent / 100 * -1 else 0 end")
            sb.AppendLine("where ListType = 3")
            sb.AppendLine("")
            sb.AppendLine("--delete tblItemList records that do not exist in tblBulkUpdateItemList based on the key fields")
            ' The right join keeps every tblItemList row and deletes those with no staging match
            ' on the four keys. Staging is thus treated as the complete list, and an empty staging
            ' table deletes every item row.
            sb.AppendLine("delete b from dbo.tblBulkUpdateItemList a right join dbo.tblItemList b on ")
            sb.AppendLine("a.FullName = b.FullName Collate SQL_Latin1_General_CP1_CS_AS")
            sb.AppendLine("and a.ListType = b.ListType")
            sb.AppendLine("and IsNull(a.GroupItem, '') = IsNull(b.GroupItem, '') Collate SQL_Latin1_General_CP1_CS_AS")
            sb.AppendLine("and a.GroupItemOrder = b.GroupItemOrder")
            sb.AppendLine("where a.FullName Is null")
            sb.AppendLine("")
            sb.AppendLine("--update all group sub items that are discount and payment type to a default qty of 1")
            ' g is the member row, matched by its GroupItem to the FullName of the group row i;
            ' only the member's quantity changes.
            sb.AppendLine("update g set GroupItemQty = 1 from tblBulkUpdateItemList i join tblBulkUpdateItemList g on i.FullName = g.GroupItem Collate SQL_Latin1_General_CP1_CS_AS")
            sb.AppendLine("where g.GroupItemQty = 0 and i.ListType in (3, 7)")
            sb.AppendLine("")
            sb.AppendLine("--update all group sub items that are other charge type and are percentage to a default qty of 1")
            sb.AppendLine("update g set GroupItemQty = 1 from tblBulkUpdateItemList i join tblBulkUpdateItemList g on i.FullName = g.GroupItem Collate SQL_Latin1_General_CP1_CS_AS")
            sb.AppendLine("where g.GroupItemQty = 0 and i.ListType = 5 and i.DiscountPercent <> 0")
            sb.AppendLine("")
            sb.AppendLine("--delete all from tblBulkUpdateItemList that are unchanged in tblItemList")
            ' A staging row is dropped only when every listed column matches. Columns compared
            ' without IsNull never match when null, so such rows survive into the update step.
            sb.AppendLine("delete a from dbo.tblBulkUpdateItemList a join dbo.tblItemList b on")
            sb.AppendLine("a.FullName = b.FullName Collate SQL_Latin1_General_CP1_CS_AS and ")
            sb.AppendLine("a.Price = b.Price and ")
            sb.AppendLine("a.DiscountPercent = b.DiscountPercent and")
            sb.AppendLine("IsNull(a.Class, '') = IsNull(b.Class, '') Collate SQL_Latin1_General_CP1_CS_AS and")
            sb.AppendLine("IsNull(a.GroupItem, '') = IsNull(b.GroupItem, '') Collate SQL_Latin1_General_CP1_CS_AS and")
            sb.AppendLine("IsNull(a.ListId, '') = IsNull(b.ListId, '') and")
            sb.AppendLine("a.GroupItemOrder = b.GroupItemOrder and")
            sb.AppendLine("a.GroupItemQty = b.GroupItemQty and")
            sb.AppendLine("a.ListType = b.ListType and")
            sb.AppendLine("a.OnHand = b.OnHand and")
            sb.AppendLine("a.PurchaseCost = b.PurchaseCost and")
            sb.AppendLine("IsNull(a.SalesTaxCodeRef, '') = IsNull(b.SalesTaxCodeRef, '') Collate SQL_Latin1_General_CP1_CS_AS and")
            sb.AppendLine("IsNull(a.PurchaseDesc, '') = IsNull(b.PurchaseDesc, '') Collate SQL_Latin1_General_CP1_CS_AS and")
            sb.AppendLine("IsNull(a.[Desc], '') = IsNull(b.[Desc], '') Collate SQL_Latin1_General_CP1_CS_AS and")
            sb.AppendLine("a.PrintItemInGroup = b.PrintItemInGroup and")
            sb.AppendLine("IsNull(a.ManufacturerPartNumber, '') = IsNull(b.ManufacturerPartNumber, '') Collate SQL_Latin1_General_CP1_CS_AS and")
            sb.AppendLine("IsNull(a.PreferredVendor, '') = IsNull(b.PreferredVendor, '') Collate SQL_Latin1_General_CP1_CS_AS")
            sb.AppendLine("")
            sb.AppendLine("--delete all tblItemList records that are no longer active")
            ' Matches on FullName alone, so every tblItemList row with that name is deleted,
            ' whatever its ListType or group position.
            sb.AppendLine("delete a from dbo.tblItemList a join dbo.tblBulkUpdateItemList b on a.FullName = b.FullName Collate SQL_Latin1_General_CP1_CS_AS where b.IsActive = 0")
            sb.AppendLine("")
            sb.AppendLine("--delete all records from tblBulkUpdateItemList that are not active")
            sb.AppendLine("delete dbo.tblBulkUpdateItemList where IsActive = 0")
            sb.AppendLine("")
            sb.AppendLine("-- Updates changes to existing tblItemList records with remaining tblBulkUpdateItemList records")
            ' Only rows matching on the four keys are updated, and a staging row matching several
            ' item rows updates each one. GroupItemListId is not copied here.
            sb.AppendLine("update a set a.Price = b.Price ,")
            sb.AppendLine("a.ListId = b.ListId ,")
            sb.AppendLine("a.DiscountPercent = b.DiscountPercent ,")
            sb.AppendLine("a.Class = b.Class ,")
            sb.AppendLine("a.GroupItem = b.GroupItem ,")
            sb.AppendLine("a.GroupItemOrder = b.GroupItemOrder ,")
            sb.AppendLine("a.GroupItemQty = b.GroupItemQty ,")
            sb.AppendLine("a.OnHand = b.OnHand,")
            sb.AppendLine("a.PurchaseCost = b.PurchaseCost,")
            sb.AppendLine("a.SalesTaxCodeRef = b.SalesTaxCodeRef, ")
            sb.AppendLine("a.PurchaseDesc = b.PurchaseDesc,")
            sb.AppendLine("a.[Desc] = b.[Desc],")
            sb.AppendLine("a.PrintItemInGroup = b.PrintItemInGroup, ")
            sb.AppendLine("a.ManufacturerPartNumber = b.ManufacturerPartNumber, ")
            sb.AppendLine("a.PreferredVendor = b.PreferredVendor")
            sb.AppendLine("from dbo.tblItemList a, dbo.tblBulkUpdateItemList b")
            sb.AppendLine("where a.FullName = b.FullName Collate SQL_Latin1_General_CP1_CS_AS and a.ListType = b.ListType and IsNull(a.GroupItem, '') = IsNull(b.GroupItem, '') Collate SQL_Latin1_General_CP1_CS_AS and a.GroupItemOrder = b.GroupItemOrder")
            sb.AppendLine("")
            sb.AppendLine("--delete all records from tblBulkUpdateItemList used to update existing tblItemList records")
            ' Removing the rows just used leaves only staging rows with no key match, which the
            ' insert below adds with a fresh newid().
            sb.AppendLine("delete a from dbo.tblBulkUpdateItemList a join dbo.tblItemList b on")
            sb.AppendLine("a.FullName = b.FullName Collate SQL_Latin1_General_CP1_CS_AS and a.ListType = b.ListType and IsNull(a.GroupItem, '') = IsNull(b.GroupItem, '') Collate SQL_Latin1_General_CP1_CS_AS and a.GroupItemOrder = b.GroupItemOrder")
            sb.AppendLine("")
            sb.AppendLine("--what remains in tblBulkUpdateItemList are new, active records, insert them")
            sb.AppendLine("insert dbo.tblItemList")
            sb.AppendLine("           (Id, FullName, ListId, GroupItemListId, [Desc], Price, SalesTaxCodeRef, ListType, DiscountPercent, Class, GroupItem, GroupItemQty, GroupItemOrder, OnHand, PurchaseCost, PurchaseDesc, PrintItemInGroup, ManufacturerPartNumber, PreferredVendor)")
            sb.AppendLine("Select newid(), FullName, ListId, GroupItemListId, [Desc], Price, SalesTaxCodeRef, ListType, DiscountPercent, Class, GroupItem, GroupItemQty, GroupItemOrder, OnHand, PurchaseCost, PurchaseDesc, PrintItemInGroup, ManufacturerPartNumber, PreferredVendor")
            sb.AppendLine("from dbo.tblBulkUpdateItemList")
            sb.AppendLine("")
            sb.AppendLine("--empty this table so the next run doesn't question whether it's in use in the UI")
            sb.AppendLine("delete dbo.tblBulkUpdateItemList")
            sb.AppendLine("")
            sb.AppendLine("--patch up GroupItem to match FullName for group items that may be in categories")
            ' When a row's GroupItemListId equals another row's ListId, its GroupItem is rewritten
            ' to that row's FullName. For example, 'A' becomes 'B:A' when the linked FullName is
            ' 'B:A'. Rows with an empty GroupItem or GroupItemListId are left alone.
            sb.AppendLine("update a set GroupItem = b.FullName")
            sb.AppendLine("from dbo.tblItemList a join dbo.tblItemList b on a.GroupItemListId = b.ListId")
            sb.AppendLine("where IsNull(a.GroupItemListId, '') <> '' and IsNull(a.GroupItem, '') <> '' and a.GroupItem <> b.FullName")
            sb.AppendLine("")
            sb.AppendLine("End")


        End If

        Return sb.ToString
    End Function

#End Region

End Class
