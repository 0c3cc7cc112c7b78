''' <summary>
''' Generates, for versions 1.0.76 and later, an upsert procedure for tblPJItemPreReq keyed on the
''' pair ItemId and RItemId. Older versions get an empty string and no Drop_Object call. Rows are
''' matched on both columns, so a new RItemId for an existing ItemId inserts a further row instead
''' of updating one.
''' </summary>
Public Class uspPJReqInsertUpdate
	 Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspPJReqInsertUpdate", pSource, pTarget)
		Me.IsProc = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New System.Text.StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.76") Then
			Me.Drop_Object()

               sb.AppendLine("CREATE procedure [dbo].[uspPJReqInsertUpdate]")
			sb.AppendLine("(")
               sb.AppendLine("     @itemId uniqueidentifier")
               sb.AppendLine("    ,@rItemId uniqueidentifier")
               sb.AppendLine("    ,@rSort smallint")
               sb.AppendLine("    ,@rOperator tinyint")
               sb.AppendLine("    ,@rNot bit")
               sb.AppendLine("    ,@rValue nvarchar(max)")
			sb.AppendLine(")")
			sb.AppendLine("as")
			sb.AppendLine("begin")
			sb.AppendLine("")
			sb.AppendLine("   -- set nocount on; May want to know if one was successfully inserted / updated.")
               sb.AppendLine("")
               sb.AppendLine("   if exists (select null from tblPJItemPreReq r where (r.ItemId = @itemId) and (r.RItemId = @rItemId))")
			sb.AppendLine("   begin")
               sb.AppendLine("      UPDATE tblPJItemPreReq")
			sb.AppendLine("      SET ")
               ' ItemId and RItemId are set to the same values the WHERE clause matches on, so
               ' they do not change, and in effect only RSort, ROperator, RNot and RValue are
               ' rewritten. For example, calling with an existing pair and a new @rSort sets the
               ' sort to that value and the other three columns to whatever was passed.
               sb.AppendLine("          ItemId = @itemId")
               sb.AppendLine("         ,RItemId = @rItemId")
               sb.AppendLine("         ,RSort = @rSort")
               sb.AppendLine("         ,ROperator = @rOperator")
               sb.AppendLine("         ,RNot = @rNot")
               sb.AppendLine("         ,RValue = @rValue")
               sb.AppendLine("      WHERE (ItemId = @itemId) and (RItemId = @rItemId)")
			sb.AppendLine("   end")
			sb.AppendLine("   else")
			sb.AppendLine("   begin")
               sb.AppendLine("      INSERT INTO tblPJItemPreReq")
               sb.AppendLine("         (ItemId, RItemId, RSort, ROperator, RNot, RValue)")
			sb.AppendLine("      VALUES")
               sb.AppendLine("         (@itemId, @rItemId, @rSort, @rOperator, @rNot, @rValue)")
			sb.AppendLine("   end")
			sb.AppendLine("")
			sb.AppendLine("end")
		End If

		Return sb.ToString

	End Function

End Class
