' Builds, for checked versions of 1.0.193 or later, the CREATE VIEW script for contract-history
' invoices: one row per history item line, with the contract, customer and billing header repeated
' on each, and the paid amount taken from vwContractPaymentTotals. Older versions get an empty
' string, and Drop_Object is not called.
Imports System.Text
Public Class vwContractHistoryInvoice
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwContractHistoryInvoice", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim vSql As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.193") Then  ' added PaymentTotal
            Drop_Object()
            vSql.AppendLine("CREATE view dbo.vwContractHistoryInvoice as")
            vSql.AppendLine("SELECT con.Id, dbo.fnAccessGuidStr(con.Id) AS ContractLink, dbo.fnAccessGuidStr(con.CustomerId) AS CustomerLink, mkt.MCampaign AS CMktgCampaign, 0 AS Counter, con.CItemSalesTaxRef, con.Salesperson AS CSalesRepRef, con.CTermsRef, cus.CTypeRef, con.CClass, ")
            vSql.AppendLine("      con.CBAddr1, con.CBAddr2, con.CBAddr3, con.CBAddr4, con.CBCity, con.CBState, con.CBPostalCode, con.CSAddr1, con.CSAddr2, con.CSAddr3, con.CSAddr4, con.CSCity, con.CSState, con.CSPostalCode, cus.CPhone, ")
            vSql.AppendLine("      cus.CAltPhone, cus.CFax, cus.CEMail, cus.CContact, cus.CAltContact, con.ContractName, con.ContractType, con.Notes, ")
            vSql.AppendLine("      con.ContractExpiry, dbo.fnContractLengthToString(con.ContractLengthMonths) AS ContractLengthMonths, dbo.fnContractFreqToString(con.MonthsBetweenBills) AS MonthsBetweenBills, ")
            vSql.AppendLine("      itm.JItemRef, itm.JItemDesc, itm.JItemQuantity, itm.JItemSalesTaxCode, ")
            ' COALESCE gives 0 when vwContractPaymentTotals has no row for this history id.
            ' Counter, JItemAmountNoGroup, DiscountTotal and TaxableDiscountTotal are fixed zeros.
            vSql.AppendLine("      itm.JItemSortOrder, itm.JItemRate, itm.JItemAmount, 0 AS JItemAmountNoGroup, i.ListType JItemType, 0 AS DiscountTotal, 0 AS TaxableDiscountTotal, con.TxnSalesTaxTotal AS SalesTax, con.TxnSubtotal AS Subtotal, COALESCE(p.PaymentTotal, 0) AS PaymentTotal, ")
            ' NextBillDate is NULL when the contract's AutoBill is 0.
            vSql.AppendLine("      con.TxnNumber, con.TxnDate, con.TxnDueDate, con.ContractPO, CASE s.AutoBill WHEN 0 THEN NULL ELSE s.NextBillDate END AS NextBillDate ")
            vSql.AppendLine("FROM tblContractHistory AS con INNER JOIN")
            vSql.AppendLine("      tblContract AS s ON con.ContractId = s.Id LEFT OUTER JOIN")
            vSql.AppendLine("      tblCustomer AS cus ON con.CustomerId = cus.CustomerId LEFT OUTER JOIN")
            vSql.AppendLine("      tblContractHistoryItem AS itm ON con.Id = itm.ContractHistoryId LEFT OUTER JOIN")
            vSql.AppendLine("      tblItemList AS i ON itm.JItemRef = i.FullName LEFT OUTER JOIN")
            vSql.AppendLine("      tblMarketing AS mkt ON cus.MarketingId = mkt.MarketingId LEFT OUTER JOIN")
            ' vwContractPaymentTotals must already exist when this CREATE VIEW runs.
            vSql.AppendLine("      vwContractPaymentTotals AS p ON con.Id = p.ContractId")
            ' Keeps item lines whose GroupItemOrder is 0 or 1. It also keeps rows where the LEFT
            ' JOIN left GroupItemOrder NULL, meaning no items or no matching item. A history whose
            ' lines all carry other GroupItemOrder values drops out entirely.
            vSql.AppendLine("WHERE i.GroupItemOrder in (0, 1) Or i.GroupItemOrder is null")
        End If

        Return vSql.ToString
    End Function

End Class
