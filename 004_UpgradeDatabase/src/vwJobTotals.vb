''' <summary>
''' Builds the per-job totals view used for subtotal, tax and profit figures, but only when the
''' checked version is 1.0.155 or later. An inner query (RawSums) left-joins tblCustomer to nine
''' grouped subqueries: discount apportionment, item totals, taxable and non-taxable gross, tax
''' rate, payments, cost, and two line-item tax totals. It collapses them to one row per customer.
''' The outer query then derives TaxableAmount, NonTaxableAmount, SalesTaxAmount and gross profit
''' from those sums.
''' </summary>
Public Class vwJobTotals
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwJobTotals", pSource, pTarget)

        Me.IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder

        ' System.Version compares component by component as numbers, so "1.0.99" is below
        ' "1.0.155" (99 < 155) and the method returns an empty string. A malformed version string
        ' makes the Version constructor throw.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.155") Then
            ' Drop_Object is called only inside the gate, so a version below 1.0.155 leaves the
            ' existing object alone as well as producing no SQL.
            Drop_Object()

            sql.AppendLine("CREATE VIEW [dbo].[vwJobTotals]  AS")
            sql.AppendLine("")
            sql.AppendLine("--Definition: A Taxable Discount is a Discounted Amount that is taxed (the amount of the discount itself is not taxed i.e. the discount amount is subtracted from the taxable amount before taxes are calculated).")
            sql.AppendLine("--Taxable discounts reduce the amount of sales tax charged to the customer.  In both QB and here, these Taxable Discounts have a taxable tax code assigned to them.")
            sql.AppendLine("--A Non-Taxable Discount is a Discounted Amount that is not taxed.  The full amount is taxed and then the discount is applied to the invoice total.")
            sql.AppendLine("--Non-Taxable discounts do not reduce the amount of sales tax charged to the customer.  In both QB and here, these Non-Taxable Discounts have a non-taxable tax code assigned to them.")
            sql.AppendLine("")
            sql.AppendLine("--Total: the subtotal of all items before taxes including payment items but excluding groups.  It is the subtotal shown in CYLEREX.")
            sql.AppendLine("--CountOf: the count of all items excluding groups.")
            sql.AppendLine("--TaxableAmount: Total of Taxable items plus Taxable Discounts as defined above.  Taxable Discounts are expected to be negative numbers that reduce the taxable amount.")
            sql.AppendLine("--   Taxable items excludes discounts, groups or payments.")
            sql.AppendLine("--   Taxable discounts may have been apportioned between taxable and non-taxable items.")
            sql.AppendLine("--   In other words, a discount is distributed among the items above it, in the invoice order, according to each item's percentage of the total of those affected items.")
            sql.AppendLine("--TaxableAmount and NonTaxableAmount do not include payments.  ")
            sql.AppendLine("")
            ' Everything below reads from RawSums, which holds exactly one row per CustomerId
            ' because of its GROUP BY.
            sql.AppendLine("SELECT CustomerId")
            sql.AppendLine("    , Total")
            sql.AppendLine("    , CountOf")
            ' The discount portions are expected to be negative. For example, TaxableGross 200
            ' with TaxableDiscountPortion -20 gives a TaxableAmount of 180.
            sql.AppendLine("    , (TaxableGross + TaxableDiscountPortion) AS TaxableAmount")
            sql.AppendLine("    , (NonTaxableGross + NonTaxableDiscountPortion) AS NonTaxableAmount")
            sql.AppendLine("")
            sql.AppendLine("    --This number is only for display.  It is not reliable for calculating SalesTaxAmount when a group tax item is used.  SalesTaxAmount is expected to be reliable.")
            sql.AppendLine("    , SalesTaxPercent")
            sql.AppendLine("")
            sql.AppendLine("    , ItemTaxGroup")
            sql.AppendLine("")
            sql.AppendLine("    --Public Enum GlobalTaxCalculationEnum TaxInclusive = 0, TaxExcluded = 1, NotApplicable = 2 End Enum.  Displayed values, 'Amounts are' Inclusive of Tax, Exclusive of Tax, Out of scope of Tax")
            ' The branch is chosen in this order. If the first tblSetup row's SQBUSorCA is 'CA'
            ' and the first USysInfo qb_mode is 1, the result is LineItemSalesTaxTotalCAQBO, but
            ' only when GlobalTaxCalc is 1; otherwise it is 0. With 'CA' and any other qb_mode,
            ' the result is LineItemSalesTaxTotalCAQBD. Anything else, including a null SQBUSorCA
            ' (turned into ''), falls to the ItemTaxGroup test.
            sql.AppendLine("    , CASE WHEN (SELECT TOP 1 ISNULL(SQBUSorCA, '') FROM dbo.tblSetup) = 'CA'")
            sql.AppendLine("        THEN CASE WHEN (SELECT TOP 1 qb_mode FROM dbo.USysInfo) = 1")
            sql.AppendLine("            THEN CASE GlobalTaxCalc WHEN 1 THEN LineItemSalesTaxTotalCAQBO ELSE 0 END")
            sql.AppendLine("            ELSE LineItemSalesTaxTotalCAQBD END")
            sql.AppendLine("        ELSE CASE WHEN ItemTaxGroup = 0 THEN")
            ' With no tax group, the rate is applied to the net taxable amount and rounded once.
            ' For example, 180 at 0.08 gives ROUND(14.4, 2) = 14.40.
            sql.AppendLine("            ROUND(((TaxableGross + TaxableDiscountPortion) * SalesTaxPercent), 2)")
            sql.AppendLine("            ELSE dbo.fnGroupTaxCalc(CustomerId, TaxableGross + TaxableDiscountPortion)")
            sql.AppendLine("            END")
            sql.AppendLine("        END")
            sql.AppendLine("      AS SalesTaxAmount")
            sql.AppendLine("")
            sql.AppendLine("    , Payment")
            sql.AppendLine("    , Cost")
            ' Total includes payment items (r2 excludes only ListType 4), so Payment is taken back
            ' out. With Total 1000, Payment 0 and Cost 600, GrossProfit is 400 and the percentage
            ' is 400/1000. A zero denominator yields 0 instead of a division error.
            sql.AppendLine("    , Total - Payment - Cost AS GrossProfit")
            sql.AppendLine("    , CASE WHEN Total - Payment = 0 THEN 0 ELSE (Total - Payment - Cost) / (Total - Payment) END AS GrossProfitPercentage")
            sql.AppendLine("    , GlobalTaxCalc")
            sql.AppendLine("FROM (")
            ' Each joined subquery may produce no row for a customer. ISNULL turns that missing
            ' value into 0 before SUM, and the SUM collapses the joined rows into one per
            ' CustomerId.
            sql.AppendLine("SELECT c.CustomerId")
            sql.AppendLine("    , SUM(ISNULL(r1.TaxableDiscountPortion, 0)) AS TaxableDiscountPortion")
            sql.AppendLine("    , SUM(ISNULL(r1.NonTaxableDiscountPortion, 0)) AS NonTaxableDiscountPortion")
            sql.AppendLine("    , SUM(ISNULL(r2.Total, 0)) AS Total")
            sql.AppendLine("    , SUM(ISNULL(r2.CountOf, 0)) AS CountOf")
            sql.AppendLine("    , SUM(ISNULL(r3.TaxableGross, 0)) AS TaxableGross")
            sql.AppendLine("    , SUM(ISNULL(r4.NonTaxableGross, 0)) AS NonTaxableGross")
            sql.AppendLine("    , SUM(ISNULL(r5.SalesTaxPercent, 0)) AS SalesTaxPercent")
            sql.AppendLine("    , SUM(ISNULL(r5.ItemTaxGroup, 0)) AS ItemTaxGroup")
            sql.AppendLine("    , SUM(ISNULL(r6.Payment, 0)) AS Payment")
            sql.AppendLine("    , SUM(ISNULL(r7.Cost, 0)) AS Cost")
            sql.AppendLine("    , SUM(ISNULL(r8.LineItemSalesTaxTotalCAQBO, 0)) AS LineItemSalesTaxTotalCAQBO")
            sql.AppendLine("    , SUM(ISNULL(r8.InclusiveTaxAmount, 0)) AS InclusiveTaxAmount")
            sql.AppendLine("    , SUM(c.GlobalTaxCalc) AS GlobalTaxCalc")
            sql.AppendLine("    , SUM(ISNULL(r9.LineItemSalesTaxTotalCAQBD, 0)) AS LineItemSalesTaxTotalCAQBD")
            sql.AppendLine("")
            sql.AppendLine("FROM dbo.tblCustomer c")
            sql.AppendLine("")
            sql.AppendLine("LEFT JOIN (")
            sql.AppendLine("    --This subquery returns discounts that are applied before taxes - the discount amount is not taxed.")
            sql.AppendLine("    --Multiple discounts may be applied to a given item.")
            sql.AppendLine("    --The TaxableDiscountPortion and NonTaxableDiscountPortion are the weighted portions of discounts when a discount applies to multiple items above it.")
            sql.AppendLine("    --Public Enum QB_ITEM_TYPE Service_Item = 0, Inventory_Part = 1, NonInventory_Part = 2, Discount_Type = 3, Group_Type = 4, OtherCharge_Type = 5, Inventory_Assembly = 6, Payment_Type = 7")
            sql.AppendLine("    SELECT r.CustomerId,")
            ' Each taxable discount is split by the share of taxable value in the items above it.
            ' A -40 discount following 300 taxable and 100 non-taxable items gives a taxable
            ' portion of 300/400 × -40 = -30 and a non-taxable portion of 100/400 × -40 = -10.
            sql.AppendLine("        ISNULL(SUM(r.Taxable / r.Total * r.DiscountAmount), 0) AS TaxableDiscountPortion,")
            sql.AppendLine("        ISNULL(SUM((r.Total - r.Taxable) / r.Total * r.DiscountAmount), 0) AS NonTaxableDiscountPortion")
            sql.AppendLine("    FROM")
            sql.AppendLine("    (")
            sql.AppendLine("    --In CYLEREX, payment amounts are included to convert Percent Discounts and Percent Other Charges to dollar amounts")
            sql.AppendLine("    --but they are not used to apportion the dollar discounts for tax calculation purposes.")
            sql.AppendLine("    SELECT j3.CustomerId, j3.JItemAmount As DiscountAmount,")
            sql.AppendLine("    (")
            ' Only printed items of list types 0, 1, 2, 5 and 6 whose JItemSortOrder is lower than
            ' the discount's own are counted. Item order therefore decides which items a discount
            ' covers, and payments and groups never do.
            sql.AppendLine("        SELECT ISNULL(SUM(j1.JItemAmount), 0)")
            sql.AppendLine("        FROM dbo.tblJobItem j1 LEFT JOIN dbo.tblItemList l1 ON j1.JItemRef = l1.FullName")
            sql.AppendLine("        WHERE j1.CustomerId = j3.CustomerId AND j1.JItemPrintOnWO = -1 AND l1.ListType IN (0,1,2,5,6) AND j1.JItemSortOrder < j3.JItemSortOrder")
            sql.AppendLine("    ) AS Total,")
            sql.AppendLine("    (")
            sql.AppendLine("        SELECT ISNULL(SUM(j2.JItemAmount), 0)")
            sql.AppendLine("        FROM dbo.tblJobItem j2 LEFT JOIN dbo.tblQBTaxCodes q2 ON j2.JItemSalesTaxCode = q2.TaxCode LEFT JOIN dbo.tblItemList l2 ON j2.JItemRef = l2.FullName")
            sql.AppendLine("        WHERE j2.CustomerId = j3.CustomerId AND j2.JItemPrintOnWO = -1 AND l2.ListType IN (0,1,2,5,6) AND j2.JItemSortOrder < j3.JItemSortOrder AND q2.IsTaxable = -1")
            sql.AppendLine("    ) AS Taxable")
            sql.AppendLine("    FROM dbo.tblJobItem j3 LEFT JOIN dbo.tblQBTaxCodes q3 ON j3.JItemSalesTaxCode = q3.TaxCode LEFT JOIN dbo.tblItemList l3 ON j3.JItemRef = l3.FullName")
            ' Only printed discount items (ListType 3) carrying a taxable code are apportioned
            ' here. Discounts with IsTaxable 0 are counted instead as part of NonTaxableGross in
            ' r4.
            sql.AppendLine("    WHERE j3.JItemPrintOnWO = -1 AND l3.ListType = 3 AND q3.IsTaxable = -1")
            sql.AppendLine("    ) AS r")
            sql.AppendLine("    WHERE r.Total != 0 --Avoid division by zero")
            sql.AppendLine("    GROUP BY r.CustomerId")
            sql.AppendLine(") AS r1 ON c.CustomerId = r1.CustomerId")
            sql.AppendLine("")
            sql.AppendLine("LEFT JOIN (")
            sql.AppendLine("    --This subquery is the things that can be summed over all the job items that aren't Group items.")
            sql.AppendLine("    SELECT j4.CustomerId, ISNULL(SUM(j4.JItemAmount), 0) AS Total, COUNT(*) AS CountOf")
            sql.AppendLine("    FROM dbo.tblJobItem j4 JOIN dbo.tblCustomer c4 ON j4.CustomerId = c4.CustomerId")
            sql.AppendLine("        LEFT JOIN dbo.tblItemList l4 ON j4.JItemRef = l4.FullName")
            ' The test on l4.ListType is in WHERE, so a job item with no matching tblItemList row
            ' (ListType null) fails it. Such an item is left out of both Total and CountOf.
            sql.AppendLine("    WHERE j4.JItemPrintOnWO = -1 AND l4.ListType != 4")
            sql.AppendLine("    GROUP BY j4.CustomerId")
            sql.AppendLine(") AS r2 ON c.CustomerId = r2.CustomerId")
            sql.AppendLine("")
            sql.AppendLine("LEFT JOIN (")
            sql.AppendLine("    --This subquery is the total of taxable items excluding group items, discounts and payments.")
            sql.AppendLine("    SELECT j5.CustomerId, ISNULL(SUM(j5.JItemAmount), 0) AS TaxableGross")
            sql.AppendLine("    FROM dbo.tblJobItem j5 LEFT JOIN dbo.tblQBTaxCodes q5 ON j5.JItemSalesTaxCode = q5.TaxCode LEFT JOIN dbo.tblItemList l5 ON j5.JItemRef = l5.FullName")
            ' Because IsTaxable must equal -1, an item whose tax code has no tblQBTaxCodes match
            ' counts as neither taxable here nor non-taxable in r4.
            sql.AppendLine("    WHERE j5.JItemPrintOnWO = -1 AND l5.ListType IN (0,1,2,5,6) AND q5.IsTaxable = -1")
            sql.AppendLine("    GROUP BY j5.CustomerId")
            sql.AppendLine(") AS r3 ON c.CustomerId = r3.CustomerId")
            sql.AppendLine("")
            sql.AppendLine("LEFT JOIN (")
            sql.AppendLine("    --This subquery is the total of non-taxable items excluding group items and payments.  Discounts that are applied after taxes are calculated are included.")
            sql.AppendLine("    SELECT j6.CustomerId, ISNULL(SUM(j6.JItemAmount), 0) AS NonTaxableGross")
            sql.AppendLine("    FROM dbo.tblJobItem j6 LEFT JOIN dbo.tblQBTaxCodes q6 ON j6.JItemSalesTaxCode = q6.TaxCode LEFT JOIN dbo.tblItemList l6 ON j6.JItemRef = l6.FullName")
            ' Unlike r3, list type 3 is included, so non-taxable discounts reduce NonTaxableGross
            ' directly rather than being apportioned.
            sql.AppendLine("    WHERE j6.JItemPrintOnWO = -1 AND l6.ListType IN (0,1,2,3,5,6) AND q6.IsTaxable = 0")
            sql.AppendLine("    GROUP BY j6.CustomerId")
            sql.AppendLine(") AS r4 ON c.CustomerId = r4.CustomerId")
            sql.AppendLine("")
            sql.AppendLine("LEFT JOIN (")
            sql.AppendLine("    --This subquery get sales tax for both sales tax items and sales tax group items.")
            sql.AppendLine("    --This number is not reliable for calculating SalesTaxAmount when a group tax item is used.  SalesTaxAmount is expected to be reliable.")
            ' The rate comes from the customer's own CItemSalesTaxRef. A customer with no matching
            ' tblSalesTax row gets 0 and a null ItemTaxGroup, which the outer ISNULL also turns
            ' into 0.
            sql.AppendLine("    SELECT c7.CustomerId, ISNULL(t7.CItemSalesTaxPercent, 0) AS SalesTaxPercent, t7.CItemTaxGroup AS ItemTaxGroup")
            sql.AppendLine("    FROM dbo.tblCustomer c7 LEFT JOIN dbo.tblSalesTax t7 ON c7.CItemSalesTaxRef = t7.CItemSalesTaxRef")
            sql.AppendLine(") AS r5 ON c.CustomerId = r5.CustomerId")
            sql.AppendLine("")
            sql.AppendLine("LEFT JOIN (")
            sql.AppendLine("    --This subquery is the total of payment items.")
            sql.AppendLine("    SELECT j8.CustomerId, ISNULL(SUM(j8.JItemAmount), 0) AS Payment")
            sql.AppendLine("    FROM dbo.tblJobItem j8 LEFT JOIN dbo.tblItemList l8 ON j8.JItemRef = l8.FullName")
            sql.AppendLine("    WHERE j8.JItemPrintOnWO = -1 AND l8.ListType = 7")
            sql.AppendLine("    GROUP BY j8.CustomerId")
            sql.AppendLine(") AS r6 ON c.CustomerId = r6.CustomerId")
            sql.AppendLine("")
            sql.AppendLine("LEFT JOIN (")
            sql.AppendLine("    --This subquery is the total of item cost.")
            sql.AppendLine("    SELECT j9.CustomerId, ISNULL(SUM(j9.JItemTotalCost), 0) AS Cost")
            ' Cost selects rows by JItemGroupType rather than by list type. Items with a null
            ' group type or 'GroupSub' are costed, and other group types are skipped so that costs
            ' are not counted twice.
            sql.AppendLine("    FROM dbo.tblJobItem j9 WHERE j9.JItemPrintOnWO = -1 AND (j9.JItemGroupType = 'GroupSub' OR j9.JItemGroupType IS NULL)")
            sql.AppendLine("    GROUP BY j9.CustomerId")
            sql.AppendLine(") AS r7 ON c.CustomerId = r7.CustomerId")
            sql.AppendLine("")
            sql.AppendLine("LEFT JOIN (")
            sql.AppendLine("    --This subquery is the total of SalesTaxAmount for CA QBO.")
            sql.AppendLine("    --It also returns InclusiveTaxAmount: Tax = JItemAmount * (1 - (1 / (1 + CItemSalesTaxPercent))).")
            sql.AppendLine("    SELECT j10.CustomerId")
            ' Each line's tax is rounded before summing, unlike r9, which rounds the sum once.
            sql.AppendLine("        , SUM(ROUND(ISNULL(j10.JItemAmount, 0) * ISNULL(t10.CItemSalesTaxPercent, 0), 2)) LineItemSalesTaxTotalCAQBO")
            ' A rate of -1.0 would make 1 + rate zero and the division fail, so that case yields
            ' 0. At 0.13, an amount of 113 gives 113 × (1 - 1/1.13) = 13.00.
            sql.AppendLine("        , SUM(CASE WHEN ISNULL(t10.CItemSalesTaxPercent, 0) = -1.0 THEN 0 ELSE")
            sql.AppendLine("            ROUND(ISNULL(j10.JItemAmount, 0) * (1 - (1 / (1 + ISNULL(t10.CItemSalesTaxPercent, 0)))), 2) END) AS InclusiveTaxAmount")
            sql.AppendLine("    FROM dbo.tblJobItem j10 JOIN dbo.tblQBTaxCodes c10 ON j10.JItemSalesTaxCode = c10.TaxCode JOIN dbo.tblSalesTax t10 ON j10.JItemSalesTaxCode = t10.CQboTaxRefId")
            sql.AppendLine("    WHERE j10.JItemPrintOnWO = -1 AND c10.IsTaxable <> 0 AND t10.CQboComponentTax = 0")
            sql.AppendLine("    GROUP BY j10.CustomerId")
            sql.AppendLine(") AS r8 ON c.CustomerId = r8.CustomerId")
            sql.AppendLine("")
            sql.AppendLine("LEFT JOIN (")
            sql.AppendLine("    --This subquery is the total of SalesTaxAmount for CA QB Desktop.")
            sql.AppendLine("    SELECT j11.CustomerId")
            ' Rounding after the SUM can differ from r8 by a cent. Two lines each taxed 0.333 give
            ' ROUND(0.666, 2) = 0.67 here, where per-line rounding would give 0.33 + 0.33 = 0.66.
            sql.AppendLine("        , ROUND(SUM(ISNULL(j11.JItemAmount, 0) * ISNULL(t11.CItemSalesTaxPercent, 0)), 2) LineItemSalesTaxTotalCAQBD")
            sql.AppendLine("    FROM dbo.tblJobItem j11 JOIN dbo.tblQBTaxCodes c11 ON j11.JItemSalesTaxCode = c11.TaxCode JOIN dbo.tblSalesTax t11 ON c11.SalesTaxListId = t11.ListId")
            sql.AppendLine("    WHERE j11.JItemPrintOnWO = -1 AND c11.IsTaxable <> 0")
            sql.AppendLine("    GROUP BY j11.CustomerId")
            sql.AppendLine(") AS r9 ON c.CustomerId = r9.CustomerId")
            sql.AppendLine("")
            ' Only customer rows with RecordType 2 or 12 produce rows in the view, even though the
            ' subqueries cover every customer.
            sql.AppendLine("WHERE c.RecordType IN (2,12)")
            sql.AppendLine("GROUP BY c.CustomerId")
            sql.AppendLine(") AS RawSums")
        End If

        Return sql.ToString()
    End Function

End Class
