Public Class uspPJRefresh
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspPJRefresh", pSource, pTarget)
		IsProc = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim lTr As New Text.StringBuilder

		' As in uspPJDelete, "1.0.9" fails this check and "1.0.100" passes, because Version
		' compares each number rather than the text.
		If New Version(pCheckVerision) >= New Version("1.0.76") Then
			Drop_Object()

			lTr.AppendLine("CREATE procedure [dbo].[uspPJRefresh]")
			lTr.AppendLine("(")
			lTr.AppendLine("    @id uniqueidentifier")
			lTr.AppendLine("    , @ParentId uniqueidentifier output")
			lTr.AppendLine("    , @IType tinyint output")
			lTr.AppendLine("    , @ILabel nvarchar(255) output")
			lTr.AppendLine("    , @IValue nvarchar(max) output")
			lTr.AppendLine("    , @ISort smallint output")
			lTr.AppendLine("    , @IEnabled bit output")
			lTr.AppendLine("    , @IReqOr bit output")
			lTr.AppendLine("    , @IExtraInfo nvarchar(max) output")
			lTr.AppendLine(")")
			lTr.AppendLine("as")
			lTr.AppendLine("begin ")
			lTr.AppendLine("")
			lTr.AppendLine("select")
			' Each output parameter is filled from the column of the same name in one assignment
			' SELECT.
			lTr.AppendLine("    @ParentId = ParentId")
			lTr.AppendLine("    , @IType = IType")
			lTr.AppendLine("    , @ILabel = ILabel")
			lTr.AppendLine("    , @IValue = IValue")
			lTr.AppendLine("    , @ISort = ISort")
			lTr.AppendLine("    , @IEnabled = IEnabled")
			lTr.AppendLine("    , @IReqOr = IReqOr")
			lTr.AppendLine("    , @IExtraInfo = IExtraInfo")
			' If no row matches @id, nothing is assigned and the outputs keep the values the
			' caller passed in, or NULL if none were passed. A missing item is therefore not
			' signalled.
			lTr.AppendLine("from tblPJItem where Id = @id ")
			lTr.AppendLine("")
			lTr.AppendLine("end")
		End If

		Return lTr.ToString
	End Function
End Class
