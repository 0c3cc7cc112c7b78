' From version 1.0.168 on, builds a view that gives each user a start and an end location for
' directions. Each end is taken either from the office address in tblSetup or from the user's own
' address in tblUser. A further row with SchedUserId 0 carries the office address at both ends.
' Drop_Object is called only when the version gate passes; otherwise an empty string is returned.
Imports System.Text

Public Class vwUserMapAddressEx
	Inherits TableBase
	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("vwUserMapAddressEx", pSource, pTarget)
		IsView = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim strSql As New StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.168") Then

			Me.Drop_Object()

			strSql.AppendLine("create view vwUserMapAddressEx as ")
			strSql.AppendLine("select u.UserId SchedUserId")
			strSql.AppendLine("")
			strSql.AppendLine("    , case u.UDefaultStartDirections when 0 then 'Office' else u.UInitial end startCompany")
			strSql.AppendLine("    , case u.UDefaultStartDirections when 0 then s.SAddress1 else u.UAddress1 end startAddress1")
			strSql.AppendLine("    , case u.UDefaultStartDirections when 0 then s.SAddress2 else u.UAddress2 end startAddress2")
			strSql.AppendLine("    , case u.UDefaultStartDirections when 0 then '' else u.UAddress3 end startAddress3")
			strSql.AppendLine("    , case u.UDefaultStartDirections when 0 then s.SCity else u.UCity end startCity")
			strSql.AppendLine("    , case u.UDefaultStartDirections when 0 then s.SState else u.UState end startState")
			strSql.AppendLine("    , case u.UDefaultStartDirections when 0 then s.SZip else u.UPostal end startZip")
			strSql.AppendLine("    , case u.UDefaultStartDirections when 0 then s.SLatitude else u.ULatitude end startLatitude")
			strSql.AppendLine("    , case u.UDefaultStartDirections when 0 then s.SLongitude else u.ULongitude end startLongitude")
			' HasLatLon is 0 only when both coordinates equal 0.0. A NULL coordinate makes the
			' comparison unknown, so the CASE falls through to 1. The cast to bit yields a
			' boolean-style column.
			strSql.AppendLine("    , cast(case u.UDefaultStartDirections when 0 then (case when s.SLongitude = 0.0 and s.SLatitude = 0.0 then 0 else 1 end) else (case when u.ULongitude = 0.0 and u.ULatitude = 0.0 then 0 else 1 end) end as bit) startHasLatLon")
			strSql.AppendLine("")
			' The end columns repeat the start logic using UDefaultEndDirections. A user with
			' start flag 0 and end flag 1 therefore starts at the office and ends at their own
			' address.
			strSql.AppendLine("    , case u.UDefaultEndDirections when 0 then 'Office' else u.UInitial end endCompany")
			strSql.AppendLine("    , case u.UDefaultEndDirections when 0 then s.SAddress1 else u.UAddress1 end endAddress1")
			strSql.AppendLine("    , case u.UDefaultEndDirections when 0 then s.SAddress2 else u.UAddress2 end endAddress2")
			strSql.AppendLine("    , case u.UDefaultEndDirections when 0 then '' else u.UAddress3 end endAddress3")
			strSql.AppendLine("    , case u.UDefaultEndDirections when 0 then s.SCity else u.UCity end endCity")
			strSql.AppendLine("    , case u.UDefaultEndDirections when 0 then s.SState else u.UState end endState")
			strSql.AppendLine("    , case u.UDefaultEndDirections when 0 then s.SZip else u.UPostal end endZip")
			strSql.AppendLine("    , case u.UDefaultEndDirections when 0 then s.SLatitude else u.ULatitude end endLatitude")
			strSql.AppendLine("    , case u.UDefaultEndDirections when 0 then s.SLongitude else u.ULongitude end endLongitude")
			strSql.AppendLine("    , cast(case u.UDefaultEndDirections when 0 then (case when s.SLongitude = 0.0 and s.SLatitude = 0.0 then 0 else 1 end) else (case when u.ULongitude = 0.0 and u.ULatitude = 0.0 then 0 else 1 end) end as bit) endHasLatLon")
			strSql.AppendLine("")
			' The comma join pairs every tblUser row with every tblSetup row, so each user appears
			' once per setup row, and the view is empty when tblSetup has no rows.
			strSql.AppendLine("from dbo.tblSetup s, dbo.tblUser u")
			' UNION, unlike UNION ALL, also removes duplicate rows across both halves.
			strSql.AppendLine("union")
			' TOP 1 limits the SchedUserId 0 row to a single tblSetup row, even when several
			' exist.
			strSql.AppendLine("select top 1 0 SchedUserId")
			strSql.AppendLine("    , 'Office' startCompany, s.SAddress1 startAddress1, s.SAddress2 startAddress2, '' startAddress3, s.SCity startCity, s.SState startState, s.SZip startZip, s.SLatitude startLatitude, s.SLongitude startLongitude")
			strSql.AppendLine("    , cast(case when s.SLongitude = 0.0 and s.SLatitude = 0.0 then 0 else 1 end as bit) startHasLatLon")
			strSql.AppendLine("    , 'Office' endCompany, s.SAddress1 endAddress1, s.SAddress2 endAddress2, '' endAddress3, s.SCity endCity, s.SState endState, s.SZip endZip, s.SLatitude endLatitude, s.SLongitude endLongitude")
			strSql.AppendLine("    , cast(case when s.SLongitude = 0.0 and s.SLatitude = 0.0 then 0 else 1 end as bit) endHasLatLon")
			strSql.AppendLine("from dbo.tblSetup s")

		End If

		Return strSql.ToString

	End Function

End Class
