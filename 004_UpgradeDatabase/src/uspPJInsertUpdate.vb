Public Class uspPJInsertUpdate
	 Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspPJInsertUpdate", pSource, pTarget)
		Me.IsProc = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New System.Text.StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.76") Then
			Me.Drop_Object()

			sb.AppendLine("CREATE procedure [dbo].[uspPJInsertUpdate]")
			sb.AppendLine("(")
               ' None of the nine parameters has a default, so callers must pass every one.
               ' Passing null for a column on the update path sets that column to null rather than
               ' keeping its old value.
               sb.AppendLine("     @Id uniqueidentifier")
               sb.AppendLine("    ,@ParentId uniqueidentifier")
               sb.AppendLine("    ,@IType tinyint")
               sb.AppendLine("    ,@ILabel nvarchar(255)")
               sb.AppendLine("    ,@IValue nvarchar(max)")
               sb.AppendLine("    ,@ISort smallint")
               sb.AppendLine("    ,@IEnabled bit")
               sb.AppendLine("    ,@IReqOr bit")
               sb.AppendLine("    ,@IExtraInfo nvarchar(max)")
               sb.AppendLine(")")
			sb.AppendLine("as")
			sb.AppendLine("begin")
			sb.AppendLine("")
			sb.AppendLine("   -- set nocount on; May want to know if one was successfully inserted / updated.")
			sb.AppendLine("")
               sb.AppendLine("   if exists (select null from tblPJItem i where i.Id = @Id)")
			sb.AppendLine("   begin")
               sb.AppendLine("      UPDATE tblPJItem")
			sb.AppendLine("      SET ")
               sb.AppendLine("         ParentId = @ParentId")
               sb.AppendLine("         ,IType = @IType")
               sb.AppendLine("         ,ILabel = @ILabel")
               sb.AppendLine("         ,IValue = @IValue")
               sb.AppendLine("         ,ISort = @ISort")
               sb.AppendLine("         ,IEnabled = @IEnabled")
               sb.AppendLine("         ,IReqOr = @IReqOr")
               sb.AppendLine("         ,IExtraInfo = @IExtraInfo")
               ' Id itself is never changed by the update; it only selects the row.
               sb.AppendLine("      WHERE Id = @Id")
			sb.AppendLine("   end")
			sb.AppendLine("   else")
			sb.AppendLine("   begin")
               sb.AppendLine("      INSERT INTO tblPJItem")
               sb.AppendLine("         (Id, ParentId, IType, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo)")
			sb.AppendLine("      VALUES")
               sb.AppendLine("         (@Id, @ParentId, @IType, @ILabel, @IValue, @ISort, @IEnabled, @IReqOr, @IExtraInfo)")
			sb.AppendLine("   end")
			sb.AppendLine("")
			sb.AppendLine("end")
		End If

		Return sb.ToString

	End Function

End Class
