' From version 1.0.161 on, builds a view that gives each Eventid and EmployeeId pair one label for
' its latest time stamp in vwJobTimes; below that version it returns an empty string without
' calling Drop_Object.
Imports System.Text

Public Class vwTimestampColorValue
	Inherits TableBase
	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("vwTimestampColorValue", pSource, pTarget)
		IsView = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim strSql As New StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.161") Then

			Me.Drop_Object()

			strSql.AppendLine("CREATE VIEW [dbo].[vwTimestampColorValue] AS")
			strSql.AppendLine("WITH cte AS")
			strSql.AppendLine("(")
			' row_number restarts for each Eventid/EmployeeId pair and ranks by StartEndTime
			' descending, with TimeStampEventId breaking ties, so num = 1 keeps exactly one row
			' per pair.
			strSql.AppendLine("SELECT *, row_number() over(partition by Eventid, EmployeeId order by StartEndTime desc, TimeStampEventId) AS num")
			strSql.AppendLine("FROM (")
			strSql.AppendLine("	  SELECT Eventid, EmployeeId, TimeStampEventId, StartTime, EndTime, ")
			' With EndTime NULL and StartTime above the 0 default, the test fails and the row
			' ranks by its StartTime.
			strSql.AppendLine("			 case when IsNull(EndTime, 0) >= IsNull(StartTime, 0) then EndTime else StartTime end AS StartEndTime ")
			strSql.AppendLine("	  FROM dbo.vwJobTimes")
			strSql.AppendLine("	  ) x")
			strSql.AppendLine(")")
			strSql.AppendLine("SELECT Eventid, EmployeeId, ")
			' TimeStampEventId 5 with EndTime set gives 'Travel End'. Any id other than 4, 5 or 6
			' leaves the CASE NULL, and the concatenation then yields NULL.
			strSql.AppendLine("	   case TimeStampEventId when 4 then 'Job' when 5 then 'Travel' when 6 then 'Other' end + case when EndTime is not null then ' End' else ' Start' end AS TimeStampValue")
			strSql.AppendLine("FROM cte")
			strSql.AppendLine("WHERE num = 1 ")

		End If

		Return strSql.ToString

	End Function

End Class
