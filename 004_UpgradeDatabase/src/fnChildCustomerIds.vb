' Produces a multi-statement table function that returns every descendant of a customer through
' the ParentId chain. Create_Table_Sql emits it only from version 1.0.110 and drops the existing
' object first.
Imports System.Text
Imports UpgradeDatabase.MiroRia

Public Class fnChildCustomerIds
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnChildCustomerIds", pSource, pTarget)
        Me.IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim ssql As New StringBuilder

        If Version.Parse(pCheckVerision) >= Version.Parse("1.0.110") Then
            Drop_Object()

            ssql.AppendLine("CREATE function [dbo].[fnChildCustomerIds] (@custId uniqueidentifier)")
            ssql.AppendLine("RETURNS @ret TABLE (CustomerId uniqueidentifier)")
            ssql.AppendLine("as")
            ssql.AppendLine("begin")
            ssql.AppendLine("   WITH Children (CustomerId, IsChild) AS")
            ssql.AppendLine("   (")
            ' The anchor row is the requested customer, flagged 0 so the final insert leaves it
            ' out; an unknown id yields an empty table.
            ssql.AppendLine("      SELECT CustomerId, 0 FROM dbo.tblCustomer WHERE CustomerId = @custId")
            ssql.AppendLine("      UNION ALL")
            ssql.AppendLine("      SELECT p.CustomerId, 1")
            ' Each pass joins the children of rows already found, so grandchildren and deeper
            ' levels are included, not only direct children.
            ssql.AppendLine("      FROM dbo.tblCustomer p JOIN Children c ON p.ParentId = c.CustomerId")
            ssql.AppendLine("   )")
            ssql.AppendLine("")
            ssql.AppendLine("   INSERT INTO @ret select CustomerId from Children where IsChild = 1")
            ssql.AppendLine("   RETURN")
            ssql.AppendLine("end")
        End If

        Return ssql.ToString()
    End Function
End Class
