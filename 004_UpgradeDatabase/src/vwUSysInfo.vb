' From version 1.0.153 on, calls Drop_Object and returns CREATE VIEW text exposing id and db_guid
' from one USysInfo row; below that version it returns an empty string.
Imports System.Text

Public Class vwUSysInfo
	Inherits TableBase
	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("vwUSysInfo", pSource, pTarget)
		IsView = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim strSql As New StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.153") Then

			Me.Drop_Object()

			strSql.AppendLine("CREATE VIEW [dbo].[vwUSysInfo] AS")
			strSql.AppendLine("SELECT     TOP 1 id, db_guid ")
			strSql.AppendLine("FROM         USysInfo")

		End If

		Return strSql.ToString

	End Function

End Class
