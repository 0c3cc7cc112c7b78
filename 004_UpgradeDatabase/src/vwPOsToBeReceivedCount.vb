' Builds, for checked versions of 1.0.174 or later, the CREATE VIEW script that counts, per
' customer, the purchase orders that are neither manually closed nor fully received.
Imports System.Text
Public Class vwPOsToBeReceivedCount
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwPOsToBeReceivedCount", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim vSql As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.174") Then
            Drop_Object()
            vSql.AppendLine("CREATE VIEW [dbo].[vwPOsToBeReceivedCount] AS")
            vSql.AppendLine("SELECT CustomerId, COUNT(1) AS POsToBeReceived")
            vSql.AppendLine("FROM tblPurchaseOrder p JOIN (")
            vSql.AppendLine("	 SELECT i.PurchaseOrderID, c.CustomerId")
            vSql.AppendLine("	 FROM tblPurchaseOrderItem i JOIN tblCustomer c ON c.CListID = i.CListID")
            ' Item lines are grouped by order and customer first, so each order counts once per
            ' customer. An order with three lines for one customer and one line for another adds 1
            ' to each.
            vSql.AppendLine("	 GROUP BY i.PurchaseOrderID, c.CustomerId) i ON p.PurchaseOrderID = i.PurchaseOrderID")
            vSql.AppendLine("WHERE p.IsManuallyClosed = 0 and p.IsFullyReceived = 0")
            vSql.AppendLine("GROUP BY i.CustomerId")
        End If

        Return vSql.ToString
    End Function

End Class
