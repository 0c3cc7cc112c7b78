''' <summary>
''' Emits the script for a scalar function that reports how deep a customer sits in the parent chain
''' of tblCustomer, using a recursive CTE. Versions below 1.0.138 get an empty string. Otherwise
''' Drop_Object is called and the function text is returned.
''' </summary>
Public Class fnCustomerIdLevel
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnCustomerIdLevel", pSource, pTarget)
        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) < New Version("1.0.138") Then Return sb.ToString() 'early exit function has not changed

        'Drop the Sp
        Drop_Object()

        sb.AppendLine("create function dbo.fnCustomerIdLevel (@custId uniqueidentifier) returns tinyint as")
        sb.AppendLine("begin")
        sb.AppendLine("declare @ret tinyint")
        sb.AppendLine("")
        sb.AppendLine("--Level is counting up to the top level parent which tells us how many levels deep the orginal CustomerId is.")
        sb.AppendLine(";WITH Parents (CustomerId, ParentId, [Level]) AS")
        sb.AppendLine("(")
        sb.AppendLine("    SELECT CustomerId, ParentId, 1 [Level] FROM dbo.tblCustomer WHERE CustomerId = @custId")
        sb.AppendLine("    UNION ALL")
        sb.AppendLine("    SELECT p.CustomerId, p.ParentId, [Level] + 1")
        ' Each recursive step joins the row found so far to its parent and adds 1 to its level.
        ' The chain stops when ParentId is NULL or matches no CustomerId. For example, a customer
        ' whose parent has no parent yields levels 1 and 2, so the result is 2.
        sb.AppendLine("    FROM dbo.tblCustomer p JOIN Parents c ON p.CustomerId = c.ParentId")
        sb.AppendLine(")")
        sb.AppendLine("")
        ' An unknown @custId leaves the CTE empty, and max over no rows gives NULL.
        sb.AppendLine("select @ret = max([Level]) from Parents;")
        sb.AppendLine("return @ret;")
        sb.AppendLine("end")

        Return sb.ToString()
    End Function

End Class
