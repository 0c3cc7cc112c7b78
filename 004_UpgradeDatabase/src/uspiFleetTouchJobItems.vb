' Generates a stored procedure that works on one job whose items were unlocked. It renumbers the
' job's tblJobItem rows so each group row is followed by its sub items, and resets each group
' row's amount to the sum of its sub items. The work happens in a table variable in passes: a
' first ordering, a group-aware float ordering, renumbering to whole numbers, then totals. Only
' the last statement writes back. Below version 1.0.82, Create_Table_Sql returns an empty string
' without calling Drop_Object.
Option Strict Off
Option Explicit On

Imports SSSettings.AppSettings
Imports MiroRia.Database
Imports ObraVan.Validate
Imports System.Data.SqlClient


''' <summary>
''' Summary description for uspiFleetTouchJobItems
''' </summary>
Public Class uspiFleetTouchJobItems
    Inherits TableBase

#Region "Public Interface"

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        ' call the base class..
        MyBase.New("uspiFleetTouchJobItems", pSource, pTarget)

        IsProc = True

    End Sub


    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.82") Then

            Drop_Object()

            sb.AppendLine("create procedure [dbo].[uspiFleetTouchJobItems](@JobId uniqueidentifier)")
            sb.AppendLine("as")
            sb.AppendLine("begin")
            sb.AppendLine("   set nocount on")
            sb.AppendLine("   declare @ItemsUnlocked smallint")
            ' If no tblCustomer row has this Id, @ItemsUnlocked stays null, coalesce turns it into
            ' 0, and the procedure changes nothing.
            sb.AppendLine("   select @ItemsUnlocked = ItemsUnlocked from tblCustomer")
            sb.AppendLine("      where CustomerId = @JobId")
            sb.AppendLine("")
            sb.AppendLine("   --Touch-up only if the job items were explicitly unlocked by the user after the job was sent to raldaVia.")
            sb.AppendLine("   --If it was unlocked, it may have been edited such that the normal merging of raldaVia and CYLEREX records ")
            sb.AppendLine("   --could have unpredictable and inconsistent JItemSortOrder and incorrect JItemAmount for Group items.")
            sb.AppendLine("   --Validity of changes to JItemQuantity of Group items are indeterminate and ignored.")
            sb.AppendLine("   if not (coalesce(@ItemsUnlocked, 0) = 0)")
            sb.AppendLine("   begin")
            sb.AppendLine("")
            sb.AppendLine("      --The original Queue JobItem processing has already occurred for all job item activity records in the Queue unless there were errors of course.")
            sb.AppendLine("      --JobItem Id's that already existed will have been updated with data from raldaVia.  JobItem Id's that didn't exist will have been added and have a null UpdateOrder.")
            sb.AppendLine("      --Revision 10 SEP 2015 TMW: NT JobItem class is currently setting UpdateOrder = JItemSortOrder.  However, UpdateOrder is a nullable field and not all CYLEREX scenarios are known so null UpdateOrder will still be a consideration.")
            sb.AppendLine("      --Now we may have group items totals that are wrong.  We may have multiple items with the same JItemSortOrder index.  ")
            sb.AppendLine("      --Some non-group items may have  JItemSortOrder indexes that put them in the middle of a group they don't belong to.  ")
            sb.AppendLine("      --Values: JItemGroupType may be null, 'Group' or 'GroupSub'.  JItemGroup may be null for JItemGroupType = null.  For 'Group' type it will be its own Id.")
            sb.AppendLine("      --For 'GroupSub' type, it will be the Id of the parent 'Group' record.")
            sb.AppendLine("")
            sb.AppendLine("      --Get the data we need to work with.")
            sb.AppendLine("      declare @table table(jsort smallint not null, uorder float null, id uniqueidentifier not null, itemAmount decimal(18, 4) not null, groupType nvarchar(50) null, groupId uniqueidentifier null)")
            sb.AppendLine("      insert @table (jsort, uorder, id, itemAmount, groupType, groupId)")
            sb.AppendLine("         select JItemSortOrder, UpdateOrder, Id, JItemAmount, JItemGroupType, JItemGroup")
            sb.AppendLine("            from tblJobItem where (CustomerId = @JobId)")
            sb.AppendLine("")
            sb.AppendLine("      --Sort the previously existing records (uorder is not null) sorted by CYLEREX determined uorder followed by raldaVia added records (uorder is null) sorted by their jsort from raldaVia. ")
            sb.AppendLine("      --This resulting order is a ballpark order and not necessarily the desired final order.  It also guarantees a unique uorder for each which is required to get the final desired order. ")
            sb.AppendLine("      declare @t1 table(orderId smallint identity(1,1) not null, id uniqueidentifier not null)")
            ' Identity values follow the ORDER BY of each insert, so rows with an UpdateOrder get
            ' 1..k in that order and new rows continue from k+1 in JItemSortOrder order. Example:
            ' B (uorder 1), A (uorder 2), D (null, jsort 3), C (null, jsort 5) become 1, 2, 3, 4.
            sb.AppendLine("      insert @t1 (id) select id from @table where not (uorder is null) order by uorder")
            sb.AppendLine("      insert @t1 (id) select id from @table where uorder is null order by jsort")
            ' Both columns now hold the same unique whole number, which the group pass below uses
            ' to place sub items.
            sb.AppendLine("      update @table set jsort = b.orderId, uorder = b.orderId")
            sb.AppendLine("         from @table a join @t1 b on a.id = b.id")
            sb.AppendLine("")
            sb.AppendLine("      --It appears as though both raldaVia and CYLEREX can delete a subgroup item and reassign a subgroup item to a different item without changing its Id")
            sb.AppendLine("      --but neither can add back a deleted subgroup item or insert a subgroup item into a group.")
            sb.AppendLine("      --Unfortunately, CYLEREX can delete a subgroup item and raldaVia can modify it which means it gets added back and needs a sort order appropriate to the group it belongs to.")
            sb.AppendLine("      --Now we can use the unique float type uorder's determined above to get the final desired ordering by group.")
            ' A sub item at position 7 under a group at position 2 gets 2 + 7/10000 = 2.0007, so
            ' it sorts after its group and before position 3, and sub items keep their relative
            ' order. This holds while positions stay below 10000, keeping the offset under 1. The
            ' group row shares its own groupId but is typed 'Group', so it does not move.
            sb.AppendLine("      update sg set uorder = (g.uorder + (sg.uorder / 10000))")
            sb.AppendLine("         from @table g join @table sg on g.groupId = sg.groupId")
            sb.AppendLine("            where (g.groupType = 'Group') and (sg.groupType = 'GroupSub')")
            sb.AppendLine("")
            sb.AppendLine("      --Translate the ordered float values into ordered integer values.")
            sb.AppendLine("      declare @t2 table(orderId smallint identity(1,1) not null, id uniqueidentifier not null)")
            ' Example: values 1, 2, 2.0007, 3 become 1, 2, 3, 4, replacing the fractional values
            ' in both columns.
            sb.AppendLine("      insert @t2 (id) select id from @table order by uorder")
            sb.AppendLine("      update @table set jsort = b.orderId, uorder = b.orderId")
            sb.AppendLine("         from @table a join @t2 b on a.id = b.id")
            sb.AppendLine("")
            sb.AppendLine("      --We need to patch up group item totals too.")
            sb.AppendLine("      --I have observed occasions where handset will send back 'Group' items with no 'GroupSub' items.  Hence the coalesce and left join.")
            ' Example: sub items of 10.50 and 4.50 give their group 15.00. A group with no sub
            ' items gets 0 through the left join and coalesce.
            sb.AppendLine("      update g set itemAmount = coalesce(sg.GroupSum, 0) from")
            sb.AppendLine("         (select groupId, itemAmount from @table")
            sb.AppendLine("            where groupType = 'Group') g")
            sb.AppendLine("         left join")
            sb.AppendLine("         (select groupId, Sum(itemAmount) GroupSum from @table")
            sb.AppendLine("            where groupType = 'GroupSub'")
            sb.AppendLine("            group by groupId) sg")
            sb.AppendLine("         on g.groupId = sg.groupId")
            sb.AppendLine("")
            sb.AppendLine("      --Now let's put these touched up values where they belong.")
            ' Only these three columns are written, matched by Id, and rows of other jobs never
            ' entered @table, so they are left alone.
            sb.AppendLine("      update tblJobItem set JItemSortOrder = t.jsort")
            sb.AppendLine("            , UpdateOrder = t.uorder")
            sb.AppendLine("            , JItemAmount = t.itemAmount")
            sb.AppendLine("         from @table t join tblJobItem on t.id = tblJobItem.Id")
            sb.AppendLine("   end")
            sb.AppendLine("")
            sb.AppendLine("end")

        End If

        Return sb.ToString

    End Function

#End Region

End Class
