''' <summary>
''' Builds a procedure that lists the top-level items of tblPJItem, those with a NULL ParentId, with
''' the same columns as the first result set of uspPJGetCollection. Below version 1.0.76 it returns
''' no SQL.
''' </summary>
Public Class uspPJGetProjectList
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspPJGetProjectList", pSource, pTarget)
		IsProc = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim lTr As New Text.StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.76") Then
			Drop_Object()

			lTr.AppendLine("CREATE procedure [dbo].[uspPJGetProjectList]")
			lTr.AppendLine("as")
			lTr.AppendLine("begin")
			lTr.AppendLine("   set nocount on; ")
			lTr.AppendLine("")
			lTr.AppendLine("   SELECT a.Id, a.ParentId, a.IType, a.ILabel, a.IValue, a.ISort, a.IEnabled, a.IReqOr, a.IExtraInfo ")
			lTr.AppendLine("   FROM tblPJItem a WHERE a.ParentId is null; ")
			lTr.AppendLine("")
			lTr.AppendLine("end")

		End If

		Return lTr.ToString
	End Function

End Class
