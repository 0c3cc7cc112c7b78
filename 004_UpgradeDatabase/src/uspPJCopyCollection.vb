''' <summary>
''' Builds a procedure that copies an item and all its descendants in tblPJItem under new GUIDs,
''' copies their tblPJItemPreReq rows with the references remapped, and returns the new root's Id as
''' a one-row result set. New ids come from a recursive query and are fixed in #tmp. Each copy's new
''' parent is then looked up there, and the prerequisite rows are copied last so that the new ids
''' they refer to exist. Below version 1.0.76 it returns no SQL and does not call Drop_Object.
''' </summary>
Public Class uspPJCopyCollection
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspPJCopyCollection", pSource, pTarget)
		IsProc = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim lTr As New Text.StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.76") Then
			Drop_Object()

			lTr.AppendLine("CREATE PROCEDURE [dbo].[uspPJCopyCollection] ")
			lTr.AppendLine("( ")
			lTr.AppendLine("   @Id UNIQUEIDENTIFIER ")
			lTr.AppendLine("")
			lTr.AppendLine("-- This procedure may potentially copy some subset of a project, in which case copying tblPJItemPreReq records with an RItemId ")
			lTr.AppendLine("-- that is in the project but is foreign to the subset is perfectly acceptable.  If the whole project is being copied, ")
			lTr.AppendLine("-- it would be a bad idea.  Use @copyForeignRItemIdReference to indicate which behavior is desired. ")
			lTr.AppendLine("-- In other words, defining 'PreReq' to refer to the item that RItemId points to: ")
			lTr.AppendLine("-- If @copyForeignRItemIdReference = 1, PreReqs in the subset will be copies and PreReqs not in the subset will still be referenced. ")
			lTr.AppendLine("-- If @copyForeignRItemIdReference = 0, PreReqs in the subset will be copies and PreReqs not in the subset will not be referenced. ")
			lTr.AppendLine("   , @copyForeignRItemIdReference BIT ")
			lTr.AppendLine("")
			lTr.AppendLine("-- If copying a subset of a project, leave @iCopyLabel Null or zero length and the original label associated with @Id will be retained. ")
			lTr.AppendLine("-- If copying an entire project, be sure to supply the new project name in @iCopyLabel. ")
			lTr.AppendLine("   , @iCopyLabel NVARCHAR(255) ")
			lTr.AppendLine(") ")
			lTr.AppendLine("AS ")
			lTr.AppendLine("BEGIN ")
			lTr.AppendLine("   SET NOCOUNT ON; ")
			lTr.AppendLine("   DECLARE @newRootId UNIQUEIDENTIFIER; ")
			lTr.AppendLine("   SET @newRootId = NEWID(); ")
			lTr.AppendLine("")
			lTr.AppendLine("   WITH Children (Id, ParentId, [NewId], NewParentId) AS ")
			lTr.AppendLine("   ( ")
			' The root gets @newRootId so it can be returned at the end, and each descendant gets
			' its own NEWID(). If @Id matches no row, nothing is copied, but a new GUID is still
			' returned.
			lTr.AppendLine("      SELECT Id, ParentId, @newRootId AS [NewId], CAST(Null AS UNIQUEIDENTIFIER) AS NewParentId ")
			lTr.AppendLine("      FROM tblPJItem ")
			lTr.AppendLine("      WHERE Id = @Id ")
			lTr.AppendLine("      UNION ALL ")
			lTr.AppendLine("      SELECT a.Id, a.ParentId, NEWID() AS [NewId], CAST(Null AS UNIQUEIDENTIFIER) AS NewParentId ")
			lTr.AppendLine("      FROM tblPJItem a INNER JOIN Children b ON a.ParentId = b.Id ")
			lTr.AppendLine("   ) ")
			lTr.AppendLine("")
			lTr.AppendLine("   --because Children can only be used in one query... ")
			' Storing the rows in #tmp fixes each generated NewId, so the later lookups and
			' inserts all see the same value for a given item.
			lTr.AppendLine("   SELECT * INTO #tmp FROM Children; ")
			lTr.AppendLine("")
			' The lookup finds no row for the copied root, whose parent lies outside #tmp, so its
			' NewParentId stays NULL. The copy therefore becomes a top-level item even when the
			' original had a parent.
			lTr.AppendLine("   UPDATE #tmp SET ")
			lTr.AppendLine("      NewParentId = (SELECT b.[NewId] FROM #tmp b WHERE b.Id = a.ParentId) ")
			lTr.AppendLine("   FROM #tmp a ")
			lTr.AppendLine("")
			lTr.AppendLine("   INSERT INTO tblPJItem ")
			lTr.AppendLine("          (Id, ParentId, IType, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo) ")
			lTr.AppendLine("   SELECT a.[NewId], a.NewParentId, b.IType, b.ILabel, b.IValue, b.ISort, b.IEnabled, b.IReqOr, b.IExtraInfo ")
			lTr.AppendLine("   FROM #tmp a INNER JOIN tblPJItem b ON a.Id = b.Id ")
			lTr.AppendLine("")
			' LEN ignores trailing spaces, so a label of only spaces counts as empty and the copy
			' keeps its original label. Only the root copy is renamed.
			lTr.AppendLine("   IF LEN(COALESCE(@iCopyLabel, '')) > 0 BEGIN ")
			lTr.AppendLine("      UPDATE tblPJItem SET ")
			lTr.AppendLine("         ILabel = @iCopyLabel ")
			lTr.AppendLine("      FROM #tmp a INNER JOIN tblPJItem b ON a.[NewId] = b.Id ")
			lTr.AppendLine("      WHERE a.Id = @Id ")
			lTr.AppendLine("   END ")
			lTr.AppendLine("")
			' Example: copy {A, B}, where B has prerequisite rows pointing at A and at X, which is
			' outside the copy. With 0, only B'→A' is made; otherwise both B'→A' and B'→X are
			' made. A NULL flag does not equal 0, so it takes the second branch.
			lTr.AppendLine("   IF @copyForeignRItemIdReference = 0 BEGIN ")
			lTr.AppendLine("      INSERT INTO tblPJItemPreReq ")
			lTr.AppendLine("             (ItemId, RItemId, RSort, ROperator, RNot, RValue) ")
			lTr.AppendLine("      SELECT a.[NewId], c.[NewId], b.RSort, b.ROperator, b.RNot, b.RValue ")
			lTr.AppendLine("      FROM #tmp a INNER JOIN tblPJItemPreReq b ON a.Id = b.ItemId ")
			lTr.AppendLine("         INNER JOIN #tmp c ON b.RItemId = c.Id ")
			lTr.AppendLine("   END ELSE BEGIN ")
			lTr.AppendLine("      INSERT INTO tblPJItemPreReq ")
			lTr.AppendLine("             (ItemId, RItemId, RSort, ROperator, RNot, RValue) ")
			lTr.AppendLine("      SELECT a.[NewId] ")
			lTr.AppendLine("         , CASE ")
			lTr.AppendLine("            WHEN c.Id IS NOT NULL THEN c.[NewId] ")
			lTr.AppendLine("            ELSE b.RItemId ")
			lTr.AppendLine("           END ")
			lTr.AppendLine("         , b.RSort, b.ROperator, b.RNot, b.RValue ")
			lTr.AppendLine("      FROM #tmp a INNER JOIN tblPJItemPreReq b ON a.Id = b.ItemId ")
			lTr.AppendLine("         LEFT JOIN #tmp c ON b.RItemId = c.Id ")
			lTr.AppendLine("   END ")
			lTr.AppendLine("")
			lTr.AppendLine("   BEGIN TRY DROP TABLE #tmp END TRY BEGIN CATCH END CATCH; ")
			lTr.AppendLine("")
			lTr.AppendLine("   SELECT @newRootId AS NewRootId;")
			lTr.AppendLine("")
			lTr.AppendLine("END ")

		End If

		Return lTr.ToString
	End Function


End Class
