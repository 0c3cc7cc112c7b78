''' <summary>
''' Builds a procedure that returns two result sets for an item's subtree: first the tblPJItem rows
''' of the item and all its descendants, then the tblPJItemPreReq rows whose ItemId is among them.
''' Below version 1.0.76 it returns no SQL and does not call Drop_Object.
''' </summary>
Public Class uspPJGetCollection
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspPJGetCollection", pSource, pTarget)
		IsProc = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim lTr As New Text.StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.76") Then
			Drop_Object()

			lTr.AppendLine("CREATE procedure [dbo].[uspPJGetCollection]")
			lTr.AppendLine("(")
			lTr.AppendLine("     @Id uniqueidentifier")
			lTr.AppendLine(")")
			lTr.AppendLine("as")
			lTr.AppendLine("begin")
			lTr.AppendLine("   set nocount on; ")
			lTr.AppendLine("")
			lTr.AppendLine("   --get all dependent records using recursive query")
			lTr.AppendLine("   WITH Children (Id, ParentId) AS ")
			lTr.AppendLine("   (")
			lTr.AppendLine("      SELECT Id, ParentId ")
			lTr.AppendLine("      FROM tblPJItem")
			lTr.AppendLine("      WHERE Id = @Id ")
			lTr.AppendLine("      UNION ALL ")
			lTr.AppendLine("      SELECT a.Id, a.ParentId ")
			lTr.AppendLine("      FROM tblPJItem a INNER JOIN Children b ON a.ParentId = b.Id ")
			lTr.AppendLine("   )")
			lTr.AppendLine("")
			lTr.AppendLine("   --because Children can only be used in one query... ")
			lTr.AppendLine("   select Id into #tmp from Children; ")
			lTr.AppendLine("")
			lTr.AppendLine("   SELECT a.Id, a.ParentId, a.IType, a.ILabel, a.IValue, a.ISort, a.IEnabled, a.IReqOr, a.IExtraInfo ")
			lTr.AppendLine("   FROM tblPJItem a INNER JOIN #tmp b ON a.Id = b.Id; ")
			lTr.AppendLine("")
			' Only ItemId is filtered, so an RItemId may name an item outside the subtree. The
			' results come in the order item set, then this set. If @Id matches no row, both sets
			' come back empty.
			lTr.AppendLine("   SELECT r.ItemId, r.RItemId, r.RSort, r.ROperator, r.RNot, r.RValue ")
			lTr.AppendLine("   FROM tblPJItemPreReq r INNER JOIN #tmp b ON r.ItemId = b.Id; ")
			lTr.AppendLine("")
			lTr.AppendLine("   BEGIN TRY DROP TABLE #tmp END TRY BEGIN CATCH END CATCH; ")
			lTr.AppendLine("")
			lTr.AppendLine("end")

		End If

		Return lTr.ToString
	End Function


End Class
