''' <summary>
''' Builds a view of tblHistoryItem rows for each history row in vwtmpCustomWorkOrderHistory. It
''' adds a tax rate from tblSalesTax and a taxable amount tested against tblQBTaxCodes. Because it
''' reads from vwtmpCustomWorkOrderHistory, it must be created after that view.
''' </summary>
Public Class vwtmpCustomWorkOrderHistoryItem
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwtmpCustomWorkOrderHistoryItem", pSource, pTarget)
        Me.IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        Drop_Object()
        b.AppendLine("CREATE view [dbo].[vwtmpCustomWorkOrderHistoryItem] ")
        b.AppendLine("as")
        b.AppendLine("SELECT DISTINCT hi.Id, hi.HistoryId, ")
        b.AppendLine("          tmp.CListID, hi.HistoryId AS HCounter, hi.Id AS JICounter, hi.JItemRef,  ")
        b.AppendLine("          hi.JItemQuantity, hi.JItemRate, hi.JItemAmount, hi.JItemSalesTaxCode, hi.JItemClass, ")
        ' The left join leaves CItemSalesTaxPercent null when the history row's CItemSalesTaxRef
        ' has no tblSalesTax row, and TaxRate then reads 0 instead of null.
        b.AppendLine("          case when tax.CItemSalesTaxPercent is null then 0 else tax.CItemSalesTaxPercent end AS TaxRate, ")
        b.AppendLine("		  case when (tc.TaxCode is null and not hi.JItemSalesTaxCode = 'Non' and tc.IsTaxable=-1)")
        b.AppendLine("				then	hi.JItemAmount ")
        b.AppendLine("			else 0 end AS TaxableAmount,")
        b.AppendLine("          hi.JItemUDF1, hi.JItemUDF2, hi.JItemUDF3, hi.JItemUDF4, hi.JItemUDF5, hi.JItemUDF6, ")
        b.AppendLine("          hi.JItemUDF7, hi.JItemUDF8, hi.JItemUDF9, hi.JItemUDF10, hi.JItemUDF11, hi.JItemUDF12,tmp.CustomerID,tmp.SchedDate ")
        b.AppendLine("        FROM ((vwtmpCustomWorkOrderHistory AS tmp INNER JOIN tblHistoryItem AS hi ON tmp.HistoryId = hi.HistoryId) ")
        ' Both left joins keep every history item, even one with no matching sales tax or tax code
        ' row.
        b.AppendLine("          LEFT JOIN tblSalesTax AS tax ON tmp.CItemSalesTaxRef = tax.CItemSalesTaxRef) ")
        b.AppendLine("          LEFT JOIN tblQBTaxCodes AS tc ON hi.JItemSalesTaxCode = tc.TaxCode")
        Return b.ToString()
    End Function
End Class
