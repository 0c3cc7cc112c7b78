Public Class uspPJDelete
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspPJDelete", pSource, pTarget)
		IsProc = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim lTr As New Text.StringBuilder

		' Version compares each component as a number, so "1.0.100" passes; for "1.0.75" the
		' builder stays empty, Drop_Object is not called and an empty string is returned.
		If New Version(pCheckVerision) >= New Version("1.0.76") Then
			Drop_Object()

			lTr.AppendLine("CREATE procedure [dbo].[uspPJDelete]")
			lTr.AppendLine("(")
			lTr.AppendLine("    @id uniqueidentifier")
			lTr.AppendLine(")")
			lTr.AppendLine("as")
			lTr.AppendLine("begin")
			lTr.AppendLine("	--DEVNOTE: this proc uses a trigger on tblPJItem to delete dependent items in tblPJItem and tblPJItemPreReq.")
			lTr.AppendLine("	delete tblPJItem where Id = @id")
			lTr.AppendLine("end")

		End If

		Return lTr.ToString
	End Function
End Class
