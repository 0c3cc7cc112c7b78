''' <summary>
''' Generates, for versions 1.0.72 and later, a procedure that hands back its count through the
''' RETURN value rather than a result set, so callers have to read the return code.
''' </summary>
Public Class uspUnpostedBatchItemCount
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspUnpostedBatchItemCount", pSource, pTarget)
		Me.IsProc = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New System.Text.StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.72") Then
			Me.Drop_Object()

               sb.AppendLine("CREATE procedure [dbo].[uspUnpostedBatchItemCount]")
			sb.AppendLine("(")
			sb.AppendLine("  @custId uniqueidentifier")
               sb.AppendLine(")")
			sb.AppendLine("AS")
			sb.AppendLine("BEGIN")
			sb.AppendLine("--Returns the count of job items in jobs marked complete for batch invoicing but not posted to Quickbooks yet")
			sb.AppendLine("--for the passed CustomerId and all its descendant jobs.")
			sb.AppendLine("  SET NOCOUNT ON;")
			sb.AppendLine("  DECLARE @returnval INT;")
			sb.AppendLine("")
			' The recursive CTE starts at @custId and follows ParentId links downward. A deleted
			' customer is left out together with its whole subtree. A missing or deleted @custId
			' gives an empty set and a count of 0. SQL Server's default limit of 100 recursion
			' levels applies.
			sb.AppendLine("  WITH Cursing(CustomerId) AS")
			sb.AppendLine("  (")
			sb.AppendLine("    SELECT CustomerId")
			sb.AppendLine("    FROM tblCustomer")
			sb.AppendLine("    WHERE CustomerId = @custId and Deleted = 0")
			sb.AppendLine("    UNION ALL")
			sb.AppendLine("    SELECT c.CustomerId")
			sb.AppendLine("    FROM tblCustomer c INNER JOIN Cursing p ON c.ParentId = p.CustomerId")
			sb.AppendLine("    WHERE c.Deleted = 0")
			sb.AppendLine("  )")
			sb.AppendLine("")
			sb.AppendLine("  SELECT @returnval = COUNT(1)")
			sb.AppendLine("  FROM tblCustomer c LEFT JOIN tblHistory h ON c.CustomerId = h.CustomerId")
			sb.AppendLine("    LEFT JOIN tblHistoryItem i ON h.HistoryId = i.HistoryId")
			sb.AppendLine("  WHERE (c.CustomerId IN (SELECT CustomerId FROM Cursing))")
			' Requiring i.Id IS NOT NULL makes the left joins act as inner matches. Only histories
			' with at least one item add to the count, and each item counts once.
			sb.AppendLine("    AND (i.Id IS NOT NULL) AND (h.CJobBillType = 1) AND (h.CJobBillTypePosted = 0)")
			sb.AppendLine("")
			sb.AppendLine("  RETURN @returnval")
			sb.AppendLine("END")
		End If

		Return sb.ToString

	End Function

End Class
