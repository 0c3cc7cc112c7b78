' Builds the view script that counts, per customer, the tblBillItem rows with BillableStatus 0,
' matching items to customers by CListID. It is emitted after Drop_Object from version 1.0.174;
' otherwise the result is empty.
Imports SSSettings
Imports MiroRia
Imports ObraVan

Public Class vwBillableItemsCount
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwBillableItemsCount", pSource, pTarget)
        IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb = New System.Text.StringBuilder
        '1.0.174 vwBillableItemsCount Removed DISTINCT from select clause
        If New Version(pCheckVerision) >= New Version("1.0.174") Then
            Drop_Object()
            sb.AppendLine("CREATE VIEW [dbo].[vwBillableItemsCount] AS")
            ' Customers with no matching items produce no row at all rather than a zero count.
            sb.AppendLine("SELECT c.CustomerId, COUNT(1) AS BillableItems")
            sb.AppendLine("FROM tblBillItem i JOIN tblCustomer c ON c.CListID = i.CListID")
            sb.AppendLine("WHERE BillableStatus = 0")
            sb.AppendLine("GROUP BY c.CustomerId")
        End If
        'return the final sql
        Return sb.ToString
    End Function

End Class
