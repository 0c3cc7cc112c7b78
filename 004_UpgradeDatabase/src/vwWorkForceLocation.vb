''' <summary>
''' Builds the upgrade script for the vwWorkForceLocation view: the base class receives the object
''' name and both databases, and generating the SQL first drops any existing object before returning
''' a CREATE VIEW that joins location rows to users and activities.
''' </summary>
Public Class vwWorkForceLocation
    Inherits TableBase
#Region "Constructors"
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwWorkForceLocation", pSource, pTarget)
        IsView = True
    End Sub
#End Region

#Region "Functions"
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        ' The drop happens while the script is built, because CREATE VIEW fails if the name
        ' already exists.
        Drop_Object()

        sb.AppendLine("CREATE view [dbo].[vwWorkForceLocation]")
        sb.AppendLine("as ")
        ' DATEADD(day, DATEDIFF(day, 0, GETDATE()), 0) is today's midnight and the ,1 form is
        ' tomorrow's. Only activity from the current server day is shown.
        sb.AppendLine("Select a.HandsetNumber, u.UInitial as Employee,a.Latitude as Lat,a.Longitude as lon,a.ActivityTimestamp as MaxActivityTimestamp  from dbo.raldaVia_WorkForceLocation l join tblUser u on u.UserId = l.UserId join raldaVia_Activity a on a.Id = l.ActivityID  WHERE (a.ActivityTimestamp >= DATEADD(day, DATEDIFF(day, 0, GETDATE()), 0)) AND (a.ActivityTimestamp < DATEADD(day, DATEDIFF(day, 0, GETDATE()), 1))")

        Return sb.ToString
    End Function
#End Region

End Class
