' Returns CREATE VIEW text for vwSchedBodyHistory, which reshapes every tblHistory row, with no
' filter, into Subject, Location and Body strings keyed by HistoryId. Unlike the version-gated
' views, Create_Table_Sql calls Drop_Object and builds the script on every call, whatever
' pCheckVerision holds.
Imports System.Text

Public Class vwSchedBodyHistory
	Inherits TableBase
	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("vwSchedBodyHistory", pSource, pTarget)
		IsView = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim strSql As New StringBuilder

		Me.Drop_Object()

		strSql.AppendLine("Create View [dbo].[vwSchedBodyHistory] ")
		strSql.AppendLine("as ")
		' Each column is wrapped in a CASE so that a NULL contributes '' instead of turning the
		' whole concatenation NULL. A non-null part is followed by '-' or by char(10)+char(13).
		' With CName 'A' and CCompanyName NULL, Subject is 'A-'.
		strSql.AppendLine("Select case when [CName] is null then '' else Convert(nvarchar(max),")
		strSql.AppendLine("				[CName]) + '-' end  + case when [CCompanyName] is null then '' else Convert(nvarchar(max),[CCompanyName]) + char(10) + char(13) end  as Subject, case when [CSPostalCode] is null then '' else Convert(nvarchar(max),[CSPostalCode]) + char(10) + char(13) end  as Location , case when [CTargetPest] is null then '' else Convert(nvarchar(max),[CTargetPest]) + char(10) + char(13) end  + case when [CPhone] is null then '' else Convert(nvarchar(max),[CPhone]) + char(10) + char(13) end  + case when [JUDF1] is null then '' else Convert(nvarchar(max),[JUDF1]) + char(10) + char(13) end  + case when [CContact] is null then '' else Convert(nvarchar(max),[CContact]) + char(10) + char(13) end  + case when [CAltContact] is null then '' else Convert(nvarchar(max),[CAltContact]) + char(10) + char(13) end  + case when [CAltPhone] is null then '' else Convert(nvarchar(max),[CAltPhone]) + char(10) + char(13) end   as Body, ")
		strSql.AppendLine("				HistoryId from tblHistory")

		Return strSql.ToString

	End Function

End Class
