''' <summary>
''' Produces the script for a SQL function that totals sales tax on a taxable amount across every
''' rate linked to the customer's tax group. Versions below 1.0.155 get an empty string. Otherwise
''' Drop_Object is called and the script is returned.
''' </summary>
Public Class fnGroupTaxCalc
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnGroupTaxCalc", pSource, pTarget)
        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) < New Version("1.0.155") Then Return sb.ToString() 'early exit function has not changed

        'Drop the Sp
        Drop_Object()

        sb.AppendLine("create function dbo.fnGroupTaxCalc(@custId uniqueidentifier, @taxable decimal(18,4)) returns decimal(18,4) as")
        sb.AppendLine("begin")
        sb.AppendLine("    --This function presumes @custId references a job with a group tax item assigned to it.  Else it is expected to return null.")
        sb.AppendLine("    --The only implementation at this time is vwJobTotals which tests if the job is assigned to a group tax item before using this.")
        sb.AppendLine("    declare @ret decimal(18,4);")
        ' Each rate is applied and rounded to 2 places before summing. For example, 10.01 at two
        ' rates of 0.0625 gives 0.63 plus 0.63, or 1.26, where the combined rate would give 1.25.
        sb.AppendLine("    SELECT @ret = SUM(ROUND(IsNull(@taxable, 0) * IsNull(t.CItemSalesTaxPercent, 0), 2))")
        ' The inner JOIN after the LEFT JOIN removes customers with no matching group and rate
        ' rows. SUM over no rows then returns NULL.
        sb.AppendLine("    FROM dbo.tblCustomer c LEFT JOIN dbo.tblSalesTaxGroup tg ON c.CItemSalesTaxRef = tg.CItemSalesTaxGroupRef")
        sb.AppendLine("        JOIN dbo.tblSalesTax t ON tg.CItemSalesTaxRef = t.CItemSalesTaxRef")
        sb.AppendLine("    WHERE c.CustomerId = @custId")
        sb.AppendLine("")
        sb.AppendLine("    return @ret;")
        sb.AppendLine("end")

        Return sb.ToString()
    End Function

End Class
