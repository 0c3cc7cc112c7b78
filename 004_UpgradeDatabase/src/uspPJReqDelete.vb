''' <summary>
''' Builds a procedure that deletes one tblPJItemPreReq row by its ItemId and RItemId. Since that
''' pair is the table's primary key, at most one row is affected. Below version 1.0.76 it returns no
''' SQL and does not call Drop_Object.
''' </summary>
Public Class uspPJReqDelete
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspPJReqDelete", pSource, pTarget)
		IsProc = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim lTr As New Text.StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.76") Then
			Drop_Object()

			lTr.AppendLine("CREATE procedure [dbo].[uspPJReqDelete]")
			lTr.AppendLine("(")
			lTr.AppendLine("     @itemId uniqueidentifier")
			lTr.AppendLine("    ,@rItemId uniqueidentifier")
			lTr.AppendLine(")")
			lTr.AppendLine("as")
			lTr.AppendLine("begin")
			lTr.AppendLine("    -- set nocount on; May want to know if one was successfully deleted.")
			lTr.AppendLine("	delete tblPJItemPreReq where (ItemId = @itemId) and (RItemId = @rItemId)")
			lTr.AppendLine("end")

		End If

		Return lTr.ToString
	End Function
End Class
