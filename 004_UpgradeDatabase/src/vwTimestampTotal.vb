''' <summary>
''' Produces the script for vwTimestampTotal, which sums time-stamp durations in minutes per
''' customer, custom date, history and event, and adds a text form of each total.
''' </summary>
Public Class vwTimestampTotal
    Inherits TableBase

#Region "Constructor"

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwTimestampTotal", pSource, pTarget)
        Me.IsView = True
    End Sub

#End Region

#Region "Create_Table_Sql"

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.132") Then
            Drop_Object()
            sb.AppendLine("CREATE VIEW [dbo].[vwTimestampTotal] AS")
            ' Durations are computed per row and summed. That same sum is passed again to
            ' fnTimeMinsToHrs to give TotalString.
            sb.AppendLine("SELECT     CustomerId,CustomDateId,HistoryId,TimestampEventId, SUM(dbo.fnTimeDurationInMinutes(StartTime, EndTime)) AS TotalMins, dbo.fnTimeMinsToHrs(SUM(dbo.fnTimeDurationInMinutes(StartTime, EndTime))) AS TotalString ")
            sb.AppendLine("FROM         tblTimeStamps")
            ' Any column added to the SELECT outside an aggregate must also be listed here, or SQL
            ' Server rejects the view.
            sb.AppendLine("GROUP BY HistoryId,CustomDateId,CustomerId, TimestampEventId")
        End If
        Return sb.ToString
    End Function

#End Region

End Class
