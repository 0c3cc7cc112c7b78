' Builds the script for a view giving one row per non-deleted customer and MinOfCustomDate from
' vwJobNextCustomDate, with service address, contacts and the total of its job items whose
' JItemPrintOnWO is -1. Create_Table_Sql calls Drop_Object and returns the script only from
' version 1.0.118 on, otherwise an empty string.
Imports SSSettings.Common

Public Class vwWorkOrderSummary
    Inherits TableBase


    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwWorkOrderSummary", pSource, pTarget)
        Me.IsView = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim strSql As New Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.118") Then
            Drop_Object()
            strSql.AppendLine("CREATE VIEW [dbo].[vwWorkOrderSummary] AS")
            strSql.AppendLine("SELECT c.CustomerId, c.ParentId, c.CListID, c.CName, c.SchedCallAhead, c.SchedConfirmed, c.CJobTypeRef, c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSCity, c.CSState, c.CSPostalCode,")
            strSql.AppendLine("    c.CContact, c.CPhone, c.CAltContact, c.CAltPhone, v.MinOfCustomDate, SUM(j.JItemAmount) AS SumOfJItemAmount")
            strSql.AppendLine("FROM dbo.tblCustomer AS c LEFT OUTER JOIN (SELECT * FROM dbo.tblJobItem WHERE JItemPrintOnWO = -1) AS j ON c.CustomerId = j.CustomerId")
            ' vwJobNextCustomDate must exist before this view is created, or CREATE VIEW fails.
            strSql.AppendLine("    LEFT OUTER JOIN dbo.vwJobNextCustomDate AS v ON c.CustomerId = v.CustomerId")
            ' Inside this query j.JItemPrintOnWO is either -1 or NULL, so customers with no
            ' flagged items still appear, with a NULL sum.
            strSql.AppendLine("WHERE ((j.JItemPrintOnWO <> 0) OR (j.JItemPrintOnWO IS NULL))")
            strSql.AppendLine("    AND c.Deleted = 0")
            strSql.AppendLine("GROUP BY c.CustomerId, c.ParentId, c.CListID,  c.CName, c.SchedCallAhead, c.SchedConfirmed, c.CJobTypeRef, c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSCity, c.CSState, c.CSPostalCode,")
            strSql.AppendLine("    c.CContact, c.CPhone, c.CAltContact, c.CAltPhone, v.MinOfCustomDate")
        End If
        Return (strSql.ToString)
    End Function


End Class
