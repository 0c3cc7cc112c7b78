''' <summary>
''' Defines the contract invoice view: one row per printable item of each contract, joined to
''' customer, marketing, sales tax and tax code data, plus one row for a contract that has no items.
''' The inner query adds, for discount lines only, the totals of the standard charges sorted above
''' them. The outer query uses those totals to work out each line's SalesTax. It reads
''' vwContractInvoiceItem, so that view has to exist before this one is created, and the SQL is
''' produced only for version 1.0.195 or later.
''' </summary>
Public Class vwContractInvoice
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwContractInvoice", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        ' Below 1.0.195 nothing is dropped and an empty string is returned.
        If New Version(pCheckVerision) >= New Version(1, 0, 195) Then
            Drop_Object()
            b.AppendLine("CREATE view dbo.vwContractInvoice as")
            b.AppendLine("/*  Some Definitions")
            b.AppendLine("A Taxable Discount is a Discounted Amount that is taxed, the discount amount is subtracted from the taxable amount before taxes are calculated.")
            b.AppendLine("Taxable discounts reduce the amount of sales tax charged to the customer.  Taxable Discounts have a taxable tax code assigned to them.")
            b.AppendLine("A Non-Taxable Discount is a Discounted Amount that is not taxed.  The full amount is taxed and then the discount is applied to the invoice total.")
            b.AppendLine("Non-Taxable discounts do not reduce the amount of sales tax charged to the customer.  Non-Taxable Discounts have a non-taxable tax code assigned to them.")
            b.AppendLine("Taxable items excludes discounts, groups or payments.")
            b.AppendLine("Taxable discounts may have been apportioned between taxable and non-taxable items.")
            b.AppendLine("In other words, a discount is distributed among the items above it, in the invoice order, according to each item's percentage of the total of those affected items.")
            b.AppendLine("Multiple discounts may be applied to a given item.")
            b.AppendLine("")
            b.AppendLine("Public Enum QB_ITEM_TYPE Service_Item = 0, Inventory_Part = 1, NonInventory_Part = 2, Discount_Type = 3, Group_Type = 4, OtherCharge_Type = 5, Inventory_Assembly = 6, Payment_Type = 7")
            b.AppendLine("*/")
            b.AppendLine("")
            b.AppendLine("select *")
            ' SalesTax is round(JItemAmountNoGroup × CItemSalesTaxPercent, 2) for ListType 0, 1,
            ' 2, 5 or 6, the taxable share of that for a discount, and 0 for other types or when
            ' the tax code is not taxable. Example: a discount of -10 at rate 0.05, sitting under
            ' 60 of taxable and 40 of non-taxable charges, gives -10 × 0.05 × 60 / 100 = -0.30.
            b.AppendLine(", round(case IsTaxable when 0 then 0.0 else (")
            b.AppendLine("        case when ListType in (0,1,2,5,6) then JItemAmountNoGroup * CItemSalesTaxPercent")
            b.AppendLine("        --TaxableDiscountTotal / DiscountTotal is the percentage of this discount amount that is taxable.  Avoid division by zero.")
            b.AppendLine("        when ListType = 3 and DiscountTotal <> 0.0 then JItemAmountNoGroup * CItemSalesTaxPercent * (TaxableDiscountTotal / DiscountTotal)")
            b.AppendLine("        else 0.0 end")
            b.AppendLine("    ) end, 2) SalesTax")
            b.AppendLine("from (")
            b.AppendLine("select con.Id, dbo.fnAccessGuidStr(con.Id) ContractLink, dbo.fnAccessGuidStr(con.CustomerId) AS CustomerLink")
            b.AppendLine(", mkt.MCampaign CMktgCampaign")
            b.AppendLine(", 0 [Counter] --This will ultimately be the Id field from tmpPrintContracts in SmartServiceTempDbFile")
            b.AppendLine(", cus.CItemSalesTaxRef, cus.CSalesRepRef, cus.CTermsRef, cus.CTypeRef, cus.CClass, cus.CBAddr1, cus.CBAddr2, cus.CBAddr3, cus.CBAddr4, cus.CBCity, cus.CBState, cus.CBPostalCode")
            b.AppendLine(", cus.CSAddr1, cus.CSAddr2, cus.CSAddr3, cus.CSAddr4, cus.CSCity, cus.CSState, cus.CSPostalCode, cus.CPhone, cus.CAltPhone, cus.CFax, cus.CEMail, cus.CContact, cus.CAltContact")
            b.AppendLine(", con.ContractName, con.ContractType, con.Notes")
            b.AppendLine(", con.ContractExpiry, dbo.fnContractLengthToString(con.ContractLengthMonths) AS ContractLengthMonths, dbo.fnContractFreqToString(con.MonthsBetweenBills) AS MonthsBetweenBills")
            b.AppendLine(", IsNull(stax.CItemSalesTaxPercent, 0.0) CItemSalesTaxPercent")
            ' A missing tax code becomes 0, so such lines get no sales tax; the outer CASE treats
            ' any non-zero value as taxable.
            b.AppendLine(", IsNull(tcode.IsTaxable, 0) IsTaxable")
            b.AppendLine(", IsNull(ilist.ListType, 0) ListType")
            b.AppendLine(", itm.JItemRef, itm.JItemDesc, itm.JItemQuantity, itm.JItemSalesTaxCode, itm.JItemSortOrder, itm.JItemRate, itm.JItemAmount, itm.JItemAmountNoGroup, IsNull(ilist.ListType, 0) JItemType")
            b.AppendLine("")
            b.AppendLine("--This column is the sum of all standard charges above this item in the contract invoice if this item is a discount item.")
            ' Both totals are correlated subqueries over vwContractInvoiceItem for the same
            ' contract, counting only lines with JItemPrintOnWO -1, a lower JItemSortOrder and a
            ' standard ListType. They sum JItemAmount rather than the group-free amount, and are
            ' 0.0 on every non-discount line.
            b.AppendLine(", case IsNull(ilist.ListType, 0) when 3 then (")
            b.AppendLine("        select IsNull(sum(ci.JItemAmount), 0.0)")
            b.AppendLine("        from dbo.vwContractInvoiceItem ci left join dbo.tblItemList il on ci.JItemRef = il.FullName")
            b.AppendLine("        where ci.ContractId = con.Id and ci.JItemPrintOnWO = -1 and ci.JItemSortOrder < itm.JItemSortOrder and il.ListType in (0,1,2,5,6)")
            b.AppendLine("    ) else 0.0 end DiscountTotal")
            b.AppendLine("")
            b.AppendLine("--This column is the sum of all taxable standard charges above this item in the contract invoice if this item is a discount item.")
            b.AppendLine(", case IsNull(ilist.ListType, 0) when 3 then (")
            b.AppendLine("        select IsNull(sum(ci.JItemAmount), 0.0)")
            b.AppendLine("        from dbo.vwContractInvoiceItem ci left join dbo.tblItemList il on ci.JItemRef = il.FullName")
            b.AppendLine("            left join dbo.tblQBTaxCodes tc on ci.JItemSalesTaxCode = tc.TaxCode")
            ' Differs from DiscountTotal only by also requiring the line's tax code to have
            ' IsTaxable = -1.
            b.AppendLine("        where ci.ContractId = con.Id and ci.JItemPrintOnWO = -1 and ci.JItemSortOrder < itm.JItemSortOrder and il.ListType in (0,1,2,5,6) and tc.IsTaxable = -1")
            b.AppendLine("    ) else 0.0 end TaxableDiscountTotal")
            b.AppendLine("")
            b.AppendLine("from dbo.tblContract con join dbo.tblCustomer cus on con.CustomerId = cus.CustomerId")
            b.AppendLine("    left join dbo.vwContractInvoiceItem itm on con.Id = itm.ContractId")
            b.AppendLine("    left join dbo.tblMarketing mkt on cus.MarketingId = mkt.MarketingId")
            b.AppendLine("    left join dbo.tblSalesTax stax on cus.CItemSalesTaxRef = stax.CItemSalesTaxRef")
            b.AppendLine("    left join dbo.tblQBTaxCodes tcode on itm.JItemSalesTaxCode = tcode.TaxCode")
            b.AppendLine("    --tblItemList FullName is not unique with group items")
            ' OUTER APPLY with TOP 1 gives each item at most one ListType, so duplicate FullName
            ' rows don't multiply invoice lines; no match leaves ListType null, which the IsNull
            ' calls above turn into 0.
            b.AppendLine("    outer apply (select top 1 ListType from dbo.tblItemList where itm.JItemRef = FullName) ilist")
            ' Passes items with JItemPrintOnWO = -1 and the single null-item row that the left
            ' join produces for a contract with no items.
            b.AppendLine("where IsNull(itm.JItemPrintOnWO, -1) = -1")
            b.AppendLine(") a")
        End If
        Return b.ToString
    End Function
End Class
