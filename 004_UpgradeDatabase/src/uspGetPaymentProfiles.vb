' Produces the CREATE PROCEDURE text for dbo.uspGetPaymentProfiles. The procedure lists payment
' profiles held by a customer and by each ancestor reached through ParentId, ordered by CFullName.
' The text is emitted, after Drop_Object, for version 1.0.180 or later.
Imports SSSettings.Settings
Imports System.Version
Public Class uspGetPaymentProfiles
    Inherits TableBase

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.180") Then
            Drop_Object()

            sb.AppendLine("CREATE PROCEDURE [dbo].[uspGetPaymentProfiles](@customerid uniqueidentifier)")
            sb.AppendLine("AS")
            sb.AppendLine("")
            sb.AppendLine("SET NOCOUNT ON")
            sb.AppendLine("")
            ' The recursive CTE starts at @customerid and climbs to each row's parent. Customer C
            ' with parent P and grandparent G yields C, P and G, so the join returns profiles held
            ' by any of the three.
            sb.AppendLine(";with cte as ")
            sb.AppendLine("(")
            sb.AppendLine("	select CustomerId, ParentId, CFullName, CName")
            sb.AppendLine("	from tblCustomer")
            sb.AppendLine("	where CustomerId = @customerid")
            sb.AppendLine("	union all")
            sb.AppendLine("	select j.CustomerId, j.ParentId, j.CFullName, j.CName")
            sb.AppendLine("	from tblCustomer j join cte c on j.CustomerId = c.ParentId ")
            sb.AppendLine(")")
            ' AcctText is four asterisks plus the last four characters of Token, and the full
            ' Token is returned as its own column.
            sb.AppendLine("select p.ProfileId, p.Accttype, '****' + Right(p.Token,4) AS AcctText, p.Expiry, p.Token, p.Id, p.CustomerId, ")
            sb.AppendLine("	   c.CFullName, c.CName, c.ParentId")
            sb.AppendLine("from cte c join tblPaymentProfile p on c.CustomerId = p.CustomerId")
            sb.AppendLine("order by c.CFullName")
            sb.AppendLine("")
            sb.AppendLine("SET ROWCOUNT 0")

        End If

        Return sb.ToString
    End Function

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetPaymentProfiles", pSource, pTarget)
        Me.IsProc = True

    End Sub

End Class
