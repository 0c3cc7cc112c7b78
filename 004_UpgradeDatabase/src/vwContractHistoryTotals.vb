' Builds the view script that computes money totals for each tblContractHistory row from its
' items: line total and count, taxable and non-taxable amounts after apportioned discounts, sales
' tax, payments, cost and gross profit. Six LEFT JOINed subqueries, r1 to r6, each sum one aspect
' per ContractHistoryId. The middle query turns their missing values into 0, and the outer query
' combines them. Only items with JItemPrintOnWO = -1 are counted. The script is returned after
' Drop_Object from version 1.0.188; otherwise it is empty.
Imports SSSettings
Imports MiroRia
Imports ObraVan

Public Class vwContractHistoryTotals
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwContractHistoryTotals", pSource, pTarget)
        IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb = New System.Text.StringBuilder
        '1.0.188 vwContractHistoryTotals Changed the zero comparisons from -0.005 and 0.005 to 0.  This is because all the dollar amounts are expected to be rounded off to 2 decimal places. 
        'Therefore, any non-zero value is 0.01 at least, in magnitude.  This avoids the use of the ‘magic number’, 0.005. 
        'Also, since Total cannot be negative, the comparison was changed from <> 0 to > 0.  This allows the LTRIM(STR(,,2) calls to be deleted.
        If New Version(pCheckVerision) >= New Version("1.0.188") Then
            Drop_Object()
            sb.AppendLine("CREATE VIEW [dbo].[vwContractHistoryTotals]  AS")
            sb.AppendLine("SELECT CustomerId, ContractHistoryId, Total, CountOf,")
            ' The taxable and non-taxable amounts add the apportioned discount portions from r1 to
            ' the gross sums from r3 and r4. If SalesTaxPercent holds 0.0825, TaxableGross is 100
            ' and TaxableDiscountPortion is -10, the tax is ROUND(90 * 0.0825, 2) = 7.43.
            sb.AppendLine("    (TaxableGross + TaxableDiscountPortion) AS TaxableAmount,")
            sb.AppendLine("    (NonTaxableGross + NonTaxableDiscountPortion) AS NonTaxableAmount,")
            sb.AppendLine("    SalesTaxPercent,")
            sb.AppendLine("    ROUND(((TaxableGross + TaxableDiscountPortion) * SalesTaxPercent), 2) AS SalesTaxAmount,")
            sb.AppendLine("    Payment AS Payment,")
            sb.AppendLine("    Cost AS Cost,")
            sb.AppendLine("    Total - Cost AS GrossProfit,")
            ' GrossProfitPercentage is a fraction, not a percent: a Total of 200 and a Cost of 150
            ' give 0.25. A zero Total yields 0 instead of a division error.
            sb.AppendLine("    CASE WHEN Total = 0 THEN 0 ELSE (Total - Cost)/ Total END AS GrossProfitPercentage")
            sb.AppendLine("FROM (")
            sb.AppendLine("SELECT s.CustomerId, s.Id as ContractHistoryId, ")
            ' Each COALESCE turns a history row with no match in a subquery into zeros, so the
            ' outer arithmetic never sees NULL.
            sb.AppendLine("    COALESCE(r1.TaxableDiscountPortion, 0) AS TaxableDiscountPortion, ")
            sb.AppendLine("    COALESCE(r1.NonTaxableDiscountPortion, 0) AS NonTaxableDiscountPortion,")
            sb.AppendLine("    COALESCE(r2.Total, 0) AS Total, ")
            sb.AppendLine("    COALESCE(r2.SalesTaxPercent, 0) AS SalesTaxPercent, ")
            sb.AppendLine("    COALESCE(r2.CountOf, 0) AS CountOf,")
            sb.AppendLine("    COALESCE(r3.TaxableGross, 0) AS TaxableGross,")
            sb.AppendLine("    COALESCE(r4.NonTaxableGross, 0) AS NonTaxableGross,")
            sb.AppendLine("    COALESCE(r5.Payment, 0) AS Payment,")
            sb.AppendLine("    COALESCE(r6.Cost, 0) AS Cost")
            sb.AppendLine("")
            sb.AppendLine("FROM tblContractHistory s ")
            sb.AppendLine("")
            sb.AppendLine("LEFT JOIN (")
            sb.AppendLine("  --This subquery returns job total taxable discount amount portions only.  ")
            sb.AppendLine("  --Be aware that multiple discounts may be applied to a given item.")
            sb.AppendLine("  --An overall job total of the r.Totals or r.Taxables returned from this query would be wrong.")
            sb.AppendLine("  --The TaxableDiscountPortion and NonTaxableDiscountPortion are weighted portions of taxable discounts only.")
            sb.AppendLine("  --Non-taxable discounts are not factored here.  They should be factored in another subquery or outer query.")
            sb.AppendLine("  SELECT r.CustomerId, r.ContractHistoryId, ")
            ' Each discount line is split by the taxable share of the printed items sorted before
            ' it. For example, if earlier items total 200 and 150 of that is taxable, a discount
            ' of -20 gives a taxable portion of -15 and a non-taxable portion of -5.
            sb.AppendLine("      COALESCE(SUM(r.Taxable / r.Total * r.DiscountAmount), 0) AS TaxableDiscountPortion,")
            sb.AppendLine("      COALESCE(SUM((r.Total - r.Taxable) / r.Total * r.DiscountAmount), 0) AS NonTaxableDiscountPortion")
            sb.AppendLine("  FROM")
            sb.AppendLine("  (")
            sb.AppendLine("    --A note about payments.  In CYLEREX, payment amounts are included to convert Percent Discounts and Percent Other Charges to dollar amounts")
            sb.AppendLine("    --but they are not used to apportion the dollar discounts for tax calculation purposes.")
            sb.AppendLine("    SELECT j3.ContractHistoryId, j3.JItemAmount As DiscountAmount, ")
            sb.AppendLine("    (")
            sb.AppendLine("      SELECT COALESCE(SUM(j1.JItemAmount), 0)")
            sb.AppendLine("      FROM  tblContractHistoryItem j1 LEFT JOIN tblItemList l1 ON j1.JItemRef = l1.FullName")
            ' The correlated subqueries look only at items whose JItemSortOrder is lower than the
            ' discount line's own. A discount is therefore weighted by the lines before it, never
            ' by later ones.
            sb.AppendLine("      WHERE j1.ContractHistoryId = j3.ContractHistoryId AND j1.JItemPrintOnWO = -1 AND l1.ListType IN (0,1,2,5,6) AND j1.JItemSortOrder < j3.JItemSortOrder")
            sb.AppendLine("    ) AS Total, ")
            sb.AppendLine("    (")
            sb.AppendLine("      SELECT COALESCE(SUM(j2.JItemAmount), 0)")
            sb.AppendLine("      FROM  tblContractHistoryItem j2 LEFT JOIN tblQBTaxCodes q2 ON j2.JItemSalesTaxCode = q2.TaxCode LEFT JOIN tblItemList l2 ON j2.JItemRef = l2.FullName")
            sb.AppendLine("      WHERE j2.ContractHistoryId = j3.ContractHistoryId AND j2.JItemPrintOnWO = -1 AND l2.ListType IN (0,1,2,5,6) AND j2.JItemSortOrder < j3.JItemSortOrder AND q2.IsTaxable = -1")
            sb.AppendLine("    ) AS Taxable, s3.CustomerId")
            sb.AppendLine("    FROM  tblContractHistory as s3 LEFT JOIN tblContractHistoryItem j3 ON s3.Id = j3.ContractHistoryId LEFT JOIN tblQBTaxCodes q3 ON j3.JItemSalesTaxCode = q3.TaxCode LEFT JOIN tblItemList l3 ON j3.JItemRef = l3.FullName")
            ' Only list type 3 rows, aliased as DiscountAmount, with a taxable code are
            ' apportioned here; list type 3 rows with a non-taxable code are summed in r4 instead.
            sb.AppendLine("    WHERE j3.JItemPrintOnWO = -1 AND l3.ListType = 3 AND q3.IsTaxable = -1")
            sb.AppendLine("  ) AS r")
            ' A discount with no qualifying earlier items has a Total of 0 and is dropped, so it
            ' adds nothing to either portion.
            sb.AppendLine("  WHERE r.Total != 0 --Avoid division by zero")
            sb.AppendLine("  GROUP BY r.CustomerId, r.ContractHistoryId")
            sb.AppendLine(") AS r1 ON s.Id = r1.ContractHistoryId")
            sb.AppendLine("")
            sb.AppendLine("LEFT JOIN (")
            sb.AppendLine("  --This subquery is the things that can be summed over all the job items that aren't Group items.")
            sb.AppendLine("  SELECT s4.CustomerId, j4.ContractHistoryId, ")
            ' r2 sums and counts every printed item except list type 4; COUNT_BIG returns bigint.
            ' The customer's sales tax rate comes through CItemSalesTaxRef and is part of the
            ' grouping so that it can be selected.
            sb.AppendLine("      COALESCE(SUM(j4.JItemAmount), 0) AS Total, ")
            sb.AppendLine("      COUNT_BIG(1) AS CountOf, ")
            sb.AppendLine("      COALESCE(t4.CItemSalesTaxPercent , 0) AS SalesTaxPercent")
            sb.AppendLine("  FROM tblContractHistory s4 INNER JOIN tblCustomer c4 ON s4.CustomerId = c4.CustomerId")
            sb.AppendLine(vbTab & "  LEFT JOIN tblContractHistoryItem j4 ON s4.Id = j4.ContractHistoryId ")
            sb.AppendLine("      LEFT JOIN tblQBTaxCodes q4 ON j4.JItemSalesTaxCode = q4.TaxCode ")
            sb.AppendLine("      LEFT JOIN tblSalesTax t4 ON c4.CItemSalesTaxRef = t4.CItemSalesTaxRef ")
            sb.AppendLine("      LEFT JOIN tblItemList l4 ON j4.JItemRef = l4.FullName    ")
            sb.AppendLine("  WHERE j4.JItemPrintOnWO = -1 AND l4.ListType != 4 ")
            sb.AppendLine("  --There is a one-to-one relationship in CYLEREX data between CustomerId and CItemSalesTaxPercent.  It's in the group so it can be in the select.")
            sb.AppendLine("  GROUP BY s4.CustomerId, j4.ContractHistoryId, t4.CItemSalesTaxPercent ")
            sb.AppendLine(") AS r2 ON s.Id = r2.ContractHistoryId")
            sb.AppendLine("")
            sb.AppendLine("LEFT JOIN (")
            sb.AppendLine("  --This subquery is the total of taxable items excluding group items, discounts and payments.")
            ' r3 and r4 split gross amounts by tax code: IsTaxable -1 goes to r3 and 0 goes to r4,
            ' and r4 also takes list type 3 lines. Items whose tax code has no match in
            ' tblQBTaxCodes fall into neither sum.
            sb.AppendLine("  SELECT s5.CustomerId, j5.ContractHistoryId, COALESCE(SUM(j5.JItemAmount), 0) AS TaxableGross")
            sb.AppendLine("  FROM tblContractHistory s5 LEFT JOIN tblContractHistoryItem j5 ON s5.Id = j5.ContractHistoryId LEFT JOIN tblQBTaxCodes q5 ON j5.JItemSalesTaxCode = q5.TaxCode LEFT JOIN tblItemList l5 ON j5.JItemRef = l5.FullName    ")
            sb.AppendLine("  WHERE j5.JItemPrintOnWO = -1 AND l5.ListType IN (0,1,2,5,6) AND q5.IsTaxable = -1")
            sb.AppendLine("  GROUP BY s5.CustomerId, j5.ContractHistoryId")
            sb.AppendLine(") AS r3 ON s.Id = r3.ContractHistoryId")
            sb.AppendLine("")
            sb.AppendLine("LEFT JOIN (")
            sb.AppendLine("  --This subquery is the total of non-taxable items excluding group items and payments.  Non-taxable discounts are included.")
            sb.AppendLine("  SELECT s6.CustomerId, j6.ContractHistoryId, COALESCE(SUM(j6.JItemAmount), 0) AS NonTaxableGross")
            sb.AppendLine("  FROM tblContractHistory s6 LEFT JOIN tblContractHistoryItem j6 ON s6.Id = j6.ContractHistoryId LEFT JOIN tblQBTaxCodes q6 ON j6.JItemSalesTaxCode = q6.TaxCode LEFT JOIN tblItemList l6 ON j6.JItemRef = l6.FullName    ")
            sb.AppendLine("  WHERE j6.JItemPrintOnWO = -1 AND l6.ListType IN (0,1,2,3,5,6) AND q6.IsTaxable = 0 ")
            sb.AppendLine("  GROUP BY s6.CustomerId, j6.ContractHistoryId")
            sb.AppendLine(") AS r4 ON s.Id = r4.ContractHistoryId")
            sb.AppendLine("")
            sb.AppendLine("LEFT JOIN (")
            sb.AppendLine("  --This subquery is the total of payment items.")
            ' r5 totals the list type 7 lines as Payment; no other column of the view subtracts
            ' it.
            sb.AppendLine("  SELECT s7.CustomerId, j7.ContractHistoryId, COALESCE(SUM(j7.JItemAmount), 0) AS Payment ")
            sb.AppendLine("  FROM tblContractHistory s7 LEFT JOIN tblContractHistoryItem j7 ON s7.Id = j7.ContractHistoryId LEFT JOIN tblItemList l7 ON j7.JItemRef = l7.FullName")
            sb.AppendLine("  WHERE j7.JItemPrintOnWO = -1 And l7.ListType = 7")
            sb.AppendLine("  GROUP BY s7.CustomerId, j7.ContractHistoryId")
            sb.AppendLine(") AS r5 ON s.Id = r5.ContractHistoryId")
            sb.AppendLine("")
            sb.AppendLine("LEFT JOIN (")
            sb.AppendLine("  --This subquery is the total of item cost.")
            ' r6 sums JItemTotalCost over every printed item regardless of list type, and this sum
            ' feeds GrossProfit.
            sb.AppendLine("  SELECT s8.CustomerId, j8.ContractHistoryId, COALESCE(SUM(j8.JItemTotalCost), 0) AS Cost")
            sb.AppendLine("  FROM tblContractHistory s8 LEFT JOIN tblContractHistoryItem j8 ON s8.Id = j8.ContractHistoryId")
            sb.AppendLine("  WHERE j8.JItemPrintOnWO = -1")
            sb.AppendLine("  GROUP BY s8.CustomerId, j8.ContractHistoryId")
            sb.AppendLine(") AS r6 ON s.Id = r6.ContractHistoryId")
            sb.AppendLine("")
            sb.AppendLine(") AS RawSums")
            sb.AppendLine("")
        End If
        'return the final sql
        Return sb.ToString
    End Function

End Class
