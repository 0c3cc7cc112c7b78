''' <summary>
''' Builds vwGetHistoryItemTotals, which gives one row per tblHistory record with item totals,
''' taxable and non-taxable amounts, cost and gross profit. Create_Table_Sql recreates it only when
''' the checked version is at least 1.0.126, and returns an empty string otherwise. Five derived
''' tables, r1 to r5, each aggregate tblHistoryItem per HistoryId and are left-joined to tblHistory.
''' The middle query sums them, turning missing matches into 0, and the outer query derives the
''' amounts and profit figures from those sums.
''' </summary>
Public Class vwGetHistoryItemTotals
   Inherits TableBase

   Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
      MyBase.New("vwGetHistoryItemTotals", pSource, pTarget)
      Me.IsView = True
   End Sub

   Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
      Dim sb As New Text.StringBuilder

      ' Version comparison is numeric per component: "1.0.125" returns an empty script, while
      ' "1.0.126" and above rebuild the view.
      If New Version(pCheckVerision) >= New Version("1.0.126") Then
         Drop_Object()
         sb.AppendLine("CREATE VIEW [dbo].[vwGetHistoryItemTotals] AS ")
         ' This block comment lists the ListType codes the filters below test, e.g. 3 for
         ' discounts and 4 for groups.
         sb.AppendLine("/* .")
         sb.AppendLine("Public Enum QB_ITEM_TYPE ")
         sb.AppendLine("   Service_Item = 0 ")
         sb.AppendLine("   Inventory_Part = 1 ")
         sb.AppendLine("   NonInventory_Part = 2 ")
         sb.AppendLine("   Discount_Type = 3 ")
         sb.AppendLine("   Group_Type = 4 ")
         sb.AppendLine("   OtherCharge_Type = 5 ")
         sb.AppendLine("   Inventory_Assembly = 6 ")
         sb.AppendLine("   Payment_Type = 7 ")
         sb.AppendLine("End Enum ")
         sb.AppendLine("*/ ")
         sb.AppendLine("SELECT HistoryId, Total, BigCount, ")
         ' Worked example: items of 100 taxable and 50 non-taxable, followed by a taxable discount
         ' of -30, give portions of -20 and -10. TaxableAmount is then 100 - 20 = 80 and
         ' NonTaxableAmount is 50 - 10 = 40, matching r2's Total of 120.
         sb.AppendLine("   (TaxableGross + TaxableDiscountPortion) AS TaxableAmount, ")
         sb.AppendLine("   (NonTaxableGross + NonTaxableDiscountPortion) AS NonTaxableAmount, ")
         sb.AppendLine("   SalesTaxPercent, ")
         sb.AppendLine("   Cost, ")
         sb.AppendLine("   Total - Cost AS GrossProfit, ")
         ' The CASE keeps a zero Total from being divided by; Total 200 and Cost 150 give
         ' GrossProfit 50 and a percentage of 50 / 200.
         sb.AppendLine("   CASE WHEN Total = 0 THEN 0 ELSE (Total - Cost) / Total END AS GrossProfitPercentage ")
         sb.AppendLine("FROM ( ")
         ' r1, r3, r4 and r5 are grouped by HistoryId alone, so each supplies at most one row per
         ' history to these sums. Histories with no matching items get 0 through COALESCE.
         sb.AppendLine("SELECT h.HistoryId, ")
         sb.AppendLine("   SUM(COALESCE(r1.TaxableDiscountPortion, 0)) AS TaxableDiscountPortion, ")
         sb.AppendLine("   SUM(COALESCE(r1.NonTaxableDiscountPortion, 0)) AS NonTaxableDiscountPortion, ")
         sb.AppendLine("   SUM(COALESCE(r2.Total, 0)) AS Total, ")
         ' With one r2 row per history, this SUM returns that history's rate unchanged.
         sb.AppendLine("   SUM(COALESCE(r2.SalesTaxPercent, 0)) AS SalesTaxPercent, ")
         sb.AppendLine("   SUM(COALESCE(r2.CountOf, 0)) AS BigCount, ")
         sb.AppendLine("   SUM(COALESCE(r3.TaxableGross, 0)) AS TaxableGross, ")
         sb.AppendLine("   SUM(COALESCE(r4.NonTaxableGross, 0)) AS NonTaxableGross, ")
         sb.AppendLine("   SUM(COALESCE(r5.Cost, 0)) AS Cost")
         sb.AppendLine("")
         sb.AppendLine("FROM tblHistory h ")
         sb.AppendLine("")
         sb.AppendLine("LEFT JOIN ( ")
         sb.AppendLine("   --This subquery returns job total taxable discount amount portions only. ")
         sb.AppendLine("   --Be aware that multiple discounts may be applied to a given item. ")
         sb.AppendLine("   --An overall job total of the r.Totals or r.Taxables returned from this query would be wrong. ")
         sb.AppendLine("   --The TaxableDiscountPortion and NonTaxableDiscountPortion are weighted portions of taxable discounts only. ")
         sb.AppendLine("   --Non-taxable discounts are not factored here.  They should be factored in another subquery or outer query. ")
         sb.AppendLine("   --Someday we ought to move sales tax rate and item type information to history so we aren't exposed to changes ")
         sb.AppendLine("   --in the current tblQBTaxCodes or tblItemList or tblSalesTax. ")
         sb.AppendLine("   SELECT r.HistoryId, ")
         ' Each taxable discount is split in proportion to the items sorted before it: Taxable 100
         ' of Total 150 with DiscountAmount -30 gives -20 taxable and -10 non-taxable. Several
         ' discounts on one history are summed.
         sb.AppendLine("      COALESCE(SUM(r.Taxable / r.Total * r.DiscountAmount), 0) AS TaxableDiscountPortion, ")
         sb.AppendLine("      COALESCE(SUM((r.Total - r.Taxable) / r.Total * r.DiscountAmount), 0) AS NonTaxableDiscountPortion ")
         sb.AppendLine("   FROM ")
         sb.AppendLine("   ( ")
         sb.AppendLine("   --A note about payments.  In CYLEREX, payment amounts are included to convert Percent Discounts and Percent Other Charges to dollar amounts ")
         sb.AppendLine("   --but they are not used to apportion the dollar discounts for tax calculation purposes. ")
         sb.AppendLine("   --This select is the taxable discount item. ")
         ' Each row here is one taxable discount item, carrying its amount and the two sums
         ' computed in the subqueries below.
         sb.AppendLine("   SELECT j3.HistoryId, j3.JItemAmount As DiscountAmount, ")
         sb.AppendLine("   ( ")
         sb.AppendLine("      --This select is the total of taxable and non-taxable items above the taxable discount that it applies to. ")
         sb.AppendLine("      SELECT COALESCE(SUM(j1.JItemAmount), 0) ")
         sb.AppendLine("      FROM  tblHistoryItem j1 LEFT JOIN tblItemList l1 ON j1.JItemRef = l1.FullName ")
         ' Only items sorted before this discount in the same history count. Rows with ListType 3,
         ' 4 or 7 are left out, and unmatched items count unless their JItemGroupType is Group.
         sb.AppendLine("      WHERE j1.HistoryId = j3.HistoryId AND j1.JItemSortOrder < j3.JItemSortOrder ")
         sb.AppendLine("      --Bug 1950 here we must assume renamed/deleted/inactivated QB items which are not Group items in our history are not discount or payment items items until Bug 1865 is resolved. ")
         sb.AppendLine("      AND ( ")
         sb.AppendLine("            (l1.ListType IN (0,1,2,5,6)) ")
         sb.AppendLine("            OR ( (l1.ListType IS NULL) AND (COALESCE(j1.JItemGroupType, '') != 'Group') ) --Note that (Null != 'Group') returns False.  So does (Null = Null).  COALESCE(Null, '') != 'Group' returns True. ")
         sb.AppendLine("         ) ")
         sb.AppendLine("   ) AS Total, ")
         sb.AppendLine("   ( ")
         sb.AppendLine("      --This select is the total of the taxable items the taxable discount applies to. ")
         sb.AppendLine("      SELECT COALESCE(SUM(j2.JItemAmount), 0) ")
         sb.AppendLine("      FROM  tblHistoryItem j2 LEFT JOIN tblQBTaxCodes q2 ON j2.JItemSalesTaxCode = q2.TaxCode LEFT JOIN tblItemList l2 ON j2.JItemRef = l2.FullName ")
         ' An item whose tax code has no tblQBTaxCodes match gives a null here and is excluded
         ' from Taxable, although it is still counted in Total.
         sb.AppendLine("      WHERE j2.HistoryId = j3.HistoryId AND j2.JItemSortOrder < j3.JItemSortOrder AND q2.IsTaxable = -1 ")
         sb.AppendLine("      --Bug 1950 ditto. ")
         sb.AppendLine("      AND ( ")
         sb.AppendLine("            (l2.ListType IN (0,1,2,5,6)) ")
         sb.AppendLine("            OR ( (l2.ListType IS NULL) AND (COALESCE(j2.JItemGroupType, '') != 'Group') ) ")
         sb.AppendLine("         ) ")
         sb.AppendLine("   ) AS Taxable ")
         sb.AppendLine("   FROM  tblHistoryItem j3 LEFT JOIN tblQBTaxCodes q3 ON j3.JItemSalesTaxCode = q3.TaxCode LEFT JOIN tblItemList l3 ON j3.JItemRef = l3.FullName ")
         sb.AppendLine("   --Bug 1950 The subqueries above want other ListTypes so they must consider when it's null.  Here we specifically want Discount_Type or not at all. ")
         ' Non-taxable discounts, with IsTaxable 0, are filtered out here and are counted instead
         ' in r4's ListType 3 branch.
         sb.AppendLine("   WHERE l3.ListType = 3 AND q3.IsTaxable = -1 ")
         sb.AppendLine("   ) AS r ")
         sb.AppendLine("   WHERE r.Total != 0 --Avoid division by zero ")
         sb.AppendLine("   GROUP BY r.HistoryId ")
         sb.AppendLine(") AS r1 ON h.HistoryId = r1.HistoryId ")
         sb.AppendLine("")
         sb.AppendLine("LEFT JOIN ( ")
         sb.AppendLine("   --This subquery is the things that can be summed over all the job items that aren't Group items. ")
         sb.AppendLine("   SELECT j4.HistoryId, ")
         ' Total includes discounts and payments and skips only group rows; COUNT_BIG(1) counts
         ' the same rows into BigCount.
         sb.AppendLine("      COALESCE(SUM(j4.JItemAmount), 0) AS Total, ")
         sb.AppendLine("      COUNT_BIG(1) AS CountOf, ")
         ' The rate comes through tblHistory.CItemSalesTaxRef; a history with no tblSalesTax match
         ' gets 0.
         sb.AppendLine("      COALESCE(t4.CItemSalesTaxPercent , 0) AS SalesTaxPercent ")
         sb.AppendLine("   FROM tblHistoryItem j4 INNER JOIN tblHistory c4 ON j4.HistoryId = c4.HistoryId ")
         sb.AppendLine("      LEFT JOIN tblSalesTax t4 ON c4.CItemSalesTaxRef = t4.CItemSalesTaxRef ")
         sb.AppendLine("      LEFT JOIN tblItemList l4 ON j4.JItemRef = l4.FullName ")
         sb.AppendLine("   --Bug 1950 here we must assume renamed/deleted/inactivated QB items which are not Group items in our history are not discount or payment items until Bug 1865 is resolved. ")
         sb.AppendLine("   WHERE (l4.ListType != 4) OR ( (l4.ListType IS NULL) AND (COALESCE(j4.JItemGroupType, '') != 'Group') ) ")
         sb.AppendLine("   --There is a one-to-one relationship in CYLEREX data between CustomerId and CItemSalesTaxPercent.  It's in the group so it can be in the select. ")
         sb.AppendLine("   GROUP BY j4.HistoryId, t4.CItemSalesTaxPercent ")
         sb.AppendLine(") AS r2 ON h.HistoryId = r2.HistoryId ")
         sb.AppendLine("")
         sb.AppendLine("LEFT JOIN ( ")
         sb.AppendLine("   --This subquery is the total of taxable items excluding group items, discounts and payments. ")
         sb.AppendLine("   SELECT j5.HistoryId, COALESCE(SUM(j5.JItemAmount), 0) AS TaxableGross ")
         sb.AppendLine("   FROM tblHistoryItem j5 LEFT JOIN tblQBTaxCodes q5 ON j5.JItemSalesTaxCode = q5.TaxCode LEFT JOIN tblItemList l5 ON j5.JItemRef = l5.FullName ")
         ' -1 marks taxable codes here and 0 marks non-taxable codes in r4. An item with any other
         ' IsTaxable value, or no tax code match, lands in neither TaxableGross nor
         ' NonTaxableGross.
         sb.AppendLine("   WHERE q5.IsTaxable = -1 ")
         sb.AppendLine("   --Bug 1950 here we must assume renamed/deleted/inactivated QB items which are not Group items in our history are not discount or payment items until Bug 1865 is resolved. ")
         sb.AppendLine("   AND ( ")
         sb.AppendLine("         (l5.ListType IN (0,1,2,5,6)) ")
         sb.AppendLine("         OR ( (l5.ListType IS NULL) AND (COALESCE(j5.JItemGroupType, '') != 'Group') ) ")
         sb.AppendLine("      ) ")
         sb.AppendLine("   GROUP BY j5.HistoryId ")
         sb.AppendLine(") AS r3 ON h.HistoryId = r3.HistoryId ")
         sb.AppendLine("")
         sb.AppendLine("LEFT JOIN ( ")
         sb.AppendLine("   --This subquery is the total of non-taxable items excluding group items and payments.  Non-taxable discounts are included. ")
         sb.AppendLine("   SELECT j6.HistoryId, COALESCE(SUM(j6.JItemAmount), 0) AS NonTaxableGross ")
         sb.AppendLine("   FROM tblHistoryItem j6 LEFT JOIN tblQBTaxCodes q6 ON j6.JItemSalesTaxCode = q6.TaxCode LEFT JOIN tblItemList l6 ON j6.JItemRef = l6.FullName ")
         sb.AppendLine("   WHERE q6.IsTaxable = 0 ")
         sb.AppendLine("   --Bug 1950 here we only assume renamed/deleted/inactivated QB items which are not Group items in our history are not payment items until Bug 1865 is resolved. ")
         sb.AppendLine("   AND ( ")
         ' Unlike r3, ListType 3 is allowed here, so non-taxable discounts reduce NonTaxableGross
         ' directly.
         sb.AppendLine("         (l6.ListType IN (0,1,2,3,5,6)) ")
         sb.AppendLine("         OR ( (l6.ListType IS NULL) AND (COALESCE(j6.JItemGroupType, '') != 'Group') ) ")
         sb.AppendLine("      ) ")
         sb.AppendLine("   GROUP BY j6.HistoryId ")
         sb.AppendLine(") AS r4 ON h.HistoryId = r4.HistoryId ")
         sb.AppendLine("")
         sb.AppendLine("LEFT JOIN ( ")
         sb.AppendLine("   --This subquery is the total of item cost. ")
         ' Cost sums JItemTotalCost over every item with no type or tax filter, group rows
         ' included.
         sb.AppendLine("   SELECT j7.HistoryId, COALESCE(SUM(j7.JItemTotalCost), 0) AS Cost ")
         sb.AppendLine("   FROM tblHistoryItem j7 ")
         sb.AppendLine("   GROUP BY j7.HistoryId ")
         sb.AppendLine(") AS r5 ON h.HistoryId = r5.HistoryId ")
         sb.AppendLine("")
         ' Grouping on h.HistoryId folds the joined rows back to one per history before the outer
         ' SELECT computes its derived columns.
         sb.AppendLine("GROUP BY h.HistoryId ")
         sb.AppendLine(") AS RawSums; ")
      End If

      Return sb.ToString
   End Function

End Class
