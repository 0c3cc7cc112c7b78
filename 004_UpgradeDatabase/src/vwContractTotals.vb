' Generates the view vwContractTotals, which reports per-contract money totals for check version
' 1.0.118 or later. The inner RawSums query left joins each tblContract row to six grouped
' subqueries (r1 to r6) and turns missing sums into 0. The outer query derives taxable and
' non-taxable amounts, sales tax and gross profit from those sums. Every subquery counts only
' items with JItemPrintOnWO = -1. Items are classified by their tblItemList.ListType code and
' taxed by tblQBTaxCodes.IsTaxable.
Imports System.Text
Imports SSDB


Public Class vwContractTotals
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("vwContractTotals", pSource, pTarget)

        IsView = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.118") Then

            Drop_Object()

            sb.AppendLine("CREATE VIEW [dbo].[vwContractTotals]  AS")
            sb.AppendLine("SELECT CustomerId, ContractId, Total, CountOf,")
            ' The taxable amount is the gross plus the weighted discount portion. With
            ' TaxableGross 100, TaxableDiscountPortion -10 and SalesTaxPercent 0.08, TaxableAmount
            ' is 90 and SalesTaxAmount is ROUND(7.2, 2) = 7.20. SalesTaxPercent is used as a
            ' direct multiplier.
            sb.AppendLine("    (TaxableGross + TaxableDiscountPortion) AS TaxableAmount,")
            sb.AppendLine("    (NonTaxableGross + NonTaxableDiscountPortion) AS NonTaxableAmount,")
            sb.AppendLine("    SalesTaxPercent,")
            sb.AppendLine("    ROUND(((TaxableGross + TaxableDiscountPortion) * SalesTaxPercent), 2) AS SalesTaxAmount,")
            sb.AppendLine("    Payment AS Payment,")
            sb.AppendLine("    Cost AS Cost,")
            sb.AppendLine("    Total - Cost AS GrossProfit,")
            ' The result is a ratio, not a percentage: Total 200 and Cost 150 give 0.25. A zero
            ' Total yields 0 instead of a division error.
            sb.AppendLine("    CASE WHEN Total = 0 THEN 0 ELSE (Total - Cost)/ Total END AS GrossProfitPercentage")
            sb.AppendLine("FROM (")
            ' Because every subquery is left joined, each tblContract row is kept even when it has
            ' no qualifying items. COALESCE then reports those sums as 0.
            sb.AppendLine("SELECT s.CustomerId, s.Id as ContractId, ")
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
            sb.AppendLine("FROM tblContract s ")
            sb.AppendLine("")
            sb.AppendLine("LEFT JOIN (")
            sb.AppendLine("  --This subquery returns job total taxable discount amount portions only.  ")
            sb.AppendLine("  --Be aware that multiple discounts may be applied to a given item.")
            sb.AppendLine("  --An overall job total of the r.Totals or r.Taxables returned from this query would be wrong.")
            sb.AppendLine("  --The TaxableDiscountPortion and NonTaxableDiscountPortion are weighted portions of taxable discounts only.")
            sb.AppendLine("  --Non-taxable discounts are not factored here.  They should be factored in another subquery or outer query.")
            sb.AppendLine("  SELECT r.CustomerId, r.ContractId, ")
            ' Each discount is split by the taxable share of the amounts sorted before it. A
            ' discount of -20 after 100 of qualifying items, 60 of them taxable, gives -12 taxable
            ' and -8 non-taxable. The shares are then summed per contract.
            sb.AppendLine("      COALESCE(SUM(r.Taxable / r.Total * r.DiscountAmount), 0) AS TaxableDiscountPortion,")
            sb.AppendLine("      COALESCE(SUM((r.Total - r.Taxable) / r.Total * r.DiscountAmount), 0) AS NonTaxableDiscountPortion")
            sb.AppendLine("  FROM")
            sb.AppendLine("  (")
            sb.AppendLine("    --A note about payments.  In CYLEREX, payment amounts are included to convert Percent Discounts and Percent Other Charges to dollar amounts")
            sb.AppendLine("    --but they are not used to apportion the dollar discounts for tax calculation purposes.")
            sb.AppendLine("    SELECT j3.ContractId, j3.JItemAmount As DiscountAmount, ")
            sb.AppendLine("    (")
            sb.AppendLine("      SELECT COALESCE(SUM(j1.JItemAmount), 0)")
            sb.AppendLine("      FROM  tblContractItem j1 LEFT JOIN tblItemList l1 ON j1.JItemRef = l1.FullName")
            ' The correlated sums include only items whose JItemSortOrder is lower than the
            ' discount's, so a discount applies only to the lines above it.
            sb.AppendLine("      WHERE j1.ContractId = j3.ContractId AND j1.JItemPrintOnWO = -1 AND l1.ListType IN (0,1,2,5,6) AND j1.JItemSortOrder < j3.JItemSortOrder")
            sb.AppendLine("    ) AS Total, ")
            sb.AppendLine("    (")
            sb.AppendLine("      SELECT COALESCE(SUM(j2.JItemAmount), 0)")
            sb.AppendLine("      FROM  tblContractItem j2 LEFT JOIN tblQBTaxCodes q2 ON j2.JItemSalesTaxCode = q2.TaxCode LEFT JOIN tblItemList l2 ON j2.JItemRef = l2.FullName")
            sb.AppendLine("      WHERE j2.ContractId = j3.ContractId AND j2.JItemPrintOnWO = -1 AND l2.ListType IN (0,1,2,5,6) AND j2.JItemSortOrder < j3.JItemSortOrder AND q2.IsTaxable = -1")
            sb.AppendLine("    ) AS Taxable, s3.CustomerId")
            sb.AppendLine("    FROM  tblContract as s3 LEFT JOIN tblContractItem j3 ON s3.Id = j3.ContractId LEFT JOIN tblQBTaxCodes q3 ON j3.JItemSalesTaxCode = q3.TaxCode LEFT JOIN tblItemList l3 ON j3.JItemRef = l3.FullName")
            ' The outer rows here are only the ListType 3 items with a taxable code; their
            ' JItemAmount serves as DiscountAmount. The filters on j3, q3 and l3 drop contracts
            ' that have no such item.
            sb.AppendLine("    WHERE j3.JItemPrintOnWO = -1 AND l3.ListType = 3 AND q3.IsTaxable = -1")
            sb.AppendLine("  ) AS r")
            ' A discount with no qualifying amount before it is skipped entirely, so it adds
            ' nothing to either portion.
            sb.AppendLine("  WHERE r.Total != 0 --Avoid division by zero")
            sb.AppendLine("  GROUP BY r.CustomerId, r.ContractId")
            sb.AppendLine(") AS r1 ON s.Id = r1.ContractId")
            sb.AppendLine("")
            sb.AppendLine("LEFT JOIN (")
            sb.AppendLine("  --This subquery is the things that can be summed over all the job items that aren't Group items.")
            sb.AppendLine("  SELECT s4.CustomerId, j4.ContractId, ")
            sb.AppendLine("      COALESCE(SUM(j4.JItemAmount), 0) AS Total, ")
            ' CountOf counts the printed item rows of every ListType except 4. Items with no
            ' tblItemList match fail the != test because of NULL comparison, so they are excluded
            ' here, as in every subquery that filters on ListType.
            sb.AppendLine("      COUNT_BIG(1) AS CountOf, ")
            sb.AppendLine("      COALESCE(t4.CItemSalesTaxPercent , 0) AS SalesTaxPercent")
            ' The INNER JOIN to tblCustomer means a contract whose customer is missing gets no r2
            ' row, so its Total, CountOf and SalesTaxPercent all come out as 0.
            sb.AppendLine("  FROM tblContract s4 INNER JOIN tblCustomer c4 ON s4.CustomerId = c4.CustomerId")
            sb.AppendLine("	  LEFT JOIN tblContractItem j4 ON s4.Id = j4.ContractId ")
            sb.AppendLine("      LEFT JOIN tblQBTaxCodes q4 ON j4.JItemSalesTaxCode = q4.TaxCode ")
            sb.AppendLine("      LEFT JOIN tblSalesTax t4 ON c4.CItemSalesTaxRef = t4.CItemSalesTaxRef ")
            sb.AppendLine("      LEFT JOIN tblItemList l4 ON j4.JItemRef = l4.FullName    ")
            sb.AppendLine("  WHERE j4.JItemPrintOnWO = -1 AND l4.ListType != 4 ")
            sb.AppendLine("  --There is a one-to-one relationship in CYLEREX data between CustomerId and CItemSalesTaxPercent.  It's in the group so it can be in the select.")
            ' The tax percent comes from the customer's tblSalesTax record through
            ' CItemSalesTaxRef. It is grouped on so that it can be selected, and a customer with
            ' no match gets 0.
            sb.AppendLine("  GROUP BY s4.CustomerId, j4.ContractId, t4.CItemSalesTaxPercent ")
            sb.AppendLine(") AS r2 ON s.Id = r2.ContractId")
            sb.AppendLine("")
            sb.AppendLine("LEFT JOIN (")
            sb.AppendLine("  --This subquery is the total of taxable items excluding group items, discounts and payments.")
            sb.AppendLine("  SELECT s5.CustomerId, j5.ContractId, COALESCE(SUM(j5.JItemAmount), 0) AS TaxableGross")
            sb.AppendLine("  FROM tblContract s5 LEFT JOIN tblContractItem j5 ON s5.Id = j5.ContractId LEFT JOIN tblQBTaxCodes q5 ON j5.JItemSalesTaxCode = q5.TaxCode LEFT JOIN tblItemList l5 ON j5.JItemRef = l5.FullName    ")
            ' ListType 3 is left out here, so taxable discounts never enter TaxableGross; they
            ' reach the taxable amount only through r1.
            sb.AppendLine("  WHERE j5.JItemPrintOnWO = -1 AND l5.ListType IN (0,1,2,5,6) AND q5.IsTaxable = -1")
            sb.AppendLine("  GROUP BY s5.CustomerId, j5.ContractId")
            sb.AppendLine(") AS r3 ON s.Id = r3.ContractId")
            sb.AppendLine("")
            sb.AppendLine("LEFT JOIN (")
            sb.AppendLine("  --This subquery is the total of non-taxable items excluding group items and payments.  Non-taxable discounts are included.")
            sb.AppendLine("  SELECT s6.CustomerId, j6.ContractId, COALESCE(SUM(j6.JItemAmount), 0) AS NonTaxableGross")
            sb.AppendLine("  FROM tblContract s6 LEFT JOIN tblContractItem j6 ON s6.Id = j6.ContractId LEFT JOIN tblQBTaxCodes q6 ON j6.JItemSalesTaxCode = q6.TaxCode LEFT JOIN tblItemList l6 ON j6.JItemRef = l6.FullName    ")
            ' Unlike r3, this list includes ListType 3, so non-taxable discounts are summed
            ' directly into NonTaxableGross. Items whose tax code has no tblQBTaxCodes row match
            ' neither r3 nor r4.
            sb.AppendLine("  WHERE j6.JItemPrintOnWO = -1 AND l6.ListType IN (0,1,2,3,5,6) AND q6.IsTaxable = 0 ")
            sb.AppendLine("  GROUP BY s6.CustomerId, j6.ContractId")
            sb.AppendLine(") AS r4 ON s.Id = r4.ContractId")
            sb.AppendLine("")
            sb.AppendLine("LEFT JOIN (")
            sb.AppendLine("  --This subquery is the total of payment items.")
            sb.AppendLine("  SELECT s7.CustomerId, j7.ContractId, COALESCE(SUM(j7.JItemAmount), 0) AS Payment ")
            sb.AppendLine("  FROM tblContract s7 LEFT JOIN tblContractItem j7 ON s7.Id = j7.ContractId LEFT JOIN tblItemList l7 ON j7.JItemRef = l7.FullName")
            ' Payments, ListType 7, are reported as a separate column; the outer query does not
            ' subtract them from Total or GrossProfit.
            sb.AppendLine("  WHERE j7.JItemPrintOnWO = -1 And l7.ListType = 7")
            sb.AppendLine("  GROUP BY s7.CustomerId, j7.ContractId")
            sb.AppendLine(") AS r5 ON s.Id = r5.ContractId")
            sb.AppendLine("")
            sb.AppendLine("LEFT JOIN (")
            sb.AppendLine("  --This subquery is the total of item cost.")
            ' Cost sums JItemTotalCost over every printed item of any ListType, while Total in r2
            ' excludes only ListType 4. GrossProfit compares these two differently filtered sums.
            sb.AppendLine("  SELECT s8.CustomerId, j8.ContractId, COALESCE(SUM(j8.JItemTotalCost), 0) AS Cost")
            sb.AppendLine("  FROM tblContract s8 LEFT JOIN tblContractItem j8 ON s8.Id = j8.ContractId")
            sb.AppendLine("  WHERE j8.JItemPrintOnWO = -1")
            sb.AppendLine("  GROUP BY s8.CustomerId, j8.ContractId")
            sb.AppendLine(") AS r6 ON s.Id = r6.ContractId")
            sb.AppendLine("")
            sb.AppendLine(") AS RawSums")
            sb.AppendLine("")
        End If

        Return sb.ToString

    End Function

End Class
