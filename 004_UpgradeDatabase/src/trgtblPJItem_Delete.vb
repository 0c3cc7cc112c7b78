''' <summary>
''' Builds an INSTEAD OF DELETE trigger on tblPJItem that replaces a delete with a delete of the
''' chosen items and all their descendants. Before that it removes the tblPJItemPreReq rows that
''' refer to any of them. Below version 1.0.76 it returns no SQL and does not call Drop_Object.
''' </summary>
Public Class trgtblPJItem_Delete
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("trgtblPJItem_Delete", pSource, pTarget)
		IsTrigger = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim lTr As New Text.StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.76") Then
			Drop_Object()

			lTr.AppendLine("CREATE TRIGGER [dbo].[trgtblPJItem_Delete] ")
			lTr.AppendLine("ON [dbo].[tblPJItem] ")
			lTr.AppendLine("INSTEAD OF DELETE ")
			lTr.AppendLine("AS ")
			lTr.AppendLine("BEGIN ")
			lTr.AppendLine("    SET NOCOUNT ON; ")
			lTr.AppendLine("")
			lTr.AppendLine("    --get all dependent records using recursive query")
			' Example: deleting A, whose child is B and whose grandchild is C, starts at A from
			' deleted and then adds B and C, so #tmp holds A, B and C.
			lTr.AppendLine("    WITH Children (Id, ParentId) AS ")
			lTr.AppendLine("    (")
			lTr.AppendLine("        SELECT a.Id, a.ParentId ")
			lTr.AppendLine("        FROM deleted a ")
			lTr.AppendLine("        UNION ALL ")
			lTr.AppendLine("        SELECT a.Id, a.ParentId ")
			lTr.AppendLine("        FROM tblPJItem a INNER JOIN Children b ON a.ParentId = b.Id ")
			lTr.AppendLine("    )")
			lTr.AppendLine("")
			lTr.AppendLine("    --because Children can only be used in one query... ")
			lTr.AppendLine("    select Id into #tmp from Children; ")
			lTr.AppendLine("")
			lTr.AppendLine("    --delete dependent records in tblPJItemPreReq ")
			' Both passes run before the item delete because the foreign keys on tblPJItemPreReq
			' reject removing items still named there. The first pass also removes rows of outside
			' items that point into the subtree.
			lTr.AppendLine("    DELETE tblPJItemPreReq ")
			lTr.AppendLine("    FROM tblPJItemPreReq r INNER JOIN #tmp c on r.RItemId = c.Id; ")
			lTr.AppendLine("    DELETE tblPJItemPreReq ")
			lTr.AppendLine("    FROM tblPJItemPreReq r INNER JOIN #tmp c on r.ItemId = c.Id; ")
			lTr.AppendLine("")
			lTr.AppendLine("    --delete the original record and dependent records in tblPJItem ")
			lTr.AppendLine("    --this delete trigger will not get triggered recursively ")
			lTr.AppendLine("    DELETE tblPJItem")
			lTr.AppendLine("    FROM #tmp INNER JOIN tblPJItem j on #tmp.Id = j.Id; ")
			lTr.AppendLine("")
			lTr.AppendLine("    BEGIN TRY DROP TABLE #tmp END TRY BEGIN CATCH END CATCH; ")
			lTr.AppendLine("")
			lTr.AppendLine("END")

		End If

		Return lTr.ToString
	End Function

End Class
