' Builds the CREATE VIEW script for vwMobileWorkForceJobSummary on every call. The view gives one
' row per user linked to a device setup, with a job count text from fnGetJobCount for that
' device's HandsetNumber.
Imports System.Text
Public Class vwMobileWorkForceJobSummary
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwMobileWorkForceJobSummary", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim l_sb As New StringBuilder

        Drop_Object()

        l_sb.AppendLine("create view [dbo].[vwMobileWorkForceJobSummary]")
        l_sb.AppendLine("as")
        l_sb.AppendLine("SELECT u.UFullName AS FirstOfUFullName, u.UInitial, 'Jobs on device: ' + CONVERT(varchar(10),dbo.fnGetJobCount(s.HandsetNumber))  as Jobs  ")
        ' The inner join leaves out users whose raldaViaDevice matches no setup row.
        l_sb.AppendLine("from tblUser u 	join dbo.tbliFleetDeviceSetup s on u.raldaViaDevice = s.Id ")



        Return l_sb.ToString
    End Function
End Class
