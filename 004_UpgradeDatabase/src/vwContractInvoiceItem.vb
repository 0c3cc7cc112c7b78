''' <summary>
''' Defines a view that spreads each contract item's rate and amount over the number of invoices the
''' contract produces. InvoicesPerContract is ContractLengthMonths divided by MonthsBetweenBills,
''' with both divisor and result raised to at least 1, and rate and amount are divided by it. The
''' SQL is produced only for version 1.0.145 or later.
''' </summary>
Public Class vwContractInvoiceItem
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwContractInvoiceItem", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version(1, 0, 145) Then
            Drop_Object()
            b.AppendLine("CREATE view dbo.vwContractInvoiceItem as")
            b.AppendLine("select a.ContractId, a.JItemRef, a.JItemDesc, a.JItemQuantity, a.JItemSalesTaxCode, a.JItemSortOrder, a.JItemPrintOnWO")
            b.AppendLine(", a.JItemRate / a.InvoicesPerContract JItemRate")
            b.AppendLine(", round(a.JItemAmount / a.InvoicesPerContract, 2) JItemAmount")
            ' Group lines contribute 0 here but keep their amount in JItemAmount.
            b.AppendLine(", round(case when IsNull(a.JItemGroupType, '') = 'Group' then 0.0 else a.JItemAmount end / a.InvoicesPerContract, 2) JItemAmountNoGroup")
            b.AppendLine("")
            b.AppendLine("from (")
            b.AppendLine("select i.ContractId, i.JItemRef, i.JItemDesc, i.JItemQuantity, i.JItemSalesTaxCode, i.JItemSortOrder, i.JItemRate, i.JItemAmount, i.JItemGroupType, i.JItemPrintOnWO")
            b.AppendLine("--Note the inner divisor is two smallint fields which results in integer division, i.e. 14 / 5 = 2, and is consistent with the Access form code.")
            b.AppendLine("--The divisor assures MonthsBetweenBills >= 1 and that the resulting outer divisor >= 1, also consistent with Access form code.")
            ' Example: 12 months billed every 3 gives 4 invoices, so an amount of 100 becomes
            ' 25.00; 2 months billed every 3 gives 2 / 3 = 0, which is raised to 1.
            b.AppendLine(", case when (c.ContractLengthMonths / case when c.MonthsBetweenBills < 1 then 1 else c.MonthsBetweenBills end) < 1")
            b.AppendLine("        then 1")
            b.AppendLine("        else (c.ContractLengthMonths / case when c.MonthsBetweenBills < 1 then 1 else c.MonthsBetweenBills end)")
            b.AppendLine("    end InvoicesPerContract")
            b.AppendLine("from dbo.tblContract c join dbo.tblContractItem i on c.Id = i.ContractId")
            b.AppendLine(") a")
        End If
        Return b.ToString
    End Function
End Class
